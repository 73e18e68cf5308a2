' Keeps frmMain's tabbed document area (tabgrpMain) and its docking manager (m_DockingManager) in
' step with the forms they host. GetNextLeaf walks the tab group's leaves; RemoveEmptyTabPages,
' UpdateTabManager, ShrinkTabPages and SetSelectedPageColor all use it. Tab-page insert, remove
' and clear events and changes to the tabs area re-run ShrinkTabPages, which retitles pages to fit
' their headers. AddContent, ActivateContent and RemoveContent compare the calling thread with
' m_Thread and marshal calls from other threads through stored delegates. Closing a tab or hiding
' a content first closes a hosted frmPWStdForm and is cancelled if the form stays open. Otherwise
' the page's control is cleared, or the content's control becomes a placeholder Label and the
' content stays in Contents.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Threading

Imports PWID
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Common
Imports Crownwood.DotNetMagic.Docking

Partial Friend Class frmMain

	''' <summary>
	''' Remove all empty tabpages from the tab groups
	''' </summary>
	Private Sub RemoveEmptyTabPages()
		Try
			TraceIn()
			Dim iTabPage As Integer
			Dim pwleaf As TabGroupLeaf = Nothing
			Dim pwtabpage As TabPage
			Dim pwtabctrl As TabControl = Nothing

			While GetNextLeaf(pwleaf)
				pwtabctrl = pwleaf.GroupControl

				' Walks the pages backwards so that removing one does not shift the index of pages
				' not yet visited.
				For iTabPage = pwtabctrl.TabPages.Count To 1 Step -1
					pwtabpage = pwtabctrl.TabPages(iTabPage - 1)
					' A page whose Control is Nothing has been closed by
					' tabgrpMain_PageCloseRequest and is dropped. Otherwise a page whose Tag
					' equals its control's Tag is selected, and the control's Tag is cleared.
					If pwtabpage.Control Is Nothing Then
						pwtabctrl.TabPages.Remove(pwtabpage)
					ElseIf (pwtabpage.Tag = pwtabctrl.Tag) Then
						pwtabctrl.Tag = Nothing
						pwtabpage.Selected = True
					End If
				Next iTabPage
			End While
			' False means any remaining page keeps the tab group visible.
			UpdateTabManager(False)
			TraceOut()
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

	Private Sub UpdateTabManager(ByVal IgnoreOneWindow As Boolean)
		Try
			TraceIn()
			Dim iCAllChildren As Integer
			Dim pwleaf As TabGroupLeaf = Nothing
			Dim pwtabctrl As TabControl = Nothing

			iCAllChildren = 0
			While GetNextLeaf(pwleaf)
				pwtabctrl = pwleaf.GroupControl
				iCAllChildren += pwtabctrl.TabPages.Count
			End While

			' The group is shown only when the page total across all leaves exceeds the threshold.
			' With IgnoreOneWindow True, a single remaining page gives 1 > 1, which is False, so
			' the group is hidden.
			tabgrpMain.Visible = (iCAllChildren > IIf(IgnoreOneWindow, 1, 0))
			TraceOut()
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

	''' <summary>
	''' Works as an iterator: start with leaf set to Nothing to get FirstLeaf, then pass the
	''' previous leaf back. It returns False when NextLeaf yields Nothing or the same leaf again,
	''' and False at once if there is no first leaf.
	''' </summary>
	Private Function GetNextLeaf(ByRef leaf As TabGroupLeaf) As Boolean
		Dim nextleaf As TabGroupLeaf = Nothing

		If (IsNothing(leaf)) Then
			leaf = tabgrpMain.FirstLeaf
		Else
			nextleaf = tabgrpMain.NextLeaf(leaf)
			If nextleaf Is leaf Then
				leaf = Nothing
			Else
				leaf = nextleaf
			End If
		End If

		Return Not IsNothing(leaf)
	End Function

	Private Sub tabgrpMain_PageCloseRequest(ByVal tg As Crownwood.DotNetMagic.Controls.TabbedGroups, ByVal e As Crownwood.DotNetMagic.Controls.TGCloseRequestEventArgs) Handles tabgrpMain.PageCloseRequest
		Try
			Dim oForm As frmPWStdForm
			oForm = TryCast(GetControlForTabPage(e.TabPage), frmPWStdForm)
			If Not oForm Is Nothing Then
				oForm.Close()
				' IsClosed still False means the form refused to close, so the page is kept and
				' the close request is cancelled.
				If Not oForm.IsClosed Then
					e.Cancel = True
					Return
				End If
			End If
		Catch
		End Try
		' Any exception above is swallowed and the page is still emptied here. RemoveEmptyTabPages
		' later removes pages whose Control is Nothing.
		e.TabPage.Control = Nothing

		' The page being closed is still in its collection at this point, so one page is
		' discounted when deciding visibility.
		UpdateTabManager(True)
	End Sub

	Private Sub tabgrpMain_PageLoading(ByVal tg As Crownwood.DotNetMagic.Controls.TabbedGroups, ByVal e As Crownwood.DotNetMagic.Controls.TGPageLoadingEventArgs) Handles tabgrpMain.PageLoading
		clsProfile.OnLoadTabPage(e.XmlIn, e.TabPage)
	End Sub

	Private Sub tabgrpMain_PageSaving(ByVal tg As Crownwood.DotNetMagic.Controls.TabbedGroups, ByVal e As Crownwood.DotNetMagic.Controls.TGPageSavingEventArgs) Handles tabgrpMain.PageSaving
		' Pages already emptied by a close request are not written to the saved layout.
		If Not e.TabPage.Control Is Nothing Then
			clsProfile.OnSaveTabPage(e.XmlOut, e.TabPage)
		End If
	End Sub

	Private Sub tabgrpMain_GlobalSaving(ByVal tg As Crownwood.DotNetMagic.Controls.TabbedGroups, ByVal xmlOut As System.Xml.XmlTextWriter) Handles tabgrpMain.GlobalSaving
		clsProfile.OnSaveTabbedCustomData(xmlOut)
	End Sub

	Private Sub tabgrpMain_GlobalLoading(ByVal tg As Crownwood.DotNetMagic.Controls.TabbedGroups, ByVal xmlIn As System.Xml.XmlTextReader) Handles tabgrpMain.GlobalLoading
		' A layout load always shows the group, whatever the page count.
		tabgrpMain.Visible = True
	End Sub

	Private Sub tabgrpMain_TabControlCreated(ByVal tg As Crownwood.DotNetMagic.Controls.TabbedGroups, ByVal tc As Crownwood.DotNetMagic.Controls.TabControl) Handles tabgrpMain.TabControlCreated
		' These handlers are attached to each tab control the group creates.
		' tabgrpMain_TabControlRemoved detaches the same set, so any change here must be mirrored
		' there.
		AddHandler tc.TabsAreaRectChanged, AddressOf TabControl_TabsAreaRectChanged
		AddHandler tc.PageGotFocus, AddressOf TabControl_PageGotFocus

		With tc.TabPages
			AddHandler .Inserted, AddressOf TabPages_Inserted
			AddHandler .Removing, AddressOf TabPages_Removing
			AddHandler .Removed, AddressOf TabPages_Removed
			AddHandler .Cleared, AddressOf TabPages_Cleared
		End With
		tc.TextTips = True
		tc.ShrinkPagesToFit = True
		' ShrinkPagesToFit True together with MaximumHeaderWidth -1 is the automatic-sizing state
		' that ShrinkTabPages switches in and out of.
		tc.MaximumHeaderWidth = -1

	End Sub

	Private Sub tabgrpMain_TabControlRemoved(ByVal tg As Crownwood.DotNetMagic.Controls.TabbedGroups, ByVal tc As Crownwood.DotNetMagic.Controls.TabControl) Handles tabgrpMain.TabControlRemoved
		RemoveHandler tc.TabsAreaRectChanged, AddressOf TabControl_TabsAreaRectChanged
		RemoveHandler tc.PageGotFocus, AddressOf TabControl_PageGotFocus

		With tc.TabPages
			RemoveHandler .Inserted, AddressOf TabPages_Inserted
			RemoveHandler .Removing, AddressOf TabPages_Removing
			RemoveHandler .Removed, AddressOf TabPages_Removed
			RemoveHandler .Cleared, AddressOf TabPages_Cleared
		End With
	End Sub

	Private Sub tabgrpMain_PageChanged(ByVal tg As Crownwood.DotNetMagic.Controls.TabbedGroups, ByVal tp As Crownwood.DotNetMagic.Controls.TabPage) Handles tabgrpMain.PageChanged
		' The extra parentheses pass tp as an expression, so a ByRef parameter could not replace
		' the handler's argument.
		TrackProjectNode((tp))
	End Sub

	Private Sub TabControl_PageGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
		If TypeOf sender Is TabControl Then
			Dim pwCtrl As Control
			pwCtrl = GetControlForTabPage(DirectCast(sender, TabControl).SelectedTab)
			' Focus is moved only if the hosted control does not already hold it, so a focused
			' child inside it keeps focus.
			If Not pwCtrl Is Nothing AndAlso Not pwCtrl.ContainsFocus Then
				pwCtrl.Focus()
			End If
		End If
	End Sub

	Private Sub TabControl_TabsAreaRectChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		ShrinkTabPages()
	End Sub

	Private Sub TabPages_Inserted(ByVal index As Integer, ByVal value As Object)
		ShrinkTabPages()
	End Sub

	Private Sub TabPages_Removing(ByVal index As Integer, ByVal value As Object)
		' Before the page at index is removed, its left neighbour is selected; for example,
		' removing index 3 selects index 2. Removing index 0 changes no selection, and errors are
		' ignored.
		If index > 0 Then
			Try
				Dim pwTabpage As TabPage = Nothing
				pwTabpage = value
				If Not pwTabpage Is Nothing Then
					Dim leaf As TabGroupLeaf = tabgrpMain.LeafForPage(value)
					If Not leaf Is Nothing Then
						leaf.TabControl.SelectedIndex = index - 1
					End If
				End If
			Catch
			End Try
		End If
	End Sub

	Private Sub TabPages_Removed(ByVal index As Integer, ByVal value As Object)
		ShrinkTabPages()
	End Sub

	Private Sub TabPages_Cleared()
		ShrinkTabPages()
	End Sub

	Public Sub ShrinkTabPages()
		Try
			TraceIn()
			Dim iWidth As Integer
			Dim pwtabpage As TabPage
			Dim pwleaf As TabGroupLeaf = Nothing
			Dim pwtabctrl As TabControl = Nothing

			While GetNextLeaf(pwleaf)
				pwtabctrl = pwleaf.GroupControl
				' The average header width is (TabsAreaRect.Width - CTABCONTROLWIDTHOFFSET) / page
				' count as a Double. With no pages it is Infinity or NaN, the comparison is False,
				' and the else branch runs.
				If ((pwtabctrl.TabsAreaRect.Width - CTABCONTROLWIDTHOFFSET) / pwtabctrl.TabPages.Count) < CSHRINKMAXWIDTH Then
					' turn off automatic sizing
					If pwtabctrl.ShrinkPagesToFit = True Then
						' Tabs would be narrower than CSHRINKMAXWIDTH, so headers are fixed at
						' that width and titles are cut to fit it.
						pwtabctrl.ShrinkPagesToFit = False
						pwtabctrl.MaximumHeaderWidth = CSHRINKMAXWIDTH
					End If
					iWidth = CSHRINKMAXWIDTH
				Else
					'turn on automatic sizing
					If pwtabctrl.ShrinkPagesToFit = False Then
						pwtabctrl.ShrinkPagesToFit = True
						pwtabctrl.MaximumHeaderWidth = -1
					End If
					' With zero pages iWidth keeps its earlier value, but no page titles are then
					' updated.
					If pwtabctrl.TabPages.Count > 0 Then
						iWidth = CInt((pwtabctrl.TabsAreaRect.Width - CTABCONTROLWIDTHOFFSET) / pwtabctrl.TabPages.Count)
					End If
				End If

				For Each pwtabpage In pwtabctrl.TabPages
					' Only pages hosting a frmPWStdForm are retitled. If GetCaptionParts returns
					' False, the form's whole Caption is used.
					If TypeOf GetControlForTabPage(pwtabpage) Is frmPWStdForm Then
						Dim pwForm As frmPWStdForm = CType(GetControlForTabPage(pwtabpage), frmPWStdForm)
						If Not pwForm.TabPage Is Nothing Then
							Dim sTag As String = ""
							Dim sCaption As String = ""

							If pwForm.GetCaptionParts(sTag, sCaption) Then
								' iSign is half the number of average-width characters that fit in
								' the header after CTABHEADERWIDTHOFFSET. For example, if iSign is
								' 5, sTag has 8 characters and 5 exceeds CCAPTIONPART1MINLENGTH,
								' the title is the first 5 tag characters, "... " and the caption.
								Dim iSign As Integer = CInt(((CDbl(iWidth) - CTABHEADERWIDTHOFFSET) / CAVERAGESYMBWIDTH) / 2)
								If iSign >= sTag.Length Then
									pwtabpage.Title = sTag & " " & sCaption
								ElseIf iSign > CCAPTIONPART1MINLENGTH Then
									pwtabpage.Title = sTag.Substring(0, iSign) & "... " & sCaption
								Else
									pwtabpage.Title = sTag.Substring(0, CCAPTIONPART1MINLENGTH) & "... " & sCaption
								End If
							Else
								pwtabpage.Title = pwForm.Caption
							End If
						End If
					End If
				Next pwtabpage
			End While

			TraceOut()
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

	Private Sub tabgrpMain_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabgrpMain.Enter
		SetSelectedPageColor(True)
	End Sub

	Private Sub tabgrpMain_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabgrpMain.Leave
		SetSelectedPageColor(False)
	End Sub

	Private Sub SetSelectedPageColor(ByVal bFocused As Boolean)
		Dim pwleaf As TabGroupLeaf = Nothing
		Dim groups As New Hashtable
		Dim pwtabCtrl As TabControl = Nothing
		Dim mainTabPage As TabPage
		' Selected tabs get Color.Empty while the group has focus and SystemColors.Window while it
		' does not.
		Dim mCol As Color = CType(IIf(bFocused, Color.Empty, System.Drawing.SystemColors.Window), Color)

		While GetNextLeaf(pwleaf)
			' Leaf Unique values already seen stop the walk. This catches a leaf repeating later
			' in the sequence, which GetNextLeaf's same-leaf check does not.
			If groups.ContainsKey(pwleaf.Unique) Then
				Exit While
			End If
			groups.Add(pwleaf.Unique, pwleaf)

			pwtabCtrl = pwleaf.GroupControl
			For Each mainTabPage In pwtabCtrl.TabPages
				mainTabPage.SelectTextBackColor = mCol
				mainTabPage.SelectBackColor = mCol
			Next
		End While
	End Sub

	Friend ReadOnly Property DockManager() As DockingManager
		Get
			Return m_DockingManager
		End Get
	End Property

	Friend Function AddContent(ByRef ctrl As Control, ByRef ctrlinfo As ControlInfo, ByVal UniqueName As String, ByVal title As String, ByVal formIcon As System.Drawing.Icon) As Content
		' m_Thread is compared with the calling thread. Calls from any other thread are run on it
		' with Invoke, which waits for the content to be added.
		If System.Object.ReferenceEquals(m_Thread, Thread.CurrentThread) Then
			' On the GUI thread ctrl is passed ByRef straight through, so a Nothing from the
			' caller comes back as the placeholder Label.
			Return IntAddContent(ctrl, ctrlinfo, UniqueName, title, formIcon)
		Else
			' Invoke blocks until IntAddContent has run on m_Thread and returns its Content.
			Return CType(Me.Invoke(m_AddContentDelegate, New Object() {ctrl, ctrlinfo, UniqueName, title, formIcon}), Content)
		End If
	End Function

	Private Function IntAddContent(ByRef ctrl As Control, ByRef ctrlinfo As ControlInfo, ByVal UniqueName As String, ByVal title As String, ByVal formIcon As System.Drawing.Icon) As Content
		Dim pwContent As Content = Nothing

		Try
			TraceIn()
			Dim oCnt As Content = Nothing
			Dim bAddedToZone As Boolean
			Dim bShowControl As Boolean

			' Records whether the caller supplied a control before a Nothing control is replaced
			' by a placeholder Label.
			bShowControl = (Not ctrl Is Nothing)
			If ctrl Is Nothing Then
				ctrl = New Label
			End If

			' first we must find out, if a content with this uniqe name already exists
			For Each cnt As Content In m_DockingManager.Contents
				' An empty UniqueName never matches, so each call with an empty name adds a new
				' content.
				If cnt.UniqueName = UniqueName And cnt.UniqueName <> "" Then
					oCnt = cnt
					Exit For
				End If
			Next cnt

			'create new Content only if a content with this unique name does not already exist
			If oCnt Is Nothing Then
				oCnt = m_DockingManager.Contents.Add(ctrl)

				oCnt.UniqueName = UniqueName
				oCnt.Title = title
				oCnt.FullTitle = title
				oCnt.Icon = formIcon

				' set Sizes for the content parts
				Dim pacSize As Size = New Size(IIf(ctrlinfo.Width <> 0, ctrlinfo.Width, 200), IIf(ctrlinfo.Height <> 0, ctrlinfo.Height, 200))
				' Zero sizes fall back to 200; for example, Width 0 and Height 350 give a size of
				' 200 by 350, used for docked, floating and auto-hide display.
				oCnt.DisplaySize = pacSize
				oCnt.FloatingSize = pacSize
				oCnt.AutoHideSize = pacSize

				' set location for floating part of the form
				oCnt.DisplayLocation = New Drawing.Point(IIf(ctrlinfo.Left <> 0, ctrlinfo.Left, 150), IIf(ctrlinfo.Top <> 0, ctrlinfo.Top, 150))

				' A zero Left or Top falls back to 150. Floating contents are pulled on screen,
				' except while a layout is loading.
				If ctrlinfo.DockState = State.Floating And Not LayoutIsLoading Then
					BringContentToVisibleArea(oCnt)
				End If

				'adds new content to docking manager
				'if empty controls it wont be listed
				If bShowControl Then
					bAddedToZone = False
					' A docked content that is not auto-hidden joins the first existing zone with
					' the same State and is appended after that zone's windows.
					If Not ctrlinfo.DockState = State.Floating And Not ctrlinfo.IsAutoHidden Then
						' search for windowcontent on that zone to add content
						For Each winCnt As Content In m_DockingManager.Contents
							If Not winCnt.ParentWindowContent Is Nothing AndAlso Not winCnt.ParentWindowContent.ParentZone Is Nothing _
							 AndAlso winCnt.ParentWindowContent.ParentZone.State = ctrlinfo.DockState Then
								m_DockingManager.AddContentToZone(oCnt, winCnt.ParentWindowContent.ParentZone, winCnt.ParentWindowContent.ParentZone.Windows.Count)
								bAddedToZone = True
								Exit For
							End If
						Next winCnt
					End If
					' With no matching zone, the manager places the content by state; auto-hide is
					' toggled on only after it has been added.
					If Not bAddedToZone Then
						m_DockingManager.AddContentWithState(oCnt, ctrlinfo.DockState)
						If ctrlinfo.IsAutoHidden Then
							m_DockingManager.ToggleContentAutoHide(oCnt)
						End If
					End If
				End If

			Else	' bShowControl
				' content already exists
				If bShowControl Then
					' show the existing content with new Control
					m_DockingManager.ShowContent(oCnt)
					' An existing content is shown again with the new control, title and icon, but
					' ctrlinfo sizes and location are not reapplied. Without a control, the
					' existing content is returned unchanged.
					If Not oCnt.IsDocked And Not oCnt.IsAutoHidden And Not LayoutIsLoading Then
						BringContentToVisibleArea(oCnt)
					End If

					oCnt.Control = ctrl
					oCnt.Title = title
					oCnt.FullTitle = title
					oCnt.Icon = formIcon

				End If
			End If

			pwContent = oCnt
			TraceOut()
		Catch ex As Exception
			ShowExeption(ex)
		End Try
		' Returns Nothing if an exception occurred before the content was assigned.
		Return pwContent
	End Function

	Friend Sub ActivateContent(ByVal cnt As Content)
		If System.Object.ReferenceEquals(m_Thread, Thread.CurrentThread) Then
			IntActivateContent(cnt)
		Else
			' Unlike AddContent, calls from other threads are queued with BeginInvoke and do not
			' wait.
			Me.BeginInvoke(m_ActivateContentDelegate, New Object() {cnt})
		End If
	End Sub

	Private Sub IntActivateContent(ByVal cnt As Content)
		Try
			TraceIn()
			DeactivateActiveWindow()
			cnt.BringToFront()
			m_DockingManager.BringAutoHideIntoView(cnt)

			' Focus goes to the content's control, or to its window when it has none. The window
			' is refreshed in either case.
			If Not cnt.Control Is Nothing Then
				cnt.Control.Focus()
			Else
				cnt.ParentWindowContent.Focus()
			End If
			cnt.ParentWindowContent.Refresh()

			TraceOut()
		Catch ex As System.Exception
			ShowExeption(ex)
		End Try
	End Sub

	Private Sub BringContentToVisibleArea(ByVal cnt As Content)
		Dim pwForm As Form
		Dim pwLoc As Drawing.Point

		Try
			TraceIn()
			pwLoc = New Drawing.Point(cnt.DisplayLocation.X, cnt.DisplayLocation.Y)

			' place content in visible area
			If pwLoc.X + 30 > Screen.PrimaryScreen.WorkingArea.Width Then
				pwLoc.X = Screen.PrimaryScreen.WorkingArea.Width - 30
			ElseIf pwLoc.X + cnt.FloatingSize.Width - 30 < 0 Then
				pwLoc.X = 30
			End If
			If pwLoc.Y + 30 > Screen.PrimaryScreen.WorkingArea.Height Then
				pwLoc.Y = Screen.PrimaryScreen.WorkingArea.Height - 30
			ElseIf pwLoc.Y < 0 Then
				pwLoc.Y = 30
			End If

			' Only a changed position is written. A content already in a window moves its hosting
			' form; otherwise only DisplayLocation is stored for later display.
			If cnt.DisplayLocation.X <> pwLoc.X Or cnt.DisplayLocation.Y <> pwLoc.Y Then
				' set new location
				If Not cnt.ParentWindowContent Is Nothing Then
					pwForm = cnt.ParentWindowContent.FindForm
					If Not pwForm Is Nothing Then
						pwForm.Location = New Drawing.Point(pwLoc.X, pwLoc.Y)
					End If
				Else
					cnt.DisplayLocation = New Drawing.Point(pwLoc.X, pwLoc.Y)
				End If
			End If
			TraceOut()
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

	Friend Sub RemoveContent(ByVal cnt As Content)
		If System.Object.ReferenceEquals(m_Thread, Thread.CurrentThread) Then
			IntRemoveContent(cnt)
		Else
			' Queued with BeginInvoke, so a caller on another thread does not wait for the
			' removal.
			Me.BeginInvoke(m_RemoveContentDelegate, New Object() {cnt})
		End If
	End Sub

	Private Sub IntRemoveContent(ByVal cnt As Content)
		Try
			TraceIn()
			m_DockingManager.HideContent(cnt)
			' The content stays in Contents with a placeholder Label, so IntAddContent can find it
			' again by UniqueName.
			cnt.Control = New Label
			TraceOut()
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

	Private Sub RemoveEmptyContents()
		Try
			TraceIn()
			Dim pwCnt As Content
			' Iterates backwards by index over Contents.
			For iContent As Integer = m_DockingManager.Contents.Count To 1 Step -1
				pwCnt = m_DockingManager.Contents(iContent - 1)
				' Contents without a control are hidden and given a Label; Label placeholders are
				' hidden again. Any other floating content is brought on screen.
				If pwCnt.Control Is Nothing Then
					m_DockingManager.HideContent(pwCnt)
					pwCnt.Control = New Label
				ElseIf TypeOf pwCnt.Control Is Label Then
					m_DockingManager.HideContent(pwCnt)
				ElseIf Not pwCnt.IsDocked And Not pwCnt.IsAutoHidden Then
					BringContentToVisibleArea(pwCnt)
				End If
			Next iContent
			TraceOut()
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

	Private Sub m_DockingManager_ContentHiding(ByVal c As Crownwood.DotNetMagic.Docking.Content, ByVal cea As System.ComponentModel.CancelEventArgs) Handles m_DockingManager.ContentHiding
		Try
			TraceIn()
			Try
				' As with a tab close, a hosted form that refuses to close cancels the hide, and
				' exceptions from closing are ignored.
				Dim pwForm As frmPWStdForm = TryCast(c.Control, frmPWStdForm)
				If Not pwForm Is Nothing Then
					pwForm.Close()
					If Not pwForm.IsClosed Then
						cea.Cancel = True
						Return
					End If
				End If
			Catch : End Try
			' The content is hidden here with a placeholder Label, and the pending hide request is
			' then cancelled.
			m_DockingManager.HideContent(c)
			c.Control = New Label
			cea.Cancel = True
			TraceOut()
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

	Private Sub m_DockingManager_ContextMenu(ByVal cc As Crownwood.DotNetMagic.Docking.ContentCollection, ByVal cms As System.Windows.Forms.ContextMenuStrip, ByVal cea As System.ComponentModel.CancelEventArgs) Handles m_DockingManager.ContextMenu
		' Cancelling suppresses the docking manager's context menu for every content.
		cea.Cancel = True
	End Sub

	Private Sub m_DockingManager_LoadCustomConfig(ByVal xmlIn As System.Xml.XmlTextReader) Handles m_DockingManager.LoadCustomConfig
		Try
			TraceIn()
			clsProfile.OnLoadDockingCustomData(xmlIn)
			TraceOut()
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

	Private Sub m_DockingManager_SaveCustomConfig(ByVal xmlOut As System.Xml.XmlTextWriter) Handles m_DockingManager.SaveCustomConfig
		Try
			TraceIn()
			clsProfile.OnSaveDockingCustomData(xmlOut)
			TraceOut()
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

	Private Sub m_DockingManager_ContentHidden(ByVal c As Crownwood.DotNetMagic.Docking.Content, ByVal cea As System.EventArgs) Handles m_DockingManager.ContentHidden
		Try
			TraceIn()
			' Once a content is hidden, focus returns to the main form if it can take focus and
			' does not already hold it.
			If Not Me.IsDisposed AndAlso Not Me.ContainsFocus AndAlso Me.CanFocus Then
				Me.Focus()
			End If
			TraceOut()
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

	Private Sub m_DockingManager_ContentAutoHideOpening(ByVal c As Crownwood.DotNetMagic.Docking.Content, ByVal cea As System.EventArgs) Handles m_DockingManager.ContentAutoHideOpening
		' Uses the same focus fallback as IntActivateContent: the control if present, else its
		' window.
		If Not c.Control Is Nothing Then
			c.Control.Focus()
		Else
			c.ParentWindowContent.Focus()
		End If
	End Sub

	Friend Sub MakeVisible()
		With Me
			' Minimizing first makes setting Normal a state change even when the window is already
			' Normal.
			If .WindowState <> FormWindowState.Minimized Then .WindowState = FormWindowState.Minimized
			.WindowState = FormWindowState.Normal
		End With
	End Sub

	Friend Function GuiThreadBeginInvoke(ByVal dlgt As System.Delegate, ByVal args() As Object) As IAsyncResult
		Dim pwAsyncResult As IAsyncResult = Nothing
		' Nothing for args selects the BeginInvoke overload without arguments; otherwise the array
		' supplies the delegate's parameters.
		If args Is Nothing Then
			pwAsyncResult = Me.BeginInvoke(dlgt)
		Else
			pwAsyncResult = Me.BeginInvoke(dlgt, args)
		End If

		Return pwAsyncResult
	End Function

	Friend Function GuiThreadInvoke(ByVal dlgt As System.Delegate, ByVal args() As Object) As Object
		Dim pwChangeHandle As Object = Nothing
		If args Is Nothing Then
			' Blocks until the delegate has run on the form's thread and returns the delegate's
			' result.
			pwChangeHandle = Me.Invoke(dlgt)
		Else
			pwChangeHandle = Me.Invoke(dlgt, args)
		End If

		Return pwChangeHandle
	End Function
End Class
