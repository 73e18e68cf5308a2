Imports PWID

''' <summary>Add-ins as the frame loads and manages them (modAddins, frmAddinManager), against
''' registry entries the tests write the way an installer does.</summary>
Public Class AddinTests

    Private Const AddinId As String = "{A7C1D2E3-0000-4F00-9A00-000000000000}"
    Private ReadOnly m_Messages As List(Of String) = New TestHost().Messages

    ' Add-in discovery reads the registry once per process, so every test's entries are written
    ' before any of them runs it.
    Public Sub New()
        Register(AddinId, TestHost.BinPath("PWAddin.dll"))
        For Each entry As String() In New String()() {
                New String() {"Current", "Current", "4.1.0.54"},
                New String() {"Future", "Future", "4.2.0.0"},
                New String() {"OldTool", "Tool", "4.0.0.1"},
                New String() {"NewTool", "Tool", "4.1.0.3"},
                New String() {"Broken", "Broken", "4.1.0.54.1"}}
            TestHost.WriteKey("Software\QuaneVel\PWADDIN\" & entry(0), "Key", entry(1), "QuaneVelVersion", entry(2))
        Next
    End Sub

    Private Shared Function Register(ByVal section As String, ByVal file As String) As clsAddinDesc
        Dim basepath As String = QuaneVel.LocalMachineRegistryPath
        TestHost.WriteKey(basepath & "PWADDIN\" & section, "", "Views", "PATH", file, "OBJECT", "AddinKernel.PWAddin", "State", "1")
        Return New clsAddinDesc(section, basepath, section, 0)
    End Function

    <Fact>
    Public Sub ARegisteredAddinIsLoadedAndInitialised()
        Dim desc As clsAddinDesc = Register(AddinId, TestHost.BinPath("PWAddin.dll"))

        Dim wrapper As clsAddinWrapper = modAddins.LoadAddin(desc)

        Assert.NotNull(wrapper)
        Assert.Equal(QuaneVelEnumAddinTyp.PWControl, wrapper.Addin.Typ)
        Assert.Same(wrapper, ADDINCol.Item(AddinId))
        Assert.Equal("PWAddin.ProjectView", modUseCase.GetUserInterfaceProgId(wrapper.Addin, QuaneVelEnumUserinterfaceType.PWProject, "", Nothing, False))
        Assert.Empty(m_Messages)
    End Sub

    <Fact>
    Public Sub AnAddinThatFailsToLoadIsReportedOnceAndDisabled()
        Dim desc As clsAddinDesc = Register("{A7C1D2E3-FFFF-4F00-9A00-000000000000}", TestHost.BinPath("NoSuchAddin.dll"))

        Assert.Null(modAddins.LoadAddin(desc))
        Assert.Null(modAddins.LoadAddin(desc))

        Assert.Single(m_Messages, Function(m) m.Contains("deaktiviert"))
        Dim state As Object = PWUtil4.clsRegistry.GetRegValue(Registry.LocalMachine, desc.RegBasePath & "PWADDIN", desc.RegSection, "State", Nothing)
        Assert.Equal(0, CInt(state))
    End Sub

    <Fact>
    Public Sub DiscoveryAdmitsAddinsUpToTheProgramVersionAndKeepsTheHighestPerKey()
        Dim col As clsCollection = modAddins.GetAddinDescriptions()

        Assert.NotNull(col.Item(AddinId))
        Assert.NotNull(col.Item("Current"))
        Assert.Null(col.Item("Future"))
        Assert.Null(col.Item("Broken"))
        Dim tool As clsAddinDesc = col.Item("Tool")
        Assert.Equal("NewTool", tool.RegSection, ignoreCase:=True)
    End Sub

    <Fact>
    Public Sub TheManagerStoresTheLoadAtStartFlag()
        Using manager As New frmAddinManager
            manager.Show()
            Dim id As String = ""
            For Each item As ListViewItem In manager.lsvAddins.Items
                If String.Compare(CType(item.Tag, clsAddinDesc).Id, AddinId, True) = 0 Then
                    item.Selected = True
                    id = CType(item.Tag, clsAddinDesc).Id
                End If
            Next
            ' The list raises the selection change as a user's click does.
            GetType(ListView).GetMethod("OnSelectedIndexChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, New Type() {GetType(EventArgs)}, Nothing).Invoke(manager.lsvAddins, New Object() {EventArgs.Empty})
            For Each wanted As Boolean In New Boolean() {Not manager.chkLoadOnStart.Checked, manager.chkLoadOnStart.Checked}
                manager.chkLoadOnStart.Checked = wanted
                Assert.Equal(If(wanted, 1, 0), CInt(PWUtil4.clsRegistry.GetRegValue(Registry.LocalMachine, QuaneVel.LocalMachineRegistryPath, "PWADDIN", id, -1)))
            Next
            manager.Close()
        End Using
    End Sub
End Class
