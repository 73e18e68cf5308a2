' Part of the stand-in for the business kernel "PWBO": the device catalogue, read from the file
' Catalogue.xml that the catalogue scanner writes (one ships beside the program).

Public Class Protocol
    Implements IQuaneVelProtocol

    Private ReadOnly m_Id As String
    Private ReadOnly m_Name As String

    Friend Sub New(ByVal id As String, ByVal name As String)
        m_Id = id
        m_Name = name
    End Sub

    Public ReadOnly Property Id() As String Implements IQuaneVelProtocol.Id
        Get
            Return m_Id
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements IQuaneVelProtocol.Name
        Get
            Return m_Name
        End Get
    End Property
End Class

''' <summary>A read-only list with 1-based Item, as the frame reads the kernel's lists.</summary>
Public Class ItemList(Of T)
    Implements IQuaneVelProtocolCollection, IQuaneVelCatalogueNodeCollection, IQuaneVelProjectNodeCollection, IQuaneVelPlantNodeCollection, IQuaneVelMenu

    Friend ReadOnly Items As New List(Of T)

    Friend Sub New()
    End Sub

    Friend Sub New(ByVal source As IEnumerable(Of T))
        Items.AddRange(source)
    End Sub

    Public ReadOnly Property Count() As Integer Implements IQuaneVelProtocolCollection.Count, IQuaneVelCatalogueNodeCollection.Count, IQuaneVelProjectNodeCollection.Count, IQuaneVelPlantNodeCollection.Count, IQuaneVelMenu.Count
        Get
            Return Items.Count
        End Get
    End Property

    Public Function Item(ByVal index As Object) As Object
        Dim pos As Integer = CInt(index) - 1
        If pos < 0 OrElse pos >= Items.Count Then Return Nothing
        Return Items(pos)
    End Function

    Private Function ProtocolItem(ByVal index As Object) As IQuaneVelProtocol Implements IQuaneVelProtocolCollection.Item
        Return CType(Item(index), IQuaneVelProtocol)
    End Function

    Private Function CatalogueItem(ByVal index As Object) As IQuaneVelCatalogueNode Implements IQuaneVelCatalogueNodeCollection.Item
        Return CType(Item(index), IQuaneVelCatalogueNode)
    End Function

    Private Function ProjectNodeItem(ByVal index As Object) As IQuaneVelProjectNode Implements IQuaneVelProjectNodeCollection.Item
        Return CType(Item(index), IQuaneVelProjectNode)
    End Function

    Private Function PlantNodeItem(ByVal index As Object) As IQuaneVelPlantNode3 Implements IQuaneVelPlantNodeCollection.Item
        Return CType(Item(index), IQuaneVelPlantNode3)
    End Function

    Private Function MenuItem(ByVal index As Object) As IQuaneVelMenuItem Implements IQuaneVelMenu.Item
        Return CType(Item(index), IQuaneVelMenuItem)
    End Function
End Class

Public Class CatalogueNode
    Implements IQuaneVelCatalogueNode, IQuaneVelControlInformation

    Private ReadOnly m_Id As String
    Private ReadOnly m_Name As String
    Private ReadOnly m_Vendor As String
    Private ReadOnly m_Group As String
    Private ReadOnly m_Description As String
    Private ReadOnly m_Private As Boolean
    Private m_Visible As Boolean
    Private ReadOnly m_UseCases As New List(Of QuaneVelEnumDeviceUseCase)
    Private ReadOnly m_Supported As New ItemList(Of IQuaneVelProtocol)
    Private ReadOnly m_Required As New ItemList(Of IQuaneVelProtocol)

    Friend Sub New(ByVal e As XmlElement)
        m_Id = e.GetAttribute("id")
        m_Name = e.GetAttribute("name")
        m_Vendor = e.GetAttribute("vendor")
        m_Group = e.GetAttribute("group")
        m_Description = e.GetAttribute("description")
        m_Private = (e.GetAttribute("private") = "1")
        m_Visible = (e.GetAttribute("visible") <> "0")
        For Each uc As String In e.GetAttribute("usecases").Split(","c)
            If uc.Trim() <> "" Then m_UseCases.Add(CType(CInt(uc), QuaneVelEnumDeviceUseCase))
        Next
        For Each p As XmlElement In e.SelectNodes("Supports")
            m_Supported.Items.Add(New Protocol(p.GetAttribute("id"), p.GetAttribute("name")))
        Next
        For Each p As XmlElement In e.SelectNodes("Requires")
            m_Required.Items.Add(New Protocol(p.GetAttribute("id"), p.GetAttribute("name")))
        Next
    End Sub

    Friend Sub Save(ByVal e As XmlElement)
        e.SetAttribute("visible", If(m_Visible, "1", "0"))
    End Sub

    Public ReadOnly Property id() As String Implements IQuaneVelDescriptor.id
        Get
            Return m_Id
        End Get
    End Property

    Public ReadOnly Property typ() As QuaneVelEnumObjectTyp Implements IQuaneVelDescriptor.typ
        Get
            Return QuaneVelEnumObjectTyp.PWObjekt
        End Get
    End Property

    Public ReadOnly Property version() As String Implements IQuaneVelDescriptor.version
        Get
            Return "1.0"
        End Get
    End Property

    Public Function UseCaseSupported(ByVal usecase As QuaneVelEnumDeviceUseCase) As Boolean Implements IQuaneVelCatalogueNode.UseCaseSupported
        Return m_UseCases.Contains(usecase)
    End Function

    Public ReadOnly Property SupportedProtocols() As IQuaneVelProtocolCollection Implements IQuaneVelCatalogueNode.SupportedProtocols
        Get
            Return m_Supported
        End Get
    End Property

    Public ReadOnly Property RequiredProtocols() As IQuaneVelProtocolCollection Implements IQuaneVelCatalogueNode.RequiredProtocols
        Get
            Return m_Required
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements IQuaneVelCatalogueNode.Name
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property Vendor() As String Implements IQuaneVelCatalogueNode.Vendor
        Get
            Return m_Vendor
        End Get
    End Property

    Public ReadOnly Property Icon() As System.Drawing.Icon Implements IQuaneVelCatalogueNode.Icon
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property PrivateNode() As Boolean Implements IQuaneVelCatalogueNode.PrivateNode
        Get
            Return m_Private
        End Get
    End Property

    Public Property Visible() As Boolean Implements IQuaneVelCatalogueNode.Visible
        Get
            Return m_Visible
        End Get
        Set(ByVal value As Boolean)
            m_Visible = value
        End Set
    End Property

    Public ReadOnly Property Group() As String Implements IQuaneVelCatalogueNode.Group
        Get
            Return m_Group
        End Get
    End Property

    ''' <summary>The entry's information window.</summary>
    Public Function GetUserInterfaceProgId(ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String Implements IQuaneVelControlInformation.GetUserInterfaceProgId
        If typ = QuaneVelEnumUserinterfaceType.QuaneVelEnumUserinterfaceTypeCatalogueInfo Then Return "PWBO.CatalogueInfoView"
        Return ""
    End Function

    Public ReadOnly Property Description() As String Implements IQuaneVelCatalogueNode.Description
        Get
            Return m_Description
        End Get
    End Property
End Class

''' <summary>The catalogue file: read at start and after a scan, saved with the visibility set.</summary>
Friend Class CatalogueFile
    ' The file the catalogue scanner writes.
    Friend Shared Function FileName() As String
        Return PWDO_FDT12_CatalogScanner.clsCreateCatalogueHelper.CatalogueFile
    End Function

    Friend Shared Function Load() As ItemList(Of IQuaneVelCatalogueNode)
        Dim list As New ItemList(Of IQuaneVelCatalogueNode)
        Dim doc As New XmlDocument
        If IO.File.Exists(FileName()) Then doc.Load(FileName()) Else Return list
        For Each e As XmlElement In doc.SelectNodes("/Catalogue/Device")
            list.Items.Add(New CatalogueNode(e))
        Next
        Return list
    End Function

    Friend Shared Sub Save(ByVal list As ItemList(Of IQuaneVelCatalogueNode))
        Dim doc As New XmlDocument
        doc.Load(FileName())
        For Each e As XmlElement In doc.SelectNodes("/Catalogue/Device")
            For Each node As IQuaneVelCatalogueNode In list.Items
                If node.id = e.GetAttribute("id") Then CType(node, CatalogueNode).Save(e)
            Next
        Next
        doc.Save(FileName())
    End Sub
End Class
