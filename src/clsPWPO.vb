' Acts as the user-interface kernel that add-ins and the project talk to. It keeps the open
' windows and several lists of event sinks, each keyed by the sink's descriptor id, and shows
' message boxes and modal, MDI, progress and embedded windows on request. Before a window or
' message box is shown, an ...Allowed event is raised so that a handler can veto it and, for
' message boxes, supply the answer. Program parameters go through a validation round over all
' parameter sinks before they are applied and saved, and device exchanges are tracked by reference
' id until the project's completion event arrives. The constructor creates every collection,
' Initialize hooks the project, and Dispose undoes both and clears the fields.
Imports PWID
Imports PWUtil4


Public Class clsPWPO
  Inherits clsPWBase
  Implements IQuaneVelUIKernel _
    , IQuaneVelWindowCollection _
    , IQuaneVelAddinKernelEvents _
    , IQuaneVelUIKernelAction _
    , IPWPOUIKernel _
    , IPWLanguage _
    , IQuaneVelProjectEvents _
    , IQuaneVelUIKernel3 _
    , IQuaneVelProgramParameter _
    , IQuaneVelGUIThreadInvoker _
    , IQuaneVelUIKernel4 _
    , IQuaneVelAddinCollection _
    , IQuaneVelRegistry

  'NonModal-Progress-Windows
  Private m_NonModalProgressCol As clsCollection

#Region "Private Members"
  'Window-Collection
  Private m_WindowCol As clsCollection
  ''' <summary>
  ''' Sinks told about windows added to and removed from m_WindowCol, keyed by their descriptor id.
  ''' </summary>
  Private m_WindowCallbackCol As clsCollection
  ''' <summary>
  ''' Sink lists for the version-1, version-3 and version-4 UI events and for program parameters.
  ''' Each is keyed by the sink's descriptor id and created in New, so the Add/Remove methods can
  ''' use them before Initialize runs.
  ''' </summary>
  Private m_UICallbackCol As clsCollection = Nothing
  Private m_UI3CallbackCol As clsCollection = Nothing
  Private m_UI4CallbackCol As clsCollection = Nothing
  Private m_ProgramParameterCallbackCol As clsCollection = Nothing
  ''' <summary>
  ''' Registry keys opened lazily by the IQuaneVelRegistry properties, cached for later calls and
  ''' closed in Dispose.
  ''' </summary>
  Private m_RegKeyAddins As Microsoft.Win32.RegistryKey = Nothing
  Private m_RegKeyMain As Microsoft.Win32.RegistryKey = Nothing
  Private m_RegKeySettings As Microsoft.Win32.RegistryKey = Nothing
  ''' <summary>
  ''' Reference ids of device exchanges started by ExchangeProjectNode whose completion event has
  ''' not arrived yet. Access goes through SyncRoot because the completion handler reads and removes
  ''' entries as well.
  ''' </summary>
  Private m_ExchangeProjectNodeRefCol As clsCollection = Nothing

  'ShowMenuCallback
  Private Delegate Sub ShowPlantPopupDelegate(ByVal node As IQuaneVelPlantNode3)
  ''' <summary>
  ''' StartActionDelegate carries StartAction's three arguments so that StartAsyncAction can queue
  ''' it on the GUI thread; the other delegates match the MainForm popup and menu methods they wrap.
  ''' </summary>
  Private Delegate Sub StartActionDelegate(ByVal refid As String, ByVal title As String, ByVal actioncol As IQuaneVelAsyncActionProviderCollection)
  Private Delegate Sub UpdateAddinMenuDelegate(ByVal typ As QuaneVelEnumMenuTyp)
  Private Delegate Sub ShowDeviceMenuDelegate(ByVal node As IQuaneVelProjectNode)


  ''' <summary>
  ''' The frame's device menu for node, its plant menu for a plant node, and the rebuild of the
  ''' add-in entries of a menu; each runs on the GUI thread.
  ''' </summary>
  Public Sub ShowDeviceMenu(ByVal node As IQuaneVelProjectNode) Implements IQuaneVelUIKernelAction.ShowDeviceMenu
    ' BeginInvoke queues the call and returns at once, so the menu opens after this method has
    ' returned, whatever thread the caller is on.
    MainForm.BeginInvoke(New ShowDeviceMenuDelegate(AddressOf MainForm.ShowDevicePopup), New Object() {node})
  End Sub

  Public Sub ShowPlantMenu(ByVal node As IQuaneVelPlantNode3) Implements IQuaneVelUIKernelAction.ShowPlantMenu
    MainForm.BeginInvoke(New ShowPlantPopupDelegate(AddressOf MainForm.ShowPlantPopup), New Object() {node})
  End Sub

  Public Sub UpdateAddinMenu(ByVal typ As QuaneVelEnumMenuTyp) Implements IQuaneVelUIKernelAction.UpdateAddinMenu
    MainForm.BeginInvoke(New UpdateAddinMenuDelegate(AddressOf MainForm.UpdateAddinMenu), New Object() {typ})
  End Sub

#End Region
#Region "Overrides"
  ''' <summary>
  ''' Runs on the GUI thread after StartAsyncAction has queued it. It blocks in the action form
  ''' until StartAction there returns, then hands the Boolean outcome to each version-3 UI sink,
  ''' because the queuing caller has already returned and cannot receive it.
  ''' </summary>
  Private Sub StartAction(ByVal refid As String, ByVal title As String, ByVal actioncol As IQuaneVelAsyncActionProviderCollection)
    Try
      TraceIn()

      Dim FormAction As New frmAsyncAction(title, actioncol)
      Dim Result As Boolean = FormAction.StartAction(refid)
      ' The form is disposed before the sinks are told, so no sink can reach it through this path.
      FormAction.Dispose()
      FormAction = Nothing

      Dim actionuimessage As IQuaneVelUIKernelEvents3

      ' clsCollection is indexed from 1 here; with no sinks the loop body never runs.
      For iLoop = 1 To m_UI3CallbackCol.Count
        actionuimessage = CType(m_UI3CallbackCol.Item(iLoop), IQuaneVelUIKernelEvents3)
        actionuimessage.OnStartAsyncAction(refid, Result)
      Next

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
  End Sub

#End Region
#Region "Internal Properties"
  ''' <summary>
  ''' These accessors return the live collections themselves, so changes made through them affect
  ''' this kernel's own lists.
  ''' </summary>
  Friend ReadOnly Property WindowCallbackCol() As clsCollection
    Get
      Return m_WindowCallbackCol
    End Get
  End Property
  Friend ReadOnly Property WindowCol() As clsCollection
    Get
      Return m_WindowCol
    End Get
  End Property
  Friend ReadOnly Property UiCallbackCol() As clsCollection
    Get
      Return m_UICallbackCol
    End Get
  End Property
