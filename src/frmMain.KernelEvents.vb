#Region "Imports"

Imports PWID
Imports PWUtil4

#End Region ' Imports

Partial Friend Class frmMain

#Region "Interface PWID.IQuaneVelDescriptor"

    '---------------------------------------------------------------------------
    ' <summary>
    '   (Interface of DTM) Called by the QuaneVel Kernel. The state of a ProjectNode has changed (online/offline)
    ' </summary>
    ' <param name="descriptor">The added descriptor.</param>
    ' <param name="state">The state.</param>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events. It will lead to a DeadLock!
    ' </remarks>
    '---------------------------------------------------------------------------
    Public Sub OnOnlineState(ByVal descriptor As IQuaneVelDescriptor, ByVal state As QuaneVelEnumNodeOnlineState) Implements IQuaneVelProjectNodeEvents.OnOnlineState
        Try
            TraceIn()

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

#End Region

#Region "Interface PWID.IQuaneVelProjectEvents"

    '---------------------------------------------------------------------------
    ' <summary>
    '   do changes on exchange project
    ' </summary>
    '---------------------------------------------------------------------------
    Private Delegate Sub DoOnExchangeProjectDelegate()
    Private Sub DoOnExchangeProject()
        Try
            TraceIn()

            ' This runs later than the posting event, and the form may have started disposing in
            ' between, so the state is checked again here.
            If Not (Disposing Or IsDisposed) Then

                UpdateProjectMenu(False, "")
                UpdateProjectToolbar()

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

#End Region

#Region "Interface PWID.IQuaneVelActionEvents"

    '---------------------------------------------------------------------------
    ' <summary>
    '   Called by QuaneVel Kernel. A DTM worked action has changed (enabled/disabled).
    ' </summary>
    ' <param name="id">The id.</param>
    ' <param name="state">The state.</param>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events. It will lead to a DeadLock!
    ' </remarks>
    '---------------------------------------------------------------------------
    Public Sub IQuaneVelActionEvents_OnChangeState(ByVal id As String, ByVal state As Boolean) Implements IQuaneVelActionEvents.OnChangeState

    End Sub

#End Region

