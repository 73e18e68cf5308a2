' Builds the main window's toolbars, File menu and status bar, keeps the project and plant
' selections in step with the active window, and sets which toolbar buttons are enabled. Each
' toolbar button and menu item is created here and recorded, with its default text, in
' m_ToolbarCol or m_MenuCol. Each built-in toolbar and the File menu then calls UpdateAddinMenu so
' addins can add their own items after the built-in ones. UpdateDeviceToolbar recalculates the
' device buttons from the selected project node, its catalogue use cases and the user role flags.
' Node tracking shares the flag m_TrackingProjNodeSuspended, which LayoutIsLoading sets while a
' layout loads and clears when loading ends.
#Region "Imports"

Imports System.IO
Imports System.ComponentModel
Imports PWUtil4.clsConstants
Imports PWUtil4

Imports PWUtil4.ButtonLibrary
Imports Crownwood.DotNetMagic
Imports Crownwood.DotNetMagic.Common
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Docking
Imports Crownwood.DotNetMagic.Forms
Imports Crownwood.DotNetMagic.Menus
Imports CWC = Crownwood.DotNetMagic.Common
Imports CWM = Crownwood.DotNetMagic.Menus


#End Region

Partial Friend Class frmMain

#Region "PrivateForms"


  ' ==============================================================
  Private Sub ShowStdWindow(ByVal menuitem As System.Windows.Forms.ToolStripMenuItem, ByVal clsid As String, ByRef wndid As String)
    ' Toggles a standard window from a checkable menu item, using the inverse of the item's
    ' current check state. When the item becomes checked, the kernel opens a window of class clsid
    ' and its id is written back through wndid. Otherwise the window with the stored wndid is
    ' unloaded. Checked is updated last, so after a normal run it shows the state that was
    ' requested, even when no window was found to unload.
    Dim btnchecked As Boolean

    With menuitem
      btnchecked = Not .Checked
      If btnchecked Then
        wndid = PWPOUiKernel.ShowWindow(Me, PWID.QuaneVelEnumUserinterfaceType.UI_STDWINDOWS, clsid)
      Else
        Dim wnd As PWID.IQuaneVelWindow = Nothing
        Try
          ' A failed lookup, such as an id whose window is already gone, is swallowed and leaves
          ' wnd as Nothing, so unchecking then only clears the check mark.
          wnd = PWPOWindowCol.Item(wndid)
        Catch ex As Exception
        End Try
        If Not wnd Is Nothing Then wnd.Unload()
      End If
      .Checked = btnchecked
    End With

  End Sub



#End Region


#Region "ProjektNodeTracking"

  'private functions to synchronize selected project nodes


  ' Suspend Tracking selected node via selected MDI Session
  Private Sub SuspendTrackingProjectNode()
    ' While this flag is set, both TrackProjectNode overloads return at once, so switching tabs or
    ' MDI children leaves the selected project and plant nodes unchanged.
    m_TrackingProjNodeSuspended = True
  End Sub

  ' resume Tracking selected node via selected MDI Session
  Private Sub ResumeTrackingProjectNode()
    m_TrackingProjNodeSuspended = False
    ' Resuming synchronizes at once with whatever is active now, because activations that happened
    ' during the suspension were ignored. MainForm.TabbedMDI decides whether the active tab page
    ' or the active MDI child is used.
    If MainForm.TabbedMDI Then
      'syncronize nodes via tabcontrol
      If Not tabgrpMain.ActiveTabPage Is Nothing Then
        TrackProjectNode(tabgrpMain.ActiveTabPage)
      End If
    Else
      'syncronize nodes via MDI Child
      If Not ActiveMdiChild Is Nothing Then
        If TypeOf ActiveMdiChild Is frmMDIChild Then
          TrackProjectNode(CType(ActiveMdiChild, frmMDIChild))
        End If
      End If
    End If
  End Sub



  ' synchronize selected Tabpage with filename
  Friend Sub TrackProjectNode(ByVal tbPage As Crownwood.DotNetMagic.Controls.TabPage)

    ' Only a tab hosting a frmPWStdForm whose Source is a project node changes the selection; any
    ' other tab content leaves the current selection as it is.
    If m_TrackingProjNodeSuspended Then Exit Sub

    'syncronize nodes via tabcontrol
    If TypeOf GetControlForTabPage(tbPage) Is frmPWStdForm Then
      Dim frmBase As frmPWStdForm = GetControlForTabPage(tbPage)
      If TypeOf frmBase.Source Is PWID.IQuaneVelProjectNode Then
        SynchronizeSelectedNodes(CType(frmBase.Source, PWID.IQuaneVelProjectNode))
      End If
    End If

  End Sub

  ' synchronize selected MDI Session (classic MDI) with filename
  Friend Sub TrackProjectNode(ByVal MDIChild As frmMDIChild)

    ' Same rule as the tab page overload: only a hosted frmPWStdForm whose Source is a project
    ' node moves the selection.
    If m_TrackingProjNodeSuspended Then Exit Sub

    'syncronize nodes via mdichild
    If TypeOf MDIChild.GetControl() Is frmPWStdForm Then
      Dim frmBase As frmPWStdForm = MDIChild.GetControl()
      If TypeOf frmBase.Source Is PWID.IQuaneVelProjectNode Then
        SynchronizeSelectedNodes(CType(frmBase.Source, PWID.IQuaneVelProjectNode))
      End If
    End If
  End Sub



  ' synchronize the selected devices
  Private Sub SynchronizeSelectedNodes(ByVal projnode As PWID.IQuaneVelProjectNode)

    'select projectnode in kernel
    PWBO.SelectedProjectNode = projnode

    'check selection of Plantview
    If PWBO3.SelectedPlantNode Is Nothing OrElse PWBO3.SelectedPlantNode.ProjectNode IsNot projnode Then

      ' The kernel's project node has been set by this point. The 1-based plant collection is
      ' scanned only when the plant selection is empty or belongs to another project node. The
      ' first plant node whose ProjectNode is this same object reference gets selected, and if
      ' none matches, the plant selection stays as it was.
      For i As Integer = 1 To PWBO3.Plant.Collection.Count
        Dim plantnode As PWID.IQuaneVelPlantNode3 = PWBO3.Plant.Collection.Item(i)
        'check if plant node 
        If plantnode.ProjectNode Is projnode Then
          'select plantnode
          PWBO3.SelectedPlantNode = plantnode
          Exit For
        End If
      Next
    End If

  End Sub


