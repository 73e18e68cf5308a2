''' <summary>
''' The program's places: its folder (with a closing separator), its registry paths (with a
''' closing backslash) and the folders of its data files.
''' </summary>
Public Class clsQuaneVel

    ''' <summary>
    ''' Relative path ending in a backslash; both registry properties return this same value.
    ''' </summary>
    Private Const CREGISTRYPATH As String = "Software\QuaneVel\QuaneVel\"

    ''' <summary>
    ''' Computed once, when the object is made.
    ''' </summary>
    Private ReadOnly m_Path As String = ProgramFolder()

    Private Shared Function ProgramFolder() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        ' The separator is appended only when missing, so Path always ends in exactly one.
        If Not folder.EndsWith(IO.Path.DirectorySeparatorChar) Then folder &= IO.Path.DirectorySeparatorChar
        Return folder
    End Function

    Public ReadOnly Property Path() As String
        Get
            Return m_Path
        End Get
    End Property

    Public ReadOnly Property LocalMachineRegistryPath() As String
        Get
            Return CREGISTRYPATH
        End Get
    End Property

    Public ReadOnly Property CurrentUserRegistryPath() As String
        Get
            Return CREGISTRYPATH
        End Get
    End Property

    Public ReadOnly Property TemplatePath() As String
        Get
            Return DataPath("TEMPLATES")
        End Get
    End Property

    Public ReadOnly Property XMLSchemaPath() As String
        Get
            Return DataPath("SCHEMAS")
        End Get
    End Property

    Public ReadOnly Property XMLTemplatePath() As String
        Get
            Return DataPath("XML")
        End Get
    End Property

    Public ReadOnly Property XSLTemplatePath() As String
        Get
            Return DataPath("XSL")
        End Get
    End Property

    Private Function DataPath(ByVal folder As String) As String
        ' With program folder "<folder>\" this gives "<folder>\TEMPLATES\" for TemplatePath,
        ' always with a closing separator.
        Return m_Path & folder & IO.Path.DirectorySeparatorChar
    End Function
End Class
