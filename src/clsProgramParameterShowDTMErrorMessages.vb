''' <summary>
''' Passes the name "ShowDTMErrorMessages" and True to the base, adding nothing else.
''' </summary>
Friend Class clsProgramParameterShowDTMErrorMessages
    Inherits clsProgramParameter
    Public Sub New()
        MyBase.New("ShowDTMErrorMessages", True)
    End Sub
End Class
