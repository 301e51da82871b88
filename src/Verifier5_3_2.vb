' Checks the [集計] sheet by fetching the first pivot table definition and its pivot cache
' definition from both the work and answer workbooks and comparing each pair through base class
' helpers. The table pair is compared first, and the cache pair only if that passes. Any mismatch,
' or a work sheet that cannot be found, returns False.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[集計]シートに対して、以下の操作を行ってください。
''' 操作：
''' [4]行目より上の行を折りたたんで表示してください。
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_3_2
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "集計"

    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        ' A negative index means the sheet name was not found; only the work workbook's index is
        ' tested.
        If workSheetIndex < 0 Then
            Return False
        End If
        Dim workPivotTableDefinition As PivotTableDefinition = WorkDocument.GetPivotTableDefinition(workSheetIndex, 0)
        Dim answerPivotTableDefinition As PivotTableDefinition = AnswerDocument.GetPivotTableDefinition(answerSheetIndex, 0)
        Dim workPivotCacheDefinition As PivotCacheDefinition = WorkDocument.GetPivotCacheDefinition(workSheetIndex, 0)
        Dim answerPivotCacheDefinition As PivotCacheDefinition = AnswerDocument.GetPivotCacheDefinition(answerSheetIndex, 0)

        If Not Me.IsSamePivotTableDefinitionOnlySelfAttribute(workPivotTableDefinition, answerPivotTableDefinition) Then
            Return False
        End If
        If Not Me.IsSamePivotCacheDefinitionOnlySelfAttribute(workPivotCacheDefinition, answerPivotCacheDefinition) Then
            Return False
        End If
        Return True
    End Function
End Class
