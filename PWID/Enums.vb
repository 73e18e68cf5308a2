Namespace PWID

    ' Flag set of a message box: buttons (bits 0-5), icon (16-64), default button (256, 512), options.
    Public Enum QuaneVelEnumMessageTypes
        ''' <summary>
        ''' The values equal those of Visual Basic's MsgBoxStyle. OR-ing one button value with one
        ''' icon value gives a full style, e.g. YesNo Or Question = 4 + 32 = 36.
        ''' </summary>
        OK = 0
        OKCancel = 1
        YesNo = 4
        Critical = 16
        Question = 32
        ''' <summary>
        ''' 48 has both the 16 and the 32 bit set, so a test such as (x And Critical) &lt;&gt; 0 is
        ''' also true for it. To get the icon, compare x And 112 (16 + 32 + 64) with the whole icon
        ''' value instead.
        ''' </summary>
        MsgTypeErrorOrWarning = 48
        Information = 64
    End Enum

    ''' <summary>
    ''' Numbered 1 to 7 like MsgBoxResult and DialogResult. 0 has no name here, so a value that was
    ''' never set matches none of the members.
    ''' </summary>
    Public Enum QuaneVelEnumMessageReturn
        MessageOK = 1
        MessageCancel = 2
        MessageAbort = 3
        MessageRetry = 4
        MessageIgnore = 5
        MessageYes = 6
        MessageNo = 7
    End Enum

    ''' <summary>
    ''' Many names share a value, e.g. pacmnuFile, MNT_MAINMENU_FILE and QuaneVelTreeProject are all
    ''' 1. Code that compares values treats them as one menu, and ToString of such a value may give
    ''' any of its names.
    ''' </summary>
    Public Enum QuaneVelEnumMenuTyp
        pacmnuFile = 1
        MNT_MAINMENU_FILE = 1
        pacmnuProject = 2
        MNT_MAINMENU_PROJECT = 2
        MENUPROJECT = 2
        pacmnuExtras = 3
        MNT_MAINMENU_EXTRAS = 3
        pwmmExtras = 3
        pacmnuSelectDevice = 4
        pacmnuView = 5
        MENUWINDOW = 5
        pacmnuHelp = 6
        pwmmHelp = 6
        pacmnuDevice = 7
        MNT_MAINMENU_DEVICE = 7
        MNT_MAINMENU_EDIT = 8
        MNT_TOOLBAR_DEVICE = 10
        QuaneVelToolButtons = 10
        QuaneVelEnumMenuTypDevice = 13
        QuaneVelEnumMenuTypAdditionalDeviceFunctions = 14
        MNU_PlantStructure = 15
        MNU_Toolbar = 16
        MNT_TOOLBARS = 20
        QuaneVelAddin = 20
        MNT_TOOLBAR_PROJECT = 22
        PACTreeToolsProject = 22
        MNT_TOOLBAR_VIEW = 23
        PACTreeToolsCatalog = 23
        ' The menus an add-in fills, as clsAddinWrapper.UnloadAddin names them.
        QuaneVelServicesForProject = 2
        ''' <summary>
        ''' QuaneVelTools is 3 like pacmnuExtras, and QuaneVelServicesForProject is 2 like
        ''' pacmnuProject, so by value an add-in menu and the matching main menu cannot be told
        ''' apart.
        ''' </summary>
        QuaneVelTools = 3
        QuaneVelTreeProject = 1
        QuaneVelTreeCatalog = 5
        QuaneVelTreeDatamgr = 6
    End Enum

    ''' <summary>
    ''' Six names share 0, which is also the default of an unset field of this type, so an
    ''' uninitialised value reads as PWWindow.
    ''' </summary>
    Public Enum QuaneVelEnumUserinterfaceType
        PWWindow = 0
        eUiTypFrame = 0
        UI_STDWINDOWS = 0
        pwobjWindow = 0
        pactwuiCustom = 0
        cintUIT_DevicePrintModeless = 0
        cintUIT_Dialog = 1
        cintUIT_EditWindow = 2
        QuaneVelEnumUserinterfaceTypeProperty = 3
        PWProject = 4
        QuaneVelEnumUserinterfaceTypeCatalogue = 5
        QuaneVelEnumUserinterfaceTypeCatalogueInfo = 6
        UT_INFO = 7
        UT_OPTIONS = 8
        pwutPreDefFunc_UserManagement = 9
        EmbeddedObject = 10
        CTRL_Window = 11
    End Enum

    Public Enum QuaneVelEnumObjectTyp
        PWObjekt = 0
        QuaneVelEnumObjectTypPaCtrl = 1
        QuaneVelEnumObjectTypAddin = 2
        PWIDKERNEL = 3
        QuaneVelEnumObjectTypProjectNode = 4
        Window = 5
        pwedProfileCollection = 6
    End Enum

    ''' <summary>
    ''' PartlyConnect, ConnectReadOnly, cintOS_Connecting and Enum_Connecting are all 3. In a Select
    ''' Case on this type the first Case that lists any of them wins.
    ''' </summary>
    Public Enum QuaneVelEnumNodeOnlineState
        NotConnected = 0
        OffThisApp = 1
        Connected = 2
        PartlyConnect = 3
        ConnectReadOnly = 3
        cintOS_Connecting = 3
        Enum_Connecting = 3
        ErrConnectimg = 4
    End Enum

    Public Enum QuaneVelEnumDeviceUseCase
        QuaneVelEnumDeviceUseCaseConnect = 1
        QuaneVelEnumDeviceUseCaseUploadDevice = 2
        QuaneVelEnumDeviceUseCaseDownloadDevice = 3
        QuaneVelEnumDeviceUseCaseDeleteDevice = 4
        QuaneVelEnumDeviceUseCaseExchangeDevice = 5
        pactwucCreateProjectDevice = 6
    End Enum

    Public Enum QuaneVelEnumWindowTyp
        Form = 0
        pectrlWindow = 1
        pwSTARTFENSTER = 2
        ComponentDisplay = 3
    End Enum

    Public Enum QuaneVelEnumWindowDisplayTyp
        FactoryDefault = 0
        QuaneVelEnumWindowDisplayTypSizable = 1
        QuaneVelWindowDisplayAttachDialog = 2
        QuaneVelWindowDisplayAttachFormModal = 3
        RDT_Float = 4
        RDT_ModalFloat = 5
    End Enum

    Public Enum QuaneVelEnumProjectNodeTyp
        pwfProjectDevice = 0
        QuaneVelEnumProjectNodeTypPlantPart = 1
        QuaneVelEnumProjectNodeTypPlantSection = 2
    End Enum

    Public Enum QuaneVelEnumProjectNodeDiagnosisSource
        QuaneVelEnumProjectNodeDiagnosisSourceNone = 0
        QuaneVelEnumProjectNodeDiagnosisSourceDevice = 1
    End Enum

    ''' <summary>
    ''' Its only member is 0, the default of any field of this type.
    ''' </summary>
    Public Enum QuaneVelEnumNodeChangeState
        Changed = 0
    End Enum

    Public Enum QuaneVelEnumSaveMode
        ASKUSER = 0
        NoForce = 1
        eModeSaveAs = 2
        VersionMode_Login = 3
    End Enum

    ''' <summary>
    ''' Succeeded is 1 and 0 has no name, so a result that was never set is not Succeeded. Test with
    ''' = Succeeded rather than &lt;&gt; 0.
    ''' </summary>
    Public Enum QuaneVelEnumSuccess
        Succeeded = 1
    End Enum

    ' Roles are numbered 1..5; the frame compares CInt(role) >= 1..5.
    Public Enum QuaneVelEnumUserRole
        QuaneVelDeveloper = 5
    End Enum

    ' Index into the frame's role flags.
    Public Enum QuaneVelEnumUserroles
        ''' <summary>
        ''' No member is 0; Administrator (3) is the value behind PWIDGeneral.USERROLEADMIN.
        ''' </summary>
        [ReadOnly] = 1
        [Operator] = 2
        Administrator = 3
    End Enum

    ''' <summary>
    ''' Values rise from None 0 to AdminWrite 4, so an ordered test such as role &gt;=
    ''' QuaneVelEnumDatenbankRoleWrite also admits HighWrite 3 and AdminWrite 4.
    ''' IQuaneVelKernel.UserRole returns this type.
    ''' </summary>
    Public Enum QuaneVelEnumDatenbankRole
        QuaneVelEnumDatenbankRoleNone = 0
        QuaneVelEnumDatenbankRoleRead = 1
        QuaneVelEnumDatenbankRoleWrite = 2
        QuaneVelEnumDatenbankRoleHighWrite = 3
        QuaneVelEnumDatenbankRoleAdminWrite = 4
    End Enum

    Public Enum QuaneVelEnumLogTyp
        EnumLogError = 4
    End Enum

    Public Enum QuaneVelEnumAddinTyp
        QuaneVelEnumAddinTypUserInterface = 1
        QuaneVelEngineerApplication = 2
        QuaneVelCommunicationApplication = 3
    End Enum

End Namespace
