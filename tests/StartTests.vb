Imports System.Reflection
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' The start's checks, through the library as Main.vb calls it.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub ExcelStandInIsInstalledAndQuits()
        ' IsInstalledApplication must be True on the test machine. The test then passes only if
        ' OfficeManagerFactory.Quit returns without an exception.
        Assert.True(Excel16Manager.Instance.IsInstalledApplication)
        OfficeManagerFactory.Quit()
    End Sub

    <Fact>
    Public Sub MenuListsEveryExamWithItsProjectsAndTasks()
        ' Projects load from the assembly that holds the verifiers, the same assembly whose
        ' settings-worker types are compared below.
        Dim projects As List(Of ProjectRow) = ProjectRow.Load(GetType(Verifier1_1_1).Assembly)
        ' Assert.Equal compares in order, so the projects must be listed exam by exam, from 1 to
        ' 5.
        Assert.Equal({1, 2, 3, 4, 5}, projects.Select(Function(p) p.Exam).Distinct())
        Assert.Equal({"3_2", "3_3", "3_4", "3_5"}, projects.Where(Function(p) p.Exam = 3).Select(Function(p) p.Id))
        ' Exams 2, 4 and 5 have 26 tasks each and exam 3 has 17 in their tests (95 in all), which
        ' leaves 26 of the 121 for exam 1.
        Assert.Equal(121, projects.Sum(Function(p) p.Tasks.Count))
        Dim project As ProjectRow = projects.Single(Function(p) p.Id = "1_1")
        Assert.Equal({"1_1_1", "1_1_2", "1_1_3", "1_1_4", "1_1_5"}, project.Tasks.Select(Function(t) t.Id))
        ' Project 1_1 has an exam-wide settings worker, and its fourth task (index 3, 1_1_4) also
        ' has its own.
        Assert.Equal(GetType(SettingsWorker1), project.ExamSettingsWorkerType)
        Assert.Equal(GetType(SettingsWorker1_1_4), project.Tasks(3).SettingsWorkerType)
    End Sub

    <Fact>
    Public Sub SettingsRaiseValueChangedOnlyWhenTheyChange()
        Dim changes As New List(Of String)
        Dim handler As New SettingUtility.ValueChangedEventHandler(Sub(key, value) changes.Add(key & "=" & value))
        AddHandler SettingUtility.Instance.ValueChanged, handler
        Try
            SettingUtility.Instance.UserName = "受験者"
            ' The repeated assignment raises no event, and toggling the button raises the second
            ' one, which makes the count of 2.
            SettingUtility.Instance.UserName = "受験者"
            SettingUtility.Instance.SettingsButton_Visible = Not SettingUtility.Instance.SettingsButton_Visible
        Finally
            RemoveHandler SettingUtility.Instance.ValueChanged, handler
            ' Clearing the name after the handler is removed keeps this change out of the count.
            SettingUtility.Instance.UserName = String.Empty
        End Try
        Assert.Equal(2, changes.Count)
        Assert.Equal("UserName=受験者", changes(0))
    End Sub

    <Fact>
    Public Sub MoveResultDataMovesOnlyTheResultFiles()
        Dim source As DirectoryInfo = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "results_old"))
        Dim destination As New DirectoryInfo(Path.Combine(Path.GetTempPath(), "results_new"))
        ' The destination is deleted first so that an earlier run's files cannot satisfy the
        ' assertions. The source may already exist and is reused.
        If destination.Exists Then destination.Delete(True)
        File.WriteAllText(Path.Combine(source.FullName, "1_WORK.dat"), "result")
        ' memo.txt is not named like the result file, so it must stay in the source while
        ' 1_WORK.dat moves.
        File.WriteAllText(Path.Combine(source.FullName, "memo.txt"), "memo")
        FileUtility.MoveResultData(source, destination)
        Assert.Equal("result", File.ReadAllText(Path.Combine(destination.FullName, "1_WORK.dat")))
        Assert.False(File.Exists(Path.Combine(source.FullName, "1_WORK.dat")))
        Assert.True(File.Exists(Path.Combine(source.FullName, "memo.txt")))
    End Sub

    <Fact>
    Public Sub WriteExceptionAppendsToTheLog()
        LogUtility.WriteException(New InvalidOperationException("test failure"), TraceEventType.Critical, "Main Exception")
        ' The whole log is read, and both the category string and the exception's message must
        ' appear in it.
        Dim log As String = File.ReadAllText(LogUtility.LogFile.FullName)
        Assert.Contains("Main Exception", log)
        Assert.Contains("test failure", log)
    End Sub
End Class
