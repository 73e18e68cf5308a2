Imports PWID

''' <summary>The start wizard and the entry points, with the stand-in add-in registered and an
''' entry point into its info window.</summary>
Public Class WizardTests

    ''' <summary>
    ''' Registry subkey of the entry point, relative to the local-machine path; each test writes it
    ''' and deletes its whole subtree in Finally, so the entry point does not carry over into other
    ''' tests.
    ''' </summary>
    Private Const EntryKey As String = "EntryPoints\{E1}"

    ' The add-in and an entry point as an installer registers them; the add-in is loaded.
    Private Shared Sub Register()
        TestHost.WriteKey(QuaneVel.LocalMachineRegistryPath & "PWADDIN\W", "", "Views", "PATH", TestHost.BinPath("PWAddin.dll"), "OBJECT", "AddinKernel.PWAddin", "State", "1", "Manufacturer", "QuaneVel")
        ' The entry point's ADDIN value "W" names the add-in key written just above, which is how
        ' the entry point is tied to its add-in; its default value "EP" is the caption the
        ' wizard's list shows.
        TestHost.WriteKey(QuaneVel.LocalMachineRegistryPath & EntryKey, "", "EP", "ADDIN", "W", "UITYPE", "7", "CONFIGSTRING", "E", "WINDOWTYPE", "MDI")
        ' Loads the add-in under the same name as its registry key, so the wizard finds it already
        ' loaded.
        modAddins.LoadAddin(New clsAddinDesc("W", QuaneVel.LocalMachineRegistryPath, "W", 0))
    End Sub

    ' Runs the wizard for commandline; pick(grid) acts in the dialog (Nothing: no dialog expected).
    ' Returns the captions of the windows opened.
    Private Shared Function RunWizard(ByVal commandline As String, ByVal pick As Action(Of frmStartup)) As List(Of String)
        ' The window collection is read from index before + 1 up to Count, so only windows opened
        ' by this run are returned.
        Dim before As Integer = PWPOWindowCol.Count
        Dim timer As New Timer With {.Interval = 100}
        ' A WinForms timer ticks only while messages are pumped, so the handler can find the
        ' dialog only while ShowStartUpWizard is running its message loop.
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If TypeOf f Is frmStartup Then
                        ' Stopped before pick runs, so a later tick cannot call pick a second time
                        ' while the dialog is still open.
                        timer.Stop()
                        pick(CType(f, frmStartup))
                        Exit For
                    End If
                Next
            End Sub
        ' With pick Nothing the timer never starts, so pick is never invoked and the wizard must
        ' finish without user action.
        If pick IsNot Nothing Then timer.Start()
        ProgramParameterShowStartupWizard.Value = True
        Call New clsStartupWizard(New clsCmdLine(commandline, False)).ShowStartUpWizard(New String() {"", "", "", "", "", ""})
        ' Stops the timer even if no dialog appeared, so it cannot fire during a later run.
        timer.Stop()
        ' Processes pending messages before the window collection is read.
        Application.DoEvents()
        Dim captions As New List(Of String)
        For i As Integer = before + 1 To PWPOWindowCol.Count
            captions.Add(PWPOWindowCol.Item(i).Caption)
        Next
        Return captions
    End Function

    ' A click on a row of the wizard's add-in list.
    Private Shared Sub ClickRow(ByVal dialog As frmStartup, ByVal row As Integer)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = dialog.gridAddins
        ' OnMouseDown is protected, so it is called through reflection; y = row * default row
        ' height + 5 lands 5 px below the row's top edge, e.g. row 1 with 20-px rows gives y 25.
        ' This assumes default row heights and no scrolling.
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5, row * grid.Rows.DefaultSize + 5, 0)})
    End Sub

    <Fact>
    Public Sub TheWizardListsTheAddinsItemsAndEntryPointsAndOpensThePickedOne()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Try
                Register()
                Dim rows As New List(Of String)
                Dim opened As List(Of String) = RunWizard("",
                    Sub(dialog)
                        For i As Integer = 0 To dialog.gridAddins.Rows.Count - 1
                            rows.Add(CStr(dialog.gridAddins.Rows(i)(0)))
                        Next
                        ClickRow(dialog, 1)
                    End Sub)
                ' Two rows: the add-in's own item first, then the entry point by its caption.
                Assert.Equal(New String() {"Ansichten-Info...", "EP"}, rows.ToArray())
                ' Clicking row 1, the entry point, opened its info window.
                Assert.Contains("Ansichten - Info", opened)
            Finally
                Registry.LocalMachine.DeleteSubKeyTree(QuaneVel.LocalMachineRegistryPath & EntryKey)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AnEntryPointOnTheCommandLineOpensItsWindowAndManuFiltersTheWizard()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Try
                Register()
                Assert.Contains("Ansichten - Info", RunWizard("/EP={E1}", Nothing))

                ' -1 tells a dialog that never appeared apart from one with zero rows.
                Dim count As Integer = -1
                ' No registered add-in has this Manufacturer, so the list is empty; closing the
                ' dialog lets ShowStartUpWizard return.
                RunWizard("/MANU=Acme", Sub(dialog)
                                            count = dialog.gridAddins.Rows.Count
                                            dialog.Close()
                                        End Sub)
                Assert.Equal(0, count)
                ' Matches the Manufacturer written by Register, so both rows are listed again.
                RunWizard("/MANU=QuaneVel", Sub(dialog)
                                                count = dialog.gridAddins.Rows.Count
                                                dialog.Close()
                                            End Sub)
                Assert.Equal(2, count)
            Finally
                Registry.LocalMachine.DeleteSubKeyTree(QuaneVel.LocalMachineRegistryPath & EntryKey)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AnEntryPointOnTheCommandLineFindsItsAddinRegisteredUnderTheFramesKey()
        Dim id As String = "{A7C1D2E3-0000-4F00-9A00-000000000000}"
        ' Registers the add-in under a key named by its id.
        TestHost.WriteKey(QuaneVel.LocalMachineRegistryPath & "PWADDIN\" & id, "", "Views", "PATH", TestHost.BinPath("PWAddin.dll"), "OBJECT", "AddinKernel.PWAddin", "State", "1")
        TestHost.WriteKey(QuaneVel.LocalMachineRegistryPath & EntryKey, "", "EP", "ADDIN", id, "UITYPE", "7", "CONFIGSTRING", "E", "WINDOWTYPE", "MDI")
        ' The add-in's id as the frame's discovery takes it: the key's name as the registry gives it back.
        Dim section As String = Array.Find(Registry.LocalMachine.OpenSubKey(QuaneVel.LocalMachineRegistryPath & "PWADDIN").GetSubKeyNames(), Function(n) String.Compare(n, id, True) = 0)
        Try
            ' The session starts with the entry point on the command line and the add-in described
            ' by the key name found above.
            Using app As New AppSession("/EP={E1}", New clsAddinDesc(section, QuaneVel.LocalMachineRegistryPath, section, 0))
                ' The window opened last is the entry point's.
                Assert.Equal("Ansichten - Info", PWPOWindowCol.Item(PWPOWindowCol.Count).Caption)
                ' No message mentioning the add-in means the entry point resolved it.
                Assert.DoesNotContain(app.Messages, Function(m) m.Contains("Addin"))
            End Using
        Finally
            Registry.LocalMachine.DeleteSubKeyTree(QuaneVel.LocalMachineRegistryPath & EntryKey)
        End Try
    End Sub
End Class
