Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' Exam 5 through the program's own path: each task passes on its model answer and fails on the
''' start workbook, and a real exam of model answers grades every task correct.
''' </summary>
Public Class Exam5Tests
    ''' <summary>
    ''' What the learner's Excel does beside the workbook, by task: the macro setting written to the
    ''' registry (5_1_5), the theme saved to the user's themes folder (5_2_5), and the roster
    ''' workbook left empty once its sheet is moved into the main workbook (5_5_6).
    ''' </summary>
    Private Shared ReadOnly Outside As New Dictionary(Of String, Action) From {
        {"5_1_5", Sub() Excel2016Registry(Of Integer).VBAWarnings.SetValueToRegistry(3)},
        {"5_2_5", Sub() WriteFile(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates", "Document Themes", "健康管理用.thmx"))},
        {"5_5_6", Sub() File.WriteAllBytes(Path.Combine(FileUtility.GetDocumentDirectory(New FileInfo("受験者名簿.xlsx")).FullName, "受験者名簿.xlsx"), New Byte() {})}}

    Private Shared Sub WriteFile(fileName As String)
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        File.WriteAllText(fileName, "theme")
    End Sub

    <Theory>
    <InlineData("5_1_1")>
    <InlineData("5_1_2")>
    <InlineData("5_1_3")>
    <InlineData("5_1_4")>
    <InlineData("5_1_5")>
    <InlineData("5_2_1")>
    <InlineData("5_2_2")>
    <InlineData("5_2_3")>
    <InlineData("5_2_4")>
    <InlineData("5_2_5")>
    <InlineData("5_3_1")>
    <InlineData("5_3_2")>
    <InlineData("5_3_3")>
    <InlineData("5_3_4")>
    <InlineData("5_3_5")>
    <InlineData("5_4_1")>
    <InlineData("5_4_2")>
    <InlineData("5_4_3")>
    <InlineData("5_4_4")>
    <InlineData("5_4_5")>
    <InlineData("5_5_1")>
    <InlineData("5_5_2")>
    <InlineData("5_5_3")>
    <InlineData("5_5_4")>
    <InlineData("5_5_5")>
    <InlineData("5_5_6")>
    Public Sub TaskPassesOnTheAnswerAndFailsOnTheStart(taskId As String)
        Dim learner As Action(Of TaskRow) = Nothing
        If Outside.ContainsKey(taskId) Then learner = Sub(task) Outside(taskId).Invoke()
        Assert.True(CourseRun.Practice(taskId, True, learner), "model answer")
        Assert.False(CourseRun.Practice(taskId, False), "start workbook")
    End Sub

    ''' <summary>
    ''' Work in another accepted form passes, and work without a graded part fails, each graded
    ''' without an error.
    ''' </summary>
    <Fact>
    Public Sub OtherFormsAndMissingPartsAreGradedWithoutAnError()
        ' 5_2_2: no column widths set.
        Assert.False(CourseRun.PracticeEdited("5_2_2", Sub(book) CourseRun.Sheet(book, "健康情報記録").Worksheet.GetFirstChild(Of Columns)().Remove()))
        ' 5_2_3: the rule on A7:F16, without a format.
        Assert.False(CourseRun.PracticeEdited("5_2_3",
            Sub(book)
                Dim formatting As ConditionalFormatting = CourseRun.Sheet(book, "健康情報記録").Worksheet.GetFirstChild(Of ConditionalFormatting)()
                formatting.SequenceOfReferences = New ListValue(Of StringValue) With {.InnerText = "A7:F16"}
                formatting.GetFirstChild(Of ConditionalFormattingRule)().FormatId = Nothing
                formatting.Descendants(Of Formula)().Single().Text = "$B7>$B6"
            End Sub))
        ' 5_2_4: the sheet without its chart.
        Assert.False(CourseRun.PracticeEdited("5_2_4", Sub(book) CourseRun.Sheet(book, "推移グラフ").DrawingsPart.WorksheetDrawing.RemoveAllChildren()))
        ' 5_4_3: E2 in an accepted custom format that the workbook numbers 176.
        Assert.True(CourseRun.PracticeEdited("5_4_3",
            Sub(book)
                Dim styles As Stylesheet = book.WorkbookPart.WorkbookStylesPart.Stylesheet
                styles.NumberingFormats = New NumberingFormats(New NumberingFormat With {.NumberFormatId = 176UI, .FormatCode = "0_);[Red]\(0\)"}) With {.Count = 1UI}
                Dim index As UInteger = CUInt(styles.CellFormats.ChildElements.Count)
                styles.CellFormats.Append(New CellFormat With {.NumberFormatId = 176UI, .FontId = 0UI, .FillId = 0UI, .BorderId = 0UI, .FormatId = 0UI, .ApplyNumberFormat = True})
                styles.CellFormats.Count = index + 1UI
                CourseRun.Sheet(book, "試算").Worksheet.Descendants(Of Cell)().Single(Function(c) c.CellReference.Value = "E2").StyleIndex = index
            End Sub))
    End Sub

    <Fact>
    Public Sub RealExamOfModelAnswersGradesEveryTaskCorrect()
        Dim results As Dictionary(Of TaskRow, Boolean) = CourseRun.RealTest(5,
            Sub(project)
                For Each action As KeyValuePair(Of String, Action) In Outside.Where(Function(pair) pair.Key.StartsWith(project.Id & "_"))
                    action.Value.Invoke()
                Next
            End Sub)
        Assert.Equal(26, results.Count)
        Assert.Empty(results.Where(Function(result) Not result.Value).Select(Function(result) result.Key.Id))
    End Sub
End Class
