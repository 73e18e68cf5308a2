''' <summary>
''' Print settings dialog: the options that clsXsl reads from Settings\Print, for the style of the
''' print window that opens it.
''' </summary>
Friend Class frmPrintSettings
    Inherits System.Windows.Forms.Form

    ' Value name, caption, default, style ("FDT" device print, "PW" project print, "" both).
    Private Shared ReadOnly m_Options As String(,) = {
        {"PrintParsView", "Tabellenansicht", "table", ""},
        {"PrintGridLines", "Gitternetzlinien", "1", ""},
        {"PrintGraphics", "Grafiken", "1", ""},
        {"PrintAttrNames", "Spaltennamen", "1", ""},
        {"PrintDeviceDescr", "Geräte Beschreibung", "1", "FDT"},
        {"PrintParGroupTitle", "Gruppentitel", "1", "FDT"},
        {"PrintUnit", "Einheit", "1", "FDT"},
        {"PrintStatus", "Status", "1", "FDT"},
        {"PrintRanges", "Bereich", "1", "FDT"},
        {"PrintDescription", "Beschreibung", "1", "FDT"},
        {"PrintUnitList", "Einheit-Liste", "1", "FDT"},
        {"PrintDeviceTag", "Geräte Tag", "1", "PW"},
        {"PrintDevice", "Gerät", "0", "PW"},
        {"PrintAddress", "Adresse", "1", "PW"},
        {"PrintChannel", "Kanal", "1", "PW"},
        {"PrintDeviceType", "Geräte Typ (DTM)", "1", "PW"},
        {"PrintManufacturer", "Hersteller", "1", "PW"},
        {"PrintGenerated", "Erfasst", "0", "PW"},
        {"PrintLastChanged", "Letzte Änderung", "0", "PW"},
        {"PrintComment", "Kommentar", "0", "PW"}}

    Private WithEvents btOK As New Button
    Private WithEvents btCancel As New Button
    Private ReadOnly m_Panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True, .Padding = New Padding(8)}
    ''' <summary>
    ''' Indent in pixels per tree level for project print; its range is 0 to 200, which is the
    ''' default minimum and the Maximum set here.
    ''' </summary>
    Private ReadOnly m_DepthIndent As New NumericUpDown With {.Name = "PrintDepthIndent", .Maximum = 200, .Width = 60}

    Public Sub New()
        Me.Name = "frmPrintSettings"
        Me.Text = MainLanguage.GetString("PrintSettings", "Caption", "Druckeinstellungen")
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Size(300, 480)
        btOK.Name = "btOK"
        btOK.Text = "OK"
        btOK.DialogResult = DialogResult.OK
        btCancel.Name = "btCancel"
        btCancel.Text = MainLanguage.GetString("PrintSettings", "Cancel", "Abbrechen")
        btCancel.DialogResult = DialogResult.Cancel
        ' RightToLeft flow puts the first control added at the right, so Cancel ends up rightmost
        ' with OK beside it.
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        buttons.Controls.Add(btCancel)
        buttons.Controls.Add(btOK)
        ' The Fill panel is added before the bottom strip because WinForms docks the last added
        ' control first; in the reverse order the options panel would cover the buttons.
        Me.Controls.Add(m_Panel)
        Me.Controls.Add(buttons)
        ' Enter and Esc press OK and Cancel, and the DialogResult of each button closes the
        ' dialog.
        Me.AcceptButton = btOK
        Me.CancelButton = btCancel
    End Sub

    ''' <summary>Shows the settings of the given style; True when the user confirmed and they are
    ''' saved.</summary>
    Public Shadows Function ShowDialog(ByVal fdtstyle As Boolean) As Boolean
        ' Rows with an empty style column show for both styles, which gives 11 boxes for FDT (4
        ' shared, 7 device) and 13 for PW (4 shared, 9 project).
        Dim style As String = If(fdtstyle, "FDT", "PW")
        Dim path As String = QuaneVel.LocalMachineRegistryPath
        For i As Integer = 0 To m_Options.GetUpperBound(0)
            If m_Options(i, 3) = "" OrElse m_Options(i, 3) = style Then
                Dim value As String = PWUtil4.clsRegistry.GetSettingExt(path, CPRINTSETTINGS, m_Options(i, 0), m_Options(i, 2))
                ' Each box is named after its registry value so the save loop can write it back by
                ' name; row 0, PrintParsView, holds "table"/"list" rather than "1"/"0".
                m_Panel.Controls.Add(New CheckBox With {.Name = m_Options(i, 0), .AutoSize = True,
                    .Text = MainLanguage.GetString("PrintSettings", m_Options(i, 0), m_Options(i, 1)),
                    .Checked = If(i = 0, value = "table", value = "1")})
            End If
        Next
        If Not fdtstyle Then
            ' Val reads the leading number, so an absent value gives the default 20 and
            ' non-numeric text gives 0; the result must lie in 0 to 200, or NumericUpDown throws.
            m_DepthIndent.Value = CDec(Val(PWUtil4.clsRegistry.GetSettingExt(path, CPRINTSETTINGS, "PrintDepthIndent", "20")))
            m_Panel.Controls.Add(New Label With {.AutoSize = True, .Text = MainLanguage.GetString("PrintSettings", "PrintDepthIndent", "Einrückung je Ebene (Pixel)")})
            m_Panel.Controls.Add(m_DepthIndent)
        End If
        ' Any close other than OK returns False and writes nothing.
        If MyBase.ShowDialog(MainForm) <> DialogResult.OK Then Return False
        For Each box As Control In m_Panel.Controls
            If TypeOf box Is CheckBox Then
                Dim value As String = If(CType(box, CheckBox).Checked, "1", "0")
                ' This mirrors the read, where only the view option maps to "table"/"list"; the
                ' type test above skips the label and the indent field.
                If box.Name = "PrintParsView" Then value = If(CType(box, CheckBox).Checked, "table", "list")
                PWUtil4.clsRegistry.SaveSettingExt(path, CPRINTSETTINGS, box.Name, value)
            End If
        Next
        ' DecimalPlaces stays 0, so the value is whole and is saved as digits such as "20" for Val
        ' to read back.
        If Not fdtstyle Then PWUtil4.clsRegistry.SaveSettingExt(path, CPRINTSETTINGS, "PrintDepthIndent", CStr(m_DepthIndent.Value))
        Return True
    End Function
End Class
