' Compares the first pivot table on the target sheet of the work document with the one in the
' answer document. The comparison is made as a whole through IsSamePivotTableDefinition.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_1_3
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "店舗評価"

    ''' <inheritdoc />
    Protected Overrides Function VerifyInner() As Boolean

        ' シートの存在を確認
        Dim sheetIndex = WorkDocument.GetSheetIndex( TargetSheetName )
        Dim sheetIndexAns = AnswerDocument.GetSheetIndex( TargetSheetName )
        ' A negative work index means the sheet was not found and fails at once.
        If sheetIndex < 0 Then Return False
        ' Index 0 selects the first pivot table on the sheet in each document.
        Dim pivotTableDefinition As PivotTableDefinition = WorkDocument.GetPivotTableDefinition( sheetIndex, 0 )
        Dim pivotTableDefinitionAns As PivotTableDefinition = AnswerDocument.GetPivotTableDefinition( sheetIndexAns, 0 )

        ' ２つのPivotTableDefinitionを比較する
        If Not IsSamePivotTableDefinition( pivotTableDefinition, pivotTableDefinitionAns ) Then Return False

        Return True
    End Function

End Class
