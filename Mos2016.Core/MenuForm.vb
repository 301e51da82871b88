''' <summary>
''' The menu: exams with their projects and tasks; a task starts a practice, an exam a real exam.
''' </summary>
Public Class MenuForm
    Inherits Form

    ''' <summary>
    ''' Every loaded project, kept so that a real exam can be started with just the projects of the
    ''' chosen exam.
    ''' </summary>
    Private ReadOnly _projects As List(Of ProjectRow)
    Private ReadOnly _tree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
    Private ReadOnly _practiceButton As New Button With {.Text = "練習", .AutoSize = True}
    Private ReadOnly _realTestButton As New Button With {.Text = "本番", .AutoSize = True}
    Private ReadOnly _settingsButton As New Button With {.Text = "設定", .AutoSize = True}

    Public Sub New(projects As List(Of ProjectRow))
        _projects = projects
        Text = "Excel 2016 Expert"
        Width = 400
        Height = 500
        ' GroupBy keeps the order in which each exam first appears. Each exam node's Tag holds the
        ' exam number as an Integer, which RealTestButton_Click reads. Project nodes get no Tag,
        ' and task nodes hold their TaskRow.
        For Each exam As IGrouping(Of Integer, ProjectRow) In projects.GroupBy(Function(p) p.Exam)
            Dim examNode As TreeNode = _tree.Nodes.Add(String.Format("模擬試験 {0}", exam.Key))
            examNode.Tag = exam.Key
            For Each project As ProjectRow In exam
                Dim projectNode As TreeNode = examNode.Nodes.Add(String.Format("プロジェクト {0}", project.Id))
                For Each task As TaskRow In project.Tasks
                    projectNode.Nodes.Add(String.Format("タスク {0}", task.Id)).Tag = task
                Next
            Next
        Next
        ' SettingUtility decides whether the settings button is shown at all.
        _settingsButton.Visible = SettingUtility.Instance.SettingsButton_Visible
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        buttons.Controls.AddRange({_practiceButton, _realTestButton, _settingsButton})
        Controls.Add(_tree)
        Controls.Add(buttons)
        AddHandler _practiceButton.Click, AddressOf PracticeButton_Click
        AddHandler _realTestButton.Click, AddressOf RealTestButton_Click
        AddHandler _settingsButton.Click, AddressOf SettingsButton_Click
    End Sub

    Private Sub PracticeButton_Click(sender As Object, e As EventArgs)
        ' TryCast gives Nothing when nothing is selected, or when an exam or project node is
        ' selected, because their Tag is an Integer or Nothing. All of these cases get the message
        ' below.
        Dim task As TaskRow = TryCast(_tree.SelectedNode?.Tag, TaskRow)
        If task Is Nothing Then
            MessageBox.Show("タスクを選択してください。", Text)
        ElseIf CanStart(task.ProjectRow.Exam) Then
            RunTest(Sub() TestManager.Instance.StartPractice(task))
        End If
    End Sub

    Private Sub RealTestButton_Click(sender As Object, e As EventArgs)
        Dim node As TreeNode = _tree.SelectedNode
        ' Climbs to the root, so selecting a project or task under an exam starts that whole exam.
        While node IsNot Nothing AndAlso node.Parent IsNot Nothing
            node = node.Parent
        End While
        If node Is Nothing Then
            MessageBox.Show("模擬試験を選択してください。", Text)
        ElseIf CanStart(CInt(node.Tag)) Then
            ' Picks only the projects whose Exam matches the root node, keeping their loaded
            ' order.
            RunTest(Sub() TestManager.Instance.StartRealTest(_projects.Where(Function(p) p.Exam = CInt(node.Tag)).ToList()))
        End If
    End Sub

    Private Function CanStart(exam As Integer) As Boolean
        ' Refused starts are reported here, so callers only need to check the result.
        If TestManager.Instance.CanStart(exam) Then Return True
        MessageBox.Show("体験版では模擬試験 1 のみ実施できます。", Text)
        Return False
    End Function

    ''' <summary>
    ''' start must run before RunForm is created, because RunForm's constructor reads TestManager's
    ''' current test and project. The menu stays hidden while the modal panel is open and reappears
    ''' once the panel closes.
    ''' </summary>
    Private Sub RunTest(start As Action)
        start()
        Hide()
        Using panel As New RunForm()
            panel.ShowDialog()
        End Using
        Show()
    End Sub

    Private Sub SettingsButton_Click(sender As Object, e As EventArgs)
        Using settings As New SettingsForm()
            settings.ShowDialog(Me)
        End Using
    End Sub
