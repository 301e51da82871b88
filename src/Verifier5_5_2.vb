' Checks that B3 to B5 of [筆記試験平均] each hold the average formula for their skill. Each cell's
' formula and then its text are compared in turn, and the check fails at the first difference.
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[筆記試験平均]シートに対して、以下の操作を行ってください。
''' 操作：
''' [B3]セルに筆記試験のスキル①の平均点を求める数式を作成してください。
''' [B3]セルの数式を[B5]セルまでコピーし、それぞれのスキルの平均点を求める数式を作成してください。
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_5_2
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "筆記試験平均"
    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim columnNumberB As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("B")
        For rowNumber As Integer = 3 To 5
            If Not Me.IsSameFormulaA1(workSheetIndex, rowNumber, columnNumberB, Nothing, SheetIndexType.Index) Then
                Return False
            End If
            ' The string check takes the sheet name, while the formula check above takes the work
            ' sheet index.
            If Not Me.IsSameString(TargetSheetName, rowNumber, columnNumberB) Then
                Return False
            End If
        Next
        Return True
    End Function
End Class
