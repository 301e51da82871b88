' Verifies the percentage-of-grand-total task by comparing only the data fields of the first pivot
' table on [集計（割合）] in the work and answer workbooks. A missing work sheet or any data field
' difference returns False.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[集計（割合）]シートに対して、以下の操作を行ってください。
''' 操作：
''' ピボットテーブルの集計値「価格」について、総計に対する割合を表示してください。
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_3_3
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "集計（割合）"

    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If workSheetIndex < 0 Then
            Return False
        End If
        Dim workPivotTableDefinition As PivotTableDefinition = WorkDocument.GetPivotTableDefinition(workSheetIndex, 0)
        Dim answerPivotTableDefinition As PivotTableDefinition = AnswerDocument.GetPivotTableDefinition(answerSheetIndex, 0)
        ' The data field setting, where the show-values-as choice is stored, is the only part of
        ' the two definitions handed to a helper here.
        If Not Me.IsSamePivotTableDefinition_DataFields(workPivotTableDefinition, answerPivotTableDefinition) Then
            Return False
        End If
        Return True
    End Function
End Class
