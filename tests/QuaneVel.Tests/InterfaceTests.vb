Imports PWID

''' <summary>The frame's interface for add-ins (clsPWPO) as the running program hands it to them.</summary>
Public Class InterfaceTests

    ''' <summary>A caller of the interface: it records the window collection's and the UI
    ''' kernel's events, refuses parameter changes when told to, and ends each action it is
    ''' given at once unless told to hold it.</summary>
    Private Class Caller
        Implements IQuaneVelDescriptor, IQuaneVelWindowCollectionEvents, IQuaneVelUIKernelEvents3, IQuaneVelProgramParameterEvents,
            IQuaneVelAsyncActionProvider, IQuaneVelAsyncActionProviderCollection

        ''' <summary>
        ''' These lists record the index values from OnAdd and OnRemove in the order they arrive.
        ''' </summary>
        Public ReadOnly Added As New List(Of Object)
        Public ReadOnly Removed As New List(Of Object)
        ''' <summary>
        ''' Holds one refid for each StartAction call, so each provider run adds one entry.
        ''' </summary>
        Public ReadOnly Actions As New List(Of String)
        ''' <summary>
        ''' Read by SetParameterValid. When it is True, every proposed parameter change is refused.
        ''' </summary>
        Public Refuse As Boolean
        ''' <summary>
        ''' Set by OnStartAsyncAction to the refid and the result, for example "{A} True". The tests
        ''' poll until it is no longer Nothing.
        ''' </summary>
        Public Ended As String
        ''' <summary>
        ''' When it is True, StartAction leaves the action running, and the test must end it later
        ''' through Events.
        ''' </summary>
        Public Hold As Boolean
        ''' <summary>
        ''' The events object from the most recent StartAction, kept so that a held action can be
        ''' ended from outside.
        ''' </summary>
        Public Events As IQuaneVelAsyncActionEvents

        Public ReadOnly Property id() As String Implements IQuaneVelDescriptor.id
            Get
                ' Every Caller instance returns this same id.
                Return "{C0FFEE00-0000-4000-8000-000000000001}"
            End Get
        End Property

        Public ReadOnly Property typ() As QuaneVelEnumObjectTyp Implements IQuaneVelDescriptor.typ
            Get
                Return QuaneVelEnumObjectTyp.QuaneVelEnumObjectTypAddin
            End Get
        End Property

        Public ReadOnly Property version() As String Implements IQuaneVelDescriptor.version
            Get
                Return "1"
            End Get
        End Property

        Public Sub OnAdd(ByVal index As Object) Implements IQuaneVelWindowCollectionEvents.OnAdd
            Added.Add(index)
        End Sub

        Public Sub OnRemove(ByVal index As Object) Implements IQuaneVelWindowCollectionEvents.OnRemove
            Removed.Add(index)
        End Sub

        Public Sub OnStartAsyncAction(ByVal refid As String, ByVal success As Boolean) Implements IQuaneVelUIKernelEvents3.OnStartAsyncAction
            Ended = refid & " " & success.ToString()
        End Sub

        Public Sub OnShowPlantNodeMenu(ByVal seqid As String, ByVal item As IQuaneVelMenuItem) Implements IQuaneVelUIKernelEvents3.OnShowPlantNodeMenu
        End Sub

        Public Sub OnSetParameter(ByVal xmlstream As String) Implements IQuaneVelProgramParameterEvents.OnSetParameter
        End Sub

        Public Function SetParameterValid(ByVal xmlstream As String) As Boolean Implements IQuaneVelProgramParameterEvents.SetParameterValid
            Return Not Refuse
        End Function

        Public Function StartAction(ByVal refid As String, ByVal events As IQuaneVelAsyncActionEvents) As Boolean Implements IQuaneVelAsyncActionProvider.StartAction
            Actions.Add(refid)
            Me.Events = events
            ' When not held, the action ends at once with success, before StartAction returns.
            If Not Hold Then events.OnEndAction(refid, True)
            Return True
        End Function

        Public Sub CancelAction(ByVal refid As String) Implements IQuaneVelAsyncActionProvider.CancelAction
        End Sub

        Public ReadOnly Property Caption() As String Implements IQuaneVelAsyncActionProvider.Caption
            Get
                Return "Aktion"
            End Get
        End Property

        ''' <summary>
        ''' Two providers are reported, and Item returns this same object for each, so one action
        ''' makes two StartAction calls.
        ''' </summary>
        Public ReadOnly Property Count() As Integer Implements IQuaneVelAsyncActionProviderCollection.Count
            Get
                Return 2
            End Get
        End Property

        Public Function Item(ByVal index As Object) As IQuaneVelAsyncActionProvider Implements IQuaneVelAsyncActionProviderCollection.Item
            Return Me
        End Function
    End Class

    ' Runs the message loop until done says so (at most five seconds).
    Private Shared Sub PumpUntil(ByVal done As Func(Of Boolean))
        ' The loop ends when done returns True or five seconds have passed, whichever comes first.
        Dim limit As Date = Now.AddSeconds(5)
        While Not done() AndAlso Now < limit
            ' Processing pending messages lets timers, queued calls and delayed disposal run while
            ' the test waits.
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    <Fact>
    Public Sub AVetoAnswersTheMessageBoxWithoutADialog()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            app.Answer = QuaneVelEnumMessageReturn.MessageYes
            ' The Caller is passed in as the object that asks the question.
            Dim answer As QuaneVelEnumMessageReturn = CType(PWPO, IQuaneVelUIKernel).ShowMessageBox(New Caller, "Weiter?", "Ansichten", QuaneVelEnumMessageTypes.YesNo)
            Assert.Equal(QuaneVelEnumMessageReturn.MessageYes, answer)
            ' Only the message text is recorded, not the caption.
            Assert.Equal({"Weiter?"}, app.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub AnAddinWindowIsShownCountedAndFoundByPositionAndId()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            ' Registers the add-in under the Views key with its library path, its object name and
            ' state "1", so that LoadAddin can find it.
            TestHost.WriteKey(QuaneVel.LocalMachineRegistryPath & "PWADDIN\Views", "", "Views", "PATH", TestHost.BinPath("PWAddin.dll"), "OBJECT", "AddinKernel.PWAddin", "State", "1")
            Dim addin As clsAddinWrapper = modAddins.LoadAddin(New clsAddinDesc("Views", QuaneVel.LocalMachineRegistryPath, "Views", 0))
            Dim caller As New Caller
            ' The sink is registered before the window is shown so that its OnAdd is recorded.
            PWPOWindowCol.AddEventSink(caller)
            Dim before As Integer = PWPOWindowCol.Count

            ' Returns the id of the new window.
            Dim id As String = PWPO.ShowWindow(addin.Addin, QuaneVelEnumUserinterfaceType.UT_INFO, "")

            Assert.Equal(before + 1, PWPOWindowCol.Count)
            ' The new window goes at the last position, and looking it up by id or by position
            ' gives the same object.
            Assert.Same(PWPOWindowCol.Item(id), PWPOWindowCol.Item(PWPOWindowCol.Count))
            Assert.Equal("Ansichten - Info", PWPOWindowCol.Item(id).Caption)
            Assert.Contains(id, caller.Added)
            PWPOWindowCol.RemoveEventSink(caller)
        End Using
    End Sub

    <Fact>
    Public Sub ABackgroundProgressIsDrivenAndLeavesTheCollectionWhenUnloaded()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Dim caller As New Caller
            PWPOWindowCol.AddEventSink(caller)
            Dim before As Integer = PWPOWindowCol.Count

            ' The Caller is the owner here. The returned id identifies the progress window in the
            ' collection.
            Dim id As String = PWPO.ShowNonModalProgressWindow(caller, "Arbeit")
            PWPOWindowCol.Item(id).OnProgress(50, "halb")
            Assert.Equal(before + 1, PWPOWindowCol.Count)
            ' Unload returns True and takes the window out of the collection, so the count drops
            ' back.
            Assert.True(PWPOWindowCol.Item(id).Unload())

            Assert.Equal(before, PWPOWindowCol.Count)
            ' Each sink list holds the id exactly once.
            Assert.Equal({CObj(id)}, caller.Added)
            Assert.Equal({CObj(id)}, caller.Removed)
            PWPOWindowCol.RemoveEventSink(caller)

            ' With the progress window off no control comes, and the unloaded window is done with.
            ProgramParameterShowProgressWindow.Value = False
            ' The cast works because the collection holds the progress window object itself.
            Dim quiet As clsNonModalProgressWindow = CType(PWPOWindowCol.Item(PWPO.ShowNonModalProgressWindow(caller, "Still")), clsNonModalProgressWindow)
            Assert.True(quiet.Unload())
            ' Disposal happens later in the message loop, so the test pumps messages until it has
            ' happened.
            PumpUntil(Function() quiet.IsDisposed)
            Assert.True(quiet.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub RemovingAnUnknownWindowTellsTheSinksAndKeepsTheCollection()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Dim caller As New Caller
            PWPOWindowCol.AddEventSink(caller)
            Dim before As Integer = PWPOWindowCol.Count

            ' This id matches no window in the collection.
            PWPO.RemoveWindow("{00000000-0000-0000-0000-000000000000}")

            Assert.Equal(before, PWPOWindowCol.Count)
            ' The sinks still receive one OnRemove, even though nothing left the collection.
            Assert.Single(caller.Removed)
            PWPOWindowCol.RemoveEventSink(caller)
        End Using
    End Sub

    <Fact>
    Public Sub SetParameterIsSavedUnlessASinkRefuses()
        ' Saving writes every parameter; the user's settings are put back afterwards.
        Dim settingsPath As String = New clsQuaneVel().CurrentUserRegistryPath & "Settings"
        ' A name-to-value snapshot of the user's settings, restored in the Finally block.
        Dim saved As New Dictionary(Of String, Object)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(settingsPath)
            For Each name As String In key.GetValueNames()
                saved(name) = key.GetValue(name)
            Next
        End Using
        Try
            ' This session has no /SANDBOX switch, so accepted parameters really are saved.
            Using app As New AppSession("/DEFAULTVIEW")
                Dim caller As New Caller With {.Refuse = True}
                Dim parameters As IQuaneVelProgramParameter = PWPO
                parameters.AddEventSink(caller)
                Dim before As Boolean = CBool(ProgramParameterShowProgressWindow.Value)
                Dim wizard As Boolean = CBool(ProgramParameterShowStartupWizard.Value)
                ' Flips both flags in the parameter XML by replacing the attribute prefix together
                ' with its digit. For example, showProgressWindow="1 becomes
                ' showProgressWindow="0.
                Dim changed As String = parameters.GetParameter().Replace("showProgressWindow=""" & If(before, "1", "0"), "showProgressWindow=""" & If(before, "0", "1")) _
                    .Replace("showStartupWizard=""" & If(wizard, "1", "0"), "showStartupWizard=""" & If(wizard, "0", "1"))

                ' The sink refuses, so SetParameter returns False and the value stays as it was.
                Assert.False(parameters.SetParameter(changed))
                Assert.Equal(before, CBool(ProgramParameterShowProgressWindow.Value))

                caller.Refuse = False
                Assert.True(parameters.SetParameter(changed))
                Assert.Equal(Not before, CBool(ProgramParameterShowProgressWindow.Value))
                Assert.Equal(Not wizard, CBool(ProgramParameterShowStartupWizard.Value))
                ' The stored text follows the new value: if before was True, the flag is now off
                ' and "NO" is stored.
                Assert.Equal(If(before, "NO", "YES"), CType(PWPO, IQuaneVelRegistry).KeySettings.GetValue("ShowProgressWindow"))
                parameters.RemoveEventSink(caller)
            End Using
        Finally
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(settingsPath)
                For Each name As String In key.GetValueNames()
                    ' Saved values are written back, and names that were not in the snapshot are
                    ' deleted.
                    If saved.ContainsKey(name) Then key.SetValue(name, saved(name)) Else key.DeleteValue(name)
                Next
            End Using
        End Try
    End Sub

    <Fact>
    Public Sub AnAsynchronousActionRunsEachProviderAndReportsTheResult()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Dim caller As New Caller
            CType(PWPO, IQuaneVelUIKernel3).AddEventSink3(caller)

            ' The Caller serves as the provider collection, and the call returns True.
            Assert.True(CType(PWPO, IQuaneVelUIKernel3).StartAsyncAction("{A}", "Zwei", caller))
            PumpUntil(Function() caller.Ended IsNot Nothing)

            ' Both providers are the same Caller, so the refid appears twice.
            Assert.Equal({"{A}", "{A}"}, caller.Actions)
            Assert.Equal("{A} True", caller.Ended)

            ' Cancel answered No: the dialog stays until the running action ends.
            caller.Hold = True
            ' Cleared so that the next PumpUntil waits for the end of action "{B}".
            caller.Ended = Nothing
            Dim asked As Boolean, openAfterNo As Boolean
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    Dim dialog As frmAsyncAction = Nothing
                    For Each form As Form In Application.OpenForms
                        If TypeOf form Is frmAsyncAction Then dialog = CType(form, frmAsyncAction)
                    Next
                    If Not asked Then
                        ' Until the dialog appears, each tick just returns and waits for the next
                        ' one.
                        If dialog Is Nothing Then Return
                        dialog.btCancel.PerformClick()
                        asked = True
                    Else
                        timer.Stop()
                        ' Records whether the dialog is still open with no result, after Cancel
                        ' was pressed and answered No.
                        openAfterNo = dialog IsNot Nothing AndAlso caller.Ended Is Nothing
                        caller.Hold = False
                        ' Ends the held action from outside, as a provider would once its work is
                        ' done.
                        caller.Events.OnEndAction("{B}", True)
                    End If
                End Sub
            timer.Start()
            ' The action is held, so only the timer can end it.
            CType(PWPO, IQuaneVelUIKernel3).StartAsyncAction("{B}", "Zwei", caller)
            PumpUntil(Function() caller.Ended IsNot Nothing)
            Assert.True(openAfterNo)
            Assert.Equal("{B} True", caller.Ended)
            CType(PWPO, IQuaneVelUIKernel3).RemoveEventSink3(caller)
        End Using
    End Sub

    <Fact>
    Public Sub InvokeFromAWorkerThreadRunsOnTheGuiThread()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Dim ran As Object = Nothing
            Dim worker As New Threading.Thread(
                Sub() ran = CType(PWPO, IQuaneVelGUIThreadInvoker).Invoke(New Func(Of Integer)(Function() Threading.Thread.CurrentThread.ManagedThreadId)))
            worker.Start()
            PumpUntil(Function() Not worker.IsAlive)

            ' The returned id equals the test thread's id, which shows the delegate ran on the GUI
            ' thread while the test pumped messages.
            Assert.Equal(Threading.Thread.CurrentThread.ManagedThreadId, ran)

            ' A window docked from a worker thread gets its content back.
            Dim content As Object = Nothing
            Dim docker As New Threading.Thread(
                Sub()
                    Try
                        ' Any exception is stored rather than thrown, so that the type check below
                        ' reports it instead of the worker thread dying.
                        content = MainForm.AddContent(Nothing, New ControlInfo(False), "worker", "", Nothing)
                    Catch ex As Exception
                        content = ex
                    End Try
                End Sub)
            docker.Start()
            PumpUntil(Function() Not docker.IsAlive)
            Assert.IsType(Of Crownwood.DotNetMagic.Docking.Content)(content)
        End Using
    End Sub

    <Fact>
    Public Sub AWindowUnloadedBeforeItWasEverShownIsDisposed()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            ' The window is created but never shown.
            Dim window As New frmUiWindow(clsGuid.GetGuid(), True)
            Assert.True(window.Unload())
            ' It is disposed at once, with no message pumping needed.
            Assert.True(window.IsDisposed)
        End Using
    End Sub
End Class
