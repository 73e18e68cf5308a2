Option Explicit On 

Imports System.IO
Imports PWID.PWIDGeneral

Imports Crownwood.DotNetMagic.Common

Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Docking
Imports Crownwood.DotNetMagic.Menus

Imports PWID

Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Imports PWUtil4.modClassCommon
Imports System.Threading
Imports System.Collections.Generic
Imports PWDO_FDT12_CatalogScanner

Partial Friend Class frmMain

#Region " Windows Form-Designer generierter Code "

    Public Sub New(ByVal cmdline As clsCmdLine)
        m_MemoryMessageNodeCount = 0
        m_MemoryMessageControl = Nothing
        m_MemoryMessageControlForceClosedFlag = False
        ' New String(5) gives six slots, indexes 0 to 5; the same holds for m_UserRoleFlag and
        ' mnRecentFiles.
        m_RecentFiles = New String(5) {}
        m_ErrorTooltipStr = ""
        m_UserRoleFlag = New Boolean(5) {}
        m_ClickFromDeviceMenu = False
        m_bLayoutIsLoading = False
        m_TrackingProjNodeSuspended = False
        m_bTabbedMDI = True
        m_OnInitializedFinishedCalled = False
        m_CurrentErrorIcon = CSTATUSICON_EMPTY
        m_InstanceCommunicationWindow = Nothing
        m_DiagnosisScanProgressCtrl = Nothing
        m_DiagnosisScanProgressFrm = Nothing
        m_AlreadyScannedDevicesCount = 0
        m_HelpProcess = Nothing
        m_MainMenuUniqueName = ""
        mnRecentFiles = New System.Windows.Forms.ToolStripMenuItem(5) {}
        m_ToolStripCol = New PWUtil4.clsCollection

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.

        m_CmdLine = cmdline
        ' Only the presence of the EXCLUSIVEADDIN entry counts, not its value, and it is read
        ' before InitializeComponent runs.
        m_ExclusiveAddinMode = m_CmdLine.GetCmdLineEntry(CCMDLINE_EXCLUSIVEADDIN) IsNot Nothing
        InitializeComponent()
        'Font entspricht den Einstellungen der Menüschriftart in der Systemsteuerung
        Me.Font = New Font(SystemInformation.MenuFont.FontFamily, SystemInformation.MenuFont.SizeInPoints, FontStyle.Regular, GraphicsUnit.Point)
        m_DockingStyle = Crownwood.DotNetMagic.Common.VisualStyle.IDE
        ' The docking manager needs the designer controls, so it is created after
        ' InitializeComponent; docked contents sit between tabgrpMain and ToolStripPanelRight.
        m_DockingManager = New DockingManager(Me, m_DockingStyle)
        m_DockingManager.InnerControl = Me.tabgrpMain
        m_DockingManager.OuterControl = Me.ToolStripPanelRight
        m_WindowMenuListCol = New PWUtil4.clsCollection
        m_ProfileListCol = New PWUtil4.clsCollection
        m_CreateProgressDelegate = New CreateProgressDelegate(AddressOf IntCreateProgress)
        m_RemoveProgressDelegate = New RemoveProgressDelegate(AddressOf IntRemoveProgress)
        m_UpdateProgressDelegate = New UpdateProgressDelegate(AddressOf IntUpdateProgress)
        m_ShowMdiWindowDelegate = New ShowMdiWindowDelegate(AddressOf IntShowMdiWindow)
        m_AddMDIChildDelegate = New AddMDIChildDelegate(AddressOf IntAddMDIChild)
        m_ActivateMDIChildDelegate = New ActivateMDIChildDelegate(AddressOf IntActivateMDIChild)
        m_RemoveMDIChildDelegate = New RemoveMDIChildDelegate(AddressOf IntRemoveMDIChild)
        m_AddTabPageDelegate = New AddTabPageDelegate(AddressOf IntAddTabPage)
        m_ActivateTabPageDelegate = New ActivateTabPageDelegate(AddressOf IntActivateTabPage)
        m_RemoveTabPageDelegate = New RemoveTabPageDelegate(AddressOf IntRemoveTabPage)
        m_AddContentDelegate = New AddContentDelegate(AddressOf IntAddContent)
        m_ActivateContentDelegate = New ActivateContentDelegate(AddressOf IntActivateContent)
        m_RemoveContentDelegate = New RemoveContentDelegate(AddressOf IntRemoveContent)
        m_ProgressCol = New PWUtil4.clsCollection
        ' This records the thread that built the form, the one that owns its controls.
        m_Thread = Thread.CurrentThread
    End Sub

    ' Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The collections and command line are released only after the base form and its
        ' components are disposed.
        MyBase.Dispose(Disposing)
        m_CmdLine = Nothing
        m_WindowMenuListCol = Nothing
        m_ProfileListCol = Nothing
        m_ProgressCol = Nothing
    End Sub

    Public WithEvents timError As System.Windows.Forms.Timer

    ' ACHTUNG: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    ' Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    ' Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.stripStatus = New System.Windows.Forms.StatusStrip()
        Me.stiConnectState = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stiChangedState = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stiError = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stiFile = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stiUserRole = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stiProgressArea = New System.Windows.Forms.ToolStripStatusLabel()
        Me.stripMenu = New System.Windows.Forms.MenuStrip()
        Me.timError = New System.Windows.Forms.Timer(Me.components)
        Me.imgStatusbar = New System.Windows.Forms.ImageList(Me.components)
        Me.imgConnectState = New System.Windows.Forms.ImageList(Me.components)
        Me.imgIcons16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStripPanelTop = New System.Windows.Forms.ToolStripPanel()
        Me.ToolStripPanelBottom = New System.Windows.Forms.ToolStripPanel()
        Me.ToolStripPanelLeft = New System.Windows.Forms.ToolStripPanel()
        Me.ToolStripPanelRight = New System.Windows.Forms.ToolStripPanel()
        Me.tabgrpMain = New Crownwood.DotNetMagic.Controls.TabbedGroups()
        Me.picBackground = New System.Windows.Forms.PictureBox()
        Me.prgProgress = New System.Windows.Forms.ProgressBar()
        Me.timMemory = New System.Windows.Forms.Timer(Me.components)
        Me.stripStatus.SuspendLayout()
        CType(Me.tabgrpMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBackground, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'stripStatus
        '
        Me.stripStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.stiConnectState, Me.stiChangedState, Me.stiError, Me.stiFile, Me.stiUserRole, Me.stiProgressArea})
        Me.stripStatus.Location = New System.Drawing.Point(0, 388)
        Me.stripStatus.Name = "stripStatus"
        Me.stripStatus.RenderMode = System.Windows.Forms.ToolStripRenderMode.ManagerRenderMode
        Me.stripStatus.ShowItemToolTips = True
        Me.stripStatus.Size = New System.Drawing.Size(728, 26)
        Me.stripStatus.TabIndex = 0
        '
        'stiConnectState
        '
        Me.stiConnectState.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.stiConnectState.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.stiConnectState.Image = CType(resources.GetObject("stiConnectState.Image"), System.Drawing.Image)
        Me.stiConnectState.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.stiConnectState.Margin = New System.Windows.Forms.Padding(1, 2, 1, 2)
        Me.stiConnectState.Name = "stiConnectState"
        Me.stiConnectState.Padding = New System.Windows.Forms.Padding(1)
        Me.stiConnectState.Size = New System.Drawing.Size(30, 22)
        '
        'stiChangedState
        '
        Me.stiChangedState.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.stiChangedState.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.stiChangedState.Image = My.Resources.Resources.iconEmpty
        Me.stiChangedState.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.stiChangedState.Margin = New System.Windows.Forms.Padding(1, 2, 1, 2)
        Me.stiChangedState.Name = "stiChangedState"
        Me.stiChangedState.Padding = New System.Windows.Forms.Padding(1)
        Me.stiChangedState.Size = New System.Drawing.Size(22, 22)
        '
        'stiError
        '
        Me.stiError.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.stiError.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.stiError.DoubleClickEnabled = True
        Me.stiError.Image = My.Resources.Resources.iconEmpty
        Me.stiError.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.stiError.Margin = New System.Windows.Forms.Padding(1, 2, 1, 2)
        Me.stiError.Name = "stiError"
        Me.stiError.Padding = New System.Windows.Forms.Padding(1)
        Me.stiError.Size = New System.Drawing.Size(22, 22)
        '
        'stiFile
        '
        Me.stiFile.AutoSize = False
        Me.stiFile.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.stiFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.stiFile.Margin = New System.Windows.Forms.Padding(1, 2, 1, 2)
        Me.stiFile.Name = "stiFile"
        Me.stiFile.Padding = New System.Windows.Forms.Padding(1)
        Me.stiFile.Size = New System.Drawing.Size(140, 22)
        Me.stiFile.Text = "NONE"
        '
        'stiUserRole
        '
        Me.stiUserRole.AutoSize = False
        Me.stiUserRole.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.stiUserRole.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.stiUserRole.Margin = New System.Windows.Forms.Padding(1, 2, 1, 2)
        Me.stiUserRole.Name = "stiUserRole"
        Me.stiUserRole.Padding = New System.Windows.Forms.Padding(1)
        Me.stiUserRole.Size = New System.Drawing.Size(140, 22)
        Me.stiUserRole.Text = "NONE"
        '
        'stiProgressArea
        '
        Me.stiProgressArea.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.stiProgressArea.Margin = New System.Windows.Forms.Padding(1, 2, 1, 2)
        Me.stiProgressArea.Name = "stiProgressArea"
        Me.stiProgressArea.Padding = New System.Windows.Forms.Padding(1)
        Me.stiProgressArea.Size = New System.Drawing.Size(347, 22)
        Me.stiProgressArea.Spring = True
        Me.stiProgressArea.Text = "stiProgressArea"
        Me.stiProgressArea.Visible = False
        '
        'stripMenu
        '
        Me.stripMenu.Location = New System.Drawing.Point(0, 0)
        Me.stripMenu.Name = "stripMenu"
        Me.stripMenu.Size = New System.Drawing.Size(728, 24)
        Me.stripMenu.TabIndex = 0
        '
        'timError
        '
        Me.timError.Interval = 500
        '
        'imgStatusbar
        '
        Me.imgStatusbar.ImageStream = CType(resources.GetObject("imgStatusbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgStatusbar.TransparentColor = System.Drawing.Color.Transparent
        Me.imgStatusbar.Images.SetKeyName(0, "iconEmpty.ico")
        Me.imgStatusbar.Images.SetKeyName(1, "errorInactive.ico")
        Me.imgStatusbar.Images.SetKeyName(2, "errorActive.ico")
        Me.imgStatusbar.Images.SetKeyName(3, "stateChanged.ico")
        '
        'imgConnectState
        '
        Me.imgConnectState.ImageStream = CType(resources.GetObject("imgConnectState.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgConnectState.TransparentColor = System.Drawing.Color.Transparent
        Me.imgConnectState.Images.SetKeyName(0, "stateConnected.ico")
        Me.imgConnectState.Images.SetKeyName(1, "stateDisconnected.ico")
        '
        'imgIcons16
        '
        Me.imgIcons16.ImageStream = CType(resources.GetObject("imgIcons16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgIcons16.TransparentColor = System.Drawing.Color.Transparent
        Me.imgIcons16.Images.SetKeyName(0, "")
        Me.imgIcons16.Images.SetKeyName(1, "")
        Me.imgIcons16.Images.SetKeyName(2, "")
        Me.imgIcons16.Images.SetKeyName(3, "")
        Me.imgIcons16.Images.SetKeyName(4, "")
        Me.imgIcons16.Images.SetKeyName(5, "")
        Me.imgIcons16.Images.SetKeyName(6, "")
        Me.imgIcons16.Images.SetKeyName(7, "")
        Me.imgIcons16.Images.SetKeyName(8, "")
        Me.imgIcons16.Images.SetKeyName(9, "")
        Me.imgIcons16.Images.SetKeyName(10, "")
        Me.imgIcons16.Images.SetKeyName(C_IMAGEINDEX_DELETEDEVICE, "")
        Me.imgIcons16.Images.SetKeyName(C_IMAGEINDEX_CONNECT, "")
        Me.imgIcons16.Images.SetKeyName(C_IMAGEINDEX_DISCONNECT, "")
        Me.imgIcons16.Images.SetKeyName(C_IMAGEINDEX_DIAGNOSISSCAN, "MONITOR.jpg")
        Me.imgIcons16.Images.SetKeyName(C_IMAGEINDEX_CANCELDIAGNOSISSCAN, "CancelDiagnosis.jpg")
        Me.imgIcons16.Images.SetKeyName(16, "profiles16.ico")
        '
        'ToolStripPanelTop
        '
        Me.ToolStripPanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStripPanelTop.Location = New System.Drawing.Point(0, 24)
        Me.ToolStripPanelTop.Name = "ToolStripPanelTop"
        Me.ToolStripPanelTop.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.ToolStripPanelTop.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ToolStripPanelTop.Size = New System.Drawing.Size(728, 0)
        '
        'ToolStripPanelBottom
        '
        Me.ToolStripPanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStripPanelBottom.Location = New System.Drawing.Point(0, 388)
        Me.ToolStripPanelBottom.Name = "ToolStripPanelBottom"
        Me.ToolStripPanelBottom.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.ToolStripPanelBottom.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ToolStripPanelBottom.Size = New System.Drawing.Size(728, 0)
        '
        'ToolStripPanelLeft
        '
        Me.ToolStripPanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.ToolStripPanelLeft.Location = New System.Drawing.Point(0, 24)
        Me.ToolStripPanelLeft.Name = "ToolStripPanelLeft"
        Me.ToolStripPanelLeft.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.ToolStripPanelLeft.RowMargin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.ToolStripPanelLeft.Size = New System.Drawing.Size(0, 364)
        '
        'ToolStripPanelRight
        '
        Me.ToolStripPanelRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.ToolStripPanelRight.Location = New System.Drawing.Point(728, 24)
        Me.ToolStripPanelRight.Name = "ToolStripPanelRight"
        Me.ToolStripPanelRight.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.ToolStripPanelRight.RowMargin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.ToolStripPanelRight.Size = New System.Drawing.Size(0, 364)
        '
        'tabgrpMain
        '
        Me.tabgrpMain.AllowDrop = True
        Me.tabgrpMain.AtLeastOneLeaf = True
        Me.tabgrpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabgrpMain.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None
        Me.tabgrpMain.Location = New System.Drawing.Point(0, 24)
        Me.tabgrpMain.Name = "tabgrpMain"
        Me.tabgrpMain.ProminentLeaf = Nothing
        Me.tabgrpMain.ResizeBarColor = System.Drawing.SystemColors.Control
        Me.tabgrpMain.SaveControls = False
        Me.tabgrpMain.Size = New System.Drawing.Size(728, 364)
        Me.tabgrpMain.Style = Crownwood.DotNetMagic.Common.VisualStyle.IDE
        Me.tabgrpMain.TabIndex = 18
        '
        'picBackground
        '
        Me.picBackground.BackColor = System.Drawing.Color.Transparent
        Me.picBackground.Image = CType(resources.GetObject("picBackground.Image"), System.Drawing.Image)
        Me.picBackground.Location = New System.Drawing.Point(336, 97)
        Me.picBackground.Name = "picBackground"
        Me.picBackground.Size = New System.Drawing.Size(120, 89)
        Me.picBackground.TabIndex = 21
        Me.picBackground.TabStop = False
        Me.picBackground.Visible = False
        '
        'prgProgress
        '
        Me.prgProgress.Location = New System.Drawing.Point(370, 391)
        Me.prgProgress.Name = "prgProgress"
        Me.prgProgress.Size = New System.Drawing.Size(328, 23)
        Me.prgProgress.TabIndex = 36
        Me.prgProgress.Visible = False
        '
        'timMemory
        '
        Me.timMemory.Interval = 2000
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(728, 414)
        Me.Controls.Add(Me.prgProgress)
        Me.Controls.Add(Me.picBackground)
        Me.Controls.Add(Me.tabgrpMain)
        Me.Controls.Add(Me.ToolStripPanelRight)
        Me.Controls.Add(Me.ToolStripPanelLeft)
        Me.Controls.Add(Me.ToolStripPanelBottom)
        Me.Controls.Add(Me.ToolStripPanelTop)
        Me.Controls.Add(Me.stripMenu)
        Me.Controls.Add(Me.stripStatus)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Location = New System.Drawing.Point(169, 121)
        Me.MainMenuStrip = Me.stripMenu
        Me.Name = "frmMain"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "QuaneVel"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.stripStatus.ResumeLayout(False)
        Me.stripStatus.PerformLayout()
        CType(Me.tabgrpMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBackground, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

#Region " Methods "

    Friend Sub SetClassicView(ByVal classicview As Boolean)
        Dim colAttachedToTab As Collection
        Try

            modDebug.TraceIn()

            'show the new state in the checked menu flag
            Me.mnClassicMDI.Checked = classicview

            ' The Xor is True when the requested layout is already active (classic checked with
            ' TabbedMDI False, or unchecked with TabbedMDI True), so nothing is detached or
            ' restored.
            If Me.mnClassicMDI.Checked Xor Me.TabbedMDI Then
                Exit Try 'don't change visual settings
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            'do we have already the right settings?
            Me.LayoutIsLoading = True 'supress layout storage

            ' The current layout is captured before any window is detached and restored only after
            ' TabbedMDI flips, so the restore applies to the new mode.
            modGlobalVariables.ProfileCol.CaptureMDILayout()

            colAttachedToTab = New Collection

            ' Only windows in the style being left are detached and collected; docking windows and
            ' forms of other styles keep their place.
            If Me.TabbedMDI Then
                For i As Integer = 1 To modGlobalVariables.PWPOWindowCol.Count
                    If TypeOf modGlobalVariables.PWPOWindowCol.Item(i) Is frmPWStdForm Then
                        Dim win As frmPWStdForm = modGlobalVariables.PWPOWindowCol.Item(i)
                        If win.CurrentPWWinStyle = frmPWStdForm.PWWinStyle.pwsTabbedMDI Then
                            win.DetachFromTabPage()
                            'remember as we later can attach to tabs only the actually attached forms
                            colAttachedToTab.Add(win)
                        End If
                    End If
                Next
            Else
                For i As Integer = 1 To modGlobalVariables.PWPOWindowCol.Count
                    If TypeOf modGlobalVariables.PWPOWindowCol.Item(i) Is frmPWStdForm Then
                        Dim win As frmPWStdForm = modGlobalVariables.PWPOWindowCol.Item(i)
                        If win.CurrentPWWinStyle = frmPWStdForm.PWWinStyle.pwsClassicMDI Then
                            win.DetachFromMDIChild()
                            'remember as we later can attach to tabs only the actually attached forms
                            colAttachedToTab.Add(win)
                        End If
                    End If
                Next
            End If
            ' TabbedMDI must change after the detach loops, which choose by the old mode, and
            ' before the layout restore and the reattach loops, which use the new one.
            Me.TabbedMDI = Not Me.mnClassicMDI.Checked

            'now set the new look
            modGlobalVariables.ProfileCol.RestoreMDILayout()

            If Me.TabbedMDI Then
                For i As Integer = 1 To colAttachedToTab.Count
                    Dim win As frmPWStdForm = colAttachedToTab(i)
                    win.AttachToTabPage()
                Next
            Else
                For i As Integer = 1 To colAttachedToTab.Count
                    Dim win As frmPWStdForm = colAttachedToTab(i)
                    win.AttachToMDIChild()
                Next
            End If

            colAttachedToTab = Nothing

            Me.LayoutIsLoading = False

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            modDebug.TraceOut()

        Catch ex As System.Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            modDebug.ShowExeption(ex)
        End Try

    End Sub

    Private Sub CloseHelpWindow()
        If Me.m_HelpProcess Is Nothing = False Then
            ' The process can still exit between HasExited and Kill, so the exception from Kill is
            ' ignored and the reference is cleared either way.
            If (Me.m_HelpProcess.HasExited = False) Then
                Try
                    Me.m_HelpProcess.Kill()
                Catch ex As System.Exception
                    'May exit during access
                End Try
            End If
            Me.m_HelpProcess = Nothing
        End If
    End Sub

    ''' <summary>
    ''' close all child windows
    ''' </summary>
    ''' <returns>true if all windows could be closed
    ''' </returns>
    ''' <remarks>
    ''' can be used to check if close of the e.g. project windows is possible
    ''' </remarks>
    Private Function CloseAllWindows(Optional ByVal bCloseDockingWindows As Boolean = True) As Boolean
        Dim i As Integer
        Dim ret As Boolean = True
        ' The loop counts down so that if Unload takes a window out of the collection, the indexes
        ' still to visit stay valid.
        For i = modGlobalVariables.PWPOWindowCol.Count To 1 Step -1
            If TypeOf modGlobalVariables.PWPOWindowCol.Item(i) Is frmPWStdForm Then
                Dim frm As QuaneVel.frmPWStdForm = modGlobalVariables.PWPOWindowCol.Item(i)
                ' Non-child windows are never closed, and docking windows are closed only when
                ' bCloseDockingWindows is True.
                If frm.ChildWindow And (Not frm.IsDocking Or bCloseDockingWindows) Then
                    ' The loop stops at the first window that refuses to unload; windows already
                    ' unloaded stay closed, and the result is False.
                    If DirectCast(frm, IQuaneVelWindow).Unload = False Then
                        ret = False
                        Exit For
                    End If
                End If
            End If
        Next i
        Return ret
    End Function

    Private Function ShowPWWindow(ByVal src As IQuaneVelDescriptor, ByVal typinfo As String, ByVal id As String) As IQuaneVelWindow
        Dim newWin As IQuaneVelWindow = Nothing
        Dim pwWin As IPWPOWindow = Nothing

        Select Case typinfo

            Case CCLASSID_WND_PROJECT
                pwWin = New frmProject(id)

            Case CCLASSID_WND_DEVICECATALOGUE
                pwWin = New frmDeviceCatalogue(id)

            Case Else
                Dim uiTyp As QuaneVelEnumUserinterfaceType
                Dim path As String = "", descriptorId As String = ""
                Dim printId As String = ExtractPrintWindowId(typinfo, uiTyp, path, descriptorId)
                If printId = CCLASSID_WND_PRINTPROJECT Or printId = CCLASSID_WND_PRINTDEVICE Then
                    Dim closed As Boolean
                    pwWin = New frmPrint(id, src, typinfo, closed)
                    ' The frmPrint constructor reports through closed that it gave up, and then no
                    ' window is returned or set up.
                    If closed = True Then Return Nothing 'Memory Message or any other warning. Printing not finished
                End If

        End Select

        ' An unknown typinfo leaves pwWin as Nothing, and Nothing is returned.
        If pwWin Is Nothing = False Then
            With pwWin
                .TypInfo = typinfo
                ' UiTyp is always pwobjWindow here, whatever ExtractPrintWindowId wrote into
                ' uiTyp.
                .UiTyp = QuaneVelEnumUserinterfaceType.pwobjWindow
                .Source = src
            End With
        End If

        newWin = pwWin
        ShowPWWindow = newWin
    End Function

#End Region

End Class
