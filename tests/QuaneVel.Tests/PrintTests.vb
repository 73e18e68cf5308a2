Imports PWID

''' <summary>Project and device print through the print window, and the print settings' rules.</summary>
Public Class PrintTests

    ''' <summary>
    ''' Walks the 1-based window collection from last to first, so the most recently opened print
    ''' window is returned, or Nothing if none is open.
    ''' </summary>
    Private Shared Function PrintWindow() As frmPrint
        For i As Integer = PWPOWindowCol.Count To 1 Step -1
            If TypeOf PWPOWindowCol.Item(i) Is frmPrint Then Return CType(PWPOWindowCol.Item(i), frmPrint)
        Next
        Return Nothing
    End Function

    ' Print on the stand-in printer and return what it wrote.
    Private Shared Function Printed(ByVal window As frmPrint) As String
        ' A new directory for each call keeps earlier prints from being read. The environment
        ' variable set next sends the printer's output there.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "qv-printer-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("QUANEVEL_PRINTER_DIR", dir)
        window.btPrint.PerformClick()
        ' The click must have written a file by the time it returns; otherwise indexing the empty
        ' file list throws.
        Return File.ReadAllText(Directory.GetFiles(dir)(0))
    End Function

    ''' <summary>
    ''' Like Setting in the options tests, but under Settings\Print, which TransformPrintDoc reads.
    ''' </summary>
    Private Shared Sub PrintSetting(ByVal name As String, ByVal value As String)
        PWUtil4.clsRegistry.SaveSettingExt(QuaneVel.LocalMachineRegistryPath, "Settings\Print", name, value)
    End Sub

    <Fact>
    Public Sub AProjectPrintListsEveryDeviceIndentedUnderItsParent()
        ' The html files already in temp are recorded, so that only the files this print creates
        ' are checked afterwards.
        Dim before As New List(Of String)(Directory.GetFiles(Path.GetTempPath(), "*.html"))
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            ' An empty parent adds the device at the top level. Its returned id becomes the parent
            ' of the next two devices.
            Dim hart As String = app.AddDevice("", 1)
            app.AddDevice(hart, 2)
            app.AddDevice(hart, 2)
            ' PrintProject opens the print window, and Printed then clicks Print on it.
            PrintProject()
            Dim html As String = Printed(PrintWindow())
            For i As Integer = 1 To PWBO.Project.Collection.Count
                Assert.Contains(PWBO.Project.Collection.Item(i).Tagname, html)
            Next
            ' Besides every tag, the page must show the HOST PC line and the 40px padding that
            ' indents a child under its parent.
            Assert.Contains("HOST PC", html)
            Assert.Contains("padding-left:40px", html)
        End Using
        ' At the end MainPW deletes the print's temporary files.
        Dim made As List(Of String) = New List(Of String)(Directory.GetFiles(Path.GetTempPath(), "*.html")).FindAll(Function(f) Not before.Contains(f))
        Assert.NotEmpty(made)
        ' Disposing TempFiles removes them, after which none of them may still exist.
        TempFiles.Dispose()
        Assert.All(made, Sub(f) Assert.False(File.Exists(f)))
    End Sub

    <Fact>
    Public Sub ADevicePrintShowsTheDevicesParameters()
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            app.AddDevice("", 1)
            Dim node As IQuaneVelProjectNode = PWBO.Project.Collection.Item(1)
            DevicePrint(node, QuaneVelEnumUserinterfaceType.cintUIT_DevicePrintModeless, "")
            Dim html As String = Printed(PrintWindow())
            Assert.Contains(node.Tagname, html)
            ' Busadresse is the parameter label in German, the language TestHost sets.
            Assert.Contains("Busadresse", html)

            ' A print handed in by another source (an FDT document) opens without an error.
            Dim errors As Integer = PWBOError.ErrorCount
            ' The extra string joins an id and an FDT document with "|". The printout must show
            ' the FDT_X tag taken from that document.
            PWPOUiKernel.ShowWindow(PWBO.Catalogue.Item(2), QuaneVelEnumUserinterfaceType.cintUIT_DevicePrintModeless, "{71A9A3FC-C869-4fa9-BA90-02184542424D}|<FDT><Device tag=""FDT_X""/></FDT>")
            Assert.Contains("FDT_X", Printed(PrintWindow()))
            ' An unchanged error count means opening that print logged no error.
            Assert.Equal(errors, PWBOError.ErrorCount)
        End Using
    End Sub

    <Fact>
    Public Sub ADevicesPrintMenuHoldsItsOwnEntryAndTheAddinsEntries()
        ' Registers the test add-in under PWADDIN before the session starts, so the session loads
        ' it.
        Dim basepath As String = New clsQuaneVel().LocalMachineRegistryPath
        Dim id As String = "{A7C1D2E3-0000-4F00-9A00-000000000000}"
        TestHost.WriteKey(basepath & "PWADDIN\" & id, "", "Views", "PATH", TestHost.BinPath("PWAddin.dll"), "OBJECT", "AddinKernel.PWAddin", "State", "1")
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW", New clsAddinDesc(id, basepath, id, 0))
            Dim node As IQuaneVelProjectNode = PWBO.Project.GetProjectNode(app.AddDevice("", 1))
            Dim menu As New ContextMenuStrip
            ' SetDeviceMenu is private, so reflection is used to fill the context menu for the
            ' node.
            GetType(frmMain).GetMethod("SetDeviceMenu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MainForm, New Object() {menu.Items, node, False})
            Dim print As ToolStripMenuItem = Nothing
            For Each item As ToolStripItem In menu.Items
                ' The print entry is found by its Tag, not by its text.
                If "{AFDEA53D-B303-4c49-8FCC-81E8DA882E87}".Equals(item.Tag) Then print = CType(item, ToolStripMenuItem)
            Next

            Assert.True(print.Enabled)
            Dim entries As New List(Of String)
            For Each item As ToolStripItem In print.DropDownItems
                entries.Add(item.Text)
            Next
            ' The device's own entry comes first, then an empty-text separator, then the add-in's
            ' entry.
            Assert.Equal({"Parameter", "", "Ansichten-Info..."}, entries)
            print.DropDownItems(0).PerformClick()
            Assert.Contains(node.Tagname, Printed(PrintWindow()))
        End Using
    End Sub

    <Fact>
    Public Sub ASettingThatIsOffLeavesItsPartOut()
        Dim host As New TestHost
        Dim xsl As New clsXsl
        ' Minimal documents hold just the parts the print settings control: a device type, and one
        ' parameter with a description.
        Dim project As String = "<DocNodes><Title>T</Title><DocNode depth=""1""><Tag>T1</Tag><DeviceType>TYPE_X</DeviceType><Icon/></DocNode></DocNodes>"
        Dim projectStyle As String = xsl.LoadXslFile(QuaneVel.XSLTemplatePath & "QuaneVelSTYLE.XSL", "")
        Dim device As String = "<FDT><Device tag=""T1""><ParameterGroup name=""G""><Parameter name=""P"" value=""V"" description=""DESCR_X""/></ParameterGroup></Device></FDT>"
        Dim deviceStyle As String = xsl.LoadXslFile(QuaneVel.XSLTemplatePath & "DTMSTYLE.XSL", "")
        Try
            ' With the settings on, the type and the description appear, and the parameters are
            ' laid out in a table.
            Assert.Contains("TYPE_X", xsl.TransformPrintDoc(project, projectStyle, False))
            Assert.Contains("<table", xsl.TransformPrintDoc(device, deviceStyle, True))
            Assert.Contains("DESCR_X", xsl.TransformPrintDoc(device, deviceStyle, True))

            PrintSetting("PrintDeviceType", "0")
            PrintSetting("PrintDescription", "0")
            PrintSetting("PrintParsView", "list")
            ' The same clsXsl instance now leaves the parts out, so the settings are read at each
            ' transform rather than once.
            Assert.DoesNotContain("TYPE_X", xsl.TransformPrintDoc(project, projectStyle, False))
            Dim html As String = xsl.TransformPrintDoc(device, deviceStyle, True)
            Assert.DoesNotContain("DESCR_X", html)
            ' Only the text from the first h3 onward is searched, so a table earlier on the page
            ' does not count.
            Assert.DoesNotContain("<table", html.Substring(html.IndexOf("<h3>")))
        Finally
            PrintSetting("PrintDeviceType", "1")
            PrintSetting("PrintDescription", "1")
            PrintSetting("PrintParsView", "table")
        End Try
    End Sub
End Class
