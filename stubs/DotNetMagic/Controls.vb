' Stand-in for Crownwood.DotNetMagic.Controls (tabbed groups): one group of tab pages on a
' Windows Forms tab control, whose layout can be saved to and loaded from XML.
Imports System.Xml

Namespace Crownwood.DotNetMagic.Controls

    ''' <summary>
    ''' Each TabbedGroups in this stub holds exactly one leaf, a single tab control, so its leaf and
    ''' sequence members answer for that one group; DotNetMagic's TabbedGroups can split into
    ''' several leaves nested in sequences.
    ''' </summary>
    Public Delegate Sub CollectionChange(ByVal index As Integer, ByVal value As Object)
    Public Delegate Sub CollectionClear()

    Public Class TabPage
        Inherits System.Windows.Forms.TabPage

        Private m_Control As Control
        Private m_Icon As Icon
        Private m_SelectBackColor As Color = Color.Empty
        Private m_SelectTextBackColor As Color = Color.Empty

        Public Property Control() As Control
            Get
                Return m_Control
            End Get
            Set(ByVal value As Control)
                If m_Control Is value Then Return
                If m_Control IsNot Nothing AndAlso m_Control.Parent Is Me Then Controls.Remove(m_Control)
                m_Control = value
                If value IsNot Nothing Then
                    value.Dock = DockStyle.Fill
                    Controls.Add(value)
                End If
            End Set
        End Property

        Public Property Title() As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        ''' <summary>
        ''' The icon and the two select colors are only stored in this stub and never drawn on the
        ''' header, whereas DotNetMagic shows them on the page's tab.
        ''' </summary>
        Public Property Icon() As Icon
            Get
                Return m_Icon
            End Get
            Set(ByVal value As Icon)
                m_Icon = value
            End Set
        End Property

        Public Property Selected() As Boolean
            Get
                Dim tc As System.Windows.Forms.TabControl = TryCast(Parent, System.Windows.Forms.TabControl)
                Return tc IsNot Nothing AndAlso tc.SelectedTab Is Me
            End Get
            Set(ByVal value As Boolean)
                Dim tc As System.Windows.Forms.TabControl = TryCast(Parent, System.Windows.Forms.TabControl)
                If value AndAlso tc IsNot Nothing Then tc.SelectedTab = Me
            End Set
        End Property

        Public Property SelectBackColor() As Color
            Get
                Return m_SelectBackColor
            End Get
            Set(ByVal value As Color)
                m_SelectBackColor = value
            End Set
        End Property

        Public Property SelectTextBackColor() As Color
            Get
                Return m_SelectTextBackColor
            End Get
            Set(ByVal value As Color)
                m_SelectTextBackColor = value
            End Set
        End Property
    End Class

    ''' <summary>The pages of a tab control, 0-based, with change events.</summary>
    Public Class TabPageCollection
        Implements IEnumerable

        Private ReadOnly m_Owner As TabControl

        Public Event Inserted As CollectionChange
        Public Event Removing As CollectionChange
        Public Event Removed As CollectionChange
        Public Event Cleared As CollectionClear

        Friend Sub New(ByVal owner As TabControl)
            m_Owner = owner
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As TabPage
            Get
                Return CType(m_Owner.BasePages(index), TabPage)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return m_Owner.BasePages.Count
            End Get
        End Property

        Public Function Add(ByVal page As TabPage) As TabPage
            m_Owner.BasePages.Add(page)
            RaiseEvent Inserted(m_Owner.BasePages.Count - 1, page)
            Return page
        End Function

        Public Sub Remove(ByVal page As TabPage)
            Dim index As Integer = m_Owner.BasePages.IndexOf(page)
            If index < 0 Then Return
            RaiseEvent Removing(index, page)
            m_Owner.BasePages.Remove(page)
            RaiseEvent Removed(index, page)
        End Sub

        Public Sub Clear()
            m_Owner.BasePages.Clear()
            RaiseEvent Cleared()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim pages As New List(Of TabPage)
            For Each page As System.Windows.Forms.TabPage In m_Owner.BasePages
                pages.Add(CType(page, TabPage))
            Next
            Return pages.GetEnumerator()
        End Function
    End Class

    Public Class TabControl
        Inherits System.Windows.Forms.TabControl

        Private ReadOnly m_Pages As Global.Crownwood.DotNetMagic.Controls.TabPageCollection
        Private m_MaximumHeaderWidth As Integer = -1
        Private m_ShrinkPagesToFit As Boolean = True
        Private m_TextTips As Boolean

        Public Event TabsAreaRectChanged As EventHandler
        Public Event PageGotFocus As EventHandler

        Public Sub New()
            m_Pages = New Global.Crownwood.DotNetMagic.Controls.TabPageCollection(Me)
        End Sub

        Friend ReadOnly Property BasePages() As System.Windows.Forms.TabControl.TabPageCollection
            Get
                Return MyBase.TabPages
            End Get
        End Property

        Public Shadows ReadOnly Property TabPages() As Global.Crownwood.DotNetMagic.Controls.TabPageCollection
            Get
                Return m_Pages
            End Get
        End Property

        Public Shadows Property SelectedTab() As TabPage
            Get
                Return TryCast(MyBase.SelectedTab, TabPage)
            End Get
            Set(ByVal value As TabPage)
                MyBase.SelectedTab = value
            End Set
        End Property

        ''' <summary>
        ''' Only stored here and never applied to the header layout, whereas DotNetMagic uses this
        ''' and ShrinkPagesToFit to size the page headers.
        ''' </summary>
        Public Property MaximumHeaderWidth() As Integer
            Get
                Return m_MaximumHeaderWidth
            End Get
            Set(ByVal value As Integer)
                m_MaximumHeaderWidth = value
            End Set
        End Property

        Public Property ShrinkPagesToFit() As Boolean
            Get
                Return m_ShrinkPagesToFit
            End Get
            Set(ByVal value As Boolean)
                m_ShrinkPagesToFit = value
            End Set
        End Property

        Public Property TextTips() As Boolean
            Get
                Return m_TextTips
            End Get
            Set(ByVal value As Boolean)
                m_TextTips = value
                ShowToolTips = value
            End Set
        End Property

        ''' <summary>The strip that holds the page headers.</summary>
        Public ReadOnly Property TabsAreaRect() As Rectangle
            Get
                Return New Rectangle(0, 0, ClientSize.Width, Math.Max(0, DisplayRectangle.Top))
            End Get
        End Property

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            RaiseEvent TabsAreaRectChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            RaiseEvent PageGotFocus(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class TabGroupLeaf
        Private Shared s_Next As Integer = 0
        Private ReadOnly m_Unique As Integer
        Private ReadOnly m_TabControl As TabControl

        Friend Sub New(ByVal tc As TabControl)
            s_Next += 1
            m_Unique = s_Next
            m_TabControl = tc
        End Sub

        Public ReadOnly Property GroupControl() As Control
            Get
                Return m_TabControl
            End Get
        End Property

        Public ReadOnly Property TabControl() As TabControl
            Get
                Return m_TabControl
            End Get
        End Property

        Public ReadOnly Property Unique() As Integer
            Get
                Return m_Unique
            End Get
        End Property
    End Class

    Public Class TabGroupSequence
        ''' <summary>
        ''' Always False in this stub, which has no prominent leaf; in DotNetMagic it reports
        ''' whether the sequence holds the prominent leaf.
        ''' </summary>
        Public Function ContainsProminent(ByVal recurse As Boolean) As Boolean
            Return False
        End Function
    End Class

    Public Class TGCloseRequestEventArgs
        Inherits EventArgs
        Private ReadOnly m_TabPage As TabPage
        Private m_Cancel As Boolean
        Public Sub New(ByVal page As TabPage)
            m_TabPage = page
        End Sub
        Public ReadOnly Property TabPage() As TabPage
            Get
                Return m_TabPage
            End Get
        End Property
        Public Property Cancel() As Boolean
            Get
                Return m_Cancel
            End Get
            Set(ByVal value As Boolean)
                m_Cancel = value
            End Set
        End Property
    End Class

    Public Class TGPageLoadingEventArgs
        Inherits EventArgs
        Private ReadOnly m_TabPage As TabPage
        Private ReadOnly m_XmlIn As XmlTextReader
        Public Sub New(ByVal page As TabPage, ByVal xmlIn As XmlTextReader)
            m_TabPage = page
            m_XmlIn = xmlIn
        End Sub
        Public ReadOnly Property TabPage() As TabPage
            Get
                Return m_TabPage
            End Get
        End Property
        Public ReadOnly Property XmlIn() As XmlTextReader
            Get
                Return m_XmlIn
            End Get
        End Property
    End Class

    Public Class TGPageSavingEventArgs
        Inherits EventArgs
        Private ReadOnly m_TabPage As TabPage
        Private ReadOnly m_XmlOut As XmlTextWriter
        Public Sub New(ByVal page As TabPage, ByVal xmlOut As XmlTextWriter)
            m_TabPage = page
            m_XmlOut = xmlOut
        End Sub
        Public ReadOnly Property TabPage() As TabPage
            Get
                Return m_TabPage
            End Get
        End Property
        Public ReadOnly Property XmlOut() As XmlTextWriter
            Get
                Return m_XmlOut
            End Get
        End Property
    End Class

    Public Delegate Sub PageCloseRequestHandler(ByVal tg As TabbedGroups, ByVal e As TGCloseRequestEventArgs)
    Public Delegate Sub PageLoadingHandler(ByVal tg As TabbedGroups, ByVal e As TGPageLoadingEventArgs)
    Public Delegate Sub PageSavingHandler(ByVal tg As TabbedGroups, ByVal e As TGPageSavingEventArgs)
    Public Delegate Sub GlobalSavingHandler(ByVal tg As TabbedGroups, ByVal xmlOut As XmlTextWriter)
    Public Delegate Sub GlobalLoadingHandler(ByVal tg As TabbedGroups, ByVal xmlIn As XmlTextReader)
    Public Delegate Sub TabControlHandler(ByVal tg As TabbedGroups, ByVal tc As TabControl)
    Public Delegate Sub PageChangeHandler(ByVal tg As TabbedGroups, ByVal tp As TabPage)

    ''' <summary>
    ''' A group of tab pages. Its layout (the pages in order, the selected one, and what the
    ''' program adds through the Saving events) is written to XML and read back.
    ''' </summary>
    Public Class TabbedGroups
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private ReadOnly m_Leaf As TabGroupLeaf
        Private ReadOnly m_Sequence As New TabGroupSequence
        Private m_Style As Common.VisualStyle
        Private m_SaveControls As Boolean
        Private m_ResizeBarColor As Color
        Private m_HotkeyPrefix As Drawing.Text.HotkeyPrefix
        ''' <summary>
        ''' These texts are only kept for their getters, since this stub shows no context menu on
        ''' the tabs; DotNetMagic uses them as the items of that menu.
        ''' </summary>
        Private m_CloseMenuText, m_ProminentMenuText, m_RebalanceMenuText, m_MovePreviousMenuText, m_MoveNextMenuText, m_NewVerticalMenuText, m_NewHorizontalMenuText As String

        Public Event PageCloseRequest As PageCloseRequestHandler
        Public Event PageLoading As PageLoadingHandler
        Public Event PageSaving As PageSavingHandler
        Public Event GlobalSaving As GlobalSavingHandler
        Public Event GlobalLoading As GlobalLoadingHandler
        Public Event TabControlCreated As TabControlHandler
        Public Event TabControlRemoved As TabControlHandler
        Public Event PageChanged As PageChangeHandler

        Public Sub New()
            Dim tc As New TabControl With {.Dock = DockStyle.Fill}
            m_Leaf = New TabGroupLeaf(tc)
            Controls.Add(tc)
            AddHandler tc.SelectedIndexChanged, AddressOf OnSelectedIndexChanged
            AddHandler tc.MouseUp, AddressOf OnTabMouseUp
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            RaiseEvent TabControlCreated(Me, m_Leaf.TabControl)
        End Sub

        Private Sub OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent PageChanged(Me, m_Leaf.TabControl.SelectedTab)
        End Sub

        ' A middle click on a header asks to close that page.
        Private Sub OnTabMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            If e.Button <> MouseButtons.Middle Then Return
            Dim tc As TabControl = m_Leaf.TabControl
            For i As Integer = 0 To tc.TabPages.Count - 1
                If tc.GetTabRect(i).Contains(e.Location) Then
                    ClosePage(tc.TabPages(i))
                    Return
                End If
            Next
        End Sub

        ''' <summary>Asks the program whether page may close and removes it unless cancelled.</summary>
        Public Sub ClosePage(ByVal page As TabPage)
            Dim e As New TGCloseRequestEventArgs(page)
            RaiseEvent PageCloseRequest(Me, e)
            If Not e.Cancel Then m_Leaf.TabControl.TabPages.Remove(page)
        End Sub

        ''' <summary>
        ''' The setter ignores its value in this stub, where the one leaf is always active;
        ''' DotNetMagic makes the given leaf the active one.
        ''' </summary>
        Public Property ActiveLeaf() As TabGroupLeaf
            Get
                Return m_Leaf
            End Get
            Set(ByVal value As TabGroupLeaf)
            End Set
        End Property

        Public ReadOnly Property ActiveTabPage() As TabPage
            Get
                Return m_Leaf.TabControl.SelectedTab
            End Get
        End Property

        ' There is always the one group, whatever is set.
        Public Property AtLeastOneLeaf() As Boolean
            Get
                Return True
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        Public Property HotkeyPrefix() As Drawing.Text.HotkeyPrefix
            Get
                Return m_HotkeyPrefix
            End Get
            Set(ByVal value As Drawing.Text.HotkeyPrefix)
                m_HotkeyPrefix = value
            End Set
        End Property

        ''' <summary>
        ''' Always Nothing, and the setter ignores its value in this stub; DotNetMagic lets one leaf
        ''' be made prominent so that it takes most of the space.
        ''' </summary>
        Public Property ProminentLeaf() As TabGroupLeaf
            Get
                Return Nothing
            End Get
            Set(ByVal value As TabGroupLeaf)
            End Set
        End Property

        Public Property ResizeBarColor() As Color
            Get
                Return m_ResizeBarColor
            End Get
            Set(ByVal value As Color)
                m_ResizeBarColor = value
            End Set
        End Property

        Public Property SaveControls() As Boolean
            Get
                Return m_SaveControls
            End Get
            Set(ByVal value As Boolean)
                m_SaveControls = value
            End Set
        End Property

        Public Property Style() As Common.VisualStyle
            Get
                Return m_Style
            End Get
            Set(ByVal value As Common.VisualStyle)
                m_Style = value
            End Set
        End Property

        Public Property CloseMenuText() As String
            Get
                Return m_CloseMenuText
            End Get
            Set(ByVal value As String)
                m_CloseMenuText = value
            End Set
        End Property

        Public Property ProminentMenuText() As String
            Get
                Return m_ProminentMenuText
            End Get
            Set(ByVal value As String)
                m_ProminentMenuText = value
            End Set
        End Property

        Public Property RebalanceMenuText() As String
            Get
                Return m_RebalanceMenuText
            End Get
            Set(ByVal value As String)
                m_RebalanceMenuText = value
            End Set
        End Property

        Public Property MovePreviousMenuText() As String
            Get
                Return m_MovePreviousMenuText
            End Get
            Set(ByVal value As String)
                m_MovePreviousMenuText = value
            End Set
        End Property

        Public Property MoveNextMenuText() As String
            Get
                Return m_MoveNextMenuText
            End Get
            Set(ByVal value As String)
                m_MoveNextMenuText = value
            End Set
        End Property

        Public Property NewVerticalMenuText() As String
            Get
                Return m_NewVerticalMenuText
            End Get
            Set(ByVal value As String)
                m_NewVerticalMenuText = value
            End Set
        End Property

        Public Property NewHorizontalMenuText() As String
            Get
                Return m_NewHorizontalMenuText
            End Get
            Set(ByVal value As String)
                m_NewHorizontalMenuText = value
            End Set
        End Property

        Public ReadOnly Property RootSequence() As TabGroupSequence
            Get
                Return m_Sequence
            End Get
        End Property

        Public Function FirstLeaf() As TabGroupLeaf
            Return m_Leaf
        End Function

        ''' <summary>The leaf after current; with one group that is none.</summary>
        Public Function NextLeaf(ByVal current As TabGroupLeaf) As TabGroupLeaf
            Return Nothing
        End Function

        Public Function LeafForPage(ByVal page As TabPage) As TabGroupLeaf
            If page IsNot Nothing AndAlso page.Parent Is m_Leaf.TabControl Then Return m_Leaf
            Return Nothing
        End Function

        ''' <summary>
        ''' Does nothing in this stub, which has only the one leaf to size; DotNetMagic shares the
        ''' space out among its leaves again.
        ''' </summary>
        Public Sub Rebalance()
        End Sub

        ''' <summary>
        ''' Empty in this stub because no leaf can be prominent here; DotNetMagic clears the
        ''' prominent leaf and restores the normal layout.
        ''' </summary>
        Public Sub ResetProminentLeaf()
        End Sub

        Public Sub SelectNextTab()
            Dim tc As TabControl = m_Leaf.TabControl
            If tc.TabCount > 0 Then tc.SelectedIndex = (tc.SelectedIndex + 1) Mod tc.TabCount
        End Sub

        Public Sub SelectPreviousTab()
            Dim tc As TabControl = m_Leaf.TabControl
            If tc.TabCount > 0 Then tc.SelectedIndex = (tc.SelectedIndex + tc.TabCount - 1) Mod tc.TabCount
        End Sub

        Public Sub SaveConfigToFile(ByVal filename As String)
            Using xmlOut As New XmlTextWriter(filename, System.Text.Encoding.UTF8)
                xmlOut.Formatting = Formatting.Indented
                xmlOut.WriteStartDocument()
                SaveConfigToXml(xmlOut)
                xmlOut.WriteEndDocument()
            End Using
        End Sub

        Public Sub SaveConfigToXml(ByVal xmlOut As XmlTextWriter)
            Dim tc As TabControl = m_Leaf.TabControl
            xmlOut.WriteStartElement("TabbedGroups")
            xmlOut.WriteStartElement("CustomGlobalData")
            RaiseEvent GlobalSaving(Me, xmlOut)
            xmlOut.WriteEndElement()
            xmlOut.WriteStartElement("Leaf")
            xmlOut.WriteAttributeString("Selected", tc.SelectedIndex.ToString())
            For Each page As TabPage In tc.TabPages
                xmlOut.WriteStartElement("Page")
                xmlOut.WriteAttributeString("Title", page.Title)
                xmlOut.WriteStartElement("CustomPageData")
                RaiseEvent PageSaving(Me, New TGPageSavingEventArgs(page, xmlOut))
                xmlOut.WriteEndElement()
                xmlOut.WriteEndElement()
            Next
            xmlOut.WriteEndElement()
            xmlOut.WriteEndElement()
        End Sub

        Public Sub LoadConfigFromFile(ByVal filename As String)
            Using xmlIn As New XmlTextReader(filename)
                xmlIn.WhitespaceHandling = WhitespaceHandling.None
                xmlIn.MoveToContent()
                LoadConfigFromXml(xmlIn)
            End Using
        End Sub

        ''' <summary>Replaces the pages by those of the layout; the program fills each page in
        ''' PageLoading from the data it saved.</summary>
        Public Sub LoadConfigFromXml(ByVal xmlIn As XmlTextReader)
            Dim tc As TabControl = m_Leaf.TabControl
            tc.TabPages.Clear()
            Dim selected As Integer = -1
            xmlIn.MoveToContent()
            If xmlIn.Name <> "TabbedGroups" Then Throw New XmlException("TabbedGroups expected")
            Dim depth As Integer = xmlIn.Depth
            Do While xmlIn.Read() AndAlso xmlIn.Depth > depth
                If xmlIn.NodeType <> XmlNodeType.Element Then Continue Do
                Select Case xmlIn.Name
                    Case "CustomGlobalData"
                        Dim empty As Boolean = xmlIn.IsEmptyElement
                        RaiseEvent GlobalLoading(Me, xmlIn)
                        If Not empty Then SkipTo(xmlIn, "CustomGlobalData")
                    Case "Leaf"
                        selected = CInt(Val(xmlIn.GetAttribute("Selected")))
                    Case "Page"
                        Dim page As New TabPage With {.Title = xmlIn.GetAttribute("Title")}
                        tc.TabPages.Add(page)
                    Case "CustomPageData"
                        Dim empty As Boolean = xmlIn.IsEmptyElement
                        RaiseEvent PageLoading(Me, New TGPageLoadingEventArgs(tc.TabPages(tc.TabPages.Count - 1), xmlIn))
                        If Not empty Then SkipTo(xmlIn, "CustomPageData")
                End Select
            Loop
            If selected >= 0 AndAlso selected < tc.TabCount Then tc.SelectedIndex = selected
        End Sub

        ' Moves the reader to the end element of name unless a handler already read past it.
        Private Shared Sub SkipTo(ByVal xmlIn As XmlTextReader, ByVal name As String)
            Do Until xmlIn.NodeType = XmlNodeType.EndElement AndAlso xmlIn.Name = name
                If Not xmlIn.Read() Then Return
            Loop
        End Sub
    End Class

End Namespace
