Imports PWID

''' <summary>
''' The program as modMainPW.MainPW builds it (options, PWPO, the kernel stand-in loaded from
''' the registry, profiles, main window), without the message loop. Message boxes are answered
''' with Answer and recorded.
''' </summary>
Public Class AppSession
    Implements IDisposable

    Public ReadOnly Messages As List(Of String)
    Public Answer As QuaneVelEnumMessageReturn = QuaneVelEnumMessageReturn.MessageNo

    ''' <summary>addin, where given, is loaded before the main window, as MainPW loads the
    ''' registered add-ins.</summary>
    Public Sub New(ByVal commandline As String, Optional ByVal addin As clsAddinDesc = Nothing)
        Dim host As New TestHost
        Messages = host.Messages
        RemoveAllShowHandlers()
        AddHandler CType(PWPO, IQuaneVelUIKernel).ShowMessageBoxAllowed,
            Sub(sender As Object, e As IShowMessageBoxAllowedEventArgs)
                Messages.Add(e.Message)
                e.MessageReturn = Answer
                e.Allowed = False
            End Sub
        TestHost.WriteKey(QuaneVel.LocalMachineRegistryPath & "PWBO", "PATH", TestHost.BinPath("PWBO.dll"), "OBJECT", "Kernel.PWBO")
        StartForm = New frmStart(clsGuid.GetGuid(), False)
        StartForm.Show()
        Dim cmdline As New clsCmdLine(commandline, False)
        modOptions.LoadOptions()
        PWPOPrivUiKernel = PWPO
        PWBO = CType(modAssemby.LoadObjectByReg(QuaneVel.LocalMachineRegistryPath, "PWBO", "PWID.IQuaneVelKernel"), IQuaneVelKernel)
        PWBOError = CType(PWBO, IQuaneVelErrorHandler)
        PWBOLog = CType(PWBO, IQuaneVelLog)
        PWBOInt = CType(PWBO, IQuaneVelKernelInt)
        PWBOAction = CType(PWBO, IQuaneVelAction)
        PWBO3 = CType(PWBO, IQuaneVelKernel3)
        PWBOInt.Initialise(PWPO)
        PWUA = PWBO.UserAuthentication
        PWUACtrlInf = CType(PWUA, IQuaneVelControlInformation)
        PWDB = PWBO.Database
        PWPO.Initialize()
        ProfileCol = New clsProfileCollection
        cmdline.Validate()
        SandboxMode = cmdline.GetCmdLineEntry("SANDBOX") IsNot Nothing
        TempFiles = New clsTempFile
        If addin IsNot Nothing Then modAddins.LoadAddin(addin)
        PWPO.Update()
        MainForm = New frmMain(cmdline)
        MainForm.Show()
        ' Takes up the quit message an earlier session's exit left, which would end the next
        ' modal loop at once.
        Application.DoEvents()
    End Sub

    ' TestHost registered a handler that answers OK; this session answers with Answer instead.
    Private Shared Sub RemoveAllShowHandlers()
        Dim field As Reflection.FieldInfo = GetType(clsPWPO).GetField("ShowMessageBoxAllowedEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        field.SetValue(PWPO, Nothing)
    End Sub

    ''' <summary>A device from the catalogue under parent ("" = at the top); returns its id.</summary>
    Public Function AddDevice(ByVal parentid As String, ByVal catalogueIndex As Integer) As String
        Dim known As New List(Of String)
        For i As Integer = 1 To PWBO.Project.Collection.Count
            known.Add(PWBO.Project.Collection.Item(i).id)
        Next
        Assert.True(PWBO.Project.AddProjectNode(parentid, "", PWBO.Catalogue.Item(catalogueIndex).id, clsGuid.GetGuid()))
        For i As Integer = 1 To PWBO.Project.Collection.Count
            If Not known.Contains(PWBO.Project.Collection.Item(i).id) Then Return PWBO.Project.Collection.Item(i).id
        Next
        Return ""
    End Function

    ''' <summary>Closes the main window as File > Exit does.</summary>
    Public Sub Close()
        If MainForm IsNot Nothing AndAlso Not MainForm.IsDisposed Then MainForm.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
        ' Work the closing frame queued runs against this session's kernel, not the next one's.
        Application.DoEvents()
        If PWBOInt IsNot Nothing Then PWBOInt.Terminate()
        MainForm = Nothing
    End Sub

    ''' <summary>Tabbed windows and no saved layout, whatever an earlier session left: on Mono,
    ''' capturing a classic layout (at save, open or exit) needs a call Mono does not offer.</summary>
    Public Shared Sub UseDefaultLayout()
        PWUtil4.clsRegistry.SaveSettingExt(New clsQuaneVel().LocalMachineRegistryPath, "Settings", "ClassicView", "NO")
        For Each file As String In Directory.GetFiles(Path.GetDirectoryName(Windows.Forms.Application.UserAppDataPath), "*Config.xml")
            IO.File.Delete(file)
        Next
    End Sub

    Public Shared Function UserSetting(ByVal section As String, ByVal key As String) As String
        Return PWUtil4.clsRegistry.GetSettingExt(QuaneVel.LocalMachineRegistryPath, section, key, "")
    End Function
End Class
