' Checks, sheet by sheet, that the work and answer workbooks have the same number of conditional
' formatting blocks at each sheet index. Only the counts are compared, not the rules or ranges
' they hold.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_5_1
    Inherits AbstractSpreadsheetVerifier

    Protected Overrides Function VerifyInner() As Boolean
        Dim workConditionalFormattingList As IEnumerable(Of ConditionalFormatting)
        Dim answerConditionalFormattingList As IEnumerable(Of ConditionalFormatting)

        ' The loop bound comes from the answer workbook, so work sheets past that count are not
        ' examined.
        For i As Integer = 0 To Me.AnswerDocument.GetSheets().Count() - 1
            ' シート毎に取得
            workConditionalFormattingList = Me.WorkDocument.GetConditionalFormattings(i)
            answerConditionalFormattingList = Me.AnswerDocument.GetConditionalFormattings(i)

            ' 念のため、Nothingの場合のチェックを行う
            If Me.IsExistEither(workConditionalFormattingList, answerConditionalFormattingList) Then
                Return False
            End If

            If workConditionalFormattingList.Count <> answerConditionalFormattingList.Count Then
                Return False
            End If
        Next

        ' ここまで来れば正解
        Return True
    End Function

End Class
