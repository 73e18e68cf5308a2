''' <summary>
''' Holds one entry read from a profile XML element, and the constructor picks which attributes to
''' read by the element's name. Project-node entries carry a source id and a connected flag. Window
''' entries carry a source id, a UI type and type info, plus a unique name or a flag for the window
''' kind. The read-only properties only return what the constructor stored. Any exception while
''' reading is swallowed, so a caller gets an object that holds only the fields read before the
''' failure.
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
    ''' Attributes is indexed by name, and a missing attribute comes back as Nothing, so reading
    ''' .Value throws. The empty Catch then ends construction silently. ElementName stays empty in
    ''' that case because it is set only after the Select. An element whose name matches no case
    ''' gets only ElementName.
    ''' </summary>
    Public Sub New(ByVal element As System.Xml.XmlElement)
        Try
            Select Case element.Name
                Case clsProfile.CCLASSICMDIWINDOWNODE
                    m_UniqueName = element.Attributes(clsProfile.CUNIQUENAMEATTR).Value
                    m_SourceId = element.Attributes(clsProfile.CSRCIDATTR).Value
                    ' CInt turns the attribute text into the enumeration's number. Non-numeric
                    ' text throws and is swallowed like a missing attribute.
                    m_UITyp = CInt(element.Attributes(clsProfile.CWINUITYPATTR).Value)
                    m_TypInfo = element.Attributes(clsProfile.CWINTYPINFOATTR).Value
                Case clsProfile.CWINDOWNODE
                    m_UniqueName = element.Attributes(clsProfile.CUNIQUENAMEATTR).Value
                    m_SourceId = element.Attributes(clsProfile.CSRCIDATTR).Value
                    m_UITyp = CInt(element.Attributes(clsProfile.CWINUITYPATTR).Value)
                    m_TypInfo = element.Attributes(clsProfile.CWINTYPINFOATTR).Value
                Case clsProfile.CDOCKABLEWINDOWNODE
                    m_UniqueName = element.Attributes(clsProfile.CUNIQUENAMEATTR).Value
                    m_SourceId = element.Attributes(clsProfile.CSRCIDATTR).Value
                    m_UITyp = CInt(element.Attributes(clsProfile.CWINUITYPATTR).Value)
                    m_TypInfo = element.Attributes(clsProfile.CWINTYPINFOATTR).Value
                Case clsProfile.CPROJNODENODE
                    ' The flag is True only for the exact text "1"; any other text, such as "true"
                    ' or "0", leaves it False. clsProfileConnectHelper uses this flag to choose
                    ' between connecting and disconnecting the node.
                    m_Connected = element.Attributes(clsProfile.CDTMCONNECTEDATTR).Value = "1"
                    m_SourceId = element.Attributes(clsProfile.CSRCIDATTR).Value
                Case clsProfile.CDTMWINDOWNODE
                    m_SourceId = element.Attributes(clsProfile.CSRCIDATTR).Value
                    m_UITyp = CInt(element.Attributes(clsProfile.CWINUITYPATTR).Value)
                    m_TypInfo = element.Attributes(clsProfile.CWINTYPINFOATTR).Value
                    ' Each case sets at most one of the three kind flags, so an element is at most
                    ' one of DTM, add-in or PWPO window. The three plain window kinds set none of
                    ' them.
                    m_IsDTMWindow = True
                Case clsProfile.CADDINWINDOWNODE
                    m_SourceId = element.Attributes(clsProfile.CSRCIDATTR).Value
                    m_UITyp = CInt(element.Attributes(clsProfile.CWINUITYPATTR).Value)
                    m_TypInfo = element.Attributes(clsProfile.CWINTYPINFOATTR).Value
                    m_IsAddIn = True
                Case clsProfile.CPWPOWINDOWNODE
                    m_SourceId = element.Attributes(clsProfile.CSRCIDATTR).Value
                    m_UITyp = CInt(element.Attributes(clsProfile.CWINUITYPATTR).Value)
                    m_TypInfo = element.Attributes(clsProfile.CWINTYPINFOATTR).Value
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
