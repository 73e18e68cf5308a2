' Menu commands of the main form: the device, plant and project handlers pass the selected project
' node or the remembered plant node on to shared handlers. The diagnosis scan opens a modal
' progress form with this form as its event sink. OnDiagnosisUpdate and OnDiagnosisUpdateFinished
' share m_AlreadyScannedDevicesCount, m_DiagnosisProjectNodesToScan and the progress objects, so
' the finish handler must reset them before another scan. The Extras, Window and Help menus are
' built in code, and the numbered window list is rebuilt each time the Window menu opens. Most
' handlers wrap their work in TraceIn/TraceOut and send exceptions to ShowExeption.
Option Strict Off
Option Explicit On

Imports PWID
Imports PWUtil4
Imports System
Imports System.Runtime.InteropServices
Imports Crownwood.DotNetMagic.Controls
Partial Friend Class frmMain

    '********************** Event Handler *************************

    '############# deviceMenu #################
    Private Sub mnDeviceUpload_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Reads from the device for the selected project node; apart from the command id, the
        ' third argument is the only difference from the write handler below.
        Try
            TraceIn()
            'DeviceMenu -> Read
            HandleDeviceMenu(ID_READDEVICE, PWBO.SelectedProjectNode, False)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Private Sub mnDeviceDownload_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            'DeviceMenu -> Write
            HandleDeviceMenu(ID_WRITEDEVICE, PWBO.SelectedProjectNode, True)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '############# plantMenu ##################
    Private Sub mnPlant_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            ' The plant command comes from the clicked item's Tag, so every plant menu item must
            ' carry its command there. A sender that is not a ToolStripMenuItem makes the cast
            ' throw, which lands in the Catch.
            Dim menu As ToolStripMenuItem = CType(eventSender, ToolStripMenuItem)
            'PlantMenu
            HandlePlantMenu(menu.Tag, m_CurPlantMenuNode) ' MainForm is implicit here (only because method is Part of mainForm)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '############# projectMenu##################

    Private Sub mnProjAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            AddDevice(PWBO.SelectedProjectNode)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub mnProjDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            DeleteDevice(PWBO.SelectedProjectNode, True)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub mnProjConnect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            ConnectDevice(PWBO.SelectedProjectNode)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub mnProjDisconnect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            DisconnectDevice(PWBO.SelectedProjectNode)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub mnProjDiagnoseScan_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            ' The progress form is keyed with the main form's descriptor id, and this form is
            ' registered as its event sink before ShowDialog, because ShowDialog blocks until the
            ' form closes. The field keeps the reference afterwards, which is why
            ' OnDiagnosisUpdateFinished checks IsDisposed and IsClosed before unloading it.
            m_DiagnosisScanProgressFrm = New frmProgress(CType(Me, PWID.IQuaneVelDescriptor).id)
            CType(m_DiagnosisScanProgressFrm, PWID.IQuaneVelWindow).AddEventSink(Me)
            m_DiagnosisScanProgressFrm.ShowDialog(Me)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps only device nodes whose online state is Connected or NotConnected and skips every
    ''' other type and state. The collection is read 1-based. With five nodes, three of them devices
    ''' and two of those in one of the two states, the result has length 2; with no match, Dim
    ''' result(-1) gives an empty array.
    ''' </summary>
    Private Function GetConnectedDeviceNodes(ByVal projectNodeCollection As PWID.IQuaneVelProjectNodeCollection) As PWID.IQuaneVelProjectNode()
        Dim lst As New Collection
        For i As Integer = 1 To projectNodeCollection.Count
            Dim projectNode As PWID.IQuaneVelProjectNode = projectNodeCollection.Item(i)
            'only devices 
            'online or offline device are diagnose relevant
            If projectNode.Typ = QuaneVelEnumProjectNodeTyp.pwfProjectDevice And _
                (projectNode.OnlineState = QuaneVelEnumNodeOnlineState.Connected Or _
                projectNode.OnlineState = QuaneVelEnumNodeOnlineState.NotConnected) Then
                lst.Add(projectNode)
            End If
        Next

        'create array
        Dim result(lst.Count - 1) As PWID.IQuaneVelProjectNode
        'fill array
        Dim j As Integer = 0
        ' A Collection cannot be returned as a typed array, so its items are copied in order into
        ' the array sized from lst.Count.
        For Each item As PWID.IQuaneVelProjectNode In lst
            result(j) = item
            j = j + 1
        Next

        Return result
    End Function

    ''' <summary>
    ''' Runs once per scanned node. The counter goes up before the percentage is worked out, so the
    ''' first update already counts its own node. With four nodes to scan, the third update gives 3
    ''' / 4 * 100 = 75.
    ''' </summary>
    Private Sub OnDiagnosisUpdate(ByVal sender As System.Object, ByVal e As PWID.IOnDiagnosisUpdateEventArgs)
        m_AlreadyScannedDevicesCount += 1
        Dim node As PWID.IQuaneVelProjectNode = CType(e.Node, PWID.IQuaneVelProjectNode)

        ' Without an explicit scan list, the denominator is the size of the whole project
        ' collection, which can include nodes that are not devices.
        Dim totalDeviceCount As Integer = PWBO.Project.Collection.Count
        'project node count to diagnose is given, otherwise number of devices in project tree
        If Not m_DiagnosisProjectNodesToScan Is Nothing Then totalDeviceCount = m_DiagnosisProjectNodesToScan.Length
        'calculate progress in percent
        Dim percent As Single = CType(m_AlreadyScannedDevicesCount / totalDeviceCount * 100, Single)
        ' The program parameter decides where the percentage appears: in the dedicated progress
        ' control with the node caption, or in the shared progress slot ID_DIAGNOSISSCAN_PROGRESS.
        ' OnDiagnosisUpdateFinished must remove the same one.
        If CType(ProgramParameterShowProgressWindow.Value, Boolean) Then
            If Not m_DiagnosisScanProgressCtrl Is Nothing Then m_DiagnosisScanProgressCtrl.SetProgress(percent, node.Caption)
        Else
            SetProgress(ID_DIAGNOSISSCAN_PROGRESS, percent)
        End If
        ' The modal progress form, when one exists, is updated as well, whichever display was
        ' chosen above.
        If Not m_DiagnosisScanProgressFrm Is Nothing Then CType(m_DiagnosisScanProgressFrm, IQuaneVelWindow).OnProgress(percent, node.Caption)
    End Sub

    ''' <summary>
    ''' Detaches both diagnosis events from PWBO, so no update that arrives after this point reaches
    ''' this form or changes the counters that are reset below.
    ''' </summary>
    Private Sub OnDiagnosisUpdateFinished(ByVal sender As System.Object, ByVal e As PWID.IOnDiagnosisUpdateFinishedEventArgs)
        Dim diagnosis As IQuaneVelDiagnosis = CType(PWBO, IQuaneVelDiagnosis)
        'remove all handler
        RemoveHandler diagnosis.OnDiagnosisUpdate, AddressOf OnDiagnosisUpdate
        RemoveHandler diagnosis.OnDiagnosisUpdateFinished, AddressOf OnDiagnosisUpdateFinished
        ' Removes the same progress display that OnDiagnosisUpdate chose. The control field is
        ' cleared so that a later update skips it instead of writing to a removed control.
        If CType(ProgramParameterShowProgressWindow.Value, Boolean) Then
            If Not m_DiagnosisScanProgressCtrl Is Nothing Then
                RemoveProgress(m_DiagnosisScanProgressCtrl.ProgressId, m_DiagnosisScanProgressCtrl)
                m_DiagnosisScanProgressCtrl = Nothing
            End If
        Else
            RemoveProgress(ID_DIAGNOSISSCAN_PROGRESS, Nothing)
        End If
        'reset progress information
        m_AlreadyScannedDevicesCount = 0
        ' With the list cleared, the next scan's updates fall back to the project collection count
        ' unless a new list is set first.
        m_DiagnosisProjectNodesToScan = Nothing
        ' AndAlso stops evaluation at the first failing check, so a form that is disposed or
        ' already closed is never asked to unload.
        If Not m_DiagnosisScanProgressFrm Is Nothing AndAlso Not m_DiagnosisScanProgressFrm.IsDisposed AndAlso Not m_DiagnosisScanProgressFrm.IsClosed Then
            CType(m_DiagnosisScanProgressFrm, IQuaneVelWindow).Unload()
        End If
    End Sub

    '############# ExtrasMenu##################
    Private Sub CreateExtrasMenu()
        ' Every caption is localized through m_Language and prefixed with "&" for a mnemonic, and
        ' AddMenu registers each item under its name.
        mnExtras = New ToolStripMenuItem("&" & m_Language.GetString("mnExtras"))
        AddMenu("mnExtras", mnExtras)
        stripMenu.Items.Add(mnExtras)
        mnUserManagement = New ToolStripMenuItem("&" & m_Language.GetString("mnUserManagement"), Nothing, AddressOf mnUserManagement_Click)
        AddMenu("mnUserManagement", mnUserManagement)
        ' User management needs the admin role and a non-empty prog id registered for the user
        ' management interface. Because And does not short-circuit, the prog id lookup runs for
        ' non-admins too.
        mnUserManagement.Enabled = m_UserRoleFlag(USERROLEADMIN) And PWUACtrlInf.GetUserInterfaceProgId(QuaneVelEnumUserinterfaceType.pwutPreDefFunc_UserManagement, "") <> ""
        mnExtras.DropDownItems.Add(mnUserManagement)

        ' Device catalogue administration and the add-in manager are enabled only for admins,
        ' while Options stays enabled for everyone.
        mnDeviceCatalogueAdministration = New ToolStripMenuItem("&" & m_Language.GetString("mnDeviceCatalogueAdministration"), Nothing, AddressOf mnDeviceCatalogueAdministration_Click)
        AddMenu("mnDeviceCatalogueAdministration", mnDeviceCatalogueAdministration)
        mnDeviceCatalogueAdministration.Enabled = m_UserRoleFlag(USERROLEADMIN)
        mnExtras.DropDownItems.Add(mnDeviceCatalogueAdministration)

        mnOptions = New ToolStripMenuItem("&" & m_Language.GetString("mnOptions"), Nothing, AddressOf mnOptions_Click)
        AddMenu("mnOptions", mnOptions)
        mnExtras.DropDownItems.Add(mnOptions)

        mnAddins = New ToolStripMenuItem("&" & m_Language.GetString("mnAddins"), Nothing, AddressOf mnAddins_Click)
        AddMenu("mnAddins", mnAddins)
        mnAddins.Enabled = m_UserRoleFlag(USERROLEADMIN)
        mnExtras.DropDownItems.Add(mnAddins)

        'ExtrasMenu Addins
        UpdateAddinMenu(QuaneVelEnumMenuTyp.pwmmExtras)
    End Sub

    Public Sub mnUserManagement_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        PWPOUiKernel.ShowModalWindow(PWUA, QuaneVelEnumUserinterfaceType.pwutPreDefFunc_UserManagement, "")
    End Sub

    ''' <summary>
    ''' Looks for a predefined add-in registered under CREGCATALOGUEADMIN. The lookup fills cptrType
    ''' and cptrProgId, which are then used to open that add-in's modal window. Without such an
    ''' add-in, the built-in device selector is shown instead and disposed after it closes.
    ''' </summary>
    Public Sub mnDeviceCatalogueAdministration_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Dim adn As clsAddinWrapper = Nothing
        Dim addinId As String = ""
        Dim cptrType As QuaneVelEnumUserinterfaceType
        Dim cptrProgId As String = ""
        adn = GetFunctionPredefinedAddIn(CREGCATALOGUEADMIN, addinId, cptrType, cptrProgId) 'Device Catalog Administration
        If Not adn Is Nothing Then
            PWPOUiKernel.ShowModalWindow(adn.Addin, cptrType, cptrProgId)
        Else
            Dim frmDevSelector As New frmDeviceSelector
            frmDevSelector.ShowDialog(MainForm)
            frmDevSelector.Dispose()
        End If

    End Sub
    Public Sub mnOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim frmOHandle As New frmOptions
        frmOHandle.ShowDialog()
        frmOHandle.Dispose()
    End Sub

    ''' <summary>
    ''' The add-in menus are rebuilt only when the result of ShowDialog converts to True; the dialog
    ''' is disposed either way.
    ''' </summary>
    Public Sub mnAddins_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim frmAddinHandle As New frmAddinManager
        If frmAddinHandle.ShowDialog Then
            UpdateAddinMenus()
        End If
        frmAddinHandle.Dispose()
    End Sub

    '############# WindowMenu ##################
    Private Sub CreateWindowMenuList()
        ' The list is rebuilt from scratch on each call: earlier entries come out of the drop-down
        ' through m_WindowMenuListCol, then every frmPWStdForm child window is counted. Only the
        ' first CMENU_WINDOW_MAX_COUNT windows get numbered entries; for example, 12 child windows
        ' with a limit of 9 give entries "&1" to "&9" and show the "more windows" item.
        Try
            TraceIn()
            Dim activeWin As IQuaneVelWindow
            Dim CurWindowId As String
            Dim curmenu As System.Windows.Forms.ToolStripMenuItem
            Dim pwin As IQuaneVelWindow
            Dim ufrm As frmPWStdForm
            Dim oldItemCounter, menCount As Integer

            'remove old entry
            For oldItemCounter = 1 To m_WindowMenuListCol.Count
                ' Without this removal, each opening of the menu would append another copy of the
                ' list after the separators.
                mnWindow.DropDownItems.Remove(CType(m_WindowMenuListCol.Item(oldItemCounter), System.Windows.Forms.ToolStripMenuItem))
            Next
            'create new empty list
            m_WindowMenuListCol = New clsCollection

            'save current window
            activeWin = MainForm.GetActiveWindow()
            'create new list
            menCount = 0

            ' Windows of other types and frmPWStdForm windows that are not child windows neither
            ' count nor appear.
            For i As Integer = 1 To PWPOWindowCol.Count
                If TypeOf PWPOWindowCol.Item(i) Is frmPWStdForm Then
                    ufrm = PWPOWindowCol.Item(i)
                    If ufrm.ChildWindow Then
                        menCount = menCount + 1
                        ' Windows beyond the limit are still counted, so the visibility checks
                        ' below can tell that the list was cut short.
                        If menCount <= CMENU_WINDOW_MAX_COUNT Then
                            'save window
                            pwin = CType(ufrm, PWID.IQuaneVelWindow)
                            'save current window-ID
                            CurWindowId = CType(pwin, PWID.IQuaneVelDescriptor).id
                            'add new menu-point
                            curmenu = New System.Windows.Forms.ToolStripMenuItem("&" & Trim(Str(menCount)) & " " & pwin.Caption)
                            ' Each entry gets the shared click handler, which finds its window
                            ' through the id stored in Tag.
                            AddHandler curmenu.Click, AddressOf mnWindowList_Click
                            'set mark if window = current window
                            If pwin Is activeWin Then
                                curmenu.Checked = True
                            End If
                            'show menu
                            mnWindow.DropDownItems.Add(curmenu)
                            ' mnWindowList_Click reads this Tag as the key into PWPOWindowCol, and
                            ' the same id keys the entry in m_WindowMenuListCol.
                            curmenu.Tag = CurWindowId
                            'add menu to menu-collection
                            m_WindowMenuListCol.Add(curmenu, CurWindowId, Nothing, Nothing)
                        End If
                    End If
                End If
            Next
            'Flags for limited list
            mnAdditionalWindowsSep.Visible = (menCount > CMENU_WINDOW_MAX_COUNT)
            mnAdditionalWindows.Visible = (menCount > CMENU_WINDOW_MAX_COUNT)
            ' The list separator shows only when at least one child window produced an entry.
            mnWindowListSep.Visible = (menCount > 0)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the Window menu with fixed captions. Its DropDownOpening hook refreshes the numbered
    ''' list right before display. The "more windows" item and both separators start hidden until
    ''' CreateWindowMenuList decides, and the numbered entries end up after mnWindowListSep because
    ''' Add appends at the end.
    ''' </summary>
    Private Sub CreateWindowMenu()

        mnWindow = New ToolStripMenuItem("&Fenster")
        AddHandler mnWindow.DropDownOpening, AddressOf mnWindow_DropDownOpening
        AddMenu("mnWindow", mnWindow)
        stripMenu.Items.Add(mnWindow)
        '********************************************************************************************************

        mnClassicMDI = New ToolStripMenuItem("&Klassische Ansicht", Nothing, AddressOf mnMDISwitch_Click)
        AddMenu("mnClassicMDI", mnClassicMDI)
        mnWindow.DropDownItems.Add(mnClassicMDI)

        '********************************************************************************************************
        mnWindow.DropDownItems.Add(New ToolStripSeparator())
        '********************************************************************************************************

        mnArrange = New ToolStripMenuItem("&Fenster anordnen", Nothing, AddressOf mnArrange_Click)
        ' Arranging applies only outside tabbed MDI and rebalancing only inside it, so exactly one
        ' of these two items is visible.
        mnArrange.Visible = Not TabbedMDI
        AddMenu("mnArrange", mnArrange)
        mnWindow.DropDownItems.Add(mnArrange)

        mnRebalance = New ToolStripMenuItem("&Ausgleichen", Nothing, AddressOf mnRebalance_Click)
        mnRebalance.Visible = TabbedMDI
        AddMenu("mnRebalance", mnRebalance)
        mnWindow.DropDownItems.Add(mnRebalance)

        mnNextWindow = New ToolStripMenuItem("&Nächstes Fenster", Nothing, AddressOf mnNextWindow_Click, Keys.F6)
        AddMenu("mnNextWindow", mnNextWindow)
        mnWindow.DropDownItems.Add(mnNextWindow)

        mnCloseAll = New ToolStripMenuItem("&Alle Fenster schließen", Nothing, AddressOf mnCloseAll_Click)
        AddMenu("mnCloseAll", mnCloseAll)
        mnWindow.DropDownItems.Add(mnCloseAll)
        '********************************************************************************************************
        mnAdditionalWindowsSep = New ToolStripSeparator()
        mnWindow.DropDownItems.Add(mnAdditionalWindowsSep)
        mnAdditionalWindowsSep.Visible = False

        mnAdditionalWindows = New ToolStripMenuItem("&Weitere Fenster...", Nothing, AddressOf mnAdditionalWindows_Click)
        AddMenu("mnAdditionalWindows", mnAdditionalWindows)
        mnAdditionalWindows.Visible = False
        mnWindow.DropDownItems.Add(mnAdditionalWindows)

        mnWindowListSep = New ToolStripSeparator()
        mnWindowListSep.Visible = False
        mnWindow.DropDownItems.Add(mnWindowListSep)

    End Sub
    Private Sub mnWindow_DropDownOpening(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            CreateWindowMenuList()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The MDI children are cascaded first, then every classic-MDI standard window that has a
    ''' non-empty DefaultMDISize gets that client size back; the others keep the size the cascade
    ''' gave them.
    ''' </summary>
    Public Sub mnArrange_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        'Standardfensteranordnung
        LayoutMdi(System.Windows.Forms.MdiLayout.Cascade)
        For i As Integer = 1 To PWPOWindowCol.Count
            If TypeOf PWPOWindowCol.Item(i) Is frmPWStdForm Then
                Dim frmWin As frmPWStdForm = PWPOWindowCol.Item(i)
                If frmWin.CurrentPWWinStyle = frmPWStdForm.PWWinStyle.pwsClassicMDI Then
                    If Not frmWin.DefaultMDISize.IsEmpty Then
                        frmWin.MDIChild.ClientSize = New System.Drawing.Size(CInt(frmWin.DefaultMDISize.Width), frmWin.DefaultMDISize.Height)
                    End If
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' When a prominent leaf is present it is reset first, so the rebalance then applies to the tab
    ''' group without it.
    ''' </summary>
    Public Sub mnRebalance_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        'Fensterausgleichen
        If tabgrpMain.RootSequence.ContainsProminent(True) = True Then
            tabgrpMain.ResetProminentLeaf()
        End If
        tabgrpMain.Rebalance()
    End Sub

    ''' <summary>
    ''' Walks the window collection from last to first. The first child window met becomes the
    ''' fallback, and once the active window has been passed, the next child window met is chosen.
    ''' With children A, B, C at positions 1 to 3: if B is active, the walk visits C, then B, then
    ''' picks A; if A is active, nothing follows it, so C is shown. With no child windows, nothing
    ''' is shown.
    ''' </summary>
    Public Sub mnNextWindow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            Dim curWin As IQuaneVelWindow = Nothing
            Dim setNext As Boolean = False
            Dim newWin As IQuaneVelWindow = Nothing
            Dim tempWin As IQuaneVelWindow
            Dim curStdWin As frmPWStdForm

            'get actual window
            curWin = GetActiveWindow()

            For i As Integer = PWPOWindowCol.Count To 1 Step -1
                If TypeOf PWPOWindowCol.Item(i) Is frmPWStdForm Then
                    curStdWin = PWPOWindowCol.Item(i)
                    tempWin = curStdWin
                    If curStdWin.ChildWindow Then
                        'first window in list
                        If newWin Is Nothing Then
                            newWin = tempWin
                        End If
                        'next window is the window after the current
                        If tempWin Is curWin Then
                            setNext = True
                        ElseIf setNext Then
                            newWin = tempWin
                            Exit For
                        End If
                    End If
                End If
            Next
            If Not newWin Is Nothing Then _
             newWin.Show()

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub mnCloseAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            ' Closes all windows through the form's shared CloseAllWindows routine.
            CloseAllWindows(False)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub mnMDISwitch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Switches to the opposite of the state shown by the item's check mark.
        SetClassicView(Not mnClassicMDI.Checked)
    End Sub

    ''' <summary>
    ''' An entry with an empty Tag does nothing. If the window lookup fails, for example because the
    ''' window closed after the list was built, the exception is swallowed and nothing is shown.
    ''' </summary>
    Private Sub mnWindowList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim CurWinColID As String = ""
        Dim menu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        CurWinColID = menu.Tag
        'is actual window
        If CurWinColID <> "" Then
            Dim WinToShow As IQuaneVelWindow = Nothing
            'get window
            Try
                WinToShow = PWPOWindowCol.Item(CurWinColID)
            Catch ex As Exception
            End Try
            'show actual window
            If Not WinToShow Is Nothing Then _
             WinToShow.Show()
        End If
    End Sub

    Public Sub mnAdditionalWindows_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim CurWindowId As String
        'show window list
        Dim frmWindowListHandle As New frmWindowList
        ' The value returned by the list dialog's ShowDialog is used as a window id; an empty
        ' value means that no window is shown.
        CurWindowId = frmWindowListHandle.ShowDialog
        'is actual window
        If Not CurWindowId = "" Then
            Dim WinToShow As IQuaneVelWindow = Nothing
            'get window
            Try
                WinToShow = PWPOWindowCol.Item(CurWindowId)
            Catch ex As Exception
            End Try
            'show actual window
            If Not WinToShow Is Nothing Then _
             WinToShow.Show()
        End If
        ' The dialog is disposed on both paths, whether or not a window was shown.
        frmWindowListHandle.Dispose()
    End Sub

    '############# HelpMenu ##################
    Private Sub CreateHelpMenu()

        ' Builds the Help menu with fixed captions, then appends the add-ins registered for the
        ' help menu.
        mnHelp = New ToolStripMenuItem("&Hilfe")
        AddMenu("mnHelp", mnHelp)
        stripMenu.Items.Add(mnHelp)
        '********************************************************************************************************

        mnContents = New ToolStripMenuItem("&Inhalt", Nothing, AddressOf mnContents_Click)
        AddMenu("mnContent", mnContents)
        mnHelp.DropDownItems.Add(mnContents)

        '********************************************************************************************************

        mnAbout = New ToolStripMenuItem("Info &über", Nothing, AddressOf mnAbout_Click)
        AddMenu("mnAbout", mnAbout)
        mnHelp.DropDownItems.Add(mnAbout)


        UpdateAddinMenu(QuaneVelEnumMenuTyp.pwmmHelp)

    End Sub

    Public Sub mnAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim frmHandle As Form = New frmAbout
        frmHandle.ShowDialog(MainForm)
        frmHandle.Dispose()
    End Sub

    Public Sub mnContents_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            ' Any earlier help window is closed before a new one is opened.
            CloseHelpWindow()

            If System.IO.File.Exists(QuaneVel.Path & MainLanguage.Helpfile) Then

                ' The help file path is built from the program path and the language's help file
                ' name, then opened through the shell with Process.Start; the returned process is
                ' kept in m_HelpProcess.
                m_HelpProcess = Process.Start(QuaneVel.Path & MainLanguage.Helpfile)

            Else ' kein Hilfefile vorhanden, tja
                ' Without a local help file, the version data is loaded. If it carries an HTML
                ' help link, frmHelpInfo is shown with it; otherwise the user is told that no help
                ' is installed.
                Dim pv As New QuaneVelVersion
                Dim vStr As String = ""
                LoadVersion(pv, vStr)
                If pv.htmlhelplink <> "" Then
                    frmHelpInfo.ShowDialog(pv)
                Else
                    ShowMessage(MSG_NOHELP_INSTALLED, QuaneVelEnumMessageTypes.Information, 0, "") 'Information fehlt
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Recursive depth-first walk over the plant tree. Each node's project node, when present, is
    ''' added to nodcol under its descriptor id. Children are visited (1-based) even when the node
    ''' itself has no project node, so project nodes deeper in the tree are still collected.
    ''' </summary>
    Private Sub GetProjectNodes(ByVal nodcol As clsCollection, ByVal node As IQuaneVelPlantNode3)
        If Not node.ProjectNode Is Nothing Then
            nodcol.Add(node.ProjectNode, CType(node.ProjectNode, PWID.IQuaneVelDescriptor).id, Nothing, Nothing)
        End If
        For i As Integer = 1 To node.Children.Count
            GetProjectNodes(nodcol, CType(node.Children.Item(i), PWID.IQuaneVelPlantNode3))
        Next i
    End Sub
#Region "Menus"

#End Region
End Class
