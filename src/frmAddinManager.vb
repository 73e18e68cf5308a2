''' <summary>
''' A modal dialog that lists add-in descriptions with their name, manufacturer and loaded, unloaded
''' or protected status. It lets the user load or unload the selected add-in, open its info or
''' options window, and set whether it loads on start through a LocalMachine registry value. OnLoad
''' fills the list, and selecting a row makes UpdateSelectedItem read the registry and enable the
''' matching controls. m_ChangeBlocked is shared between UpdateSelectedItem and the CheckedChanged
''' handler. ShowDialog reports whether any load or unload succeeded.
''' </summary>
Public Class frmAddinManager

    ''' <summary>
    ''' Reset by ShowDialog and set after each successful load or unload; ShowDialog returns it.
    ''' </summary>
    Private m_Changed As Boolean

	''' <summary>
	''' True while UpdateSelectedItem fills the controls, so setting chkLoadOnStart.Checked there
	''' does not write back to the registry through chkLoadOnStart_CheckedChanged.
	''' </summary>
	Private m_ChangeBlocked As Boolean

	''' <summary>
	''' Status texts cached by SetLanguage, with German fallbacks; FillListView and the load and
	''' unload handlers write them into the third column.
	''' </summary>
	Private m_LoadedStr As String
	Private m_UnloadedStr As String
    Private m_ProtectedStr As String

    Private m_Language As PWUtil4.clsControlLanguageHelper

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.Font = New System.Drawing.Font(System.Windows.Forms.SystemInformation.MenuFont, FontStyle.Regular)
        m_Language = New PWUtil4.clsControlLanguageHelper(MainLanguage, Me, Nothing)
        SetLanguage()
    End Sub

    ''' <summary>
    ''' Runs in the constructor before OnLoad, so the status strings exist when FillListView builds
    ''' the rows.
    ''' </summary>
    Private Sub SetLanguage()
        m_Language.Update()
        m_LoadedStr = m_Language.GetString("Loaded", "geladen")
        m_UnloadedStr = m_Language.GetString("Unloaded", "entladen")
        m_ProtectedStr = m_Language.GetString("Protected", "geschützt")
    End Sub

    ''' <summary>
    ''' Looks up the loaded wrapper by the description's Id in ADDINCol; FillListView and
    ''' UpdateSelectedItem treat Nothing as an add-in that is not loaded.
    ''' </summary>
    Private Function GetAddin(ByVal addindesc As clsAddinDesc) As clsAddinWrapper
        GetAddin = ADDINCol.Item(addindesc.Id, Nothing)
    End Function

    ''' <summary>
    ''' Shows the form modally with MainForm as owner, and returns True only if an add-in was loaded
    ''' or unloaded during this showing.
    ''' </summary>
    Public Shadows Function ShowDialog() As Boolean
        m_Changed = False
        MyBase.ShowDialog(MainForm)
        ShowDialog = m_Changed
    End Function

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        Try

            TraceIn()

            FillListView()

            TraceOut(Nothing)

        Catch ex As Exception

            ShowExeption(ex)

        End Try

        ' Runs even when filling the list throws, so the form still opens after the error is
        ' shown.
        MyBase.OnLoad(e)

    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        Me.Close()
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub chkLoadOnStart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLoadOnStart.CheckedChanged
		If m_ChangeBlocked Then Exit Sub
        If lsvAddins.SelectedItems.Count = 0 Then Exit Sub

        Dim Item As ListViewItem
		Dim ad As clsAddinDesc

		Item = lsvAddins.SelectedItems(0)
		ad = CType(Item.Tag, clsAddinDesc)
		' Stores the enable or disable flag under the add-in's Id at the same path that
		' UpdateSelectedItem reads first.
		Dim Flag As Integer = IIf(chkLoadOnStart.Checked, CPWADDIN_ENABLE, CPWADDIN_DISABLE)

        PWUtil4.clsRegistry.SetRegValue(Microsoft.Win32.Registry.LocalMachine, modGlobalVariables.QuaneVel.LocalMachineRegistryPath, CPWADDIN, ad.Id, Flag)
    End Sub

	Private Sub btUnload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btUnload.Click

		' The Static flag keeps for the life of the program and blocks re-entry, so every early
		' exit has to reset it.
		Static InProc As Boolean
		If InProc Then Exit Sub
		InProc = True

		Try

			TraceIn()

			If m_ChangeBlocked Then InProc = False : Exit Sub

			If lsvAddins.SelectedItems.Count = 0 Then InProc = False : Exit Sub

			Dim Item As ListViewItem = lsvAddins.SelectedItems(0)

			Dim Addin As clsAddinWrapper = GetAddin(CType(Item.Tag, clsAddinDesc))

			If Addin.UnloadAddin(False) Then
				m_Changed = True
				Item.SubItems(2).Text = m_UnloadedStr
                ' Refreshes the buttons, because after unloading the Load button may become
                ' enabled and Info and Options disabled.
                UpdateSelectedItem()
            End If

			TraceOut(Nothing)

        Catch ex As Exception

            ShowExeption(ex)

        End Try

		m_ChangeBlocked = False
		InProc = False

	End Sub

	Private Sub btLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btLoad.Click

		Static InProc As Boolean
		If InProc Then Exit Sub
		InProc = True

        Try

            TraceIn()

			If m_ChangeBlocked Then InProc = False : Exit Sub
			If lsvAddins.SelectedItems.Count = 0 Then InProc = False : Exit Sub

			Dim Item As ListViewItem = lsvAddins.SelectedItems(0)

			' A result that is not Nothing counts as a successful load.
			If Not LoadAddin(CType(Item.Tag, clsAddinDesc)) Is Nothing Then
				m_Changed = True
				Item.SubItems(2).Text = m_LoadedStr
                UpdateSelectedItem()
            End If

            TraceOut(Nothing)

        Catch ex As Exception

            ShowExeption(ex)

        End Try

		m_ChangeBlocked = False
		InProc = False

	End Sub

	Private Sub btInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btInfo.Click

		Try

			TraceIn()

			If lsvAddins.SelectedItems.Count = 0 Then Exit Sub

			Dim Item As ListViewItem = lsvAddins.SelectedItems(0)

			Dim Addin As clsAddinWrapper = GetAddin(CType(Item.Tag, clsAddinDesc))

			' This button is only enabled when UpdateSelectedItem found a non-empty info interface
			' prog id for the loaded add-in.
			PWPOUiKernel.ShowModalWindow(Addin.Addin, PWID.QuaneVelEnumUserinterfaceType.UT_INFO, "")

			TraceOut(Nothing)

			m_ChangeBlocked = False

		Catch ex As Exception

            ShowExeption(ex)

		End Try


	End Sub

	Private Sub btOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOptions.Click

        Try

            TraceIn()

			If lsvAddins.SelectedItems.Count = 0 Then Exit Sub

			Dim Item As ListViewItem = lsvAddins.SelectedItems(0)

			Dim Addin As clsAddinWrapper = GetAddin(CType(Item.Tag, clsAddinDesc))

			PWPOUiKernel.ShowModalWindow(Addin.Addin, PWID.QuaneVelEnumUserinterfaceType.UT_OPTIONS, "")

            TraceOut(Nothing)

			m_ChangeBlocked = False

        Catch ex As Exception

            ShowExeption(ex)

        End Try

    End Sub

	''' <summary>
	''' Builds one row per description, and the collection is indexed from 1. For the display name
	''' it uses ad.Name if set; otherwise the loaded add-in's IQuaneVelInfomation.Name unless it
	''' equals CDEFAULTPWNAME; otherwise the Id. For example, an empty Name with a loaded add-in
	''' reporting the default name shows the Id.
	''' </summary>
	Private Sub FillListView()

        Dim ad As clsAddinDesc
		Dim addin As clsAddinWrapper
		Dim i As Integer
		Dim Item As ListViewItem
		Dim col As PWUtil4.clsCollection
		Dim name As String, protectedFlag As Boolean

		Dim LM_CUU_Path As String = modGlobalVariables.QuaneVel.LocalMachineRegistryPath

		lsvAddins.Items.Clear()
		col = GetAddinDescriptions()

		If Not col Is Nothing Then

			For i = 1 To col.Count

				ad = CType(col.Item(i, Nothing), clsAddinDesc)
				addin = GetAddin(ad)

				name = ad.Name
				If name = "" AndAlso (Not addin Is Nothing) AndAlso TypeOf addin.Addin Is PWID.IQuaneVelInfomation Then
					name = CType(addin.Addin, PWID.IQuaneVelInfomation).Name
					If name = CDEFAULTPWNAME Then name = ""
                End If
				If name = "" Then name = ad.Id

				protectedFlag = ad.ProtectedFlag

				Item = lsvAddins.Items.Add(name)
				Item.SubItems.Add(ad.Manufacturer)
				' A loaded, protected add-in shows "geladen / geschützt" with the fallback
				' strings.
				name = IIf(addin Is Nothing, m_UnloadedStr, m_LoadedStr)
				If protectedFlag Then name = name & " / " & m_ProtectedStr

				Item.SubItems.Add(name)
				Item.Tag = ad

			Next

			' Selecting the first row raises SelectedIndexChanged, which runs UpdateSelectedItem;
			' with no description collection that call is made directly so that every control
			' stays disabled.
			If lsvAddins.Items.Count > 0 Then lsvAddins.Items(0).Selected = True

		Else

			UpdateSelectedItem()

		End If

	End Sub

    Private Sub UpdateSelectedItem()

		Dim ad As clsAddinDesc = Nothing
		Dim addin As clsAddinWrapper
		Dim AddinIsLoaded As Boolean
		Dim CanUserChangeState As Boolean
		Dim hasinfo As Boolean
		Dim hasoptions As Boolean
		Dim Item As ListViewItem
		Dim State As Object
		Dim Enabled As Boolean

		Dim LM_CUU_Path As String = modGlobalVariables.QuaneVel.LocalMachineRegistryPath

		' Load and Unload start disabled and are only re-enabled below for a selected row.
		btUnload.Enabled = False
		btLoad.Enabled = False

		If (lsvAddins.SelectedItems.Count = 0) Then

			chkLoadOnStart.Enabled = False
			btInfo.Enabled = False
			btOptions.Enabled = False

		Else

			' keine state handler aufrufe !!!
			m_ChangeBlocked = True

			Item = lsvAddins.SelectedItems(0)
			ad = CType(Item.Tag, clsAddinDesc)
            addin = GetAddin(ad)

            'Status
			State = PWUtil4.clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, LM_CUU_Path, CPWADDIN, ad.Id, Nothing)
			If State Is Nothing Then State = PWUtil4.clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, ad.RegBasePath & CPWADDIN, ad.Id, CPWADDIN_STATE, CPWADDIN_DISABLE_LOCK)
			'Schutzstatus
			Enabled = (PWUtil4.clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, ad.RegBasePath & CPWADDIN, ad.Id, CPWADDIN_PROTECTED, CPWADDIN_NO) = CPWADDIN_NO)

			txtAddin.Text = Item.SubItems(0).Text

			AddinIsLoaded = Not (addin Is Nothing)

			' A loaded add-in can always be unloaded unless it is protected. An unloaded one with
			' the lock state can neither be loaded nor have its start flag changed.
			If AddinIsLoaded Then 'geladen
				btUnload.Enabled = Enabled
				CanUserChangeState = True
			Else
				btLoad.Enabled = Not (State = CPWADDIN_DISABLE_LOCK) And Enabled
				CanUserChangeState = Not (State = CPWADDIN_DISABLE_LOCK)
            End If
			chkLoadOnStart.Enabled = CanUserChangeState And Enabled

            ' Info and Options need a loaded add-in that reports a non-empty user interface prog
            ' id.
            If Not addin Is Nothing Then
                hasinfo = (GetUserInterfaceProgId(addin.Addin, PWID.QuaneVelEnumUserinterfaceType.UT_INFO, "", Nothing, False) <> "")
                hasoptions = (GetUserInterfaceProgId(addin.Addin, PWID.QuaneVelEnumUserinterfaceType.UT_OPTIONS, "", Nothing, False) <> "")
            Else
                hasinfo = False
                hasoptions = False
            End If

            btInfo.Enabled = hasinfo
            btOptions.Enabled = hasoptions

			' The registry is not written here because m_ChangeBlocked is still True.
			chkLoadOnStart.Checked = (State = CPWADDIN_ENABLE)

			m_ChangeBlocked = False
        End If
    End Sub

	Private Sub lsvAddins_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsvAddins.SelectedIndexChanged

        Try

            TraceIn()

			UpdateSelectedItem()

            TraceOut(Nothing)

            m_ChangeBlocked = False

        Catch ex As Exception

            ShowExeption(ex)

        End Try

    End Sub

End Class
