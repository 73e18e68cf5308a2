''' <summary>
''' Boolean setting stored as text: "NORMAL" or "STRICT", in any case, reads as True and anything
''' else as False. Writing emits only "NORMAL" or "NONE", so a stored "STRICT" becomes "NORMAL"
''' after a round trip.
''' </summary>
Friend Class clsProgramParameterMemoryManagement
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("MemoryManagement", True)
    End Sub

    Protected Overrides Function ConvertFromRegistryFormat(ByVal regvalue As String) As Object
        Select Case regvalue.ToUpper
            Case "NORMAL", "STRICT"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Protected Overrides Function ConvertToRegistryFormat(ByVal value As Object) As String
        If value Then
            Return "NORMAL"
        Else
            Return "NONE"
        End If
    End Function
End Class
