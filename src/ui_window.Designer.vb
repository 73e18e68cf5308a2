Partial Public Class frmUiWindow

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then components.Dispose()
            If MainLanguage IsNot Nothing Then MainLanguage.Remove(Me)
            m_PWCtrl = Nothing
            m_Src = Nothing
            m_UnloadControlWindow = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmUiWindow))
        '
        'frmUiWindow
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(940, 347)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmUiWindow"
        Me.ShowInTaskbar = False
        Me.Text = "QuaneVel Window"

    End Sub

End Class

Partial Public Class frmUnloadControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then components.Dispose()
            m_Ctrl = Nothing
            m_Language = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub


    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtDevice As System.Windows.Forms.TextBox
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Public WithEvents imgCom As System.Windows.Forms.PictureBox
    Public WithEvents btOK As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUnloadControl))
        Me.txtDevice = New System.Windows.Forms.TextBox
        Me.lblCaption = New System.Windows.Forms.Label
        Me.imgCom = New System.Windows.Forms.PictureBox
        Me.btOK = New System.Windows.Forms.Button
        CType(Me.imgCom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtDevice
        '
        Me.txtDevice.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDevice.Location = New System.Drawing.Point(70, 40)
        Me.txtDevice.Name = "txtDevice"
        Me.txtDevice.ReadOnly = True
        Me.txtDevice.Size = New System.Drawing.Size(232, 13)
        Me.txtDevice.TabIndex = 17
        '
        'lblCaption
        '
        Me.lblCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.Location = New System.Drawing.Point(62, 10)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(244, 24)
        Me.lblCaption.TabIndex = 14
        Me.lblCaption.Text = "Fenster wird geschlossen. Bitte warten ..."
        '
        'imgCom
        '
        Me.imgCom.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgCom.Image = CType(resources.GetObject("imgCom.Image"), System.Drawing.Image)
        Me.imgCom.Location = New System.Drawing.Point(12, 16)
        Me.imgCom.Name = "imgCom"
        Me.imgCom.Size = New System.Drawing.Size(32, 32)
        Me.imgCom.TabIndex = 13
        Me.imgCom.TabStop = False
        '
        'btOK
        '
        Me.btOK.BackColor = System.Drawing.SystemColors.Control
        Me.btOK.CausesValidation = False
        Me.btOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.btOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btOK.Location = New System.Drawing.Point(230, 64)
        Me.btOK.Name = "btOK"
        Me.btOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btOK.Size = New System.Drawing.Size(80, 22)
        Me.btOK.TabIndex = 12
        Me.btOK.Text = "&Schließen"
        Me.btOK.UseVisualStyleBackColor = False
        '
        'frmUnloadControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(320, 91)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtDevice)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.imgCom)
        Me.Controls.Add(Me.btOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmUnloadControl"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Benutzerinterface schließen"
        CType(Me.imgCom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

Partial Friend Class frmWindowList

    Friend WithEvents panelButtons As System.Windows.Forms.Panel
    Public WithEvents btCancel As System.Windows.Forms.Button
    Public WithEvents btOk As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If components IsNot Nothing Then components.Dispose()
            m_Language = Nothing
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents lstWindows As System.Windows.Forms.ListBox

    ' Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
    ' Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    ' Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lstWindows = New System.Windows.Forms.ListBox
        Me.panelButtons = New System.Windows.Forms.Panel
        Me.btOk = New System.Windows.Forms.Button
        Me.btCancel = New System.Windows.Forms.Button
        Me.panelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstWindows
        '
        Me.lstWindows.BackColor = System.Drawing.SystemColors.Window
        Me.lstWindows.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstWindows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstWindows.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstWindows.IntegralHeight = False
        Me.lstWindows.Location = New System.Drawing.Point(0, 0)
        Me.lstWindows.Name = "lstWindows"
        Me.lstWindows.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstWindows.Size = New System.Drawing.Size(290, 298)
        Me.lstWindows.Sorted = True
        Me.lstWindows.TabIndex = 0
        Me.lstWindows.Tag = "NOLANG"
        '
        'panelButtons
        '
        Me.panelButtons.Controls.Add(Me.btCancel)
        Me.panelButtons.Controls.Add(Me.btOk)
        Me.panelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelButtons.Location = New System.Drawing.Point(0, 298)
        Me.panelButtons.Name = "panelButtons"
        Me.panelButtons.Size = New System.Drawing.Size(290, 37)
        Me.panelButtons.TabIndex = 3
        '
        'btOk
        '
        Me.btOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOk.BackColor = System.Drawing.SystemColors.Control
        Me.btOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.btOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btOk.Location = New System.Drawing.Point(117, 6)
        Me.btOk.Name = "btOk"
        Me.btOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btOk.Size = New System.Drawing.Size(80, 22)
        Me.btOk.TabIndex = 1
        Me.btOk.Text = "&OK"
        Me.btOk.UseVisualStyleBackColor = False
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btCancel.Location = New System.Drawing.Point(205, 6)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btCancel.Size = New System.Drawing.Size(80, 22)
        Me.btCancel.TabIndex = 2
        Me.btCancel.Text = "&Abbruch"
        Me.btCancel.UseVisualStyleBackColor = False
        '
        'frmWindowList
        '
        Me.AcceptButton = Me.btOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(290, 335)
        Me.ControlBox = False
        Me.Controls.Add(Me.lstWindows)
        Me.Controls.Add(Me.panelButtons)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWindowList"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Fenster"
        Me.panelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
