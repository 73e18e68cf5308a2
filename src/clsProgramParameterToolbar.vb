''' <summary>
''' Every instance passes the same name, "ShowToolbar", and True to the base. Only the read-only
''' ToolbarName, set in the constructor, tells instances apart.
''' </summary>
Friend Class clsProgramParameterToolbar
    Inherits clsProgramParameter
    Private m_ToolbarName As String = ""

    Public Sub New(ByVal toolbarname As String)
        MyBase.New("ShowToolbar", True)
        m_ToolbarName = toolbarname
    End Sub
    Public ReadOnly Property ToolbarName() As String
        Get
            Return m_ToolbarName
        End Get
    End Property

End Class
