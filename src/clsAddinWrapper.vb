' Wraps one loaded add-in and owns the menu items and toolbar buttons built from its menu
' definitions. UpdateMenu and UpdateToolBar first call RemoveMenus or RemoveToolItems to take out
' the items recorded for a menu type. They then ask the add-in for fresh definitions, build the
' items, tag each one with its definition and record the top-level ones in m_MenuHTable. Clicks on
' those items arrive at Menu_Click, which opens a window or lets the add-in start the action.
' UnloadAddin unloads the add-in, removes its items, closes its windows and drops it from
' ADDINCol.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports PWID
Imports PWUtil4

Public Class clsAddinWrapper
    Inherits clsPWBase

    Private m_Addin As IQuaneVelAddinKernel
    ''' <summary>
    ''' Maps a menu type to the Collection of items this wrapper placed for it. Only top-level menu
    ''' entries and toolbar items are recorded, because submenu items leave together with their
    ''' parent. The entry for a type must be removed before that type is added again, since
    ''' Hashtable.Add throws on a duplicate key.
    ''' </summary>
    Private m_MenuHTable As Hashtable

    Private m_AddinDesc As clsAddinDesc = Nothing

    ''' <summary>
    ''' Returns the main-menu entry for typ even when no items were recorded, so UpdateMenu can
    ''' refill it. It returns Nothing only when the main form has no such menu, and in that case the
    ''' recorded items stay in the table.
    ''' </summary>
    Private Function RemoveMenus(ByVal typ As QuaneVelEnumMenuTyp) As ToolStripMenuItem

        Dim menu As ToolStripMenuItem
        menu = MainForm.MainMenu(typ)
        If menu Is Nothing Then Return Nothing

        Dim col As Collection
        If m_MenuHTable.ContainsKey(typ) Then
            col = m_MenuHTable.Item(typ)
            m_MenuHTable.Remove(typ)

            Dim i As Long
            For i = 1 To col.Count
                Dim mItem As ToolStripItem = col.Item(i)
                menu.DropDownItems.Remove(mItem)
            Next
        End If

        Return menu
    End Function

    ''' <summary>
    ''' Works like RemoveMenus, but for toolbars. The add-in's own toolbar is looked up by the
    ''' add-in id, so this must run while m_Addin is still set.
    ''' </summary>
    Private Function RemoveToolItems(ByVal typ As QuaneVelEnumMenuTyp) As ToolStrip

        Dim toolBar As ToolStrip = Nothing
        If typ = QuaneVelEnumMenuTyp.QuaneVelAddin Then
            toolBar = MainForm.GetToolBar(m_Addin.id, typ, "")
        Else
            toolBar = MainForm.GetToolBar(typ)
        End If

        If toolBar Is Nothing Then Return Nothing

        Dim col As Collection
        If m_MenuHTable.ContainsKey(typ) Then
            col = m_MenuHTable.Item(typ)
            m_MenuHTable.Remove(typ)

            Dim i As Long
            For i = 1 To col.Count
                Dim mItem As ToolStripItem = col.Item(i)
                toolBar.Items.Remove(mItem)
            Next
        End If

        Return toolBar
    End Function

    ''' <summary>
    ''' This is the shared click handler for menu items and toolbar buttons. Each sender's Tag holds
    ''' its IQuaneVelMenuItem. Errors are shown rather than rethrown because this runs as a UI
    ''' event.
    ''' </summary>
    Public Sub Menu_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            TraceIn()
            Dim menuItem As IQuaneVelMenuItem

            If TypeOf eventSender Is ToolStripMenuItem Then
                menuItem = CType(CType(eventSender, ToolStripMenuItem).Tag, IQuaneVelMenuItem)
            Else
                menuItem = CType(CType(eventSender, ToolStripItem).Tag, IQuaneVelMenuItem)
            End If

            'Prüfen, ob für diesen Menüpunkt eine Browser-URL hinterlegt ist
            Dim windisp As QuaneVelEnumWindowDisplayTyp
            ' A non-empty result means a window is registered for this item's UiTyp and UiTypInfo,
            ' and the display type reported through windisp decides between modal and non-modal
            ' display. Without a registered window, the add-in itself starts the action.
            If GetUserInterfaceProgId(m_Addin, menuItem.UiTyp, menuItem.UiTypInfo, windisp, False) <> "" Then
                Select Case windisp
                    Case QuaneVelEnumWindowDisplayTyp.QuaneVelWindowDisplayAttachDialog, QuaneVelEnumWindowDisplayTyp.QuaneVelWindowDisplayAttachFormModal
                        PWPOUiKernel.ShowModalWindow(m_Addin, menuItem.UiTyp, menuItem.UiTypInfo)
                    Case Else
                        PWPOUiKernel.ShowWindow(m_Addin, menuItem.UiTyp, menuItem.UiTypInfo)
                End Select

            Else
                m_Addin.StartApplication(menuItem.UiTyp, menuItem.UiTypInfo)
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the add-in agreed to unload and every one of its windows closed. With
    ''' forceunload, the windows are closed and the wrapper is removed from ADDINCol even if the
    ''' add-in refused. The result still stays False in that case, and the menus and m_Addin are
    ''' left in place.
    ''' </summary>
    Friend Function UnloadAddin(Optional ByVal forceunload As Boolean = False) As Boolean
        Dim ret As Boolean = False
        Dim col As clsCollection

        Dim i As Integer

        Select Case m_Addin.Typ
            Case QuaneVelEnumAddinTyp.QuaneVelEngineerApplication
                ' Walks backwards so the indexes still to visit stay valid if closing a window
                ' takes it out of PWPOWindowCol. If the about window refuses to close, nothing
                ' else is unloaded.
                For i = PWPOWindowCol.Count To 1 Step -1
                    If PWPOWindowCol.Item(i).UiTypInfo = EPAConfig.AboutID Then
                        If Not PWPOWindowCol.Item(i).Unload Then Return False
                    End If
                Next i

            Case QuaneVelEnumAddinTyp.QuaneVelCommunicationApplication
                For i = PWPOWindowCol.Count To 1 Step -1
                    If PWPOWindowCol.Item(i).UiTypInfo = DTMConfig.AboutID Then
                        If Not PWPOWindowCol.Item(i).Unload Then Return False
                    End If
                Next i
        End Select

        ' The ids of this add-in's windows and its guid are taken before Unload. This is needed
        ' because m_Addin is set to Nothing on success, and the windows are found again later by
        ' id.
        col = New clsCollection
        For i = 1 To PWPOWindowCol.Count
            Dim window As IQuaneVelWindow = PWPOWindowCol.Item(i)
            If window.Source Is m_Addin Then col.Add(window.id)
        Next i

        Dim guid As String = m_Addin.id

        If m_Addin.Unload Then

            RemoveMenus(QuaneVelEnumMenuTyp.QuaneVelServicesForProject)
            RemoveMenus(QuaneVelEnumMenuTyp.QuaneVelTools)
            RemoveMenus(QuaneVelEnumMenuTyp.QuaneVelTreeProject)
            RemoveMenus(QuaneVelEnumMenuTyp.QuaneVelTreeCatalog)
            RemoveMenus(QuaneVelEnumMenuTyp.QuaneVelTreeDatamgr)

            MainForm.ResetDeviceMenu()

            ' These calls run before m_Addin is cleared, because RemoveToolItems and RemoveToolBar
            ' need the add-in id to find its own toolbar.
            RemoveToolItems(QuaneVelEnumMenuTyp.PACTreeToolsProject)
            RemoveToolItems(QuaneVelEnumMenuTyp.PACTreeToolsCatalog)
            RemoveToolItems(QuaneVelEnumMenuTyp.QuaneVelToolButtons)
            RemoveToolItems(QuaneVelEnumMenuTyp.QuaneVelAddin)
            MainForm.RemoveToolBar(m_Addin.id, QuaneVelEnumMenuTyp.QuaneVelAddin, "")

            m_Addin = Nothing
            ret = True
        Else
            If Not forceunload Then
                ShowMessage(MSG_UNLOAD_ADDIN_NOT_POSSIBLE, QuaneVelEnumMessageTypes.MsgTypeErrorOrWarning Or QuaneVelEnumMessageTypes.OK, 0, "")
            End If
        End If

        If ret Or forceunload Then
            For i = 1 To col.Count
                'Return is False if the window could not be closed
                Dim win As IQuaneVelWindow = PWPOWindowCol.Item(col.Item(i))
                ' A window that the id lookup no longer finds is skipped. The first window that
                ' refuses to close returns False and leaves the wrapper in ADDINCol.
                If win IsNot Nothing Then
                    If Not win.Unload Then Return False
                End If
            Next i
            col = Nothing
            ADDINCol.Remove(guid)
        End If

        Return ret
    End Function

    Friend ReadOnly Property Addin() As IQuaneVelAddinKernel
        Get
            Return m_Addin
        End Get
    End Property

    Friend ReadOnly Property AddinDesc() As clsAddinDesc
        Get
            Return m_AddinDesc
        End Get
    End Property


    ''' <summary>
    ''' Toolbar types are handed to UpdateToolBar. For menu types, the old items come out first and
    ''' are rebuilt from the add-in's current definitions for node. If the add-in returns no items,
    ''' the menu is simply left without this add-in's entries.
    ''' </summary>
    Friend Sub UpdateMenu(ByVal typ As QuaneVelEnumMenuTyp, _
                          ByVal node As IQuaneVelProjectNode)

        If m_Addin Is Nothing Then Return

        If typ = QuaneVelEnumMenuTyp.PACTreeToolsCatalog Or _
           typ = QuaneVelEnumMenuTyp.PACTreeToolsProject Or _
           typ = QuaneVelEnumMenuTyp.QuaneVelToolButtons Or _
           typ = QuaneVelEnumMenuTyp.QuaneVelAddin Then

            UpdateToolBar(typ, node)
            Return
        End If

        Dim menu As ToolStripMenuItem
        menu = RemoveMenus(typ)
        If menu Is Nothing Then Return

        Dim i As Integer
        Dim pTyp As IQuaneVelMenu = m_Addin.GetMenu(typ, node)
        If pTyp IsNot Nothing Then
            If pTyp.Count > 0 Then

                '---- first add new items in the menu object collection
                Dim colMenu As Collection = New Collection
                ' All items are created before any is placed, so the second loop can find a
                ' parent's item by the parent's position in pTyp. Separator captions become
                ' separators without a click handler.
                For i = 1 To pTyp.Count
                    Dim pItem As IQuaneVelMenuItem = pTyp.Item(i)
                    Dim newMenu As ToolStripItem

                    If pItem.Caption = CSEPARATOR_CAPTION Then
                        newMenu = New ToolStripSeparator
                    Else
                        newMenu = New ToolStripMenuItem(pItem.Caption)
                        CType(newMenu, ToolStripMenuItem).Checked = pItem.Checked
                        AddHandler newMenu.Click, AddressOf Menu_Click
                    End If

                    With newMenu
                        .Enabled = pItem.Enabled
                        If Not IsNothing(pItem.Icon) Then
                            .Image = MainForm.FormatImage(pItem.Icon.ToBitmap)
                        End If
                        .Tag = pItem
                    End With
                    colMenu.Add(newMenu)
                Next
                Dim tmp As ToolStripItem

                '---- build menus in the existing menu structure
                Dim menuStruc As Collection = New Collection
                For i = 1 To pTyp.Count

                    Dim pItem As IQuaneVelMenuItem = pTyp.Item(i)
                    tmp = CType(colMenu.Item(i), ToolStripItem)

                    Dim actMenu As ToolStripMenuItem
                    actMenu = menu

                    ' The parent is matched by reference among the definitions, and an item whose
                    ' parent is not in the list lands directly in the top menu. For example, if
                    ' item 3's Parent is item 1, item 3 goes into item 1's dropdown.
                    If Not pItem.Parent Is Nothing Then
                        Dim k As Integer
                        For k = 1 To pTyp.Count
                            If pItem.Parent Is pTyp.Item(k) Then
                                actMenu = CType(colMenu.Item(k), ToolStripMenuItem)
                                Exit For
                            End If
                        Next
                    End If

                    actMenu.DropDownItems.Add(tmp)
                    ' An item that receives children opens a submenu, so its click handler is
                    ' detached and it no longer reports clicks.
                    RemoveHandler actMenu.Click, AddressOf Menu_Click
                    If actMenu Is menu Then menuStruc.Add(tmp)
                Next
                If menuStruc.Count > 0 Then m_MenuHTable.Add(typ, menuStruc)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the buttons for typ. If the add-in's own toolbar does not exist yet, AddSafeToolBar
    ''' creates it, but only when there are buttons to show. Shared toolbars get one separator in
    ''' front of this add-in's first button, and that separator is recorded so it leaves together
    ''' with the buttons.
    ''' </summary>
    Friend Sub UpdateToolBar(ByVal typ As QuaneVelEnumMenuTyp, _
                            ByVal node As IQuaneVelProjectNode)

        If m_Addin Is Nothing Then Return

        Dim toolBar As ToolStrip
        toolBar = RemoveToolItems(typ)
        If toolBar Is Nothing And typ <> QuaneVelEnumMenuTyp.QuaneVelAddin Then Return

        Dim i As Long
        Dim pTyp As IQuaneVelMenu

        Dim menuStruc As Collection = Nothing
        Dim insertseparator As Boolean = (typ <> QuaneVelEnumMenuTyp.QuaneVelAddin)

        pTyp = m_Addin.GetMenu(typ, node)

        If Not pTyp Is Nothing Then
            If pTyp.Count > 0 Then

                If toolBar Is Nothing And typ = QuaneVelEnumMenuTyp.QuaneVelAddin Then
                    toolBar = MainForm.AddSafeToolBar(m_Addin.id, typ, "")
                    If toolBar Is Nothing Then Return
                End If

                '---- build menus in the existing menu structure
                menuStruc = New Collection
                For i = 1 To pTyp.Count

                    If insertseparator Then
                        Dim newsep As ToolStripSeparator = New ToolStripSeparator
                        toolBar.Items.Add(newsep)
                        menuStruc.Add(newsep)
                        insertseparator = False
                    End If

                    Dim pItem As IQuaneVelMenuItem = pTyp.Item(i)

                    Dim newButton As ToolStripButton = New ToolStripButton
                    AddHandler newButton.Click, AddressOf Menu_Click
                    With newButton
                        .ToolTipText = pItem.Caption
                        .Enabled = pItem.Enabled
                        .Checked = pItem.Checked
                        If Not IsNothing(pItem.Icon) Then
                            .Image = MainForm.FormatImage(pItem.Icon.ToBitmap)
                        End If
                        .Tag = pItem
                    End With

                    toolBar.Items.Add(newButton)
                    menuStruc.Add(newButton)
                Next
            End If
            ' When the add-in returns no items, menuStruc stays Nothing and no entry is recorded
            ' for typ.
            If menuStruc IsNot Nothing Then m_MenuHTable.Add(typ, menuStruc)
        End If

    End Sub

    Public Sub New(ByVal addin As IQuaneVelAddinKernel, _
                   ByVal addindesc As clsAddinDesc)

        m_Addin = addin
        m_AddinDesc = addindesc

        m_MenuHTable = New Hashtable
    End Sub

    ''' <summary>
    ''' On the disposing path, a failure while clearing the table keeps the references and returns
    ''' False. Otherwise the fields are released and True is returned.
    ''' </summary>
    Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean
        Dim ret As Boolean = False
        If disposing Then
            Try
                m_MenuHTable.Clear()

                ret = True
            Catch ex As Exception
                ShowExeption(ex)
            End Try
        Else
            ret = True
        End If
        If ret Then
            m_Addin = Nothing
            m_AddinDesc = Nothing
            m_MenuHTable = Nothing
        End If

        Return ret
    End Function

End Class

''' <summary>
''' The typinfo of the about window of an engineering application and of a communication
''' application; it is closed before such an add-in unloads.
''' </summary>
Friend Module EPAConfig
    Public Const AboutID As String = "About"
End Module

Friend Module DTMConfig
    Public Const AboutID As String = "About"
End Module
