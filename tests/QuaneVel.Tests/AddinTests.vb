Imports PWID

''' <summary>Add-ins as the frame loads and manages them (modAddins, frmAddinManager), against
''' registry entries the tests write the way an installer does.</summary>
Public Class AddinTests

    Private Const AddinId As String = "{A7C1D2E3-0000-4F00-9A00-000000000000}"
    ''' <summary>
    ''' These are the messages of the TestHost created for this test class. The tests expect none
    ''' after a good load and exactly one report containing "deaktiviert" after a failed one.
    ''' </summary>
    Private ReadOnly m_Messages As List(Of String) = New TestHost().Messages

    ' Add-in discovery reads the registry once per process, so every test's entries are written
    ' before any of them runs it.
    Public Sub New()
        Register(AddinId, TestHost.BinPath("PWAddin.dll"))
        ' Each row gives the section, its Key and its QuaneVelVersion. The discovery test expects
        ' Current to be kept and Future and Broken (five version parts) to be left out. OldTool
        ' and NewTool share the key Tool, so only one of them may survive, the one with 4.1.0.3.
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
        ' Writes the add-in entry as an installer would: PATH is the assembly and OBJECT the class
        ' to create. State is 1 here, and the failure test expects it to drop to 0 once loading
        ' fails.
        TestHost.WriteKey(basepath & "PWADDIN\" & section, "", "Views", "PATH", file, "OBJECT", "AddinKernel.PWAddin", "State", "1")
        Return New clsAddinDesc(section, basepath, section, 0)
    End Function

    <Fact>
    Public Sub ARegisteredAddinIsLoadedAndInitialised()
        ' This rewrites the entries the constructor already wrote, so the call mainly yields the
        ' description.
        Dim desc As clsAddinDesc = Register(AddinId, TestHost.BinPath("PWAddin.dll"))

        Dim wrapper As clsAddinWrapper = modAddins.LoadAddin(desc)

        Assert.NotNull(wrapper)
        Assert.Equal(QuaneVelEnumAddinTyp.QuaneVelEnumAddinTypUserInterface, wrapper.Addin.Typ)
        ' The wrapper LoadAddin returns must be the same object that ADDINCol now holds under the
        ' section id.
        Assert.Same(wrapper, ADDINCol.Item(AddinId))
        Assert.Equal("PWAddin.ProjectView", modUseCase.GetUserInterfaceProgId(wrapper.Addin, QuaneVelEnumUserinterfaceType.PWProject, "", Nothing, False))
        Assert.Empty(m_Messages)
    End Sub

    <Fact>
    Public Sub AnAddinThatFailsToLoadIsReportedOnceAndDisabled()
        Dim desc As clsAddinDesc = Register("{A7C1D2E3-FFFF-4F00-9A00-000000000000}", TestHost.BinPath("NoSuchAddin.dll"))

        ' Loading is tried twice but only one message is expected. After the first failure the
        ' second call must give Nothing without reporting again.
        Assert.Null(modAddins.LoadAddin(desc))
        Assert.Null(modAddins.LoadAddin(desc))

        Assert.Single(m_Messages, Function(m) m.Contains("deaktiviert"))
        ' State is read back under the add-in's own section, and 0 is expected there once loading
        ' has failed.
        Dim state As Object = PWUtil4.clsRegistry.GetRegValue(Registry.LocalMachine, desc.RegBasePath & "PWADDIN", desc.RegSection, "State", Nothing)
        Assert.Equal(0, CInt(state))
    End Sub

    <Fact>
    Public Sub DiscoveryAdmitsAddinsUpToTheProgramVersionAndKeepsTheHighestPerKey()
        ' The collection is keyed by Key, not by section, so "Tool" resolves to whichever of
        ' OldTool and NewTool discovery kept. RegSection tells which one that was.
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
                ' Ids are compared ignoring case, as registry names are.
                If String.Compare(CType(item.Tag, clsAddinDesc).Id, AddinId, True) = 0 Then
                    item.Selected = True
                    id = CType(item.Tag, clsAddinDesc).Id
                End If
            Next
            ' The list raises the selection change as a user's click does.
            GetType(ListView).GetMethod("OnSelectedIndexChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, New Type() {GetType(EventArgs)}, Nothing).Invoke(manager.lsvAddins, New Object() {EventArgs.Empty})
            ' The box is toggled away from its current value and then back, so both states are
            ' written and the flag ends as it started. The flag is expected under PWADDIN as a
            ' value named by the id. The default -1 makes a missing value fail the check.
            For Each wanted As Boolean In New Boolean() {Not manager.chkLoadOnStart.Checked, manager.chkLoadOnStart.Checked}
                manager.chkLoadOnStart.Checked = wanted
                Assert.Equal(If(wanted, 1, 0), CInt(PWUtil4.clsRegistry.GetRegValue(Registry.LocalMachine, QuaneVel.LocalMachineRegistryPath, "PWADDIN", id, -1)))
            Next
            manager.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Counts the Extras menu entries whose caption matches exactly, so an entry added twice on
    ''' reload would give 2.
    ''' </summary>
    Private Shared Function ExtrasEntries(ByVal caption As String) As Integer
        Dim count As Integer = 0
        For Each item As ToolStripItem In MainForm.MainMenu(QuaneVelEnumMenuTyp.pwmmExtras).DropDownItems
            If item.Text = caption Then count += 1
        Next
        Return count
    End Function

    <Fact>
    Public Sub TheManagerUnloadsAnAddinWithItsWindowAndMenuEntriesAndLoadsItAgain()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            MainForm.SetClassicView(False)
            Dim wrapper As clsAddinWrapper = modAddins.LoadAddin(Register(AddinId, TestHost.BinPath("PWAddin.dll")))
            MainForm.UpdateAddinMenu(QuaneVelEnumMenuTyp.pwmmExtras)
            MainForm.UpdateAddinMenu(QuaneVelEnumMenuTyp.MNT_TOOLBARS)
            Dim errors As Integer = PWBOError.ErrorCount
            ' Opens a window of the add-in so that unloading has a window to close. Its key is
            ' looked up in PWPOWindowCol afterwards.
            Dim window As String = PWPO.ShowWindow(wrapper.Addin, QuaneVelEnumUserinterfaceType.UT_INFO, "")
            Dim unloaded As String = "", entriesUnloaded As Integer = -1, windowLeft As Boolean = True
            ' The checks after mnAddins_Click read values that only this tick sets, so the manager
            ' must still be running during that call. The timer works the manager from within it,
            ' polling every 100 ms until a visible manager exists.
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    Dim manager As frmAddinManager = Nothing
                    For Each form As Form In Application.OpenForms
                        If TypeOf form Is frmAddinManager AndAlso form.Visible Then manager = CType(form, frmAddinManager)
                    Next
                    If manager Is Nothing Then Return
                    ' The timer is stopped as soon as the manager is found, so the handler acts on
                    ' it only once.
                    timer.Stop()
                    For Each item As ListViewItem In manager.lsvAddins.Items
                        item.Selected = String.Compare(CType(item.Tag, clsAddinDesc).Id, AddinId, True) = 0
                    Next
                    manager.btUnload.PerformClick()
                    ' The status text is read right after unloading and before btLoad. The third
                    ' column of the selected row is expected to read "entladen".
                    unloaded = manager.lsvAddins.SelectedItems(0).SubItems(2).Text
                    ' The menu entry and the window are checked between unload and load, since the
                    ' reload puts the entry back.
                    entriesUnloaded = ExtrasEntries("Ansichten-Info...")
                    windowLeft = PWPOWindowCol.Item(window) IsNot Nothing
                    manager.btLoad.PerformClick()
                    manager.btOK.PerformClick()
                End Sub
            timer.Start()
            MainForm.mnAddins_Click(Nothing, EventArgs.Empty)

            Assert.Equal("entladen", unloaded)
            Assert.False(windowLeft)
            Assert.Equal(0, entriesUnloaded)
            ' After btLoad the Extras entry must be back exactly once, not duplicated.
            Assert.Equal(1, ExtrasEntries("Ansichten-Info..."))
            app.Close()
            ' No kernel error may be counted between opening the window and closing the session.
            Assert.Equal(errors, PWBOError.ErrorCount)
        End Using
    End Sub
End Class
