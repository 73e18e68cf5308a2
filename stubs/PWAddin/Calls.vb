' Part of the stand-in add-in: the entries of its Extras submenu "Schnittstelle", each calling one
' group of the frame's add-in interface (clsPWPO) and showing what came back in a message box of
' the frame.

Public Class InterfaceCalls
    Implements IQuaneVelWindowEvents, IQuaneVelUIKernelEvents3, IQuaneVelDescriptor

    Private ReadOnly m_Addin As AddinKernel
    Private m_Action As String
    Private m_Providers As ActionProviders
    Private ReadOnly m_Id As String = Guid.NewGuid().ToString("B").ToUpper()

    Friend Sub New(ByVal addin As AddinKernel)
        m_Addin = addin
    End Sub

    Private ReadOnly Property UiKernel() As IQuaneVelUIKernel
        Get
            Return m_Addin.UiKernel
        End Get
    End Property

    ''' <summary>The submenu and its entries; the typinfo names the call.</summary>
    Friend Shared Function MenuItems() As IQuaneVelMenuItem()
        Dim parent As New AddinMenuItem("{A7C1D2E3-0010-4F00-9A00-000000000010}", "Schnittstelle", QuaneVelEnumUserinterfaceType.PWWindow)
        Dim calls() As String = {"Meldung", "Fenster", "Modales Fenster", "Eingebettetes Fenster", "Fortschritt", "Fortschritt im Hintergrund",
                                 "Asynchrone Aktion", "Parameter", "Registrierung", "GUI-Thread"}
        Dim items As New List(Of IQuaneVelMenuItem) From {parent}
        For i As Integer = 0 To calls.Length - 1
            items.Add(New AddinMenuItem("{A7C1D2E3-0011-4F00-9A00-0000000000" & (20 + i).ToString() & "}", calls(i), QuaneVelEnumUserinterfaceType.PWWindow, calls(i), parent))
        Next
        Return items.ToArray()
    End Function

    Private Sub Report(ByVal text As String)
        UiKernel.ShowMessageBox(m_Addin, text, "Ansichten - Schnittstelle", QuaneVelEnumMessageTypes.Information)
    End Sub

    Friend Sub Run(ByVal name As String)
        Select Case name
            Case "Meldung"
                Dim answer As QuaneVelEnumMessageReturn = UiKernel.ShowMessageBox(m_Addin, "Ist das die richtige Antwort?", "Ansichten", QuaneVelEnumMessageTypes.YesNo Or QuaneVelEnumMessageTypes.Question)
                Report("ShowMessageBox: " & answer.ToString())
            Case "Fenster"
                Report("ShowWindow: " & UiKernel.ShowWindow(m_Addin, QuaneVelEnumUserinterfaceType.UT_INFO, ""))
            Case "Modales Fenster"
                Report("ShowModalWindow: " & UiKernel.ShowModalWindow(m_Addin, QuaneVelEnumUserinterfaceType.UT_INFO, ""))
            Case "Eingebettetes Fenster"
                Dim window As IQuaneVelWindow = UiKernel.GetWindowControl(m_Addin, QuaneVelEnumUserinterfaceType.UT_INFO, "")
                If window Is Nothing Then
                    Report("GetWindowControl: Nothing")
                Else
                    Using host As New Form With {.Text = "Eingebettet: " & window.id, .Size = New Size(360, 180)}
                        Dim control As Control = CType(window, Control)
                        control.Dock = DockStyle.Fill
                        host.Controls.Add(control)
                        host.Controls.Add(New Button With {.Text = "Schließen", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK})
                        host.ShowDialog()
                    End Using
                    window.Unload()
                End If
            Case "Fortschritt"
                Report("ShowProgressWindow: " & UiKernel.ShowProgressWindow(Me, "Ansichten zählen"))
            Case "Fortschritt im Hintergrund"
                Dim id As String = UiKernel.ShowNonModalProgressWindow(m_Addin, "Ansichten arbeiten im Hintergrund")
                Dim timer As New Timer With {.Interval = 300}
                Dim percent As Integer = 0
                AddHandler timer.Tick,
                    Sub()
                        Dim window As IQuaneVelWindow = CType(UiKernel, IQuaneVelWindowCollection).Item(id)
                        percent += 5
                        If window Is Nothing OrElse percent > 100 Then
                            timer.Dispose()
                            If window IsNot Nothing Then window.Unload()
                        Else
                            window.OnProgress(percent, "Schritt " & (percent \ 5).ToString())
                        End If
                    End Sub
                timer.Start()
            Case "Asynchrone Aktion"
                m_Providers = New ActionProviders(New CountingAction("Projekt zählen", 4, UiKernel), New CountingAction("Katalog zählen", 3, UiKernel))
                m_Action = Guid.NewGuid().ToString("B")
                CType(UiKernel, IQuaneVelUIKernel3).AddEventSink3(Me)
                CType(UiKernel, IQuaneVelUIKernel3).StartAsyncAction(m_Action, "Ansichten: zwei Aktionen", m_Providers)
            Case "Parameter"
                Dim parameters As IQuaneVelProgramParameter = CType(UiKernel, IQuaneVelProgramParameter)
                Dim xml As New Xml.XmlDocument
                xml.LoadXml(parameters.GetParameter())
                Dim progress As Xml.XmlElement = CType(xml.SelectSingleNode("//*[local-name()='ShowProgressWindow']"), Xml.XmlElement)
                Dim before As String = If(progress Is Nothing, "", progress.GetAttribute("showProgressWindow"))
                If progress IsNot Nothing Then progress.SetAttribute("showProgressWindow", If(before = "1", "0", "1"))
                Dim saved As Boolean = parameters.SetParameter(xml.OuterXml)
                Report("GetParameter: " & xml.DocumentElement.FirstChild.ChildNodes.Count.ToString() & " Parameter" & vbCrLf &
                       "SetParameter showProgressWindow " & before & " -> " & If(progress Is Nothing, "", progress.GetAttribute("showProgressWindow")) & ": " & saved.ToString())
            Case "Registrierung"
                Dim registry As IQuaneVelRegistry = CType(UiKernel, IQuaneVelRegistry)
                Report("KeyAddins: " & KeyText(registry.KeyAddins) & vbCrLf & "KeyMain: " & KeyText(registry.KeyMain) & vbCrLf & "KeySettings: " & KeyText(registry.KeySettings))
            Case "GUI-Thread"
                Dim invoker As IQuaneVelGUIThreadInvoker = CType(UiKernel, IQuaneVelGUIThreadInvoker)
                Dim gui As Integer = Threading.Thread.CurrentThread.ManagedThreadId
                Dim worker As New Threading.Thread(
                    Sub()
                        Dim ran As Object = invoker.Invoke(New Func(Of Integer)(Function() Threading.Thread.CurrentThread.ManagedThreadId))
                        invoker.BeginInvoke(New Action(Of String)(AddressOf Report), New Object() {"Invoke aus Thread " & Threading.Thread.CurrentThread.ManagedThreadId.ToString() & " lief in Thread " & ran.ToString() & " (GUI-Thread " & gui.ToString() & ")"})
                    End Sub)
                worker.Start()
        End Select
    End Sub

    ' The key's name and its first value (or its first subkey).
    Private Shared Function KeyText(ByVal key As Microsoft.Win32.RegistryKey) As String
        If key Is Nothing Then Return "nicht vorhanden"
        Dim text As String = key.Name
        If key.GetValueNames().Length > 0 Then
            text &= ", " & key.GetValueNames()(0) & " = " & CStr(key.GetValue(key.GetValueNames()(0)))
        ElseIf key.GetSubKeyNames().Length > 0 Then
            text &= ", Unterschlüssel " & key.GetSubKeyNames()(0)
        End If
        Return text
    End Function

    ' The modal progress window has loaded: count to 100 and close it.
    Public Sub OnLoad(ByVal wnd As IQuaneVelWindow) Implements IQuaneVelWindowEvents.OnLoad
        For percent As Integer = 10 To 100 Step 10
            wnd.OnProgress(percent, "Ansicht " & (percent \ 10).ToString())
            Application.DoEvents()
            Threading.Thread.Sleep(150)
        Next
        wnd.Unload()
    End Sub

    ' The frame's action window has closed.
    Public Sub OnStartAsyncAction(ByVal refid As String, ByVal success As Boolean) Implements IQuaneVelUIKernelEvents3.OnStartAsyncAction
        If refid <> m_Action Then Return
        CType(UiKernel, IQuaneVelUIKernel3).RemoveEventSink3(Me)
        Report("StartAsyncAction: " & success.ToString() & vbCrLf & m_Providers.Items(0).Result & vbCrLf & m_Providers.Items(1).Result)
    End Sub

    Public Sub OnShowPlantNodeMenu(ByVal seqid As String, ByVal item As IQuaneVelMenuItem) Implements IQuaneVelUIKernelEvents3.OnShowPlantNodeMenu
    End Sub

    Public Function UnloadValid(ByVal wnd As IQuaneVelWindow) As Boolean Implements IQuaneVelWindowEvents.UnloadValid
        Return True
    End Function

    Public Sub OnUnload(ByVal wnd As IQuaneVelWindow) Implements IQuaneVelWindowEvents.OnUnload
    End Sub

    Public ReadOnly Property id() As String Implements IQuaneVelDescriptor.id
        Get
            Return m_Id
        End Get
    End Property

    Public ReadOnly Property typ() As QuaneVelEnumObjectTyp Implements IQuaneVelDescriptor.typ
        Get
            Return QuaneVelEnumObjectTyp.QuaneVelEnumObjectTypAddin
        End Get
    End Property

    Public ReadOnly Property version() As String Implements IQuaneVelDescriptor.version
        Get
            Return m_Addin.version
        End Get
    End Property
End Class

''' <summary>The providers handed to StartAsyncAction.</summary>
Public Class ActionProviders
    Implements IQuaneVelAsyncActionProviderCollection

    Friend ReadOnly Items As CountingAction()

    Friend Sub New(ByVal ParamArray items As CountingAction())
        Me.Items = items
    End Sub

    Public ReadOnly Property Count() As Integer Implements IQuaneVelAsyncActionProviderCollection.Count
        Get
            Return Items.Length
        End Get
    End Property

    Public Function Item(ByVal index As Object) As IQuaneVelAsyncActionProvider Implements IQuaneVelAsyncActionProviderCollection.Item
        Return Items(CInt(index) - 1)
    End Function
