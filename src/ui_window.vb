Option Explicit On 

Imports PWUtil4
Imports PWID
Imports Microsoft.Win32
Imports System.Resources
Imports System.ComponentModel

Public Class frmUiWindow
    Inherits frmPWStdForm
    Implements PWID.IQuaneVelControlEvents
    Implements PWID.IQuaneVelProjectNodeEvents
    Implements PWUtil4.IPWLanguage

    Private m_PWCtrl As IQuaneVelControl
    Private m_Src As IQuaneVelDescriptor
    Private m_UnloadControlWindow As frmUnloadControl = Nothing
    Private m_ctrlinfo As ControlInfo
    Private m_InitSize As Boolean = True
    Private m_CtrlInitSize As Size
    Private m_Caption As String

    Friend Overrides ReadOnly Property ControlId() As String
        Get
            If m_PWCtrl IsNot Nothing Then Return CType(m_PWCtrl, IQuaneVelDescriptor).id
            If m_Src IsNot Nothing Then Return m_Src.id
            Return CType(Me, IQuaneVelDescriptor).id
        End Get
    End Property

    Public Sub New(ByVal id As String, ByVal childwindow As Boolean)
        MyBase.New(id, True, childwindow, False)
        InitializeComponent()
        ' Takes the menu font's family and point size so that the window's text matches the system
        ' menu font.
        Me.Font = New Font(SystemInformation.MenuFont.FontFamily, SystemInformation.MenuFont.SizeInPoints, FontStyle.Regular, GraphicsUnit.Point)
        MainLanguage.Add(Me)
    End Sub

    ''' <summary>
    ''' Loads the control into this form and shows it modally over MainForm. It returns an empty
    ''' string in every case, including when loading fails; callers learn about a refused Initialise
    ''' only through canceled. The border is chosen in one of two ways. If the source reports its
    ''' own display type (Frame), that type decides, and only Sizable gives a resizable border.
    ''' Otherwise the border comes from the ControlInfo read from the registry. For source types
    ''' other than add-in and PaCtrl, Evaluate is not called, so the fresh ControlInfo decides
    ''' alone.
    ''' </summary>
    Public Function ShowDialog(ByVal src As IQuaneVelDescriptor, ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String, ByRef canceled As Boolean) As String
        Dim basepath As String = QuaneVel.LocalMachineRegistryPath
        Dim typModal As QuaneVelEnumWindowDisplayTyp = Nothing
        Dim Frame As Boolean = Nothing
        If Not LoadControl(src, typ, typinfo, typModal, Frame, canceled) Then Return ""

        m_ctrlinfo = New ControlInfo(False)
        If src.typ = QuaneVelEnumObjectTyp.QuaneVelEnumObjectTypAddin Then
            ' The add-in is looked up by the source id. If it is not in ADDINCol, m_ctrlinfo is
            ' left without registry values.
            Dim clsAW As clsAddinWrapper = CType(ADDINCol.Item(src.id, Nothing), clsAddinWrapper)
            If clsAW IsNot Nothing Then m_ctrlinfo.Evaluate(clsAW.AddinDesc.RegBasePath & CPWADDIN, clsAW.AddinDesc.RegSection & "\Controls\" & Me.ControlId)
        ElseIf src.typ = QuaneVelEnumObjectTyp.QuaneVelEnumObjectTypPaCtrl Then
            m_ctrlinfo.Evaluate(basepath & CREGPWPO, "Controls\" & typinfo)
        End If

        Dim canSize As Boolean
        If Frame Then
            canSize = (typModal = QuaneVelEnumWindowDisplayTyp.QuaneVelEnumWindowDisplayTypSizable)
        Else
            canSize = m_ctrlinfo.SizableBorder
        End If

        Me.StartPosition = FormStartPosition.CenterScreen
        ' IIf returns Object, so the chosen style has to be cast back to FormBorderStyle.
        Me.FormBorderStyle = CType(IIf(canSize = True, FormBorderStyle.Sizable, FormBorderStyle.FixedDialog), System.Windows.Forms.FormBorderStyle)
        Me.MaximizeBox = canSize
        Me.MinimizeBox = False
        ' Any open main menu is closed first, because MyBase.ShowDialog blocks until this window
        ' closes.
        If MainForm IsNot Nothing Then MainForm.CloseMenu()
        MyBase.ShowDialog(MainForm)
        Return ""
    End Function


    ''' <summary>
    ''' Non-modal counterpart of ShowDialog: it loads the control and returns True on success, or
    ''' closes the window through DoClose on failure. The wait cursor is restored on both paths. If
    ''' an exception is thrown, it is shown and the method returns False.
    ''' </summary>
    Public Function ShowWindow(ByVal src As IQuaneVelDescriptor, ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String, ByRef canceled As Boolean) As Boolean
        Dim c As Cursor = System.Windows.Forms.Cursor.Current
        Dim result As Boolean = False
        Cursor.Current = Cursors.WaitCursor
        Try
            TraceIn()

            Dim typModal As QuaneVelEnumWindowDisplayTyp = Nothing
            ' The frame result is not needed here. The literal False is passed ByRef, so anything
            ' written to it is discarded.
            If LoadControl(src, typ, typinfo, typModal, False, canceled) Then
                result = True
            Else
                DoClose()
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = c
            ShowExeption(ex)
        End Try
        Cursor.Current = c

        Return result
    End Function

    ''' <summary>
    ''' Loads the control that src names for typ/typinfo into this window. frame tells whether
    ''' the source reports its own display type (then in typModal); canceled is set when the
    ''' control refuses to initialise.
    ''' </summary>
    Private Function LoadControl(ByVal src As IQuaneVelDescriptor, ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String, ByRef typModal As QuaneVelEnumWindowDisplayTyp, ByRef frame As Boolean, ByRef canceled As Boolean) As Boolean
        ' Returns False in three cases: no progId found, LoadObject yields nothing, or Initialise
        ' refuses. Only the last case sets canceled, so callers can tell a user or control refusal
        ' apart from a missing control. m_Src is set before any of these checks, so it is set even
        ' on failure.
        canceled = False
        m_Src = src
        Dim progId As String = GetUserInterfaceProgId(src, typ, typinfo, typModal, frame)
        If progId = "" Then Return False

        Dim file As String = ""
        ' A "|" in progId marks a file part and a "." marks an object part. Each part is taken
        ' only when its separator is present; otherwise file or obj stays empty.
        If InStr(progId, "|") > 0 Then file = clsStringUtil.NextString(progId, "|")
        Dim obj As String = ""
        If InStr(progId, ".") > 0 Then obj = clsStringUtil.NextString(progId, ".")
        m_PWCtrl = CType(LoadObject(file, progId, obj, "IQuaneVelControl", "Window", src), IQuaneVelControl)
        If m_PWCtrl Is Nothing Then Return False

        If Not m_PWCtrl.Initialise(Me, src, typ, typinfo) Then
            ' The refused control is dropped so that ControlId and the closing logic no longer
            ' treat it as loaded.
            m_PWCtrl = Nothing
            canceled = True
            Return False
        End If
        m_PWCtrl.Language = MainLanguage.SelectedLCID

        Dim winctrl As Control = CType(m_PWCtrl, Control)
        ' The control's natural size is recorded before DockStyle.Fill ties its size to the form.
        ' OnVisibleChanged uses it to restore the client size of modal sizable windows.
        m_CtrlInitSize = winctrl.Size
        Me.ClientSize = winctrl.Size
        winctrl.Dock = DockStyle.Fill
        Me.Controls.Add(winctrl)
        If TypeOf src Is IQuaneVelProjectNode Then
            ' Subscribing lets caption, icon and online-state changes of the node update this
            ' window. frmUiWindow_Closing removes the sink again.
            CType(src, IQuaneVelProjectNode).AddEventSink(CType(Me, IQuaneVelProjectNodeEvents))
        End If
        Return True
    End Function

    ''' <summary>
    ''' Used with BeginInvoke so that SetCaption runs on the form's thread when an event arrives
    ''' from another thread.
    ''' </summary>
    Private Delegate Sub DelegateSetCaption()
    Private Sub SetIcon(ByVal icon As System.Drawing.Icon)
        Me.Icon = icon
    End Sub

    ''' <summary>
    ''' Used with BeginInvoke so that SetIcon receives its icon argument on the form's thread.
    ''' </summary>
    Private Delegate Sub DelegateSetIcon(ByVal icon As System.Drawing.Icon)
    Private Sub SetCaption()
        ' Only project nodes get a composed title: the tagname, then "# " when the node is
        ' connected, then the stored m_Caption. For example, tagname "P1" with caption "Trend"
        ' gives "P1 # Trend" while connected and "P1 Trend" otherwise. For other source types this
        ' method leaves Text unchanged.
        If m_Src.typ = QuaneVelEnumObjectTyp.QuaneVelEnumObjectTypProjectNode Then
            Dim node As PWID.IQuaneVelProjectNode = CType(m_Src, IQuaneVelProjectNode)
            Dim opstate As String = ""
            If (node.OnlineState = QuaneVelEnumNodeOnlineState.Connected) Then
                opstate = "# "
            End If
            SetCaptionParts(node.Tagname, opstate & m_Caption)
            Me.Text = node.Tagname & " " & opstate & m_Caption
        End If
    End Sub

    Public Sub Update() Implements PWUtil4.IPWLanguage.Update
        ' Language changes that arrive while the form is being disposed are ignored, so the hosted
        ' control is not touched.
        If Me.Disposing Then Exit Sub

        If m_PWCtrl IsNot Nothing Then m_PWCtrl.Language = MainLanguage.SelectedLCID
    End Sub

    Public ReadOnly Property ID() As String Implements PWUtil4.IPWLanguage.ID
        Get
            Return MyBase.id
        End Get
    End Property

    Public Sub OnUnload() Implements PWID.IQuaneVelControlEvents.OnUnload
        If m_UnloadControlWindow IsNot Nothing Then
            m_UnloadControlWindow.UnloadForm()
        End If
    End Sub


    ''' <summary>
    ''' The getter returns the composed window text, not the value last assigned. The setter stores
    ''' the value in m_Caption for SetCaption and marshals to the form's thread when it is called
    ''' from elsewhere.
    ''' </summary>
    Public Overrides Property Caption() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Caption = Value
            m_Caption = Value
            If Me.InvokeRequired Then
                Me.BeginInvoke(New DelegateSetCaption(AddressOf Me.SetCaption))
            Else
                SetCaption()
            End If
        End Set

    End Property

    Public Sub OnVisible(ByVal descriptor As PWID.IQuaneVelDescriptor, ByVal visible As Boolean) Implements PWID.IQuaneVelProjectNodeEvents.OnVisible
    End Sub


    ''' <summary>
    ''' The caption argument is not used. The title is rebuilt from the node's current tagname and
    ''' the stored m_Caption, so all three node events here share one code path.
    ''' </summary>
    Public Sub OnCaption(ByVal descriptor As PWID.IQuaneVelDescriptor, ByVal caption As String) Implements PWID.IQuaneVelProjectNodeEvents.OnCaption

        Try
            TraceIn()

            If Me.InvokeRequired Then
                Me.BeginInvoke(New DelegateSetCaption(AddressOf Me.SetCaption))
            Else
                SetCaption()
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnChangeState(ByVal descriptor As PWID.IQuaneVelDescriptor, ByVal state As PWID.QuaneVelEnumNodeChangeState) Implements PWID.IQuaneVelProjectNodeEvents.OnChangeState
    End Sub

    Public Sub OnIcon(ByVal descriptor As PWID.IQuaneVelDescriptor, ByVal icon As System.Drawing.Icon) Implements PWID.IQuaneVelProjectNodeEvents.OnIcon

        Try
            TraceIn()

            If Me.InvokeRequired Then
                Me.BeginInvoke(New DelegateSetIcon(AddressOf Me.SetIcon), icon)
            Else
                SetIcon(icon)
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilding the caption keeps the "# " connected marker in step with the node's online state.
    ''' </summary>
    Public Sub OnOnlineState(ByVal descriptor As PWID.IQuaneVelDescriptor, ByVal state As PWID.QuaneVelEnumNodeOnlineState) Implements PWID.IQuaneVelProjectNodeEvents.OnOnlineState
        Try
            TraceIn()

            If Me.InvokeRequired Then
                Me.BeginInvoke(New DelegateSetCaption(AddressOf Me.SetCaption))
            Else
                SetCaption()
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub


    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)
        ' Runs only on the first visibility change. For modal sizable windows it resets the client
        ' size to the control's initial size and then lets WindowRestorePosition apply the
        ' position saved under the control's id, which frmUiWindow_Closing saves.
        If m_InitSize Then
            m_InitSize = False
            If Me.Modal And Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable Then
                Me.ClientSize = New Size(m_CtrlInitSize.Width, m_CtrlInitSize.Height)
                WindowRestorePosition(Me, True, False, CType(m_PWCtrl, IQuaneVelDescriptor).id, "")
            End If
        End If
    End Sub

    Private Sub frmUiWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If m_Src.typ = QuaneVelEnumObjectTyp.QuaneVelEnumObjectTypProjectNode Then
            Me.SynchronizedClose = True
        End If
    End Sub

    ''' <summary>
    ''' A project-node control is unloaded through the modal frmUnloadControl dialog. Any other
    ''' control is asked directly through Unload. If either refuses, the close is cancelled and
    ''' nothing else happens. After a successful unload the event sink is removed, and a modal
    ''' sizable window saves its position under ctrlid.
    ''' </summary>
    Private Sub frmUiWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim unload As Boolean
        Dim node As PWID.IQuaneVelProjectNode = Nothing
        ' The position is kept under the control's id, read while the control is still loaded.
        Dim ctrlid As String = ControlId

        ' If an earlier handler already cancelled the close, the control stays loaded and nothing
        ' is saved.
        If e.Cancel Then Exit Sub

        If m_PWCtrl IsNot Nothing Then
            If TypeOf (m_Src) Is IQuaneVelProjectNode Then
                node = CType(m_Src, IQuaneVelProjectNode)

                ' m_UnloadControlWindow is set only while this dialog is open. During that time
                ' OnUnload can end the dialog with success.
                m_UnloadControlWindow = New frmUnloadControl
                unload = m_UnloadControlWindow.ShowDialog(m_PWCtrl, Me.Text)
                m_UnloadControlWindow.Dispose()
                m_UnloadControlWindow = Nothing

                If Not unload Then
                    e.Cancel = True
                    Exit Sub
                End If
                ' Clearing the control afterwards makes ControlId fall back to m_Src.
                m_PWCtrl = Nothing

            Else
                ' PaCtrl Close Control prüfen
                If Not m_PWCtrl.Unload() Then
                    e.Cancel = True
                    Exit Sub
                End If

            End If

        End If


        If node IsNot Nothing Then
            node.RemoveEventSink(CType(Me, PWID.IQuaneVelProjectNodeEvents))
        End If

        'Safe Windowstate
        If Me.Modal And Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable Then
            WindowSavePosition(Me, 0, ctrlid)
        End If
    End Sub

    Private Sub frmUiWindow_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Focus()
    End Sub

    Private Sub frmUiWindow_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        ' Focus given to the form is passed on to the hosted control so that keyboard input
        ' reaches it.
        If m_PWCtrl IsNot Nothing Then CType(m_PWCtrl, Control).Focus()
    End Sub
