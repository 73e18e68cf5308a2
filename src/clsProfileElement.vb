''' <summary>
''' One entry of a saved profile: either a project node with its connect state, or a window with its
''' source id, UI type and type info.
''' </summary>
Friend Class clsProfileElement
    Private m_ElementName As String = ""
    Private m_SourceId As String
    Private m_Connected As Boolean = False
    Private m_UITyp As PWID.QuaneVelEnumUserinterfaceType
    Private m_TypInfo As String
    Private m_UniqueName As String
    Private m_IsAddIn As Boolean = False
    Private m_IsDTMWindow As Boolean = False
    Private m_IsPWPOWindow As Boolean = False

    ''' <summary>
    ''' A missing attribute or a non-numeric uiTyp throws, and the exception is swallowed. Fields
    ''' read so far keep their values, and ElementName keeps its initial value because it is set
    ''' only after the Select. An unknown element name sets only ElementName.
    ''' </summary>
    Public Sub New(ByVal element As System.Xml.XmlElement)
        Try
            Select Case element.Name
                Case "ClassicMDIWindow"
                    m_UniqueName = element.Attributes("uniqueName").Value
                    m_SourceId = element.Attributes("idSource").Value
                    ' CInt parses the text, and the number is stored in the enum without a range
                    ' check.
                    m_UITyp = CInt(element.Attributes("uiTyp").Value)
                    m_TypInfo = element.Attributes("typInfo").Value
                Case "WindowNode"
                    m_UniqueName = element.Attributes("uniqueName").Value
                    m_SourceId = element.Attributes("idSource").Value
                    m_UITyp = CInt(element.Attributes("uiTyp").Value)
                    m_TypInfo = element.Attributes("typInfo").Value
                Case "DockableWindow"
                    m_UniqueName = element.Attributes("uniqueName").Value
                    m_SourceId = element.Attributes("idSource").Value
                    m_UITyp = CInt(element.Attributes("uiTyp").Value)
                    m_TypInfo = element.Attributes("typInfo").Value
                Case "ProjNode"
                    ' Only the exact text "1" counts as connected. Connected stays False for every
                    ' window element.
                    m_Connected = element.Attributes("connected").Value = "1"
                    m_SourceId = element.Attributes("idSource").Value
                Case "DTMWindow"
                    m_SourceId = element.Attributes("idSource").Value
                    ' These last three kinds read no uniqueName, so UniqueName stays Nothing for
                    ' them.
                    m_UITyp = CInt(element.Attributes("uiTyp").Value)
                    m_TypInfo = element.Attributes("typInfo").Value
                    m_IsDTMWindow = True
                Case "AddInWindow"
                    m_SourceId = element.Attributes("idSource").Value
                    m_UITyp = CInt(element.Attributes("uiTyp").Value)
                    m_TypInfo = element.Attributes("typInfo").Value
                    m_IsAddIn = True
                Case "PWPOWindow"
                    m_SourceId = element.Attributes("idSource").Value
                    m_UITyp = CInt(element.Attributes("uiTyp").Value)
                    m_TypInfo = element.Attributes("typInfo").Value
                    m_IsPWPOWindow = True
            End Select
            m_ElementName = element.Name

        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property ElementName() As String
        Get
            ElementName = m_ElementName
        End Get
    End Property

    Public ReadOnly Property SourceId() As String
        Get
            SourceId = m_SourceId
        End Get
    End Property

    Public ReadOnly Property Connected() As Boolean
        Get
            Connected = m_Connected
        End Get
    End Property

    Public ReadOnly Property UITyp() As PWID.QuaneVelEnumUserinterfaceType
        Get
            UITyp = m_UITyp
        End Get
    End Property

    Public ReadOnly Property TypInfo() As String
        Get
            TypInfo = m_TypInfo
        End Get
    End Property

    Public ReadOnly Property UniqueName() As String
        Get
            UniqueName = m_UniqueName
        End Get
    End Property

    Public ReadOnly Property IsAddIn() As Boolean
        Get
            IsAddIn = m_IsAddIn
        End Get
    End Property

    Public ReadOnly Property IsDTMWindow() As Boolean
        Get
            IsDTMWindow = m_IsDTMWindow
        End Get
    End Property

    Public ReadOnly Property IsPWPOWindow() As Boolean
        Get
            IsPWPOWindow = m_IsPWPOWindow
        End Get
    End Property

End Class
