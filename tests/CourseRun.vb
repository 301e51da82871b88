Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Drawing
Imports Zalrovan.Mos.Mos2016.Core

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs tasks through the program's own path: TestManager with the Excel stand-in, the learner's
''' work being the work copy that the run opened.
''' </summary>
Friend Module CourseRun
    Friend ReadOnly Projects As List(Of ProjectRow) = ProjectRow.Load(GetType(Verifier1_1_1).Assembly)

    Friend Function FindTask(taskId As String) As TaskRow
        Return Projects.SelectMany(Function(p) p.Tasks).Single(Function(t) t.Id = taskId)
    End Function

    ''' <summary>
    ''' Practises one task. The learner saves the model answer over the work copy when useAnswer is
    ''' True, else leaves the start workbook; learner then does what else the task needs.
    ''' </summary>
    Friend Function Practice(taskId As String, useAnswer As Boolean, Optional learner As Action(Of TaskRow) = Nothing) As Boolean
        Dim task As TaskRow = FindTask(taskId)
        TestManager.Instance.StartPractice(task)
        If useAnswer Then task.ProjectRow.AnswerFile.CopyTo(task.ProjectRow.WorkFile.FullName, True)
        learner?.Invoke(task)
        Return TestManager.Instance.Grade()(task)
    End Function

    ''' <summary>
    ''' Practises one task on the model answer as edit changes the work copy, and fails the test
    ''' where grading logged an error instead of giving its result.
    ''' </summary>
    Friend Function PracticeEdited(taskId As String, edit As Action(Of Packaging.SpreadsheetDocument)) As Boolean
        Dim logLength As Long = LoggedLength()
        Dim result As Boolean = Practice(taskId, True, Sub(task)
                                                           Using book As Packaging.SpreadsheetDocument = Packaging.SpreadsheetDocument.Open(task.ProjectRow.WorkFile.FullName, True)
                                                               edit(book)
                                                           End Using
                                                       End Sub)
        Assert.Equal(logLength, LoggedLength())
        Return result
    End Function

    Private Function LoggedLength() As Long
        Dim log As FileInfo = LogUtility.LogFile
        Return If(log.Exists, log.Length, 0)
    End Function

    Friend Function Sheet(book As Packaging.SpreadsheetDocument, sheetName As String) As Packaging.WorksheetPart
        Dim entry As Spreadsheet.Sheet = book.WorkbookPart.Workbook.Sheets.Elements(Of Spreadsheet.Sheet)().First(Function(s) s.Name.Value = sheetName)
        Return CType(book.WorkbookPart.GetPartById(entry.Id.Value), Packaging.WorksheetPart)
    End Function

    ''' <summary>The chart of the sheet's first chart part.</summary>
    Friend Function Chart(book As Packaging.SpreadsheetDocument, sheetName As String) As Charts.Chart
        Return Sheet(book, sheetName).DrawingsPart.ChartParts.First().ChartSpace.GetFirstChild(Of Charts.Chart)()
    End Function

    ''' <summary>
    ''' Takes the real exam, saving each project's model answer over its work copy; learner does
    ''' what else a project needs before it is left.
    ''' </summary>
    Friend Function RealTest(exam As Integer, Optional learner As Action(Of ProjectRow) = Nothing) As Dictionary(Of TaskRow, Boolean)
        TestManager.Instance.StartRealTest(Projects.Where(Function(p) p.Exam = exam).ToList())
        Do
            Dim project As ProjectRow = TestManager.Instance.CurrentProject
            project.AnswerFile.CopyTo(project.WorkFile.FullName, True)
            learner?.Invoke(project)
            If TestManager.Instance.IsLastProject Then Exit Do
            TestManager.Instance.NextProject()
        Loop
        Return TestManager.Instance.Grade()
    End Function
End Module
