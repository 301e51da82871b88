' Checks the first pivot table on the 担当者別集計 sheet. Both documents' definitions at index 0 are
' fetched and passed to IsExistEither. If that check passes, the two Name attributes are compared.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_4_3
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "担当者別集計"
    Const TargetTableName As String = "担当者別集計表"

    Protected Overrides Function VerifyInner() As Boolean
        Dim work_sheet_index As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answer_sheet_index As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        ' ピボットテーブル定義の取得
        Dim a_defi As PivotTableDefinition
        a_defi = AnswerDocument.GetPivotTableDefinition(answer_sheet_index, 0)
        Dim w_defi As PivotTableDefinition
        w_defi = WorkDocument.GetPivotTableDefinition(work_sheet_index, 0)

        ' 要素存在
        If IsExistEither(a_defi, w_defi) Then
            Return False
        End If

        ' ピボットテーブル名の比較
        If IsSameVal_OpenXmlSimpleType(w_defi.Name, a_defi.Name, Nothing) = False Then
            Return False
        End If

        Return True
    End Function
End Class
