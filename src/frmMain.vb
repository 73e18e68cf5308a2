' Holds the state of a Windows Forms main window that hosts an MdiClient, a tabbed group, a
' docking manager, a menu strip, a status strip and four tool strip panels, and that implements
' the QuaneVel descriptor and event-callback interfaces plus IPWLanguage. Its fields fall into
' groups: designer controls and image lists, menu and toolbar items, localized caption strings,
' GUID-style ids and image indexes for menu and toolbar entries, and delegates for adding,
' activating and removing MDI children, tab pages and docking contents. Flags record connection,
' closing, layout loading and tracking suspension. Two user32 declarations read and write window
' style bits. The private constructor runs InitializeComponent, so the designer controls exist
' before any other code touches them.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Forms

Imports Crownwood
Imports PWID
Imports PWUtil4
Imports Microsoft

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Implements IQuaneVelDescriptor
    Implements IQuaneVelWindowCollectionEvents
    Implements IQuaneVelErrorhandlerEvents
    Implements IQuaneVelKernelEvents
    Implements IQuaneVelProjectNodeEvents
    Implements IQuaneVelActionEvents
    Implements IQuaneVelProjectEvents
    Implements IPWLanguage
    Implements IQuaneVelWindowEvents
    Implements IQuaneVelProgramParameterEvents

    '=========================================================
    'Constants for SetWindowLong
    '=========================================================
    Private Const GWL_STYLE As Integer = (-16)
    '=========================================================
    'Constants for window style scroll bars
    '=========================================================
    Private Const WS_HSCROLL As Integer = &H100000
    ''' <summary>
    ''' The two scroll bar bits are separate flags in the style word read at GWL_STYLE: &amp;H100000
    ''' Or &amp;H200000 gives &amp;H300000 for both bars, and style And Not &amp;H300000 clears both
    ''' while leaving the other style bits as they were.
    ''' </summary>
    Private Const WS_VSCROLL As Integer = &H200000

    '=========================================================
    'constants for MDI menu caption maximum length
    '=========================================================
    'max. width of the shrink extension (5 x average symbol width)
    Private Const CSHRINKMAXWIDTH As Integer = 80
    'sum of additional margin for tab control
    Private Const CTABCONTROLWIDTHOFFSET As Integer = 50
    'sum of additional margin for tab header
    Private Const CTABHEADERWIDTHOFFSET As Integer = 40

    'average size of symbol in menu string
    Private Const CAVERAGESYMBWIDTH As Integer = 8
    '=========================================================
    'constants for menu caption building (menu items)
    '=========================================================
    'min length of first part of caption (device name)

    Private Const CCAPTIONPART1MINLENGTH As Integer = 3
    '=========================================================
    'controls, which are created by the designer
    '=========================================================
    Friend WithEvents stripStatus As System.Windows.Forms.StatusStrip
    ''' <summary>
    ''' Declared WithEvents so that Handles clauses can bind to their events; rebinding the field
    ''' also moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents stripMenu As System.Windows.Forms.MenuStrip
    ''' <summary>
    ''' One ToolStripPanel per form edge; a ToolStrip placed in any of them docks along that edge
    ''' and can be moved between panels.
    ''' </summary>
    Friend WithEvents ToolStripPanelTop As System.Windows.Forms.ToolStripPanel
    Friend WithEvents ToolStripPanelBottom As System.Windows.Forms.ToolStripPanel
    Friend WithEvents ToolStripPanelLeft As System.Windows.Forms.ToolStripPanel
    Friend WithEvents ToolStripPanelRight As System.Windows.Forms.ToolStripPanel


    '=========================================================
    'statusbar controls
    '=========================================================
    Friend WithEvents stiConnectState As System.Windows.Forms.ToolStripStatusLabel
    ''' <summary>
    ''' Each status label is a separate ToolStripStatusLabel, so text, image and tooltip can be set
    ''' for one state without touching the others.
    ''' </summary>
    Friend WithEvents stiChangedState As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stiError As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stiFile As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stiUserRole As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents stiProgressArea As System.Windows.Forms.ToolStripStatusLabel
    '=========================================================
    'tabgrpMain -- the dockable tabbed group
    '=========================================================
    Friend WithEvents tabgrpMain As Crownwood.DotNetMagic.Controls.TabbedGroups
    Friend WithEvents picBackground As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' The progress bar is a plain Windows Forms control, separate from the stiProgressArea status
    ''' label above.
    ''' </summary>
    Friend WithEvents prgProgress As System.Windows.Forms.ProgressBar


    '=========================================================
    'normal object definitions
    '=========================================================
    Private WithEvents m_MdiClient As System.Windows.Forms.MdiClient
    ''' <summary>
    ''' File logging helper; stays Nothing until something assigns it, so calls through it need that
    ''' assignment first.
    ''' </summary>
    Private m_FileLog As clsFileLogging

    'variable for error monitoring
    Private m_ErrorMonitorAddinId As String
    ''' <summary>
    ''' This id, its user interface type and the info string together describe one error monitor
    ''' add-in, so they should be updated as a set.
    ''' </summary>
    Private m_ErrorMonitorAddinUiTyp As PWID.QuaneVelEnumUserinterfaceType
    Private m_ErrorMonitorAddinUiTypInfo As String
    '=========================================================
    'Collection for windows menu
    '=========================================================
    Private m_WindowMenuListCol As clsCollection

    '=========================================================
    'Collection for profile menu
    '=========================================================
    Private m_ProfileListCol As clsCollection

    '=========================================================
    'Fields for saving the windows geometry while connecting to the project/device catalogue server
    '=========================================================

    Private m_WndProject As String
    ''' <summary>
    ''' The project geometry string and this one are kept as a pair: each holds the saved layout of
    ''' one window while the catalogue connection is made.
    ''' </summary>
    Private m_WndDeviceCatalogue As String

    'form is current in Initializing-State
    Private m_FormInit As Boolean
    ''' <summary>
    ''' WithEvents, so DockingManager events reach Handles clauses on this form; the manager comes
    ''' from the Crownwood DotNetMagic docking library.
    ''' </summary>
    Private WithEvents m_DockingManager As Crownwood.DotNetMagic.Docking.DockingManager

    ''' <summary>
    ''' Protected, unlike the other fields, so a derived form can read or set the docking visual
    ''' style.
    ''' </summary>
    Protected m_DockingStyle As Crownwood.DotNetMagic.Common.VisualStyle

    'startup config data
    Private m_MemoryMessageNodeCount As Integer = 0
    ''' <summary>
    ''' Nothing until a memory warning control is created, so any use must check for Nothing first.
    ''' </summary>
    Private m_MemoryMessageControl As ctrlMemoryWarning = Nothing
    ''' <summary>
    ''' Starts False; a True value marks that the memory warning was closed by force rather than by
    ''' the user.
    ''' </summary>
    Private m_MemoryMessageControlForceClosedFlag As Boolean = False
    ''' <summary>
    ''' Both strings start as Nothing, not empty, until first assigned.
    ''' </summary>
    Private m_LastKnownFilename As String
    Private m_SelectedNodeId As String

    ''' <summary>
    ''' An array declared with upper bound 5 has six elements, indexes 0 to 5, so up to six recent
    ''' file names fit.
    ''' </summary>
    Private m_RecentFiles(5) As String

    'used to create the progressctrl asynchronously using the dispatcher.
    Private m_CreateProgressDelegate As CreateProgressDelegate

    'used to remove the progressctrl asynchronously using the dispatcher.
    Private m_RemoveProgressDelegate As RemoveProgressDelegate

    'used to update the progressctrl asynchronously using the dispatcher.
    Private m_UpdateProgressDelegate As UpdateProgressDelegate

    'used to show a windows asynchronously using the dispatcher.
    Private m_ShowMdiWindowDelegate As ShowMdiWindowDelegate

    'used to show a windows asynchronously using the dispatcher.
    Private m_AddMDIChildDelegate As AddMDIChildDelegate
    ''' <summary>
    ''' Each of the three UI targets (MDI child, tab page, docking content) has a matching add,
    ''' activate and remove delegate, nine fields in all.
    ''' </summary>
    Private m_ActivateMDIChildDelegate As ActivateMDIChildDelegate
    Private m_RemoveMDIChildDelegate As RemoveMDIChildDelegate

    ''' <summary>
    ''' Tab page delegates, matching the add, activate and remove triple used for MDI children.
    ''' </summary>
    Private m_AddTabPageDelegate As AddTabPageDelegate
    Private m_ActivateTabPageDelegate As ActivateTabPageDelegate
    Private m_RemoveTabPageDelegate As RemoveTabPageDelegate

    ''' <summary>
    ''' Docking content delegates, the third add, activate and remove triple.
    ''' </summary>
    Private m_AddContentDelegate As AddContentDelegate
    Private m_ActivateContentDelegate As ActivateContentDelegate
    Private m_RemoveContentDelegate As RemoveContentDelegate

