Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' Exam 2 through the program's own run: each task passes on its project's model answer and fails
''' on the start workbook. No task of exam 2 reads state beyond the saved workbook.
''' </summary>
Public Class Exam2Tests
    Public Shared ReadOnly Property Tasks As TheoryData(Of String)
        Get
            Return New TheoryData(Of String) From {
                "2_1_1", "2_1_2", "2_1_3", "2_1_4", "2_1_5",
                "2_2_1", "2_2_2", "2_2_3", "2_2_4", "2_2_5",
                "2_3_1", "2_3_2", "2_3_3", "2_3_4", "2_3_5", "2_3_6",
                "2_4_1", "2_4_2", "2_4_3", "2_4_4", "2_4_5",
                "2_5_1", "2_5_2", "2_5_3", "2_5_4", "2_5_5"}
        End Get
    End Property

    <Theory>
    <MemberData(NameOf(Tasks))>
    Public Sub ModelAnswerPassesAndStartFails(taskId As String)
        Assert.True(CourseRun.Practice(taskId, True), "model answer")
        Assert.False(CourseRun.Practice(taskId, False), "start workbook")
    End Sub

    ''' <summary>
    ''' 2_4_2's formulas with the E criterion first and both columns absolute pass.
    ''' </summary>
    <Fact>
    Public Sub FormulaInAnotherAcceptedFormPasses()
        Assert.True(CourseRun.PracticeEdited("2_4_2",
            Sub(book)
                For Each cell As Cell In CourseRun.Sheet(book, "問い合わせ記録").Worksheet.Descendants(Of Cell)().Where(Function(c) c.CellReference.Value Like "F#*" AndAlso c.CellFormula IsNot Nothing)
                    cell.CellFormula.Text = String.Format("IF(AND($E{0}=""○"",$C{0}=""故障""),""修理"","""")", cell.CellReference.Value.Substring(1))
                Next
            End Sub))
    End Sub

    <Fact>
    Public Sub RealTestOfModelAnswersGradesEveryTaskCorrect()
        Dim results As Dictionary(Of TaskRow, Boolean) = CourseRun.RealTest(2)
        Assert.Equal(26, results.Count)
        Assert.Empty(results.Where(Function(r) Not r.Value).Select(Function(r) r.Key.Id))
    End Sub
End Class
