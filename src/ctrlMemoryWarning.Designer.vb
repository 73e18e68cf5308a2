<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlMemoryWarning
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents panelCenter As System.Windows.Forms.Panel
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents panelRight As System.Windows.Forms.Panel
    Friend WithEvents ctrlLedIndicator As ctrlLEDIndicator
    Friend WithEvents timToggle As System.Windows.Forms.Timer
    Friend WithEvents btClose As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlMemoryWarning))
        Me.panelCenter = New System.Windows.Forms.Panel
        Me.btClose = New System.Windows.Forms.Button
        Me.lblMessage = New System.Windows.Forms.Label
        Me.panelRight = New System.Windows.Forms.Panel
        Me.timToggle = New System.Windows.Forms.Timer(Me.components)
        Me.ctrlLedIndicator = New QuaneVel.ctrlLEDIndicator
        Me.panelCenter.SuspendLayout()
        Me.panelRight.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelCenter
        '
        Me.panelCenter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelCenter.Controls.Add(Me.btClose)
        Me.panelCenter.Controls.Add(Me.lblMessage)
        Me.panelCenter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelCenter.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.panelCenter.Location = New System.Drawing.Point(39, 0)
        Me.panelCenter.Name = "panelCenter"
        Me.panelCenter.Size = New System.Drawing.Size(569, 45)
        Me.panelCenter.TabIndex = 2
        '
        'btClose
        '
        Me.btClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btClose.Image = CType(resources.GetObject("btClose.Image"), System.Drawing.Image)
        Me.btClose.Location = New System.Drawing.Point(550, 3)
        Me.btClose.Name = "btClose"
        Me.btClose.Size = New System.Drawing.Size(14, 14)
        Me.btClose.TabIndex = 3
        Me.btClose.TabStop = False
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(5, 3)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(539, 37)
        Me.lblMessage.TabIndex = 2
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'panelRight
        '
        Me.panelRight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelRight.Controls.Add(Me.ctrlLedIndicator)
        Me.panelRight.Dock = System.Windows.Forms.DockStyle.Left
        Me.panelRight.Location = New System.Drawing.Point(0, 0)
        Me.panelRight.Name = "panelRight"
        Me.panelRight.Size = New System.Drawing.Size(39, 45)
        Me.panelRight.TabIndex = 3
        '
        'timToggle
        '
        Me.timToggle.Enabled = True
        Me.timToggle.Interval = 300
        '
        'ctrlLedIndicator
        '
        Me.ctrlLedIndicator.Location = New System.Drawing.Point(6, 3)
        Me.ctrlLedIndicator.Name = "ctrlLedIndicator"
        Me.ctrlLedIndicator.Size = New System.Drawing.Size(32, 38)
        Me.ctrlLedIndicator.TabIndex = 1
        '
        'ctrlMemoryWarning
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.Controls.Add(Me.panelCenter)
        Me.Controls.Add(Me.panelRight)
        Me.Name = "ctrlMemoryWarning"
        Me.Size = New System.Drawing.Size(608, 45)
        Me.panelCenter.ResumeLayout(False)
        Me.panelRight.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
