' Hosts the catalogue user-interface controls of the loaded addins and enables the Add and Info
' buttons from the current catalogue and project selections. The constructor loads the addins,
' registers the form as a kernel event sink, sets the buttons once and registers with the language
' manager. OnLoad then fills the user-role flags and sets the buttons again. Kernel selection
' events re-run the button logic on the UI thread. m_CtrlCol and m_AddinCol are filled together,
' so position n in both refers to the same addin, and SetLanguage relies on this for tab captions.
Imports PWID
Imports PWID.QuaneVelEnumUserinterfaceType
Imports PWUtil4

Friend Class frmDeviceCatalogue
	Inherits frmPWStdForm
	Implements IQuaneVelControlEvents
	Implements IQuaneVelKernelEvents
	Implements IPWLanguage


	''' <summary>
	''' Lets SetButtonState be queued with BeginInvoke when a kernel event arrives off the UI
	''' thread.
	''' </summary>
	Private Delegate Sub SetButtonStateDelegate()

	' Collection with controls of addins
	Private m_CtrlCol As clsCollection

	' Collection with addins
	Private m_AddinCol As clsCollection

    ' Tab control, if more than one addin is loaded
    Friend WithEvents tabData As System.Windows.Forms.TabControl

    ' User rights
    Private m_UserFlags(5) As Boolean
    ' Language helper
    Private m_Language As clsControlLanguageHelper

	''' <summary>
	''' Pushes the main language LCID to every hosted control and, when tabs exist, rebuilds each
	''' caption. The caption is the control's name, else the addin's name, else the addin's type
	''' name. A name equal to CDEFAULTPWNAME counts as empty, so a control still showing the default
	''' name falls back to its addin.
	''' </summary>
	Private Sub SetLanguage()

		' Set language

		' All addins get the new language setting

		Dim tab As Integer
		' The collections are 1-based while TabPages is 0-based, so collection item n belongs to
		' tab page n-1.
		For tab = 1 To m_CtrlCol.Count

			Dim ctrl As IQuaneVelControl = CType(m_CtrlCol.Item(tab, Nothing), IQuaneVelControl)
			' Notify each control for language change
			ctrl.Language = modGlobalVariables.MainLanguage.SelectedLCID
			' If tab pages exist, update tab captions
            If tabData IsNot Nothing Then
                Dim addin As IQuaneVelAddinKernel = CType(m_AddinCol.Item(tab, Nothing), IQuaneVelAddinKernel)
                Dim sText As String = ""
                If TypeOf ctrl Is IQuaneVelInfomation Then
                    sText = CType(ctrl, IQuaneVelInfomation).Name
                    If sText = CDEFAULTPWNAME Then sText = ""
                End If
                If sText = "" Then
                    If TypeOf addin Is IQuaneVelInfomation Then
                        sText = CType(addin, IQuaneVelInfomation).Name
                        If sText = CDEFAULTPWNAME Then sText = ""
                    End If
                End If
                If sText = "" Then
                    sText = TypeName(addin)
                End If
                tabData.TabPages.Item(tab - 1).Text = sText
            End If
		Next

		' Runs after the tab captions are set.
		m_Language.Update()

	End Sub

	''' <summary>
	''' Works in two passes. The first counts user-interface addins to decide whether a TabControl
	''' is needed. For example, three addins of which two are user-interface ones give tabCount 2,
	''' so tabs are created. The second pass creates and hosts a catalogue control for each of those
	''' addins.
	''' </summary>
	Private Sub LoadAddins()
		Dim addin As IQuaneVelAddinKernel
		Dim tabCount As Integer = 0
		Dim index As Long
		' Count tabs
		For index = 1 To modGlobalVariables.ADDINCol.Count
			addin = CType(modGlobalVariables.ADDINCol.Item(index, Nothing), clsAddinWrapper).Addin
			If addin.Typ = QuaneVelEnumAddinTyp.QuaneVelEnumAddinTypUserInterface Then
				tabCount = tabCount + 1
			End If
		Next
		' If more than one tab page exists, create tabcontrol
		If tabCount > 1 Then
			tabData = New System.Windows.Forms.TabControl
			tabData.Location = New System.Drawing.Point(0, 0)
			tabData.Name = "tabData"
			tabData.SelectedIndex = 0
			tabData.TabIndex = 0
			tabData.Dock = System.Windows.Forms.DockStyle.Fill
			' The TabControl fills pnlData; with zero or one user-interface addin the control is
			' placed in pnlData directly.
			pnlData.Controls.Add(tabData)
		End If

		m_CtrlCol = New clsCollection
		m_AddinCol = New clsCollection

		For index = 1 To modGlobalVariables.ADDINCol.Count
			Dim ctrl As IQuaneVelControl
			Dim wnd As System.Windows.Forms.Control
			addin = CType(modGlobalVariables.ADDINCol.Item(index, Nothing), clsAddinWrapper).Addin
			If addin.Typ = QuaneVelEnumAddinTyp.QuaneVelEnumAddinTypUserInterface Then
				ctrl = CType(modAssemby.LoadObjectControl(addin, QuaneVelEnumUserinterfaceType.QuaneVelEnumUserinterfaceTypeCatalogue, ""), IQuaneVelControl)
				If Not ctrl Is Nothing Then
					' A control whose Initialise returns False is dropped before it reaches either
					' collection, so the two collections stay aligned with each other and with the
					' tab pages.
					If ctrl.Initialise(Me, addin, QuaneVelEnumUserinterfaceType.QuaneVelEnumUserinterfaceTypeCatalogue, "") Then
						' Attach control to collection
						Call m_CtrlCol.Add(ctrl, Nothing, Nothing, Nothing)
						' Attach addin to separated collection, to determine the addin, if the name is hidden in the control
						' e.g. when a language is not yet ready translated
						Call m_AddinCol.Add(addin, Nothing, Nothing, Nothing)
						wnd = CType(ctrl, System.Windows.Forms.Control)
						If tabCount > 1 Then
							' Add control in a new tab page
							Dim tp As New System.Windows.Forms.TabPage
                            tp.Location = New System.Drawing.Point(4, 22)
                            ' Uses the addin's position in ADDINCol, so the numbering can skip
                            ' values. Str puts a leading space before a positive number and Trim
                            ' removes it, so index 3 gives "tabPage3".
                            tp.Name = "tabPage" & Trim(Str(index))
                            tp.Size = New System.Drawing.Size(112, 112)
							tp.TabIndex = CInt(index - 1)
                            tp.Tag = "NOLANG"
							Call tabData.Controls.Add(tp)

                            Call tp.Controls.Add(wnd)
                        Else
                            ' Add control to panel
                            Call pnlData.Controls.Add(wnd)
                        End If
                        ' Docks the control to fill its tab page or the panel, whichever received
                        ' it above.
                        wnd.Dock = System.Windows.Forms.DockStyle.Fill
                    End If
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Calls Unload on each hosted control in collection order.
	''' </summary>
	Private Sub TerminateAddins()

		Dim addin As Long
		For addin = 1 To m_CtrlCol.Count
			Dim ctrl As IQuaneVelControl = CType(m_CtrlCol.Item(addin, Nothing), IQuaneVelControl)
			Call ctrl.Unload()
		Next

	End Sub

    ''' <summary>
    ''' Info is enabled when a catalogue-info user interface is found for the selected catalogue
    ''' node. Add depends on the selection. With no catalogue node it is disabled. With no project
    ''' node it is enabled only if the catalogue node requires no protocols. With both selected, it
    ''' is enabled if any required protocol Id matches a protocol Id supported by the project node's
    ''' catalogue object. For example, required {A, B} and supported {B} enable it.
    ''' </summary>
    Private Sub SetButtonState()

        ' Set Button state

        Try

            TraceIn()

            ' A call queued through BeginInvoke can run after the form is disposed.
            If Me.IsDisposed = False Then

                Dim CatNode As IQuaneVelCatalogueNode
                Dim bEnableInfo As Boolean
                Dim bEnabled As Boolean
                Dim projnode As PWID.IQuaneVelProjectNode
                Dim i As Integer
                Dim j As Integer
                Dim ProjectCatalogueObject As PWID.IQuaneVelCatalogueNode
                Dim disp As PWID.QuaneVelEnumWindowDisplayTyp

                CatNode = PWBO.SelectedCatalogueNode
                projnode = PWBO.SelectedProjectNode

                bEnableInfo = (GetUserInterfaceProgId(CatNode, PWID.QuaneVelEnumUserinterfaceType.QuaneVelEnumUserinterfaceTypeCatalogueInfo, "", disp, False) <> "")
                btInfo.Enabled = bEnableInfo
                bEnabled = True
                If CatNode Is Nothing Then
                    bEnabled = False
                ElseIf projnode Is Nothing Then
                    ' CatNode is not Nothing
                    ' Projnode is Nothing
                    bEnabled = True
                    If (CatNode.RequiredProtocols.Count > 0) Then
                        bEnabled = False
                    End If
                Else
                    ' With a project node selected, a catalogue node that requires no protocols
                    ' never enters the loop, so Add stays disabled.
                    bEnabled = False
                    ProjectCatalogueObject = projnode.CatalogueObject
                    If Not ProjectCatalogueObject Is Nothing Then
                        For i = 1 To CatNode.RequiredProtocols.Count
                            For j = 1 To ProjectCatalogueObject.SupportedProtocols.Count
                                If CatNode.RequiredProtocols.Item(i).Id = ProjectCatalogueObject.SupportedProtocols.Item(j).Id Then
                                    bEnabled = True
                                    Exit For
                                End If
                            Next j
                            ' Ends the outer loop on the first match, because one shared protocol
                            ' is enough.
                            If (bEnabled) Then Exit For
                        Next i
                    End If
                End If
                ' m_UserFlags is filled only in OnLoad and every entry is False until then, so a
                ' call made from the constructor leaves btAdd disabled until OnLoad calls this
                ' again. Adding also needs the HighWrite role or higher.
                btAdd.Enabled = bEnabled And m_UserFlags(3)

            End If

            TraceOut(Nothing)

        Catch ex As Exception

            ShowExeption(ex)

        End Try

    End Sub

	''' <summary>
	''' InitializeComponent must run before LoadAddins, because LoadAddins adds controls to pnlData.
	''' The form becomes an event sink before the first SetButtonState, so later selection changes
	''' reach it.
	''' </summary>
	Public Sub New(ByVal id As String)
		MyBase.New(id, True, True, True)
		InitializeComponent()
        Me.Font = New Drawing.Font(System.Windows.Forms.SystemInformation.MenuFont, FontStyle.Regular)
		LoadAddins()
		Call PWBO.AddEventSink(Me)
		' Set button state
		Call SetButtonState()
        ' The language helper is created before the form joins MainLanguage, so an Update call
        ' received through MainLanguage can call m_Language.Update.
        m_Language = New clsControlLanguageHelper(MainLanguage, Me, Nothing)
        Call MainLanguage.Add(Me)
	End Sub

	' Language update
	Public Sub Update() Implements IPWLanguage.Update
		' Skips relabelling while the form is being disposed.
		If Me.Disposing Then Exit Sub
		Call SetLanguage()
	End Sub

	Public ReadOnly Property ID() As String Implements IPWLanguage.ID
		Get
			Return MyBase.id
		End Get
	End Property

	Public Sub OnUnload() Implements IQuaneVelControlEvents.OnUnload
		Try
			TraceIn()
			TraceOut(Nothing)
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

    ''' <summary>
    ''' Adds a project node for the selected catalogue entry with a fresh GUID. It goes under the
    ''' selected project node, or gets an empty parent id when no project node is selected. Nothing
    ''' happens without a catalogue selection.
    ''' </summary>
    Public Sub btAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btAdd.Click
        Try
            TraceIn()
            Dim parent_id As String = ""
            If PWBO.SelectedCatalogueNode Is Nothing Then Exit Sub
            If PWBO.SelectedProjectNode Is Nothing = False Then
                parent_id = CType(PWBO.SelectedProjectNode, IQuaneVelDescriptor).id
            End If
            Call PWBO.Project.AddProjectNode(parent_id, "", CType(PWBO.SelectedCatalogueNode, IQuaneVelDescriptor).id, clsGuid.GetGuid())
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub btInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btInfo.Click
        Try
            TraceIn()
            Call PWPOUiKernel.ShowModalWindow(PWBO.SelectedCatalogueNode, QuaneVelEnumUserinterfaceType.QuaneVelEnumUserinterfaceTypeCatalogueInfo, "")
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

	''' <summary>
	''' Message 1 asks a yes/no question, and only a Yes answer starts the catalogue scan.
	''' </summary>
	Private Sub btInitializeDeviceDatabase_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btInitializeDeviceDatabase.Click
		Try
			TraceIn()
			Dim idKey As Short = 1
			If ShowMessage(idKey, QuaneVelEnumMessageTypes.YesNo, 0, "") = QuaneVelEnumMessageReturn.MessageYes Then
				Call PWBOAction.ScanDeviceCatalogue()
			End If
			TraceOut(Nothing)
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

    ''' <summary>
    ''' The role comparisons are cumulative, so a Write role sets flags 0 to 2 and leaves 3 and 4
    ''' False. Only HighWrite or higher enables database initialisation.
    ''' </summary>
    Protected Overloads Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' ****************************
        ' *** Dynamic property/use case handling
        ' *** DO NOT DELETE
        ' Set User flags
        m_UserFlags(0) = PWBO.UserRole >= PWID.QuaneVelEnumDatenbankRole.QuaneVelEnumDatenbankRoleNone
        m_UserFlags(1) = PWBO.UserRole >= PWID.QuaneVelEnumDatenbankRole.QuaneVelEnumDatenbankRoleRead
        m_UserFlags(2) = PWBO.UserRole >= PWID.QuaneVelEnumDatenbankRole.QuaneVelEnumDatenbankRoleWrite
        m_UserFlags(3) = PWBO.UserRole >= PWID.QuaneVelEnumDatenbankRole.QuaneVelEnumDatenbankRoleHighWrite
        m_UserFlags(4) = PWBO.UserRole >= PWID.QuaneVelEnumDatenbankRole.QuaneVelEnumDatenbankRoleAdminWrite

        btInitializeDeviceDatabase.Enabled = m_UserFlags(3)
        ' Runs again now that the role flags are known.
        Call SetButtonState()
        ' *** DO NOT DELETE
        ' *****************************
        MyBase.OnLoad(e)
    End Sub

	''' <summary>
	''' Passes focus to the first child of the selected tab page, or to the single hosted control
	''' when there are no tabs.
	''' </summary>
	Private Sub frmDeviceCatalogue_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
		If m_CtrlCol.Count > 1 Then
			If Not tabData Is Nothing Then
				If Not tabData.SelectedTab Is Nothing Then
					tabData.SelectedTab.Controls(0).Focus()
				End If
			End If
		ElseIf m_CtrlCol.Count = 1 Then
			Dim ctrl As System.Windows.Forms.Control = CType(m_CtrlCol.Item(1, Nothing), System.Windows.Forms.Control)
			ctrl.Focus()
		End If
	End Sub


	' Notifies when a node is selected in the device catalogue (e.g. in device catalogue window)
	Public Sub OnSelectCatalogueNode(ByVal node As IQuaneVelCatalogueNode) Implements IQuaneVelKernelEvents.OnSelectCatalogueNode
		Try
			TraceIn()
			If Me.IsDisposed = False Then
				' BeginInvoke queues the update on the UI thread and returns without waiting.
				If Me.InvokeRequired = True Then
					BeginInvoke(New SetButtonStateDelegate(AddressOf SetButtonState))
				Else
					Call SetButtonState()
				End If
			End If
			TraceOut(Nothing)
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub


	' Notifies when a project node is selected in the project window
	Public Sub OnSelectProjectNode(ByVal node As IQuaneVelProjectNode) Implements IQuaneVelKernelEvents.OnSelectProjectNode
		Try
			TraceIn()
			If Me.IsDisposed = False Then
				If Me.InvokeRequired = True Then
					BeginInvoke(New SetButtonStateDelegate(AddressOf SetButtonState))
				Else
					Call SetButtonState()
				End If
			End If
			TraceOut(Nothing)
		Catch ex As Exception
			ShowExeption(ex)
		End Try
	End Sub

	' Notifies when a project node is selected in the clipboard window
	Public Sub OnSelectClipboardNode(ByVal node As IQuaneVelProjectNode) Implements IQuaneVelKernelEvents.OnSelectClipboardNode
	End Sub

    ' ****************************
    ' *** Dynamic property/use case handling
    ' *** DO NOT DELETE
    Friend Overrides ReadOnly Property ControlId() As String
        Get
            ' Returns the constant that identifies this window class to the base form.
            Return CCLASSID_WND_DEVICECATALOGUE
        End Get
    End Property
    ' *** DO NOT DELETE
    ' ****************************

End Class
