''' <summary>
''' Passes the name "ShowProgressWindow" and False to the base, adding nothing else.
''' </summary>
Friend Class clsProgramParameterShowProgressWindow
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("ShowProgressWindow", False)
    End Sub

End Class
