Partial Class frmStartup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If Not m_Language Is Nothing Then
                Call m_Language.Dispose()
            End If
        End If
        m_Language = Nothing
        m_AddinCol = Nothing
        m_EntryPoingCol = Nothing
        MyBase.Dispose(disposing)
    End Sub

    'Erforderlich für den Windows Form-Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents imglstIcons As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents lblTemplates As System.Windows.Forms.Label
    Friend WithEvents lblWizards As System.Windows.Forms.Label
    Friend WithEvents gridTemplate As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents gridAddins As C1.Win.C1FlexGrid.C1FlexGrid
    Public WithEvents chkStartupWizard As System.Windows.Forms.CheckBox
    Friend WithEvents lblOpen As System.Windows.Forms.Label
    Friend WithEvents picNewProject As System.Windows.Forms.PictureBox
    Friend WithEvents picOpenProject As System.Windows.Forms.PictureBox
    Friend WithEvents lblNewProject As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents frameFileSep As System.Windows.Forms.GroupBox
    Friend WithEvents lblOpenProject As System.Windows.Forms.LinkLabel
    Friend WithEvents lblFile5 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblFile4 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblFile3 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblFile2 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblFile1 As System.Windows.Forms.LinkLabel

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStartup))
        Me.btCancel = New System.Windows.Forms.Button
        Me.imglstIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblTemplates = New System.Windows.Forms.Label
        Me.lblWizards = New System.Windows.Forms.Label
        Me.gridTemplate = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.gridAddins = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.chkStartupWizard = New System.Windows.Forms.CheckBox
        Me.lblOpen = New System.Windows.Forms.Label
        Me.picNewProject = New System.Windows.Forms.PictureBox
        Me.picOpenProject = New System.Windows.Forms.PictureBox
        Me.lblNewProject = New System.Windows.Forms.LinkLabel
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.frameFileSep = New System.Windows.Forms.GroupBox
        Me.lblOpenProject = New System.Windows.Forms.LinkLabel
        Me.lblFile5 = New System.Windows.Forms.LinkLabel
        Me.lblFile4 = New System.Windows.Forms.LinkLabel
        Me.lblFile3 = New System.Windows.Forms.LinkLabel
        Me.lblFile2 = New System.Windows.Forms.LinkLabel
        Me.lblFile1 = New System.Windows.Forms.LinkLabel
        CType(Me.gridTemplate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridAddins, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picNewProject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picOpenProject, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btCancel.Location = New System.Drawing.Point(340, 471)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btCancel.Size = New System.Drawing.Size(80, 22)
        Me.btCancel.TabIndex = 2
        Me.btCancel.Text = "Schließen"
        Me.btCancel.UseVisualStyleBackColor = False
        '
        'imglstIcons
        '
        Me.imglstIcons.ImageStream = CType(resources.GetObject("imglstIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imglstIcons.Images.SetKeyName(0, "")
        Me.imglstIcons.Images.SetKeyName(1, "")
        '
        'lblTemplates
        '
        Me.lblTemplates.BackColor = System.Drawing.Color.Transparent
        Me.lblTemplates.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTemplates.ForeColor = System.Drawing.Color.Navy
        Me.lblTemplates.Location = New System.Drawing.Point(4, 4)
        Me.lblTemplates.Name = "lblTemplates"
        Me.lblTemplates.Size = New System.Drawing.Size(372, 24)
        Me.lblTemplates.TabIndex = 34
        Me.lblTemplates.Text = "V o r l a g e n"
        Me.lblTemplates.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblWizards
        '
        Me.lblWizards.BackColor = System.Drawing.Color.Transparent
        Me.lblWizards.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWizards.ForeColor = System.Drawing.Color.Navy
        Me.lblWizards.Location = New System.Drawing.Point(4, 136)
        Me.lblWizards.Name = "lblWizards"
        Me.lblWizards.Size = New System.Drawing.Size(372, 24)
        Me.lblWizards.TabIndex = 35
        Me.lblWizards.Text = "W i z a r d s"
        Me.lblWizards.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'gridTemplate
        '
        Me.gridTemplate.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Both
        Me.gridTemplate.BackColor = System.Drawing.Color.Transparent
        Me.gridTemplate.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.gridTemplate.ColumnInfo = resources.GetString("gridTemplate.ColumnInfo")
        Me.gridTemplate.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridTemplate.ExtendLastCol = True
        Me.gridTemplate.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.gridTemplate.ForeColor = System.Drawing.Color.Blue
        Me.gridTemplate.HighLight = C1.Win.C1FlexGrid.HighLightEnum.WithFocus
        Me.gridTemplate.Location = New System.Drawing.Point(8, 32)
        Me.gridTemplate.Name = "gridTemplate"
        Me.gridTemplate.Rows.Count = 0
        Me.gridTemplate.Rows.DefaultSize = 17
        Me.gridTemplate.Rows.Fixed = 0
        Me.gridTemplate.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.gridTemplate.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridTemplate.Size = New System.Drawing.Size(416, 100)
        Me.gridTemplate.StyleInfo = resources.GetString("gridTemplate.StyleInfo")
        Me.gridTemplate.TabIndex = 37
        Me.gridTemplate.Tag = "NOLANG"
        Me.gridTemplate.Tree.Column = 0
        Me.gridTemplate.Tree.LineColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.gridTemplate.Tree.NodeImageCollapsed = CType(resources.GetObject("gridTemplate.Tree.NodeImageCollapsed"), System.Drawing.Image)
        Me.gridTemplate.Tree.NodeImageExpanded = CType(resources.GetObject("gridTemplate.Tree.NodeImageExpanded"), System.Drawing.Image)
        Me.gridTemplate.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.SimpleLeaf
        '
        'gridAddins
        '
        Me.gridAddins.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Both
        Me.gridAddins.BackColor = System.Drawing.Color.Transparent
        Me.gridAddins.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.gridAddins.ColumnInfo = resources.GetString("gridAddins.ColumnInfo")
        Me.gridAddins.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.gridAddins.ExtendLastCol = True
        Me.gridAddins.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.gridAddins.ForeColor = System.Drawing.Color.Blue
        Me.gridAddins.HighLight = C1.Win.C1FlexGrid.HighLightEnum.WithFocus
        Me.gridAddins.Location = New System.Drawing.Point(8, 164)
        Me.gridAddins.Name = "gridAddins"
        Me.gridAddins.Rows.Count = 0
        Me.gridAddins.Rows.DefaultSize = 17
        Me.gridAddins.Rows.Fixed = 0
        Me.gridAddins.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.gridAddins.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.gridAddins.Size = New System.Drawing.Size(416, 100)
        Me.gridAddins.StyleInfo = resources.GetString("gridAddins.StyleInfo")
        Me.gridAddins.TabIndex = 38
        Me.gridAddins.Tag = "NOLANG"
        Me.gridAddins.Tree.Column = 0
        Me.gridAddins.Tree.LineColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.gridAddins.Tree.NodeImageCollapsed = CType(resources.GetObject("gridAddins.Tree.NodeImageCollapsed"), System.Drawing.Image)
        Me.gridAddins.Tree.NodeImageExpanded = CType(resources.GetObject("gridAddins.Tree.NodeImageExpanded"), System.Drawing.Image)
        Me.gridAddins.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.SimpleLeaf
        '
        'chkStartupWizard
        '
        Me.chkStartupWizard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkStartupWizard.BackColor = System.Drawing.Color.Transparent
        Me.chkStartupWizard.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkStartupWizard.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkStartupWizard.Location = New System.Drawing.Point(8, 472)
        Me.chkStartupWizard.Name = "chkStartupWizard"
        Me.chkStartupWizard.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkStartupWizard.Size = New System.Drawing.Size(326, 23)
        Me.chkStartupWizard.TabIndex = 39
        Me.chkStartupWizard.Text = "Wizard beim Programmstart anzeigen"
        Me.chkStartupWizard.UseVisualStyleBackColor = False
        '
        'lblOpen
        '
        Me.lblOpen.BackColor = System.Drawing.Color.Transparent
        Me.lblOpen.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOpen.ForeColor = System.Drawing.Color.Navy
        Me.lblOpen.Location = New System.Drawing.Point(4, 267)
        Me.lblOpen.Name = "lblOpen"
        Me.lblOpen.Size = New System.Drawing.Size(372, 24)
        Me.lblOpen.TabIndex = 51
        Me.lblOpen.Text = "Ö f f n e n"
        Me.lblOpen.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'picNewProject
        '
        Me.picNewProject.BackColor = System.Drawing.Color.Transparent
        Me.picNewProject.Image = CType(resources.GetObject("picNewProject.Image"), System.Drawing.Image)
        Me.picNewProject.Location = New System.Drawing.Point(12, 439)
        Me.picNewProject.Name = "picNewProject"
        Me.picNewProject.Size = New System.Drawing.Size(16, 16)
        Me.picNewProject.TabIndex = 50
        Me.picNewProject.TabStop = False
        '
        'picOpenProject
        '
        Me.picOpenProject.BackColor = System.Drawing.Color.Transparent
        Me.picOpenProject.Image = CType(resources.GetObject("picOpenProject.Image"), System.Drawing.Image)
        Me.picOpenProject.Location = New System.Drawing.Point(12, 407)
        Me.picOpenProject.Name = "picOpenProject"
        Me.picOpenProject.Size = New System.Drawing.Size(16, 16)
        Me.picOpenProject.TabIndex = 49
        Me.picOpenProject.TabStop = False
        '
        'lblNewProject
        '
        Me.lblNewProject.BackColor = System.Drawing.Color.Transparent
        Me.lblNewProject.Location = New System.Drawing.Point(32, 439)
        Me.lblNewProject.Name = "lblNewProject"
        Me.lblNewProject.Size = New System.Drawing.Size(384, 16)
        Me.lblNewProject.TabIndex = 40
        Me.lblNewProject.TabStop = True
        Me.lblNewProject.Text = "&Leeres Projekt"
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Location = New System.Drawing.Point(4, 427)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(424, 4)
        Me.GroupBox2.TabIndex = 48
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "NOLANG"
        Me.GroupBox2.Text = "GroupBox2"
        '
        'frameFileSep
        '
        Me.frameFileSep.BackColor = System.Drawing.Color.Transparent
        Me.frameFileSep.Location = New System.Drawing.Point(4, 395)
        Me.frameFileSep.Name = "frameFileSep"
        Me.frameFileSep.Size = New System.Drawing.Size(424, 4)
        Me.frameFileSep.TabIndex = 47
        Me.frameFileSep.TabStop = False
        Me.frameFileSep.Tag = "NOLANG"
        Me.frameFileSep.Text = "GroupBox1"
        '
        'lblOpenProject
        '
        Me.lblOpenProject.BackColor = System.Drawing.Color.Transparent
        Me.lblOpenProject.Location = New System.Drawing.Point(32, 407)
        Me.lblOpenProject.Name = "lblOpenProject"
        Me.lblOpenProject.Size = New System.Drawing.Size(384, 16)
        Me.lblOpenProject.TabIndex = 46
        Me.lblOpenProject.TabStop = True
        Me.lblOpenProject.Text = "&Weitere Dateien"
        '
        'lblFile5
        '
        Me.lblFile5.BackColor = System.Drawing.Color.Transparent
        Me.lblFile5.Location = New System.Drawing.Point(32, 375)
        Me.lblFile5.Name = "lblFile5"
        Me.lblFile5.Size = New System.Drawing.Size(384, 16)
        Me.lblFile5.TabIndex = 45
        Me.lblFile5.TabStop = True
        Me.lblFile5.Tag = "NOLANG"
        Me.lblFile5.Text = "LinkLabel1"
        '
        'lblFile4
        '
        Me.lblFile4.BackColor = System.Drawing.Color.Transparent
        Me.lblFile4.Location = New System.Drawing.Point(32, 355)
        Me.lblFile4.Name = "lblFile4"
        Me.lblFile4.Size = New System.Drawing.Size(384, 16)
        Me.lblFile4.TabIndex = 44
        Me.lblFile4.TabStop = True
        Me.lblFile4.Tag = "NOLANG"
        Me.lblFile4.Text = "LinkLabel1"
        '
        'lblFile3
        '
        Me.lblFile3.BackColor = System.Drawing.Color.Transparent
        Me.lblFile3.Location = New System.Drawing.Point(32, 335)
        Me.lblFile3.Name = "lblFile3"
        Me.lblFile3.Size = New System.Drawing.Size(384, 16)
        Me.lblFile3.TabIndex = 43
        Me.lblFile3.TabStop = True
        Me.lblFile3.Tag = "NOLANG"
        Me.lblFile3.Text = "LinkLabel1"
        '
        'lblFile2
        '
        Me.lblFile2.BackColor = System.Drawing.Color.Transparent
        Me.lblFile2.Location = New System.Drawing.Point(32, 315)
        Me.lblFile2.Name = "lblFile2"
        Me.lblFile2.Size = New System.Drawing.Size(384, 16)
        Me.lblFile2.TabIndex = 42
        Me.lblFile2.TabStop = True
        Me.lblFile2.Tag = "NOLANG"
        Me.lblFile2.Text = "LinkLabel1"
        '
        'lblFile1
        '
        Me.lblFile1.BackColor = System.Drawing.Color.Transparent
        Me.lblFile1.Location = New System.Drawing.Point(32, 295)
        Me.lblFile1.Name = "lblFile1"
        Me.lblFile1.Size = New System.Drawing.Size(384, 16)
        Me.lblFile1.TabIndex = 41
        Me.lblFile1.TabStop = True
        Me.lblFile1.Tag = "NOLANG"
        Me.lblFile1.Text = "LinkLabel1"
        '
        'frmStartup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(430, 503)
        Me.Controls.Add(Me.lblOpen)
        Me.Controls.Add(Me.picNewProject)
        Me.Controls.Add(Me.picOpenProject)
        Me.Controls.Add(Me.lblNewProject)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.frameFileSep)
        Me.Controls.Add(Me.lblOpenProject)
        Me.Controls.Add(Me.lblFile5)
        Me.Controls.Add(Me.lblFile4)
        Me.Controls.Add(Me.lblFile3)
        Me.Controls.Add(Me.lblFile2)
        Me.Controls.Add(Me.lblFile1)
        Me.Controls.Add(Me.chkStartupWizard)
        Me.Controls.Add(Me.gridAddins)
        Me.Controls.Add(Me.gridTemplate)
        Me.Controls.Add(Me.lblWizards)
        Me.Controls.Add(Me.lblTemplates)
        Me.Controls.Add(Me.btCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStartup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "QuaneVel"
        CType(Me.gridTemplate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridAddins, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picNewProject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picOpenProject, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
