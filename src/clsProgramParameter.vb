''' <summary>
''' Stores a named setting whose default value fixes the type that every later value must have, and
''' reads and saves it in the local-machine registry under a registry name that may differ from
''' Name. Registry text is converted by the default's type: Booleans are written "YES" or "NO" and
''' read back as True for "YES" or "1", Integers go through CInt, and other values come back as the
''' raw string. The Value setter keeps the previous value so RestoreParameter can undo one change.
''' Subclasses fix the name and default, and the ClassicView setting turns reading and saving into
''' no-ops.
''' </summary>
Friend MustInherit Class clsProgramParameter
    Private Const TT_ENABLED As String = "YES"
    Private Const TT_DISABLED As String = "NO"

    Private m_Name As String
    Private m_Value As Object
    Private m_LastValue As Object = Nothing
    Private m_DefValue As Object
    Private m_DataType As Type
    Private m_RegName As String = ""

    ''' <summary>
    ''' An empty regname falls back to name. defvalue must not be Nothing, because its runtime type
    ''' is taken here.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal defvalue As Object, ByVal regname As String)
        m_Name = name
        m_Value = defvalue
        m_DefValue = defvalue
        m_DataType = m_DefValue.GetType()
        If regname = "" Then
            m_RegName = name
        Else
            m_RegName = regname
        End If
    End Sub

    Public Sub New(ByVal name As String, ByVal defvalue As Object)
        m_Name = name
        m_Value = defvalue
        m_DefValue = defvalue
        m_DataType = m_DefValue.GetType()
        m_RegName = name
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Name = m_Name
        End Get
    End Property

    Friend Overridable Property Value() As Object
        Get
            Value = m_Value
        End Get
        Set(ByVal Value As Object)
            ' The type match is exact, so an Integer is rejected for a Long setting.
            If Not Value.GetType Is m_DataType Then
                Throw New ArgumentException()
            End If
            m_LastValue = m_Value
            m_Value = Value
        End Set
    End Property

    Friend Overridable WriteOnly Property ValueFromString() As String
        Set(ByVal Value As String)
            If TypeOf m_DefValue Is Boolean Then
                ' Val reads a leading number: "0", "" and "abc" give 0 and so False, while "2"
                ' gives True.
                If Val(Value) = 0 Then
                    Me.Value = False
                Else
                    Me.Value = True
                End If
            Else
                ' The text is converted to the default's type, so "15" with an Integer default
                ' becomes 15.
                Me.Value = Convert.ChangeType(Value, System.Convert.GetTypeCode(m_DefValue))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only the default changes here; m_DataType still holds the constructor default's type, and
    ''' the setter checks against that.
    ''' </summary>
    Protected Sub SetDefValue(ByVal defvalue As Object)
        m_DefValue = defvalue
    End Sub

    Protected Overridable Function ConvertToRegistryFormat(ByVal value As Object) As String
        ConvertToRegistryFormat = ""
        If TypeOf m_DefValue Is Boolean Then
            ConvertToRegistryFormat = IIf(CType(value, Boolean), TT_ENABLED, TT_DISABLED)
        Else
            ConvertToRegistryFormat = CStr(value)
        End If
    End Function

    Protected Overridable Function ConvertFromRegistryFormat(ByVal regvalue As String) As Object
        ConvertFromRegistryFormat = Nothing
        If TypeOf m_DefValue Is Boolean Then
            ' "YES" and "1" give True; "NO", "0" and any other text give False.
            ConvertFromRegistryFormat = IIf(regvalue = TT_ENABLED Or regvalue = "1", True, False)
        ElseIf TypeOf m_DefValue Is Integer Then
            ConvertFromRegistryFormat = CInt(regvalue)
        Else
            ConvertFromRegistryFormat = regvalue
        End If
    End Function

    Public Overrides Function ToString() As String
        If TypeOf m_DefValue Is Boolean Then
            ' Writes "1" or "0", and ConvertFromRegistryFormat also accepts "1" as True.
            If CBool(Value) Then
                ToString = "1"
            Else
                ToString = "0"
            End If
        Else
            ToString = CStr(Value)
        End If
    End Function

    Friend Overridable Sub ReadFromRegistry()
        Dim str As String
        ' The default in registry text is passed as the fallback, so a missing entry yields the
        ' default value.
        str = ConvertToRegistryFormat(m_DefValue)
        str = PWUtil4.clsRegistry.GetSettingExt(QuaneVel.LocalMachineRegistryPath, CSETTINGS, m_RegName, str)
        Value = ConvertFromRegistryFormat(str)
    End Sub

    Friend Overridable Sub SaveToRegistry()
        Dim str As String
        str = ConvertToRegistryFormat(Value)
        PWUtil4.clsRegistry.SaveSettingExt(QuaneVel.LocalMachineRegistryPath, CSETTINGS, m_RegName, str)
    End Sub

    Friend Sub RestoreParameter()
        ' Assigns m_Value directly, so there is no type check and m_LastValue is not updated, and
        ' a second call does not go back further. Before any set, m_LastValue is Nothing and the
        ' default is restored.
        If Not m_LastValue Is Nothing Then
            m_Value = m_LastValue
        Else
            m_Value = m_DefValue
        End If
    End Sub

    Friend Sub ResetToDefault()
        ' Goes through the setter, so the value being replaced becomes the one RestoreParameter
        ' returns to.
        Value = m_DefValue
    End Sub
End Class

Friend Class clsProgramParameterClassicView
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("ClassicView", True)
    End Sub

    ''' <summary>
    ''' Both overrides do nothing, so this setting is never read from or saved to the registry.
    ''' </summary>
    Friend Overrides Sub ReadFromRegistry()

    End Sub

    Friend Overrides Sub SaveToRegistry()

    End Sub
End Class

Friend Class clsProgramParameterDiagnosisScan
    Inherits clsProgramParameter

    Public Sub New()
        ' The default is an Integer, so registry text is read back through CInt. The registry
        ' entry name differs from Name.
        MyBase.New("DiagnosisScanTimeout", CDIAGNOSIS_SCAN_MAX_TIMEOUT_DEFAULT, "DeviceStateScanTimeout")
    End Sub

End Class
