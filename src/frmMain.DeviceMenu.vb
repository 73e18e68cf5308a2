' Builds the Device menu for a project node and routes its clicks to device actions. Each item is
' enabled from the node's connection state, the catalogue's supported use cases, the
' m_UserRoleFlag entries and whether diagnosis is active, and node and add-in entries are merged
' in. SetDeviceMenu stores the node and a main-menu flag in m_CurDeviceMenuNode and
' m_ClickFromDeviceMenu, which the click handlers read later, so a menu has to be built before its
' items are clicked. Built-in items carry a string id in Tag, while node and add-in entries carry
' their IQuaneVelMenuItem; mnDevice_Click passes the Tag to HandleDeviceMenu, which dispatches on
' its type, and Print entries take their own path through HandleDevicePrintMenu.
' UpdateMainDeviceMenu refreshes only Connect, Disconnect and the status-bar connection icon.
#Region " Imports "
Imports System.Resources
Imports PWID.QuaneVelEnumMenuTyp
Imports PWID.QuaneVelEnumDeviceUseCase
Imports PWID.QuaneVelEnumNodeOnlineState
Imports PWID.QuaneVelEnumProjectNodeDiagnosisSource
Imports PWID.QuaneVelEnumProjectNodeTyp
Imports PWID.QuaneVelEnumWindowDisplayTyp
Imports PWID.QuaneVelEnumUserinterfaceType
Imports PWUtil4.clsGuid
Imports PWUtil4.GlobalUtils
Imports PWUtil4.Languages
Imports PWUtil4.MessageBoxes
Imports PWUtil4.modFileoperation
Imports PWUtil4.modStringOperation
Imports PWID
Imports PWUtil4
Imports QuaneVel.modDebug
Imports Microsoft.Win32
#End Region

Partial Friend Class frmMain

