''' <summary>The start command line: parsing and the rules of Validate.</summary>
Public Class CmdLineTests

    <Fact>
    Public Sub ParsesSwitchesQuotedValuesAndABareProjectFile()
        ' Unlike the Validate tests, this string starts with the quoted program path, and the
        ' second argument is True.
        Dim cl As New clsCmdLine("""C:\Program Files\QuaneVel.exe"" /PROT -manu=Acme /TEMPLATE=""C:\My Files\a.tpw"" /TCI tci.xml plant.pw4", True)
        Assert.NotNull(cl.GetCmdLineEntry("PROT"))
        ' The switch was written as "-manu" but is found under "MANU", so a leading dash and lower
        ' case are both accepted.
        Assert.Equal("Acme", cl.GetCmdLineEntry("MANU").Value)
        ' The quotes are removed and the space inside the value is kept.
        Assert.Equal("C:\My Files\a.tpw", cl.GetCmdLineEntry("TEMPLATE").Value)
        ' TCI takes the next separate token as its value.
        Assert.Equal("tci.xml", cl.GetCmdLineEntry("TCI").Value)
        ' The bare trailing token is stored as the PROJECT entry.
        Assert.Equal("plant.pw4", cl.GetCmdLineEntry("PROJECT").Value)
        ' A switch that was never given returns Nothing, not an empty entry.
        Assert.Null(cl.GetCmdLineEntry("ADDIN"))
    End Sub

    <Fact>
    Public Sub ValidateDropsSwitchesThatCannotBeCombined()
        ' MANU wins over TEMPLATE and PROJECT.
        Dim manu As New clsCmdLine("/MANU=Acme /TEMPLATE=a.tpw /PROJECT=p.pw4", False)
        ' Validate returns True even after dropping entries.
        Assert.True(manu.Validate())
        Assert.NotNull(manu.GetCmdLineEntry("MANU"))
        Assert.Null(manu.GetCmdLineEntry("TEMPLATE"))
        Assert.Null(manu.GetCmdLineEntry("PROJECT"))

        ' ADDIN needs UITYPE; without it EXCLUSIVEADDIN goes as well.
        Dim addin As New clsCmdLine("/ADDIN=X /EXCLUSIVEADDIN", False)
        addin.Validate()
        Assert.Null(addin.GetCmdLineEntry("ADDIN"))
        Assert.Null(addin.GetCmdLineEntry("EXCLUSIVEADDIN"))

        ' EPAPROFILE needs TEMPLATE once EP or ADDIN was given.
        Dim ep As New clsCmdLine("/ADDIN=X /UITYPE=3 /EPAPROFILE=P", False)
        ep.Validate()
        Assert.NotNull(ep.GetCmdLineEntry("ADDIN"))
        ' ADDIN survives because UITYPE is present, but EPAPROFILE is dropped because no TEMPLATE
        ' was given.
        Assert.Null(ep.GetCmdLineEntry("EPAPROFILE"))
    End Sub

    <Fact>
    Public Sub ValidateKeepsOnlyProjectFilesOfTheKnownKinds()
        ' The mixed-case extension "Pw3" counts as a known kind, and PROJECT again pushes TEMPLATE
        ' out.
        Dim good As New clsCmdLine("/PROJECT=plant.Pw3 /TEMPLATE=a.tpw", False)
        good.Validate()
        Assert.Equal("plant.Pw3", good.GetCmdLineEntry("PROJECT").Value)
        Assert.Null(good.GetCmdLineEntry("TEMPLATE"))

        ' A ".txt" file is not a project kind, so Validate removes the entry.
        Dim bad As New clsCmdLine("/PROJECT=plant.txt", False)
        bad.Validate()
        Assert.Null(bad.GetCmdLineEntry("PROJECT"))
    End Sub
End Class
