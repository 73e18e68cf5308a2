Imports PWID

''' <summary>Project files through the running frame and the kernel stand-in: save, new, open,
''' recent files, templates, and what the frame keeps at exit.</summary>
Public Class ProjectFileTests

    ''' <summary>
    ''' Each call makes a new directory, so no file name is taken and the tests share no files.
    ''' </summary>
    Private Shared Function TempProject(ByVal name As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, name)
    End Function

    <Fact>
    Public Sub AProjectIsSavedClosedAndOpenedAgainWithItsDevicesAndProfileData()
        Dim file As String = TempProject("plant.pw4")
        Using app As New AppSession("")
            Dim hart As String = app.AddDevice("", 1)
            app.AddDevice(hart, 2)
            Assert.True(PWBOAction.SaveProject(file))
            Assert.Equal(file, PWBO.Project.Name)
            ' The saved file must contain the PWProjectData section.
            Assert.Contains("PWProjectData", IO.File.ReadAllText(file))

            ' NewProject empties the project; reopening the file brings back both nodes, with the
            ' child under its parent.
            Assert.True(PWBOAction.NewProject("", QuaneVelEnumSaveMode.ASKUSER))
            Assert.Equal(0, PWBO.Project.Collection.Count)

            Assert.True(PWBOAction.OpenProject(file, QuaneVelEnumSaveMode.ASKUSER))
            Assert.Equal(2, PWBO.Project.Collection.Count)
            Assert.Equal(1, PWBO.Project.GetProjectNode(hart).Childs.Count)
            Assert.Empty(app.Messages)
            ' Closing the session as a user would makes the frame write the recent-file list at
            ' exit, which is read below.
            app.Close()
        End Using
        Assert.Equal(file, AppSession.UserSetting("PREVIOUSFILES", "FILE1"))
    End Sub

    <Fact>
    Public Sub RecentFilesPutTheLatestFirstOnceAndLeaveTemplatesAndMissingFilesOut()
        Dim a As String = TempProject("a.pw4")
        Dim b As String = TempProject("b.pw4")
        Using app As New AppSession("")
            app.AddDevice("", 1)
            PWBOAction.SaveProject(a)
            PWBOAction.SaveProject(b)
            ' The .tpw file is a template: it is saved, but it must not show up in the list.
            PWBOAction.SaveProject(TempProject("t.tpw"))
            ' Reopening a puts it first, ahead of b.
            Assert.True(PWBOAction.OpenProject(a, QuaneVelEnumSaveMode.ASKUSER))
            ' The missing file fails to open, gives one message and is not listed.
            Assert.False(PWBOAction.OpenProject(TempProject("missing.pw4"), QuaneVelEnumSaveMode.ASKUSER))
            Assert.Single(app.Messages)
            app.Close()
        End Using
        Assert.Equal(a, AppSession.UserSetting("PREVIOUSFILES", "FILE1"))
        Assert.Equal(b, AppSession.UserSetting("PREVIOUSFILES", "FILE2"))
        ' Entries 3 to 5 must neither repeat a nor be the template.
        For i As Integer = 3 To 5
            Dim entry As String = AppSession.UserSetting("PREVIOUSFILES", "FILE" & i)
            Assert.NotEqual(a, entry)
            Assert.False(entry.EndsWith(".tpw"))
        Next
    End Sub
End Class