#Region "Language handling"
    '=========================================================
    'LANGUAGE RELATED DATA
    '=========================================================
    'language helper variable for all lagnuage related tasks
    Private m_Language As clsControlLanguageHelper
    Private m_ErrorMonitorStr As String
    Private m_ErrorStr As String
    Private m_NonameFileStr As String
    ''' <summary>
    ''' The only language string with an initializer, so it is not Nothing before its first
    ''' assignment; the other three start as Nothing.
    ''' </summary>
    Private m_ErrorTooltipStr As String = ""

#End Region

#Region "Classlevel Data"
    '=========================================================
    'LOCAL VARIABLES
    '=========================================================
    'array, which hold flags for the current rights (enabled or disabled) for
    'each user role
    Private m_UserRoleFlag(5) As Boolean
    ''' <summary>
    ''' Both device menu nodes use the project node interface; the plant node just below uses the
    ''' plant interface instead, so the two kinds of node cannot share a field.
    ''' </summary>
    Private m_DeviceMenuNode As IQuaneVelProjectNode
    Private m_CurDeviceMenuNode As IQuaneVelProjectNode
    ''' <summary>
    ''' The plant node uses IQuaneVelPlantNode3, not IQuaneVelProjectNode.
    ''' </summary>
    Private m_CurPlantMenuNode As IQuaneVelPlantNode3
    ''' <summary>
    ''' Starts False; set when an action comes from the device menu, so a handler can tell that path
    ''' apart from other callers.
    ''' </summary>
    Private m_ClickFromDeviceMenu As Boolean = False
    ''' <summary>
    ''' Starts False by default; records whether closing has already been handled, so closing work
    ''' is not run twice.
    ''' </summary>
    Private m_CloseHandled As Boolean
    ''' <summary>
    ''' Starts False; True while a layout is being loaded, so layout events raised during loading
    ''' can be told apart from user changes.
    ''' </summary>
    Private m_bLayoutIsLoading As Boolean = False
    ''' <summary>
    ''' Starts False; True while tracking of project node changes is paused.
    ''' </summary>
    Private m_TrackingProjNodeSuspended As Boolean = False

    'independent thread for sequential actions, e.g. Extras -|'
    Private m_Thread As Threading.Thread

    'flag for connect/disconnect
    Private m_Connected As Boolean

    ' MDI Mode ON or OFF
    Private m_bTabbedMDI As Boolean = True

    ' OnInitializedFinished called to start FDT initialization
    Private m_OnInitializedFinishedCalled As Boolean = False

    'tool to track the previously set error status icon
    Private m_CurrentErrorIcon As Integer = 0

    'communication window
    Private m_InstanceCommunicationWindow As frmInstanceCommunicationWindow = Nothing

    ''' <summary>
    ''' The scan progress control and form both start as Nothing and exist only while a diagnosis
    ''' scan shows progress.
    ''' </summary>
    Private m_DiagnosisScanProgressCtrl As ctrlProgress = Nothing
    Private m_DiagnosisScanProgressFrm As frmProgress = Nothing
    ''' <summary>
    ''' Counts devices already scanned; starts at 0, so a fresh scan counts from zero.
    ''' </summary>
    Private m_AlreadyScannedDevicesCount As Integer = 0
    ''' <summary>
    ''' Declared with empty parentheses, so the array is Nothing until an array of project nodes is
    ''' assigned or ReDim sizes it.
    ''' </summary>
    Private m_DiagnosisProjectNodesToScan() As IQuaneVelProjectNode
    ''' <summary>
    ''' Collection of progress entries, declared with the full PWUtil4 namespace.
    ''' </summary>
    Private m_ProgressCol As PWUtil4.clsCollection

    'command line object
    Private m_CmdLine As clsCmdLine

    'help process
    Private m_ExclusiveAddinMode As Boolean

    ''' <summary>
    ''' Nothing until a help process is assigned; a non-Nothing value refers to a Process started
    ''' for help.
    ''' </summary>
    Private m_HelpProcess As System.Diagnostics.Process = Nothing

    'Screen Position data
    Private m_RestoreScreenPosition As String

    '=========================================================
    'main menu structure/data
    '=========================================================
    'menu collection
    Private m_MenuCol As clsCollection
    'main menu creates string
    Private m_MainMenuUniqueName As String = ""
    ''' <summary>
    ''' Starts as an empty string, like the main menu name above, rather than Nothing.
    ''' </summary>
    Private m_MainToolbarName As String = ""

    '-- File menu
    Private mnFile As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' File menu items are plain ToolStripMenuItem fields, not WithEvents, so click handlers must
    ''' be attached with AddHandler.
    ''' </summary>
    Private mnNew As System.Windows.Forms.ToolStripMenuItem
    Private mnOpen As System.Windows.Forms.ToolStripMenuItem
    Private mnClose As System.Windows.Forms.ToolStripMenuItem
    Private mnSave As System.Windows.Forms.ToolStripMenuItem
    Private mnSaveAs As System.Windows.Forms.ToolStripMenuItem
    Private mnOpenTemplate As System.Windows.Forms.ToolStripMenuItem
    Private mnSaveTemplate As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Upper bound 5 gives six menu items, indexes 0 to 5, the same index range as m_RecentFiles.
    ''' </summary>
    Private mnRecentFiles(5) As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Separator that sits with the recent file entries in the File menu.
    ''' </summary>
    Private mnRecentFilesSep As System.Windows.Forms.ToolStripSeparator
    Private mnExit As System.Windows.Forms.ToolStripMenuItem
    '-- Edit menu 
    Private mnEdit As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Edit menu items for undo, redo and the clipboard commands.
    ''' </summary>
    Private mnUndo As System.Windows.Forms.ToolStripMenuItem
    Private mnRedo As System.Windows.Forms.ToolStripMenuItem
    Private mnCut As System.Windows.Forms.ToolStripMenuItem
    Private mnCopy As System.Windows.Forms.ToolStripMenuItem
    Private mnPaste As System.Windows.Forms.ToolStripMenuItem
    '-- View menu 
    Private mnView As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' View menu items for toolbars, status bar and the project window.
    ''' </summary>
    Private mnToolbars As System.Windows.Forms.ToolStripMenuItem
    Private mnStatusBar As System.Windows.Forms.ToolStripMenuItem
    Private mnProjectWindow As System.Windows.Forms.ToolStripMenuItem

    '-- Project menu 
    Private mnCatalogue As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Project menu items, including the command that gets device states for the complete project.
    ''' </summary>
    Private mnProject As System.Windows.Forms.ToolStripMenuItem
    Private mnUpload As System.Windows.Forms.ToolStripMenuItem
    Private mnDownload As System.Windows.Forms.ToolStripMenuItem
    Private mnGetDeviceStatesCompleteProject As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' The profile item has two sub-commands, add/modify and rename/delete.
    ''' </summary>
    Private mnPrint As System.Windows.Forms.ToolStripMenuItem
    Private mnProfile As System.Windows.Forms.ToolStripMenuItem
    Private mnProfileAddModify As System.Windows.Forms.ToolStripMenuItem
    Private mnProfileRenameDelete As System.Windows.Forms.ToolStripMenuItem

    '-- Device menu
    Private mnDevice As System.Windows.Forms.ToolStripMenuItem

    'menu items (caption)
    Private m_MenuConnectStr As String
    ''' <summary>
    ''' Localized captions for device menu entries; they start as Nothing until the language strings
    ''' are loaded.
    ''' </summary>
    Private m_MenuDisconnectStr As String
    Private m_MenuReadDeviceStr As String
    Private m_MenuWriteDeviceStr As String
    Private m_MenuAdditionalFuncStr As String
    Private m_MenuPrintStr As String
    Private m_MenuAddStr As String
    Private m_MenuExchangeStr As String
    Private m_MenuDeleteStr As String
    Private m_MenuPropertiesStr As String
    Private m_MenuWritefileStr As String
    Private m_MenuGetDeviceStateStr As String

    ''' <summary>
    ''' Plant menu captions, kept apart from the device captions above, with separate strings for
    ''' plant add and delete icons.
    ''' </summary>
    Private m_MenuPlantReadDeviceStr As String
    Private m_MenuPlantWriteDeviceStr As String
    Private m_MenuPlantConnectStr As String
    Private m_MenuPlantDisconnectStr As String
    Private m_MenuDeviceStr As String
    Private m_MenuPlantAddStr As String
    Private m_MenuPlantDeleteStr As String
    Private m_MenuPlantAddIconStr As String
    Private m_MenuPlantDeleteIconStr As String
    Private m_MenuPlantReadDeviceStatesStr As String

    '-- Extras menu 
    Private mnExtras As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Extras menu items for user management, device catalogue administration, options and add-ins.
    ''' </summary>
    Private mnUserManagement As System.Windows.Forms.ToolStripMenuItem
    Private mnDeviceCatalogueAdministration As System.Windows.Forms.ToolStripMenuItem
    Private mnOptions As System.Windows.Forms.ToolStripMenuItem
    Private mnAddins As System.Windows.Forms.ToolStripMenuItem
    '-- Window menu 
    Private mnWindow As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Window menu items, including the switch to classic MDI as opposed to the tabbed mode that
    ''' m_bTabbedMDI starts with.
    ''' </summary>
    Private mnClassicMDI As System.Windows.Forms.ToolStripMenuItem
    Private mnArrange As System.Windows.Forms.ToolStripMenuItem
    Private mnRebalance As System.Windows.Forms.ToolStripMenuItem
    Private mnNextWindow As System.Windows.Forms.ToolStripMenuItem
    Private mnCloseAll As System.Windows.Forms.ToolStripMenuItem
    Private mnAdditionalWindowsSep As System.Windows.Forms.ToolStripSeparator

    ''' <summary>
    ''' Item for windows beyond those listed directly, placed after its own separator.
    ''' </summary>
    Private mnAdditionalWindows As System.Windows.Forms.ToolStripMenuItem
    Private mnWindowListSep As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Help menu with contents and about entries.
    ''' </summary>
    Private mnHelp As System.Windows.Forms.ToolStripMenuItem
    Private mnContents As System.Windows.Forms.ToolStripMenuItem
    Private mnAbout As System.Windows.Forms.ToolStripMenuItem


    '=========================================================
    'Toolbar structures/data
    '=========================================================
    'Toolbar caption strings
    Private m_DiagnosisScanActiveStr As String

    'Toolbar Collection
    Private m_ToolbarCol As clsCollection

    'ToolStrip Collection
    Private m_ToolStripCol As New clsCollection

    'Toolbar Items
    Private ToolbarItemNew As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Toolbar buttons, declared without WithEvents, so their click handlers must be attached with
    ''' AddHandler.
    ''' </summary>
    Private ToolbarItemOpen As System.Windows.Forms.ToolStripButton
    Private ToolbarItemSave As System.Windows.Forms.ToolStripButton
    Private ToolbarItemPrint As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' The only drop-down button among the toolbar items, so it can carry a list of sub-items
    ''' beneath it.
    ''' </summary>
    Private ToolbarItemProfiles As System.Windows.Forms.ToolStripDropDownButton
    Private ToolbarItemParameter As System.Windows.Forms.ToolStripButton
    Private ToolbarItemReaddevice As System.Windows.Forms.ToolStripButton
    Private ToolbarItemWritedevice As System.Windows.Forms.ToolStripButton
    Private ToolbarItemSaveFile As System.Windows.Forms.ToolStripButton
    Private ToolbarItemProject As System.Windows.Forms.ToolStripButton
    Private ToolbarItemDeviceCatalogue As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Project toolbar buttons; the diagnosis scan button pairs with the scan and cancel-scan image
    ''' indexes 14 and 15.
    ''' </summary>
    Private ProjToolbarItemAdd As System.Windows.Forms.ToolStripButton
    Private ProjToolbarItemDelete As System.Windows.Forms.ToolStripButton
    Private ProjToolbarItemConnect As System.Windows.Forms.ToolStripButton
    Private ProjToolbarItemDisconnect As System.Windows.Forms.ToolStripButton
    Private ProjToolbarItemDiagnosisScan As System.Windows.Forms.ToolStripButton

    '=========================================================
    'START WITH THE PLANT TREE MENU STRUCTURE
    '=========================================================
    'Unique names (=ID) for special plant menu types
    Private Const ID_PLANTCONNECT As String = "{FC013857-58C3-4300-9AC7-828412B34CF2}"
    ''' <summary>
    ''' Each id is a distinct GUID-formatted string, so using one as a collection key or unique menu
    ''' name cannot clash with another entry.
    ''' </summary>
    Private Const ID_PLANTDISCONNECT As String = "{297BA7C6-A070-496c-8672-B29E6B18AC6F}"
    Private Const ID_PLANTREADDEVICE As String = "{553A4792-6544-4b16-A8C9-1B2840CC5704}"
    Private Const ID_PLANTWRITEDEVICE As String = "{DAAABA6D-EFEC-4d0e-B88D-AB12AC2F5931}"

    ''' <summary>
    ''' Plant add, delete and icon add/delete have their own ids apart from the device ids below, so
    ''' the same action on a plant and on a device stays separate.
    ''' </summary>
    Private Const ID_PLANTDEVICE As String = "{50412728-5A85-41b1-A357-743C4B134C19}"
    Private Const ID_PLANTADD As String = "{7AE182F2-CF47-4d87-98D9-35B72DC50D9D}"
    Private Const ID_PLANTDELETE As String = "{A42FC1E9-38BA-4692-AD36-EAA963A79040}"
    Private Const ID_PLANTICONADD As String = "{CA342CF9-93F8-4f0c-8744-CB8567214E36}"
    Private Const ID_PLANTICONDELETE As String = "{AF76BB33-7E5C-4255-B416-D90D8A6EE2E4}"

    ''' <summary>
    ''' Connect and disconnect for devices use ids other than ID_PLANTCONNECT and
    ''' ID_PLANTDISCONNECT, keeping the two menu entries apart.
    ''' </summary>
    Private Const ID_CONNECT As String = "{4910D7A7-CC18-4c2f-8AB8-8A530C743512}"
    Private Const ID_DISCONNECT As String = "{6784BBD4-D659-4cd1-9419-076519E30EDD}"

    ''' <summary>
    ''' Device-level action ids; each is unique in this list and unique against the plant ids above.
    ''' </summary>
    Private Const ID_READDEVICE As String = "{8F51C85A-ADB0-4701-A364-91CDE34F06CF}"
    Private Const ID_WRITEDEVICE As String = "{AB1A3AA0-B42D-477a-A259-61E6863FB3F9}"
    Private Const ID_EDITDEVICE As String = "{93596940-FBD1-46bf-9908-B64191546506}"
    Private Const ID_ADDITIONALFUNCS As String = "{DBAC33D3-C422-4820-9B2C-B351B4EA24DB}"
    Private Const ID_PRINT As String = "{AFDEA53D-B303-4c49-8FCC-81E8DA882E87}"
    Private Const ID_ADD As String = "{F904896E-3E2A-4a2c-91D0-FCE76DDC6A01}"
    Private Const ID_EXCHANGE As String = "{178EB23F-D753-46AE-A9ED-66AC57FF6328}"
    Private Const ID_DELETE As String = "{1B0850E3-CA59-42a4-B0F5-6C1208AADF1C}"
    Private Const ID_PROPERTIES As String = "{810FFC97-B971-4908-9493-64011B430C5F}"
    Private Const ID_WRITEFILE As String = "{D2DC6EB8-A687-45e5-A963-7A94DFA720C7}"
    Private Const ID_GET_DEVICE_STATE As String = "{17586BB7-2793-444e-B3BD-C76DBC17B585}"
    Private Const ID_READ_DEVICE_STATES As String = "{5EF67407-89D1-47ad-8B78-5A2C6F6E95AF}"

    ''' <summary>
    ''' Id for the diagnosis scan progress entry, apart from all menu ids.
    ''' </summary>
    Private Const ID_DIAGNOSISSCAN_PROGRESS As String = "{6E892253-FF25-4EDA-AC93-54706CA337AD}"

    '-- Toolbar Icon number defintion
    Private Const C_IMAGEINDEX_NEW As Integer = 0
    ''' <summary>
    ''' Image indexes run 0 to 16 with no gaps, so the image list they index needs at least 17
    ''' images for C_IMAGEINDEX_PROFILE to be valid.
    ''' </summary>
    Private Const C_IMAGEINDEX_OPEN As Integer = 1
    Private Const C_IMAGEINDEX_SAVE As Integer = 2
    Private Const C_IMAGEINDEX_PRINT As Integer = 3
    Private Const C_IMAGEINDEX_PARAMETER As Integer = 4
    Private Const C_IMAGEINDEX_READDEVICE As Integer = 5
    Private Const C_IMAGEINDEX_WRITEDEVICE As Integer = 6
    Private Const C_IMAGEINDEX_SAVEFILE As Integer = 7
    Private Const C_IMAGEINDEX_PROJECT As Integer = 8
    Private Const C_IMAGEINDEX_DEVICECAT As Integer = 9
    Private Const C_IMAGEINDEX_ADDDEVICE As Integer = 10
    Private Const C_IMAGEINDEX_DELETEDEVICE As Integer = 11
    Private Const C_IMAGEINDEX_CONNECT As Integer = 12
    Private Const C_IMAGEINDEX_DISCONNECT As Integer = 13
    ''' <summary>
    ''' Scan and cancel-scan images sit side by side at 14 and 15, so one button can switch between
    ''' the two states by changing its image index.
    ''' </summary>
    Private Const C_IMAGEINDEX_DIAGNOSISSCAN As Integer = 14
    Private Const C_IMAGEINDEX_CANCELDIAGNOSISSCAN As Integer = 15
    Private Const C_IMAGEINDEX_PROFILE As Integer = 16

    ''' <summary>
    ''' Status icon codes 0 to 3; m_CurrentErrorIcon starts at 0, which equals CSTATUSICON_EMPTY, so
    ''' the tracked icon begins as empty.
    ''' </summary>
    Private Const CSTATUSICON_EMPTY As Integer = 0
    Private Const CSTATUSICON_ERROR_INACTIVE As Integer = 1
    Private Const CSTATUSICON_ERROR_ACTIVE As Integer = 2
    Private Const CSTATUSICON_CHANGED As Integer = 3

    '=========================================================
    'Constant definitions
    '=========================================================
    'Name of Registry Key for Files
    Private Const CREG_FILE As String = "File"
    'Menu length: max number of files in windows menu
    Private Const CMENU_WINDOW_MAX_COUNT As Integer = 10
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler can touch controls
    ''' directly.
    ''' </summary>
    Friend WithEvents timMemory As System.Windows.Forms.Timer
    'Menu length: max number of batchfiles in profile menu
    Private Const CMENU_PROFILE_MAX_COUNT As Integer = 10
    ''' <summary>
    ''' Container for components that must be disposed together with the form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
#End Region
#Region "Windows API calls"
    '=========================================================
    ' main window API calls
    '=========================================================
    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    ''' <summary>
    ''' Writes dwNewLong at nIndex and returns the previous value, so a read-modify-write of the
    ''' style word must call GetWindowLong first.
    ''' </summary>
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
#End Region
#Region "Timer-related object definitions"
    '=========================================================
    'TIMER OBJECTS
    '=========================================================


    '=========================================================
    'STATUSBAR CONTROLS
    '=========================================================
    'Statusbar IMAGELIST
    Friend WithEvents imgStatusbar As System.Windows.Forms.ImageList

    '=========================================================
    ' CLASSLEVEL OBJECTS
    '=========================================================

    Friend WithEvents imgConnectState As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Image list named for 16-pixel icons, separate from the status bar and connect state lists.
    ''' </summary>
    Friend WithEvents imgIcons16 As System.Windows.Forms.ImageList
#End Region

    ''' <summary>
    ''' Private, so only code inside this class can create an instance; InitializeComponent must run
    ''' first because every designer control field stays Nothing until it does.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
    End Sub
End Class