End Class

''' <summary>
''' Modal wait dialog used while a project-node control unloads. ShowDialog starts with m_Cancel
''' True, and the first activation calls Unload on the control. If there is no control or Unload
''' returns False, the dialog closes at once with m_Cancel still True, so the caller cancels its own
''' close. If Unload returns True, the dialog stays open until UnloadForm (through the control's
''' OnUnload event) or OK sets m_Cancel to False. Only in that case does ShowDialog return True.
''' </summary>
Public Class frmUnloadControl
    Inherits System.Windows.Forms.Form

    Private m_Ctrl As IQuaneVelControl
    Private m_Activated As Boolean
    Private m_Cancel As Boolean
    Private m_Language As clsControlLanguageHelper


    Friend Sub UnloadForm()
        m_Cancel = False
        ' Repainting before closing lets the dialog's final state be drawn once before it
        ' disappears.
        Me.Refresh()
        Me.Close()
    End Sub

    Friend Function ShowDialog(ByVal ctrl As IQuaneVelControl, ByVal caption As String) As Boolean
        m_Ctrl = ctrl
        m_Activated = False
        m_Cancel = True
        txtDevice.Text = caption
        MyBase.ShowDialog(MainForm)

        Return Not m_Cancel
    End Function

    Public Sub New()
        InitializeComponent()
        Me.Font = New Font(SystemInformation.MenuFont, FontStyle.Regular)
        m_Language = New clsControlLanguageHelper(MainLanguage, Me, Nothing)
        m_Language.Update()
    End Sub

    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        ' Both OnShown and the platform's activation call this method. The flag makes Unload run
        ' only once per ShowDialog, even when activation fires again later.
        If m_Activated Then Exit Sub

        m_Activated = True

        If m_Ctrl Is Nothing Then
            Me.Close()
        ElseIf Not m_Ctrl.Unload() Then
            Me.Close()
        End If

        MyBase.OnActivated(e)
    End Sub


    ' Where the platform raises no activation for a new dialog, showing it starts the unload.
    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        OnActivated(e)
        MyBase.OnShown(e)
    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        m_Cancel = False
        Me.Close()
    End Sub

End Class


''' <summary>
''' Modal picker that lists every frmPWStdForm child window in PWPOWindowCol by caption. ShowDialog
''' returns the id chosen with OK or a double-click, or an empty string when the picker is cancelled
''' or closed.
''' </summary>
Friend Class frmWindowList
    Inherits System.Windows.Forms.Form

    Private m_ID As String

    Public Function ShowDialog() As String
        m_ID = ""
        MyBase.ShowDialog(MainForm)
        Return m_ID
    End Function

    Public Sub New()
        InitializeComponent()
        Me.Font = New Font(SystemInformation.MenuFont, FontStyle.Regular)
        ' m_Language is declared further down, but it is assigned here before SetLanguage uses it.
        m_Language = New clsControlLanguageHelper(MainLanguage, Me, Nothing)
        SetLanguage()
    End Sub

    Private m_Language As clsControlLanguageHelper

    Private Sub SetLanguage()

        m_Language.Update()

    End Sub


    Private Sub btCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btCancel.Click
        Me.Close()
    End Sub

    Private Sub btOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btOk.Click
        ' m_ID is passed for GetListItemData to fill. Whatever it holds after the dialog closes is
        ' what ShowDialog returns.
        clsListBox.GetListItemData(lstWindows, m_ID)
        Me.Close()
    End Sub


    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Dim i As Integer
        Dim ID As String

        Try

            TraceIn()

            Dim pwWin As PWID.IQuaneVelWindow
            ' PWPOWindowCol is walked from 1 to Count. Each child window is added with its
            ' caption, its index i and its descriptor id. Forms that are not children, and items
            ' that are not frmPWStdForm, are skipped.
            For i = 1 To PWPOWindowCol.Count
                If TypeOf PWPOWindowCol.Item(i) Is frmPWStdForm Then
                    Dim w As frmPWStdForm = CType(PWPOWindowCol.Item(i), frmPWStdForm)
                    If w.ChildWindow Then
                        pwWin = w
                        ID = CType(pwWin, PWID.IQuaneVelDescriptor).id
                        clsListBox.AddListItem(lstWindows, pwWin.Caption, i, ID)
                    End If
                End If
            Next i
            ' Preselecting the first entry lets OK return a window without a click. If the list is
            ' empty, nothing is selected.
            If lstWindows.Items.Count > 0 Then lstWindows.SelectedIndex = 0


            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        MyBase.OnLoad(e)
    End Sub

    Private Sub lstWindows_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstWindows.DoubleClick
        ' A double-click behaves exactly like OK.
        btOk_Click(btOk, New System.EventArgs)
    End Sub

End Class
