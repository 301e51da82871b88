' Checks that the first pivot cache on the 会員種別売上合計 sheet draws its data from the same source as
' the answer's. Only the cache source of the two definitions is compared.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_2_4
    Inherits AbstractSpreadsheetVerifier
    Private Const TargetSheetName As String = "会員種別売上合計"
    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If workSheetIndex < 0 Then Return False

        ' Index 0 selects the first pivot cache definition tied to the sheet.
        Dim workPivotCache As PivotCacheDefinition = WorkDocument.GetPivotCacheDefinition(workSheetIndex, 0)
        Dim answerPivotCache As PivotCacheDefinition = AnswerDocument.GetPivotCacheDefinition(answerSheetIndex, 0)
        'Pattern:データソース
        If Not IsSamePivotCacheDefinition_CacheSource(workPivotCache, answerPivotCache) Then Return False

        Return True
    End Function
End Class
