Imports PWID

''' <summary>Extras > Options, the program parameters' registry formats, their sinks and the
''' language fallback.</summary>
Public Class OptionsTests

    ' A program parameter sink that refuses every change.
    Private Class RefusingSink
        Implements IQuaneVelProgramParameterEvents, IQuaneVelDescriptor
        ''' <summary>
        ''' Counts the calls to OnSetParameter; the refusal test expects exactly one, even though
        ''' the change it carried was refused.
        ''' </summary>
        Public Updates As Integer

        Public Sub OnSetParameter(ByVal xmlstream As String) Implements IQuaneVelProgramParameterEvents.OnSetParameter
            Updates += 1
        End Sub

        ''' <summary>
        ''' Returning False for every stream, without reading it, is what makes validation fail
        ''' while this sink is registered.
        ''' </summary>
        Public Function SetParameterValid(ByVal xmlstream As String) As Boolean Implements IQuaneVelProgramParameterEvents.SetParameterValid
            Return False
        End Function

        Public ReadOnly Property id() As String Implements IQuaneVelDescriptor.id
            Get
                Return "{0D1B2C3A-0000-4000-8000-0000000000AA}"
            End Get
        End Property

        Public ReadOnly Property typ() As QuaneVelEnumObjectTyp Implements IQuaneVelDescriptor.typ
            Get
                Return QuaneVelEnumObjectTyp.PWObjekt
            End Get
        End Property

        Public ReadOnly Property version() As String Implements IQuaneVelDescriptor.version
            Get
                Return "1.0"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Writes one value under Settings at the machine registry path, where LoadOptions reads it
    ''' back. The Finally blocks use it to restore the values the other tests start from.
    ''' </summary>
    Private Shared Sub Setting(ByVal name As String, ByVal value As String)
        PWUtil4.clsRegistry.SaveSettingExt(QuaneVel.LocalMachineRegistryPath, "Settings", name, value)
    End Sub

    <Fact>
    Public Sub OptionsAreSavedInTheirRegistryFormatsAndTheLanguageSwitchesTheMenus()
        ' Try/Finally resets the registry and the layout even when an assertion fails.
        Try
            Using app As New AppSession("/DEFAULTVIEW")
                Dim options As New frmOptions
                ' ShowDialog blocks, so the form is driven from its own Shown handler. The
                ' controls are set once the dialog is on screen, and clicking OK closes it so
                ' ShowDialog returns.
                AddHandler options.Shown,
                    Sub()
                        options.cmbLanguage.SelectedIndex = options.cmbLanguage.Items.IndexOf("English")
                        options.chkDeviceCatalogScan.Checked = True
                        options.chkMemoryManagement.Checked = False
                        options.chkSingleInstance.Checked = False
                        options.btOK.PerformClick()
                    End Sub
                ' The DialogResult is converted to Boolean, so any result other than None passes.
                Assert.True(options.ShowDialog())
                ' Each option is stored in its own spelling: the language as a three-letter code,
                ' the switches as words such as EXTERNAL, NONE and NO rather than as booleans.
                Assert.Equal("ENG", AppSession.UserSetting("Settings", "Language"))
                Assert.Equal("EXTERNAL", AppSession.UserSetting("Settings", "CatalogScanner"))
                Assert.Equal("NONE", AppSession.UserSetting("Settings", "MemoryManagement"))
                Assert.Equal("NO", AppSession.UserSetting("Settings", "SingleInstance"))
                ' The English File caption shows that the language change relabels the menus while
                ' the session is still running.
                Assert.Equal("&File", MainForm.MainMenu(QuaneVelEnumMenuTyp.MNT_MAINMENU_FILE).Text)
            End Using
        Finally
            ' German, internal scanner, normal memory management and single instance on are the
            ' values the other tests expect to find.
            Setting("Language", "GER")
            Setting("CatalogScanner", "INTERNAL")
            Setting("MemoryManagement", "NORMAL")
            Setting("SingleInstance", "YES")
            ' Applying the options turned the frame to classic windows, which its layout at exit
            ' keeps; the other tests start from the default layout.
            AppSession.UseDefaultLayout()
        End Try
    End Sub

    <Fact>
    Public Sub ParametersReadTheOtherSpellingsOfTheirValues()
        ' Sets up the globals LoadOptions needs, without opening a main window.
        Dim host As New TestHost
        Try
            ' "1", "strict" and "external" are alternative spellings that read as true. The
            ' lowercase "external" is accepted even though the dialog saves EXTERNAL.
            Setting("SingleInstance", "1")
            Setting("MemoryManagement", "strict")
            Setting("CatalogScanner", "external")
            modOptions.LoadOptions()
            Assert.True(CBool(ProgramParameterSingleInstance.Value))
            Assert.True(CBool(ProgramParameterMemoryManagement.Value))
            Assert.True(CBool(ProgramParameterUseExternalCatalogScanner.Value))
            ' "ja" does not count as true for SingleInstance, and empty values read as false, so
            ' all three parameters must come out False.
            Setting("SingleInstance", "ja")
            Setting("MemoryManagement", "")
            Setting("CatalogScanner", "")
            modOptions.LoadOptions()
            Assert.False(CBool(ProgramParameterSingleInstance.Value))
            Assert.False(CBool(ProgramParameterMemoryManagement.Value))
            Assert.False(CBool(ProgramParameterUseExternalCatalogScanner.Value))
        Finally
            Setting("SingleInstance", "YES")
            Setting("MemoryManagement", "NORMAL")
            Setting("CatalogScanner", "INTERNAL")
        End Try
    End Sub

    <Fact>
    Public Sub ASinkThatRefusesAChangeStopsItForAllSinks()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Dim sink As New RefusingSink
            ' The same PWPO object is used through IQuaneVelProgramParameter to register the sink
            ' for parameter changes.
            Dim parameters As IQuaneVelProgramParameter = PWPO
            parameters.AddEventSink(sink)
            Try
                Dim before As Boolean = CBool(ProgramParameterShowProgressWindow.Value)
                ' Flipping the current value guarantees a real change, whatever state the session
                ' starts in.
                ProgramParameterShowProgressWindow.Value = Not before
                ' With the refusing sink registered, validation fails. The next lines show the
                ' value is back at its old state, while the sink still saw one OnSetParameter
                ' call.
                Assert.False(PWPO.ValidateProgamParameterUpdate())
                Assert.Equal(before, CBool(ProgramParameterShowProgressWindow.Value))
                Assert.Equal(1, sink.Updates)
            Finally
                ' PWPO is global, so the sink must be removed or it would refuse changes in later
                ' tests.
                parameters.RemoveEventSink(sink)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AnUnknownLanguageFallsBackToTheUserInterfaceLanguageElseToEnglish()
        Dim host As New TestHost
        ' The UI culture is thread state shared by the tests, so it is saved here and restored in
        ' Finally.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        Try
            ' XYZ matches no language, which forces the fallback.
            Setting("Language", "XYZ")
            ' de-AT has its own LCID 3079, yet 1031 is expected, so the fallback goes by the UI
            ' language rather than the exact culture.
            Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("de-AT")
            modOptions.LoadOptions()
            Assert.Equal(1031, MainLanguage.GetLanguageLcid(CInt(ProgramParameterLanguage.Value)))
            ' French is expected to fall through to English, LCID 1033.
            Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("fr-FR")
            modOptions.LoadOptions()
            Assert.Equal(1033, MainLanguage.GetLanguageLcid(CInt(ProgramParameterLanguage.Value)))
        Finally
            Threading.Thread.CurrentThread.CurrentUICulture = culture
            Setting("Language", "GER")
        End Try
    End Sub

    <Fact>
    Public Sub TheViewTogglesHideTheStatusBarAToolStripAndTheMenuBar()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            ' Reading the state first lets the assertion hold whichever way the session starts.
            Dim status As Boolean = MainForm.stripStatus.Visible
            ' The handler is called directly, so no menu click is simulated.
            MainForm.mnStatusBar_Click(Nothing, EventArgs.Empty)
            Assert.Equal(Not status, MainForm.stripStatus.Visible)

            ' Item(1, Nothing) takes the first toolbar parameter. Its ToolbarName is the name
            ' FindToolStrip looks up.
            Dim toolbar As clsProgramParameterToolbar = CType(ProgramParameterToolbarCol.Item(1, Nothing), clsProgramParameterToolbar)
            Dim strip As ToolStrip = ToolStripManager.FindToolStrip(toolbar.ToolbarName)
            Dim shown As Boolean = strip.Visible
            ' The handler learns which strip to toggle from the Tag of its sender, so a new menu
            ' item carrying the toolbar name is enough.
            MainForm.mnToolbar_Click(New ToolStripMenuItem With {.Tag = toolbar.ToolbarName}, EventArgs.Empty)
            Assert.Equal(Not shown, strip.Visible)

            ' The menu bar has no entry of its own; an add-in switches it through the parameters.
            Dim parameters As IQuaneVelProgramParameter = PWPO
            ' GetParameter returns the parameters as XML. Switching showMenuBar from "1" to "0"
            ' and passing the result back hides the bar. This relies on the default view starting
            ' with the bar shown, since otherwise Replace changes nothing.
            Assert.True(parameters.SetParameter(parameters.GetParameter().Replace("showMenuBar=""1""", "showMenuBar=""0""")))
            Assert.False(MainForm.stripMenu.Visible)
        End Using
    End Sub
End Class
