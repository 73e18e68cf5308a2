' Hosts the project window: it loads the control of each user-interface add-in into panelData, and
' gives each control its own tab page when more than one such add-in exists. The loaded controls
' and their add-ins are kept in two collections that share the same order. SetLanguage walks both
' collections together to push the selected language into each control and to caption each tab
' page. The constructor loads the add-ins after InitializeComponent, then registers the form for
' kernel, project and language notifications. The kernel and project event handlers only trace
' their calls, and the validation functions approve requests unless tracing throws.
Imports System.Windows.Forms
Imports PWUtil4
Partial Friend Class frmProject
    Inherits frmPWStdForm
    Implements PWID.IQuaneVelControlEvents
    Implements PWID.IQuaneVelKernelEvents
    Implements PWID.IQuaneVelProjectEvents
    Implements IPWLanguage


    ''' <summary>
    ''' Reports the constant CCLASSID_WND_PROJECT as this window's control id, overriding the base
    ''' form's value.
    ''' </summary>
    Friend Overrides ReadOnly Property ControlId() As String
        Get
            Return CCLASSID_WND_PROJECT
        End Get
    End Property

    ''' <summary>
    ''' Loaded add-in controls as a 1-based VB Collection, in the order they were added to the panel
    ''' or tab control.
    ''' </summary>
    Private m_CtrlCol As Collection
    ''' <summary>
    ''' Add-ins that own the controls in m_CtrlCol, at the same positions, so item n here belongs to
    ''' control n there.
    ''' </summary>
    Private m_AddinCol As clsCollection
    ''' <summary>
    ''' Stays Nothing unless LoadAddins counted more than one user-interface add-in.
    ''' </summary>
    Friend tabData As TabControl
#Region "Language"
    ''' <summary>
    ''' Gives each loaded control the selected LCID and, in tab layout, captions its tab page. It
    ''' relies on m_CtrlCol, m_AddinCol and the tab pages all having been filled in the same order
    ''' by LoadAddins.
    ''' </summary>
    Private Sub SetLanguage()
        Dim ctrlLoop As Integer
        Dim aID As PWID.IQuaneVelAddinKernel
        Dim ctrlcurr As PWID.IQuaneVelControl
        Dim ctrlName As String

        For ctrlLoop = 1 To m_CtrlCol.Count
            ctrlcurr = CType(m_CtrlCol.Item(ctrlLoop), PWID.IQuaneVelControl)
            ctrlcurr.Language = MainLanguage.SelectedLCID

            If tabData IsNot Nothing Then
                ' The add-in is only needed for the tab caption, so it is read only when tabs
                ' exist.
                aID = CType(m_AddinCol.Item(ctrlLoop), PWID.IQuaneVelAddinKernel)

                ' Name Laden
                ctrlName = ""
                ' Versuchen den Namen vom Ctrl zu holen
                If TypeOf ctrlcurr Is PWID.IQuaneVelInfomation Then
                    ctrlName = CType(ctrlcurr, PWID.IQuaneVelInfomation).Name
                    ' The default name counts as no name, so the search falls through to the
                    ' add-in and then to the type name.
                    If ctrlName = CDEFAULTPWNAME Then
                        ctrlName = ""
                    End If
                End If

                ' Versuchen den Namen vom Addin zu holen
                If ctrlName = "" Then
                    If TypeOf aID Is PWID.IQuaneVelInfomation Then
                        ctrlName = CType(aID, PWID.IQuaneVelInfomation).Name
                        If ctrlName = CDEFAULTPWNAME Then
                            ctrlName = ""
                        End If
                    End If
                End If

                ' Name soll den Klassenname des Objekts ausgeben
                If ctrlName = "" Then
                    ' Last fallback: if neither the control nor its add-in gives a usable name,
                    ' the caption is the VB type name of the add-in object.
                    ctrlName = TypeName(aID)
                End If

                ' Tab pages are 0-based while the collection is 1-based, so control 1 gets page 0,
                ' control 2 gets page 1.
                tabData.TabPages(ctrlLoop - 1).Text = ctrlName
            End If
        Next ctrlLoop

        ' Runs after the loop so the helper updates the form's own texts once all controls have
        ' their language.
        m_Language.Update()
    End Sub

