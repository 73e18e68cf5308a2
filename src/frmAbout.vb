' Shows the about dialog: product name and version numbers, the vendor's name, contact and
' optional icon, and three installation paths. OnLoad fills every control once, and paths wider
' than their label are shortened around the middle by GetBoundText. The full path stays available
' as a tooltip.
#Region "Imports"

Imports Microsoft.Win32
Imports System.Reflection

Imports PWUtil4

#End Region

Friend Class frmAbout
	Inherits System.Windows.Forms.Form

#Region "Constructor"

	Public Sub New()
		MyBase.New()

		' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
		InitializeComponent()

		Font = New Font(SystemInformation.MenuFont, FontStyle.Regular)

		' Created after InitializeComponent so that the designer controls already exist when the
		' texts are updated.
		m_Language = New PWUtil4.clsControlLanguageHelper(MainLanguage, Me, Nothing)
		m_Language.Update()
	End Sub

#End Region

#Region "Language"

	Private m_Language As PWUtil4.clsControlLanguageHelper

#End Region

	Private Sub btOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btOk.Click
		Close()
	End Sub

	Protected Overrides Sub OnLoad(ByVal e As EventArgs)
		Try
			TraceIn()

			Dim QuaneVelAppInfo As QuaneVelVersion

			Dim reg As String = QuaneVel.LocalMachineRegistryPath

			Dim retValue As String = ""

			LoadVersion(QuaneVelAppInfo, retValue)

			With rtfCompany
				Dim fndFont As Font = .SelectionFont
				' Company name is written in bold, then the original font is restored for the
				' contact text.
				.SelectionFont = New Font(.SelectionFont, FontStyle.Bold)
				.SelectionStart = .TextLength
				.SelectedText = QuaneVelAppInfo.company & vbNewLine & vbNewLine
				.SelectionFont = fndFont
				.SelectionStart = .TextLength
				.SelectedText = QuaneVelAppInfo.contact
			End With


			' The INI maps the company name to an icon file name; an empty result or a file that
			' fails to load leaves the designer image in place.
			Dim tmp As String = clsInifile.GetSettingIni(QuaneVel.Path & "\ICONS\ICONS.INI", "VENDORICONS", QuaneVelAppInfo.company, "")

			Dim img As Image = Nothing

			If tmp <> "" Then
				Try
					img = Image.FromFile(QuaneVel.Path & "\ICONS\" & tmp)
				Catch
				End Try
			End If

			If Not img Is Nothing Then
				imgCompany.Image = img
			End If


			lblProgram.Text = Assembly.GetExecutingAssembly().GetName().Name & " " & Trim(Str(APPMAJOR)) & "." & Trim(Str(APPMINOR)) & " " & QuaneVelAppInfo.version & " " & QuaneVelAppInfo.typ & " " & QuaneVelAppInfo.patch

			lblVersionNum.Left = lblVersion.Left + lblVersion.Width
			lblVersionNum.Text = Trim(Str(APPMAJOR)) & "." & Trim(Str(APPMINOR)) & "." & Trim(Str(APPREVISION)) & "." & Trim(Str(APPMINORREVISION)) & " .NET " & System.Environment.Version.ToString
			lblDordevelQuadalio.Text = Chr(&HA9S) & " 2001-2020 QuaneVel Consortium e.V."

			'pfad
            Dim path As String
			' GetBoundText measures with the form Font, so it is set to the path labels' font
			' first.
			Font = lblCPath2.Font

			With lblCPath0
				.Text = GetBoundText(Application.StartupPath, .Width)
				ToolTip1.SetToolTip(lblCPath0, Application.StartupPath)
			End With

			path = CType(clsRegistry.GetRegValue(Registry.LocalMachine, reg, "", "PATH", Application.StartupPath), String)
			With lblCPath1
				.Text = GetBoundText(path, .Width)
				ToolTip1.SetToolTip(lblCPath1, path)
			End With

			path = QuaneVel.XMLSchemaPath
			With lblCPath2
				.Text = GetBoundText(path, .Width)
				ToolTip1.SetToolTip(lblCPath2, path)
			End With

			TraceOut(Nothing)
		Catch ex As Exception
			ShowExeption(ex)
		End Try
		' Called outside the Try so the base Load handling still runs when filling the controls
		' fails.
		MyBase.OnLoad(e)
	End Sub
	''' <summary>
	''' Texts of 8 characters or fewer are returned unmeasured. Otherwise, e.g. 40 characters too
	''' wide for the label: the two middle characters are dropped (38 left), then the text is
	''' measured with " ... " at position 19. This repeats until it fits within maxsize minus 6
	''' pixels.
	''' </summary>
	Private Function GetBoundText(ByVal text As String, ByVal maxsize As Integer) As String
		Dim g As Graphics = CreateGraphics()

		Dim tmp As String = text
		Dim messureText As SizeF
		Do While text.Length > 8
			If tmp.Length = text.Length Then
				messureText = g.MeasureString(tmp, Font)
			Else
                messureText = g.MeasureString(tmp.Substring(0, tmp.Length / 2) & " ... " & tmp.Substring(tmp.Length / 2), Font)
			End If

			If messureText.Width <= maxsize - 6 Then
                If tmp.Length > 8 And tmp.Length < text.Length Then
                    tmp = tmp.Substring(0, tmp.Length / 2) & " ... " & tmp.Substring(tmp.Length / 2)
                End If
                Exit Do
            End If
            tmp = tmp.Substring(0, tmp.Length / 2 - 1) & tmp.Substring(tmp.Length / 2 + 1)
        Loop
		g.Dispose()
		g = Nothing
		Return tmp
	End Function
End Class
