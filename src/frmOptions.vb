' Shows the program options as a modal dialog: it loads program parameters into check boxes,
' start-mode radio buttons, a language combo and a timeout spinner, and writes back any values
' that differ when OK is pressed. ShowDialog presets m_Cancel to True, and btOk_Click clears it
' only when at least one parameter actually changed, then saves. Once the form closes, ShowDialog
' either restores the stored language or validates the update, and on success refreshes the
' language and notifies the profile collection. Picking a language previews it at once, so a
' cancel has to undo that preview.
Option Strict Off
Option Explicit On
Friend Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True means "cancelled or nothing changed". It is shared by ShowDialog and btOk_Click, and
    ''' btOk_Click runs while MyBase.ShowDialog is still blocking.
    ''' </summary>
    Private m_Cancel As Boolean
    Public Function ShowDialog() As Boolean
        ' Preset so that closing through Cancel or the window frame counts as a cancel.
        m_Cancel = True

        MyBase.ShowDialog(MainForm)

        If m_Cancel Then
            ' Reapplies the stored language index, which undoes any live preview made by
            ' cmbLanguage_SelectedIndexChanged.
            MainLanguage.SetLanguage(ProgramParameterLanguage.Value, False)
        Else
            ' A False result from the validation turns the outcome into a cancel, so the language
            ' refresh and OnOptionsChanged are skipped.
            m_Cancel = Not PWPO.ValidateProgamParameterUpdate()
        End If

        If Not m_Cancel Then
            MainLanguage.Update()

            ProfileCol.OnOptionsChanged()
        End If

        ' True only when some value changed and validation passed.
        ShowDialog = Not m_Cancel
    End Function

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Replaces the designer font with the system menu font in regular style.
        Font = New System.Drawing.Font(System.Windows.Forms.SystemInformation.MenuFont, System.Drawing.FontStyle.Regular)
    End Sub

    Private Sub btCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btCancel.Click
        Close()
    End Sub

    Private Sub btOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btOK.Click
        Dim bvalue As Boolean
        Dim lValue As Long
        Dim b_ProjectReLoad As Boolean

        Dim b_showstartupDialog As Boolean
        b_ProjectReLoad = False
        b_showstartupDialog = False
        ' rdProgramStart2 maps to project reload, rdProgramStart3 to the startup wizard, and
        ' rdProgramStart1 leaves both False.
        If rdProgramStart2.Checked Then
            b_ProjectReLoad = True
        ElseIf rdProgramStart3.Checked Then
            b_showstartupDialog = True
        End If
        If ProgramParameterProjectReload.Value <> b_ProjectReLoad Then
            m_Cancel = False
            ProgramParameterProjectReload.Value = b_ProjectReLoad
        End If
        If ProgramParameterShowStartupWizard.Value <> b_showstartupDialog Then
            m_Cancel = False
            ProgramParameterShowStartupWizard.Value = b_showstartupDialog
        End If

        ' Multiplying by -1 maps a result of 1 to -1, the numeric form of True, and 0 to False.
        ' The conversion to Boolean relies on Option Strict Off.
        bvalue = clsCheckbox.GetCheckbox(chkSingleInstance, 1, 0) * -1
        If ProgramParameterSingleInstance.Value <> bvalue Then
            m_Cancel = False
            ProgramParameterSingleInstance.Value = bvalue
        End If

        bvalue = clsCheckbox.GetCheckbox(chkMemoryManagement, 1, 0) * -1
        If ProgramParameterMemoryManagement.Value <> bvalue Then
            m_Cancel = False
            ProgramParameterMemoryManagement.Value = bvalue
        End If

        bvalue = clsCheckbox.GetCheckbox(chkReloadProjectLayout, 1, 0) * -1
        If ProgramParameterReloadProjectLayout.Value <> bvalue Then
            m_Cancel = False
            ProgramParameterReloadProjectLayout.Value = bvalue
        End If

        bvalue = clsCheckbox.GetCheckbox(chkProjectAutoconnect, 1, 0) * -1
        If ProgramParameterProjectAutoconnect.Value <> bvalue Then
            m_Cancel = False
            ProgramParameterProjectAutoconnect.Value = bvalue
        End If

        bvalue = clsCheckbox.GetCheckbox(chkMaximizeParWindows, 1, 0) * -1
        If ProgramParameterOpenDTMWindowMaximized.Value <> bvalue Then
            m_Cancel = False
            ProgramParameterOpenDTMWindowMaximized.Value = bvalue
        End If

        bvalue = clsCheckbox.GetCheckbox(chkShowDtmErrors, 1, 0) * -1
        If ProgramParameterShowDTMErrorMessages.Value <> bvalue Then
            m_Cancel = False
            ProgramParameterShowDTMErrorMessages.Value = bvalue
        End If

        ' The combo position is stored directly as the language index, because OnLoad fills the
        ' list in language-index order.
        lValue = cmbLanguage.SelectedIndex
        If ProgramParameterLanguage.Value <> lValue Then
            ProgramParameterLanguage.Value = lValue
            m_Cancel = False
        End If

        ' The spinner holds seconds and the parameter holds milliseconds. For example, 5 in the
        ' spinner is compared against and stored as 5000.
        If ProgramParameterDiagnosisScan.Value <> numericUpDownTimeout.Value * 1000 Then
            m_Cancel = False
            ProgramParameterDiagnosisScan.Value = Convert.ToInt32(numericUpDownTimeout.Value) * 1000
        End If

        bvalue = clsCheckbox.GetCheckbox(chkShowProgressWindow, 1, 0) * -1
        If ProgramParameterShowProgressWindow.Value <> bvalue Then
            m_Cancel = False
            ProgramParameterShowProgressWindow.Value = bvalue
        End If

        bvalue = clsCheckbox.GetCheckbox(chkDeviceCatalogScan, 1, 0) * -1
        If ProgramParameterUseExternalCatalogScanner.Value <> bvalue Then
            m_Cancel = False
            ProgramParameterUseExternalCatalogScanner.Value = bvalue
        End If

        ' Options are saved only when at least one value differed from the stored one.
        If Not m_Cancel Then
            Call SaveProgOptions()
        End If

        ' Closing returns control to ShowDialog, which then reads m_Cancel.
        Me.Close()

    End Sub

    Private Sub cmbLanguage_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLanguage.SelectedIndexChanged
        ' Applies the chosen language immediately and re-texts this form's controls through
        ' m_Language. ShowDialog reverts this if the dialog is cancelled.
        MainLanguage.SetLanguage(CLng(cmbLanguage.SelectedIndex), False)
        Call m_Language.Update()
    End Sub

    Private m_Language As PWUtil4.clsControlLanguageHelper
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Dim sName As String
        Dim index As Short

        Try
            Call TraceIn()

            m_Language = New PWUtil4.clsControlLanguageHelper(MainLanguage, Me, Nothing)

            lblBoxTimeoutText.BackColor = BackColor

            ' Milliseconds to seconds, e.g. 3000 becomes 3.
            numericUpDownTimeout.Value = ProgramParameterDiagnosisScan.Value / 1000

            ' Add installed languages to combo list
            index = 0
            ' Languages are enumerated by index until Name returns an empty string, so each item's
            ' position matches its language index.
            sName = MainLanguage.Name(index)
            While sName <> ""
                cmbLanguage.Items.Insert(index, sName)
                index = CShort(index + 1)
                sName = MainLanguage.Name(index)
            End While

            ' This must come after the list is filled and after m_Language is created, because
            ' setting SelectedIndex raises SelectedIndexChanged, which uses m_Language.
            cmbLanguage.SelectedIndex = CInt(ProgramParameterLanguage.Value)

            ' CShort turns True into -1, and multiplying by -1 gives 1, the checked value.
            Call clsCheckbox.SetCheckbox(chkMemoryManagement, CShort(ProgramParameterMemoryManagement.Value) * -1)
            ' If both flags are set, project reload takes precedence over the startup wizard.
            If ProgramParameterProjectReload.Value Then
                rdProgramStart2.Checked = True
            ElseIf ProgramParameterShowStartupWizard.Value Then
                rdProgramStart3.Checked = True
            Else
                rdProgramStart1.Checked = True
            End If
            Call clsCheckbox.SetCheckbox(chkSingleInstance, CShort(ProgramParameterSingleInstance.Value) * -1)
            Call clsCheckbox.SetCheckbox(chkReloadProjectLayout, CShort(ProgramParameterReloadProjectLayout.Value) * -1)
            Call clsCheckbox.SetCheckbox(chkProjectAutoconnect, CShort(ProgramParameterProjectAutoconnect.Value) * -1)
            Call clsCheckbox.SetCheckbox(chkMaximizeParWindows, CShort(ProgramParameterOpenDTMWindowMaximized.Value) * -1)
            Call clsCheckbox.SetCheckbox(chkShowDtmErrors, CShort(ProgramParameterShowDTMErrorMessages.Value) * -1)
            Call clsCheckbox.SetCheckbox(chkShowProgressWindow, CShort(ProgramParameterShowProgressWindow.Value) * -1)
            Call clsCheckbox.SetCheckbox(chkDeviceCatalogScan, CShort(ProgramParameterUseExternalCatalogScanner.Value) * -1)

            Call TraceOut(Nothing)

        Catch Exp As Exception
            ' Any failure is reported, and controls not yet set keep their designer defaults. The
            ' base OnLoad still runs afterwards, so the Load event is still raised.
            Call ShowExeption(Exp)
        End Try

        MyBase.OnLoad(e)
    End Sub


End Class
