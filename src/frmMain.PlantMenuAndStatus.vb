' Extends the main form with the plant-node context menu, the MDI background painting and the
' status-bar behaviour. SetPlantNodeMenu rebuilds a plant node's menu from scratch each time,
' enabling entries by the child nodes' online states, the node's own data and user-role flags, and
' routes the clickable entries to mnPlant_Click by their Tag IDs. The MDI client background draws
' an image centred in the client area, with an optional two-line company caption below it. The
' status bar blinks an error icon on a timer, shows its tooltip and opens the error log, and a
' progress bar is placed over a status-strip area in form coordinates. A memory timer counts
' loaded plant parts and shows or removes a warning bar docked at the bottom; delegate types for
' add, activate and remove calls close the file.
Option Strict Off
Option Explicit On 

Imports Microsoft.VisualBasic.ControlChars
Imports PWID

Partial Friend Class frmMain

  ' QuaneVel Descriptor Implementation ---------------------------------------------------------
  Private Structure TOOLBAR_DESC

    Dim name As String
    Dim menu As ToolStripItem ' stripped to ToolStripItem
    Dim deftooltip As String
    Dim deftext As String

  End Structure
  Private Structure MENU_DESC

    Dim name As String
    Dim menu As ToolStripMenuItem
    Dim defvalue As String

  End Structure
  Private Structure TOOLSTRIP_DESC

    Dim name As String
    Dim strip As ToolStrip
    Dim deftext As String

  End Structure

  ' Memory Limit Message -----------------------------------------------------------------------


  ' Error Handling -----------------------------------------------------------------------------


  ' User Role ----------------------------------------------------------------------------------

  ' Menues -------------------------------------------------------------------------------------

