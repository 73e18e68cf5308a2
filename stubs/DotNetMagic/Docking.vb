' Stand-in for Crownwood.DotNetMagic.Docking: contents shown in panels docked at the edges of
' the window (with a splitter), floating in a small window, or hidden; their layout can be
' saved to and loaded from XML.
Imports System.ComponentModel
Imports System.Xml

Namespace Crownwood.DotNetMagic.Docking

    ''' <summary>
    ''' This stub gives each shown content its own panel, docked at an edge with its own splitter or
    ''' placed in its own float form, and gives auto-hidden contents no window at all; DotNetMagic
    ''' instead groups the contents of a zone into shared windows.
    ''' </summary>
    Public Enum State
        Floating = 0
        DockTop = 1
        DockBottom = 2
        DockLeft = 3
        DockRight = 4
    End Enum

    ''' <summary>The panels docked at one edge (or one floating window).</summary>
    Public Class Zone
        Private ReadOnly m_State As State
        Private ReadOnly m_Windows As New List(Of WindowContent)

        Friend Sub New(ByVal s As State)
            m_State = s
        End Sub

        Public ReadOnly Property State() As State
            Get
                Return m_State
            End Get
        End Property

        Public ReadOnly Property Windows() As List(Of WindowContent)
            Get
                Return m_Windows
            End Get
        End Property
    End Class

    ''' <summary>The panel that shows one content: a caption with a close button above it.</summary>
    Public Class WindowContent
        Inherits Panel

        Private ReadOnly m_Caption As New Label
        Private ReadOnly m_Close As New Button
        Private m_Content As Content
        Friend Zone As Zone
        Friend Splitter As Splitter
        Friend FloatForm As Form

        Friend Sub New(ByVal manager As DockingManager, ByVal cnt As Content)
            m_Content = cnt
            m_Caption.Dock = DockStyle.Top
            m_Caption.Height = 20
            m_Caption.BackColor = SystemColors.ActiveCaption
            m_Caption.ForeColor = SystemColors.ActiveCaptionText
            m_Caption.TextAlign = ContentAlignment.MiddleLeft
            m_Close.Text = "x"
            m_Close.Width = 20
            m_Close.Dock = DockStyle.Right
            m_Close.FlatStyle = FlatStyle.Flat
            m_Close.BackColor = SystemColors.Control
            m_Close.ForeColor = SystemColors.ControlText
            m_Caption.Controls.Add(m_Close)
            AddHandler m_Close.Click, Sub(sender As Object, e As EventArgs) manager.CloseRequest(m_Content)
            Controls.Add(m_Caption)
        End Sub

        Public ReadOnly Property ParentZone() As Zone
            Get
                Return Zone
            End Get
        End Property

        Public ReadOnly Property CurrentContent() As Content
            Get
                Return m_Content
            End Get
        End Property

        Friend Sub ShowControl()
            m_Caption.Text = m_Content.Title
            For Each ctrl As Control In New List(Of Control)(Controls.Cast(Of Control)())
                If ctrl IsNot m_Caption Then Controls.Remove(ctrl)
            Next
            If m_Content.Control IsNot Nothing Then
                Dim form As Form = TryCast(m_Content.Control, Form)
                If form IsNot Nothing Then
                    form.TopLevel = False
                    form.FormBorderStyle = FormBorderStyle.None
                End If
                m_Content.Control.Dock = DockStyle.Fill
                Controls.Add(m_Content.Control)
                m_Content.Control.BringToFront()
                m_Content.Control.Visible = True
            End If
        End Sub
    End Class

    Public Class Content
        Private ReadOnly m_Manager As DockingManager
        Private m_Control As Control
        Private m_Title As String = ""
        Private m_FullTitle As String = ""
        Private m_UniqueName As String = ""
        Private m_Icon As Icon
        Private m_DisplayLocation As Point
        Private m_DisplaySize As New Size(200, 200)
        Private m_FloatingSize As New Size(200, 200)
        Private m_AutoHideSize As New Size(200, 200)
        Friend Window As WindowContent
        Friend Visible As Boolean
        Friend AutoHidden As Boolean
        Friend DockState As State = State.DockLeft

        Friend Sub New(ByVal manager As DockingManager, ByVal ctrl As Control)
            m_Manager = manager
            m_Control = ctrl
        End Sub

        Public Property Control() As Control
            Get
                Return m_Control
            End Get
            Set(ByVal value As Control)
                m_Control = value
                If Window IsNot Nothing Then Window.ShowControl()
            End Set
        End Property

        Public Property Title() As String
            Get
                Return m_Title
            End Get
            Set(ByVal value As String)
                m_Title = value
                If Window IsNot Nothing Then Window.ShowControl()
            End Set
        End Property

        Public Property FullTitle() As String
            Get
                Return m_FullTitle
            End Get
            Set(ByVal value As String)
                m_FullTitle = value
                If Window IsNot Nothing AndAlso Window.FloatForm IsNot Nothing Then Window.FloatForm.Text = value
            End Set
        End Property

        Public Property UniqueName() As String
            Get
                Return m_UniqueName
            End Get
            Set(ByVal value As String)
                m_UniqueName = value
            End Set
        End Property

        Public Property Icon() As Icon
            Get
                Return m_Icon
            End Get
            Set(ByVal value As Icon)
                m_Icon = value
            End Set
        End Property

        Public Property DisplayLocation() As Point
            Get
                Return m_DisplayLocation
            End Get
            Set(ByVal value As Point)
                m_DisplayLocation = value
            End Set
        End Property

        Public Property DisplaySize() As Size
            Get
                Return m_DisplaySize
            End Get
            Set(ByVal value As Size)
                m_DisplaySize = value
            End Set
        End Property

        Public Property FloatingSize() As Size
            Get
                Return m_FloatingSize
            End Get
            Set(ByVal value As Size)
                m_FloatingSize = value
            End Set
        End Property

        Public Property AutoHideSize() As Size
            Get
                Return m_AutoHideSize
            End Get
            Set(ByVal value As Size)
                m_AutoHideSize = value
            End Set
        End Property

        Public ReadOnly Property IsDocked() As Boolean
            Get
                Return Visible AndAlso Not AutoHidden AndAlso DockState <> State.Floating
            End Get
        End Property

        Public ReadOnly Property IsAutoHidden() As Boolean
            Get
                Return AutoHidden
            End Get
        End Property

        Public ReadOnly Property ParentWindowContent() As WindowContent
            Get
                If Not Visible Then Return Nothing
                Return Window
            End Get
        End Property

        ''' <summary>Brings a floating content's window to the front; a docked content keeps its
        ''' place in the docking order.</summary>
        Public Sub BringToFront()
            If Window IsNot Nothing AndAlso Window.FloatForm IsNot Nothing Then Window.FloatForm.BringToFront()
        End Sub
    End Class

    Public Class ContentCollection
        Implements IEnumerable

        Private ReadOnly m_Manager As DockingManager
        Private ReadOnly m_List As New List(Of Content)

        Friend Sub New(ByVal manager As DockingManager)
            m_Manager = manager
        End Sub

        Public Function Add(ByVal control As Control) As Content
            Dim cnt As New Content(m_Manager, control)
            m_List.Add(cnt)
            Return cnt
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Content
            Get
                Return m_List(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of Content)(m_List).GetEnumerator()
        End Function
    End Class

    Public Delegate Sub ContentHandler(ByVal c As Content, ByVal cea As EventArgs)
    Public Delegate Sub ContentHidingHandler(ByVal c As Content, ByVal cea As CancelEventArgs)
    Public Delegate Sub ContextMenuHandler(ByVal cc As ContentCollection, ByVal cms As ContextMenuStrip, ByVal cea As CancelEventArgs)
    Public Delegate Sub LoadCustomConfigHandler(ByVal xmlIn As XmlTextReader)
    Public Delegate Sub SaveCustomConfigHandler(ByVal xmlOut As XmlTextWriter)

    Public Class DockingManager
        Private ReadOnly m_Container As ContainerControl
        Private ReadOnly m_Contents As ContentCollection
        Private ReadOnly m_Zones As New Dictionary(Of State, Zone)
        Private m_InnerControl As Control
        Private m_OuterControl As Control

        Public Event ContentHiding As ContentHidingHandler
        Public Event ContentHidden As ContentHandler
        Public Event ContentAutoHideOpening As ContentHandler
        ''' <summary>
        ''' This stub never raises this event, because it shows no context menu; DotNetMagic raises
        ''' it before showing its menu so the program can change or cancel it.
        ''' </summary>
        Public Event ContextMenu As ContextMenuHandler
        Public Event LoadCustomConfig As LoadCustomConfigHandler
        Public Event SaveCustomConfig As SaveCustomConfigHandler

        ''' <summary>
        ''' The visual style is ignored in this stub, whereas DotNetMagic draws its docking windows
        ''' in the style it is given.
        ''' </summary>
        Public Sub New(ByVal container As ContainerControl, ByVal vs As Common.VisualStyle)
            m_Container = container
            m_Contents = New ContentCollection(Me)
        End Sub

        Public ReadOnly Property Contents() As ContentCollection
            Get
                Return m_Contents
            End Get
        End Property

        Public Property InnerControl() As Control
            Get
                Return m_InnerControl
            End Get
            Set(ByVal value As Control)
                m_InnerControl = value
            End Set
        End Property

        Public Property OuterControl() As Control
            Get
                Return m_OuterControl
            End Get
            Set(ByVal value As Control)
                m_OuterControl = value
            End Set
        End Property

        Public Sub AddContentWithState(ByVal c As Content, ByVal s As State)
            c.DockState = s
            c.AutoHidden = False
            ShowContent(c)
        End Sub

        ''' <summary>
        ''' In this stub the zone supplies only its dock state and the index is ignored; DotNetMagic
        ''' puts the content into that same zone at the given position.
        ''' </summary>
        Public Sub AddContentToZone(ByVal c As Content, ByVal z As Zone, ByVal index As Integer)
            AddContentWithState(c, z.State)
        End Sub

        ''' <summary>Auto-hidden contents are out of the way until brought into view.</summary>
        Public Sub ToggleContentAutoHide(ByVal c As Content)
            If c.AutoHidden Then
                c.AutoHidden = False
                ShowContent(c)
            Else
                ' In this stub an auto-hidden content has no window and nothing on screen stands
                ' for it; DotNetMagic shows it as a tab on a strip at the form's edge.
                RemoveWindow(c)
                c.AutoHidden = True
                c.Visible = True
            End If
        End Sub

        ''' <summary>
        ''' This stub docks the content again and clears its auto-hidden flag; DotNetMagic slides
        ''' the window out over the form and leaves the content auto-hidden.
        ''' </summary>
        Public Sub BringAutoHideIntoView(ByVal c As Content)
            If Not c.AutoHidden Then Return
            RaiseEvent ContentAutoHideOpening(c, EventArgs.Empty)
            c.AutoHidden = False
            ShowContent(c)
        End Sub

        ''' <summary>
        ''' Empty in this stub, which never slides out an auto-hide window; DotNetMagic hides any
        ''' auto-hide window that is showing.
        ''' </summary>
        Public Sub RemoveShowingAutoHideWindows()
        End Sub

        Public Sub ShowContent(ByVal c As Content)
            If c.Window IsNot Nothing AndAlso c.Visible Then
                c.Window.ShowControl()
                Return
            End If
            c.Visible = True
            If c.AutoHidden Then Return
            Dim wc As New WindowContent(Me, c)
            c.Window = wc
            wc.ShowControl()
            If c.DockState = State.Floating Then
                Dim frm As New Form With {.Text = c.FullTitle, .FormBorderStyle = FormBorderStyle.SizableToolWindow, .ShowInTaskbar = False, .StartPosition = FormStartPosition.Manual, .Location = c.DisplayLocation, .Size = c.FloatingSize}
                wc.Dock = DockStyle.Fill
                frm.Controls.Add(wc)
                wc.FloatForm = frm
                wc.Zone = New Zone(State.Floating)
                wc.Zone.Windows.Add(wc)
                AddHandler frm.FormClosing, Sub(sender As Object, e As FormClosingEventArgs)
                                                If e.CloseReason = CloseReason.UserClosing AndAlso c.Window Is wc Then
                                                    e.Cancel = True
                                                    CloseRequest(c)
                                                End If
                                            End Sub
                Dim owner As Form = m_Container.FindForm()
                If owner IsNot Nothing Then frm.Owner = owner
                frm.Show()
            Else
                Dim zone As Zone = Nothing
                If Not m_Zones.TryGetValue(c.DockState, zone) Then
                    zone = New Zone(c.DockState)
                    m_Zones(c.DockState) = zone
                End If
                wc.Zone = zone
                zone.Windows.Add(wc)
                Select Case c.DockState
                    Case State.DockLeft : wc.Dock = DockStyle.Left : wc.Width = c.DisplaySize.Width
                    Case State.DockRight : wc.Dock = DockStyle.Right : wc.Width = c.DisplaySize.Width
                    Case State.DockTop : wc.Dock = DockStyle.Top : wc.Height = c.DisplaySize.Height
                    Case Else : wc.Dock = DockStyle.Bottom : wc.Height = c.DisplaySize.Height
                End Select
                Dim splitter As New Splitter With {.Dock = wc.Dock}
                wc.Splitter = splitter
                AddDocked(wc)
                AddDocked(splitter)
            End If
        End Sub

        ' Places a docked control between the outer control and the inner (filling) control,
        ' so that it docks before the inner control and after the outer one.
        Private Sub AddDocked(ByVal ctrl As Control)
            m_Container.Controls.Add(ctrl)
            If m_InnerControl IsNot Nothing AndAlso m_InnerControl.Parent Is m_Container Then
                m_Container.Controls.SetChildIndex(ctrl, m_Container.Controls.GetChildIndex(m_InnerControl) + 1)
            End If
        End Sub

        Public Sub HideContent(ByVal c As Content)
            If Not c.Visible Then Return
            RemoveWindow(c)
            c.Visible = False
            c.AutoHidden = False
            RaiseEvent ContentHidden(c, EventArgs.Empty)
        End Sub

        Private Sub RemoveWindow(ByVal c As Content)
            Dim wc As WindowContent = c.Window
            If wc Is Nothing Then Return
            c.Window = Nothing
            If c.Control IsNot Nothing AndAlso c.Control.Parent Is wc Then wc.Controls.Remove(c.Control)
            If wc.Zone IsNot Nothing Then wc.Zone.Windows.Remove(wc)
            If wc.FloatForm IsNot Nothing Then
                c.DisplayLocation = wc.FloatForm.Location
                c.FloatingSize = wc.FloatForm.Size
                wc.FloatForm.Close()
                wc.FloatForm.Dispose()
            Else
                c.DisplaySize = wc.Size
                m_Container.Controls.Remove(wc)
                If wc.Splitter IsNot Nothing Then m_Container.Controls.Remove(wc.Splitter)
                wc.Dispose()
            End If
        End Sub

        ' The close button of a panel: the program may cancel, else the content is hidden.
        Friend Sub CloseRequest(ByVal c As Content)
            Dim e As New CancelEventArgs
            RaiseEvent ContentHiding(c, e)
            If Not e.Cancel Then HideContent(c)
        End Sub

        Public Sub SaveConfigToFile(ByVal filename As String)
            Using xmlOut As New XmlTextWriter(filename, System.Text.Encoding.UTF8)
                xmlOut.Formatting = Formatting.Indented
                xmlOut.WriteStartDocument()
                SaveConfigToXml(xmlOut)
                xmlOut.WriteEndDocument()
            End Using
        End Sub

        ''' <summary>Writes each content's name, state, sizes and place, then the program's own data.</summary>
        Public Sub SaveConfigToXml(ByVal xmlOut As XmlTextWriter)
            xmlOut.WriteStartElement("DockingConfig")
            For Each c As Content In m_Contents
                If c.Window IsNot Nothing AndAlso c.Window.FloatForm IsNot Nothing Then
                    c.DisplayLocation = c.Window.FloatForm.Location
                    c.FloatingSize = c.Window.FloatForm.Size
                ElseIf c.Window IsNot Nothing Then
                    c.DisplaySize = c.Window.Size
                End If
                xmlOut.WriteStartElement("Content")
                xmlOut.WriteAttributeString("UniqueName", c.UniqueName)
                xmlOut.WriteAttributeString("Visible", c.Visible.ToString())
                xmlOut.WriteAttributeString("AutoHidden", c.AutoHidden.ToString())
                xmlOut.WriteAttributeString("State", CInt(c.DockState).ToString())
                xmlOut.WriteAttributeString("DisplaySize", c.DisplaySize.Width & "," & c.DisplaySize.Height)
                xmlOut.WriteAttributeString("FloatingSize", c.FloatingSize.Width & "," & c.FloatingSize.Height)
                xmlOut.WriteAttributeString("DisplayLocation", c.DisplayLocation.X & "," & c.DisplayLocation.Y)
                xmlOut.WriteEndElement()
            Next
            xmlOut.WriteStartElement("CustomData")
            RaiseEvent SaveCustomConfig(xmlOut)
            xmlOut.WriteEndElement()
            xmlOut.WriteEndElement()
        End Sub

        Public Sub LoadConfigFromFile(ByVal filename As String)
            Using xmlIn As New XmlTextReader(filename)
                xmlIn.WhitespaceHandling = WhitespaceHandling.None
                LoadConfigFromXml(xmlIn)
            End Using
        End Sub

        ''' <summary>Gives the program its data first (it creates its contents there), then
        ''' places every content by name as it was saved.</summary>
        Public Sub LoadConfigFromXml(ByVal xmlIn As XmlTextReader)
            xmlIn.MoveToContent()
            If xmlIn.Name <> "DockingConfig" Then Throw New XmlException("DockingConfig expected")
            Dim saved As New List(Of Dictionary(Of String, String))
            Dim depth As Integer = xmlIn.Depth
            Do While xmlIn.Read() AndAlso xmlIn.Depth > depth
                If xmlIn.NodeType <> XmlNodeType.Element Then Continue Do
                If xmlIn.Name = "Content" Then
                    Dim attrs As New Dictionary(Of String, String)
                    For Each name As String In New String() {"UniqueName", "Visible", "AutoHidden", "State", "DisplaySize", "FloatingSize", "DisplayLocation"}
                        attrs(name) = xmlIn.GetAttribute(name)
                    Next
                    saved.Add(attrs)
                ElseIf xmlIn.Name = "CustomData" AndAlso Not xmlIn.IsEmptyElement Then
                    xmlIn.Read()
                    RaiseEvent LoadCustomConfig(xmlIn)
                End If
            Loop
            For Each attrs As Dictionary(Of String, String) In saved
                For Each c As Content In m_Contents
                    If c.UniqueName <> "" AndAlso c.UniqueName = attrs("UniqueName") Then
                        Dim ds() As String = attrs("DisplaySize").Split(","c)
                        Dim fs() As String = attrs("FloatingSize").Split(","c)
                        Dim dl() As String = attrs("DisplayLocation").Split(","c)
                        c.DisplaySize = New Size(CInt(ds(0)), CInt(ds(1)))
                        c.FloatingSize = New Size(CInt(fs(0)), CInt(fs(1)))
                        c.DisplayLocation = New Point(CInt(dl(0)), CInt(dl(1)))
                        If c.Visible Then RemoveWindow(c)
                        c.Visible = False
                        c.DockState = CType(CInt(attrs("State")), State)
                        If attrs("Visible") = Boolean.TrueString Then
                            c.AutoHidden = (attrs("AutoHidden") = Boolean.TrueString)
                            ShowContent(c)
                        End If
                    End If
                Next
            Next
        End Sub
    End Class

End Namespace
