' Runs a chain of asynchronous action providers one after another in a modal dialog, with one
' state row per provider. Each timer tick starts the next provider and passes this form as its
' event sink. The provider reports back through OnMessage, OnProgress and OnEndAction. OnEndAction
' updates the row, folds the provider's result into an overall success flag, and either re-arms
' the timer for the next provider or closes the dialog. Cancelling stops the running provider and
' sets a flag that ends the chain after it.
Option Explicit On 

Public Class frmAsyncAction
    Implements PWID.IQuaneVelAsyncActionEvents

    Private m_ProviderCol As PWID.IQuaneVelAsyncActionProviderCollection
    Private m_Title As String
    Private m_StateCol As PWUtil4.clsCollection
    ''' <summary>
    ''' One-based position of the running provider in both collections; it is 0 until the first
    ''' timer tick.
    ''' </summary>
    Private m_ActiveIndex As Integer
    Private m_Language As PWUtil4.clsControlLanguageHelper
    ''' <summary>
    ''' Once set, OnProgress answers False and OnEndAction closes the dialog instead of starting the
    ''' next provider.
    ''' </summary>
    Private m_Cancel As Boolean = False
    Private m_Refid As String
    ''' <summary>
    ''' AND of the results of all providers run so far; StartAction returns it.
    ''' </summary>
    Private m_Success As Boolean = False

    ''' <summary>
    ''' Blocks until the dialog closes, so m_Success already holds the combined result of the
    ''' providers that ran.
    ''' </summary>
    Public Function StartAction(ByVal refid As String) As Boolean
        m_Refid = refid
        Me.ShowDialog(MainForm)
        Return m_Success
    End Function

    Public Sub New(ByVal title As String, ByVal actioncol As PWID.IQuaneVelAsyncActionProviderCollection)
        MyBase.New()
        m_Title = title
        Call InitializeComponent()
        Me.Font = New System.Drawing.Font(SystemInformation.MenuFont, FontStyle.Regular)
        Me.Text = title
        m_StateCol = New PWUtil4.clsCollection
        Dim i As Integer
        Dim statectrl As ctrlLoadActionState = Nothing
        Dim actionprovider As PWID.IQuaneVelAsyncActionProvider
        Dim top As Integer = 0
        m_ProviderCol = actioncol
        ' Stacks one state control per provider at increasing heights, so row i of m_StateCol
        ' belongs to provider i.
        For i = 1 To m_ProviderCol.Count
            statectrl = New ctrlLoadActionState
            m_StateCol.Add(statectrl)
            pnlTop.Controls.Add(statectrl)
            statectrl.Location = New Drawing.Point(0, top)
            top += statectrl.Height
            actionprovider = m_ProviderCol.Item(i)
            statectrl.SetCaption(actionprovider.Caption)
        Next
        ' Sizes the window to the row width and the total row height plus the button panel.
        Me.ClientSize = New Drawing.Size(statectrl.Width, Me.pnlButtons.Height + top)
        Me.lblStatus.Width = Me.ClientSize.Width - Me.lblStatus.Left - 4
        Me.btCancel.Left = Me.ClientSize.Width - Me.btCancel.Width - 4

        '***Language
        m_Language = New PWUtil4.clsControlLanguageHelper(MainLanguage, Me)
    End Sub

    ''' <summary>
    ''' A False return tells the provider to stop; progress and state are not shown.
    ''' </summary>
    Public Function OnProgress(ByVal progress As Single, ByVal state As String) As Boolean Implements PWID.IQuaneVelAsyncActionEvents.OnProgress
        If m_Cancel Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Refresh and DoEvents let the label repaint while the calling action is still running.
    ''' </summary>
    Private Sub SetStateText(ByVal message As String)
        With Me.lblStatus
            .Text = message
            .Refresh()
        End With
        DoEvents()
    End Sub

    Private Sub SetLanguage()
        m_Language.Update()
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Try
            Call TraceIn()

            Dim MsgEx_RefID As Int16
            Dim MsgEx_MessageType As PWID.QuaneVelEnumMessageTypes
            Dim MsgEx_Aux1 As Long
            Dim answer As PWID.QuaneVelEnumMessageReturn

            MsgEx_RefID = MSG_CANCEL_ACTION
            MsgEx_MessageType = PWID.QuaneVelEnumMessageTypes.YesNo
            MsgEx_Aux1 = 0
            ' The provider is cancelled only if the user answers Yes to the confirmation.
            answer = ShowMessage(MsgEx_RefID, MsgEx_MessageType, MsgEx_Aux1, Me.Text)
            If answer = PWID.QuaneVelEnumMessageReturn.MessageYes Then
                Dim ap As PWID.IQuaneVelAsyncActionProvider
                ap = m_ProviderCol.Item(m_ActiveIndex)
                If Not ap Is Nothing Then
                    ap.CancelAction(m_Refid)
                End If
                m_Cancel = True
            End If

            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            Call TraceIn()

            Call SetLanguage()
            m_ActiveIndex = 0
            ' Providers are not started during OnLoad; the timer starts the first one on a later
            ' tick.
            timStartAction.Enabled = True

            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        MyBase.OnLoad(e)
    End Sub

    Private Sub timStartAction_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timStartAction.Tick
        Try
            Call TraceIn()

            ' Disabling first makes each tick start exactly one provider; OnEndAction re-enables
            ' the timer for the next one.
            timStartAction.Enabled = False
            m_ActiveIndex = m_ActiveIndex + 1
            Dim ctrl As ctrlLoadActionState = m_StateCol.Item(m_ActiveIndex)
            ctrl.SetState(ctrlLoadActionState.PROVIDER_STATE.ACTIVE)
            Dim ap As PWID.IQuaneVelAsyncActionProvider
            ap = m_ProviderCol.Item(m_ActiveIndex)
            Call ap.StartAction(m_Refid, Me)      'refid ist jetzt der Datenbankbaum

            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnEndAction(ByVal refid As String, ByVal success As Boolean) Implements PWID.IQuaneVelAsyncActionEvents.OnEndAction
        Try
            Call TraceIn()

            ' The first provider sets the flag and later ones AND into it, so results True, False,
            ' True give True, then False, then False.
            If m_ActiveIndex = 1 Then
                m_Success = success
            Else
                m_Success = m_Success And success
            End If
            Call SetStateText("")
            If m_ActiveIndex > 0 Then
                Dim ctrl As ctrlLoadActionState
                Dim state As ctrlLoadActionState.PROVIDER_STATE
                If success Then
                    state = ctrlLoadActionState.PROVIDER_STATE.FINISHED_SUCCESS
                Else
                    state = ctrlLoadActionState.PROVIDER_STATE.FINISHED_FAILED
                End If
                ctrl = m_StateCol.Item(m_ActiveIndex)
                ctrl.SetState(state)
            End If
            ' Re-arming the timer starts the next provider on a later tick, after this callback
            ' returns, rather than inside it.
            If Not m_Cancel And m_ActiveIndex < m_ProviderCol.Count Then
                timStartAction.Enabled = True
            Else
                Me.Close()
                ' Mono drops Close while the cancel question is open; the dialog result then ends
                ' the dialog once the question is answered.
                If Me.Visible Then Me.DialogResult = DialogResult.Cancel
            End If

            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnMessage(ByVal refid As String, ByVal message As String) Implements PWID.IQuaneVelAsyncActionEvents.OnMessage
        Try
            Call TraceIn()

            Call SetStateText(message)

            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub


End Class
