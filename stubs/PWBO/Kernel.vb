' Stand-in for the business kernel "PWBO" that the frame loads from the assembly named in the
' registry (HKLM <LocalMachineRegistryPath>PWBO, values PATH and OBJECT). In the full product it
' keeps the project and drives the devices through their device tools; this stand-in does the
' bookkeeping for real (project tree, catalogue, clipboard, errors, log, files) and has no
' devices. Settings: HKLM <LocalMachineRegistryPath>PWBO values UserName and UserRole
' (1..5, default 4 = administrator).
Imports System.Windows.Forms

Public Class Kernel
    Implements IQuaneVelKernel, IQuaneVelKernelInt, IQuaneVelErrorHandler, IQuaneVelLog, IQuaneVelAction,
        IQuaneVelKernel3, IQuaneVelDiagnosis, IQuaneVelLoadAction, IQuaneVelDescriptor, IQuaneVelUIKernelEvents3

    Private Const CREGPATH As String = "Software\QuaneVel\QuaneVel\PWBO"
    Private Const CFILTER As String = "QuaneVel-Projekt (*.pw4)|*.pw4|Alle Dateien (*.*)|*.*"
    Private Const CTEMPLATEFILTER As String = "QuaneVel-Vorlage (*.tpw)|*.tpw"

    Private m_UiKernel As IQuaneVelUIKernel
    Private m_Language As Integer
    Private m_Catalogue As New ItemList(Of IQuaneVelCatalogueNode)
    Private ReadOnly m_Project As Project
    Private ReadOnly m_Clipboard As Project
    Private ReadOnly m_User As New UserAuthentication
    Private ReadOnly m_Database As New Database
    Private ReadOnly m_Plant As New Plant
    Private m_SelectedNode As IQuaneVelProjectNode
    Private m_SelectedCatalogueNode As IQuaneVelCatalogueNode
    Private m_SelectedClipboardNode As IQuaneVelProjectNode
    Private m_SelectedPlantNode As IQuaneVelPlantNode3
    Private ReadOnly m_Sinks As New List(Of IQuaneVelKernelEvents)
    Private ReadOnly m_ActionSinks As New List(Of IQuaneVelActionEvents)
    Private ReadOnly m_ErrorSinks As New List(Of IQuaneVelErrorhandlerEvents)
    Private ReadOnly m_LogSinks As New List(Of IQuaneVelLogEvents)
    Private ReadOnly m_Errors As New List(Of LogEntry)
    Private ReadOnly m_Log As New List(Of LogEntry)
    Private ReadOnly m_Providers As New List(Of IQuaneVelAsyncActionProvider)
    Private m_DiagnosisActive As Boolean

    Public Event OnDiagnosisUpdate(ByVal sender As Object, ByVal e As IOnDiagnosisUpdateEventArgs) Implements IQuaneVelDiagnosis.OnDiagnosisUpdate
    Public Event OnDiagnosisUpdateFinished(ByVal sender As Object, ByVal e As IOnDiagnosisUpdateFinishedEventArgs) Implements IQuaneVelDiagnosis.OnDiagnosisUpdateFinished

    Public Sub New()
        m_Project = New Project(Me)
        m_Clipboard = New Project(Me)
    End Sub

#Region "Descriptor"
    Public ReadOnly Property id() As String Implements IQuaneVelDescriptor.id
        Get
            Return "{2E5B7C40-9A61-4C1F-8F0D-5B0C1A7E4D21}"
        End Get
    End Property

    Public ReadOnly Property typ() As QuaneVelEnumObjectTyp Implements IQuaneVelDescriptor.typ
        Get
            Return QuaneVelEnumObjectTyp.PWIDKERNEL
        End Get
    End Property

    Public ReadOnly Property version() As String Implements IQuaneVelDescriptor.version
        Get
            Return GetType(Kernel).Assembly.GetName().Version.ToString()
        End Get
    End Property
#End Region

