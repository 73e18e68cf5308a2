Imports PWID

''' <summary>Profiles: what a profile captures comes back when it is loaded.</summary>
Public Class ProfileTests

    ''' <summary>
    ''' Matches the window whose Source is this very node object, or returns Nothing when none is
    ''' open.
    ''' </summary>
    Private Shared Function DeviceWindow(ByVal node As IQuaneVelProjectNode) As IQuaneVelWindow
        For i As Integer = 1 To PWPOWindowCol.Count
            If PWPOWindowCol.Item(i).Source Is node Then Return PWPOWindowCol.Item(i)
        Next
        Return Nothing
    End Function

    ' Lets the frame's queued work run until condition holds (at most two seconds).
    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        ' 100 rounds of 20 ms make the two-second limit. On timeout it simply returns, and the
        ' assertions that follow report the failure.
        For i As Integer = 1 To 100
            If condition() Then Exit For
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub

    <Fact>
    Public Sub AProfileSavedWithTheProjectReopensItsWindowsAndConnectsItsDevices()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pw4")
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            ' Tabbed windows: capturing the classic layout needs a call Mono does not offer.
            MainForm.SetClassicView(False)
            app.AddDevice("", 1)
            Dim node As IQuaneVelProjectNode = PWBO.Project.Collection.Item(1)
            ' The window is opened and the device connected before capturing, so the profile holds
            ' both.
            PWPOUiKernel.DoProjectNodeAction(node, QuaneVelEnumUserinterfaceType.cintUIT_EditWindow, "")
            CType(PWBO.Project, IQuaneVelProject4).ConnectNode(node.id, False, False)
            Assert.NotNull(DeviceWindow(node))
            ' The profile captured here is stored in the project file by the save that follows.
            ProfileCol.Add("P1").CaptureProfile()
            Assert.True(PWBOAction.SaveProject(file))
        End Using
        ' A new session on the same file starts without the device's window, as the Null check
        ' confirms.
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            MainForm.SetClassicView(False)
            Assert.True(PWBOAction.OpenProject(file, QuaneVelEnumSaveMode.VersionMode_Login))
            Dim node As IQuaneVelProjectNode = PWBO.Project.Collection.Item(1)
            Assert.Null(DeviceWindow(node))

            ' Loading reopens the window and reconnects the device through queued work, so the
            ' test waits before asserting.
            Assert.True(ProfileCol.LoadProfile("P1"))
            WaitFor(Function() DeviceWindow(node) IsNot Nothing AndAlso node.OnlineState = QuaneVelEnumNodeOnlineState.Connected)
            Assert.NotNull(DeviceWindow(node))
            Assert.Equal(QuaneVelEnumNodeOnlineState.Connected, node.OnlineState)
        End Using
    End Sub

    <Fact>
    Public Sub LoadingAProfileClosesTheWindowsItDoesNotHold()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            MainForm.SetClassicView(False)
            ' One parent device with two children.
            Dim hart As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(app.AddDevice("", 1))
            Dim pressure As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(app.AddDevice(hart.id, 2))
            Dim temperature As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(app.AddDevice(hart.id, 3))
            PWPOUiKernel.DoProjectNodeAction(temperature, QuaneVelEnumUserinterfaceType.cintUIT_EditWindow, "")
            ' "Zwei" holds only temperature's window and no connection.
            ProfileCol.Add("Zwei").CaptureProfile()
            ' Temperature's window is then closed, pressure's is opened and the parent connected,
            ' and this state is captured as "Eins".
            Assert.True(DeviceWindow(temperature).Unload())
            PWPOUiKernel.DoProjectNodeAction(pressure, QuaneVelEnumUserinterfaceType.cintUIT_EditWindow, "")
            CType(PWBO.Project, IQuaneVelProject4).ConnectNode(hart.id, False, False)
            ProfileCol.Add("Eins").CaptureProfile()
            ' Disconnecting means that loading "Eins" has to connect the parent again.
            CType(PWBO.Project, IQuaneVelProject4).DisconnectNode(hart.id, False)

            ' Loading "Zwei" must close pressure's window, which it does not hold, and reopen
            ' temperature's window, with no message shown.
            Assert.True(ProfileCol.LoadProfile("Zwei"))
            WaitFor(Function() DeviceWindow(temperature) IsNot Nothing AndAlso DeviceWindow(pressure) Is Nothing)
            Assert.Null(DeviceWindow(pressure))
            Assert.NotNull(DeviceWindow(temperature))
            Assert.Empty(app.Messages)

            ' "Eins" brings pressure's window back and reconnects the parent.
            Assert.True(ProfileCol.LoadProfile("Eins"))
            WaitFor(Function() DeviceWindow(pressure) IsNot Nothing AndAlso hart.OnlineState = QuaneVelEnumNodeOnlineState.Connected)
            Assert.NotNull(DeviceWindow(pressure))
            Assert.Equal(QuaneVelEnumNodeOnlineState.Connected, hart.OnlineState)
        End Using
    End Sub
End Class
