' Program entry point with two modes. A CATALOGSCAN entry on the command line only builds the
' device catalogue through the scanner helper and never starts the user interface. Otherwise, when
' the single-instance parameter is set in the registry, a named mutex shows whether another
' instance exists; if one does, the arguments go to its window and this process ends. A process
' that continues checks that three libraries load, then runs MainPW and keeps the mutex until
' MainPW returns.
Imports System.Threading
Imports Microsoft.Win32
Imports PWUtil4
Imports PWId

'''_____________________________________________________________________________
Module modMain

    ''' <summary>
    ''' Returns the window handle as Integer; 0 means no window matched.
    ''' </summary>
    Private Declare Auto Function FindWindow Lib "user32" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer

    ''' <summary>
    ''' Runs the main thread in a single-threaded apartment, which Windows Forms needs.
    ''' </summary>
    <STAThread()> _
    Public Sub Main(ByVal args As String())

        Dim cmdline As clsCmdLine = Nothing

        cmdline = New clsCmdLine(System.Environment.CommandLine, True)

        '' cmdlineentry CATALOGSCAN (without '/()/' markers to avoid execution of QuaneVel -> infinite Loop)
        '' execution without QuaneVel !!
        Dim clproc As clsCmdLineEntry = cmdline.GetCmdLineEntry("CATALOGSCAN")
        If Not clproc Is Nothing Then
            Dim id As Int32 = 0
            Dim lastprogid As String = ""

            Dim lastentry As clsCmdLineEntry = cmdline.GetCmdLineEntry("LASTPROGID")
            If Not lastentry Is Nothing Then
                lastprogid = lastentry.Value
            End If

            ' A missing or non-numeric value leaves id at 0; LASTPROGID is optional and stays
            ' empty when absent.
            Try
                id = Convert.ToInt32(clproc.Value)
            Catch exc As Exception
                ' do nothing
            End Try

            Dim hlp As New PWDO_FDT12_CatalogScanner.clsCreateCatalogueHelper(id, lastprogid)
            hlp.CreateCatalogue()
        Else
            Dim single_instance_param As clsProgramParameterSingleInstance
            Dim CreatedNew As Boolean = True
            Dim pw_mutex As Threading.Mutex = Nothing
            QuaneVel = New clsQuaneVel()

            single_instance_param = New clsProgramParameterSingleInstance()
            single_instance_param.ReadFromRegistry()

            If CShort(single_instance_param.Value) Then
                ' The mutex is requested as initially owned; CreatedNew comes back False when a
                ' mutex of this name already exists, which marks another running instance.
                pw_mutex = New System.Threading.Mutex(True, CSINGLEINSTANCEMUTEXID, CreatedNew)

                If Not CreatedNew Then
                    ' if other instance exists; send the command line to the other instance

                    Dim wnd As Integer
                    Dim args_array() As String
                    Dim newargs As String
                    Dim i As Integer
                    Dim wnd_handle As IntPtr

                    ' The other instance's window is found by its fixed title; if none is found,
                    ' CreatedNew stays False and this process ends without starting.
                    wnd = FindWindow(Nothing, "{37C478DE-3BE0-42E5-8313-F49D0812B26B}######QUANEVEL######")
                    If wnd <> 0 Then
                        newargs = ""
                        args_array = System.Environment.GetCommandLineArgs()
                        ' Index 0 is the executable path, so only the arguments are joined;
                        ' app.exe /a /b gives "/a /b" after TrimEnd.
                        For i = 1 To args_array.Length - 1
                            newargs = newargs & args_array(i) & " "
                        Next

                        wnd_handle = New IntPtr(wnd)
                        ' If the send fails, this process starts anyway as an additional instance.
                        If Not modInstance.SendDataToWindow(wnd_handle, newargs.TrimEnd()) Then
                            CreatedNew = True
                        End If
                    End If
                End If
            End If

            If CreatedNew = True Then
                '' Pruefung, ob alle Dlls aktuell sind
                Try
                    ' Each Check uses a type from its library, so a missing DLL raises an
                    ' exception here, before MainPW needs it; the message is shown and startup
                    ' stops.
                    modPWUtil.Check()
                Catch
                    MsgBox("QuaneVel was unable to load the dll <PWUTIL.DLL>. Please check your installation." & vbCrLf & "It is necessary that at least version 4.1.0.51 is installed on your system.", MsgBoxStyle.Information)
                    Exit Sub
                End Try

                Try
                    modPWID.Check()
                Catch
                    MsgBox("QuaneVel was unable to load the dll <PWID.DLL>. Please check your installation." & vbCrLf & "It is necessary that at least version 4.1.0.51 is installed on your system.", MsgBoxStyle.Information)
                    Exit Sub
                End Try

                Try
                    modMagicLibrary.Check()
                Catch
                    MsgBox("QuaneVel was unable to load the dll <DotNetMagic.DLL>. Please check your installation." & vbCrLf & "It is necessary that at least version 6.0.0 is installed on your system.", MsgBoxStyle.Information)
                    Exit Sub
                End Try

                ' start main program
                MainPW(cmdline)
            End If

            ' Reached after MainPW returns, that is after the main window closes, so other starts
            ' see this instance as running until then.
            If Not pw_mutex Is Nothing Then
                pw_mutex.Close()
                pw_mutex = Nothing
            End If

            QuaneVel = Nothing

        End If ' CATALOGSCAN
    End Sub

'''_____________________________________________________________________________
    Friend Sub DoEvents()
        ' Static, so the flag persists between calls; a nested call made while messages are being
        ' pumped returns at once instead of pumping again.
        Static busy As Boolean = False

        If busy Then Exit Sub

        busy = True
        Try
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
        Finally
            ' Exceptions from message handling are dropped, and the flag is always cleared so
            ' later calls pump again.
            busy = False
        End Try
    End Sub

End Module
