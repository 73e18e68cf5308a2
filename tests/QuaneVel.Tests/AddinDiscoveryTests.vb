''' <summary>
''' Add-in discovery (modAddins.GetAddinDescriptions) in a registry of the test's own
''' (MONO_REGISTRY_PATH, set by the test command).
''' </summary>
Public Class AddinDiscoveryTests

    <Fact>
    Public Sub AdmitsAddinsUpToTheProgramVersionAndKeepsTheHighestPerKey()
        modGlobalVariables.QuaneVel = New clsQuaneVel()
        Dim root As String = "Software\QuaneVel\PWADDIN\"
        For Each entry As String() In New String()() {
                New String() {"Current", "Current", "4.1.0.54"},
                New String() {"Future", "Future", "4.2.0.0"},
                New String() {"OldTool", "Tool", "4.0.0.1"},
                New String() {"NewTool", "Tool", "4.1.0.3"},
                New String() {"Broken", "Broken", "4.1.0.54.1"}}
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(root & entry(0))
                key.SetValue("Key", entry(1))
                key.SetValue("QuaneVelVersion", entry(2))
            End Using
        Next

        Dim col As clsCollection = modAddins.GetAddinDescriptions()

        Assert.NotNull(col.Item("Current"))
        Assert.Null(col.Item("Future"))
        Assert.Null(col.Item("Broken"))
        Dim tool As clsAddinDesc = col.Item("Tool")
        Assert.Equal("NewTool", tool.RegSection, ignoreCase:=True)
    End Sub
End Class
