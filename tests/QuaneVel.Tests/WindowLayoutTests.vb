Imports PWID

''' <summary>Window layouts the frame saves at exit and profile names (frmProfile).</summary>
Public Class WindowLayoutTests

    ''' <summary>
    ''' The UiTypInfo that identifies the project window.
    ''' </summary>
    Private Const ProjectWindow As String = "{6CFE2534-1F78-4b30-AC8F-0A89CAAD974E}"

    ''' <summary>
    ''' Returns the first window of the project window's type, or Nothing.
    ''' </summary>
    Private Shared Function ProjectWindowOpen() As IQuaneVelWindow
        For i As Integer = 1 To PWPOWindowCol.Count
            If PWPOWindowCol.Item(i).UiTypInfo = ProjectWindow Then Return PWPOWindowCol.Item(i)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub TheDockingLayoutSavedAtExitComesBackUnlessTheDefaultViewIsAsked()
        ' Starting from the default layout makes the layout saved at exit this test's own; Finally
        ' resets it for the others.
        AppSession.UseDefaultLayout()
        Try
            Using app As New AppSession("")
                ' Tabbed view is set before the project panel is closed, so the closed panel is
                ' what the exit layout records.
                MainForm.SetClassicView(False)
                ' What the close box of the docked panel does.
                Assert.True(ProjectWindowOpen().Unload())
                Assert.Null(ProjectWindowOpen())
            End Using
            ' Without /DEFAULTVIEW the layout saved at the last exit applies, so the project
            ' window stays closed.
            Using app As New AppSession("")
                Assert.Null(ProjectWindowOpen())
            End Using
            ' /DEFAULTVIEW ignores the saved layout and opens the project window again.
            Using app As New AppSession("/DEFAULTVIEW")
                Assert.NotNull(ProjectWindowOpen())
            End Using
        Finally
            AppSession.UseDefaultLayout()
        End Try
    End Sub

    <Fact>
    Public Sub AProfileNeedsANameAndReplacesAnotherOnlyWhenTheUserAgrees()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            ' An existing profile whose name differs only in case from the one typed below.
            ProfileCol.Add("Mit PT101")
            Dim dialog As New frmProfile(ProfileDialogType.prfdAddModify)
            Dim okWithoutName As Boolean = True
            Dim stillOpen As Boolean = False
            ' ShowProfileDialog blocks, so a timer acts during its message loop. Ticks before the
            ' dialog is visible are ignored.
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    If Not dialog.Visible Then Return
                    timer.Stop()
                    ' An empty name must disable OK.
                    dialog.txtEditProfile.Text = ""
                    okWithoutName = dialog.btOk.Enabled
                    ' A name that differs only in case counts as the existing one. OK raises one
                    ' message, which the TestHost handler refuses, and the dialog stays open until
                    ' Cancel.
                    dialog.txtEditProfile.Text = "mit pt101"
                    dialog.btOk.PerformClick()
                    stillOpen = dialog.Visible
                    dialog.btCancel.PerformClick()
                End Sub
            timer.Start()
            Application.DoEvents()

            Dim name As String = "unchanged"
            ' Cancel returns False and leaves the name argument untouched.
            Assert.False(dialog.ShowProfileDialog(name))
            Assert.False(okWithoutName)
            Assert.True(stillOpen)
            Assert.Single(app.Messages)
            Assert.Equal("unchanged", name)
        End Using
    End Sub

    ''' <summary>
    ''' Counts the windows whose Source is a project node and whose style is the one asked for.
    ''' </summary>
    Private Shared Function DeviceWindows(ByVal style As frmPWStdForm.PWWinStyle) As Integer
        Dim count As Integer = 0
        For i As Integer = 1 To PWPOWindowCol.Count
            Dim window As frmPWStdForm = TryCast(PWPOWindowCol.Item(i), frmPWStdForm)
            If window IsNot Nothing AndAlso TypeOf window.Source Is IQuaneVelProjectNode AndAlso window.CurrentPWWinStyle = style Then count += 1
        Next
        Return count
    End Function

    <Fact>
    Public Sub TheWindowMenuSwitchesDeviceWindowsBetweenTabsAndClassicWindowsAndClosesThem()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            MainForm.SetClassicView(False)
            ' A child under a parent, each given an edit window.
            app.AddDevice(app.AddDevice("", 1), 2)
            For i As Integer = 1 To PWBO.Project.Collection.Count
                PWPOUiKernel.DoProjectNodeAction(PWBO.Project.Collection.Item(i), QuaneVelEnumUserinterfaceType.cintUIT_EditWindow, "")
            Next
            Assert.Equal(2, DeviceWindows(frmPWStdForm.PWWinStyle.pwsTabbedMDI))

            ' Each click toggles the style, so two clicks return to tabs.
            MainForm.mnMDISwitch_Click(Nothing, EventArgs.Empty)
            Assert.Equal(2, DeviceWindows(frmPWStdForm.PWWinStyle.pwsClassicMDI))
            MainForm.mnMDISwitch_Click(Nothing, EventArgs.Empty)
            Assert.Equal(2, DeviceWindows(frmPWStdForm.PWWinStyle.pwsTabbedMDI))

            ' Takes up a quit message the session's start left, which would end the unload dialogs.
            Application.DoEvents()
            ' Closing all must leave no device window.
            MainForm.mnCloseAll_Click(Nothing, EventArgs.Empty)
            Assert.Equal(0, DeviceWindows(frmPWStdForm.PWWinStyle.pwsTabbedMDI))
        End Using
    End Sub

    <Fact>
    Public Sub AddinWindowsOpenAtExitComeBackOnceEachInTheirSavedOrder()
        AppSession.UseDefaultLayout()
        Dim basepath As String = New clsQuaneVel().LocalMachineRegistryPath
        Dim id As String = "{A7C1D2E3-0000-4F00-9A00-000000000000}"
        ' The add-in is registered before both sessions, so each of them loads it.
        TestHost.WriteKey(basepath & "PWADDIN\" & id, "", "Views", "PATH", TestHost.BinPath("PWAddin.dll"), "OBJECT", "AddinKernel.PWAddin", "State", "1")
        Dim desc As New clsAddinDesc(id, basepath, id, 0)
        Try
            Using app As New AppSession("", desc)
                Dim addin As IQuaneVelAddinKernel = CType(ADDINCol.Item(id), clsAddinWrapper).Addin
                ' Opens the control window with PLANT, then the info window with an empty string,
                ' in that order.
                PWPO.ShowWindow(addin, QuaneVelEnumUserinterfaceType.CTRL_Window, "PLANT")
                PWPO.ShowWindow(addin, QuaneVelEnumUserinterfaceType.UT_INFO, "")
            End Using
            ' The second session restores the add-in windows from the layout saved at the first
            ' session's exit.
            Using app As New AppSession("", desc)
                Dim pages As New List(Of String)
                ' Pages that do not hold a frmPWStdForm are listed as "none", so an extra or
                ' unknown page makes the comparison fail.
                For Each page As Crownwood.DotNetMagic.Controls.TabPage In MainForm.TabbedMDIContainer.FirstLeaf.TabControl.TabPages
                    Dim window As frmPWStdForm = TryCast(MainForm.GetControlForTabPage(page), frmPWStdForm)
                    pages.Add(If(window Is Nothing, "none", window.UiTypInfo))
                Next
                ' Exactly two pages, in the order they were opened, so neither window came back
                ' twice.
                Assert.Equal({"PLANT", ""}, pages)
            End Using
        Finally
            AppSession.UseDefaultLayout()
        End Try
    End Sub

    <Fact>
    Public Sub TheFirstClickOnTheViewEntryClosesTheProjectWindowOpenedAtStart()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Assert.NotNull(ProjectWindowOpen())
            ' The first click closes the window that was opened at start rather than opening
            ' another one.
            MainForm.mnProjectWindow_Click(Nothing, EventArgs.Empty)
            Assert.Null(ProjectWindowOpen())
        End Using
    End Sub

    <Fact>
    Public Sub TheDockingDataRecordsADockedWindowWithoutSource()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Dim errors As Integer = PWBOError.ErrorCount
            ' A window with a new id and no Source is added as docked content.
            Dim window As Control = New frmPWStdForm(clsGuid.GetGuid(), True, True, False)
            MainForm.AddContent(window, New ControlInfo(False), "nosource", "", Nothing)
            Dim text As New StringWriter
            Using xmlWr As New Xml.XmlTextWriter(text)
                ' Writes the docking data for every content item.
                clsProfile.OnSaveDockingCustomData(xmlWr)
            End Using

            Assert.Equal(errors, PWBOError.ErrorCount)
            Dim doc As New Xml.XmlDocument
            doc.LoadXml(text.ToString())
            ' One DockableWindow element per content item, the sourceless window included, and no
            ' error logged.
            Assert.Equal(MainForm.DockManager.Contents.Count, doc.GetElementsByTagName("DockableWindow").Count)
        End Using
    End Sub
End Class
