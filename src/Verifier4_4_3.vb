' Compares the cache fields of the first pivot cache definition on the 利用状況分析 sheet in the work
' and answer files. The comparison itself is done by IsSamePivotCacheDefinition_CacheFields, and
' only the work sheet's presence is checked before it.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_4_3
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "利用状況分析"

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(TargetSheetName)

        If (workSheetIndex < 0) Then

            Return False

        End If

        Dim workPivotCacheDef As DocumentFormat.OpenXml.Spreadsheet.PivotCacheDefinition
        Dim answerPivotCacheDef As DocumentFormat.OpenXml.Spreadsheet.PivotCacheDefinition

        ' ピボットキャッシュの取得
        workPivotCacheDef = Me.WorkDocument.GetPivotCacheDefinition(workSheetIndex, 0)
        answerPivotCacheDef = Me.AnswerDocument.GetPivotCacheDefinition(answerSheetIndex, 0)

        ' キャッシュフィールドの内容比較
        If (Not Me.IsSamePivotCacheDefinition_CacheFields(workPivotCacheDef, answerPivotCacheDef)) Then

            Return False

        End If

        Return True

    End Function

End Class
