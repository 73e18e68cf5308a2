' Picks what to open at program start, from the command line or from a startup dialog, and then
' opens it. ShowStartUpWizard does nothing when the sandbox entry is present. Otherwise it
' resolves an add-in with its UI type, config string, window type, template and profile from /EP
' or /ADDIN. It shows the dialog when no add-in was resolved and either the wizard is enabled or
' /MANU was given. With a template, it subscribes to action events and opens the project, and
' OnOpenProject later queues ShowAddinWindow on the GUI thread; without a template it calls
' ShowAddinWindow directly, which may first load a profile and resume through OnStartAsyncAction.
' Dispose is called once a window has been shown, when an open or load fails, and when no add-in
' was resolved.
Option Strict On
Option Explicit On

Imports PWUtil4

Friend Class clsStartupWizard
       Inherits clsPWBase
	Implements PWID.IQuaneVelActionEvents, PWID.IQuaneVelUIKernelEvents3
	''' <summary>
	''' Lets the event handlers pass ShowAddinWindow to BeginInvoke, so it runs on the GUI thread
	''' rather than inside the event callback.
	''' </summary>
	Private Delegate Sub ShowAddinWindowDelegate()
	Private m_CmdLine As clsCmdLine = Nothing
       Private m_UiType As PWID.QuaneVelEnumUserinterfaceType
       ''' <summary>
       ''' Empty means no config string was given; it is passed on unchanged to the UI lookup and to
       ''' the window calls.
       ''' </summary>
       Private m_UiTypeInfo As String = ""
       Private m_Addin As PWID.IQuaneVelAddinKernel = Nothing
       ''' <summary>
       ''' A non-empty value makes ShowAddinWindow load this profile before showing the window; it
       ''' is cleared on first use.
       ''' </summary>
       Private m_EpaProfile As String = ""
       ''' <summary>
       ''' Set from /WINDOWTYPE or the chosen entry point and only compared against "MDI"; empty
       ''' leaves the choice to the display type.
       ''' </summary>
       Private m_WindowType As String = ""
       ''' <summary>
       ''' Handed to LoadProfile and matched against the ref id in OnStartAsyncAction; only an event
       ''' carrying this id resumes the startup.
       ''' </summary>
       Private m_LayoutRefId As String = ""

	Public Sub New(ByVal cmdline As clsCmdLine)
		m_CmdLine = cmdline
	End Sub

       ''' <summary>
       ''' Clears the command line, config string and add-in before running the base Dispose.
       ''' </summary>
       Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean
           m_CmdLine = Nothing
           m_UiTypeInfo = ""
           m_Addin = Nothing
           Return MyBase.Dispose(disposing)
       End Function

       Private Sub ShowAddinWindow()
           Try
               TraceIn()
               Dim Aok As Boolean = True
               ' The profile is taken and cleared before loading. When OnStartAsyncAction runs
               ' this method again, the profile step is therefore skipped and control goes
               ' straight to showing the window.
               If m_EpaProfile <> "" Then
                   Dim mEpaProfile As String = m_EpaProfile
                   m_EpaProfile = ""
                   ' Subscribed before the load starts, so OnStartAsyncAction can receive the
                   ' completion if the load continues asynchronously.
                   CType(PWPOUiKernel, PWID.IQuaneVelUIKernel3).AddEventSink3(Me)
                   ' If LoadProfile returns True, Aok becomes False: the subscription stays,
                   ' nothing is shown, Dispose is not called, and OnStartAsyncAction finishes the
                   ' work later. If it returns False, the subscription is dropped and the window
                   ' is shown now.
                   Aok = Not ProfileCol.LoadProfile(mEpaProfile, m_LayoutRefId)
                   If Aok = True Then
                       CType(PWPOUiKernel, PWID.IQuaneVelUIKernel3).RemoveEventSink3(Me)
                   End If
               End If
               If Aok = True Then
                   Dim IsMDI As Boolean = True
                   Dim winType As PWID.QuaneVelEnumWindowDisplayTyp

                   ' CanShow True lets the add-in start its own application; it turns False when
                   ' GetUserInterfaceProgId returns a non-empty id, and the UI kernel then shows
                   ' the window. IsMDI stays True only for the Float and ModalFloat display types.
                   Dim CanShow As Boolean = True
                   If GetUserInterfaceProgId(m_Addin, m_UiType, m_UiTypeInfo, winType, False) <> "" Then
                       CanShow = False
                       If (winType <> PWID.QuaneVelEnumWindowDisplayTyp.RDT_Float) And _
                          (winType <> PWID.QuaneVelEnumWindowDisplayTyp.RDT_ModalFloat) Then
                           IsMDI = False
                       End If
                   End If

                   If CanShow = True Then
                       m_Addin.StartApplication(m_UiType, m_UiTypeInfo)
                   Else
                       ' A given window type overrides the display type. "MDI" in any letter case
                       ' makes IsMDI False and leads to ShowWindow, while any other non-empty
                       ' value, such as "Float", makes it True and leads to ShowModalWindow.
                       If m_WindowType <> "" Then
                           IsMDI = (m_WindowType.ToUpper <> "MDI")
                       End If
                       If IsMDI Then
                           PWPOUiKernel.ShowModalWindow(CType(m_Addin, PWID.IQuaneVelDescriptor), m_UiType, m_UiTypeInfo)
                       Else
                           PWPOUiKernel.ShowWindow(CType(m_Addin, PWID.IQuaneVelDescriptor), m_UiType, m_UiTypeInfo)
                       End If
                   End If
                   ' Reached only when no asynchronous profile load is pending; a thrown exception
                   ' also skips it.
                   Dispose()
               End If
               TraceOut(Nothing)
               Return
           Catch ex As Exception
               Call ShowExeption(ex)
           End Try
       End Sub

	Friend Function ShowStartUpWizard(ByVal recentfiles As String()) As Boolean
		' Returned as True unless a file or template picked in the dialog is opened, the
		' project-open choice succeeds, or a template open has been started.
		Dim BOk As Boolean = True
           ' When the sandbox entry is present, nothing is resolved or shown, and True is returned
           ' without disposing.
           Dim ACmdLineEntry As clsCmdLineEntry = m_CmdLine.GetCmdLineEntry(CCMDLINE_SANDBOX)
           If ACmdLineEntry Is Nothing Then
               Dim i As Integer
               Dim AddinWrapper As clsAddinWrapper
               ' The stored program parameter decides whether the dialog may appear; /MANU below
               ' forces it on.
               Dim showWizard As Boolean = CType(ProgramParameterShowStartupWizard.Value, Boolean)
               Dim Manu As String = ""
               Dim bCheck As Boolean = False
               Dim msTempLate As String = ""
               m_Addin = Nothing
               ' A manufacturer on the command line skips /EP and /ADDIN entirely, so an add-in
               ' can then only come from the dialog, whose lists are filtered to that
               ' manufacturer.
               ACmdLineEntry = m_CmdLine.GetCmdLineEntry(CCMDLINE_MANU)
               If ACmdLineEntry IsNot Nothing Then
                   Manu = ACmdLineEntry.Value
                   showWizard = True
               Else
                   ' The /EP value is parsed into an entry point, and its parts are added as the
                   ' individual entries read below. /EP and a full set of /ADDIN, /UITYPE and
                   ' related arguments therefore take the same path.
                   ACmdLineEntry = m_CmdLine.GetCmdLineEntry("EP")
                   If ACmdLineEntry IsNot Nothing Then
                       Dim toEntryPointDesc As New clsEntryPointDesc(ACmdLineEntry.Value)
                       m_CmdLine.AddCmdLineEntry(CCMDLINE_ADDIN, toEntryPointDesc.AddinId)
                       m_CmdLine.AddCmdLineEntry(CCMDLINE_UITYPE, CInt(toEntryPointDesc.UiTyp).ToString)
                       m_CmdLine.AddCmdLineEntry(CCMDLINE_CONFIGSTRING, toEntryPointDesc.UiTypInfo)
                       m_CmdLine.AddCmdLineEntry(CCMDLINE_TEMPLATE, toEntryPointDesc.Template)
                       m_CmdLine.AddCmdLineEntry(CCMDLINE_EPAPROFILE, toEntryPointDesc.EpaProfile)
                       m_CmdLine.AddCmdLineEntry(CCMDLINE_WINDOWTYPE, toEntryPointDesc.WindowType)
                   End If
                   ACmdLineEntry = m_CmdLine.GetCmdLineEntry(CCMDLINE_ADDIN)
                   If ACmdLineEntry IsNot Nothing Then
                       Dim addinID As String = ACmdLineEntry.Value
                       ' Add-in ids are compared case-insensitively over the 1-based add-in list,
                       ' and the first match wins.
                       For i = 1 To ADDINCol.Count
                           AddinWrapper = CType(ADDINCol.Item(i, Nothing), clsAddinWrapper)
                           If String.Compare(AddinWrapper.AddinDesc.Id, addinID, True) = 0 Then
                               m_Addin = AddinWrapper.Addin
                               Exit For
                           End If
                       Next i
                       ' An unknown id is only recorded as an error and leaves m_Addin Nothing, so
                       ' the dialog can still appear if enabled.
                       If m_Addin Is Nothing Then
                           PWBOError.Add(CType(PWPO, PWID.IQuaneVelDescriptor), "Cmline argument /ADDIN: Addin not found!")
                       Else
                           ACmdLineEntry = m_CmdLine.GetCmdLineEntry(CCMDLINE_UITYPE)
                           If ACmdLineEntry IsNot Nothing Then
                               Try
                                   ' Val reads the leading number, so "3" and "3x" both give 3 and
                                   ' a non-numeric value gives 0. Only a number too large for
                                   ' Integer throws, and that is recorded as an error.
                                   m_UiType = CType(CInt(Val(ACmdLineEntry.Value)), PWID.QuaneVelEnumUserinterfaceType)
                               Catch ex As Exception
                                   PWBOError.Add(CType(PWPO, PWID.IQuaneVelDescriptor), "Cmline argument /UITYPE: Invalid UITYPE")
                               End Try
                           Else
                               ' A missing UITYPE is only recorded; the add-in stays selected and
                               ' m_UiType keeps its current value.
                               PWBOError.Add(CType(PWPO, PWID.IQuaneVelDescriptor), "Cmline argument /ADDIN: Cmdline argument UITYPE not found")
                           End If
                           ACmdLineEntry = m_CmdLine.GetCmdLineEntry(CCMDLINE_CONFIGSTRING)
                           If ACmdLineEntry IsNot Nothing Then
                               m_UiTypeInfo = ACmdLineEntry.Value
                           End If
                           ACmdLineEntry = m_CmdLine.GetCmdLineEntry(CCMDLINE_WINDOWTYPE)
                           If ACmdLineEntry IsNot Nothing Then
                               m_WindowType = ACmdLineEntry.Value
                           End If
                           ' The profile is read only together with a template, so on the command
                           ' line a profile without a template is ignored.
                           ACmdLineEntry = m_CmdLine.GetCmdLineEntry(CCMDLINE_TEMPLATE)
                           If ACmdLineEntry IsNot Nothing Then
                               msTempLate = ACmdLineEntry.Value
                               ACmdLineEntry = m_CmdLine.GetCmdLineEntry(CCMDLINE_EPAPROFILE)
                               If ACmdLineEntry IsNot Nothing Then
                                   m_EpaProfile = ACmdLineEntry.Value
                               End If
                           End If
                       End If
                   End If
               End If
               ' The dialog path runs only when nothing was resolved above and the wizard is
               ' enabled.
               If (m_Addin Is Nothing) And showWizard Then

                   ' ******* Get all addin with nodes
                   Dim addinco As PWID.IQuaneVelAddinKernel = Nothing
                   Dim AddinNodeCol As New clsCollection
                   ' Each section name under the EntryPoints registry key is parsed as an entry
                   ' point. Invalid ones, and with /MANU those of other manufacturers, are left
                   ' out; the rest are keyed by Id so the dialog's result can look them up.
                   Dim ListEntry As Collection = clsRegistry.EnumerateSections( _
                                      Microsoft.Win32.Registry.LocalMachine, _
                                      QuaneVel.LocalMachineRegistryPath & _
                                      "\EntryPoints")
                   If ListEntry IsNot Nothing Then
                       For i = 1 To ListEntry.Count
                           Dim entrypointdesc As New clsEntryPointDesc(CStr(ListEntry.Item(i)))
                           If entrypointdesc.Valid Then
                               bCheck = True
                               If Manu <> "" Then bCheck = (entrypointdesc.Manufacturer = Manu)
                               If bCheck = True Then
                                   AddinNodeCol.Add(entrypointdesc, entrypointdesc.Id, Nothing, Nothing)
                               End If
                           End If
                       Next i
                   End If

                   Dim MenuAddinCol As New clsCollection
                   ' MenuAddinCol and NodeCol grow together, so one index gives both an item's add-in
                   ' and its menu entry; the "Addi:" branch relies on this.
                   Dim NodeCol As New clsCollection
                   For i = 1 To ADDINCol.Count
                       bCheck = True
                       AddinWrapper = CType(ADDINCol.Item(i, Nothing), clsAddinWrapper)
                       If Manu <> "" Then bCheck = (AddinWrapper.AddinDesc.Manufacturer = Manu)
                       If bCheck = True Then
                           Dim Menu As PWID.IQuaneVelMenu
                           ' The add-in with this fixed Id offers its plant-structure menu; every
                           ' other add-in offers its toolbar menu.
                           If String.Compare(AddinWrapper.AddinDesc.Id, "{97FF25D2-9CEE-4CF9-9B6D-23EC61057197}", True) = 0 Then
                               Menu = AddinWrapper.Addin.GetMenu(PWID.QuaneVelEnumMenuTyp.MNU_PlantStructure, Nothing)
                           Else

                               Menu = AddinWrapper.Addin.GetMenu(PWID.QuaneVelEnumMenuTyp.MNU_Toolbar, Nothing)
                           End If
                           If Not Menu Is Nothing Then
                               ' A menu item whose add-in, UI type and type info match an entry
                               ' point is not listed itself. Instead, that entry point takes the
                               ' item's caption as its name, so the dialog shows the choice only
                               ' once.
                               For j As Integer = 1 To CInt(Menu.Count)
                                   bCheck = True
                                   Dim k As Integer
                                   For k = 1 To AddinNodeCol.Count
                                       Dim AProject As clsEntryPointDesc = CType(AddinNodeCol.Item(k, Nothing), clsEntryPointDesc)
                                       If (String.Compare(AProject.AddinId, AddinWrapper.AddinDesc.Id, True) = 0) And (AProject.UiTyp = Menu.Item(j).UiTyp) _
                                        And (AProject.UiTypInfo = Menu.Item(j).UiTypInfo) Then
                                           AProject.Name = Menu.Item(j).Caption
                                           bCheck = False
                                           Exit For
                                       End If
                                   Next
                                   If bCheck = True Then
                                       MenuAddinCol.Add(AddinWrapper.Addin, Nothing, Nothing, Nothing)
                                       NodeCol.Add(Menu.Item(j), Nothing, Nothing, Nothing)
                                   End If
                               Next j
                           End If
                       End If
                   Next i
                   Dim ADialog As New frmStartup
                   ' The dialog gets the recent files, menu items and entry points and returns a
                   ' prefixed choice; an empty result skips every action below and leaves BOk
                   ' True.
                   Dim sRet As String = ADialog.OpenDiaolog(recentfiles, NodeCol, AddinNodeCol)
                   ADialog.Dispose()
                   ADialog = Nothing
                   If sRet <> "" Then
                       ' NextString takes the text before the first ':' off sRet, and the ':' is
                       ' added back for comparison. For a choice of "<prefix>:3", ActionKz is
                       ' "<prefix>:" and sRet is left as "3".
                       Dim ActionKz As String = clsStringUtil.NextString(sRet, ":", "", False) & ":"
                       If ActionKz = CWIZ_PREFIX_FILE Then
                           BOk = False
                           PWBOAction.OpenProject(sRet, PWID.QuaneVelEnumSaveMode.VersionMode_Login)
                       ElseIf ActionKz = CWIZ_PREFIX_TEMPLATE Then
                           BOk = False
                           PWBOAction.OpenProject(sRet, PWID.QuaneVelEnumSaveMode.VersionMode_Login)
                       ElseIf ActionKz = CWIZ_PREFIX_PROJECTOPEN Then
                           ' Opened with an empty path; BOk turns False only when OpenProject
                           ' reports True.
                           If PWBOAction.OpenProject("", PWID.QuaneVelEnumSaveMode.VersionMode_Login) Then
                               BOk = False
                           End If
                       ElseIf ActionKz = CWIZ_PREFIX_ADDIN Then
                           ' Val of the remainder, for example 3, is a 1-based position that picks
                           ' matching entries from both lists.
                           addinco = CType(MenuAddinCol.Item(Val(sRet), Nothing), PWID.IQuaneVelAddinKernel)
                           Dim AMenuItem As PWID.IQuaneVelMenuItem = CType(NodeCol.Item(Val(sRet), Nothing), PWID.IQuaneVelMenuItem)
                           ' The window is shown here and m_Addin stays Nothing, so the object is
                           ' disposed at the end of this method.
                           PWPOUiKernel.ShowModalWindow(CType(addinco, PWID.IQuaneVelDescriptor), AMenuItem.UiTyp, AMenuItem.UiTypInfo)
                       ElseIf ActionKz = CWIZ_PREFIX_ENTRYPOINT Then
                           ' The remainder is the entry point's Id, the key it was stored under.
                           ' If its add-in is found, its settings replace any command-line ones
                           ' and go through the same template-or-window step below.
                           Dim AProject As clsEntryPointDesc = CType(AddinNodeCol.Item(sRet, Nothing), clsEntryPointDesc)
                           If Not AProject Is Nothing Then
                               For i = 1 To ADDINCol.Count
                                   AddinWrapper = CType(ADDINCol.Item(i, Nothing), clsAddinWrapper)
                                   If String.Compare(AddinWrapper.AddinDesc.Id, AProject.AddinId, True) = 0 Then
                                       m_Addin = AddinWrapper.Addin
                                       Exit For
                                   End If
                               Next
                               If Not m_Addin Is Nothing Then
                                   m_UiType = AProject.UiTyp
                                   m_UiTypeInfo = AProject.UiTypInfo
                                   m_EpaProfile = AProject.EpaProfile
                                   msTempLate = AProject.Template
                                   m_WindowType = AProject.WindowType
                               End If
                           End If
                       End If
                   End If
               End If
               ' A template is opened first, with this object subscribed to action events. A False
               ' result disposes at once; True leaves OnOpenProject to show the window later.
               If Not m_Addin Is Nothing Then
                   If msTempLate <> "" Then
                       PWBOAction.AddEventSink(Me)
                       If PWBOAction.OpenProject(msTempLate, PWID.QuaneVelEnumSaveMode.VersionMode_Login) = False Then
                           Dispose()
                       Else
                           BOk = False
                       End If
                   Else
                       ' Without a template, the window and any profile are handled now, and
                       ' ShowAddinWindow disposes when done.
                       ShowAddinWindow()
                   End If
               Else
                   Dispose()
               End If
           End If
           Return BOk
       End Function

       ''' <summary>
       ''' The subscription is dropped first so later project opens do not reach this object. On
       ''' success, ShowAddinWindow is queued on the GUI thread instead of running inside the event.
       ''' </summary>
       Private Sub PWID_IQuaneVelActionEvents_OnOpenProject(ByVal success As Boolean) Implements PWID.IQuaneVelActionEvents.OnOpenProject
           Try
               TraceIn()
               PWBOAction.RemoveEventSink(Me)
               If success Then
                   CType(PWPO, PWID.IQuaneVelGUIThreadInvoker).BeginInvoke(New ShowAddinWindowDelegate(AddressOf ShowAddinWindow))
               Else
                   Dispose()
               End If
               TraceOut(Nothing)
               Return
           Catch ex As Exception
               Call ShowExeption(ex)
           End Try
       End Sub

       ''' <summary>
       ''' The other action events need no handling here, and ScanDeviceCatalogueValid always
       ''' answers True.
       ''' </summary>
       Private Sub PWID_IQuaneVelActionEvents_OnChangeState(ByVal id As String, ByVal state As Boolean) Implements PWID.IQuaneVelActionEvents.OnChangeState
       End Sub

       Private Sub PWID_IQuaneVelActionEvents_OnNewProject(ByVal success As Boolean) Implements PWID.IQuaneVelActionEvents.OnNewProject
       End Sub

       Private Sub PWID_IQuaneVelActionEvents_OnSaveProject() Implements PWID.IQuaneVelActionEvents.OnSaveProject
       End Sub

       Private Sub PWID_IQuaneVelActionEvents_OnScanDeviceCatalgue(ByVal success As Boolean) Implements PWID.IQuaneVelActionEvents.OnScanDeviceCatalgue
       End Sub

       Private Function PWID_IQuaneVelActionEvents_ScanDeviceCatalogueValid() As Boolean Implements PWID.IQuaneVelActionEvents.ScanDeviceCatalogueValid
           Return True
       End Function

       ''' <summary>
       ''' Events for other ref ids are ignored and keep the subscription. The matching event
       ''' unsubscribes and, on success, queues ShowAddinWindow, which skips the already-cleared
       ''' profile step and shows the window.
       ''' </summary>
       Public Sub OnStartAsyncAction(ByVal refid As String, ByVal success As Boolean) Implements PWID.IQuaneVelUIKernelEvents3.OnStartAsyncAction
           If m_LayoutRefId = refid Then
               CType(PWPOUiKernel, PWID.IQuaneVelUIKernel3).RemoveEventSink3(Me)
               If success Then
                   CType(PWPO, PWID.IQuaneVelGUIThreadInvoker).BeginInvoke(New ShowAddinWindowDelegate(AddressOf ShowAddinWindow))
               Else
                   Dispose()
               End If
           End If
       End Sub

       Public Sub OnShowPlantNodeMenu(ByVal seqid As String, ByVal item As PWID.IQuaneVelMenuItem) Implements PWID.IQuaneVelUIKernelEvents3.OnShowPlantNodeMenu
       End Sub
   End Class
