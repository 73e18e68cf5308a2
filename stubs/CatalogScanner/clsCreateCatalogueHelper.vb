' Stand-in for the device-catalogue scanner that "QuaneVel.exe /CATALOGSCAN=<id>" runs.
Namespace PWDO_FDT12_CatalogScanner

    Public Class clsCreateCatalogueHelper
        Private ReadOnly m_Id As Integer
        Private ReadOnly m_LastProgId As String

        Public Sub New(ByVal id As Integer, ByVal lastprogid As String)
            m_Id = id
            m_LastProgId = lastprogid
        End Sub

        Public Sub CreateCatalogue()
        End Sub
    End Class

End Namespace