#End Region


#Region "Construction an destruction"

    ''' <summary>
    ''' Builds the add-in area in two passes over ADDINCol: first it counts the user-interface
    ''' add-ins to choose the layout, then it loads and places each of their controls.
    ''' </summary>
    Private Sub LoadAddins()
        Dim CTypeAddin As PWID.IQuaneVelAddinKernel
        Dim CTypeCtrl As PWID.IQuaneVelControl

        Dim ctrl As Control
        Dim ctrlCount As Integer
        Dim loopIndex As Long, controlCount As Long
        Dim tp As TabPage
        Dim st As New clsTimeMeasure

        modDebug.TraceIn()

        ' Wieviel UI-Objects sind vorhanden?
        ctrlCount = 0
        ' This counts add-ins of the user-interface type, not controls that load. The count alone decides
        ' between tabs and placing the control straight on panelData.
        controlCount = ADDINCol.Count
        ' Only add-ins of type QuaneVelEnumAddinTypUserInterface are counted; other types are
        ' skipped in both passes.
        For loopIndex = 1 To controlCount
            CTypeAddin = CType(ADDINCol.Item(loopIndex), clsAddinWrapper).Addin
            If CTypeAddin.Typ = PWID.QuaneVelEnumAddinTyp.QuaneVelEnumAddinTypUserInterface Then
                ctrlCount = ctrlCount + 1
            End If
        Next loopIndex

        ' TabControl in Panel anlegen (bei mehr als nur 1)
        If ctrlCount > 1 Then
            ' Because the count is taken before any load, two user-interface add-ins give a tab
            ' layout even if one of their controls later fails to load.
            tabData = New TabControl
            tabData.Dock = DockStyle.Fill
            tabData.Location = New System.Drawing.Point(0, 0)
            tabData.Name = "tabData"
            tabData.SelectedIndex = 0
            tabData.Size = New System.Drawing.Size(112, 112)
            tabData.TabIndex = 0
            panelData.Controls.Add(tabData)
        End If

        ' Both collections are created fresh here, so all later code that reads them depends on
        ' LoadAddins having run first.
        m_CtrlCol = New Collection
        m_AddinCol = New clsCollection

        ' Addins
        For loopIndex = 1 To ADDINCol.Count
            CTypeAddin = CType(ADDINCol.Item(loopIndex), clsAddinWrapper).Addin
            If CTypeAddin.Typ = PWID.QuaneVelEnumAddinTyp.QuaneVelEnumAddinTypUserInterface Then
                ' A control that comes back as Nothing, or whose Initialise returns False, is left
                ' out of both collections and is never shown.
                CTypeCtrl = CType(LoadObjectControl(CTypeAddin, PWID.QuaneVelEnumUserinterfaceType.PWProject, ""), PWID.IQuaneVelControl)
                If Not CTypeCtrl Is Nothing Then
                    If CTypeCtrl.Initialise(Me, CTypeAddin, PWID.QuaneVelEnumUserinterfaceType.PWProject, "") Then
                        m_CtrlCol.Add(CTypeCtrl)
                        m_AddinCol.Add(CTypeAddin)

                        ' The add-in control must also be a Windows Forms Control, because this
                        ' cast is needed to place it in the panel or on a tab page.
                        ctrl = CType(CTypeCtrl, Control)
                        If ctrlCount > 1 Then
                            ' TabPage erstellen
                            tp = New TabPage
                            tp.Location = New System.Drawing.Point(4, 22)
                            ' Str puts a leading space before a positive number and Trim removes
                            ' it, so add-in 3 gives the name "tabPage3".
                            tp.Name = "tabPage" & Trim(Str(loopIndex))
                            tp.Size = New System.Drawing.Size(112, 112)
                            ' Uses the add-in's position in ADDINCol, not in m_CtrlCol, so with
                            ' add-ins UI, non-UI, UI the pages get TabIndex 0 and 2.
                            tp.TabIndex = loopIndex - 1
                            ' The page caption is not set here; SetLanguage fills it from the
                            ' add-in names.
                            tp.Tag = "NOLANG"
                            tabData.Controls.Add(tp)
                            tp.Controls.Add(ctrl)
                        Else
                            ' Single-control layout: with at most one user-interface add-in, its
                            ' control sits straight on panelData.
                            panelData.Controls.Add(ctrl)
                        End If
                        ctrl.Dock = DockStyle.Fill

                    End If

                End If
            End If
        Next

        modDebug.TraceOut(st)

    End Sub

    ''' <summary>
    ''' Calls Unload on each loaded control in load order; the collections themselves are left as
    ''' they are.
    ''' </summary>
    Private Sub TerminateAddins()
        Dim loopIndex As Long

        Dim CTypeCtrl As PWID.IQuaneVelControl

        For loopIndex = 1 To m_CtrlCol.Count
            CTypeCtrl = CType(m_CtrlCol.Item(loopIndex), PWID.IQuaneVelControl)
            CTypeCtrl.Unload()
        Next loopIndex

    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: form setup, then add-in loading, then event-sink
    ''' registration, then language registration.
    ''' </summary>
    Public Sub New(ByVal id As String)
        MyBase.New(id, True, True, True)
        ' Lets the first VisibleChanged apply the language once.
        m_Show = True
        InitializeComponent()
        ' Font richtig setzen
        Font = New Font(SystemInformation.MenuFont(), FontStyle.Regular)
        LoadAddins()
        ' Registers the form with PWBO and its project so the kernel and project event handlers
        ' below are called.
        PWBO.AddEventSink(Me)
        PWBO.Project.AddEventSink(Me)

        ' The helper is created before MainLanguage.Add, so Update never finds m_Language unset.
        m_Language = New clsControlLanguageHelper(MainLanguage, Me, ToolTip)
        MainLanguage.Add(Me)
    End Sub
    Private m_Language As clsControlLanguageHelper
    Private m_Show As Boolean

