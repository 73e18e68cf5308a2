' Lists the device catalogue in a checkable list view and writes the user's visibility choices
' back to it. OnLoad fills the list through FillDevices, and each row keeps its catalogue node in
' Tag. btOk_Click reads those nodes back from the rows, sets each node's Visible flag from its
' checkbox and saves the catalogue only when at least one flag changed.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

Friend Class frmDeviceSelector
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created in the constructor with this form and MainLanguage, then updated once to apply the
    ''' language to the form's controls.
    ''' </summary>
    Dim m_Language As PWUtil4.clsControlLanguageHelper
	''' <summary>
	''' The highest value, CMAXIMAGE = 6, equals the number of leading images that FillDevices keeps
	''' in imgTree.
	''' </summary>
	Const CINTERFACE As Integer = 0
	Const CDEVICE As Integer = 1
	Const CGATEWAY As Integer = 2
	Const CBLOCK As Integer = 3
	Const CGROUP As Integer = 4
	Const CQUANEVEL As Integer = 5
	Const CMAXIMAGE As Integer = 6
	
	''' <summary>
	''' FillDevices derives CTYPE_INTERFACE, CTYPE_DEVICE and CTYPE_GATEWAY from protocol counts,
	''' and its fallback icon indices reuse these values.
	''' </summary>
	Const CTYPE_INTERFACE As Integer = 0
	Const CTYPE_DEVICE As Integer = 1
	Const CTYPE_GATEWAY As Integer = 2
	Const CTYPE_BLOCK As Integer = 3
	Const CTYPE_GROUP As Integer = 4
	Const CTYPE_COMPANY As Integer = 5
	Const CTYPE_PROTOCOL As Integer = 6
    ''' <summary>
    ''' Maps a node id, used as the Collection key, to that node's image index in imgTree; it is
    ''' rebuilt on each fill.
    ''' </summary>
    Dim m_ImageMapCol As Collection

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Set after InitializeComponent so that it overrides the font the designer assigned.
        Me.Font = New Font(SystemInformation.MenuFont, System.Drawing.FontStyle.Regular)
        m_Language = New PWUtil4.clsControlLanguageHelper(MainLanguage, Me, Nothing)
        m_Language.Update()
    End Sub

    Private Sub btOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btOk.Click
        Dim Node As PWID.IQuaneVelCatalogueNode
        Dim BoolWasChanged As Boolean = False
        Dim lvItem As ListViewItem

        For Each lvItem In lsvModule.Items
            Node = lvItem.Tag
            ' Once a difference is found the flag stays True; the comparison has to run before the
            ' assignment below overwrites Visible.
            If Not BoolWasChanged Then
                BoolWasChanged = Node.Visible <> lvItem.Checked
            End If
            Node.Visible = lvItem.Checked
        Next
        ' An unchanged list closes the form without saving the catalogue.
        If BoolWasChanged Then
            ' Katalog neu speichern
            PWBOInt.SaveDeviceCatalogue()
        End If
        Me.Close()
    End Sub

    Private Sub FillDevices()
        ' matches Devicetype
        Dim lDeviceType As Long
        Dim iNode As Integer
        Dim bValid As Boolean
        Dim Node As PWID.IQuaneVelCatalogueNode
        Dim Nodes As PWID.IQuaneVelCatalogueNodeCollection
        Dim lMatchDeviceType As Long
        Dim imgIndex As Long
        Dim ItemX As System.Windows.Forms.ListViewItem
        Dim deviceIndex As Integer
        Dim protocols As String

        m_ImageMapCol = New Collection

        ' Removes the icons added by an earlier fill and keeps the first six fixed images, so
        ' indices 0 to 2 stay valid for the fallback below.
        While imgTree.Images.Count > 6
            imgTree.Images.RemoveAt(6)
        End While

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Nodes = PWBO.Catalogue()
        lsvModule.SuspendLayout()
        lsvModule.Items.Clear()

        For iNode = 1 To Nodes.Count
            Node = Nodes.Item(iNode)
            ' Private nodes get no row, so the user cannot change their visibility here.
            If Not Node.PrivateNode Then
                ' jeden Katalogeintrag mit C-Item Geräteknoten als eigene Zeile in Sicht übernehmen
                ' hier erst das Icon besorgen und hinzufügen
                If Not Node.Icon Is Nothing Then
                    imgTree.Images.Add(Node.Icon)
                    imgIndex = imgTree.Images.Count - 1
                    m_ImageMapCol.Add(imgIndex, Node.id)
                End If
                lMatchDeviceType = -1
                ' Required and supported protocols give a gateway, required only a device,
                ' supported only an interface, and neither leaves -1; for example, one required
                ' and zero supported protocols gives CTYPE_DEVICE.
                If Node.RequiredProtocols.Count > 0 Then
                    If Node.SupportedProtocols.Count > 0 Then
                        lMatchDeviceType = CTYPE_GATEWAY
                    Else
                        lMatchDeviceType = CTYPE_DEVICE
                    End If
                Else
                    If Node.SupportedProtocols.Count > 0 Then
                        lMatchDeviceType = CTYPE_INTERFACE
                    End If
                End If
                If (lDeviceType >= 0) And (lMatchDeviceType >= 0) Then
                    If lMatchDeviceType = lDeviceType Then
                        bValid = True
                    End If
                Else
                    bValid = True
                End If

                ' hinzufügen des Gerätes
                ItemX = lsvModule.Items.Add(Node.Name)
                Try
                    ' Collection.Item throws for a key that is not present, so a node without its
                    ' own icon falls through to the catch block.
                    imgIndex = CLng(m_ImageMapCol.Item(Node.id))
                Catch ex As Exception
                    ' The fallback icon is image 0 for an interface, image 2 for a gateway and
                    ' image 1 for everything else, including nodes of type -1.
                    Select Case lMatchDeviceType
                        Case 0
                            imgIndex = 0
                        Case CTYPE_GATEWAY
                            imgIndex = CTYPE_GATEWAY
                        Case Else
                            imgIndex = 1
                    End Select
                End Try
                ItemX.ImageIndex = imgIndex
                protocols = ""
                ' Joins the required protocol names with "; ", so protocols A and B give "A; B",
                ' and a node with none gets an empty column.
                For deviceIndex = 1 To Node.RequiredProtocols.Count
                    If deviceIndex > 1 Then
                        protocols = protocols & "; "
                    End If
                    protocols = protocols & Node.RequiredProtocols.Item(deviceIndex).Name
                Next
                ItemX.SubItems.Add(protocols)
                ItemX.SubItems.Add(Node.Vendor)
                ItemX.SubItems.Add(Node.Group)
                ' btOk_Click reads this node back from the row to store the checkbox state.
                ItemX.Tag = Node
                ItemX.Checked = Node.Visible
            End If
        Next
        lsvModule.ResumeLayout(False)

        If lsvModule.Items.Count > 0 Then
            lsvModule.Items.Item(0).Selected = True
        End If
        lsvModule.Sorter(0, System.Windows.Forms.SortOrder.Ascending)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try
            TraceIn()

            ' The list is filled before MyBase.OnLoad, so Load handlers already see the rows; any
            ' exception is shown to the user instead of stopping the form, and TraceOut is then
            ' skipped.
            FillDevices()

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

        MyBase.OnLoad(e)
    End Sub
End Class
