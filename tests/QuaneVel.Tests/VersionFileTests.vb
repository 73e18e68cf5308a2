''' <summary>The version file QUANEVEL.VER as modVersion.LoadVersion reads it.</summary>
Public Class VersionFileTests

    ''' <summary>
    ''' Field separator: the file alternates a one-letter field code and its value, each enclosed by
    ''' D.
    ''' </summary>
    Private Const D As String = "$#$#"

    Private Shared Function WriteVersionFile(ByVal checksum As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(dir)
        ' The Z field carries the checksum under test.
        File.WriteAllText(dir & "QUANEVEL.VER", D & "A" & D & "Acme" & D & "B" & D & "Basic" & D & "F" & D & "4.1.0" & D & "G" & D & "supported by Acme" & D & "I" & D & "http://localhost/help" & D & "Z" & D & checksum & D & vbCrLf)
        Return dir
    End Function

    <Fact>
    Public Sub ReadsTheFieldsAndKeepsTheStartScreenTextOnlyWithAMatchingChecksum()
        ' key order: typ, company, contact, version, patch, companymainscreen, helptext, helplink
        Dim key As String = "PWMAGIC" & "Basic" & "Acme" & "" & "4.1.0" & "" & "supported by Acme" & "" & "http://localhost/help" & "1.4.W.P"
        ' The checksum is the CRC32 of the key with its fields in the order given above, empty
        ' ones included. Hex writes it in upper case, as the file stores it.
        Dim good As String = Hex(GetCrc32(key, -1))
        Dim ver As New QuaneVelVersion

        Assert.True(LoadVersion(ver, WriteVersionFile(good)))
        Assert.Equal("Basic", ver.typ)
        Assert.Equal("Acme", ver.company)
        Assert.Equal("4.1.0", ver.version)
        Assert.Equal("http://localhost/help", ver.htmlhelplink)
        Assert.Equal("supported by Acme", ver.companymainscreen)

        ' A wrong checksum still loads the other fields, but it clears companymainscreen, even on
        ' the reused object.
        Assert.True(LoadVersion(ver, WriteVersionFile("1234ABCD")))
        Assert.Equal("Acme", ver.company)
        Assert.Equal("", ver.companymainscreen)
    End Sub

    <Fact>
    Public Sub AMissingFileIsReported()
        Dim ver As New QuaneVelVersion
        ' A directory without the file makes LoadVersion return False.
        Assert.False(LoadVersion(ver, Path.GetTempPath() & Guid.NewGuid().ToString("N") & Path.DirectorySeparatorChar))
    End Sub
End Class
