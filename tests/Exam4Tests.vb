Imports Zalrovan.Mos.Mos2016.Core
Imports C = DocumentFormat.OpenXml.Drawing.Charts

''' <summary>
''' Exam 4 through the program's own path: each task passes on its model answer and fails on the
''' start workbook, and the real exam grades every task correct on the model answers.
''' </summary>
Public Class Exam4Tests
    ''' <summary>
    ''' What the learner's Excel keeps outside the workbook for the tasks that read it: done, the
    ''' state the task asks for; else the state the exam starts from (as SettingsWorker4 sets it).
    ''' </summary>
    Private Shared Sub SetExcelState(taskId As String, done As Boolean)
        Select Case taskId
            Case "4_2_4"
                Excel2016Registry(Of Integer).NumberAsText.SetValueToRegistry(If(done, 0, 1))
            Case "4_2_5"
                Excel2016Registry(Of Integer).DeveloperTools.SetValueToRegistry(If(done, 0, 1))
            Case "4_3_3"
                If done Then
                    CreateObject("Excel.Application").AddCustomList(Verifier4_3_3.ExpectedList.ToArray())
                Else
                    Excel2016Registry(Of Byte()).SmartList.DeleteValue()
                End If
            Case "4_3_5"
                Excel2016Registry(Of Integer).VBAWarnings.SetValueToRegistry(If(done, 2, 4))
            Case "4_4_2"
                Excel2016Registry(Of Integer).GenerateGetPivotData.SetValueToRegistry(If(done, 1, 0))
        End Select
    End Sub

    <Theory>
    <InlineData("4_1_1")>
    <InlineData("4_1_2")>
    <InlineData("4_1_3")>
    <InlineData("4_1_4")>
    <InlineData("4_1_5")>
    <InlineData("4_2_1")>
    <InlineData("4_2_2")>
    <InlineData("4_2_3")>
    <InlineData("4_2_4")>
    <InlineData("4_2_5")>
    <InlineData("4_3_1")>
    <InlineData("4_3_2")>
    <InlineData("4_3_3")>
    <InlineData("4_3_4")>
    <InlineData("4_3_5")>
    <InlineData("4_4_1")>
    <InlineData("4_4_2")>
    <InlineData("4_4_3")>
    <InlineData("4_4_4")>
    <InlineData("4_4_5")>
    <InlineData("4_5_1")>
    <InlineData("4_5_2")>
    <InlineData("4_5_3")>
    <InlineData("4_5_4")>
    <InlineData("4_5_5")>
    <InlineData("4_5_6")>
    Public Sub TaskPassesOnTheAnswerAndFailsOnTheStart(taskId As String)
        Assert.True(CourseRun.Practice(taskId, True, Sub(task) SetExcelState(task.Id, True)), "model answer")
        Assert.False(CourseRun.Practice(taskId, False, Sub(task) SetExcelState(task.Id, False)), "start workbook")
    End Sub

    ''' <summary>
    ''' Charts without a graded part fail without an error.
    ''' </summary>
    <Fact>
    Public Sub MissingChartPartsFailWithoutAnError()
        ' 4_1_5: a column chart without the line part; a line series without its marker.
        Assert.False(CourseRun.PracticeEdited("4_1_5", Sub(book) CourseRun.Chart(book, "月別集計").PlotArea.GetFirstChild(Of C.LineChart)().Remove()))
        Assert.False(CourseRun.PracticeEdited("4_1_5", Sub(book) CourseRun.Chart(book, "月別集計").Descendants(Of C.LineChartSeries)().Single().Marker.Remove()))
        ' 4_4_4 and 4_4_5: the chart without its bar part; 4_4_5: the bar chart without data labels.
        Assert.False(CourseRun.PracticeEdited("4_4_4", Sub(book) CourseRun.Chart(book, "利用状況分析").PlotArea.GetFirstChild(Of C.BarChart)().Remove()))
        Assert.False(CourseRun.PracticeEdited("4_4_5", Sub(book) CourseRun.Chart(book, "利用状況分析").PlotArea.GetFirstChild(Of C.BarChart)().Remove()))
        Assert.False(CourseRun.PracticeEdited("4_4_5", Sub(book) CourseRun.Chart(book, "利用状況分析").Descendants(Of C.BarChart)().Single().GetFirstChild(Of C.DataLabels)().Remove()))
    End Sub

    <Fact>
    Public Sub RealExamGradesEveryTaskOfTheModelAnswersCorrect()
        Dim results As Dictionary(Of TaskRow, Boolean) = CourseRun.RealTest(4,
            Sub(project) project.Tasks.ForEach(Sub(task) SetExcelState(task.Id, True)))
        Assert.Equal(26, results.Count)
        Assert.Empty(results.Where(Function(result) Not result.Value).Select(Function(result) result.Key.Id))
    End Sub
End Class
