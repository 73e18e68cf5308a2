' Stand-in for an add-in of the frame (loaded by reflection from the registry, HKLM
' Software\QuaneVel\PWADDIN\<section>): it supplies the views of the project window (a tree of
' the kernel's project nodes) and of the device catalogue window (a list of the catalogue), an
' info and an options window, a plant view, and entries in the Extras menu and on its own toolbar.

Public Class AddinKernel
    Implements IQuaneVelAddinKernel, IQuaneVelControlInformation, IQuaneVelInfomation

    Friend Shared Current As AddinKernel
    Friend UiKernel As IQuaneVelUIKernel
    Private m_Language As Integer
    Private m_Calls As InterfaceCalls

    Friend ReadOnly Property Kernel() As IQuaneVelKernel
        Get
            Return UiKernel.QuaneVelKernel()
        End Get
    End Property

    Public Function Initialise(ByVal uikernel As IQuaneVelUIKernel) As Boolean Implements IQuaneVelAddinKernel.Initialise
        Me.UiKernel = uikernel
        Current = Me
        Return True
    End Function

    Public Function Unload() As Boolean Implements IQuaneVelAddinKernel.Unload
        If Current Is Me Then Current = Nothing
        Return True
    End Function

    Public ReadOnly Property AddinTyp() As QuaneVelEnumAddinTyp Implements IQuaneVelAddinKernel.Typ
        Get
            Return QuaneVelEnumAddinTyp.QuaneVelEnumAddinTypUserInterface
        End Get
    End Property

    Public Property Language() As Integer Implements IQuaneVelAddinKernel.Language
        Get
            Return m_Language
        End Get
        Set(ByVal value As Integer)
            m_Language = value
        End Set
    End Property

    ''' <summary>Entries in the Extras menu (the first two set off by a separator), in a device's
    ''' print menu (type 12, as the frame asks for it) and one button on the add-in's own toolbar,
    ''' each for the info window.</summary>
    Public Function GetMenu(ByVal typ As QuaneVelEnumMenuTyp, ByVal node As IQuaneVelProjectNode) As IQuaneVelMenu Implements IQuaneVelAddinKernel.GetMenu
        Select Case typ
            Case QuaneVelEnumMenuTyp.pwmmExtras
                Dim items As New List(Of IQuaneVelMenuItem) From {
                    New AddinMenuItem("{A7C1D2E3-0001-4F00-9A00-000000000001}", "Ansichten-Info...", QuaneVelEnumUserinterfaceType.UT_INFO),
                    New AddinMenuItem("{A7C1D2E3-0005-4F00-9A00-000000000005}", "-", QuaneVelEnumUserinterfaceType.UT_INFO),
                    New AddinMenuItem("{A7C1D2E3-0004-4F00-9A00-000000000004}", "Anlage", QuaneVelEnumUserinterfaceType.CTRL_Window, "PLANT")}
                items.AddRange(InterfaceCalls.MenuItems())
                Return New Menu(items.ToArray())
            Case CType(12, QuaneVelEnumMenuTyp)
                Return New Menu(New AddinMenuItem("{A7C1D2E3-0006-4F00-9A00-000000000006}", "Ansichten-Info...", QuaneVelEnumUserinterfaceType.UT_INFO))
            Case QuaneVelEnumMenuTyp.MNU_Toolbar
                Return New Menu(New AddinMenuItem("{A7C1D2E3-0001-4F00-9A00-000000000001}", "Ansichten-Info...", QuaneVelEnumUserinterfaceType.UT_INFO))
            Case QuaneVelEnumMenuTyp.QuaneVelAddin
                Return New Menu(New AddinMenuItem("{A7C1D2E3-0002-4F00-9A00-000000000002}", "Ansichten", QuaneVelEnumUserinterfaceType.UT_INFO))
        End Select
        Return Nothing
    End Function

    ''' <summary>The entries of the "Schnittstelle" submenu, which have no view of their own.</summary>
    Public Function StartApplication(ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal uitypinfo As String) As String Implements IQuaneVelAddinKernel.StartApplication
        If m_Calls Is Nothing Then m_Calls = New InterfaceCalls(Me)
        m_Calls.Run(uitypinfo)
        Return ""
    End Function

    Public Function GetUserInterfaceProgId(ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String Implements IQuaneVelControlInformation.GetUserInterfaceProgId
        Select Case typ
            Case QuaneVelEnumUserinterfaceType.PWProject : Return "PWAddin.ProjectView"
            Case QuaneVelEnumUserinterfaceType.QuaneVelEnumUserinterfaceTypeCatalogue : Return "PWAddin.CatalogueView"
            Case QuaneVelEnumUserinterfaceType.UT_INFO : Return "PWAddin.InfoView"
            Case QuaneVelEnumUserinterfaceType.UT_OPTIONS : Return "PWAddin.OptionsView"
            Case QuaneVelEnumUserinterfaceType.CTRL_Window : If typinfo = "PLANT" Then Return "PWAddin.PlantView"
        End Select
        Return ""
    End Function

    Public ReadOnly Property id() As String Implements IQuaneVelDescriptor.id
        Get
            Return "{A7C1D2E3-0000-4F00-9A00-000000000000}"
        End Get
    End Property

    Public ReadOnly Property typ() As QuaneVelEnumObjectTyp Implements IQuaneVelDescriptor.typ
        Get
            Return QuaneVelEnumObjectTyp.QuaneVelEnumObjectTypAddin
        End Get
    End Property

    Public ReadOnly Property version() As String Implements IQuaneVelDescriptor.version
        Get
            Return GetType(AddinKernel).Assembly.GetName().Version.ToString()
        End Get
    End Property

    Public ReadOnly Property Company() As String Implements IQuaneVelInfomation.Company
        Get
            Return "QuaneVel"
        End Get
    End Property

    Public ReadOnly Property CompanyIcon() As Icon Implements IQuaneVelInfomation.CompanyIcon
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements IQuaneVelInfomation.Description
        Get
            Return "Projektbaum und Gerätekatalog"
        End Get
    End Property

    Public ReadOnly Property Icon() As Icon Implements IQuaneVelInfomation.Icon
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements IQuaneVelInfomation.Name
        Get
            Return "Ansichten"
        End Get
    End Property
End Class

Public Class Menu
    Implements IQuaneVelMenu
    Private ReadOnly m_Items As IQuaneVelMenuItem()
    Friend Sub New(ByVal ParamArray items As IQuaneVelMenuItem())
        m_Items = items
    End Sub
    Public ReadOnly Property Count() As Integer Implements IQuaneVelMenu.Count
        Get
            Return m_Items.Length
        End Get
    End Property
    Public Function Item(ByVal index As Object) As IQuaneVelMenuItem Implements IQuaneVelMenu.Item
        Return m_Items(CInt(index) - 1)
    End Function
End Class

Public Class AddinMenuItem
    Implements IQuaneVelMenuItem

    Private ReadOnly m_Id As String
    Private ReadOnly m_Caption As String
    Private ReadOnly m_UiTyp As QuaneVelEnumUserinterfaceType
    Private ReadOnly m_UiTypInfo As String
    Private ReadOnly m_Parent As IQuaneVelMenuItem

    Friend Sub New(ByVal id As String, ByVal caption As String, ByVal uityp As QuaneVelEnumUserinterfaceType, Optional ByVal uitypinfo As String = "", Optional ByVal parent As IQuaneVelMenuItem = Nothing)
        m_Id = id
        m_Caption = caption
        m_UiTyp = uityp
        m_UiTypInfo = uitypinfo
        m_Parent = parent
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

    Public ReadOnly Property Icon() As Icon Implements IQuaneVelMenuItem.Icon
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Parent() As IQuaneVelMenuItem Implements IQuaneVelMenuItem.Parent
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property UiTyp() As QuaneVelEnumUserinterfaceType Implements IQuaneVelMenuItem.UiTyp
        Get
            Return m_UiTyp
        End Get
    End Property

    Public ReadOnly Property UiTypInfo() As String Implements IQuaneVelMenuItem.UiTypInfo
        Get
            Return m_UiTypInfo
        End Get
    End Property
End Class
