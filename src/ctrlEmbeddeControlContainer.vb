' Hosts one user-interface control, found by prog id for a source descriptor, inside a window that
' the program addresses through IQuaneVelWindow. The expected order is construction, then
' LoadPWControl to create and dock the control, then Show. Closing goes through Unload: every
' registered sink may veto, then the hosted control is asked (through a confirmation dialog when
' the source is a project node), and only then is every sink told and the window removed from the
' kernel. Sinks live in m_CallbackCol, keyed by their descriptor id, and OnUnload lets the hosted
' control force its own removal.
Option Explicit On 

Imports PWID.QuaneVelEnumWindowTyp
Imports PWID.QuaneVelEnumUserinterfaceType

Public Class ctrlEmbeddeControlContainer
  Implements PWID.IQuaneVelWindow
  Implements PWID.IQuaneVelControlEvents, PWID.IQuaneVelInfomation

  Public Sub New(ByVal source As PWID.IQuaneVelDescriptor, ByVal uityp As PWID.QuaneVelEnumUserinterfaceType, ByVal uitypinfo As String)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
    m_CallbackCol = New PWUtil4.clsCollection
    m_Source = source
    m_UiTyp = uityp
    m_UiTypInfo = uitypinfo

  End Sub

  ''' <summary>
  ''' Window event sinks, keyed by each sink's descriptor id; Unload walks over copies of this
  ''' collection.
  ''' </summary>
  Private m_CallbackCol As PWUtil4.clsCollection

    ''' <summary>
    ''' Holds the confirmation dialog that Unload shows, so OnUnload can close and dispose it.
    ''' </summary>
    Private m_UnloadControlWindow As frmUnloadControl = Nothing

#Region " IQuaneVelControlEvents Implementation "

  Private m_Source As PWID.IQuaneVelDescriptor
  Private m_UiTyp As PWID.QuaneVelEnumUserinterfaceType
  Private m_UiTypInfo As String
    ''' <summary>
    ''' The hosted control: Nothing until LoadPWControl succeeds, and Nothing again once it is
    ''' unloaded or removed.
    ''' </summary>
    Private m_PWCtrl As PWID.IQuaneVelControl

  ''' <summary>
  ''' Called by the hosted control to leave. It closes any pending confirmation dialog and removes
  ''' the control from the window, without calling the control's own Unload or notifying the sinks.
  ''' </summary>
  Public Sub OnUnload() Implements PWID.IQuaneVelControlEvents.OnUnload
        If m_UnloadControlWindow IsNot Nothing Then
            m_UnloadControlWindow.UnloadForm()
            m_UnloadControlWindow.Dispose()
            m_UnloadControlWindow = Nothing
        End If

        If m_PWCtrl IsNot Nothing Then
            Me.Controls.Remove(CType(m_PWCtrl, System.Windows.Forms.Control))
            m_PWCtrl = Nothing
        End If
  End Sub

#End Region

#Region "IQuaneVelDescriptor-Implementation"

  Private m_Id As String
  Private m_Text As String

  Public Overridable ReadOnly Property id() As String Implements PWID.IQuaneVelDescriptor.id
    Get
      ' The GUID is made on first read and kept, so every later read returns the same id.
      If m_Id = "" Then
        m_Id = PWUtil4.clsGuid.GetGuid
      End If
      id = m_Id
    End Get
  End Property

  Public Overridable ReadOnly Property typ() As PWID.QuaneVelEnumObjectTyp Implements PWID.IQuaneVelDescriptor.typ
    Get
      typ = PWID.QuaneVelEnumObjectTyp.Window
    End Get
  End Property

  Public Overridable ReadOnly Property version() As String Implements PWID.IQuaneVelDescriptor.Version
    Get
      Dim asm As Reflection.Assembly
      ' The version of this component's own assembly, whoever reads it.
      asm = Reflection.Assembly.GetExecutingAssembly
      version = asm.GetName.Version.ToString
    End Get
  End Property

  Public Overridable ReadOnly Property Company() As String Implements PWID.IQuaneVelInfomation.Company
    Get
      Company = "QuaneVel Consrtium e.V."
    End Get
  End Property

  Public Overridable ReadOnly Property CompanyIcon() As System.Drawing.Icon Implements PWID.IQuaneVelInfomation.CompanyIcon
    Get
      CompanyIcon = Nothing
    End Get
  End Property

  Public Overridable ReadOnly Property Description() As String Implements PWID.IQuaneVelInfomation.Description
    Get
      Description = "QuaneVel 3.0 General object"
    End Get
  End Property

  Public Overridable ReadOnly Property Icon() As System.Drawing.Icon Implements PWID.IQuaneVelInfomation.Icon
    Get
      Icon = Nothing
    End Get
  End Property

  Public Overridable ReadOnly Property Name() As String Implements PWID.IQuaneVelInfomation.Name
    Get
      Name = CDEFAULTPWNAME
    End Get
  End Property

  Public Overridable Function AddEventSink(ByVal sink As PWID.IQuaneVelWindowEvents) As Boolean Implements PWID.IQuaneVelWindow.AddEventSink
    Dim winsink As PWID.IQuaneVelDescriptor
    Try
      TraceIn()
      ' A sink must also implement IQuaneVelDescriptor, and its id is the collection key. A failed
      ' cast is reported and the result stays False.
      winsink = CType(sink, PWID.IQuaneVelDescriptor)
      ' Whether a second sink with an id already present is accepted is decided by
      ' clsCollection.Add, whose result is returned as is.
      AddEventSink = m_CallbackCol.Add(sink, winsink.id)
      TraceOut()
    Catch exp As Exception
      ShowExeption(exp)
    End Try
  End Function

  Public Overridable Function RemoveEventSink(ByVal sink As PWID.IQuaneVelWindowEvents) As Boolean Implements PWID.IQuaneVelWindow.RemoveEventSink
    Dim winsink As PWID.IQuaneVelDescriptor
    Try
      TraceIn()
      winsink = CType(sink, PWID.IQuaneVelDescriptor)
      ' The sink is found by its id, not by reference, so any object with the same descriptor id
      ' removes the registered one.
      RemoveEventSink = m_CallbackCol.Remove(winsink.id)
      TraceOut()
    Catch exp As Exception
      ShowExeption(exp)
    End Try
  End Function

  ''' <summary>
  ''' The value is only stored here; the unload dialog is titled with the control's Text, not with
  ''' this value.
  ''' </summary>
  Public Overridable Property Caption() As String Implements PWID.IQuaneVelWindow.Caption
        Get
            Return m_Text
        End Get
        Set(ByVal Value As String)
            m_Text = Value
        End Set
    End Property

  Public Overridable ReadOnly Property Source() As PWID.IQuaneVelDescriptor Implements PWID.IQuaneVelWindow.Source
    Get
        Return m_Source
    End Get
  End Property

  Public Overridable Property Language() As Integer Implements PWID.IQuaneVelWindow.Language
    Get
    End Get
    Set(ByVal Value As Integer)
    End Set
  End Property

  Public Overridable Sub Show() Implements PWID.IQuaneVelWindow.Show
    ' Showing only repaints the container.
    Refresh()
  End Sub

  Public Overridable ReadOnly Property WindowTyp() As PWID.QuaneVelEnumWindowTyp Implements PWID.IQuaneVelWindow.Typ
        Get
            WindowTyp = ComponentDisplay
        End Get
  End Property

  ''' <summary>
  ''' Returns True when the window goes away or is already disposed, and False when a sink or the
  ''' hosted control declines, or when an exception is reported.
  ''' </summary>
  Public Overridable Function Unload() As Boolean Implements PWID.IQuaneVelWindow.Unload
    Unload = False
    Try
      TraceIn()
      If Not (Me.IsDisposed = True) Then
        Unload = True
        ' A copy is walked so that a sink adding or removing sinks inside its callback cannot
        ' shift the loop. The first Nothing entry ends the walk, and the first sink answering
        ' False vetoes the unload.
        Dim callcol As PWUtil4.clsCollection = CType(m_CallbackCol.Clone, PWUtil4.clsCollection)
        For i As Long = 1 To callcol.Count
          Dim iwindowevent As PWID.IQuaneVelWindowEvents = CType(callcol.Item(i), PWID.IQuaneVelWindowEvents)
          If iwindowevent Is Nothing Then Exit For
          If Not iwindowevent.UnloadValid(Me) Then
            Unload = False
            Exit For
          End If
        Next

        If Unload = True Then
                If m_PWCtrl IsNot Nothing Then
                    If TypeOf m_Source Is PWID.IQuaneVelProjectNode Then
                        ' Kept in the field while the dialog is up so that OnUnload can close it;
                        ' Using disposes it once ShowDialog returns its answer.
                        m_UnloadControlWindow = New frmUnloadControl
                        Using (m_UnloadControlWindow)
                            Unload = m_UnloadControlWindow.ShowDialog(m_PWCtrl, Me.Text)
                        End Using
                    Else
                        ' Other sources ask the control directly, without a dialog.
                        Unload = m_PWCtrl.Unload
                    End If
                    If Unload = True Then
                        ' The control leaves the window only after it has agreed, so a refusal
                        ' keeps it hosted and usable.
                        Me.Controls.Remove(CType(m_PWCtrl, System.Windows.Forms.Control))
                        m_PWCtrl = Nothing
                    End If
                End If

                ' A hosted control or a user that declines keeps the window: no sink hears of it.
                If Unload = True Then
                    ' Copied again because the sinks may have changed during the veto round.
                    callcol = CType(m_CallbackCol.Clone, PWUtil4.clsCollection)
                    For i As Long = 1 To callcol.Count
                        Dim iwindowevent As PWID.IQuaneVelWindowEvents = CType(callcol.Item(i), PWID.IQuaneVelWindowEvents)
                        If iwindowevent Is Nothing Then Exit For
                        iwindowevent.OnUnload(Me)
                    Next

                    ' Removes the window from the kernel by its id, after every sink has been
                    ' told.
                    PWPOPrivUiKernel.RemoveWindow(m_Id)
                End If
            End If
      Else
        Unload = True
      End If
      TraceOut()
    Catch exp As Exception
      ShowExeption(exp)
    End Try
  End Function

#End Region

#Region " IQuaneVelControlEvents "

    ''' <summary>
    ''' These are fixed values reported to the hosted control; the uityp and uitypinfo given to New
    ''' go to GetUserInterfaceProgId and Initialise instead.
    ''' </summary>
    Public ReadOnly Property UiTypInfo() As String Implements PWID.IQuaneVelControlEvents.UiTypInfo
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property UiTyp() As PWID.QuaneVelEnumUserinterfaceType Implements PWID.IQuaneVelControlEvents.UiTyp
        Get
            Return PWID.QuaneVelEnumUserinterfaceType.EmbeddedObject
        End Get
    End Property

    Public Overridable Function OnProgress(ByVal progress As Single, ByVal state As String) As Boolean Implements PWID.IQuaneVelControlEvents.OnProgress
        ' Every progress report is accepted and otherwise ignored.
        OnProgress = True
    End Function
#End Region

    ''' <summary>
    ''' Returns True only when a prog id is found, the object loads as an IQuaneVelControl and its
    ''' Initialise succeeds. Otherwise m_PWCtrl is left Nothing and the window stays empty.
    ''' </summary>
    Public Function LoadPWControl() As Boolean
        Dim usercontrol_progid As String
        LoadPWControl = False
        usercontrol_progid = modUseCase.GetUserInterfaceProgId(m_Source, m_UiTyp, m_UiTypInfo, PWID.QuaneVelEnumWindowDisplayTyp.FactoryDefault, False)
        If usercontrol_progid <> "" Then
            Dim progid_subtype As String
            Dim progid_sub As String
            progid_subtype = ""
            ' A "|" or "." in the prog id makes NextString split it, and the results go to
            ' LoadObject as separate arguments; without those characters the arguments stay empty.
            If InStr(usercontrol_progid, "|") > 0 Then
                progid_subtype = PWUtil4.clsStringUtil.NextString(usercontrol_progid, "|", "", False)
            End If

            progid_sub = ""
            If InStr(usercontrol_progid, ".") > 0 Then
                progid_sub = PWUtil4.clsStringUtil.NextString(usercontrol_progid, ".", "", False)
            End If
            m_PWCtrl = CType(LoadObject(progid_subtype, usercontrol_progid, progid_sub, "IQuaneVelControl", "Window", m_Source), PWID.IQuaneVelControl)
            If m_PWCtrl IsNot Nothing Then
                ' Me is handed over as the control's IQuaneVelControlEvents partner, together with
                ' the same source and interface type used to find the prog id.
                If m_PWCtrl.Initialise(Me, m_Source, m_UiTyp, m_UiTypInfo) Then
                    Dim winctrl As System.Windows.Forms.Control
                    Me.Controls.Add(CType(m_PWCtrl, System.Windows.Forms.Control))
                    winctrl = CType(m_PWCtrl, System.Windows.Forms.Control)
                    ' The client area first takes the control's own size, then Dock Fill makes the
                    ' control follow later resizing; for example, a 400 by 300 control opens a 400
                    ' by 300 client area.
                    Me.ClientSize = New System.Drawing.Size(winctrl.Width, winctrl.Height)
                    With winctrl
                        .Top = 0
                        .Left = 0
                        .Dock = System.Windows.Forms.DockStyle.Fill
                    End With
                    LoadPWControl = True
                Else
                    m_PWCtrl = Nothing
                End If
            End If
        End If
    End Function

End Class