#End Region

#Region "Implementation of IPWLanguage"
    Public Sub Update() Implements IPWLanguage.Update
        ' Language changes arriving while the form is being disposed are ignored.
        If Disposing Then Exit Sub
        SetLanguage()
    End Sub
#End Region

#Region "Implementation of IPWVersion"
    ''' <summary>
    ''' Hides the base ID and returns the id read through the form's IQuaneVelDescriptor interface.
    ''' </summary>
    Public Shadows ReadOnly Property ID() As String
        Get
            Return CType(Me, PWID.IQuaneVelDescriptor).id
        End Get
    End Property

#End Region

#Region "Implementation of IQuaneVelControlEvents"
    ''' <summary>
    ''' Like each event handler in the regions below, this one only traces its entry and exit, and
    ''' reports any exception through modDebug.ShowExeption instead of passing it to the caller.
    ''' </summary>
    Public Sub OnUnload() Implements PWID.IQuaneVelControlEvents.OnUnload
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnSelectCatalogueNode(ByVal node As PWID.IQuaneVelCatalogueNode) Implements PWID.IQuaneVelKernelEvents.OnSelectCatalogueNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnSelectProjectNode(ByVal node As PWID.IQuaneVelProjectNode) Implements PWID.IQuaneVelKernelEvents.OnSelectProjectNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnSelectClipboardNode(ByVal node As PWID.IQuaneVelProjectNode) Implements PWID.IQuaneVelKernelEvents.OnSelectClipboardNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

#End Region

#Region "Implementation of IPWKernelEvents"

    Public Sub OnMoveProjectNode(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String) Implements PWID.IQuaneVelProjectEvents.OnMoveProjectNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnSaveProjectNode(ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents.OnSaveProjectNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnProjectNameChanged(ByVal name As String) Implements PWID.IQuaneVelProjectEvents.OnProjectNameChanged
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

#End Region

#Region "Implementation of IPWProjectEvents"

    ''' <summary>
    ''' Approves the request. aValid becomes True only after TraceIn returns, so an exception in
    ''' TraceIn yields False, while one in TraceOut still yields True.
    ''' </summary>
    Public Function AddProjectNodeValid(ByVal refid As String, ByVal parentid As String, ByVal catalogueid As String) As Boolean Implements PWID.IQuaneVelProjectEvents.AddProjectNodeValid
        Dim aValid As Boolean = False

        Try
            modDebug.TraceIn()

            'hier kann sich ein Addin die Validierung holen
            aValid = True

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        AddProjectNodeValid = aValid
    End Function

    ''' <summary>
    ''' Same rule as AddProjectNodeValid: True unless TraceIn throws.
    ''' </summary>
    Public Function DisconnectNodeValid(ByVal id As String) As Boolean Implements PWID.IQuaneVelProjectEvents.DisconnectNodeValid
        Dim aValid As Boolean = False

        Try
            modDebug.TraceIn()

            'hier kann sich ein Addin die Validierung holen
            aValid = True

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try

        DisconnectNodeValid = aValid
    End Function

    Public Sub OnAddProjectNode(ByVal refid As String, ByVal id As String) Implements PWID.IQuaneVelProjectEvents.OnAddProjectNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnChanged(ByVal changed As Boolean) Implements PWID.IQuaneVelProjectEvents.OnChanged
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnConnectNode(ByVal id As String) Implements PWID.IQuaneVelProjectEvents.OnConnectNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnDisconnectNode(ByVal id As String) Implements PWID.IQuaneVelProjectEvents.OnDisconnectNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnDownloadNode(ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents.OnDownloadNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnRemoveProjectNode(ByVal refid As String, ByVal id As String) Implements PWID.IQuaneVelProjectEvents.OnRemoveProjectNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnUploadNode(ByVal id As String, ByVal success As Boolean) Implements PWID.IQuaneVelProjectEvents.OnUploadNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as the other validation functions: True unless TraceIn throws.
    ''' </summary>
    Public Function RemoveProjectNodeValid(ByVal refid As String, ByVal id As String) As Boolean Implements PWID.IQuaneVelProjectEvents.RemoveProjectNodeValid
        Dim aValid As Boolean = False

        Try
            modDebug.TraceIn()

            'hier kann sich ein Addin die Validierung holen
            aValid = True

            modDebug.TraceOut(Nothing)

        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try

        RemoveProjectNodeValid = aValid
    End Function

#End Region

#Region "Ereignishandler"


    Private Sub frmProject_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' m_Show is True only from the constructor until the first visibility change, so SetLanguage
    ''' runs here just once.
    ''' </summary>
    Private Sub frmProject_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If m_Show Then
            m_Show = False
            SetLanguage()


        End If
    End Sub

#End Region

    Private Sub frmProject_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        ' Moves focus from the form to the hosted add-in control.
        If m_CtrlCol.Count > 1 Then
            ' tabData is Nothing when at most one user-interface add-in exists, even if m_CtrlCol holds
            ' more than one control.
            If Not tabData Is Nothing Then
                If Not tabData.SelectedTab Is Nothing Then
                    ' LoadAddins adds exactly one control, the add-in control, to each tab page,
                    ' so item 0 is that control.
                    tabData.SelectedTab.Controls.Item(0).Focus()
                End If
            End If
        ElseIf m_CtrlCol.Count = 1 Then
            Dim ctrlcurr As Control

            ' Collection items are 1-based, so item 1 is the only loaded control.
            ctrlcurr = CType(m_CtrlCol.Item(1), Control)
            ctrlcurr.Focus()
        End If
    End Sub
End Class
