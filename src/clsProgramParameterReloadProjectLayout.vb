''' <summary>
''' Passes the name "ReloadProjectLayout" and False to the base, adding nothing else.
''' </summary>
Friend Class clsProgramParameterReloadProjectLayout
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("ReloadProjectLayout", False)
    End Sub

End Class
