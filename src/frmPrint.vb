#Region " IMPORTS "

Imports PWID
Imports PWUtil4
Imports System.Xml
Imports System.IO
Imports Microsoft.Win32

#End Region

''' <summary>
''' QuaneVel Print
''' </summary>
''' <remarks>
''' QuaneVel projekt print program<br/><br/>
''' <para>Print features and project view (html, XML und xsl browser). By using the transformation methode the xml file is transformed to html format.</para>  
''' </remarks>
Friend Class frmPrint
    Inherits frmPWStdForm
    Implements IPWLanguage

#Region " Member "

    Private m_Xsl As clsXsl
    Private m_PrintData As String
    Private m_HtmlFile As String

    Private m_Show As Boolean
    Private m_fdtstyle As Boolean
    Private m_FuncId As Long

    Private m_Language As clsControlLanguageHelper

#End Region

#Region " Constructors / Destructors "

    ''' <summary>
    ''' Standard Konstruktor
    ''' </summary>
    ''' <param name="id">Window ID</param>
    ''' <param name="src">Project</param>
    ''' <param name="typinfo">Typ Info</param>
    ''' <param name="bCancelled">Create window flag</param>
    ''' <remarks>
    ''' Create window<para/>
    ''' 
    ''' Aufbau Printstream:<para/>
    ''' Snippet: &lt;PRINTSTATUS Typ="0|1" &gt;
    ''' &lt;Typ =Dtm|Gerät|MS /&gt;
    ''' &lt;NAME /&gt;
    ''' &lt;TAGNAME /&gt;
    ''' &lt;VENDOR /&gt;
    ''' &lt;MODEL /&gt;
    ''' &lt;VERSION /&gt;
    ''' &lt;REVISIONMIN&gt;|
    ''' &lt;KENNUNG&gt;|
    ''' &lt;STATUS&gt;|
    ''' &lt;PROGCODE&gt;|
    ''' &lt;SERIENNO&gt;|
    ''' &lt;DESCRIPTION&gt;
    ''' &lt;ATTRIBUT /&gt;|
    ''' &lt;PARAMETER&gt;
    ''' &lt;TESTIN&gt;
    ''' &lt;ATTRIBUT /&gt;
    ''' &lt;TESTOUT&gt; 
    '''    12 Ziffern breiter LongWert in kürzester Breite 
    '''    8 Ziffern breiter ReallWert in kürzester Breite 
    '''    Status
    '''    Text
    ''' &lt;/TESTOUT&gt;
    ''' &lt;/TESTIN&gt;
    ''' &lt;/PARAMETER&gt;
    ''' &lt;ATTRIBUT /&gt;
    ''' &lt;TESTOUT&gt;
    '''    12 Ziffern breiter LongWert in kürzester Breite
    '''    8 Ziffern breiter ReallWert in kürzester Breite
    '''    Status
    '''    Text
    ''' &lt;/TESTOUT/&gt;
    ''' &lt;TESTIN&gt;
    ''' &lt;ATTRIBUT /&gt;
    ''' &lt;TESTOUT&gt; 
    '''    12 Ziffern breiter LongWert in kürzester Breite 
    '''    8 Ziffern breiter ReallWert in kürzester Breite 
    '''    Status
    '''    Text
    ''' &lt;/TESTOUT&gt;
    ''' &lt;/TESTIN&gt;
    ''' &lt;/TESTOUT&gt;
    ''' &lt;/DESCRIPTION&gt;
    ''' &lt;/KENNUNG&gt;
    ''' &lt;/STATUS&gt;
    ''' &lt;/PROGCODE&gt;
    ''' &lt;/REVISIONMIN&gt;
    ''' &lt;/PRINTSTATUS&gt;
    ''' </remarks>
    Public Sub New(ByVal id As String, ByVal src As IQuaneVelDescriptor, ByVal typinfo As String, ByRef bCancelled As Boolean)
        MyBase.New(id, True, True, False)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Uses the system menu font family regardless of the designer font.
        Me.Font = New System.Drawing.Font(System.Windows.Forms.SystemInformation.MenuFont, FontStyle.Regular)

        m_Language = New clsControlLanguageHelper(MainLanguage, Me, Me.ToolTip1)
        ' Paired with MainLanguage.Remove in Dispose.
        MainLanguage.Add(Me)

        Dim PrintWindowId As String
        Dim Uityp As QuaneVelEnumUserinterfaceType
        Dim TypinfoExt As String = ""

        bCancelled = False
        m_PrintData = ""

        ' ExtractPrintWindowId also fills Uityp, TypinfoExt and m_PrintData, which are used below.
        PrintWindowId = ExtractPrintWindowId(typinfo, Uityp, TypinfoExt, m_PrintData)

        Select Case PrintWindowId
            Case CCLASSID_WND_PRINTPROJECT
                m_PrintData = GetProjectPrintStream()
            Case CCLASSID_WND_PRINTDEVICE
                ' store common function data
                Dim isFDTStyle As Boolean
                Dim Xml As clsXml
                Dim root As XmlElement
                Dim Count As Integer
                Try
                    Xml = New clsXml
                    Xml.XmlStream = TypinfoExt
                    root = Xml.DocumentElement
                    ' An FDT root wraps the common function node, whose id is namespaced.
                    ' Otherwise functionId is read without a context node. Val turns a missing or
                    ' non-numeric id into 0.
                    If root.Name = "FDT" Then
                        ' get Common Function node
                        root = Xml.GetFirstChildElement(root)
                        m_FuncId = CLng(Val(Xml.GetInformation("func:functionId", root, "")))
                    Else
                        m_FuncId = CLng(Val(Xml.GetInformation("functionId", Nothing, "")))
                    End If

                    isFDTStyle = True
                Catch ex As Exception
                    ' Any parse failure turns off the function-id match below, so any print window
                    ' for the same source is reused.
                    isFDTStyle = False
                End Try

                ' The window collection is 1-based.
                For Count = 1 To PWPOWindowCol.Count
                    If PWPOWindowCol.Item(Count).Source.id = src.id Then
                        If TypeOf PWPOWindowCol.Item(Count) Is frmPrint Then
                            Dim Window As frmPrint
                            Window = PWPOWindowCol.Item(Count)
                            ' if windows is from same common function or is answer from InvokePrintDialog
                            If Not isFDTStyle OrElse Window.FuncId = m_FuncId Then
                                PWPOWindowCol.Item(Count).Show()
                                bCancelled = True
                                ' bCancelled tells the caller to drop this instance because an
                                ' existing window was shown. The button bar setup below is
                                ' skipped.
                                Return
                            End If
                        End If
                    End If
                Next Count

                ' Only project nodes provide a print stream here. For other sources m_PrintData
                ' keeps whatever ExtractPrintWindowId returned.
                If TypeOf src Is IQuaneVelProjectNode Then
                    m_PrintData = CType(src, IQuaneVelProjectNode).GetPrintStream(Uityp, TypinfoExt)
                End If
        End Select

        ' SetMinMaxValues
        panelButtons.UseMaxLeftOffset = True
        panelButtons.SetMinWidth(Me.lblSep, 0)
        panelButtons.SetMaxWidth(Me.lblSep, 0)


    End Sub


#End Region 'Constructors


#Region " Overrides "

    Friend Overrides ReadOnly Property ControlId() As String
        Get
            ' The id comes from the IQuaneVelDescriptor implementation of this window.
            Return CType(Me, IQuaneVelDescriptor).id
        End Get
    End Property

    Private Sub SetLanguage()
        ' language settings for IFF Controls
        m_Language.Update()

        Dim Project As IQuaneVelProjectNode
        If Not Me.Source Is Nothing Then
            ' The caption is set only when the source is a project node, not the main form or
            ' another descriptor.
            If TypeOf Me.Source Is IQuaneVelProjectNode Then
                Project = Me.Source
                Me.SetCaptionParts(Project.Tagname, m_Language.GetString("PrintPreview", "Druckansicht"))
                Me.Caption = Project.Tagname & " " & m_Language.GetString("PrintPreview", "Druckansicht")
            End If
        End If

    End Sub

    ''' <summary>
    ''' update control
    ''' </summary>
    ''' <remarks>
    ''' application language is changed<br/>
    ''' window is activated by IFF<br/>
    ''' no abort requested<br/>
    ''' </remarks>
    Public Sub Update() Implements IPWLanguage.Update
        ' no update required
        If Me.Disposing Then Exit Sub

        SetLanguage()

    End Sub

    Public ReadOnly Property ID() As String Implements IPWLanguage.ID
        Get
            Return MyBase.id
        End Get
    End Property


#End Region

#Region " Properties "

    Friend ReadOnly Property FuncId() As Long
        Get
            Return m_FuncId
        End Get
    End Property

#End Region

#Region " Event Handlers "

    Private Sub btSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSettings.Click
        Dim Settings As frmPrintSettings
        Try
            TraceIn()

            Settings = New frmPrintSettings
            'user has said OK and error doesn't occur
            If Settings.ShowDialog(m_fdtstyle) AndAlso Me.CreatePrintDoc() Then
                Me.wwwPrint.Navigate(m_HtmlFile)
            End If

            Settings.Dispose()

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub btPageSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btPageSetup.Click
        ExecuteWebBrowserCommand(SHDocVw.OLECMDID.OLECMDID_PAGESETUP, "Page Setup")
    End Sub

    Private Sub btPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btPrintPreview.Click
        ExecuteWebBrowserCommand(SHDocVw.OLECMDID.OLECMDID_PRINTPREVIEW, "Print Preview")
    End Sub

    Private Sub btSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSave.Click
        ExecuteWebBrowserCommand(SHDocVw.OLECMDID.OLECMDID_SAVEAS, "Save As")
    End Sub

    Private Sub btPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btPrint.Click
        ExecuteWebBrowserCommand(SHDocVw.OLECMDID.OLECMDID_PRINT, "Print")
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        Try
            TraceIn()

            ' Navigation is deferred to the browser's VisibleChanged. m_Show makes it happen only
            ' once.
            If CreatePrintDoc() Then
                m_Show = True
            End If

            ' set language
            If m_fdtstyle Then SetLanguage()

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        MyBase.OnLoad(e)

    End Sub

    ''' <summary>
    ''' Runs on every visibility change but navigates only after a successful OnLoad, and only the
    ''' first time.
    ''' </summary>
    Private Sub wwwPrint_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wwwPrint.VisibleChanged
        If m_Show Then
            m_Show = False
            Me.wwwPrint.Navigate(m_HtmlFile)
        End If
    End Sub

#End Region

#Region " Help Functions "

    ''' <summary>
    ''' Returns False (the default) when any step throws. m_HtmlFile then keeps the previous
    ''' document.
    ''' </summary>
    Private Function CreatePrintDoc() As Boolean
        Static m_copyStyle As Boolean
        Dim fileName As String
        Dim html As String
        Dim name As String
        Dim netStatus As Boolean
        Dim PrintWindowId As String
        Dim outFile As System.IO.StreamWriter
        Dim srcPath As String
        Dim styleSheet As String
        Try
            TraceIn()

            html = ""

            PrintWindowId = ExtractPrintWindowId(Me.UiTypInfo, Nothing, "", "")


            m_Xsl = New clsXsl

            ' The project print id selects the QuaneVel stylesheet. Every other id selects the DTM
            ' stylesheet and FDT style, which also decides whether SetLanguage runs in OnLoad.
            If PrintWindowId = CCLASSID_WND_PRINTPROJECT Then
                styleSheet = m_Xsl.LoadXslFile(QuaneVel.XSLTemplatePath & "QuaneVelSTYLE.XSL", "", True)
                m_fdtstyle = False
            Else
                styleSheet = m_Xsl.LoadXslFile(QuaneVel.XSLTemplatePath & "DTMSTYLE.XSL", "", True)
                m_fdtstyle = True
            End If

            ' transfer data anyway
            If m_PrintData <> "" Then
                Try
                    html = m_Xsl.TransformPrintDoc(m_PrintData, styleSheet, m_fdtstyle, netStatus)
                Catch ex As Exception
                    html = ""
                    PWBOLog.Add(PWPO, QuaneVelEnumLogTyp.EnumLogError, "XSL Transformer error: " & ex.Message)
                End Try
            End If

            ' enable settings button
            btSettings.Enabled = Not netStatus

            'creating the print doc object
            name = clsFile.TempFile("", ".html")
            ' Every rebuild creates a new temp file, and each one is recorded in TempFiles.
            TempFiles.Add(name)

            outFile = File.CreateText(name)
            outFile.Write(html)
            outFile.Close()

            ' Static per window: template files are copied next to the temp HTML only on the first
            ' build. Later temp files are expected in the same folder.
            If Not m_copyStyle Then
                m_copyStyle = True

                ' copy stylesheet file
                srcPath = clsFile.GetPath(name)

                'Ensure that last sign is the dir sign
                clsFile.AddDirSep(srcPath)

                ' copy all files with img, etc in destination path of temp htm file
                fileName = Dir(QuaneVel.XSLTemplatePath & "*.*", FileAttribute.Normal)
                ' Dir() with no argument continues the enumeration started above, so no other Dir
                ' call may run inside this loop.
                Do While fileName <> ""
                    ' if file doesn't have extension XSL then copy
                    If UCase(clsFile.GetExtension(fileName)) <> "XSL" Then
                        clsFile.ExtFileCopy(QuaneVel.XSLTemplatePath & fileName, srcPath & fileName)
                        TempFiles.Add(srcPath & fileName)
                    End If
                    fileName = Dir()
                Loop
            End If

            m_HtmlFile = name

            CreatePrintDoc = True

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function

    Private Sub ExecuteWebBrowserCommand(ByVal cmdID As SHDocVw.OLECMDID, ByVal CommandName As String)
        Dim CMDF As SHDocVw.OLECMDF
        Try
            TraceIn()

            ' Query the status of the command to determine whether the status is
            ' supported and enabled. The QueryStatusWB function 
            ' uses numeric identifiers of the commands.
            CMDF = Me.wwwPrint.QueryStatusWB(cmdID)

            ' Check whether the command is supported.
            If (CMDF And SHDocVw.OLECMDF.OLECMDF_SUPPORTED) = 0 Then
                MsgBox("The " & CommandName & " command is not supported.")

            ' Check whether the command is available.
            ElseIf (CMDF And SHDocVw.OLECMDF.OLECMDF_ENABLED) = 0 Then
                MsgBox("The " & CommandName & " command is currently disabled.")

            Else
                HandlePageSetupSettings(True, cmdID)

                ' Now use the ExecWB method to execute the command.
                Me.wwwPrint.ExecWB(cmdID, SHDocVw.OLECMDEXECOPT.OLECMDEXECOPT_DODEFAULT)

                HandlePageSetupSettings(False, cmdID)
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub HandlePageSetupSettings(ByVal bChange As Boolean, ByVal cmdID As SHDocVw.OLECMDID)
        ' Static locals in an instance method keep their values per window across calls. The call
        ' with bChange True must come right before ExecWB and the call with False right after it,
        ' so the restore step can use the key and values the first call saved.
        Static m_PageSetupHeader As String
        Static m_PageSetupFooter As String
        Static m_RegIEPageSetup As RegistryKey
        Static m_Delete As Boolean
        Static m_PageSetupHeaderSystem As String
        Static m_PageSetupFooterSystem As String
        Static m_PageSetupHeaderOld As String
        Static m_PageSetupFooterOld As String

        Try
            TraceIn()

            If bChange Then
                ' Len of Nothing is 0, so on the first call the defaults are built. After the user
                ' changes header or footer in Page Setup, those values are reused for later
                ' commands in this window.
                If Len(m_PageSetupHeaderOld) > 0 Then
                    m_PageSetupHeader = m_PageSetupHeaderOld
                Else
                    m_PageSetupHeader = m_Language.GetString("PrintHeader", "Seite %s von %s")
                    ' The two IE page codes &p and &P are handed to FillString for the
                    ' placeholders, and &b is prefixed. With the default text "Seite %s von %s"
                    ' the header is meant to read "&bSeite &p von &P".
                    m_PageSetupHeader = "&b" & clsStringUtil.FillString(m_PageSetupHeader, "&p|&P")
                End If

                If Len(m_PageSetupFooterOld) > 0 Then
                    m_PageSetupFooter = m_PageSetupFooterOld
                Else
                    ' Footer is the user name, then &b, then the date code &d. For user "meier"
                    ' this gives "meier&b&d".
                    m_PageSetupFooter = PWBO.UserName & "&b&d"
                End If

                ' Use the hive that already holds a header value, checking the current user first.
                ' If neither hive has one, write to the current user and delete the values again
                ' afterwards instead of restoring them.
                If Len(clsRegistry.GetRegValue(Registry.CurrentUser, "Software\Microsoft\Internet Explorer\PageSetup", "", "header", "")) > 0 Then
                    m_RegIEPageSetup = Registry.CurrentUser
                    m_Delete = False

                ElseIf Len(clsRegistry.GetRegValue(Registry.LocalMachine, "Software\Microsoft\Internet Explorer\PageSetup", "", "header", "")) > 0 Then
                    m_RegIEPageSetup = Registry.LocalMachine
                    m_Delete = False

                Else
                    m_RegIEPageSetup = Registry.CurrentUser
                    m_Delete = True
                End If

                If Not m_Delete Then
                    ' store current values
                    m_PageSetupHeaderSystem = clsRegistry.GetRegValue(m_RegIEPageSetup, "Software\Microsoft\Internet Explorer\PageSetup", "", "header", "")
                    m_PageSetupFooterSystem = clsRegistry.GetRegValue(m_RegIEPageSetup, "Software\Microsoft\Internet Explorer\PageSetup", "", "footer", "")
                End If

                ' set values for page setup command (locale user)
                If Not clsRegistry.SetRegValue(m_RegIEPageSetup, "Software\Microsoft\Internet Explorer\PageSetup", "", "header", m_PageSetupHeader) _
                Or Not clsRegistry.SetRegValue(m_RegIEPageSetup, "Software\Microsoft\Internet Explorer\PageSetup", "", "footer", m_PageSetupFooter) _
                Then
                    ' Or, not OrElse, so both writes are attempted. If either write fails, the key
                    ' is cleared so the restore branch does nothing.
                    m_RegIEPageSetup = Nothing
                End If
            Else
                ' reset values on current user
                If Not IsNothing(m_RegIEPageSetup) Then

                    ' Only the Page Setup dialog can change the values, so only then are differing
                    ' registry values kept as the new defaults.
                    If cmdID = SHDocVw.OLECMDID.OLECMDID_PAGESETUP Then

                        'if diiferent from current value
                        If m_PageSetupHeader <> clsRegistry.GetRegValue(m_RegIEPageSetup, "Software\Microsoft\Internet Explorer\PageSetup", "", "header", "") Then
                            m_PageSetupHeaderOld = clsRegistry.GetRegValue(m_RegIEPageSetup, "Software\Microsoft\Internet Explorer\PageSetup", "", "header", "")
                        End If

                        'if diiferent from current value
                        If m_PageSetupFooter <> clsRegistry.GetRegValue(m_RegIEPageSetup, "Software\Microsoft\Internet Explorer\PageSetup", "", "footer", "") Then
                            m_PageSetupFooterOld = clsRegistry.GetRegValue(m_RegIEPageSetup, "Software\Microsoft\Internet Explorer\PageSetup", "", "footer", "")
                        End If
                    End If

                    ' A key that held values before gets its saved system values back. A key that
                    ' had none gets the values removed.
                    If Not m_Delete Then
                        clsRegistry.SetRegValue(m_RegIEPageSetup, "Software\Microsoft\Internet Explorer\PageSetup", "", "header", m_PageSetupHeaderSystem)
                        clsRegistry.SetRegValue(m_RegIEPageSetup, "Software\Microsoft\Internet Explorer\PageSetup", "", "footer", m_PageSetupFooterSystem)
                    Else
                        clsRegistry.DeleteRegValue(m_RegIEPageSetup, "Software\Microsoft\Internet Explorer\PageSetup", "", "header")
                        clsRegistry.DeleteRegValue(m_RegIEPageSetup, "Software\Microsoft\Internet Explorer\PageSetup", "", "footer")
                    End If
                End If
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
#End Region

End Class
