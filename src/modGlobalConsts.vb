' Holds the shared constants: the four-part application version, fixed identifier strings, file
' and registry names, addin registry value names and states, save-prompt results, wizard prefixes
' and command-line parameter names. Strict and explicit typing apply to this file.
#Region "Option Declarations"
Option Explicit On
Option Strict On
#End Region

Module modGlobalConsts

#Region "Constants Declarations"
    ' Assembly version
    Public Const APPMAJOR As Integer = 4
    Public Const APPMINOR As Integer = 1
    Public Const APPREVISION As Integer = 0
    Public Const APPMINORREVISION As Integer = 54
    Public Const APPVERSION As String = "4.1.0.54"
    ' CLSID of QuaneVel Kernel as String
    Public Const CCLASSID_PWDO_FDT As String = "{CB6A241B-5376-4394-A6E3-EA0CEB7A5223}"
    ' CLSID of Single Instance Mutex as String
    Public Const CSINGLEINSTANCEMUTEXID As String = "{37C478DE-3BE0-42E5-8313-F49D0812B26B}"
    ' CPWUTIL_VERSION informs PWAddin developer about the version of the used PWUTIL4.VBD
    Public Const CPWUTIL_VERSION As String = "4.1.0.51"
    ' CPWID_VERSION informs PWAddin developer about the version of the used PWID.VBD
    Public Const CPWID_VERSION As String = "4.1.0.51"

    Public Const CWINDOWDEFAULT As String = "QUANEVELWNDPOS.DEF"
    Public Const CPWTEMPLATE_EXTENSION As String = "tpw"
    Public Const CPREVFILES As String = "PREVIOUSFILES"
    Public Const CFILE As String = "FILE"
    Public Const CSETTINGS As String = "Settings"
    Public Const CPRINTSETTINGS As String = "Settings\Print"
    Public Const CREGERRORINDICATOR As String = "ErrorIndicator"
    Public Const CREGDEVICESELECTOR As String = "DeviceSelector"
    Public Const CREGCATALOGUEADMIN As String = "CatalogueAdministration"
    Public Const CREGPWPO As String = "PWPO"
    Public Const CDEFAULTPWNAME As String = "PW Object"
    
    ' Registry Keynamen
	Public Const CPWADDIN As String = "PWADDIN"
    Public Const CPWADDIN_MANUFACTURER As String = "Manufacturer"
	''' <summary>
	''' The State value is read and written by LoadAddin. Only CPWADDIN_ENABLE leads to the failure
	''' message and the switch to CPWADDIN_DISABLE.
	''' </summary>
	Public Const CPWADDIN_STATE As String = "State"
	Public Const CPWADDIN_PROTECTED As String = "Protected"
	Public Const CPWADDIN_CONTROLS As String = "Controls"
	Public Const CPWADDIN_DOCKABLE As String = "Dockable"
	Public Const CPWADDIN_POSITION As String = "Position"
	Public Const CPWADDIN_RESIZABLE As String = "Resizable"
	''' <summary>
	''' Key gives an addin's Id in the second registry scan, falling back to the section name. The
	''' CPWADDIN_VERSION value holds its dotted version, parsed in up to four parts.
	''' </summary>
	Public Const CPWADDIN_KEY As String = "Key"
    Public Const CPWADDIN_VERSION As String = "QuaneVelVersion"
	Public Const CPWADDIN_ENABLE As Integer = 1
	Public Const CPWADDIN_DISABLE As Integer = 0
	''' <summary>
	''' -1 equals the default LoadAddin uses when no State value exists.
	''' </summary>
	Public Const CPWADDIN_DISABLE_LOCK As Integer = -1
	Public Const CPWADDIN_YES As Integer = 1
	Public Const CPWADDIN_NO As Integer = 0
    Public Const LANGDESFILE As String = "PWLNG"
    Public Const STDHELPFILE As String = "PWHLPGER.CHM"
    Public Const CCLASSID_BASE_CONTROL As String = "{C4719659-4DE9-4892-A1A4-ADDC145C84A0}"
    Public Const CCLASSID_PWPO As String = "{9AC09BB2-9741-4b43-92DB-DF99D928A18E}"
    Public Const CCLASSID_FILELOG As String = "{534F8A86-459D-4d24-BD9D-C498288590A1}"
    Public Const CCLASSID_DEBUG As String = "{014E0071-2B69-4970-AB2E-34726133179A}"
    Public Const CCLASSID_PWCAT As String = "{3BB26ABA-F49F-4264-B610-39E402402986}"
    Public Const CCLASSID_PROFILE_COL As String = "{EBC6F0D3-65AD-491F-8802-6C7B88BBE010}"
    Public Const CCLASSID_WND_MAIN As String = "{D68A3662-A219-4166-856C-E582C163819E}"
    Public Const CCLASSID_WND_DEVICECATALOGUE As String = "{4D7C5625-6687-4dc5-A7F8-B6D5EBDF045C}"
    Public Const CCLASSID_WND_PROJECT As String = "{6CFE2534-1F78-4b30-AC8F-0A89CAAD974E}"
    Public Const CCLASSID_WND_PRINTPROJECT As String = "{8D2A86EF-1841-4522-A559-F160FE8338C8}"
    Public Const CCLASSID_WND_PRINTDEVICE As String = "{71A9A3FC-C869-4fa9-BA90-02184542424D}"
    ''' <summary>
    ''' Three distinct results for a save prompt, numbered from 1.
    ''' </summary>
    Public Const ID_SAVE_CANCEL As Short = 1
    Public Const ID_SAVE_YES As Short = 2
    Public Const ID_SAVE_NO As Short = 3
    ''' <summary>
    ''' Each wizard prefix is exactly five characters; shorter words are padded with a space before
    ''' the colon.
    ''' </summary>
    Public Const CWIZ_PREFIX_FILE As String = "File:"
    Public Const CWIZ_PREFIX_PROJECTOPEN As String = "Open:"
    Public Const CWIZ_PREFIX_PROJECTNEW As String = "New :"
    Public Const CWIZ_PREFIX_ADDIN As String = "Addi:"
    Public Const CWIZ_PREFIX_TEMPLATE As String = "Tpl :"
    Public Const CWIZ_PREFIX_ENTRYPOINT As String = "Epa :"
    Public Const CDIAGNOSIS_SCAN_MAX_TIMEOUT_DEFAULT As Integer = 120000

    Public Const CSEPARATOR_CAPTION As String = "-"
    ' List of QuaneVel Commandline parameters
    Public Const CCMDLINE_EP As String = "EP"
    Public Const CCMDLINE_ADDIN As String = "ADDIN"
    Public Const CCMDLINE_EXCLUSIVEADDIN As String = "EXCLUSIVEADDIN"
    Public Const CCMDLINE_MANU As String = "MANU"
    Public Const CCMDLINE_TEMPLATE As String = "TEMPLATE"
    Public Const CCMDLINE_PROJECT As String = "PROJECT"
    Public Const CCMDLINE_SANDBOX As String = "SANDBOX"
    Public Const CCMDLINE_TCI As String = "TCI"
    Public Const CCMDLINE_PROT As String = "PROT"
    Public Const CCMDLINE_DEFAULTVIEW As String = "DEFAULTVIEW"
    Public Const CCMDLINE_UITYPE As String = "UITYPE"
    Public Const CCMDLINE_CONFIGSTRING As String = "CONFIGSTRING"
    Public Const CCMDLINE_EPAPROFILE As String = "EPAPROFILE"
    Public Const CCMDLINE_WINDOWTYPE As String = "WINDOWTYPE"
#End Region

End Module
