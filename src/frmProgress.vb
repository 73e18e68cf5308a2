' Shows a progress window with a state text, a percentage and a toggling LED, and lets the user
' cancel. Callers report through OnProgress, which draws directly on the UI thread or queues
' DoProgress through BeginInvoke from other threads. The Cancel button and Escape both try to
' unload the window. Once an unload succeeds, every OnProgress call returns False so the caller
' can stop.
Imports PWUtil4

Public Class frmProgress
    Inherits frmPWStdForm

    Private m_Language As clsControlLanguageHelper
    ''' <summary>
    ''' True only while a Cancel or Escape unload is running, so OnProgress skips drawing during it.
    ''' </summary>
    Private m_ProgressBlocked As Boolean
    Private m_Cancel As Boolean
    Private Delegate Sub DoProgressDelegate(ByVal progress As Single, ByVal state As String)
    Private m_DoProgressDelegate As DoProgressDelegate

#Region "Public Interface - Id Discovery"

    Friend Overrides ReadOnly Property ControlId() As String
        Get
            Return CType(Me, PWID.IQuaneVelDescriptor).id
        End Get
    End Property

#End Region

#Region " Public Interfaces - Form Specific "

    Public Sub New(ByVal id As String)
        MyBase.New(id, True, False, False)

        Me.InitializeComponent()
        Me.Font = New System.Drawing.Font(SystemInformation.MenuFont, FontStyle.Regular)

        m_DoProgressDelegate = New DoProgressDelegate(AddressOf DoProgress)

        m_Language = New clsControlLanguageHelper(modGlobalVariables.MainLanguage, Me, Nothing)
        m_Language.Update()
    End Sub

#End Region

#Region "QuaneVelWindow"

    Public Overrides ReadOnly Property WindowTyp() As PWID.QuaneVelEnumWindowTyp
        Get
            Return PWID.QuaneVelEnumWindowTyp.Form
        End Get
    End Property

    ''' <summary>
    ''' Returns False to tell the caller to stop: the form is disposed, cancelled, or could not
    ''' accept the queued update. Progress of zero or below draws nothing but still returns True.
    ''' </summary>
    Public Overrides Function OnProgress(ByVal progress As Single, ByVal state As String) As Boolean

        If Me.IsDisposed Then Return False
        If m_Cancel Then Return False

        If Not m_ProgressBlocked Then
            If progress > 0 Then
                If Not Me.InvokeRequired Then
                    Me.DoProgress(progress, state)
                Else
                    'Delegate Invoke; a form disposed meanwhile by a cancel reports that cancel
                    Try
                        Me.BeginInvoke(Me.m_DoProgressDelegate, progress, state)
                    Catch ex As InvalidOperationException
                        Return False
                    End Try
                End If
            End If
        End If
        Return True
    End Function

    Private Sub btCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btCancel.Click
        m_ProgressBlocked = True
        m_Cancel = True
        ' m_Cancel is set before Unload so a progress call arriving meanwhile already reads as
        ' cancelled; a refused unload clears it again.
        If Not DirectCast(Me, PWID.IQuaneVelWindow).Unload() Then
            m_Cancel = False
        End If
        m_ProgressBlocked = False
    End Sub

    Private Sub timIndicator_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timIndicator.Tick
        ctrlLedIndicator.Toggle()
    End Sub
#End Region

#Region "Private Members - LWM"

    ''' <summary>
    ''' Clamps to 0..100 and rounds, so 123.4 shows "100%" and 42.6 shows "43%".
    ''' </summary>
    Private Sub DoProgress(ByVal progress As Single, ByVal state As String)
        Try
            If progress < 0.0F Then
                progress = 0.0F
            ElseIf progress > 100.0F Then
                progress = 100.0F
            End If

            'Status
            With Me.lblState
                .Text = state
                ' Refresh and DoEvents repaint at once, since the caller may keep the UI thread
                ' busy between calls.
                .Refresh()
            End With

            'Prozent
            With Me.lblPercent
                .Text = Format(progress, "0") & "%"
                .Refresh()
            End With

            'Zweite LED 
            Me.ctrlLedIndicator.Toggle()

            DoEvents()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

#End Region

  Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    If e.KeyCode = Keys.Escape Then
      m_ProgressBlocked = True
      ' Unlike the button, m_Cancel is set only after Unload succeeds.
      If DirectCast(Me, PWID.IQuaneVelWindow).Unload() Then
        m_Cancel = True
      End If
      m_ProgressBlocked = False
      e.Handled = True
    End If
    MyBase.OnKeyDown(e)
  End Sub
End Class
