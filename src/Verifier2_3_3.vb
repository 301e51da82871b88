' Checks the pivot chart on the コース別グラフ sheet against the answer document. The first pivot table
' definition, the first pivot cache definition and the first bar chart are each fetched from both
' documents and passed pairwise to the base class comparers. The steps run in that order, and the
' first mismatch returns False, so later parts are not read.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_3_3
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "コース別グラフ"

    Protected Overrides Function VerifyInner() As Boolean
        Dim work_sheet_index As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answer_sheet_index As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        ' シートが無い時はfalseを返す
        If work_sheet_index < 0 Then
            Return False
        End If

        ' ピボットテーブル定義の取得
        Dim w_defi As PivotTableDefinition
        w_defi = WorkDocument.GetPivotTableDefinition(work_sheet_index, 0)
        Dim a_defi As PivotTableDefinition
        a_defi = AnswerDocument.GetPivotTableDefinition(answer_sheet_index, 0)
        ' ピボットテーブル定義の比較
        If IsSamePivotTableDefinition(w_defi, a_defi) = False Then
            Return False
        End If

        ' ピボットテーブルキャッシュ定義の取得
        Dim w_cache_defi As PivotCacheDefinition
        w_cache_defi = WorkDocument.GetPivotCacheDefinition(work_sheet_index, 0)
        Dim a_cache_defi As PivotCacheDefinition
        a_cache_defi = AnswerDocument.GetPivotCacheDefinition(answer_sheet_index, 0)
        ' ピボットテーブルキャッシュ定義の比較
        If IsSamePivotCacheDefinition(w_cache_defi, a_cache_defi) = False Then
            Return False
        End If

        ' グラフの取得
        Dim w_chart As DocumentFormat.OpenXml.Drawing.Charts.BarChart
        ' FirstOrDefault yields Nothing when a sheet has no bar chart, and that Nothing goes
        ' straight into IsSameBarChart.
        w_chart = WorkDocument.GetBarCharts(work_sheet_index).FirstOrDefault()
        Dim a_chart As DocumentFormat.OpenXml.Drawing.Charts.BarChart
        a_chart = AnswerDocument.GetBarCharts(answer_sheet_index).FirstOrDefault()
        ' グラフの比較
        If IsSameBarChart(w_chart, a_chart) = False Then
            Return False
        Else
            Return True
        End If
    End Function
End Class
