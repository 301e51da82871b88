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
