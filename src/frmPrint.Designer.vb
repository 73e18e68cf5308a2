Partial Class frmPrint
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrint))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.wwwPrint = New AxSHDocVw.AxWebBrowser
        Me.panelButtons = New PWUtil4.ButtonLibrary.ButtonBar
        Me.lblSep = New System.Windows.Forms.Label
        Me.btPrintPreview = New PWUtil4.ButtonLibrary.CommandButton
        Me.btSave = New PWUtil4.ButtonLibrary.CommandButton
        Me.btPrint = New PWUtil4.ButtonLibrary.CommandButton
        Me.btSettings = New PWUtil4.ButtonLibrary.CommandButton
        Me.btPageSetup = New PWUtil4.ButtonLibrary.CommandButton
        CType(Me.wwwPrint, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'wwwPrint
        '
        Me.wwwPrint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wwwPrint.Enabled = True
        Me.wwwPrint.Location = New System.Drawing.Point(0, 0)
        Me.wwwPrint.OcxState = CType(resources.GetObject("wwwPrint.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wwwPrint.Size = New System.Drawing.Size(674, 215)
        Me.wwwPrint.TabIndex = 0
        '
        'panelButtons
        '
        Me.panelButtons.BackColor = System.Drawing.SystemColors.Control
        Me.panelButtons.Controls.Add(Me.lblSep)
        Me.panelButtons.Controls.Add(Me.btPrintPreview)
        Me.panelButtons.Controls.Add(Me.btSave)
        Me.panelButtons.Controls.Add(Me.btPrint)
        Me.panelButtons.Controls.Add(Me.btSettings)
        Me.panelButtons.Controls.Add(Me.btPageSetup)
        Me.panelButtons.Cursor = System.Windows.Forms.Cursors.Default
        Me.panelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelButtons.ForeColor = System.Drawing.SystemColors.ControlText
        Me.panelButtons.Location = New System.Drawing.Point(0, 215)
        Me.panelButtons.Name = "panelButtons"
        Me.panelButtons.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.panelButtons.Size = New System.Drawing.Size(674, 38)
        Me.panelButtons.TabIndex = 0
        Me.panelButtons.TabStop = False
        Me.panelButtons.UseMaxLeftOffset = False
        '
        'lblSep
        '
        Me.lblSep.Location = New System.Drawing.Point(356, 12)
        Me.lblSep.Name = "lblSep"
        Me.lblSep.Size = New System.Drawing.Size(136, 16)
        Me.lblSep.TabIndex = 4
        '
        'btPrintPreview
        '
        Me.btPrintPreview.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.btPrintPreview.BackColor = System.Drawing.SystemColors.Control
        Me.btPrintPreview.Cursor = System.Windows.Forms.Cursors.Default
        Me.btPrintPreview.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btPrintPreview.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btPrintPreview.Location = New System.Drawing.Point(240, 8)
        Me.btPrintPreview.Name = "btPrintPreview"
        Me.btPrintPreview.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btPrintPreview.Size = New System.Drawing.Size(110, 22)
        Me.btPrintPreview.TabIndex = 3
        Me.btPrintPreview.Text = "&Druckvorschau ..."
        Me.btPrintPreview.UseVisualStyleBackColor = False
        '
        'btSave
        '
        Me.btSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btSave.BackColor = System.Drawing.SystemColors.Control
        Me.btSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.btSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btSave.Location = New System.Drawing.Point(498, 8)
        Me.btSave.Name = "btSave"
        Me.btSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btSave.Size = New System.Drawing.Size(80, 22)
        Me.btSave.TabIndex = 5
        Me.btSave.Text = "&Speichern ..."
        Me.btSave.UseVisualStyleBackColor = False
        '
        'btPrint
        '
        Me.btPrint.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btPrint.BackColor = System.Drawing.SystemColors.Control
        Me.btPrint.Cursor = System.Windows.Forms.Cursors.Default
        Me.btPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btPrint.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btPrint.Location = New System.Drawing.Point(586, 8)
        Me.btPrint.Name = "btPrint"
        Me.btPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btPrint.Size = New System.Drawing.Size(80, 22)
        Me.btPrint.TabIndex = 6
        Me.btPrint.Text = "&Drucken"
        Me.btPrint.UseVisualStyleBackColor = False
        '
        'btSettings
        '
        Me.btSettings.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.btSettings.BackColor = System.Drawing.SystemColors.Control
        Me.btSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.btSettings.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btSettings.Location = New System.Drawing.Point(8, 8)
        Me.btSettings.Name = "btSettings"
        Me.btSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btSettings.Size = New System.Drawing.Size(110, 22)
        Me.btSettings.TabIndex = 1
        Me.btSettings.Text = "&Einstellungen ..."
        Me.btSettings.UseVisualStyleBackColor = False
        '
        'btPageSetup
        '
        Me.btPageSetup.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.btPageSetup.BackColor = System.Drawing.SystemColors.Control
        Me.btPageSetup.Cursor = System.Windows.Forms.Cursors.Default
        Me.btPageSetup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btPageSetup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btPageSetup.Location = New System.Drawing.Point(124, 8)
        Me.btPageSetup.Name = "btPageSetup"
        Me.btPageSetup.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btPageSetup.Size = New System.Drawing.Size(110, 22)
        Me.btPageSetup.TabIndex = 2
        Me.btPageSetup.Text = "&Seite einrichten ..."
        Me.btPageSetup.UseVisualStyleBackColor = False
        '
        'frmPrint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(674, 253)
        Me.Controls.Add(Me.wwwPrint)
        Me.Controls.Add(Me.panelButtons)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Caption = "Projekt Ausdruck"
        Me.Location = New System.Drawing.Point(3, 22)
        Me.Name = "frmPrint"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
        Me.Text = "Projekt Ausdruck"
        CType(Me.wwwPrint, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
            MainLanguage.Remove(Me)
            m_Language = Nothing
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents wwwPrint As AxSHDocVw.AxWebBrowser
    Public WithEvents panelButtons As PWUtil4.ButtonLibrary.ButtonBar
    Public WithEvents btPrint As PWUtil4.ButtonLibrary.CommandButton
    Public WithEvents btPageSetup As PWUtil4.ButtonLibrary.CommandButton
    Public WithEvents btPrintPreview As PWUtil4.ButtonLibrary.CommandButton
    Public WithEvents btSave As PWUtil4.ButtonLibrary.CommandButton
    Public WithEvents btSettings As PWUtil4.ButtonLibrary.CommandButton
    Friend WithEvents lblSep As System.Windows.Forms.Label
#End Region
End Class
