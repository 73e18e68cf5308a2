Imports PWID

''' <summary>The device catalogue: the CATALOGSCAN mode of the program and the rebuild rule.</summary>
Public Class CatalogueTests

    ''' <summary>
    ''' The scan test overwrites this file, so it restores the original text in its Finally block.
    ''' </summary>
    Private Shared ReadOnly CatalogueFile As String = TestHost.BinPath("Catalogue.xml")

    <Fact>
    Public Sub CatalogScanWritesTheRegisteredToolsWithoutAWindowAndReadsABadIdAsZero()
        ' Registers one device tool under the registry key so that the scan has an entry to write.
        ' The Name and Requires values reappear in the XPath check below.
        TestHost.WriteKey("Software\QuaneVel\DeviceTools\Acme.LT300", "Id", "{6A1F3C20-0005-4B7E-9C10-000000000005}", "Name", "Level Transmitter LT 300", "Vendor", "Acme", "Requires", "HART", "UseCases", "1,2,3")
        ' Kept so that the Finally block can put the catalogue back after the scan rewrites it.
        Dim original As String = IO.File.ReadAllText(CatalogueFile)
        Try
            ' Runs the program as its own process under mono. The switch value "abc" is not a
            ' number. UseShellExecute must be False to start mono directly with these arguments.
            Dim start As New Diagnostics.ProcessStartInfo("mono", """" & TestHost.BinPath("QuaneVel.exe") & """ /CATALOGSCAN=abc") With {.UseShellExecute = False}
            Using scan As Diagnostics.Process = Diagnostics.Process.Start(start)
                ' A run that is still going after 60 seconds fails here rather than blocking the
                ' test run.
                Assert.True(scan.WaitForExit(60000))
                Assert.Equal(0, scan.ExitCode)
            End Using
            Dim doc As New Xml.XmlDocument
            doc.Load(CatalogueFile)
            ' The non-numeric value "abc" ends up as "0" in the root's scan attribute.
            Assert.Equal("0", doc.DocumentElement.GetAttribute("scan"))
            Assert.NotNull(doc.SelectSingleNode("/Catalogue/Device[@name='Level Transmitter LT 300']/Requires[@id='HART']"))
        Finally
            IO.File.WriteAllText(CatalogueFile, original)
        End Try
    End Sub

    <Fact>
    Public Sub OnlyTheHighWriteRoleMayRebuildTheCatalogue()
        Dim host As New TestHost
        ' Role "3" should leave the rebuild button disabled and role "4" should enable it.
        For Each role As String In New String() {"3", "4"}
            ' Written before the session opens, so the new session reads this role.
            TestHost.WriteKey(QuaneVel.LocalMachineRegistryPath & "PWBO", "UserRole", role)
            Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
                Dim catalogue As frmDeviceCatalogue = Nothing
                ' The window collection is 1-based. If several catalogue windows matched, the last
                ' one would be kept.
                For i As Integer = 1 To PWPOWindowCol.Count
                    If TypeOf PWPOWindowCol.Item(i) Is frmDeviceCatalogue Then catalogue = CType(PWPOWindowCol.Item(i), frmDeviceCatalogue)
                Next
                ' With no catalogue window open, catalogue is still Nothing and this line throws.
                Assert.Equal(role = "4", catalogue.btInitializeDeviceDatabase.Enabled)
            End Using
        Next
    End Sub
End Class
