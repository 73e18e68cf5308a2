Imports System.Threading
Imports PWId
Imports PWUtil4

Module modMainPW


    ''' <summary>
    ''' Builds the kernel, the add-ins and the main window, runs the message loop, then tears down.
    ''' Once LoadAddin is False, no add-ins load and no window opens, but teardown still runs.
    ''' </summary>
    Public Sub MainPW(ByVal cmdline As clsCmdLine)

        Try

            Dim addindesc As clsAddinDesc
            Dim i As Long
            Dim objtmp As Object
            Dim LoadAddin As Boolean = True
            Dim QuaneVelVersion As New QuaneVelVersion
            Dim regpath As String
            Dim rtv As Object
            Dim clentry As clsCmdLineEntry
            Dim AddInc As PWUtil4.clsCollection


            ' get registry path
            regpath = QuaneVel.LocalMachineRegistryPath

            ' Must run before the first control is created, which means before frmStart.
            System.Windows.Forms.Application.EnableVisualStyles()

            '' load version information
            modVersion.LoadVersion(QuaneVelVersion)
            CompanyStr = QuaneVelVersion.companymainscreen

            StartForm = New frmStart(clsGuid.GetGuid, False)
            StartForm.Show()
            TempFiles = New clsTempFile

            '' check"apartmentstate"
            rtv = clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, _
                regpath, "", "ApartmentThreadType", "")
            ' The value is trimmed and compared without regard to case. Any other or missing value
            ' selects STA.
            If UCase(Trim(rtv)) = "MTA" Then
                ' multi threaded apartment --> wird z.B. von Moeller Communicator DTMs benötigt
                ' (only while the apartment is not fixed; under STAThread the start goes on in STA)
                If Thread.CurrentThread.GetApartmentState() = ApartmentState.Unknown Then Thread.CurrentThread.SetApartmentState(ApartmentState.MTA)
            Else
                ' default = SingleThreadApartment (already so by STAThread; a started thread cannot change it)
                If Thread.CurrentThread.GetApartmentState() <> ApartmentState.STA Then Thread.CurrentThread.SetApartmentState(ApartmentState.STA)
            End If

            ''================================================================================
            '' Read Language file
            ''================================================================================
            MainLanguage = New clsLanguage(QuaneVel, LANGDESFILE, STDHELPFILE, "GER", "Deutsch", 1031)

            ''================================================================================
            '' Base Offer layers
            ''================================================================================
            '' Read the Options
            modOptions.LoadOptions()

            ''-----------------------------------------------------
            '' Initialise the PW Plantmanager object
            PWPO = New clsPWPO
            ' The same object is stored under three interfaces and cleared together at shutdown.
            PWPOUiKernel = PWPO
            PWPOPrivUiKernel = PWPO
            PWPOWindowCol = PWPO

            ''-----------------------------------------------------
            '' Initialise the PW Business object
            '' Load the base object first as this is always required
            PWBO = Nothing
            ' The kernel class is resolved from the registry under "PWBO". An object that does not
            ' implement IQuaneVelKernel stops startup.
            objtmp = modAssemby.LoadObjectByReg(regpath, "PWBO", "PWID.IQuaneVelKernel")
            If TypeOf objtmp Is IQuaneVelKernel Then
                PWBO = objtmp
                If PWBO Is Nothing = True Then LoadAddin = False
            Else
                LoadAddin = False
            End If

            If LoadAddin = True Then
                ' CType throws if the kernel lacks one of these interfaces, and the outer Catch
                ' reports it. Only IQuaneVelKernel3 is optional.
                PWBOError = CType(PWBO, IQuaneVelErrorHandler)
                PWBOLog = CType(PWBO, IQuaneVelLog)
                PWBOInt = CType(PWBO, IQuaneVelKernelInt)
                PWBOAction = CType(PWBO, IQuaneVelAction)
                If TypeOf PWBO Is IQuaneVelKernel3 Then
                    PWBO3 = CType(PWBO, IQuaneVelKernel3)
                End If

                ' call initialise method for PWBO
                If PWBOInt.Initialise(PWPO) = False Then
                    LoadAddin = False
                End If
            End If

            If LoadAddin = True Then

                '' Get the User Authentication 
                PWUA = PWBO.UserAuthentication
                PWUACtrlInf = CType(PWUA, IQuaneVelControlInformation)

                '' Get the Database Object
                PWDB = PWBO.Database

            End If

            '' now load UserCtrl-Base-Kernel
            If LoadAddin = True Then
                ' Runs only after the kernel has been initialised with PWPO.
                PWPO.Initialize()

                ''------------------------------------------------------------------
                '' Initialize Variables
                ProfileCol = New clsProfileCollection
                ADDINCol = New clsCollection

                ''------------------------------------------------------------------
                '' Get the additional layers
                cmdline.Validate()

                ''-----------------------------------------------------------------
                '' check cmdline mode
                clentry = cmdline.GetCmdLineEntry(CCMDLINE_SANDBOX)
                If Not clentry Is Nothing Then
                    SandboxMode = True
                End If

                ' When EXCLUSIVEADDIN is present, clentry becomes the ADDIN entry, whose value
                ' names the only add-in to load. Without EXCLUSIVEADDIN, or without an ADDIN
                ' entry, clentry is Nothing and every add-in is considered.
                clentry = cmdline.GetCmdLineEntry(CCMDLINE_EXCLUSIVEADDIN)
                If Not clentry Is Nothing Then clentry = cmdline.GetCmdLineEntry(CCMDLINE_ADDIN)

                ''----------------------------------------------------
                '' load addins if parameters are not available
                AddInc = modAddins.GetAddinDescriptions()

                ' The collection is 1-based.
                For i = 1 To AddInc.Count
                    addindesc = AddInc.Item((i), Nothing)

                    ' rtv 1 means load and 0 means skip. A registry value under PWADDIN\<Id>
                    ' overrides AddinState. For example, a registry 0 disables an add-in whose
                    ' default state is 1.
                    rtv = 1
                    If Not clentry Is Nothing Then
                        ' exclusive addin
                        If String.Compare(clentry.Value, addindesc.Id, True) <> 0 Then
                            rtv = 0
                        End If
                    End If

                    ' Check if still add-in is allowed to be started
                    ' load parameter from registry if not already loaded from "no-adding" decision
                    If rtv = 1 Then
                        '' read from registry
                        rtv = PWUtil4.clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, _
                                    regpath, CPWADDIN, addindesc.Id, Nothing)
                        If rtv Is Nothing Then
                            ' otherwise take default registry parameter
                            rtv = addindesc.AddinState
                        End If
                    End If

                    If rtv = 1 Then modAddins.LoadAddin(addindesc)
                Next

            End If

            ''------------------------------------------------------------------
            '' Finish loading the program
            ' Update the self language
            If LoadAddin = True = True Then
                PWPO.Update()

                ' Show the MainWindow
                MainForm = New frmMain(cmdline)
                ' Blocks until the main form closes, and the teardown below runs after that.
                Application.Run(MainForm)
            End If

            ''-------------------------------------------------------------
            '' Dispose Ad-In-Col
            ADDINCol = Nothing

            ''--------------------------------------------------------------
            ''Dispose ProfileCol
            ProfileCol = Nothing

            ''---------------------------------------------------------------
            '' Dispose PWPO
            PWPOUiKernel = Nothing
            PWPOPrivUiKernel = Nothing
            PWPOWindowCol = Nothing
            ' Runs even when startup stopped early, because PWPO was created before the kernel
            ' load.
            PWPO.Dispose()
            PWPO = Nothing

            ''---------------------------------------------------------------
            '' Dispose the object PWBO
            If Not PWBOInt Is Nothing Then PWBOInt.Terminate()
            PWBO = Nothing
            PWBO3 = Nothing
            PWBOError = Nothing
            PWBOLog = Nothing
            PWBOInt = Nothing
            PWBOAction = Nothing
            PWUA = Nothing
            PWUACtrlInf = Nothing
            PWDB = Nothing

            ''------------------------------------------------------------------
            'Dispose Temp Files
            TempFiles.Dispose()
            TempFiles = Nothing

        Catch ex As Exception

            ' An exception skips all of the teardown above. Only the log and error handler are
            ' cleared before ShowExeption runs.
            PWBOLog = Nothing
            PWBOError = Nothing

            ShowExeption(ex)

        End Try

    End Sub


End Module
