''' <summary>
''' Shows the progress of one operation as a bar, percent text, state text, caption and LED. It also
''' has a close button. SetProgress and Caption can be called from any thread. On the UI thread they
''' update the controls directly. From other threads they queue the update with BeginInvoke, using
''' delegates built in the constructor. Close unloads the window registered under WindowId, or, if
''' none is found, removes this row from the main form by its ProgressId.
''' </summary>
Public Class ctrlProgress
    Inherits System.Windows.Forms.UserControl

    Private m_ProgressId As String
    Private m_WndId As String
    Private m_Caption As String
    Private m_SetProcessDelegate As SetProcessDelegate
    Private m_SetCaptionDelegate As SetCaptionDelegate

#Region "frmMain Callbacks"

    Private Delegate Sub SetCaptionDelegate()

    Private Delegate Sub SetProcessDelegate(ByVal progress As Single, ByVal state As String)

    Private Sub SetProgressInt(ByVal progress As Single, ByVal state As String)
        Try
            ' Progress is clamped to 0..100 because the bar takes whole numbers. For example,
            ' 37.46 sets the bar to 37 and shows "37.5%", and 123 shows "100.0%".
            If progress < 0 Then
                progress = 0
            ElseIf progress > 100 Then
                progress = 100
            End If

            Me.progBar.Value = CInt(progress)
            ' The LED changes once per update, so it blinks as often as progress is reported.
            Me.ctrlLedIndicator.Toggle()
            Me.lblState.Text = state
            Me.lblPercent.Text = Format(progress, "0.0") & "%"

            Me.Refresh()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub SetCaption()
        Try
            Me.lblSource.Text = m_Caption
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

#End Region

    Friend WriteOnly Property WindowId() As String
        Set(ByVal value As String)
            m_WndId = value
        End Set
    End Property

    Friend Sub SetProgress(ByVal progress As Single, ByVal state As String)
        If Not InvokeRequired Then
            SetProgressInt(progress, state)
        Else
            If Not m_SetProcessDelegate Is Nothing Then
                ' BeginInvoke returns without waiting, and the update runs later on the UI thread.
                BeginInvoke(m_SetProcessDelegate, progress, state)
            End If
        End If
    End Sub

    Friend Property Caption() As String
        Get
            Return m_Caption
        End Get
        Set(ByVal value As String)
            ' The value is stored before the update is queued. The queued SetCaption reads the
            ' latest m_Caption, so after quick repeated sets only the last one may appear.
            m_Caption = value
            If Not InvokeRequired Then
                SetCaption()
            Else
                If Not (m_SetCaptionDelegate Is Nothing) Then
                    BeginInvoke(m_SetCaptionDelegate)
                End If
            End If
        End Set
    End Property

    Public Sub New(ByVal progressid As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_ProgressId = progressid

        'Add any initialization after the InitializeComponent() call
        m_Caption = Me.lblSource.Text
        m_SetProcessDelegate = New SetProcessDelegate(AddressOf Me.SetProgressInt)
        m_SetCaptionDelegate = New SetCaptionDelegate(AddressOf Me.SetCaption)
    End Sub

    Private Sub panelCenter_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles panelCenter.Resize
        Try
            ' For example, with a panel 400 wide, the bar at Left 8 and a close button 20 wide,
            ' the bar becomes 400 - 16 - 20 - 4 = 360 wide and the button moves to Left 378.
            Me.progBar.Width = Me.panelCenter.Width - 2 * Me.progBar.Left - btClose.Width - 4

            Me.btClose.Left = Me.panelCenter.Width - btClose.Width - 2

            Me.lblState.Width = Me.panelCenter.Width - Me.lblState.Left - Me.progBar.Left
        Catch
        End Try
    End Sub

    Private Sub btClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btClose.Click
        Try
            TraceIn()

            Dim Wnd As IQuaneVelWindow
            Wnd = PWPOWindowCol.Item(m_WndId)

            ' If no window is registered under the id, the row removes itself from the main form.
            If Not Wnd Is Nothing Then
                Wnd.Unload()
            Else
                ' remove ctrlProgress from frmMain.
                MainForm.RemoveProgress(Me.m_ProgressId, Me)
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Friend ReadOnly Property ProgressId() As String
        Get
            Return m_ProgressId
        End Get
    End Property

End Class
