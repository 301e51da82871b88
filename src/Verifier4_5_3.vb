' VerifyInner compares each cell of B3:D7 on 申込人数集計 with the answer as culture-formatted text, row
' by row, and stops at the first difference. VerifyInnerMistake applies the same comparison to
' A2:A7.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_5_3
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "申込人数集計"
    Private Const TargetArea As String = "B3:D7"

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)

        ' 罫線（枠）の設定チェック
        For rowIndex As Integer = 3 To 7  ' B3:D7

            ' B through D is three columns per row, so the five rows make 15 cell comparisons in
            ' all.
            Dim minColumnIndex As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("B")
            Dim maxColumnIndex As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("D")

            For columnIndex As Integer = minColumnIndex To maxColumnIndex

                ' 罫線は文字列のフォーマットでチェック
                If (Not Me.IsSameString(workSheetIndex, rowIndex, columnIndex, AbstractSpreadsheetVerifier.SheetIndexType.CurrentCulture)) Then

                    Return False

                End If

            Next

        Next

        Return True

    End Function

    Protected Overrides Function VerifyInnerMistake() As Boolean

        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)

        ' 罫線の修飾部分を含めてチェックが通ればNGとする

        For rowIndex As Integer = 2 To 7   ' A2:A7

            ' One column over rows 2 to 7 gives six comparisons, and the first mismatch returns
            ' False.
            Dim columnIndex As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("A")

            ' 罫線は文字列のフォーマットでチェック
            If (Not Me.IsSameString(workSheetIndex, rowIndex, columnIndex, AbstractSpreadsheetVerifier.SheetIndexType.CurrentCulture)) Then

                Return False

            End If

        Next

        Return True

    End Function

End Class
