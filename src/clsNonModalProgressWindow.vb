' Shows progress for a long operation in a control hosted by MainForm, while acting as a window
' for the UI kernel. The constructor asks MainForm to create the control asynchronously, and
' GetProgressCtrl collects the control once it is available. OnProgress stores the latest values.
' If the control is not ready, OnProgress arms a one-shot timer whose callback, UpdateProgress,
' keeps retrying every second until it can show them. Unload asks every registered sink for
' consent, notifies them and removes the window from the kernel. It then either tears the control
' down at once or sets m_DestroyProgress so the timer finishes the job. The timer callback and
' Unload's teardown both lock on the instance.
Imports PWID
Imports PWID.QuaneVelEnumUserinterfaceType
Imports System.Threading
Public Class clsNonModalProgressWindow
    Inherits PWUtil4.clsPWBase
    Implements IQuaneVelWindow

    Dim m_CallbackCol As Collection
    Dim m_CreateProcessAysncResult As System.IAsyncResult
    Dim m_ProgressCtrl As ctrlProgress
    Dim m_Source As IQuaneVelDescriptor
    Dim m_Progress As Single
    Dim m_State As String
    ''' <summary>
    ''' Set by Unload when the control is not yet available. UpdateProgress then removes the control
    ''' and disposes the object instead of showing progress.
    ''' </summary>
    Dim m_DestroyProgress As Boolean = False
    ''' <summary>
    ''' Created stopped. OnProgress and Unload arm it as a one-shot, and UpdateProgress rearms it.
    ''' Its callbacks run on a thread-pool thread.
    ''' </summary>
    Dim m_Timer As System.Threading.Timer

    Private Sub UpdateProgress()

        SyncLock Me
            If Not GetProgressCtrl() Is Nothing Then
                ' Once the control exists, the timer is stopped; later updates arrive through
                ' OnProgress directly.
                m_Timer.Change(Timeout.Infinite, Timeout.Infinite)
                If Not m_DestroyProgress Then
                    m_ProgressCtrl.SetProgress(m_Progress, m_State)
                    MainForm.SetProgress(IQuaneVelDescriptor_id, m_Progress)
                Else
                    MainForm.RemoveProgress(IQuaneVelDescriptor_id, m_ProgressCtrl)
                    m_ProgressCtrl = Nothing
                    Dispose()
                End If
            ElseIf m_DestroyProgress AndAlso Not ProgramParameterShowProgressWindow.Value Then
                ' Unloaded while no control is fetched: there is none to wait for.
                Dispose()
            ElseIf Not m_Timer Is Nothing Then
                ' The control is not ready yet, so poll again in one second. Dispose sets m_Timer
                ' to Nothing, which ends polling after disposal.
                m_Timer.Change(1000, Timeout.Infinite)
            End If
        End SyncLock
    End Sub

    Private Function GetProgressCtrl() As ctrlProgress
        ' A control is fetched only when the option is on and the creation request is still held.
        ' Once a control is obtained, the request is cleared, so MainForm.GetProgress is not asked
        ' again.
        If ProgramParameterShowProgressWindow.Value Then
            If m_ProgressCtrl Is Nothing And Not m_CreateProcessAysncResult Is Nothing Then
                ' A Nothing result leaves the request in place, so a later call asks again.
                m_ProgressCtrl = MainForm.GetProgress(m_CreateProcessAysncResult)
                If Not m_ProgressCtrl Is Nothing Then
                    m_ProgressCtrl.WindowId = CType(Me, IQuaneVelDescriptor).id
                    m_CreateProcessAysncResult = Nothing
                End If
            End If
        End If

        Return m_ProgressCtrl

    End Function

    Public Overloads Function AddEventSink(ByVal sink As PWID.IQuaneVelWindowEvents) As Boolean Implements PWID.IQuaneVelWindow.addEventSink
        AddEventSink = False
        Try
            TraceIn()

            With CType(sink, IQuaneVelDescriptor)
                Try
                    ' Sinks are keyed by their descriptor id. A duplicate id makes Collection.Add
                    ' throw; that exception is swallowed, the first sink stays, and the call still
                    ' returns True.
                    m_CallbackCol.Add(sink, .id)
                Catch exAdd As Exception
                End Try
            End With

            AddEventSink = True

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try


    End Function


    Public Overloads Function RemoveEventSink(ByVal sink As PWID.IQuaneVelWindowEvents) As Boolean Implements PWID.IQuaneVelWindow.removeEventSink
        RemoveEventSink = False
        Try
            TraceIn()
            With CType(sink, IQuaneVelDescriptor)
                Try
                    ' Sinks are removed by id. An unknown id makes Collection.Remove throw, which
                    ' results in False.
                    m_CallbackCol.Remove(.id)
                    RemoveEventSink = True
                Catch exRemove As Exception
                    RemoveEventSink = False
                End Try

            End With
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    Public Overloads Property Caption() As String Implements PWID.IQuaneVelWindow.caption
        Get
            ' Caption reads and writes go to the control. Until the control exists, reads return
            ' "" and writes are lost.
            If Not GetProgressCtrl() Is Nothing Then Caption = m_ProgressCtrl.Caption Else Caption = ""
        End Get

        Set(ByVal Value As String)
            If Not GetProgressCtrl() Is Nothing Then m_ProgressCtrl.Caption = Value
        End Set
    End Property

    Public Overloads ReadOnly Property Source() As PWID.IQuaneVelDescriptor Implements PWID.IQuaneVelWindow.source
        Get
            Source = m_Source
        End Get
    End Property

    Public Overloads Property Language() As Integer Implements PWID.IQuaneVelWindow.language
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Public Overloads Sub Show() Implements PWID.IQuaneVelWindow.show
        If Not GetProgressCtrl() Is Nothing Then m_ProgressCtrl.Refresh()
    End Sub

    Public Overloads ReadOnly Property Typ() As PWID.QuaneVelEnumWindowTyp Implements PWID.IQuaneVelWindow.typ
        Get
            Typ = PWID.QuaneVelEnumWindowTyp.pectrlWindow
        End Get
    End Property

    Public Overloads Function Unload() As Boolean Implements PWID.IQuaneVelWindow.unload
        Unload = False
        Try
            TraceIn()

            Dim i As Long
            Dim item As IQuaneVelWindowEvents
            If Not IsDisposed Then
                Unload = True
                ' A single sink refusing through unloadValid cancels the unload before any sink
                ' receives onUnload.
                For i = 1 To m_CallbackCol.Count
                    item = CType(m_CallbackCol.Item(i), IQuaneVelWindowEvents)
                    If Not item.unloadValid(Me) Then
                        Unload = False
                        Exit For
                    End If
                Next

                If Unload Then
                    For i = 1 To m_CallbackCol.Count
                        item = CType(m_CallbackCol.Item(i), IQuaneVelWindowEvents)
                        item.onUnload(Me)
                    Next i
                    'also aus dem BO löschen
                    PWPOPrivUiKernel.RemoveWindow(CType(Me, IQuaneVelDescriptor).id)

                    ' The lock keeps the timer callback from running its own teardown at the same
                    ' time.
                    SyncLock Me
                        If Not GetProgressCtrl() Is Nothing Then
                            MainForm.RemoveProgress(IQuaneVelDescriptor_id, m_ProgressCtrl)
                            m_ProgressCtrl = Nothing
                            Dispose()
                        Else
                            ' With the option off, no control was ever fetched, so only MainForm's
                            ' entry for this id is removed.
                            If Not ProgramParameterShowProgressWindow.Value Then MainForm.RemoveProgress(IQuaneVelDescriptor_id, Nothing)
                            m_DestroyProgress = True
                            ' Teardown is handed to UpdateProgress after 100 ms. With the option
                            ' on, UpdateProgress keeps checking every second until the pending
                            ' control arrives.
                            m_Timer.Change(100, Timeout.Infinite)
                        End If
                    End SyncLock
                End If
            Else
                ' The object is already disposed, so success is reported and the caller can
                ' proceed.
                Unload = True
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    Public ReadOnly Property UiTypInfo() As String Implements IQuaneVelWindow.UiTypInfo
        Get
            UiTypInfo = ""
        End Get
    End Property

    Public ReadOnly Property UiTyp() As PWID.QuaneVelEnumUserinterfaceType Implements PWID.IQuaneVelWindow.UiTyp
        Get
            UiTyp = CTRL_Window
        End Get
    End Property


    Public Overloads Function OnProgress(ByVal progress As Single, ByVal state As String) As Boolean Implements PWID.IQuaneVelWindow.OnProgress
        Dim handled As Boolean

        ' The values are stored first so that a later timer callback shows the newest ones.
        m_Progress = progress
        m_State = state

        If Not GetProgressCtrl() Is Nothing Then
            handled = True
            m_ProgressCtrl.SetProgress(progress, state)
            MainForm.SetProgress(IQuaneVelDescriptor_id, progress)


            m_Timer.Change(Timeout.Infinite, Timeout.Infinite)
        ElseIf Not ProgramParameterShowProgressWindow.Value Then
            MainForm.SetProgress(IQuaneVelDescriptor_id, progress)

            handled = True
        End If

        If Not handled Then
            'Timer setzen
            m_Timer.Change(100, Timeout.Infinite)
        End If

        DoEvents()
        Return handled


    End Function

    Public Sub New(ByVal source As IQuaneVelDescriptor, ByVal title As String)
        m_CallbackCol = New Collection

        m_Source = source
        m_ProgressCtrl = Nothing
        ' IQuaneVelDescriptor_id from the base class is this window's key in every create, set and
        ' remove call to MainForm.
        m_CreateProcessAysncResult = MainForm.CreateProgress(IQuaneVelDescriptor_id, title)

        m_Timer = New Threading.Timer(New Threading.TimerCallback(AddressOf UpdateProgress), Nothing, Timeout.Infinite, Timeout.Infinite)

        Dim i As Long
        For i = 1 To m_CallbackCol.Count
            Dim item As IQuaneVelWindowEvents
            item = CType(m_CallbackCol.Item(i), IQuaneVelWindowEvents)
            item.onLoad(Me)
        Next

    End Sub

    ''' <summary>
    ''' If m_Timer.Dispose throws, the exception is shown, the result stays False, and the
    ''' references below are kept.
    ''' </summary>
    Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean

        Dispose = False

        If disposing Then
            Try
                m_Timer.Dispose()
                Dispose = True
            Catch ex As Exception
                ShowExeption(ex)
            End Try
        Else
            Dispose = True
        End If

        If Dispose Then
            m_Timer = Nothing
            m_CallbackCol = Nothing
            m_Source = Nothing
            m_CreateProcessAysncResult = Nothing
            m_ProgressCtrl = Nothing
        End If

    End Function

End Class
