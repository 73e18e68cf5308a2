' Handles callbacks from the kernel's error handler, window collection and project nodes for the
' main form, and keeps its menus, toolbars, status icons and progress display in step with them.
' Most public On* handlers first check that the form is not being disposed, then run a private Do*
' worker directly or queue it on the form's thread with BeginInvoke when InvokeRequired is true.
' ShowMdiWindow either reuses a matching window from PWPO.WindowCol or creates a new one under a
' fresh GUID. CreateProgress, SetProgress, GetProgress and RemoveProgress share per-id values in
' m_ProgressCol. Update reloads every language-dependent text and then refreshes the UI parts
' built from those texts.
Option Strict Off
Option Explicit On

Imports PWID
Imports System.Threading

Partial Friend Class frmMain

#Region "Progress Control"
    ''' <summary>
    ''' Same parameters as ShowMdiWindow plus the id for the new window. The BeginInvoke call below
    ''' passes its five arguments in this order, so the order must stay the same.
    ''' </summary>
    Private Delegate Function ShowMdiWindowDelegate(ByVal src As PWID.IQuaneVelDescriptor, ByVal typ As PWID.QuaneVelEnumUserinterfaceType, ByVal typinfo As String, ByVal id As String, ByRef canceled As Boolean) As String
    ''' <summary>
    ''' Returns the id of the shown window. When the call comes from another thread, it returns a
    ''' GUID generated here before the window exists. It returns "" when BeginInvoke gives Nothing
    ''' or when an exception is caught, because hr starts as "".
    ''' </summary>
    Friend Function ShowMdiWindow(ByVal src As PWID.IQuaneVelDescriptor, ByVal typ As PWID.QuaneVelEnumUserinterfaceType, ByVal typinfo As String, ByRef canceled As Boolean) As String
        Dim hr As String = ""
        Try
            TraceIn()
            Dim cuif As PWID.IQuaneVelWindow
            cuif = Nothing
            Dim col As PWUtil4.clsCollection = PWPO.WindowCol
            Dim i As Int64
            For i = 1 To col.Count
                Dim win As PWID.IQuaneVelWindow = col.Item(i)
                ' A window matches only if its Source is the same object as src and both UiTypInfo
                ' and UiTyp are equal. Only the first match is used.
                If win.Source Is src And win.UiTypInfo = typinfo And win.UiTyp = typ Then
                    ' ExtractPrintWindowId receives a copy, so typinfo is still passed unchanged
                    ' to IntShowMdiWindow below.
                    Dim dummy As String = typinfo
                    Dim clsid As String = ExtractPrintWindowId(dummy, Nothing, "", "")

                    ' An existing project or device print window is not reused. It is unloaded and
                    ' cuif stays Nothing, so a fresh window is created below. Any other match is
                    ' reused.
                    If clsid = CCLASSID_WND_PRINTPROJECT _
                    Or clsid = CCLASSID_WND_PRINTDEVICE Then
                        win.Unload()
                        Exit For
                    End If

                    cuif = win
                    Exit For

                End If
            Next i
            col = Nothing

            If cuif Is Nothing Then
                ' The creating thread is identified by m_Thread rather than InvokeRequired. On
                ' that thread the window is created at once; otherwise the GUID is fixed here so
                ' the caller can use the id before the queued creation runs.
                If m_Thread Is Thread.CurrentThread Then
                    hr = IntShowMdiWindow(src, typ, typinfo, PWUtil4.clsGuid.GetGuid, canceled)
                Else
                    hr = PWUtil4.clsGuid.GetGuid
                    ' BeginInvoke only queues the call, so hr is the GUID that the queued
                    ' IntShowMdiWindow will receive as id. It is not the result of that call.
                    If Me.BeginInvoke(m_ShowMdiWindowDelegate, New Object() {src, typ, typinfo, hr, canceled}) Is Nothing Then
                        hr = ""
                    End If
                End If
            Else
                ' A matching window is reused rather than duplicated. It is brought up and every
                ' callback that implements IQuaneVelUIKernelEvents5 is told about it.
                cuif.Show()
                ' For a reused window the returned id is the window's own descriptor id, not a new
                ' GUID.
                Dim id As String = DirectCast(cuif, PWID.IQuaneVelDescriptor).id
                Dim uic As PWID.IQuaneVelUIKernelEvents
                ' Only callbacks that also implement IQuaneVelUIKernelEvents5 are told. Others in
                ' PWPO.UiCallbackCol are skipped.
                For Each uic In PWPO.UiCallbackCol
                    If TypeOf uic Is PWID.IQuaneVelUIKernelEvents5 Then
                        DirectCast(uic, PWID.IQuaneVelUIKernelEvents5).OnShowWindow(id, cuif, True)
                    End If
                Next uic
                hr = id
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

        Return hr
    End Function

    ''' <summary>
    ''' Returns the first frmPWStdForm child window in PWPOWindowCol that holds the focus, tested
    ''' according to its window style. It returns Nothing when none qualifies or when an exception
    ''' is caught.
    ''' </summary>
    Friend Function GetActiveWindow() As PWID.IQuaneVelWindow
        Try
            TraceIn()

            'search classic MDI window
            Dim i As Integer
            Dim win As frmPWStdForm
            For i = 1 To PWPOWindowCol.Count
                If TypeOf PWPOWindowCol.Item(i) Is frmPWStdForm Then
                    win = PWPOWindowCol.Item(i)
                    If win.ChildWindow Then
                        ' Classic MDI: the window counts as active only if its MDIChild contains
                        ' the focus.
                        If win.CurrentPWWinStyle = frmPWStdForm.PWWinStyle.pwsClassicMDI Then
                            If win.MDIChild.ContainsFocus = False Then
                                Continue For
                            End If
                            GetActiveWindow = win
                            Exit Function
                        ElseIf win.CurrentPWWinStyle = frmPWStdForm.PWWinStyle.pwsTabbedMDI Then
                            ' Tabbed MDI: the tab group must contain the focus and this window's
                            ' tab page must be the active page. Either failing skips the window.
                            If tabgrpMain.ContainsFocus = False Or win.TabPage Is tabgrpMain.ActiveTabPage = False Then
                                Continue For
                            End If
                            GetActiveWindow = win
                            Exit Function
                        ElseIf win.CurrentPWWinStyle = frmPWStdForm.PWWinStyle.pwsDocking Then
                            ' Docking: a window without ParentWindowContent is never returned.
                            ' Otherwise its parent content must contain the focus and show this
                            ' window's content as current.
                            If IsNothing(win.Content.ParentWindowContent) = False Then
                                If win.Content.ParentWindowContent.ContainsFocus = False Or win.Content Is win.Content.ParentWindowContent.CurrentContent = False Then
                                    Continue For
                                End If
                                GetActiveWindow = win
                                Exit Function
                            End If
                        End If
                    End If
                End If
            Next

            TraceOut()
            Return Nothing
        Catch ex As Exception
            ShowExeption(ex)
            Return Nothing
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Does not block. It returns Nothing when asyncresult is Nothing, which happens when
    ''' CreateProgress did not queue a control, and also while the queued creation has not
    ''' completed. Callers must retry later to get the control.
    ''' </summary>
    Friend Function GetProgress(ByVal asyncresult As IAsyncResult) As ctrlProgress
        Dim hr As ctrlProgress = Nothing

        If asyncresult IsNot Nothing Then
            If asyncresult.IsCompleted Then
                hr = EndInvoke(asyncresult)
            End If
        End If

        Return hr
    End Function

    ''' <summary>
    ''' The progress value for id is registered at 0 in every case. The progress control is created
    ''' on the form's thread only when ProgramParameterShowProgressWindow is set; otherwise Nothing
    ''' is returned. The result is meant for GetProgress.
    ''' </summary>
    Friend Function CreateProgress(ByVal id As String, ByVal title As String) As IAsyncResult
        Dim hr As IAsyncResult = Nothing
        m_ProgressCol.Add(CSng(0), id)
        If CBool(ProgramParameterShowProgressWindow.Value) Then
            hr = Me.BeginInvoke(m_CreateProgressDelegate, New Object() {id, title})
        End If
        Return hr
    End Function

    ''' <summary>
    ''' IntRemoveProgress always runs on the form's thread, queued when the caller is on another
    ''' thread.
    ''' </summary>
    Friend Sub RemoveProgress(ByVal id As String, ByVal ctrl As ctrlProgress)
        If Me.InvokeRequired Then
            Me.BeginInvoke(m_RemoveProgressDelegate, New Object() {id, ctrl})
        Else
            IntRemoveProgress(id, ctrl)
        End If
    End Sub

    ''' <summary>
    ''' Entries in m_ProgressCol are keyed by id, so a new value is stored by removing the old entry
    ''' and adding it again. For example, SetProgress("x", 0.5) replaces the 0 that CreateProgress
    ''' stored for "x". The display is then refreshed on the form's thread.
    ''' </summary>
    Friend Sub SetProgress(ByVal id As String, ByVal progress As Single)
        m_ProgressCol.Remove(id)
        m_ProgressCol.Add(progress, id)
        If Me.InvokeRequired Then
            Me.BeginInvoke(m_UpdateProgressDelegate)
        Else
            IntUpdateProgress()
        End If
    End Sub


#Region "MainMenuDescriptor"
    ''' <summary>
    ''' Maps a menu type to one of the form's top-level menu items. pacmnuSelectDevice and any type
    ''' not listed return Nothing.
    ''' </summary>
    Public ReadOnly Property MainMenu(ByVal typ As PWID.QuaneVelEnumMenuTyp) As System.Windows.Forms.ToolStripMenuItem
        Get
            Dim hr As ToolStripMenuItem = Nothing

            ' ignore the return value in case of SelectContract, SelectDevice or SelectPlant
            Select Case typ
                Case PWID.QuaneVelEnumMenuTyp.pacmnuFile : hr = Me.mnFile
                Case PWID.QuaneVelEnumMenuTyp.pacmnuProject : hr = Me.mnProject
                Case PWID.QuaneVelEnumMenuTyp.pacmnuExtras : hr = Me.mnExtras
                Case PWID.QuaneVelEnumMenuTyp.pacmnuSelectDevice
                Case PWID.QuaneVelEnumMenuTyp.pacmnuView : hr = Me.mnView
                Case PWID.QuaneVelEnumMenuTyp.pacmnuHelp : hr = Me.mnHelp
                Case PWID.QuaneVelEnumMenuTyp.pacmnuDevice : hr = Me.mnDevice
            End Select

            ' return the menu
            Return hr
        End Get
    End Property
#End Region

#Region "Device Bar"

    ''' <summary>
    ''' A new ContextMenuStrip is built for every call, so the entries always reflect the node's
    ''' current state.
    ''' </summary>
    Public Sub ShowDevicePopup(ByVal node As PWID.IQuaneVelProjectNode)
        Dim menu As New ContextMenuStrip

        Call SetDeviceMenu(menu.Items, node, False)

        ShowContextMenu(menu)
    End Sub

#End Region

#Region "Plant Bar"
    ''' <summary>
    ''' Same as ShowDevicePopup but filled from SetPlantNodeMenu for a plant node.
    ''' </summary>
    Public Sub ShowPlantPopup(ByVal node As PWID.IQuaneVelPlantNode3)
        Dim menu As New ContextMenuStrip

        Call SetPlantNodeMenu(menu.Items, node)

        ShowContextMenu(menu)
    End Sub
