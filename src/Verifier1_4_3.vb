' Checks the pivot table on the sales summary sheet against the answer workbook. Its name must
' match the answer's, and the 予約日 cache field in its pivot cache must match as judged by
' IsSameCacheField. In each workbook, the pivot table and cache definition at position 0 on the
' sheet are the ones read.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_4_3
    Inherits AbstractSpreadsheetVerifier

    Private Const SheetName As String = "9月公演チケット売上集計"
    Private Const CacheFieldName As String = "予約日"

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(SheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(SheetName)

        Dim workPivotTableDefinition As PivotTableDefinition = WorkDocument.GetPivotTableDefinition(workSheetIndex, 0)
        Dim answerPivotTableDefinition As PivotTableDefinition = AnswerDocument.GetPivotTableDefinition(answerSheetIndex, 0)

        If Not IsSameVal_OpenXmlSimpleType(workPivotTableDefinition.Name, answerPivotTableDefinition.Name, Nothing) Then Return False

        Dim workPivotCacheDefinition As PivotCacheDefinition = WorkDocument.GetPivotCacheDefinition(workSheetIndex, 0)
        Dim answerPivotCacheDefinition As PivotCacheDefinition = AnswerDocument.GetPivotCacheDefinition(answerSheetIndex, 0)

        ' The field is found by its exact name in the cache's field list. If the work cache has no
        ' such field, Nothing is passed on to IsSameCacheField.
        Dim workCacheField As CacheField = workPivotCacheDefinition.CacheFields.Elements(Of CacheField) _
                                                                    .FirstOrDefault(Function(cf) cf.Name.Value.Equals(CacheFieldName))
        Dim answerCacheField As CacheField = answerPivotCacheDefinition.CacheFields.Elements(Of CacheField) _
                                                                       .FirstOrDefault(Function(cf) cf.Name.Value.Equals(CacheFieldName))

        If Not IsSameCacheField(workCacheField, answerCacheField) Then Return False
        Return True

    End Function

End Class
