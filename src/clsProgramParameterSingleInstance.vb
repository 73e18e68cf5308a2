''' <summary>
''' Passes the name "SingleInstance" and True to the base, adding nothing else.
''' </summary>
Friend Class clsProgramParameterSingleInstance
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("SingleInstance", True)
    End Sub


End Class