#End Region

#Region "Language"
    ''' <summary>
    ''' Reads the id through the IQuaneVelDescriptor implementation, so it returns
    ''' CCLASSID_WND_MAIN.
    ''' </summary>
    Public ReadOnly Property ID() As String
        Get
            Return DirectCast(Me, PWID.IQuaneVelDescriptor).id
        End Get
    End Property

    ''' <summary>
    ''' Does nothing while the form is disposing. Each GetString call gets a key and a German
    ''' default text.
    ''' </summary>
    Public Sub Update() Implements PWUtil4.IPWLanguage.Update
        If Me.Disposing Then
            Exit Sub
        End If

        Dim menu As frmMain.MENU_DESC
        Dim counter As Long
        Dim toolbar As frmMain.TOOLBAR_DESC
        Dim text As String
        Dim strip As frmMain.TOOLSTRIP_DESC

        ' update language object
        m_Language.Update()

        ' load language dependent texte
        m_ErrorStr = m_Language.GetString("Error", "Gerätefehler")
        m_ErrorMonitorStr = m_Language.GetString("ErrorMonitor", "&Fehler Monitor")
        m_NonameFileStr = m_Language.GetString("NonameFile", "<NONAME>")
        ' general menus
        m_MenuConnectStr = m_Language.GetString("MenuConnect", "&Verbindung aufbauen")
        m_MenuDisconnectStr = m_Language.GetString("MenuDisconnect", "Verbindung &trennen")
        m_MenuWriteDeviceStr = m_Language.GetString("MenuWriteDevice", "Daten in Gerät schrei&ben")
        m_MenuReadDeviceStr = m_Language.GetString("MenuReadDevice", "Daten aus Gerät &lesen")
        m_MenuAdditionalFuncStr = m_Language.GetString("MenuAdditionalFunc", "&Weitere Funktionen")
        m_MenuPrintStr = m_Language.GetString("MenuPrint", "Druc&ken")
        m_MenuAddStr = m_Language.GetString("MenuAdd", "&Gerät hinzufügen")
        m_MenuExchangeStr = m_Language.GetString("MenuExchange", "Gerät aus&tauschen")
        m_MenuDeleteStr = m_Language.GetString("MenuDelete", "Gerä&t entfernen")
        m_MenuPropertiesStr = m_Language.GetString("MenuProperties", "&Eigenschaften")
        m_MenuWritefileStr = m_Language.GetString("MenuWritefile", "Gerätedaten in Datei &schreiben")
        m_MenuGetDeviceStateStr = m_Language.GetString("MenuGetDeviceState", "Gerätestatus lesen")
        ' devive main menu
        m_MenuDeviceStr = m_Language.GetString("MenuPlantDevice", "&Gerät")
        m_MenuPlantConnectStr = m_Language.GetString("MenuPlantConnect", "&Verbindung zu den Gerät(en) des Knotens aufbauen")
        m_MenuPlantDisconnectStr = m_Language.GetString("MenuPlantDisconnect", "Verbindung zu den Gerät(en) des Knotens &trennen")
        m_MenuPlantWriteDeviceStr = m_Language.GetString("MenuPlantWriteDevice", "Daten in Gerät(e) des Knotens schrei&ben")
        m_MenuPlantReadDeviceStr = m_Language.GetString("MenuPlantReadDevice", "Daten aus Gerät(en) des Knotens &lesen")
        m_MenuPlantAddIconStr = m_Language.GetString("MenuPlantIconAdd", "&Icon hinzufügen")
        m_MenuPlantDeleteIconStr = m_Language.GetString("MenuPlantIconDelete", "Icon ent&fernen")
        m_MenuPlantAddStr = m_Language.GetString("MenuPlantAdd", "&Knoten hinzufügen")
        m_MenuPlantDeleteStr = m_Language.GetString("MenuPlantDelete", "Kno&ten entfernen")
        ' plant card
        m_MenuPlantReadDeviceStatesStr = m_Language.GetString("MenuPlantReadDeviceStates", "Gerätestatus aus Geräten des gewählten Knoten lesen")
        ' tabbed MDI context menu
        tabgrpMain.CloseMenuText = m_Language.GetString("TabbedMDICloseMenu", "S&chliessen")
        tabgrpMain.ProminentMenuText = m_Language.GetString("TabbedMDIProminentMenu", "&Hervorstehend")
        tabgrpMain.RebalanceMenuText = m_Language.GetString("TabbedMDIRebalanceMenu", "&Ausgleichen")
        tabgrpMain.MovePreviousMenuText = m_Language.GetString("TabbedMDIMovePrevMenu", "&Vorigen veschieben")
        tabgrpMain.MoveNextMenuText = m_Language.GetString("TabbedMDIMoveNextMenu", "&Nächsten veschieben")
        tabgrpMain.NewVerticalMenuText = m_Language.GetString("TabbedMDINewVertMenu", "Neu &senkrecht")
        tabgrpMain.NewHorizontalMenuText = m_Language.GetString("TabbedMDINewHorizMenu", "Neu &waagerecht")
        m_DiagnosisScanActiveStr = m_Language.GetString("DiagnosisScanActive", "Scan läuft gerade")

        ' menus
        For counter = 1 To m_MenuCol.Count
            menu = m_MenuCol.Item(counter)
            ' Each registered menu descriptor supplies its own key and default, so menus added to
            ' m_MenuCol are translated here without further code.
            menu.menu.Text = m_Language.GetString(menu.name, menu.defvalue)
        Next counter

        ' tool strips
        For counter = 1 To m_ToolStripCol.Count
            strip = m_ToolStripCol.Item(counter)
            strip.strip.Text = m_Language.GetString(strip.name, strip.deftext)
        Next counter

        ' toolbar items: text and tooltip separated by "|"
        For counter = 1 To m_ToolbarCol.Count
            toolbar = m_ToolbarCol.Item(counter)
            ' The looked-up value has the form text|tooltip, for example "Open|Open project".
            ' NextString supplies the part before "|" as the item text, and what it leaves in text
            ' is used as the tooltip.
            text = m_Language.GetString(toolbar.name, toolbar.deftext & "|" & toolbar.deftooltip)
            toolbar.menu.Text = PWUtil4.clsStringUtil.NextString(text, "|", "", False)
            toolbar.menu.ToolTipText = text
        Next counter

        ' These refresh UI parts that were built from the strings loaded above, so they must come
        ' after the loading.
        UpdateProjectToolbar()
        UpdateAddinMenus()
        NewDeviceMenu(PWBO.SelectedProjectNode)
        stiUserRole.Text = PWBO.UserName
        SetErrorTooltip()
        SetFilename()
        ' The memory message control may not exist yet, so it is only updated when it is present.
        If m_MemoryMessageControl IsNot Nothing Then
            m_MemoryMessageControl.SetLanguage()
        End If
    End Sub

