''' <summary>
''' Passes "ShowMenuBar" and True to the base.
''' </summary>
Friend Class clsProgramParameterShowMenubar
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("ShowMenuBar", True)
    End Sub

#Region "No menubar for Basic edition"
    ''' <summary>
    ''' These empty overrides mean the value is never saved or read back.
    ''' </summary>
    Friend Overrides Sub SaveToRegistry()
    End Sub
    Friend Overrides Sub ReadFromRegistry()
    End Sub

#End Region

End Class