#Region " PlantOverView Menu Initialization "
  ''' <summary>
  ''' Stores the node in m_CurPlantMenuNode and clears the collection, so every call rebuilds the
  ''' whole menu and adds fresh Click handlers to new items.
  ''' </summary>
  Private Sub SetPlantNodeMenu(ByVal menucol As ToolStripItemCollection, ByVal node As PWID.IQuaneVelPlantNode3)

    m_CurPlantMenuNode = node

    menucol.Clear()

    Dim new_menu As ToolStripMenuItem
    Dim new_sep As ToolStripSeparator

    Dim col As New PWUtil4.clsCollection
    ' Fills col with the project nodes under this plant node; childs is False when it has none,
    ' which disables the Connect, Disconnect, Read and Write entries.
    GetProjectNodes(col, node)
    Dim childs As Boolean = (col.Count > 0)

    Dim enabled As Boolean

    Dim i As Integer
    Dim n As IQuaneVelProjectNode

    ' Online Menu
    enabled = childs
    ' Connect is enabled as soon as any child is NotConnected or OffThisApp; for example, children
    ' Connected and OffThisApp still enable it.
    If enabled Then
      enabled = False
      For i = 1 To col.Count
        ' The collection is indexed from 1, as the loop bounds show.
        n = col.Item(i, Nothing)
        If n.OnlineState = QuaneVelEnumNodeOnlineState.NotConnected Or _
           n.OnlineState = QuaneVelEnumNodeOnlineState.OffThisApp Then
          enabled = True
          Exit For
        End If
      Next
    End If
    new_menu = New ToolStripMenuItem(m_MenuPlantConnectStr)
    With new_menu
      .Tag = ID_PLANTCONNECT
      .Enabled = enabled
    End With
    AddHandler new_menu.Click, AddressOf mnPlant_Click
    menucol.Add(new_menu)


    ' Offline Menu
    enabled = childs
    ' Disconnect looks for any Connected or ErrConnectimg child, so in a mixed state Connect and
    ' Disconnect can both be enabled.
    If enabled Then
      enabled = False
      For i = 1 To col.Count
        n = col.Item(i, Nothing)
        If n.OnlineState = QuaneVelEnumNodeOnlineState.Connected Or _
           n.OnlineState = QuaneVelEnumNodeOnlineState.ErrConnectimg Then
          enabled = True
          Exit For
        End If
      Next
    End If
    new_menu = New ToolStripMenuItem(m_MenuPlantDisconnectStr)
    With new_menu
      .Tag = ID_PLANTDISCONNECT
      .Enabled = enabled
    End With
    AddHandler new_menu.Click, AddressOf mnPlant_Click
    menucol.Add(new_menu)

    new_sep = New ToolStripSeparator
    With new_sep
      .Tag = ""
      .Enabled = True
    End With
    menucol.Add(new_sep)

    ' Read Device States Menu
    new_menu = New ToolStripMenuItem(m_MenuPlantReadDeviceStatesStr)
    With new_menu
      .Tag = ID_READ_DEVICE_STATES
      .Enabled = True
    End With
    AddHandler new_menu.Click, AddressOf mnPlant_Click
    menucol.Add(new_menu)

    ' Read Device Menu
    enabled = childs
    new_menu = New ToolStripMenuItem(m_MenuPlantReadDeviceStr)
    With new_menu
      .Tag = ID_PLANTREADDEVICE
      ' The role flags gate entries by index: 1 for read, 2 for write, and 3 for adding or
      ' deleting icons and plants.
      .Enabled = enabled And m_UserRoleFlag(1)
    End With
    AddHandler new_menu.Click, AddressOf mnPlant_Click
    menucol.Add(new_menu)

    ' Write Device Menu
    enabled = childs
    new_menu = New ToolStripMenuItem(m_MenuPlantWriteDeviceStr)
    With new_menu
      .Tag = ID_PLANTWRITEDEVICE
      .Enabled = enabled And m_UserRoleFlag(2)
    End With
    AddHandler new_menu.Click, AddressOf mnPlant_Click
    menucol.Add(new_menu)

    new_sep = New ToolStripSeparator
    With new_sep
      .Tag = ""
      .Enabled = True
    End With
    menucol.Add(new_sep)

    'Device Menu
    enabled = True
    new_menu = New ToolStripMenuItem(m_MenuDeviceStr)
    With new_menu
      .Tag = ID_PLANTDEVICE
      ' The Device entry gets no Click handler; it only carries a submenu, which SetDeviceMenu
      ' fills only when the node has a ProjectNode.
      .Enabled = enabled And (Not node.ProjectNode Is Nothing)
    End With
    menucol.Add(new_menu)
    If new_menu.Enabled Then
      SetDeviceMenu(new_menu.DropDownItems, node.ProjectNode, False)
    End If

    new_sep = New ToolStripSeparator
    With new_sep
      .Tag = ""
      .Enabled = True
    End With
    menucol.Add(new_sep)

    ' Add Icon Menu
    enabled = True
    new_menu = New ToolStripMenuItem(m_MenuPlantAddIconStr)
    With new_menu
      .Tag = ID_PLANTICONADD
      .Enabled = enabled And m_UserRoleFlag(3)
    End With
    AddHandler new_menu.Click, AddressOf mnPlant_Click
    menucol.Add(new_menu)

    ' Delete Icon Menu
    enabled = Not node.Icon Is Nothing
    new_menu = New ToolStripMenuItem(m_MenuPlantDeleteIconStr)
    With new_menu
      .Tag = ID_PLANTICONDELETE
      .Enabled = enabled And m_UserRoleFlag(3)
    End With
    AddHandler new_menu.Click, AddressOf mnPlant_Click
    menucol.Add(new_menu)

    ' ------------------------------------------------------------------------------
    new_sep = New ToolStripSeparator
    With new_sep
      .Tag = ""
      .Enabled = True
    End With
    menucol.Add(new_sep)

    ' Add Plant Menu
    enabled = True
    new_menu = New ToolStripMenuItem(m_MenuPlantAddStr)
    With new_menu
      .Tag = ID_PLANTADD
      .Enabled = enabled And m_UserRoleFlag(3)
    End With
    AddHandler new_menu.Click, AddressOf mnPlant_Click
    menucol.Add(new_menu)

    ' Delete Plant Menu
    enabled = True
    new_menu = New ToolStripMenuItem(m_MenuPlantDeleteStr)
    With new_menu
      .Tag = ID_PLANTDELETE
      .Enabled = enabled And m_UserRoleFlag(3)
    End With
    AddHandler new_menu.Click, AddressOf mnPlant_Click
    menucol.Add(new_menu)

  End Sub