End Class

''' <summary>
''' The small panel of a run: the current project and its tasks, "next" in a real exam, and "grade".
''' </summary>
Public Class RunForm
    Inherits Form

    Private ReadOnly _label As New Label With {.Dock = DockStyle.Fill}
    Private ReadOnly _nextButton As New Button With {.Text = "次へ", .AutoSize = True}
    Private ReadOnly _gradeButton As New Button With {.Text = "採点", .AutoSize = True}

    Public Sub New()
        Text = "Excel 2016 Expert"
        TopMost = True
        Width = 360
        Height = 160
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        buttons.Controls.AddRange({_nextButton, _gradeButton})
        Controls.Add(_label)
        Controls.Add(buttons)
        AddHandler _nextButton.Click, AddressOf NextButton_Click
        AddHandler _gradeButton.Click, AddressOf GradeButton_Click
        ' This reads TestManager at construction, so a practice or real exam must already be
        ' started.
        ShowProject()
    End Sub

    Private Sub ShowProject()
        Dim manager As TestManager = TestManager.Instance
        ' Keeps the current test's tasks whose ProjectRow is the same object as the current
        ' project, compared by reference, and shows only their ids.
        Dim tasks As IEnumerable(Of String) = manager.CurrentTestContent.Tasks.Where(Function(t) t.ProjectRow Is manager.CurrentProject).Select(Function(t) t.Id)
        _label.Text = String.Format("プロジェクト {0}{1}タスク {2}", manager.CurrentProject.Id, Environment.NewLine, String.Join(", ", tasks))
        ' Next is hidden on the last project, so grading is the only way forward from there.
        _nextButton.Visible = Not manager.IsLastProject
    End Sub

    Private Sub NextButton_Click(sender As Object, e As EventArgs)
        TestManager.Instance.NextProject()
        ShowProject()
    End Sub

    Private Sub GradeButton_Click(sender As Object, e As EventArgs)
        ' The result lines follow the dictionary's order: ○ marks a task that passed and × one
        ' that failed. Closing the form ends ShowDialog in MenuForm.RunTest, which then shows the
        ' menu again.
        Dim results As Dictionary(Of TaskRow, Boolean) = TestManager.Instance.Grade()
        Dim lines As IEnumerable(Of String) = results.Select(Function(r) String.Format("{0}  {1}", r.Key.Id, If(r.Value, "○", "×")))
        MessageBox.Show(String.Join(Environment.NewLine, lines), "採点結果")
        Close()
    End Sub
End Class

''' <summary>
''' Edits the user name and the folder of the result data through SettingUtility.
''' </summary>
Public Class SettingsForm
    Inherits Form

    ''' <summary>
    ''' The text boxes are filled from the current settings when the form is constructed.
    ''' </summary>
    Private ReadOnly _userName As New TextBox With {.Width = 300, .Text = SettingUtility.Instance.UserName}
    Private ReadOnly _resultDatSavePath As New TextBox With {.Width = 300, .Text = SettingUtility.Instance.ResultDatSavePath}

    Public Sub New()
        Text = "設定"
        Width = 360
        Height = 220
        ' The button's DialogResult closes the form as OK, and AcceptButton makes Enter do the
        ' same.
        Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .AutoSize = True}
        Dim layout As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
        layout.Controls.AddRange({New Label With {.Text = "ユーザー名", .AutoSize = True}, _userName,
                                  New Label With {.Text = "結果の保存先", .AutoSize = True}, _resultDatSavePath, okButton})
        Controls.Add(layout)
        AcceptButton = okButton
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Only an OK close writes the settings. Closing any other way leaves the stored values as
        ' they were.
        If DialogResult = DialogResult.OK Then
            SettingUtility.Instance.UserName = _userName.Text
            SettingUtility.Instance.ResultDatSavePath = _resultDatSavePath.Text
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class
