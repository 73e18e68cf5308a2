<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewModule
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNewModule))
        Me.btCancel = New System.Windows.Forms.Button
        Me.btOk = New System.Windows.Forms.Button
        Me.lblDesc = New System.Windows.Forms.Label
        Me.lsvDevice = New PWUtil4.ctrlListView
        Me.lsvDevice_ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.lsvDevice_ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.imgTree = New System.Windows.Forms.ImageList(Me.components)
        Me.chkShowHidden = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'btCancel
        '
        Me.btCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btCancel.Location = New System.Drawing.Point(356, 230)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btCancel.Size = New System.Drawing.Size(80, 22)
        Me.btCancel.TabIndex = 3
        Me.btCancel.Text = "Abbruch"
        Me.btCancel.UseVisualStyleBackColor = False
        '
        'btOk
        '
        Me.btOk.BackColor = System.Drawing.SystemColors.Control
        Me.btOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.btOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btOk.Location = New System.Drawing.Point(262, 230)
        Me.btOk.Name = "btOk"
        Me.btOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btOk.Size = New System.Drawing.Size(80, 22)
        Me.btOk.TabIndex = 2
        Me.btOk.Text = "OK"
        Me.btOk.UseVisualStyleBackColor = False
        '
        'lblDesc
        '
        Me.lblDesc.BackColor = System.Drawing.SystemColors.Info
        Me.lblDesc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDesc.Location = New System.Drawing.Point(0, 204)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDesc.Size = New System.Drawing.Size(249, 53)
        Me.lblDesc.TabIndex = 2
        Me.lblDesc.Tag = "NOLANG"
        '
        'lsvDevice
        '
        Me.lsvDevice.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.lsvDevice_ColumnHeader1, Me.lsvDevice_ColumnHeader2})
        Me.lsvDevice.FullRowSelect = True
        Me.lsvDevice.GridLines = True
        Me.lsvDevice.HideSelection = False
        Me.lsvDevice.LargeImageList = Me.imgTree
        Me.lsvDevice.Location = New System.Drawing.Point(2, 2)
        Me.lsvDevice.MultiSelect = False
        Me.lsvDevice.Name = "lsvDevice"
        Me.lsvDevice.Size = New System.Drawing.Size(436, 198)
        Me.lsvDevice.SmallImageList = Me.imgTree
        Me.lsvDevice.TabIndex = 0
        Me.lsvDevice.UseCompatibleStateImageBehavior = False
        Me.lsvDevice.View = System.Windows.Forms.View.Details
        '
        'lsvDevice_ColumnHeader1
        '
        Me.lsvDevice_ColumnHeader1.Text = "Gerät"
        Me.lsvDevice_ColumnHeader1.Width = 216
        '
        'lsvDevice_ColumnHeader2
        '
        Me.lsvDevice_ColumnHeader2.Text = "Hersteller"
        Me.lsvDevice_ColumnHeader2.Width = 216
        '
        'imgTree
        '
        Me.imgTree.ImageStream = CType(resources.GetObject("imgTree.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgTree.TransparentColor = System.Drawing.Color.Transparent
        Me.imgTree.Images.SetKeyName(0, "")
        Me.imgTree.Images.SetKeyName(1, "")
        Me.imgTree.Images.SetKeyName(2, "")
        Me.imgTree.Images.SetKeyName(3, "")
        Me.imgTree.Images.SetKeyName(4, "")
        Me.imgTree.Images.SetKeyName(5, "")
        '
        'chkShowHidden
        '
        Me.chkShowHidden.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkShowHidden.Location = New System.Drawing.Point(262, 204)
        Me.chkShowHidden.Name = "chkShowHidden"
        Me.chkShowHidden.Size = New System.Drawing.Size(174, 16)
        Me.chkShowHidden.TabIndex = 1
        Me.chkShowHidden.Text = "&Gesperrte Geräte anzeigen"
        '
        'frmNewModule
        '
        Me.AcceptButton = Me.btOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(440, 258)
        Me.Controls.Add(Me.chkShowHidden)
        Me.Controls.Add(Me.lsvDevice)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOk)
        Me.Controls.Add(Me.lblDesc)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNewModule"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Gerät für"
        Me.ResumeLayout(False)

    End Sub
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
    Public WithEvents btCancel As System.Windows.Forms.Button
    Public WithEvents btOk As System.Windows.Forms.Button
    Public WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents lsvDevice As PWUtil4.ctrlListView
    Friend WithEvents imgTree As System.Windows.Forms.ImageList
    Friend WithEvents lsvDevice_ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lsvDevice_ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkShowHidden As System.Windows.Forms.CheckBox
#End Region
End Class
