' Compares cells A3:F8 of 売上集計 with the answer using the IsSameString overload that takes the
' sheet name, so no sheet index is looked up here. That is 36 cells, and it returns False at the
' first mismatch.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_5_4
    Inherits AbstractSpreadsheetVerifier

    Private Const SheetName As String = "売上集計"

    Protected Overrides Function VerifyInner() As Boolean

        Dim colLetterStart As String = "A"
        Dim colLetterEnd As String = "F"

        Dim colIndexStart As Integer = SpreadsheetDocument.GetColumnNumberFromLetter(colLetterStart)
        Dim colIndexEnd As Integer = SpreadsheetDocument.GetColumnNumberFromLetter(colLetterEnd)

        ' 検査対象列
        For currentColIndex As Integer = colIndexStart To colIndexEnd

            ' 検査対象行（ヘッダー行を除く）
            For currentRowIndex As Integer = 3 To 8

                If (Not Me.IsSameString(SheetName, currentRowIndex, currentColIndex)) Then

                    ' 異なる場合、false
                    Return False

                End If

            Next

        Next

        Return True

    End Function

End Class
