' Passes only when a chart template named 部屋別集計.crtx exists in the folder returned by
' SettingsWorker1_1_4.GetRoamingChartsTemplatesPath. It also needs the first bar chart and the
' first line chart on the 集計（部屋別） sheet to each match the first chart of that kind in the answer.
' The template file is checked before any sheet is looked up.
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core
Imports System.IO
Public Class Verifier1_1_4
    Inherits AbstractSpreadsheetVerifier
    ''' <summary>
    ''' Friend access lets other code in the assembly use the same file name.
    ''' </summary>
    Friend Const FileName As String = "部屋別集計.crtx"
    Private Const TargetSheetName As String = "集計（部屋別）"
    Protected Overrides Function VerifyInner() As Boolean
        Dim diChartTemplates As DirectoryInfo = SettingsWorker1_1_4.GetRoamingChartsTemplatesPath()
        Dim fiChartTemplate As New FileInfo(Path.Combine(diChartTemplates.FullName, FileName))
        If Not fiChartTemplate.Exists Then Return False

        Dim iWorkSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim iAnswerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If iWorkSheetIndex < 0 Then Return False

        '棒グラフチェック
        If Not IsSameBarChart(WorkDocument.GetBarCharts(iWorkSheetIndex).FirstOrDefault, AnswerDocument.GetBarCharts(iAnswerSheetIndex).FirstOrDefault) Then Return False

        '折れ線グラフチェック
        If Not IsSameLineChart(WorkDocument.GetLineCharts(iWorkSheetIndex).FirstOrDefault, AnswerDocument.GetLineCharts(iAnswerSheetIndex).FirstOrDefault) Then Return False
        Return True
    End Function

End Class
