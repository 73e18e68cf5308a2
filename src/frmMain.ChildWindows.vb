' Hosts the main form's child windows and its main-window chrome: it opens UI windows and
' announces them to registered sinks, runs the status-bar progress display, shows the project file
' name, saves and restores ToolStrip layouts, and shuts the application down in order. The window
' path runs from IntShowMdiWindow through WindowCol into the window-collection sinks and then the
' UI sinks. The hosting members embed a form either in a classic MDI child or in a tab page of
' tabgrpMain. Their public wrappers compare the caller's thread with m_Thread and marshal onto the
' form's thread through the stored delegates otherwise. Progress entries share m_ProgressCol,
' layout code shares the four ToolStripPanels, and HandleCloseApp uses m_CloseHandled so that it
' runs only once.
Imports System.Threading

Imports PWID
Imports C1.Win.C1FlexGrid
Imports PWUtil4
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Forms
Imports Crownwood.DotNetMagic.Docking
Imports Crownwood.DotNetMagic.Common

#Region " MainForm "

Partial Friend Class frmMain

#Region " Private methods implementing the interface "

  'Opens a new window
  Private Function IntShowMdiWindow(ByVal src As IQuaneVelDescriptor, ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String, ByVal id As String, ByRef canceled As Boolean) As String
    ' Stays "" unless a window was created and registered, so callers receive either the new
    ' window's id or "".
    Dim retval As String = ""
    Dim frm As frmUiWindow
    Dim wnd As IPWPOWindow
    Dim retcode As Boolean
    Dim tmpwnd As IQuaneVelWindow
    Dim uievents As IQuaneVelUIKernelEvents
    Dim windowcolevents As IQuaneVelWindowCollectionEvents
    Dim enumerator As IEnumerator

    Try
      TraceIn()

      tmpwnd = Nothing

      ' PWWindow types go through ShowPWWindow; every other type gets a new frmUiWindow.
      Select Case typ
        Case QuaneVelEnumUserinterfaceType.PWWindow
          tmpwnd = ShowPWWindow(src, typinfo, id)

        Case Else
          ' With DefaultViewFlag set, project nodes and add-in kernels get no default view:
          ' canceled is set and "" is returned before any form exists.
          If DefaultViewFlag And (TypeOf src Is IQuaneVelProjectNode Or TypeOf src Is IQuaneVelAddinKernel) Then
            canceled = True
            Return retval
          End If
          ' The form gets Source, TypInfo and UiTyp through its IPWPOWindow interface before
          ' ShowWindow runs; canceled is passed on to ShowWindow.
          frm = New frmUiWindow(id, True)
          tmpwnd = frm
          wnd = frm
          With wnd
            .Source = src
            .TypInfo = typinfo
            .UiTyp = typ
          End With
          retcode = frm.ShowWindow(src, typ, typinfo, canceled)
          ' A False from ShowWindow drops the form, so nothing is registered, shown or announced.
          If Not retcode Then
            tmpwnd = Nothing
            wnd = Nothing
          End If
      End Select

      If Not tmpwnd Is Nothing Then
        ' The key and the notifications use the window's own id, not the id argument.
        id = tmpwnd.id
        ' Registered before Show and before any sink is told, so a sink that looks the id up finds
        ' the window.
        PWPO.WindowCol.Add(tmpwnd, id)
        tmpwnd.Show()
        'First inform those that are interested about a new window
        enumerator = PWPO.WindowCallbackCol.GetEnumerator
        ' Window-collection sinks get OnAdd before any UI sink gets OnShowWindow.
        While enumerator.MoveNext
          windowcolevents = CType(enumerator.Current, IQuaneVelWindowCollectionEvents)
          windowcolevents.OnAdd(id)
        End While

        enumerator = PWPO.UiCallbackCol.GetEnumerator
        While enumerator.MoveNext
          uievents = CType(enumerator.Current, IQuaneVelUIKernelEvents)
          uievents.OnShowWindow(id, tmpwnd)
        End While

        ' Sinks that also implement IQuaneVelUIKernelEvents5 get both OnShowWindow overloads, the
        ' three-argument one after every sink has had the two-argument one.
        enumerator = PWPO.UiCallbackCol.GetEnumerator
        While enumerator.MoveNext
          uievents = CType(enumerator.Current, IQuaneVelUIKernelEvents)
          If TypeOf uievents Is IQuaneVelUIKernelEvents5 Then
            DirectCast(uievents, IQuaneVelUIKernelEvents5).OnShowWindow(id, tmpwnd, False)
          End If
        End While

        retval = id
      End If

      TraceOut()

    Catch exc As Exception
      ShowExeption(exc)
    End Try

    Return retval

  End Function

  ''' <summary>
  ''' Always returns ""; the only effect is hiding auto-hide windows, and both activation methods
  ''' call it before bringing a window forward.
  ''' </summary>
  Private Function DeactivateActiveWindow() As String
    Dim retval As String = ""

    Try
      TraceIn()

      'make all auto-hide windows in docking manager invisible if the mouse isn't placed over them
      m_DockingManager.RemoveShowingAutoHideWindows()
      TraceOut()

    Catch exc As Exception
      ShowExeption(exc)
    End Try

    Return retval

  End Function

  ''' <summary>
  ''' Creates and docks the control only; adding its entry to m_ProgressCol and removing it through
  ''' IntRemoveProgress are left to the caller.
  ''' </summary>
  Private Function IntCreateProgress(ByVal id As String, ByVal title As String) As ctrlProgress

    Dim ctrl As ctrlProgress = Nothing

    ctrl = New ctrlProgress(id)
    ctrl.Dock = DockStyle.Bottom
    ctrl.Caption = title
    Controls.Add(ctrl)
    ' Docking is laid out from the back of the z-order, so the status strip, sent back after the
    ' progress control, stays at the bottom edge with the progress control just above it.
    ctrl.SendToBack()
    If stripStatus.Visible Then
      stripStatus.SendToBack()
    End If

    'make all auto-hide windows in docking manager invisible if the mouse isn't placed over them
    m_DockingManager.RemoveShowingAutoHideWindows()

    Return ctrl

  End Function

  ''' <summary>
  ''' Drops the id's entry, then either hides the status-bar bar when no entry is left or recomputes
  ''' the average of the rest; ctrl may be Nothing, in which case no control is detached.
  ''' </summary>
  Private Sub IntRemoveProgress(ByVal id As String, ByVal ctrl As ctrlProgress)
    m_ProgressCol.Remove(id)
    If m_ProgressCol.Count = 0 Then
      stiProgressArea.Visible = False
      prgProgress.Visible = False
    Else
      IntUpdateProgress()
    End If
    If Not (ctrl Is Nothing) Then
      Controls.Remove(ctrl)
      ctrl.Dispose()
    End If
  End Sub

  ''' <summary>
  ''' Shows the average of all entries on the status-bar bar: entries 40 and 80 give percent 120,
  ''' divided by 2, so the bar shows 60.
  ''' </summary>
  Private Sub IntUpdateProgress()

    Dim percent As Single = 0
    Dim i As Integer

    ' m_ProgressCol is indexed from 1; Item(i, 0) is the value summed for each entry.
    For i = 1 To m_ProgressCol.Count
      percent = percent + CSng(m_ProgressCol.Item(i, 0))
    Next i

    ' The bar is only touched while the status strip is visible.
    If stripStatus.Visible Then

      Dim cTotalProgressions As Single = m_ProgressCol.Count()
      Dim progressPercentage As Single = CSng(percent / cTotalProgressions)

      With prgProgress
        'Update progress bar
        If (cTotalProgressions > 0) Then
          If Not .Visible Then
            stiProgressArea.Visible = True
            ' The bar is positioned before it first becomes visible.
            CalculateProgressBarPosition()
            .Visible = True
          End If
          ' The Single-to-Integer conversion rounds to the nearest value, so 60.4 shows as 60.
          .Value = CType(progressPercentage, Integer)
          .Refresh()
        Else
          If .Visible Then
            stiProgressArea.Visible = False
            .Visible = False
          End If
        End If
      End With
    End If
  End Sub

  Private Sub SetErrorTooltip()
    Dim errCount As Integer = PWBOError.ErrorCount
    ' Str puts a leading space before non-negative numbers and Trim removes it, so 3 errors give
    ' "3 " followed by m_ErrorStr.
    m_ErrorTooltipStr = Trim(Str(errCount)) & " " & m_ErrorStr
  End Sub

  ''' <summary>
  ''' Puts the file name into the status panel, shortened to fit; the tooltip gets the full project
  ''' name, and the caption gets the unshortened file name followed by " - QuaneVel".
  ''' </summary>
  Private Sub SetFilename()

    'Set Filename in Statusbar
    Dim filename As String
    Dim path As String

    If PWBO.Project.Name = "" Then
      filename = m_NonameFileStr
      path = ""
    Else
      ' The Graphics object is only used to measure text for stiFile and is disposed after the
      ' loop.
      Dim g As Graphics = CreateGraphics()
      m_LastKnownFilename = PWBO.Project.Name
      filename = clsFile.StripPath(m_LastKnownFilename)

      Dim l_strTemp As String = filename
      Dim SizeOfFilename As Drawing.SizeF
      ' Names of 8 characters or fewer are shown unchanged. Longer names are shortened from the
      ' middle until the measured text fits within stiFile.Width - 6.
      While l_strTemp.Length > 8
        ' The first pass measures the plain name; later passes also measure the " ... " that will
        ' be inserted.
        If l_strTemp.Length = filename.Length Then
          SizeOfFilename = g.MeasureString(l_strTemp, Font)
        Else
          SizeOfFilename = g.MeasureString(l_strTemp & " ... ", Font)
        End If
        If SizeOfFilename.Width <= stiFile.Width - 6 Then
          ' A name that fits at once is shown whole; a shortened one gets " ... " inserted at its
          ' middle before the loop ends.
          If l_strTemp.Length > 8 And l_strTemp.Length < filename.Length Then
            l_strTemp = l_strTemp.Substring(0, l_strTemp.Length / 2) & " ... " & l_strTemp.Substring(l_strTemp.Length / 2)
          End If
          Exit While
        Else
          ' Removes about three characters around the middle: for length 20, characters 0-8 are
          ' kept and the rest from index 12, giving 17.
          l_strTemp = l_strTemp.Substring(0, l_strTemp.Length / 2 - 1) & _
          l_strTemp.Substring(l_strTemp.Length / 2 + 2)
        End If
      End While
      g.Dispose()
      g = Nothing

      ' path holds the unshortened file name without its directory and is used only for the
      ' caption.
      path = filename
      filename = l_strTemp
    End If

    ' A single & in ToolStrip item text marks a mnemonic, so it is doubled to be shown literally.
    stiFile.Text = filename.Replace("&", "&&")
    stiFile.ToolTipText = PWBO.Project.Name
    ' With no project name the caption is just "QuaneVel".
    Me.Text = path + IIf(path <> "", " - ", "") + "QuaneVel"

    AddToRecentFiles(PWBO.Project.Name)
  End Sub

  Private Sub ShowErrorLogWindow()
    Dim addin As clsAddinWrapper

    ' The window is opened only if the error-monitor add-in is loaded; otherwise a message is
    ' shown instead. Errors are acknowledged in both cases.
    addin = ADDINCol.Item(m_ErrorMonitorAddinId)
    If Not addin Is Nothing Then
      PWPOUiKernel.ShowWindow(addin.Addin, m_ErrorMonitorAddinUiTyp, m_ErrorMonitorAddinUiTypInfo)
    Else
      ShowMessage(C_IMAGEINDEX_DELETEDEVICE, QuaneVelEnumMessageTypes.Information, 0, "")
    End If
    PWBOError.Acknowledge()
  End Sub

  ''' <summary>
  ''' Returns True once shutdown has completed; False means some step refused (the project
  ''' replacement or closing the windows) and the application keeps running.
  ''' </summary>
  Private Function HandleCloseApp() As Boolean

    Dim success As Boolean = False
    Dim tmpid As Long
    Dim tmpname As String = ""
    Dim tmpaddin As clsAddinWrapper
    Dim catalogVisible As Boolean = False
    Dim projectwindowVisible As Boolean = False
    Dim path As String = QuaneVel.LocalMachineRegistryPath

    ' A call after a completed close returns True at once, with nothing repeated.
    If m_CloseHandled Then
      success = True
      Return success
    End If

    ' Layouts are not saved in SandboxMode, and the MDI and docking layouts are also skipped in
    ' exclusive add-in mode.
    If Not SandboxMode Then
      'Save Position of mainWindow
      WindowSaveScreenPosition(Me, m_RestoreScreenPosition)
      clsProfile.SaveToolStripsLayout()
      If Not m_ExclusiveAddinMode Then
        ' Only the layout of the current MDI style is kept; the other style's stored layout is
        ' deleted.
        If TabbedMDI Then
          clsProfile.DeleteClassicMDILayout()
          clsProfile.SaveTabbedLayout()
        Else
          clsProfile.DeleteTabbedLayout()
          clsProfile.SaveClassicMDILayout()
        End If
        clsProfile.SaveDockingLayout()
      End If

    End If

    '**********************************
    '** Set Project to Nothing
    '**********************************

    tmpname = PWBO.Project.Name
    ' The name is read before NewProject because the empty project that replaces it has no name.
    ' m_LastKnownFilename is cleared so it can only be non-empty afterward if it was set during
    ' that call.
    m_LastKnownFilename = ""
    ' With NoForce the project may not be replaced; a False result skips every later step and is
    ' returned.
    success = PWBOAction.NewProject("", QuaneVelEnumSaveMode.NoForce)

    If success Then
      If tmpname = "" Then
        tmpname = m_LastKnownFilename
      End If

      ' Checked again because the close may have completed during NewProject.
      If (m_CloseHandled) Then
        success = True
        Return success
      End If

    End If

    'Save Project options using filename as path
    If success Then
      ' Options are saved under the old project's name, or under m_LastKnownFilename if the
      ' project had none.
      SaveOptions(tmpname)

      'close all windows
      For tmpid = 1 To PWPOWindowCol.Count
        Select Case PWPOWindowCol.Item(tmpid).UiTypInfo
          Case CCLASSID_WND_DEVICECATALOGUE
            catalogVisible = True
          Case CCLASSID_WND_PROJECT
            projectwindowVisible = True
        End Select
      Next

      If (Not m_ExclusiveAddinMode And Not SandboxMode) Then
        clsRegistry.SaveSettingExt(path, CSETTINGS, "frmDeviceCatalogue", _
          CStr(IIf(catalogVisible, "1", "0")))
        clsRegistry.SaveSettingExt(path, CSETTINGS, "frmProjectWindow", _
          CStr(IIf(projectwindowVisible, "1", "0")))
      End If

      ' A False from CloseAllWindows stops the shutdown here.
      success = CloseAllWindows(True)
    End If

    If success Then
      'unload all addins
      For tmpid = ADDINCol.Count To 1 Step -1
        tmpaddin = ADDINCol.Item(tmpid)
        tmpaddin.UnloadAddin(True)
      Next
      tmpaddin = Nothing

      ' Event sinks are detached only after the windows and add-ins are gone.
      PWPOWindowCol.RemoveEventSink(Me)
      PWBOAction.RemoveEventSink(Me)

      CType(PWPO, IQuaneVelProgramParameter).RemoveEventSink(Me)

      m_FileLog = Nothing

      If Not (m_InstanceCommunicationWindow Is Nothing) Then
        m_InstanceCommunicationWindow.Close()
        m_InstanceCommunicationWindow = Nothing
      End If

      'Save Previous Files

      If Not SandboxMode Then
        ' Stores up to five recent files under CFILE plus 1 to 5, stopping at the first empty
        ' slot.
        For tmpid = 1 To 5
          If m_RecentFiles(tmpid) = "" Then
            Exit For
          End If
          clsRegistry.SaveSettingExt(path, CPREVFILES, CFILE & Trim(Str(tmpid)), m_RecentFiles(tmpid))
        Next
      End If

      success = True
    End If

    If success Then
      CloseHelpWindow()

      ' Set before Application.Exit, so any later call returns at the top.
      m_CloseHandled = True
      Application.Exit()
    End If

    Return success
  End Function

  Private Function AddToolStrip(ByVal strip As ToolStrip, _
                                ByVal DictName As String, _
                                ByVal uniqueName As String) _
                                As Boolean
    ' FindToolStrip searches by Name, so a name already in use is refused with False.
    If Not IsNothing(ToolStripManager.FindToolStrip(uniqueName)) Then _
      Return False

    ' ToolStrips must be in a ToolStripPanel
    strip.RenderMode = ToolStripRenderMode.ManagerRenderMode
    ' Joining at row index Rows.Length puts the strip on a new last row of the top panel.
    ToolStripPanelTop.Join(strip, ToolStripPanelTop.Rows.Length)

    strip.Name = uniqueName
    strip.Text = DictName

    ' MainMenu isn't part of m_ToolStripCol because we want to guarantee that
    '   (1) It can't be removed or hidden           (see PW4-410)
    '   (2) It shows up in the first row of the top ToolStripPanel
    If strip IsNot stripMenu Then
      Dim tsd As TOOLSTRIP_DESC
      With tsd
        .name = DictName
        .strip = strip
        .deftext = strip.Text
      End With
      ' deftext is the DictName just assigned to strip.Text.
      m_ToolStripCol.Add(tsd)
    End If

    Return True
  End Function

  Private Function GetToolStrip(ByVal uniqueName As String) As ToolStrip
    Return ToolStripManager.FindToolStrip(uniqueName)
  End Function

  Private Function RemoveToolStrip(ByVal uniqueName As String) As Boolean
    ' The strip is found by Name and detached from whatever panel row holds it.
    If Not IsNothing(ToolStripManager.FindToolStrip(uniqueName)) Then
      Dim tsd = ToolStripManager.FindToolStrip(uniqueName)
      tsd.Parent.Controls.Remove(tsd)
      ' Disposed, so that ToolStripManager no longer finds it under its name.
      tsd.Dispose()
      Return True
    Else
      Return False
    End If
  End Function

#End Region


#Region " Private methods not part of the interfaces (public methods too) "

  ' This builds a complete array of clsProfileToolStrip in which every ToolStrip
  '   of every ToolStripPanel is accounted for.
  Friend Function GetToolStripsLayout() As clsProfileToolStrip()
    ' TabAlignment runs Top=0, Bottom=1, Left=2, Right=3, so align += 1 walks all four panels and
    ' stops after Right.
    Const TAB_ALIGNMENTS_LAST = 3
    Dim ProfileStrips As New System.Collections.ArrayList
    Dim tsp As ToolStripPanel
    Dim align As Windows.Forms.TabAlignment = Windows.Forms.TabAlignment.Top
    Do
      Select Case align
        Case Windows.Forms.TabAlignment.Top
          tsp = ToolStripPanelTop
        Case Windows.Forms.TabAlignment.Bottom
          tsp = ToolStripPanelBottom
        Case Windows.Forms.TabAlignment.Left
          tsp = ToolStripPanelLeft
        Case Else ' Right
          tsp = ToolStripPanelRight
      End Select
      ' Rows are stored from 1, matching what GetOrderedProfileStripsForRow is asked for in
      ' SetToolStripsLayout.
      For row = 1 To tsp.Rows.Length
        ' ToolStrips live within ToolStripPanels
        Dim ctrls As Control() = tsp.Rows(row - 1).Controls
        For ii = 0 To ctrls.Length - 1
          ' Every control in a panel row is treated as a ToolStrip.
          Dim tstrip As ToolStrip = ctrls(ii)
          Dim psd As New clsProfileToolStrip
          With psd
            .UniqueName = tstrip.Name
            .Alignment = align
            .Row = row
            'X coordinates are used for Top and Bottom, Y coordinates for Left and Right.
            If align = Windows.Forms.TabAlignment.Top Or _
               align = Windows.Forms.TabAlignment.Bottom Then
              .Position = tstrip.Bounds.Left
            Else
              .Position = tstrip.Bounds.Top
            End If
            .Visibility = tstrip.Visible
          End With
          ProfileStrips.Add(psd)
        Next
      Next
      align += 1
    Loop While TAB_ALIGNMENTS_LAST >= align

    Return ProfileStrips.ToArray(GetType(clsProfileToolStrip))
  End Function

  ' Arrange the ToolStrips within ToolStripPanelTop etc. so their appearance back to the user
  '   matches the profileStrips.
  Friend Function SetToolStripsLayout(ByVal profileStrips As clsProfileToolStrip()) As Boolean

    ' clsCollection maps ToolStrip.Name to its ToolStrip. ToolStrips that are placed
    '   again are removed from it, so what is left there afterward is added at the end.
    Dim cols As New PWUtil4.clsCollection

    Dim success As Boolean  ' return value

    ' Remove all ToolStrips from each ToolStripPanel
    For Each align As Windows.Forms.TabAlignment In [Enum].GetValues(GetType(Windows.Forms.TabAlignment))
      Dim tsp As ToolStripPanel
      Select Case align
        Case Windows.Forms.TabAlignment.Top
          tsp = ToolStripPanelTop
        Case Windows.Forms.TabAlignment.Bottom
          tsp = ToolStripPanelBottom
        Case Windows.Forms.TabAlignment.Left
          tsp = ToolStripPanelLeft
        Case Else ' Right
          tsp = ToolStripPanelRight
      End Select

      ' A row's Controls is an array snapshot, so removing strips from their parent inside the
      ' loop does not disturb the iteration.
      For row = tsp.Rows.Length To 1 Step -1
        ' ToolStrips live within ToolStripPanels
        Dim ctrls As Control() = tsp.Rows(row - 1).Controls
        For ii = 0 To ctrls.Length - 1
          Dim tstrip As ToolStrip = ctrls(ii)

          ' The MainMenu control always stays visible
          Dim match As Boolean = False
          For jj = 0 To profileStrips.Length - 1
            Dim pstrip = profileStrips(jj)
            If pstrip.UniqueName = tstrip.Name Then
              If pstrip.UniqueName <> m_MainMenuUniqueName Then
                tstrip.Visible = pstrip.Visibility
              End If
              match = True
              Exit For
            End If
          Next
          ' A strip absent from the profile is hidden, except the main menu, which keeps its
          ' visibility.
          If Not match And tstrip.Name <> m_MainMenuUniqueName Then
            tstrip.Visible = False
          End If

          cols.Add(tstrip, tstrip.Name)

          ' AddToolbar receives each strip's name and its visibility as the profile has just set
          ' it.
          AddToolbar(tstrip.Name, tstrip.Visible)
          tstrip.Parent.Controls.Remove(tstrip)
        Next
      Next
    Next

    ' Put the ToolStrips back into their ToolStripPanel, row by row
    For Each align As Windows.Forms.TabAlignment In [Enum].GetValues(GetType(Windows.Forms.TabAlignment))
      Dim tsp As ToolStripPanel
      Select Case align
        Case Windows.Forms.TabAlignment.Top
          tsp = ToolStripPanelTop
        Case Windows.Forms.TabAlignment.Bottom
          tsp = ToolStripPanelBottom
        Case Windows.Forms.TabAlignment.Left
          tsp = ToolStripPanelLeft
        Case Else ' Right
          tsp = ToolStripPanelRight
      End Select

      Dim profStrips As clsProfileToolStrip() = Nothing
      Dim row = 1
      ' Rows in which no ToolStrip could be placed are skipped in the ToolStripPanel
      Dim rowsWithoutButtons = 0
      ' Fetches the profile strips of each row for this alignment, starting at row 1, until
      ' GetOrderedProfileStripsForRow returns False.
      While GetOrderedProfileStripsForRow(align, row, profileStrips, profStrips)
        Dim fSomeButtons = False

        ' Strips are joined in reverse order of profStrips.
        For ip = profStrips.Length To 1 Step -1
          Dim pstrip = profStrips(ip - 1)
          ' A profile entry whose strip is not in cols is skipped. Taking a strip out of cols
          ' means it is placed once, and cols ends up holding only the strips left unplaced.
          Dim tstrip As ToolStrip = cols.Item(pstrip.UniqueName)
          If Not IsNothing(tstrip) Then
            cols.Remove(pstrip.UniqueName)

            ' Rows that placed nothing are not counted, so panel rows stay contiguous: if profile
            ' row 2 had no strip present, profile row 3 joins panel row 3 - 1 - 1 = 1.
            tsp.Join(tstrip, row - rowsWithoutButtons - 1)
            ' This toolStrip is present
            fSomeButtons = True
            If pstrip.Visibility = True AndAlso Not IsNothing(tstrip) Then
              If align = Windows.Forms.TabAlignment.Top Or _
                 align = Windows.Forms.TabAlignment.Bottom Then
                ' Top and bottom strips are placed by X and side strips by Y; hidden strips keep
                ' the location Join gave them.
                tstrip.Location = New Drawing.Point(pstrip.Position, tstrip.Location.Y)

                ' Shift the other ToolStrips of this row by the width of tstrip
                For Each otherStrip As ToolStrip In tsp.Rows(row - rowsWithoutButtons - 1).Controls
                  If otherStrip IsNot tstrip Then
                    ' Every other strip already in this row is moved left by tstrip's width.
                    otherStrip.Location = New Drawing.Point(otherStrip.Location.X - tstrip.Width, otherStrip.Location.Y)
                  End If
                Next
              Else
                tstrip.Location = New Drawing.Point(tstrip.Location.X, pstrip.Position)
              End If
            End If
          End If
        Next

        If Not fSomeButtons Then rowsWithoutButtons += 1
        row += 1
      End While
    Next

    ' ToolStrips not found in the profile are added to the top ToolStripPanel
    For Each Strip As ToolStrip In cols
      If Strip.Name = m_MainMenuUniqueName Then
        ToolStripPanelTop.Join(Strip, 0)
      Else
        ToolStripPanelTop.Join(Strip, ToolStripPanelTop.Rows.Length)
      End If
    Next

    success = True
    Return success
  End Function

  ''' <summary>
  ''' Builds a profile from the top panel alone and applies it; only the first control of each row
  ''' is recorded, so any other strips are left out and SetToolStripsLayout hides them and appends
  ''' them.
  ''' </summary>
  Private Sub SetToolStripsDefaultLayout()

    ' Build a profile entry for every row of the top ToolStripPanel
    Dim profStrips As New System.Collections.ArrayList
    Dim i As Integer = 1
    Dim j As Integer = 0
    For irow = 1 To ToolStripPanelTop.Rows.Length
      Dim tstrip As ToolStrip = ToolStripPanelTop.Rows(irow - 1).Controls(0)
      Dim pstrip As New clsProfileToolStrip
      pstrip.Alignment = Windows.Forms.TabAlignment.Top
      pstrip.Row = i
      pstrip.Position = j
      ' MenuStrip derives from ToolStrip, so it is tested first; the strips after a menu start a
      ' new row at position 0.
      If TypeOf tstrip Is MenuStrip Then
        j = 0
        i += 1
      ElseIf TypeOf tstrip Is ToolStrip Then
        ' Positions accumulate: after a menu on row 1, a strip with bounds 0 to 120 gets row 2,
        ' position 0, and a following 80-wide strip gets position 120.
        If j = 0 Then
          j += tstrip.Bounds.Right
        Else
          j += tstrip.Bounds.Right - tstrip.Bounds.Left
        End If
      End If
      pstrip.Visibility = tstrip.Visible
      pstrip.UniqueName = tstrip.Name
      profStrips.Add(pstrip)
    Next
    SetToolStripsLayout(profStrips.ToArray(GetType(clsProfileToolStrip)))
  End Sub

  Friend ReadOnly Property ClassicMDIContainer() As MdiClient
    Get
      Return m_MdiClient
    End Get
  End Property

  Friend Function AddMDIChild(ByVal frm As frmPWStdForm, ByVal UniqueName As String, ByVal title As String, ByVal formIcon As Drawing.Icon, ByRef szDefaultSize As Drawing.Size) As frmMDIChild
    ' Runs directly on m_Thread. From any other thread, Invoke blocks until the child has been
    ' created on the form's thread and returns it.
    If m_Thread Is Thread.CurrentThread Then
      Return IntAddMDIChild(frm, UniqueName, title, formIcon, szDefaultSize)
    End If
    Return CType(Me.Invoke(m_AddMDIChildDelegate, New Object() {frm, UniqueName, title, formIcon, szDefaultSize}), frmMDIChild)
  End Function

  ''' <summary>
  ''' On an exception the error is shown and MDIChild is returned as far as it got, or Nothing if
  ''' construction failed.
  ''' </summary>
  Private Function IntAddMDIChild(ByVal frm As frmPWStdForm, ByVal UniqueName As String, ByVal title As String, ByVal formIcon As Drawing.Icon, ByRef szDefaultSize As Drawing.Size) As frmMDIChild
    Dim MDIChild As frmMDIChild = Nothing
    Try
      TraceIn()

      ' The window is hosted, filling the child, in a new classic MDI child of this form.
      MDIChild = New frmMDIChild
      MDIChild.MdiParent = Me
      MDIChild.Name = UniqueName
      MDIChild.Text = title
      MDIChild.Icon = formIcon
      ' The window becomes a borderless, non-top-level control that fills the MDI child.
      frm.TopLevel = False
      frm.FormBorderStyle = FormBorderStyle.None
      frm.Dock = DockStyle.Fill
      MDIChild.AddControl(frm)
      frm.Visible = True
      ' The default size is applied only when both dimensions are positive.
      If szDefaultSize.Width > 0 And szDefaultSize.Height > 0 Then
        MDIChild.SetNormalSize(szDefaultSize.Width, szDefaultSize.Height)
        MDIChild.ClientSize = szDefaultSize
      End If
      MDIChild.Show()

      TraceOut()

    Catch exc As Exception
      ShowExeption(exc)
    End Try
    Return MDIChild
  End Function

  Friend Overloads Sub ActivateMDIChild(ByVal MDIChild As frmMDIChild)
    ' Unlike AddMDIChild, calls from other threads are queued with BeginInvoke and return before
    ' the child is activated.
    If m_Thread Is Thread.CurrentThread Then
      IntActivateMDIChild(MDIChild)
    Else
      Me.BeginInvoke(m_ActivateMDIChildDelegate, New Object() {MDIChild})
    End If
  End Sub

  Private Sub IntActivateMDIChild(ByVal MDIChild As frmMDIChild)
    Try
      TraceIn()

      DeactivateActiveWindow()
      MDIChild.BringToFront()
      ' Focus goes to the hosted window when there is one, otherwise to the MDI child itself.
      If MDIChild.GetControl() IsNot Nothing Then
        MDIChild.GetControl().Focus()
      Else
        MDIChild.Focus()
      End If

      TraceOut()

    Catch exc As Exception
      ShowExeption(exc)
    End Try
  End Sub

  Friend Sub RemoveMDIChild(ByVal MDIChild As frmMDIChild)
    ' Calls from other threads are queued with BeginInvoke and return before the child is removed.
    If m_Thread Is Thread.CurrentThread Then
      IntRemoveMDIChild(MDIChild)
    Else
      Me.BeginInvoke(m_RemoveMDIChildDelegate, New Object() {MDIChild})
    End If
  End Sub

  Private Sub IntRemoveMDIChild(ByVal MDIChild As frmMDIChild)
    Try
      TraceIn()

      ' The hosted control is detached first; a control still parented to the child when Dispose
      ' runs would be disposed along with it.
      MDIChild.RemoveControl()
      MDIChild.Close()
      MDIChild.Dispose()

      TraceOut()

    Catch exc As Exception
      ShowExeption(exc)
    End Try
  End Sub

  Friend Property TabbedMDI() As Boolean
    Get
      Return m_bTabbedMDI
    End Get
    Set(ByVal value As Boolean)
      m_bTabbedMDI = value
      mnClassicMDI.Checked = Not value
      mnArrange.Visible = Not value
      mnRebalance.Visible = value
      ProgramParameterClassicView.Value = Not m_bTabbedMDI
    End Set
  End Property

  Friend ReadOnly Property TabbedMDIContainer() As Crownwood.DotNetMagic.Controls.TabbedGroups
    Get
      Return tabgrpMain
    End Get
  End Property

  Friend Function AddTabPage(ByVal frm As frmPWStdForm, ByVal UniqueName As String, ByVal title As String, ByVal formIcon As Drawing.Icon, ByRef szDefaultSize As Drawing.Size) As Crownwood.DotNetMagic.Controls.TabPage
    ' Runs directly on m_Thread; from any other thread, Invoke blocks until the page has been
    ' created and returns it.
    If m_Thread Is Thread.CurrentThread Then
      Return IntAddTabPage(frm, UniqueName, title, formIcon, szDefaultSize)
    End If
    Return CType(Me.Invoke(m_AddTabPageDelegate, New Object() {frm, UniqueName, title, formIcon, szDefaultSize}), Crownwood.DotNetMagic.Controls.TabPage)
  End Function

  Private Function IntAddTabPage(ByVal frm As frmPWStdForm, ByVal UniqueName As String, ByVal title As String, ByVal formIcon As Drawing.Icon, ByRef szDefaultSize As Drawing.Size) As Crownwood.DotNetMagic.Controls.TabPage
    Dim tbPage As Crownwood.DotNetMagic.Controls.TabPage = Nothing
    Try
      TraceIn()

      ' A window already in a page keeps it: LoadTabbedLayout attaches the add-in windows it
      ' reopened, which their Show has already put into the pages kept for them.
      If frm.TabPage IsNot Nothing Then Return frm.TabPage
      ' The page's control is a panel whose first child is the window (see GetControlForTabPage).
      Dim host As New Panel
      frm.TopLevel = False
      frm.FormBorderStyle = FormBorderStyle.None
      frm.Dock = DockStyle.Fill
      host.Controls.Add(frm)

      ' A page a restored layout keeps for this window (OnLoadTabPage tags it with the unique
      ' name) takes it; otherwise a new page goes to the active leaf.
      Dim leaf As Crownwood.DotNetMagic.Controls.TabGroupLeaf = Nothing
      ' Walks the leaves with GetNextLeaf, passing it the previous leaf, until a matching page is
      ' found or it returns False. A page matches when it has no control and its Tag equals
      ' UniqueName.
      While tbPage Is Nothing AndAlso GetNextLeaf(leaf)
        For Each page As Crownwood.DotNetMagic.Controls.TabPage In leaf.TabControl.TabPages
          If page.Control Is Nothing AndAlso UniqueName.Equals(page.Tag) Then tbPage = page
        Next
      End While
      If tbPage Is Nothing Then
        leaf = tabgrpMain.ActiveLeaf
        ' The first leaf is used when no leaf is active.
        If leaf Is Nothing Then leaf = tabgrpMain.FirstLeaf
        tbPage = New Crownwood.DotNetMagic.Controls.TabPage
        leaf.TabControl.TabPages.Add(tbPage)
      End If
      tbPage.Name = UniqueName
      tbPage.Title = title
      tbPage.Icon = formIcon
      tbPage.Control = host
      tbPage.Selected = True
      UpdateTabManager(False)
      ' Shown only once its page is on screen.
      frm.Visible = True

      TraceOut()

    Catch exc As Exception
      ShowExeption(exc)
    End Try
    Return tbPage
  End Function

  Friend Sub ActivateTabPage(ByVal tbPage As Crownwood.DotNetMagic.Controls.TabPage)
    ' Calls from other threads are queued with BeginInvoke and return before the page is
    ' activated.
    If m_Thread Is Thread.CurrentThread Then
      IntActivateTabPage(tbPage)
    Else
      Me.BeginInvoke(m_ActivateTabPageDelegate, New Object() {tbPage})
    End If
  End Sub

  Private Sub IntActivateTabPage(ByVal tbPage As Crownwood.DotNetMagic.Controls.TabPage)
    Try
      TraceIn()

      DeactivateActiveWindow()
      ' The leaf and the selection are set only when they differ from the current ones.
      Dim leaf As Crownwood.DotNetMagic.Controls.TabGroupLeaf = tabgrpMain.LeafForPage(tbPage)
      If leaf IsNot tabgrpMain.ActiveLeaf Then
        tabgrpMain.ActiveLeaf = leaf
      End If
      If tbPage IsNot tabgrpMain.ActiveTabPage Then
        tbPage.Selected = True
      End If
      ' Focus goes to the hosted window, found through the host panel, and falls back to the tab
      ' group.
      If GetControlForTabPage(tbPage) IsNot Nothing Then
        GetControlForTabPage(tbPage).Focus()
      Else
        tabgrpMain.Focus()
      End If

      TraceOut()

    Catch exc As Exception
      ShowExeption(exc)
    End Try
  End Sub

  ''' <summary>
  ''' Returns Nothing for a missing page, a page without a control, or a host panel with no
  ''' children.
  ''' </summary>
  Friend Function GetControlForTabPage(ByVal tbPage As Crownwood.DotNetMagic.Controls.TabPage) As Control
    If tbPage IsNot Nothing AndAlso tbPage.Control IsNot Nothing AndAlso tbPage.Control.Controls.Count > 0 Then
      Return tbPage.Control.Controls(0)
    End If
    Return Nothing
  End Function

  Friend Sub RemoveTabPage(ByVal tbPage As Crownwood.DotNetMagic.Controls.TabPage)
    ' Calls from other threads are queued with BeginInvoke and return before the page is removed.
    If m_Thread Is Thread.CurrentThread Then
      IntRemoveTabPage(tbPage)
    Else
      Me.BeginInvoke(m_RemoveTabPageDelegate, New Object() {tbPage})
    End If
  End Sub

  Private Sub IntRemoveTabPage(ByVal tbPage As Crownwood.DotNetMagic.Controls.TabPage)
    Try
      TraceIn()

      If tbPage IsNot Nothing Then
        Dim leaf As Crownwood.DotNetMagic.Controls.TabGroupLeaf
        Dim tabCtrl As Crownwood.DotNetMagic.Controls.TabControl = Nothing
        leaf = tabgrpMain.LeafForPage(tbPage)
        ' A page found in no leaf is left as it is, but UpdateTabManager still runs.
        If leaf IsNot Nothing Then
          tabCtrl = CType(leaf.GroupControl, Crownwood.DotNetMagic.Controls.TabControl)
          ' The page's control is cleared before the page is removed from its leaf's tab control.
          tbPage.Control = Nothing
          tabCtrl.TabPages.Remove(tbPage)
        End If
      End If
      UpdateTabManager(False)

      TraceOut()

    Catch exc As Exception
      ShowExeption(exc)
    End Try
  End Sub

#End Region

End Class

#End Region
