' Reads one entry point's settings from the EntryPoints key under the machine registry path,
' passing the id together with each value name to clsRegistry.GetRegValue. Each missing or bad
' mandatory value is recorded in PWBOError and clears Valid, and no exception is thrown. The
' default value, ADDIN and UITYPE are mandatory. The add-in id must also match an entry in
' ADDINCol, from which the manufacturer is copied. Name is the only property that can be changed
' after construction, and callers should check Valid before relying on the other values.
Imports PWID
Imports Microsoft.Win32
Imports PWUtil4

Public Class clsEntryPointDesc

    'id des EntryPoints
    Dim m_Valid As Boolean = False			'<is Entry point valid (have all mandatory values)
    Dim m_Id As String = ""				'<id des entrpoints
    Dim m_Name As String				'<name des entrypoints
    Dim m_AddinId As String = ""		'<id des zugehörigen Addins
    Dim m_UiTyp As QuaneVelEnumUserinterfaceType = 0	'<type des nutzerinterfaces
    Dim m_UiTypInfo As String			'<Stringinfo zum type des nutzerinterfaces
    Dim m_Template As String = ""		'<file der Applikationsmaske (ohne verzeichnis)
    Dim m_EpaProfile As String = ""
    Dim m_WindowType As String = ""
    Dim m_Manufacturer As String = ""

    Public Sub New(ByVal id As String)

        'id des EntrypPoints
        m_Id = id
        ' Assume the entry point is valid. Each failing check below clears this flag, and none of
        ' them sets it back.
        m_Valid = True


        'key des EntrypPoints
        m_Name = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, QuaneVel.LocalMachineRegistryPath & "\EntryPoints", id, "", ""))
        ' The value name "" is passed with "" as the default, so a missing value and a blank value
        ' are treated alike.
        If m_Name = "" Then
            PWBOError.Add(PWPO, "EPA: " & id & ": mandatory value @ not found!")
            m_Valid = False
        End If

        'id des zugehörigen Addins
        m_AddinId = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, QuaneVel.LocalMachineRegistryPath & "\EntryPoints", id, "ADDIN", ""))
        If m_AddinId = "" Then
            PWBOError.Add(PWPO, "EPA: " & id & ": mandatory value ADDIN not found!")
            m_Valid = False
        Else
            'manufacturer vom Addin einlesen und Prüfen ob Addin vorhanden

            Dim Addin As clsAddinWrapper
            Dim I As Integer
            ' ADDINCol is 1-based. String.Compare with ignoreCase True makes the id match
            ' case-insensitive, and AddinId returns the m_AddinId that was just read.
            For I = 1 To ADDINCol.Count
                Addin = CType(ADDINCol.Item(I), clsAddinWrapper)
                If String.Compare(Addin.AddinDesc.Id, AddinId, True) = 0 Then
                    m_Manufacturer = Addin.AddinDesc.Manufacturer
                    Exit For
                End If
            Next
            If I > ADDINCol.Count Then
                PWBOError.Add(PWPO, "EPA: " & id & ": Addin not available!")
                m_Valid = False
            End If
        End If


        'type des nutzerinterfaces
        Dim Temp As String
        Temp = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, QuaneVel.LocalMachineRegistryPath & "\EntryPoints", id, "UITYPE", ""))
        ' A missing UITYPE is reported here, but parsing still runs below. Val("") is 0, so
        ' m_UiTyp becomes 0 and no second message is added.
        If Temp = "" Then
            PWBOError.Add(PWPO, "EPA: " & id & ": mandatory value UITYPE not found!")
            m_Valid = False
        End If
        Try
            ' Val reads the leading number and ignores the rest, so "3abc" gives 3, and CInt
            ' rounds fractions. Only an exception such as an overflow reaches the Catch, so
            ' numbers outside the enum are still accepted.
            m_UiTyp = CType(CInt(Val(Temp)), QuaneVelEnumUserinterfaceType)
        Catch ex As Exception
            PWBOError.Add(PWPO, "EPA: " & id & ": mandatory value UITYPE invalid!")
            m_Valid = False
        End Try

        'stringinfo zum nutzerinterface
        m_UiTypInfo = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, QuaneVel.LocalMachineRegistryPath & "\EntryPoints", id, "CONFIGSTRING", ""))

        'file der applikatinsmaske eintragen
        m_Template = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, QuaneVel.LocalMachineRegistryPath & "\EntryPoints", id, "TEMPLATE", ""))

        'file der applikatinsprofiles eintragen
        m_EpaProfile = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, QuaneVel.LocalMachineRegistryPath & "\EntryPoints", id, "EPAPROFILE", ""))
        ' A profile without a template is reported, but m_Valid is left unchanged, so the entry
        ' point stays usable.
        If m_Template = "" And m_EpaProfile <> "" Then
            PWBOError.Add(PWPO, "EPA: " & id & ": Profile not allowed without template!")
        End If

        m_WindowType = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, QuaneVel.LocalMachineRegistryPath & "\EntryPoints", id, "WINDOWTYPE", ""))

    End Sub


    Public ReadOnly Property Id() As String
        Get
            Id = m_Id
        End Get
    End Property

    Public Property Name() As String
        Get
            Name = m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    Public ReadOnly Property AddinId() As String
        Get
            AddinId = m_AddinId
        End Get
    End Property

    Public ReadOnly Property UiTyp() As QuaneVelEnumUserinterfaceType
        Get
            UiTyp = m_UiTyp
        End Get
    End Property

    Public ReadOnly Property UiTypInfo() As String
        Get
            UiTypInfo = m_UiTypInfo
        End Get
    End Property

    Public ReadOnly Property Template() As String
        Get
            Template = m_Template
        End Get
    End Property

    Public ReadOnly Property EpaProfile() As String
        Get
            EpaProfile = m_EpaProfile
        End Get
    End Property


    Public ReadOnly Property WindowType() As String
        Get
            WindowType = m_WindowType
        End Get
    End Property

    Public ReadOnly Property Manufacturer() As String
        Get
            Manufacturer = m_Manufacturer
        End Get
    End Property

    Public ReadOnly Property Valid() As Boolean
        Get
            Valid = m_Valid
        End Get
    End Property

End Class
