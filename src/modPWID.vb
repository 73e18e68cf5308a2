''' <summary>
''' Creates a PWUtil4.clsPWBase through the PWID.IQuaneVelDescriptor interface and reads its id,
''' discarding it, so code here uses types from both assemblies.
''' </summary>
Friend Module modPWID
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' To check assembly reference
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub Check()
        Dim pwb As PWID.IQuaneVelDescriptor = New PWUtil4.clsPWBase
        Dim id As String = pwb.id
        pwb = Nothing
    End Sub

End Module
