''' <summary>
''' Passes the name "ProjectReload" and False to the base, adding nothing else.
''' </summary>
Friend Class clsProgramParameterProjectReload
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("ProjectReload", False)
    End Sub

End Class
