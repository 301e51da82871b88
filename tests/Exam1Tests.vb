Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' Exam 1 through the program's own path: each task passes on its model answer and fails on the
''' start workbook.
''' </summary>
Public Class Exam1Tests
    ''' <summary>
    ''' What the learner does beside the workbook for 1_1_4: saves the chart template in the user's
    ''' chart templates folder, as Excel's "save as template" does.
    ''' </summary>
    Private Shared Sub SaveChartTemplate()
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates", "Charts")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "部屋別集計.crtx"), "chart template")
    End Sub

    <Theory>
    <InlineData("1_1_1")>
    <InlineData("1_1_2")>
    <InlineData("1_1_3")>
    <InlineData("1_1_4")>
    <InlineData("1_1_5")>
    <InlineData("1_2_1")>
    <InlineData("1_2_2")>
    <InlineData("1_2_3")>
    <InlineData("1_2_4")>
    <InlineData("1_2_5")>
    <InlineData("1_3_1")>
    <InlineData("1_3_2")>
    <InlineData("1_3_3")>
    <InlineData("1_3_4")>
    <InlineData("1_3_5")>
    <InlineData("1_4_1")>
    <InlineData("1_4_2")>
    <InlineData("1_4_3")>
    <InlineData("1_4_4")>
    <InlineData("1_4_5")>
    <InlineData("1_5_1")>
    <InlineData("1_5_2")>
    <InlineData("1_5_3")>
    <InlineData("1_5_4")>
    <InlineData("1_5_5")>
    <InlineData("1_5_6")>
    Public Sub TaskPassesOnTheAnswerAndFailsOnTheStart(taskId As String)
        Dim learner As Action(Of TaskRow) = If(taskId = "1_1_4", Sub(task) SaveChartTemplate(), Nothing)
        Assert.True(CourseRun.Practice(taskId, True, learner), "model answer")
        Assert.False(CourseRun.Practice(taskId, False, learner), "start workbook")
    End Sub

    <Fact>
    Public Sub RealExamOfModelAnswersGradesEveryTaskCorrect()
        Dim results As Dictionary(Of TaskRow, Boolean) = CourseRun.RealTest(1, Sub(project) If project.Id = "1_1" Then SaveChartTemplate())
        Assert.Equal(26, results.Count)
        Assert.Empty(results.Where(Function(r) Not r.Value).Select(Function(r) r.Key.Id))
    End Sub
End Class
