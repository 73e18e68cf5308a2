Namespace PWID

#Region "Descriptor and information"
    ''' <summary>
    ''' Windows, project nodes, catalogue nodes, add-ins, menu items and IQuaneVelInfomation inherit
    ''' it, and calls such as ShowWindow, ShowMessageBox and IQuaneVelLog.Add take it as their
    ''' source. So id, typ and version are what any receiver can read from an object it is handed.
    ''' </summary>
    Public Interface IQuaneVelDescriptor
        ReadOnly Property id() As String
        ReadOnly Property typ() As QuaneVelEnumObjectTyp
        ReadOnly Property version() As String
    End Interface

    Public Interface IQuaneVelInfomation
        Inherits IQuaneVelDescriptor
        ReadOnly Property Company() As String
        ReadOnly Property CompanyIcon() As System.Drawing.Icon
        ReadOnly Property Description() As String
        ReadOnly Property Icon() As System.Drawing.Icon
        ReadOnly Property Name() As String
    End Interface
#End Region

#Region "Windows"
    Public Interface IQuaneVelWindow
        Inherits IQuaneVelDescriptor
        Function AddEventSink(ByVal sink As IQuaneVelWindowEvents) As Boolean
        Function RemoveEventSink(ByVal sink As IQuaneVelWindowEvents) As Boolean
        Property Caption() As String
        ReadOnly Property Source() As IQuaneVelDescriptor
        Property Language() As Integer
        Sub Show()
        ''' <summary>
        ''' VB names ignore case, so this Shadows hides the inherited typ. Through IQuaneVelWindow a
        ''' caller gets a QuaneVelEnumWindowTyp, through IQuaneVelDescriptor a
        ''' QuaneVelEnumObjectTyp, and an implementer must supply both members. IQuaneVelProjectNode
        ''' and IQuaneVelAddinKernel shadow typ the same way with their own enums.
        ''' </summary>
        Shadows ReadOnly Property Typ() As QuaneVelEnumWindowTyp
        Function Unload() As Boolean
        ReadOnly Property UiTypInfo() As String
        ReadOnly Property UiTyp() As QuaneVelEnumUserinterfaceType
        Function OnProgress(ByVal progress As Single, ByVal state As String) As Boolean
    End Interface

    ''' <summary>
    ''' UnloadValid is the only member here that returns a value, so it is the only way a sink can
    ''' answer the window. The same pairing of a Boolean Valid function with On subs recurs in
    ''' IQuaneVelProgramParameterEvents, IQuaneVelProjectEvents and IQuaneVelActionEvents.
    ''' </summary>
    Public Interface IQuaneVelWindowEvents
        Sub OnLoad(ByVal wnd As IQuaneVelWindow)
        Function UnloadValid(ByVal wnd As IQuaneVelWindow) As Boolean
        Sub OnUnload(ByVal wnd As IQuaneVelWindow)
    End Interface

    Public Interface IQuaneVelWindowCollection
        Function AddEventSink(ByVal sink As IQuaneVelWindowCollectionEvents) As Boolean
        Function RemoveEventSink(ByVal sink As IQuaneVelWindowCollectionEvents) As Boolean
        ReadOnly Property Count() As Integer
        ''' <summary>
        ''' index is typed Object, so the signature accepts a number or a key alike; which of them
        ''' an implementer resolves is its own choice. Every collection and menu in this file uses
        ''' this form except IQuaneVelAddinCollection, which takes a String id.
        ''' </summary>
        Function Item(ByVal index As Object) As IQuaneVelWindow
    End Interface

    Public Interface IQuaneVelWindowCollectionEvents
        Sub OnAdd(ByVal index As Object)
        Sub OnRemove(ByVal index As Object)
    End Interface

    ''' <summary>
    ''' Because it inherits IQuaneVelWindow, the events object passed to IQuaneVelControl.Initialise
    ''' is itself a full window with caption, sinks and Show. It adds a parameterless OnUnload
    ''' beside the window's Unload function.
    ''' </summary>
    Public Interface IQuaneVelControlEvents
        Inherits IQuaneVelWindow
        Sub OnUnload()
    End Interface

    Public Interface IQuaneVelControl
        ''' <summary>
        ''' uityp and uitypinfo are the same pair of types that IQuaneVelUIKernel.ShowWindow,
        ''' GetWindowControl and IQuaneVelMenuItem carry.
        ''' </summary>
        Function Initialise(ByVal events As IQuaneVelControlEvents, ByVal source As IQuaneVelDescriptor, ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal uitypinfo As String) As Boolean
        Function Unload() As Boolean
        Property Language() As Integer
    End Interface

    Public Interface IQuaneVelControlInformation
        Function GetUserInterfaceProgId(ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String
    End Interface

    ''' <summary>
    ''' Unlike IQuaneVelControlInformation it returns a second result through the ByRef
    ''' windowdisplaytyp. A caller passes a variable and reads it after the call; a constant or
    ''' expression argument is copied to a temporary and the value is lost.
    ''' </summary>
    Public Interface IQuaneVelControlInformation1
        Function GetUserInterfaceProgId(ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String, ByRef windowdisplaytyp As QuaneVelEnumWindowDisplayTyp) As String
    End Interface
#End Region

#Region "UI kernel"
    ''' <summary>
    ''' QuaneVelKernel() leads from this UI side to the kernel. IQuaneVelKernelInt.Initialise and
    ''' IQuaneVelAddinKernel.Initialise are handed an IQuaneVelUIKernel, so each side can reach the
    ''' other.
    ''' </summary>
    Public Interface IQuaneVelUIKernel
        Function AddEventSink(ByVal sink As IQuaneVelUIKernelEvents) As Boolean
        Function RemoveEventSink(ByVal sink As IQuaneVelUIKernelEvents) As Boolean
        Function QuaneVelKernel() As IQuaneVelKernel
        Function ShowMessageBox(ByVal Descriptor As IQuaneVelDescriptor, ByVal message As String, ByVal Title As String, ByVal msgtyp As QuaneVelEnumMessageTypes) As QuaneVelEnumMessageReturn
        Function ShowModalWindow(ByVal src As IQuaneVelDescriptor, ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String
        Function ShowWindow(ByVal src As IQuaneVelDescriptor, ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String
        Function ShowProgressWindow(ByVal src As IQuaneVelDescriptor, ByVal title As String) As String
        Function ShowNonModalProgressWindow(ByVal src As IQuaneVelDescriptor, ByVal title As String) As String
        Function GetWindowControl(ByVal src As IQuaneVelDescriptor, ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As IQuaneVelWindow
        Function DoProjectNodeAction(ByVal projectnode As IQuaneVelProjectNode, ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String
        Function ExchangeProjectNode(ByVal prjnod As IQuaneVelProjectNode, ByVal refid As String) As Boolean
        ''' <summary>
        ''' The delegates of these four events are Subs, so a handler passes its answer back only
        ''' through the writable Allowed, Handled and, for message boxes, MessageReturn of the
        ''' argument object. ShowModalWindowAllowed and ShowWindowAllowed share one delegate and
        ''' argument type, so a handler serving both cannot tell them apart from its arguments.
        ''' </summary>
        Event ShowMessageBoxAllowed As ShowMessageBoxAllowedEventHandler
        Event ShowModalWindowAllowed As ShowWindowAllowedEventHandler
        Event ShowNonModalProgressWindowAllowed As ShowNonModalProgressWindowEventHandler
        Event ShowWindowAllowed As ShowWindowAllowedEventHandler
    End Interface

    ''' <summary>
    ''' IQuaneVelUIKernel3 and IQuaneVelUIKernel4 do not inherit IQuaneVelUIKernel. An object has to
    ''' be tested for each with TypeOf or TryCast, and their sinks go through AddEventSink3 and
    ''' AddEventSink4, not AddEventSink.
    ''' </summary>
    Public Interface IQuaneVelUIKernel3
        Function AddEventSink3(ByVal sink As IQuaneVelUIKernelEvents3) As Boolean
        Function RemoveEventSink3(ByVal sink As IQuaneVelUIKernelEvents3) As Boolean
        ''' <summary>
        ''' Takes a whole provider collection under one refid and title.
        ''' IQuaneVelUIKernelEvents3.OnStartAsyncAction carries a refid of the same type together
        ''' with a success flag.
        ''' </summary>
        Function StartAsyncAction(ByVal refid As String, ByVal title As String, ByVal actioncol As IQuaneVelAsyncActionProviderCollection) As Boolean
    End Interface

    Public Interface IQuaneVelUIKernel4
        Function AddEventSink4(ByVal sink As IQuaneVelUIKernelEvents4) As Boolean
        Function RemoveEventSink4(ByVal sink As IQuaneVelUIKernelEvents4) As Boolean
    End Interface

    ' Asks the frame to show its device or plant context menu, or to rebuild an add-in menu.
    Public Interface IQuaneVelUIKernelAction
        Sub ShowDeviceMenu(ByVal node As IQuaneVelProjectNode)
        ''' <summary>
        ''' IQuaneVelPlantNode3 is not a descriptor; its ProjectNode property leads to the kind of
        ''' node that ShowDeviceMenu takes.
        ''' </summary>
        Sub ShowPlantMenu(ByVal node As IQuaneVelPlantNode3)
        Sub UpdateAddinMenu(ByVal typ As QuaneVelEnumMenuTyp)
    End Interface

    Public Interface IQuaneVelUIKernelEvents
        Sub OnShowWindow(ByVal id As String, ByVal wnd As IQuaneVelWindow)
        Sub OnShowProgressWindow(ByVal id As String, ByVal wnd As IQuaneVelWindow)
        Sub OnInitialisedFinished()
    End Interface

    Public Interface IQuaneVelUIKernelEvents3
        Sub OnStartAsyncAction(ByVal refid As String, ByVal success As Boolean)
        Sub OnShowPlantNodeMenu(ByVal seqid As String, ByVal item As IQuaneVelMenuItem)
    End Interface

    Public Interface IQuaneVelUIKernelEvents4
        Sub OnSingleInstanceReloaded(ByVal commandline As String)
    End Interface

    ''' <summary>
    ''' Does not inherit IQuaneVelUIKernelEvents. A class implementing both must map two
    ''' OnShowWindow members, which VB allows as overloads because this one has the extra
    ''' reactivated parameter.
    ''' </summary>
    Public Interface IQuaneVelUIKernelEvents5
        Sub OnShowWindow(ByVal id As String, ByVal wnd As IQuaneVelWindow, ByVal reactivated As Boolean)
    End Interface

    Public Interface IQuaneVelGUIThreadInvoker
        ''' <summary>
        ''' Both methods take a plain System.Delegate, so any delegate type fits. Invoke returns its
        ''' result as Object, which the caller casts to the delegate's return type, while
        ''' BeginInvoke returns an IAsyncResult.
        ''' </summary>
        Function BeginInvoke(ByVal dlgt As System.Delegate) As IAsyncResult
        Function BeginInvoke(ByVal dlgt As System.Delegate, ByVal args() As Object) As IAsyncResult
        Function Invoke(ByVal dlgt As System.Delegate) As Object
        Function Invoke(ByVal dlgt As System.Delegate, ByVal args() As Object) As Object
    End Interface

    ''' <summary>
    ''' The whole parameter set travels as one String, out through GetParameter and in through
    ''' SetParameter. The sink's SetParameterValid gets that same string and returns a Boolean.
    ''' </summary>
    Public Interface IQuaneVelProgramParameter
        Function AddEventSink(ByVal sink As IQuaneVelProgramParameterEvents) As Boolean
        Function RemoveEventSink(ByVal sink As IQuaneVelProgramParameterEvents) As Boolean
        Function GetParameter() As String
        Function SetParameter(ByVal xmlstream As String) As Boolean
    End Interface

    Public Interface IQuaneVelProgramParameterEvents
        Sub OnSetParameter(ByVal xmlstream As String)
        Function SetParameterValid(ByVal xmlstream As String) As Boolean
    End Interface

    Public Interface IQuaneVelAddinCollection
        ReadOnly Property Count() As Integer
        Function Item(ByVal descriptorId As String) As IQuaneVelDescriptor
    End Interface

    ''' <summary>
    ''' Each property returns a Microsoft.Win32.RegistryKey, an object that holds an
    ''' operating-system handle until it is closed or disposed.
    ''' </summary>
    Public Interface IQuaneVelRegistry
        ReadOnly Property KeyAddins() As Microsoft.Win32.RegistryKey
        ReadOnly Property KeyMain() As Microsoft.Win32.RegistryKey
        ReadOnly Property KeySettings() As Microsoft.Win32.RegistryKey
    End Interface

    ''' <summary>
    ''' OnChanged and OnUnload pass the add-in itself, so one sink can serve several add-ins;
    ''' OnTerminateApplication passes only a refid.
    ''' </summary>
    Public Interface IQuaneVelAddinKernelEvents
        Sub OnChanged(ByVal addin As IQuaneVelAddinKernel)
        Sub OnTerminateApplication(ByVal refid As String)
        Sub OnUnload(ByVal addin As IQuaneVelAddinKernel)
    End Interface
#End Region

#Region "Asynchronous actions"
    ''' <summary>
    ''' StartAction is given the events object that carries OnProgress, OnEndAction and OnMessage.
    ''' CancelAction, OnEndAction and OnMessage all name the action by a String refid.
    ''' </summary>
    Public Interface IQuaneVelAsyncActionProvider
        Function StartAction(ByVal refid As String, ByVal events As IQuaneVelAsyncActionEvents) As Boolean
        Sub CancelAction(ByVal refid As String)
        ReadOnly Property Caption() As String
    End Interface

    Public Interface IQuaneVelAsyncActionProviderCollection
        ReadOnly Property Count() As Integer
        Function Item(ByVal index As Object) As IQuaneVelAsyncActionProvider
    End Interface

    Public Interface IQuaneVelAsyncActionEvents
        ''' <summary>
        ''' Same signature as IQuaneVelWindow.OnProgress, a Single progress and a state text
        ''' returning Boolean, so values an action reports can be handed to a window unchanged.
        ''' </summary>
        Function OnProgress(ByVal progress As Single, ByVal state As String) As Boolean
        Sub OnEndAction(ByVal refid As String, ByVal success As Boolean)
        Sub OnMessage(ByVal refid As String, ByVal message As String)
    End Interface

    Public Interface IQuaneVelLoadAction
        Function AddActionProvider(ByVal provider As IQuaneVelAsyncActionProvider) As Boolean
        Function RemoveActionProvider(ByVal provider As IQuaneVelAsyncActionProvider) As Boolean
    End Interface
#End Region

#Region "Kernel"
    ''' <summary>
    ''' Project and Clipboard share the IQuaneVelProject type, and SelectedClipboardNode is an
    ''' IQuaneVelProjectNode like SelectedProjectNode. SelectedProjectNode is the only selection
    ''' with a setter; the catalogue and clipboard selections are read-only.
    ''' </summary>
    Public Interface IQuaneVelKernel
        ReadOnly Property Project() As IQuaneVelProject
        ReadOnly Property Catalogue() As IQuaneVelCatalogueNodeCollection
        ReadOnly Property Clipboard() As IQuaneVelProject
        ReadOnly Property Database() As IQuaneVelDatabase
        ReadOnly Property UserAuthentication() As IQuaneVelUserAuthentication
        Property SelectedProjectNode() As IQuaneVelProjectNode
        ReadOnly Property SelectedCatalogueNode() As IQuaneVelCatalogueNode
        ReadOnly Property SelectedClipboardNode() As IQuaneVelProjectNode
        ReadOnly Property UserName() As String
        ''' <summary>
        ''' Returns a QuaneVelEnumDatenbankRole, whereas IQuaneVelUserAuthentication.UserRole of the
        ''' same name returns a QuaneVelEnumUserRole. The two enums have different values and are
        ''' not interchangeable.
        ''' </summary>
        ReadOnly Property UserRole() As QuaneVelEnumDatenbankRole
        ReadOnly Property IsActive() As Boolean
        Function AddEventSink(ByVal sink As IQuaneVelKernelEvents) As Boolean
        Function RemoveEventSink(ByVal sink As IQuaneVelKernelEvents) As Boolean
    End Interface

    ''' <summary>
    ''' Does not inherit IQuaneVelKernel, so an object has to be tested for it separately before
    ''' Plant or SelectedPlantNode can be used.
    ''' </summary>
    Public Interface IQuaneVelKernel3
        ReadOnly Property Plant() As IQuaneVelPlant
        Property SelectedPlantNode() As IQuaneVelPlantNode3
    End Interface

    Public Interface IQuaneVelKernelInt
        Function Initialise(ByVal uikernel As IQuaneVelUIKernel) As Boolean
        Sub Terminate()
        Property Language() As Integer
        Sub SaveDeviceCatalogue()
    End Interface

    Public Interface IQuaneVelErrorHandler
        Sub Add(ByVal source As IQuaneVelDescriptor, ByVal text As String)
        ReadOnly Property ErrorCount() As Integer
        Sub Acknowledge()
        Function AddEventSink(ByVal sink As IQuaneVelErrorhandlerEvents) As Boolean
    End Interface

    Public Interface IQuaneVelErrorhandlerEvents
        Sub OnAcknowledge()
        Sub OnAdd(ByVal id As String)
        Sub OnClear()
    End Interface

    Public Interface IQuaneVelLog
        ''' <summary>
        ''' typ is a QuaneVelEnumLogTyp, whose only named value is EnumLogError (4). LogItem looks
        ''' an entry up by a String id, the type IQuaneVelLogEvents.onAdd passes.
        ''' </summary>
        Sub Add(ByVal source As IQuaneVelDescriptor, ByVal typ As QuaneVelEnumLogTyp, ByVal text As String)
        Function LogItem(ByVal id As String) As IQuaneVelLogDescriptor
        Function AddEventSink(ByVal sink As IQuaneVelLogEvents) As Boolean
        Function RemoveEventSink(ByVal sink As IQuaneVelLogEvents) As Boolean
    End Interface

    Public Interface IQuaneVelLogDescriptor
        ReadOnly Property Source() As IQuaneVelDescriptor
        ReadOnly Property Description() As String
    End Interface

    Public Interface IQuaneVelLogEvents
        Sub onAdd(ByVal id As String)
        Sub onClear()
    End Interface

    Public Interface IQuaneVelAction
        Function AddEventSink(ByVal sink As IQuaneVelActionEvents) As Boolean
        Function RemoveEventSink(ByVal sink As IQuaneVelActionEvents) As Boolean
        ''' <summary>
        ''' NewProject, OpenProject and OpenTemplate take a QuaneVelEnumSaveMode, while SaveProject
        ''' and SaveTemplate take none; every method here reports its outcome as a Boolean.
        ''' </summary>
        Function NewProject(ByVal filename As String, ByVal mode As QuaneVelEnumSaveMode) As Boolean
        Function OpenProject(ByVal filename As String, ByVal mode As QuaneVelEnumSaveMode) As Boolean
        Function OpenTemplate(ByVal mode As QuaneVelEnumSaveMode) As Boolean
        Function SaveProject(ByVal filename As String) As Boolean
        Function SaveTemplate() As Boolean
        Function ScanDeviceCatalogue() As Boolean
    End Interface

    Public Interface IQuaneVelActionEvents
        Sub OnChangeState(ByVal id As String, ByVal state As Boolean)
        Sub OnNewProject(ByVal success As Boolean)
        Sub OnOpenProject(ByVal success As Boolean)
        Sub OnSaveProject()
        Sub OnScanDeviceCatalgue(ByVal success As Boolean)
        Function ScanDeviceCatalogueValid() As Boolean
    End Interface

    ''' <summary>
    ''' Inherits IQuaneVelActionEvents, so a sink of this type can be passed to
    ''' IQuaneVelAction.AddEventSink as it is. It must implement OnSaveProject as well as
    ''' OnSaveProject2, which adds the success flag the first lacks.
    ''' </summary>
    Public Interface IQuaneVelActionEvents2
        Inherits IQuaneVelActionEvents
        Sub BeforeNewProject()
        Sub BeforeOpenProject()
        Sub BeforeSaveProject()
        Sub BeforeScanDeviceCatalogue()
        Sub OnSaveProject2(ByVal success As Boolean)
    End Interface

    Public Interface IQuaneVelKernelEvents
        Sub OnSelectCatalogueNode(ByVal node As IQuaneVelCatalogueNode)
        Sub OnSelectProjectNode(ByVal node As IQuaneVelProjectNode)
        Sub OnSelectClipboardNode(ByVal node As IQuaneVelProjectNode)
    End Interface

    Public Interface IQuaneVelDiagnosis
        ''' <summary>
        ''' nodes is an array, so one call covers several nodes, with a single recursive flag and
        ''' timeout for all of them.
        ''' </summary>
        Function StartDiagnosisUpdate(ByVal nodes() As IQuaneVelProjectNode, ByVal recursive As Boolean, ByVal timeout As Integer) As Boolean
        Function CancelDiagnosisUpdate() As Boolean
        ReadOnly Property IsActive() As Boolean
        ''' <summary>
        ''' Declared with parameter lists, so VB creates hidden delegate types for these events.
        ''' Handlers attach with AddHandler or WithEvents and receive the sender plus the argument
        ''' object.
        ''' </summary>
        Event OnDiagnosisUpdate(ByVal sender As Object, ByVal e As IOnDiagnosisUpdateEventArgs)
        Event OnDiagnosisUpdateFinished(ByVal sender As Object, ByVal e As IOnDiagnosisUpdateFinishedEventArgs)
    End Interface

    Public Interface IQuaneVelUserAuthentication
        ReadOnly Property UserRole() As QuaneVelEnumUserRole
    End Interface

    Public Interface IQuaneVelDatabase
        Function AddPersistentObject(ByVal obj As IQuaneVelPersistentData) As Boolean
        Function RemovePersistentObject(ByVal obj As IQuaneVelPersistentData) As Boolean
    End Interface

    ''' <summary>
    ''' GetData and SetData move the whole content as one String, and LockData and UnlockData report
    ''' success as Boolean. Changed is read-only here, so only the implementer sets it.
    ''' </summary>
    Public Interface IQuaneVelPersistentData
        ReadOnly Property Changed() As Boolean
        Function GetData() As String
        Function LockData() As Boolean
        ReadOnly Property ParentNode() As IQuaneVelDescriptor
        Sub SetData(ByVal data As String)
        Function UnlockData() As Boolean
    End Interface
#End Region

#Region "Project, nodes, catalogue, protocols, plant"
    Public Interface IQuaneVelProject
        ReadOnly Property Name() As String
        ReadOnly Property Collection() As IQuaneVelProjectNodeCollection
        Function GetProjectNode(ByVal id As String) As IQuaneVelProjectNode
        Function AddEventSink(ByVal sink As IQuaneVelProjectEvents) As Boolean
        Function RemoveEventSink(ByVal sink As IQuaneVelProjectEvents) As Boolean
        ''' <summary>
        ''' Nodes are named by String ids throughout. AddProjectNode and RemoveProjectNode take a
        ''' refid, and the sink members OnAddProjectNode and OnRemoveProjectNode receive a refid as
        ''' well as the node id.
        ''' </summary>
        Function AddProjectNode(ByVal parentid As String, ByVal sourcenodeid As String, ByVal catalogueid As String, ByVal refid As String) As Boolean
        Function RemoveProjectNode(ByVal id As String, ByVal refid As String) As Boolean
        Function ConnectNode(ByVal id As String, ByVal recursive As Boolean) As Boolean
        Function DisconnectNode(ByVal id As String) As Boolean
        Function UploadNode(ByVal id As String, ByVal all As Boolean) As Boolean
        Function DownloadNode(ByVal id As String, ByVal all As Boolean) As Boolean
        Function SaveProjectNode(ByVal id As String) As Boolean
        Function ExchangeProjectNode(ByVal projectnodeid As String, ByVal catalogueid As String, ByVal refid As String) As Boolean
        ''' <summary>
        ''' Its arguments carry Success as a QuaneVelEnumSuccess, so test it with = Succeeded, not
        ''' as a Boolean or against zero.
        ''' </summary>
        Event OnExchangeProjectNode As OnExchangeProjectNodeEventHandler
    End Interface

    Public Interface IQuaneVelProject3
        Function AddEventSink3(ByVal sink As IQuaneVelProjectEvents3) As Boolean
        Function RemoveEventSink3(ByVal sink As IQuaneVelProjectEvents3) As Boolean
        Sub TriggerProjectChange()
    End Interface

    ''' <summary>
    ''' Stands beside IQuaneVelProject without inheriting it. It overloads ConnectNode with verbose
    ''' and gives DisconnectNode the recursive flag that the first version lacks.
    ''' </summary>
    Public Interface IQuaneVelProject4
        Function ConnectNode(ByVal id As String, ByVal recursive As Boolean, ByVal verbose As Boolean) As Boolean
        Function DisconnectNode(ByVal id As String, ByVal recursive As Boolean) As Boolean
    End Interface

    Public Interface IQuaneVelProjectInt
        Function AddProjectNode(ByVal node As IQuaneVelProjectNode) As Boolean
    End Interface

    Public Interface IQuaneVelProjectNodeCollection
        ReadOnly Property Count() As Integer
        Function Item(ByVal index As Object) As IQuaneVelProjectNode
    End Interface

    Public Interface IQuaneVelProjectNode
        Inherits IQuaneVelDescriptor
        ReadOnly Property Caption() As String
        ReadOnly Property CatalogueObject() As IQuaneVelCatalogueNode
        ReadOnly Property OnlineState() As QuaneVelEnumNodeOnlineState
        Shadows ReadOnly Property Typ() As QuaneVelEnumProjectNodeTyp
        ''' <summary>
        ''' Childs and Parents are both collections, so by type a node may have more than one
        ''' parent.
        ''' </summary>
        ReadOnly Property Childs() As IQuaneVelProjectNodeCollection
        ReadOnly Property Parents() As IQuaneVelProjectNodeCollection
        ''' <summary>
        ''' typ is a QuaneVelEnumMenuTyp. Because menu names share values, QuaneVelTools and
        ''' pacmnuExtras both ask for menu 3.
        ''' </summary>
        Function GetMenu(ByVal typ As QuaneVelEnumMenuTyp) As IQuaneVelMenu
        Function AddEventSink(ByVal sink As IQuaneVelProjectNodeEvents) As Boolean
        Function RemoveEventSink(ByVal sink As IQuaneVelProjectNodeEvents) As Boolean
        ReadOnly Property Tagname() As String
        ReadOnly Property Visible() As Boolean
        ReadOnly Property CreationDate() As Date
        ReadOnly Property ChangeDate() As Date
        ReadOnly Property Comment() As String
        Function GetPrintStream(ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String
        ReadOnly Property Loaded() As Boolean
    End Interface

    Public Interface IQuaneVelProjectNode3
        ReadOnly Property Address() As String
    End Interface

    Public Interface IQuaneVelProjectNodeInt
        Function StartApplication(ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String
    End Interface

    Public Interface IQuaneVelProjectNodeDiagnosis2
        ReadOnly Property DiagnosisSource() As QuaneVelEnumProjectNodeDiagnosisSource
    End Interface

    Public Interface IQuaneVelProjectNodeEvents
        Sub OnVisible(ByVal descriptor As IQuaneVelDescriptor, ByVal visible As Boolean)
        Sub OnCaption(ByVal descriptor As IQuaneVelDescriptor, ByVal caption As String)
        Sub OnChangeState(ByVal descriptor As IQuaneVelDescriptor, ByVal state As QuaneVelEnumNodeChangeState)
        Sub OnIcon(ByVal descriptor As IQuaneVelDescriptor, ByVal icon As System.Drawing.Icon)
        Sub OnOnlineState(ByVal descriptor As IQuaneVelDescriptor, ByVal state As QuaneVelEnumNodeOnlineState)
    End Interface

    Public Interface IQuaneVelCatalogueNode
        Inherits IQuaneVelDescriptor
        Function UseCaseSupported(ByVal usecase As QuaneVelEnumDeviceUseCase) As Boolean
        ReadOnly Property SupportedProtocols() As IQuaneVelProtocolCollection
        ReadOnly Property RequiredProtocols() As IQuaneVelProtocolCollection
        ReadOnly Property Name() As String
        ReadOnly Property Vendor() As String
        ReadOnly Property Icon() As System.Drawing.Icon
        ReadOnly Property PrivateNode() As Boolean
        Property Visible() As Boolean
        ReadOnly Property Group() As String
        ReadOnly Property Description() As String
    End Interface

    Public Interface IQuaneVelCatalogueNodeCollection
        ReadOnly Property Count() As Integer
        Function Item(ByVal index As Object) As IQuaneVelCatalogueNode
    End Interface

    Public Interface IQuaneVelProtocolCollection
        ReadOnly Property Count() As Integer
        Function Item(ByVal index As Object) As IQuaneVelProtocol
    End Interface

    Public Interface IQuaneVelProtocol
        ReadOnly Property Id() As String
        ReadOnly Property Name() As String
    End Interface

    ''' <summary>
    ''' Not a descriptor. ProjectNode links a plant node to a project node, and Icon is its only
    ''' writable property.
    ''' </summary>
    Public Interface IQuaneVelPlantNode3
        ReadOnly Property Caption() As String
        Property Icon() As System.Drawing.Icon
        ReadOnly Property ProjectNode() As IQuaneVelProjectNode
        ReadOnly Property Children() As IQuaneVelPlantNodeCollection
    End Interface

    Public Interface IQuaneVelPlant
        ''' <summary>
        ''' Takes a parent and a sibling, both IQuaneVelPlantNode3, plus a project node. Like the
        ''' project's add and remove calls, it and RemovePlantNode carry a refid.
        ''' </summary>
        Function AddPlantNode(ByVal parent As IQuaneVelPlantNode3, ByVal sibling As IQuaneVelPlantNode3, ByVal caption As String, ByVal icon As System.Drawing.Icon, ByVal projectnode As IQuaneVelProjectNode, ByVal refid As String) As Boolean
        Function RemovePlantNode(ByVal node As IQuaneVelPlantNode3, ByVal refid As String) As Boolean
        ReadOnly Property Collection() As IQuaneVelPlantNodeCollection
    End Interface

    Public Interface IQuaneVelPlantNodeCollection
        ReadOnly Property Count() As Integer
        Function Item(ByVal index As Object) As IQuaneVelPlantNode3
    End Interface
#End Region

#Region "Project events"
    Public Interface IQuaneVelProjectEvents
        Sub OnProjectNameChanged(ByVal name As String)
        Function AddProjectNodeValid(ByVal refid As String, ByVal parentid As String, ByVal catalogueid As String) As Boolean
        Function DisconnectNodeValid(ByVal id As String) As Boolean
        Sub OnAddProjectNode(ByVal refid As String, ByVal id As String)
        Sub OnChanged(ByVal changed As Boolean)
        Sub OnConnectNode(ByVal id As String)
        Sub OnDisconnectNode(ByVal id As String)
        Sub OnDownloadNode(ByVal id As String, ByVal success As Boolean)
        Sub OnRemoveProjectNode(ByVal refid As String, ByVal id As String)
        Sub OnUploadNode(ByVal id As String, ByVal success As Boolean)
        Function RemoveProjectNodeValid(ByVal refid As String, ByVal id As String) As Boolean
        Sub OnMoveProjectNode(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String)
        Sub OnSaveProjectNode(ByVal id As String, ByVal success As Boolean)
    End Interface

    ''' <summary>
    ''' Does not inherit IQuaneVelProjectEvents, though it repeats its names. Five Subs here add a
    ''' success flag and can sit beside their counterparts as overloads. The members whose
    ''' signatures match in both can share one method written as Implements
    ''' IQuaneVelProjectEvents.X, IQuaneVelProjectEvents3.X.
    ''' </summary>
    Public Interface IQuaneVelProjectEvents3
        Sub OnMoveProjectNode(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String, ByVal success As Boolean)
        Sub OnSaveProjectNode(ByVal id As String, ByVal success As Boolean)
        Sub OnProjectNameChanged(ByVal name As String)
        Function AddProjectNodeValid(ByVal refid As String, ByVal parentid As String, ByVal catalogueid As String) As Boolean
        Function DisconnectNodeValid(ByVal id As String) As Boolean
        Sub OnAddProjectNode(ByVal refid As String, ByVal id As String, ByVal success As Boolean)
        Sub OnChanged(ByVal changed As Boolean)
        Sub OnConnectNode(ByVal id As String, ByVal success As Boolean)
        Sub OnDisconnectNode(ByVal id As String, ByVal success As Boolean)
        Sub OnDownloadNode(ByVal id As String, ByVal success As Boolean)
        Sub OnRemoveProjectNode(ByVal refid As String, ByVal id As String, ByVal success As Boolean)
        Sub OnUploadNode(ByVal id As String, ByVal success As Boolean)
        Function RemoveProjectNodeValid(ByVal refid As String, ByVal id As String) As Boolean
    End Interface
#End Region

#Region "Add-ins and menus"
    Public Interface IQuaneVelAddinKernel
        Inherits IQuaneVelDescriptor
        Shadows ReadOnly Property Typ() As QuaneVelEnumAddinTyp
        Function Initialise(ByVal uikernel As IQuaneVelUIKernel) As Boolean
        Function Unload() As Boolean
        ''' <summary>
        ''' Unlike IQuaneVelProjectNode.GetMenu it also takes a project node, so the menu returned
        ''' can depend on the node passed.
        ''' </summary>
        Function GetMenu(ByVal typ As QuaneVelEnumMenuTyp, ByVal node As IQuaneVelProjectNode) As IQuaneVelMenu
        Function StartApplication(ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal uitypinfo As String) As String
        Property Language() As Integer
    End Interface

    Public Interface IQuaneVelMenu
        ReadOnly Property Count() As Integer
        Function Item(ByVal index As Object) As IQuaneVelMenuItem
    End Interface

    Public Interface IQuaneVelMenuItem
        Inherits IQuaneVelDescriptor
        ReadOnly Property Caption() As String
        ReadOnly Property Checked() As Boolean
        ReadOnly Property Enabled() As Boolean
        ReadOnly Property Icon() As System.Drawing.Icon
        ''' <summary>
        ''' Parent links items into a tree. UiTyp with UiTypInfo is the same pair of types that
        ''' IQuaneVelUIKernel.ShowWindow takes.
        ''' </summary>
        ReadOnly Property Parent() As IQuaneVelMenuItem
        ReadOnly Property UiTyp() As QuaneVelEnumUserinterfaceType
        ReadOnly Property UiTypInfo() As String
    End Interface

    Public Interface IQuaneVelProfileInformation
        Function GetInformation() As String
        Sub SetInformation(ByVal information As String)
    End Interface
#End Region

#Region "Event arguments"
    Public Interface IShowMessageBoxAllowedEventArgs
        Property Allowed() As Boolean
        Property Handled() As Boolean
        ReadOnly Property Source() As IQuaneVelDescriptor
        ReadOnly Property Message() As String
        Property MessageReturn() As QuaneVelEnumMessageReturn
        ReadOnly Property Title() As String
        ReadOnly Property Typ() As QuaneVelEnumMessageTypes
    End Interface

    Public Interface IShowWindowAllowedEventArgs
        Property Allowed() As Boolean
        Property Handled() As Boolean
        ReadOnly Property Source() As IQuaneVelDescriptor
        ReadOnly Property TypInfo() As String
        ReadOnly Property UiTyp() As QuaneVelEnumUserinterfaceType
    End Interface

    Public Interface IShowNonModalProgressWindowEventArgs
        Property Allowed() As Boolean
        Property Handled() As Boolean
        ReadOnly Property Source() As IQuaneVelDescriptor
        ReadOnly Property Title() As String
    End Interface

    Public Interface IOnExchangeProjectNodeEventArgs
        ReadOnly Property RefId() As String
        ReadOnly Property Success() As QuaneVelEnumSuccess
        ReadOnly Property ErrorReason() As String
    End Interface

    Public Interface IOnDiagnosisUpdateEventArgs
        ReadOnly Property Node() As IQuaneVelProjectNode
    End Interface

    Public Interface IOnDiagnosisUpdateFinishedEventArgs
    End Interface

    ''' <summary>
    ''' Each delegate has the .NET event shape of sender plus arguments, but the argument types are
    ''' interfaces rather than EventArgs subclasses.
    ''' </summary>
    Public Delegate Sub ShowMessageBoxAllowedEventHandler(ByVal sender As Object, ByVal e As IShowMessageBoxAllowedEventArgs)
    Public Delegate Sub ShowWindowAllowedEventHandler(ByVal sender As Object, ByVal e As IShowWindowAllowedEventArgs)
    Public Delegate Sub ShowNonModalProgressWindowEventHandler(ByVal sender As Object, ByVal e As IShowNonModalProgressWindowEventArgs)
    Public Delegate Sub OnExchangeProjectNodeEventHandler(ByVal sender As Object, ByVal e As IOnExchangeProjectNodeEventArgs)
#End Region

    ''' <summary>
    ''' USERROLEADMIN is a Const, so its value 3 is compiled into each caller. Changing
    ''' Administrator needs those callers rebuilt.
    ''' </summary>
    Public Module PWIDGeneral
        ' Index of the administrator flag in the frame's user-role flags.
        Public Const USERROLEADMIN As Integer = QuaneVelEnumUserroles.Administrator
    End Module

End Namespace
