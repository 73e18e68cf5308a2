''' <summary>
''' Shows a memory-usage warning with a blinking LED and a close button. The text is loaded from the
''' language resources when the control is built. Closing asks the main form to remove the message.
''' </summary>
Public Class ctrlMemoryWarning
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        SetLanguage()
    End Sub

#Region "Set Language"

    Friend Sub SetLanguage()
        ' Each literal \n in the returned text becomes a real line break, so a resource can hold a
        ' multi-line message on one line.
        Me.lblMessage.Text = MainLanguage.GetString(Me.Name, "lblMessage", "Hinweis:\nQuaneVel meldet zu hohen Speicherverbrauch.\nMögliche Ursache: es sind entweder sehr viele DTM gleichzeitig geöffnet, oder es sind sehr viele Verbindungen gleichzeitig aufgebaut.").Replace("\n", vbNewLine)
    End Sub

#End Region

    Private m_WndId As String

#Region "frmMain Callbacks"

    Private Delegate Sub SetCaptionDelegate()

    Private Delegate Sub SetProcessDelegate(ByVal progress As Single, ByVal state As String)

#End Region

#Region "Close Button"

    Private Sub btClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btClose.Click
        Try
            TraceIn()

            MainForm.RemoveMemoryMessage(True)

            TraceOut(Nothing)
        Catch ex As Exception
            ' The exception is reported here and does not escape the click handler.
            ShowExeption(ex)
        End Try
    End Sub

#End Region

    Private Sub timToggle_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timToggle.Tick
        ' Each timer tick flips the LED, which makes it blink.
        Me.ctrlLedIndicator.Toggle()
    End Sub
End Class
