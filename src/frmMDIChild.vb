''' <summary>
''' Hosts one content control, always kept at index 0 of Controls, inside an MDI child window;
''' AddControl, GetControl and RemoveControl all work on that slot. On closing, the hosted control
''' is treated as an frmPWStdForm and asked to close first, and the window close is cancelled if it
''' stays open. SetNormalSize stores a one-shot client size that the Resize handler applies the next
''' time the window is in Normal state. While maximized, the child's own icon is parked in m_Icon
''' and the main form's icon is shown instead. The shadowed Icon property reads and writes whichever
''' slot holds the child's own icon at that moment.
''' </summary>
Public Class frmMDIChild

  Private m_Language As PWUtil4.clsControlLanguageHelper

  ''' <summary>
  ''' Set by SetNormalSize and cleared by the first Resize in Normal state, so the stored size is
  ''' applied only once.
  ''' </summary>
  Private m_bNormalStateSizeExists As Boolean = False
  Private m_NormalStateSize As Size

  ''' <summary>
  ''' Holds the child's own icon only while maximized and is Nothing otherwise, so a non-Nothing
  ''' value also means the icon is swapped out.
  ''' </summary>
  Private m_Icon As System.Drawing.Icon
  Private m_FormInit As Boolean = True

  Public Sub New()


    ' The CLR regines for the initialization 
    MyBase.New()

    ' This call is required by the Windows Form rDesigner.
    InitializeComponent()

    ' Uses the system menu font in points, and turns off auto scaling below so the designer layout
    ' is not rescaled when the font changes.
    Me.Font = New System.Drawing.Font(System.Windows.Forms.SystemInformation.MenuFont.FontFamily, _
                        System.Windows.Forms.SystemInformation.MenuFont.SizeInPoints, _
                        FontStyle.Regular, _
                        GraphicsUnit.Point)

    Me.AutoScaleMode = Windows.Forms.AutoScaleMode.None

    ' Created after InitializeComponent so the helper sees the finished controls before
    ' SetLanguage updates their texts.
    m_Language = New PWUtil4.clsControlLanguageHelper(MainLanguage, Me, Nothing)

    SetLanguage()

  End Sub

  ''' <summary>
  ''' If the first control is not an frmPWStdForm, the cast throws, the inner Catch swallows it and
  ''' the close goes ahead; otherwise a control that stays open after Close cancels the close.
  ''' </summary>
  Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)

    Try : TraceIn()

      Try
        If Me.Controls.Count > 0 Then
          Dim myCtrl As frmPWStdForm
          myCtrl = CType(Me.Controls(0), frmPWStdForm)

          myCtrl.Close()
          If Not myCtrl.IsClosed Then
            e.Cancel = True
            Exit Sub
          End If

        End If

      Catch ex As Exception

      End Try

      TraceOut(Nothing)
    Catch ex As Exception

      ShowExeption(ex)

    End Try

  End Sub

  Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
    MyBase.OnActivated(e)
    ' Tells the main form which child is now active each time this window gets activation.
    MainForm.TrackProjectNode(Me)
  End Sub



  ''' <summary>
  ''' Passes focus on to the hosted control, so keyboard input reaches it and not the empty frame.
  ''' </summary>
  Private Sub frmMDIChild_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
    If GetControl() Is Nothing = False Then
      GetControl().Focus()
    End If
  End Sub

  Private Sub frmMDIChild_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

    If Me.WindowState = FormWindowState.Normal Then
      If m_bNormalStateSizeExists Then
        m_bNormalStateSizeExists = False


        ' Example: SetNormalSize(640, 480) while maximized; on restore the client area becomes
        ' 640x480, and later manual resizes are left alone because the flag is cleared.
        Me.ClientSize = New System.Drawing.Size(m_NormalStateSize.Width, m_NormalStateSize.Height)
      End If

    End If

  End Sub

  Public Sub SetNormalSize(ByVal iWidth As Integer, ByVal iHeight As Integer)

    m_bNormalStateSizeExists = True

    m_NormalStateSize.Width = iWidth
    m_NormalStateSize.Height = iHeight

  End Sub

  Private Sub frmMDIChild_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged

    If Me.WindowState = FormWindowState.Maximized Then
      ' On maximize, the own icon is saved once and replaced by the main form's icon; the m_Icon
      ' check stops a second SizeChanged from saving the main icon over it.
      If m_Icon Is Nothing And MyBase.Icon Is Nothing = False Then
        m_Icon = MyBase.Icon
        MyBase.Icon = modGlobalVariables.MainForm.Icon
      End If
    Else
      If Not m_Icon Is Nothing Then
        MyBase.Icon = m_Icon
        m_Icon = Nothing
      End If
    End If

  End Sub

  ''' <summary>
  ''' The setter writes to m_Icon while the icon is swapped out, so a new icon set while maximized
  ''' is the one restored later.
  ''' </summary>
  Public Shadows Property Icon() As System.Drawing.Icon
    Get
      If Not m_Icon Is Nothing Then
        Return m_Icon
      Else
        Return MyBase.Icon
      End If
    End Get
    Set(ByVal Value As System.Drawing.Icon)
      If Not m_Icon Is Nothing Then
        m_Icon = Value
      Else
        MyBase.Icon = Value
      End If
    End Set
  End Property

  Public Sub AddControl(ByVal ctrl As Control)

    Try : TraceIn()

      Me.Controls.Add(ctrl)
      TraceOut(Nothing)
    Catch ex As Exception

      ShowExeption(ex)

    End Try

  End Sub

  Public Function GetControl() As Control

    Dim retControl As Control = Nothing
    Try : TraceIn()

      ' Returns Nothing when no control is hosted.
      If Me.Controls.Count > 0 Then
        retControl = Me.Controls(0)
      End If
      TraceOut(Nothing)
    Catch ex As Exception

      ShowExeption(ex)

    End Try
    Return retControl
  End Function

  Public Sub RemoveControl()

    Try : TraceIn()

      If Me.Controls.Count > 0 Then
        Me.Controls.RemoveAt(0)
      End If
      TraceOut(Nothing)
    Catch ex As Exception

      ShowExeption(ex)

    End Try

  End Sub

#Region "Multilanguage Support"

  Private Sub SetLanguage()

    m_Language.Update()

  End Sub

#End Region

End Class
