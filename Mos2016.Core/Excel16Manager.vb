Imports System.Text.RegularExpressions

''' <summary>
''' Drives Excel late-bound: the program starts one Excel, opens each work workbook in it, captures
''' its status, saves, closes and quits.
''' </summary>
Public Class Excel16Manager
    Private Const ProgId As String = "Excel.Application"

    Public Shared ReadOnly Property Instance As New Excel16Manager

    Private _application As Object
    Private _workbook As Object

    ''' <summary>
    ''' Whether Excel can be created. The Excel it creates is the one that the program then uses.
    ''' </summary>
    Public ReadOnly Property IsInstalledApplication As Boolean
        Get
            Try
                If _application Is Nothing Then _application = CreateObject(ProgId)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The status captured from the workbook that was closed last.
    ''' </summary>
    Public ReadOnly Property LastStatus As Excel15Status

    ''' <summary>
    ''' Opens a work workbook in the program's Excel.
    ''' </summary>
    Public Sub Open(file As FileInfo)
        If _application Is Nothing Then _application = CreateObject(ProgId)
        _application.Visible = True
        _workbook = _application.Workbooks.Open(file.FullName)
    End Sub

    ''' <summary>
    ''' Saves the open workbook, captures its status as the given project's, and closes it.
    ''' </summary>
    Public Function SaveAndClose(projectId As String) As Excel15Status
        If _workbook Is Nothing Then Return Nothing
        _workbook.Save()
        _LastStatus = New Excel15Status(_application, _workbook, projectId)
        _workbook.Close(False)
        _workbook = Nothing
        Return _LastStatus
    End Function

    ''' <summary>
    ''' Quits the Excel that the program started, if any.
    ''' </summary>
    Public Sub Quit()
        If _application Is Nothing Then Return
        _application.Quit()
        _application = Nothing
        _workbook = Nothing
    End Sub

    ''' <summary>
    ''' What the grading needs of Excel beside the saved file.
    ''' </summary>
    Public Class Excel15Status
        ' The course's passwords, chosen with the course workbooks.
        Friend Const PasswordEx1_3_4 As String = "ryokin"
        Friend Const PasswordEx2_5_5 As String = "kakaku"
        Friend Const PasswordEx3_5_3 As String = "koen"

        Private Shared ReadOnly ProcedurePattern As New Regex("^\s*(?:(?:Public|Private|Friend)\s+)?(?:Static\s+)?(?:Sub|Function)\s+([^\s(]+)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

        Public ReadOnly Property WorkBookMacroNames As New List(Of String)
        Public ReadOnly Property CustomList As New List(Of List(Of String))

        Public Shared ReadOnly Property ExcelEx1_3_4Result As Boolean
        Public Shared ReadOnly Property ExcelEx2_2_5Result As Boolean
        Public Shared ReadOnly Property ExcelEx2_5_5Result As Boolean
        Public Shared ReadOnly Property ExcelEx3_5_3Result As Boolean
        Public Shared ReadOnly Property ExcelEx4_4_2Result As Boolean
        Public Shared ReadOnly Property ExcelEx5_4_2Result As Boolean

        Friend Sub New(application As Object, workbook As Object, projectId As String)
            For Each component As Object In workbook.VBProject.VBComponents
                Dim codeModule As Object = component.CodeModule
                If codeModule.CountOfLines = 0 Then Continue For
                For Each procedure As Match In ProcedurePattern.Matches(CStr(codeModule.Lines(1, codeModule.CountOfLines)))
                    WorkBookMacroNames.Add(procedure.Groups(1).Value)
                Next
            Next
            For listIndex As Integer = 1 To CInt(application.CustomListCount)
                Dim items As New List(Of String)
                For Each item As Object In application.GetCustomListContents(listIndex)
                    items.Add(CStr(item))
                Next
                CustomList.Add(items)
            Next
            ' Each flag is set when the workbook of its own project is captured; a sheet that is
            ' missing leaves it False.
            Select Case projectId
                Case "1_3"
                    _ExcelEx1_3_4Result = Check(Function() AllowEditRangesOpen(workbook.Worksheets("料金表"), PasswordEx1_3_4))
                Case "2_2"
                    _ExcelEx2_2_5Result = Check(Function() workbook.ProtectStructure)
                Case "2_5"
                    _ExcelEx2_5_5Result = Check(Function() AllowEditRangesOpen(workbook.Worksheets("価格表"), PasswordEx2_5_5))
                Case "3_5"
                    _ExcelEx3_5_3Result = Check(Function() SheetUnprotects(workbook.Worksheets("9月公演一覧"), PasswordEx3_5_3))
                Case "4_4"
                    _ExcelEx4_4_2Result = Check(Function() application.GenerateGetPivotData)
                Case "5_4"
                    _ExcelEx5_4_2Result = Check(Function() workbook.Worksheets("競合店調査① ").Range("C8:D10").MergeCells)
            End Select
        End Sub

        Private Shared Function Check(condition As Func(Of Object)) As Boolean
            Try
                Return CBool(condition())
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Whether the sheet has protected ranges and each opens with the password.
        ''' </summary>
        Private Shared Function AllowEditRangesOpen(worksheet As Object, password As String) As Boolean
            Dim ranges As Object = worksheet.Protection.AllowEditRanges
            If ranges.Count = 0 Then Return False
            For Each range As Object In ranges
                range.Unprotect(password)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Whether the sheet is protected and unprotects with the password.
        ''' </summary>
        Private Shared Function SheetUnprotects(worksheet As Object, password As String) As Boolean
            If Not CBool(worksheet.ProtectContents) Then Return False
            worksheet.Unprotect(password)
            Return True
        End Function
    End Class
End Class
