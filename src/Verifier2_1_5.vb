' Compares the first pivot table on the target sheet one part at a time: pivot fields, row items
' and location must each match. The check fails whenever IsExistEither returns True, both for the
' two definitions and for their extension lists. The steps run in order and stop at the first
' failure.
Imports Zalrovan.Mos.Mos2016.Core
Imports DocumentFormat.OpenXml.Spreadsheet

Public Class Verifier2_1_5
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "年代別評価"

    ''' <inheritdoc />
    Protected Overrides Function VerifyInner() As Boolean

        ' シートの存在を確認
        Dim sheetIndex = WorkDocument.GetSheetIndex( TargetSheetName )
        Dim sheetIndexAns = AnswerDocument.GetSheetIndex( TargetSheetName )
        ' Unlike the sibling checks, a missing sheet in either document fails here, before any
        ' pivot table is read.
        If sheetIndex = -1 OrElse sheetIndexAns = -1 Then Return False
        ' Index 0 selects the first pivot table on the sheet in each document.
        Dim pivotTableDefinition As PivotTableDefinition = WorkDocument.GetPivotTableDefinition( sheetIndex, 0 )
        Dim pivotTableDefinitionAns As PivotTableDefinition = AnswerDocument.GetPivotTableDefinition( sheetIndexAns, 0 )

        ' 新しい手法のチェック
        If IsExistEither(pivotTableDefinition, pivotTableDefinitionAns) Then Return False

        ' 特定のピボットフィールドの集計方法が一致するか（are ～ dataFieldだけ）
        If Not IsSamePivotTableDefinition_PivotFields( pivotTableDefinition, pivotTableDefinitionAns, True ) Then Return False

        ' 行ラベルの並び方が一致するか
        If Not IsSamePivotTableDefinition_RowItems( pivotTableDefinition, pivotTableDefinitionAns ) Then Return False


        ' ２つのPivotTableの場所を比較する
        If Not IsSamePivotTableDefinition_Location( pivotTableDefinition, pivotTableDefinitionAns ) Then Return False


        ' -----　太枠の設定が要求されているのか？　-----　を確認
        Dim pivotTableDefinitionExtensionList As PivotTableDefinitionExtensionList = pivotTableDefinition.PivotTableDefinitionExtensionList
        Dim pivotTableDefinitionExtensionListAns As PivotTableDefinitionExtensionList = pivotTableDefinitionAns.PivotTableDefinitionExtensionList
        ' A True result for the two extension lists also fails the check.
        If IsExistEither(pivotTableDefinitionExtensionList, pivotTableDefinitionExtensionListAns) Then Return False

        Return True
    End Function

End Class
