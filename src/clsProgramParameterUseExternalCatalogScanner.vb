''' <summary>
''' Boolean setting stored as text: "EXTERNAL", in any case, reads as True and anything else as
''' False. Writing emits "EXTERNAL" or "INTERNAL", so an unrecognised stored string becomes
''' "INTERNAL" after a round trip.
''' </summary>
Friend Class clsProgramParameterUseExternalCatalogScanner
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("CatalogScanner", False)
    End Sub
    Protected Overrides Function ConvertFromRegistryFormat(ByVal regvalue As String) As Object
        Select Case regvalue.ToUpper
            Case "EXTERNAL"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Protected Overrides Function ConvertToRegistryFormat(ByVal value As Object) As String
        If value Then
            Return "EXTERNAL"
        Else
            Return "INTERNAL"
        End If
    End Function
End Class
