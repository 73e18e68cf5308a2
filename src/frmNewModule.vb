' Shows a modal list of catalogue nodes that may be added under a given project node and returns
' the one the user picks. ShowDialog stores the parent node, stops with a message if the parent
' supports no protocols, and shows the form. OnLoad then calls FillListView, which filters the
' catalogue by visibility and protocol match. Choosing a row stores its node in m_CatalogNode, and
' OK clears m_Cancel before closing, so ShowDialog returns that node only after OK or a
' double-click.
Imports PWID
Imports PWUtil4

Friend Class frmNewModule
	Inherits System.Windows.Forms.Form
	
	
	'KONSTANTEN f. DIE WERTE IN DIEM CTYPE ARRAY
	Const CINTERFACE As Integer = 0
	Const CDEVICE As Integer = 1
	Const CGATEWAY As Integer = 2
	Const CBLOCK As Integer = 3
	Const CGROUP As Integer = 4
	Const CQUANEVEL As Integer = 5
	Const CMAXIMAGE As Integer = 6
	
	Const CTYPE_INTERFACE As Integer = 0
	Const CTYPE_DEVICE As Integer = 1
	Const CTYPE_GATEWAY As Integer = 2
	Const CTYPE_BLOCK As Integer = 3
	Const CTYPE_GROUP As Integer = 4
	Const CTYPE_COMPANY As Integer = 5
	
	' True: Dialog mit Abbruch beendet
	Dim m_Cancel As Boolean
	
	Dim m_ParentNode As IQuaneVelProjectNode
	
	Dim m_CatalogNode As IQuaneVelCatalogueNode
	Private m_Language As clsControlLanguageHelper
	
	''' <summary>
	''' A Nothing parentnode skips the protocol check here, and FillListView then lists only nodes
	''' that require no protocol.
	''' </summary>
	Function ShowDialog(ByVal parentnode As IQuaneVelProjectNode) As IQuaneVelCatalogueNode
        Dim CatalgoNode As IQuaneVelCatalogueNode
		
		CatalgoNode = Nothing
		
		m_ParentNode = parentnode
		If Not m_ParentNode Is Nothing Then
            If m_ParentNode.CatalogueObject.SupportedProtocols.Count = 0 Then
                ShowMessage(MSG_NO_CHILDS_AVAILABLE, QuaneVelEnumMessageTypes.Information, 0, m_ParentNode.Caption)
                Return Nothing
            End If
		End If
		
		' m_Cancel starts True, so closing through Cancel or the window's close box returns
		' Nothing.
		m_Cancel = True
        MyBase.ShowDialog(MainForm)
		If m_Cancel = False Then
            ' This stays Nothing if the list held no entries, because m_CatalogNode is only set
            ' when a row is selected.
            CatalgoNode = m_CatalogNode
        End If
		
        Return CatalgoNode
	End Function
	
	
	
	Sub New()
		MyBase.New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
		InitializeComponent()
        Me.Font = New Font(System.Windows.Forms.SystemInformation.MenuFont, FontStyle.Regular)
        m_Language = New clsControlLanguageHelper(MainLanguage, Me, Nothing)
        m_Language.Update()
    End Sub
	
    Private Sub FillListView()
        Dim Catalog As IQuaneVelCatalogueNodeCollection
        Dim Node As IQuaneVelCatalogueNode
        Dim Found As Boolean
        Dim i As Long
        Dim k As Long
        Dim c As Long
        Dim SupportedProtocols As IQuaneVelProtocolCollection = Nothing
        Dim Item As ListViewItem
        Dim x As Long
        Dim y As Short
        Dim SupportedProtocol As IQuaneVelProtocol
        Dim ProtocolId As IQuaneVelProtocol

        Cursor.Current = Cursors.WaitCursor

        If Not m_ParentNode Is Nothing Then
            SupportedProtocols = m_ParentNode.CatalogueObject.SupportedProtocols
        End If

        Catalog = PWBO.Catalogue
        lsvDevice.Items.Clear()
        For i = 1 To Catalog.Count
            Node = Catalog.Item(i)

            ' Private nodes are never listed; non-visible ones appear only while the developer
            ' checkbox is ticked.
            Found = (Not Node.PrivateNode) AndAlso (chkShowHidden.Checked OrElse Node.Visible)

            'Entwicklerkatalogseiten werden nicht angezeigt
            ' Prüfung auf zugelassenes Protokoll
            If Found Then
                If Not SupportedProtocols Is Nothing Then
                    Found = False
                    ' A node qualifies if any of its required protocol Ids equals any protocol Id
                    ' the parent supports. Exit For only leaves the y loop, so the check after it
                    ' ends the x loop too. For example, with a parent supporting {A,B} and a node
                    ' requiring {C,B}, x=1 finds no match and x=2 matches at y=2.
                    For x = 1 To SupportedProtocols.Count
                        SupportedProtocol = SupportedProtocols.Item(x)
                        For y = 1 To Node.RequiredProtocols.Count
                            ProtocolId = Node.RequiredProtocols.Item(y)
                            If SupportedProtocol.Id = ProtocolId.Id Then
                                Found = True
                                Exit For
                            End If
                        Next
                        If Found Then Exit For
                    Next
                Else
                    ' Without a parent, only nodes needing no protocol are listed.
                    Found = (Node.RequiredProtocols.Count = 0)
                End If



            End If

            If Found Then
                'Kombiniertes Bild und Maske berechnen
                k = 0
                ' The default image index is 0 for nodes that require no protocol, 1 for nodes
                ' that require protocols but support none, and 2 for nodes that do both.
                If Node.RequiredProtocols.Count > 0 Then
                    If Node.SupportedProtocols.Count > 0 Then
                        k = 2
                    Else
                        k = 1
                    End If
                End If

                ' "Name" der Node als Eintrag im ListView anlegen
                Item = lsvDevice.Items.Add(Node.Name)

                If Not Node.Icon Is Nothing Then
                    ' A node's own icon is appended to imgTree, and its new last index replaces
                    ' the default.
                    imgTree.Images.Add(Node.Icon)
                    k = imgTree.Images.Count - 1
                End If

                Item.ImageIndex = k

                ' Vendor als zweites Element anfügen
                Item.SubItems.Add(Node.Vendor)

                ' Node an das Item dranhängen
                Item.Tag = Node
            End If
        Next
        lsvDevice.Sorter(0, SortOrder.Ascending)

        If lsvDevice.Items.Count > 0 Then
            ' Selecting the first row raises SelectedIndexChanged, which sets m_CatalogNode and
            ' the description, so OK works without a click.
            lsvDevice.Items.Item(0).Selected = True
        End If
        Cursor.Current = Cursors.Default
    End Sub
	
    Private Sub btCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btCancel.Click
		Close()
	End Sub
	
    Private Sub btOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btOk.Click
		
		m_Cancel = False
		Close()
		
	End Sub
	
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        Try
            modDebug.TraceIn()
            ' Only the developer role can see, and so toggle, hidden entries.
            chkShowHidden.Visible = (PWUA.UserRole = PWID.QuaneVelEnumUserRole.QuaneVelDeveloper)
            FillListView()
            modDebug.TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

        MyBase.OnLoad(e)
	End Sub
	
    Private Sub lsvDevice_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsvDevice.DoubleClick
        ' A double-click accepts the row just as OK does.
        btOk_Click(sender, e)
    End Sub

    Private Sub lsvDevice_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsvDevice.SelectedIndexChanged
        With lsvDevice
            If .SelectedItems.Count > 0 Then
                ' Tag holds the catalogue node that FillListView attached to the row.
                m_CatalogNode = .SelectedItems(0).Tag
                lblDesc.Text = m_CatalogNode.Description
            End If

        End With

    End Sub

    Private Sub chkShowHidden_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowHidden.CheckedChanged
        ' The choice is cleared before refilling so a node that drops out of the list cannot be
        ' returned.
        m_CatalogNode = Nothing
        lblDesc.Text = ""
        FillListView()
    End Sub
End Class
