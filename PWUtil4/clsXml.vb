Imports System.Xml

''' <summary>
''' An XML document read from a string. XPath prefixes: "x" is the namespace of the document
''' element, "func" the namespace of the context element. A last step that finds no element is
''' taken as an attribute name.
''' </summary>
Public Class clsXml

    Private m_Document As New XmlDocument

    Public WriteOnly Property XmlStream() As String
        Set(ByVal value As String)
            ' A new document is made before loading, so a failed LoadXml leaves an empty document,
            ' not the previous one, and later lookups find nothing.
            m_Document = New XmlDocument
            m_Document.LoadXml(value)
        End Set
    End Property

    Public ReadOnly Property DocumentElement() As XmlElement
        Get
            Return m_Document.DocumentElement
        End Get
    End Property

    ''' <summary>The text or attribute value at xpath (from context or the document); [default]
    ''' when there is none.</summary>
    Public Function GetInformation(ByVal xpath As String, ByVal context As XmlElement, ByVal [default] As String) As String
        Dim node As XmlNode = SelectNode(xpath, context)
        If node Is Nothing Then Return [default]
        ' An attribute gives its value; an element gives the joined text of all its descendants.
        If TypeOf node Is XmlAttribute Then Return node.Value
        Return node.InnerText
    End Function

    Public Function GetFirstElement(ByVal xpath As String, ByVal context As XmlElement) As XmlElement
        ' TryCast yields Nothing when the path ends at an attribute or text node.
        Return TryCast(SelectNode(xpath, context), XmlElement)
    End Function

    ''' <summary>The next sibling element with the same name, Nothing at the end.</summary>
    Public Function GetNextElement(ByVal element As XmlElement) As XmlElement
        Dim node As XmlNode = element.NextSibling
        Do While node IsNot Nothing
            ' Name includes the prefix, so elements with the same local name under another prefix
            ' are skipped.
            If TypeOf node Is XmlElement AndAlso node.Name = element.Name Then Return CType(node, XmlElement)
            node = node.NextSibling
        Loop
        Return Nothing
    End Function

    Public Function GetFirstChildElement(ByVal element As XmlElement) As XmlElement
        ' Text, comment and whitespace nodes are passed over.
        For Each node As XmlNode In element.ChildNodes
            If TypeOf node Is XmlElement Then Return CType(node, XmlElement)
        Next
        Return Nothing
    End Function

    Private Function SelectNode(ByVal xpath As String, ByVal context As XmlElement) As XmlNode
        If m_Document.DocumentElement Is Nothing Then Return Nothing
        ' The prefixes are bound anew on each call, so "x" and "func" follow the current document
        ' and context.
        Dim nsmgr As New XmlNamespaceManager(m_Document.NameTable)
        nsmgr.AddNamespace("x", m_Document.DocumentElement.NamespaceURI)
        ' Without a context both prefixes name the document element's namespace.
        nsmgr.AddNamespace("func", If(context, m_Document.DocumentElement).NamespaceURI)
        ' The CType gives If a common type for XmlElement and XmlDocument; without context the
        ' search starts at the document.
        Dim start As XmlNode = If(CType(context, XmlNode), m_Document)
        Dim node As XmlNode = start.SelectSingleNode(xpath, nsmgr)
        If node Is Nothing Then
            ' pos is the start of the last step, 0 for a path without "/".
            Dim pos As Integer = xpath.LastIndexOf("/"c) + 1
            ' The retry applies only when the last step has neither "@" nor ":", so "x:item/name"
            ' is tried again as "x:item/@name".
            If xpath.Substring(pos).IndexOfAny(New Char() {"@"c, ":"c}) < 0 Then
                node = start.SelectSingleNode(xpath.Substring(0, pos) & "@" & xpath.Substring(pos), nsmgr)
            End If
        End If
        Return node
    End Function
End Class