End Class

''' <summary>An action that counts its steps on a worker thread; its message and its end go to the
''' frame's action window on the GUI thread.</summary>
Public Class CountingAction
    Implements IQuaneVelAsyncActionProvider

    Private ReadOnly m_Caption As String
    Private ReadOnly m_Steps As Integer
    Private ReadOnly m_Invoker As IQuaneVelGUIThreadInvoker
    Private m_Cancelled As Boolean
    Friend Result As String

    Friend Sub New(ByVal caption As String, ByVal steps As Integer, ByVal uikernel As IQuaneVelUIKernel)
        m_Caption = caption
        m_Steps = steps
        m_Invoker = CType(uikernel, IQuaneVelGUIThreadInvoker)
        Result = caption & ": nicht gestartet"
    End Sub

    Public ReadOnly Property Caption() As String Implements IQuaneVelAsyncActionProvider.Caption
        Get
            Return m_Caption
        End Get
    End Property

    Public Function StartAction(ByVal refid As String, ByVal events As IQuaneVelAsyncActionEvents) As Boolean Implements IQuaneVelAsyncActionProvider.StartAction
        Dim worker As New Threading.Thread(
            Sub()
                Dim done As Integer = 0
                While done < m_Steps AndAlso Not m_Cancelled
                    Threading.Thread.Sleep(200)
                    done += 1
                    If Not events.OnProgress(CSng(done * 100 / m_Steps), m_Caption & " " & done.ToString() & "/" & m_Steps.ToString()) Then m_Cancelled = True
                End While
                Result = m_Caption & ": " & done.ToString() & " von " & m_Steps.ToString() & " Schritten"
                m_Invoker.BeginInvoke(New Action(Of String, String)(AddressOf events.OnMessage), New Object() {refid, Result})
                m_Invoker.BeginInvoke(New Action(Of String, Boolean)(AddressOf events.OnEndAction), New Object() {refid, done = m_Steps})
            End Sub)
        worker.Start()
        Return True
    End Function

    Public Sub CancelAction(ByVal refid As String) Implements IQuaneVelAsyncActionProvider.CancelAction
        m_Cancelled = True
    End Sub
End Class
