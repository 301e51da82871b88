' Checks E5 to E14 of [実技試験2], ten cells, by comparing each cell's formula and then its text with
' the answer, returning False at the first mismatch.
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[実技試験2]シートに対して、以下の操作を行ってください。
''' 操作：
''' [E5:E14]セルに得点に応じて、試験結果を表示する数式を設定してください。
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_5_3
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "実技試験2"

    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim columnNumberE As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("E")
        ' Both bounds are inclusive, so E14 is checked too.
        For rowNumber As Integer = 5 To 14
            If Not Me.IsSameFormulaA1(workSheetIndex, rowNumber, columnNumberE, Nothing, SheetIndexType.Index) Then
                Return False
            End If
            If Not Me.IsSameString(TargetSheetName, rowNumber, columnNumberE) Then
                Return False
            End If
        Next
        Return True
    End Function
End Class
