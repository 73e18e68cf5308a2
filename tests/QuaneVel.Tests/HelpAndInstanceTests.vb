Imports PWID

''' <summary>About, and the receiving half of the single-instance hand-over.</summary>
Public Class HelpAndInstanceTests

    <Fact>
    Public Sub AboutShowsTheVersionFile()
        Dim host As New TestHost
        Using about As New frmAbout
            about.Show()
            ' The company text and the program line both come from the version file shown in the
            ' dialog.
            Assert.Contains("QuaneVel Support", about.rtfCompany.Text)
            Assert.Contains("4.1.0 Basic", about.lblProgram.Text)
            about.Close()
        End Using
    End Sub

    ' The frame keys its sinks by their descriptor id.
    Private Class Ui4Sink
        Inherits PWUtil4.clsPWBase
        Implements IQuaneVelUIKernelEvents4
        ''' <summary>
        ''' Holds the command line that the frame passed to OnSingleInstanceReloaded.
        ''' </summary>
        Public Received As String
        Public Sub OnSingleInstanceReloaded(ByVal commandline As String) Implements IQuaneVelUIKernelEvents4.OnSingleInstanceReloaded
            Received = commandline
        End Sub
    End Class

    <Fact>
    Public Sub AHandedOverCommandLineOpensItsProjectAndIsPassedOn()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pw4")
        Using app As New AppSession("/SANDBOX /DEFAULTVIEW")
            app.AddDevice("", 1)
            PWBOAction.SaveProject(file)
            ' An empty project is opened so that the name and device count checked later can only
            ' come from the handed-over file.
            PWBOAction.NewProject("", QuaneVelEnumSaveMode.ASKUSER)
            Dim sink As New Ui4Sink
            ' The sink is registered as a version-4 sink, and the call returns True.
            Assert.True(CType(PWPO, IQuaneVelUIKernel4).AddEventSink4(sink))

            Using window As New frmInstanceCommunicationWindow
                ' Feeds the command line in the way a second program start hands it over. The
                ' window is disposed when the Using block ends.
                window.DoOnSingleInstanceCallback("/PROJECT=" & file)
            End Using

            Assert.Equal(file, PWBO.Project.Name)
            Assert.Equal(1, PWBO.Project.Collection.Count)
            ' The sink receives exactly the string that was handed over.
            Assert.Equal("/PROJECT=" & file, sink.Received)
        End Using
    End Sub
End Class
