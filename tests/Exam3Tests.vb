Imports Zalrovan.Mos.Mos2016.Core
Imports C = DocumentFormat.OpenXml.Drawing.Charts

''' <summary>
''' Exam 3 through the program's runs: each task passes on its project's model answer and fails on
''' the start workbook; a real exam of model answers grades every task correct.
''' </summary>
Public Class Exam3Tests
    ''' <summary>
    ''' The template files that tasks read, under the user's roaming Templates folder: the learner
    ''' saves them from Excel. The verifiers read only that the file exists.
    ''' </summary>
    Private Shared ReadOnly Templates As New Dictionary(Of String, String) From {
        {"3_4_5", "Charts\規格グラフ.crtx"},
        {"3_5_1", "Document Themes\チケット予約.thmx"}}

    Private Shared Sub SaveTemplate(taskId As String)
        Dim template As String = Nothing
        If Not Templates.TryGetValue(taskId, template) Then Return
        Dim target As New FileInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft\Templates", template))
        target.Directory.Create()
        File.WriteAllBytes(target.FullName, {})
    End Sub

    <Theory>
    <InlineData("3_2_5")>
    <InlineData("3_3_1")>
    <InlineData("3_3_2")>
    <InlineData("3_3_3")>
    <InlineData("3_3_4")>
    <InlineData("3_3_5")>
    <InlineData("3_4_1")>
    <InlineData("3_4_2")>
    <InlineData("3_4_3")>
    <InlineData("3_4_4")>
    <InlineData("3_4_5")>
    <InlineData("3_5_1")>
    <InlineData("3_5_2")>
    <InlineData("3_5_3")>
    <InlineData("3_5_4")>
    <InlineData("3_5_5")>
    <InlineData("3_5_6")>
    Public Sub ModelAnswerPassesAndStartFails(taskId As String)
        Dim learner As Action(Of TaskRow) = Sub(task) SaveTemplate(task.Id)
        Assert.True(CourseRun.Practice(taskId, True, learner), "model answer")
        Assert.False(CourseRun.Practice(taskId, False, learner), "start workbook")
    End Sub

    ''' <summary>
    ''' 3_2_5's work without its chart, or with a bar chart without data labels, fails without an
    ''' error.
    ''' </summary>
    <Fact>
    Public Sub MissingChartPartsFailWithoutAnError()
        Assert.False(CourseRun.PracticeEdited("3_2_5", Sub(book) CourseRun.Sheet(book, "担当者別契約件数").DrawingsPart.WorksheetDrawing.RemoveAllChildren()))
        Assert.False(CourseRun.PracticeEdited("3_2_5", Sub(book) CourseRun.Chart(book, "担当者別契約件数").Descendants(Of C.BarChart)().Single().GetFirstChild(Of C.DataLabels)().Remove()))
    End Sub

    <Fact>
    Public Sub RealTestGradesEveryModelAnswerCorrect()
        Dim results As Dictionary(Of TaskRow, Boolean) = CourseRun.RealTest(3, Sub(project) project.Tasks.ForEach(Sub(task) SaveTemplate(task.Id)))
        Assert.Equal(17, results.Count)
        Assert.Empty(results.Where(Function(result) Not result.Value).Select(Function(result) result.Key.Id))
    End Sub
End Class
