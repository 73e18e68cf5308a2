' Gathers the user actions on plant and project nodes into one module: creating and removing nodes
' and icons, and running upload, download, connect and disconnect over a device or a whole plant
' subtree. It also picks a device through an add-in named in the registry or through a fallback
' dialog, builds a printable project document from XML templates, and starts or cancels diagnosis
' scans. The plant-tree actions recurse depth-first and act only where a node's catalogue object
' supports the use case. The three template strings are module state, loaded on the first call of
' GetProjectPrintStream. Each diagnosis starter first calls CheckIfDiagnosisScanIsActive, which
' also shows the "already active" message.
Imports Microsoft.Win32.Registry
Imports PWUtil4.clsRegistry
Imports PWUtil4.clsFile
Imports PWUtil4.clsGuid
Imports PWUtil4.clsStringUtil
Imports QuaneVel.modMessage
Imports Microsoft.Win32
Imports PWID

Module modUseCase

#Region " Create Document "


    ''' <summary>
    ''' Template from PWDocNodeDTMDoc.xml, loaded by GetProjectPrintStream on first need; its
    ''' $(DTMDOCUMENTATION) placeholder takes per-node data. An empty string means "not loaded", so
    ''' a file that loads as empty is read again on every call.
    ''' </summary>
    Private Document_DTM As String

    ''' <summary>
    ''' Per-node entry template from PWDocNode.xml. GetProjectPrintStream copies it once for the
    ''' host PC entry and once for each visible project node, replacing $(NODENAME) through
    ''' $(DTMPRINTDATA) in each copy.
    ''' </summary>
    Private DocumentNode As String

    ''' <summary>
    ''' Outer document template from PWDocNodes.xml. $(DTMDOCNODES) receives all node entries joined
    ''' together, and $(QuaneVelDocumentation) receives the localized title.
    ''' </summary>
    Private DocumentNodes As String