#End Region


#Region "StartupLineMarker"


  Friend Property LayoutIsLoading() As Boolean
    Get
      Return m_bLayoutIsLoading
    End Get
    Set(ByVal value As Boolean)
      ' Setting True suspends node tracking for the whole layout load. Setting False cleans up in
      ' a fixed order: it releases the classic MDI profile, drops tab pages and contents that
      ' ended up empty, and only then resumes tracking. That way the resync sees the final active
      ' tab or child, not one about to be removed.
      m_bLayoutIsLoading = value
      If value Then
        SuspendTrackingProjectNode()

      Else
        ProfileCol.ReleaseClassicMDIProfile()
        RemoveEmptyTabPages()
        RemoveEmptyContents()

        'synchronize nodes 
        ResumeTrackingProjectNode()


      End If
    End Set
  End Property


#End Region

#Region "Statusbar"


  ' ==============================================================
  Public Sub SetupStatusbar()
    ' Initial status icons: the connection list's image at index 1, plus the empty-change and
    ' inactive-error icons from the status image list.
    stiConnectState.Image = imgConnectState.Images(1)
    stiChangedState.Image = imgStatusbar.Images(CSTATUSICON_EMPTY)
    stiError.Image = imgStatusbar.Images(CSTATUSICON_ERROR_INACTIVE)

  End Sub



#End Region


