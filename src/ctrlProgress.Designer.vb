<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlProgress
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            m_SetProcessDelegate = Nothing
            m_SetCaptionDelegate = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


    Friend WithEvents panelRight As System.Windows.Forms.Panel
    Friend WithEvents panelCenter As System.Windows.Forms.Panel
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents progBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents ctrlLedIndicator As ctrlLEDIndicator
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents btClose As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlProgress))
        Me.panelRight = New System.Windows.Forms.Panel
        Me.ctrlLedIndicator = New QuaneVel.ctrlLEDIndicator
        Me.lblSource = New System.Windows.Forms.Label
        Me.panelCenter = New System.Windows.Forms.Panel
        Me.btClose = New System.Windows.Forms.Button
        Me.lblState = New System.Windows.Forms.Label
        Me.lblPercent = New System.Windows.Forms.Label
        Me.progBar = New System.Windows.Forms.ProgressBar
        Me.panelRight.SuspendLayout()
        Me.panelCenter.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelRight
        '
        Me.panelRight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelRight.Controls.Add(Me.ctrlLedIndicator)
        Me.panelRight.Controls.Add(Me.lblSource)
        Me.panelRight.Dock = System.Windows.Forms.DockStyle.Left
        Me.panelRight.Location = New System.Drawing.Point(0, 0)
        Me.panelRight.Name = "panelRight"
        Me.panelRight.Size = New System.Drawing.Size(164, 36)
        Me.panelRight.TabIndex = 0
        '
        'ctrlLedIndicator
        '
        Me.ctrlLedIndicator.Location = New System.Drawing.Point(4, 6)
        Me.ctrlLedIndicator.Name = "ctrlLedIndicator"
        Me.ctrlLedIndicator.Size = New System.Drawing.Size(32, 24)
        Me.ctrlLedIndicator.TabIndex = 1
        '
        'lblSource
        '
        Me.lblSource.Location = New System.Drawing.Point(36, 2)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(124, 30)
        Me.lblSource.TabIndex = 0
        Me.lblSource.Text = "Source"
        Me.lblSource.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'panelCenter
        '
        Me.panelCenter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelCenter.Controls.Add(Me.btClose)
        Me.panelCenter.Controls.Add(Me.lblState)
        Me.panelCenter.Controls.Add(Me.lblPercent)
        Me.panelCenter.Controls.Add(Me.progBar)
        Me.panelCenter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelCenter.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.panelCenter.Location = New System.Drawing.Point(164, 0)
        Me.panelCenter.Name = "panelCenter"
        Me.panelCenter.Size = New System.Drawing.Size(444, 36)
        Me.panelCenter.TabIndex = 2
        '
        'btClose
        '
        Me.btClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btClose.Image = CType(resources.GetObject("btClose.Image"), System.Drawing.Image)
        Me.btClose.Location = New System.Drawing.Point(426, 2)
        Me.btClose.Name = "btClose"
        Me.btClose.Size = New System.Drawing.Size(14, 14)
        Me.btClose.TabIndex = 3
        Me.btClose.TabStop = False
        '
        'lblState
        '
        Me.lblState.Location = New System.Drawing.Point(64, 18)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(368, 15)
        Me.lblState.TabIndex = 2
        Me.lblState.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPercent
        '
        Me.lblPercent.Location = New System.Drawing.Point(6, 18)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(52, 15)
        Me.lblPercent.TabIndex = 1
        Me.lblPercent.Text = "0.0%"
        Me.lblPercent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'progBar
        '
        Me.progBar.Location = New System.Drawing.Point(4, 2)
        Me.progBar.Name = "progBar"
        Me.progBar.Size = New System.Drawing.Size(410, 14)
        Me.progBar.TabIndex = 0
        '
        'ctrlProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.Controls.Add(Me.panelCenter)
        Me.Controls.Add(Me.panelRight)
        Me.Name = "ctrlProgress"
        Me.Size = New System.Drawing.Size(608, 36)
        Me.panelRight.ResumeLayout(False)
        Me.panelCenter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