#End Region
#Region "Internal Functions"
  ''' <summary>
  ''' Must run once PWBO.Project exists. It registers this object for project events (the
  ''' IQuaneVelProjectEvents members below) and for exchange completions; Dispose removes both
  ''' registrations.
  ''' </summary>
  Friend Sub Initialize()
    PWBO.Project.AddEventSink(Me)
    AddHandler PWBO.Project.OnExchangeProjectNode, New OnExchangeProjectNodeEventHandler(AddressOf Project_OnExchangeProjectNode)
  End Sub


  ''' <summary>
  ''' Runs in two passes over the parameter sinks: first each sink may reject the stored XML, then,
  ''' only if all accepted, each applies it. With no sinks the result is True and nobody is
  ''' notified.
  ''' </summary>
  Public Function ValidateProgamParameterUpdate() As Boolean
    Dim iLoop As Integer
    Dim result As Boolean = True

    ' Reads the parameters that SetXmlProgramParameter has just stored, so exactly the same XML
    ' text is checked and then applied.
    Dim xmlstream As String = GetXmlProgramParameter()

    Dim callback As IQuaneVelProgramParameterEvents

    ' The first sink that returns False stops the check; sinks after it are not asked.
    For iLoop = 1 To m_ProgramParameterCallbackCol.Count
      callback = CType(m_ProgramParameterCallbackCol.Item(iLoop), IQuaneVelProgramParameterEvents)
      If Not callback.SetParameterValid(xmlstream) Then
        result = False
        Exit For
      End If
    Next

    ' Sinks are only told after every sink accepted, so no sink applies values that another one
    ' rejects; on rejection the stored values are rolled back instead and False is returned.
    If Not result Then
      'restore last valid parameter
      RestoreLastParameterValues()
    Else
      For iLoop = 1 To m_ProgramParameterCallbackCol.Count
        callback = CType(m_ProgramParameterCallbackCol.Item(iLoop), IQuaneVelProgramParameterEvents)
        callback.OnSetParameter(xmlstream)
      Next
    End If

    Return result
  End Function


  ''' <summary>
  ''' Brings the main window forward, opens the template or project named on the passed command
  ''' line, and then hands the raw command line to every version-4 UI sink.
  ''' </summary>
  Friend Sub DoOnSingleInstanceActivatedCallback(commandline As String)
    Try
      TraceIn()
      ' A disposed kernel does nothing at all, not even bringing the form forward.
      If Not IsDisposed Then
        If MainForm IsNot Nothing Then
          With MainForm
            .MakeVisible()
          End With
        End If

        ' The command line arrives without the program's name (modMain joins the arguments only).
        Dim cl As New clsCmdLine(commandline, False)
        Dim cle As clsCmdLineEntry
        cle = Nothing
        Dim projfile As String
        projfile = ""
        Dim template As String
        template = ""

        ' Both entries are read before either is used; an entry that is absent leaves its variable
        ' at "".
        cle = cl.GetCmdLineEntry(CCMDLINE_PROJECT)
        If cle IsNot Nothing Then
          projfile = cle.Value
        End If
        cle = cl.GetCmdLineEntry(CCMDLINE_TEMPLATE)
        If cle IsNot Nothing Then
          template = cle.Value
        End If

        'template
        If template <> "" Then
          ' The template takes precedence: when both a template and a project are given, only the
          ' template is opened. A path whose file does not exist is skipped without a message.
          If PWUtil4.clsFile.FileExist(template) Then
            PWBOAction.OpenProject(template, PWID.QuaneVelEnumSaveMode.ASKUSER)
          End If
          'projfile
        Else
          If projfile <> "" Then
            If PWUtil4.clsFile.FileExist(projfile) Then
              PWBOAction.OpenProject(projfile, PWID.QuaneVelEnumSaveMode.ASKUSER)
            End If
          End If
        End If


        Dim uicallback As IQuaneVelUIKernelEvents4
        ' The sinks are told even when no file was opened, so they see every reactivation; entries
        ' that are Nothing are skipped.
        For iLoop = 1 To m_UI4CallbackCol.Count
          uicallback = DirectCast(m_UI4CallbackCol.Item(iLoop), IQuaneVelUIKernelEvents4)
          If uicallback IsNot Nothing Then
            uicallback.OnSingleInstanceReloaded(commandline)
          End If
        Next

      End If
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
  End Sub

#End Region
#Region "Public Functions & Properties"

#Region "IQuaneVelWindowCollection Members"
  ''' <summary>
  ''' Sinks hear OnRemove before the removal is tried, so they are told even when the id is unknown
  ''' and False is returned.
  ''' </summary>
  Public Function RemoveWindow(ByVal id As String) As Boolean Implements IPWPOUIKernel.RemoveWindow
    For Each sink As IQuaneVelWindowCollectionEvents In m_WindowCallbackCol
      sink.OnRemove(id)
    Next
    'remove window and dispose window


    Try
      m_WindowCol.Remove(id)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function
#End Region
#Region "IPWLanguage Members"
  ''' <summary>
  ''' Takes the LCID selected in MainLanguage and pushes it to PWBOInt and to every loaded add-in.
  ''' When PWBOInt is not set yet, nothing changes, not even the add-ins.
  ''' </summary>
  Public Sub Update() Implements IPWLanguage.Update
    If PWBOInt Is Nothing Then Exit Sub
    Dim newLCID As Integer = MainLanguage.SelectedLCID

    '2. hostlanguage initiieren

    PWBOInt.Language = newLCID

    '2. Sprache setzen

    If ADDINCol IsNot Nothing Then
      For Each wrapper As clsAddinWrapper In ADDINCol
        wrapper.Addin.Language = newLCID
      Next
    End If
  End Sub
#End Region

  ''' <summary>
  ''' Reads the id through the IQuaneVelDescriptor interface, the same way sinks and windows are
  ''' identified elsewhere in this class.
  ''' </summary>
  Public ReadOnly Property ID() As String
    Get
      Return CType(Me, IQuaneVelDescriptor).id
    End Get
  End Property

  ''' <summary>
  ''' The kernel's fixed class id, CCLASSID_PWPO.
  ''' </summary>
  Public Overrides ReadOnly Property IQuaneVelDescriptor_id() As String
    Get
      Return CCLASSID_PWPO

    End Get
  End Property

  Public Overrides ReadOnly Property IQuaneVelDescriptor_typ() As PWID.QuaneVelEnumObjectTyp
    Get
      Return PWID.QuaneVelEnumObjectTyp.PWIDKERNEL
    End Get
  End Property

#Region "IQuaneVelProgramParameter"

  Public Function AddEventSink(ByVal sink As IQuaneVelProgramParameterEvents) As Boolean Implements IQuaneVelProgramParameter.AddEventSink
    Dim result As Boolean = False

    Try
      TraceIn()

      If Not IsDisposed Then
        ' The new sink gets the current parameters at once, so it need not call GetParameter. The
        ' sink must also implement IQuaneVelDescriptor; otherwise the cast throws and False is
        ' returned after ShowExeption.
        result = m_ProgramParameterCallbackCol.Add(sink, CType(sink, IQuaneVelDescriptor).id)
        ' Only a sink that was actually added receives the initial OnSetParameter; a disposed
        ' kernel adds nothing and returns False.
        If result Then
          sink.OnSetParameter(GetXmlProgramParameter())
        End If
      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result
  End Function
  ''' <summary>
  ''' Removal is by descriptor id, so the entry goes away for any object that reports the same id. A
  ''' disposed kernel returns False.
  ''' </summary>
  Public Function RemoveEventSink(ByVal sink As IQuaneVelProgramParameterEvents) As Boolean Implements IQuaneVelProgramParameter.RemoveEventSink
    Dim result As Boolean = False
    Try
      TraceIn()

      If Not IsDisposed Then
        result = m_ProgramParameterCallbackCol.Remove(CType(sink, IQuaneVelDescriptor).id)
      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result
  End Function

  ''' <summary>
  ''' Returns "" when reading the parameters throws, after ShowExeption.
  ''' </summary>
  Public Function GetParameter() As String Implements IQuaneVelProgramParameter.GetParameter

    Dim xmlstream As String = ""
    Try
      TraceIn()
      xmlstream = GetXmlProgramParameter()
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
    Return xmlstream
  End Function
  ''' <summary>
  ''' Stores the XML, lets every parameter sink validate it and saves the options only when all
  ''' accept. A failed store returns False without asking the sinks; a rejection has already rolled
  ''' the values back inside ValidateProgamParameterUpdate.
  ''' </summary>
  Public Function SetParameter(ByVal xmlstream As String) As Boolean Implements IQuaneVelProgramParameter.SetParameter
    Dim result As Boolean = False
    Try
      TraceIn()
      result = SetXmlProgramParameter(xmlstream)
      If result Then
        result = ValidateProgamParameterUpdate()

        If result Then
          SaveProgOptions()
        End If

      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
    Return result
  End Function

#End Region
#Region "Functions concerning IQuaneVelRegistry"
#Region "Properties"

  ''' <summary>
  ''' Opened read-only on first use under the machine-wide path plus CPWADDIN, then cached.
  ''' OpenSubKey returns Nothing for a missing key, and then the open is retried on each later
  ''' access.
  ''' </summary>
  Private ReadOnly Property KeyAddins As Microsoft.Win32.RegistryKey Implements IQuaneVelRegistry.KeyAddins
    Get

      Dim result As Microsoft.Win32.RegistryKey = Nothing

      Try
        TraceIn()

        If m_RegKeyAddins Is Nothing Then
          m_RegKeyAddins = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(QuaneVel.LocalMachineRegistryPath & CPWADDIN, False)
        End If


        result = m_RegKeyAddins
        TraceOut()
      Catch ex As Exception
        ShowExeption(ex)
      End Try
      Return result

    End Get
  End Property
  ''' <summary>
  ''' Same caching as KeyAddins, for the machine-wide root path itself.
  ''' </summary>
  Private ReadOnly Property KeyMain As Microsoft.Win32.RegistryKey Implements IQuaneVelRegistry.KeyMain
    Get

      Dim result As Microsoft.Win32.RegistryKey = Nothing

      Try
        TraceIn()

        If m_RegKeyMain Is Nothing Then
          m_RegKeyMain = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(QuaneVel.LocalMachineRegistryPath, False)
        End If

        result = m_RegKeyMain
        TraceOut()
      Catch ex As Exception
        ShowExeption(ex)
      End Try
      Return result

    End Get
  End Property
  ''' <summary>
  ''' Unlike the other two keys, this one is opened writable and under the current user, so callers
  ''' can store settings through it.
  ''' </summary>
  Private ReadOnly Property KeySettings As Microsoft.Win32.RegistryKey Implements IQuaneVelRegistry.KeySettings
    Get

      Dim result As Microsoft.Win32.RegistryKey = Nothing

      Try
        TraceIn()

        If m_RegKeySettings Is Nothing Then
          m_RegKeySettings = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(QuaneVel.CurrentUserRegistryPath & CSETTINGS, True)
        End If

        result = m_RegKeySettings
        TraceOut()
      Catch ex As Exception
        ShowExeption(ex)
      End Try
      Return result

    End Get
  End Property
#End Region
#End Region
#Region "IQuaneVelUIKernel Members"

  ''' <summary>
  ''' Version-1 UI sinks are keyed by descriptor id. A failing Add is swallowed and reported as
  ''' False; a sink without IQuaneVelDescriptor fails the cast, reaches the outer handler and also
  ''' returns False. There is no IsDisposed check here, unlike the version-3 and version-4 methods.
  ''' </summary>
  Public Function IQuaneVelUIKernel_AddEventSink(ByVal sink As IQuaneVelUIKernelEvents) As Boolean Implements IQuaneVelUIKernel.AddEventSink
    Dim result As Boolean = False
    Try
      TraceIn()

      Dim descriptor As IQuaneVelDescriptor = CType(sink, IQuaneVelDescriptor)
      Try
        m_UICallbackCol.Add(sink, descriptor.id)
        result = True
      Catch ex As Exception
      End Try

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result
  End Function


  ''' <summary>
  ''' True only means that Remove did not throw; the entry is found by the sink's descriptor id.
  ''' </summary>
  Public Function IQuaneVelUIKernel_RemoveEventSink(ByVal sink As IQuaneVelUIKernelEvents) As Boolean Implements IQuaneVelUIKernel.RemoveEventSink
    Dim result As Boolean = False
    Try
      TraceIn()

      Dim descriptor As IQuaneVelDescriptor = CType(sink, IQuaneVelDescriptor)
      Try
        m_UICallbackCol.Remove(descriptor.id)
        result = True
      Catch ex As Exception
      End Try


      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result
  End Function


  ''' <summary>
  ''' Hands out PWBO as the IQuaneVelKernel; Nothing comes back only if that conversion throws.
  ''' </summary>
  Public Function QuaneVelKernel() As IQuaneVelKernel Implements IQuaneVelUIKernel.QuaneVelKernel
    Dim Result As IQuaneVelKernel = Nothing
    Try
      TraceIn()
      Result = PWBO
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
    Return Result
  End Function


  ''' <summary>
  ''' Decodes msgtyp into Windows Forms options, icon, default button and button set, and offers the
  ''' request to the ShowMessageBoxAllowed handlers. Unless they veto it, it shows the box and maps
  ''' the pressed button back to a QuaneVelEnumMessageReturn. The initial MessageAbort is returned
  ''' only if an exception occurs before the event is raised.
  ''' </summary>
  Public Function ShowMessageBox(ByVal [Descriptor] As IQuaneVelDescriptor, _
         ByVal message As String, ByVal Title As String, _
         ByVal msgtyp As QuaneVelEnumMessageTypes) As QuaneVelEnumMessageReturn Implements IQuaneVelUIKernel.ShowMessageBox

    Dim result As QuaneVelEnumMessageReturn = QuaneVelEnumMessageReturn.MessageAbort
    Try
      TraceIn()
      ' The caller's cursor is saved here and restored after the box, so a wait cursor set by the
      ' caller comes back, while the default cursor is shown during the box.
      Dim cursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
      Dim modalresult As System.Windows.Forms.DialogResult

      Dim actionresult As QuaneVelEnumMessageReturn = QuaneVelEnumMessageReturn.MessageOK
      Dim showactionresult As Boolean = False
      Dim options As System.Windows.Forms.MessageBoxOptions

      Dim msgtype As QuaneVelEnumMessageTypes = msgtyp
      Dim buttonSet As System.Windows.Forms.MessageBoxButtons = System.Windows.Forms.MessageBoxButtons.OK
      options = CType(0, MessageBoxOptions)

      Dim IconButton As System.Windows.Forms.MessageBoxIcon = System.Windows.Forms.MessageBoxIcon.None
      Dim DefaultButton As System.Windows.Forms.MessageBoxDefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button1
      ' Flags are tested from the highest value down, and each is cleared once it matches, so
      ' composite values are recognised before their parts: 48 before 32 and 16, 5 before 4 and 1,
      ' 3 before 2 and 1.
      If ((msgtype And 1048576) = 1048576) Then
        msgtype = CType(msgtype And (Not 1048576), QuaneVelEnumMessageTypes)
        options = options Or MessageBoxOptions.RtlReading
      End If
      If ((msgtype And 524288) = 524288) Then
        msgtype = CType(msgtype And (Not 524288), QuaneVelEnumMessageTypes)
        options = options Or MessageBoxOptions.RightAlign
      End If
      If ((msgtype And 65536) = 65536) Then
        msgtype = CType(msgtype And (Not 65536), QuaneVelEnumMessageTypes)
        options = options Or MessageBoxOptions.DefaultDesktopOnly
      End If
      If ((msgtype And 4096) = 4096) Then
        msgtype = CType(msgtype And (Not 4096), QuaneVelEnumMessageTypes)
        options = options Or MessageBoxOptions.ServiceNotification
      End If
      ' When both 512 and 256 are set, Button2 wins because it is assigned last.
      If ((msgtype And 512) = 512) Then
        msgtype = CType(msgtype And (Not 512), QuaneVelEnumMessageTypes)
        DefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button3
      End If
      If ((msgtype And 256) = 256) Then
        msgtype = CType(msgtype And (Not 256), QuaneVelEnumMessageTypes)
        DefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button2
      End If
      If ((msgtype And 64) = 64) Then
        msgtype = CType(msgtype And (Not 64), QuaneVelEnumMessageTypes)
        IconButton = System.Windows.Forms.MessageBoxIcon.Asterisk
      End If
      ' 48 is tested as a whole, so 48 gives Exclamation alone, and only a remaining 32 or 16
      ' gives Question or Stop.
      If ((msgtype And 48) = 48) Then
        msgtype = CType(msgtype And (Not 48), QuaneVelEnumMessageTypes)
        IconButton = System.Windows.Forms.MessageBoxIcon.Exclamation

      End If
      If ((msgtype And 32) = 32) Then
        msgtype = CType(msgtype And (Not 32), QuaneVelEnumMessageTypes)
        IconButton = System.Windows.Forms.MessageBoxIcon.Question
      End If
      If ((msgtype And 16) = 16) Then
        msgtype = CType(msgtype And (Not 16), QuaneVelEnumMessageTypes)
        IconButton = System.Windows.Forms.MessageBoxIcon.Stop
      End If
      ' Each button set is added to OK, which is 0, so buttonSet ends as the matched value: 5
      ' RetryCancel, 4 YesNo, 3 YesNoCancel, 2 AbortRetryIgnore, 1 OKCancel. actionresult records
      ' the answer belonging to the default button and is passed into the event arguments.
      If ((msgtype And 5) = 5) Then
        msgtype = CType(msgtype And (Not 5), QuaneVelEnumMessageTypes)
        buttonSet = CType(buttonSet + 5, System.Windows.Forms.MessageBoxButtons)
        If (DefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button2) Then
          actionresult = QuaneVelEnumMessageReturn.MessageCancel
        Else
          actionresult = QuaneVelEnumMessageReturn.MessageRetry
        End If

      End If
      ' Example: msgtyp 4 Or 256 first sets Button2 and clears 256; then 4 matches and gives YesNo
      ' with actionresult MessageNo. After 4 is cleared, the tests for 3, 2 and 1 no longer match.
      If ((msgtype And 4) = 4) Then
        msgtype = CType(msgtype And (Not 4), QuaneVelEnumMessageTypes)
        buttonSet = CType(buttonSet + 4, System.Windows.Forms.MessageBoxButtons)
        If (DefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button2) Then
          actionresult = QuaneVelEnumMessageReturn.MessageNo
        Else
          actionresult = QuaneVelEnumMessageReturn.MessageYes
        End If

      End If
      ' With YesNoCancel, Button3 maps to Cancel, Button2 to No and anything else to Yes; the 2
      ' branch below does the same for Ignore, Retry and Abort.
      If ((msgtype And 3) = 3) Then
        msgtype = CType(msgtype And (Not 3), QuaneVelEnumMessageTypes)
        buttonSet = CType(buttonSet + 3, System.Windows.Forms.MessageBoxButtons)
        If (DefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button3) Then
          actionresult = QuaneVelEnumMessageReturn.MessageCancel
        ElseIf (DefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button2) Then
          actionresult = QuaneVelEnumMessageReturn.MessageNo
        Else
          actionresult = QuaneVelEnumMessageReturn.MessageYes
        End If

      End If
      If ((msgtype And 2) = 2) Then
        msgtype = CType(msgtype And (Not 2), QuaneVelEnumMessageTypes)
        buttonSet = CType(buttonSet + 2, System.Windows.Forms.MessageBoxButtons)
        If (DefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button3) Then
          actionresult = QuaneVelEnumMessageReturn.MessageIgnore
        ElseIf (DefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button2) Then
          actionresult = QuaneVelEnumMessageReturn.MessageRetry
        Else
          actionresult = QuaneVelEnumMessageReturn.MessageAbort
        End If

      End If
      If ((msgtype And 1) = 1) Then
        msgtype = CType(msgtype And (Not 1), QuaneVelEnumMessageTypes)

        buttonSet = CType(buttonSet + 1, System.Windows.Forms.MessageBoxButtons)
        If (DefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button2) Then
          actionresult = QuaneVelEnumMessageReturn.MessageCancel
        Else
          actionresult = QuaneVelEnumMessageReturn.MessageOK
        End If

      End If

      ' The handlers get the original msgtyp with all flags intact. Allowed False suppresses the
      ' box, and e.MessageReturn becomes the result; when the box is shown, that value is replaced
      ' by the button that was pressed.
      Dim e As New clsShowMessageBoxAllowedEventArgs([Descriptor], _
        message, actionresult, Title, msgtyp)
      Using (e)
        RaiseEvent ShowMessageBoxAllowed(Me, e)
        showactionresult = Not e.Allowed
        result = e.MessageReturn

      End Using

      If Not showactionresult Then
        'remove cursor temporary
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' invokeNeeded is True when the caller is already on MainForm's thread. Only then is the
        ' popup menu closed and the box owned by MainForm; from another thread, or with no main
        ' form, the box is shown without an owner.
        Dim invokeNeeded As Boolean = False
        If (MainForm IsNot Nothing) Then
          invokeNeeded = Not MainForm.InvokeRequired()
          If invokeNeeded Then
            'close popupmenu, because the popupmenu is closed, when application is not active
            MainForm.CloseMenu()
          End If
        End If
        If Not invokeNeeded Then
          modalresult = System.Windows.Forms.MessageBox.Show(message, Title, buttonSet, IconButton, DefaultButton, options)
        Else
          modalresult = System.Windows.Forms.MessageBox.Show(MainForm, message, Title, buttonSet, _
            IconButton, DefaultButton, options)
        End If
        Select Case modalresult
          Case System.Windows.Forms.DialogResult.Abort
            result = QuaneVelEnumMessageReturn.MessageAbort
          Case System.Windows.Forms.DialogResult.Cancel
            result = QuaneVelEnumMessageReturn.MessageCancel
          Case System.Windows.Forms.DialogResult.Ignore
            result = QuaneVelEnumMessageReturn.MessageIgnore
          Case System.Windows.Forms.DialogResult.No
            result = QuaneVelEnumMessageReturn.MessageNo
          Case System.Windows.Forms.DialogResult.OK
            result = QuaneVelEnumMessageReturn.MessageOK
          Case System.Windows.Forms.DialogResult.Retry
            result = QuaneVelEnumMessageReturn.MessageRetry
          Case System.Windows.Forms.DialogResult.Yes
            result = QuaneVelEnumMessageReturn.MessageYes
        End Select
        'restore cursor
        System.Windows.Forms.Cursor.Current = cursor
        'activate mainform
        If MainForm IsNot Nothing Then
          ' Activation is only tried on the form's own thread, and any failure there is ignored so
          ' the answer is still returned.
          If Not MainForm.InvokeRequired Then
            Try
              MainForm.Activate()
            Catch
            End Try
          End If
        End If
      End If
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result
  End Function

  ''' <summary>
  ''' Unless ShowModalWindowAllowed vetoes it, creates a frmUiWindow under a fresh GUID, registers
  ''' it, announces it and blocks in ShowDialog. The window id is returned only after the dialog has
  ''' closed; a veto returns "".
  ''' </summary>
  Public Function ShowModalWindow(ByVal src As IQuaneVelDescriptor, _
             ByVal typ As PWID.QuaneVelEnumUserinterfaceType, _
             ByVal typinfo As String) As String Implements IQuaneVelUIKernel.ShowModalWindow

    Dim result As String = ""

    Try
      TraceIn()
      Dim uidialogresult As Boolean = False
      Dim actionresult As Boolean = False
      Dim e As New clsShowWindowAllowedEventArgs(src, typ, typinfo)

      Using (e)

        RaiseEvent ShowModalWindowAllowed(Me, e)
        actionresult = Not e.Allowed

      End Using

      If Not actionresult Then
        Dim modalwindow As New frmUiWindow(clsGuid.GetGuid(), False)
        Dim window As IQuaneVelWindow = modalwindow
        result = CType(window, IQuaneVelDescriptor).id

        ' The window is registered before the sinks are told, so an OnAdd handler can already find
        ' it through Item. UI sinks receive it through OnShowProgressWindow, the same notification
        ' that progress windows use.
        m_WindowCol.Add(window, result)
        ' The source is only subscribed to window events when it implements IQuaneVelWindowEvents;
        ' other sources are accepted without a subscription.
        If TypeOf (src) Is IQuaneVelWindowEvents Then
          window.AddEventSink(DirectCast(src, IQuaneVelWindowEvents))
        End If

        For Each windows As IQuaneVelWindowCollectionEvents In m_WindowCallbackCol
          windows.OnAdd(result)
        Next
        For Each uicallback As IQuaneVelUIKernelEvents In m_UICallbackCol
          uicallback.OnShowProgressWindow(result, window)
        Next

        modalwindow.ShowDialog(src, typ, typinfo, uidialogresult)
        ' The window is disposed as soon as ShowDialog returns.
        modalwindow.Dispose()

      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result
  End Function


  ''' <summary>
  ''' Unlike ShowModalWindow, this registers nothing itself: MainForm.ShowMdiWindow opens the window
  ''' and its id is returned. The result is "" when a handler vetoes the call or when there is no
  ''' main form.
  ''' </summary>
  Public Function ShowWindow(ByVal [src] As IQuaneVelDescriptor, _
         ByVal typ As PWID.QuaneVelEnumUserinterfaceType, _
         ByVal typinfo As String) As String Implements IQuaneVelUIKernel.ShowWindow

    Dim result As String = ""
    Try
      TraceIn()

      Dim uidialogresult As Boolean = False
      Dim actionresult As Boolean = False
      Dim e As New clsShowWindowAllowedEventArgs(src, typ, typinfo)

      Using (e)

        RaiseEvent ShowWindowAllowed(Me, e)
        actionresult = Not e.Allowed

      End Using

      If Not (actionresult) Then
        If (MainForm IsNot Nothing) Then
          result = MainForm.ShowMdiWindow(src, typ, typinfo, uidialogresult)
        Else
          result = ""
        End If
      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result
  End Function
  ''' <summary>
  ''' Shows a blocking progress window, or the start window for a source whose id is CCLASSID_PWCAT.
  ''' The window is registered and announced first, and its id is returned only after the dialog has
  ''' closed.
  ''' </summary>
  Public Function ShowProgressWindow(ByVal src As IQuaneVelDescriptor, ByVal title As String) As String Implements IQuaneVelUIKernel.ShowProgressWindow
    Dim result As String = ""
    Try
      TraceIn()

      Dim progressform As frmProgress = Nothing
      Dim startwindow As frmStart = Nothing

      Dim window As IQuaneVelWindow

      If src.id = CCLASSID_PWCAT Then
        'Startup
        startwindow = New frmStart(clsGuid.GetGuid(), True)
        window = startwindow
      Else
        progressform = New frmProgress(clsGuid.GetGuid())
        window = progressform
      End If

      ' Here src must implement IQuaneVelWindowEvents. There is no type test as in the other Show
      ' methods, so any other source throws, and "" is returned after ShowExeption.
      window.AddEventSink(CType(src, IQuaneVelWindowEvents))

      Dim sid As String = CType(window, IQuaneVelDescriptor).id
      ' Registering and announcing happen before ShowDialog, so sinks can reach the window by its
      ' id while this method blocks in the dialog.
      m_WindowCol.Add(window, sid)

      For Each windows As IQuaneVelWindowCollectionEvents In m_WindowCallbackCol
        windows.OnAdd(sid)
      Next
      For Each uicallback As IQuaneVelUIKernelEvents In m_UICallbackCol
        uicallback.OnShowProgressWindow(sid, window)
      Next

      window.Caption = title
      result = sid

      ' The owner is MainForm only when it exists and this is its thread; otherwise the dialog has
      ' no owner. The start window is always given MainForm as owner, which may be Nothing.
      If progressform IsNot Nothing Then
        If MainForm Is Nothing Then
          progressform.ShowDialog()
        ElseIf MainForm.InvokeRequired() Then
          progressform.ShowDialog()
        Else
          progressform.ShowDialog(MainForm)
        End If
        progressform.Dispose()
      Else
        startwindow.ShowDialog(MainForm)
        startwindow.Dispose()
        ' Once the start window has closed, StartForm's progress is set to 100 when StartForm
        ' exists.
        If StartForm IsNot Nothing Then
          StartForm.SetProgress(100)
        End If
      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)

    End Try
    Return result
  End Function
  ''' <summary>
  ''' Needs a main form; without one it returns "" at once. Unlike the modal variants it returns
  ''' right away with the new window's id, and only window-collection sinks hear OnAdd, not the UI
  ''' sinks.
  ''' </summary>
  Public Function ShowNonModalProgressWindow(ByVal src As IQuaneVelDescriptor, _
        ByVal title As String) As String Implements IQuaneVelUIKernel.ShowNonModalProgressWindow

    Dim result As String = ""
    Try
      TraceIn()
      If MainForm IsNot Nothing Then

        Dim actionresult As Boolean = False
        Dim e As New clsShowNonModalProgressWindowEventArgs(src, _
          title)
        Using (e)

          RaiseEvent ShowNonModalProgressWindowAllowed(Me, e)
          actionresult = Not e.Allowed

        End Using

        If Not actionresult Then
          Dim nonmodalprogresswindow As clsNonModalProgressWindow = Nothing
          nonmodalprogresswindow = New clsNonModalProgressWindow(src, title)

          Dim iwin As IQuaneVelWindow = nonmodalprogresswindow
          If TypeOf (src) Is IQuaneVelWindowEvents Then
            iwin.AddEventSink(DirectCast(src, IQuaneVelWindowEvents))
          End If

          result = CType(iwin, IQuaneVelDescriptor).id
          m_WindowCol.Add(iwin, result)

          For Each windows As IQuaneVelWindowCollectionEvents In m_WindowCallbackCol
            windows.OnAdd(result)
          Next
        End If
      End If
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result
  End Function

#End Region
#Region "Language"
  Public ReadOnly Property Language() As Integer
    Get
      Return MainLanguage.SelectedLCID
    End Get
  End Property

#End Region


  ''' <summary>
  ''' Wraps the requested user interface in a ctrlEmbeddeControlContainer and returns it as an
  ''' IQuaneVelWindow for the caller to host.
  ''' </summary>
  Public Function GetWindowControl(ByVal src As PWID.IQuaneVelDescriptor, _
       ByVal uityp As PWID.QuaneVelEnumUserinterfaceType, _
       ByVal typinfo As String) As PWID.IQuaneVelWindow Implements PWID.IQuaneVelUIKernel.GetWindowControl


    Dim result As IQuaneVelWindow = Nothing

    Try
      TraceIn()

      Dim embeddedcontainer As ctrlEmbeddeControlContainer = New ctrlEmbeddeControlContainer(src, uityp, typinfo)

      ' Only a container whose control loaded is returned and registered in m_WindowCol; otherwise
      ' it is disposed and Nothing is returned.
      If embeddedcontainer.LoadPWControl() Then
        result = embeddedcontainer
        m_WindowCol.Add(embeddedcontainer, CType(embeddedcontainer, IQuaneVelDescriptor).id)
      Else
        embeddedcontainer.Dispose()
      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result

  End Function

  ''' <summary>
  ''' Raised by the Show methods before anything is displayed; a handler that sets Allowed to False
  ''' suppresses the display.
  ''' </summary>
  Private Event ShowMessageBoxAllowed As PWID.ShowMessageBoxAllowedEventHandler Implements PWID.IQuaneVelUIKernel.ShowMessageBoxAllowed
  Private Event ShowModalWindowAllowed As PWID.ShowWindowAllowedEventHandler Implements PWID.IQuaneVelUIKernel.ShowModalWindowAllowed
  Private Event ShowNonModalProgressWindowAllowed As PWID.ShowNonModalProgressWindowEventHandler Implements PWID.IQuaneVelUIKernel.ShowNonModalProgressWindowAllowed
  Private Event ShowWindowAllowed As PWID.ShowWindowAllowedEventHandler Implements PWID.IQuaneVelUIKernel.ShowWindowAllowed


  ''' <summary>
  ''' Same pattern as the version-1 sink methods, except that a disposed kernel returns False
  ''' without touching the collection; the version-4 methods below work the same way.
  ''' </summary>
  Public Function AddEventSink3(ByVal sink As IQuaneVelUIKernelEvents3) As Boolean Implements IQuaneVelUIKernel3.AddEventSink3
    Dim Result As Boolean = False
    Try
      TraceIn()

      If Not IsDisposed Then
        Dim descriptor As IQuaneVelDescriptor = CType(sink, IQuaneVelDescriptor)
        Try
          m_UI3CallbackCol.Add(sink, descriptor.id)
          Result = True
        Catch ex As Exception
        End Try
      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return Result
  End Function

  Public Function RemoveEventSink3(ByVal sink As IQuaneVelUIKernelEvents3) As Boolean Implements IQuaneVelUIKernel3.RemoveEventSink3
    Dim Result As Boolean = False
    Try
      TraceIn()

      If Not IsDisposed Then
        Dim descriptor As IQuaneVelDescriptor = CType(sink, IQuaneVelDescriptor)

        Try
          m_UI3CallbackCol.Remove(descriptor.id)
          Result = True
        Catch ex As Exception
        End Try

      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return Result
  End Function

  ''' <summary>
  ''' Queues StartAction on the GUI thread and returns True once it is queued. The action's own
  ''' outcome reaches the version-3 sinks later through OnStartAsyncAction. Nothing is queued for a
  ''' Nothing or empty collection, or when there is no main form.
  ''' </summary>
  Public Function StartAsyncAction(ByVal refid As String, ByVal title As String, ByVal actioncol As IQuaneVelAsyncActionProviderCollection) As Boolean Implements IQuaneVelUIKernel3.StartAsyncAction
    Dim Result As Boolean = False
    Try
      TraceIn()

      ' Read as (actioncol Is Nothing) = False, that is, actioncol is set. And evaluates both
      ' sides, which is harmless here because neither side dereferences anything.
      If actioncol Is Nothing = False And MainForm Is Nothing = False Then
        If actioncol.Count > 0 Then
          Dim showModulControlDelegate _
            As New StartActionDelegate(AddressOf Me.StartAction)
          ' A Nothing IAsyncResult from GuiThreadBeginInvoke is taken to mean the call was not
          ' queued.
          If MainForm.GuiThreadBeginInvoke(showModulControlDelegate, New Object() {refid, title, actioncol}) IsNot Nothing Then
            Result = True
          End If
        End If
      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return Result
  End Function


  Public Function AddEventSink4(ByVal sink As IQuaneVelUIKernelEvents4) As Boolean Implements IQuaneVelUIKernel4.AddEventSink4
    Dim result As Boolean = False
    Try
      TraceIn()

      If Not IsDisposed Then
        Dim descriptor As IQuaneVelDescriptor = CType(sink, IQuaneVelDescriptor)
        Try
          m_UI4CallbackCol.Add(sink, descriptor.id)
          result = True
        Catch ex As Exception
        End Try
      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result

  End Function

  Public Function RemoveEventSink4(ByVal sink As IQuaneVelUIKernelEvents4) As Boolean Implements IQuaneVelUIKernel4.RemoveEventSink4
    Dim result As Boolean = False
    Try
      TraceIn()

      If Not IsDisposed Then
        Dim descriptor As IQuaneVelDescriptor = CType(sink, IQuaneVelDescriptor)

        Try
          m_UI4CallbackCol.Remove(descriptor.id)
          result = True
        Catch ex As Exception
        End Try
      End If
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result
  End Function


  ''' <summary>
  ''' result is set to True after the inner Try, so True comes back even when Add throws; only a
  ''' failed descriptor cast yields False.
  ''' </summary>
  Public Function IQuaneVelWindowCollection_AddEventSink(ByVal sink As IQuaneVelWindowCollectionEvents) As Boolean Implements IQuaneVelWindowCollection.AddEventSink
    Dim result As Boolean = False
    Try
      TraceIn()
      Dim descriptor As IQuaneVelDescriptor = CType(sink, IQuaneVelDescriptor)
      Try
        m_WindowCallbackCol.Add(sink, descriptor.id)
      Catch ex As Exception
      End Try
      result = True
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
    Return result
  End Function
  ''' <summary>
  ''' Unlike AddEventSink, a failing Remove returns False here.
  ''' </summary>
  Public Function IQuaneVelWindowCollection_RemoveEventSink(ByVal sink As IQuaneVelWindowCollectionEvents) As Boolean Implements IQuaneVelWindowCollection.RemoveEventSink
    Dim result As Boolean = False
    Try
      TraceIn()
      Dim descriptor As IQuaneVelDescriptor = CType(sink, IQuaneVelDescriptor)
      Try
        m_WindowCallbackCol.Remove(descriptor.id)
        result = True
      Catch ex As Exception
        result = False
      End Try
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result
  End Function

  Public ReadOnly Property Count() As Integer Implements IQuaneVelWindowCollection.Count
    Get
      Dim result As Integer = 0
      Try
        TraceIn()
        result = m_WindowCol.Count
        TraceOut()
      Catch ex As Exception
        ShowExeption(ex)
      End Try

      Return result
    End Get
  End Property

  ''' <summary>
  ''' index goes straight to clsCollection.Item. OnRemoveProjectNode passes positions, and windows
  ''' are stored under their ids. Any failure returns Nothing without a message.
  ''' </summary>
  Public Function Item(ByVal index As Object) As IQuaneVelWindow Implements IQuaneVelWindowCollection.Item
    Dim result As IQuaneVelWindow = Nothing
    Try
      TraceIn()
      Try
        result = CType(m_WindowCol.Item(index), IQuaneVelWindow)
      Catch ex As Exception
        result = Nothing
      End Try

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
    Return result
  End Function

#Region " IQuaneVelAddinKernelEvents Members"
  ''' <summary>
  ''' Any add-in change marks the project as changed, when the project supports IQuaneVelProject3.
  ''' </summary>
  Public Sub OnChanged(ByVal addin As IQuaneVelAddinKernel) Implements IQuaneVelAddinKernelEvents.OnChanged
    Try
      TraceIn()
      Dim projecteventsink As IQuaneVelProject3 = TryCast(PWBO.Project(), IQuaneVelProject3)
      If projecteventsink IsNot Nothing Then
        projecteventsink.TriggerProjectChange()
      End If
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Only traces; termination and unloading cause no reaction in this kernel.
  ''' </summary>
  Public Sub OnTerminateApplication(ByVal refid As String) Implements IQuaneVelAddinKernelEvents.OnTerminateApplication
    Try
      TraceIn()

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
  End Sub

  Public Sub OnUnload(ByVal addin As IQuaneVelAddinKernel) Implements IQuaneVelAddinKernelEvents.OnUnload
    Try
      TraceIn()

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
  End Sub
#End Region

  ''' <summary>
  ''' Opens the user interface for a project node and returns its window id, or "" after telling the
  ''' user that no interface is available.
  ''' </summary>
  Public Function DoProjectNodeAction(ByVal projectnode As IQuaneVelProjectNode, _
       ByVal uityp As PWID.QuaneVelEnumUserinterfaceType, _
       ByVal typinfo As String) As String Implements IQuaneVelUIKernel.DoProjectNodeAction

    Dim result As String = ""
    Try
      TraceIn()

      If projectnode IsNot Nothing Then

        Dim uiprogid As String
        Dim uiresult As Boolean = False
        Dim displaytyp As QuaneVelEnumWindowDisplayTyp
        Dim progidresult As Boolean = False
        ' A non-empty ProgID sends the request to MainForm.ShowMdiWindow; an empty one lets the
        ' node start its own application through IQuaneVelProjectNodeInt.
        uiprogid = GetUserInterfaceProgId(projectnode, uityp, typinfo, displaytyp, progidresult)

        If uiprogid <> "" Then
          If MainForm IsNot Nothing Then
            result = MainForm.ShowMdiWindow(projectnode, uityp, typinfo, uiresult)
          Else
            result = ""
          End If

          If result = "" Then
            ' The message appears only when the frame returned "" and also reported False in
            ' uiresult, so an empty id with uiresult True stays silent.
            If Not uiresult Then
              ShowMessage(modMessage.MessageID.no_gui_available, _
              PWID.QuaneVelEnumMessageTypes.OK Or PWID.QuaneVelEnumMessageTypes.Information, _
              0, projectnode.Caption)
            End If
          End If
        Else
          ' The cast expects the node to implement IQuaneVelProjectNodeInt; otherwise it throws
          ' and "" is returned after ShowExeption.
          result = CType(projectnode, IQuaneVelProjectNodeInt).StartApplication(uityp, typinfo)

          If result = "" Then
            ShowMessage(modMessage.MessageID.no_gui_available, _
            PWID.QuaneVelEnumMessageTypes.OK Or PWID.QuaneVelEnumMessageTypes.Information, _
            0, projectnode.Caption)
          End If
        End If
      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
    Return result
  End Function

  ''' <summary>
  ''' Checks that the node's catalogue object supports device exchange, lets the user pick a
  ''' replacement, and asks the project to perform the exchange under refid. Any failed step returns
  ''' False and skips the later ones.
  ''' </summary>
  Public Function ExchangeProjectNode(ByVal prjnod As IQuaneVelProjectNode, ByVal refid As String) As Boolean Implements PWID.IQuaneVelUIKernel.ExchangeProjectNode
    Dim result As Boolean = False
    Try
      TraceIn()


      Dim replacementnode As IQuaneVelCatalogueNode = Nothing
      Dim replacementparentnode As IQuaneVelProjectNode = Nothing
      result = True
      If prjnod Is Nothing Then result = False

      If result Then
        result = prjnod.CatalogueObject.UseCaseSupported(QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseExchangeDevice)
      End If

      If result Then
        ' The first parent (index 1) is handed to SelectDevice; a node without parents passes
        ' Nothing.
        If prjnod.Parents.Count > 0 Then
          replacementparentnode = prjnod.Parents.Item(1)
        End If
        replacementnode = SelectDevice(replacementparentnode)

        result = Not replacementnode Is Nothing
      End If


      If result Then
        Dim pnodeId As String = ""
        If prjnod IsNot Nothing Then
          pnodeId = CType(prjnod, IQuaneVelDescriptor).id
        End If

        ' The refid is recorded before the project call, so the completion handler, which takes
        ' the same lock, finds it even if the event fires during the call. The entry is dropped
        ' again when the project refuses the exchange.
        SyncLock (m_ExchangeProjectNodeRefCol.SyncRoot)
          m_ExchangeProjectNodeRefCol.Add(refid, refid)
        End SyncLock
        ' True here means the project accepted the request; the outcome is reported through
        ' Project_OnExchangeProjectNode.
        result = PWBO.Project.ExchangeProjectNode(pnodeId, CType(replacementnode, IQuaneVelDescriptor).id, refid)
        If Not result Then
          SyncLock (m_ExchangeProjectNodeRefCol.SyncRoot)
            m_ExchangeProjectNodeRefCol.Remove(refid)
          End SyncLock
        End If

      End If


      TraceOut()

    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return result
  End Function

  ''' <summary>
  ''' Reacts only to completions whose RefId was recorded by ExchangeProjectNode; all other exchange
  ''' events from the project are ignored.
  ''' </summary>
  Private Sub Project_OnExchangeProjectNode(ByVal sender As Object, ByVal e As IOnExchangeProjectNodeEventArgs)
    If (m_ExchangeProjectNodeRefCol IsNot Nothing) Then
      Dim pnId As String = ""
      SyncLock (m_ExchangeProjectNodeRefCol.SyncRoot)
        ' Entries are stored with the refid as both key and value, so removing by the looked-up
        ' value removes the refid's own entry, and each refid is handled once.
        pnId = CStr(m_ExchangeProjectNodeRefCol.Item(e.RefId, ""))
        If pnId <> "" Then
          m_ExchangeProjectNodeRefCol.Remove(pnId)
        End If
      End SyncLock
      If pnId <> "" Then
        ' Only success shows a message. Failures are forwarded through OnExchangeProjectNode
        ' without a message.
        If e.Success = QuaneVelEnumSuccess.Succeeded Then
          ShowMessage(modMessage.MessageID.device_replace_success, QuaneVelEnumMessageTypes.Information Or QuaneVelEnumMessageTypes.OK, 0, e.ErrorReason)
        End If
        RaiseEvent OnExchangeProjectNode(Me, e)
      End If
    End If
  End Sub
  ''' <summary>
  ''' Raised only for exchanges started through ExchangeProjectNode on this object.
  ''' </summary>
  Public Event OnExchangeProjectNode As PWID.OnExchangeProjectNodeEventHandler
  Public Sub OnProjectNameChanged(ByVal name As String) Implements IQuaneVelProjectEvents.OnProjectNameChanged

  End Sub

  ''' <summary>
  ''' The validity callbacks here always return True, so this kernel never vetoes adding,
  ''' disconnecting or removing nodes; the empty handlers ignore those events.
  ''' </summary>
  Public Function AddProjectNodeValid(ByVal refid As String, ByVal parentid As String, ByVal catalogueid As String) As Boolean Implements IQuaneVelProjectEvents.AddProjectNodeValid
    Dim result As Boolean = True

    Return result
  End Function

  Public Function DisconnectNodeValid(ByVal id As String) As Boolean Implements IQuaneVelProjectEvents.DisconnectNodeValid
    Dim result As Boolean = True

    Return result
  End Function

  Public Sub OnAddProjectNode(ByVal refid As String, ByVal id As String) Implements IQuaneVelProjectEvents.OnAddProjectNode
  End Sub

  Public Sub IQuaneVelProjectEvents_OnChanged(ByVal changed As Boolean) Implements IQuaneVelProjectEvents.OnChanged
  End Sub

  Public Sub OnConnectNode(ByVal id As String) Implements IQuaneVelProjectEvents.OnConnectNode
  End Sub

  Public Sub OnDisconnectNode(ByVal id As String) Implements IQuaneVelProjectEvents.OnDisconnectNode
  End Sub

  Public Sub OnDownloadNode(ByVal id As String, ByVal success As Boolean) Implements IQuaneVelProjectEvents.OnDownloadNode
  End Sub

  ''' <summary>
  ''' Unloads every registered window whose source has the removed node's id; windows without a
  ''' source are left alone.
  ''' </summary>
  Public Sub OnRemoveProjectNode(ByVal refid As String, ByVal id As String) Implements IQuaneVelProjectEvents.OnRemoveProjectNode
    Try
      TraceIn()
      ' Counts down, so that windows leaving m_WindowCol during Unload do not shift the positions
      ' still to be visited.
      For irow As Integer = m_WindowCol.Count To 1 Step -1
        Dim iwin As IQuaneVelWindow = CType(m_WindowCol.Item(irow), IQuaneVelWindow)
        If iwin.Source IsNot Nothing Then
          If iwin.Source.id = id Then
            iwin.Unload()
          End If
        End If
      Next

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
  End Sub

  Public Sub OnUploadNode(ByVal id As String, ByVal success As Boolean) Implements IQuaneVelProjectEvents.OnUploadNode
  End Sub


  Public Function RemoveProjectNodeValid(ByVal refid As String, ByVal id As String) As Boolean Implements IQuaneVelProjectEvents.RemoveProjectNodeValid
    Return True
  End Function

  Public Sub OnMoveProjectNode(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String) Implements IQuaneVelProjectEvents.OnMoveProjectNode
  End Sub

  Public Sub OnSaveProjectNode(ByVal id As String, ByVal success As Boolean) Implements IQuaneVelProjectEvents.OnSaveProjectNode
  End Sub

  ''' <summary>
  ''' The one-argument overloads forward to the two-argument forms with Nothing as arguments.
  ''' Without a main form nothing runs and Nothing is returned.
  ''' </summary>
  Public Function BeginInvoke(ByVal dlgt As System.Delegate) As IAsyncResult Implements PWID.IQuaneVelGUIThreadInvoker.BeginInvoke
    Return BeginInvoke(dlgt, Nothing)
  End Function

  Public Function BeginInvoke(ByVal dlgt As System.Delegate, ByVal args() As Object) As IAsyncResult Implements PWID.IQuaneVelGUIThreadInvoker.BeginInvoke
    Dim result As IAsyncResult = Nothing
    Try
      TraceIn()
      If MainForm IsNot Nothing Then
        result = MainForm.GuiThreadBeginInvoke(dlgt, args)
      End If
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
    Return result
  End Function

  Public Function Invoke(ByVal dlgt As System.Delegate) As Object Implements PWID.IQuaneVelGUIThreadInvoker.Invoke
    Return Invoke(dlgt, Nothing)
  End Function


  ''' <summary>
  ''' Returns whatever MainForm.GuiThreadInvoke returns; Nothing when there is no main form or the
  ''' call throws.
  ''' </summary>
  Public Function Invoke(ByVal dlgt As System.Delegate, ByVal args() As Object) As Object Implements PWID.IQuaneVelGUIThreadInvoker.Invoke
    Dim result As Object = Nothing

    Try
      TraceIn()
      If MainForm IsNot Nothing Then
        result = MainForm.GuiThreadInvoke(dlgt, args)
      End If
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
    Return result
  End Function


#End Region
#Region "IQuaneVelAddinCollection"
  ''' <summary>
  ''' Private, so it is reachable only through the IQuaneVelAddinCollection interface; returns 0
  ''' when ADDINCol cannot be read.
  ''' </summary>
  Private ReadOnly Property AddinCount() As Integer Implements PWID.IQuaneVelAddinCollection.Count
    Get
      Dim result As Integer = 0

      Try
        TraceIn()
        result = ADDINCol.Count
        TraceOut()
      Catch ex As Exception
        result = 0
        ShowExeption(ex)
      End Try

      Return result
    End Get
  End Property

  ''' <summary>
  ''' Linear search over the add-in wrappers: the first add-in whose descriptor id matches is
  ''' returned. The result is Nothing when none matches, or after ShowExeption when an add-in fails
  ''' the descriptor cast.
  ''' </summary>
  Public Function IQuaneVelAddinCollection_Item(ByVal descriptorId As String) As IQuaneVelDescriptor Implements PWID.IQuaneVelAddinCollection.Item
    Dim result As IQuaneVelDescriptor = Nothing
    Try
      TraceIn()

      For Each aw As clsAddinWrapper In ADDINCol
        Dim descriptor As IQuaneVelDescriptor = CType(aw.Addin, IQuaneVelDescriptor)

        If descriptor.id = descriptorId Then
          result = descriptor
          Exit For
        End If
      Next

      TraceOut()
    Catch ex As Exception
      result = Nothing
      ShowExeption(ex)
    End Try

    Return result
  End Function
#End Region

  ''' <summary>
  ''' All collections are created here, before Initialize, so the sink methods already work before
  ''' the project is hooked. MainLanguage.Add registers this object, and Dispose removes it again.
  ''' </summary>
  Sub New()
    m_WindowCol = New clsCollection
    m_WindowCallbackCol = New clsCollection
    m_UICallbackCol = New clsCollection
    m_NonModalProgressCol = New clsCollection
    m_UI3CallbackCol = New clsCollection
    m_UI4CallbackCol = New clsCollection
    m_ProgramParameterCallbackCol = New clsCollection
    m_ExchangeProjectNodeRefCol = New clsCollection

    MainLanguage.Add(Me)

  End Sub

  ''' <summary>
  ''' Closes the cached registry keys and unhooks the project sink and handler set in Initialize.
  ''' The fields are cleared only when cleanup succeeded; if it throws, they are kept and False is
  ''' returned. With disposing False nothing is closed, and only the references are dropped.
  ''' </summary>
  Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean
    Dim result As Boolean = False

    If disposing Then
      Try
        MainLanguage.Remove(Me)

        If m_RegKeyAddins IsNot Nothing Then
          m_RegKeyAddins.Close()
        End If
        If m_RegKeyMain IsNot Nothing Then
          m_RegKeyMain.Close()
        End If
        If m_RegKeySettings IsNot Nothing Then
          m_RegKeySettings.Close()
        End If

        If PWBO IsNot Nothing Then
          If PWBO.Project IsNot Nothing Then
            PWBO.Project.RemoveEventSink(Me)
            ' RemoveHandler with a new delegate to the same method on the same object detaches the
            ' one added in Initialize, because delegates compare equal by target and method.
            RemoveHandler PWBO.Project.OnExchangeProjectNode, New OnExchangeProjectNodeEventHandler(AddressOf Project_OnExchangeProjectNode)
          End If

        End If


        result = True
      Catch ex As Exception
        ShowExeption(ex)
      End Try
    Else
      result = True
    End If


    If result Then
      m_WindowCol = Nothing
      m_WindowCallbackCol = Nothing
      m_UICallbackCol = Nothing
      m_UI3CallbackCol = Nothing
      m_UI4CallbackCol = Nothing
      m_ProgramParameterCallbackCol = Nothing
      m_NonModalProgressCol = Nothing
      m_ExchangeProjectNodeRefCol = Nothing

      m_RegKeyAddins = Nothing
      m_RegKeyMain = Nothing
      m_RegKeySettings = Nothing
    End If

    Return result

  End Function

End Class
