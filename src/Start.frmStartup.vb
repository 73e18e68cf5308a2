' Shows a startup dialog where the user chooses how to begin. The choices are a new or opened
' project, up to five recent files, a template from the template folder, or an add-in or entry
' point. Each choice is a string made of a CWIZ_PREFIX_ constant plus a payload (a path, a 1-based
' add-in index or an entry point id), kept in a link label's Tag or in grid column 1. OpenDiaolog
' stores the lists and shows the form modally, and OnLoad builds the controls from them, so they
' must be set before ShowDialog. Clicks commit a choice and close the form; focus and row changes
' only record it.
Option Strict On
Option Explicit On 
Imports System
Imports PWUtil4
Imports PWID

Public Class frmStartup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set only while the dialog is open; OnLoad reads its items by 1-based index, and that index
    ''' becomes the payload of each add-in choice.
    ''' </summary>
    Private m_AddinCol As clsCollection = Nothing
    Private m_EntryPoingCol As clsCollection = Nothing
    ''' <summary>
    ''' Holds the current choice as prefix plus payload; whatever it holds when the dialog closes is
    ''' what OpenDiaolog returns.
    ''' </summary>
    Private m_SelectedFile As String
    Private m_RecentFiles() As String

    Private m_Language As clsControlLanguageHelper = Nothing


    Public Function OpenDiaolog(ByVal recentfiles() As String, _
                                ByVal addincol As clsCollection, _
                                ByVal epacol As clsCollection) As String

        m_RecentFiles = recentfiles
        m_AddinCol = addincol
        m_EntryPoingCol = epacol

        ' Defaults to a new project, so closing the dialog before any choice is recorded returns
        ' that choice.
        m_SelectedFile = CWIZ_PREFIX_PROJECTNEW
        ' Blocks until the form closes; the returned string does not depend on the DialogResult,
        ' only on m_SelectedFile.
        ShowDialog(MainForm)
        ' The collections are released once the dialog has closed, so a later OpenDiaolog call
        ' must pass them again.
        m_EntryPoingCol = Nothing
        m_AddinCol = Nothing
        Return m_SelectedFile
    End Function

    Public Sub New()

        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Uses the system menu font so the dialog matches the user's menu text size.
        Font = New Font(SystemInformation.MenuFont, FontStyle.Regular)

        ' Applies the current UI language to the form's controls right after they are created.
        m_Language = New clsControlLanguageHelper(MainLanguage, Me, Nothing)
        m_Language.Update()
    End Sub


    Protected Overloads Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        m_Language = New clsControlLanguageHelper(MainLanguage, Me, Nothing)

        Dim lblCollection As New Collection
        lblCollection.Add(lblFile1)
        lblCollection.Add(lblFile2)
        lblCollection.Add(lblFile3)
        lblCollection.Add(lblFile4)
        lblCollection.Add(lblFile5)

        Dim i As Integer

        ' All five recent-file labels start hidden; only those that receive a file are shown again
        ' below.
        For i = 1 To 5
            Dim lbl As LinkLabel = CType(lblCollection.Item(i), LinkLabel)
            lbl.Visible = False
        Next

        For i = 1 To 5
            Dim filename As String
            ' The array is read at indexes 1 to 5, so the caller must pass at least six elements
            ' with the files starting at index 1.
            filename = m_RecentFiles(i)

            ' An empty entry ends the list, so a file after an empty slot is never shown.
            If filename = "" Then Exit For
            Dim lbl As LinkLabel = CType(lblCollection.Item(i), LinkLabel)
            lbl.Visible = True
            ToolTip.SetToolTip(lbl, filename)
            ' The Tag keeps the full path; the label text may be shortened below, and the tooltip
            ' shows the full name.
            lbl.Tag = CWIZ_PREFIX_FILE & filename

            ' A 70-character path is shown as the first 30 characters of its folder, then " ...
            ' \", then the file name.
            If Len(filename) > 40 Then
                filename = Mid(clsFile.GetPath(filename), 1, 30) & " ... \" & clsFile.StripPath(filename)
            End If

            lbl.Text = filename
        Next

        If i <= 5 Then
            Dim lblNoFile As LinkLabel = CType(lblCollection.Item(i), LinkLabel)
        End If

        '.........................................................
        ' New: Top Open: All Projectfiles
        lblNewProject.Tag = CWIZ_PREFIX_PROJECTNEW
        lblOpenProject.Tag = CWIZ_PREFIX_PROJECTOPEN

        '.........................................................
        ' Templates:
        Dim tplFilename As String

        ' Dir returns bare file names, so the template path is prepended when the choice is
        ' stored; each Dir() call returns the next match, and "" ends the loop.
        tplFilename = Dir(modGlobalVariables.QuaneVel.TemplatePath & "*.tpw")
        Do While tplFilename <> ""
            Dim docname As String
            docname = clsFile.StripPath(tplFilename)
            gridTemplate.Rows.Add()
            Dim rowindex As Integer = gridTemplate.Rows.Count - 1
            Dim row As C1.Win.C1FlexGrid.Row
            row = gridTemplate.Rows(rowindex)
            row(0) = PWUtil4.clsStringUtil.NextString(docname, ".", "", False)
            row(1) = CWIZ_PREFIX_TEMPLATE & modGlobalVariables.QuaneVel.TemplatePath & tplFilename

            gridTemplate.SetCellImage(rowindex, 0, imglstIcons.Images(0))
            tplFilename = Dir()
        Loop 'Vorlagen
        '.........................................................
        ' Verfügbare Addins:
        Dim addin As IQuaneVelMenuItem = Nothing
        For i = 1 To m_AddinCol.Count
            ' Add-ins and entry points share one grid and are told apart only by their prefix.
            addin = CType(m_AddinCol.Item(i, Nothing), IQuaneVelMenuItem)
            gridAddins.Rows.Add()
            Dim rowindex As Integer = gridAddins.Rows.Count - 1
            Dim row As C1.Win.C1FlexGrid.Row
            row = gridAddins.Rows(rowindex)
            row(0) = addin.Caption
            row(1) = CWIZ_PREFIX_ADDIN & i.ToString
            gridAddins.SetCellImage(rowindex, 0, imglstIcons.Images(1))
        Next
        '.........................................................
        ' Verfügbare Entry Point Addins:
        Dim epa As clsEntryPointDesc = Nothing
        For i = 1 To m_EntryPoingCol.Count
            epa = CType(m_EntryPoingCol.Item(i, Nothing), clsEntryPointDesc)
            gridAddins.Rows.Add()
            Dim rowindex As Integer = gridAddins.Rows.Count - 1
            Dim row As C1.Win.C1FlexGrid.Row
            row = gridAddins.Rows(rowindex)
            row(0) = epa.Name
            ' Entry points use their Id as payload, not their position in the collection.
            row(1) = CWIZ_PREFIX_ENTRYPOINT & epa.Id
            gridAddins.SetCellImage(rowindex, 0, imglstIcons.Images(1))
        Next

        ' A True setting converts to -1 as a Short, so multiplying by -1 gives 1 for checked and 0
        ' for unchecked.
        Call PWUtil4.clsCheckbox.SetCheckbox(chkStartupWizard, CType(ProgramParameterShowStartupWizard.Value, Short) * -1S)
    End Sub

    Protected Overloads Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim chk As Integer
        chk = CType(PWUtil4.clsCheckbox.GetCheckbox(chkStartupWizard, 1, 0), Integer)
        ' Any nonzero value converts to True, so a checked box turns the setting on.
        Dim bl As Boolean = CType((chk * -1), Boolean)
        ' The setting is written back only when it changed.
        If CType(ProgramParameterShowStartupWizard.Value, Boolean) <> bl Then
            ProgramParameterShowStartupWizard.Value = bl
        End If
        MyBase.OnClosing(e)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        Dim angle As Single
        Dim txc As Color
        Dim bgc As Color
        Dim rc As Rectangle
        txc = Color.White
        bgc = BackColor
        ' The rectangle is grown by one pixel on every side so the gradient reaches the form's
        ' edges.
        rc = New Rectangle(0, 0, Width, Height)
        rc.Inflate(1, 1)
        ' At 90 degrees the gradient runs from white at the top to the back color at the bottom.
        angle = 90.0!
        ' A gradient brush cannot be built from an empty rectangle, so a collapsed form paints
        ' nothing.
        If rc.Width > 0 And rc.Height > 0 Then
            Dim br As New System.Drawing.Drawing2D.LinearGradientBrush(rc, txc, bgc, angle)
            pevent.Graphics.FillRectangle(br, rc)
            br.Dispose()
        End If
    End Sub

    Private Sub lblFile_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
            Handles lblOpenProject.LinkClicked, lblFile5.LinkClicked, lblFile4.LinkClicked, lblFile3.LinkClicked, lblFile2.LinkClicked, lblFile1.LinkClicked, lblNewProject.LinkClicked
        Dim label As LinkLabel = CType(sender, LinkLabel)
        m_SelectedFile = CType(label.Tag, String)
        ' Setting DialogResult closes the modal form, so this click ends the dialog with the
        ' label's choice.
        Me.DialogResult = DialogResult.OK
    End Sub
    ''' <summary>
    ''' Keyboard focus records the label's choice without closing, so closing the form later returns
    ''' it.
    ''' </summary>
    Private Sub lblFile_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles lblOpenProject.GotFocus, lblFile5.GotFocus, lblFile4.GotFocus, lblFile3.GotFocus, lblFile2.GotFocus, lblFile1.GotFocus, lblNewProject.GotFocus
        Dim label As LinkLabel = CType(sender, LinkLabel)
        m_SelectedFile = CType(label.Tag, String)
    End Sub
    Private Sub grid_MouseDown(ByVal sender As System.Object, _
                               ByVal e As System.Windows.Forms.MouseEventArgs) _
          Handles gridAddins.MouseDown, gridTemplate.MouseDown

        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        ' The hit test turns the click position into a grid row; a click on the grid outside any
        ' row gives a negative row and does nothing.
        Dim hti As C1.Win.C1FlexGrid.HitTestInfo = grid.HitTest(e.X, e.Y)
        Dim rowIdx As Integer = hti.Row
        If (rowIdx >= 0) And (rowIdx <= grid.Rows.Count) Then
            Dim row As C1.Win.C1FlexGrid.Row
            row = grid.Rows(rowIdx)
            ' Column 1 holds the encoded choice; column 0 only shows the caption and icon.
            m_SelectedFile = CType(row(1), String)
            Me.DialogResult = DialogResult.OK

        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' A selection change records the row's choice without closing the dialog, as the label focus
    ''' handler does.
    ''' </summary>
    Private Sub grid_RowColChange(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles gridAddins.RowColChange, gridTemplate.RowColChange

        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        Dim rowIdx As Integer = grid.RowSel
        If (rowIdx >= 0) And (rowIdx <= grid.Rows.Count) Then
            Dim row As C1.Win.C1FlexGrid.Row
            row = grid.Rows(rowIdx)
            m_SelectedFile = CType(row(1), String)

        End If


    End Sub

End Class
