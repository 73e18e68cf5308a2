Imports PWID

''' <summary>Device jobs through the running frame and the kernel stand-in.</summary>
Public Class DeviceJobTests

    ''' <summary>
    ''' Returns the first catalogue window in the 1-based collection, or Nothing when none is open.
    ''' </summary>
    Private Shared Function CatalogueWindow() As frmDeviceCatalogue
        For i As Integer = 1 To PWPOWindowCol.Count
            If TypeOf PWPOWindowCol.Item(i) Is frmDeviceCatalogue Then Return CType(PWPOWindowCol.Item(i), frmDeviceCatalogue)
        Next
        Return Nothing
    End Function

    ' What the catalogue view does when the user picks an entry.
    Private Shared Sub PickCatalogueEntry(ByVal index As Integer)
        ' Calls the kernel's selection method directly with the 1-based catalogue entry, so no
        ' click in the view is needed.
        CType(PWBO, PWBO.Kernel).SelectCatalogueNode(PWBO.Catalogue.Item(index))
    End Sub

    <Fact>
    Public Sub TheCatalogueWindowAddsDevicesWhereTheirProtocolFits()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Dim catalogue As frmDeviceCatalogue = CatalogueWindow()
            Assert.NotNull(catalogue)

            ' A field device needs a parent that supports its protocol.
            PickCatalogueEntry(2)
            ' No project node is selected, so there is no parent that could carry the field
            ' device.
            Assert.False(catalogue.btAdd.Enabled)

            ' The communication device needs none: it goes to the top.
            PickCatalogueEntry(1)
            Assert.True(catalogue.btAdd.Enabled)
            ' The project was empty, so the new communication device becomes Collection.Item(1).
            catalogue.btAdd.PerformClick()
            Dim hart As IQuaneVelProjectNode = PWBO.Project.Collection.Item(1)

            ' Selecting the communication device makes it the parent for the field entry that is
            ' picked next.
            PWBO.SelectedProjectNode = hart
            PickCatalogueEntry(2)
            Assert.True(catalogue.btAdd.Enabled)
            catalogue.btAdd.PerformClick()
            Assert.Equal(1, hart.Childs.Count)

            ' A field device supports no protocol, so nothing fits under it.
            PWBO.SelectedProjectNode = hart.Childs.Item(1)
            ' Only the selection changes here, and entry 2 stays picked, yet the Add button is
            ' updated from that change alone.
            Assert.False(catalogue.btAdd.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AReadOnlyUserCannotAddFromTheCatalogue()
        Dim host As New TestHost
        ' The role is written before the session opens. The Finally block writes "4" back so that
        ' later tests keep full rights.
        TestHost.WriteKey(QuaneVel.LocalMachineRegistryPath & "PWBO", "UserRole", "1")
        Try
            Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
                PickCatalogueEntry(1)
                ' Entry 1 fits at the top level, as shown above, so the disabled button here comes
                ' from the role alone.
                Assert.False(CatalogueWindow().btAdd.Enabled)
            End Using
        Finally
            TestHost.WriteKey(QuaneVel.LocalMachineRegistryPath & "PWBO", "UserRole", "4")
        End Try
    End Sub

    <Fact>
    Public Sub AConnectedDeviceIsNotRemovedAndTheWholeProjectConnects()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            ' AddDevice returns the new node's id. That id is passed as the parent of the field
            ' device on the next line.
            Dim hart As String = app.AddDevice("", 1)
            Dim pt As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(app.AddDevice(hart, 2))
            ' The preset answer replies to every message box without a dialog and records the text
            ' in app.Messages.
            app.Answer = QuaneVelEnumMessageReturn.MessageOK

            ' Passing Nothing connects the whole project, which also brings the child field device
            ' online.
            modUseCase.ConnectDevice(Nothing)
            Assert.Equal(QuaneVelEnumNodeOnlineState.Connected, pt.OnlineState)
            modUseCase.DeleteDevice(pt, True)
            Assert.Equal(2, app.Messages.Count)
            ' The node is still found, so deleting a connected device was refused. Two messages
            ' were recorded by this point.
            Assert.NotNull(PWBO.Project.GetProjectNode(pt.id))

            ' Disconnecting the parent also takes its field device offline.
            modUseCase.DisconnectDevice(PWBO.Project.GetProjectNode(hart))
            Assert.Equal(QuaneVelEnumNodeOnlineState.NotConnected, pt.OnlineState)
            modUseCase.DeleteDevice(pt, True)
            Assert.Null(PWBO.Project.GetProjectNode(pt.id))
        End Using
    End Sub

    <Fact>
    Public Sub ACopiedDeviceIsPastedUnderAnotherParent()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Dim first As String = app.AddDevice("", 1)
            Dim second As String = app.AddDevice("", 1)
            Dim pt As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(app.AddDevice(first, 2))

            ' Copies the field device into the clipboard, and the call returns True.
            Assert.True(DirectCast(PWBO.Clipboard, IQuaneVelProjectInt).AddProjectNode(pt))
            ' Pastes the clipboard's selected node under the second communication device.
            modUseCase.AddClipboardDevice(PWBO.Project.GetProjectNode(second), PWBO.SelectedClipboardNode)

            Assert.Equal(1, PWBO.Project.GetProjectNode(second).Childs.Count)
            ' The check compares catalogue ids, not node ids, because the pasted copy is a new
            ' node made from the same catalogue entry.
            Assert.Equal(pt.CatalogueObject.id, PWBO.Project.GetProjectNode(second).Childs.Item(1).CatalogueObject.id)
        End Using
    End Sub

    <Fact>
    Public Sub AnErrorMakesTheIndicatorBlinkUntilAcknowledged()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            ' With no error recorded, the indicator's timer is off.
            Assert.False(MainForm.timError.Enabled)
            PWBOError.Add(PWPO, "device does not answer")
            Assert.True(MainForm.timError.Enabled)
            PWBOError.Acknowledge()
            Assert.False(MainForm.timError.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub WritingToADeviceAsksFirstAndCancelLeavesItAlone()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Dim hart As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(app.AddDevice("", 1))
            app.Answer = QuaneVelEnumMessageReturn.MessageCancel
            ' Answering Cancel ends the job after its single question, and the device stays
            ' offline.
            modUseCase.DownloadDevice(hart, True)
            Assert.Single(app.Messages)
            Assert.Equal(QuaneVelEnumNodeOnlineState.NotConnected, hart.OnlineState)

            app.Answer = QuaneVelEnumMessageReturn.MessageOK
            modUseCase.DownloadDevice(hart, True)
            ' Answering OK lets the download go ahead, and the device ends up Connected.
            Assert.Equal(QuaneVelEnumNodeOnlineState.Connected, hart.OnlineState)
        End Using
    End Sub

    ' The menu the frame builds when the add-in's plant view asks for it (ShowPlantMenu).
    Private Shared Function PlantMenu(ByVal node As IQuaneVelPlantNode3) As ToolStripItemCollection
        ' SetPlantNodeMenu is not public, so it is called through reflection. It fills the items
        ' of a throwaway menu for the given node.
        Dim menu As New ContextMenuStrip
        GetType(frmMain).GetMethod("SetPlantNodeMenu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MainForm, New Object() {menu.Items, node})
        Return menu.Items
    End Function

    <Fact>
    Public Sub ThePlantMenuConnectsTheDevicesOfANodeAndAddsANode()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            ' The inner call adds the communication device at the top level, and the outer call
            ' adds field entry 2 under it.
            Dim pt As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(app.AddDevice(app.AddDevice("", 1), 2))
            Dim hart As IQuaneVelPlantNode3 = PWBO3.Plant.Collection.Item(1)

            PlantMenu(hart)(0).PerformClick()
            Assert.Equal(QuaneVelEnumNodeOnlineState.Connected, pt.OnlineState)
            ' A freshly built menu shows its first entry, the connect item, disabled once the
            ' devices are connected.
            Assert.False(PlantMenu(hart)(0).Enabled)

            Dim items As ToolStripItemCollection = PlantMenu(hart)
            ' The item second from the end adds a node. Afterwards the plant node has 2 children.
            items(items.Count - 2).PerformClick()
            Assert.Equal(2, hart.Children.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AnExchangedDeviceTakesTheEntryPickedForItsParent()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Dim pt As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(app.AddDevice(app.AddDevice("", 1), 2))
            ' This WinForms timer ticks on the GUI thread while the exchange shows its modal
            ' picker. It waits until the list holds 2 entries, then picks one.
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms
                        Dim picker As frmNewModule = TryCast(f, frmNewModule)
                        If picker IsNot Nothing AndAlso picker.lsvDevice.Items.Count = 2 Then
                            timer.Stop()
                            ' Items are 0-based, so index 1 is the second entry in the list.
                            picker.lsvDevice.Items(1).Selected = True
                            picker.btOk.PerformClick()
                            Exit For
                        End If
                    Next
                End Sub
            timer.Start()
            ' Takes up a quit message the session's start left, which would end the picker at once.
            Application.DoEvents()

            ' The call blocks in the modal picker until the timer clicks OK.
            Assert.True(PWPO.ExchangeProjectNode(pt, clsGuid.GetGuid()))
            ' The second picker entry corresponds to catalogue entry 3 (catalogue indexes are
            ' 1-based).
            Assert.Equal(PWBO.Catalogue.Item(3).id, pt.CatalogueObject.id)
            Assert.Single(app.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub TheProjectScanEndsByItselfWhenACommunicationDeviceHasFieldDevices()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Dim hart As String = app.AddDevice("", 1)
            app.AddDevice(hart, 2)
            app.AddDevice(hart, 3)
            Dim cancelled As Boolean = False
            ' Acts as a guard: if the scan is still running after 5 seconds, the timer cancels it,
            ' which sets cancelled and fails the test.
            Dim timer As New Timer With {.Interval = 5000}
            AddHandler timer.Tick, Sub()
                                       timer.Stop()
                                       cancelled = modUseCase.CancelDiagnosisUpdate()
                                   End Sub
            timer.Start()
            ' The click handler is private, so it is invoked by reflection. It returns only when
            ' the scan is over, and the message loop keeps the timer working meanwhile.
            GetType(frmMain).GetMethod("mnProjDiagnoseScan_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MainForm, New Object() {Nothing, EventArgs.Empty})
            ' Stopped so that a late tick cannot cancel anything after the scan has returned.
            timer.Stop()
            Assert.False(cancelled)
            Assert.False(PWBO.IsActive)
        End Using
    End Sub

    Private Shared Function DeviceStateEntry(ByVal node As IQuaneVelProjectNode) As ToolStripItem
        Dim menu As New ContextMenuStrip
        ' SetDeviceMenu is called through reflection with the item collection, the node and False.
        GetType(frmMain).GetMethod("SetDeviceMenu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MainForm, New Object() {menu.Items, node, False})
        For Each item As ToolStripItem In menu.Items
            ' Calling Equals on the literal returns False for a Tag that is Nothing or not a
            ' string, so no cast is needed.
            If "{17586BB7-2793-444e-B3BD-C76DBC17B585}".Equals(item.Tag) Then Return item
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub TheDeviceStateOfAConnectedFieldDeviceIsRead()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Dim hart As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(app.AddDevice("", 1))
            Dim pt As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(app.AddDevice(hart.id, 2))
            Assert.False(DeviceStateEntry(pt).Enabled)

            ' Connects the parent directly through the project interface, without a message box.
            CType(PWBO.Project, IQuaneVelProject4).ConnectNode(hart.id, True, False)
            Dim updated As New List(Of IQuaneVelProjectNode)
            ' Records every node that a diagnosis update reports.
            AddHandler CType(PWBO, IQuaneVelDiagnosis).OnDiagnosisUpdate, Sub(sender As Object, e As IOnDiagnosisUpdateEventArgs) updated.Add(e.Node)
            DeviceStateEntry(pt).PerformClick()
            ' Polls up to 100 times with 10 ms sleeps, roughly one second, pumping messages so the
            ' read can finish.
            For i As Integer = 1 To 100
                If Not PWBO.IsActive Then Exit For
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Next
            Assert.False(PWBO.IsActive)
            ' Exactly one update arrives, and it is for the field device, not its parent.
            Assert.Equal({pt}, updated)
        End Using
    End Sub
End Class
