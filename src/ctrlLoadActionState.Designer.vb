<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlLoadActionState
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ctrlLedIndicator As ctrlLEDIndicator
    Friend WithEvents timLED As System.Windows.Forms.Timer
    Friend WithEvents picAction As System.Windows.Forms.PictureBox
    Friend WithEvents lblAction As System.Windows.Forms.Label
    Friend WithEvents picDone As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ctrlLoadActionState))
        Me.picAction = New System.Windows.Forms.PictureBox
        Me.ctrlLedIndicator = New QuaneVel.ctrlLEDIndicator
        Me.lblAction = New System.Windows.Forms.Label
        Me.timLED = New System.Windows.Forms.Timer(Me.components)
        Me.picDone = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picAction
        '
        Me.picAction.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.picAction.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picAction.Location = New System.Drawing.Point(4, 4)
        Me.picAction.Name = "picAction"
        Me.picAction.Size = New System.Drawing.Size(36, 36)
        Me.picAction.TabIndex = 0
        Me.picAction.TabStop = False
        '
        'ctrlLedIndicator
        '
        Me.ctrlLedIndicator.Location = New System.Drawing.Point(9, 12)
        Me.ctrlLedIndicator.Name = "ctrlLedIndicator"
        Me.ctrlLedIndicator.Size = New System.Drawing.Size(28, 20)
        Me.ctrlLedIndicator.TabIndex = 10
        Me.ctrlLedIndicator.Visible = False
        '
        'lblAction
        '
        Me.lblAction.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.lblAction.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblAction.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAction.Location = New System.Drawing.Point(44, 4)
        Me.lblAction.Name = "lblAction"
        Me.lblAction.Size = New System.Drawing.Size(424, 36)
        Me.lblAction.TabIndex = 11
        Me.lblAction.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'timLED
        '
        Me.timLED.Interval = 300
        '
        'picDone
        '
        Me.picDone.Image = CType(resources.GetObject("picDone.Image"), System.Drawing.Image)
        Me.picDone.Location = New System.Drawing.Point(8, 8)
        Me.picDone.Name = "picDone"
        Me.picDone.Size = New System.Drawing.Size(28, 28)
        Me.picDone.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picDone.TabIndex = 12
        Me.picDone.TabStop = False
        Me.picDone.Visible = False
        '
        'ctrlLoadActionState
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.Controls.Add(Me.ctrlLedIndicator)
        Me.Controls.Add(Me.picDone)
        Me.Controls.Add(Me.lblAction)
        Me.Controls.Add(Me.picAction)
        Me.Name = "ctrlLoadActionState"
        Me.Size = New System.Drawing.Size(472, 44)
        Me.ResumeLayout(False)

    End Sub

End Class