#Region "ToolbarSetup"

  ''' <summary>
  ''' Stores the item under name, together with its tooltip and text as they are at this moment, as
  ''' its defaults. Callers therefore set ToolTipText first: ToolbarItemNew gets "Neues Projekt
  ''' erzeugen" before this call, and swapping those two lines would store an empty default tooltip.
  ''' </summary>
  Private Sub AddButton(ByVal name As String, ByVal tb As System.Windows.Forms.ToolStripItem)
    Dim den As TOOLBAR_DESC
    den.name = name
    den.menu = tb
    den.deftooltip = tb.ToolTipText
    den.deftext = tb.Text
    m_ToolbarCol.Add(den)

  End Sub

  ' ==============================================================
  Private Sub SetupToolbars()
    ' A new collection is created before any toolbar is built, because each Create... method
    ' registers its buttons through AddButton; calling this again discards the earlier
    ' descriptors. Addins are offered the generic toolbar type only after the three built-in
    ' toolbars exist.
    m_ToolbarCol = New PWUtil4.clsCollection

    ' ==========================================================
    CreateProjectToolbar()
    CreateViewToolbar()
    CreateDeviceToolbar()
    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_TOOLBARS)


  End Sub
  Friend Function AddSafeToolBar(ByVal id As String, ByVal typ As PWID.QuaneVelEnumMenuTyp, ByVal typinfo As String) As System.Windows.Forms.ToolStrip

    ' Only the generic toolbar type with a non-empty id is accepted. The project, view and device
    ' types return Nothing here, so this method cannot create strips under the built-in toolbar
    ' types.
    If (typ <> PWID.QuaneVelEnumMenuTyp.MNT_TOOLBARS) Or (id = "") Then
      Return Nothing
    End If

    Dim tb As New System.Windows.Forms.ToolStrip()
    ' The new strip is registered under a unique name built from id, typ and typinfo; if
    ' AddToolStrip reports failure, the strip is not handed out and Nothing is returned.
    If AddToolStrip(tb, typinfo, modToolStrip.BuildUniqueName(id, typ, typinfo)) = True Then
      Return tb
    End If

    Return Nothing

  End Function


  ' used to get interne pointer to toolbar
  Friend ReadOnly Property GetToolBar(ByVal typ As PWID.QuaneVelEnumMenuTyp) As System.Windows.Forms.ToolStrip
    Get
      ' Only the three built-in toolbar types resolve, through a name built from the main window
      ' class id and empty type info; any other type yields Nothing.
      If typ = PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_PROJECT Or typ = PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_VIEW Or typ = PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_DEVICE Then
        Return GetToolStrip(modToolStrip.BuildUniqueName(CCLASSID_WND_MAIN, typ, ""))
      Else
        Return Nothing
      End If
    End Get
  End Property


  Friend ReadOnly Property GetToolBar(ByVal id As String, ByVal typ As PWID.QuaneVelEnumMenuTyp, ByVal typinfo As String) As System.Windows.Forms.ToolStrip
    Get
      ' Looks up the composed unique name directly, with no type check, so any registered strip
      ' can be fetched this way.
      Return GetToolStrip(modToolStrip.BuildUniqueName(id, typ, typinfo))
    End Get
  End Property

  Friend Function RemoveToolBar(ByVal id As String, ByVal typ As PWID.QuaneVelEnumMenuTyp, ByVal typinfo As String) As Boolean

    ' Uses the same guard as AddSafeToolBar: other types or an empty id return False without
    ' touching any strip.
    If (typ <> PWID.QuaneVelEnumMenuTyp.MNT_TOOLBARS) Or (id = "") Then
      Return False
    End If

    Return RemoveToolStrip(modToolStrip.BuildUniqueName(id, typ, typinfo))

  End Function

  ' projecttoolbar
  ' ==============================================================
  Private Sub CreateProjectToolbar()

    Dim tbProject As New System.Windows.Forms.ToolStrip()
    tbProject.Text = "Project"
    AddToolStrip(tbProject, "ToolbarProject", PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_PROJECT.ToString)
    ' Keeps the unique name built from the main window class id and the project toolbar type with
    ' empty type info.
    m_MainToolbarName = modToolStrip.BuildUniqueName(CCLASSID_WND_MAIN, PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_PROJECT, "")

    ' Create the 'New File' button
    ToolbarItemNew = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_NEW), New System.EventHandler(AddressOf mnNew_Click))
    ToolbarItemNew.ToolTipText = "Neues Projekt erzeugen"
    AddButton("ToolbarItemNew", ToolbarItemNew)
    ' New and Save follow the Administrator role flag, while Open and Print stay enabled whatever
    ' the role.
    ToolbarItemNew.Enabled = m_UserRoleFlag(PWID.QuaneVelEnumUserroles.Administrator)
    tbProject.Items.Add(ToolbarItemNew)

    ' Create the 'Open' button
    ToolbarItemOpen = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_OPEN), New System.EventHandler(AddressOf mnOpen_Click))
    ToolbarItemOpen.ToolTipText = "Projekt öffnen"
    AddButton("ToolbarItemOpen", ToolbarItemOpen)
    ToolbarItemOpen.Enabled = True ' no project necessary
    tbProject.Items.Add(ToolbarItemOpen)

    ' Create the 'Save' button
    ToolbarItemSave = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_SAVE), New System.EventHandler(AddressOf mnSave_Click))
    ToolbarItemSave.ToolTipText = "Projekt speichern"
    AddButton("ToolbarItemSave", ToolbarItemSave)
    ToolbarItemSave.Enabled = m_UserRoleFlag(PWID.QuaneVelEnumUserroles.Administrator)
    tbProject.Items.Add(ToolbarItemSave)

    ' Create the Print button
    ToolbarItemPrint = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_PRINT), New System.EventHandler(AddressOf mnPrint_Click))
    ToolbarItemPrint.ToolTipText = "Projekt drucken"
    AddButton("ToolbarItemPrint", ToolbarItemPrint)
    ToolbarItemPrint.Enabled = True  ' no project necessary
    tbProject.Items.Add(ToolbarItemPrint)

    tbProject.Items.Add(New System.Windows.Forms.ToolStripSeparator)

    ' Profile laden
    ToolbarItemProfiles = New System.Windows.Forms.ToolStripDropDownButton("", imgIcons16.Images(C_IMAGEINDEX_PROFILE))
    ' The dropdown's entries are not built here; the handler rebuilds them every time the dropdown
    ' opens.
    AddHandler ToolbarItemProfiles.DropDownOpening, AddressOf ToolbarItemProfiles_DropDownOpening
    ToolbarItemProfiles.ToolTipText = "Profil laden"
    AddButton("ToolbarItemProfiles", ToolbarItemProfiles)
    ToolbarItemProfiles.Enabled = True ' no project necessary
    tbProject.Items.Add(ToolbarItemProfiles)


    ' Addin items for the project toolbar are added after the built-in buttons, and
    ' UpdateProjectToolbar then corrects the profile button's state.
    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_PROJECT)


    ' correct Toolbar buttons
    UpdateProjectToolbar()

  End Sub

  Private Sub UpdateProjectToolbar()


    ' The profile dropdown is usable only while at least one non-default profile exists.
    ToolbarItemProfiles.Enabled = ProfileCol.NonDefaultProfilesCount > 0

  End Sub

  Private Sub ToolbarItemProfiles_DropDownOpening(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)

    Try
      TraceIn()
      Dim i As Integer
      Dim mnProfileN As System.Windows.Forms.ToolStripItem

      ' Clearing first stops repeated openings from piling up entries.
      ToolbarItemProfiles.DropDownItems.Clear()

      i = 0
      ' Default profiles are skipped and do not use up numbers. For example, with a limit of 3 and
      ' profiles Default, A, B, C, D, the entries are "1  A", "2  B" and "3  C", and the loop
      ' stops there.
      For ix As Integer = 1 To ProfileCol.Count
        If Not clsProfileCollection.IsDefaultProfile(ProfileCol.Item(ix).Name) Then
          i = i + 1

          Dim profilename As String = ProfileCol.Item(ix).Name
          mnProfileN = ToolbarItemProfiles.DropDownItems.Add(i.ToString & "  " & profilename, Nothing, AddressOf mnProfileN_Click)
          ' The Tag holds the bare profile name, because the displayed text carries the number
          ' prefix.
          mnProfileN.Tag = profilename

          If i >= CMENU_PROFILE_MAX_COUNT Then Exit For
        End If
      Next ix

      ' The overflow entry is added only when non-default profiles exceed the limit; with exactly
      ' as many as the limit, they all fit and no separator is added.
      If ProfileCol.NonDefaultProfilesCount > CMENU_PROFILE_MAX_COUNT Then
        mnProfileN = New System.Windows.Forms.ToolStripSeparator
        ToolbarItemProfiles.DropDownItems.Add(mnProfileN)

        ' The caption comes from the language resource, falling back to the German text given
        ' here.
        mnProfileN = New System.Windows.Forms.ToolStripMenuItem(m_Language.GetString("mnAdditionalProfiles", "&Weitere Profile..."), Nothing, AddressOf mnProfileLoad_Click)
        mnProfileN.Enabled = True
        ToolbarItemProfiles.DropDownItems.Add(mnProfileN)
      End If

      TraceOut()
    Catch ex As Exception
      ' On an exception TraceOut is skipped and the error is shown; the dropdown keeps whatever
      ' entries were added before the failure.
      ShowExeption(ex)
    End Try

  End Sub

  Private Sub CreateViewToolbar()

    'Show project windows
    Dim tbView As New System.Windows.Forms.ToolStrip()
    tbView.Text = "View"
    AddToolStrip(tbView, "ToolbarView", PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_VIEW.ToString)

    ' The view toolbar buttons keep their default enabled state, since UpdateViewToolbar changes
    ' nothing.
    ToolbarItemProject = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_PROJECT), New System.EventHandler(AddressOf mnProjectWindow_Click))
    ToolbarItemProject.ToolTipText = "Projektfenster"
    AddButton("ToolbarItemProject", ToolbarItemProject)
    tbView.Items.Add(ToolbarItemProject)

    ' Device Catalogue 
    ToolbarItemDeviceCatalogue = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_DEVICECAT), New System.EventHandler(AddressOf mnCatalogue_Click))
    ToolbarItemDeviceCatalogue.ToolTipText = "Gerätekatalog"
    AddButton("ToolbarItemDeviceCatalogue", ToolbarItemDeviceCatalogue)
    tbView.Items.Add(ToolbarItemDeviceCatalogue)


    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_VIEW)


    ' correct Toolbar buttons
    UpdateViewToolbar()

  End Sub

  Private Sub UpdateViewToolbar()

  End Sub

  Private Sub CreateDeviceToolbar()

    ' Device Toolbar
    Dim tbDevice As New System.Windows.Forms.ToolStrip()
    tbDevice.Text = "Device"
    AddToolStrip(tbDevice, "ToolbarDevice", PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_DEVICE.ToString)

    ' Create the parameterize button
    ToolbarItemParameter = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_PARAMETER), New System.EventHandler(AddressOf mnDeviceEdit_Click))
    ToolbarItemParameter.ToolTipText = "Gerätedaten bearbeiten"
    AddButton("ToolbarItemParameter", ToolbarItemParameter)
    ' Each device button starts disabled; UpdateDeviceToolbar at the end sets the real states from
    ' the currently selected node.
    ToolbarItemParameter.Enabled = False
    tbDevice.Items.Add(ToolbarItemParameter)

    ' Create the 'Read from Device' button
    ToolbarItemReaddevice = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_READDEVICE), New System.EventHandler(AddressOf mnDeviceUpload_Click))
    ToolbarItemReaddevice.ToolTipText = "Daten aus Gerät lesen"
    AddButton("ToolbarItemReaddevice", ToolbarItemReaddevice)
    ToolbarItemReaddevice.Enabled = False
    tbDevice.Items.Add(ToolbarItemReaddevice)

    ' Create the 'Write to Device' button
    ToolbarItemWritedevice = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_WRITEDEVICE), New System.EventHandler(AddressOf mnDeviceDownload_Click))
    ToolbarItemWritedevice.ToolTipText = "Daten in Gerät schreiben"
    AddButton("ToolbarItemWritedevice", ToolbarItemWritedevice)
    ToolbarItemWritedevice.Enabled = False
    tbDevice.Items.Add(ToolbarItemWritedevice)


    ' Create the 'Write to File' button
    ToolbarItemSaveFile = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_SAVEFILE), New System.EventHandler(AddressOf mnDeviceWriteToFile_Click))
    ToolbarItemSaveFile.ToolTipText = "Gerätedaten in Datei schreiben"
    AddButton("ToolbarItemSaveFile", ToolbarItemSaveFile)
    ToolbarItemSaveFile.Enabled = False
    tbDevice.Items.Add(ToolbarItemSaveFile)


    tbDevice.Items.Add(New System.Windows.Forms.ToolStripSeparator)

    ' Add Device to Project 
    ProjToolbarItemAdd = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_ADDDEVICE), New System.EventHandler(AddressOf mnProjAdd_Click))
    ProjToolbarItemAdd.ToolTipText = "Gerät hinzufügen"
    AddButton("ProjToolbarItemAdd", ProjToolbarItemAdd)
    ProjToolbarItemAdd.Enabled = False
    tbDevice.Items.Add(ProjToolbarItemAdd)

    ' Delete Device from Project
    ProjToolbarItemDelete = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_DELETEDEVICE), New System.EventHandler(AddressOf mnProjDelete_Click))
    ProjToolbarItemDelete.ToolTipText = "Gerät entfernen"
    AddButton("ProjToolbarItemDelete", ProjToolbarItemDelete)
    ProjToolbarItemDelete.Enabled = False
    tbDevice.Items.Add(ProjToolbarItemDelete)

    'Connect(Online)
    ProjToolbarItemConnect = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_CONNECT), New System.EventHandler(AddressOf mnProjConnect_Click))
    ProjToolbarItemConnect.ToolTipText = "Verbindung aufbauen"
    AddButton("ProjToolbarItemConnect", ProjToolbarItemConnect)

    ProjToolbarItemConnect.Enabled = False
    tbDevice.Items.Add(ProjToolbarItemConnect)

    'Disconnect(Offline)
    ProjToolbarItemDisconnect = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_DISCONNECT), New System.EventHandler(AddressOf mnProjDisconnect_Click))
    ProjToolbarItemDisconnect.ToolTipText = "Verbindung trennen"
    AddButton("ProjToolbarItemDisconnect", ProjToolbarItemDisconnect)
    ProjToolbarItemDisconnect.Enabled = False
    tbDevice.Items.Add(ProjToolbarItemDisconnect)

    tbDevice.Items.Add(New System.Windows.Forms.ToolStripSeparator)


    'scan connected nodes for diagnosis state 
    ProjToolbarItemDiagnosisScan = New System.Windows.Forms.ToolStripButton("", imgIcons16.Images(C_IMAGEINDEX_DIAGNOSISSCAN), New System.EventHandler(AddressOf mnProjDiagnoseScan_Click))
    ProjToolbarItemDiagnosisScan.ToolTipText = "Gerätestatus für gesamtes Projekt lesen"
    AddButton("ProjToolbarItemDiagnosisScan", ProjToolbarItemDiagnosisScan)
    ProjToolbarItemDiagnosisScan.Enabled = False
    tbDevice.Items.Add(ProjToolbarItemDiagnosisScan)

    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_DEVICE)


    UpdateDeviceToolbar(PWBO.SelectedProjectNode)

  End Sub


  Private Sub UpdateDeviceToolbar(ByVal projectnode As PWID.IQuaneVelProjectNode)

    Dim kernel As PWID.IQuaneVelKernel

    ' When a node is selected, calls for any other node return without changes, so an update for a
    ' node that is no longer selected cannot override the buttons. When nothing is selected, or
    ' PWBO is Nothing, the argument is ignored and the no-node case is used.
    If Not PWBO Is Nothing AndAlso Not PWBO.SelectedProjectNode Is Nothing Then
      If Not projectnode Is PWBO.SelectedProjectNode Then
        Exit Sub
      End If
    Else
      projectnode = Nothing
    End If

    Dim enable As Boolean
    Dim catnode As PWID.IQuaneVelCatalogueNode = Nothing
    Dim noNode As Boolean

    kernel = PWBO

    noNode = (projectnode Is Nothing)

    ' catnode stays Nothing without a node, and each use-case check below then leaves its button
    ' disabled.
    If Not noNode Then catnode = projectnode.CatalogueObject

    ' shortcut of catalog reference
    Dim usecase As Boolean = False

    ToolbarItemParameter.Enabled = Not noNode

    usecase = False
    If Not noNode And Not catnode Is Nothing Then usecase = catnode.UseCaseSupported(PWID.QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseDownloadDevice)
    ' Writing needs a node, a catalogue entry that reports the download use case, and the Operator
    ' role flag.
    ToolbarItemWritedevice.Enabled = (Not noNode) And usecase And m_UserRoleFlag(PWID.QuaneVelEnumUserroles.Operator)


    usecase = False
    If Not noNode And Not catnode Is Nothing Then usecase = catnode.UseCaseSupported(PWID.QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseUploadDevice)
    ' Reading checks the upload use case and the ReadOnly role flag.
    ToolbarItemReaddevice.Enabled = (Not noNode) And usecase And m_UserRoleFlag(PWID.QuaneVelEnumUserroles.[ReadOnly])


    ' Saving to file needs only a node and the Operator role; no catalogue use case is checked.
    ToolbarItemSaveFile.Enabled = Not noNode And m_UserRoleFlag(PWID.QuaneVelEnumUserroles.Operator)

    enable = False
    ' With no node, Add is allowed, subject to the Administrator flag. With a node, its catalogue
    ' entry must list at least one protocol: a node whose catalogue returns an empty or Nothing
    ' protocol collection disables Add.
    If projectnode Is Nothing Then
      enable = True
    Else
      If Not catnode Is Nothing Then
        Dim protcol As PWID.IQuaneVelProtocolCollection = catnode.SupportedProtocols
        If Not protcol Is Nothing Then
          If protcol.Count > 0 Then enable = True
        End If
      End If
    End If

    ProjToolbarItemAdd.Enabled = enable And m_UserRoleFlag(PWID.QuaneVelEnumUserroles.Administrator)

    ' Delete needs a selected node whose catalogue entry supports the delete use case, plus the
    ' Administrator flag.
    If projectnode Is Nothing Then
      enable = False
    Else
      If Not catnode Is Nothing Then
        enable = catnode.UseCaseSupported(PWID.QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseDeleteDevice)
      Else
        enable = False
      End If
    End If
    ProjToolbarItemDelete.Enabled = enable And m_UserRoleFlag(PWID.QuaneVelEnumUserroles.Administrator)

    Dim conn As Boolean = False
    enable = True
    ' With no node, the whole project decides: enable is False when there is no project or it has
    ' no nodes, and conn becomes True when any node is Connected or PartlyConnect.
    If projectnode Is Nothing Then
      'use all nodes

      Dim projnodecol As PWID.IQuaneVelProjectNodeCollection = Nothing
      conn = False
      If Not PWBO Is Nothing AndAlso Not PWBO.Project Is Nothing Then
        projnodecol = PWBO.Project.Collection
      End If
      If projnodecol Is Nothing Then
        enable = False
      Else
        If projnodecol.Count = 0 Then
          enable = False
        Else
          Dim projnode As PWID.IQuaneVelProjectNode
          For i As Integer = 1 To projnodecol.Count
            projnode = projnodecol.Item(i)
            If projnode Is Nothing Then
              ' The scan ends at the first Nothing entry, so nodes after it are not checked.
              Exit For
            Else
              If projnode.OnlineState = PWID.QuaneVelEnumNodeOnlineState.Connected Or projnode.OnlineState = PWID.QuaneVelEnumNodeOnlineState.PartlyConnect Then
                conn = True
                Exit For
              End If
            End If
          Next i
        End If
      End If
    Else
      ' With a node, conn comes from that node's own state, and enable from its catalogue's
      ' connect use case.
      If projectnode.OnlineState = PWID.QuaneVelEnumNodeOnlineState.Connected Or projectnode.OnlineState = PWID.QuaneVelEnumNodeOnlineState.PartlyConnect Then
        conn = True
      End If

      If Not catnode Is Nothing Then
        enable = catnode.UseCaseSupported(PWID.QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseConnect)
      Else
        enable = False
      End If

    End If

    ' Connect and Disconnect are mutually exclusive. For example, a PartlyConnect node whose
    ' catalogue supports connecting gets Connect disabled and Disconnect enabled; without that use
    ' case, both are disabled.
    ProjToolbarItemConnect.Enabled = Not conn And enable
    ProjToolbarItemDisconnect.Enabled = conn And enable

    ' The diagnosis scan depends on the whole project, not on the selection.
    ProjToolbarItemDiagnosisScan.Enabled = IsAtLeastOneNodeConnected()

  End Sub


  Public Function IsAtLeastOneNodeConnected(Optional ByRef connectpossible As Boolean = False) As Boolean
    ' Returns True at the first node that is Connected or PartlyConnect. connectpossible is set
    ' when the project has at least one node, and both stay False when there is no project. As
    ' with the device toolbar scan, nodes after a Nothing entry are not examined.
    IsAtLeastOneNodeConnected = False
    Dim nodecol As PWID.IQuaneVelProjectNodeCollection = Nothing
    Dim projnode As PWID.IQuaneVelProjectNode
    connectpossible = False
    If Not PWBO Is Nothing AndAlso Not PWBO.Project Is Nothing Then
      nodecol = PWBO.Project.Collection
    End If
    If Not nodecol Is Nothing Then
      'any node makes a connection possible
      If nodecol.Count > 0 Then connectpossible = True
      For i As Integer = 1 To nodecol.Count
        projnode = nodecol.Item(i)
        If projnode Is Nothing Then
          Exit For
        Else
          If projnode.OnlineState = PWID.QuaneVelEnumNodeOnlineState.Connected Or projnode.OnlineState = PWID.QuaneVelEnumNodeOnlineState.PartlyConnect Then
            IsAtLeastOneNodeConnected = True
            Exit For
          End If
        End If
      Next i
    End If
  End Function


  Public Function FormatImage(ByRef img As Image) As Image
    FormatImage = Nothing
    Try
      TraceIn()

      'transformation transparent color to image list color not working out of the box
      'needs addin image to imagelist, select by index and remmove from imagelist
      'default behavior resets imageindex
      Dim indexValue As Int32 = imgIcons16.Images.Add(img, imgIcons16.TransparentColor)
      ' The image is added with the list's transparent color. Reading it back by index gives it in
      ' the form the image list stores it, for example resized to the list's image size.
      If indexValue >= 0 Then
        FormatImage = imgIcons16.Images(indexValue)
        ' Removing the entry again leaves the list's indexes for the existing icons unchanged; on
        ' a negative index or an exception the function returns Nothing.
        imgIcons16.Images.RemoveAt(indexValue)
      End If
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
  End Function

  ' ==============================================================
  Public Sub SetupMenus()
    'create new menu collection
    m_MenuCol = New PWUtil4.clsCollection

    'store unique name of mainmenu
    m_MainMenuUniqueName = modToolStrip.BuildUniqueName(CCLASSID_WND_MAIN, PWID.QuaneVelEnumMenuTyp.MNT_MAINMENU_FILE, "")

    ' ==========================================================
    CreateFileMenu()
    ' ==========================================================
    CreateEditMenu()
    ' ==========================================================
    CreateViewMenu()
    ' ==========================================================
    CreateProjectMenu()
    ' ==========================================================
    CreateDeviceMenu()
    ' ==========================================================
    CreateExtrasMenu()
    ' ==========================================================
    CreateWindowMenu()
    ' ==========================================================
    CreateHelpMenu()

  End Sub


  Private Sub UpdateAddinMenus()


    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_MAINMENU_FILE)
    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_MAINMENU_EDIT)
    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_MAINMENU_PROJECT)
    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_MAINMENU_DEVICE)
    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_MAINMENU_EXTRAS)
    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_PROJECT)
    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_VIEW)
    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_DEVICE)
    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_TOOLBARS)

  End Sub


  ' ==============================================================
  Friend Sub UpdateAddinMenu(ByVal typ As PWID.QuaneVelEnumMenuTyp)

    Dim i As Integer
    Dim wrapper As clsAddinWrapper

    ' Each addin in the 1-based collection is asked in turn to refresh its entries for this menu
    ' type, with Nothing as the second argument; CType fails for an item that is not a
    ' clsAddinWrapper.
    For i = 1 To ADDINCol.Count
      wrapper = CType(ADDINCol.Item(i), clsAddinWrapper)
      wrapper.UpdateMenu(typ, Nothing)
    Next i

  End Sub

  ' ==============================================================
  Private Sub AddMenu(ByVal name As String, ByVal menu As System.Windows.Forms.ToolStripMenuItem)
    ' Like AddButton, this stores the text the item has at this moment as its default value.
    Dim den As MENU_DESC
    den.name = name
    den.menu = menu
    den.defvalue = menu.Text
    m_MenuCol.Add(den)

  End Sub


  Friend Sub CloseMenu()

  End Sub


  ' ==============================================================
  Private Sub ShowContextMenu(ByVal contextmenu As ContextMenuStrip)

    ' ManagerRenderMode draws the menu with the ToolStripManager renderer, and it opens at the
    ' mouse position in screen coordinates.
    contextmenu.RenderMode = ToolStripRenderMode.ManagerRenderMode
    contextmenu.Show(System.Windows.Forms.Cursor.Position)

  End Sub


  ' ==============================================================
  Public Sub CreateFileMenu()

    ' ==========================================================
    ' Create the 'File' menu item
    mnFile = New System.Windows.Forms.ToolStripMenuItem("&Datei")
    ' The File menu is registered and added to stripMenu before its items, so each later AddMenu
    ' call records an item that already has its final text.
    AddMenu("mnFile", mnFile)
    stripMenu.Items.Add(mnFile)

    ' ==========================================================
    ' Create the 'New' menu item
    mnNew = New System.Windows.Forms.ToolStripMenuItem("&Neu", imgIcons16.Images(C_IMAGEINDEX_NEW), New System.EventHandler(AddressOf mnNew_Click), System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N)
    AddMenu("mnNew", mnNew)
    ' New and Save need the Administrator flag, while Save As and Save Template only need the
    ' Operator flag; Close and Exit keep their default state.
    mnNew.Enabled = m_UserRoleFlag(PWID.QuaneVelEnumUserroles.Administrator)
    mnFile.DropDownItems.Add(mnNew)


    ' ==========================================================
    ' Create the 'Open' menu item
    mnOpen = New System.Windows.Forms.ToolStripMenuItem("&Öffnen", imgIcons16.Images(C_IMAGEINDEX_OPEN), New System.EventHandler(AddressOf mnOpen_Click), System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O)
    AddMenu("mnOpen", mnOpen)
    mnOpen.Enabled = True
    mnFile.DropDownItems.Add(mnOpen)

    ' ==========================================================
    ' Create the 'Open Template' menu item
    mnOpenTemplate = New System.Windows.Forms.ToolStripMenuItem("&Vorlage öffnen", Nothing, New System.EventHandler(AddressOf mnOpenTemplate_Click))
    AddMenu("mnOpenTemplate", mnOpenTemplate)
    mnOpenTemplate.Enabled = True
    mnFile.DropDownItems.Add(mnOpenTemplate)


    ' ==========================================================
    ' Create the 'Close' menu item
    mnClose = New System.Windows.Forms.ToolStripMenuItem("Sch&ließen", Nothing, New System.EventHandler(AddressOf mnClose_Click))
    AddMenu("mnClose", mnClose)
    mnFile.DropDownItems.Add(mnClose)


    ' ==========================================================
    ' ==========================================================
    mnFile.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)

    ' ==========================================================
    ' Create the 'Save' menu item
    mnSave = New System.Windows.Forms.ToolStripMenuItem("&Speichern", imgIcons16.Images(C_IMAGEINDEX_SAVE), New System.EventHandler(AddressOf mnSave_Click), System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S)
    AddMenu("mnSave", mnSave)
    mnSave.Enabled = m_UserRoleFlag(PWID.QuaneVelEnumUserroles.Administrator)
    mnFile.DropDownItems.Add(mnSave)

    ' ==========================================================
    ' Create the 'SaveAS' menu item
    mnSaveAs = New System.Windows.Forms.ToolStripMenuItem("Speichern &unter", Nothing, New System.EventHandler(AddressOf mnSaveAs_Click))
    AddMenu("mnSaveAs", mnSaveAs)
    mnSaveAs.Enabled = m_UserRoleFlag(PWID.QuaneVelEnumUserroles.Operator)
    mnFile.DropDownItems.Add(mnSaveAs)

    ' ==========================================================
    ' Create the 'Save Template' menu item
    mnSaveTemplate = New System.Windows.Forms.ToolStripMenuItem("als Vor&lage speichern", Nothing, New System.EventHandler(AddressOf mnSaveTemplate_Click))
    AddMenu("mnSaveTemplate", mnSaveTemplate)

    mnSaveTemplate.Enabled = m_UserRoleFlag(PWID.QuaneVelEnumUserroles.Operator)
    mnFile.DropDownItems.Add(mnSaveTemplate)

    ' ==========================================================
    ' add addin menu position
    UpdateAddinMenu(PWID.QuaneVelEnumMenuTyp.MNT_MAINMENU_FILE)

    ' ==========================================================
    mnFile.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)

    ' ==========================================================
    ' Add the Recently Used Files
    For i As Integer = 1 To 5
      ' Five hidden slots, indexes 1 to 5, sit between the addin position and Exit; showing a
      ' recent file only needs its slot made visible, so the menu order never changes.
      mnRecentFiles(i) = New System.Windows.Forms.ToolStripMenuItem("", Nothing, New System.EventHandler(AddressOf mnFiles_Click))
      mnRecentFiles(i).Visible = False
      mnFile.DropDownItems.Add(mnRecentFiles(i))
    Next i

    ' The separator starts hidden along with the slots, so an empty recent-files list leaves no
    ' extra divider above Exit.
    mnRecentFilesSep = New System.Windows.Forms.ToolStripSeparator()
    mnRecentFilesSep.Visible = False
    mnFile.DropDownItems.Add(mnRecentFilesSep)

    ' ==========================================================
    ' ==========================================================
    ' Create the 'Exit' menu item
    mnExit = New System.Windows.Forms.ToolStripMenuItem("Be&enden", Nothing, New System.EventHandler(AddressOf mnExit_Click))
    AddMenu("mnExit", mnExit)
    mnFile.DropDownItems.Add(mnExit)


  End Sub

  Private Sub AddToRecentFiles(ByVal file As String)

    ' Keeps m_RecentFiles(1..5) with the most recent file first. For example, adding C to
    ' [A,B,C,D,E] first removes C, giving [A,B,D,E,""], then shifts everything down, giving
    ' [A,A,B,D,E], and stores C in slot 1, giving [C,A,B,D,E]. Adding a new F to [A,B,C,D,E] drops
    ' E and gives [F,A,B,C,D].
    Dim exists As Boolean = False

    ' insert project file in list
    If file = "" Then Exit Sub

    ' Template files are never listed; the extension comparison ignores case.
    If clsFile.GetExtension(file).ToLower = CPWTEMPLATE_EXTENSION.ToLower Then
      Exit Sub
    End If

    'search if file already exists in list
    For cx As Long = 1 To 5
      ' The exact string comparison means a path spelled differently counts as another file.
      If file = m_RecentFiles(cx) Then
        'remove file from its old position
        For cy As Long = cx To 4
          ' Later entries move up one slot, and slot 5 is cleared so the shift below has an empty
          ' slot to drop.
          m_RecentFiles(cy) = m_RecentFiles(cy + 1)
        Next cy
        m_RecentFiles(5) = ""
        Exit For
      End If
    Next cx

    ' Runs from 5 down to 2 so that each entry is copied before it is overwritten.
    For cx As Long = 5 To 2 Step -1
      m_RecentFiles(cx) = m_RecentFiles(cx - 1)
    Next cx

    m_RecentFiles(1) = file

    ' The menu slots are refreshed from the updated list right away.
    UpdateRecentFiles()

  End Sub

#End Region

End Class