#Region " Devicemenu "

    ''' <summary>
    ''' Clears menucol and rebuilds it. With no node, difbegin stays True and only Connect,
    ''' Disconnect, the add-in Device entries, a separator and Add are produced. With a node, the
    ''' full menu is built, including diagnosis, upload, download, print, additional functions,
    ''' exchange, delete and properties.
    ''' </summary>
    Private Sub SetDeviceMenu(ByVal menucol As ToolStripItemCollection, ByVal node As IQuaneVelProjectNode, ByVal mainmenuflag As Boolean)
        Dim useCaseWrapper As clsAddinWrapper
        Dim menuitem As ToolStripItem
        Dim pwmenuitem As IQuaneVelMenuItem

        Dim index As Long
        Dim difbegin As Boolean = True
        Dim connectflag As Boolean = False
        Dim menu As IQuaneVelMenu
        Dim supportedFlag As Boolean = True

        Dim deviceString As String = ""

        Dim catalogueNode As IQuaneVelCatalogueNode = Nothing

        Dim plantmodeflag As Boolean = False
        Dim diagnoseActiveFlag As Boolean = False

        'aktuellen Knoten zur Verwendung durch Addin's speichern
        m_CurDeviceMenuNode = node
        ' mnDevice_Click later passes this flag to HandleDeviceMenu as verbose, so only downloads
        ' started from the main menu run verbose.
        m_ClickFromDeviceMenu = mainmenuflag

        ' Starts True and is changed, if at all, only by the IsAtLeastOneNodeConnected call below.
        ' It gates Connect and Disconnect.
        Dim connectable As Boolean = True

        If Not node Is Nothing Then
            deviceString = node.id
            catalogueNode = node.CatalogueObject
            difbegin = False
            ' Read-only connections count as connected, so a ConnectReadOnly node shows Disconnect
            ' enabled and Connect disabled.
            connectflag = (node.OnlineState = QuaneVelEnumNodeOnlineState.Connected) Or (node.OnlineState = QuaneVelEnumNodeOnlineState.ConnectReadOnly)
            plantmodeflag = node.Typ = QuaneVelEnumProjectNodeTyp.QuaneVelEnumProjectNodeTypPlantPart
            ' When diagnosis is active, Exchange and Delete are disabled further down.
            diagnoseActiveFlag = modGlobalVariables.PWBO.IsActive
        Else
            ' With no node selected, the menu reflects whether any project node is connected.
            connectflag = IsAtLeastOneNodeConnected(connectable)
        End If

        menucol.Clear()

        ' With a node, Connect and Disconnect need the catalogue's Connect use case, and a node
        ' without a catalogue object gets neither. With no node, both depend only on connection
        ' state.
        If Not difbegin Then
            If Not catalogueNode Is Nothing Then
                supportedFlag = catalogueNode.UseCaseSupported(QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseConnect)
            Else
                supportedFlag = False
            End If
        Else
            supportedFlag = True
        End If

        'Connect
        menuitem = New ToolStripMenuItem(m_MenuConnectStr, imgIcons16.Images(C_IMAGEINDEX_CONNECT))
        With menuitem
            .Tag = ID_CONNECT
            ' Connect and Disconnect are opposites when the other conditions hold. Example: a
            ' Connected node whose catalogue supports Connect gives Connect disabled and
            ' Disconnect enabled.
            .Enabled = (Not connectflag) And connectable And supportedFlag
        End With
        AddHandler menuitem.Click, AddressOf mnDevice_Click
        menucol.Add(menuitem)
        'Disconnect
        menuitem = New ToolStripMenuItem(m_MenuDisconnectStr, imgIcons16.Images(C_IMAGEINDEX_DISCONNECT))
        With menuitem
            .Tag = ID_DISCONNECT
            .Enabled = (connectflag) And connectable And supportedFlag
        End With
        AddHandler menuitem.Click, AddressOf mnDevice_Click
        menucol.Add(menuitem)


        ' Everything in this branch needs a node, so node is dereferenced below without further
        ' checks.
        If Not difbegin Then
            'Separator
            Dim tmpSeparatorMenuItem As ToolStripSeparator
            tmpSeparatorMenuItem = New ToolStripSeparator()
            With tmpSeparatorMenuItem
                .Tag = ""
                .Enabled = True
            End With
            menucol.Add(tmpSeparatorMenuItem)

            ' Reset so that Get device state is shown only when the node proves it has a diagnosis
            ' source.
            supportedFlag = False
            ' The device-state item is only added when the node implements
            ' IQuaneVelProjectNodeDiagnosis2 and has a diagnosis source other than None.
            If Not node Is Nothing Then
                'is diagnosis active?
                Dim diagnosisnode As IQuaneVelProjectNodeDiagnosis2 = TryCast(node, IQuaneVelProjectNodeDiagnosis2)
                If Not diagnosisnode Is Nothing Then
                    supportedFlag = diagnosisnode.DiagnosisSource <> QuaneVelEnumProjectNodeDiagnosisSource.QuaneVelEnumProjectNodeDiagnosisSourceNone
                End If
            End If
            If supportedFlag Then
                'Get device state
                menuitem = New ToolStripMenuItem(m_MenuGetDeviceStateStr)
                With menuitem
                    .Tag = ID_GET_DEVICE_STATE
                    ' Shown for any node with a diagnosis source, but clickable only while
                    ' connected and only for plant parts.
                    .Enabled = (connectflag) And _
                            plantmodeflag
                End With
                AddHandler menuitem.Click, AddressOf mnDevice_Click
                menucol.Add(menuitem)
            End If


            'Load device from device
            If Not catalogueNode Is Nothing Then
                supportedFlag = catalogueNode.UseCaseSupported(QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseUploadDevice)
            Else
                supportedFlag = False
            End If
            menuitem = New ToolStripMenuItem(m_MenuReadDeviceStr, imgIcons16.Images(C_IMAGEINDEX_READDEVICE))
            With menuitem
                .Tag = ID_READDEVICE
                ' Upload also needs m_UserRoleFlag(1). Download and Write to file use
                ' m_UserRoleFlag(2), and Add, Exchange and Delete use m_UserRoleFlag(3).
                .Enabled = supportedFlag And m_UserRoleFlag(1)
            End With
            AddHandler menuitem.Click, AddressOf mnDevice_Click
            menucol.Add(menuitem)
            'download device
            If Not catalogueNode Is Nothing Then
                supportedFlag = catalogueNode.UseCaseSupported(QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseDownloadDevice)
            Else
                supportedFlag = False
            End If
            menuitem = New ToolStripMenuItem(m_MenuWriteDeviceStr, imgIcons16.Images(C_IMAGEINDEX_WRITEDEVICE))
            With menuitem
                .Tag = ID_WRITEDEVICE
                .Enabled = supportedFlag And m_UserRoleFlag(2)
            End With
            AddHandler menuitem.Click, AddressOf mnDevice_Click
            menucol.Add(menuitem)

            'Separator
            tmpSeparatorMenuItem = New ToolStripSeparator()
            With tmpSeparatorMenuItem
                .Tag = ""
                .Enabled = True
            End With
            menucol.Add(tmpSeparatorMenuItem)

            'Display menu of addins
            menu = node.GetMenu(QuaneVelEnumMenuTyp.QuaneVelEnumMenuTypDevice)
            If Not menu Is Nothing Then
                Dim tempcol As New Collection
                For index = 1 To menu.Count
                    pwmenuitem = menu.Item(index)
                    If pwmenuitem.Caption = CSEPARATOR_CAPTION Then
                        menuitem = New ToolStripSeparator()
                    Else
                        menuitem = New ToolStripMenuItem(pwmenuitem.Caption)
                        ' Separators get no Checked state and no click handler; only real entries
                        ' do.
                        CType(menuitem, ToolStripMenuItem).Checked = pwmenuitem.Checked
                        AddHandler menuitem.Click, AddressOf mnDevice_Click
                    End If
                    With menuitem
                        .Enabled = pwmenuitem.Enabled
                        .Tag = pwmenuitem
                    End With
                    If pwmenuitem.Parent Is Nothing Then
                        menucol.Add(menuitem)
                    Else
                        Dim tempitem As ToolStripMenuItem
                        tempitem = tempcol.Item(pwmenuitem.Parent.id)
                        ' A parent of other entries opens a submenu, so its own click action is
                        ' removed. Removing a handler that is already gone does nothing, so doing
                        ' this once per child is harmless.
                        RemoveHandler tempitem.Click, AddressOf mnDevice_Click
                        tempitem.DropDownItems.Add(menuitem)
                    End If
                    tempcol.Add(menuitem, pwmenuitem.id, Nothing, Nothing)
                Next
            End If
            ' Add-in Device entries follow the node's entries directly, with no separator between
            ' them.
            AddAddinDeviceMenu(menucol, node, QuaneVelEnumMenuTyp.QuaneVelEnumMenuTypDevice, False)

            'Print device
            supportedFlag = False
            menuitem = New ToolStripMenuItem(m_MenuPrintStr)
            With menuitem
                .Tag = ID_PRINT
                .Enabled = (supportedFlag) And (difbegin = False)
            End With
            AddHandler menuitem.Click, AddressOf mnDevicePrint_Click
            menucol.Add(menuitem)

            Dim MenuItemPrint As ToolStripMenuItem = CType(menuitem, ToolStripMenuItem)

            Dim bAddPrintsubmenu As Boolean = False

            ' Asks each add-in for a menu of type C_IMAGEINDEX_CONNECT and stops at the first one
            ' with entries. bAddPrintsubmenu therefore ends True exactly when some add-in offers
            ' at least one such entry.
            For index = 1 To ADDINCol.Count
                useCaseWrapper = ADDINCol.Item(index)

                menu = useCaseWrapper.Addin.GetMenu(C_IMAGEINDEX_CONNECT, node)
                If Not menu Is Nothing Then
                    bAddPrintsubmenu = menu.Count > 0
                    If menu.Count > 0 Then
                        Exit For
                    End If
                End If
            Next

            ' The node's own entries for the same menu type decide whether Print acts directly or
            ' opens a submenu.
            menu = node.GetMenu(C_IMAGEINDEX_CONNECT)
            If Not menu Is Nothing Then
                ' With exactly one print entry from the node and none from add-ins, the Print item
                ' itself carries that entry as its Tag. A click then goes straight to it without a
                ' submenu. Otherwise the node's entries make the submenu.
                If menu.Count = 1 And Not bAddPrintsubmenu Then
                    With MenuItemPrint
                        .Tag = menu.Item(1)
                        .Enabled = True
                    End With
                ElseIf menu.Count > 0 Then
                    MenuItemPrint.Enabled = True
                    'Cannot just add the menu, as we want to intercept with own event procedure
                    'eigene Liste mit Menüeinträgen und EventHandlern verwenden
                    Dim tempcol As New Collection
                    For index = 1 To menu.Count
                        pwmenuitem = menu.Item(index)

                        If pwmenuitem.Caption = CSEPARATOR_CAPTION Then
                            menuitem = New ToolStripSeparator()
                        Else
                            menuitem = New ToolStripMenuItem(pwmenuitem.Caption)
                            CType(menuitem, ToolStripMenuItem).Checked = pwmenuitem.Checked
                            AddHandler menuitem.Click, AddressOf mnDevicePrint_Click
                        End If
                        With menuitem
                            .Enabled = pwmenuitem.Enabled
                            .Tag = pwmenuitem
                        End With

                        If pwmenuitem.Parent Is Nothing Then
                            ' Once Print has a submenu, its own click is removed. Its Tag would
                            ' still be the string ID_PRINT, and HandleDevicePrintMenu can only
                            ' handle an IQuaneVelMenuItem.
                            RemoveHandler MenuItemPrint.Click, AddressOf mnDevicePrint_Click
                            MenuItemPrint.DropDownItems.Add(menuitem)
                        Else
                            Dim tempitem As ToolStripMenuItem
                            ' Same parent lookup as the Device entries: a child's parent id must
                            ' already be in tempcol, or the Collection lookup throws.
                            tempitem = tempcol.Item(pwmenuitem.Parent.id)
                            RemoveHandler tempitem.Click, AddressOf mnDevicePrint_Click
                            tempitem.DropDownItems.Add(menuitem)
                        End If
                        tempcol.Add(menuitem, pwmenuitem.id, Nothing, Nothing)
                    Next
                End If
            End If
            ' Add-in print entries go into the Print submenu behind a separator, which is added
            ' only when the submenu already has items. Their clicks go to the add-in wrappers, not
            ' to mnDevicePrint_Click.
            If bAddPrintsubmenu Then
                AddAddinDeviceMenu(MenuItemPrint.DropDownItems, node, C_IMAGEINDEX_CONNECT, True)
            End If

            'Separator
            tmpSeparatorMenuItem = New ToolStripSeparator()
            With tmpSeparatorMenuItem
                .Tag = ""
                .Enabled = True
            End With
            menucol.Add(tmpSeparatorMenuItem)

            ' Additional functions has no click handler of its own; it only holds a submenu. The
            ' submenu gets node entries and add-in entries of type C_IMAGEINDEX_DELETEDEVICE, then
            ' Write to file.
            supportedFlag = True
            menuitem = New ToolStripMenuItem(m_MenuAdditionalFuncStr)
            With menuitem
                .Tag = ID_ADDITIONALFUNCS
                .Enabled = supportedFlag
            End With
            menucol.Add(menuitem)

            Dim MenuItemAddFunc As ToolStripMenuItem = CType(menuitem, ToolStripMenuItem)

            menu = node.GetMenu(C_IMAGEINDEX_DELETEDEVICE)
            If Not menu Is Nothing Then
                Dim tempcol As New Collection
                ' Builds the submenu tree the same way as the Device entries, keyed by entry id,
                ' under MenuItemAddFunc instead of menucol.
                For index = 1 To menu.Count
                    pwmenuitem = menu.Item(index)
                    If pwmenuitem.Caption = CSEPARATOR_CAPTION Then
                        menuitem = New ToolStripSeparator()
                    Else
                        menuitem = New ToolStripMenuItem(pwmenuitem.Caption)
                        CType(menuitem, ToolStripMenuItem).Checked = pwmenuitem.Checked
                        ' The Tag of these entries is the IQuaneVelMenuItem, so HandleDeviceMenu
                        ' routes them to DoProjectNodeAction.
                        AddHandler menuitem.Click, AddressOf mnDevice_Click
                    End If
                    With menuitem
                        .Enabled = pwmenuitem.Enabled
                        .Tag = pwmenuitem
                    End With
                    If pwmenuitem.Parent Is Nothing Then
                        MenuItemAddFunc.DropDownItems.Add(menuitem)
                        RemoveHandler MenuItemAddFunc.Click, AddressOf mnDevice_Click
                    Else
                        Dim tempitem As ToolStripMenuItem
                        tempitem = tempcol.Item(pwmenuitem.Parent.id)
                        RemoveHandler tempitem.Click, AddressOf mnDevice_Click
                        tempitem.DropDownItems.Add(menuitem)
                    End If
                    tempcol.Add(menuitem, pwmenuitem.id, Nothing, Nothing)
                Next
            End If
            AddAddinDeviceMenu(MenuItemAddFunc.DropDownItems, node, C_IMAGEINDEX_DELETEDEVICE, True)

            ' Add-in AdditionalDeviceFunctions entries go at the top level of the menu, after the
            ' Additional functions item, with a separator before them because menucol is not empty
            ' at this point.
            AddAddinDeviceMenu(menucol, node, QuaneVelEnumMenuTyp.QuaneVelEnumMenuTypAdditionalDeviceFunctions, True)

            ' The separator is added only when entries precede it. With an empty submenu, Write to
            ' file becomes its first and only item.
            If MenuItemAddFunc.DropDownItems.Count > 0 Then
                tmpSeparatorMenuItem = New ToolStripSeparator()
                With tmpSeparatorMenuItem
                    .Tag = ""
                    .Enabled = True
                End With
                MenuItemAddFunc.DropDownItems.Add(tmpSeparatorMenuItem)
            End If


            supportedFlag = True
            menuitem = New ToolStripMenuItem(m_MenuWritefileStr, imgIcons16.Images(C_IMAGEINDEX_SAVEFILE))
            With menuitem
                .Tag = ID_WRITEFILE
                .Enabled = supportedFlag And m_UserRoleFlag(2) And (Not difbegin)
            End With
            AddHandler menuitem.Click, AddressOf mnDevice_Click
            MenuItemAddFunc.DropDownItems.Add(menuitem)


            'Separator
            tmpSeparatorMenuItem = New ToolStripSeparator()
            With tmpSeparatorMenuItem
                .Tag = ""
                .Enabled = True
            End With
            menucol.Add(tmpSeparatorMenuItem)


        Else
            ' Node-less branch: add-in Device entries follow Connect and Disconnect. A separator
            ' is requested, and it appears because menucol already holds those two items.
            AddAddinDeviceMenu(menucol, node, QuaneVelEnumMenuTyp.QuaneVelEnumMenuTypDevice, True)

            'Separator
            Dim tmpSeparatorMenuItem As ToolStripSeparator
            tmpSeparatorMenuItem = New ToolStripSeparator()
            With tmpSeparatorMenuItem
                .Tag = ""
                .Enabled = True
            End With
            menucol.Add(tmpSeparatorMenuItem)
        End If

        supportedFlag = True

        ' With a node, Add needs the catalogue to list at least one protocol. With no node, only
        ' m_UserRoleFlag(3) decides.
        If Not difbegin Then
            If Not catalogueNode Is Nothing Then
                supportedFlag = catalogueNode.SupportedProtocols.Count > 0
            Else
                supportedFlag = False
            End If
        End If
        menuitem = New ToolStripMenuItem(m_MenuAddStr, imgIcons16.Images(C_IMAGEINDEX_ADDDEVICE))
        With menuitem
            .Tag = ID_ADD
            .Enabled = supportedFlag And m_UserRoleFlag(3)
        End With
        AddHandler menuitem.Click, AddressOf mnDevice_Click
        menucol.Add(menuitem)

        If Not difbegin Then
            ' Exchange appears only for plant parts, and only while the part's children are empty
            ' plant sections.
            If plantmodeflag Then
                If Not catalogueNode Is Nothing Then
                    supportedFlag = catalogueNode.UseCaseSupported(QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseExchangeDevice)
                Else
                    supportedFlag = False
                End If
                If supportedFlag Then
                    ' Childs is 1-based. Example: two plant sections with no children keeps
                    ' Exchange supported. If either section has a child, or if the first child is
                    ' not a plant section, it becomes unsupported. A part with no children at all
                    ' stays supported.
                    If node.Childs.Count > 0 Then
                        If node.Childs.Item(1).Typ = QuaneVelEnumProjectNodeTyp.QuaneVelEnumProjectNodeTypPlantSection Then
                            Dim i As Long
                            For i = 1 To node.Childs.Count
                                If node.Childs.Item(i).Childs.Count > 0 Then
                                    supportedFlag = False
                                End If
                            Next i
                        Else
                            supportedFlag = False
                        End If
                    End If
                End If
                menuitem = New ToolStripMenuItem(m_MenuExchangeStr)
                With menuitem
                    .Tag = ID_EXCHANGE
                    .Enabled = supportedFlag And m_UserRoleFlag(3) And (Not diagnoseActiveFlag)
                End With
                AddHandler menuitem.Click, AddressOf mnDevice_Click
                menucol.Add(menuitem)
            End If
            If Not catalogueNode Is Nothing Then
                ' Delete is shown for every node. Its Enabled state follows the catalogue's
                ' DeleteDevice use case, m_UserRoleFlag(3) and whether diagnosis is inactive.
                supportedFlag = catalogueNode.UseCaseSupported(QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseDeleteDevice)
            Else
                supportedFlag = False
            End If
            menuitem = New ToolStripMenuItem(m_MenuDeleteStr, imgIcons16.Images(C_IMAGEINDEX_DELETEDEVICE))
            With menuitem
                .Tag = ID_DELETE
                .Enabled = supportedFlag And m_UserRoleFlag(3) And (Not diagnoseActiveFlag)
            End With
            AddHandler menuitem.Click, AddressOf mnDevice_Click
            menucol.Add(menuitem)

            If Not node Is Nothing Then
                ' The Properties item and the separator before it appear only when a non-empty
                ' property user-interface ProgId is found for the node.
                supportedFlag = modUseCase.GetUserInterfaceProgId(node, PWID.QuaneVelEnumUserinterfaceType.QuaneVelEnumUserinterfaceTypeProperty, "", Nothing, False) <> ""
            Else
                supportedFlag = False
            End If
        Else
            supportedFlag = False
        End If
        If supportedFlag Then
            'Separator
            Dim tmpSeparatorMenuItem As ToolStripSeparator
            tmpSeparatorMenuItem = New ToolStripSeparator()
            With tmpSeparatorMenuItem
                .Tag = ""
                .Enabled = True
            End With
            menucol.Add(tmpSeparatorMenuItem)

            supportedFlag = True

            Dim displayName As String
            If Not node Is Nothing Then
                ' The node's caption is appended after a space. Example: a node captioned Pump1
                ' shows m_MenuPropertiesStr followed by " Pump1".
                displayName = " " & node.Caption
            Else
                displayName = ""
            End If

            menuitem = New ToolStripMenuItem(m_MenuPropertiesStr & displayName)
            With menuitem
                .Tag = ID_PROPERTIES
                .Enabled = supportedFlag
            End With
            AddHandler menuitem.Click, AddressOf mnDevice_Click
            menucol.Add(menuitem)
        End If
    End Sub


    ''' <summary>
    ''' Appends the entries of every add-in in ADDINCol for menu type typ and returns True if any
    ''' add-in supplied at least one entry. When addhandlerflag is True, clicks go to that add-in
    ''' wrapper's Menu_Click, with the IQuaneVelMenuItem in Tag. Each add-in gets its own col, so a
    ''' Parent id is looked up only among that add-in's entries.
    ''' </summary>
    Private Function AddAddinDeviceMenu(ByVal menucol As ToolStripItemCollection, ByRef node As IQuaneVelProjectNode, ByVal typ As QuaneVelEnumMenuTyp, ByVal bAddSeparator As Boolean, Optional ByVal addhandlerflag As Boolean = True) As Boolean
        Dim useCaseWrapper As clsAddinWrapper

        Dim addinmenuflag As Boolean = False

        ' A separator is never put at the top of an empty collection. Example: an empty Print
        ' submenu with bAddSeparator True gets add-in entries with no leading separator.
        bAddSeparator = bAddSeparator And menucol.Count > 0

        For i As Long = 1 To ADDINCol.Count
            useCaseWrapper = ADDINCol.Item(i)
            Dim addinmenu As IQuaneVelMenu = useCaseWrapper.Addin.GetMenu(typ, node)
            If Not addinmenu Is Nothing Then
                Dim col As New Collection
                For j As Long = 1 To addinmenu.Count
                    ' The separator is inserted lazily, just before the first actual entry, so
                    ' add-ins returning empty menus leave no stray separator.
                    If bAddSeparator Then
                        Dim tmpSeparatorMenuItem As ToolStripSeparator
                        tmpSeparatorMenuItem = New ToolStripSeparator()
                        With tmpSeparatorMenuItem
                            .Tag = ""
                            .Enabled = True
                        End With
                        menucol.Add(tmpSeparatorMenuItem)
                        ' Cleared so that at most one separator is added per call, across all
                        ' add-ins.
                        bAddSeparator = False
                    End If
                    addinmenuflag = True
                    Dim addinMenuItem As ToolStripItem
                    Dim addinMenuItemEntry As IQuaneVelMenuItem = addinmenu.Item(j)
                    If addinMenuItemEntry.Caption = CSEPARATOR_CAPTION Then
                        addinMenuItem = New System.Windows.Forms.ToolStripSeparator
                    Else
                        addinMenuItem = New System.Windows.Forms.ToolStripMenuItem(addinMenuItemEntry.Caption)
                        CType(addinMenuItem, ToolStripMenuItem).Checked = addinMenuItemEntry.Checked
                        If addhandlerflag Then
                            AddHandler addinMenuItem.Click, AddressOf useCaseWrapper.Menu_Click
                        End If
                    End If
                    With addinMenuItem
                        .Enabled = addinMenuItemEntry.Enabled
                        .Tag = addinMenuItemEntry

                        If Not addinMenuItemEntry.Icon Is Nothing Then
                            ' An entry's Icon is converted to a bitmap because ToolStripItem.Image
                            ' takes an Image.
                            .Image = addinMenuItemEntry.Icon.ToBitmap()
                        End If
                    End With
                    If addinMenuItemEntry.Parent Is Nothing Then
                        menucol.Add(addinMenuItem)
                    Else
                        Dim tempitem As ToolStripMenuItem
                        ' The parent entry must already have been added to col by this add-in;
                        ' otherwise the Collection lookup throws.
                        tempitem = col.Item(addinMenuItemEntry.Parent.id)
                        ' Only removes what was attached. Without handlers there is nothing to
                        ' detach from the submenu parent.
                        If addhandlerflag Then
                            RemoveHandler tempitem.Click, AddressOf useCaseWrapper.Menu_Click
                        End If
                        tempitem.DropDownItems.Add(addinMenuItem)
                    End If
                    ' Keyed by the entry id so later children can find this item. A duplicate id
                    ' within one add-in's menu makes Collection.Add throw.
                    col.Add(addinMenuItem, addinMenuItemEntry.id, Nothing, Nothing)
                Next
            End If
        Next
        Return addinmenuflag
    End Function


    ''' <summary>
    ''' String commands are the built-in item ids. IQuaneVelMenuItem commands are node or add-in
    ''' entries. Any other type is ignored.
    ''' </summary>
    Private Sub HandleDeviceMenu(ByVal cmd As Object, ByVal node As IQuaneVelProjectNode, Optional ByVal verbose As Boolean = False)
        Dim menuitem As IQuaneVelMenuItem

        If TypeOf (cmd) Is String Then
            Select Case cmd
                Case ID_EDITDEVICE
                    ShowDeviceEditWindow(node)
                Case ID_PROPERTIES
                    ShowDevicePropertiesWindow(node)

                Case ID_CONNECT
                    ConnectDevice(node)
                Case ID_DISCONNECT
                    DisconnectDevice(node)
                Case ID_ADD
                    AddDevice(node)
                Case ID_EXCHANGE
                    ' Exchange acts on PWBO.SelectedProjectNode with a freshly generated Guid, not
                    ' on the node argument.
                    PWPO.ExchangeProjectNode(PWBO.SelectedProjectNode, clsGuid.GetGuid())
                Case ID_DELETE
                    DeleteDevice(node, True)
                Case ID_WRITEDEVICE
                    ' verbose is True only for clicks coming from the main Device menu; see
                    ' mnDevice_Click.
                    DownloadDevice(node, verbose)
                Case ID_READDEVICE
                    UploadDevice(node)
                Case ID_WRITEFILE
                    WriteDeviceToFile(node)
                Case ID_GET_DEVICE_STATE
                    DiagnosisScanSelectedNode(node)
            End Select
        ElseIf TypeOf (cmd) Is IQuaneVelMenuItem Then
            menuitem = cmd
            ' Node and add-in entries are passed on to the project object by their UiTyp and
            ' UiTypInfo.
            PWPO.DoProjectNodeAction(node, menuitem.UiTyp, menuitem.UiTypInfo)
        End If
    End Sub

    ''' <summary>
    ''' Re-evaluates only the Connect and Disconnect entries of the main Device menu and the
    ''' connection icon, without rebuilding the menu. Unlike SetDeviceMenu, it ignores connectable
    ''' and counts a selected node as connected when any node is connected. Example: an offline
    ''' selected node while another node is connected leaves Connect disabled and Disconnect
    ''' enabled.
    ''' </summary>
    Private Sub UpdateMainDeviceMenu()
        'main menu entry , identify correct menu if possible
        Dim bflg As Boolean = False
        Dim supportedFlag As Boolean = True
        Dim menuitem As ToolStripMenuItem
        Dim node As IQuaneVelProjectNode
        node = PWBO.SelectedProjectNode
        If node Is Nothing Then
            bflg = IsAtLeastOneNodeConnected()
        Else
            If node.OnlineState = QuaneVelEnumNodeOnlineState.Connected Or node.OnlineState = QuaneVelEnumNodeOnlineState.ConnectReadOnly Then
                bflg = True
            End If
            If Not bflg Then
                bflg = IsAtLeastOneNodeConnected()
            End If
            ' A selected node without a catalogue object disables both items. With no selection,
            ' supportedFlag stays True.
            If node.CatalogueObject Is Nothing Then
                supportedFlag = False
            Else
                supportedFlag = node.CatalogueObject.UseCaseSupported(QuaneVelEnumDeviceUseCase.QuaneVelEnumDeviceUseCaseConnect)
            End If
        End If
        ' Items are found by their Tag, so this works whatever position SetDeviceMenu gave them.
        For Each menuitem In mnDevice.DropDownItems
            If menuitem.Tag = ID_CONNECT Then
                menuitem.Enabled = supportedFlag And (Not bflg)
                Exit For
            End If
        Next
        For Each menuitem In mnDevice.DropDownItems
            If menuitem.Tag = ID_DISCONNECT Then
                menuitem.Enabled = supportedFlag And bflg
                Exit For
            End If
        Next

        'Set overview icon and connection state 
        If bflg Then
            ' Image 0 of imgConnectState marks the connected state and image 1 the disconnected
            ' state. m_Connected keeps the same result.
            stiConnectState.Image = imgConnectState.Images(0)
        Else
            stiConnectState.Image = imgConnectState.Images(1)
        End If
        m_Connected = bflg

    End Sub

    ''' <summary>
    ''' The command must be an IQuaneVelMenuItem. Items whose Tag is a string must not be routed
    ''' here.
    ''' </summary>
    Private Sub HandleDevicePrintMenu(ByVal cmd As Object, ByVal node As IQuaneVelProjectNode)
        ' Print clicks arrive here with either a node entry or the Print item itself, when its Tag
        ' was replaced by the node's only print entry.
        Dim menuitem As IQuaneVelMenuItem = cmd
        DevicePrint(node, menuitem.UiTyp, menuitem.UiTypInfo)
    End Sub

    ''' <summary>
    ''' Same dispatch as HandleDeviceMenu for plant nodes: string Tags are the built-in plant ids,
    ''' IQuaneVelMenuItem Tags are node or add-in entries, and other types are ignored.
    ''' </summary>
    Private Sub HandlePlantMenu(ByVal cmd As Object, ByVal node As IQuaneVelPlantNode3)
        Dim menuitem As IQuaneVelMenuItem

        If TypeOf (cmd) Is String Then
            Select Case cmd
                Case ID_PLANTCONNECT
                    ConnectPlantDevices(node)
                Case ID_PLANTDISCONNECT
                    DisconnectPlantDevices(node)
                Case ID_PLANTADD
                    AddPlantNode(node)
                Case ID_PLANTDELETE
                    DeletePlantNode(node, True)
                Case ID_PLANTREADDEVICE
                    UploadPlantDevices(node)
                Case ID_PLANTWRITEDEVICE
                    DownloadPlantDevices(node)
                Case ID_PLANTICONDELETE
                    DeletePlantIcon(node, True)
                Case ID_PLANTICONADD
                    AddPlantIcon(node)
                Case ID_READ_DEVICE_STATES
                    DiagnosisScanPlantNode(node)
            End Select
        ElseIf TypeOf (cmd) Is IQuaneVelMenuItem Then
            ' The plant node is cast to IQuaneVelProjectNode; a plant node that does not implement
            ' it makes CType throw.
            menuitem = cmd
            ' The plant node must also implement IQuaneVelProjectNode for add-in actions.
            PWPO.DoProjectNodeAction(CType(node, IQuaneVelProjectNode), menuitem.UiTyp, menuitem.UiTypInfo)
        End If
    End Sub

#End Region

#Region " Moduleninterne Events zu Devicemenu "

    Private Sub mnDeviceWriteToFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Acts on the currently selected project node rather than m_CurDeviceMenuNode, and has no
        ' exception handling of its own.
        WriteDeviceToFile(PWBO.SelectedProjectNode)
    End Sub

    Private Sub mnDevicePrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim pwmenuitem As System.Windows.Forms.ToolStripMenuItem = eventSender
        ' Uses the node stored by the last SetDeviceMenu call, which is the node the clicked menu
        ' was built for.
        HandleDevicePrintMenu(pwmenuitem.Tag, m_CurDeviceMenuNode)
    End Sub

    Private Sub mnDeviceMain_DropDownOpening(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            ' The main Device menu is rebuilt every time it opens, for m_DeviceMenuNode. Passing
            ' True makes later clicks run DownloadDevice verbosely.
            SetDeviceMenu(mnDevice.DropDownItems, m_DeviceMenuNode, True)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub


    Private Sub mnDevice_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            Dim pwmenuitem As System.Windows.Forms.ToolStripMenuItem = CType(eventSender, System.Windows.Forms.ToolStripMenuItem)
            ' The Tag is either a built-in string id or an IQuaneVelMenuItem, and HandleDeviceMenu
            ' picks the action from its type. Exceptions from the action are shown to the user
            ' instead of propagating.
            HandleDeviceMenu(pwmenuitem.Tag, m_CurDeviceMenuNode, m_ClickFromDeviceMenu)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub mnDeviceEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            ' Edit targets the selected project node, not m_CurDeviceMenuNode, and never runs
            ' verbosely.
            HandleDeviceMenu(ID_EDITDEVICE, PWBO.SelectedProjectNode, False)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub


#End Region

End Class
