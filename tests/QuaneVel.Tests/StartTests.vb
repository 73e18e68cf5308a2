Imports System.Reflection
Imports System.Reflection.Emit
Imports PWID

''' <summary>
''' The start: the kernel is loaded by reflection from the assembly the registry names
''' (modAssemby, as modMainPW.MainPW does it) and must come with the frame's own PWID.
''' </summary>
Public Class StartTests

    Private ReadOnly m_Messages As List(Of String) = New TestHost().Messages
    Private Shared ReadOnly KernelPath As String = TestHost.BinPath("PWBO.dll")

    Private Shared Sub RegisterKernel(ByVal path As String, ByVal obj As String)
        TestHost.WriteKey(QuaneVel.LocalMachineRegistryPath & "PWBO", "PATH", path, "OBJECT", obj)
    End Sub

    <Fact>
    Public Sub TheKernelNamedInTheRegistryIsLoadedAndInitialised()
        RegisterKernel(KernelPath, "Kernel.PWBO")

        Dim kernel As Object = modAssemby.LoadObjectByReg(QuaneVel.LocalMachineRegistryPath, "PWBO", "PWID.IQuaneVelKernel")

        Assert.IsAssignableFrom(Of IQuaneVelKernel)(kernel)
        Assert.True(CType(kernel, IQuaneVelKernelInt).Initialise(PWPO))
        Assert.True(CType(kernel, IQuaneVelKernel).Catalogue.Count > 0)
        Assert.Empty(m_Messages)
    End Sub

    <Fact>
    Public Sub AnObjectThatIsNoKernelOrAMissingFileGivesNoKernel()
        ' The named class exists but does not implement IQuaneVelKernel: refused without a word.
        RegisterKernel(KernelPath, "Database.PWBO")
        Assert.Null(modAssemby.LoadObjectByReg(QuaneVel.LocalMachineRegistryPath, "PWBO", "PWID.IQuaneVelKernel"))
        Assert.Empty(m_Messages)

        ' A file that is not there is reported.
        RegisterKernel(Path.Combine(Path.GetTempPath(), "missing-kernel.dll"), "Kernel.PWBO")
        Assert.Null(modAssemby.LoadObjectByReg(QuaneVel.LocalMachineRegistryPath, "PWBO", "PWID.IQuaneVelKernel"))
        Assert.Single(m_Messages)
    End Sub

    <Fact>
    Public Sub AKernelBuiltAgainstAnotherPWIDIsRefused()
        ' An assembly of its own that declares PWID.IQuaneVelKernel and implements it.
        Dim asm As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("OtherPWID"), AssemblyBuilderAccess.Run)
        Dim mb As ModuleBuilder = asm.DefineDynamicModule("OtherPWID")
        Dim iface As Type = mb.DefineType("PWID.IQuaneVelKernel", TypeAttributes.Public Or TypeAttributes.Interface Or TypeAttributes.Abstract).CreateType()
        Dim tb As TypeBuilder = mb.DefineType("Fake.Kernel", TypeAttributes.Public Or TypeAttributes.Class)
        tb.AddInterfaceImplementation(iface)
        tb.DefineDefaultConstructor(MethodAttributes.Public)
        Dim foreign As Object = Activator.CreateInstance(tb.CreateType())

        Dim loaded As Object = modAssemby.LoadObject("", "Kernel", "Fake", "PWID.IQuaneVelKernel", "PWBO", foreign)

        Assert.Null(loaded)
        Assert.Single(m_Messages)
        Assert.Contains("PWID", m_Messages(0))
    End Sub

    <Fact>
    Public Sub TheStartScreenShowsUntilTheMainWindowIsUp()
        Dim screen As New frmStart(clsGuid.GetGuid(), False)
        screen.Show()
        Assert.True(screen.Visible)
        screen.Dispose()

        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            Assert.Null(StartForm)
        End Using
    End Sub
End Class
