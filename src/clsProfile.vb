' Persists the main window's arrangement as XML: the toolstrip panels, either the tabbed or the
' classic MDI window layout, the docking panes, the project nodes with their connection state, the
' open windows and per-add-in information. An instance holds one named profile, whose whole
' PWProfile element is kept as text in m_XMLString; CaptureProfile or ReadProfileXML fill it, and
' each Restore, Get and Load method re-parses that text and hands one section back to MainForm,
' the dock manager, the tabbed container or the add-ins. Shared members read and write the
' per-user layout files in the folder from GetUserAppDataPath, and all their writes go through one
' named mutex. Every section carries its own FormatVersion, which must pass
' clsVersion.IsSupportable before the section is used. Classic MDI restore runs in two steps: a
' load or PreRestore call caches the ClassicMDIConfig node, and GetMDIChildData then answers
' per-window questions from that cache.
Imports System.Xml
Imports PWUtil4

''' <summary>
''' Instance state describes one profile, while the Shared members work on the layout files and the
''' current window set without an instance; the classic MDI loader is an instance method and fills
''' m_ClassicMDINode.
''' </summary>
Public Class clsProfile

    ''' <summary>
    ''' Layout file names. Loaders join them to GetUserAppDataPath with Path.Combine, but saves,
    ''' deletes and loadability checks append them directly to that path, which relies on its
    ''' trailing separator.
    ''' </summary>
    Public Const CLASSICMDICFGFILE As String = "ClassicMDIConfig.xml"
    Public Const TABBEDCFGFILE As String = "TabbedMDIConfig.xml"
    Public Const DOCKINGCFGFILE As String = "DockingConfig.xml"
    Public Const TOOLSTRIPSFILE As String = "ToolStripsConfig.xml"
    ''' <summary>
    ''' The element and attribute names below form the stored XML schema. Lookups go by exact tag
    ''' and attribute name, so changing any value makes existing files and saved profiles unreadable
    ''' by the matching loader.
    ''' </summary>
    Private Const CPROFILENODE As String = "PWProfile"
    Private Const CCLASSICMDILAYOUTNODE As String = "QuaneVelClassicMDILayout"
    Private Const CCLASSICMDICONFIGNODE As String = "ClassicMDIConfig"
    Public Const CCLASSICMDIWINDOWNODE As String = "ClassicMDIWindow"
    Private Const CTABBEDLAYOUTNODE As String = "DotNetMagicTabbedLayout"
    Private Const CTABBEDDATANODE As String = "PWTabbedData"
    Private Const CTABBEDMDIWINDOWNODE As String = "TabbedMDIWindow"
    Private Const CDOCKINGLAYOUTNODE As String = "DotNetMagicDockingLayout"
    Private Const CDOCKDATANODE As String = "PWDockingData"
    Private Const CDOCKABLEWINDOWSNODE As String = "DockableWindows"
    Public Const CDOCKABLEWINDOWNODE As String = "DockableWindow"
    Public Const CWINDOWNODE As String = "WindowNode"
    Private Const CTOOLSTRIPSLAYOUTNODE As String = "QuaneVelToolStripsLayout"
    Private Const CTOOLSTRIPSCONFIGNODE As String = "ToolStripsConfig"
    Private Const CTOOLSTRIPSPANELNODE As String = "ToolStripPanel"
    Private Const CTOOLSTRIPNODE As String = "ToolStrip"
    Private Const CPROJNODESNODE As String = "ProjNodes"
    Public Const CPROJNODENODE As String = "ProjNode"
    Private Const CWINDOWSNODE As String = "PWWindows"
    Public Const CDTMWINDOWNODE As String = "DTMWindow"
    Public Const CADDINWINDOWNODE As String = "AddInWindow"
    Public Const CPWPOWINDOWNODE As String = "PWPOWindow"
    Private Const CADDINSNODE As String = "Addins"
    Private Const CADDINNODE As String = "Addin"
    Private Const CPROFILENAMEATTR As String = "name"
    Private Const CMDITYPEATTR As String = "mdiType"
    Private Const CFORMATVERSIONATTR As String = "FormatVersion"
    Public Const CUNIQUENAMEATTR As String = "uniqueName"
    Public Const CDTMCONNECTEDATTR As String = "connected"
    Public Const CSRCIDATTR As String = "idSource"
    Public Const CWINUITYPATTR As String = "uiTyp"
    Public Const CWINTYPINFOATTR As String = "typInfo"
    Private Const CSIZEATTR As String = "Size"
    Private Const CLOCATIONATTR As String = "Location"
    Private Const CSTATEATTR As String = "State"
    Private Const CTOPMOSTATTR As String = "isTopMost"
    Private Const CALIGNMENTATTR As String = "Alignment"
    Private Const CROWATTR As String = "Row"
    Private Const CPOSITIONATTR As String = "Position"
    Private Const CVISIBLEATTR As String = "Visible"
    Private Const CPROFILEINFOATTR As String = "ProfileInformation"

    ''' <summary>
    ''' Values of the mdiType attribute; ReadProfileXML treats any value other than TabbedMDI as
    ''' classic MDI.
    ''' </summary>
    Private Const CTABBEDMDITYPEVAL As String = "TabbedMDI"
    Private Const CCLASSICMDITYPEVAL As String = "ClassicMDI"
    ''' <summary>
    ''' Alignment attribute values of a ToolStripPanel. CaptureToolStripsData writes them from
    ''' TabAlignment and LoadToolStripData maps them back, so both lists must stay in step.
    ''' </summary>
    Private Const CALIGNTOPVAL As String = "Top"
    Private Const CALIGNBOTTOMVAL As String = "Bottom"
    Private Const CALIGNLEFTVAL As String = "Left"
    Private Const CALIGNRIGHTVAL As String = "Right"

    ''' <summary>
    ''' Current format version of each section. It is written on save and passed to
    ''' clsVersion.IsSupportable by the matching validator when a stored version is read back.
    ''' </summary>
    Private Const CCURPROFILEVERSION As String = "1.3"
    Private Const CCURCLASSICDATAVERSION As String = "1.1"
    Private Const CCURTABBEDDATAVERSION As String = "1.1"
    Private Const CCURDOCKDATAVERSION As String = "1.1"
    Private Const CCURSTRIPDATAVERSION As String = "1.0"
    Private Const CCURADDINSDATAVERSION As String = "1.0"

    Private m_Name As String = ""
    ''' <summary>
    ''' Nothing means there is no usable profile; ReadProfileXML and CaptureProfile set it, and
    ''' IsValidProfile checks it.
    ''' </summary>
    Private m_FormatVersion As clsVersion

    ''' <summary>
    ''' The whole PWProfile element as text, with no XML declaration. Every section reader parses it
    ''' anew, and WriteProfileXML copies it unchanged into the caller's writer.
    ''' </summary>
    Private m_XMLString As String = ""
    ''' <summary>
    ''' Stays tabbed until ReadProfileXML or CaptureProfile sets it from the profile or from
    ''' MainForm.
    ''' </summary>
    Private m_bTabbedMDI As Boolean = True
    ''' <summary>
    ''' Cached ClassicMDIConfig element that GetMDIChildData reads. It is replaced only when a new
    ''' node passes the version check and is never cleared, so a failed load leaves the previous
    ''' cache in place.
    ''' </summary>
    Private m_ClassicMDINode As XmlNode = Nothing

    ''' <summary>
    ''' One mutex for all instances, created on first use by FileWriteAccessMutex.
    ''' </summary>
    Private Shared m_FileWriteAccessMutex As System.Threading.Mutex = Nothing

    Private Shared ReadOnly Property FileWriteAccessMutex() As System.Threading.Mutex
        Get
            ' Created lazily and kept for the rest of the process. A named mutex is shared by
            ' every process in the same session that opens that name, so the Save methods of two
            ' running copies cannot write a layout file at the same time. False means the creating
            ' thread does not own the mutex yet.
            If m_FileWriteAccessMutex Is Nothing Then
                Dim bCreatedNew As Boolean
                m_FileWriteAccessMutex = New System.Threading.Mutex(False, "{5EAACB40-4945-4afd-8709-558E8BEB30F2}", bCreatedNew)
            End If

            Return m_FileWriteAccessMutex
        End Get
    End Property

    ''' <summary>
    ''' Returns the folder above the last segment of Application.UserAppDataPath, which ends in
    ''' company, product and version folders. The cut is made just before the last occurrence of the
    ''' text clsFile.StripPath returns, so the separator in front of it stays: with
    ''' "C:\Data\Co\App\1.0" and a returned "1.0", the result is "C:\Data\Co\App\". When that text
    ''' is not found the result is "", and file names then resolve against the current directory.
    ''' </summary>
    Private Shared Function GetUserAppDataPath() As String
        ' Ensure we have the base application folder path
        Dim strPath As String = System.Windows.Forms.Application.UserAppDataPath

        Dim intIndex As Integer = InStrRev(strPath, clsFile.StripPath(strPath))

        If intIndex > 0 Then
            Return Left(strPath, intIndex - 1)
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Changing the name also rewrites the name attribute inside the stored XML, so a later
    ''' WriteProfileXML writes the new name; when there is no XML yet, only the field changes.
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            Try

                TraceIn()

                If m_Name <> Value Then
                    m_Name = Value
                    If m_XMLString <> "" Then
                        Dim pXmlDoc As New XmlDocument
                        pXmlDoc.XmlResolver = Nothing
                        Dim pXmlElem As XmlElement = Nothing
                        pXmlDoc.LoadXml(m_XMLString)
                        ' Selecting from the document node matches only a root element named
                        ' PWProfile, which is the form CaptureProfile and ReadProfileXML store;
                        ' any other root leaves the XML unchanged.
                        pXmlElem = pXmlDoc.SelectSingleNode(CPROFILENODE)
                        If Not pXmlElem Is Nothing Then
                            ' A root without the name attribute throws here. The exception is
                            ' shown, and m_Name keeps the new value while the XML keeps the old
                            ' one.
                            pXmlElem.Attributes(CPROFILENAMEATTR).Value = m_Name
                            ' The OuterXml of the root element is stored, so any declaration in
                            ' the previous text is dropped.
                            m_XMLString = pXmlElem.OuterXml
                        End If

                    End If
                End If

                TraceOut(Nothing)

            Catch ex As Exception
                ShowExeption(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Gate for every Restore, Get and Load method: a format version must have been read or
    ''' captured, and it must be supportable against the current profile version.
    ''' </summary>
    Public ReadOnly Property IsValidProfile() As Boolean
        Get
            Return Not (m_FormatVersion Is Nothing) AndAlso m_FormatVersion.IsSupportable(CCURPROFILEVERSION)
        End Get
    End Property

    Public ReadOnly Property IsTabbedMDI() As Boolean
        Get
            Return m_bTabbedMDI
        End Get
    End Property

    ''' <summary>
    ''' Loads a profile from a PWProfile element: name, MDI mode, format version and the full
    ''' element text. It returns False for a different element name or for any missing attribute. In
    ''' both cases m_FormatVersion stays Nothing, so IsValidProfile is False, although m_Name and
    ''' m_bTabbedMDI may already hold values read before the failure.
    ''' </summary>
    Public Function ReadProfileXML(ByVal xNode As Xml.XmlNode) As Boolean
        Try
            TraceIn()
            ' State is cleared first, so a failed read cannot leave the previously loaded profile
            ' looking valid.
            Name = ""
            m_FormatVersion = Nothing
            m_XMLString = ""
            Try
                If xNode.Name <> CPROFILENODE Then Return False
                m_Name = xNode.Attributes(CPROFILENAMEATTR).Value
                ' Any mdiType other than "TabbedMDI", including an unknown one, selects classic
                ' MDI.
                m_bTabbedMDI = (xNode.Attributes(CMDITYPEATTR).Value = CTABBEDMDITYPEVAL)
                m_FormatVersion = New clsVersion(xNode.Attributes(CFORMATVERSIONATTR).Value)
                ' Keeping the entire element means that sections this method does not interpret
                ' are preserved when the profile is written back.
                m_XMLString = xNode.OuterXml
            Catch ex As Exception
                m_FormatVersion = Nothing
                Return False
            End Try
            Return True
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' WriteRaw inserts the text without escaping or checks, so m_XMLString must already be a
    ''' well-formed element; an empty string writes nothing.
    ''' </summary>
    Public Sub WriteProfileXML(ByVal xmlWr As XmlTextWriter)
        Try
            TraceIn()
            xmlWr.WriteRaw(m_XMLString)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns one clsProfileElement per ProjNode child of the ProjNodes element, in document
    ''' order. Nothing means an invalid profile, unparsable XML or an exception. An empty collection
    ''' means there is no XML, or not exactly one ProjNodes element. A child whose clsProfileElement
    ''' constructor throws is skipped without notice.
    ''' </summary>
    Public Function GetProfileConnectionData() As Collection
        Try
            TraceIn()
            Dim pNodeColl As New Collection
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing
            Dim Nodes As XmlNodeList
            Dim Node As XmlNode

            If Not Me.IsValidProfile Then Return Nothing

            If m_XMLString.Length > 0 Then
                Try
                    pXMLDoc.Load(New IO.StringReader(m_XMLString))
                Catch ex As Exception
                    Return Nothing
                End Try
                Nodes = pXMLDoc.GetElementsByTagName(CPROJNODESNODE)
                If Nodes.Count = 1 Then
                    Node = Nodes.Item(0)
                    ' The loop variable reuses Node. For Each evaluates Node.ChildNodes once
                    ' before the first pass, so the reassignment does not disturb the iteration.
                    For Each Node In Node.ChildNodes
                        If Node.Name = CPROJNODENODE Then
                            Try
                                pNodeColl.Add(New clsProfileElement(Node))
                            Catch ex As Exception
                            End Try
                        End If
                    Next Node
                End If
            End If

            Return pNodeColl
        Catch ex As Exception
            ShowExeption(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one clsProfileElement for each child of the single PWWindows element, covering the
    ''' DTMWindow, AddInWindow and PWPOWindow entries that CaptureProfile writes. Items with an
    ''' empty ElementName are dropped. Unlike in GetProfileConnectionData, a constructor exception
    ''' is not caught per item, so it makes the whole call return Nothing.
    ''' </summary>
    Public Function GetProfileWindowData() As Collection
        Try
            TraceIn()
            Dim pItemColl As New Collection
            Dim pItem As clsProfileElement
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing
            Dim Nodes As XmlNodeList
            Dim Node As XmlNode

            If Not Me.IsValidProfile Then Return Nothing

            If m_XMLString.Length > 0 Then
                Try
                    pXMLDoc.Load(New IO.StringReader(m_XMLString))
                Catch ex As Exception
                    Return Nothing
                End Try
                Nodes = pXMLDoc.GetElementsByTagName(CWINDOWSNODE)
                If Nodes.Count = 1 Then
                    Node = Nodes.Item(0)
                    For Each Node In Node.ChildNodes
                        pItem = New clsProfileElement(Node)
                        If pItem.ElementName <> "" Then pItemColl.Add(pItem)
                    Next Node
                End If
            End If

            Return pItemColl
        Catch ex As Exception
            ShowExeption(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Serializes the current window arrangement into this instance. The sections go inside
    ''' PWProfile in a fixed order: toolstrips, then the tabbed or classic MDI layout depending on
    ''' MainForm.TabbedMDI, docking, project nodes, windows and add-in information. The fields are
    ''' assigned only after the last element is closed, so an exception keeps the previously held
    ''' profile intact.
    ''' </summary>
    Public Sub CaptureProfile()
        Dim lItemNr As Long
        Dim pWindow As PWID.IQuaneVelWindow
        Dim pPrjNode As PWID.IQuaneVelProjectNode
        Try
            TraceIn()
            ' WriteStartDocument is never called, so the text has no XML declaration and
            ' WriteProfileXML can later embed it raw.
            Dim sw As New IO.StringWriter
            Dim xmlWr As New XmlTextWriter(sw)

            xmlWr.WriteStartElement(CPROFILENODE)
            xmlWr.WriteAttributeString(CPROFILENAMEATTR, Me.Name)
            ' Only the section for the active mode is captured, and each restore method looks only
            ' for its own wrapper element. A profile therefore restores MDI windows only in the
            ' mode it was captured in.
            xmlWr.WriteAttributeString(CMDITYPEATTR, CStr(IIf(MainForm.TabbedMDI, CTABBEDMDITYPEVAL, CCLASSICMDITYPEVAL)))
            xmlWr.WriteAttributeString(CFORMATVERSIONATTR, CCURPROFILEVERSION)
            xmlWr.WriteStartElement(CTOOLSTRIPSLAYOUTNODE)
            CaptureToolStripsData(xmlWr)
            xmlWr.WriteEndElement()

            If MainForm.TabbedMDI Then
                xmlWr.WriteStartElement(CTABBEDLAYOUTNODE)
                MainForm.TabbedMDIContainer.SaveConfigToXml(xmlWr)
                xmlWr.WriteEndElement()
            Else
                xmlWr.WriteStartElement(CCLASSICMDILAYOUTNODE)
                CaptureClassicMDIData(xmlWr)
                xmlWr.WriteEndElement()
            End If

            xmlWr.WriteStartElement(CDOCKINGLAYOUTNODE)
            MainForm.DockManager.SaveConfigToXml(xmlWr)
            xmlWr.WriteEndElement()

            xmlWr.WriteStartElement(CPROJNODESNODE)
            ' The project collection is indexed from 1. OnlineState 2 or 3 is recorded as
            ' connected "1", and any other state as "0".
            For lItemNr = 1 To PWBO.Project.Collection.Count
                pPrjNode = PWBO.Project.Collection.Item(lItemNr)
                xmlWr.WriteStartElement(CPROJNODENODE)
                xmlWr.WriteAttributeString(CSRCIDATTR, pPrjNode.id)
                If pPrjNode.OnlineState = 2 Or pPrjNode.OnlineState = 3 Then
                    xmlWr.WriteAttributeString(CDTMCONNECTEDATTR, "1")
                Else
                    xmlWr.WriteAttributeString(CDTMCONNECTEDATTR, "0")
                End If
                xmlWr.WriteEndElement()
            Next lItemNr
            xmlWr.WriteEndElement()

            ' Each window with a source becomes one element whose name records its kind. The kinds
            ' are tested in this order: project-node source, add-in kernel source, then project or
            ' device-catalogue window by UiTypInfo. Windows without a source, or that match none
            ' of these, are not stored.
            xmlWr.WriteStartElement(CWINDOWSNODE)
            For lItemNr = 1 To PWPOWindowCol.Count
                pWindow = PWPOWindowCol.Item(lItemNr)
                If pWindow.Source IsNot Nothing Then
                    If TypeOf pWindow.Source Is PWID.IQuaneVelProjectNode Then
                        xmlWr.WriteStartElement(CDTMWINDOWNODE)
                        xmlWr.WriteAttributeString(CSRCIDATTR, pWindow.Source.id)
                        xmlWr.WriteAttributeString(CWINUITYPATTR, CStr(pWindow.UiTyp))
                        xmlWr.WriteAttributeString(CWINTYPINFOATTR, pWindow.UiTypInfo)
                        xmlWr.WriteEndElement()
                    ElseIf TypeOf pWindow.Source Is PWID.IQuaneVelAddinKernel Then
                        xmlWr.WriteStartElement(CADDINWINDOWNODE)
                        xmlWr.WriteAttributeString(CSRCIDATTR, pWindow.Source.id)
                        xmlWr.WriteAttributeString(CWINUITYPATTR, CStr(pWindow.UiTyp))
                        xmlWr.WriteAttributeString(CWINTYPINFOATTR, pWindow.UiTypInfo)
                        xmlWr.WriteEndElement()
                    ElseIf pWindow.UiTypInfo = CCLASSID_WND_PROJECT Or pWindow.UiTypInfo = CCLASSID_WND_DEVICECATALOGUE Then
                        xmlWr.WriteStartElement(CPWPOWINDOWNODE)
                        xmlWr.WriteAttributeString(CSRCIDATTR, pWindow.Source.id)
                        xmlWr.WriteAttributeString(CWINUITYPATTR, CStr(pWindow.UiTyp))
                        xmlWr.WriteAttributeString(CWINTYPINFOATTR, pWindow.UiTypInfo)
                        xmlWr.WriteEndElement()
                    End If
                End If
            Next lItemNr

            xmlWr.WriteEndElement()

            ' The Addins section goes inside PWProfile, before the root is closed by the next
            ' call.
            CaptureAddinProfileInformation(xmlWr)

            xmlWr.WriteEndElement()

            ' MDI mode and version now reflect what was just written, so IsValidProfile becomes
            ' True after a successful capture.
            m_bTabbedMDI = MainForm.TabbedMDI
            m_FormatVersion = New clsVersion(CCURPROFILEVERSION)
            m_XMLString = sw.ToString

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the tabbed layout file and reopens its windows. It returns False when the file is
    ''' missing, cannot be parsed, has an unsupported PWTabbedData version, is rejected by the
    ''' container, or lists a window that fails to open; parse and container failures also show a
    ''' message. Windows opened before a failing one stay open.
    ''' </summary>
    Public Shared Function LoadTabbedLayout() As Boolean
        LoadTabbedLayout = False
        Try
            TraceIn()
            Dim sPath As String = IO.Path.Combine(GetUserAppDataPath, TABBEDCFGFILE)
            If clsFile.FileExist(sPath) Then
                Dim pXMLDoc As New XmlDocument
                pXMLDoc.XmlResolver = Nothing
                Dim Nodes As XmlNodeList
                Dim pWindow As frmPWStdForm
                Dim pProfWindow As clsProfileElement
                Dim uqId As String
                Try
                    pXMLDoc.Load(sPath)
                    LoadTabbedLayout = True
                Catch ex As Exception
                    ShowMessage(MSG_CANT_LOAD_MDI_LAYOUT, QuaneVelEnumMessageTypes.OK, 0, "")
                End Try
                ' Each later stage runs only while the result is still True.
                If LoadTabbedLayout Then
                    Nodes = pXMLDoc.GetElementsByTagName(CTABBEDDATANODE)
                    ' With no PWTabbedData element, or several, the version check is skipped and
                    ' the load carries on.
                    If Nodes.Count = 1 Then
                        LoadTabbedLayout = IsValidTabbedNode(Nodes.Item(0))
                    End If
                End If
                If LoadTabbedLayout Then
                    Try
                        ' The container reads the same file only after the custom data has been
                        ' validated, and before any window is opened or attached.
                        MainForm.TabbedMDIContainer.LoadConfigFromFile(sPath)
                    Catch ex As Exception
                        ShowMessage(MSG_CANT_LOAD_MDI_LAYOUT, QuaneVelEnumMessageTypes.OK, 0, "")
                        LoadTabbedLayout = False
                    End Try
                End If
                If LoadTabbedLayout Then
                    uqId = ""
                    Nodes = pXMLDoc.GetElementsByTagName(CWINDOWNODE)
                    ' WindowNode elements are the ones OnSaveTabbedCustomData writes.
                    ' GetElementsByTagName yields only elements, so the XmlElement loop type
                    ' always fits.
                    For Each _Node As Xml.XmlElement In Nodes
                        pProfWindow = New clsProfileElement(_Node)
                        If pProfWindow.ElementName = "" Then
                            LoadTabbedLayout = False
                            Exit For
                        Else
                            ' uqId comes back non-empty only when an add-in window was newly
                            ' shown. Already open windows and project or device-catalogue windows
                            ' return "".
                            LoadTabbedLayout = LoadProfileWindow(pProfWindow, uqId)
                        End If
                        If Not LoadTabbedLayout Then Exit For
                        ' Only an entry that is a frmPWStdForm is moved onto a tab page.
                        pWindow = TryCast(PWPOWindowCol.Item(uqId), frmPWStdForm)
                        If Not pWindow Is Nothing Then pWindow.AttachToTabPage()
                    Next
                End If
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function

    ''' <summary>
    ''' Writes the container's layout to the tabbed layout file while holding the shared mutex.
    ''' Finally releases the mutex even when the save throws, and the rethrown exception is then
    ''' shown by the outer handler. WaitOne waits without a timeout.
    ''' </summary>
    Public Shared Sub SaveTabbedLayout()
        Try
            TraceIn()
            Dim sPath As String = GetUserAppDataPath()
            FileWriteAccessMutex.WaitOne()
            Try
                MainForm.TabbedMDIContainer.SaveConfigToFile(sPath + TABBEDCFGFILE)
            Catch ex As Exception
                Throw ex
            Finally
                FileWriteAccessMutex.ReleaseMutex()
            End Try
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the container layout wrapped in the tabbed layout element, in the form
    ''' RestoreTabbedLayout reads; returns "" when capturing fails.
    ''' </summary>
    Public Shared Function CaptureTabbedLayout() As String
        CaptureTabbedLayout = ""
        Try
            TraceIn()
            Dim sw As New IO.StringWriter
            Dim xmlWr As New XmlTextWriter(sw)

            xmlWr.WriteStartElement(CTABBEDLAYOUTNODE)
            MainForm.TabbedMDIContainer.SaveConfigToXml(xmlWr)
            xmlWr.WriteEndElement()
            CaptureTabbedLayout = sw.ToString

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function

    ''' <summary>
    ''' Removes the tabbed layout file if present, so the next LoadTabbedLayout finds nothing and
    ''' returns False.
    ''' </summary>
    Public Shared Sub DeleteTabbedLayout()
        Try
            TraceIn()

            Dim sPath As String = GetUserAppDataPath()
            If clsFile.FileExist(sPath + TABBEDCFGFILE) Then
                clsFile.ExtKill(sPath + TABBEDCFGFILE)
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the profile's tabbed section to the container without opening any windows. The
    ''' wrapper and the PWTabbedData element must each occur exactly once and the version must pass;
    ''' otherwise nothing is applied. It returns True whenever nothing failed, including when
    ''' nothing was applied, and False for an invalid profile, unparsable XML or an exception.
    ''' </summary>
    Public Function RestoreProfileTabbedWindows() As Boolean
        Try
            TraceIn()
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing

            If Not Me.IsValidProfile Then Return False

            If m_XMLString.Length > 0 Then
                Try
                    pXMLDoc.Load(New IO.StringReader(m_XMLString))
                Catch ex As Exception
                    Return False
                End Try
                Dim Nodes As XmlNodeList
                Nodes = pXMLDoc.GetElementsByTagName(CTABBEDLAYOUTNODE)
                If Nodes.Count = 1 Then
                    Dim pNode As XmlNode = Nodes.Item(0)
                    ' The search covers the whole profile document, not only the wrapper.
                    Nodes = pXMLDoc.GetElementsByTagName(CTABBEDDATANODE)
                    If Nodes.Count = 1 AndAlso IsValidTabbedNode(Nodes.Item(0)) Then
                        ' The wrapper's InnerXml is exactly what SaveConfigToXml wrote.
                        ' MoveToContent places the new reader on its root element before the
                        ' container reads it.
                        Dim pXMLRdr As New XmlTextReader(New IO.StringReader(pNode.InnerXml))
                        pXMLRdr.MoveToContent()
                        MainForm.TabbedMDIContainer.LoadConfigFromXml(pXMLRdr)
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counterpart of CaptureTabbedLayout for an in-memory string, with no version check. A parse
    ''' failure is swallowed and leaves the document empty, so no wrapper is found and nothing
    ''' changes. A Nothing string throws, and the exception is shown.
    ''' </summary>
    Public Shared Sub RestoreTabbedLayout(ByVal layoutXML As String)
        Try
            TraceIn()
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing

            If layoutXML.Length > 0 Then

                Try
                    pXMLDoc.Load(New IO.StringReader(layoutXML))
                Catch ex As Exception
                End Try
                Dim Nodes As XmlNodeList
                Nodes = pXMLDoc.GetElementsByTagName(CTABBEDLAYOUTNODE)
                If Nodes.Count = 1 Then
                    Dim pXMLRdr As New XmlTextReader(New IO.StringReader(Nodes.Item(0).InnerXml))
                    pXMLRdr.MoveToContent()
                    MainForm.TabbedMDIContainer.LoadConfigFromXml(pXMLRdr)
                End If
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' True only when the node has a FormatVersion attribute that clsVersion accepts and that
    ''' IsSupportable allows against the current tabbed data version. A missing attribute or an
    ''' exception from clsVersion returns False without a message.
    ''' </summary>
    Private Shared Function IsValidTabbedNode(ByVal xNode As Xml.XmlNode) As Boolean
        Try
            TraceIn()
            Dim xAttr As XmlAttribute
            Dim Ver As clsVersion
            Try
                xAttr = xNode.Attributes(CFORMATVERSIONATTR)
                Ver = New clsVersion(xAttr.Value)
                Return Ver.IsSupportable(CCURTABBEDDATAVERSION)
            Catch ex As Exception
            End Try
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Requires a parsable file with exactly one PWTabbedData element that passes the version
    ''' check.
    ''' </summary>
    Private Shared Function IsValidTabbedConfigFile(ByVal filename As String) As Boolean
        Try
            TraceIn()
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing
            Try
                pXMLDoc.Load(filename)
            Catch ex As Exception
                Return False
            End Try
            Dim Nodes As XmlNodeList
            Nodes = pXMLDoc.GetElementsByTagName(CTABBEDDATANODE)
            If Nodes.Count = 1 Then
                Return IsValidTabbedNode(Nodes.Item(0))
            End If
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes PWTabbedData with the current version, plus one WindowNode for each open frmPWStdForm
    ''' that is not docking and has an add-in kernel source. These are the entries LoadTabbedLayout
    ''' reopens.
    ''' </summary>
    Public Shared Sub OnSaveTabbedCustomData(ByVal xmlWr As XmlTextWriter)
        Try
            TraceIn()
            Dim lItemNr As Integer
            Dim pWindow As PWID.IQuaneVelWindow
            Dim pFrm As frmPWStdForm
            xmlWr.WriteStartElement(CTABBEDDATANODE)
            xmlWr.WriteAttributeString(CFORMATVERSIONATTR, CCURTABBEDDATAVERSION)
            For lItemNr = 1 To PWPOWindowCol.Count
                pWindow = PWPOWindowCol.Item(lItemNr)
                pFrm = TryCast(pWindow, frmPWStdForm)
                ' TypeOf returns False for a Nothing source, so the Source.id read below only runs
                ' for windows that have a source.
                If Not pFrm Is Nothing AndAlso (Not pFrm.IsDocking And (TypeOf pWindow.Source Is PWID.IQuaneVelAddinKernel)) Then
                    xmlWr.WriteStartElement(CWINDOWNODE)
                    xmlWr.WriteAttributeString(CUNIQUENAMEATTR, pFrm.UniqueName)
                    xmlWr.WriteAttributeString(CSRCIDATTR, pWindow.Source.id)
                    xmlWr.WriteAttributeString(CWINUITYPATTR, CStr(pWindow.UiTyp))
                    xmlWr.WriteAttributeString(CWINTYPINFOATTR, pWindow.UiTypInfo)
                    xmlWr.WriteEndElement()
                End If
            Next lItemNr
            xmlWr.WriteEndElement()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Records which form a tab page hosts, by the form's UniqueName; OnLoadTabPage reads the same
    ''' element back into the page's Tag. A page whose control is not a frmPWStdForm throws, and the
    ''' exception is shown.
    ''' </summary>
    Friend Shared Sub OnSaveTabPage(ByVal xmlWr As XmlTextWriter, ByVal tbPage As Crownwood.DotNetMagic.Controls.TabPage)
        Try
            TraceIn()
            xmlWr.WriteStartElement(CTABBEDMDIWINDOWNODE)
            xmlWr.WriteAttributeString(CUNIQUENAMEATTR, CType(MainForm.GetControlForTabPage(tbPage), frmPWStdForm).UniqueName)
            xmlWr.WriteEndElement()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Friend Shared Sub OnLoadTabPage(ByVal xmlRd As XmlTextReader, ByVal tbPage As Crownwood.DotNetMagic.Controls.TabPage)
        Try
            TraceIn()
            ' Advances one node and expects the element OnSaveTabPage wrote; if the reader lands
            ' elsewhere, Tag is left untouched. GetAttribute returns Nothing when the attribute is
            ' missing.
            xmlRd.Read()
            If xmlRd.Name = CTABBEDMDIWINDOWNODE Then
                tbPage.Tag = xmlRd.GetAttribute(CUNIQUENAMEATTR)
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' True only when the docking layout file exists, parses, and holds exactly one PWDockingData
    ''' element with a supported version.
    ''' </summary>
    Public Shared Function IsLoadableDockingLayout() As Boolean
        Try
            TraceIn()
            Dim sPath As String = GetUserAppDataPath()
            If clsFile.FileExist(sPath + DOCKINGCFGFILE) AndAlso IsValidDockingConfigFile(sPath + DOCKINGCFGFILE) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Ensures that a stored window is open. A window already open with the same source id, UI type
    ''' and type info counts as loaded. Otherwise, project and device-catalogue windows are shown
    ''' through PWPOUiKernel with MainForm, and add-in windows through the add-in found under
    ''' SourceId in ADDINCol. An add-in that is not found still returns True, so one absent add-in
    ''' does not stop a layout load. id is filled only for a newly shown add-in window and is "" in
    ''' every other case.
    ''' </summary>
    Friend Shared Function LoadProfileWindow(ByVal prof As clsProfileElement, Optional ByRef id As String = "") As Boolean
        Dim i As Integer
        Dim pWindow As PWID.IQuaneVelWindow
        Dim uqId As String
        Dim IsLoaded As Boolean = False
        id = ""
        For i = 1 To PWPOWindowCol.Count
            pWindow = PWPOWindowCol.Item(i)
            If Not pWindow.Source Is Nothing Then
                ' All three values must match; a window without a source never matches.
                If prof.SourceId = pWindow.Source.id And prof.UITyp = pWindow.UiTyp And prof.TypInfo = pWindow.UiTypInfo Then
                    IsLoaded = True
                    Exit For
                End If
            End If
        Next i
        If Not IsLoaded Then ' Load 
            If prof.TypInfo = CCLASSID_WND_PROJECT Or prof.TypInfo = CCLASSID_WND_DEVICECATALOGUE Then
                uqId = PWPOUiKernel.ShowWindow(MainForm, prof.UITyp, prof.TypInfo)
                ' Success means ShowWindow returned a non-empty id; that id stays local and is not
                ' passed back through id.
                IsLoaded = (uqId <> "")
            Else
                Dim pAddinW As clsAddinWrapper
                pAddinW = CType(ADDINCol.Item(prof.SourceId, Nothing), clsAddinWrapper)
                If Not pAddinW Is Nothing Then
                    id = PWPOUiKernel.ShowWindow(pAddinW.Addin, prof.UITyp, prof.TypInfo)
                    IsLoaded = (id <> "")
                Else
                    IsLoaded = True
                End If
            End If
        End If
        Return IsLoaded
    End Function

    ''' <summary>
    ''' Reopens the windows listed in the docking file and then applies the file to the dock
    ''' manager, which is the reverse of the tabbed loader's order. It returns False for a missing
    ''' or unparsable file, an unsupported version, or a window that fails to open. A dock manager
    ''' failure shows a message but leaves the result True; any other exception is shown and returns
    ''' False.
    ''' </summary>
    Public Shared Function LoadDockingLayout() As Boolean
        LoadDockingLayout = False
        Try
            TraceIn()
            Dim sPath As String = IO.Path.Combine(GetUserAppDataPath, DOCKINGCFGFILE)
            If clsFile.FileExist(sPath) Then
                Dim pXMLDoc As New XmlDocument
                pXMLDoc.XmlResolver = Nothing
                Dim Nodes As XmlNodeList
                Try
                    pXMLDoc.Load(sPath)
                    LoadDockingLayout = True
                Catch ex As Exception
                    ShowMessage(MSG_CANT_LOAD_DOCKING_LAYOUT, QuaneVelEnumMessageTypes.OK, 0, "")
                End Try
                If LoadDockingLayout Then
                    Nodes = pXMLDoc.GetElementsByTagName(CDOCKDATANODE)
                    If Nodes.Count = 1 Then
                        LoadDockingLayout = IsValidDockingNode(Nodes.Item(0))
                    End If
                End If
                If LoadDockingLayout Then
                    Dim pProfWindow As clsProfileElement
                    ' DockableWindow elements are the ones OnSaveDockingCustomData writes. No id
                    ' is requested, because these windows are not attached here.
                    Nodes = pXMLDoc.GetElementsByTagName(CDOCKABLEWINDOWNODE)
                    For Each _Node As Xml.XmlElement In Nodes
                        pProfWindow = New clsProfileElement(_Node)
                        If pProfWindow.ElementName = "" Then
                            LoadDockingLayout = False
                            Exit For
                        Else
                            LoadDockingLayout = LoadProfileWindow(pProfWindow)
                        End If
                        If Not LoadDockingLayout Then Exit For
                    Next
                End If
                If LoadDockingLayout Then
                    Try
                        MainForm.DockManager.LoadConfigFromFile(sPath)
                    Catch ex As Exception
                        ShowMessage(MSG_CANT_LOAD_DOCKING_LAYOUT, QuaneVelEnumMessageTypes.OK, 0, "")
                    End Try
                End If
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
            LoadDockingLayout = False
        End Try
    End Function

    ''' <summary>
    ''' Saves the dock manager layout under the shared mutex, in the same way as SaveTabbedLayout.
    ''' </summary>
    Public Shared Sub SaveDockingLayout()
        Try
            TraceIn()
            Dim sPath As String = GetUserAppDataPath()
            FileWriteAccessMutex.WaitOne()
            Try
                MainForm.DockManager.SaveConfigToFile(sPath + DOCKINGCFGFILE)
            Catch ex As Exception
                Throw ex
            Finally
                FileWriteAccessMutex.ReleaseMutex()
            End Try
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same rules and results as RestoreProfileTabbedWindows, applied to the docking section and
    ''' the dock manager.
    ''' </summary>
    Public Function RestoreProfileDockingWindows() As Boolean
        Try
            TraceIn()
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing

            If Not Me.IsValidProfile Then Return False

            If m_XMLString.Length > 0 Then
                Try
                    pXMLDoc.Load(New IO.StringReader(m_XMLString))
                Catch ex As Exception
                    Return False
                End Try
                Dim Nodes As XmlNodeList
                Nodes = pXMLDoc.GetElementsByTagName(CDOCKINGLAYOUTNODE)
                If Nodes.Count = 1 Then
                    Dim pNode As XmlNode = Nodes.Item(0)
                    Nodes = pXMLDoc.GetElementsByTagName(CDOCKDATANODE)
                    If Nodes.Count = 1 AndAlso IsValidDockingNode(Nodes.Item(0)) Then
                        Dim pXMLRdr As New XmlTextReader(New IO.StringReader(pNode.InnerXml))
                        pXMLRdr.MoveToContent()
                        MainForm.DockManager.LoadConfigFromXml(pXMLRdr)
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same check as IsValidTabbedNode, against the current docking data version.
    ''' </summary>
    Private Shared Function IsValidDockingNode(ByVal xNode As Xml.XmlNode) As Boolean
        Try
            TraceIn()
            Dim xAttr As XmlAttribute
            Dim Ver As clsVersion
            Try
                xAttr = xNode.Attributes(CFORMATVERSIONATTR)
                Ver = New clsVersion(xAttr.Value)
                Return Ver.IsSupportable(CCURDOCKDATAVERSION)
            Catch ex As Exception
            End Try
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Requires a parsable file with exactly one PWDockingData element that passes the version
    ''' check.
    ''' </summary>
    Private Shared Function IsValidDockingConfigFile(ByVal filename As String) As Boolean
        Try
            TraceIn()
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing
            Try
                pXMLDoc.Load(filename)
            Catch ex As Exception
                Return False
            End Try
            Dim Nodes As XmlNodeList
            Nodes = pXMLDoc.GetElementsByTagName(CDOCKDATANODE)
            If Nodes.Count = 1 Then
                Return IsValidDockingNode(Nodes.Item(0))
            End If
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the PWDockingData element written by OnSaveDockingCustomData; the reader must already
    ''' stand on it, or nothing happens. For each DockableWindow with a uniqueName, it calls
    ''' MainForm.AddContent with that name and a new ControlInfo(False).
    ''' </summary>
    Public Shared Sub OnLoadDockingCustomData(ByVal xmlRd As XmlTextReader)
        Try
            TraceIn()

            If xmlRd.Name = CDOCKDATANODE Then
                If Not xmlRd.IsEmptyElement Then
                    xmlRd.ReadStartElement(CDOCKDATANODE)
                    If xmlRd.Name = CDOCKABLEWINDOWSNODE Then
                        If Not xmlRd.IsEmptyElement Then
                            xmlRd.ReadStartElement(CDOCKABLEWINDOWSNODE)
                            ' DockableWindow elements are written empty, so each Read steps
                            ' straight to the next sibling. The loop ends at the first node that
                            ' is not an element, normally the closing DockableWindows tag.
                            While xmlRd.NodeType = XmlNodeType.Element
                                If xmlRd.Name = CDOCKABLEWINDOWNODE Then
                                    If xmlRd.GetAttribute(CUNIQUENAMEATTR) <> Nothing Then
                                        MainForm.AddContent(Nothing, _
                                                            New ControlInfo(False), _
                                                            xmlRd.GetAttribute(CUNIQUENAMEATTR), _
                                                            "", _
                                                            Nothing)
                                    End If
                                End If
                                xmlRd.Read()
                            End While
                            ' Consumes the closing DockableWindows tag.
                            xmlRd.ReadEndElement()
                        Else
                            xmlRd.Read() 'Skip empty DockableWindow element?
                        End If
                    End If
                Else
                    xmlRd.Read() 'Skip empty DockData element?
                End If
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes PWDockingData with the current version, plus one DockableWindow per dock content
    ''' whose control is a window. idSource is omitted for windows without a source.
    ''' </summary>
    Public Shared Sub OnSaveDockingCustomData(ByVal xmlWr As XmlTextWriter)
        Try
            TraceIn()
            Dim content As Crownwood.DotNetMagic.Docking.Content
            Dim pWindow As PWID.IQuaneVelWindow
            xmlWr.WriteStartElement(CDOCKDATANODE)
            xmlWr.WriteAttributeString(CFORMATVERSIONATTR, CCURDOCKDATAVERSION)
            xmlWr.WriteStartElement(CDOCKABLEWINDOWSNODE)
            For Each content In MainForm.DockManager.Contents
                pWindow = TryCast(content.Control, PWID.IQuaneVelWindow)
                ' Only contents whose control implements IQuaneVelWindow are recorded.
                If Not pWindow Is Nothing Then
                    xmlWr.WriteStartElement(CDOCKABLEWINDOWNODE)
                    xmlWr.WriteAttributeString(CUNIQUENAMEATTR, content.UniqueName)
                    If pWindow.Source IsNot Nothing Then xmlWr.WriteAttributeString(CSRCIDATTR, pWindow.Source.id)
                    xmlWr.WriteAttributeString(CWINUITYPATTR, CStr(pWindow.UiTyp))
                    xmlWr.WriteAttributeString(CWINTYPINFOATTR, pWindow.UiTypInfo)
                    xmlWr.WriteEndElement()
                End If
            Next content
            xmlWr.WriteEndElement() 'DockableWindowCollection
            xmlWr.WriteEndElement() 'PWDockData
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the classic MDI layout file, caches its ClassicMDIConfig node for GetMDIChildData, and
    ''' reopens the stored windows, attaching each newly shown one as an MDI child. Results follow
    ''' LoadTabbedLayout: False for a missing or unparsable file, an unsupported version or a
    ''' failing window. Windows opened before a failure stay open.
    ''' </summary>
    Public Function LoadClassicMDILayout() As Boolean
        LoadClassicMDILayout = False
        Try
            TraceIn()
            Dim sPath As String = IO.Path.Combine(GetUserAppDataPath, CLASSICMDICFGFILE)
            If clsFile.FileExist(sPath) Then
                Dim pXMLDoc As New XmlDocument
                pXMLDoc.XmlResolver = Nothing
                Dim Nodes As XmlNodeList
                Dim uqId As String
                Dim pWindow As frmPWStdForm
                Try
                    pXMLDoc.Load(sPath)
                    LoadClassicMDILayout = True
                Catch ex As Exception
                    ShowMessage(MSG_CANT_LOAD_MDI_LAYOUT, QuaneVelEnumMessageTypes.OK, 0, "")
                End Try
                If LoadClassicMDILayout Then
                    Nodes = pXMLDoc.GetElementsByTagName(CCLASSICMDICONFIGNODE)
                    ' With no ClassicMDIConfig element, or several, the version check is skipped
                    ' and nothing is cached, but the windows are still reopened.
                    If Nodes.Count = 1 Then
                        LoadClassicMDILayout = IsValidClassicMDINode(Nodes.Item(0))
                        ' The node is cached before any window is opened or attached.
                        If LoadClassicMDILayout Then m_ClassicMDINode = Nodes.Item(0)
                    End If
                End If
                If LoadClassicMDILayout Then
                    uqId = ""
                    Dim pProfWindow As clsProfileElement
                    Nodes = pXMLDoc.GetElementsByTagName(CCLASSICMDIWINDOWNODE)
                    For Each _Node As Xml.XmlElement In Nodes
                        pProfWindow = New clsProfileElement(_Node)
                        If pProfWindow.ElementName = "" Then
                            LoadClassicMDILayout = False
                            Exit For
                        Else
                            LoadClassicMDILayout = LoadProfileWindow(pProfWindow, uqId)
                        End If
                        If Not LoadClassicMDILayout Then Exit For
                        ' As in the tabbed loader, only a frmPWStdForm found under uqId is
                        ' attached.
                        pWindow = TryCast(PWPOWindowCol.Item(uqId), frmPWStdForm)
                        If Not pWindow Is Nothing Then pWindow.AttachToMDIChild()
                    Next _Node
                End If
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function

    ''' <summary>
    ''' Same test as IsLoadableDockingLayout, for the classic MDI file.
    ''' </summary>
    Public Shared Function IsLoadableClassicMDILayout() As Boolean
        Try
            TraceIn()
            Dim sPath As String = GetUserAppDataPath()
            If clsFile.FileExist(sPath + CLASSICMDICFGFILE) AndAlso IsValidClassicMDIConfigFile(sPath + CLASSICMDICFGFILE) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the classic MDI data as a standalone indented document under the shared mutex. On
    ''' success, the writer is closed before Finally releases the mutex.
    ''' </summary>
    Public Shared Sub SaveClassicMDILayout()
        Try
            TraceIn()
            Dim sPath As String = GetUserAppDataPath()
            FileWriteAccessMutex.WaitOne()
            Try
                ' Here ClassicMDIConfig is the document root, while profiles and
                ' CaptureClassicMDILayout wrap it in QuaneVelClassicMDILayout. The loaders find it
                ' by tag name, so both forms are read. A Nothing encoding makes the writer use
                ' UTF-8.
                Dim xmlWr As XmlTextWriter = New XmlTextWriter(sPath + CLASSICMDICFGFILE, Nothing)
                xmlWr.Formatting = Formatting.Indented
                xmlWr.WriteStartDocument()
                CaptureClassicMDIData(xmlWr)
                xmlWr.WriteEndDocument()
                xmlWr.Flush()
                xmlWr.Close()
            Catch ex As Exception
                Throw ex
            Finally
                FileWriteAccessMutex.ReleaseMutex()
            End Try
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the classic MDI data inside the QuaneVelClassicMDILayout wrapper, the form
    ''' PreRestoreClassicMDILayout reads; returns "" on failure.
    ''' </summary>
    Public Shared Function CaptureClassicMDILayout() As String
        CaptureClassicMDILayout = ""
        Try
            TraceIn()
            Dim sw As New IO.StringWriter
            Dim xmlWr As New XmlTextWriter(sw)
            xmlWr.WriteStartElement(CCLASSICMDILAYOUTNODE)
            CaptureClassicMDIData(xmlWr)
            xmlWr.WriteEndElement()
            CaptureClassicMDILayout = sw.ToString

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the classic MDI file if present, so IsLoadableClassicMDILayout then returns False.
    ''' </summary>
    Public Shared Sub DeleteClassicMDILayout()
        Try
            TraceIn()
            Dim sPath As String = GetUserAppDataPath()
            If clsFile.FileExist(sPath + CLASSICMDICFGFILE) Then
                clsFile.ExtKill(sPath + CLASSICMDICFGFILE)
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Caches the profile's classic MDI node for GetMDIChildData without opening any windows. The
    ''' wrapper and ClassicMDIConfig must each occur once and the version must pass; otherwise the
    ''' earlier cache is kept. It returns True unless the profile is invalid, the XML cannot be
    ''' parsed, or an exception occurs.
    ''' </summary>
    Public Function PreRestoreProfileClassicMDIWindows() As Boolean
        Try
            TraceIn()
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing

            If Not Me.IsValidProfile Then Return False

            If m_XMLString.Length > 0 Then
                Try
                    pXMLDoc.Load(New IO.StringReader(m_XMLString))
                Catch ex As Exception
                    Return False
                End Try
                Dim Nodes As XmlNodeList
                Nodes = pXMLDoc.GetElementsByTagName(CCLASSICMDILAYOUTNODE)
                If Nodes.Count = 1 Then
                    Dim pNode As XmlNode = Nodes.Item(0)
                    Nodes = pXMLDoc.GetElementsByTagName(CCLASSICMDICONFIGNODE)
                    If Nodes.Count = 1 Then
                        pNode = Nodes.Item(0)
                        If IsValidClassicMDINode(pNode) Then m_ClassicMDINode = pNode
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Does the same caching from a string made by CaptureClassicMDILayout. A parse failure is
    ''' swallowed and leaves an empty document, so nothing is cached.
    ''' </summary>
    Public Sub PreRestoreClassicMDILayout(ByVal layoutXML As String)
        Try
            TraceIn()
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing

            If layoutXML.Length > 0 Then

                Try
                    pXMLDoc.Load(New IO.StringReader(layoutXML))
                Catch ex As Exception
                End Try
                Dim Nodes As XmlNodeList
                Nodes = pXMLDoc.GetElementsByTagName(CCLASSICMDILAYOUTNODE)
                If Nodes.Count = 1 Then
                    Dim pNode As XmlNode = Nodes.Item(0)
                    Nodes = pXMLDoc.GetElementsByTagName(CCLASSICMDICONFIGNODE)
                    If Nodes.Count = 1 Then
                        pNode = Nodes.Item(0)
                        If IsValidClassicMDINode(pNode) Then m_ClassicMDINode = pNode
                    End If
                End If
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Win32 call that returns the child window at the top of the Z order of the given window, or
    ''' zero when it has no child.
    ''' </summary>
    Private Declare Function GetTopWindow Lib "user32" (ByVal hwnd As Integer) As Integer

    ''' <summary>
    ''' Writes ClassicMDIConfig with the current version, plus one ClassicMDIWindow for each
    ''' frmPWStdForm that has an MDI child and an add-in kernel source. GetMDIChildData reads these
    ''' attributes back by splitting the text formats written here.
    ''' </summary>
    Private Shared Sub CaptureClassicMDIData(ByVal xmlWr As XmlTextWriter)
        Try
            TraceIn()
            Dim lItemNr As Integer
            Dim pWindow As PWID.IQuaneVelWindow
            Dim pFrm As frmPWStdForm
            Dim hTopWindow As Integer

            xmlWr.WriteStartElement(CCLASSICMDICONFIGNODE)
            xmlWr.WriteAttributeString(CFORMATVERSIONATTR, CCURCLASSICDATAVERSION)

            ' Taken once before the loop; the child whose handle matches it is marked isTopMost.
            hTopWindow = GetTopWindow(MainForm.ClassicMDIContainer.Handle.ToInt32)

            For lItemNr = 1 To PWPOWindowCol.Count
                If TypeOf PWPOWindowCol.Item(lItemNr) Is frmPWStdForm Then
                    pWindow = PWPOWindowCol.Item(lItemNr)
                    pFrm = CType(pWindow, frmPWStdForm)
                    If Not pFrm.MDIChild Is Nothing And (TypeOf pWindow.Source Is PWID.IQuaneVelAddinKernel) Then
                        xmlWr.WriteStartElement(CCLASSICMDIWINDOWNODE)
                        ' For a normal child with a 640 by 480 client area at 10,20, this writes
                        ' Size "640x480" and Location "10+20". A negative Left of -5 gives
                        ' "-5+20", which still splits on "+" into two numbers. Minimized or
                        ' maximized children store only DefaultMDISize, when it is set, and no
                        ' location.
                        If pFrm.MDIChild.WindowState = FormWindowState.Normal Then
                            xmlWr.WriteAttributeString(CSIZEATTR, pFrm.MDIChild.ClientSize.Width & "x" & pFrm.MDIChild.ClientSize.Height)
                            xmlWr.WriteAttributeString(CLOCATIONATTR, pFrm.MDIChild.Left & "+" & pFrm.MDIChild.Top)
                        ElseIf Not pFrm.DefaultMDISize.IsEmpty Then
                            xmlWr.WriteAttributeString(CSIZEATTR, pFrm.DefaultMDISize.Width & "x" & pFrm.DefaultMDISize.Height)
                        End If
                        ' WindowState is stored as the enum's number: Normal 0, Minimized 1,
                        ' Maximized 2.
                        xmlWr.WriteAttributeString(CSTATEATTR, CStr(pFrm.MDIChild.WindowState))
                        If pFrm.MDIChild.Handle.ToInt32 = hTopWindow Then
                            xmlWr.WriteAttributeString(CTOPMOSTATTR, "1")
                        End If
                        xmlWr.WriteAttributeString(CUNIQUENAMEATTR, pFrm.UniqueName)
                        xmlWr.WriteAttributeString(CSRCIDATTR, pWindow.Source.id)
                        xmlWr.WriteAttributeString(CWINUITYPATTR, CStr(pWindow.UiTyp))
                        xmlWr.WriteAttributeString(CWINTYPINFOATTR, pWindow.UiTypInfo)
                        xmlWr.WriteEndElement()
                    End If
                End If
            Next lItemNr
            xmlWr.WriteEndElement() 'ClassicMDIConfig
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Set only as a side effect of GetMDIChildData, to the unique name of the last looked-up
    ''' window stored as top-most or as maximized; this class never clears them.
    ''' </summary>
    Friend TopMostUniqueName As String
    Friend MaximizedUniqueName As String

    ''' <summary>
    ''' Looks up the cached ClassicMDIWindow entry for UniqueName and fills the ByRef values. Size
    ''' and location change only when their attributes exist, so otherwise the caller's values
    ''' remain. State must exist, and bTopMost is reset to False before it is read. Returns True at
    ''' the first match, and False when nothing is cached or no entry matches.
    ''' </summary>
    Public Function GetMDIChildData(ByVal UniqueName As String, ByRef fSize As Size, ByRef Location As Point, ByRef WindowState As FormWindowState, ByRef bTopMost As Boolean) As Boolean
        Try
            TraceIn()
            If m_ClassicMDINode Is Nothing Then Return False
            Dim pNode As XmlNode
            ' Only direct children are searched. In both the file form and the profile form, the
            ' cached node is ClassicMDIConfig itself, whose children are the window entries.
            For Each pNode In m_ClassicMDINode.ChildNodes
                If pNode.Name = CCLASSICMDIWINDOWNODE Then
                    Try
                        If pNode.Attributes(CUNIQUENAMEATTR).Value = UniqueName Then
                            Dim vArr() As String
                            If Not pNode.Attributes(CSIZEATTR) Is Nothing Then
                                ' "640x480" splits into "640" and "480". A malformed value throws,
                                ' and the inner Catch swallows it so the search moves on to the
                                ' next entry; values assigned before the error stay changed.
                                vArr = pNode.Attributes(CSIZEATTR).Value.Split(New Char() {"x"c})
                                fSize = New Size
                                fSize.Width = CInt(vArr(0))
                                fSize.Height = CInt(vArr(1))
                            End If
                            If Not pNode.Attributes(CLOCATIONATTR) Is Nothing Then
                                vArr = pNode.Attributes(CLOCATIONATTR).Value.Split(New Char() {"+"c})
                                Location = New Point
                                Location.X = CInt(vArr(0))
                                Location.Y = CInt(vArr(1))
                            End If
                            ' State "2" yields Maximized and records this window in
                            ' MaximizedUniqueName.
                            WindowState = CType(CInt(pNode.Attributes(CSTATEATTR).Value), FormWindowState)
                            If WindowState = FormWindowState.Maximized Then MaximizedUniqueName = UniqueName
                            bTopMost = False
                            If Not pNode.Attributes(CTOPMOSTATTR) Is Nothing Then
                                bTopMost = (pNode.Attributes(CTOPMOSTATTR).Value = "1")
                            End If
                            If bTopMost Then TopMostUniqueName = UniqueName
                            Return True
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next pNode
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same check as IsValidTabbedNode, against the current classic data version.
    ''' </summary>
    Private Shared Function IsValidClassicMDINode(ByVal xNode As Xml.XmlNode) As Boolean
        Try
            TraceIn()
            Dim xAttr As XmlAttribute
            Dim Ver As clsVersion
            Try
                xAttr = xNode.Attributes(CFORMATVERSIONATTR)
                Ver = New clsVersion(xAttr.Value)
                Return Ver.IsSupportable(CCURCLASSICDATAVERSION)
            Catch ex As Exception
            End Try
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Requires a parsable file with exactly one ClassicMDIConfig element that passes the version
    ''' check.
    ''' </summary>
    Private Shared Function IsValidClassicMDIConfigFile(ByVal filename As String) As Boolean
        Try
            TraceIn()
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing
            Try
                pXMLDoc.Load(filename)
            Catch ex As Exception
                Return False
            End Try
            Dim Nodes As XmlNodeList
            Nodes = pXMLDoc.GetElementsByTagName(CCLASSICMDICONFIGNODE)
            If Nodes.Count = 1 Then
                Return IsValidClassicMDINode(Nodes.Item(0))
            End If
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same test as IsLoadableDockingLayout, for the toolstrips file.
    ''' </summary>
    Public Shared Function IsLoadableToolStripsLayout() As Boolean
        Try
            TraceIn()
            Dim sPath As String = GetUserAppDataPath()
            If clsFile.FileExist(sPath + TOOLSTRIPSFILE) AndAlso IsValidToolStripsConfigFile(sPath + TOOLSTRIPSFILE) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies the toolstrips file to MainForm. A missing file returns False silently, and a file
    ''' that fails validation shows a message and returns False. Validation and loading each parse
    ''' the file separately.
    ''' </summary>
    Public Shared Function LoadToolStripsLayout() As Boolean
        Try
            TraceIn()
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing
            Dim sPath As String
            Dim Nodes As XmlNodeList
            Dim Node As XmlNode
            sPath = GetUserAppDataPath()
            If clsFile.FileExist(sPath + TOOLSTRIPSFILE) Then
                If IsValidToolStripsConfigFile(sPath + TOOLSTRIPSFILE) Then
                    Try
                        pXMLDoc.Load(sPath + TOOLSTRIPSFILE)
                    Catch ex As Exception
                        Return False
                    End Try
                    Nodes = pXMLDoc.GetElementsByTagName(CTOOLSTRIPSCONFIGNODE)
                    If Nodes.Count = 1 Then
                        Node = Nodes.Item(0)
                        ' The result of applying the strips is returned directly, so a strip entry
                        ' with a missing attribute makes the whole load return False.
                        If IsValidToolStripsNode(Node) Then Return LoadToolStripData(Node)
                    End If
                    Return True 'No ToolStrips Node - Should only happen once after migration
                Else
                    ShowMessage(MSG_CANT_LOAD_TOOL_STRIPS_LAYOUT, QuaneVelEnumMessageTypes.OK, 0, "")
                End If
            End If
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the toolstrip data as a standalone indented document under the shared mutex, like
    ''' SaveClassicMDILayout.
    ''' </summary>
    Public Shared Sub SaveToolStripsLayout()
        Try
            TraceIn()
            Dim sPath As String = GetUserAppDataPath()
            FileWriteAccessMutex.WaitOne()
            Try
                Dim xmlWr As XmlTextWriter = New XmlTextWriter(sPath + TOOLSTRIPSFILE, Nothing)
                xmlWr.Formatting = Formatting.Indented
                xmlWr.WriteStartDocument()
                CaptureToolStripsData(xmlWr)
                xmlWr.WriteEndDocument()
                xmlWr.Flush()
                xmlWr.Close()
            Catch ex As Exception
                Throw ex
            Finally
                FileWriteAccessMutex.ReleaseMutex()
            End Try

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the profile's toolstrip section. It returns LoadToolStripData's result when the
    ''' wrapper and a supported ToolStripsConfig are found, and True when the section is absent or
    ''' unsupported. It returns False for an invalid profile, unparsable XML or an exception.
    ''' </summary>
    Public Function RestoreProfileToolStrips() As Boolean
        Try
            TraceIn()
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing

            If Not Me.IsValidProfile Then Return False

            If m_XMLString.Length > 0 Then
                Try
                    pXMLDoc.Load(New IO.StringReader(m_XMLString))
                Catch ex As Exception
                    Return False
                End Try
                Dim Nodes As XmlNodeList
                Nodes = pXMLDoc.GetElementsByTagName(CTOOLSTRIPSLAYOUTNODE)
                If Nodes.Count = 1 Then
                    Dim pNode As XmlNode = Nodes.Item(0)
                    Nodes = pXMLDoc.GetElementsByTagName(CTOOLSTRIPSCONFIGNODE)
                    If Nodes.Count = 1 Then
                        pNode = Nodes.Item(0)
                        If IsValidToolStripsNode(pNode) Then Return LoadToolStripData(pNode)
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes ToolStripsConfig with the current version. From MainForm.GetToolStripsLayout it
    ''' writes one ToolStripPanel per edge, each holding the strips with that alignment, and each
    ''' strip with its row, position, visibility and unique name.
    ''' </summary>
    Private Shared Sub CaptureToolStripsData(ByVal xmlWr As XmlTextWriter)
        Try
            TraceIn()
            Dim pPanelData() As clsProfileToolStrip
            Dim pTabAlignment As System.Windows.Forms.TabAlignment
            Dim pProfStrip As clsProfileToolStrip
            xmlWr.WriteStartElement(CTOOLSTRIPSCONFIGNODE)
            xmlWr.WriteAttributeString(CFORMATVERSIONATTR, CCURSTRIPDATAVERSION)
            pPanelData = MainForm.GetToolStripsLayout()
            ' The loop covers the enum values Top 0 through Right 3. Each completed capture
            ' therefore writes four panels in the order Top, Bottom, Left, Right, empty ones
            ' included.
            For pTabAlignment = System.Windows.Forms.TabAlignment.Top To System.Windows.Forms.TabAlignment.Right
                xmlWr.WriteStartElement(CTOOLSTRIPSPANELNODE)
                If pTabAlignment = System.Windows.Forms.TabAlignment.Top Then
                    xmlWr.WriteAttributeString(CALIGNMENTATTR, CALIGNTOPVAL)
                ElseIf pTabAlignment = System.Windows.Forms.TabAlignment.Bottom Then
                    xmlWr.WriteAttributeString(CALIGNMENTATTR, CALIGNBOTTOMVAL)
                ElseIf pTabAlignment = System.Windows.Forms.TabAlignment.Left Then
                    xmlWr.WriteAttributeString(CALIGNMENTATTR, CALIGNLEFTVAL)
                ElseIf pTabAlignment = System.Windows.Forms.TabAlignment.Right Then
                    xmlWr.WriteAttributeString(CALIGNMENTATTR, CALIGNRIGHTVAL)
                End If
                For Each pProfStrip In pPanelData
                    If pProfStrip.Alignment = pTabAlignment Then
                        xmlWr.WriteStartElement(CTOOLSTRIPNODE)
                        xmlWr.WriteAttributeString(CROWATTR, pProfStrip.Row.ToString)
                        xmlWr.WriteAttributeString(CPOSITIONATTR, pProfStrip.Position.ToString)
                        ' Visibility is stored as "1" or "0"; LoadToolStripData treats only "1" as
                        ' visible.
                        xmlWr.WriteAttributeString(CVISIBLEATTR, CStr(IIf(pProfStrip.Visibility, "1", "0")))
                        xmlWr.WriteAttributeString(CUNIQUENAMEATTR, pProfStrip.UniqueName)
                        xmlWr.WriteEndElement() 'ToolStrip
                    End If
                Next pProfStrip
                xmlWr.WriteEndElement() 'ToolStripPanel
            Next
            xmlWr.WriteEndElement() 'ToolStripsConfig
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the strip list from the ToolStripPanel children and hands it to
    ''' MainForm.SetToolStripsLayout, returning its result. A strip missing Row, Position, Visible
    ''' or uniqueName, or a panel missing Alignment, returns False before SetToolStripsLayout runs,
    ''' so a partly broken section changes nothing. A non-numeric Row or Position throws, is shown,
    ''' and also returns False.
    ''' </summary>
    Private Shared Function LoadToolStripData(ByVal xNode As Xml.XmlNode) As Boolean
        Try
            TraceIn()
            Dim pNode, pStripNode As XmlNode
            Dim pProfArr As New ArrayList
            Dim pProfStrip As clsProfileToolStrip
            Dim pAlignment As System.Windows.Forms.TabAlignment
            Dim strCUNAttr As String
            For Each pNode In xNode.ChildNodes
                If pNode.Name = CTOOLSTRIPSPANELNODE Then
                    If pNode.Attributes(CALIGNMENTATTR) Is Nothing Then Return False
                    strCUNAttr = pNode.Attributes(CALIGNMENTATTR).Value
                    ' An unrecognized Alignment leaves pAlignment as it was: the previous panel's
                    ' edge, or Top (the enum's zero) for the first panel.
                    If strCUNAttr = CALIGNTOPVAL Then
                        pAlignment = System.Windows.Forms.TabAlignment.Top
                    ElseIf strCUNAttr = CALIGNBOTTOMVAL Then
                        pAlignment = System.Windows.Forms.TabAlignment.Bottom
                    ElseIf strCUNAttr = CALIGNLEFTVAL Then
                        pAlignment = System.Windows.Forms.TabAlignment.Left
                    ElseIf strCUNAttr = CALIGNRIGHTVAL Then
                        pAlignment = System.Windows.Forms.TabAlignment.Right
                    End If
                    For Each pStripNode In pNode.ChildNodes
                        If pStripNode.Name = CTOOLSTRIPNODE Then
                            pProfStrip = New clsProfileToolStrip
                            pProfStrip.Alignment = pAlignment
                            If pStripNode.Attributes(CROWATTR) Is Nothing Then Return False
                            pProfStrip.Row = CInt(pStripNode.Attributes(CROWATTR).Value)
                            If pStripNode.Attributes(CPOSITIONATTR) Is Nothing Then Return False
                            pProfStrip.Position = CInt(pStripNode.Attributes(CPOSITIONATTR).Value)
                            If pStripNode.Attributes(CVISIBLEATTR) Is Nothing Then Return False
                            pProfStrip.Visibility = (pStripNode.Attributes(CVISIBLEATTR).Value = "1")
                            If pStripNode.Attributes(CUNIQUENAMEATTR) Is Nothing Then Return False
                            pProfStrip.UniqueName = pStripNode.Attributes(CUNIQUENAMEATTR).Value
                            ' Three stored unique names are rewritten to QuaneVelEnumMenuTyp
                            ' member names. The last one maps the suffix 20 to member 10, so the
                            ' suffix and the member number must not be assumed to match.
                            Select Case pProfStrip.UniqueName
                                Case "{D68A3662-A219-4166-856C-E582C163819E}22"
                                    pProfStrip.UniqueName = PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_PROJECT.ToString
                                Case "{D68A3662-A219-4166-856C-E582C163819E}23"
                                    pProfStrip.UniqueName = PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_VIEW.ToString
                                Case "{D68A3662-A219-4166-856C-E582C163819E}20"
                                    pProfStrip.UniqueName = PWID.QuaneVelEnumMenuTyp.MNT_TOOLBAR_DEVICE.ToString
                            End Select
                            pProfArr.Add(pProfStrip)
                        End If
                    Next pStripNode
                End If
            Next pNode
            ' ToArray with the element type yields a typed array, which CType then converts to
            ' clsProfileToolStrip().
            Return MainForm.SetToolStripsLayout(CType(pProfArr.ToArray(GetType(clsProfileToolStrip)), clsProfileToolStrip()))
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    Private Shared Function IsValidToolStripsNode(ByVal xNode As Xml.XmlNode) As Boolean
        Try
            TraceIn()
            Dim xAttr As XmlAttribute
            Dim Ver As clsVersion
            Try
                xAttr = xNode.Attributes(CFORMATVERSIONATTR)
                Ver = New clsVersion(xAttr.Value)
                Return Ver.IsSupportable(CCURSTRIPDATAVERSION)
            Catch ex As Exception
            End Try
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    Private Shared Function IsValidToolStripsConfigFile(ByVal filename As String) As Boolean
        Try
            TraceIn()
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing
            Try
                pXMLDoc.Load(filename)
            Catch ex As Exception
                Return False
            End Try
            Dim Nodes As XmlNodeList
            Nodes = pXMLDoc.GetElementsByTagName(CTOOLSTRIPSCONFIGNODE)
            If Nodes.Count = 1 Then
                Return IsValidToolStripsNode(Nodes.Item(0))
            End If
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies the profile's Addins section. It returns True when the section is absent, has an
    ''' unsupported version, or was applied. An Addin entry without idSource stops processing with
    ''' False, though add-ins earlier in the list have already received their strings.
    ''' </summary>
    Public Function LoadAddinProfileInformation() As Boolean
        Try
            TraceIn()
            Dim pXMLDoc As New XmlDocument
            pXMLDoc.XmlResolver = Nothing

            If Not Me.IsValidProfile Then Return False

            If m_XMLString.Length > 0 Then
                Try
                    pXMLDoc.Load(New IO.StringReader(m_XMLString))
                Catch ex As Exception
                    Return False
                End Try
                Dim Nodes As XmlNodeList
                Dim Node, cNode As XmlNode
                Nodes = pXMLDoc.GetElementsByTagName(CADDINSNODE)
                If Nodes.Count = 1 Then
                    Node = Nodes.Item(0)
                    If IsValidAddinsNode(Node) Then
                        For Each cNode In Node.ChildNodes
                            If cNode.Name = CADDINNODE Then
                                If cNode.Attributes(CSRCIDATTR) Is Nothing Then Return False
                                Dim pAddinW As clsAddinWrapper
                                ' Every add-in in ADDINCol with a matching id that implements
                                ' IQuaneVelProfileInformation gets the string. Add-ins not named
                                ' in the profile are left untouched.
                                For Each pAddinW In ADDINCol
                                    If pAddinW.Addin.id = cNode.Attributes(CSRCIDATTR).Value AndAlso TypeOf pAddinW.Addin Is PWID.IQuaneVelProfileInformation Then
                                        ' An entry without ProfileInformation leaves the add-in
                                        ' untouched.
                                        If cNode.Attributes(CPROFILEINFOATTR) IsNot Nothing Then
                                            CType(pAddinW.Addin, PWID.IQuaneVelProfileInformation).SetInformation(cNode.Attributes(CPROFILEINFOATTR).Value)
                                        End If
                                    End If
                                Next pAddinW
                            End If
                        Next cNode
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes Addins with the current version, plus one Addin for each add-in in ADDINCol that
    ''' implements IQuaneVelProfileInformation. Each entry stores the add-in's id and the string
    ''' from GetInformation as attributes, which the writer escapes.
    ''' </summary>
    Private Shared Sub CaptureAddinProfileInformation(ByVal xmlWr As XmlTextWriter)
        Try
            TraceIn()
            Dim pAddinW As clsAddinWrapper
            xmlWr.WriteStartElement(CADDINSNODE)
            xmlWr.WriteAttributeString(CFORMATVERSIONATTR, CCURADDINSDATAVERSION)
            For Each pAddinW In ADDINCol
                If TypeOf pAddinW.Addin Is PWID.IQuaneVelProfileInformation Then
                    xmlWr.WriteStartElement(CADDINNODE)
                    xmlWr.WriteAttributeString(CSRCIDATTR, pAddinW.Addin.id)
                    xmlWr.WriteAttributeString(CPROFILEINFOATTR, CType(pAddinW.Addin, PWID.IQuaneVelProfileInformation).GetInformation)
                    xmlWr.WriteEndElement()
                End If
            Next pAddinW
            xmlWr.WriteEndElement() 'Addins
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same check as IsValidTabbedNode, against the current add-ins data version.
    ''' </summary>
    Private Shared Function IsValidAddinsNode(ByVal xNode As Xml.XmlNode) As Boolean
        Try
            TraceIn()
            Dim xAttr As XmlAttribute
            Dim Ver As clsVersion
            Try
                xAttr = xNode.Attributes(CFORMATVERSIONATTR)
                Ver = New clsVersion(xAttr.Value)
                Return Ver.IsSupportable(CCURADDINSDATAVERSION)
            Catch ex As Exception
            End Try
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function
End Class
