' Part of the stand-in for the business kernel "PWBO": the project and its nodes. There are no
' devices: connecting, reading and writing change the node's state and report success.

Public Class ProjectNode
    Implements IQuaneVelProjectNode, IQuaneVelProjectNode3, IQuaneVelProjectNodeInt, IQuaneVelProjectNodeDiagnosis2, IQuaneVelControlInformation

    Private ReadOnly m_Id As String
    Friend Catalogue As IQuaneVelCatalogueNode
    Friend Tag As String
    Friend NodeComment As String = ""
    Friend NodeAddress As String = ""
    Friend State As QuaneVelEnumNodeOnlineState = QuaneVelEnumNodeOnlineState.NotConnected
    Friend Parent As ProjectNode
    Friend ReadOnly Children As New ItemList(Of IQuaneVelProjectNode)
    Friend Created As Date = Now
    Friend Changed As Date = Now
    Private ReadOnly m_Sinks As New List(Of IQuaneVelProjectNodeEvents)

    Friend Sub New(ByVal id As String, ByVal catalogue As IQuaneVelCatalogueNode, ByVal tag As String)
        m_Id = id
        Me.Catalogue = catalogue
        Me.Tag = tag
    End Sub

    Friend Sub SetState(ByVal value As QuaneVelEnumNodeOnlineState)
        State = value
        For Each sink As IQuaneVelProjectNodeEvents In m_Sinks.ToArray()
            sink.OnOnlineState(Me, value)
        Next
    End Sub

    Public ReadOnly Property id() As String Implements IQuaneVelDescriptor.id
        Get
            Return m_Id
        End Get
    End Property

    Public ReadOnly Property typ() As QuaneVelEnumObjectTyp Implements IQuaneVelDescriptor.typ
        Get
            Return QuaneVelEnumObjectTyp.QuaneVelEnumObjectTypProjectNode
        End Get
    End Property

    Public ReadOnly Property version() As String Implements IQuaneVelDescriptor.version
        Get
            Return "1.0"
        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements IQuaneVelProjectNode.Caption
        Get
            Return Catalogue.Name
        End Get
    End Property

    Public ReadOnly Property CatalogueObject() As IQuaneVelCatalogueNode Implements IQuaneVelProjectNode.CatalogueObject
        Get
            Return Catalogue
        End Get
    End Property

    Public ReadOnly Property OnlineState() As QuaneVelEnumNodeOnlineState Implements IQuaneVelProjectNode.OnlineState
        Get
            Return State
        End Get
    End Property

    ' A field device (one that needs a protocol of its parent) is a part of the plant; a
    ' communication device is a device of the project.
    Public ReadOnly Property NodeTyp() As QuaneVelEnumProjectNodeTyp Implements IQuaneVelProjectNode.Typ
        Get
            If Catalogue.RequiredProtocols.Count > 0 Then Return QuaneVelEnumProjectNodeTyp.QuaneVelEnumProjectNodeTypPlantPart
            Return QuaneVelEnumProjectNodeTyp.pwfProjectDevice
        End Get
    End Property

    Public ReadOnly Property Childs() As IQuaneVelProjectNodeCollection Implements IQuaneVelProjectNode.Childs
        Get
            Return Children
        End Get
    End Property

    Public ReadOnly Property Parents() As IQuaneVelProjectNodeCollection Implements IQuaneVelProjectNode.Parents
        Get
            Dim list As New ItemList(Of IQuaneVelProjectNode)
            If Parent IsNot Nothing Then list.Items.Add(Parent)
            Return list
        End Get
    End Property

    ''' <summary>The device menu offers the device's parameter window; the print menu (type 12,
    ''' as the frame asks for it) its parameter print.</summary>
    Public Function GetMenu(ByVal typ As QuaneVelEnumMenuTyp) As IQuaneVelMenu Implements IQuaneVelProjectNode.GetMenu
        Dim menu As New ItemList(Of IQuaneVelMenuItem)
        If typ = QuaneVelEnumMenuTyp.QuaneVelEnumMenuTypDevice Then
            menu.Items.Add(New MenuItem(m_Id & "/parameter", "Parameter", QuaneVelEnumUserinterfaceType.cintUIT_EditWindow))
        ElseIf typ = 12 Then
            menu.Items.Add(New MenuItem(m_Id & "/print", "Parameter", QuaneVelEnumUserinterfaceType.cintUIT_DevicePrintModeless))
        Else
            Return Nothing
        End If
        Return menu
    End Function

    ''' <summary>The parameter and properties windows of a node are shown by DeviceView.</summary>
    Public Function GetUserInterfaceProgId(ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String Implements IQuaneVelControlInformation.GetUserInterfaceProgId
        If typ = QuaneVelEnumUserinterfaceType.cintUIT_EditWindow OrElse typ = QuaneVelEnumUserinterfaceType.QuaneVelEnumUserinterfaceTypeProperty Then Return "PWBO.DeviceView"
        Return ""
    End Function

    Public Function AddEventSink(ByVal sink As IQuaneVelProjectNodeEvents) As Boolean Implements IQuaneVelProjectNode.AddEventSink
        If m_Sinks.Contains(sink) Then Return False
        m_Sinks.Add(sink)
        Return True
    End Function

    Public Function RemoveEventSink(ByVal sink As IQuaneVelProjectNodeEvents) As Boolean Implements IQuaneVelProjectNode.RemoveEventSink
        Return m_Sinks.Remove(sink)
    End Function

    Public ReadOnly Property Tagname() As String Implements IQuaneVelProjectNode.Tagname
        Get
            Return Tag
        End Get
    End Property

    Public ReadOnly Property Visible() As Boolean Implements IQuaneVelProjectNode.Visible
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CreationDate() As Date Implements IQuaneVelProjectNode.CreationDate
        Get
            Return Created
        End Get
    End Property

    Public ReadOnly Property ChangeDate() As Date Implements IQuaneVelProjectNode.ChangeDate
        Get
            Return Changed
        End Get
    End Property

    Public ReadOnly Property Comment() As String Implements IQuaneVelProjectNode.Comment
        Get
            Return NodeComment
        End Get
    End Property

    ''' <summary>The print document of the node's data, as a device tool writes its parameters
    ''' (FDT/Device/ParameterGroup/Parameter) for DTMSTYLE.XSL.</summary>
    Public Function GetPrintStream(ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String Implements IQuaneVelProjectNode.GetPrintStream
        Dim stateText As String = If(State = QuaneVelEnumNodeOnlineState.Connected, "verbunden", "nicht verbunden")
        Return <FDT>
                   <DTMStyleForCompleteDocument/>
                   <Device name=<%= Catalogue.Name %> tag=<%= Tag %> manufacturer=<%= Catalogue.Vendor %> version=<%= Catalogue.version %>>
                       <ParameterGroup name="Identifikation">
                           <Parameter name="Tag" value=<%= Tag %> unit="" status=<%= stateText %> lower="" upper="" description="Kennzeichen der Messstelle"/>
                           <Parameter name="Adresse" value=<%= NodeAddress %> unit="" status=<%= stateText %> lower="" upper="" description="Busadresse"/>
                           <Parameter name="Kommentar" value=<%= NodeComment %> unit="" status=<%= stateText %> lower="" upper="" description="Freier Text"/>
                       </ParameterGroup>
                   </Device>
               </FDT>.ToString()
    End Function

    Public ReadOnly Property Loaded() As Boolean Implements IQuaneVelProjectNode.Loaded
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Address() As String Implements IQuaneVelProjectNode3.Address
        Get
            Return NodeAddress
        End Get
    End Property

    ''' <summary>Without a device tool no application can be started.</summary>
    Public Function StartApplication(ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String Implements IQuaneVelProjectNodeInt.StartApplication
        Return ""
    End Function

    Public ReadOnly Property DiagnosisSource() As QuaneVelEnumProjectNodeDiagnosisSource Implements IQuaneVelProjectNodeDiagnosis2.DiagnosisSource
        Get
            ' A field device reports its own state.
            If NodeTyp = QuaneVelEnumProjectNodeTyp.QuaneVelEnumProjectNodeTypPlantPart Then Return QuaneVelEnumProjectNodeDiagnosisSource.QuaneVelEnumProjectNodeDiagnosisSourceDevice
            Return QuaneVelEnumProjectNodeDiagnosisSource.QuaneVelEnumProjectNodeDiagnosisSourceNone
        End Get
    End Property
End Class

Public Class ExchangeEventArgs
    Inherits EventArgs
    Implements IOnExchangeProjectNodeEventArgs

    Private ReadOnly m_RefId As String
    Private ReadOnly m_Success As QuaneVelEnumSuccess
    Private ReadOnly m_Reason As String

    Friend Sub New(ByVal refid As String, ByVal success As QuaneVelEnumSuccess, ByVal reason As String)
        m_RefId = refid
        m_Success = success
        m_Reason = reason
    End Sub

    Public ReadOnly Property RefId() As String Implements IOnExchangeProjectNodeEventArgs.RefId
        Get
            Return m_RefId
        End Get
    End Property

    Public ReadOnly Property Success() As QuaneVelEnumSuccess Implements IOnExchangeProjectNodeEventArgs.Success
        Get
            Return m_Success
        End Get
    End Property

    Public ReadOnly Property ErrorReason() As String Implements IOnExchangeProjectNodeEventArgs.ErrorReason
        Get
            Return m_Reason
        End Get
    End Property
End Class

''' <summary>
''' A project: a tree of nodes (the roots are the communication devices) that calls back every
''' registered sink when it changes. The clipboard is a project of the same kind.
''' </summary>
Public Class Project
    Implements IQuaneVelProject, IQuaneVelProject3, IQuaneVelProject4, IQuaneVelProjectInt

    Private ReadOnly m_Kernel As Kernel
    Friend FileName As String = ""
    Friend ReadOnly Roots As New ItemList(Of IQuaneVelProjectNode)
    Friend IsChanged As Boolean
    Private ReadOnly m_Sinks As New List(Of IQuaneVelProjectEvents)
    Private ReadOnly m_Sinks3 As New List(Of IQuaneVelProjectEvents3)

    Public Event OnExchangeProjectNode As OnExchangeProjectNodeEventHandler Implements IQuaneVelProject.OnExchangeProjectNode

    Friend Sub New(ByVal kernel As Kernel)
        m_Kernel = kernel
    End Sub

    Public ReadOnly Property Name() As String Implements IQuaneVelProject.Name
        Get
            Return FileName
        End Get
    End Property

    Public ReadOnly Property Collection() As IQuaneVelProjectNodeCollection Implements IQuaneVelProject.Collection
        Get
            Return New ItemList(Of IQuaneVelProjectNode)(AllNodes())
        End Get
    End Property

    ''' <summary>Every node, parents before their children.</summary>
    Friend Function AllNodes() As List(Of IQuaneVelProjectNode)
        Dim list As New List(Of IQuaneVelProjectNode)
        Dim stack As New Stack(Of IQuaneVelProjectNode)
        For i As Integer = Roots.Items.Count - 1 To 0 Step -1
            stack.Push(Roots.Items(i))
        Next
        Do While stack.Count > 0
            Dim node As ProjectNode = CType(stack.Pop(), ProjectNode)
            list.Add(node)
            For i As Integer = node.Children.Items.Count - 1 To 0 Step -1
                stack.Push(node.Children.Items(i))
            Next
        Loop
        Return list
    End Function

    Public Function GetProjectNode(ByVal id As String) As IQuaneVelProjectNode Implements IQuaneVelProject.GetProjectNode
        For Each node As IQuaneVelProjectNode In AllNodes()
            If node.id = id Then Return node
        Next
        Return Nothing
    End Function

    Private Function Node(ByVal id As String) As ProjectNode
        Return CType(GetProjectNode(id), ProjectNode)
    End Function

    Public Function AddEventSink(ByVal sink As IQuaneVelProjectEvents) As Boolean Implements IQuaneVelProject.AddEventSink
        If m_Sinks.Contains(sink) Then Return False
        m_Sinks.Add(sink)
        Return True
    End Function

    Public Function RemoveEventSink(ByVal sink As IQuaneVelProjectEvents) As Boolean Implements IQuaneVelProject.RemoveEventSink
        Return m_Sinks.Remove(sink)
    End Function

    Public Function AddEventSink3(ByVal sink As IQuaneVelProjectEvents3) As Boolean Implements IQuaneVelProject3.AddEventSink3
        If m_Sinks3.Contains(sink) Then Return False
        m_Sinks3.Add(sink)
        Return True
    End Function

    Public Function RemoveEventSink3(ByVal sink As IQuaneVelProjectEvents3) As Boolean Implements IQuaneVelProject3.RemoveEventSink3
        Return m_Sinks3.Remove(sink)
    End Function

    Private Function Sinks() As IQuaneVelProjectEvents()
        Return m_Sinks.ToArray()
    End Function

    Private Function Sinks3() As IQuaneVelProjectEvents3()
        Return m_Sinks3.ToArray()
    End Function

    Friend Sub SetChanged(ByVal value As Boolean)
        IsChanged = value
        For Each sink As IQuaneVelProjectEvents In Sinks()
            sink.OnChanged(value)
        Next
        For Each sink As IQuaneVelProjectEvents3 In Sinks3()
            sink.OnChanged(value)
        Next
    End Sub

    Friend Sub SetName(ByVal name As String)
        FileName = name
        For Each sink As IQuaneVelProjectEvents In Sinks()
            sink.OnProjectNameChanged(name)
        Next
        For Each sink As IQuaneVelProjectEvents3 In Sinks3()
            sink.OnProjectNameChanged(name)
        Next
    End Sub

    Public Sub TriggerProjectChange() Implements IQuaneVelProject3.TriggerProjectChange
        SetChanged(True)
    End Sub

    ''' <summary>
    ''' A new device from the catalogue (catalogueid) or a copy of a clipboard node
    ''' (sourcenodeid, with its children) under parentid ("" = at the top). The parent must
    ''' support a protocol that the device requires; at the top only devices that require none.
    ''' Every sink may refuse.
    ''' </summary>
    Public Function AddProjectNode(ByVal parentid As String, ByVal sourcenodeid As String, ByVal catalogueid As String, ByVal refid As String) As Boolean Implements IQuaneVelProject.AddProjectNode
        Dim source As ProjectNode = Nothing
        If sourcenodeid <> "" Then
            source = CType(m_Kernel.ClipboardProject.GetProjectNode(sourcenodeid), ProjectNode)
            If source Is Nothing Then Return False
            catalogueid = source.Catalogue.id
        End If
        Dim cat As IQuaneVelCatalogueNode = m_Kernel.FindCatalogueNode(catalogueid)
        Dim parent As ProjectNode = Nothing
        If parentid <> "" Then parent = Node(parentid)
        Dim ok As Boolean = cat IsNot Nothing AndAlso (parentid = "" OrElse parent IsNot Nothing) AndAlso Kernel.Fits(cat, If(parent Is Nothing, Nothing, parent.Catalogue))
        If ok Then
            For Each sink As IQuaneVelProjectEvents In Sinks()
                If Not sink.AddProjectNodeValid(refid, parentid, catalogueid) Then ok = False
            Next
            For Each sink As IQuaneVelProjectEvents3 In Sinks3()
                If Not sink.AddProjectNodeValid(refid, parentid, catalogueid) Then ok = False
            Next
        End If
        If Not ok Then
            For Each sink As IQuaneVelProjectEvents3 In Sinks3()
                sink.OnAddProjectNode(refid, "", False)
            Next
            Return False
        End If
        Dim added As ProjectNode = If(source Is Nothing, NewNode(cat), CopyOf(source))
        Attach(added, parent)
        Announce(added, refid)
        SetChanged(True)
        Return True
    End Function

    Friend Function NewNode(ByVal cat As IQuaneVelCatalogueNode) As ProjectNode
        Dim count As Integer = AllNodes().Count + 1
        Dim tag As String
        Do
            tag = cat.Name.Split(" "c)(0).ToUpper() & "_" & count
            count += 1
        Loop While TagExists(tag)
        Return New ProjectNode(Guid.NewGuid().ToString("B").ToUpper(), cat, tag)
    End Function

    Private Function TagExists(ByVal tag As String) As Boolean
        For Each n As IQuaneVelProjectNode In AllNodes()
            If n.Tagname = tag Then Return True
        Next
        Return False
    End Function

    Private Function CopyOf(ByVal source As ProjectNode) As ProjectNode
        Dim copy As ProjectNode = NewNode(source.Catalogue)
        copy.NodeComment = source.NodeComment
        copy.NodeAddress = source.NodeAddress
        For Each child As ProjectNode In source.Children.Items
            Attach(CopyOf(child), copy)
        Next
        Return copy
    End Function

    Friend Sub Attach(ByVal n As ProjectNode, ByVal parent As ProjectNode)
        n.Parent = parent
        If parent Is Nothing Then Roots.Items.Add(n) Else parent.Children.Items.Add(n)
        If Me Is m_Kernel.Project Then CType(m_Kernel.Plant, Plant).Place(n, parent)
    End Sub

    ' Tells the sinks of a new node and of each of its children.
    Private Sub Announce(ByVal n As ProjectNode, ByVal refid As String)
        For Each sink As IQuaneVelProjectEvents In Sinks()
            sink.OnAddProjectNode(refid, n.id)
        Next
        For Each sink As IQuaneVelProjectEvents3 In Sinks3()
            sink.OnAddProjectNode(refid, n.id, True)
        Next
        For Each child As ProjectNode In n.Children.Items
            Announce(child, refid)
        Next
    End Sub

    ''' <summary>Adds a copy of a node of another project (the clipboard's Copy/Cut).</summary>
    Public Function AddProjectNodeInt(ByVal node As IQuaneVelProjectNode) As Boolean Implements IQuaneVelProjectInt.AddProjectNode
        If node Is Nothing Then Return False
        Roots.Items.Clear()
        Attach(CopyOf(CType(node, ProjectNode)), Nothing)
        m_Kernel.SelectClipboardNode(Roots.Items(0))
        Return True
    End Function

    ''' <summary>Removes a node with its children; refused while it or a child is connected.</summary>
    Public Function RemoveProjectNode(ByVal id As String, ByVal refid As String) As Boolean Implements IQuaneVelProject.RemoveProjectNode
        Dim n As ProjectNode = Node(id)
        Dim ok As Boolean = n IsNot Nothing AndAlso Not IsConnected(n)
        If ok Then
            For Each sink As IQuaneVelProjectEvents In Sinks()
                If Not sink.RemoveProjectNodeValid(refid, id) Then ok = False
            Next
            For Each sink As IQuaneVelProjectEvents3 In Sinks3()
                If Not sink.RemoveProjectNodeValid(refid, id) Then ok = False
            Next
        End If
        If Not ok Then
            For Each sink As IQuaneVelProjectEvents3 In Sinks3()
                sink.OnRemoveProjectNode(refid, id, False)
            Next
            Return False
        End If
        If n.Parent Is Nothing Then Roots.Items.Remove(n) Else n.Parent.Children.Items.Remove(n)
        CType(m_Kernel.Plant, Plant).Forget(n)
        If m_Kernel.SelectedNode Is n Then m_Kernel.SelectedProjectNode = Nothing
        For Each sink As IQuaneVelProjectEvents In Sinks()
            sink.OnRemoveProjectNode(refid, id)
        Next
        For Each sink As IQuaneVelProjectEvents3 In Sinks3()
            sink.OnRemoveProjectNode(refid, id, True)
        Next
        SetChanged(True)
        Return True
    End Function

    Private Shared Function IsConnected(ByVal n As ProjectNode) As Boolean
        If n.State <> QuaneVelEnumNodeOnlineState.NotConnected Then Return True
        For Each child As ProjectNode In n.Children.Items
            If IsConnected(child) Then Return True
        Next
        Return False
    End Function

    Public Function ConnectNode(ByVal id As String, ByVal recursive As Boolean) As Boolean Implements IQuaneVelProject.ConnectNode
        Return ConnectNode(id, recursive, False)
    End Function

    ''' <summary>Connects a node ("" = every device of the project); its parents are connected
    ''' first, as a real connection needs them.</summary>
    Public Function ConnectNode(ByVal id As String, ByVal recursive As Boolean, ByVal verbose As Boolean) As Boolean Implements IQuaneVelProject4.ConnectNode
        If id = "" Then
            For Each root As IQuaneVelProjectNode In Roots.Items.ToArray()
                ConnectNode(root.id, True, verbose)
            Next
            Return True
        End If
        Dim n As ProjectNode = Node(id)
        If n Is Nothing Then Return False
        If n.Parent IsNot Nothing AndAlso n.Parent.State <> QuaneVelEnumNodeOnlineState.Connected Then ConnectNode(n.Parent.id, False, verbose)
        If n.State <> QuaneVelEnumNodeOnlineState.Connected Then
            n.SetState(QuaneVelEnumNodeOnlineState.Connected)
            For Each sink As IQuaneVelProjectEvents In Sinks()
                sink.OnConnectNode(id)
            Next
            For Each sink As IQuaneVelProjectEvents3 In Sinks3()
                sink.OnConnectNode(id, True)
            Next
        End If
        If recursive Then
            For Each child As ProjectNode In n.Children.Items
                ConnectNode(child.id, True, verbose)
            Next
        End If
        Return True
    End Function

    Public Function DisconnectNode(ByVal id As String) As Boolean Implements IQuaneVelProject.DisconnectNode
        Return DisconnectNode(id, True)
    End Function

    ''' <summary>Disconnects a node ("" = every device) and the children that hang on its connection.</summary>
    Public Function DisconnectNode(ByVal id As String, ByVal recursive As Boolean) As Boolean Implements IQuaneVelProject4.DisconnectNode
        If id = "" Then
            For Each root As IQuaneVelProjectNode In Roots.Items.ToArray()
                DisconnectNode(root.id, True)
            Next
            Return True
        End If
        Dim n As ProjectNode = Node(id)
        If n Is Nothing Then Return False
        For Each sink As IQuaneVelProjectEvents In Sinks()
            If Not sink.DisconnectNodeValid(id) Then Return False
        Next
        For Each sink As IQuaneVelProjectEvents3 In Sinks3()
            If Not sink.DisconnectNodeValid(id) Then Return False
        Next
        For Each child As ProjectNode In n.Children.Items
            If child.State <> QuaneVelEnumNodeOnlineState.NotConnected Then DisconnectNode(child.id, True)
        Next
        If n.State <> QuaneVelEnumNodeOnlineState.NotConnected Then
            n.SetState(QuaneVelEnumNodeOnlineState.NotConnected)
            For Each sink As IQuaneVelProjectEvents In Sinks()
                sink.OnDisconnectNode(id)
            Next
            For Each sink As IQuaneVelProjectEvents3 In Sinks3()
                sink.OnDisconnectNode(id, True)
            Next
        End If
        Return True
    End Function

    ''' <summary>Reads the data of the node ("" = all nodes) from the device; this connects it.</summary>
    Public Function UploadNode(ByVal id As String, ByVal all As Boolean) As Boolean Implements IQuaneVelProject.UploadNode
        For Each n As ProjectNode In Targets(id)
            ConnectNode(n.id, False)
            n.Changed = Now
            For Each sink As IQuaneVelProjectEvents In Sinks()
                sink.OnUploadNode(n.id, True)
            Next
            For Each sink As IQuaneVelProjectEvents3 In Sinks3()
                sink.OnUploadNode(n.id, True)
            Next
        Next
        SetChanged(True)
        Return True
    End Function

    ''' <summary>Writes the data of the node ("" = all nodes) to the device; this connects it.</summary>
    Public Function DownloadNode(ByVal id As String, ByVal all As Boolean) As Boolean Implements IQuaneVelProject.DownloadNode
        For Each n As ProjectNode In Targets(id)
            ConnectNode(n.id, False)
            For Each sink As IQuaneVelProjectEvents In Sinks()
                sink.OnDownloadNode(n.id, True)
            Next
            For Each sink As IQuaneVelProjectEvents3 In Sinks3()
                sink.OnDownloadNode(n.id, True)
            Next
        Next
        Return True
    End Function

    Private Function Targets(ByVal id As String) As List(Of IQuaneVelProjectNode)
        If id = "" Then Return AllNodes()
        Dim list As New List(Of IQuaneVelProjectNode)
        If Node(id) IsNot Nothing Then list.Add(Node(id))
        Return list
    End Function

    ''' <summary>Writes the node's data to a file the user picks.</summary>
    Public Function SaveProjectNode(ByVal id As String) As Boolean Implements IQuaneVelProject.SaveProjectNode
        Dim n As ProjectNode = Node(id)
        Dim ok As Boolean = False
        If n IsNot Nothing Then
            Using dlg As New System.Windows.Forms.SaveFileDialog With {.Filter = "XML (*.xml)|*.xml", .FileName = n.Tag & ".xml"}
                If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Dim doc As New XmlDocument
                    doc.AppendChild(ProjectFile.WriteNode(doc, n))
                    doc.Save(dlg.FileName)
                    ok = True
                End If
            End Using
        End If
        For Each sink As IQuaneVelProjectEvents In Sinks()
            sink.OnSaveProjectNode(id, ok)
        Next
        For Each sink As IQuaneVelProjectEvents3 In Sinks3()
            sink.OnSaveProjectNode(id, ok)
        Next
        Return ok
    End Function

    ''' <summary>Replaces the device of a node by another catalogue entry that fits the same place.</summary>
    Public Function ExchangeProjectNode(ByVal projectnodeid As String, ByVal catalogueid As String, ByVal refid As String) As Boolean Implements IQuaneVelProject.ExchangeProjectNode
        Dim n As ProjectNode = Node(projectnodeid)
        Dim cat As IQuaneVelCatalogueNode = m_Kernel.FindCatalogueNode(catalogueid)
        Dim reason As String = ""
        If n Is Nothing OrElse cat Is Nothing Then
            reason = "unknown device"
        ElseIf IsConnected(n) Then
            reason = "device is connected"
        ElseIf Not Kernel.Fits(cat, If(n.Parent Is Nothing, Nothing, n.Parent.Catalogue)) Then
            reason = "device does not fit its parent"
        End If
        If reason = "" Then
            n.Catalogue = cat
            n.Changed = Now
            SetChanged(True)
            RaiseEvent OnExchangeProjectNode(Me, New ExchangeEventArgs(refid, QuaneVelEnumSuccess.Succeeded, n.Tag))
        Else
            RaiseEvent OnExchangeProjectNode(Me, New ExchangeEventArgs(refid, CType(0, QuaneVelEnumSuccess), reason))
        End If
        Return reason = ""
    End Function

    ''' <summary>Empties the project (connections are closed) and forgets its file.</summary>
    Friend Sub Clear()
        For Each n As ProjectNode In AllNodes()
            If n.State <> QuaneVelEnumNodeOnlineState.NotConnected Then n.SetState(QuaneVelEnumNodeOnlineState.NotConnected)
        Next
        Dim ids As New List(Of String)
        For Each n As IQuaneVelProjectNode In AllNodes()
            ids.Add(n.id)
        Next
        Roots.Items.Clear()
        ids.Reverse()
        For Each id As String In ids
            For Each sink As IQuaneVelProjectEvents In Sinks()
                sink.OnRemoveProjectNode("", id)
            Next
        Next
    End Sub

    Friend Sub AnnounceAll()
        For Each n As ProjectNode In Roots.Items
            Announce(n, "")
        Next
    End Sub
End Class
