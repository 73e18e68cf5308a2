Option Strict Off
Option Explicit On

Partial Class frmStart
    Inherits frmPWStdForm

    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents picLabelGrau As System.Windows.Forms.PictureBox

    'WICHTIG: Die folgende Prozedur wird vom Windows Form-Designer benötigt.
    'Sie kann mit dem Windows Form-Designer modifiziert werden.  Die Verwendung des Codeeditors zum
    'Modifizieren ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStart))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picLabelGrau = New System.Windows.Forms.PictureBox()
        CType(Me.picLabelGrau, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picLabelGrau
        '
        Me.picLabelGrau.BackColor = System.Drawing.SystemColors.Control
        Me.picLabelGrau.Cursor = System.Windows.Forms.Cursors.Default
        Me.picLabelGrau.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picLabelGrau.Image = CType(resources.GetObject("picLabelGrau.Image"), System.Drawing.Image)
        Me.picLabelGrau.Location = New System.Drawing.Point(0, 330)
        Me.picLabelGrau.Name = "picLabelGrau"
        Me.picLabelGrau.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picLabelGrau.Size = New System.Drawing.Size(404, 67)
        Me.picLabelGrau.TabIndex = 0
        Me.picLabelGrau.TabStop = False
        '
        'frmStart
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(330, 468)
        Me.ControlBox = False
        Me.Controls.Add(Me.picLabelGrau)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Caption = "QuaneVel"
        Me.Location = New System.Drawing.Point(217, 162)
        Me.Name = "frmStart"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "QuaneVel"
        CType(Me.picLabelGrau, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
