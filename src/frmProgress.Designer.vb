Partial Class frmProgress
    Inherits QuaneVel.frmPWStdForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        m_DoProgressDelegate = Nothing
        m_Language = Nothing
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btCancel = New System.Windows.Forms.Button
        Me.lblState = New System.Windows.Forms.Label
        Me.ctrlLedIndicator = New QuaneVel.ctrlLEDIndicator
        Me.lblActionActive = New System.Windows.Forms.Label
        Me.lblPercent = New System.Windows.Forms.Label
        Me.timIndicator = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btCancel.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btCancel.Location = New System.Drawing.Point(257, 72)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btCancel.Size = New System.Drawing.Size(93, 25)
        Me.btCancel.TabIndex = 6
        Me.btCancel.Text = "&Abbruch"
        Me.btCancel.UseVisualStyleBackColor = False
        '
        'lblState
        '
        Me.lblState.BackColor = System.Drawing.SystemColors.Control
        Me.lblState.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblState.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblState.Location = New System.Drawing.Point(7, 7)
        Me.lblState.Name = "lblState"
        Me.lblState.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblState.Size = New System.Drawing.Size(342, 16)
        Me.lblState.TabIndex = 7
        Me.lblState.Text = "Status"
        Me.lblState.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ctrlLedIndicator
        '
        Me.ctrlLedIndicator.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ctrlLedIndicator.Location = New System.Drawing.Point(7, 69)
        Me.ctrlLedIndicator.Name = "ctrlLedIndicator"
        Me.ctrlLedIndicator.Size = New System.Drawing.Size(37, 30)
        Me.ctrlLedIndicator.TabIndex = 9
        '
        'lblActionActive
        '
        Me.lblActionActive.BackColor = System.Drawing.SystemColors.Control
        Me.lblActionActive.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblActionActive.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblActionActive.Location = New System.Drawing.Point(7, 30)
        Me.lblActionActive.Name = "lblActionActive"
        Me.lblActionActive.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblActionActive.Size = New System.Drawing.Size(343, 35)
        Me.lblActionActive.TabIndex = 10
        Me.lblActionActive.Text = "QuaneVel Aktion aktiv. Bitte haben Sie einen Moment Geduld."
        Me.lblActionActive.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblPercent
        '
        Me.lblPercent.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblPercent.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPercent.Location = New System.Drawing.Point(42, 78)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(68, 17)
        Me.lblPercent.TabIndex = 11
        Me.lblPercent.Tag = "NOLANG"
        Me.lblPercent.Text = "0 %"
        '
        'timIndicator
        '
        Me.timIndicator.Enabled = True
        '
        'frmProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(355, 103)
        Me.ControlBox = False
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.lblPercent)
        Me.Controls.Add(Me.lblActionActive)
        Me.Controls.Add(Me.ctrlLedIndicator)
        Me.Controls.Add(Me.lblState)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Caption = "QuaneVel"
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProgress"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "QuaneVel"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents btCancel As System.Windows.Forms.Button
    Public WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents ctrlLedIndicator As QuaneVel.ctrlLEDIndicator
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Public WithEvents lblActionActive As System.Windows.Forms.Label
    Friend WithEvents timIndicator As System.Windows.Forms.Timer

End Class
