''' <summary>
''' Passes "ShowStatusBar", True and an extra third argument "Statusbar" to the base.
''' </summary>
Friend Class clsProgramParameterShowStatusbar
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("ShowStatusBar", True, "Statusbar")
    End Sub

End Class
