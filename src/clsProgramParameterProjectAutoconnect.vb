''' <summary>
''' Passes the name "ProjectAutoconnect" and False to the base, adding nothing else.
''' </summary>
Friend Class clsProgramParameterProjectAutoconnect
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("ProjectAutoconnect", False)
    End Sub


End Class
