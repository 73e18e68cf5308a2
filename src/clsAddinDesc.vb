' Reads an add-in's state, name, manufacturer and protected flag from HKLM once, in the
' constructor, and stores them with the caller's id, paths and version number. The properties only
' return the stored values, so later registry changes do not reach an existing instance.
Imports PWUtil4
Imports Microsoft.Win32
Public Class clsAddinDesc

    Private m_RegSection As String = ""
    Private m_RegBasePath As String = ""
    ''' <summary>
    ''' The -1 only holds before the constructor runs, because the constructor always overwrites it.
    ''' </summary>
    Private m_AddinState As Integer = -1
    Private m_Id As String = ""
    Private m_Name As String = ""
    Private m_Manufacturer As String = ""
    Private m_ProtectedFlag As Boolean = False
    Private m_VersionNumber As Long = 0

    Public Sub New(ByVal id As String, ByVal regbasepath As String, ByVal regsection As String, ByVal versionnumber As Long)
        Dim lostate As Object
        '
        '       Bestimmen ob Addin aktiviert werden soll
        '       ==========================================
        '
        lostate = clsRegistry.GetRegValue(Registry.LocalMachine, regbasepath, CPWADDIN, regsection, Nothing)
        ' The state is read a second time only when the section lookup returns Nothing, this time
        ' from the id's key under PWADDIN with CPWADDIN_DISABLE_LOCK in place of Nothing.
        If lostate Is Nothing Then
            lostate = clsRegistry.GetRegValue(Registry.LocalMachine, regbasepath & "\PWADDIN", id, CPWADDIN_STATE, CPWADDIN_DISABLE_LOCK)

        End If
        ' Name, protected flag and manufacturer always come from the section's key, whichever
        ' lookup supplied the state.
        m_Name = clsRegistry.GetRegValue(Registry.LocalMachine, regbasepath & "\PWADDIN", regsection, "", "")
        ' Only a value equal to CPWADDIN_YES gives True.
        m_ProtectedFlag = (clsRegistry.GetRegValue(Registry.LocalMachine, regbasepath & "\PWADDIN", regsection, CPWADDIN_PROTECTED, CPWADDIN_NO) = CPWADDIN_YES)
        m_Manufacturer = clsRegistry.GetRegValue(Registry.LocalMachine, regbasepath & "\PWADDIN", regsection, CPWADDIN_MANUFACTURER, "")

        m_Id = id
        m_RegBasePath = regbasepath
        m_RegSection = regsection
        ' The Object read from the registry is converted to Integer here.
        m_AddinState = lostate
        ' The version number comes from the caller, not the registry.
        m_VersionNumber = versionnumber
    End Sub
    Public ReadOnly Property Id() As String
        Get
            Return m_Id
        End Get
    End Property
    Public ReadOnly Property RegBasePath() As String
        Get
            Return m_RegBasePath
        End Get
    End Property
    Public ReadOnly Property RegSection() As String
        Get
            Return m_RegSection
        End Get
    End Property
    Public ReadOnly Property AddinState() As Integer
        Get
            Return m_AddinState
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property
    Public ReadOnly Property Manufacturer() As String
        Get
            Return m_Manufacturer
        End Get
    End Property
    Public ReadOnly Property ProtectedFlag() As Boolean
        Get
            Return m_ProtectedFlag
        End Get
    End Property
    Public ReadOnly Property VersionNumber() As Long
        Get
            Return m_VersionNumber
        End Get
    End Property
End Class
