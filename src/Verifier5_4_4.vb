' Checks the inserted title row on [試算] by comparing each of A5 to F5 with the answer workbook,
' first as text and then as a formula. It stops at the first cell that differs.
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[試算]シートに対して、以下の操作を行ってください。
''' 操作：
''' 5行目に1行挿入し、[A5:F5] セルにタイトル行を作成してください。
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_4_4
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "試算"
    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If workSheetIndex < 0 Then
            Return False
        End If
        Dim columnNumberA As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("A")
        Dim columnNumberF As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("F")
        For columnNumber As Integer = columnNumberA To columnNumberF

            If Not Me.IsSameString(workSheetIndex, answerSheetIndex, 5, columnNumber, SheetIndexType.Index) Then
                Return False
            End If
            ' No list of accepted forms is passed here, unlike the formula checks in other
            ' verifiers, so only the answer sheet is supplied.
            If Not Me.IsSameFormulaA1(workSheetIndex, 5, columnNumber, answerSheetIndex, Nothing) Then
                Return False
            End If
        Next
        Return True
    End Function
End Class