''' <summary>A list view that can sort its items by one column.</summary>
Public Class ctrlListView
    Inherits ListView

    Private Class ColumnComparer
        Implements IComparer
        Public Column As Integer
        Public Order As SortOrder
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' Texts compare case-insensitively as strings, so numbers sort as text: "10" comes
            ' before "9".
            Dim result As Integer = String.Compare(ColumnText(CType(x, ListViewItem)), ColumnText(CType(y, ListViewItem)), True)
            If Order = SortOrder.Descending Then result = -result
            Return result
        End Function
        Private Function ColumnText(ByVal item As ListViewItem) As String
            ' A row without this column counts as "", so it sorts first in ascending order.
            If Column < item.SubItems.Count Then Return item.SubItems(Column).Text
            Return ""
        End Function
    End Class

    Public Sub Sorter(ByVal column As Integer, ByVal order As SortOrder)
        If order = SortOrder.None Then
            ' Without a sorter the items keep their current order.
            Me.ListViewItemSorter = Nothing
        Else
            Me.ListViewItemSorter = New ColumnComparer With {.Column = column, .Order = order}
            Me.Sort()
        End If
    End Sub
End Class

Namespace ButtonLibrary

    Public Class CommandButton
        Inherits Button
    End Class

    ''' <summary>
    ''' A bar that lays its buttons out in one row, in the order they were added, each at least
    ''' and at most as wide as set; with UseMaxLeftOffset the row is aligned to the right edge.
    ''' </summary>
    Public Class ButtonBar
        Inherits Panel

        Private m_UseMaxLeftOffset As Boolean
        Private ReadOnly m_MinWidth As New Dictionary(Of Control, Integer)
        Private ReadOnly m_MaxWidth As New Dictionary(Of Control, Integer)
        Private Const CSPACING As Integer = 6

        Public Property UseMaxLeftOffset() As Boolean
            Get
                Return m_UseMaxLeftOffset
            End Get
            Set(ByVal value As Boolean)
                m_UseMaxLeftOffset = value
                PerformLayout()
            End Set
        End Property

        Public Sub SetMinWidth(ByVal ctrl As Control, ByVal width As Integer)
            m_MinWidth(ctrl) = width
            PerformLayout()
        End Sub

        Public Sub SetMaxWidth(ByVal ctrl As Control, ByVal width As Integer)
            m_MaxWidth(ctrl) = width
            PerformLayout()
        End Sub

        ''' <summary>
        ''' Guards against re-entry, since SetBounds on the children raises layout again on this
        ''' panel.
        ''' </summary>
        Private m_InLayout As Boolean

        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            If m_InLayout Then Return
            m_InLayout = True
            Try
                ArrangeButtons()
            Finally
                m_InLayout = False
            End Try
        End Sub

        Private Sub ArrangeButtons()
            Dim visible As New List(Of Control)
            For Each ctrl As Control In Controls
                If ctrl.Visible Then visible.Add(ctrl)
            Next
            Dim widths As New List(Of Integer)
            Dim total As Integer = 0
            For Each ctrl As Control In visible
                ' A button gets at least its current and preferred width, then min and max apply;
                ' max is applied last and wins: width 60, preferred 80, min 100, max 90 give 90.
                Dim w As Integer = Math.Max(ctrl.Width, ctrl.GetPreferredSize(Drawing.Size.Empty).Width)
                If m_MinWidth.ContainsKey(ctrl) Then w = Math.Max(w, m_MinWidth(ctrl))
                If m_MaxWidth.ContainsKey(ctrl) Then w = Math.Min(w, m_MaxWidth(ctrl))
                widths.Add(w)
                ' total adds one spacing per button and drives the right alignment.
                total += w + CSPACING
            Next
            Dim x As Integer = Padding.Left + CSPACING
            ' Right alignment: width 400, no padding and two 75-pixel buttons give total 162 and x
            ' = 238, ending 6 pixels before the edge; Math.Max keeps a row too wide from starting
            ' left of the left-aligned start.
            If m_UseMaxLeftOffset Then x = Math.Max(x, ClientSize.Width - Padding.Right - total)
            For i As Integer = 0 To visible.Count - 1
                Dim ctrl As Control = visible(i)
                ' Each button keeps its height and is centred vertically, never above the top
                ' edge.
                ctrl.SetBounds(x, Math.Max(0, (ClientSize.Height - ctrl.Height) \ 2), widths(i), ctrl.Height)
                x += widths(i) + CSPACING
            Next
        End Sub
    End Class

End Namespace
