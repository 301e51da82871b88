Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' What the runs do around the verifiers: the trial's limit and the mistake check in each mode.
''' </summary>
Public Class RunTests
    ''' <summary>
    ''' The learner does 1_1_2 but also changes E25 of 部屋一覧, which its VerifyInnerMistake checks.
    ''' </summary>
    Private Shared Sub ChangeTotalCell(project As ProjectRow)
        Using document = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(project.WorkFile.FullName, True)
            Dim worksheet As Worksheet = CourseRun.Sheet(document, "部屋一覧").Worksheet
            Dim cell As Cell = worksheet.Descendants(Of Cell)().First(Function(c) c.CellReference.Value = "E25")
            cell.DataType = CellValues.InlineString
            cell.CellValue = Nothing
            cell.InlineString = New InlineString(New Text("changed"))
        End Using
    End Sub

    <Fact>
    Public Sub TrialStartsOnlyExam1()
        TestManager.Instance.IsTrial = True
        Try
            Assert.Throws(Of InvalidOperationException)(Sub() TestManager.Instance.StartPractice(CourseRun.FindTask("2_1_1")))
            Assert.Throws(Of InvalidOperationException)(Sub() TestManager.Instance.StartRealTest(CourseRun.Projects.Where(Function(p) p.Exam = 5).ToList()))
            Assert.True(CourseRun.Practice("1_1_1", True))
        Finally
            TestManager.Instance.IsTrial = False
        End Try
    End Sub

    <Fact>
    Public Sub MistakeCheckCountsInPracticeAndNotInARealExam()
        Assert.False(CourseRun.Practice("1_1_2", True, Sub(task) ChangeTotalCell(task.ProjectRow)))
        Dim results As Dictionary(Of TaskRow, Boolean) = CourseRun.RealTest(1, Sub(project) If project.Id = "1_1" Then ChangeTotalCell(project))
        Assert.True(results(CourseRun.FindTask("1_1_2")))
    End Sub
End Class
