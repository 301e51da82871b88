Imports System.Text

''' <summary>
''' Runs a practice of one task or a real exam: prepares the settings, opens each project's work
''' copy in Excel, grades the tasks, writes the result data and gives the settings back.
''' </summary>
Public Class TestManager
    Public Shared ReadOnly Property Instance As New TestManager

    Private _workers As List(Of AbstractSettingsWorker)
    Private _restoreMode As RestoreMode
    Private _projectIndex As Integer

    ''' <summary>When True only exam 1 can be started.</summary>
    Friend Property IsTrial As Boolean

    Public ReadOnly Property CurrentTestContent As TestContent

    Public ReadOnly Property CurrentProject As ProjectRow
        Get
            Return CurrentTestContent.Projects(_projectIndex)
        End Get
    End Property

    Public ReadOnly Property IsLastProject As Boolean
        Get
            Return _projectIndex = CurrentTestContent.Projects.Count - 1
        End Get
    End Property

    Public Function CanStart(exam As Integer) As Boolean
        Return Not IsTrial OrElse exam = 1
    End Function

    ''' <summary>
    ''' Starts the practice of one task, with its task worker backed up for UserRestore.
    ''' </summary>
    Public Sub StartPractice(task As TaskRow)
        Dim workers As New List(Of AbstractSettingsWorker)
        AddWorker(workers, task.SettingsWorkerType)
        Start(New TestContent(TestMode.WORK, New List(Of ProjectRow) From {task.ProjectRow}, New List(Of TaskRow) From {task}), workers, RestoreMode.UserRestore)
    End Sub

    ''' <summary>
    ''' Starts a real exam of the given projects of one exam, with the exam's worker and every task
    ''' worker of the exam backed up for BackupExam.
    ''' </summary>
    Public Sub StartRealTest(projects As List(Of ProjectRow))
        Dim workers As New List(Of AbstractSettingsWorker)
        AddWorker(workers, projects.First().ExamSettingsWorkerType)
        For Each task As TaskRow In projects.SelectMany(Function(p) p.Tasks)
            AddWorker(workers, task.SettingsWorkerType)
        Next
        Start(New RealTestContent(projects), workers, RestoreMode.BackupExam)
    End Sub

    Private Shared Sub AddWorker(workers As List(Of AbstractSettingsWorker), workerType As Type)
        If workerType IsNot Nothing Then workers.Add(CType(Activator.CreateInstance(workerType), AbstractSettingsWorker))
    End Sub

    Private Sub Start(content As TestContent, workers As List(Of AbstractSettingsWorker), mode As RestoreMode)
        If Not CanStart(content.Projects.First().Exam) Then Throw New InvalidOperationException("Only exam 1 can be started in the trial.")
        _CurrentTestContent = content
        _workers = workers
        _restoreMode = mode
        _projectIndex = 0
        ' Every backup is taken before any worker changes a setting.
        For Each worker As AbstractSettingsWorker In _workers
            worker.BackupSettings(mode)
        Next
        For Each worker As AbstractSettingsWorker In _workers
            worker.RemoveSettings()
        Next
        OpenProject()
    End Sub

    ''' <summary>
    ''' Copies the current project's start files to the work folder and opens its main workbook.
    ''' </summary>
    Private Sub OpenProject()
        Dim project As ProjectRow = CurrentProject
        Dim workDirectory As DirectoryInfo = project.WorkFile.Directory
        For Each courseFile As FileInfo In project.CourseDirectory.GetFiles()
            courseFile.CopyTo(Path.Combine(workDirectory.FullName, courseFile.Name), True)
        Next
        Excel16Manager.Instance.Open(project.WorkFile)
    End Sub

    ''' <summary>
    ''' Saves and closes the current project, keeping its status, and opens the next one.
    ''' </summary>
    Public Sub NextProject()
        CloseProject()
        _projectIndex += 1
        OpenProject()
    End Sub

    Private Sub CloseProject()
        Dim status As Excel16Manager.Excel15Status = Excel16Manager.Instance.SaveAndClose(CurrentProject.Id)
        Dim realTest As RealTestContent = TryCast(CurrentTestContent, RealTestContent)
        If realTest IsNot Nothing Then realTest.LastStatuses(CurrentProject) = status
    End Sub

    ''' <summary>
    ''' Saves and closes the current project, grades every task of the run, writes the result data
    ''' and gives the user's settings back.
    ''' </summary>
    Public Function Grade() As Dictionary(Of TaskRow, Boolean)
        CloseProject()
        Dim results As New Dictionary(Of TaskRow, Boolean)
        For Each task As TaskRow In CurrentTestContent.Tasks
            results(task) = GradeTask(task)
        Next
        WriteResultData(results)
        For Each worker As AbstractSettingsWorker In _workers
            worker.RestoreSettings(_restoreMode)
            worker.RemoveBackupSettings(_restoreMode)
        Next
        Return results
    End Function

    Private Function GradeTask(task As TaskRow) As Boolean
        Try
            Using work As New SpreadsheetDocument(task.ProjectRow.WorkFile), answer As New SpreadsheetDocument(task.ProjectRow.AnswerFile)
                Dim verifier As AbstractSpreadsheetVerifier = CType(Activator.CreateInstance(task.VerifierType), AbstractSpreadsheetVerifier)
                Return verifier.Verify(work, answer, Excel16Manager.Instance, CurrentTestContent.TestMode, task)
            End Using
        Catch ex As Exception
            LogUtility.WriteException(ex, TraceEventType.Error, "Verify " & task.Id)
            Return False
        End Try
    End Function

    Private Sub WriteResultData(results As Dictionary(Of TaskRow, Boolean))
        Dim now As Date = Date.Now
        Dim exam As Integer = CurrentTestContent.Projects.First().Exam
        ' WORK, Practice and Example are one value: the label is written out so it is always the same.
        Dim modeName As String = If(CurrentTestContent.TestMode = TestMode.WORK, "WORK", "REAL")
        Dim text As New StringBuilder()
        text.AppendLine(now.ToString("yyyy/MM/dd HH:mm:ss"))
        text.AppendLine(SettingUtility.Instance.UserName)
        text.AppendLine(exam.ToString())
        text.AppendLine(modeName)
        For Each result As KeyValuePair(Of TaskRow, Boolean) In results
            text.AppendLine(String.Format("{0},{1}", result.Key.Id, If(result.Value, "OK", "NG")))
        Next
        Dim fileName As String = String.Format("{0:yyyyMMddHHmmssfff}_{1}_{2}.dat", now, exam, modeName)
        File.WriteAllText(Path.Combine(FileUtility.GetResultDataDirectory().FullName, fileName), text.ToString(), Encoding.UTF8)
    End Sub
End Class
