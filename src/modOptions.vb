' Keeps the program's settings as parameter objects. LoadOptions creates one object per setting
' and registers each in ProgramParameterCol under its Name, then has every registered object read
' itself from the registry. Toolbar settings live in a separate ProgramParameterToolbarCol, which
' AddToolbar fills. Saving walks the same collection, and both save routines do nothing in
' SandboxMode. GetXmlProgramParameter and SetXmlProgramParameter turn the settings into and out of
' an XML document with one element per setting and one ShowToolbar element per toolbar. All other
' routines here rely on the collections and fields that LoadOptions assigns.
Option Strict Off
Option Explicit On

Imports PWUtil4.PWNumber
Imports PWUtil4.PWString

Friend Module modOptions

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Load program parameters from registry
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub LoadOptions()

        'list with all parameter values
        ProgramParameterCol = New PWUtil4.clsCollection
        'list with toolbar parameters
        ProgramParameterToolbarCol = New PWUtil4.clsCollection

        'language
        ProgramParameterLanguage = New clsProgramParameterLanguage
        ' Both collections have just been replaced with new instances, so calling LoadOptions
        ' again drops any toolbar entries added earlier through AddToolbar. The language parameter
        ' is registered like the others, so it is read, saved and restored with them, but neither
        ' XML routine has an element for it.
        ProgramParameterCol.Add(ProgramParameterLanguage, ProgramParameterLanguage.Name, Nothing, Nothing)

        'reload last opened project
        ProgramParameterProjectReload = New clsProgramParameterProjectReload
        ' Each parameter is keyed by its own Name. The order of these Add calls is the order in
        ' which LoadProgOptions, SaveProgOptions and RestoreLastParameterValues visit the
        ' parameters.
        ProgramParameterCol.Add(ProgramParameterProjectReload, ProgramParameterProjectReload.Name, Nothing, Nothing)

        'single instance
        ProgramParameterSingleInstance = New clsProgramParameterSingleInstance
        ProgramParameterCol.Add(ProgramParameterSingleInstance, ProgramParameterSingleInstance.Name, Nothing, Nothing)

        'memory management
        ProgramParameterMemoryManagement = New clsProgramParameterMemoryManagement
        ProgramParameterCol.Add(ProgramParameterMemoryManagement, ProgramParameterMemoryManagement.Name, Nothing, Nothing)

        'reload project layout
        ProgramParameterReloadProjectLayout = New clsProgramParameterReloadProjectLayout
        ProgramParameterCol.Add(ProgramParameterReloadProjectLayout, ProgramParameterReloadProjectLayout.Name, Nothing, Nothing)

        'connect to devices on project load
        ProgramParameterProjectAutoconnect = New clsProgramParameterProjectAutoconnect
        ProgramParameterCol.Add(ProgramParameterProjectAutoconnect, ProgramParameterProjectAutoconnect.Name, Nothing, Nothing)

        'open maximized parameter windows
        ProgramParameterOpenDTMWindowMaximized = New clsProgramParameterOpenDTMWindowMaximized
        ProgramParameterCol.Add(ProgramParameterOpenDTMWindowMaximized, ProgramParameterOpenDTMWindowMaximized.Name, Nothing, Nothing)

        'show device error messages
        ProgramParameterShowDTMErrorMessages = New clsProgramParameterShowDTMErrorMessages
        ProgramParameterCol.Add(ProgramParameterShowDTMErrorMessages, ProgramParameterShowDTMErrorMessages.Name, Nothing, Nothing)

        'show startup wizard
        ProgramParameterShowStartupWizard = New clsProgramParameterShowStartupWizard
        ProgramParameterCol.Add(ProgramParameterShowStartupWizard, ProgramParameterShowStartupWizard.Name, Nothing, Nothing)

        'diagnosis scan timeout
        ProgramParameterDiagnosisScan = New clsProgramParameterDiagnosisScan
        ProgramParameterCol.Add(ProgramParameterDiagnosisScan, ProgramParameterDiagnosisScan.Name, Nothing, Nothing)

        'show progress window
        ProgramParameterShowProgressWindow = New clsProgramParameterShowProgressWindow
        ProgramParameterCol.Add(ProgramParameterShowProgressWindow, ProgramParameterShowProgressWindow.Name, Nothing, Nothing)

        'show status bar
        ProgramParameterShowStatusbar = New clsProgramParameterShowStatusbar
        ProgramParameterCol.Add(ProgramParameterShowStatusbar, ProgramParameterShowStatusbar.Name, Nothing, Nothing)

        'show menu bar
        ProgramParameterShowMenubar = New clsProgramParameterShowMenubar
        ProgramParameterCol.Add(ProgramParameterShowMenubar, ProgramParameterShowMenubar.Name, Nothing, Nothing)

        'classic view
        ProgramParameterClassicView = New clsProgramParameterClassicView
        ProgramParameterCol.Add(ProgramParameterClassicView, ProgramParameterClassicView.Name, Nothing, Nothing)

        'use special catalog scanner
        ProgramParameterUseExternalCatalogScanner = New clsProgramParameterUseExternalCatalogScanner
        ProgramParameterCol.Add(ProgramParameterUseExternalCatalogScanner, ProgramParameterUseExternalCatalogScanner.Name, Nothing, Nothing)

        'load options from registry
        LoadProgOptions()

        ' LastProject is not a parameter object. It is read on its own under CSETTINGS at
        ' QuaneVel.LocalMachineRegistryPath, with "" passed as the fallback, and in this module
        ' only SaveOptions writes it.
        LastProject = PWUtil4.clsRegistry.GetSettingExt(QuaneVel.LocalMachineRegistryPath, CSETTINGS, "LastProject", "")
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Save options to registry
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub SaveOptions(ByVal projectname As String)

        ' In SandboxMode nothing is written at all: neither LastProject nor any parameter.
        If SandboxMode Then
            Return
        End If

        PWUtil4.clsRegistry.SaveSettingExt(QuaneVel.LocalMachineRegistryPath, CSETTINGS, "LastProject", projectname)

        ' SaveProgOptions has its own SandboxMode check, so calling it directly is skipped in
        ' sandbox mode as well.
        SaveProgOptions()
    End Sub

    ''' <summary>
    ''' Load program parameters from registry
    ''' </summary>
    Public Sub LoadProgOptions()
        ' ProgramParameterCol is walked from index 1 to Count. Each item is cast to the base
        ' clsProgramParameter, so every setting reads itself through the same call whatever its
        ' subclass. Toolbar entries sit in ProgramParameterToolbarCol and are not read by this
        ' loop.
        For i As Integer = 1 To ProgramParameterCol.Count()
            Dim param As clsProgramParameter = CType( _
                ProgramParameterCol.Item(i, Nothing), clsProgramParameter)
            param.ReadFromRegistry()
        Next
    End Sub

    ''' <summary>
    ''' Save options to registry
    ''' </summary>
    Public Sub SaveProgOptions()

        If SandboxMode Then
            Return
        End If

        ' Writes every registered parameter back in registration order. Toolbar entries are not in
        ' this collection and are not saved here.
        For i As Integer = 1 To ProgramParameterCol.Count()
            Dim param As clsProgramParameter = CType( _
                ProgramParameterCol.Item(i, Nothing), clsProgramParameter)
            param.SaveToRegistry()
        Next
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the XML Representation of the Program Parameter Settings
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetXmlProgramParameter() As String
        Dim toolbarParam As clsProgramParameterToolbar
        Dim i As Integer
        Dim result As String = ""

        ' The document is built by plain string concatenation, one element per line. Each
        ' attribute value is whatever that parameter's ToString returns. Element and attribute
        ' names must match the paths that SetXmlProgramParameter queries, or a value written here
        ' is reset to its default when read back.
        result &= "<?xml version=""1.0""?>" & vbNewLine
        result &= "<QuaneVel xmlns=""x-schema:QuaneVelProgramParameterSchema.xml"">" & vbNewLine
        result &= "<Parameters>" & vbNewLine
        ' The elements come in a fixed order. SetXmlProgramParameter looks each one up by path, so
        ' this order does not have to match the order there.
        result &= "<OpenLastProject openLastProject=""" & ProgramParameterProjectReload.ToString & """/>" & vbNewLine
        result &= "<RestoreProjectLayout restoreProjectLayout=""" & ProgramParameterReloadProjectLayout.ToString & """/>" & vbNewLine
        result &= "<AutomaticConnectOnProjectLoad automaticConnectOnProjectLoad=""" & ProgramParameterProjectAutoconnect.ToString & """/>" & vbNewLine
        result &= "<OpenParameterWindowsMaximized openParameterWindowsMaximized=""" & ProgramParameterOpenDTMWindowMaximized.ToString & """/>" & vbNewLine
        result &= "<UseDTMMemoryManagement useDTMMemoryManagement=""" & ProgramParameterMemoryManagement.ToString & """/>" & vbNewLine
        result &= "<ShowDialogOnDeviceError showDialogOnDeviceError=""" & ProgramParameterShowDTMErrorMessages.ToString & """/>" & vbNewLine
        result &= "<SingleInstance singleInstance=""" & ProgramParameterSingleInstance.ToString & """/>" & vbNewLine
        result &= "<ShowStartupWizard showStartupWizard=""" & ProgramParameterShowStartupWizard.ToString & """/>" & vbNewLine
        result &= "<DiagnosisScanTimeout diagnosisScanTimeout=""" & ProgramParameterDiagnosisScan.ToString & """/>" & vbNewLine
        result &= "<ShowProgressWindow showProgressWindow=""" & ProgramParameterShowProgressWindow.ToString & """/>" & vbNewLine
        result &= "<ShowStatusBar showStatusBar=""" & ProgramParameterShowStatusbar.ToString & """/>" & vbNewLine
        result &= "<ShowMenuBar showMenuBar=""" & ProgramParameterShowMenubar.ToString & """/>" & vbNewLine
        result &= "<ClassicView classicView=""" & ProgramParameterClassicView.ToString & """/>" & vbNewLine
        result &= "<UseExternalCatalogScanner useExternalCatalogScanner=""" & ProgramParameterUseExternalCatalogScanner.ToString & """/>" & vbNewLine

        ' Writes one ShowToolbar element per entry in ProgramParameterToolbarCol, in collection
        ' order. For example, a toolbar added as "Main" gives name="Main" and a showToolbar
        ' attribute holding that entry's ToString.
        For i = 1 To ProgramParameterToolbarCol.Count
            toolbarParam = CType(ProgramParameterToolbarCol.Item(i, Nothing), clsProgramParameterToolbar)
            result &= "<ShowToolbar name=""" & toolbarParam.ToolbarName & """ showToolbar=""" & toolbarParam.ToString & """/>" & vbNewLine
        Next i

        result &= "</Parameters>" & vbNewLine
        result &= "</QuaneVel>" & vbNewLine

        ' The returned text ends with a newline after the closing root element.
        GetXmlProgramParameter = result
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Set the ProgramParameter structure with values from XML string
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function SetXmlProgramParameter(ByVal xmlstr As String) As Boolean
        ' Stays False unless every step completes. Any exception goes to ShowExeption, and the
        ' function then returns False.
        Dim retval As Boolean = False

        Try

            ' trace call
            Call TraceIn()

            Dim returnstr As String
            Dim toolbarElement As System.Xml.XmlElement
            Dim toolbarParam As clsProgramParameterToolbar
            Dim toolbarName As String

            ' The whole xmlstr is given to the parser once. Every later lookup queries it by path,
            ' with "" passed as the fallback.
            Dim xmlParser As New PWUtil4.clsXml
            xmlParser.XmlStream = xmlstr

            'Reload Project
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:OpenLastProject/openLastProject", Nothing, "")
            ' A missing or empty attribute resets the parameter to its default rather than keeping
            ' its current value. So a document that names only some settings puts the rest back to
            ' their defaults. Every block below follows this same rule.
            If returnstr <> "" Then
                ProgramParameterProjectReload.ValueFromString = returnstr
            Else
                ProgramParameterProjectReload.ResetToDefault()
            End If

            'Single Instance
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:SingleInstance/singleInstance", Nothing, "")
            If returnstr <> "" Then
                ProgramParameterSingleInstance.ValueFromString = returnstr
            Else
                ProgramParameterSingleInstance.ResetToDefault()
            End If

            'Reload Project Layout
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:RestoreProjectLayout/restoreProjectLayout", Nothing, "")
            If returnstr <> "" Then
                ProgramParameterReloadProjectLayout.ValueFromString = returnstr
            Else
                ProgramParameterReloadProjectLayout.ResetToDefault()
            End If

            'Connect to Units with project reload
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:AutomaticConnectOnProjectLoad/automaticConnectOnProjectLoad", Nothing, "")
            If returnstr <> "" Then
                ProgramParameterProjectAutoconnect.ValueFromString = returnstr
            Else
                ProgramParameterProjectAutoconnect.ResetToDefault()
            End If

            'open maximized parameter windows
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:OpenParameterWindowsMaximized/openParameterWindowsMaximized", Nothing, "")
            If returnstr <> "" Then
                ProgramParameterOpenDTMWindowMaximized.ValueFromString = returnstr
            Else
                ProgramParameterOpenDTMWindowMaximized.ResetToDefault()
            End If

            'Uses DTM Memory Management
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:UseDTMMemoryManagement/useDTMMemoryManagement", Nothing, "")
            If returnstr <> "" Then
                ProgramParameterMemoryManagement.ValueFromString = returnstr
            Else
                ProgramParameterMemoryManagement.ResetToDefault()
            End If

            'show device error messages
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:ShowDialogOnDeviceError/showDialogOnDeviceError", Nothing, "")
            If returnstr <> "" Then
                ProgramParameterShowDTMErrorMessages.ValueFromString = returnstr
            Else
                ProgramParameterShowDTMErrorMessages.ResetToDefault()
            End If

            'show startup wizard
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:ShowStartupWizard/showStartupWizard", Nothing, "")
            If returnstr <> "" Then
                ProgramParameterShowStartupWizard.ValueFromString = returnstr
            Else
                ProgramParameterShowStartupWizard.ResetToDefault()
            End If

            'diagnosis scan timeout
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:DiagnosisScanTimeout/diagnosisScanTimeout", Nothing, "")
            ' The text passes through ValueFromString like every other setting, so turning it into
            ' a timeout is left to the parameter class.
            If returnstr <> "" Then
                ProgramParameterDiagnosisScan.ValueFromString = returnstr
            Else
                ProgramParameterDiagnosisScan.ResetToDefault()
            End If

            'show progress window
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:ShowProgressWindow/showProgressWindow", Nothing, "")
            If returnstr <> "" Then
                ProgramParameterShowProgressWindow.ValueFromString = returnstr
            Else
                ProgramParameterShowProgressWindow.ResetToDefault()
            End If

            'show status bar
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:ShowStatusBar/showStatusBar", Nothing, "")
            If returnstr <> "" Then
                ProgramParameterShowStatusbar.ValueFromString = returnstr
            Else
                ProgramParameterShowStatusbar.ResetToDefault()
            End If

            'show menubar
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:ShowMenuBar/showMenuBar", Nothing, "")
            If returnstr <> "" Then
                ProgramParameterShowMenubar.ValueFromString = returnstr
            Else
                ProgramParameterShowMenubar.ResetToDefault()
            End If

            'show classic view
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:ClassicView/classicView", Nothing, "")
            If returnstr <> "" Then
                ProgramParameterClassicView.ValueFromString = returnstr
            Else
                ProgramParameterClassicView.ResetToDefault()
            End If

            'use external catalog scanner
            returnstr = xmlParser.GetInformation("x:QuaneVel/x:Parameters/x:UseExternalCatalogScanner/useExternalCatalogScanner", Nothing, "")
            If returnstr <> "" Then
                ProgramParameterUseExternalCatalogScanner.ValueFromString = returnstr
            Else
                ProgramParameterUseExternalCatalogScanner.ResetToDefault()
            End If

            'toolbars
            toolbarElement = xmlParser.GetFirstElement("x:QuaneVel/x:Parameters/x:ShowToolbar", Nothing)
            Do While Not toolbarElement Is Nothing
                toolbarName = xmlParser.GetInformation("name", toolbarElement, "")
                ' Elements without a name are skipped. A name whose lookup yields Nothing is
                ' ignored. Toolbars the document does not mention keep their current value, unlike
                ' the settings above, which reset.
                If toolbarName <> "" Then
                    toolbarParam = CType(ProgramParameterToolbarCol.Item(toolbarName, Nothing), clsProgramParameterToolbar)
                    If Not toolbarParam Is Nothing Then
                        returnstr = xmlParser.GetInformation("showToolbar", toolbarElement, "")
                        ' An element without a showToolbar attribute resets only that toolbar to
                        ' its default.
                        If returnstr <> "" Then
                            toolbarParam.ValueFromString = returnstr
                        Else
                            toolbarParam.ResetToDefault()
                        End If
                    End If
                End If

                toolbarElement = xmlParser.GetNextElement(toolbarElement)
            Loop

            ' Reached only when no exception was thrown, so the trace exit below is also reached
            ' only on this path.
            retval = True

            ' trace call
            Call TraceOut(Nothing)
        Catch ex As Exception
            ' On failure TraceOut is not called. Parameters assigned before the exception keep
            ' their new values, and the ones after it keep their old values.
            ShowExeption(ex)
        End Try

        Return retval

    End Function

    ''' <summary>
    ''' Reset parameter values to the values at the beginning of this session
    ''' </summary>
    Public Sub RestoreLastParameterValues()
        ' Calls RestoreParameter on every registered parameter in registration order. Toolbar
        ' entries are not in ProgramParameterCol, so they are left as they are.
        For i As Integer = 1 To ProgramParameterCol.Count()
            Dim param As clsProgramParameter = CType( _
                ProgramParameterCol.Item(i, Nothing), clsProgramParameter)
            param.RestoreParameter()
        Next
    End Sub

    ''' <summary>
    ''' Add a toolbar to the toolbar parameter list
    ''' </summary>
    ''' <remarks>legacy code</remarks>
    Public Sub AddToolbar(ByVal name As String, ByVal visible As Boolean)
        ' The name serves as both the lookup key and the collection key. A name that already has
        ' an entry is therefore updated in place instead of being added twice.
        Dim toolbarParam As clsProgramParameterToolbar = _
            CType(ProgramParameterToolbarCol.Item(name, Nothing), clsProgramParameterToolbar)
        If toolbarParam Is Nothing Then
            toolbarParam = New clsProgramParameterToolbar(name)
            ProgramParameterToolbarCol.Add(toolbarParam, name, Nothing, Nothing)
        End If
        ' Value is set in both branches, so the passed visibility replaces any earlier value,
        ' including one taken from XML.
        toolbarParam.Value = visible
    End Sub

End Module
