' Stand-in for the ComponentOne FlexGrid: a small grid on Windows Forms with the members the
' start wizard uses. Rows hold cell values; the tree column is drawn with its cell image and
' text, one row a line; a click selects a row.
Namespace C1.Win.C1FlexGrid

    Public Enum AllowDraggingEnum
        None = 0
        Both = 3
    End Enum

    Public Enum DropModeEnum
        None = 0
        Manual = 1
    End Enum

    Public Enum FocusRectEnum
        None = 0
    End Enum

    Public Enum HighLightEnum
        WithFocus = 1
    End Enum

    Public Enum SelectionModeEnum
        Row = 3
    End Enum

    Public Enum TreeStyleFlags
        SimpleLeaf = 19
    End Enum

    Public Class Row
        Private ReadOnly m_Values As New Dictionary(Of Integer, Object)
        Friend Image As Image

        Default Public Property Item(ByVal col As Integer) As Object
            Get
                Dim value As Object = Nothing
                m_Values.TryGetValue(col, value)
                Return value
            End Get
            Set(ByVal value As Object)
                m_Values(col) = value
            End Set
        End Property
    End Class

    Public Class RowCollection
        Private ReadOnly m_Grid As C1FlexGrid
        Private ReadOnly m_Rows As New List(Of Row)
        ''' <summary>
        ''' Only stored: this stub paints and hit-tests every row alike, while the ComponentOne grid
        ''' shows fixed rows as non-scrolling headers.
        ''' </summary>
        Private m_Fixed As Integer
        Private m_DefaultSize As Integer = 17

        Friend Sub New(ByVal grid As C1FlexGrid)
            m_Grid = grid
        End Sub

        Public Property Count() As Integer
            Get
                Return m_Rows.Count
            End Get
            Set(ByVal value As Integer)
                Do While m_Rows.Count > value
                    m_Rows.RemoveAt(m_Rows.Count - 1)
                Loop
                Do While m_Rows.Count < value
                    m_Rows.Add(New Row)
                Loop
                m_Grid.Invalidate()
            End Set
        End Property

        Public Property Fixed() As Integer
            Get
                Return m_Fixed
            End Get
            Set(ByVal value As Integer)
                m_Fixed = value
            End Set
        End Property

        Public Property DefaultSize() As Integer
            Get
                Return m_DefaultSize
            End Get
            Set(ByVal value As Integer)
                m_DefaultSize = value
                m_Grid.Invalidate()
            End Set
        End Property

        Public Function Add() As Row
            Dim r As New Row
            m_Rows.Add(r)
            m_Grid.Invalidate()
            Return r
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As Row
            Get
                Return m_Rows(index)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Every property here is only stored; OnPaint draws no tree lines, node images or indentation
    ''' and rows cannot collapse, unlike the ComponentOne tree.
    ''' </summary>
    Public Class GridTree
        Private m_Column As Integer
        Private m_LineColor As Color
        Private m_NodeImageCollapsed As Image
        Private m_NodeImageExpanded As Image
        Private m_Style As TreeStyleFlags

        Public Property Column() As Integer
            Get
                Return m_Column
            End Get
            Set(ByVal value As Integer)
                m_Column = value
            End Set
        End Property

        Public Property LineColor() As Color
            Get
                Return m_LineColor
            End Get
            Set(ByVal value As Color)
                m_LineColor = value
            End Set
        End Property

        Public Property NodeImageCollapsed() As Image
            Get
                Return m_NodeImageCollapsed
            End Get
            Set(ByVal value As Image)
                m_NodeImageCollapsed = value
            End Set
        End Property

        Public Property NodeImageExpanded() As Image
            Get
                Return m_NodeImageExpanded
            End Get
            Set(ByVal value As Image)
                m_NodeImageExpanded = value
            End Set
        End Property

        Public Property Style() As TreeStyleFlags
            Get
                Return m_Style
            End Get
            Set(ByVal value As TreeStyleFlags)
                m_Style = value
            End Set
        End Property
    End Class

    Public Class HitTestInfo
        Private ReadOnly m_Row As Integer
        Friend Sub New(ByVal row As Integer)
            m_Row = row
        End Sub
        Public ReadOnly Property Row() As Integer
            Get
                Return m_Row
            End Get
        End Property
    End Class

    Public Class C1FlexGrid
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private ReadOnly m_Rows As RowCollection
        Private ReadOnly m_Tree As New GridTree
        Private m_RowSel As Integer = -1
        Private m_AllowDragging As AllowDraggingEnum
        Private m_BorderStyle As Util.BaseControls.BorderStyleEnum
        Private m_ColumnInfo As String = ""
        Private m_StyleInfo As String = ""
        Private m_DropMode As DropModeEnum
        Private m_ExtendLastCol As Boolean
        Private m_FocusRect As FocusRectEnum
        Private m_HighLight As HighLightEnum
        Private m_ScrollBars As ScrollBars
        Private m_SelectionMode As SelectionModeEnum

        Public Event RowColChange As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.Selectable, True)
            m_Rows = New RowCollection(Me)
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Public ReadOnly Property Rows() As RowCollection
            Get
                Return m_Rows
            End Get
        End Property

        Public ReadOnly Property Tree() As GridTree
            Get
                Return m_Tree
            End Get
        End Property

        ''' <summary>
        ''' Read-only in this stub, whereas the ComponentOne RowSel can also be set; here it changes
        ''' only when a row is clicked with the mouse.
        ''' </summary>
        Public ReadOnly Property RowSel() As Integer
            Get
                Return m_RowSel
            End Get
        End Property

        ''' <summary>
        ''' Stored only: no row can be dragged or dropped here, whatever AllowDragging and DropMode
        ''' say, unlike the ComponentOne grid.
        ''' </summary>
        Public Property AllowDragging() As AllowDraggingEnum
            Get
                Return m_AllowDragging
            End Get
            Set(ByVal value As AllowDraggingEnum)
                m_AllowDragging = value
            End Set
        End Property

        Public Property BorderStyle() As Util.BaseControls.BorderStyleEnum
            Get
                Return m_BorderStyle
            End Get
            Set(ByVal value As Util.BaseControls.BorderStyleEnum)
                m_BorderStyle = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Stored only: this stub parses neither ColumnInfo nor StyleInfo, while the ComponentOne
        ''' grid builds its columns and styles from these strings.
        ''' </summary>
        Public Property ColumnInfo() As String
            Get
                Return m_ColumnInfo
            End Get
            Set(ByVal value As String)
                m_ColumnInfo = value
            End Set
        End Property

        Public Property StyleInfo() As String
            Get
                Return m_StyleInfo
            End Get
            Set(ByVal value As String)
                m_StyleInfo = value
            End Set
        End Property

        Public Property DropMode() As DropModeEnum
            Get
                Return m_DropMode
            End Get
            Set(ByVal value As DropModeEnum)
                m_DropMode = value
            End Set
        End Property

        Public Property ExtendLastCol() As Boolean
            Get
                Return m_ExtendLastCol
            End Get
            Set(ByVal value As Boolean)
                m_ExtendLastCol = value
            End Set
        End Property

        Public Property FocusRect() As FocusRectEnum
            Get
                Return m_FocusRect
            End Get
            Set(ByVal value As FocusRectEnum)
                m_FocusRect = value
            End Set
        End Property

        Public Property HighLight() As HighLightEnum
            Get
                Return m_HighLight
            End Get
            Set(ByVal value As HighLightEnum)
                m_HighLight = value
            End Set
        End Property

        ''' <summary>
        ''' Stored only: this stub never scrolls, so rows below the bottom edge are drawn off the
        ''' control and cannot be clicked.
        ''' </summary>
        Public Property ScrollBars() As ScrollBars
            Get
                Return m_ScrollBars
            End Get
            Set(ByVal value As ScrollBars)
                m_ScrollBars = value
            End Set
        End Property

        Public Property SelectionMode() As SelectionModeEnum
            Get
                Return m_SelectionMode
            End Get
            Set(ByVal value As SelectionModeEnum)
                m_SelectionMode = value
            End Set
        End Property

        Public Sub SetCellImage(ByVal row As Integer, ByVal col As Integer, ByVal image As Image)
            m_Rows(row).Image = image
            Invalidate()
        End Sub

        ''' <summary>The row at a point of the grid (-1 below the last row).</summary>
        Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As HitTestInfo
            ' Unlike the library, this ignores x, fixed rows and scrolling; with DefaultSize 17, y
            ' = 40 gives row 2.
            Dim index As Integer = y \ m_Rows.DefaultSize
            If y < 0 OrElse index >= m_Rows.Count Then index = -1
            Return New HitTestInfo(index)
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Focus()
            Dim index As Integer = HitTest(e.X, e.Y).Row
            If index >= 0 AndAlso index <> m_RowSel Then
                m_RowSel = index
                Invalidate()
                RaiseEvent RowColChange(Me, EventArgs.Empty)
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim h As Integer = m_Rows.DefaultSize
            For i As Integer = 0 To m_Rows.Count - 1
                Dim r As New Rectangle(0, i * h, Width, h)
                Dim fore As Color = ForeColor
                If i = m_RowSel Then
                    e.Graphics.FillRectangle(SystemBrushes.Highlight, r)
                    fore = SystemColors.HighlightText
                End If
                Dim x As Integer = 2
                Dim img As Image = m_Rows(i).Image
                If img IsNot Nothing Then
                    e.Graphics.DrawImage(img, x, r.Top + Math.Max(0, (h - img.Height) \ 2), Math.Min(img.Width, h), Math.Min(img.Height, h))
                    x += h + 2
                End If
                TextRenderer.DrawText(e.Graphics, Convert.ToString(m_Rows(i)(m_Tree.Column)), Font, New Rectangle(x, r.Top, Width - x, h), fore, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
            Next
            If m_BorderStyle = Util.BaseControls.BorderStyleEnum.FixedSingle Then
                ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            End If
        End Sub
    End Class

End Namespace

Namespace C1.Win.C1FlexGrid.Util.BaseControls
    Public Enum BorderStyleEnum
        None = 0
        FixedSingle = 1
    End Enum
End Namespace
