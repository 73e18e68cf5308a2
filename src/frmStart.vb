' Shows a start window sized to its background image, with an optional band beneath it for a
' "supported by" line and the company text, and reports progress by widening a grey picture strip
' across the bottom of the image. Callers report progress through OnProgress, which passes the
' value to SetProgress. Holding Ctrl while a key goes down or up sets DefaultViewFlag. OnLoad sets
' the wait cursor, and OnClosed resets it to the default.
Option Strict Off
Option Explicit On

Imports PWUtil4.PWLang.LangHelper
Imports PWUtil4.PWLang
Imports PWUtil4

Friend Class frmStart
#Region "   constructor"
    Friend Sub New(ByVal id As String, ByVal quanevelwindow As Boolean)
        MyBase.New(id, quanevelwindow, False, False)
        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        Me.Font = New Font(SystemInformation.MenuFont, FontStyle.Regular)
    End Sub 'New
#End Region

    ' The start screen is a window of its own, not one placed in the main window. It is painted at
    ' once, because the message loop runs only after the start.
    Public Overrides Sub Show()
        Visible = True
        Refresh()
    End Sub

    Friend Overrides ReadOnly Property ControlId() As String
        Get
            Return DirectCast(Me, PWID.IQuaneVelDescriptor).id
        End Get
    End Property

    Public Sub SetProgress(ByVal progress As Single)
        ' Progress is clamped to 0–100 before it is scaled to the client width.
        If progress < 0 Then
            progress = 0
        ElseIf progress > 100 Then
            progress = 100
        End If
        With picLabelGrau
            ' With Option Strict Off, the Single result is rounded into the Integer width; for
            ' example, 50 at a client width of 400 gives 200, and -5 is clamped to 0 and gives 0.
            .Width = progress / 100 * ClientRectangle.Width
            'to avoid repainting problems:
            .Refresh()
        End With
    End Sub
    Public Overrides ReadOnly Property WindowTyp() As PWID.QuaneVelEnumWindowTyp
        Get
            Return PWID.QuaneVelEnumWindowTyp.pwSTARTFENSTER
        End Get
    End Property

    Public Overrides Function OnProgress(ByVal progress As Single, ByVal state As String) As Boolean
        SetProgress(progress)
        Return True
    End Function

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Dim companyheight As Integer = 0
        Cursor.Current = Cursors.WaitCursor
        ' The band reserves two lines of Arial 17, one for the supported-by text and one for the
        ' company text. If the font cannot be created, CompanyStr is cleared, so no band is added
        ' and OnPaintBackground draws nothing.
        If CompanyStr <> "" Then
            Dim font As Font = Nothing
            Try
                font = New System.Drawing.Font("ARIAL", 17, FontStyle.Regular)
                companyheight = font.GetHeight * 2
                font.Dispose()
            Catch
                CompanyStr = ""
            End Try
        End If

        Width = BackgroundImage.Width
        Height = BackgroundImage.Height + companyheight
        ' The strip starts empty and sits flush against the bottom edge of the background image,
        ' above the company band.
        With picLabelGrau
            .Width = 0
            .Height = .Image.Height
            .Top = BackgroundImage.Height - .Height
        End With
        'position window if more then one monitor is switched
        If (Not StartForm Is Nothing) And (Not StartForm Is Me) Then
            StartPosition = FormStartPosition.Manual
            Location = StartForm.Location
        End If
        WindowState = FormWindowState.Normal
    End Sub
    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        MyBase.OnClosed(e)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
        ' The flag is only ever set here, never cleared.
        If e.Control Then DefaultViewFlag = True
    End Sub
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyUp(e)
        If e.Control Then DefaultViewFlag = True
    End Sub
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        MyBase.OnPaintBackground(e)
        If CompanyStr <> "" Then
            Dim font As Font = Nothing
            Dim br As Brush = Nothing
            Try
                Dim ee As Graphics = e.Graphics
                Dim companyheight As Integer = 0
                If CompanyStr <> "" Then
                    font = New System.Drawing.Font("ARIAL", 17, FontStyle.Regular)
                    Dim size As System.Drawing.SizeF = ee.MeasureString(CompanyStr, font)
                    ' Each text line gets 0.9 of the measured string height, and the second line
                    ' is drawn directly below the first by moving Y down by that amount.
                    companyheight = 0.9 * size.Height
                End If
                If CompanyStr <> "" Then
                    Dim format As New StringFormat()
                    Dim RClientsize As New RectangleF
                    br = New SolidBrush(Color.Black)
                    format.Alignment = StringAlignment.Near
                    format.LineAlignment = StringAlignment.Near
                    RClientsize = New RectangleF(0, BackgroundImage.Height, BackgroundImage.Width, companyheight)
                    ee.DrawString(CSUPPORTEDBY, font, br, RClientsize, format)
                    RClientsize.Y += companyheight
                    ee.DrawString(CompanyStr, font, br, RClientsize, format)
                End If
            Catch ex As Exception
            Finally
                If Not font Is Nothing Then font.Dispose() : font = Nothing
                If Not br Is Nothing Then br.Dispose() : br = Nothing
            End Try
        End If
    End Sub
End Class