#Region "Kernel"
    Public ReadOnly Property Project() As IQuaneVelProject Implements IQuaneVelKernel.Project
        Get
            Return m_Project
        End Get
    End Property

    Public ReadOnly Property Catalogue() As IQuaneVelCatalogueNodeCollection Implements IQuaneVelKernel.Catalogue
        Get
            Return m_Catalogue
        End Get
    End Property

    Public ReadOnly Property Clipboard() As IQuaneVelProject Implements IQuaneVelKernel.Clipboard
        Get
            Return m_Clipboard
        End Get
    End Property

    Friend ReadOnly Property ClipboardProject() As Project
        Get
            Return m_Clipboard
        End Get
    End Property

    Public ReadOnly Property Database() As IQuaneVelDatabase Implements IQuaneVelKernel.Database
        Get
            Return m_Database
        End Get
    End Property

    Public ReadOnly Property UserAuthentication() As IQuaneVelUserAuthentication Implements IQuaneVelKernel.UserAuthentication
        Get
            Return m_User
        End Get
    End Property

    Friend ReadOnly Property SelectedNode() As IQuaneVelProjectNode
        Get
            Return m_SelectedNode
        End Get
    End Property

    Public Property SelectedProjectNode() As IQuaneVelProjectNode Implements IQuaneVelKernel.SelectedProjectNode
        Get
            Return m_SelectedNode
        End Get
        Set(ByVal value As IQuaneVelProjectNode)
            If value Is m_SelectedNode Then Return
            m_SelectedNode = value
            For Each sink As IQuaneVelKernelEvents In m_Sinks.ToArray()
                sink.OnSelectProjectNode(value)
            Next
        End Set
    End Property

    Public ReadOnly Property SelectedCatalogueNode() As IQuaneVelCatalogueNode Implements IQuaneVelKernel.SelectedCatalogueNode
        Get
            Return m_SelectedCatalogueNode
        End Get
    End Property

    ''' <summary>Selects a catalogue entry (the catalogue view does this) and tells the sinks.</summary>
    Public Sub SelectCatalogueNode(ByVal node As IQuaneVelCatalogueNode)
        m_SelectedCatalogueNode = node
        For Each sink As IQuaneVelKernelEvents In m_Sinks.ToArray()
            sink.OnSelectCatalogueNode(node)
        Next
    End Sub

    Public ReadOnly Property SelectedClipboardNode() As IQuaneVelProjectNode Implements IQuaneVelKernel.SelectedClipboardNode
        Get
            Return m_SelectedClipboardNode
        End Get
    End Property

    Friend Sub SelectClipboardNode(ByVal node As IQuaneVelProjectNode)
        m_SelectedClipboardNode = node
        For Each sink As IQuaneVelKernelEvents In m_Sinks.ToArray()
            sink.OnSelectClipboardNode(node)
        Next
    End Sub

    Public ReadOnly Property UserName() As String Implements IQuaneVelKernel.UserName
        Get
            Return CStr(Setting("UserName", Environment.UserName))
        End Get
    End Property

    Public ReadOnly Property UserRole() As QuaneVelEnumDatenbankRole Implements IQuaneVelKernel.UserRole
        Get
            ' The catalogue rights follow the user role: administrators and developers may write.
            Select Case CInt(m_User.UserRole)
                Case Is >= 4 : Return QuaneVelEnumDatenbankRole.QuaneVelEnumDatenbankRoleAdminWrite
                Case 3 : Return QuaneVelEnumDatenbankRole.QuaneVelEnumDatenbankRoleWrite
                Case Else : Return QuaneVelEnumDatenbankRole.QuaneVelEnumDatenbankRoleRead
            End Select
        End Get
    End Property

    Public Function AddEventSink(ByVal sink As IQuaneVelKernelEvents) As Boolean Implements IQuaneVelKernel.AddEventSink
        If m_Sinks.Contains(sink) Then Return False
        m_Sinks.Add(sink)
        Return True
    End Function

    Public Function RemoveEventSink(ByVal sink As IQuaneVelKernelEvents) As Boolean Implements IQuaneVelKernel.RemoveEventSink
        Return m_Sinks.Remove(sink)
    End Function

    Friend Shared Function Setting(ByVal name As String, ByVal [default] As Object) As Object
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CREGPATH)
            If key Is Nothing Then Return [default]
            Return key.GetValue(name, [default])
        End Using
    End Function

    Friend Function FindCatalogueNode(ByVal id As String) As IQuaneVelCatalogueNode
        For Each node As IQuaneVelCatalogueNode In m_Catalogue.Items
            If node.id = id Then Return node
        Next
        Return Nothing
    End Function

    ''' <summary>A device fits under parent when the parent supports a protocol it requires; at the
    ''' top (no parent) only a device that requires none fits.</summary>
    Friend Shared Function Fits(ByVal device As IQuaneVelCatalogueNode, ByVal parent As IQuaneVelCatalogueNode) As Boolean
        If parent Is Nothing Then Return device.RequiredProtocols.Count = 0
        For i As Integer = 1 To device.RequiredProtocols.Count
            For j As Integer = 1 To parent.SupportedProtocols.Count
                If device.RequiredProtocols.Item(i).Id = parent.SupportedProtocols.Item(j).Id Then Return True
            Next
        Next
        Return False
    End Function
#End Region

#Region "KernelInt"
    Public Function Initialise(ByVal uikernel As IQuaneVelUIKernel) As Boolean Implements IQuaneVelKernelInt.Initialise
        m_UiKernel = uikernel
        m_Catalogue = CatalogueFile.Load()
        Return True
    End Function

    Public Sub Terminate() Implements IQuaneVelKernelInt.Terminate
        m_Sinks.Clear()
        m_ActionSinks.Clear()
        m_UiKernel = Nothing
    End Sub

    Public Property Language() As Integer Implements IQuaneVelKernelInt.Language
        Get
            Return m_Language
        End Get
        Set(ByVal value As Integer)
            m_Language = value
        End Set
    End Property

    ''' <summary>The catalogue was saved (e.g. after devices were hidden), for views of it.</summary>
    Public Event CatalogueSaved As EventHandler

    Public Sub SaveDeviceCatalogue() Implements IQuaneVelKernelInt.SaveDeviceCatalogue
        CatalogueFile.Save(m_Catalogue)
        RaiseEvent CatalogueSaved(Me, EventArgs.Empty)
    End Sub
