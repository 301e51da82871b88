Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core
Imports C = DocumentFormat.OpenXml.Drawing.Charts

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

    ''' <summary>
    ''' Work in another accepted form passes, and work without a graded part fails, each graded
    ''' without an error.
    ''' </summary>
    <Fact>
    Public Sub OtherFormsAndMissingPartsAreGradedWithoutAnError()
        ' 1_1_3: the rule written with HOUR and a relative column F.
        Assert.True(CourseRun.PracticeEdited("1_1_3", Sub(book) CourseRun.Sheet(book, "予約").Worksheet.Descendants(Of ConditionalFormattingRule)().Single().GetFirstChild(Of Formula)().Text = "HOUR(F4)>=20"))
        ' 1_3_5: the store sheet without its table.
        Assert.False(CourseRun.PracticeEdited("1_3_5", Sub(book) CourseRun.Sheet(book, "都内店舗").Worksheet.GetFirstChild(Of TableParts)().Remove()))
        ' 1_4_2: the table on another range; the payment column formatted cell by cell.
        Assert.False(CourseRun.PracticeEdited("1_4_2", Sub(book) CourseRun.Sheet(book, "9月公演チケット予約").TableDefinitionParts.Single().Table.Reference = "A3:K29"))
        Assert.True(CourseRun.PracticeEdited("1_4_2", Sub(book) CourseRun.Sheet(book, "9月公演チケット予約").TableDefinitionParts.Single().Table.Descendants(Of TableColumn)().ElementAt(9).DataFormatId = Nothing))
        ' 1_4_4: the chart without its title; the trendline without its forward period.
        Assert.False(CourseRun.PracticeEdited("1_4_4", Sub(book) CourseRun.Chart(book, "年度別集計").Title.Remove()))
        Assert.False(CourseRun.PracticeEdited("1_4_4", Sub(book) CourseRun.Chart(book, "年度別集計").Descendants(Of C.Trendline)().Single().Forward.Remove()))
    End Sub

    <Fact>
    Public Sub RealExamOfModelAnswersGradesEveryTaskCorrect()
        Dim results As Dictionary(Of TaskRow, Boolean) = CourseRun.RealTest(1, Sub(project) If project.Id = "1_1" Then SaveChartTemplate())
        Assert.Equal(26, results.Count)
        Assert.Empty(results.Where(Function(r) Not r.Value).Select(Function(r) r.Key.Id))
    End Sub
End Class
