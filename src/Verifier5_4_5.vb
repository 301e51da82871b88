' Checks the trend line and legend of the line chart on [東京店実績] against the answer workbook. Only
' the first line chart of each sheet is used for trend lines, while legends are gathered from the
' whole sheet. In both cases the counts must be equal, and then only the first element of each
' list is compared in detail, so later trend lines or legends are not inspected.
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[東京店実績]シートに対して、以下の操作を行ってください。
''' 操作：
''' 折れ線グラフの近似曲線と凡例を設定してください。
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_4_5
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "東京店実績"
    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        If workSheetIndex < 0 Then
            Return False
        End If
        Dim workLineChart As DocumentFormat.OpenXml.Drawing.Charts.LineChart = WorkDocument.GetLineCharts(workSheetIndex).FirstOrDefault
        Dim answerLineChart As DocumentFormat.OpenXml.Drawing.Charts.LineChart = AnswerDocument.GetLineCharts(answerSheetIndex).FirstOrDefault

        '近似曲線
        Dim workTrendLines As List(Of DocumentFormat.OpenXml.Drawing.Charts.Trendline) = WorkDocument.GetTrendLines(workLineChart)
        Dim answerTrendLines As List(Of DocumentFormat.OpenXml.Drawing.Charts.Trendline) = AnswerDocument.GetTrendLines(answerLineChart)
        ' Comparing counts first catches an added or missing trend line that the single first-item
        ' comparison below would not see.
        If Not workTrendLines.Count = answerTrendLines.Count Then
            Return False
        End If
        If Not Me.IsSameTrendLine(workTrendLines.FirstOrDefault, answerTrendLines.FirstOrDefault) Then
            Return False
        End If

        '凡例
        Dim workLegends As List(Of DocumentFormat.OpenXml.Drawing.Charts.Legend) = WorkDocument.GetLegends(workSheetIndex)
        Dim answerLegends As List(Of DocumentFormat.OpenXml.Drawing.Charts.Legend) = AnswerDocument.GetLegends(answerSheetIndex)
        If Not workLegends.Count = answerLegends.Count Then
            Return False
        End If
        If Not Me.IsSameLegend(workLegends.FirstOrDefault, answerLegends.FirstOrDefault) Then
            Return False
        End If

        Return True
    End Function
End Class