#End Region

#Region "Errors and log"
    Friend Class LogEntry
        Implements IQuaneVelLogDescriptor
        Friend EntrySource As IQuaneVelDescriptor
        Friend Text As String
        Public ReadOnly Property Source() As IQuaneVelDescriptor Implements IQuaneVelLogDescriptor.Source
            Get
                Return EntrySource
            End Get
        End Property
        Public ReadOnly Property Description() As String Implements IQuaneVelLogDescriptor.Description
            Get
                Return Text
            End Get
        End Property
    End Class

    Private Sub AddError(ByVal source As IQuaneVelDescriptor, ByVal text As String) Implements IQuaneVelErrorHandler.Add
        m_Errors.Add(New LogEntry With {.EntrySource = source, .Text = text})
        AddLog(source, QuaneVelEnumLogTyp.EnumLogError, text)
        For Each sink As IQuaneVelErrorhandlerEvents In m_ErrorSinks.ToArray()
            sink.OnAdd(m_Errors.Count.ToString())
        Next
    End Sub

    Public ReadOnly Property ErrorCount() As Integer Implements IQuaneVelErrorHandler.ErrorCount
        Get
            Return m_Errors.Count
        End Get
    End Property

    Public Sub Acknowledge() Implements IQuaneVelErrorHandler.Acknowledge
        m_Errors.Clear()
        For Each sink As IQuaneVelErrorhandlerEvents In m_ErrorSinks.ToArray()
            sink.OnAcknowledge()
        Next
    End Sub

    Private Function AddErrorSink(ByVal sink As IQuaneVelErrorhandlerEvents) As Boolean Implements IQuaneVelErrorHandler.AddEventSink
        If m_ErrorSinks.Contains(sink) Then Return False
        m_ErrorSinks.Add(sink)
        Return True
    End Function

    Private Sub AddLog(ByVal source As IQuaneVelDescriptor, ByVal typ As QuaneVelEnumLogTyp, ByVal text As String) Implements IQuaneVelLog.Add
        m_Log.Add(New LogEntry With {.EntrySource = source, .Text = text})
        For Each sink As IQuaneVelLogEvents In m_LogSinks.ToArray()
            sink.onAdd(m_Log.Count.ToString())
        Next
    End Sub

    Public Function LogItem(ByVal id As String) As IQuaneVelLogDescriptor Implements IQuaneVelLog.LogItem
        Dim index As Integer
        If Integer.TryParse(id, index) AndAlso index >= 1 AndAlso index <= m_Log.Count Then Return m_Log(index - 1)
        Return Nothing
    End Function

    Private Function AddLogSink(ByVal sink As IQuaneVelLogEvents) As Boolean Implements IQuaneVelLog.AddEventSink
        If m_LogSinks.Contains(sink) Then Return False
        m_LogSinks.Add(sink)
        Return True
    End Function

    Private Function RemoveLogSink(ByVal sink As IQuaneVelLogEvents) As Boolean Implements IQuaneVelLog.RemoveEventSink
        Return m_LogSinks.Remove(sink)
    End Function
#End Region

