''' <summary>
''' Print settings dialog: the options that clsXsl reads from Settings\Print.
''' </summary>
Friend Class frmPrintSettings
    Inherits System.Windows.Forms.Form

    Private WithEvents btOK As New Button
    Private WithEvents btCancel As New Button

    Public Sub New()
        Me.Name = "frmPrintSettings"
        Me.Text = "Druckeinstellungen"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        btOK.Name = "btOK"
        btOK.Text = "OK"
        btOK.DialogResult = DialogResult.OK
        btCancel.Name = "btCancel"
        btCancel.Text = "Abbrechen"
        btCancel.DialogResult = DialogResult.Cancel
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        buttons.Controls.Add(btCancel)
        buttons.Controls.Add(btOK)
        Me.Controls.Add(buttons)
        Me.AcceptButton = btOK
        Me.CancelButton = btCancel
    End Sub

    ''' <summary>True when the user confirmed the settings.</summary>
    Public Shadows Function ShowDialog(ByVal fdtstyle As Boolean) As Boolean
        Return MyBase.ShowDialog(MainForm) = DialogResult.OK
    End Function
End Class