#End Region

#Region "Errorhandler events"
    ''' <summary>
    ''' Runs on the form's thread. It stops timError and shows the active error icon while
    ''' PWBOError.ErrorCount is above 0, otherwise the inactive icon.
    ''' </summary>
    Private Sub DoOnAcknowledge()
        Try
            TraceIn()
            ' if MainWindow is loading or has been unloaded, do not continue!
            If Not Me.Disposing And Not Me.IsDisposed Then
                timError.Enabled = False
                If PWBOError.ErrorCount > 0 Then
                    stiError.Image = imgStatusbar.Images(CSTATUSICON_ERROR_ACTIVE)
                Else
                    stiError.Image = imgStatusbar.Images(CSTATUSICON_ERROR_INACTIVE)
                End If
                SetErrorTooltip()
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Private Delegate Sub DoOnAcknowledgeDelegate()

    Private Sub DoOnAdd()
        Try
            TraceIn()
            ' if MainWindow is loading or has been unloaded, do not continue!
            If Not Me.Disposing And Not Me.IsDisposed Then
                ' Only enables timError and refreshes the tooltip. The status icon is not changed
                ' here.
                timError.Enabled = True
                SetErrorTooltip()
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Private Delegate Sub DoOnAddDelegate()

    Private Sub DoOnClear()
        Try
            TraceIn()
            ' if MainWindow is loading or has been unloaded, do not continue!
            If Not Me.Disposing And Not Me.IsDisposed Then
                ' After a clear, the inactive icon is set without looking at ErrorCount.
                timError.Enabled = False
                stiError.Image = imgStatusbar.Images(CSTATUSICON_ERROR_INACTIVE)
                SetErrorTooltip()
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Private Delegate Sub DoOnClearDelegate()

    ''' <summary>
    ''' The disposal test comes before any marshaling. Queuing on a disposed form would fail, and
    ''' the worker repeats the test for calls queued earlier.
    ''' </summary>
    Public Sub OnAcknowledge() Implements PWID.IQuaneVelErrorhandlerEvents.OnAcknowledge
        Try
            TraceIn()
            If Not Me.Disposing And Not Me.IsDisposed Then
                If Me.InvokeRequired Then
                    Me.BeginInvoke(New DoOnAcknowledgeDelegate(AddressOf DoOnAcknowledge))
                Else
                    DoOnAcknowledge()
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The id of the added error is not used. Only the general error state is refreshed.
    ''' </summary>
    Public Sub OnAdd(ByVal id As String) Implements PWID.IQuaneVelErrorhandlerEvents.OnAdd
        Try
            TraceIn()
            If Not Me.Disposing And Not Me.IsDisposed Then
                If Me.InvokeRequired Then
                    Me.BeginInvoke(New DoOnAddDelegate(AddressOf DoOnAdd))
                Else
                    DoOnAdd()
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnClear() Implements PWID.IQuaneVelErrorhandlerEvents.OnClear
        Try
            TraceIn()
            If Not Me.Disposing And Not Me.IsDisposed Then
                If Me.InvokeRequired Then
                    Me.BeginInvoke(New DoOnClearDelegate(AddressOf DoOnClear))
                Else
                    DoOnClear()
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
#End Region

#Region "Descriptor"
    Public ReadOnly Property IQuaneVelDescriptor_id() As String Implements PWID.IQuaneVelDescriptor.id
        Get
            Dim hr As String = CCLASSID_WND_MAIN
            Return hr
        End Get
    End Property

    Public ReadOnly Property typ() As PWID.QuaneVelEnumObjectTyp Implements PWID.IQuaneVelDescriptor.typ
        Get
            Dim hr As PWID.QuaneVelEnumObjectTyp = PWID.QuaneVelEnumObjectTyp.QuaneVelEnumObjectTypPaCtrl
            Return hr
        End Get
    End Property

    Public ReadOnly Property version() As String Implements PWID.IQuaneVelDescriptor.version
        Get
            ' A fixed four-part version string built from literal numbers.
            Return (4).ToString() & "." & (1).ToString() & "." & (0).ToString() & "." & (54).ToString()
        End Get
    End Property
#End Region

#Region "Window collection events"
    ''' <summary>
    ''' Reacts only to custom windows whose UiTypInfo is the project or device catalogue class id.
    ''' It checks the matching menu and toolbar items and stores the window id in m_WndProject or
    ''' m_WndDeviceCatalogue.
    ''' </summary>
    Private Sub DoOnAddWindow(ByVal pwwnd As PWID.IQuaneVelWindow)
        Try
            TraceIn()
            ' if MainWindow is loading or has been unloaded, do not continue!
            If Not Me.Disposing And Not Me.IsDisposed Then
                If pwwnd.UiTyp = PWID.QuaneVelEnumUserinterfaceType.pactwuiCustom Then
                    Select Case pwwnd.UiTypInfo
                        Case CCLASSID_WND_PROJECT ' project window
                            mnProjectWindow.Checked = True
                            ToolbarItemProject.Checked = True
                            m_WndProject = pwwnd.id
                        Case CCLASSID_WND_DEVICECATALOGUE ' catalogue window
                            mnCatalogue.Checked = True
                            ToolbarItemDeviceCatalogue.Checked = True
                            m_WndDeviceCatalogue = pwwnd.id
                    End Select
                End If
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Private Delegate Sub DoOnAddWindowDelegate(ByVal pwwnd As PWID.IQuaneVelWindow)

    ''' <summary>
    ''' Unchecks the same menu and toolbar items that DoOnAddWindow checked, for the same two window
    ''' kinds.
    ''' </summary>
    Private Sub DoOnRemoveWindow(ByVal pwwnd As PWID.IQuaneVelWindow)
        Try
            TraceIn()
            ' if MainWindow is loading or has been unloaded, do not continue!
            If Not Me.Disposing And Not Me.IsDisposed Then
                If pwwnd.UiTyp = PWID.QuaneVelEnumUserinterfaceType.pactwuiCustom Then
                    Select Case pwwnd.UiTypInfo
                        Case CCLASSID_WND_PROJECT ' project window
                            mnProjectWindow.Checked = False
                            ToolbarItemProject.Checked = False
                        Case CCLASSID_WND_DEVICECATALOGUE ' catalogue window
                            mnCatalogue.Checked = False
                            ToolbarItemDeviceCatalogue.Checked = False
                    End Select
                End If
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Private Delegate Sub DoOnRemoveWindowDelegate(ByVal pwwnd As PWID.IQuaneVelWindow)

    Public Sub IQuaneVelWindowCollectionEvents_OnAdd(ByVal index As Object) Implements PWID.IQuaneVelWindowCollectionEvents.OnAdd
        Try
            TraceIn()
            Dim dummy As PWID.IQuaneVelWindow

            ' if MainWindow is loading or has been unloaded, do not continue!
            If Not Me.Disposing And Not Me.IsDisposed Then
                ' The window is looked up by index on the calling thread, so the queued worker
                ' receives the window object itself rather than an index.
                dummy = PWPOWindowCol.Item(index)

                If Me.InvokeRequired = True Then
                    Me.BeginInvoke(New DoOnAddWindowDelegate(AddressOf DoOnAddWindow), New Object() {dummy})
                Else
                    DoOnAddWindow(dummy)
                End If
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnRemove(ByVal index As Object) Implements PWID.IQuaneVelWindowCollectionEvents.OnRemove
        Try
            TraceIn()
            Dim dummy As PWID.IQuaneVelWindow

            ' if MainWindow is loading or has been unloaded, do not continue!
            If Not Me.Disposing And Not Me.IsDisposed Then
                ' The window is looked up by the given index before marshaling, as in the add
                ' handler.
                dummy = PWPOWindowCol.Item(index)

                If Me.InvokeRequired = True Then
                    Me.BeginInvoke(New DoOnRemoveWindowDelegate(AddressOf DoOnRemoveWindow), New Object() {dummy})
                Else
                    DoOnRemoveWindow(dummy)
                End If
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub


