''' <summary>
''' A modal dialog for picking, creating, renaming or deleting named profiles held in ProfileCol,
''' with its mode fixed by the constructor. ShowProfileDialog shows or hides the controls for that
''' mode, then blocks on ShowDialog; btOk_Click fills m_ProfileName and m_bResult, which are read
''' back once the form closes. In rename/delete mode, each edit changes only the list view and is
''' queued in m_Works; ProfileCol changes only when OK is pressed. The text box and list view update
''' each other through their change handlers, and m_bBlockEvent stops one handler from re-entering
''' the other. Every handler calls UpdateButtons afterwards so the enabled buttons match the current
''' text and selection.
''' </summary>
Friend Class frmProfile
	Inherits System.Windows.Forms.Form
	
	Private m_DlgType As ProfileDialogType
	Private m_bResult As Boolean
	Private m_Language As PWUtil4.clsControlLanguageHelper
    ''' <summary>
    ''' Queued edits for rename/delete mode, keyed by the old profile name. The item is the new
    ''' name, and an empty item means delete. btOk_Click applies them in the order they were added.
    ''' </summary>
    Private m_Works As New PWUtil4.clsCollection
    Private m_ProfileName As String
    ''' <summary>
    ''' Set while one change handler runs, so that changing the text or selection in code does not
    ''' run the other handler's logic back into it.
    ''' </summary>
    Private m_bBlockEvent As Boolean = False
	
	''' <summary>
	''' SetLanguage must follow InitializeComponent because it writes to ColumnProfile and to the
	''' form title, which are chosen by m_DlgType.
	''' </summary>
	Public Sub New(ByVal DialogType As ProfileDialogType)
		MyBase.New()
		Me.Text = "Profile"
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		Me.Font = New System.Drawing.Font(System.Windows.Forms.SystemInformation.MenuFont, System.Drawing.FontStyle.Regular)
		m_DlgType = DialogType
        m_Language = New PWUtil4.clsControlLanguageHelper(MainLanguage, Me, Nothing)
        SetLanguage()
	End Sub	

    ''' <summary>
    ''' Returns True and writes ProfileName only if OK completed its mode's work. Cancel, closing
    ''' the window or an exception give False and leave ProfileName unchanged.
    ''' </summary>
    Public Function ShowProfileDialog(ByRef ProfileName As String) As Boolean
        Try
            TraceIn()
            ' Reset so a result from an earlier showing of the same form cannot leak through.
            m_bResult = False
            btRename.Visible = (m_DlgType = ProfileDialogType.prfdRenameDelete)
            btDelete.Visible = (m_DlgType = ProfileDialogType.prfdRenameDelete)
            ' The edit panel holding the text box is hidden only in load mode, where the user can
            ' only pick from the list.
            pnlEdit.Visible = (m_DlgType = ProfileDialogType.prfdAddModify Or m_DlgType = ProfileDialogType.prfdRenameDelete)
            ShowDialog(MainForm)
            If m_bResult Then
                ProfileName = m_ProfileName
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each GetString call takes a lookup key and a German fallback text, used when the current
    ''' language supplies none.
    ''' </summary>
    Private Sub SetLanguage()
        m_Language.Update()
        ColumnProfile.Text = m_Language.GetString("ColumnProfile", "Profil")
        Select Case m_DlgType
            Case ProfileDialogType.prfdAddModify
                Me.Text = m_Language.GetString("TitleAddModify", "Profil hinzufügen / ändern")
            Case ProfileDialogType.prfdLoad
                Me.Text = m_Language.GetString("TitleLoad", "Profil laden")
            Case ProfileDialogType.prfdRenameDelete
                Me.Text = m_Language.GetString("TitleRenameDelete", "Profil umbenennen / löschen")
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Renames only the list entry and records the change. For example, renaming "A" to "B" queues
    ''' key "A" with item "B", and ProfileCol still holds "A" until OK.
    ''' </summary>
    Private Sub btRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRename.Click
        Try
            TraceIn()
            If lsvProfiles.SelectedItems.Count = 1 Then
                m_Works.Add(txtEditProfile.Text, lsvProfiles.SelectedItems.Item(0).Text, Nothing, Nothing)
                lsvProfiles.SelectedItems.Item(0).Text = txtEditProfile.Text
            End If
            UpdateButtons()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub btDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btDelete.Click
        Try
            TraceIn()
            If lsvProfiles.SelectedItems.Count = 1 Then
                ' The empty item is what btOk_Click reads as a deletion of this key.
                m_Works.Add("", lsvProfiles.SelectedItems.Item(0).Text, Nothing, Nothing)
                lsvProfiles.Items.Remove(lsvProfiles.SelectedItems.Item(0))
            End If
            UpdateButtons()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Closing here leaves m_bResult False, so queued rename/delete edits in m_Works are discarded.
    ''' </summary>
    Private Sub btCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btCancel.Click
        Me.Close()
    End Sub

    Private Sub btOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btOk.Click
        Try
            TraceIn()
            Select Case m_DlgType
                Case ProfileDialogType.prfdAddModify
                    For Each Item As ListViewItem In lsvProfiles.Items
                        ' Case-insensitive match, so typing "work" finds an existing "Work".
                        ' Answering No leaves the dialog open so the name can be edited.
                        If String.Compare(Item.Text, txtEditProfile.Text, True) = 0 Then
                            Dim Question As String = String.Format(m_Language.GetString("replaceProfileMsg", "Möchten Sie existierendes Profil '{0}' ersetzen?"), Item.Text)
                            Dim Title As String = m_Language.GetString("replaceProfileTitle", "Profil ersetzen")
                            If PWPO.ShowMessageBox(ProfileCol, Question, Title, PWID.QuaneVelEnumMessageTypes.YesNo Or PWID.QuaneVelEnumMessageTypes.Question) = PWID.QuaneVelEnumMessageReturn.MessageNo Then
                                Exit Sub
                            End If
                            Exit For
                        End If
                    Next
                    ' If nothing matched, the typed name is returned as a new profile.
                    m_ProfileName = txtEditProfile.Text
                    m_bResult = True
                Case ProfileDialogType.prfdLoad
                    ' Without exactly one selection, m_bResult stays False, but the dialog still
                    ' closes below.
                    If lsvProfiles.SelectedItems.Count = 1 Then
                        m_ProfileName = lsvProfiles.SelectedItems.Item(0).Text
                        m_bResult = True
                    End If
                Case ProfileDialogType.prfdRenameDelete
                    Dim lIndex As Integer

                    ' The collection is 1-based, so it runs from 1 to Count inclusive.
                    For lIndex = 1 To m_Works.Count
                        If m_Works.Item(lIndex, Nothing) = "" Then
                            ProfileCol.Remove(m_Works.Key(lIndex))
                        Else
                            ProfileCol.Rename(m_Works.Key(lIndex), m_Works.Item(lIndex, Nothing))
                        End If
                    Next
                    m_bResult = True
                Case Else
            End Select
            ' Reached in every mode unless the replace question was answered No.
            Me.Close()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
	
    Private Sub UpdateButtons()
        Try
            TraceIn()
            Dim bFound As Boolean
            Select Case m_DlgType
                Case ProfileDialogType.prfdAddModify
                    ' Default profile names are skipped when the list is filled in OnLoad, and
                    ' here they are rejected as target names.
                    btOk.Enabled = Not clsProfileCollection.IsDefaultProfile(txtEditProfile.Text) And txtEditProfile.Text.Length > 0
                Case ProfileDialogType.prfdLoad
                    btOk.Enabled = lsvProfiles.SelectedItems.Count = 1
                Case ProfileDialogType.prfdRenameDelete
                    bFound = False
                    For Each Item As ListViewItem In lsvProfiles.Items
                        If String.Compare(Item.Text, txtEditProfile.Text, True) = 0 Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    ' Rename needs a non-empty, non-default name, one selected item, and a name
                    ' not already in the list. Selecting an item copies its name into the text
                    ' box, so bFound is True and Rename stays disabled until the text is changed.
                    btRename.Enabled = Not clsProfileCollection.IsDefaultProfile(txtEditProfile.Text) And txtEditProfile.Text.Length > 0 And lsvProfiles.SelectedItems.Count = 1 AndAlso Not bFound
                    ' Delete is offered only while the text box still shows the selected item's
                    ' name, ignoring case.
                    btDelete.Enabled = lsvProfiles.SelectedItems.Count = 1 AndAlso String.Compare(txtEditProfile.Text, lsvProfiles.SelectedItems.Item(0).Text, True) = 0
                    ' OK has nothing to apply until at least one edit is queued.
                    btOk.Enabled = m_Works.Count > 0
                Case Else
            End Select
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub
	
    ''' <summary>
    ''' Fills the list from ProfileCol, starting at index 1, leaving out default profiles, then sets
    ''' the buttons. The base OnLoad runs after the Try block, so it still runs if filling the list
    ''' fails.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            TraceIn()
            Dim lIndex As Integer
            Dim lItem As ListViewItem
            Dim m_Profile As clsProfile

            lsvProfiles.Items.Clear()
            For lIndex = 1 To ProfileCol.Count
                m_Profile = ProfileCol.Item(lIndex)
                If clsProfileCollection.IsDefaultProfile(m_Profile.Name) Then Continue For
                lItem = lsvProfiles.Items.Add(m_Profile.Name)
            Next
            UpdateButtons()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        MyBase.OnLoad(e)
    End Sub

    Private Sub lsvProfiles_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsvProfiles.DoubleClick
        Try
            TraceIn()
            ' Double-click acts as OK only in add/modify and load modes; in rename/delete mode it
            ' does nothing.
            If (m_DlgType = ProfileDialogType.prfdAddModify Or m_DlgType = ProfileDialogType.prfdLoad) Then
                btOk_Click(btOk, New System.EventArgs())
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
	
    Private Sub lsvProfiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsvProfiles.SelectedIndexChanged
        Try
            TraceIn()
            ' Set while txtEditProfile_TextChanged is changing the selection, so its selection
            ' changes do not write the name back into the text box.
            If m_bBlockEvent Then Exit Sub
            m_bBlockEvent = True
            If lsvProfiles.SelectedItems.Count = 1 Then
                ' Because the flag is already set, the TextChanged event raised by this assignment
                ' returns at once.
                txtEditProfile.Text = lsvProfiles.SelectedItems.Item(0).Text
            End If
            UpdateButtons()
            m_bBlockEvent = False
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
	
    ''' <summary>
    ''' Runs the text-change logic on focus so the list selection and buttons match the current
    ''' text.
    ''' </summary>
    Private Sub txtEditProfile_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEditProfile.GotFocus
        txtEditProfile_TextChanged(sender, e)
    End Sub

    Private Sub txtEditProfile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEditProfile.TextChanged
        Try
            TraceIn()
            If m_bBlockEvent Then Exit Sub
            m_bBlockEvent = True
            If m_DlgType = ProfileDialogType.prfdAddModify Then
                ' In add/modify mode the selection follows the typed name: it is cleared, then set
                ' on the first case-insensitive match, showing which profile OK would replace.
                If lsvProfiles.SelectedItems.Count = 1 Then
                    lsvProfiles.SelectedItems(0).Selected = False
                End If
                For Each Item As ListViewItem In lsvProfiles.Items
                    If String.Compare(Item.Text, txtEditProfile.Text, True) = 0 Then
                        lsvProfiles.Items(Item.Index).Selected = True
                        Exit For
                    End If
                Next
            End If
            UpdateButtons()
            m_bBlockEvent = False
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
End Class
