Imports System.Collections.Generic
Imports PWID

''' <summary>
''' Load action that brings each device node back to the connect state stored in the current
''' profile. At most one node request is pending at a time, and the project's
''' OnConnectNode/OnDisconnectNode events drive the next step.
''' </summary>
Public Class clsProfileConnectHelper
    Inherits PWUtil4.clsPWBase
    Implements IQuaneVelAsyncActionProvider, IQuaneVelProjectEvents3
    Private m_Thread As System.Threading.Thread
    Delegate Sub ProcessActionDelegate(ByVal id As String, ByVal success As Boolean)
    Private m_ProcessActionDelegate As ProcessActionDelegate

    Private m_bRegisteredQuaneVelLoadAction As Boolean = False
    Private m_ActionEvents As IQuaneVelAsyncActionEvents
    Private m_ActionRefId As String
    Private m_Cancel As Boolean
    Private m_collConnectElems As Collection
    Private m_CurStep As Integer
    Private m_Ids As Collection
    Private m_bConnecting As Boolean
    Private m_bRequestInProc As Boolean
    Private m_bResponseInProc As Boolean
    Private m_IntProcessActionResult As Boolean
    Private m_bFailed As Boolean

    Public Sub New()
        ' The constructing thread is treated as the UI thread. Calls from any other thread are
        ' marshalled through MainForm.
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
            m_CurStep = 0
            m_Ids = New Collection() ' Liste der warten IDs die nicht schon fertig sind!
            m_bConnecting = False
            m_bRequestInProc = False
            m_bResponseInProc = False
            ' The sink must be added before the first request so completion events reach
            ' ProcessAction. EndAction removes it, or the end below where nothing starts.
            CType(PWBO.Project, PWID.IQuaneVelProject3).AddEventSink3(Me)

            If Not ProfileCol.IsInvalidProjectData Then
                If ProfileCol.CurrentProfile IsNot Nothing Then
                    ' Ist die Projektdatei in Ordnung (es wird nur ein Profil geladen, wenn die Projektdatei fehlerfrei ist!)?
                    If ProfileCol.CurrentProfile.IsValidProfile Then
                        m_collConnectElems = ProfileCol.CurrentProfile.GetProfileConnectionData()
                        If m_collConnectElems IsNot Nothing Then
                            ' An empty id equals the empty id that IntProcessAction starts with,
                            ' so this first call passes the ID filter with nothing pending and
                            ' starts the first step.
                            ProcessAction("", True)
                            StartAction = True
                        End If
                    Else
                        ShowMessage(MSG_CANNOT_START_CONNECT_DTMS, QuaneVelEnumMessageTypes.Information, 0, "")
                    End If
                End If
            Else
                ShowMessage(MSG_CANNOT_START_CONNECT_DTMS, QuaneVelEnumMessageTypes.Information, 0, "")
            End If

            ' Every path that does not start processing still reports OnEndAction with False. This
            ' includes a missing current profile, which shows no message.
            If Not StartAction Then
                CType(PWBO.Project, PWID.IQuaneVelProject3).RemoveEventSink3(Me)
                m_ActionEvents.OnEndAction(refid, False)
                m_ActionEvents = Nothing
            End If
        Catch ex As Exception
            ShowExeption(ex)
            StartAction = False
        End Try
    End Function

    Public Sub CancelAction(ByVal refid As String) Implements PWID.IQuaneVelAsyncActionProvider.CancelAction
        ' Requests for another refid are ignored. The flag is read only between steps, so a
        ' request already sent still completes before the action ends with False.
        If refid = m_ActionRefId Then
            m_Cancel = True
        End If
    End Sub

    Public ReadOnly Property Caption() As String Implements PWID.IQuaneVelAsyncActionProvider.Caption
        Get
            Caption = MainLanguage.GetString("Profiles", "ConnectDTMs", "DTMs verbinden")
        End Get
    End Property

    Public Property RegisteredQuaneVelLoadAction() As Boolean
        Get
            RegisteredQuaneVelLoadAction = m_bRegisteredQuaneVelLoadAction
        End Get
        Set(ByVal Value As Boolean)
            If Value = True And Not m_bRegisteredQuaneVelLoadAction Then
                ' The flag follows the host's answer: a refused add leaves it False, and a refused
                ' remove leaves it True.
                m_bRegisteredQuaneVelLoadAction = CType(PWBO, PWID.IQuaneVelLoadAction).AddActionProvider(Me)
            ElseIf Value = False And m_bRegisteredQuaneVelLoadAction Then
                m_bRegisteredQuaneVelLoadAction = Not CType(PWBO, PWID.IQuaneVelLoadAction).RemoveActionProvider(Me)
            End If
        End Set
    End Property

    Public Function ProcessAction(ByVal id As String, ByVal success As Boolean) As Boolean
        If m_Thread Is System.Threading.Thread.CurrentThread Then
            IntProcessAction(id, success)
        Else
            ' BeginInvoke returns before the work runs, so the value returned below is whatever
            ' the last completed run left.
            MainForm.BeginInvoke(m_ProcessActionDelegate, New Object() {id, success})
        End If
        ProcessAction = m_IntProcessActionResult
    End Function

    Private Sub IntProcessAction(ByVal lastid As String, ByVal success As Boolean)
        Try
            TraceIn()
            Dim id As String = ""
            Dim newCollIds As New Collection()
            If m_Ids Is Nothing Then
                Exit Sub
            End If
            Dim i As Integer
            ' Collection is 1-based. Completion events for nodes this helper did not request find
            ' no match and are dropped.
            For i = 1 To m_Ids.Count Step 1
                If m_Ids.Item(i) = lastid Then
                    m_Ids.Remove(i)
                    id = lastid
                    Exit For
                End If
            Next
            If id <> lastid Then
                ' ID ist nicht zugeordnet worden
                Exit Sub
            End If
            m_bResponseInProc = False

            ' A completion event raised inside ConnectNode/DisconnectNode on the same call stack
            ' only clears m_bResponseInProc and logs a failure here. The outer call then sees no
            ' pending response and continues the loop instead of waiting.
            If m_bRequestInProc Then
                If Not success Then LogOutput(id, m_bConnecting)
                Exit Sub
            End If

            If Not success Then
                ' Bei Fehlern wird der Fehlertext ausgegeben und die Connect- bzw Disconnectoperationen
                ' für den Knoten werden nicht mehr ausgeführt.
                LogOutput(id, m_bConnecting)
            End If

            ' m_bConnecting must be read before this reset. It tells LogOutput whether the failed
            ' request was a connect or a disconnect.
            m_bConnecting = False
            m_IntProcessActionResult = False
            If m_collConnectElems Is Nothing Then
                Exit Sub
            End If
            If m_collConnectElems.Count > 0 Then
                ' CInt rounds halves to even. Step 1 of 8 gives 12.5, reported as 12; step 3 of 8
                ' gives 37.5, reported as 38.
                OnProgress(CInt(m_CurStep / m_collConnectElems.Count * 100))
                ' Cancel is checked before each element. The remaining elements are skipped and
                ' EndAction still runs.
                While m_CurStep < m_collConnectElems.Count And Not m_Cancel
                    If Not m_bRequestInProc And Not m_bResponseInProc Then

                        m_CurStep += 1
                        ' Ist der Knoten verbunden?
                        Dim SelElem As clsProfileElement
                        Dim SelNode As IQuaneVelProjectNode
                        SelElem = CType(m_collConnectElems.Item(m_CurStep), clsProfileElement)
                        ' An element whose SourceId no longer names a project node is skipped
                        ' without a log entry.
                        SelNode = PWBO.Project.GetProjectNode(SelElem.SourceId)
                        If Not SelNode Is Nothing Then
                            id = CType(SelNode, PWID.IQuaneVelDescriptor).id
                            ' Only nodes that support connecting are touched. A node already
                            ' connected or connecting is left as it is.
                            If SelNode.OnlineState <> PWID.QuaneVelEnumNodeOnlineState.Connected And SelNode.OnlineState <> PWID.QuaneVelEnumNodeOnlineState.Enum_Connecting And SelNode.CatalogueObject.UseCaseSupported(PWID.QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseConnect) And SelElem.Connected Then
                                ' Nein, also versuchen Verbindung aufzubauen, wenn das Element als verbunden gekennzeichnet ist
                                m_Ids.Add(id, id)
                                m_bConnecting = True
                                m_bRequestInProc = True
                                m_bResponseInProc = True
                                ' The ID must already be in m_Ids, and both flags set, before this
                                ' call, because the completion event may arrive inside it.
                                If Not CType(PWBO.Project, PWID.IQuaneVelProject4).ConnectNode(id, False, False) Then
                                    ' A refused request is logged and dropped at once, and the
                                    ' loop moves on to the next element.
                                    LogOutput(id, True)
                                    m_Ids.Remove(id)
                                    m_bRequestInProc = False
                                    m_bResponseInProc = False
                                Else
                                    m_bRequestInProc = False
                                    ' Still True means the completion is pending. The method
                                    ' exits, and the next completion event resumes the loop after
                                    ' m_CurStep.
                                    If m_bResponseInProc Then
                                        m_IntProcessActionResult = True
                                        Exit Sub
                                    End If
                                End If
                            ElseIf (SelNode.OnlineState = PWID.QuaneVelEnumNodeOnlineState.Connected Or SelNode.OnlineState = PWID.QuaneVelEnumNodeOnlineState.Enum_Connecting) And SelNode.CatalogueObject.UseCaseSupported(PWID.QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseConnect) And Not SelElem.Connected Then
                                ' Nein, also versuchen Verbindung zu trennen, wenn das Element als getrennt gekennzeichnet ist
                                m_bRequestInProc = True
                                m_bResponseInProc = True
                                m_Ids.Add(id, id)
                                m_bConnecting = False
                                ' Same sequence as the connect branch. m_bConnecting is False, so
                                ' a failure is logged as a disconnect.
                                If Not CType(PWBO.Project, PWID.IQuaneVelProject4).DisconnectNode(id, False) Then
                                    LogOutput(id, False)
                                    m_Ids.Remove(id)
                                    m_bRequestInProc = False
                                    m_bResponseInProc = False
                                Else
                                    m_bRequestInProc = False
                                    If m_bResponseInProc Then
                                        m_IntProcessActionResult = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                        OnProgress(CInt(m_CurStep / m_collConnectElems.Count * 100))
                    End If

                End While
            End If
            EndAction()
            m_IntProcessActionResult = True
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
            m_IntProcessActionResult = False
        End Try
    End Sub

    Private Sub OnProgress(ByVal procent As Integer)
        Try
            TraceIn()
            If Not m_ActionEvents Is Nothing Then
                Dim msg As String
                msg = "(" & procent.ToString() & "%)"
                m_ActionEvents.OnMessage(m_ActionRefId, msg)
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' m_bFailed is set even when the node or PWBOLog is missing, so EndAction still shows message
    ''' 22.
    ''' </summary>
    Private Sub LogOutput(ByVal id As String, ByVal IsConnectRequest As Boolean)
        Dim SelNode As IQuaneVelProjectNode
        Dim errtext As String

        ' Fehler bei DTM
        m_bFailed = True
        SelNode = PWBO.Project.GetProjectNode(id)
        If Not SelNode Is Nothing And Not PWBOLog Is Nothing Then
            If IsConnectRequest Then
                errtext = MainLanguage.GetString("Profiles", "ConnectDTMFailed", "Verbindungsaufbau zum DTM fehlgeschlagen")
            Else
                errtext = MainLanguage.GetString("Profiles", "DisconnectDTMFailed", "Verbindungsabbau vom DTM fehlgeschlagen")
            End If
            PWBOLog.Add(PWPO, PWID.QuaneVelEnumLogTyp.EnumLogError, errtext & ": " & SelNode.Caption)
        End If
    End Sub

    ''' <summary>
    ''' Must run once per started action. It drops the sink, then reports success only when not
    ''' cancelled; failures alone do not turn the result False. Clearing m_ActionEvents makes later
    ''' OnProgress calls do nothing.
    ''' </summary>
    Private Sub EndAction()
        Try
            TraceIn()
            CType(PWBO.Project, PWID.IQuaneVelProject3).RemoveEventSink3(Me)

            If m_bFailed Then
                ShowMessage(MSG_CONNECT_DTMS_FAILED, QuaneVelEnumMessageTypes.OK, 0, "")
            End If

            m_ActionEvents.OnEndAction(m_ActionRefId, Not m_Cancel)
            m_ActionEvents = Nothing
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

