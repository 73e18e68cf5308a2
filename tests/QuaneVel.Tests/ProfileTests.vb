Imports PWID

''' <summary>Profiles: what a profile captures comes back when it is loaded.</summary>
Public Class ProfileTests

    Private Shared Function DeviceWindow(ByVal node As IQuaneVelProjectNode) As IQuaneVelWindow
        For i As Integer = 1 To PWPOWindowCol.Count
            If PWPOWindowCol.Item(i).Source Is node Then Return PWPOWindowCol.Item(i)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ALoadedProfileReopensItsWindowsAndConnectsItsDevices()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            ' Tabbed windows: capturing the classic layout needs a call Mono does not offer.
            MainForm.SetClassicView(False)
            app.AddDevice("", 1)
            Dim node As IQuaneVelProjectNode = PWBO.Project.Collection.Item(1)
            Dim project As IQuaneVelProject4 = CType(PWBO.Project, IQuaneVelProject4)
            PWPOUiKernel.DoProjectNodeAction(node, QuaneVelEnumUserinterfaceType.cintUIT_EditWindow, "")
            project.ConnectNode(node.id, False, False)
            Assert.NotNull(DeviceWindow(node))
            ProfileCol.Add("P1").CaptureProfile()

            DeviceWindow(node).Unload()
            project.DisconnectNode(node.id, False)
            Application.DoEvents()
            Assert.Null(DeviceWindow(node))

            Assert.True(ProfileCol.LoadProfile("P1"))
            For i As Integer = 1 To 100
                If DeviceWindow(node) IsNot Nothing AndAlso node.OnlineState = QuaneVelEnumNodeOnlineState.Connected Then Exit For
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Next
            Assert.NotNull(DeviceWindow(node))
            Assert.Equal(QuaneVelEnumNodeOnlineState.Connected, node.OnlineState)
        End Using
    End Sub
End Class