#Region "Actions"
    Private Function AddActionSink(ByVal sink As IQuaneVelActionEvents) As Boolean Implements IQuaneVelAction.AddEventSink
        If m_ActionSinks.Contains(sink) Then Return False
        m_ActionSinks.Add(sink)
        Return True
    End Function

    Private Function RemoveActionSink(ByVal sink As IQuaneVelActionEvents) As Boolean Implements IQuaneVelAction.RemoveEventSink
        Return m_ActionSinks.Remove(sink)
    End Function

    Private Function Sinks2() As List(Of IQuaneVelActionEvents2)
        Dim list As New List(Of IQuaneVelActionEvents2)
        For Each sink As IQuaneVelActionEvents In m_ActionSinks
            If TypeOf sink Is IQuaneVelActionEvents2 Then list.Add(CType(sink, IQuaneVelActionEvents2))
        Next
        Return list
    End Function

    Private Function Ask(ByVal text As String, ByVal buttons As QuaneVelEnumMessageTypes) As QuaneVelEnumMessageReturn
        Return m_UiKernel.ShowMessageBox(Me, text, "QuaneVel", buttons)
    End Function

    ''' <summary>With a changed project the user is asked whether to save it first: Yes saves,
    ''' No drops the changes, Cancel (or a failed save) stops. True when the action may go on.</summary>
    Private Function ReleaseProject() As Boolean
        If Not m_Project.IsChanged Then Return True
        Select Case Ask("Das Projekt wurde geändert. Wollen Sie die Änderungen speichern?", CType(3 Or 32, QuaneVelEnumMessageTypes))
            Case QuaneVelEnumMessageReturn.MessageYes
                Return SaveProject(m_Project.FileName)
            Case QuaneVelEnumMessageReturn.MessageNo
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Sub Reset()
        SelectedProjectNode = Nothing
        m_Project.Clear()
        m_Plant.Clear()
    End Sub

    Public Function NewProject(ByVal filename As String, ByVal mode As QuaneVelEnumSaveMode) As Boolean Implements IQuaneVelAction.NewProject
        If Not ReleaseProject() Then Return False
        For Each sink As IQuaneVelActionEvents2 In Sinks2()
            sink.BeforeNewProject()
        Next
        Reset()
        m_Project.SetName(filename)
        m_Project.SetChanged(False)
        For Each sink As IQuaneVelActionEvents In m_ActionSinks.ToArray()
            sink.OnNewProject(True)
        Next
        Return True
    End Function

    ''' <summary>Opens a project file ("" = the user picks one). A missing or unreadable file is
    ''' reported and leaves an empty project.</summary>
    Public Function OpenProject(ByVal filename As String, ByVal mode As QuaneVelEnumSaveMode) As Boolean Implements IQuaneVelAction.OpenProject
        If Not ReleaseProject() Then Return False
        If filename = "" Then
            Using dlg As New OpenFileDialog With {.Filter = CFILTER}
                If dlg.ShowDialog() <> DialogResult.OK Then Return False
                filename = dlg.FileName
            End Using
        End If
        ' A template opened by name (e.g. from the command line) gives an unnamed project.
        Return Load(filename, If(filename.EndsWith(".tpw", StringComparison.OrdinalIgnoreCase), "", filename))
    End Function

    Public Function OpenTemplate(ByVal mode As QuaneVelEnumSaveMode) As Boolean Implements IQuaneVelAction.OpenTemplate
        If Not ReleaseProject() Then Return False
        Dim filename As String
        Using dlg As New OpenFileDialog With {.Filter = CTEMPLATEFILTER, .InitialDirectory = TemplateFolder()}
            If dlg.ShowDialog() <> DialogResult.OK Then Return False
            filename = dlg.FileName
        End Using
        Return Load(filename, "")
    End Function

    ''' <summary>Loads file; the project is then named name ("" for a template).</summary>
    Private Function Load(ByVal file As String, ByVal name As String) As Boolean
        For Each sink As IQuaneVelActionEvents2 In Sinks2()
            sink.BeforeOpenProject()
        Next
        Reset()
        Dim data As Dictionary(Of String, String) = Nothing
        Dim failure As String = ""
        Try
            data = ProjectFile.Load(file.Replace("\"c, IO.Path.DirectorySeparatorChar), m_Project, Me)
        Catch ex As Exception
            failure = ex.Message
        End Try
        If failure <> "" Then
            m_Project.Roots.Items.Clear()
            m_Project.SetName("")
            AddError(Me, "Das Projekt <" & file & "> konnte nicht geöffnet werden: " & failure)
            Ask("Das Projekt <" & file & "> konnte nicht geöffnet werden." & vbCrLf & failure, CType(48, QuaneVelEnumMessageTypes))
        Else
            m_Project.AnnounceAll()
            m_Project.SetName(If(name = "", name, IO.Path.GetFullPath(name)))
            m_Database.SetData(data)
        End If
        m_Project.SetChanged(False)
        If failure = "" AndAlso m_Providers.Count > 0 Then RunLoadActions()
        For Each sink As IQuaneVelActionEvents In m_ActionSinks.ToArray()
            sink.OnOpenProject(failure = "")
        Next
        Return failure = ""
    End Function

    ''' <summary>Saves the project under filename ("" = the user picks a name).</summary>
    Public Function SaveProject(ByVal filename As String) As Boolean Implements IQuaneVelAction.SaveProject
        If filename = "" Then
            Using dlg As New SaveFileDialog With {.Filter = CFILTER, .DefaultExt = "pw4"}
                If dlg.ShowDialog() <> DialogResult.OK Then Return False
                filename = dlg.FileName
            End Using
        End If
        Dim ok As Boolean = Save(filename)
        If ok Then
            If filename <> m_Project.FileName Then m_Project.SetName(filename)
            m_Project.SetChanged(False)
        End If
        For Each sink As IQuaneVelActionEvents In m_ActionSinks.ToArray()
            sink.OnSaveProject()
        Next
        For Each sink As IQuaneVelActionEvents2 In Sinks2()
            sink.OnSaveProject2(ok)
        Next
        Return ok
    End Function

    Public Function SaveTemplate() As Boolean Implements IQuaneVelAction.SaveTemplate
        Dim filename As String
        Using dlg As New SaveFileDialog With {.Filter = CTEMPLATEFILTER, .DefaultExt = "tpw", .InitialDirectory = TemplateFolder()}
            If dlg.ShowDialog() <> DialogResult.OK Then Return False
            filename = dlg.FileName
        End Using
        Return Save(filename)
    End Function

    Private Function Save(ByVal filename As String) As Boolean
        For Each sink As IQuaneVelActionEvents2 In Sinks2()
            sink.BeforeSaveProject()
        Next
        Try
            ProjectFile.Save(filename.Replace("\"c, IO.Path.DirectorySeparatorChar), m_Project, m_Database.GetData())
            Return True
        Catch ex As Exception
            AddError(Me, "Das Projekt <" & filename & "> konnte nicht gespeichert werden: " & ex.Message)
            Ask("Das Projekt <" & filename & "> konnte nicht gespeichert werden." & vbCrLf & ex.Message, CType(48, QuaneVelEnumMessageTypes))
            Return False
        End Try
    End Function

    Private Shared Function TemplateFolder() As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TEMPLATES")
    End Function

    ''' <summary>Rebuilds the catalogue with the catalogue scanner, in this process or (frame option
    ''' "external catalogue scanner") in its own process, shown in the frame's progress window, and
    ''' reads it again. Every sink may refuse.</summary>
    Public Function ScanDeviceCatalogue() As Boolean Implements IQuaneVelAction.ScanDeviceCatalogue
        For Each sink As IQuaneVelActionEvents In m_ActionSinks.ToArray()
            If Not sink.ScanDeviceCatalogueValid() Then Return False
        Next
        For Each sink As IQuaneVelActionEvents2 In Sinks2()
            sink.BeforeScanDeviceCatalogue()
        Next
        Dim scan As New CatalogueScan With {.Gui = CType(m_UiKernel, IQuaneVelGUIThreadInvoker)}
        m_UiKernel.ShowProgressWindow(scan, "Gerätekatalog wird erstellt")
        m_Catalogue = CatalogueFile.Load()
        For Each sink As IQuaneVelActionEvents In m_ActionSinks.ToArray()
            sink.OnScanDeviceCatalgue(scan.Success)
        Next
        Return scan.Success
    End Function

    ''' <summary>The scan, started off the GUI thread when its progress window has loaded; it drives
    ''' the window through the frame's GUI thread and closes it at the end.</summary>
    Private Class CatalogueScan
        Implements IQuaneVelWindowEvents, IQuaneVelDescriptor

        Friend Success As Boolean
        Friend Gui As IQuaneVelGUIThreadInvoker

        Public Sub OnLoad(ByVal wnd As IQuaneVelWindow) Implements IQuaneVelWindowEvents.OnLoad
            Dim worker As New Threading.Thread(Sub() Scan(wnd)) With {.IsBackground = True}
            worker.Start()
        End Sub

        Private Sub Scan(ByVal wnd As IQuaneVelWindow)
            Gui.BeginInvoke(New Func(Of Single, String, Boolean)(AddressOf wnd.OnProgress), New Object() {10.0F, "Gerätetreiber werden gesucht"})
            Try
                Dim external As Object = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\QuaneVel\QuaneVel\Settings", "CatalogScanner", "")
                If CStr(If(external, "")).ToUpper() = "EXTERNAL" Then
                    Dim exe As String = Reflection.Assembly.GetEntryAssembly().Location
                    Dim start As New Diagnostics.ProcessStartInfo(exe, "/CATALOGSCAN=1") With {.UseShellExecute = False}
                    ' Under Mono the program runs through the mono launcher.
                    If Type.GetType("Mono.Runtime") IsNot Nothing Then start = New Diagnostics.ProcessStartInfo("mono", """" & exe & """ /CATALOGSCAN=1") With {.UseShellExecute = False}
                    Using scanner As Diagnostics.Process = Diagnostics.Process.Start(start)
                        scanner.WaitForExit()
                        Success = (scanner.ExitCode = 0)
                    End Using
                Else
                    Dim helper As New PWDO_FDT12_CatalogScanner.clsCreateCatalogueHelper(1, "")
                    helper.CreateCatalogue()
                    Success = True
                End If
            Catch ex As Exception
                Success = False
            End Try
            Gui.BeginInvoke(New Func(Of Single, String, Boolean)(AddressOf wnd.OnProgress), New Object() {100.0F, "Fertig"})
            Gui.BeginInvoke(New Func(Of Boolean)(AddressOf wnd.Unload))
        End Sub

        Public Function UnloadValid(ByVal wnd As IQuaneVelWindow) As Boolean Implements IQuaneVelWindowEvents.UnloadValid
            Return True
        End Function

        Public Sub OnUnload(ByVal wnd As IQuaneVelWindow) Implements IQuaneVelWindowEvents.OnUnload
        End Sub

        ' The frame shows the progress of this source in its start window.
        Public ReadOnly Property id() As String Implements IQuaneVelDescriptor.id
            Get
                Return "{3BB26ABA-F49F-4264-B610-39E402402986}"
            End Get
        End Property

        Public ReadOnly Property typ() As QuaneVelEnumObjectTyp Implements IQuaneVelDescriptor.typ
            Get
                Return QuaneVelEnumObjectTyp.PWIDKERNEL
            End Get
        End Property

        Public ReadOnly Property version() As String Implements IQuaneVelDescriptor.version
            Get
                Return "1.0"
            End Get
        End Property
    End Class
#End Region

#Region "Plant"
    Public ReadOnly Property Plant() As IQuaneVelPlant Implements IQuaneVelKernel3.Plant
        Get
            Return m_Plant
        End Get
    End Property

    Public Property SelectedPlantNode() As IQuaneVelPlantNode3 Implements IQuaneVelKernel3.SelectedPlantNode
        Get
            Return m_SelectedPlantNode
        End Get
        Set(ByVal value As IQuaneVelPlantNode3)
            m_SelectedPlantNode = value
        End Set
    End Property
#End Region

#Region "Diagnosis"
    Private Class DiagnosisArgs
        Implements IOnDiagnosisUpdateEventArgs, IOnDiagnosisUpdateFinishedEventArgs
        Friend UpdatedNode As IQuaneVelProjectNode
        Public ReadOnly Property Node() As IQuaneVelProjectNode Implements IOnDiagnosisUpdateEventArgs.Node
            Get
                Return UpdatedNode
            End Get
        End Property
    End Class

    Private Delegate Sub DiagnosisStep(ByVal nodes As List(Of IQuaneVelProjectNode))

    ''' <summary>Reads the state of each node, one node per turn of the frame's message loop, and
    ''' reports each; then reports the end.</summary>
    Public Function StartDiagnosisUpdate(ByVal nodes() As IQuaneVelProjectNode, ByVal recursive As Boolean, ByVal timeout As Integer) As Boolean Implements IQuaneVelDiagnosis.StartDiagnosisUpdate
        If m_DiagnosisActive OrElse nodes Is Nothing Then Return False
        Dim list As New List(Of IQuaneVelProjectNode)
        For Each n As IQuaneVelProjectNode In nodes
            AddNode(list, n, recursive)
        Next
        m_DiagnosisActive = True
        CType(m_UiKernel, IQuaneVelGUIThreadInvoker).BeginInvoke(New DiagnosisStep(AddressOf NextDiagnosis), New Object() {list})
        Return True
    End Function

    Private Shared Sub AddNode(ByVal list As List(Of IQuaneVelProjectNode), ByVal n As IQuaneVelProjectNode, ByVal recursive As Boolean)
        If n Is Nothing OrElse list.Contains(n) Then Return
        list.Add(n)
        ' The devices under a communication device are scanned along with it, without an update
        ' of their own: the frame counts one update per node it handed over.
        If recursive Then
            For i As Integer = 1 To n.Childs.Count
                AddNode(list, n.Childs.Item(i), True)
            Next
        End If
    End Sub

    Private Sub NextDiagnosis(ByVal nodes As List(Of IQuaneVelProjectNode))
        If Not m_DiagnosisActive Then Return
        If nodes.Count = 0 Then
            m_DiagnosisActive = False
            RaiseEvent OnDiagnosisUpdateFinished(Me, New DiagnosisArgs)
            Return
        End If
        Dim n As IQuaneVelProjectNode = nodes(0)
        nodes.RemoveAt(0)
        RaiseEvent OnDiagnosisUpdate(Me, New DiagnosisArgs With {.UpdatedNode = n})
        If m_UiKernel IsNot Nothing Then CType(m_UiKernel, IQuaneVelGUIThreadInvoker).BeginInvoke(New DiagnosisStep(AddressOf NextDiagnosis), New Object() {nodes})
    End Sub

    Public Function CancelDiagnosisUpdate() As Boolean Implements IQuaneVelDiagnosis.CancelDiagnosisUpdate
        If Not m_DiagnosisActive Then Return False
        m_DiagnosisActive = False
        RaiseEvent OnDiagnosisUpdateFinished(Me, New DiagnosisArgs)
        Return True
    End Function

    Public ReadOnly Property IsActive() As Boolean Implements IQuaneVelDiagnosis.IsActive, IQuaneVelKernel.IsActive
        Get
            Return m_DiagnosisActive
        End Get
    End Property
#End Region

#Region "Load actions"
    ''' <summary>The actions that run after a project was opened (e.g. restoring a profile).</summary>
    Private Class ProviderList
        Implements IQuaneVelAsyncActionProviderCollection
        Private ReadOnly m_List As List(Of IQuaneVelAsyncActionProvider)
        Friend Sub New(ByVal list As List(Of IQuaneVelAsyncActionProvider))
            m_List = New List(Of IQuaneVelAsyncActionProvider)(list)
        End Sub
        Public ReadOnly Property Count() As Integer Implements IQuaneVelAsyncActionProviderCollection.Count
            Get
                Return m_List.Count
            End Get
        End Property
        Public Function Item(ByVal index As Object) As IQuaneVelAsyncActionProvider Implements IQuaneVelAsyncActionProviderCollection.Item
            Return m_List(CInt(index) - 1)
        End Function
    End Class

    Private m_LoadAction As String

    ''' <summary>The project counts as open (OnOpenProject) once its load actions have ended: the
    ''' frame runs them in its action window, and the message loop turns until it reports their
    ''' end.</summary>
    Private Sub RunLoadActions()
        Dim ui As IQuaneVelUIKernel3 = CType(m_UiKernel, IQuaneVelUIKernel3)
        m_LoadAction = Guid.NewGuid().ToString("B")
        ui.AddEventSink3(Me)
        If ui.StartAsyncAction(m_LoadAction, "Projekt laden", New ProviderList(m_Providers)) Then
            Do While m_LoadAction IsNot Nothing
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
        End If
        ui.RemoveEventSink3(Me)
        m_LoadAction = Nothing
    End Sub

    Public Sub OnStartAsyncAction(ByVal refid As String, ByVal success As Boolean) Implements IQuaneVelUIKernelEvents3.OnStartAsyncAction
        If refid = m_LoadAction Then m_LoadAction = Nothing
    End Sub

    Public Sub OnShowPlantNodeMenu(ByVal seqid As String, ByVal item As IQuaneVelMenuItem) Implements IQuaneVelUIKernelEvents3.OnShowPlantNodeMenu
    End Sub

    Public Function AddActionProvider(ByVal provider As IQuaneVelAsyncActionProvider) As Boolean Implements IQuaneVelLoadAction.AddActionProvider
        If m_Providers.Contains(provider) Then Return False
        m_Providers.Add(provider)
        Return True
    End Function

    Public Function RemoveActionProvider(ByVal provider As IQuaneVelAsyncActionProvider) As Boolean Implements IQuaneVelLoadAction.RemoveActionProvider
        Return m_Providers.Remove(provider)
    End Function
#End Region
End Class

''' <summary>The user of the stand-in: name and role from its settings; its user management
''' window (UserView) only shows them.</summary>
Public Class UserAuthentication
    Implements IQuaneVelUserAuthentication, IQuaneVelControlInformation, IQuaneVelDescriptor

    Public ReadOnly Property UserRole() As QuaneVelEnumUserRole Implements IQuaneVelUserAuthentication.UserRole
        Get
            Return CType(CInt(Kernel.Setting("UserRole", 4)), QuaneVelEnumUserRole)
        End Get
    End Property

    Public Function GetUserInterfaceProgId(ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String Implements IQuaneVelControlInformation.GetUserInterfaceProgId
        If typ = QuaneVelEnumUserinterfaceType.pwutPreDefFunc_UserManagement Then Return "PWBO.UserView"
        Return ""
    End Function

    Public ReadOnly Property id() As String Implements IQuaneVelDescriptor.id
        Get
            Return "{2E5B7C40-9A61-4C1F-8F0D-5B0C1A7E4D22}"
        End Get
    End Property

    Public ReadOnly Property typ() As QuaneVelEnumObjectTyp Implements IQuaneVelDescriptor.typ
        Get
            Return QuaneVelEnumObjectTyp.PWIDKERNEL
        End Get
    End Property

    Public ReadOnly Property version() As String Implements IQuaneVelDescriptor.version
        Get
            Return "1.0"
        End Get
    End Property
End Class

''' <summary>The user management window of the stand-in: the current user and role.</summary>
Public Class UserView
    Inherits CatalogueInfoView

    Protected Overrides Function Describe(ByVal source As IQuaneVelDescriptor, ByVal events As IQuaneVelControlEvents) As String
        events.Caption = "Benutzerverwaltung"
        Return "Benutzer: " & CStr(Kernel.Setting("UserName", Environment.UserName)) & vbCrLf &
               "Rolle: " & CInt(Kernel.Setting("UserRole", 4))
    End Function
End Class

''' <summary>The persistent objects whose data is saved with the project, by their ids.</summary>
Public Class Database
    Implements IQuaneVelDatabase

    Private ReadOnly m_Objects As New List(Of IQuaneVelPersistentData)

    Public Function AddPersistentObject(ByVal obj As IQuaneVelPersistentData) As Boolean Implements IQuaneVelDatabase.AddPersistentObject
        If m_Objects.Contains(obj) Then Return False
        m_Objects.Add(obj)
        Return True
    End Function

    Public Function RemovePersistentObject(ByVal obj As IQuaneVelPersistentData) As Boolean Implements IQuaneVelDatabase.RemovePersistentObject
        Return m_Objects.Remove(obj)
    End Function

    ' By type: an object's descriptor id is made anew in every session.
    Private Shared Function Key(ByVal obj As IQuaneVelPersistentData) As String
        Return obj.GetType().FullName
    End Function

    Friend Function GetData() As Dictionary(Of String, String)
        Dim data As New Dictionary(Of String, String)
        For Each obj As IQuaneVelPersistentData In m_Objects
            If obj.LockData() Then
                data(Key(obj)) = obj.GetData()
                obj.UnlockData()
            End If
        Next
        Return data
    End Function

    Friend Sub SetData(ByVal data As Dictionary(Of String, String))
        For Each obj As IQuaneVelPersistentData In m_Objects
            Dim value As String = Nothing
            If data.TryGetValue(Key(obj), value) Then obj.SetData(value)
        Next
    End Sub
End Class

Public Class PlantNode
    Implements IQuaneVelPlantNode3

    Friend NodeCaption As String
    Friend NodeIcon As System.Drawing.Icon
    Friend Node As IQuaneVelProjectNode
    Friend ReadOnly NodeChildren As New ItemList(Of IQuaneVelPlantNode3)

    Public ReadOnly Property Caption() As String Implements IQuaneVelPlantNode3.Caption
        Get
            If Node IsNot Nothing Then Return Node.Tagname
            Return NodeCaption
        End Get
    End Property

    Public Property Icon() As System.Drawing.Icon Implements IQuaneVelPlantNode3.Icon
        Get
            Return NodeIcon
        End Get
        Set(ByVal value As System.Drawing.Icon)
            NodeIcon = value
        End Set
    End Property

    Public ReadOnly Property ProjectNode() As IQuaneVelProjectNode Implements IQuaneVelPlantNode3.ProjectNode
        Get
            Return Node
        End Get
    End Property

    Public ReadOnly Property Children() As IQuaneVelPlantNodeCollection Implements IQuaneVelPlantNode3.Children
        Get
            Return NodeChildren
        End Get
    End Property
End Class

''' <summary>The plant structure: a tree of named nodes that may point at project nodes. Every
''' device of the project stands in it under the node of its parent device.</summary>
Public Class Plant
    Implements IQuaneVelPlant

    Private ReadOnly m_Roots As New ItemList(Of IQuaneVelPlantNode3)

    Public Function AddPlantNode(ByVal parent As IQuaneVelPlantNode3, ByVal sibling As IQuaneVelPlantNode3, ByVal caption As String, ByVal icon As System.Drawing.Icon, ByVal projectnode As IQuaneVelProjectNode, ByVal refid As String) As Boolean Implements IQuaneVelPlant.AddPlantNode
        Dim n As New PlantNode With {.NodeCaption = If(caption = "", "Anlagenteil", caption), .NodeIcon = icon, .Node = projectnode}
        If parent Is Nothing Then m_Roots.Items.Add(n) Else CType(parent, PlantNode).NodeChildren.Items.Add(n)
        Return True
    End Function

    Public Function RemovePlantNode(ByVal node As IQuaneVelPlantNode3, ByVal refid As String) As Boolean Implements IQuaneVelPlant.RemovePlantNode
        Return Remove(m_Roots, node)
    End Function

    Private Shared Function Remove(ByVal list As ItemList(Of IQuaneVelPlantNode3), ByVal node As IQuaneVelPlantNode3) As Boolean
        If list.Items.Remove(node) Then Return True
        For Each n As PlantNode In list.Items
            If Remove(n.NodeChildren, node) Then Return True
        Next
        Return False
    End Function

    Public ReadOnly Property Collection() As IQuaneVelPlantNodeCollection Implements IQuaneVelPlant.Collection
        Get
            Return m_Roots
        End Get
    End Property

    Friend Sub Clear()
        m_Roots.Items.Clear()
    End Sub

    Friend Sub Place(ByVal device As IQuaneVelProjectNode, ByVal parent As IQuaneVelProjectNode)
        Dim n As New PlantNode With {.Node = device}
        Dim owner As PlantNode = If(parent Is Nothing, Nothing, Find(m_Roots, parent))
        If owner Is Nothing Then m_Roots.Items.Add(n) Else owner.NodeChildren.Items.Add(n)
    End Sub

    Friend Sub Forget(ByVal device As IQuaneVelProjectNode)
        Dim n As PlantNode = Find(m_Roots, device)
        If n IsNot Nothing Then Remove(m_Roots, n)
    End Sub

    Private Shared Function Find(ByVal list As ItemList(Of IQuaneVelPlantNode3), ByVal device As IQuaneVelProjectNode) As PlantNode
        For Each n As PlantNode In list.Items
            If n.Node Is device Then Return n
            Dim found As PlantNode = Find(n.NodeChildren, device)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function
End Class
