Partial Class frmProfile
#Region "Windows Form Designer generated code "
	Friend WithEvents pnlLeft As System.Windows.Forms.Panel
	Friend WithEvents lsvProfiles As PWUtil4.ctrlListView
	Friend WithEvents ColumnProfile As System.Windows.Forms.ColumnHeader
    Friend WithEvents pnlEdit As System.Windows.Forms.Panel
    Friend WithEvents txtEditProfile As System.Windows.Forms.TextBox
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
            m_Language = Nothing
        End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    Public WithEvents btCancel As System.Windows.Forms.Button
    Public WithEvents btOk As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.btCancel = New System.Windows.Forms.Button
		Me.btOk = New System.Windows.Forms.Button
		Me.grpListView = New System.Windows.Forms.GroupBox
		Me.pnlLeft = New System.Windows.Forms.Panel
        Me.lsvProfiles = New PWUtil4.ctrlListView
        Me.ColumnProfile = New System.Windows.Forms.ColumnHeader
		Me.pnlEdit = New System.Windows.Forms.Panel
        Me.txtEditProfile = New System.Windows.Forms.TextBox
        Me.btRename = New System.Windows.Forms.Button
		Me.btDelete = New System.Windows.Forms.Button
		Me.grpListView.SuspendLayout()
		Me.pnlLeft.SuspendLayout()
		Me.pnlEdit.SuspendLayout()
		Me.SuspendLayout()
		Me.btCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
		Me.btCancel.BackColor = System.Drawing.SystemColors.Control
		Me.btCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.btCancel.Location = New System.Drawing.Point(252, 254)
		Me.btCancel.Name = "btCancel"
		Me.btCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.btCancel.Size = New System.Drawing.Size(80, 22)
		Me.btCancel.TabIndex = 7
		Me.btCancel.Text = "&Abbruch"
		Me.btCancel.UseVisualStyleBackColor = False
		Me.btOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
		Me.btOk.BackColor = System.Drawing.SystemColors.Control
		Me.btOk.Cursor = System.Windows.Forms.Cursors.Default
		Me.btOk.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btOk.ForeColor = System.Drawing.SystemColors.ControlText
		Me.btOk.Location = New System.Drawing.Point(160, 254)
		Me.btOk.Name = "btOk"
		Me.btOk.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.btOk.Size = New System.Drawing.Size(80, 22)
		Me.btOk.TabIndex = 6
		Me.btOk.Text = "&OK"
		Me.btOk.UseVisualStyleBackColor = False
		Me.grpListView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grpListView.Controls.Add(Me.pnlLeft)
        Me.grpListView.Controls.Add(Me.btRename)
		Me.grpListView.Controls.Add(Me.btDelete)
		Me.grpListView.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.grpListView.Location = New System.Drawing.Point(4, 4)
		Me.grpListView.Name = "grpListView"
		Me.grpListView.Size = New System.Drawing.Size(336, 242)
		Me.grpListView.TabIndex = 0
		Me.grpListView.TabStop = False
		Me.pnlLeft.Controls.Add(Me.lsvProfiles)
		Me.pnlLeft.Controls.Add(Me.pnlEdit)
		Me.pnlLeft.Location = New System.Drawing.Point(8, 12)
		Me.pnlLeft.Name = "pnlLeft"
		Me.pnlLeft.Size = New System.Drawing.Size(232, 222)
		Me.pnlLeft.TabIndex = 7
		Me.lsvProfiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnProfile})
		Me.lsvProfiles.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lsvProfiles.FullRowSelect = True
		Me.lsvProfiles.GridLines = True
		Me.lsvProfiles.HideSelection = False
		Me.lsvProfiles.Location = New System.Drawing.Point(0, 27)
		Me.lsvProfiles.MultiSelect = False
		Me.lsvProfiles.Name = "lsvProfiles"
		Me.lsvProfiles.Size = New System.Drawing.Size(232, 195)
		Me.lsvProfiles.Sorting = System.Windows.Forms.SortOrder.Ascending
		Me.lsvProfiles.TabIndex = 4
		Me.lsvProfiles.UseCompatibleStateImageBehavior = False
		Me.lsvProfiles.View = System.Windows.Forms.View.Details
		Me.ColumnProfile.Text = "Profil"
		Me.ColumnProfile.Width = 228
		Me.pnlEdit.Controls.Add(Me.txtEditProfile)
		Me.pnlEdit.Dock = System.Windows.Forms.DockStyle.Top
		Me.pnlEdit.Location = New System.Drawing.Point(0, 0)
		Me.pnlEdit.Name = "pnlEdit"
		Me.pnlEdit.Size = New System.Drawing.Size(232, 27)
		Me.pnlEdit.TabIndex = 3
		Me.txtEditProfile.Dock = System.Windows.Forms.DockStyle.Top
		Me.txtEditProfile.Location = New System.Drawing.Point(0, 0)
		Me.txtEditProfile.Name = "txtEditProfile"
		Me.txtEditProfile.Size = New System.Drawing.Size(232, 20)
		Me.txtEditProfile.TabIndex = 6
		Me.btRename.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.btRename.BackColor = System.Drawing.SystemColors.Control
		Me.btRename.Cursor = System.Windows.Forms.Cursors.Default
		Me.btRename.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btRename.ForeColor = System.Drawing.SystemColors.ControlText
		Me.btRename.Location = New System.Drawing.Point(248, 12)
		Me.btRename.Name = "btRename"
		Me.btRename.Size = New System.Drawing.Size(80, 22)
		Me.btRename.TabIndex = 3
		Me.btRename.Text = "Umbe&nennen"
		Me.btRename.UseVisualStyleBackColor = False
		Me.btDelete.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
		Me.btDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btDelete.Location = New System.Drawing.Point(248, 40)
		Me.btDelete.Name = "btDelete"
		Me.btDelete.Size = New System.Drawing.Size(80, 22)
		Me.btDelete.TabIndex = 4
		Me.btDelete.Text = "&Löschen"
		Me.AcceptButton = Me.btOk
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.btCancel
		Me.ClientSize = New System.Drawing.Size(342, 286)
		Me.ControlBox = False
		Me.Controls.Add(Me.btCancel)
		Me.Controls.Add(Me.btOk)
		Me.Controls.Add(Me.grpListView)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmProfile"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Profil"
		Me.grpListView.ResumeLayout(False)
		Me.pnlLeft.ResumeLayout(False)
		Me.pnlEdit.ResumeLayout(False)
		Me.pnlEdit.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents grpListView As System.Windows.Forms.GroupBox
    Friend WithEvents btRename As System.Windows.Forms.Button
    Friend WithEvents btDelete As System.Windows.Forms.Button
#End Region
End Class
