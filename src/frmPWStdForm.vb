' Hosts this form inside the main window as a docking content, a tab page or a classic MDI child,
' and relays its lifecycle to registered event sinks. The first Show reads control info from a
' registry path that depends on the Source type, builds a unique name and asks MainForm for a
' host; later Show calls only activate that host. Sinks are keyed by their descriptor id; they get
' OnLoad through a one-shot timer after the first activation, are asked UnloadValid before a
' close, and get OnUnload during Closing. Unload checks the sinks and then runs DoClose, either
' directly or posted to the loading thread; DoClose closes the form and removes it from its host.
' Caption and icon changes are copied to whichever host currently holds the form.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports PWID
Imports PWUtil4
Imports Crownwood.DotNetMagic.Menus
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Docking
Imports System.ComponentModel
Imports Microsoft.VisualBasic

''' <summary>
''' The form passes itself as the window argument to every sink callback, so sinks see it through
''' the window interfaces it implements.
''' </summary>
Public Class frmPWStdForm
  Implements IQuaneVelDescriptor
  Implements IQuaneVelInfomation
  Implements IQuaneVelWindow
  Implements IPWPOWindow

  'PWUtil4
  Private m_PWBase As clsPWBase
  ''' <summary>
  ''' m_PWBaseDesc and m_PWBaseInfo both refer to the one clsPWBase created in InitializeWindow,
  ''' seen through two interfaces; version, Company, CompanyIcon, the info Icon and Name are read
  ''' from it.
  ''' </summary>
  Private m_PWBaseDesc As IQuaneVelDescriptor
  Private m_PWBaseInfo As IQuaneVelInfomation
  Private m_UiTyp As QuaneVelEnumUserinterfaceType
  Private m_TypInfo As String
  Private m_Source As IQuaneVelDescriptor
  'var
  Private m_CallbackCol As Collection
  ''' <summary>
  ''' Set on the first Activated or Shown event so that later activations do not schedule OnLoad
  ''' again.
  ''' </summary>
  Private m_Initialized As Boolean
  ''' <summary>
  ''' Starts True, so a form that never loaded counts as closed; Load sets it False and Closed sets
  ''' it back to True, and DoClose reads it to decide whether to detach from the host.
  ''' </summary>
  Private m_bIsClosed As Boolean = True
  Private m_bIsLoaded As Boolean = False
  ''' <summary>
  ''' Reset by DoClose just before Close and set by the Closing handler, which lets DoClose tell
  ''' whether Closing actually ran.
  ''' </summary>
  Private m_bClosingRaised As Boolean
  Private m_MDIChild As frmMDIChild
  Private m_TabPage As Crownwood.DotNetMagic.Controls.TabPage
  Private m_Content As Crownwood.DotNetMagic.Docking.Content
  Private m_bIsDocking As Boolean = False
  ''' <summary>
  ''' pwsNone means no host is attached; Show only picks and creates a host while the style is
  ''' pwsNone.
  ''' </summary>
  Private m_CurPWWinStyle As PWWinStyle = PWWinStyle.pwsNone
  ''' <summary>
  ''' Filled on the first Show and reused by AttachToContent, so it is Nothing until Show has run
  ''' once.
  ''' </summary>
  Private m_ctrlinfo As ControlInfo
  '--- ExtendedProperties
  Private m_UniqueName As String
  Private m_DefaultMDISize As Size
  ' for QuaneVel 2.0 window
  Private m_QuaneVelWindow As Boolean
  Private m_ChildWindow As Boolean
  Private m_SaveSize As Boolean

  Private m_Caption As String
  Private m_CaptionPart1, m_CaptionPart2 As String
  ''' <summary>
  ''' Set by Unload once every sink has approved, so the Closing handler does not ask the sinks a
  ''' second time.
  ''' </summary>
  Private m_ValidatedFlag As Boolean
  Private m_Id As String
  ''' <summary>
  ''' Recorded in Load; Unload compares it with the calling thread to decide between a direct
  ''' DoClose and BeginInvoke.
  ''' </summary>
  Private m_Thread As Thread
  ''' <summary>
  ''' When set, Unload calls DoClose on the calling thread even if another thread loaded the form.
  ''' </summary>
  Private m_SynchronizedClose As Boolean = False
  ''' <summary>
  ''' Makes TriggerOnload schedule the OnLoad notifications at most once.
  ''' </summary>
  Private m_OnLoadTriggered As Boolean = False

  Friend WriteOnly Property SynchronizedClose() As Boolean
    Set(ByVal Value As Boolean)
      m_SynchronizedClose = Value
    End Set
  End Property

  Friend ReadOnly Property IsClosed() As Boolean
    Get
      Return m_bIsClosed
    End Get
  End Property

  Friend Overridable ReadOnly Property ControlId() As String
    Get
      Return Me.m_Id
    End Get
  End Property

  ''' <summary>
  ''' Reads and writes the state of the form that hosts this one (MDI child or floating docking
  ''' form), not necessarily this form itself.
  ''' </summary>
  Friend Property WindowState() As FormWindowState
    Set(ByVal Value As FormWindowState)
      Dim f As Form = Me.GetMyForm()
      f.WindowState = Value
    End Set
    Get
      Dim f As Form = Me.GetMyForm
      Return f.WindowState
    End Get
  End Property

  Friend ReadOnly Property MDIChild() As frmMDIChild
    Get
      Return m_MDIChild
    End Get
  End Property

  Friend ReadOnly Property TabPage() As Crownwood.DotNetMagic.Controls.TabPage
    Get
      Return m_TabPage
    End Get
  End Property

  Friend ReadOnly Property Content() As Crownwood.DotNetMagic.Docking.Content
    Get
      Return m_Content
    End Get
  End Property

  Friend ReadOnly Property IsDocking() As Boolean
    Get
      Return m_bIsDocking
    End Get
  End Property

  Friend ReadOnly Property CurrentPWWinStyle() As PWWinStyle
    Get
      Return m_CurPWWinStyle
    End Get
  End Property

  ''' <summary>
  ''' Copying the name to the docking content keeps the content's name equal to the one used to
  ''' restore its position.
  ''' </summary>
  Friend Property UniqueName() As String
    Set(ByVal Value As String)
      m_UniqueName = Value
      If Not m_Content Is Nothing Then
        m_Content.UniqueName = Value
      End If
    End Set
    Get
      Return m_UniqueName
    End Get
  End Property

  ''' <summary>
  ''' Enabling the timer defers the sink notifications to timLoad_Tick, which runs later from the
  ''' message loop instead of inside the activation handler.
  ''' </summary>
  Friend Sub TriggerOnload()
    If Not m_OnLoadTriggered Then
      m_OnLoadTriggered = True
      ' Trigger in timer!!!
      Me.timLoad.Enabled = True
    End If
  End Sub

  Friend Property QuaneVelWindow() As Boolean
    Set(ByVal Value As Boolean)
      m_QuaneVelWindow = Value
    End Set
    Get
      Return m_QuaneVelWindow
    End Get
  End Property

  Friend ReadOnly Property ChildWindow() As Boolean
    Get
      Return m_ChildWindow
    End Get
  End Property

  Friend Property SaveSize() As Boolean
    Set(ByVal Value As Boolean)
      m_SaveSize = Value
    End Set
    Get
      Return m_SaveSize
    End Get
  End Property

  Friend ReadOnly Property DefaultMDISize() As Size
    Get
      Return m_DefaultMDISize
    End Get
  End Property

  ''' <summary>
  ''' Chooses the MDI child first, then the form that holds the docking content's parent window, and
  ''' otherwise this form; a tab-page host falls through to this form.
  ''' </summary>
  Private Function GetMyForm() As Form
    Dim f As Form = Nothing
    If Not m_MDIChild Is Nothing Then
      f = m_MDIChild
    ElseIf Not m_Content Is Nothing AndAlso Not m_Content.ParentWindowContent Is Nothing Then
      f = CType(m_Content.ParentWindowContent, Control).FindForm
    End If
    If f Is Nothing Then
      f = Me
    End If
    Return f
  End Function

  '"PWWinStyle" classes implementation
  Friend Function DoClose() As Boolean
    ' A loaded form goes through Close and the Closing and Closed events; a form that never loaded
    ' is only disposed and, because IsClosed is still True, is detached and reported as closed.
    Dim bDoClose As Boolean = False

    Try
      TraceIn()

      If m_bIsLoaded Then
        m_bClosingRaised = False
        Me.Close()
        ' Mono ignores Close while another form is shown modally and raises nothing; the form is
        ' then closed as Close closes it.
        If Not m_bClosingRaised AndAlso Not IsDisposed Then
          Dim ce As New CancelEventArgs(False)
          OnClosing(ce)
          If Not ce.Cancel Then OnClosed(EventArgs.Empty) : Dispose()
        End If
      Else
        Me.Dispose()
      End If

      ' Only after a real close is each attached host removed and its field cleared, so a later
      ' Show would start again from pwsNone.
      If IsClosed Then
        bDoClose = True
        If Not Me.m_MDIChild Is Nothing Then
          MainForm.RemoveMDIChild(Me.m_MDIChild)
          Me.m_MDIChild = Nothing
        End If
        If Not Me.m_TabPage Is Nothing Then
          MainForm.RemoveTabPage(Me.m_TabPage)
          Me.m_TabPage = Nothing
        End If
        If Not Me.m_Content Is Nothing Then
          MainForm.RemoveContent(Me.m_Content)
          Me.m_Content = Nothing
        End If
        Me.m_bIsDocking = False
        Me.m_CurPWWinStyle = PWWinStyle.pwsNone
      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
    Return bDoClose
  End Function

  ''' <summary>
  ''' Shadows the base Icon so that setting it also updates the MDI child, tab page, docking content
  ''' and floating form.
  ''' </summary>
  Public Overloads Property Icon() As Icon
    Get
      Return MyBase.Icon
    End Get
    Set(ByVal Value As Icon)
      MyBase.Icon = Value
      UpdateIcon()
    End Set
  End Property

  Private Sub UpdateIcon()
    Try
      TraceIn()

      If Not Me.m_MDIChild Is Nothing Then
        Me.m_MDIChild.Icon = MyBase.Icon
      End If
      If Not m_TabPage Is Nothing Then
        m_TabPage.Icon = MyBase.Icon
      End If
      If Not m_Content Is Nothing Then
        If Not m_Content Is Nothing Then
          m_Content.Icon = MyBase.Icon
          If Not m_Content.ParentWindowContent Is Nothing Then
            Dim pwidform As Form = CType(m_Content.ParentWindowContent, Control).FindForm
            ' The main window is skipped, so a docked form never replaces the main window's icon.
            If Not pwidform Is Nothing AndAlso Not pwidform Is MainForm Then
              pwidform.Icon = MyBase.Icon
            End If
          End If
        End If
      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
  End Sub

  ''' <summary>
  ''' A new GUID becomes the id; the defaults are a child window that saves its size and is not
  ''' marked as a QuaneVel window.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    m_Id = clsGuid.GetGuid()
    m_QuaneVelWindow = False
    m_ChildWindow = True
    m_SaveSize = True
    Me.InitializeWindow()
  End Sub

  ''' <summary>
  ''' The caller supplies the id, which is also the ControlId used in the addin registry section in
  ''' Show.
  ''' </summary>
  Public Sub New(ByVal id As String)
    MyBase.New()
    m_Id = id
    m_QuaneVelWindow = False
    m_ChildWindow = True
    m_SaveSize = True
    Me.InitializeWindow()

  End Sub
  Public Sub New(ByVal id As String, ByVal quanevelwindow As Boolean, ByVal childwindow As Boolean, ByVal savesize As Boolean)
    MyBase.New()
    m_Id = id
    m_QuaneVelWindow = quanevelwindow
    m_ChildWindow = childwindow
    m_SaveSize = savesize
    Me.InitializeWindow()

  End Sub


  ''' <summary>
  ''' The base object and the sink collection exist before InitializeComponent, and the font is then
  ''' replaced with a regular-style copy of the system menu font.
  ''' </summary>
  Private Sub InitializeWindow()
    m_PWBase = New clsPWBase
    m_PWBaseDesc = m_PWBase
    m_PWBaseInfo = m_PWBase
    m_CallbackCol = New Collection

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
    ' change Font
    Font = New Font( _
        SystemInformation.MenuFont.FontFamily, _
        SystemInformation.MenuFont.SizeInPoints, _
        FontStyle.Regular, GraphicsUnit.Point)

  End Sub

  ''' <summary>
  ''' Dock is cleared before MainForm removes the MDI child, and the style goes back to pwsNone so a
  ''' later Show picks a host again.
  ''' </summary>
  Public Sub DetachFromMDIChild()
    Me.Dock = DockStyle.None
    MainForm.RemoveMDIChild(m_MDIChild)
    m_MDIChild = Nothing
    m_CurPWWinStyle = PWWinStyle.pwsNone
  End Sub

  ''' <summary>
  ''' The style changes only if MainForm returns a child; otherwise it keeps its previous value.
  ''' </summary>
  Public Sub AttachToMDIChild()
    ' Attach
    m_MDIChild = MainForm.AddMDIChild(Me, Me.UniqueName, m_Caption, MyBase.Icon, m_DefaultMDISize)
    ' Update
    UpdateTitle()
    UpdateIcon()
    If Not m_MDIChild Is Nothing Then
      m_CurPWWinStyle = PWWinStyle.pwsClassicMDI
    End If
  End Sub

  Public Sub DetachFromTabPage()
    MainForm.RemoveTabPage(m_TabPage)
    m_TabPage = Nothing
    m_CurPWWinStyle = PWWinStyle.pwsNone
  End Sub

  ''' <summary>
  ''' As with the MDI child, the style becomes pwsTabbedMDI only when MainForm returns a tab page.
  ''' </summary>
  Public Sub AttachToTabPage()
    ' Attach
    m_TabPage = MainForm.AddTabPage(Me, Me.UniqueName, m_Caption, MyBase.Icon, m_DefaultMDISize)
    ' Update
    UpdateTitle()
    UpdateIcon()
    If Not m_TabPage Is Nothing Then
      m_CurPWWinStyle = PWWinStyle.pwsTabbedMDI
    End If
  End Sub

  Public Sub DetachFromContent()
    MainForm.RemoveContent(m_Content)
    m_Content = Nothing
    m_CurPWWinStyle = PWWinStyle.pwsNone
  End Sub

  ''' <summary>
  ''' Uses the control info from the first Show, so calling it before Show passes Nothing to
  ''' AddContent.
  ''' </summary>
  Public Sub AttachToContent()
    ' Attach
    m_Content = MainForm.AddContent(Me, m_ctrlinfo, Me.UniqueName, m_Caption, MyBase.Icon)
    ' Update
    UpdateTitle()
    UpdateIcon()
    If Not m_Content Is Nothing Then
      m_CurPWWinStyle = PWWinStyle.pwsDocking
    End If
  End Sub

  Public WriteOnly Property TypInfo() As String Implements IPWPOWindow.TypInfo
    Set(ByVal Value As String)
      m_TypInfo = Value
    End Set
  End Property

  Public Property UiTyp() As PWID.QuaneVelEnumUserinterfaceType Implements IPWPOWindow.UiTyp, PWID.IQuaneVelWindow.UiTyp
    Get
      Return m_UiTyp
    End Get
    Private Set(ByVal Value As PWID.QuaneVelEnumUserinterfaceType)
      m_UiTyp = Value
    End Set
  End Property

  Public Property Source() As PWID.IQuaneVelDescriptor Implements PWID.IQuaneVelWindow.Source, IPWPOWindow.Source
    Get
      Return m_Source
    End Get
    Set(ByVal Value As PWID.IQuaneVelDescriptor)
      m_Source = Value
    End Set
  End Property

  Public Overridable ReadOnly Property id() As String Implements PWID.IQuaneVelDescriptor.id
    Get
      Return Me.m_Id
    End Get
  End Property

  Public Overridable ReadOnly Property typ() As PWID.QuaneVelEnumObjectTyp Implements PWID.IQuaneVelDescriptor.typ
    Get
      Return QuaneVelEnumObjectTyp.QuaneVelEnumObjectTypPaCtrl
    End Get
  End Property

  Public Overridable ReadOnly Property version() As String Implements PWID.IQuaneVelDescriptor.version
    Get
      Return m_PWBaseDesc.version
    End Get
  End Property

  Public Overridable ReadOnly Property Company() As String Implements PWID.IQuaneVelInfomation.Company
    Get
      Return Me.m_PWBaseInfo.Company
    End Get
  End Property

  Public Overridable ReadOnly Property CompanyIcon() As System.Drawing.Icon Implements PWID.IQuaneVelInfomation.CompanyIcon
    Get
      Return Me.m_PWBaseInfo.CompanyIcon
    End Get
  End Property

  Public Overridable ReadOnly Property Description() As String Implements PWID.IQuaneVelInfomation.Description
    Get
      Return "QuaneVel 3.0 Window"
    End Get
  End Property

  Private ReadOnly Property InfoIcon() As System.Drawing.Icon Implements PWID.IQuaneVelInfomation.Icon
    Get
      Return Me.m_PWBaseInfo.Icon
    End Get
  End Property

  Public Overridable ReadOnly Property InfoName() As String Implements PWID.IQuaneVelInfomation.Name
    Get
      Return Me.m_PWBaseInfo.Name
    End Get
  End Property

  ''' <summary>
  ''' The sink must also implement IQuaneVelDescriptor. Its id is the collection key. A failed
  ''' cast goes to the outer catch and returns False. A duplicate id is ignored silently, so the
  ''' first sink stays registered and True is still returned.
  ''' </summary>
  Public Overridable Function AddEventSink(ByVal sink As PWID.IQuaneVelWindowEvents) As Boolean Implements PWID.IQuaneVelWindow.AddEventSink
    Dim raise As Boolean = False

    Try
      TraceIn()
      Dim desc As IQuaneVelDescriptor
      desc = CType(sink, IQuaneVelDescriptor)
      Try
        Me.m_CallbackCol.Add(sink, desc.id)
      Catch ex As Exception
      End Try

      raise = True
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

    Return raise

  End Function

  ''' <summary>
  ''' Returns False when the id is not in the collection, because Collection.Remove throws for an
  ''' unknown key, and also when the sink is not a descriptor.
  ''' </summary>
  Public Overridable Function RemoveEventSink(ByVal sink As PWID.IQuaneVelWindowEvents) As Boolean Implements PWID.IQuaneVelWindow.RemoveEventSink
    Dim raise As Boolean = False

    Try
      TraceIn()
      Dim desc As IQuaneVelDescriptor
      desc = CType(sink, IQuaneVelDescriptor)
      Try
        Me.m_CallbackCol.Remove(desc.id)
        raise = True
      Catch ex As Exception
        raise = False
      End Try
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
    Return raise
  End Function

  Public Overridable Property Caption() As String Implements PWID.IQuaneVelWindow.Caption
    Get
      Return m_Caption
    End Get
    Set(ByVal Value As String)
      m_Caption = Value
      Me.Text = Value
    End Set
  End Property

  Public Overridable Property Language() As Integer Implements PWID.IQuaneVelWindow.Language
    Get
    End Get
    Set(ByVal Value As Integer)
    End Set
  End Property

  ''' <summary>
  ''' Does nothing unless this is a child window and MainForm exists; the Source must already be
  ''' set, because the first call reads its typ and id.
  ''' </summary>
  Public Overridable Sub Show() Implements PWID.IQuaneVelWindow.Show
    Try
      TraceIn()
      Dim RegRoot As String
      RegRoot = QuaneVel.LocalMachineRegistryPath
      Try
        If ChildWindow And Not MainForm Is Nothing Then
          If (Me.m_CurPWWinStyle) = PWWinStyle.pwsNone Then
            ' only first time
            ' Evalute control info
            m_ctrlinfo = New ControlInfo(False)
            ' An addin reads its settings under its own registry base and section plus the
            ' ControlId; a PaCtrl reads under the local machine path with UiTypInfo. Any other
            ' type leaves the control info as constructed.
            If Source.typ = QuaneVelEnumObjectTyp.QuaneVelEnumObjectTypAddin Then
              Dim addin As clsAddinWrapper

              ' An unknown addin id yields Nothing here, and the control info is then left
              ' unevaluated.
              addin = CType(ADDINCol.Item(Source.id, Nothing), clsAddinWrapper)
              If Not addin Is Nothing Then
                m_ctrlinfo.Evaluate(addin.AddinDesc.RegBasePath & "\PWADDIN", _
                                    String.Concat(addin.AddinDesc.RegSection, "\Controls\", Me.ControlId))
              End If
            ElseIf Source.typ = QuaneVelEnumObjectTyp.QuaneVelEnumObjectTypPaCtrl Then
              m_ctrlinfo.Evaluate(RegRoot & CREGPWPO, _
                                  String.Concat("Controls\", Me.UiTypInfo))
            End If
            ' Important for restoring position
            Me.UniqueName = modWindow.BuildUniqueName(Source.id, UiTyp, UiTypInfo)
            ' Dockable controls become docking content; the rest become a tab page when MainForm
            ' uses tabbed MDI, and a classic MDI child otherwise.
            If m_ctrlinfo.IsDockable Then
              m_bIsDocking = True
              m_Content = MainForm.AddContent(Me, m_ctrlinfo, Me.UniqueName, m_Caption, MyBase.Icon)
              If Not m_Content Is Nothing Then
                m_CurPWWinStyle = PWWinStyle.pwsDocking
              End If
            Else
              m_bIsDocking = False
              If MainForm.TabbedMDI Then
                m_TabPage = MainForm.AddTabPage(Me, Me.UniqueName, m_Caption, MyBase.Icon, m_DefaultMDISize)
                If Not m_TabPage Is Nothing Then
                  m_CurPWWinStyle = PWWinStyle.pwsTabbedMDI
                End If
              Else
                m_MDIChild = MainForm.AddMDIChild(Me, Me.UniqueName, m_Caption, MyBase.Icon, m_DefaultMDISize)
                If Not m_MDIChild Is Nothing Then
                  m_CurPWWinStyle = PWWinStyle.pwsClassicMDI
                End If
              End If
            End If
            ' Update
            UpdateTitle()
            UpdateIcon()
          End If
          ' Runs on every call, so a repeated Show brings the existing host to the front.
          Select Case m_CurPWWinStyle
            Case PWWinStyle.pwsDocking
              MainForm.ActivateContent(m_Content)
            Case PWWinStyle.pwsTabbedMDI
              MainForm.ActivateTabPage(m_TabPage)
            Case PWWinStyle.pwsClassicMDI
              MainForm.ActivateMDIChild(m_MDIChild)
          End Select
        End If
      Catch ex As Exception
        ' Any failure while placing the window is swallowed apart from a debug assertion, and Show
        ' returns normally.
        Debug.Assert(False)
      End Try
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Nothing converts to the enum's zero value.
  ''' </summary>
  Public Overridable ReadOnly Property WindowTyp() As PWID.QuaneVelEnumWindowTyp Implements PWID.IQuaneVelWindow.Typ
    Get
      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' Lets BeginInvoke run DoClose on the thread that owns the form.
  ''' </summary>
  Private Delegate Function DoCloseDelegate() As Boolean

  ''' <summary>
  ''' The first sink that refuses ends the call with False before any close, and the sinks after it
  ''' are not asked.
  ''' </summary>
  Public Overridable Function Unload() As Boolean Implements PWID.IQuaneVelWindow.Unload
    Dim ok As Boolean = False

    Try
      Dim iCount As Long
      Dim cb As IQuaneVelWindowEvents
      For iCount = 1 To m_CallbackCol.Count
        cb = CType(m_CallbackCol.Item(iCount), IQuaneVelWindowEvents)
        If Not cb.UnloadValid(Me) Then
          Return False
        End If
      Next
      m_ValidatedFlag = True
      ' DoClose runs directly on the thread that loaded the form, for a form never loaded, or when
      ' the caller has set SynchronizedClose. Otherwise it is posted with BeginInvoke and True is
      ' returned before the close has happened, so the result does not mean the form is closed.
      If m_Thread Is Thread.CurrentThread Or m_Thread Is Nothing Or m_SynchronizedClose Then
        ok = DoClose()
      Else
        '  Thread is not the same as the running of this form
        Me.BeginInvoke(New frmPWStdForm.DoCloseDelegate(AddressOf DoClose))
        ok = True
      End If
    Catch ex As Exception
      ' After an exception the flag is cleared so that a later Closing asks the sinks again, and
      ' False is returned.
      m_ValidatedFlag = False
    End Try
    Return ok
  End Function

  ReadOnly Property UiTypInfo() As String Implements PWID.IQuaneVelWindow.UiTypInfo
    Get
      Return m_TypInfo
    End Get
  End Property

  Public Overridable Function OnProgress(ByVal progress As Single, ByVal state As String) As Boolean Implements PWID.IQuaneVelWindow.OnProgress
    Return False
  End Function

  ''' <summary>
  ''' Load marks the form as open and loaded, which makes DoClose take the Close path.
  ''' </summary>
  Private Sub frmPWStdForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' store the thread for calling BeginInvoke
    Me.m_Thread = Thread.CurrentThread
    ' Set the closed state to False
    Me.m_bIsClosed = False
    ' Set the loaded state to true
    Me.m_bIsLoaded = True

  End Sub

  Private Delegate Sub OnLoadDelegate(ByVal wnd As IQuaneVelWindow)

  ''' <summary>
  ''' Only the first activation (or first showing, where the platform raises no activation) starts
  ''' the load notification. Later activations, for example after switching tabs, return early.
  ''' </summary>
  Private Sub frmPWStdForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.Shown
    If m_Initialized Then
      Return
    End If
    m_Initialized = True
    TriggerOnload()
  End Sub

  ''' <summary>
  ''' Marks that Closing ran, for DoClose. A close that did not come through Unload, such as the
  ''' user closing the window, asks every sink first; the first refusal cancels the close. Once the
  ''' close goes ahead, every sink receives OnUnload.
  ''' </summary>
  Private Sub frmPWStdForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    Dim iCount As Long
    Dim cb As IQuaneVelWindowEvents
    m_bClosingRaised = True
    If Not m_ValidatedFlag Then
      For iCount = 1 To m_CallbackCol.Count
        cb = CType(m_CallbackCol.Item(iCount), IQuaneVelWindowEvents)
        If Not cb.UnloadValid(Me) Then
          e.Cancel = True
          Return
        End If
      Next
    End If
    For iCount = 1 To m_CallbackCol.Count
      cb = CType(m_CallbackCol.Item(iCount), IQuaneVelWindowEvents)
      cb.OnUnload(Me)
    Next

  End Sub

  ''' <summary>
  ''' DoClose checks this flag right after Close to decide whether to detach from the host.
  ''' </summary>
  Private Sub frmPWStdForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
    ' Set the closed state to true
    m_bIsClosed = True
  End Sub

  '-- General Handler
  Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
    ' The Caption setter assigns Text, so a caption change from either route ends here and reaches
    ' the host.
    m_Caption = Me.Text
    UpdateTitle()
  End Sub

  ''' <summary>
  ''' A tab page gets no title directly; MainForm.ShrinkTabPages is called instead. Docking content
  ''' gets both its short and full title, and a floating parent form other than the main window gets
  ''' the caption as its text.
  ''' </summary>
  Private Sub UpdateTitle()
    Try
      TraceIn()

      If Not Me.m_MDIChild Is Nothing Then
        Me.m_MDIChild.Text = m_Caption
      End If
      If Not m_TabPage Is Nothing Then
        MainForm.ShrinkTabPages()
      End If
      If Not m_Content Is Nothing Then
        m_Content.Title = m_Caption
        m_Content.FullTitle = m_Caption
        If Not m_Content.ParentWindowContent Is Nothing Then
          Dim pwidform As Form = CType(m_Content.ParentWindowContent, Control).FindForm
          If Not pwidform Is Nothing AndAlso Not pwidform Is MainForm Then
            pwidform.Text = m_Caption
          End If
        End If
      End If

      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Only stores the two parts, which GetCaptionParts reads back; it always returns True.
  ''' </summary>
  Public Function SetCaptionParts(ByVal sPart1 As String, ByVal sPart2 As String) As Boolean
    m_CaptionPart1 = sPart1
    m_CaptionPart2 = sPart2
    Return True
  End Function


  ''' <summary>
  ''' Returns True when at least one part is non-empty. For example, "A" and Nothing give sPart1
  ''' "A", sPart2 "" and True, while two empty parts leave both outputs "" and return False.
  ''' </summary>
  Public Function GetCaptionParts(ByRef sPart1 As String, ByRef sPart2 As String) As Boolean
    Dim bReturn As Boolean = False

    sPart1 = ""
    sPart2 = ""

    Dim iPart1 As Integer
    Dim iPart2 As Integer
    If IsNothing(m_CaptionPart1) OrElse m_CaptionPart1.Length <= 0 Then
      iPart1 = 0
    Else
      iPart1 = 1
    End If
    If IsNothing(m_CaptionPart2) OrElse m_CaptionPart2.Length <= 0 Then
      iPart2 = 0
    Else
      iPart2 = 1
    End If

    ' Each flag is 0 or 1, so the bitwise Or is nonzero exactly when at least one part has text.
    If (iPart1 Or iPart2) Then
      If Not IsNothing(m_CaptionPart1) Then
        sPart1 = m_CaptionPart1
      End If
      If Not IsNothing(m_CaptionPart2) Then
        sPart2 = m_CaptionPart2
      End If
      bReturn = True
    End If

    Return bReturn
  End Function


  ''' <summary>
  ''' The timer is disabled before any sink runs, so each enabling leads to one round of OnLoad
  ''' calls in collection order.
  ''' </summary>
  Private Sub timLoad_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timLoad.Tick
    Try
      TraceIn()
      Me.timLoad.Enabled = False

      If Not Me.m_CallbackCol Is Nothing Then

        Dim iCount As Long
        Dim cb As IQuaneVelWindowEvents
        For iCount = 1 To m_CallbackCol.Count
          cb = CType(m_CallbackCol.Item(iCount), IQuaneVelWindowEvents)
          cb.OnLoad(Me)
        Next
      End If
      TraceOut()
    Catch ex As Exception
      ShowExeption(ex)
    End Try

  End Sub

  ''' <summary>
  ''' The value records which MainForm host currently holds the form, and Show's Select Case
  ''' activates the matching one.
  ''' </summary>
  Public Enum PWWinStyle
    pwsNone = 0
    pwsClassicMDI = 1
    pwsTabbedMDI = 2
    pwsDocking = 3
  End Enum

End Class 'frmPWStdForm
