''' <summary>
''' Creates a PWUtil4.clsTimeMeasure and calls its ToString, discarding the result, so this module
''' makes a code-level use of that assembly.
''' </summary>
Friend Module modPWUtil

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' To check assembly reference
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub Check()
        Dim pwb As New PWUtil4.clsTimeMeasure
        Dim id As String = pwb.ToString
        pwb = Nothing
    End Sub

End Module