#End Region

#Region " Controls "

  'MdiClient Implementation for background image view
  Private Sub m_MdiClient_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles m_MdiClient.Paint

    ' Declared outside the Try so that Finally can dispose them whatever happens while painting.
    Dim f As Font = Nothing
    Dim b As Brush = Nothing

    Dim pt As PointF

    Try

      With e.Graphics

        Dim spc As Integer = 0
        If Not CompanyStr = "" Then

          f = New Font("ARIAL", 17.0!, FontStyle.Regular)

          Dim sz As SizeF = .MeasureString(CompanyStr, f)

          ' Room for one caption line at 90% of the measured text height; Option Strict Off
          ' converts the Double to Integer, for example 26 becomes 23.4, stored as 23.
          spc = 0.9 * sz.Height

        End If

        ' Centres the image and lifts it by spc; for example, an 800x600 client, a 400x200 image
        ' and spc 23 give (200, 177).
        pt.X = (Me.m_MdiClient.Width - picBackground.Image.Width) / 2.0
        pt.Y = (Me.m_MdiClient.Height - picBackground.Image.Height) / 2.0 - spc

        e.Graphics.DrawImage(picBackground.Image, pt)

        If Not CompanyStr = "" Then

          Dim sf As New StringFormat
          Dim rc As New RectangleF
          b = New SolidBrush(Color.Black)

          sf.Alignment = StringAlignment.Near
          sf.LineAlignment = StringAlignment.Near

          ' The first caption line fills a band of height spc right under the image, and the
          ' company name goes one spc lower, both as wide as the image.
          rc = New RectangleF(pt.X, pt.Y + picBackground.Image.Height, picBackground.Image.Width, spc)
          .DrawString(CSUPPORTEDBY, f, b, rc, sf)

          rc.Y = rc.Y + spc
          .DrawString(CompanyStr, f, b, rc, sf)
          sf.Dispose()

        End If

      End With

    Catch ex As System.Exception

    Finally

      ' Any exception while painting is swallowed by the empty Catch, but the font and brush are
      ' still disposed here.
      If Not f Is Nothing Then f.Dispose() : f = Nothing
      If Not b Is Nothing Then b.Dispose() : b = Nothing

    End Try

  End Sub
  Private Sub m_MdiClient_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_MdiClient.Resize

    ' Forces a full repaint, because the centred position depends on the whole client size and a
    ' partial repaint would leave the old image behind.
    m_MdiClient.Refresh()

  End Sub

  Private Sub timError_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles timError.Tick

    Try

      ' Switches between the active-error image and the empty image on each tick, which makes the
      ' icon blink at the timer's interval.
      If m_CurrentErrorIcon = CSTATUSICON_ERROR_ACTIVE Then
        m_CurrentErrorIcon = CSTATUSICON_EMPTY
      Else
        m_CurrentErrorIcon = CSTATUSICON_ERROR_ACTIVE
      End If

      stiError.Image = imgStatusbar.Images(m_CurrentErrorIcon)

    Catch ex As Exception

    End Try

  End Sub

  Private Sub stiError_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles stiError.MouseHover

    Try : TraceIn()

      If m_ErrorTooltipStr <> "" Then
        ' Shown for 3000 ms at the item's left edge; the item's top is offset by the strip's top
        ' to give form coordinates.
        ToolTip.Show(m_ErrorTooltipStr, Me, stiError.Bounds.Left, Me.stripStatus.Top + stiError.Bounds.Top, 3000)
      End If

      TraceOut(Nothing)
    Catch ex As Exception

      ShowExeption(ex)

    End Try

  End Sub

  Private Sub stiError_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles stiError.MouseDown

    Try : TraceIn()

      If e.Button = MouseButtons.Right Then
        Dim cm As New ContextMenuStrip
        ' The single menu entry reuses the double-click handler, so right-click and double-click
        ' both open the error log window.
        cm.Items.Add(m_ErrorMonitorStr, Nothing, AddressOf stiError_DoubleClick)
        ShowContextMenu(cm)
      End If

      TraceOut(Nothing)
    Catch ex As Exception

      ShowExeption(ex)

    End Try

  End Sub

  Private Sub stiError_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles stiError.DoubleClick

    Try : TraceIn()

      ShowErrorLogWindow()

      TraceOut(Nothing)
    Catch ex As Exception

      ShowExeption(ex)

    End Try

  End Sub

  Private Sub CalculateProgressBarPosition()

    Try : TraceIn()

      ' Bounds are relative to the status strip; the loop below adds each parent's offset up to
      ' the form, so the overlaid progress bar lands on the area in form coordinates.
      Dim loc_x As Integer = stiProgressArea.Bounds.Left
      Dim loc_y As Integer = stiProgressArea.Bounds.Top
      Dim siz_w As Integer = stiProgressArea.Bounds.Right - stiProgressArea.Bounds.Left
      Dim siz_h As Integer = stiProgressArea.Bounds.Bottom - stiProgressArea.Bounds.Top

      Dim ctrl As Control = CType(stripStatus, Control)

      Do
        loc_x += ctrl.Left
        loc_y += ctrl.Top
        ctrl = ctrl.Parent
      Loop Until ctrl Is Me Or ctrl Is Nothing

      ' Location and size are assigned only when they changed, to avoid needless relayout on
      ' repeated calls.
      If prgProgress.Left <> loc_x Or prgProgress.Top <> loc_y Then
        prgProgress.Location = New Point(loc_x, loc_y)
      End If
      If prgProgress.Width <> siz_w Or prgProgress.Height <> siz_h Then
        prgProgress.Size = New Size(siz_w, siz_h)
      End If

      TraceOut(Nothing)
    Catch ex As Exception

      ShowExeption(ex)

    End Try

  End Sub

