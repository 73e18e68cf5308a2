' Part of the stand-in add-in: the views it supplies to the frame's windows.

''' <summary>A view the frame hosts: it knows its add-in and the kernel.</summary>
Public MustInherit Class ViewBase
    Inherits UserControl
    Implements IQuaneVelControl, IQuaneVelDescriptor

    Private ReadOnly m_Id As String = Guid.NewGuid().ToString("B").ToUpper()
    Private m_Language As Integer
    Protected Addin As AddinKernel
    Protected ControlEvents As IQuaneVelControlEvents

    Protected ReadOnly Property Kernel() As IQuaneVelKernel
        Get
            Return Addin.Kernel
        End Get
    End Property

    Public Function Initialise(ByVal events As IQuaneVelControlEvents, ByVal source As IQuaneVelDescriptor, ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal uitypinfo As String) As Boolean Implements IQuaneVelControl.Initialise
        Addin = TryCast(source, AddinKernel)
        If Addin Is Nothing Then Addin = AddinKernel.Current
        If Addin Is Nothing OrElse Addin.UiKernel Is Nothing Then Return False
        ControlEvents = events
        Start()
        Return True
    End Function

    Protected MustOverride Sub Start()

    Protected Overridable Sub [Stop]()
    End Sub

    Public Function Unload() As Boolean Implements IQuaneVelControl.Unload
        [Stop]()
        Return True
    End Function

    Public Property Language() As Integer Implements IQuaneVelControl.Language
        Get
            Return m_Language
        End Get
        Set(ByVal value As Integer)
            m_Language = value
        End Set
    End Property

    Public ReadOnly Property id() As String Implements IQuaneVelDescriptor.id
        Get
            Return m_Id
        End Get
    End Property

    Public ReadOnly Property typ() As QuaneVelEnumObjectTyp Implements IQuaneVelDescriptor.typ
        Get
            Return QuaneVelEnumObjectTyp.Window
        End Get
    End Property

    Public ReadOnly Property version() As String Implements IQuaneVelDescriptor.version
        Get
            Return "1.0"
        End Get
    End Property
End Class

''' <summary>The project tree: the kernel's nodes, kept current from its project events. Selecting
''' a node selects it in the kernel; a right click asks the frame for the device menu.</summary>
Public Class ProjectView
    Inherits ViewBase
    Implements IQuaneVelProjectEvents, IQuaneVelKernelEvents

    Friend Shared ShowTag As Boolean = True
    Friend Shared ReadOnly Open As New List(Of ProjectView)
    Private ReadOnly m_Tree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
    Private m_Updating As Boolean

    Public Sub New()
        Controls.Add(m_Tree)
        AddHandler m_Tree.AfterSelect, AddressOf Tree_AfterSelect
        AddHandler m_Tree.MouseUp, AddressOf Tree_MouseUp
    End Sub

    Protected Overrides Sub Start()
        Kernel.Project.AddEventSink(Me)
        Kernel.AddEventSink(Me)
        Open.Add(Me)
        Fill()
    End Sub

    Protected Overrides Sub [Stop]()
        Open.Remove(Me)
        If Addin IsNot Nothing AndAlso Addin.UiKernel IsNot Nothing Then
            Kernel.Project.RemoveEventSink(Me)
            Kernel.RemoveEventSink(Me)
        End If
    End Sub

    Friend Sub Fill()
        m_Tree.BeginUpdate()
        m_Tree.Nodes.Clear()
        Dim all As IQuaneVelProjectNodeCollection = Kernel.Project.Collection
        For i As Integer = 1 To all.Count
            If all.Item(i).Parents.Count = 0 Then AddTree(all.Item(i), m_Tree.Nodes)
        Next
        m_Tree.ExpandAll()
        m_Tree.EndUpdate()
        SelectNode(Kernel.SelectedProjectNode)
    End Sub

    Private Sub AddTree(ByVal node As IQuaneVelProjectNode, ByVal list As TreeNodeCollection)
        Dim item As TreeNode = list.Add(node.id, NodeText(node))
        item.Tag = node
        For i As Integer = 1 To node.Childs.Count
            AddTree(node.Childs.Item(i), item.Nodes)
        Next
    End Sub

    Private Shared Function NodeText(ByVal node As IQuaneVelProjectNode) As String
        Dim text As String = If(ShowTag, node.Tagname & " (" & node.Caption & ")", node.Caption)
        If node.OnlineState = QuaneVelEnumNodeOnlineState.Connected Then text &= " [online]"
        Return text
    End Function

    Private Function Find(ByVal id As String) As TreeNode
        Dim found() As TreeNode = m_Tree.Nodes.Find(id, True)
        If found.Length = 0 Then Return Nothing
        Return found(0)
    End Function

    Private Sub RefreshNode(ByVal id As String)
        Dim item As TreeNode = Find(id)
        If item IsNot Nothing Then item.Text = NodeText(CType(item.Tag, IQuaneVelProjectNode))
    End Sub

    Private Sub SelectNode(ByVal node As IQuaneVelProjectNode)
        m_Updating = True
        m_Tree.SelectedNode = If(node Is Nothing, Nothing, Find(node.id))
        m_Updating = False
    End Sub

    Private Sub Tree_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        If Not m_Updating Then Kernel.SelectedProjectNode = CType(e.Node.Tag, IQuaneVelProjectNode)
    End Sub

    ' A click beside the nodes clears the selection; a right click on a node opens the device menu.
    Private Sub Tree_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim item As TreeNode = m_Tree.GetNodeAt(e.Location)
        If item Is Nothing Then
            m_Tree.SelectedNode = Nothing
            Kernel.SelectedProjectNode = Nothing
        ElseIf e.Button = MouseButtons.Right Then
            m_Tree.SelectedNode = item
            CType(Addin.UiKernel, IQuaneVelUIKernelAction).ShowDeviceMenu(CType(item.Tag, IQuaneVelProjectNode))
        End If
    End Sub

    Public Sub OnAddProjectNode(ByVal refid As String, ByVal id As String) Implements IQuaneVelProjectEvents.OnAddProjectNode
        If Find(id) IsNot Nothing Then Return
        Dim node As IQuaneVelProjectNode = Kernel.Project.GetProjectNode(id)
        If node Is Nothing Then Return
        Dim list As TreeNodeCollection = m_Tree.Nodes
        If node.Parents.Count > 0 Then
            Dim parent As TreeNode = Find(node.Parents.Item(1).id)
            If parent Is Nothing Then Return
            list = parent.Nodes
        End If
        Dim item As TreeNode = list.Add(id, NodeText(node))
        item.Tag = node
        item.EnsureVisible()
    End Sub

    Public Sub OnRemoveProjectNode(ByVal refid As String, ByVal id As String) Implements IQuaneVelProjectEvents.OnRemoveProjectNode
        Dim item As TreeNode = Find(id)
        If item IsNot Nothing Then item.Remove()
    End Sub

    Public Sub OnConnectNode(ByVal id As String) Implements IQuaneVelProjectEvents.OnConnectNode
        RefreshNode(id)
    End Sub

    Public Sub OnDisconnectNode(ByVal id As String) Implements IQuaneVelProjectEvents.OnDisconnectNode
        RefreshNode(id)
    End Sub

    Public Sub OnUploadNode(ByVal id As String, ByVal success As Boolean) Implements IQuaneVelProjectEvents.OnUploadNode
        RefreshNode(id)
    End Sub

    Public Sub OnDownloadNode(ByVal id As String, ByVal success As Boolean) Implements IQuaneVelProjectEvents.OnDownloadNode
        RefreshNode(id)
    End Sub

    Public Sub OnSaveProjectNode(ByVal id As String, ByVal success As Boolean) Implements IQuaneVelProjectEvents.OnSaveProjectNode
    End Sub

    Public Sub OnMoveProjectNode(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String) Implements IQuaneVelProjectEvents.OnMoveProjectNode
        Fill()
    End Sub

    Public Sub OnProjectNameChanged(ByVal name As String) Implements IQuaneVelProjectEvents.OnProjectNameChanged
    End Sub

    ' A device exchanged in place keeps its id, so every text is read again.
    Public Sub OnChanged(ByVal changed As Boolean) Implements IQuaneVelProjectEvents.OnChanged
        RefreshAll(m_Tree.Nodes)
    End Sub

    Private Shared Sub RefreshAll(ByVal list As TreeNodeCollection)
        For Each item As TreeNode In list
            item.Text = NodeText(CType(item.Tag, IQuaneVelProjectNode))
            RefreshAll(item.Nodes)
        Next
    End Sub

    Public Function AddProjectNodeValid(ByVal refid As String, ByVal parentid As String, ByVal catalogueid As String) As Boolean Implements IQuaneVelProjectEvents.AddProjectNodeValid
        Return True
    End Function

    Public Function RemoveProjectNodeValid(ByVal refid As String, ByVal id As String) As Boolean Implements IQuaneVelProjectEvents.RemoveProjectNodeValid
        Return True
    End Function

    Public Function DisconnectNodeValid(ByVal id As String) As Boolean Implements IQuaneVelProjectEvents.DisconnectNodeValid
        Return True
    End Function

    Public Sub OnSelectProjectNode(ByVal node As IQuaneVelProjectNode) Implements IQuaneVelKernelEvents.OnSelectProjectNode
        If m_Tree.SelectedNode Is Nothing OrElse node Is Nothing OrElse m_Tree.SelectedNode.Name <> node.id Then SelectNode(node)
    End Sub

    Public Sub OnSelectCatalogueNode(ByVal node As IQuaneVelCatalogueNode) Implements IQuaneVelKernelEvents.OnSelectCatalogueNode
    End Sub

    Public Sub OnSelectClipboardNode(ByVal node As IQuaneVelProjectNode) Implements IQuaneVelKernelEvents.OnSelectClipboardNode
    End Sub
End Class

''' <summary>The device catalogue: the kernel's visible entries; selecting one selects it in the
''' kernel. It is read again after a catalogue scan.</summary>
Public Class CatalogueView
    Inherits ViewBase
    Implements IQuaneVelActionEvents

    Private ReadOnly m_List As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False, .MultiSelect = False}

    Public Sub New()
        m_List.Columns.Add("Gerät", 160)
        m_List.Columns.Add("Hersteller", 80)
        m_List.Columns.Add("Gruppe", 90)
        Controls.Add(m_List)
        AddHandler m_List.SelectedIndexChanged, AddressOf List_SelectedIndexChanged
    End Sub

    Protected Overrides Sub Start()
        CType(Kernel, IQuaneVelAction).AddEventSink(Me)
        AddHandler CType(Kernel, PWBO.Kernel).CatalogueSaved, AddressOf CatalogueSaved
        Fill()
    End Sub

    Protected Overrides Sub [Stop]()
        If Addin IsNot Nothing AndAlso Addin.UiKernel IsNot Nothing Then
            CType(Kernel, IQuaneVelAction).RemoveEventSink(Me)
            RemoveHandler CType(Kernel, PWBO.Kernel).CatalogueSaved, AddressOf CatalogueSaved
        End If
    End Sub

    Private Sub CatalogueSaved(ByVal sender As Object, ByVal e As EventArgs)
        Fill()
    End Sub

    Friend Sub Fill()
        m_List.Items.Clear()
        Dim catalogue As IQuaneVelCatalogueNodeCollection = Kernel.Catalogue
        For i As Integer = 1 To catalogue.Count
            Dim node As IQuaneVelCatalogueNode = catalogue.Item(i)
            If node.Visible AndAlso Not node.PrivateNode Then
                Dim item As ListViewItem = m_List.Items.Add(node.Name)
                item.SubItems.Add(node.Vendor)
                item.SubItems.Add(node.Group)
                item.Tag = node
            End If
        Next
    End Sub

    Private Sub List_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim node As IQuaneVelCatalogueNode = Nothing
        If m_List.SelectedItems.Count > 0 Then node = CType(m_List.SelectedItems(0).Tag, IQuaneVelCatalogueNode)
        CType(Kernel, PWBO.Kernel).SelectCatalogueNode(node)
    End Sub

    Public Sub OnScanDeviceCatalgue(ByVal success As Boolean) Implements IQuaneVelActionEvents.OnScanDeviceCatalgue
        Fill()
    End Sub

    Public Function ScanDeviceCatalogueValid() As Boolean Implements IQuaneVelActionEvents.ScanDeviceCatalogueValid
        Return True
    End Function

    Public Sub OnChangeState(ByVal id As String, ByVal state As Boolean) Implements IQuaneVelActionEvents.OnChangeState
    End Sub

    Public Sub OnNewProject(ByVal success As Boolean) Implements IQuaneVelActionEvents.OnNewProject
    End Sub

    Public Sub OnOpenProject(ByVal success As Boolean) Implements IQuaneVelActionEvents.OnOpenProject
    End Sub

    Public Sub OnSaveProject() Implements IQuaneVelActionEvents.OnSaveProject
    End Sub
End Class

''' <summary>The plant view: the kernel's plant nodes, read again when they change. Selecting a
''' node selects it in the kernel; a right click asks the frame for the plant menu.</summary>
Public Class PlantView
    Inherits ViewBase

    Private ReadOnly m_Tree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
    Private ReadOnly m_Timer As New Timer With {.Interval = 500}
    Private ReadOnly m_Images As New ImageList
    Private m_Shown As String = Nothing

    Public Sub New()
        m_Tree.ImageList = m_Images
        Controls.Add(m_Tree)
        AddHandler m_Tree.AfterSelect, AddressOf Tree_AfterSelect
        AddHandler m_Tree.MouseUp, AddressOf Tree_MouseUp
        AddHandler m_Timer.Tick, AddressOf Timer_Tick
    End Sub

    Private ReadOnly Property Plant() As IQuaneVelPlant
        Get
            Return CType(Kernel, IQuaneVelKernel3).Plant
        End Get
    End Property

    Protected Overrides Sub Start()
        ControlEvents.Caption = "Anlage"
        Timer_Tick(Nothing, EventArgs.Empty)
        m_Timer.Start()
    End Sub

    Protected Overrides Sub [Stop]()
        m_Timer.Stop()
    End Sub

    ' The tree is filled again when a caption, an icon, a connection or the structure changed.
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim text As New System.Text.StringBuilder
        Describe(Plant.Collection, text)
        If text.ToString() = m_Shown Then Return
        m_Shown = text.ToString()
        m_Tree.BeginUpdate()
        m_Tree.Nodes.Clear()
        m_Images.Images.Clear()
        ' Nodes without an icon of their own show the first image: an empty one.
        m_Images.Images.Add(New Bitmap(16, 16))
        AddTree(Plant.Collection, m_Tree.Nodes)
        m_Tree.ExpandAll()
        m_Tree.EndUpdate()
    End Sub

    Private Shared Sub Describe(ByVal list As IQuaneVelPlantNodeCollection, ByVal text As System.Text.StringBuilder)
        For i As Integer = 1 To list.Count
            Dim node As IQuaneVelPlantNode3 = list.Item(i)
            text.Append("(").Append(NodeText(node)).Append(node.Icon IsNot Nothing)
            Describe(node.Children, text)
            text.Append(")")
        Next
    End Sub

    Private Sub AddTree(ByVal list As IQuaneVelPlantNodeCollection, ByVal items As TreeNodeCollection)
        For i As Integer = 1 To list.Count
            Dim node As IQuaneVelPlantNode3 = list.Item(i)
            Dim item As TreeNode = items.Add(NodeText(node))
            item.Tag = node
            If node.Icon IsNot Nothing Then
                m_Images.Images.Add(node.Icon)
                item.ImageIndex = m_Images.Images.Count - 1
                item.SelectedImageIndex = item.ImageIndex
            End If
            AddTree(node.Children, item.Nodes)
        Next
    End Sub

    Private Shared Function NodeText(ByVal node As IQuaneVelPlantNode3) As String
        If node.ProjectNode IsNot Nothing AndAlso node.ProjectNode.OnlineState = QuaneVelEnumNodeOnlineState.Connected Then Return node.Caption & " [online]"
        Return node.Caption
    End Function

    Private Sub Tree_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        CType(Kernel, IQuaneVelKernel3).SelectedPlantNode = CType(e.Node.Tag, IQuaneVelPlantNode3)
    End Sub

    Private Sub Tree_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim item As TreeNode = m_Tree.GetNodeAt(e.Location)
        If item IsNot Nothing AndAlso e.Button = MouseButtons.Right Then
            m_Tree.SelectedNode = item
            CType(Addin.UiKernel, IQuaneVelUIKernelAction).ShowPlantMenu(CType(item.Tag, IQuaneVelPlantNode3))
        End If
    End Sub
End Class

''' <summary>What the add-in is.</summary>
Public Class InfoView
    Inherits ViewBase

    Protected Overrides Sub Start()
        ControlEvents.Caption = "Ansichten - Info"
        Size = New Size(320, 120)
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(8),
            .Text = Addin.Name & " " & Addin.version & vbCrLf & Addin.Description & vbCrLf & Addin.Company})
    End Sub
End Class

''' <summary>The add-in's one option: show the tag of each node in the project tree.</summary>
Public Class OptionsView
    Inherits ViewBase

    Private ReadOnly m_ShowTag As New CheckBox With {.Text = "Tag im Projektbaum anzeigen", .AutoSize = True, .Location = New Point(12, 12)}

    Protected Overrides Sub Start()
        ControlEvents.Caption = "Ansichten - Optionen"
        Size = New Size(320, 80)
        m_ShowTag.Checked = ProjectView.ShowTag
        AddHandler m_ShowTag.CheckedChanged, AddressOf ShowTag_CheckedChanged
        Controls.Add(m_ShowTag)
    End Sub

    Private Sub ShowTag_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ProjectView.ShowTag = m_ShowTag.Checked
        For Each view As ProjectView In ProjectView.Open.ToArray()
            view.Fill()
        Next
    End Sub
End Class
