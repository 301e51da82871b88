Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' A run puts Excel's options and the template files into the exam's state and gives the user's
''' own back afterwards.
''' </summary>
Public Class SettingsWorkerTests
    ''' <summary>
    ''' Each field wraps one Excel option in the registry. The tests set the user's value before a
    ''' run, read the exam's value during the run, and read the user's value again after it.
    ''' </summary>
    Private Shared ReadOnly VBAWarnings As Excel2016Registry(Of Integer) = Excel2016Registry(Of Integer).VBAWarnings
    Private Shared ReadOnly AccessVBOM As Excel2016Registry(Of Integer) = Excel2016Registry(Of Integer).AccessVBOM
    Private Shared ReadOnly DeveloperTools As Excel2016Registry(Of Integer) = Excel2016Registry(Of Integer).DeveloperTools

    <Fact>
    Public Sub RealExamSetsTheExamsOptionsAndGivesTheUsersBack()
        ' These user values differ from the exam's 1, 1, 0. AccessVBOM has no value at all, so the
        ' check after the run also covers an entry that must be absent again.
        VBAWarnings.SetValueToRegistry(2)
        AccessVBOM.DeleteValue()
        DeveloperTools.SetValueToRegistry(1)
        Dim duringRun As New List(Of Integer)
        ' Only project 1_1's learner callback appends, so the list ends with exactly three values,
        ' read while the run holds the exam's options.
        CourseRun.RealTest(1, Sub(project) If project.Id = "1_1" Then duringRun.AddRange({VBAWarnings.GetRegistoryInfo().Value, AccessVBOM.GetRegistoryInfo().Value, DeveloperTools.GetRegistoryInfo().Value}))
        Assert.Equal({1, 1, 0}, duringRun)
        ' After the run, VBAWarnings is back to 2, AccessVBOM has no value again rather than the
        ' exam's 1, and DeveloperTools is back to 1.
        Assert.Equal(2, VBAWarnings.GetRegistoryInfo().Value)
        Assert.False(AccessVBOM.GetRegistoryInfo().HasKey)
        Assert.Equal(1, DeveloperTools.GetRegistoryInfo().Value)
    End Sub

    <Fact>
    Public Sub NumberAsTextIsClearedForPracticeOf4_2_5Only()
        Dim numberAsText As Excel2016Registry(Of Integer) = Excel2016Registry(Of Integer).NumberAsText
        ' Neither run uses 5, so reading 5 after each run shows that the run put the user's value
        ' back.
        numberAsText.SetValueToRegistry(5)
        ' -1 stays only if the callback never runs, and then the assertion against 0 fails.
        Dim duringPractice As Integer = -1
        CourseRun.Practice("4_2_5", False, Sub(task) duringPractice = numberAsText.GetRegistoryInfo().Value)
        Assert.Equal(0, duringPractice)
        Assert.Equal(5, numberAsText.GetRegistoryInfo().Value)
        Dim duringRealExam As Integer = -1
        ' In real exam 4, project 4_2 sees 1, the start value that exam 4 gives NumberAsText. The
        ' clearing to 0 is for practice of 4_2_5 only.
        CourseRun.RealTest(4, Sub(project) If project.Id = "4_2" Then duringRealExam = numberAsText.GetRegistoryInfo().Value)
        Assert.Equal(1, duringRealExam)
        Assert.Equal(5, numberAsText.GetRegistoryInfo().Value)
    End Sub

    <Fact>
    Public Sub PracticeLeavesTheUsersChartTemplateAsItWas()
        Dim template As New FileInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates", "Charts", "部屋別集計.crtx"))
        template.Directory.Create()
        ' The user already has a file at the path that 1_1_4's learner writes, so practice must
        ' bring back its text after the learner overwrites it.
        File.WriteAllText(template.FullName, "the user's own")
        Assert.True(CourseRun.Practice("1_1_4", True, Sub(task) File.WriteAllText(template.FullName, "made in the exam")))
        Assert.Equal("the user's own", File.ReadAllText(template.FullName))
        template.Delete()
        ' With no user file before the run, the file the learner made is removed afterwards, so a
        ' run restores a missing file as well as content.
        Assert.True(CourseRun.Practice("1_1_4", True, Sub(task) File.WriteAllText(template.FullName, "made in the exam")))
        Assert.False(File.Exists(template.FullName))
    End Sub
End Class