#End Region

#Region " Memory Message handling "

  Private Sub ShowMemoryMessage()

    ' After a forced close the bar is never shown again, because only RemoveMemoryMessage sets
    ' this flag.
    If m_MemoryMessageControlForceClosedFlag = True Then Exit Sub
    If m_MemoryMessageControl Is Nothing Then
      m_MemoryMessageControl = New ctrlMemoryWarning

      m_MemoryMessageControl.Dock = DockStyle.Bottom
      Me.Controls.Add(m_MemoryMessageControl)
      ' The control sent to back docks first, so sending the status strip back after it keeps the
      ' strip at the very bottom with the warning bar above it.
      m_MemoryMessageControl.SendToBack()

      If Me.stripStatus.Visible Then Me.stripStatus.SendToBack()

      m_DockingManager.RemoveShowingAutoHideWindows()

    End If

  End Sub

  ''' <summary>
  ''' force True also stops the memory timer and blocks ShowMemoryMessage; with False the next tick
  ''' may show the bar again. Nothing is done if no bar exists.
  ''' </summary>
  Friend Sub RemoveMemoryMessage(ByVal force As Boolean)

    If m_MemoryMessageControl Is Nothing = False Then
      m_MemoryMessageControlForceClosedFlag = force
      If m_MemoryMessageControlForceClosedFlag = True Then
        Me.timMemory.Enabled = False
      End If
      Me.Controls.Remove(m_MemoryMessageControl)
      m_MemoryMessageControl.Dispose()
      m_MemoryMessageControl = Nothing
    End If

  End Sub

  ''' <summary>
  ''' Counts loaded plant-part nodes on each tick and compares the count with
  ''' m_MemoryMessageNodeCount; with a threshold of 5, five loaded parts show the bar and four
  ''' remove it. Nothing happens while PWBO is Nothing.
  ''' </summary>
  Private Sub timMemory_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timMemory.Tick

    Try

      Dim count As Integer = 0
      If Not (PWBO Is Nothing) Then
        Dim pNodeCol As IQuaneVelProjectNodeCollection = Nothing
        Dim pProject As IQuaneVelProject = Nothing
        pProject = PWBO.Project()
        If Not (pProject Is Nothing) Then
          pNodeCol = pProject.Collection
          If Not (pNodeCol Is Nothing) Then
            Dim i As Integer = 1
            For i = 1 To pNodeCol.Count
              Dim pNode As IQuaneVelProjectNode = pNodeCol.Item(i)
              If (pNode.Typ = PWID.QuaneVelEnumProjectNodeTyp.QuaneVelEnumProjectNodeTypPlantPart) Then
                If pNode.Loaded Then
                  count = count + 1
                End If
              End If
            Next
          End If
        End If
        If (count >= m_MemoryMessageNodeCount) Then
          ShowMemoryMessage()
        Else
          RemoveMemoryMessage(False)
        End If
      End If

    Catch ex As System.Exception

      ' Errors are logged through ShowData, not shown as a dialog, so a failing timer does not pop
      ' up a message on every tick.
      ShowData(PROT_ERROR, "timMemory_Tick Exception: " & ex.Message)

    End Try

  End Sub
#End Region

 
#Region "Threadsave Functions"

  ''' <summary>
  ''' The ByRef size lets the callee change the caller's default size.
  ''' </summary>
  Public Delegate Function AddMDIChildDelegate(ByVal frm As frmPWStdForm, ByVal UniqueName As String, ByVal title As String, ByVal formIcon As System.Drawing.Icon, ByRef szDefaultSize As System.Drawing.Size) As frmMDIChild

  Public Delegate Sub ActivateMDIChildDelegate(ByVal frm As frmMDIChild)

  Public Delegate Sub RemoveMDIChildDelegate(ByVal MDIChild As frmMDIChild)

  Public Delegate Function AddTabPageDelegate(ByVal frm As frmPWStdForm, ByVal UniqueName As String, ByVal title As String, ByVal formIcon As System.Drawing.Icon, ByRef szDefaultSize As System.Drawing.Size) As Crownwood.DotNetMagic.Controls.TabPage

  Public Delegate Sub ActivateTabPageDelegate(ByVal tbPage As Crownwood.DotNetMagic.Controls.TabPage)

  Public Delegate Sub RemoveTabPageDelegate(ByVal tbPage As Crownwood.DotNetMagic.Controls.TabPage)

  ''' <summary>
  ''' ctrl and ctrlinfo are passed ByRef, so the callee may replace the caller's references.
  ''' </summary>
  Public Delegate Function AddContentDelegate(ByRef ctrl As Control, ByRef ctrlinfo As ControlInfo, ByVal UniqueName As String, ByVal title As String, ByVal formIcon As System.Drawing.Icon) As Crownwood.DotNetMagic.Docking.Content

  Public Delegate Sub ActivateContentDelegate(ByVal cnt As Crownwood.DotNetMagic.Docking.Content)

  Public Delegate Sub RemoveContentDelegate(ByVal cnt As Crownwood.DotNetMagic.Docking.Content)

#End Region

#Region "Progress Info Area"

  ''' <summary>
  ''' Progress entries are identified by a string id, which is passed again, with the control, when
  ''' the entry is removed.
  ''' </summary>
  Private Delegate Function CreateProgressDelegate(ByVal id As String, ByVal title As String) As ctrlProgress

  Private Delegate Sub UpdateProgressDelegate()

  Private Delegate Sub RemoveProgressDelegate(ByVal id As String, ByVal progress As ctrlProgress)

#End Region

End Class
