' Restores the window layout stored in the current profile as an asynchronous load action of the
' host. Once RegisteredQuaneVelLoadAction is set, the host calls StartAction, which checks the
' profile and runs IntProcessAction through ProcessAction. That work runs directly on the thread
' that built the object and is queued to MainForm with BeginInvoke from any other thread.
' IntProcessAction reports progress and failures through the action events and the log, then calls
' EndAction, which shows a failure message, reports the end and drops the events reference.
' CancelAction only sets a flag that the restore loops check between windows.
Partial Public Class clsProfileLayoutHelper
    Inherits PWUtil4.clsPWBase
    Implements PWID.IQuaneVelAsyncActionProvider
    ''' <summary>
    ''' Captured in New, and ProcessAction compares the calling thread against it.
    ''' </summary>
    Private m_Thread As System.Threading.Thread
    Delegate Sub ProcessActionDelegate()
    Private m_ProcessActionDelegate As ProcessActionDelegate

    Private m_bRegisteredQuaneVelLoadAction As Boolean = False
    Private m_ActionEvents As PWID.IQuaneVelAsyncActionEvents
    Private m_ActionRefId As String
    Private m_Cancel As Boolean
    Private m_IntProcessActionResult As Boolean
    Private m_bFailed As Boolean

    Public Sub New()
        m_Thread = System.Threading.Thread.CurrentThread
        m_ProcessActionDelegate = New ProcessActionDelegate(AddressOf IntProcessAction)
    End Sub

    Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean
        Dim DisposeOK As Boolean = False
        If disposing Then
            ' There are no unmanaged resources to release, but
            ' add code here if there are.
            Try
                RegisteredQuaneVelLoadAction = False
                DisposeOK = True
            Catch ex As Exception
                ShowExeption(ex)
            End Try
        Else
            DisposeOK = True
        End If

        Return DisposeOK
    End Function

    Public Function StartAction(ByVal refid As String, ByVal events As PWID.IQuaneVelAsyncActionEvents) As Boolean Implements PWID.IQuaneVelAsyncActionProvider.StartAction
        Try
            TraceIn()
            StartAction = False
            m_ActionEvents = events
            m_ActionRefId = refid
            m_Cancel = False
            m_bFailed = False

            ' If the project data or the profile is invalid, a message is shown. If there is no
            ' current profile, nothing is shown. In all three cases the events get
            ' OnEndAction(refid, False) below and StartAction returns False.
            If Not ProfileCol.IsInvalidProjectData Then
                If ProfileCol.CurrentProfile IsNot Nothing Then
                    ' Ist die Projektdatei in Ordnung (es wird nur ein Profil geladen, wenn die Projektdatei fehlerfrei ist!)?
                    If ProfileCol.CurrentProfile.IsValidProfile Then
                        ' This runs before StartAction is set True, so on the constructing thread
                        ' EndAction has already reported the end by the time StartAction returns.
                        ProcessAction()
                        StartAction = True
                    Else
                        ShowMessage(MSG_CANNOT_START_LAYOUT_LOAD, QuaneVelEnumMessageTypes.Information, 0, "")
                    End If
                End If
            Else
                ShowMessage(MSG_CANNOT_START_LAYOUT_LOAD, QuaneVelEnumMessageTypes.Information, 0, "")
            End If

            If Not StartAction Then
                events.OnEndAction(refid, False)
                m_ActionEvents = Nothing
            End If
        Catch ex As Exception
            ShowExeption(ex)
            StartAction = False
        End Try
    End Function

    Public Sub CancelAction(ByVal refid As String) Implements PWID.IQuaneVelAsyncActionProvider.CancelAction
        If refid = m_ActionRefId Then
            m_Cancel = True
        End If
    End Sub

    Public ReadOnly Property Caption() As String Implements PWID.IQuaneVelAsyncActionProvider.Caption
        Get
            Caption = MainLanguage.GetString("Profiles", "ReloadProjectLayout", "Projektzustand wieder herstellen")
        End Get
    End Property

    Public Property RegisteredQuaneVelLoadAction() As Boolean
        Get
            RegisteredQuaneVelLoadAction = m_bRegisteredQuaneVelLoadAction
        End Get
        Set(ByVal Value As Boolean)
            If Value = True And Not m_bRegisteredQuaneVelLoadAction Then
                m_bRegisteredQuaneVelLoadAction = CType(PWBO, PWID.IQuaneVelLoadAction).AddActionProvider(Me)
            ElseIf Value = False And m_bRegisteredQuaneVelLoadAction Then
                m_bRegisteredQuaneVelLoadAction = Not CType(PWBO, PWID.IQuaneVelLoadAction).RemoveActionProvider(Me)
            End If
        End Set
    End Property

    Public Function ProcessAction() As Boolean
        If m_Thread Is System.Threading.Thread.CurrentThread Then
            IntProcessAction()
        Else
            MainForm.BeginInvoke(m_ProcessActionDelegate, New Object() {})
        End If
        ' After BeginInvoke the queued work may not have run yet, so the result returned is the
        ' one left by an earlier run, or False on a first run.
        Return m_IntProcessActionResult
    End Function

    ''' <summary>
    ''' Restores the current profile on the GUI thread: windows of the kinds a profile captures that
    ''' it does not hold are closed, then its MDI mode, tool strips and layouts are set and its
    ''' windows opened. A window that fails is logged and reported by EndAction.
    ''' </summary>
    Private Sub IntProcessAction()
        Dim profile As clsProfile = ProfileCol.CurrentProfile
        Dim elements As Collection = profile.GetProfileWindowData()
        Try
            MainForm.LayoutIsLoading = True
            ' Counts down because Unload may take the window out of PWPOWindowCol, and going
            ' backwards keeps the indices of windows not yet visited valid. Only profile-kind
            ' windows with no matching element are closed.
            For i As Integer = PWPOWindowCol.Count To 1 Step -1
                Dim window As PWID.IQuaneVelWindow = PWPOWindowCol.Item(i)
                If Not m_Cancel AndAlso IsProfileWindow(window) AndAlso FindElement(elements, window) Is Nothing Then
                    OnProgress(window.Caption)
                    If Not window.Unload() Then LogOutput(window.Caption, False)
                End If
            Next
            MainForm.SetClassicView(Not profile.IsTabbedMDI)
            ' Set again after SetClassicView so the flag is True for the restore steps that
            ' follow, whatever SetClassicView left it at.
            MainForm.LayoutIsLoading = True
            profile.RestoreProfileToolStrips()
            profile.RestoreProfileDockingWindows()
            If profile.IsTabbedMDI Then
                profile.RestoreProfileTabbedWindows()
            Else
                profile.PreRestoreProfileClassicMDIWindows()
            End If
            ' Windows open in the order of the profile's collection. A cancel stops further
            ' opening, but add-in profile information is still loaded afterwards.
            For Each element As clsProfileElement In elements
                If m_Cancel Then Exit For
                OnProgress(element.ElementName)
                If Not OpenWindow(element) Then LogOutput(element.ElementName, True)
            Next
            profile.LoadAddinProfileInformation()
        Catch ex As Exception
            ShowExeption(ex)
        Finally
            MainForm.LayoutIsLoading = False
        End Try
        ' Also reached after an exception caught in the Try, so the action is still ended. The end
        ' result depends only on m_Cancel, and m_bFailed only decides whether the failure message
        ' appears.
        m_IntProcessActionResult = True
        EndAction()
    End Sub

    ' The windows CaptureProfile writes: device windows, add-in windows and the two frame windows.
    Private Shared Function IsProfileWindow(ByVal window As PWID.IQuaneVelWindow) As Boolean
        ' A window without a source is never a profile window. FindElement is only reached after
        ' this check, so it never reads Source.id on Nothing.
        If window.Source Is Nothing Then Return False
        Return TypeOf window.Source Is PWID.IQuaneVelProjectNode OrElse TypeOf window.Source Is PWID.IQuaneVelAddinKernel _
            OrElse window.UiTypInfo = CCLASSID_WND_PROJECT OrElse window.UiTypInfo = CCLASSID_WND_DEVICECATALOGUE
    End Function

    Private Shared Function FindElement(ByVal elements As Collection, ByVal window As PWID.IQuaneVelWindow) As clsProfileElement
        For Each element As clsProfileElement In elements
            ' All three keys must match: source id, UI type and type info. The first matching
            ' element is returned.
            If element.SourceId = window.Source.id And element.UITyp = window.UiTyp And element.TypInfo = window.UiTypInfo Then Return element
        Next
        Return Nothing
    End Function

    ' Device windows are opened through their node as the device menu does; the others as the
    ' classic layout loads them.
    Private Shared Function OpenWindow(ByVal element As clsProfileElement) As Boolean
        ' For a device window, an already open matching window counts as success, so the window is
        ' not opened twice. The one-item Collection lets FindElement do the comparison.
        If Not element.IsDTMWindow Then Return clsProfile.LoadProfileWindow(element)
        For i As Integer = 1 To PWPOWindowCol.Count
            If IsProfileWindow(PWPOWindowCol.Item(i)) AndAlso FindElement(New Collection From {element}, PWPOWindowCol.Item(i)) IsNot Nothing Then Return True
        Next
        Dim node As PWID.IQuaneVelProjectNode = PWBO.Project.GetProjectNode(element.SourceId)
        ' A node no longer in the project counts as success and is not logged. Otherwise success
        ' means DoProjectNodeAction returned a non-empty string.
        Return node Is Nothing OrElse PWPOUiKernel.DoProjectNodeAction(node, element.UITyp, element.TypInfo) <> ""
    End Function

    Private Sub OnProgress(ByVal msg As String)
        Try
            TraceIn()
            If Not m_ActionEvents Is Nothing Then
                m_ActionEvents.OnMessage(m_ActionRefId, msg)
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub LogOutput(ByVal caption As String, ByVal IsOpenRequest As Boolean)
        Dim errtext As String

        ' Set even when no log exists, so EndAction still shows the failure message.
        m_bFailed = True
        If Not PWBOLog Is Nothing Then
            If IsOpenRequest Then
                errtext = MainLanguage.GetString("Profiles", "OpenWindowFailed", "Öffnen des Fensters fehlgeschlagen")
            Else
                errtext = MainLanguage.GetString("Profiles", "CloseWindowFailed", "Schließen des Fensters fehlgeschlagen")
            End If
            PWBOLog.Add(PWPO, PWID.QuaneVelEnumLogTyp.EnumLogError, errtext & ": " & caption)
        End If

    End Sub

    Private Sub EndAction()
        Try
            TraceIn()

            If m_bFailed Then
                ShowMessage(MSG_LAYOUT_LOAD_FAILED, QuaneVelEnumMessageTypes.OK, 0, "")
            End If
            ' Success is Not m_Cancel, so a run with logged window failures still ends as
            ' successful unless it was cancelled.
            m_ActionEvents.OnEndAction(m_ActionRefId, Not m_Cancel)
            m_ActionEvents = Nothing
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
End Class
