Partial Public Class frmMDIChild
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not components Is Nothing Then
        components.Dispose()
      End If

      m_Language = Nothing
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form rDesigner
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form rDesigner
  'It can be modified using the Windows Form rDesigner. 
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMDIChild))
    Me.SuspendLayout()
    '
    'frmMDIChild
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(319, 284)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "frmMDIChild"
    Me.Text = "Form1"
    Me.ResumeLayout(False)

  End Sub

End Class
