' Checks that the chart template file has been saved to the user's roaming chart templates folder.
' It also checks that the first bar chart and the first line chart on the target sheet match those
' of the answer workbook. The file check runs first, so a missing template fails before any
' workbook content is read. The chart comparisons then stop at the first mismatch.
Imports System.IO
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' [3_4_5] グラフテンプレートの適用
''' </summary>
Public Class Verifier3_4_5
    Inherits AbstractSpreadsheetVerifier
    
    Friend Const FileName As String = "規格グラフ.crtx"
    Private Const TargetSheetName As String = "規格グラフ"
    ''' <summary>
    ''' [3_4_5] グラフテンプレートの適用
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' [3_4_5] 内部検証を行います
    ''' </summary>
    ''' <returns>内部検証が成功した場合True、失敗した場合Falseを返します</returns>
    Protected Overrides Function VerifyInner() As Boolean

        'ファイルが存在しない場合はエラー
        Dim templatesDir As DirectoryInfo = SettingsWorker3_4_5.GetRoamingChartsTemplatesPath()
        Dim templateFile = New FileInfo(Path.Combine(templatesDir.FullName, FileName))
        If Not templateFile.Exists() Then Return False

        Dim sheetIndexWork = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim sheetIndexAnswer = AnswerDocument.GetSheetIndex(TargetSheetName)

        ' A negative index from GetSheetIndex means the sheet was not found in the work document,
        ' and that fails the task.
        If sheetIndexWork < 0 Then Return False

        'グラフ種類で比較
        If Not IsSameBarChart(WorkDocument.GetBarCharts(sheetIndexWork).FirstOrDefault(), AnswerDocument.GetBarCharts(sheetIndexAnswer).FirstOrDefault()) Then Return False
        If Not IsSameLineChart(WorkDocument.GetLineCharts(sheetIndexWork).FirstOrDefault(), AnswerDocument.GetLineCharts(sheetIndexAnswer).FirstOrDefault()) Then Return False

        Return True
    End Function
End Class
