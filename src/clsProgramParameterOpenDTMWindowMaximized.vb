''' <summary>
''' Passes the name "OpenDTMWindowMaximized" and False to the base, adding nothing else.
''' </summary>
Friend Class clsProgramParameterOpenDTMWindowMaximized
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("OpenDTMWindowMaximized", False)
    End Sub


End Class
