' Verifies protection on the target sheet. The work workbook must contain the sheet, and the
' presence of sheet protection is compared. Protected ranges are compared apart from passwords,
' and the final result is a password outcome held in Excel16Manager.Excel15Status.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_5_5
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "価格表"

    Protected Overrides Function VerifyInner() As Boolean
        ' シートを検証
        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(TargetSheetName)

        If workSheetIndex < 0 Then
            Return False
        End If

        ' シートの保護を検証
        Dim workSheetProtection As SheetProtection = Me.WorkDocument.GetSheetProtection(workSheetIndex)
        Dim answerSheetProtection As SheetProtection = Me.AnswerDocument.GetSheetProtection(answerSheetIndex)

        ' This only checks that protection is present on both sides or absent on both; its
        ' settings are not compared here.
        If Me.IsExistEither(workSheetProtection, answerSheetProtection) Then
            Return False
        End If

        ' 全てのセル範囲のパスワード以外が一致するか検証
        If Not Me.IsSameProtectedRanges(TargetSheetName) Then
            Return False
        End If

        ' パスワードの検証結果を返す
        Return Excel16Manager.Excel15Status.ExcelEx2_5_5Result
    End Function

End Class