#End Region

    ''' <summary>
    ''' Passes parentnode in two argument positions, plus an empty string, two Nothing values and a
    ''' freshly generated GUID. A new GUID is made on every call, so two calls never share one.
    ''' </summary>
    Public Sub AddPlantNode(ByVal parentnode As IQuaneVelPlantNode3)
        PWBO3.Plant.AddPlantNode(parentnode, parentnode, "", Nothing, Nothing, clsGuid.GetGuid)
    End Sub

    ''' <summary>
    ''' A Nothing node is a no-op. In verbose mode only an explicit Cancel stops the removal; any
    ''' other message result goes on. The removal gets its own new GUID.
    ''' </summary>
    Public Sub DeletePlantNode(ByVal node As IQuaneVelPlantNode3, ByVal verbose As Boolean)
        If node Is Nothing Then Exit Sub

        If verbose Then
            Dim msgret As QuaneVelEnumMessageReturn
            '---- Delete node "" ?
            msgret = ShowMessage(MSG_REMOVE_PLANTNODE, QuaneVelEnumMessageTypes.OKCancel, , node.Caption)
            If msgret = QuaneVelEnumMessageReturn.MessageCancel Then Exit Sub
        End If
        PWBO3.Plant.RemovePlantNode(node, clsGuid.GetGuid)
    End Sub

    ''' <summary>
    ''' Uses the same confirmation as DeletePlantNode, but only clears the node's icon. The node
    ''' itself stays in the plant tree.
    ''' </summary>
    Public Sub DeletePlantIcon(ByVal node As IQuaneVelPlantNode3, ByVal verbose As Boolean)
        If node Is Nothing Then Exit Sub

        If verbose Then
            Dim msgret As QuaneVelEnumMessageReturn
            '---- Delete node "" ?
            msgret = ShowMessage(MSG_REMOVE_PLANTICON, QuaneVelEnumMessageTypes.OKCancel, , node.Caption)
            If msgret = QuaneVelEnumMessageReturn.MessageCancel Then Exit Sub
        End If
        node.Icon = Nothing
    End Sub

    ''' <summary>
    ''' A Nothing node returns before any dialog is shown. Cancelling the dialog, or picking a file
    ''' that Icon cannot load, leaves the node's current icon as it was.
    ''' </summary>
    Public Sub AddPlantIcon(ByVal node As IQuaneVelPlantNode3)
        Dim dlg As OpenFileDialog
        Dim ico As Icon = Nothing
        If node Is Nothing Then Exit Sub

        dlg = New OpenFileDialog
        With dlg
            .Filter = "Icon Files (*.ICO)|*.ICO"
            If .ShowDialog = DialogResult.OK Then
                ' The empty Catch turns any load failure into ico staying Nothing, which the check
                ' below then filters out.
                Try
                    ico = New Icon(.FileName)
                Catch
                End Try
                If Not ico Is Nothing Then
                    node.Icon = ico
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Walks the plant tree depth-first: the node itself first, then each child through the 1-based
    ''' Children collection. An upload is requested only when the node has a project node whose
    ''' catalogue object supports the upload use case. Children are visited even when their parent
    ''' has no project node or no support. node must not be Nothing, since ProjectNode is read at
    ''' once.
    ''' </summary>
    Public Sub UploadPlantDevices(ByVal node As IQuaneVelPlantNode3)
        Dim cnode As IQuaneVelCatalogueNode
        Dim supp As Boolean
        Dim i As Integer
        If Not node.ProjectNode Is Nothing Then
            cnode = node.ProjectNode.CatalogueObject
            If Not cnode Is Nothing Then
                supp = cnode.UseCaseSupported(QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseUploadDevice)
            Else
                supp = False
            End If
            If supp Then
                PWBO.Project.UploadNode(node.ProjectNode.id, False)
            End If
        End If
        For i = 1 To node.Children.Count
            UploadPlantDevices(node.Children.Item(i))
        Next
    End Sub

    ''' <summary>
    ''' Uses the same traversal and gating as UploadPlantDevices, checking the download use case and
    ''' calling DownloadNode with False.
    ''' </summary>
    Public Sub DownloadPlantDevices(ByVal node As IQuaneVelPlantNode3)
        Dim cnode As IQuaneVelCatalogueNode
        Dim supp As Boolean
        Dim i As Integer
        If Not node.ProjectNode Is Nothing Then
            cnode = node.ProjectNode.CatalogueObject
            If Not cnode Is Nothing Then
                supp = cnode.UseCaseSupported(QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseDownloadDevice)
            Else
                supp = False
            End If
            If supp Then
                PWBO.Project.DownloadNode(node.ProjectNode.id, False)
            End If
        End If
        For i = 1 To node.Children.Count
            DownloadPlantDevices(node.Children.Item(i))
        Next
    End Sub

    ''' <summary>
    ''' Uses the same traversal and gating as UploadPlantDevices, checking the connect use case and
    ''' calling ConnectNode with False.
    ''' </summary>
    Public Sub ConnectPlantDevices(ByVal node As IQuaneVelPlantNode3)
        Dim cnode As IQuaneVelCatalogueNode
        Dim supp As Boolean
        Dim i As Integer
        If Not node.ProjectNode Is Nothing Then
            cnode = node.ProjectNode.CatalogueObject
            If Not cnode Is Nothing Then
                supp = cnode.UseCaseSupported(QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseConnect)
            Else
                supp = False
            End If
            If supp Then
                PWBO.Project.ConnectNode(node.ProjectNode.id, False)
            End If
        End If
        For i = 1 To node.Children.Count
            ConnectPlantDevices(node.Children.Item(i))
        Next
    End Sub

    ''' <summary>
    ''' Gates on the Connect use case, the same flag ConnectPlantDevices checks. A node is therefore
    ''' sent DisconnectNode exactly when the connect pass would have connected it.
    ''' </summary>
    Public Sub DisconnectPlantDevices(ByVal node As IQuaneVelPlantNode3)
        Dim cnode As IQuaneVelCatalogueNode
        Dim supp As Boolean
        Dim i As Integer
        If Not node.ProjectNode Is Nothing Then
            cnode = node.ProjectNode.CatalogueObject
            If Not cnode Is Nothing Then
                supp = cnode.UseCaseSupported(QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseConnect)
            Else
                supp = False
            End If
            If supp Then
                PWBO.Project.DisconnectNode(node.ProjectNode.id)
            End If
        End If
        For i = 1 To node.Children.Count
            DisconnectPlantDevices(node.Children.Item(i))
        Next
    End Sub

    Public Function GetUserInterfaceProgId(ByVal src As Object, ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String, ByRef windowdisplaytyp As QuaneVelEnumWindowDisplayTyp, ByRef windowdisplaytypsupported As Boolean) As String
        Dim sTmp As String
        sTmp = ""
        ' Tested before IQuaneVelControlInformation, so an object implementing both takes this
        ' branch and reports its own display type. When neither interface matches, the result is
        ' "" and both ByRef outputs stay as the caller passed them.
        If TypeOf src Is IQuaneVelControlInformation1 Then
            Dim ci1 As IQuaneVelControlInformation1 = CType(src, IQuaneVelControlInformation1)
            sTmp = ci1.GetUserInterfaceProgId(typ, typinfo, windowdisplaytyp)
            ' True tells the caller that windowdisplaytyp was filled in by the object itself.
            windowdisplaytypsupported = True
        ElseIf TypeOf src Is IQuaneVelControlInformation Then
            ' The older interface cannot report a display type, so the output is forced to
            ' FactoryDefault and the flag below is cleared.
            windowdisplaytyp = QuaneVelEnumWindowDisplayTyp.FactoryDefault
            Dim ci As IQuaneVelControlInformation = CType(src, IQuaneVelControlInformation)
            sTmp = ci.GetUserInterfaceProgId(typ, typinfo)
            windowdisplaytypsupported = False
        End If
        GetUserInterfaceProgId = sTmp
    End Function

    ''' <summary>
    ''' With no parent, the catalogue node is valid only if it requires no protocols. With a parent,
    ''' it is valid when any protocol Id the parent supports equals any Id it requires. Example:
    ''' required {A,B} and supported {C,B}. When ic=1, C matches nothing. When ic=2, ip=2 matches B,
    ''' so the result is True. An empty required list under a parent gives False.
    ''' </summary>
    Private Function IsValidParent(ByVal catalognod As IQuaneVelCatalogueNode, ByVal parentnod As IQuaneVelProjectNode) As Boolean
        Dim sprox As IQuaneVelProtocolCollection
        Dim rprox As IQuaneVelProtocolCollection
        Dim ic As Long
        Dim ip As Long
        Dim isv As Boolean
        isv = False
        rprox = Nothing
        sprox = Nothing

        If parentnod Is Nothing Then
            isv = (catalognod.RequiredProtocols.Count = 0)
        Else
            rprox = catalognod.RequiredProtocols
            sprox = parentnod.CatalogueObject.SupportedProtocols
            isv = False
            For ic = 1 To sprox.Count
                For ip = 1 To rprox.Count
                    If sprox.Item(ic).Id = rprox.Item(ip).Id Then
                        isv = True
                        ' Exit For leaves only the inner loop, so the outer loop needs its own
                        ' check of isv.
                        Exit For
                    End If
                Next
                If isv Then Exit For
            Next
        End If
        IsValidParent = isv
    End Function


    ''' <summary>
    ''' Adds nodes in pre-order: each node comes before its subtree, which sets the printed order.
    ''' Collection.Add is called without a key, so a node reached through more than one parent is
    ''' added once per path.
    ''' </summary>
    Private Sub AddPrintNode(ByVal col As Collection, ByVal node As IQuaneVelProjectNode)
        Dim i As Integer
        col.Add(node)
        For i = 1 To node.Childs.Count
            AddPrintNode(col, node.Childs.Item(i))
        Next
    End Sub

    Public Sub DevicePrint(ByVal node As IQuaneVelProjectNode, ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal uitypinfo As String)
        Dim dummy As String
        If node Is Nothing Then Exit Sub ' MANTIS-1239
        ' The window info string is the fixed class id, uityp and uitypinfo joined by "|". The
        ' enum goes in as its numeric value. The window's return value is ignored.
        dummy = PWPOUiKernel.ShowWindow(node, QuaneVelEnumUserinterfaceType.cintUIT_DevicePrintModeless, "{71A9A3FC-C869-4fa9-BA90-02184542424D}|" & uityp & "|" & uitypinfo)
    End Sub

    Public Sub PrintProject()
        Dim dummy As String
        ' Opens the same modeless print window type as DevicePrint, but with MainForm as the
        ' source and CCLASSID_WND_PRINTPROJECT as the type info.
        dummy = PWPOUiKernel.ShowWindow(MainForm, QuaneVelEnumUserinterfaceType.cintUIT_DevicePrintModeless, CCLASSID_WND_PRINTPROJECT)
    End Sub

    ''' <summary>
    ''' Builds the printed project document as one string. It expands every parentless project node
    ''' into a pre-order list, writes a fixed host PC entry, then adds one filled DocumentNode entry
    ''' per visible node. The joined entries are wrapped in DocumentNodes together with a localized
    ''' title. A hidden node gets no entry, but its visible descendants still do.
    ''' </summary>
    Public Function GetProjectPrintStream() As String
        Dim tmp As String
        Dim fn As String
        Dim i As Long
        Dim col As Collection
        Dim nod, nond As IQuaneVelProjectNode
        Dim j As Integer
        Dim pathnodes As String, pathnode As String
        Dim str As String
        Dim dtmdata, dtmprintdata As String
        Dim xsl As New clsXsl
        ' Loads each template only while its module field is still empty, so the XML files are
        ' read once per session at most.
        If DocumentNode = "" Then
            DocumentNode = xsl.LoadXmlFile("PWDocNode.xml", True, True)
        End If
        If DocumentNodes = "" Then
            DocumentNodes = xsl.LoadXmlFile("PWDocNodes.xml", True, True)
        End If
        If Document_DTM = "" Then
            Document_DTM = xsl.LoadXmlFile("PWDocNodeDTMDoc.xml", True, True)
        End If
        col = New Collection
        With PWBO.Project.Collection
            For i = 1 To .Count
                nod = .Item(i)
                ' Only root nodes start an AddPrintNode walk; every other node enters col through
                ' its root's subtree.
                If nod.Parents.Count = 0 Then
                    AddPrintNode(col, nod)
                End If
            Next
        End With
        str = ""
        ' The host PC entry uses constant values, depth 0 and the application's HostPC.ico, and
        ' always comes first.
        tmp = DocumentNode
        tmp = ResolveString(tmp, "$(NODENAME)", AnsiToHtml("HOST PC"))
        tmp = ResolveString(tmp, "$(TAG)", AnsiToHtml("HOST PC"))
        tmp = ResolveString(tmp, "$(ADDRESS)", "")
        tmp = ResolveString(tmp, "$(CHANNEL)", "")
        tmp = ResolveString(tmp, "$(VENDOR)", AnsiToHtml("QuaneVel"))
        tmp = ResolveString(tmp, "$(FULLPATH)", AnsiToHtml("HOST PC"))
        tmp = ResolveString(tmp, "$(DEVICETYPE)", AnsiToHtml("HOST PC"))
        tmp = ResolveString(tmp, "$(GENERATED)", "")
        tmp = ResolveString(tmp, "$(LASTCHANGED)", "")
        tmp = ResolveString(tmp, "$(COMMENT)", "")
        tmp = ResolveString(tmp, "$(ICONPATH)", AnsiToHtml(QuaneVel.Path & "ICONS\HostPC.ico"))
        tmp = ResolveString(tmp, "$(NODEDEPTH)", AnsiToHtml("0"))
        tmp = ResolveString(tmp, "$(DTMPRINTDATA)", "")
        str = str & tmp
        For i = 1 To col.Count
            nod = col.Item(i)
            If nod.Visible Then
                tmp = DocumentNode
                tmp = ResolveString(tmp, "$(NODENAME)", AnsiToHtml(nod.Caption))
                tmp = ResolveString(tmp, "$(TAG)", AnsiToHtml(nod.Tagname))
                If TypeOf nod Is IQuaneVelProjectNode3 Then
                    tmp = ResolveString(tmp, "$(ADDRESS)", AnsiToHtml(CType(nod, IQuaneVelProjectNode3).Address))
                Else
                    tmp = ResolveString(tmp, "$(ADDRESS)", "")
                End If
                ' The channel is the caption of the node's first parent; a root node gets an empty
                ' channel.
                If Not nod.Parents Is Nothing And nod.Parents.Count > 0 Then
                    tmp = ResolveString(tmp, "$(CHANNEL)", AnsiToHtml(nod.Parents.Item(1).Caption))
                Else
                    tmp = ResolveString(tmp, "$(CHANNEL)", "")
                End If
                If Not nod.CatalogueObject Is Nothing Then
                    tmp = ResolveString(tmp, "$(VENDOR)", AnsiToHtml(nod.CatalogueObject.Vendor))
                Else
                    tmp = ResolveString(tmp, "$(VENDOR)", "")
                End If
                ' Climbs through the first parent at each step, putting visible captions in front
                ' and counting them in j; hidden ancestors count toward neither. Example: visible
                ' root "Bus" with visible child "Dev". For Dev, the first pass gives "Dev" with
                ' j=1, the second gives "Bus/Dev" with j=2. The result is "HOST PC/Bus/Dev" at
                ' depth 2.
                nond = nod
                pathnodes = ""
                j = 0
                Do While Not nond Is Nothing
                    If nond.Visible Then
                        j = j + 1
                        If pathnodes <> "" Then
                            pathnodes = "/" & pathnodes
                        End If
                        pathnodes = nond.Caption & pathnodes
                    End If
                    If nond.Parents.Count > 0 Then
                        nond = nond.Parents.Item(1)
                    Else
                        nond = Nothing
                    End If
                Loop
                pathnodes = "HOST PC/" & pathnodes
                tmp = ResolveString(tmp, "$(FULLPATH)", AnsiToHtml(pathnodes))
                tmp = ResolveString(tmp, "$(DEVICETYPE)", If(nod.CatalogueObject Is Nothing, "", AnsiToHtml(nod.CatalogueObject.Name)))
                tmp = ResolveString(tmp, "$(GENERATED)", AnsiToHtml(nod.CreationDate.ToString))
                tmp = ResolveString(tmp, "$(LASTCHANGED)", AnsiToHtml(nod.ChangeDate.ToString))
                tmp = ResolveString(tmp, "$(COMMENT)", AnsiToHtml(nod.Comment))
                Try
                    ' The catalogue icon is written to a temp file named by the node's index i, so
                    ' each call overwrites the files of the previous one. A node without a
                    ' catalogue object or icon throws here, and the Catch leaves $(ICONPATH)
                    ' empty.
                    pathnode = System.IO.Path.GetTempPath & "QuaneVelSTYLE_Icon" & i & ".ico"
                    Using fs As New System.IO.FileStream(pathnode, IO.FileMode.Create)
                        nod.CatalogueObject.Icon.Save(fs)
                        fs.Close()
                    End Using
                    fn = NextString(pathnode, "file://", "", False)
                    ' When NextString yields an empty string the plain temp path is used; forward
                    ' slashes are then turned into backslashes.
                    If fn = "" Then
                        fn = pathnode
                    End If
                    fn = fn.Replace("/", "\")
                    tmp = ResolveString(tmp, "$(ICONPATH)", AnsiToHtml(fn))
                Catch ex As Exception
                    tmp = ResolveString(tmp, "$(ICONPATH)", "")
                End Try
                tmp = ResolveString(tmp, "$(NODEDEPTH)", AnsiToHtml(CStr(j)))
                dtmdata = ""
                If dtmdata <> "" Then
                    dtmprintdata = ResolveString(Document_DTM, "$(DTMDOCUMENTATION)", dtmdata)
                    tmp = ResolveString(tmp, "$(DTMPRINTDATA)", vbCrLf & dtmprintdata)
                Else
                    tmp = ResolveString(tmp, "$(DTMPRINTDATA)", "")
                End If
                str = str & tmp
            End If
        Next
        ' The title argument is the path-stripped project name in single quotes with a trailing
        ' space, or an empty string for an unnamed project. FillString places it in the localized
        ' "%s" text.
        If PWBO.Project.Name = "" Then
            fn = ""
        Else
            fn = "'" & AnsiToHtml(StripPath(PWBO.Project.Name)) & "' "
        End If
        dtmprintdata = ResolveString(DocumentNodes, "$(DTMDOCNODES)", str)
        dtmprintdata = ResolveString(dtmprintdata, "$(QuaneVelDocumentation)", FillString(MainLanguage.GetString("Print", "QuaneVelDocumentation", "QuaneVel Projekt %sÜbersicht"), fn))
        GetProjectPrintStream = dtmprintdata
    End Function

    ''' <summary>
    ''' Nothing happens when clipnode is Nothing. A Nothing target node becomes an empty parent id.
    ''' The clipboard node's id goes in the second argument position, while AddDevice passes a
    ''' catalogue id in the third. On any exception the cursor is reset before the error is shown.
    ''' </summary>
    Public Sub AddClipboardDevice(ByVal node As IQuaneVelProjectNode, ByVal clipnode As IQuaneVelProjectNode)
        Dim pid As String

        Try
            TraceIn()

            pid = ""

            If Not clipnode Is Nothing Then
                Cursor.Current = Cursors.WaitCursor
                If Not node Is Nothing Then
                    pid = node.id
                End If
                PWBO.Project.AddProjectNode(pid, clipnode.id, "", clsGuid.GetGuid)
                Cursor.Current = Cursors.Default
            End If

            TraceOut(Nothing)

        Catch exc As Exception
            Cursor.Current = Cursors.Default
            ShowExeption(exc)
        End Try
    End Sub

    ''' <summary>
    ''' When the registry names an add-in for CREGDEVICESELECTOR, parentnode is stored in
    ''' PWBO.SelectedProjectNode before the modal window opens. The result is read from
    ''' PWBO.SelectedCatalogueNode after it closes, so the add-in exchanges data only through that
    ''' shared state and the order matters. Otherwise frmNewModule returns the choice and is
    ''' disposed at once.
    ''' </summary>
    Public Function SelectDevice(ByVal parentnode As IQuaneVelProjectNode) As IQuaneVelCatalogueNode
        Dim nod As IQuaneVelCatalogueNode
        Dim add As clsAddinWrapper
        Dim subsection As String
        Dim id As String = ""
        Dim typ As QuaneVelEnumUserinterfaceType
        Dim typinfo As String = ""
        Dim nmod As frmNewModule

        nod = Nothing
        add = Nothing
        subsection = CREGDEVICESELECTOR

        add = GetFunctionPredefinedAddIn(subsection, id, typ, typinfo)
        If Not add Is Nothing Then
            PWBO.SelectedProjectNode = parentnode
            PWPOUiKernel.ShowModalWindow(add.Addin, typ, typinfo)
            nod = PWBO.SelectedCatalogueNode
        Else
            nmod = New frmNewModule
            nod = nmod.ShowDialog(parentnode)
            nmod.Dispose()
        End If
        SelectDevice = nod
    End Function

    ''' <summary>
    ''' A Nothing selection adds nothing. A Nothing parent becomes an empty parent id, and the
    ''' chosen catalogue id goes in the third argument position.
    ''' </summary>
    Public Sub AddDevice(ByVal parentnode As IQuaneVelProjectNode)
        Dim dnode As IQuaneVelCatalogueNode
        Dim pid As String

        dnode = SelectDevice(parentnode)
        If Not dnode Is Nothing Then
            pid = ""
            If Not parentnode Is Nothing Then
                pid = parentnode.id
            End If
            PWBO.Project.AddProjectNode(pid, "", dnode.id, clsGuid.GetGuid)
        End If
    End Sub

    ''' <summary>
    ''' Reads the "Addin" value under subsection in the local machine registry. An empty value
    ''' returns Nothing and leaves typ and typinfo untouched. An id not found in ADDINCol also
    ''' returns Nothing, but id still holds the registry value. typ defaults to cintUIT_Dialog and
    ''' typinfo to "".
    ''' </summary>
    Public Function GetFunctionPredefinedAddIn(ByVal subsection As String, ByRef id As String, ByRef typ As QuaneVelEnumUserinterfaceType, ByRef typinfo As String) As clsAddinWrapper
        Dim item As clsAddinWrapper
        Dim path As String

        item = Nothing
        path = QuaneVel.LocalMachineRegistryPath
        id = GetRegValue(LocalMachine, path, subsection, "Addin", "")
        If id <> "" Then
            item = ADDINCol.Item(id, Nothing)
            If Not item Is Nothing Then
                typ = GetRegValue(LocalMachine, path, subsection, "UiTyp", QuaneVelEnumUserinterfaceType.cintUIT_Dialog)
                typinfo = GetRegValue(LocalMachine, path, subsection, "UiTypInfo", "")
            End If
        End If
        GetFunctionPredefinedAddIn = item
    End Function

    Public Sub WriteDeviceToFile(ByVal node As IQuaneVelProjectNode)
        If node Is Nothing Then Exit Sub

        PWBO.Project.SaveProjectNode(node.id)
    End Sub

    ''' <summary>
    ''' A Nothing node becomes an empty id. The second argument is always False here, unlike
    ''' DownloadDevice and UploadDevice.
    ''' </summary>
    Public Sub ConnectDevice(ByVal node As IQuaneVelProjectNode)
        Dim pid As String

        pid = ""
        If Not node Is Nothing Then
            pid = node.id
        End If
        PWBO.Project.ConnectNode(pid, False)
    End Sub

    Public Sub DisconnectDevice(ByVal node As IQuaneVelProjectNode)
        Dim pid As String

        pid = ""
        If Not node Is Nothing Then
            pid = node.id
        End If
        PWBO.Project.DisconnectNode(pid)
    End Sub

    ''' <summary>
    ''' Online state is checked only in verbose mode after the user confirms; a connected or
    ''' connecting node is then refused with a message. The non-verbose path removes the node
    ''' whatever its state.
    ''' </summary>
    Public Sub DeleteDevice(ByVal node As IQuaneVelProjectNode, ByVal verbose As Boolean)
        If node Is Nothing Then Exit Sub

        If verbose Then
            ' Delete node ""?
            If ShowMessage(MSG_REMOVE_MODULE, QuaneVelEnumMessageTypes.OKCancel, , node.Caption) = QuaneVelEnumMessageReturn.MessageCancel Then
                Exit Sub
            ElseIf node.OnlineState = QuaneVelEnumNodeOnlineState.Connected Or node.OnlineState = QuaneVelEnumNodeOnlineState.cintOS_Connecting Then
                ShowMessage(MSG_DELETE_NOT_POSSIBLE_CONNECT, QuaneVelEnumMessageTypes.OK)
                Exit Sub
            End If
        End If
        PWBO.Project.RemoveProjectNode(node.id, clsGuid.GetGuid)
    End Sub

    ''' <summary>
    ''' The confirmation is skipped when any open window in PWPOWindowCol has this exact node object
    ''' as its source. A Nothing node gives an empty id, no prompt, and True as the second argument.
    ''' </summary>
    Public Sub DownloadDevice(ByVal node As IQuaneVelProjectNode, ByVal verbose As Boolean)
        Dim id As String
        Dim win As IQuaneVelWindow
        Dim i As Integer

        id = ""
        If Not node Is Nothing Then
            id = node.id
            If verbose Then
                For i = 1 To PWPOWindowCol.Count
                    win = PWPOWindowCol.Item(i)
                    If win.Source Is node Then
                        verbose = False
                        Exit For
                    End If
                Next
                If verbose Then
                    ' Daten herunterladen ""?
                    If ShowMessage(MSG_DOWNLOAD_MODULE, QuaneVelEnumMessageTypes.OKCancel, , node.Caption) = QuaneVelEnumMessageReturn.MessageCancel Then
                        Exit Sub
                    End If
                End If
            End If
        End If
        PWBO.Project.DownloadNode(id, id = "")
    End Sub

    Public Sub ShowDevicePropertiesWindow(ByVal node As IQuaneVelProjectNode)
        ' Unlike ShowDeviceEditWindow, a Nothing node is passed on to DoProjectNodeAction
        ' unchanged.
        PWPO.DoProjectNodeAction(node, QuaneVelEnumUserinterfaceType.QuaneVelEnumUserinterfaceTypeProperty, "")
    End Sub

    Public Sub ShowDeviceEditWindow(ByVal node As IQuaneVelProjectNode)
        If node Is Nothing Then Exit Sub
        PWPO.DoProjectNodeAction(node, QuaneVelEnumUserinterfaceType.cintUIT_EditWindow, "")
    End Sub

    ''' <summary>
    ''' Uses the same id rule as DownloadDevice, with no confirmation: a Nothing node gives an empty
    ''' id and True as the second argument.
    ''' </summary>
    Public Sub UploadDevice(ByVal node As IQuaneVelProjectNode)
        Dim id As String
        id = ""
        If Not node Is Nothing Then
            id = node.id
        End If
        PWBO.Project.UploadNode(id, id = "")
    End Sub

    ''' <summary>
    ''' Initiates a diagnosis scan for a specific project node.
    ''' </summary>
    ''' <param name="projectNode">Project node of which should be scanned. Is allowed to be Nothing. In this case all devices should be scanned!</param>
    ''' <remarks></remarks>
    Public Sub DiagnosisScanSelectedNode(ByVal projectNode As IQuaneVelProjectNode)
        Dim projectNodes(0) As IQuaneVelProjectNode  'We should create an array of project nodes to reuse the other scan method

        ' When a scan is already running, nothing is started; the check has already shown the
        ' message.
        If Not CheckIfDiagnosisScanIsActive() Then
            Dim diagnosis As IQuaneVelDiagnosis = CType(PWBO, IQuaneVelDiagnosis)
            projectNodes(0) = projectNode
            diagnosis.StartDiagnosisUpdate(projectNodes, False, 0)
        End If
    End Sub

    ''' <summary>
    ''' Initiates a diagnosis scan for the whole plant node structure.
    ''' </summary>
    ''' <param name="plantNode">Plant node object of which should be scanned recursively. The base node itself will not be scanned further it will only be used as base for the recursive scan.</param>
    ''' <remarks></remarks>
    Public Sub DiagnosisScanPlantNode(ByVal plantNode As IQuaneVelPlantNode3)
        Dim projectNodes() As IQuaneVelProjectNode  'We need to scan an array of project nodes...
        Dim projectNodesArrayList As New ArrayList 'Make sure to use an arraylist for the search - enlarging arrays is very slow!

        ' Nodes are collected before the active check, so the array is built even when no scan
        ' starts. The start node's own project node, if any, comes first.
        Call GetAllProjectNodesFromPlantNode(plantNode, projectNodesArrayList)
        projectNodes = CType(projectNodesArrayList.ToArray(GetType(IQuaneVelProjectNode)), IQuaneVelProjectNode())

        If Not CheckIfDiagnosisScanIsActive() Then
            Dim diagnosis As IQuaneVelDiagnosis = CType(PWBO, IQuaneVelDiagnosis)
            diagnosis.StartDiagnosisUpdate(projectNodes, False, 0)
        End If
    End Sub

    ''' <summary>
    ''' Iterates recursive through the plant node hierarchy (starting with the base node) and builds up an arraylist of project nodes.
    ''' </summary>
    ''' <param name="plantNode">Plant node object which should be recursively searched for project nodes.</param>
    ''' <param name="projectNodesArrayList">ArrayList of project nodes os type IQuaneVelProjectNode. Will contain the fund project nodes on success.</param>
    ''' <remarks></remarks>
    Public Sub GetAllProjectNodesFromPlantNode(ByVal plantNode As IQuaneVelPlantNode3, ByRef projectNodesArrayList As ArrayList)
        ' Adds nodes in pre-order, and plantNode must not be Nothing. Plant nodes without a
        ' project node add nothing, but their children are still searched.
        Dim projectNode As IQuaneVelProjectNode

        projectNode = plantNode.ProjectNode
        If Not projectNode Is Nothing Then
            projectNodesArrayList.Add(projectNode)
        End If

        If plantNode.Children.Count > 0 Then
            Dim i As Integer
            For i = 1 To plantNode.Children.Count Step 1
                Call GetAllProjectNodesFromPlantNode(plantNode.Children.Item(i), projectNodesArrayList)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Starts a diagnosis update for an array of project nodes.
    ''' </summary>
    ''' <param name="projectNodeCollection"></param>
    ''' <returns></returns>
    ''' <remarks>If project nodes of type gateway or plc are in the list of scan candidates, so child nodes will be scanned automatically.</remarks>
    Public Function DiagnosisScanCompleteProject(ByVal projectNodeCollection() As IQuaneVelProjectNode) As Boolean
        ' Returns False (the Boolean default) when a scan is already active. Otherwise it returns
        ' what StartDiagnosisUpdate reports.
        Dim diagnosis As IQuaneVelDiagnosis
        If Not CheckIfDiagnosisScanIsActive() Then
            diagnosis = CType(PWBO, IQuaneVelDiagnosis)
            DiagnosisScanCompleteProject = diagnosis.StartDiagnosisUpdate(projectNodeCollection, False, 0)
        End If
    End Function

    ''' <summary>
    ''' Aborts the diagnosis scan task that is eventually running
    ''' </summary>
    ''' <returns>True, if the cancelling was successfull. False, if not (e.g. no scan was active or the project node couldn't be found in the project node list.</returns>
    ''' <remarks></remarks>
    Public Function CancelDiagnosisUpdate() As Boolean
        ' When no scan is active, the result stays False, CancelDiagnosisUpdate is not called and
        ' no message is shown.
        Dim diagnosis As IQuaneVelDiagnosis = CType(PWBO, IQuaneVelDiagnosis)
        If diagnosis.IsActive Then
            CancelDiagnosisUpdate = diagnosis.CancelDiagnosisUpdate
        End If
    End Function

    ''' <summary>
    ''' Checks, if a diagnosis scan is active or not
    ''' </summary>
    ''' <returns>Returns True, when a diagnosis scan is active. False, when no diagnosis scan is running.</returns>
    ''' <remarks></remarks>
    Public Function CheckIfDiagnosisScanIsActive() As Boolean
        ' Shows the message as a side effect whenever it returns True. Each diagnosis starter in
        ' this module therefore skips StartDiagnosisUpdate without a second message.
        Dim diagnosis As IQuaneVelDiagnosis
        Dim returnCode As Boolean = False

        diagnosis = CType(PWBO, IQuaneVelDiagnosis)
        If diagnosis.IsActive Then
            returnCode = True

            'Show error message (only one diagnosis scan can be run parallel at time)
            ' A diagnosis check but another diagnosis scan is active
            ShowMessage(MSG_DIAGNOSIS_SCAN_ACTIVE, QuaneVelEnumMessageTypes.OK)
        End If

        CheckIfDiagnosisScanIsActive = returnCode
    End Function

End Module