#Region "IQuaneVelProjectEvents3"
    Public Sub OnMoveProjectNode(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents3.OnMoveProjectNode
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProject Interface angeschlossen wurde
        'Wird ausgelöst, nachdem ein Projektknoten verschoben wurde
    End Sub
    Public Sub OnSaveProjectNode(ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents3.OnSaveProjectNode
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProject Interface angeschlossen wurde
        'Wird ausgelöst, nachdem ein Projektknoten gespeichert wurde
    End Sub
    Public Sub OnProjectNameChanged(ByVal name As String) Implements PWID.IQuaneVelProjectEvents3.OnProjectNameChanged
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProject Interface angeschlossen wurde
        'Wird ausgelöst, wenn sich der Projektname geändert hat   
    End Sub
    ''' <summary>
    ''' The Valid callbacks return True, so this sink never blocks an add, a remove or a disconnect.
    ''' </summary>
    Public Function AddProjectNodeValid(ByVal refid As String, ByVal parentid As String, ByVal catalogueid As String) As Boolean Implements PWID.IQuaneVelProjectEvents3.AddProjectNodeValid
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProject Interface angeschlossen wurde
        'Wird ausgelöst zur Vorabfrage, ob ein Projektknoten hinzugefügt werden kann.
        'Projektknoten können mit Hilfe dieses Events verhindert werden.
        AddProjectNodeValid = True
    End Function
    Public Function DisconnectNodeValid(ByVal id As String) As Boolean Implements PWID.IQuaneVelProjectEvents3.DisconnectNodeValid
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProject Interface angeschlossen wurde
        'Wird ausgelöst zur Vorabfrage, ob ein DTM disconnected werden kann
        'Eine Disconnect Operation kann mit Hilfe dieses Events verhindert werden.
        DisconnectNodeValid = True
    End Function
    Public Sub OnAddProjectNode(ByVal refid As String, ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents3.OnAddProjectNode
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProject Interface angeschlossen wurde
        'Wird ausgelöst, nachdem ein Projekt Element hinzugefügt wurde
    End Sub
    Public Sub OnChanged(ByVal changed As Boolean) Implements PWID.IQuaneVelProjectEvents3.OnChanged
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProject Interface angeschlossen wurde
        'Wird ausgelöst, wenn sich der Projektzustand ändert
    End Sub
    ''' <summary>
    ''' Fires for every node in the project. IntProcessAction filters by m_Ids.
    ''' </summary>
    Public Sub OnConnectNode(ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents3.OnConnectNode
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProject Interface angeschlossen wurde
        'Wird ausgelöst, nachdem auf einen Projektknoten eine Connect operation angewendet wurde.
        ProcessAction(id, success)
    End Sub
    Public Sub OnDisconnectNode(ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents3.OnDisconnectNode
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProject Interface angeschlossen wurde
        'Wird ausgelöst, nachdem auf einen Projektknoten eine Disconnect operation angewendet wurde.
        ProcessAction(id, success)
    End Sub
    Public Sub OnDownloadNode(ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents3.OnDownloadNode
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProjekt Interface angeschlossen wurde
        'Wird ausgelöst, nachdem die DM-Daten zur Device heruntergeladen wurden
    End Sub
    Public Sub OnRemoveProjectNode(ByVal refid As String, ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents3.OnRemoveProjectNode
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProjekt Interface angeschlossen wurde
        'Wird ausgelöst, nachdem ein Projektelement entfernt wurde
    End Sub
    Public Sub OnUploadNode(ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents3.OnUploadNode
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProject Interface angeschlossen wurde
        'Wird ausgelöst, nachdem die DM-Daten einer Device hochgeladen wurden
    End Sub
    Public Function RemoveProjectNodeValid(ByVal refid As String, ByVal id As String) As Boolean Implements PWID.IQuaneVelProjectEvents3.RemoveProjectNodeValid
        'Wird Aufgerufen, wenn der Event Handler an die IQuaneVelProject Interface angeschlossen wurde
        'Wird ausgelöst zur Vorabfrage, ob ein Projekt Node entfernt werden kann
        RemoveProjectNodeValid = True
    End Function
#End Region
End Class
