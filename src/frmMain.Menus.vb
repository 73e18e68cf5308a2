' Builds and drives the main form's menu bar. The Create*Menu routines make ToolStripMenuItems,
' register each one under a key with AddMenu and attach them to stripMenu or a parent drop-down.
' Click handlers mostly forward to PWBOAction, ProfileCol or other form routines, wrapped in
' modDebug.TraceIn/TraceOut, and any exception goes to ShowExeption. The Toolbars and Profile
' drop-downs are rebuilt each time they open, from the toolbar panels and from ProfileCol. Form
' fields shared across calls include m_RecentFiles with mnRecentFiles (slots 1 to 5),
' m_ProfileListCol (the profile items added last time) and m_DeviceMenuNode.
#Region " Option Statements "
Option Explicit On

#End Region

#Region " Imports "
Imports System.IO
Imports PWUtil4

#End Region

Partial Friend Class frmMain

    '#Region " Private Members "

    '1 String property for each window to be opened

    '#End Region

    '#Region " Menu Configuration "

    '#Region " File Menu (mnFile) "
    '#End Region

    '#Region " Edit Menu (mnEdit) "
    '#End Region

    '#Region " View Menu (mnView) "
    '#End Region

    '#Region " Project Menu (mnProject) "
    '#End Region

    '#Region " Profile Menu (mnProfil) "
    '#End Region

    '#Region " Device Menu (mnDegive) "

    '#End Region

    '#End Region


    '#Region " Public Subs "
    Private Sub UpdateRecentFiles()
        ' Shows one menu entry for each non-empty slot of m_RecentFiles (1 to 5) and hides the
        ' rest. The separator is shown only if at least one slot is filled.
        Dim i As Integer
        Dim flagVisibleRecentFilesSep As Boolean
        Dim flagShowRecentFiles As Boolean
        Dim strFile As String

        ' flagShowRecentFiles is set again in both branches for every slot, so only the separator
        ' flag needs a starting value.
        flagVisibleRecentFilesSep = False
        For i = 1 To 5
            strFile = m_RecentFiles(i)
            If strFile <> "" Then
                flagVisibleRecentFilesSep = True
                flagShowRecentFiles = True
                ' Str gives a leading space for positive numbers, so LTrim is needed. For i = 3
                ' the text starts "&3 ", and the ampersand makes the digit the access key. Mid
                ' shortens the directory part, and the bare file name is appended after " ... \".
                mnRecentFiles(i).Text = "&" & LTrim(Str(i)) & " " _
                    & Mid(clsFile.GetPath(strFile), 1, C_IMAGEINDEX_CONNECT) & " ... \" & clsFile.StripPath(strFile)
            Else
                flagShowRecentFiles = False
            End If
            ' Empty slots are hidden rather than removed, so the index of mnRecentFiles(i) always
            ' matches m_RecentFiles(i), and mnFiles_Click depends on that.
            mnRecentFiles(i).Visible = flagShowRecentFiles
        Next i
        mnRecentFilesSep.Visible = flagVisibleRecentFilesSep
    End Sub
    '#End Region

    '#Region " Private Subs "


    '#Region " Menu File (mnFile) "
    Private Sub mnNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            ' The empty name and ASKUSER mode are passed on to PWBOAction.NewProject unchanged;
            ' this handler does nothing else.
            PWBOAction.NewProject("", PWID.QuaneVelEnumSaveMode.ASKUSER)

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub

    Private Sub mnClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            ' Makes the same call as mnNew_Click, with the same arguments.
            PWBOAction.NewProject("", PWID.QuaneVelEnumSaveMode.ASKUSER)

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub


    Private Sub mnExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        HandleCloseApp()
    End Sub

    Private Sub mnFiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            '*
            '* Opens a recently used project
            '*
            Dim intIndex As Long
            Dim lngIndexRecentFiles As Long

            ' The timer created here is handed to TraceOut at the end of the handler.
            Dim trace As PWUtil4.clsTimeMeasure = New PWUtil4.clsTimeMeasure()

            modDebug.TraceIn()

            ' Zero means "no matching item". It stays zero if the sender is not one of the five
            ' recent-file items, and then nothing is opened.
            lngIndexRecentFiles = 0
            For intIndex = 1 To 5
                ' Finds the item by object identity, which works because UpdateRecentFiles keeps
                ' the item array and the file slots aligned by index. For example, a click on the
                ' second item gives index 2 and opens m_RecentFiles(2).
                If eventSender Is mnRecentFiles(CInt(intIndex)) Then
                    lngIndexRecentFiles = intIndex
                    Exit For
                End If
            Next
            If lngIndexRecentFiles > 0 Then
                PWBOAction.OpenProject(m_RecentFiles(CInt(lngIndexRecentFiles)), PWID.QuaneVelEnumSaveMode.ASKUSER)
            End If

            modDebug.TraceOut(trace)
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub

    Private Sub mnOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            ' Passes an empty name, unlike mnFiles_Click, which passes a stored path.
            PWBOAction.OpenProject("", PWID.QuaneVelEnumSaveMode.ASKUSER)

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub

    Private Sub mnOpenTemplate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            PWBOAction.OpenTemplate(PWID.QuaneVelEnumSaveMode.ASKUSER)

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub

    Private Sub mnSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            ' Passes the current project's name. mnSaveAs_Click makes the same call with an empty
            ' name.
            PWBOAction.SaveProject(PWBO.Project.Name)

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub

    Private Sub mnSaveTemplate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            PWBOAction.SaveTemplate()

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub

    Private Sub mnSaveAs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            PWBOAction.SaveProject("")

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub
    '#End Region

    '#Region " Menu Edit (mnEdit) "
    Private Sub CreateEditMenu()
        ' Because this local is always False, every And with it gives False. Undo, Redo, Cut, Copy
        ' and Paste are therefore created disabled whatever m_UserRoleFlag(3) holds.
        Dim ENABLELAYERTABS As Boolean = False

        mnEdit = New ToolStripMenuItem("&" & m_Language.GetString("mnEdit"))
        AddMenu("mnEdit", mnEdit)
        stripMenu.Items.Add(mnEdit)

        mnUndo = New ToolStripMenuItem("&" & m_Language.GetString("mnUndo"))
        AddMenu("mnUndo", mnUndo)
        mnUndo.Enabled = m_UserRoleFlag(3) And ENABLELAYERTABS
        ' Undo and Redo have no click handler and are also hidden, so they stay invisible in the
        ' menu.
        mnUndo.Visible = False
        mnEdit.DropDownItems.Add(mnUndo)

        mnRedo = New ToolStripMenuItem("&" & m_Language.GetString("mnRedo"))
        AddMenu("mnRedo", mnRedo)
        mnRedo.Enabled = m_UserRoleFlag(3) And ENABLELAYERTABS
        mnRedo.Visible = False
        mnEdit.DropDownItems.Add(mnRedo)

        mnCut = New ToolStripMenuItem("&" & m_Language.GetString("mnCut"), Nothing, AddressOf mnCut_Click)
        AddMenu("mnCut", mnCut)
        mnCut.Enabled = m_UserRoleFlag(3) And ENABLELAYERTABS
        mnEdit.DropDownItems.Add(mnCut)

        mnCopy = New ToolStripMenuItem("&" & m_Language.GetString("mnCopy"), Nothing, AddressOf mnCopy_Click)
        AddMenu("mnCopy", mnCopy)
        mnCopy.Enabled = m_UserRoleFlag(3) And ENABLELAYERTABS
        mnEdit.DropDownItems.Add(mnCopy)

        mnPaste = New ToolStripMenuItem("&" & m_Language.GetString("mnPaste"), Nothing, AddressOf mnPaste_Click)
        AddMenu("mnPaste", mnPaste)
        mnPaste.Enabled = m_UserRoleFlag(3) And ENABLELAYERTABS
        mnEdit.DropDownItems.Add(mnPaste)

    End Sub
    Private Sub mnPaste_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            ' Nothing can be pasted without a clipboard node. The currently selected project node
            ' is passed as the target.
            If PWBO.SelectedClipboardNode Is Nothing Then
                Exit Sub
            End If

            AddClipboardDevice(PWBO.SelectedProjectNode, PWBO.SelectedClipboardNode)


            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub

    Private Sub mnCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            If PWBO.SelectedProjectNode Is Nothing Then
                Exit Sub
            End If

            ' The wait cursor is reset on the normal path and in the Catch block, so a failure
            ' does not leave it showing.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            DirectCast(PWBO.Clipboard, PWID.IQuaneVelProjectInt).AddProjectNode(PWBO.SelectedProjectNode)

            System.Windows.Forms.Cursor.Current = Cursors.Default
            modDebug.TraceOut()
        Catch exc As System.Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ShowExeption(exc)
        End Try
    End Sub

    Private Sub mnCut_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            If PWBO.SelectedProjectNode Is Nothing Then
                Exit Sub
            End If

            ' The node is deleted only when adding it to the clipboard reports success, so a
            ' failed copy never removes the original.
            If DirectCast(PWBO.Clipboard, PWID.IQuaneVelProjectInt).AddProjectNode(PWBO.SelectedProjectNode) Then
                DeleteDevice(PWBO.SelectedProjectNode, False)
            End If

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub
    '#End Region

    '#Region " Menü View (mnView) "
    Private Sub CreateViewMenu()
        Dim strRegistryPathCommonCompany As String = QuaneVel.LocalMachineRegistryPath

        mnView = New ToolStripMenuItem("&Ansicht")
        AddMenu("mnView", mnView)
        stripMenu.Items.Add(mnView)

        mnToolbars = New ToolStripMenuItem("&Symbolleisten")
        AddHandler mnToolbars.DropDownOpening, AddressOf mnToolbars_DropDownOpening
        AddMenu("mnToolbars", mnToolbars)
        mnView.DropDownItems.Add(mnToolbars)
        ' This placeholder separator is removed when mnToolbars_DropDownOpening clears and
        ' rebuilds the list.
        mnToolbars.DropDownItems.Add(New ToolStripSeparator)

        ' The menu check mark and the status bar visibility both start from the same program
        ' parameter.
        mnStatusBar = New ToolStripMenuItem("Stat&usleiste", Nothing, AddressOf mnStatusBar_Click)
        AddMenu("mnStatusBar", mnStatusBar)
        mnStatusBar.Checked = ProgramParameterShowStatusbar.Value
        stripStatus.Visible = ProgramParameterShowStatusbar.Value
        mnView.DropDownItems.Add(mnStatusBar)

        ' F2 opens the project window and F3 opens the device catalogue; both handlers go through
        ' ShowStdWindow.
        mnProjectWindow = New ToolStripMenuItem("&Projektfenster", imgIcons16.Images(C_IMAGEINDEX_PROJECT), AddressOf mnProjectWindow_Click, System.Windows.Forms.Keys.F2)
        AddMenu("mnProjectWindow", mnProjectWindow)
        mnView.DropDownItems.Add(mnProjectWindow)

        mnCatalogue = New ToolStripMenuItem("&Gerätekatalog", imgIcons16.Images(C_IMAGEINDEX_DEVICECAT), AddressOf mnCatalogue_Click, System.Windows.Forms.Keys.F3)
        AddMenu("mnCatalogue", mnCatalogue)
        mnView.DropDownItems.Add(mnCatalogue)

        UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MENUWINDOW)
    End Sub

    Public Sub mnStatusBar_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Only the parameter is flipped here. Applying the change is left to
        ' PWPO.ValidateProgamParameterUpdate.
        ProgramParameterShowStatusbar.Value = Not ProgramParameterShowStatusbar.Value()
        PWPO.ValidateProgamParameterUpdate()
    End Sub

    Private Sub mnToolbars_DropDownOpening(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim menuItemToolbar As ToolStripMenuItem
        Dim toobarPanel As ToolStripPanel
        Dim toobar As ToolStrip
        Dim intToolBarArea As TabAlignment
        Dim i As Integer
        Dim toolbarInPanel As ToolStrip

        Try
            modDebug.TraceIn()

            ' The list is rebuilt from scratch each time it opens, so toolbars that were moved
            ' between panels or added since are always current.
            mnToolbars.DropDownItems.Clear()

            ' This walks the four TabAlignment values in order Top, Bottom, Left, Right, mapping
            ' each one to its ToolStripPanel.
            For intToolBarArea = TabAlignment.Top To TabAlignment.Right
                If intToolBarArea = TabAlignment.Top Then
                    toobarPanel = ToolStripPanelTop
                ElseIf intToolBarArea = TabAlignment.Bottom Then
                    toobarPanel = ToolStripPanelBottom
                ElseIf intToolBarArea = TabAlignment.Left Then
                    toobarPanel = ToolStripPanelLeft
                Else 'TabAlignment.Right
                    toobarPanel = ToolStripPanelRight
                End If

                ' Rows is zero-based, so index i - 1 is used. A panel with no rows skips the loop.
                For i = 1 To toobarPanel.Rows.Length
                    For Each toobarPanelControl As Control In toobarPanel.Rows(i - 1).Controls
                        ' Every control in a panel row is treated as a ToolStrip. A control of any
                        ' other type would throw, and the Catch block would report it.
                        toolbarInPanel = DirectCast(toobarPanelControl, ToolStrip)
                        ' The menu strip itself sits in a panel but is left out, so it cannot be
                        ' hidden from this list.
                        If Not toolbarInPanel Is stripMenu Then
                            menuItemToolbar = New ToolStripMenuItem(toolbarInPanel.Text, Nothing, AddressOf mnToolbar_Click)
                            toobar = System.Windows.Forms.ToolStripManager.FindToolStrip(toolbarInPanel.Name)


                            If Not toobar Is Nothing Then
                                ' The check mark follows the toolbar found by name through
                                ' ToolStripManager. If none is found, the item stays unchecked.
                                menuItemToolbar.Checked = toobar.Visible
                            End If

                            mnToolbars.DropDownItems.Add(menuItemToolbar)
                            'und noch die ID des Toolbars im Tag der Menüitems speichern:
                            menuItemToolbar.Tag = toolbarInPanel.Name
                        End If
                    Next
                Next
            Next

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub

    Public Sub mnToolbar_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If TypeOf (eventSender) Is ToolStripMenuItem Then
            Dim id As String
            Dim toolbarops As clsProgramParameterToolbar
            ' The Tag holds the toolbar name written when the drop-down was built. It is the key
            ' into ProgramParameterToolbarCol.
            id = CStr(DirectCast(eventSender, ToolStripMenuItem).Tag)

            'Die Program Parameter wird dadurch auch automatisch ausgelöst...:
            toolbarops = CType(ProgramParameterToolbarCol.Item(id), clsProgramParameterToolbar)
            ' A name with no entry in the collection is ignored silently.
            If Not toolbarops Is Nothing Then
                'Togglen des Zustands
                toolbarops.Value = Not toolbarops.Value()
                PWPO.ValidateProgamParameterUpdate()
            End If
        End If
    End Sub

    Public Sub mnProjectWindow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Passes the menu item, the window class id and the form's field for that window to
        ' ShowStdWindow.
        ShowStdWindow(mnProjectWindow, CCLASSID_WND_PROJECT, m_WndProject)
    End Sub

    Public Sub mnCatalogue_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ShowStdWindow(mnCatalogue, CCLASSID_WND_DEVICECATALOGUE, m_WndDeviceCatalogue)
    End Sub

    '#End Region

    '#Region " Menu Project (mnProject) "
    Private Sub CreateProjectMenu()
        ' Upload and Download start disabled. Only UpdateProjectMenu can enable them, once a
        ' suitable device is present.
        Dim flagEnable As Boolean = False

        mnProject = New ToolStripMenuItem("&" & m_Language.GetString("mnProject"))
        AddMenu("mnProject", mnProject)
        stripMenu.Items.Add(mnProject)

        mnUpload = New ToolStripMenuItem("&" & m_Language.GetString("mnUpload"), Nothing, AddressOf mnUpload_Click)
        AddMenu("mnUpload", mnUpload)
        mnUpload.Enabled = (flagEnable And m_UserRoleFlag(3))
        mnProject.DropDownItems.Add(mnUpload)

        mnDownload = New ToolStripMenuItem("&" & m_Language.GetString("mnDownload"), Nothing, AddressOf mnDownload_Click)
        AddMenu("mnDownload", mnDownload)
        mnDownload.Enabled = (flagEnable And m_UserRoleFlag(3))
        mnProject.DropDownItems.Add(mnDownload)

        mnGetDeviceStatesCompleteProject = New ToolStripMenuItem("&Get device states for complete project", Nothing, AddressOf mnProjDiagnoseScan_Click)
        AddMenu("mnGetDeviceStatesCompleteProject", mnGetDeviceStatesCompleteProject)
        ' The scan entry is enabled only while IsAtLeastOneNodeConnected(False) returns True at
        ' the time the menu is built.
        mnGetDeviceStatesCompleteProject.Enabled = IsAtLeastOneNodeConnected(False)
        mnProject.DropDownItems.Add(mnGetDeviceStatesCompleteProject)

        mnProject.DropDownItems.Add(New ToolStripSeparator)

        mnPrint = New ToolStripMenuItem("&" & m_Language.GetString("mnPrint"), imgIcons16.Images(C_IMAGEINDEX_PRINT), AddressOf mnPrint_Click, System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P)
        AddMenu("mnPrint", mnPrint)
        mnPrint.Enabled = True
        mnProject.DropDownItems.Add(mnPrint)

        mnProfile = New ToolStripMenuItem("&" & m_Language.GetString("mnProfile"), imgIcons16.Images(C_IMAGEINDEX_PROFILE))
        AddMenu("mnProfile", mnProfile)
        mnProfile.Enabled = True
        mnProject.DropDownItems.Add(mnProfile)
        ' The profile list is filled when this drop-down opens. The two fixed entries added below
        ' always stay above it.
        AddHandler mnProfile.DropDownOpening, AddressOf mnProfile_DropDownOpening

        mnProfileAddModify = New ToolStripMenuItem("&" & m_Language.GetString("mnProfileAddModify"), Nothing, AddressOf mnProfileAddModify_Click)
        AddMenu("mnProfileAddModify", mnProfileAddModify)
        mnProfileAddModify.Enabled = True
        mnProfile.DropDownItems.Add(mnProfileAddModify)

        mnProfileRenameDelete = New ToolStripMenuItem("Umbe&nennen / Löschen", Nothing, AddressOf mnProfileRenameDelete_Click)
        AddMenu("mnProfileRenameDelete", mnProfileRenameDelete)
        mnProfileRenameDelete.Enabled = True
        mnProfile.DropDownItems.Add(mnProfileRenameDelete)

        UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MENUPROJECT)

    End Sub


    ''' <summary>
    ''' Enables Upload and Download when at least one project node supports the upload use case and
    ''' user role flag 3 is set. With removeflag True, the node whose id equals projnodeid is
    ''' skipped. For example, for nodes A and B with only A supporting upload, removing A leaves
    ''' both items disabled.
    ''' </summary>
    Private Sub UpdateProjectMenu(ByVal removeflag As Boolean, ByVal projnodeid As String)
        Dim PN As PWID.IQuaneVelProjectNode
        Dim Catalogue As PWID.IQuaneVelCatalogueNode
        Dim PNC As PWID.IQuaneVelProjectNodeCollection = Nothing
        Dim PR As PWID.IQuaneVelProject = Nothing
        Dim i As Integer
        Dim flagEnable As Boolean = False

        ' Without a project or a node collection, flagEnable stays False and both items are
        ' disabled.
        If Not PWBO Is Nothing Then
            PR = PWBO.Project
            If Not PR Is Nothing Then
                'Geräte hinzugefügt....
                PNC = PR.Collection
            End If
        End If

        If Not PNC Is Nothing Then
            flagEnable = False
            'wenn mind. ein Device im Project ist, sind Upload etc. wieder freigegeben...
            For i = 1 To PNC.Count
                PN = PNC.Item(i)
                ' A missing node ends the scan early, so any later nodes are not checked.
                If PN Is Nothing Then Exit For
                If removeflag AndAlso projnodeid = PN.id Then
                    PN = Nothing
                End If
                If Not PN Is Nothing Then
                    Catalogue = PN.CatalogueObject
                    ' A node without a catalogue object also ends the scan, leaving flagEnable as
                    ' it was (False at this point).
                    If Catalogue Is Nothing Then Exit For
                    ' Upload and download are both enabled by upload support alone; the upload
                    ' is the only use case checked.
                    If Catalogue.UseCaseSupported(PWID.QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseUploadDevice) Then
                        flagEnable = True
                        Exit For
                    End If
                End If
            Next
        End If
        mnUpload.Enabled = ((m_UserRoleFlag(3)) And flagEnable)
        mnDownload.Enabled = ((m_UserRoleFlag(3)) And flagEnable)
    End Sub

    Private Sub mnUpload_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Nothing is passed as the node argument for the menu version of upload; download does the
        ' same below, with True as its second argument.
        UploadDevice(Nothing)
    End Sub
    Public Sub mnDownload_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        DownloadDevice(Nothing, True)
    End Sub

    Private Sub mnPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        PrintProject()
    End Sub

    ''' <summary>
    ''' Removes the profile items added last time, which m_ProfileListCol tracks, and then lists the
    ''' non-default profiles again. If the limit is 10 and there are 12 such profiles, entries 1 to
    ''' 10 are shown, followed by a separator and a "more profiles" entry that opens the load
    ''' dialog.
    ''' </summary>
    Private Sub mnProfile_DropDownOpening(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim menuItemProfileN As ToolStripItem
        Dim counterAllProfiles As Integer
        Dim counterNonDefaultProfiles As Integer
        Dim nameProfile As String


        Try
            modDebug.TraceIn()

            'Clear all former Profile Menus
            For counterAllProfiles = 1 To m_ProfileListCol.Count
                ' Removing only the tracked items keeps the fixed Add/Modify and Rename/Delete
                ' entries in place.
                mnProfile.DropDownItems.Remove(m_ProfileListCol.Item(counterAllProfiles))
            Next
            'and clear also the corresponding collection
            m_ProfileListCol = New clsCollection

            'Are there any non-default profiles existing?
            If ProfileCol.NonDefaultProfilesCount > 0 Then

                'Add the separator 
                menuItemProfileN = New ToolStripSeparator
                mnProfile.DropDownItems.Add(menuItemProfileN)
                ' Each separator is tracked as well, so the next opening removes it too.
                m_ProfileListCol.Add(menuItemProfileN)

                'Add the non-default profiles upto a maximum of 10
                counterNonDefaultProfiles = 0
                For counterAllProfiles = 1 To CInt(ProfileCol.Count)
                    'Don't display the default profile
                    If Not clsProfileCollection.IsDefaultProfile(ProfileCol.Item(counterAllProfiles).Name) Then
                        ' Entries are numbered by their position among non-default profiles, not
                        ' by their index in ProfileCol, so the numbers run 1, 2, 3 with no gaps.
                        counterNonDefaultProfiles += 1
                        nameProfile = ProfileCol.Item(counterAllProfiles).Name
                        menuItemProfileN = mnProfile.DropDownItems.Add(counterNonDefaultProfiles.ToString & "  " & nameProfile, Nothing, AddressOf mnProfileN_Click)
                        ' The Tag holds the profile name that mnProfileN_Click loads.
                        menuItemProfileN.Tag = nameProfile
                        m_ProfileListCol.Add(menuItemProfileN)
                        ' Stops adding entries once CMENU_PROFILE_MAX_COUNT entries are shown.
                        If counterNonDefaultProfiles >= CMENU_PROFILE_MAX_COUNT Then
                            Exit For
                        End If
                    End If
                Next

                'Should there be more than 10 non-default profiles present
                If ProfileCol.NonDefaultProfilesCount > CMENU_PROFILE_MAX_COUNT Then
                    menuItemProfileN = New ToolStripSeparator
                    mnProfile.DropDownItems.Add(menuItemProfileN)
                    m_ProfileListCol.Add(menuItemProfileN)

                    menuItemProfileN = New ToolStripMenuItem(m_Language.GetString("mnAdditionalProfiles", "&Weitere Profile..."), Nothing, AddressOf mnProfileLoad_Click)
                    menuItemProfileN.Enabled = True
                    mnProfile.DropDownItems.Add(menuItemProfileN)
                    m_ProfileListCol.Add(menuItemProfileN)
                End If

            End If

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub
    Private Sub mnProfileAddModify_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            ProfileCol.OpenAddModifyProfileDlg()
            ' The project toolbar is refreshed after the dialog closes, because profiles may have
            ' been added or changed.
            UpdateProjectToolbar()

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub
    Private Sub mnProfileLoad_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            ProfileCol.OpenLoadProfileDlg()

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub
    Private Sub mnProfileRenameDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            ProfileCol.OpenRenameDeleteProfileDlg()
            ' Refreshed for the same reason after profiles are renamed or deleted.
            UpdateProjectToolbar()

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub
    Private Sub mnProfileN_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            modDebug.TraceIn()

            ' The sender's Tag is the profile name set in mnProfile_DropDownOpening. An empty
            ' string goes as the second argument.
            ProfileCol.LoadProfile(CStr(DirectCast(eventSender, ToolStripItem).Tag), "")

            modDebug.TraceOut()
        Catch exc As System.Exception
            ShowExeption(exc)
        End Try
    End Sub
    '#End Region

    '#Region " Menu Device (mnDevice) "

    ''' <summary>
    ''' Only called from modus in order to reset menu
    ''' </summary>
    Friend Sub ResetDeviceMenu()
        ' Empties the device drop-down. Items added to it later are not kept across this call.
        mnDevice.DropDownItems.Clear()
    End Sub

    Private Sub CreateDeviceMenu()
        ' The device menu is created without items; its contents depend on its DropDownOpening
        ' handler.
        mnDevice = New ToolStripMenuItem("&Gerätedaten")
        AddHandler mnDevice.DropDownOpening, AddressOf mnDeviceMain_DropDownOpening
        AddMenu("mnDevice", mnDevice)
        stripMenu.Items.Add(mnDevice)

    End Sub

    Private Sub NewDeviceMenu(ByVal node As PWID.IQuaneVelProjectNode)
        ' Only stores the node in m_DeviceMenuNode; no menu items are changed here.
        m_DeviceMenuNode = node

    End Sub

    '#End Region

End Class
