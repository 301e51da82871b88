Imports System.Reflection
Imports System.Text.RegularExpressions

Public Enum TestMode
    ''' <summary>Practice of one task.</summary>
    WORK
    Practice = WORK
    Example = WORK
    ''' <summary>A real exam: every project of the exam in order.</summary>
    REAL
End Enum

''' <summary>
''' One project of an exam: its tasks, and its course files under Course\E_P.
''' </summary>
Public Class ProjectRow
    Private Shared ReadOnly VerifierPattern As New Regex("^Verifier(\d+)_(\d+)_(\d+)$")

    Friend Sub New(exam As Integer, project As Integer, examSettingsWorkerType As Type)
        Me.Exam = exam
        Me.Project = project
        Me.ExamSettingsWorkerType = examSettingsWorkerType
    End Sub

    Public ReadOnly Property Exam As Integer
    Public ReadOnly Property Project As Integer
    Public ReadOnly Property Tasks As New List(Of TaskRow)
    ''' <summary>SettingsWorkerE of the project's exam, if any.</summary>
    Public ReadOnly Property ExamSettingsWorkerType As Type

    Public ReadOnly Property Id As String
        Get
            Return String.Format("{0}_{1}", Exam, Project)
        End Get
    End Property

    Public ReadOnly Property CourseDirectory As DirectoryInfo
        Get
            Return New DirectoryInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Course", Id))
        End Get
    End Property

    ''' <summary>The model answer: the one workbook in the project's Answer folder.</summary>
    Public ReadOnly Property AnswerFile As FileInfo
        Get
            Return CourseDirectory.GetDirectories("Answer").Single().GetFiles("*.xls?").Single()
        End Get
    End Property

    ''' <summary>The learner's copy of the project's main workbook in the work folder.</summary>
    Public ReadOnly Property WorkFile As FileInfo
        Get
            Dim answer As FileInfo = AnswerFile
            Return New FileInfo(Path.Combine(FileUtility.GetDocumentDirectory(answer).FullName, answer.Name))
        End Get
    End Property

    ''' <summary>
    ''' The projects and tasks of every exam, found from the VerifierE_P_T classes of the assembly.
    ''' </summary>
    Public Shared Function Load(assembly As Assembly) As List(Of ProjectRow)
        Dim types As Type() = assembly.GetTypes()
        Dim projects As New List(Of ProjectRow)
        For Each verifierType As Type In types.Where(Function(t) VerifierPattern.IsMatch(t.Name) AndAlso GetType(AbstractSpreadsheetVerifier).IsAssignableFrom(t))
            Dim numbers As GroupCollection = VerifierPattern.Match(verifierType.Name).Groups
            Dim exam As Integer = CInt(numbers(1).Value)
            Dim projectNumber As Integer = CInt(numbers(2).Value)
            Dim project As ProjectRow = projects.FirstOrDefault(Function(p) p.Exam = exam AndAlso p.Project = projectNumber)
            If project Is Nothing Then
                project = New ProjectRow(exam, projectNumber, FindSettingsWorker(types, exam.ToString()))
                projects.Add(project)
            End If
            Dim taskId As String = String.Format("{0}_{1}_{2}", exam, projectNumber, numbers(3).Value)
            project.Tasks.Add(New TaskRow(project, CInt(numbers(3).Value), verifierType, FindSettingsWorker(types, taskId)))
        Next
        For Each project As ProjectRow In projects
            project.Tasks.Sort(Function(x, y) x.Task.CompareTo(y.Task))
        Next
        Return projects.OrderBy(Function(p) p.Exam).ThenBy(Function(p) p.Project).ToList()
    End Function

    Private Shared Function FindSettingsWorker(types As Type(), id As String) As Type
        Return types.FirstOrDefault(Function(t) t.Name = "SettingsWorker" & id AndAlso GetType(AbstractSettingsWorker).IsAssignableFrom(t))
    End Function
End Class

''' <summary>
''' One task of a project, graded by its VerifierE_P_T and prepared by its SettingsWorkerE_P_T.
''' </summary>
Public Class TaskRow
    Friend Sub New(projectRow As ProjectRow, task As Integer, verifierType As Type, settingsWorkerType As Type)
        Me.ProjectRow = projectRow
        Me.Task = task
        Me.VerifierType = verifierType
        Me.SettingsWorkerType = settingsWorkerType
    End Sub

    Public ReadOnly Property ProjectRow As ProjectRow
    Public ReadOnly Property Task As Integer
    Public ReadOnly Property VerifierType As Type
    Public ReadOnly Property SettingsWorkerType As Type

    Public ReadOnly Property Id As String
        Get
            Return String.Format("{0}_{1}", ProjectRow.Id, Task)
        End Get
    End Property
End Class

''' <summary>
''' What a run takes: its mode, its projects in order and the tasks that it grades.
''' </summary>
Public Class TestContent
    Friend Sub New(testMode As TestMode, projects As List(Of ProjectRow), tasks As List(Of TaskRow))
        Me.TestMode = testMode
        Me.Projects = projects
        Me.Tasks = tasks
    End Sub

    Public ReadOnly Property TestMode As TestMode
    Public ReadOnly Property Projects As List(Of ProjectRow)
    Public ReadOnly Property Tasks As List(Of TaskRow)
End Class

''' <summary>
''' A real exam: the status of each project is kept when the learner leaves it.
''' </summary>
Public Class RealTestContent
    Inherits TestContent

    Friend Sub New(projects As List(Of ProjectRow))
        MyBase.New(TestMode.REAL, projects, projects.SelectMany(Function(p) p.Tasks).ToList())
    End Sub

    Public ReadOnly Property LastStatuses As New Dictionary(Of ProjectRow, Object)
End Class
