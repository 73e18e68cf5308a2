''' <summary>
''' Shows one step of a loading sequence as a caption with a state marker: a blinking LED while
''' active, a done picture once finished, and neither while waiting. SetState first hides both
''' markers and stops the blink timer, then turns back on only what the new state needs. It gives
''' the LED, label and picture one shared background tint. Success and failure look the same.
''' </summary>
Public Class ctrlLoadActionState
    Inherits System.Windows.Forms.UserControl

    Public Enum PROVIDER_STATE
        WAITING = 0
        ACTIVE
        FINISHED_SUCCESS
        FINISHED_FAILED
    End Enum

    Private CACTIVE_BACKCOLOR As Color = Color.FromArgb(226, 229, 237)
    Private CFINISHED_BACKCOLOR As Color = Color.FromArgb(220, 243, 225)

    Friend Sub SetCaption(ByVal caption As String)
        Me.lblAction.Text = caption
    End Sub

    Friend Sub SetState(ByVal state As PROVIDER_STATE)
        Me.ctrlLedIndicator.Visible = False
        Me.picDone.Visible = False
        Me.timLED.Enabled = False
        Dim stateColor As Color
        ' WAITING matches no case, so stateColor keeps the default Color.Empty value.
        Select Case state
            Case PROVIDER_STATE.FINISHED_SUCCESS, PROVIDER_STATE.FINISHED_FAILED
                Me.picDone.Visible = True
                Me.picDone.BringToFront()
                stateColor = CFINISHED_BACKCOLOR
            Case PROVIDER_STATE.ACTIVE
                Me.ctrlLedIndicator.Visible = True
                Me.ctrlLedIndicator.BringToFront()
                Me.timLED.Enabled = True
                stateColor = CACTIVE_BACKCOLOR
        End Select
        With Me.ctrlLedIndicator
            .BackColor = stateColor
        End With
        Me.lblAction.BackColor = stateColor
        Me.picAction.BackColor = stateColor
        ' Refresh repaints at once, so the new state shows without waiting for an idle paint.
        Me.Refresh()
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub timLED_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timLED.Tick
        ' The timer runs only in the ACTIVE state, so each tick flips the LED and makes it blink.
        Me.ctrlLedIndicator.Toggle()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' This makes picDone square and lays the label out after it. For example, with Width 300
        ' and picDone at Left 4 with size 20x16, the width becomes 16. The label then starts at 20
        ' and is 300 - 8 - 20 = 272 wide.
        If Me.picDone.Height <> Me.picDone.Width Then
            Me.picDone.Width = Me.picDone.Height
            Me.lblAction.Left = Me.picDone.Left + Me.picDone.Width
            Me.lblAction.Width = Me.Width - 2 * (Me.picDone.Left) - Me.lblAction.Left
        End If

        MyBase.OnLoad(e)
    End Sub

End Class