#Region "Interface PWID.IQuaneVelKernelEvents"

    Public Sub OnNewProject(ByVal success As Boolean) Implements PWID.IQuaneVelActionEvents.OnNewProject
        Try
            TraceIn()

            If Not (Disposing Or IsDisposed) Then

                If InvokeRequired Then
                    ' Kernel events can arrive on a thread other than the UI thread. BeginInvoke
                    ' posts the update to the UI thread without waiting for it, so the kernel
                    ' thread is never blocked on the UI.
                    BeginInvoke(New DoOnExchangeProjectDelegate(AddressOf Me.DoOnExchangeProject))
                Else
                    DoOnExchangeProject()
                End If

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '---------------------------------------------------------------------------
    ' <summary>
    '   Is called from Programm Kernel after loading the Project()
    ' </summary>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events. 
    '   It will lead to a DeadLock!
    ' </remarks>
    Public Sub OnOpenProject(ByVal success As Boolean) Implements IQuaneVelActionEvents.OnOpenProject
        Try
            TraceIn()

            If InvokeRequired Then
                BeginInvoke(New DoOnExchangeProjectDelegate(AddressOf Me.DoOnExchangeProject))
            Else
                DoOnExchangeProject()
            End If

            ' OnInitialisedFinished must reach the UI callbacks exactly once. OnLoad sets the same
            ' flag when it starts with a new project, so whichever path comes first raises it and
            ' a later project open does not raise it again.
            If Not m_OnInitializedFinishedCalled Then
                'Handle Interface OnInitialisedFinished, After Loading Project
                m_OnInitializedFinishedCalled = True
                Dim UiCallback As IQuaneVelUIKernelEvents
                For Each UiCallback In PWPO.UiCallbackCol
                    UiCallback.OnInitialisedFinished()
                Next
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '---------------------------------------------------------------------------
    ' <summary>
    '   Is called from Programm Kernel after save Project()
    ' </summary>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Public Sub OnSaveProject() Implements PWID.IQuaneVelActionEvents.OnSaveProject

    End Sub


    '---------------------------------------------------------------------------
    ' <summary>
    '   (Not Interface) The DeviceCatalogue got scanned
    ' </summary>
    ' <param name="success">The success.</param>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Public Sub OnScanDeviceCatalgue(ByVal success As Boolean) Implements PWID.IQuaneVelActionEvents.OnScanDeviceCatalgue

    End Sub

    '---------------------------------------------------------------------------
    ' <summary>
    '   Is called from Programm Kernel before scanning DTM Catalogue
    ' </summary>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Public Function ScanDeviceCatalogueValid() As Boolean Implements PWID.IQuaneVelActionEvents.ScanDeviceCatalogueValid
        ' Always allows the catalogue scan.
        Dim Success As Boolean = True
        Return Success
    End Function

    '---------------------------------------------------------------------------
    ' <summary>
    '   Remove a project node
    ' </summary>
    ' <param name="id">The Id of the node.</param>
    ' <remarks></remarks>
    Private Delegate Sub DoOnRemoveProjectNodeDelegate(ByVal id As String)
    Private Sub DoOnRemoveProjectNode(ByVal id As String)
        Try
            TraceIn()

            If Not (Disposing Or IsDisposed) Then

                ' The removed node's id is passed so the menu can drop it.
                UpdateProjectMenu(True, id)

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '---------------------------------------------------------------------------
    ' <summary>
    '   (Interface of DTM) With the ProjectNodeKernelEvents you change the status of a node
    '   (discpection/connection of a device or network to a device)
    ' </summary>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Private Delegate Sub DoOnConnectDisconnectNodeDelegate(ByVal node As IQuaneVelProjectNode)
    Private Sub DoOnConnectDisconnectNode(ByVal node As IQuaneVelProjectNode)
        Try
            TraceIn()

            If Not (Disposing Or IsDisposed) Then

                UpdateMainDeviceMenu()
                UpdateDeviceToolbar(node)
                UpdateGetDeviceStatesCompleteProjectMenu()

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '---------------------------------------------------------------------------
    ' <summary>
    '   Updates the get device states complete project menu.
    ' </summary>
    Private Sub UpdateGetDeviceStatesCompleteProjectMenu()
        Try
            TraceIn()

            If Not (Disposing Or IsDisposed) Then

                ' Enabled when at least one node is connected.
                mnGetDeviceStatesCompleteProject.Enabled = IsAtLeastOneNodeConnected(False)

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '---------------------------------------------------------------------------
    ' <summary>
    '   Sets the title of the Proramm MDI Parent formular to the name of the Project() node
    ' </summary>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Private Delegate Sub DoOnProjectNameChangedDelegate()
    Private Sub DoOnProjectNameChanged()
        Try
            TraceIn()

            If Not (Disposing Or IsDisposed) Then

                SetFilename()

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '---------------------------------------------------------------------------
    ' <summary>
    '   Menu is updated after adding a node.
    ' </summary>
    ' <remarks>
    '     Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Private Delegate Sub DoOnAddProjectNodeDelegate()
    Private Sub DoOnAddProjectNode()
        Try
            TraceIn()

            If Not (Disposing Or IsDisposed) Then

                UpdateProjectMenu(False, "")

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '---------------------------------------------------------------------------
    ' <summary>
    '   Updates the mark state with the actually value.
    ' </summary>
    ' <param name="changed">True if the The Project() has been changed since last save.</param>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Private Delegate Sub DoOnChangedDelegate(ByVal changed As Boolean)
    Private Sub DoOnChanged(ByVal changed As Boolean)
        Try
            TraceIn()

            ' Image 3 marks changes since the last save; image 0 marks the state of the last save.
            If changed Then
                stiChangedState.Image = imgStatusbar.Images(CSTATUSICON_CHANGED)
            Else
                stiChangedState.Image = imgStatusbar.Images(CSTATUSICON_EMPTY)
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '---------------------------------------------------------------------------
    ' <summary>
    '   is called from Programm Kernel after move a node to a new group
    ' </summary>
    ' <remarks>
    '  Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Public Sub OnMoveProjectNode(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String) Implements PWID.IQuaneVelProjectEvents.OnMoveProjectNode

    End Sub

    '---------------------------------------------------------------------------
    ' <summary>
    '   (Interface of DTM) Is called from QuaneVel Kernel after invoking the save configuration dialog of DTMs for a ProjectNode or after automatic-save during a connect on start or download of devices
    ' </summary>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Public Sub OnSaveProjectNode(ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents.OnSaveProjectNode

    End Sub


    '---------------------------------------------------------------------------
    ' <summary>
    '   Is called from Programm Kernel after changing the name of the Project() node
    ' </summary>
    ' <param name="name">No longer used.</param>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Public Sub OnProjectNameChanged(ByVal name As String) Implements PWID.IQuaneVelProjectEvents.OnProjectNameChanged
        Try
            TraceIn()

            If Not (Disposing Or IsDisposed) Then

                If InvokeRequired Then
                    BeginInvoke(New DoOnProjectNameChangedDelegate(AddressOf Me.DoOnProjectNameChanged))
                Else
                    DoOnProjectNameChanged()
                End If

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '---------------------------------------------------------------------------
    ' <summary>
    '   (Interface of DTM) Is called from IQuaneVelKernel before adding a DTM node
    ' </summary>
    ' <param name="refid">The refid.</param>
    ' <param name="parentid">The parentid.</param>
    ' <param name="catalogueid">The catalogueid.</param>
    ' <returns>Return false if not allowed.</returns>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Public Function AddProjectNodeValid(ByVal refid As String, ByVal parentid As String, ByVal catalogueid As String) As Boolean Implements PWID.IQuaneVelProjectEvents.AddProjectNodeValid
        ' Always allows adding a node.
        Dim Success As Boolean = True
        Return Success
    End Function

    '---------------------------------------------------------------------------
    ' <summary>
    '   (Interface of DTM) Is called from IQuaneVelKernel before disconnect a DTM node
    ' </summary>
    ' <param name="id">The id.</param>
    ' <returns>Return false if not allowed.</returns>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Public Function DisconnectNodeValid(ByVal id As String) As Boolean Implements PWID.IQuaneVelProjectEvents.DisconnectNodeValid
        ' Always allows disconnecting a node.
        Dim Success As Boolean = True
        Return Success
    End Function

    '---------------------------------------------------------------------------
    ' <summary>
    '   (Interface of DTM) Is called from Programm Kernel after after adding a DTM node
    ' </summary>
    ' <param name="refid">The refid.</param>
    ' <param name="id">The id.</param>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock
    ' </remarks>
    Public Sub OnAddProjectNode(ByVal refid As String, ByVal id As String) Implements PWID.IQuaneVelProjectEvents.OnAddProjectNode
        Try
            TraceIn()

            If Not (Disposing Or IsDisposed) Then

                If InvokeRequired Then
                    BeginInvoke(New DoOnAddProjectNodeDelegate(AddressOf Me.DoOnAddProjectNode))
                Else
                    DoOnAddProjectNode()
                End If

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '---------------------------------------------------------------------------
    ' <summary>
    '   The state has changed (e.g. new project, changed project name, added node, removed node, configuration)
    ' </summary>
    ' <param name="changed">If changed is true then the state has changed, 
    ' otherwise the state has changed back to the state of the last save.</param>
    ' <remarks>
    '   Do not call IQuaneVelDescriptor functions from IQuaneVelKernel events.
    '   It will lead to a DeadLock!
    ' </remarks>
    Public Sub OnChanged(ByVal changed As Boolean) Implements PWID.IQuaneVelProjectEvents.OnChanged
        Try
            TraceIn()

            If Not (Disposing Or IsDisposed) Then

                If InvokeRequired Then
                    BeginInvoke(New DoOnChangedDelegate(AddressOf Me.DoOnChanged), changed)
                Else
                    DoOnChanged(changed)
                End If

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnConnectNode(ByVal id As String) Implements PWID.IQuaneVelProjectEvents.OnConnectNode
        Try
            TraceIn()

            If Not (Disposing Or IsDisposed) Then
                ' The node is resolved from the id on the calling thread, before the update is
                ' posted, and the node object itself is handed to the UI update.
                Dim node As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(id)

                If InvokeRequired Then
                    BeginInvoke(New DoOnConnectDisconnectNodeDelegate(AddressOf Me.DoOnConnectDisconnectNode), node)
                Else
                    DoOnConnectDisconnectNode(node)
                End If

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnDisconnectNode(ByVal id As String) Implements PWID.IQuaneVelProjectEvents.OnDisconnectNode
        Try
            TraceIn()

            If Not (Disposing Or IsDisposed) Then
                Dim node As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(id)

                If InvokeRequired Then
                    BeginInvoke(New DoOnConnectDisconnectNodeDelegate(AddressOf Me.DoOnConnectDisconnectNode), node)
                Else
                    DoOnConnectDisconnectNode(node)
                End If

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnDownloadNode(ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents.OnDownloadNode

    End Sub

    Public Sub OnRemoveProjectNode(ByVal refid As String, ByVal id As String) Implements PWID.IQuaneVelProjectEvents.OnRemoveProjectNode
        Try
            TraceIn()

            If Not (Disposing Or IsDisposed) Then

                If InvokeRequired Then
                    BeginInvoke(New DoOnRemoveProjectNodeDelegate(AddressOf Me.DoOnRemoveProjectNode), id)
                Else
                    DoOnRemoveProjectNode(id)
                End If

            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnUploadNode(ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents.OnUploadNode

    End Sub

    Public Function RemoveProjectNodeValid(ByVal refid As String, ByVal id As String) As Boolean Implements PWID.IQuaneVelProjectEvents.RemoveProjectNodeValid
        ' Always allows removing a node.
        Dim Success As Boolean = True
        Return Success
    End Function

#End Region

#Region "Interface PWID.IQuaneVelWindowEvents"


    Public Sub IQuaneVelWindowEvents_OnLoad(ByVal wnd As PWID.IQuaneVelWindow) Implements PWID.IQuaneVelWindowEvents.OnLoad
        Dim CancelScan As Boolean = False

        Try
            TraceIn()

            ' With a progress window a control is created; otherwise a placeholder entry with the
            ' same id goes into m_ProgressCol, so the cleanup below always has exactly one of the
            ' two to remove.
            If ProgramParameterShowProgressWindow.Value Then
                m_DiagnosisScanProgressCtrl = IntCreateProgress(ID_DIAGNOSISSCAN_PROGRESS, m_DiagnosisScanActiveStr)
            Else
                m_ProgressCol.Add(0, ID_DIAGNOSISSCAN_PROGRESS, Nothing, Nothing)
            End If
            m_DiagnosisProjectNodesToScan = GetConnectedDeviceNodes(PWBO.Project.Collection)

            ' Handlers are attached before the scan starts so no update or finish notification is
            ' missed.
            Dim Diagnosis As IQuaneVelDiagnosis = PWBO
            AddHandler Diagnosis.OnDiagnosisUpdate, AddressOf OnDiagnosisUpdate
            AddHandler Diagnosis.OnDiagnosisUpdateFinished, AddressOf OnDiagnosisUpdateFinished
            CancelScan = modUseCase.DiagnosisScanCompleteProject(m_DiagnosisProjectNodesToScan)

            ' When the scan reports cancel, the progress entry, the progress form and both
            ' handlers are left in place here.
            If Not CancelScan Then
                If Not (m_DiagnosisScanProgressCtrl Is Nothing) Then
                    RemoveProgress(m_DiagnosisScanProgressCtrl.ProgressId, m_DiagnosisScanProgressCtrl)
                    m_DiagnosisScanProgressCtrl = Nothing
                Else
                    m_ProgressCol.Remove(ID_DIAGNOSISSCAN_PROGRESS)
                End If

                ' Progress is removed before the progress form is unloaded and the handlers
                ' detached; the handlers are removed with the same target methods they were added
                ' with.
                CType(m_DiagnosisScanProgressFrm, IQuaneVelWindow).Unload()

                RemoveHandler Diagnosis.OnDiagnosisUpdate, AddressOf OnDiagnosisUpdate
                RemoveHandler Diagnosis.OnDiagnosisUpdateFinished, AddressOf OnDiagnosisUpdateFinished
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Closing is never refused here, but any running diagnosis update is cancelled first so it
    ''' does not keep running after the window unloads.
    ''' </summary>
    Public Function UnloadValid(ByVal wnd As PWID.IQuaneVelWindow) As Boolean Implements PWID.IQuaneVelWindowEvents.UnloadValid
        Dim Success As Boolean = True
        Dim Diagnosis As IQuaneVelDiagnosis = PWBO

        Diagnosis.CancelDiagnosisUpdate()

        Return Success
    End Function

    Public Sub OnUnload(ByVal wnd As PWID.IQuaneVelWindow) Implements PWID.IQuaneVelWindowEvents.OnUnload

    End Sub

#End Region

#Region "Interface PWID.IQuaneVelProgramParameterEvents"

    Private Delegate Sub DoOnSetParameterDelegate()
    Private Sub DoOnSetParameter()
        Dim i As Integer
        Dim PWToolbar As clsProgramParameterToolbar
        Dim toolstrip As ToolStrip

        Try
            TraceIn()

            'Load Parameters and Layout - - - - - - - - - - - - - - - - - - - - - - - - - -

            ' Show menubar
            If stripMenu.Visible <> ProgramParameterShowMenubar.Value Then
                stripMenu.Visible = CBool(ProgramParameterShowMenubar.Value)
            End If

            ' Show statusbar
            If stripStatus.Visible <> ProgramParameterShowStatusbar.Value Then
                mnStatusBar.Checked = CBool(ProgramParameterShowStatusbar.Value)
                stripStatus.Visible = CBool(ProgramParameterShowStatusbar.Value)

                ' A docked control at the back of the z-order is laid out first and takes the
                ' outer edge, so this keeps the status bar below other controls docked at the
                ' bottom.
                If stripStatus.Visible Then
                    stripStatus.SendToBack()
                End If
            End If

            'Classickview - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

            'Apply this is the value changes or is not equad to the TabbedMDI property
            If TabbedMDI <> Not ProgramParameterClassicView.Value Then
                SetClassicView(CBool(ProgramParameterClassicView.Value))
            End If

            'Toolbars  - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
            For i = 1 To ProgramParameterToolbarCol.Count
                PWToolbar = ProgramParameterToolbarCol.Item(i, Nothing)


                toolstrip = ToolStripManager.FindToolStrip(PWToolbar.ToolbarName)

                If toolstrip IsNot Nothing Then
                    If toolstrip.Visible <> PWToolbar.Value Then
                        toolstrip.Visible = CBool(PWToolbar.Value)
                    End If
                End If
            Next

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnSetParameter(ByVal xmlstream As String) Implements PWID.IQuaneVelProgramParameterEvents.OnSetParameter
        Try
            TraceIn()

            If InvokeRequired Then
                BeginInvoke(New DoOnSetParameterDelegate(AddressOf Me.DoOnSetParameter))
            Else
                DoOnSetParameter()
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Function SetParameterValid(ByVal xmlstream As String) As Boolean Implements PWID.IQuaneVelProgramParameterEvents.SetParameterValid
        ' Always accepts the new parameters.
        Dim Success As Boolean = True
        Return Success
    End Function

#End Region

#Region "Form events"

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)

        ' Only safe normal window state
        If WindowState = FormWindowState.Normal Then
            m_RestoreScreenPosition = modWindow.GetScreenPosition(Me)
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        ' Only safe normal window state
        If WindowState = FormWindowState.Normal Then
            m_RestoreScreenPosition = modWindow.GetScreenPosition(Me)
        End If

        ' Runs in every window state, unlike the position capture above.
        CalculateProgressBarPosition()
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)

        'If not processed and F1 is pressed then
        If (Not e.Handled AndAlso e.KeyCode = Keys.F1) Then
            'show Content
            Me.mnContents_Click(Me, e)

            'set F1 as handled
            e.Handled = True
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Dim ctrl As Control
        Dim InfoApp As clsCmdLineEntry
        Dim EpApp As clsCmdLineEntry
        Dim addinApp As clsCmdLineEntry
        Dim NewProject As Boolean = True
        Dim LastParam As clsCmdLineEntry
        Dim Cnt As Long
        Dim RegPath As String = QuaneVel.LocalMachineRegistryPath
        Dim ProjectFile As String = ""
        Dim TemplateFile As String = ""
        Dim Tmp As String
        Dim DockingLoaded As Boolean
        Dim Ui As IQuaneVelUIKernelEvents

        MyBase.OnLoad(e)

        ' Lets the form see key presses before its child controls, which the F1 handling relies
        ' on.
        Me.KeyPreview = True

        Try
            ' A missing or non-numeric value gives 0; a failed read leaves the current value. The
            ' memory timer runs only for a count above 0.
            m_MemoryMessageNodeCount = CInt(Val(clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, QuaneVel.LocalMachineRegistryPath, CREGPWPO, "MemoryMessageNodeCount", "")))
        Catch
            '-- Do Nothing in error case
        End Try
        timMemory.Enabled = (m_MemoryMessageNodeCount > 0)

        ' Save StartupPosition of Form
        m_RestoreScreenPosition = modWindow.GetScreenPosition(Me)


        ' Flag k is True when the role is at least k+1. Example: role 3 sets flags 0 to 2 and
        ' clears flags 3 and 4.
        m_UserRoleFlag(0) = (CInt(PWUA.UserRole) >= 1)
        m_UserRoleFlag(1) = (CInt(PWUA.UserRole) >= 2)
        m_UserRoleFlag(2) = (CInt(PWUA.UserRole) >= 3)
        m_UserRoleFlag(3) = (CInt(PWUA.UserRole) >= 4)
        m_UserRoleFlag(4) = (CInt(PWUA.UserRole) >= 5)

        ' Set ToolStrip Manager Property
        ToolStripManager.VisualStylesEnabled = True

        ' Get rendermode
        If clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, QuaneVel.LocalMachineRegistryPath, CREGPWPO, "RenderMode", "") = "System" Then
            ToolStripManager.RenderMode = ToolStripManagerRenderMode.System
        Else
            ToolStripManager.RenderMode = ToolStripManagerRenderMode.Professional
        End If

        'Initialize Language Helper (the menus below take their captions from it)
        m_Language = New clsControlLanguageHelper(MainLanguage, Me, Nothing)

        ' Setup UI
        SetupStatusbar()
        SetupMenus()
        SetupToolbars()

        'Search the MDI Client
        For Each ctrl In Controls
            ' Only the first MdiClient found is used.
            If TypeOf ctrl Is MdiClient Then
                m_MdiClient = CType(ctrl, MdiClient)
                m_MdiClient.BackColor = Color.White
                Exit For
            End If
        Next


        m_ErrorMonitorAddinId = CStr(PWUtil4.clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, RegPath, CREGERRORINDICATOR, "Addin", ""))
        m_ErrorMonitorAddinUiTyp = CType(PWUtil4.clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, RegPath, CREGERRORINDICATOR, "UiTyp", 0), PWID.QuaneVelEnumUserinterfaceType)
        m_ErrorMonitorAddinUiTypInfo = CStr(PWUtil4.clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, RegPath, CREGERRORINDICATOR, "UiTypInfo", ""))

        '---- Window is created, disable function for showing the main window later than processing the message queue
        m_FormInit = True
        PWPOWindowCol.AddEventSink(Me)

        PWBO.AddEventSink(Me)

        PWBOAction.AddEventSink(Me)

        PWBO.Project.AddEventSink(Me)

        CType(PWPO, IQuaneVelProgramParameter).AddEventSink(Me)

        MainLanguage.Add(Me)

        m_InstanceCommunicationWindow = New frmInstanceCommunicationWindow()
        ' Showing the window once creates its handle; it is then hidden and stays invisible.
        m_InstanceCommunicationWindow.Show()
        m_InstanceCommunicationWindow.Visible = False

        'Read the last opend files from registry
        Cnt = 1
        ' Reads FILE1 up to FILE5 into slots 1 to 5 and stops at the first empty value, so a gap
        ' hides every later entry.
        Do
            Tmp = clsRegistry.GetSettingExt(RegPath, CPREVFILES, CFILE & Trim(Str(Cnt)), "")
            If Tmp = "" Then Exit Do
            m_RecentFiles(CInt(Cnt)) = Tmp
            Cnt = Cnt + 1
        Loop While Cnt <= 5

        'Update recent files menu
        UpdateRecentFiles()

        'Show Error
        PWBOError.AddEventSink(Me)
        ' The error timer and tooltip are started only when errors already exist at start-up.
        If PWBOError.ErrorCount > 0 Then
            timError.Enabled = True
            SetErrorTooltip()
        End If

        ' If not set by program start up then check command line for defaultview
        If DefaultViewFlag = False Then
            If m_CmdLine.GetCmdLineEntry(CCMDLINE_DEFAULTVIEW) IsNot Nothing Then
                DefaultViewFlag = True
            End If
        End If

        ' In default view the three parameters are reset and applied at once; the flag also skips
        ' loading the saved layout below, and it is cleared after project loading.
        If DefaultViewFlag Then
            ProgramParameterShowStatusbar.ResetToDefault()
            ProgramParameterShowMenubar.ResetToDefault()
            ProgramParameterClassicView.ResetToDefault()

            DoOnSetParameter()
        End If

        If m_CmdLine.GetCmdLineEntry(CCMDLINE_PROT) IsNot Nothing Then
            m_FileLog = New clsFileLogging()
        End If

        ' In sandbox mode the last project is never reloaded.
        If Not SandboxMode Then
            If ProgramParameterProjectReload.Value And LastProject <> "" Then
                ProjectFile = LastProject
            End If
        End If

        LastParam = m_CmdLine.GetCmdLineEntry(CCMDLINE_PROJECT)
        ' A PROJECT entry on the command line overrides the reloaded last project.
        If Not (LastParam Is Nothing) Then
            ProjectFile = LastParam.Value
        End If

        LastParam = m_CmdLine.GetCmdLineEntry(CCMDLINE_TEMPLATE)
        If Not (LastParam Is Nothing) Then
            TemplateFile = LastParam.Value
        End If

        ' Check for exclusive addin mode
        InfoApp = m_CmdLine.GetCmdLineEntry(CCMDLINE_MANU)
        EpApp = m_CmdLine.GetCmdLineEntry("EP")
        addinApp = m_CmdLine.GetCmdLineEntry(CCMDLINE_ADDIN)

        'Set is load layout to prevent DockStateChange Event
        LayoutIsLoading = True

        'Set formstyle to show the mainform
        Me.WindowState = FormWindowState.Normal
        modWindow.WindowRestoreScreenPosition(Me)

        LayoutIsLoading = False

        'Init Tollstrips 
        SetToolStripsDefaultLayout()

        If Not m_ExclusiveAddinMode Then
            'Load Layout
            If Not DefaultViewFlag Then
                Call clsProfile.LoadToolStripsLayout()

                DockingLoaded = clsProfile.LoadDockingLayout()
                ' Tabbed layout is tried first and classic MDI layout only as a fallback; if
                ' neither loads, TabbedMDI stays True.
                TabbedMDI = True
                If DockingLoaded Then

                    If clsProfile.LoadTabbedLayout() Then
                        UpdateTabManager(False)
                    ElseIf clsProfile.IsLoadableClassicMDILayout() Then
                        TabbedMDI = False
                        Dim TmpClassicMDIProfile As clsProfile = ProfileCol.InitClassicMDIProfile(Nothing)
                        TmpClassicMDIProfile.LoadClassicMDILayout()
                    End If

                End If

                RemoveEmptyTabPages()
                RemoveEmptyContents()
            Else
                DockingLoaded = False
            End If


            ' Without a saved docking layout, or in default view, the two default frame windows
            ' are opened instead.
            If DockingLoaded = False Then
                PWPOUiKernel.ShowWindow(Me, QuaneVelEnumUserinterfaceType.eUiTypFrame, CCLASSID_WND_PROJECT)
                PWPOUiKernel.ShowWindow(Me, QuaneVelEnumUserinterfaceType.eUiTypFrame, CCLASSID_WND_DEVICECATALOGUE)
            End If
        End If

        ' Projects are opened only when none of MANU, EP or ADDIN is on the command line.
        If InfoApp Is Nothing And EpApp Is Nothing And addinApp Is Nothing Then

            'Command line open a project file
            If TemplateFile <> "" Then
                If clsFile.FileExist(TemplateFile) Then
                    NewProject = False
                    PWBOAction.OpenProject(TemplateFile, QuaneVelEnumSaveMode.eModeSaveAs)
                End If
            Else
                If ProjectFile <> "" Then
                    If clsFile.FileExist(ProjectFile) Then
                        'Init
                        NewProject = False
                        PWBOAction.OpenProject(ProjectFile, QuaneVelEnumSaveMode.eModeSaveAs)
                    End If
                End If
            End If
        End If

        'Show start up wizard
        DefaultViewFlag = False

        ' The wizard's result decides whether this method still counts the project as new.
        If NewProject = True Then
            Dim StartUpWizard As New clsStartupWizard(m_CmdLine)
            NewProject = StartUpWizard.ShowStartUpWizard(m_RecentFiles)
        End If

        ' When a project was opened instead, OnOpenProject raises OnInitialisedFinished.
        If NewProject Then
            'Handle Interface OnInitialisedFinished, After New Project
            m_OnInitializedFinishedCalled = True

            For Each Ui In PWPO.UiCallbackCol

                Ui.OnInitialisedFinished()

            Next
        End If

        ' The form is shown only after layout and project handling are complete.
        Me.Show()

    End Sub

    ' Where the platform raises no activation, the first showing closes the start screen.
    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        MyBase.OnShown(e)
        If m_FormInit Then OnActivated(e)
    End Sub

    ' Mono on X11 gives a window created minimized (the designer's state, which OnLoad sets back)
    ' the iconic start state, so a window manager would show the main window as an icon.
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            If Environment.OSVersion.Platform = PlatformID.Unix Then cp.Style = cp.Style And Not &H20000000
            Return cp
        End Get
    End Property

    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        MyBase.OnActivated(e)

        'Were we called because of a OnLogIn after LogOut ?
        If m_FormInit Then
            m_FormInit = False

            'Close start, now we can show the main form
            StartForm.Close()
            StartForm.Dispose()
            StartForm = Nothing
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            ' While a node connection is active, the system's power broadcast query is answered
            ' with the deny value instead of reaching the base handler, so a suspend request is
            ' refused; without a connection the message is processed normally.
            Case 536 ' WM_POWERBROADCAST
                If m_Connected Then
                    ' BROADCAST_QUERY_DENY
                    m.Result = New IntPtr(1112363332)
                Else
                    MyBase.WndProc(m)
                End If

            Case 274 ' WM_SYSCOMMAND
                ' Only the close command is intercepted; when HandleCloseApp returns False the
                ' message is dropped, which cancels the close. Every other system command passes
                ' through.
                If m.WParam.ToInt32() = 61536 Then ' SC_CLOSE
                    If HandleCloseApp() Then
                        MyBase.WndProc(m)
                    End If
                Else
                    MyBase.WndProc(m)
                End If

            Case 17 ' WM_QUERYENDSESSION
                If HandleCloseApp() Then
                    MyBase.WndProc(m)
                Else
                    ' A zero result refuses the end of the session, so logoff or shutdown waits
                    ' while HandleCloseApp declines to close.
                    m.Result = New IntPtr(0)
                End If

            Case 16 ' WM_CLOSE
                ' Closing is cancelled by simply not passing the message on; the user can be asked
                ' before the window goes.
                If HandleCloseApp() Then
                    MyBase.WndProc(m)
                End If

            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

#End Region


End Class
