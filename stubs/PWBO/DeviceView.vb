' Part of the stand-in for the business kernel "PWBO": in the full product a device's windows
' come from its device tool; here one plain view of the node (name, tag, state) stands in for
' them. The nodes name it as the user interface of their menu entries.
Imports System.Windows.Forms

Public Class DeviceView
    Inherits UserControl
    Implements IQuaneVelControl, IQuaneVelDescriptor, IQuaneVelProjectNodeEvents

    Private ReadOnly m_Id As String = Guid.NewGuid().ToString("B").ToUpper()
    Private ReadOnly m_Text As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(8)}
    Private m_Node As IQuaneVelProjectNode
    Private m_Events As IQuaneVelControlEvents
    Private m_Language As Integer

    Public Sub New()
        Size = New Drawing.Size(360, 160)
        Controls.Add(m_Text)
    End Sub

    Public Function Initialise(ByVal events As IQuaneVelControlEvents, ByVal source As IQuaneVelDescriptor, ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal uitypinfo As String) As Boolean Implements IQuaneVelControl.Initialise
        m_Node = TryCast(source, IQuaneVelProjectNode)
        If m_Node Is Nothing Then Return False
        m_Events = events
        events.Caption = If(uityp = QuaneVelEnumUserinterfaceType.QuaneVelEnumUserinterfaceTypeProperty, "Eigenschaften", "Parameter")
        m_Node.AddEventSink(Me)
        ShowNode()
        Return True
    End Function

    Private Sub ShowNode()
        m_Text.Text = "Gerät: " & m_Node.Caption & vbCrLf &
            "Tag: " & m_Node.Tagname & vbCrLf &
            "Hersteller: " & m_Node.CatalogueObject.Vendor & vbCrLf &
            "Zustand: " & If(m_Node.OnlineState = QuaneVelEnumNodeOnlineState.Connected, "verbunden", "nicht verbunden")
    End Sub

    ''' <summary>Unloading is started here and reported to the host when done, as a device tool
    ''' does it.</summary>
    Public Function Unload() As Boolean Implements IQuaneVelControl.Unload
        If m_Node IsNot Nothing Then m_Node.RemoveEventSink(Me)
        m_Node = Nothing
        If m_Events Is Nothing Then Return True
        If IsHandleCreated Then
            BeginInvoke(New MethodInvoker(AddressOf m_Events.OnUnload))
        Else
            m_Events.OnUnload()
        End If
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

    Public Sub OnOnlineState(ByVal descriptor As IQuaneVelDescriptor, ByVal state As QuaneVelEnumNodeOnlineState) Implements IQuaneVelProjectNodeEvents.OnOnlineState
        If m_Node IsNot Nothing Then ShowNode()
    End Sub

    Public Sub OnCaption(ByVal descriptor As IQuaneVelDescriptor, ByVal caption As String) Implements IQuaneVelProjectNodeEvents.OnCaption
        If m_Node IsNot Nothing Then ShowNode()
    End Sub

    Public Sub OnVisible(ByVal descriptor As IQuaneVelDescriptor, ByVal visible As Boolean) Implements IQuaneVelProjectNodeEvents.OnVisible
    End Sub

    Public Sub OnChangeState(ByVal descriptor As IQuaneVelDescriptor, ByVal state As QuaneVelEnumNodeChangeState) Implements IQuaneVelProjectNodeEvents.OnChangeState
    End Sub

    Public Sub OnIcon(ByVal descriptor As IQuaneVelDescriptor, ByVal icon As System.Drawing.Icon) Implements IQuaneVelProjectNodeEvents.OnIcon
    End Sub
End Class

''' <summary>An entry of a node's device menu.</summary>
Public Class MenuItem
    Implements IQuaneVelMenuItem

    Private ReadOnly m_Id As String
    Private ReadOnly m_Caption As String
    Private ReadOnly m_UiTyp As QuaneVelEnumUserinterfaceType

    Friend Sub New(ByVal id As String, ByVal caption As String, ByVal uityp As QuaneVelEnumUserinterfaceType)
        m_Id = id
        m_Caption = caption
        m_UiTyp = uityp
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

    Public ReadOnly Property Caption() As String Implements IQuaneVelMenuItem.Caption
        Get
            Return m_Caption
        End Get
    End Property

    Public ReadOnly Property Checked() As Boolean Implements IQuaneVelMenuItem.Checked
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Enabled() As Boolean Implements IQuaneVelMenuItem.Enabled
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Icon() As System.Drawing.Icon Implements IQuaneVelMenuItem.Icon
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Parent() As IQuaneVelMenuItem Implements IQuaneVelMenuItem.Parent
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property UiTyp() As QuaneVelEnumUserinterfaceType Implements IQuaneVelMenuItem.UiTyp
        Get
            Return m_UiTyp
        End Get
    End Property

    Public ReadOnly Property UiTypInfo() As String Implements IQuaneVelMenuItem.UiTypInfo
        Get
            Return ""
        End Get
    End Property
End Class

''' <summary>The information window of a catalogue entry: what the device tool says of it.</summary>
Public Class CatalogueInfoView
    Inherits UserControl
    Implements IQuaneVelControl, IQuaneVelDescriptor

    Private ReadOnly m_Id As String = Guid.NewGuid().ToString("B").ToUpper()
    Private m_Language As Integer

    Public Function Initialise(ByVal events As IQuaneVelControlEvents, ByVal source As IQuaneVelDescriptor, ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal uitypinfo As String) As Boolean Implements IQuaneVelControl.Initialise
        Dim text As String = Describe(source, events)
        If text Is Nothing Then Return False
        Size = New Drawing.Size(320, 140)
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(8), .Text = text})
        Return True
    End Function

    ''' <summary>The text shown for source (Nothing: not shown), and the window's caption.</summary>
    Protected Overridable Function Describe(ByVal source As IQuaneVelDescriptor, ByVal events As IQuaneVelControlEvents) As String
        Dim node As IQuaneVelCatalogueNode = TryCast(source, IQuaneVelCatalogueNode)
        If node Is Nothing Then Return Nothing
        events.Caption = node.Name
        Dim text As String = "Gerät: " & node.Name & vbCrLf & "Hersteller: " & node.Vendor & vbCrLf & "Gruppe: " & node.Group & vbCrLf & node.Description
        For i As Integer = 1 To node.SupportedProtocols.Count
            text &= vbCrLf & "Unterstützt: " & node.SupportedProtocols.Item(i).Name
        Next
        For i As Integer = 1 To node.RequiredProtocols.Count
            text &= vbCrLf & "Benötigt: " & node.RequiredProtocols.Item(i).Name
        Next
        Return text
    End Function

    Public Function Unload() As Boolean Implements IQuaneVelControl.Unload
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
