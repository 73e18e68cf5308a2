Imports PWID
Imports PWUtil4
Imports MSXML2

''' <summary>
''' Process-wide state for the program. Most of it is set in MainPW and set back to Nothing when
''' MainPW shuts down.
''' </summary>
Module modGlobalVariables

    Public XmlSchemas As XMLSchemaCache
    ''' <summary>
    ''' Filled from the version information in MainPW and empty until then.
    ''' </summary>
    Public CompanyStr As String = ""
    ''! if true the default view layout will be loaded at startup
    Public DefaultViewFlag As Boolean = False

    ''! controls if QuaneVel is started in Sandbox-Mode
    Public SandboxMode As Boolean = False

    Public Const CSUPPORTEDBY As String = "supported by"

    ''! Main Form
    Public MainForm As frmMain

    ''! Start Form
    Public StartForm As frmStart

    '' PlantManager
    Public PWPO As clsPWPO
    ''' <summary>
    ''' These three hold the same clsPWPO instance as PWPO under different interfaces. They are
    ''' assigned and cleared together in MainPW.
    ''' </summary>
    Public PWPOUiKernel As IQuaneVelUIKernel
    Public PWPOPrivUiKernel As IPWPOUIKernel '' used only for internal purpose
    Public PWPOWindowCol As IQuaneVelWindowCollection

    ''! BusinessObject
    Public PWBO As PWID.IQuaneVelKernel
    ''' <summary>
    ''' Stays Nothing when the kernel does not implement IQuaneVelKernel3, so check it before use.
    ''' </summary>
    Public PWBO3 As IQuaneVelKernel3
    ''' <summary>
    ''' PWBOInt, PWBOLog, PWBOError and PWBOAction are casts of PWBO. They are Nothing before the
    ''' kernel loads and after shutdown.
    ''' </summary>
    Public PWBOInt As IQuaneVelKernelInt
    Public PWBOLog As IQuaneVelLog
    Public PWBOError As IQuaneVelErrorHandler
    Public PWBOAction As IQuaneVelAction

    ''! User Authorization
    Public PWUA As PWID.IQuaneVelUserAuthentication
    ''' <summary>
    ''' The same object as PWUA, seen through its control-information interface.
    ''' </summary>
    Public PWUACtrlInf As PWID.IQuaneVelControlInformation

    ''! Profiles
    Public ProfileCol As clsProfileCollection

    ''! Addins
    Public ADDINCol As clsCollection

    ''! Database
    Public PWDB As PWID.IQuaneVelDatabase

    ''! Weitere Objekte
    Public QuaneVel As clsQuaneVel

    ''! TempFiles
    Public TempFiles As clsTempFile

    ''! language
    Public MainLanguage As clsLanguage

    ''! parameters
    Public ProgramParameterToolbarCol As clsCollection

    ''! Collection of all program parameters
    Public ProgramParameterCol As clsCollection
    ''! New paramester system 2008
    '***************************************************
    ''! language
    Public ProgramParameterLanguage As clsProgramParameter
    ''! Procject reload
    Public ProgramParameterProjectReload As clsProgramParameter
    ''! Memory Management
    Public ProgramParameterMemoryManagement As clsProgramParameter
    ''! Reload project tool and menu layout
    Public ProgramParameterReloadProjectLayout As clsProgramParameter
    ''! Project AutoConnect
    Public ProgramParameterProjectAutoconnect As clsProgramParameter
    ''! Open DTM windows maximized
    Public ProgramParameterOpenDTMWindowMaximized As clsProgramParameter
    ''! Show DTM error messages
    Public ProgramParameterShowDTMErrorMessages As clsProgramParameter
    ''! Use QuaneVel only once
    Public ProgramParameterSingleInstance As clsProgramParameter
    ''! use display start-up wizard at startup
    Public ProgramParameterShowStartupWizard As clsProgramParameter
    ''! diagnosis scan
    Public ProgramParameterDiagnosisScan As clsProgramParameter
    ''! Show progress Window (Tasks in background)
    Public ProgramParameterShowProgressWindow As clsProgramParameterShowProgressWindow
    ''! Help to show statusbar
    Public ProgramParameterShowStatusbar As clsProgramParameterShowStatusbar
    ''! Help to show menubar
    Public ProgramParameterShowMenubar As clsProgramParameterShowMenubar
    ''! classic view
    Public ProgramParameterClassicView As clsProgramParameterClassicView
    ''! use external catalog scanner
    Public ProgramParameterUseExternalCatalogScanner As clsProgramParameter

    Public LastProject As String
    '***************************************************

End Module
