Imports PWID

''' <summary>What the command line changes at start and at exit.</summary>
Public Class CommandLineStartTests

    Public Sub New()
        ' xUnit creates a new instance for each test, so the default layout is reset before every
        ' test in this class.
        AppSession.UseDefaultLayout()
    End Sub

    Private Shared Function SavedProject(ByVal name As String, ByVal devices As Integer) As String
        ' The "N" format gives the GUID without hyphens. The given name goes last so that it sets
        ' the extension, for example "…-p.pw4".
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & "-" & name)
        ' Each device is added at the top level from catalogue entry 1. Saving happens inside the
        ' session, before it is disposed.
        Using app As New AppSession("/SANDBOX")
            For i As Integer = 1 To devices
                app.AddDevice("", 1)
            Next
            PWBOAction.SaveProject(file)
        End Using
        Return file
    End Function

    <Fact>
    Public Sub ATemplateOpensAsAnUnnamedProjectButAProjectBesideItWins()
        Dim project As String = SavedProject("p.pw4", 1)
        ' The template holds 2 devices and the project 1, so the device count shows which file was
        ' loaded.
        Dim template As String = SavedProject("t.tpw", 2)

        Using app As New AppSession("/TEMPLATE=" & template & " /SANDBOX")
            Assert.Equal(2, PWBO.Project.Collection.Count)
            ' An empty name means the template opened as an unnamed project.
            Assert.Equal("", PWBO.Project.Name)
        End Using

        ' Validate drops TEMPLATE when PROJECT is given, and says so in the error list.
        Using app As New AppSession("/PROJECT=" & project & " /TEMPLATE=" & template & " /SANDBOX")
            Assert.Equal(project, PWBO.Project.Name)
            ' The one error is the report that TEMPLATE was dropped.
            Assert.Equal(1, PWBOError.ErrorCount)
        End Using
    End Sub

    <Fact>
    Public Sub SandboxSavesNothingAtExitAndRejectedSwitchesAreReported()
        Dim project As String = SavedProject("s.pw4", 1)
        ' Joining the three settings with "|" lets one comparison cover the window placement, the
        ' first recent file and the last project.
        Dim before As String = AppSession.UserSetting("Windows", "frmMain") & "|" & AppSession.UserSetting("PREVIOUSFILES", "FILE1") & "|" & AppSession.UserSetting("Settings", "LastProject")

        Using app As New AppSession("/SANDBOX /PROJECT=" & project & " /EXCLUSIVEADDIN")
            Assert.Equal(project, PWBO.Project.Name)
            ' The one error is the rejected EXCLUSIVEADDIN, which was given without ADDIN.
            Assert.Equal(1, PWBOError.ErrorCount)
            ' Moving the frame by 7 pixels means a saving exit would change the stored window
            ' setting.
            MainForm.Location = New Drawing.Point(MainForm.Left + 7, MainForm.Top)
            ' The exit path runs explicitly here, before the session is disposed.
            app.Close()
        End Using

        ' Unchanged values show that the sandbox exit wrote neither the window placement nor the
        ' recent-file and last-project entries.
        Assert.Equal(before, AppSession.UserSetting("Windows", "frmMain") & "|" & AppSession.UserSetting("PREVIOUSFILES", "FILE1") & "|" & AppSession.UserSetting("Settings", "LastProject"))
    End Sub
End Class
