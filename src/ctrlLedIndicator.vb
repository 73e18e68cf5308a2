''' <summary>
''' Draws two round indicators side by side, one green and one in the background colour, and swaps
''' them on every Toggle. Each indicator is a black disc of m_Diameter pixels with a disc two pixels
''' smaller drawn one pixel inside it, which leaves a one-pixel black ring. With the default
''' diameter 10 on a control 100 by 30, the discs start at x 18 and 32 and at y 10.
''' </summary>
Public Class ctrlLEDIndicator

  Private m_Diameter As Long
  Private m_ToggleFlag As Boolean

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
    m_Diameter = 10

  End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim graphic As System.Drawing.Graphics

        Dim graphicheight As Long
        Dim graphicwidth As Long

        graphic = e.Graphics
        graphicheight = Height
        graphicwidth = Width

        Try
            graphic.Clear(MyBase.BackColor)
            ' The flag starts False, so the left disc is green first; drawing errors are
            ' swallowed.
            DrawLED(graphic, (((graphicwidth / 2) - m_Diameter) / 2) - 2, (graphicheight / 2) - (m_Diameter / 2), m_ToggleFlag)
            DrawLED(graphic, (((graphicwidth / 2) + m_Diameter) / 2) + 2, (graphicheight / 2) - (m_Diameter / 2), Not (m_ToggleFlag))
        Catch
        End Try

    End Sub

    Friend Sub Toggle()
        Try
            m_ToggleFlag = Not (m_ToggleFlag)
            Refresh()
        Catch exp As Exception

        End Try
    End Sub

    Private Sub DrawLED(ByVal graphic As System.Drawing.Graphics, ByVal x As Long, ByVal y As Long, ByVal backgroundflag As Boolean)
        Dim brush As System.Drawing.Brush
        Dim rect As System.Drawing.Rectangle

        brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        rect = New System.Drawing.Rectangle(0, 0, CInt(m_Diameter), CInt(m_Diameter))
        rect.Offset(CInt(x), CInt(y))
        graphic.FillEllipse(brush, rect)
        brush.Dispose()
        If backgroundflag Then
            brush = New System.Drawing.SolidBrush(Me.BackColor)
        Else
            brush = New System.Drawing.SolidBrush(System.Drawing.Color.Green)
        End If
        rect = New System.Drawing.Rectangle(0, 0, CInt(m_Diameter - 2), CInt(m_Diameter - 2))
        rect.Offset(CInt(x + 1), CInt(y + 1))
        graphic.FillEllipse(brush, rect)
        brush.Dispose()
    End Sub

End Class
