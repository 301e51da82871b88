' Checks the report filter on the ticket sales summary sheet by comparing the first pivot table
' definition in the work and answer workbooks. The sheet must exist in both workbooks and a pivot
' table must exist on both sides. After that, the field placement and then the table location must
' match, and each step returns False at the first difference.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' [3_5_4] レポート フィルターの設定
''' </summary>
Public Class Verifier3_5_4
    Inherits AbstractSpreadsheetVerifier
    Private Const TargetSheetName As String = "9月公演チケット売上集計"

    ''' <summary>
    ''' [3_5_4] レポート フィルターの設定
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' [3_5_4] 内部検証を行います
    ''' </summary>
    ''' <returns>内部検証が成功した場合True、失敗した場合Falseを返します</returns>
    Protected Overrides Function VerifyInner() As Boolean

        Dim sheetIndexWork = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim sheetIndexAnswer = AnswerDocument.GetSheetIndex(TargetSheetName)

        If sheetIndexWork = -1 OrElse sheetIndexAnswer = -1 Then Return False

        ' Index 0 selects the first pivot table on each sheet, so any other pivot tables are not
        ' compared.
        Dim pView_w As PivotTableDefinition = WorkDocument.GetPivotTableDefinition(sheetIndexWork, 0)
        Dim pView_a As PivotTableDefinition = AnswerDocument.GetPivotTableDefinition(sheetIndexAnswer, 0)

        ' ピボットテーブルそのものの存在確認
        If IsExistEither(pView_w, pView_a) Then Return False

        ' フィールドの検証
        '    ピボットテーブルのフィールド
        '    軸フィールド / フィルター / 列のフィールド / 値
        '    の種類に違いがあった場合
        If Not IsSamePivotTableDefinition_PivotFields(pView_w, pView_a, True) Then Return False

        ' ピボットテーブルの位置
        If Not IsSamePivotTableDefinition_Location(pView_w, pView_a) Then Return False

        Return True
    End Function
End Class
