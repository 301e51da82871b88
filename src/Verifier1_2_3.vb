' Checks the first pivot table on the 会員種別注文数 sheet against the answer's, then the first bar chart
' on the 会員種別注文数比較グラフ sheet. Each work sheet is found by name, and a missing sheet returns False
' before its comparison.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_2_3
    Inherits AbstractSpreadsheetVerifier
    Private Const TargetSheetName As String = "会員種別注文数"
    Private Const TargetGraphSheetName As String = "会員種別注文数比較グラフ"
    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If workSheetIndex < 0 Then Return False

        'Pattern01:データ範囲
        'Pattern02:フィールド選択
        Dim workPivotDef As PivotTableDefinition = WorkDocument.GetPivotTableDefinition(workSheetIndex, 0)
        Dim answerPivotDef As PivotTableDefinition = AnswerDocument.GetPivotTableDefinition(answerSheetIndex, 0)
        If Not IsSamePivotTableDefinition(workPivotDef, answerPivotDef) Then Return False

        ' The chart sheet is looked up only after the pivot tables match.
        Dim workGraphSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetGraphSheetName)
        Dim answerGraphSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetGraphSheetName)

        If workGraphSheetIndex < 0 Then Return False

        If Not IsSameBarChart(WorkDocument.GetBarCharts(workGraphSheetIndex).FirstOrDefault,
                                 AnswerDocument.GetBarCharts(answerGraphSheetIndex).FirstOrDefault) Then Return False

        Return True
    End Function
End Class
