Imports System.Collections.ObjectModel
Imports System.Reflection

''' <summary>
''' The entry of the library: opens the menu of the program's exams and returns when it closes.
''' </summary>
Public Class Main
    ''' <param name="args">The program's command line, passed through unread.</param>
    ''' <param name="isTrial">When True only exam 1 can be started.</param>
    Public Shared Sub Main(args As ReadOnlyCollection(Of String), isTrial As Boolean, s As String)
        TestManager.Instance.IsTrial = isTrial
        Application.EnableVisualStyles()
        Using menu As New MenuForm(ProjectRow.Load(Assembly.GetEntryAssembly()))
            Application.Run(menu)
        End Using
    End Sub
End Class
