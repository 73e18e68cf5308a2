' Keeps the project's named window-layout profiles, stores them as one XML block in the project
' data, and loads a chosen profile through an asynchronous UI action. The constructor builds the
' empty collection and two load-action helpers, then registers the object as an action event sink
' and as a persistent object; Dispose undoes both registrations. Before a new, open or save
' project action, one snapshot of the data is built and held so GetData can return it during that
' action, and the matching On… event drops it. SetData rebuilds the collection from XML, and the
' MDI capture and restore methods keep the current tabbed or classic layout between calls.
Option Strict Off
Option Explicit On
Imports System.Xml

''' <summary>
''' Profiles are held in m_ProfileCol under their name as key, and other code reaches a profile by
''' 1-based index or by name.
''' </summary>
Public Class clsProfileCollection
    Inherits PWUtil4.clsPWBase
    Implements PWID.IQuaneVelPersistentData, PWID.IQuaneVelActionEvents2, PWID.IQuaneVelUIKernelEvents3


    '===========================================================================
    'Attribute
    '===========================================================================
    Private Const CPROJDATANODE As String = "PWProjectData"
    ''' <summary>
    ''' Root attribute that holds the format version; ReadProjectData rejects data that lacks it.
    ''' </summary>
    Private Const CFORMATVERSIONATTR As String = "FormatVersion"

    ''' <summary>
    ''' Version written by CreateProjectData and the version that IsInvalidProjectData checks
    ''' incoming data against.
    ''' </summary>
    Private Const CCURPROJDATAVERSION As String = "1.0"
    ''' <summary>
    ''' IsDefaultProfile compares names against this value, Add refuses it, and CreateProjectData
    ''' makes sure a profile with this name exists before writing.
    ''' </summary>
    Private Const CDEFAULTPROFILENAME As String = ""

    ''' <summary>
    ''' Format version of the last data read or written; it is Nothing after a failed read, which
    ''' makes IsInvalidProjectData True.
    ''' </summary>
    Private m_FormatVersion As clsVersion
    ''' <summary>
    ''' Init replaces this with a new empty collection on every new project and on every SetData.
    ''' </summary>
    Private m_ProfileCol As PWUtil4.clsCollection
    Private m_ProfileConnectHelper As clsProfileConnectHelper
    Private m_ProfileLayoutHelper As clsProfileLayoutHelper
    ''' <summary>
    ''' Set by each method that changes profiles and by CreateProjectData, cleared by Init, GetData
    ''' and SetData, and exposed through Changed.
    ''' </summary>
    Private m_bChanged As Boolean
    ''' <summary>
    ''' Profile picked by the last LoadProfile call, or the default profile found by
    ''' ReadProjectData.
    ''' </summary>
    Private m_CurProfile As clsProfile

    'Express-Profile
    Private m_ClassicMDIProfile As clsProfile

    'Methoden zur Vermeidung von Mehrfachaufrufen via IQuaneVelAction
    Private m_bNewProjectActive As Boolean = False
    ''' <summary>
    ''' At most one of the three flags is set at a time, because each Before… method sets its own
    ''' flag only when all three are clear.
    ''' </summary>
    Private m_bOpenProjectActive As Boolean = False
    Private m_bSaveProjectActive As Boolean = False
    ''' <summary>
    ''' XML snapshot taken by the Before… method that set a flag; GetData returns it while that flag
    ''' is set.
    ''' </summary>
    Private m_ProjectData As String = ""

    'MDI Layoutdaten
    Private m_CurTabbedXML As String
    ''' <summary>
    ''' Last layout captured in each mode; each one is written only while its mode is active, so the
    ''' other keeps its earlier value.
    ''' </summary>
    Private m_CurClassicXML As String

    ''' <summary>
    ''' Providers handed to StartAsyncAction; the constructor adds the connect helper and the layout
    ''' helper.
    ''' </summary>
    Private m_LoadActionCallbackCol As clsAsyncActionProviderCollection
    ''' <summary>
    ''' GUID of the most recent load action, compared in OnStartAsyncAction.
    ''' </summary>
    Private m_LoadActionReference As String


    '===========================================================================
    'Constructor
    '===========================================================================
    Public Sub New()
        'Daten initialisieren
        Init()


        'Event-Objekte erzeugen
        m_LoadActionCallbackCol = New clsAsyncActionProviderCollection

        m_ProfileConnectHelper = New clsProfileConnectHelper
        m_LoadActionCallbackCol.Add(m_ProfileConnectHelper)

        m_ProfileLayoutHelper = New clsProfileLayoutHelper
        m_LoadActionCallbackCol.Add(m_ProfileLayoutHelper)


        ' Must run after both helpers exist, because it writes their RegisteredQuaneVelLoadAction
        ' flags; called earlier, it would hit Nothing and only report the exception.
        OnOptionsChanged()

        'Objekt als Event-Sink registrieren
        PWBOAction.AddEventSink(Me)

        'Objekt als Bestandteil des QuaneVel-Datenmodells registrieren
        PWDB.AddPersistentObject(Me)

    End Sub

    '===========================================================================
    'Destructor
    '===========================================================================
    Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean
        ' Only an explicit dispose releases the helpers and undoes the registrations; the return
        ' value reports whether cleanup ran.
        If disposing Then
            Try
                'Event-Objekte vernichten
                m_ProfileConnectHelper.Dispose()
                m_ProfileConnectHelper = Nothing

                m_ProfileLayoutHelper.Dispose()
                m_ProfileLayoutHelper = Nothing

                'Objekt als Event-Sink entfernen
                PWBOAction.RemoveEventSink(Me)

                'Objekt als Bestandteil des QuaneVel-Datenmodells entfernen
                PWDB.RemovePersistentObject(Me)

                ' Reached only if every step above succeeded; after an exception Dispose stays
                ' False, so the references below are kept.
                Dispose = True
            Catch ex As Exception
                ShowExeption(ex)
            End Try
        Else
            Dispose = True
        End If

        ' Cross references are cleared only when cleanup succeeded or when disposing was False.
        If Dispose Then
            'Querverweise zerstören
            m_LoadActionCallbackCol = Nothing
            m_ProfileCol = Nothing
        End If
    End Function

    '===========================================================================
    'public interfaces
    '===========================================================================
    '---------------------------------------------------------------------------
    'Name:    Add
    'Task:    register a new profile
    '---------------------------------------------------------------------------
    Public Function Add(ByVal ProfileName As String) As clsProfile
        Dim NewProfile As clsProfile

        Try
            TraceIn()
            ' Add returns Nothing instead of replacing when the name already exists or is the
            ' default name; for example, Add("A") called twice returns a profile the first time
            ' and Nothing the second.
            NewProfile = m_ProfileCol.Item(ProfileName)
            If NewProfile Is Nothing And Not IsDefaultProfile(ProfileName) Then
                NewProfile = New clsProfile
                NewProfile.Name = ProfileName
                m_ProfileCol.Add(NewProfile, NewProfile.Name)
                m_bChanged = True
                ' Notifies the project so the persistence layer sees a change; Rename, Remove and
                ' OpenAddModifyProfileDlg notify it in the same way.
                CType(PWBO.Project, PWID.IQuaneVelProject3).TriggerProjectChange()
                Return NewProfile
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ShowExeption(ex)
            Return Nothing
        End Try
    End Function

    '---------------------------------------------------------------------------
    'Name: Item
    'Task: Zugriff auf Profil nach Index bzw. Name
    '---------------------------------------------------------------------------
    Public Function Item(ByVal index As Integer) As clsProfile
        ' The index is 1-based, as the loops in this class use it.
        Item = m_ProfileCol.Item(index)
    End Function

    Public Function Item(ByVal ProfileName As String) As clsProfile
        Item = m_ProfileCol.Item(ProfileName)
    End Function

    '---------------------------------------------------------------------------
    'Name:   Count
    'Task:   Anzahl registrierter Profiles
    '---------------------------------------------------------------------------
    ReadOnly Property Count() As Long
        Get
            Return m_ProfileCol.Count()
        End Get
    End Property


    '---------------------------------------------------------------------------
    'Name:   NonDefaultProfilesCount
    'Task:   Anzahl Profile (ohne Standardprofile)
    '---------------------------------------------------------------------------
    Public ReadOnly Property NonDefaultProfilesCount() As Integer
        Get
            Dim retval As Integer

            retval = 0
            ' Counts every profile except the default one; for example, the profiles default, A
            ' and B give 2.
            For index As Integer = 1 To Count
                If Not IsDefaultProfile(Item(index).Name) Then
                    retval = retval + 1
                End If
            Next
            Return retval
        End Get
    End Property

    '---------------------------------------------------------------------------
    'Name:   Rename
    'Task:   Ändert die Indexfolge, um den Profilnamen anzupassen
    '---------------------------------------------------------------------------
    Public Function Rename(ByVal OldProfileName As String, ByVal NewProfileName As String) As Boolean
        Try
            TraceIn()
            For index As Integer = 1 To m_ProfileCol.Count()
                Dim profile As clsProfile
                profile = m_ProfileCol.Item(index)
                ' The match ignores case, so renaming "a" finds the profile "A"; only the first
                ' match is renamed.
                If String.Compare(profile.Name, OldProfileName, True) = 0 Then
                    ' The profile is taken out and added again because its name is its key in the
                    ' collection.
                    m_ProfileCol.Remove(index)
                    profile.Name = NewProfileName
                    ' After the removal, Count >= index means another profile now sits in the old
                    ' slot, so the renamed profile is inserted there; for example, with three
                    ' profiles, renaming the third leaves Count at 2, so it is appended at the
                    ' end.
                    If m_ProfileCol.Count >= index Then
                        m_ProfileCol.Add(profile, profile.Name, index)
                    Else
                        m_ProfileCol.Add(profile, profile.Name)
                    End If
                    m_bChanged = True
                    CType(PWBO.Project, PWID.IQuaneVelProject3).TriggerProjectChange()
                    Return True
                End If
            Next
            ' Returns False when no profile matches OldProfileName.
            Return False
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    '---------------------------------------------------------------------------
    'Name:   IsDefaultProfile
    'Task:   Easy check if PWProfile is standard PWProfile.
    '---------------------------------------------------------------------------
    Public Shared Function IsDefaultProfile(ByVal ProfileName As String) As Boolean
        ' Shared, so callers can test a name without an instance.
        Return (ProfileName = CDEFAULTPROFILENAME)
    End Function

    '---------------------------------------------------------------------------
    'Name: Remove
    'Task: Profil nach Name entfernen
    '---------------------------------------------------------------------------
    Public Function Remove(ByVal ProfileName As String) As Boolean
        Try
            TraceIn()
            ' The collection's Remove reports whether the name existed, and only then is a change
            ' flagged.
            If m_ProfileCol.Remove(ProfileName) Then
                m_bChanged = True
                CType(PWBO.Project, PWID.IQuaneVelProject3).TriggerProjectChange()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try
    End Function

    '---------------------------------------------------------------------------
    'Name:    CurrentProfile
    'Task:    return current Profile
    '---------------------------------------------------------------------------
    ReadOnly Property CurrentProfile() As clsProfile
        Get
            Return m_CurProfile
        End Get
    End Property

    '---------------------------------------------------------------------------
    'Name:    InitClassicMDIProfile
    'Task:    init classic mdi profile object
    '---------------------------------------------------------------------------
    Public Function InitClassicMDIProfile(Optional ByVal profile As clsProfile = Nothing) As clsProfile
        ' A passed profile is reused as given, and its top-most and maximized names are reset so
        ' that values from an earlier restore are not applied again.
        If profile IsNot Nothing Then
            m_ClassicMDIProfile = profile
        Else
            m_ClassicMDIProfile = New clsProfile
        End If
        m_ClassicMDIProfile.TopMostUniqueName = ""
        m_ClassicMDIProfile.MaximizedUniqueName = ""
        Return m_ClassicMDIProfile
    End Function

    '---------------------------------------------------------------------------
    'Name: ClassicMDIProfile
    'Task: Return classic mdi profile
    '---------------------------------------------------------------------------
    ReadOnly Property ClassicMDIProfile() As clsProfile
        Get
            Return m_ClassicMDIProfile
        End Get
    End Property

    '---------------------------------------------------------------------------
    'Name: ReleaseClassicMDIProfile
    'Task: Express Profil wieder freigeben, Dieses ist als Dateneinheit beim
    '	   Laden eines Express Profils notwendig und wird später wieder benötigt.
    '	   Die Freigabe ist notwendig.
    '---------------------------------------------------------------------------
    Public Sub ReleaseClassicMDIProfile()
        Dim pWin As frmPWStdForm
        Dim PWDockableWindow As Object

        ' With no pending classic profile there is nothing to apply, but the field is still
        ' cleared below.
        If m_ClassicMDIProfile IsNot Nothing Then

            'mdi-child-zuordnung herstellen...
            For index As Integer = 1 To PWPOWindowCol.Count()
                PWDockableWindow = PWPOWindowCol.Item(index)
                ' Only standard forms shown in classic MDI style are adjusted; all other windows
                ' in PWPOWindowCol are skipped.
                If TypeOf PWDockableWindow Is frmPWStdForm Then
                    pWin = PWDockableWindow
                    If pWin.CurrentPWWinStyle = frmPWStdForm.PWWinStyle.pwsClassicMDI Then
                        'ClassicMDI
                        If pWin.UniqueName = m_ClassicMDIProfile.MaximizedUniqueName Then
                            ' The maximized check comes first, so a window named as both maximized
                            ' and top-most is maximized and not activated separately.
                            pWin.MDIChild.WindowState = FormWindowState.Maximized
                        ElseIf pWin.UniqueName = m_ClassicMDIProfile.TopMostUniqueName Then
                            MainForm.ActivateMDIChild(pWin.MDIChild)
                        End If
                    End If
                End If
            Next index
        End If

        ' Cleared in every case, so each classic restore must call InitClassicMDIProfile again.
        m_ClassicMDIProfile = Nothing
    End Sub

    '---------------------------------------------------------------------------
    'Name: OnOptionsChanged
    'Task: Reaktion auf Änderungen der Programmeinstellungen
    '---------------------------------------------------------------------------
    Public Sub OnOptionsChanged()
        Try
            TraceIn()

            ' Each helper takes part in a profile load only when its program option is set: the
            ' autoconnect option controls the connect helper, and the layout-reload option
            ' controls the layout helper.
            m_ProfileConnectHelper.RegisteredQuaneVelLoadAction = CBool(ProgramParameterProjectAutoconnect.Value)
            m_ProfileLayoutHelper.RegisteredQuaneVelLoadAction = CBool(ProgramParameterReloadProjectLayout.Value)
            TraceOut()

        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub


    '---------------------------------------------------------------------------
    'Name:    OpenAddModifyProfileDlg
    'Task:    Neues / Bestehendes Profil bearbeiten
    '---------------------------------------------------------------------------
    Public Sub OpenAddModifyProfileDlg()
        Try
            TraceIn()

            Dim bRes As Boolean
            Dim ProfileDlg As frmProfile
            Dim ProfileName As String = ""

            Dim profile As clsProfile

            ProfileDlg = New frmProfile(ProfileDialogType.prfdAddModify)
            ' ShowProfileDialog returns the chosen name through its ByRef argument and returns
            ' True only when the user confirms.
            bRes = ProfileDlg.ShowProfileDialog(ProfileName)
            ' Disposed before the result is used, because the name has already been copied out.
            ProfileDlg.Dispose()

            If bRes Then
                ' An existing profile with that name is overwritten with the current state rather
                ' than duplicated.
                profile = m_ProfileCol.Item(ProfileName)
                If profile Is Nothing Then
                    profile = Add(ProfileName)
                End If
                profile.CaptureProfile()
                m_bChanged = True
                CType(PWBO.Project, PWID.IQuaneVelProject3).TriggerProjectChange()
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    '---------------------------------------------------------------------------
    'Name:     OpenLoadProfileDlg
    'Task:    Besatehendes Profil laden
    '---------------------------------------------------------------------------
    Public Sub OpenLoadProfileDlg()
        Dim bRes As Boolean
        Dim ProfileDlg As frmProfile
        Dim ProfileName As String

        Try
            TraceIn()

            ProfileName = ""
            ProfileDlg = New frmProfile(ProfileDialogType.prfdLoad)
            bRes = ProfileDlg.ShowProfileDialog(ProfileName)
            ProfileDlg.Dispose()

            If bRes Then
                LoadProfile(ProfileName)
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '---------------------------------------------------------------------------
    'Name: LoadProfile
    'Task: Während der Applikation vorhandenes Profil laden.
    '---------------------------------------------------------------------------
    Public Function LoadProfile(ByVal ProfileName As String, Optional ByRef loaderrefid As String = "") As Boolean
        Dim bRet As Boolean = False
        Try
            TraceIn()


            'Zu ladendes Profil bestimmen
            m_CurProfile = m_ProfileCol.Item(ProfileName)
            If Not m_CurProfile Is Nothing Then
                ' A fresh GUID for each load lets OnStartAsyncAction tell this load's callbacks
                ' apart, and the caller gets the same id through loaderrefid.
                m_LoadActionReference = PWUtil4.clsGuid.GetGuid
                loaderrefid = m_LoadActionReference
                If m_LoadActionCallbackCol.Count > 0 Then
                    ' The UI kernel runs the load through the registered helpers; True is returned
                    ' when the kernel accepts the action, not when the load finishes.
                    If Not CType(PWPOUiKernel, PWID.IQuaneVelUIKernel3).StartAsyncAction(m_LoadActionReference, MainLanguage.GetString("Profiles", "LoadProfileTitle", "Lade Profil"), m_LoadActionCallbackCol) Then
                        ShowMessage(MSG_CANNOT_START_PROFILE_LOAD, QuaneVelEnumMessageTypes.OK, 0, "")
                    Else
                        bRet = True
                    End If
                Else
                    ShowMessage(MSG_CANNOT_START_PROFILE_LOAD, QuaneVelEnumMessageTypes.OK, 0, "No creator for Action found")
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return bRet
    End Function
    '---------------------------------------------------------------------------
    'Name: OpenRenameDeleteProfileDlg
    'Task: Zu löschendes Profil auswählen und löschen
    '---------------------------------------------------------------------------
    Public Sub OpenRenameDeleteProfileDlg()
        Try
            TraceIn()
            'Zu löschendes Profil bestimmen
            Dim ProfileName As String = ""
            Dim ProfileDlg As frmProfile

            ProfileDlg = New frmProfile(ProfileDialogType.prfdRenameDelete)
            ' The dialog's result and the returned name are not used here.
            ProfileDlg.ShowProfileDialog(ProfileName)
            ProfileDlg.Dispose()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '---------------------------------------------------------------------------
    'Name: IsInvalidProjectData()
    'Task: Validate Project settings
    '---------------------------------------------------------------------------
    ReadOnly Property IsInvalidProjectData() As Boolean
        Get
            ' Invalid when no version is known, or when the version is not supportable against the
            ' current version and its Major is not 0; a version whose Major is 0 is let through.
            Return (m_FormatVersion Is Nothing) OrElse (Not m_FormatVersion.IsSupportable(CCURPROJDATAVERSION) And Not m_FormatVersion.Major = 0)
        End Get
    End Property

    '---------------------------------------------------------------------------
    'Name: CaptureMDILayout
    'Task: Capture current Tabbed/ClassicMDI layout
    '---------------------------------------------------------------------------
    Public Sub CaptureMDILayout()
        ' Only the active MDI mode's layout is captured, and the other stored XML keeps its
        ' earlier value.
        If MainForm.TabbedMDI Then
            'Tabbed MDI
            m_CurTabbedXML = clsProfile.CaptureTabbedLayout()
        Else
            'ClassicMDI 
            m_CurClassicXML = clsProfile.CaptureClassicMDILayout()
        End If
    End Sub

    '---------------------------------------------------------------------------
    'Name: RestoreMDILayout
    'Task: Restore current Tabbed/ClassicMDI layout
    '---------------------------------------------------------------------------
    Public Sub RestoreMDILayout()
        ' The mode is read again at restore time, so switching modes between capture and restore
        ' makes this restore the other mode's stored XML, which may still be the value set by
        ' Init.
        If MainForm.TabbedMDI Then
            'Tabbed MDI
            clsProfile.RestoreTabbedLayout(m_CurTabbedXML)
        Else
            'ClassicMDI
            Dim profile As clsProfile = ProfileCol.InitClassicMDIProfile()
            ' Classic layouts are only prepared here; ReleaseClassicMDIProfile later reads the
            ' top-most and maximized names from this profile to finish the layout.
            profile.PreRestoreClassicMDILayout(m_CurClassicXML)

        End If
    End Sub

    '===========================================================================
    'private functions
    '===========================================================================
    '---------------------------------------------------------------------------
    'Name:    Init
    'Task:    clear this object
    '---------------------------------------------------------------------------
    Private Sub Init()
        ' Resets all loaded state; the pending-action flags and m_ProjectData are left as they
        ' are.
        m_FormatVersion = New clsVersion(CStr(0))
        m_ProfileCol = New PWUtil4.clsCollection
        m_bChanged = False
        m_CurProfile = Nothing
        m_ClassicMDIProfile = Nothing

        m_CurTabbedXML = ""
        m_CurClassicXML = ""
    End Sub

    '---------------------------------------------------------------------------
    'Name:    ReadProjectData
    'Task:    read configuration (XML-format) and initialize this object
    'Parameter:
    '   data     (I) config source
    'Returns:         true if no error occured
    '---------------------------------------------------------------------------
    Private Function ReadProjectData(ByVal data As String) As Boolean
        Try
            TraceIn()

            Dim profile As clsProfile
            Dim attr As XmlAttribute
            Dim xmldoc As New XmlDocument
            Dim nodelist As XmlNodeList
            Dim node As XmlNode

            ' With no resolver, the parser does not fetch external resources that the data refers
            ' to.
            xmldoc.XmlResolver = Nothing

            ' Empty data keeps the empty state that Init left and counts as success.
            If data.Length > 0 Then
                ' Cleared first so that any failure below leaves IsInvalidProjectData True.
                m_FormatVersion = Nothing
                Try
                    xmldoc.Load(New IO.StringReader(data))
                Catch
                    Return False
                End Try

                nodelist = xmldoc.GetElementsByTagName(CPROJDATANODE)
                ' Exactly one project-data element is accepted; with zero or several, nothing is
                ' loaded, yet the method still returns True with the version left as Nothing.
                If nodelist.Count = 1 Then
                    node = nodelist.Item(0)

                    Try
                        attr = node.Attributes(CFORMATVERSIONATTR)
                        ' A missing attribute makes attr Nothing, and the exception that follows
                        ' takes the Catch path below.
                        m_FormatVersion = New clsVersion(attr.Value)
                        'disallow loading of unsupported version
                        If IsInvalidProjectData Then
                            Return False
                        End If
                    Catch
                        m_FormatVersion = Nothing
                        Return False
                    End Try

                    ' Each child element becomes one profile keyed by its name, and the profile
                    ' with the default name becomes the current profile.
                    For Each node In node.ChildNodes
                        profile = New clsProfile
                        profile.ReadProfileXML(node)
                        m_ProfileCol.Add(profile, profile.Name)

                        If IsDefaultProfile(profile.Name) Then
                            m_CurProfile = profile
                        End If
                    Next
                End If
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
            Return False
        End Try

        Return True
    End Function

    '---------------------------------------------------------------------------
    'Name:    CreateProjectData
    'Task:    save current configuration
    'Returns: current configuration in xml-format
    '---------------------------------------------------------------------------
    Private Function CreateProjectData() As String
        Try
            TraceIn()

            Dim profile As clsProfile
            Dim strwriter As New IO.StringWriter
            Dim xmlwriter As New XmlTextWriter(strwriter)

            xmlwriter.WriteStartDocument()
            xmlwriter.WriteStartElement(CPROJDATANODE)
            xmlwriter.WriteAttributeString(CFORMATVERSIONATTR, CCURPROJDATAVERSION)

            'make sure that a current default layout profile is present
            profile = m_ProfileCol.Item(CDEFAULTPROFILENAME)
            If profile Is Nothing Then
                profile = New clsProfile
                profile.Name = CDEFAULTPROFILENAME
                m_ProfileCol.Add(profile, profile.Name)
            End If
            profile.CaptureProfile()
            ' Marks a change because the default profile was just rewritten.
            m_bChanged = True

            ' Profiles are written in collection order, and ReadProjectData adds them back in the
            ' same order as it reads the child elements.
            For Each profile In m_ProfileCol
                profile.WriteProfileXML(xmlwriter)
            Next

            xmlwriter.WriteEndElement()
            xmlwriter.WriteEndDocument()

            ' After writing, the object reports the current format version as its own.
            m_FormatVersion = New clsVersion(CCURPROJDATAVERSION)

            CreateProjectData = strwriter.ToString

        Catch ex As Exception
            ShowExeption(ex)
            ' Returns Nothing on failure, and GetData passes that on unchanged.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' No reaction to state changes beyond tracing.
    ''' </summary>
    Public Sub OnChangeState(ByVal id As String, ByVal state As Boolean) Implements PWID.IQuaneVelActionEvents2.OnChangeState
        Try
            TraceIn()

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnNewProject(ByVal success As Boolean) Implements PWID.IQuaneVelActionEvents2.OnNewProject
        Try
            TraceIn()

            ' Drops the snapshot taken by BeforeNewProject; the collection is then reset whether
            ' or not the action succeeded.
            If m_bNewProjectActive Then
                m_bNewProjectActive = False
                m_ProjectData = ""
            End If
            'clear this object
            Init()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnOpenProject(ByVal success As Boolean) Implements PWID.IQuaneVelActionEvents2.OnOpenProject
        Try
            TraceIn()

            ' Only the snapshot is dropped here; the profiles themselves are not reset.
            If m_bOpenProjectActive Then
                m_bOpenProjectActive = False
                m_ProjectData = ""
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnSaveProject() Implements PWID.IQuaneVelActionEvents2.OnSaveProject
        Try
            TraceIn()

            ' Ends the save action started in BeforeSaveProject and drops its snapshot.
            If m_bSaveProjectActive Then
                m_bSaveProjectActive = False
                m_ProjectData = ""
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnScanDeviceCatalgue(ByVal success As Boolean) Implements PWID.IQuaneVelActionEvents2.OnScanDeviceCatalgue
        Try
            TraceIn()

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Function ScanDeviceCatalogueValid() As Boolean Implements PWID.IQuaneVelActionEvents2.ScanDeviceCatalogueValid
        Dim bValid As Boolean = False

        Try
            TraceIn()

            ' Reports True, so the profile collection places no condition on the catalogue scan.
            bValid = True

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

        Return bValid
    End Function

    Public Sub BeforeNewProject() Implements PWID.IQuaneVelActionEvents2.BeforeNewProject
        ' Only the first Before… call made while no action is active takes the snapshot; nested or
        ' repeated calls keep the existing one.
        If Not m_bNewProjectActive And Not m_bOpenProjectActive And Not m_bSaveProjectActive Then
            m_bNewProjectActive = True
            ' The snapshot is built now, before the action runs, so that GetData does not have to
            ' build data during it.
            m_ProjectData = CreateProjectData()
        End If
    End Sub

    Public Sub BeforeOpenProject() Implements PWID.IQuaneVelActionEvents2.BeforeOpenProject
        If Not m_bNewProjectActive And Not m_bOpenProjectActive And Not m_bSaveProjectActive Then
            m_bOpenProjectActive = True
            m_ProjectData = CreateProjectData()
        End If
    End Sub

    Public Sub BeforeSaveProject() Implements PWID.IQuaneVelActionEvents2.BeforeSaveProject
        If Not m_bNewProjectActive And Not m_bOpenProjectActive And Not m_bSaveProjectActive Then
            m_bSaveProjectActive = True
            m_ProjectData = CreateProjectData()
        End If
    End Sub

    Public Sub BeforeScanDeviceCatalogue() Implements PWID.IQuaneVelActionEvents2.BeforeScanDeviceCatalogue
    End Sub
    '---------------------------------------------------------------------------
    'Name:    Reaktion auf das Speichern des Projekts
    'Parameter:
    '   success (I)
    '---------------------------------------------------------------------------
    Public Sub OnSaveProject2(ByVal success As Boolean) Implements PWID.IQuaneVelActionEvents2.OnSaveProject2

    End Sub

    '---------------------------------------------------------------------------
    'Name:    gibt den geänderten Status des Persistent Objekts zurück
    'Parameter:
    'Returns: true wenn Daten geändert wurden
    '---------------------------------------------------------------------------
    ReadOnly Property Changed() As Boolean Implements PWID.IQuaneVelPersistentData.Changed
        Get
            Return m_bChanged
        End Get
    End Property

    '---------------------------------------------------------------------------
    'Name:    gibt geänderte Daten bzw. kompletten Datenbestand zurück
    'Parameter:
    'Returns: Daten in XML Format
    'Notes:   Überarbeitung 10.02.2020: 
    '         Rückgabe klassen-intern gesicherter Projektdata im 
    '         BeforeSaveProject-Kontext, um Deadlocks durch Reentranz 
    '         zu vermeiden
    '---------------------------------------------------------------------------
    Public Function GetData() As String Implements PWID.IQuaneVelPersistentData.GetData
        ' Handing out the data counts as saving it, so the change flag is reset.
        m_bChanged = False

        'zwecks Lesen der Profildaten
        'Lokale Daten niemals direkt verwenden, sondern 
        'nur aus Sicherung übertragen...
        If Not (m_bNewProjectActive Or m_bOpenProjectActive Or m_bSaveProjectActive) Then
            ' Outside a new, open or save action, the data is built fresh.
            Return CreateProjectData()
        End If
        Return m_ProjectData

    End Function

    '---------------------------------------------------------------------------
    'Name:    sperrt das Persistent Object
    'Parameter:
    'Returns: true wenn erfolgreich gesperrt werden konnte
    'Notes:
    '---------------------------------------------------------------------------
    Public Function LockData() As Boolean Implements PWID.IQuaneVelPersistentData.LockData
        ' No locking is done, and the call always reports success.
        Return True
    End Function

    '---------------------------------------------------------------------------
    'Name:     gibt die Elternnode des Persistent Objekts zurück
    'Parameter:
    'Returns: ein Zeiger auf die Elternnode bzw. nichts, wenn sich im Rootfenster
    '         des Datenmodels befindet
    '---------------------------------------------------------------------------
    ReadOnly Property ParentNode() As PWID.IQuaneVelDescriptor Implements PWID.IQuaneVelPersistentData.ParentNode
        Get
            Return PWBO
        End Get
    End Property

    '---------------------------------------------------------------------------
    'Name:    setzt die Daten des Persistent Objects
    'Parameter:
    '   data      the data in XML format
    'Notes:
    '---------------------------------------------------------------------------
    Public Sub SetData(ByVal data As String) Implements PWID.IQuaneVelPersistentData.SetData
        'clear this object
        Init()
        ' The read result is ignored; a read that fails before the profiles are reached leaves the
        ' empty state from Init, and IsInvalidProjectData reports whether the version was
        ' accepted.
        ReadProjectData(data)
        ' Freshly loaded data is not reported as changed.
        m_bChanged = False
    End Sub

    '---------------------------------------------------------------------------
    'Name:    gibt das Persistent Objekt wieder frei
    'Parameter:
    'Returns: true wenn erfolgreich entsperrt werden konnte
    'Notes:
    '---------------------------------------------------------------------------
    Public Function UnlockData() As Boolean Implements PWID.IQuaneVelPersistentData.UnlockData
        ' No lock is held, so unlocking always reports success.
        Return True
    End Function

    '---------------------------------------------------------------------------
    'Name:    Der Name des Persistent Objects (global eindeutig)
    'Parameter:
    'Returns: Das Objekt
    '---------------------------------------------------------------------------
    Public Overrides ReadOnly Property IQuaneVelDescriptor_id() As String
        Get
            Return CCLASSID_PROFILE_COL
        End Get
    End Property

    '---------------------------------------------------------------------------
    'Name: IQuaneVelDescriptor_typ()
    'Task: gibt den Typ des Objekt
    '---------------------------------------------------------------------------
    Public Overrides ReadOnly Property IQuaneVelDescriptor_typ() As PWID.QuaneVelEnumObjectTyp
        Get
            Return PWID.QuaneVelEnumObjectTyp.pwedProfileCollection
        End Get
    End Property

    '---------------------------------------------------------------------------
    'Name:    shows a menu in plant
    'Parameter:
    '   sequence id (I)
    'Notes:
    '---------------------------------------------------------------------------
    Public Sub OnShowPlantNodeMenu(ByVal seqid As String, ByVal item As PWID.IQuaneVelMenuItem) Implements PWID.IQuaneVelUIKernelEvents3.OnShowPlantNodeMenu

    End Sub

    '---------------------------------------------------------------------------
    'Name:    Start an Asynchronous Operation
    'Parameter:
    '   refid (I)
    '   success (I)
    '---------------------------------------------------------------------------
    Public Sub OnStartAsyncAction(ByVal refid As String, ByVal success As Boolean) Implements PWID.IQuaneVelUIKernelEvents3.OnStartAsyncAction
        Try
            TraceIn()

            ' m_LoadActionReference is the GUID that LoadProfile passed to StartAsyncAction, so
            ' this test picks out callbacks that belong to the latest profile load.
            If refid = m_LoadActionReference Then
                refid = refid
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
End Class