#End Region

#Region "Project Node Events"
    ''' <summary>
    ''' Rebuilds the device menu and toolbar for node, which may be Nothing. Cut and copy are
    ''' enabled only when m_UserRoleFlag(3) is set, a node exists and its catalogue object supports
    ''' pactwucCreateProjectDevice. For example, a node whose CatalogueObject is Nothing leaves both
    ''' disabled.
    ''' </summary>
    Private Sub DoOnSelectProjectNode(ByVal node As PWID.IQuaneVelProjectNode)
        Try
            TraceIn()

            ' update device menu
            NewDeviceMenu(node)

            ' update device toolbar
            UpdateDeviceToolbar(node)

            ' call to enable or disable the DTM depending on the node 
            ' with dtm node class or not
            Dim device As PWID.IQuaneVelCatalogueNode
            Dim useCaseSupport As Boolean
            Dim nodeExists As Boolean = Not node Is Nothing
            If (nodeExists) Then
                device = node.CatalogueObject
                useCaseSupport = Not device Is Nothing
                If (useCaseSupport) Then
                    useCaseSupport = device.UseCaseSupported(PWID.QuaneVelEnumDeviceUseCase.pactwucCreateProjectDevice)
                End If
            Else
                useCaseSupport = False
            End If

            ' for cut & copy: enable for each node selection
            Me.mnCut.Enabled = m_UserRoleFlag(3) And nodeExists And (useCaseSupport)
            Me.mnCopy.Enabled = m_UserRoleFlag(3) And nodeExists And (useCaseSupport)

            TraceOut()
        Catch ex As Exception
            ' A NullReferenceException is dropped without being shown; every other exception is
            ' shown.
            If TypeOf ex Is NullReferenceException Then
                ' Old version error 1856499
            Else
                ShowExeption(ex)
            End If
        End Try
    End Sub
    Private Delegate Sub DoOnSelectProjectNodeDelegate(ByVal node As PWID.IQuaneVelProjectNode)

    ''' <summary>
    ''' Paste is enabled only when m_UserRoleFlag(3) is set and node is not Nothing.
    ''' </summary>
    Private Sub DoOnSelectClipboardNode(ByVal node As PWID.IQuaneVelProjectNode)
        ' call to enable or disable the paste operation whether
        ' the clipboard contains a node for pasting or not
        Try
            TraceIn()
            Dim clipboardNodeExists As Boolean = Not node Is Nothing
            Me.mnPaste.Enabled = (m_UserRoleFlag(3)) And clipboardNodeExists
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnSelectCatalogueNode(ByVal node As PWID.IQuaneVelCatalogueNode) Implements PWID.IQuaneVelKernelEvents.OnSelectCatalogueNode

    End Sub

    ''' <summary>
    ''' Moves this form's event sink from the previously selected node, found again through
    ''' m_SelectedNodeId, to the new node. Only the selected node's OnCaption and the other node
    ''' events then reach the form. This happens on the calling thread; only the menu and toolbar
    ''' update is marshaled.
    ''' </summary>
    Public Sub OnSelectProjectNode(ByVal node As PWID.IQuaneVelProjectNode) Implements PWID.IQuaneVelKernelEvents.OnSelectProjectNode
        ' update all menu and toolbars
        Try
            TraceIn()
            Dim dummy As PWID.IQuaneVelProjectNode

            ' if MainWindow is loading or has been unloaded, do not continue!
            If Not Me.Disposing And Not Me.IsDisposed Then
                dummy = PWBO.Project.GetProjectNode(m_SelectedNodeId)
                If dummy IsNot Nothing Then
                    dummy.RemoveEventSink(Me)
                End If

                If node IsNot Nothing Then
                    m_SelectedNodeId = DirectCast(node, PWID.IQuaneVelDescriptor).id
                    node.AddEventSink(Me)
                Else
                    ' "" marks that no node is selected, so the next call finds no previous node
                    ' to detach from.
                    m_SelectedNodeId = ""
                End If

                If Me.InvokeRequired = True Then
                    Me.BeginInvoke(New DoOnSelectProjectNodeDelegate(AddressOf DoOnSelectProjectNode), New Object() {node})
                Else
                    DoOnSelectProjectNode(node)
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnSelectClipboardNode(ByVal node As PWID.IQuaneVelProjectNode) Implements PWID.IQuaneVelKernelEvents.OnSelectClipboardNode
        ' update the paste menu as depends from the clipboard state
        Try
            TraceIn()
            ' if MainWindow is loading or has been unloaded, do not continue!
            If Not Me.Disposing And Not Me.IsDisposed Then
                If Me.InvokeRequired Then
                    ' DoOnSelectProjectNodeDelegate is reused because DoOnSelectClipboardNode has
                    ' the same signature.
                    Me.BeginInvoke(New DoOnSelectProjectNodeDelegate(AddressOf DoOnSelectClipboardNode), New Object() {node})
                Else
                    DoOnSelectClipboardNode(node)
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnVisible(ByVal descriptor As PWID.IQuaneVelDescriptor, ByVal visible As Boolean) Implements PWID.IQuaneVelProjectNodeEvents.OnVisible
        Try
            TraceIn()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Public Sub OnCaption(ByVal descriptor As PWID.IQuaneVelDescriptor, ByVal caption As String) Implements PWID.IQuaneVelProjectNodeEvents.OnCaption
        Try
            TraceIn()
            ' Finds the device menu entry whose string Tag equals ID_PROPERTIES and renames it,
            ' for example "&Eigenschaften" plus " " plus the caption. The TypeOf test keeps
            ' non-string tags out of the comparison, and only the first match is renamed.
            For Each tbi As ToolStripItem In mnDevice.DropDownItems
                If TypeOf tbi.Tag Is String Then
                    If tbi.Tag = ID_PROPERTIES Then
                        tbi.Text = m_MenuPropertiesStr & " " & caption
                        Exit For
                    End If
                End If
            Next

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnChangeState(ByVal descriptor As PWID.IQuaneVelDescriptor, ByVal state As PWID.QuaneVelEnumNodeChangeState) Implements PWID.IQuaneVelProjectNodeEvents.OnChangeState
        Try
            TraceIn()

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Public Sub OnIcon(ByVal descriptor As PWID.IQuaneVelDescriptor, ByVal icon As System.Drawing.Icon) Implements PWID.IQuaneVelProjectNodeEvents.OnIcon
        Try
            TraceIn()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
#End Region
End Class
