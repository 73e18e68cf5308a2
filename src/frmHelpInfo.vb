''' <summary>
''' Dialog showing vendor details from a version record. The shared ShowDialog builds the form over
''' the main window, and the constructor stores the record and applies the current language to the
''' controls. OnLoad then fills the company box with the bold company name followed by the contact
''' text, loads a vendor icon named in ICONS.INI, and captions the help link. Clicking the link
''' opens the record's help link, whatever caption the label shows.
''' </summary>
Friend Class frmHelpInfo
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Using disposes the form once the modal loop returns, and the main form is passed as owner so
    ''' the dialog stays above it.
    ''' </summary>
    Public Overloads Shared Sub ShowDialog(ByVal pwver As QuaneVel.modVersion.QuaneVelVersion)
        Using dia As frmHelpInfo = New frmHelpInfo(pwver)
            dia.ShowDialog(modGlobalVariables.MainForm)
        End Using
    End Sub

	Private Sub btOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btOk.Click
		Close()
	End Sub


    Private m_PWVer As QuaneVel.modVersion.QuaneVelVersion

    Private m_Language As PWUtil4.clsControlLanguageHelper

    Private Sub New(ByVal pwver As QuaneVel.modVersion.QuaneVelVersion)
        m_PWVer = pwver
        InitializeComponent()
        ' Set after InitializeComponent so the system menu font replaces the designer font.
        Me.Font = New Font(SystemInformation.MenuFont, FontStyle.Regular)
        m_Language = New PWUtil4.clsControlLanguageHelper(modGlobalVariables.MainLanguage, Me, Nothing)
        m_Language.Update()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        Try

            TraceIn()

            Dim oldFont As System.Drawing.Font
            Dim info As String = modGlobalVariables.QuaneVel.LocalMachineRegistryPath

            With Me.rtfCompany
                oldFont = .SelectionFont
                ' The bold font applies only to text inserted next, so restoring oldFont before
                ' the second insertion leaves the contact text in the original font.
                .SelectionFont = New Font(.SelectionFont, FontStyle.Bold)
                .SelectionStart = .TextLength
                .SelectedText = m_PWVer.company & vbCrLf & vbCrLf
                .SelectionFont = oldFont
                .SelectionStart = .TextLength
                .SelectedText = m_PWVer.contact
            End With

            ' The company name is the key in the VENDORICONS section, and the empty default means
            ' no entry, so the designer image stays.
            Dim iconFile As String = PWUtil4.clsInifile.GetSettingIni(modGlobalVariables.QuaneVel.Path & "\ICONS\ICONS.INI", "VENDORICONS", m_PWVer.company, "")
            Dim vicon As Image = Nothing
            If iconFile <> "" Then
                Try
                    ' A missing or unreadable image file is ignored and leaves vicon Nothing.
                    vicon = Image.FromFile(modGlobalVariables.QuaneVel.Path & "\ICONS\" & iconFile)
                Catch
                End Try
            End If
            If vicon IsNot Nothing Then
                Me.imgCompany.Image = vicon
            End If

            ' The caption prefers the help text, but the click handler always starts htmlhelplink.
            If m_PWVer.htmlhelptext <> "" Then
                Me.lblHelpLink.Text = m_PWVer.htmlhelptext
            Else
                Me.lblHelpLink.Text = m_PWVer.htmlhelplink
            End If

            TraceOut(Nothing)

        Catch ex As Exception
            ShowExeption(ex)
        End Try

        ' Runs after the Try block even when filling failed, so Load handlers still fire.
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Each pass removes the two middle characters and measures the remainder with " ... "
    ''' inserted, stopping once it fits within maxsize minus 6. For example, a 20-character text
    ''' that is too wide loses indices 9 and 10, and if the resulting 9 + " ... " + 9 fits, that
    ''' string is returned.
    ''' </summary>
    Private Function GetBoundText(ByVal sourceText As String, ByVal maxsize As Integer) As String
        Dim gc As Graphics = CreateGraphics()

        GetBoundText = sourceText
        While sourceText.Length > 8
            Dim sz As SizeF
            If GetBoundText.Length = sourceText.Length Then
                sz = gc.MeasureString(GetBoundText, Me.Font)
            Else
                sz = gc.MeasureString(GetBoundText.Substring(0, CInt(GetBoundText.Length / 2)) & " ... " & GetBoundText.Substring(CInt(GetBoundText.Length / 2)), Me.Font)
            End If
            If sz.Width <= maxsize - 6 Then
                If GetBoundText.Length > 8 And GetBoundText.Length < sourceText.Length Then
                    GetBoundText = GetBoundText.Substring(0, CInt(GetBoundText.Length / 2)) & " ... " & GetBoundText.Substring(CInt(GetBoundText.Length / 2))
                End If
                Exit While
            End If
            GetBoundText = GetBoundText.Substring(0, CInt(GetBoundText.Length / 2 - 1)) & GetBoundText.Substring(CInt(GetBoundText.Length / 2 + 1))
        End While

        gc.Dispose()
        gc = Nothing
    End Function

    Private Sub lblHelpLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHelpLink.LinkClicked
        Try

            TraceIn()

            System.Diagnostics.Process.Start(m_PWVer.htmlhelplink)

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
End Class
