Partial Class frmPWStdForm
  Inherits System.Windows.Forms.Form

  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
      ' Removing from WNDCOL
      If m_QuaneVelWindow And m_bIsLoaded Then
        If Not PWPOPrivUiKernel Is Nothing Then
          PWPOPrivUiKernel.RemoveWindow(Me.id)
        End If
      End If

      ' PWUtil
      Me.m_PWBase = Nothing
      Me.m_PWBaseInfo = Nothing
      Me.m_PWBaseDesc = Nothing
      Me.m_CallbackCol = Nothing
      Me.m_Source = Nothing
      Me.m_Thread = Nothing

    End If
    MyBase.Dispose(disposing)
  End Sub

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.

  Friend WithEvents timLoad As System.Windows.Forms.Timer
  Private components As System.ComponentModel.IContainer


  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    components = New System.ComponentModel.Container
    timLoad = New System.Windows.Forms.Timer(components)
    SuspendLayout()
    '
    'timLoad
    '
    timLoad.Interval = 1
    '
    'frmPWStdForm
    '
    AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    ClientSize = New System.Drawing.Size(350, 314)
    MyBase.Name = "frmPWStdForm"
    Text = "Form1"
    ResumeLayout(False)

  End Sub

End Class
