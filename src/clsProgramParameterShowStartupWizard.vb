''' <summary>
''' Passes the name "ShowStartupWizard" and False to the base, adding nothing else.
''' </summary>
Friend Class clsProgramParameterShowStartupWizard
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("ShowStartupWizard", False)
    End Sub

End Class
