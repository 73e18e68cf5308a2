' Stand-in for the Internet Explorer web browser control (AxSHDocVw/SHDocVw): a read-only view
' of the page's text. "Save as" writes the document to a file the user picks; "print" hands it
' to a stand-in printer that writes it to a file (there is no printer); page setup has nothing
' to set here.
Namespace SHDocVw

    Public Enum OLECMDID
        OLECMDID_SAVEAS = 4
        OLECMDID_PRINT = 6
        OLECMDID_PRINTPREVIEW = 7
        OLECMDID_PAGESETUP = 8
    End Enum

    <Flags()> Public Enum OLECMDF
        OLECMDF_SUPPORTED = 1
        OLECMDF_ENABLED = 2
    End Enum

    Public Enum OLECMDEXECOPT
        OLECMDEXECOPT_DODEFAULT = 0
    End Enum

End Namespace

Namespace AxSHDocVw

    Public Class AxWebBrowser
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private ReadOnly m_View As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True, .BorderStyle = BorderStyle.None}
        Private m_Url As String = ""
        Private m_OcxState As AxHost.State

        Public Sub New()
            Controls.Add(m_View)
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Public Property OcxState() As AxHost.State
            Get
                Return m_OcxState
            End Get
            Set(ByVal value As AxHost.State)
                m_OcxState = value
            End Set
        End Property

        ''' <summary>Shows the document at url (a file name or file: URL).</summary>
        Public Sub Navigate(ByVal url As String)
            m_Url = url
            Dim file As String = url
            If file.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then file = New Uri(file).LocalPath
            ' The real browser renders the page and loads any URL. This stub shows only the page's
            ' text, and for anything that is not an existing file it shows the URL itself.
            If IO.File.Exists(file) Then
                m_View.Text = HtmlToText(IO.File.ReadAllText(file))
            Else
                m_View.Text = url
            End If
        End Sub

        Public Function QueryStatusWB(ByVal cmdID As SHDocVw.OLECMDID) As SHDocVw.OLECMDF
            ' In this stub every command is reported as supported and enabled, whatever cmdID is.
            ' The real control reports each command's actual state.
            Return SHDocVw.OLECMDF.OLECMDF_SUPPORTED Or SHDocVw.OLECMDF.OLECMDF_ENABLED
        End Function

        Public Sub ExecWB(ByVal cmdID As SHDocVw.OLECMDID, ByVal opt As SHDocVw.OLECMDEXECOPT)
            ' Page setup does nothing here and opt is ignored. The real control shows its page
            ' setup dialog for OLECMDID_PAGESETUP.
            Select Case cmdID
                Case SHDocVw.OLECMDID.OLECMDID_SAVEAS
                    Using dlg As New SaveFileDialog With {.Filter = "HTML (*.html)|*.html|*.*|*.*", .DefaultExt = "html"}
                        If dlg.ShowDialog(Me) = DialogResult.OK Then SaveDocument(dlg.FileName)
                    End Using
                Case SHDocVw.OLECMDID.OLECMDID_PRINT
                    SaveDocument(PrinterFile())
                Case SHDocVw.OLECMDID.OLECMDID_PRINTPREVIEW
                    m_View.Focus()
            End Select
        End Sub

        ' The stand-in printer: a file in the folder named by QUANEVEL_PRINTER_DIR (else the
        ' temporary folder).
        Private Shared Function PrinterFile() As String
            Dim dir As String = Environment.GetEnvironmentVariable("QUANEVEL_PRINTER_DIR")
            If String.IsNullOrEmpty(dir) Then dir = IO.Path.GetTempPath()
            IO.Directory.CreateDirectory(dir)
            Return IO.Path.Combine(dir, "print-" & DateTime.Now.ToString("yyyyMMdd-HHmmss-fff") & ".html")
        End Function

        Private Sub SaveDocument(ByVal target As String)
            Dim file As String = m_Url
            If file.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then file = New Uri(file).LocalPath
            If IO.File.Exists(file) Then IO.File.Copy(file, target, True)
        End Sub

        Private Shared Function HtmlToText(ByVal html As String) As String
            Dim result As String = System.Text.RegularExpressions.Regex.Replace(html, "<(script|style)[^>]*>.*?</\1>", "", System.Text.RegularExpressions.RegexOptions.Singleline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Line breaks in the source are blanks on the page.
            result = System.Text.RegularExpressions.Regex.Replace(result, "\s+", " ")
            result = System.Text.RegularExpressions.Regex.Replace(result, "<(br|/p|/tr|/h\d|/div|/li)[^>]*>", ControlChars.Lf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "</t[dh]>", ControlChars.Tab, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "<[^>]+>", "")
            result = Net.WebUtility.HtmlDecode(result)
            result = System.Text.RegularExpressions.Regex.Replace(result, "\n\s*\n+", ControlChars.Lf & ControlChars.Lf)
            Return result.Trim()
        End Function
    End Class

End Namespace
