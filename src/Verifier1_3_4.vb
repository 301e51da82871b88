' Checks protection on the fee table sheet. The work sheet must be present, IsExistEither on the
' two protection elements must report False, and the protected ranges must match.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_3_4
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "料金表"

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        If workSheetIndex < 0 Then Return False

        Dim workSheetProtection As SheetProtection = WorkDocument.GetSheetProtection(workSheetIndex)
        Dim answerSheetProtection As SheetProtection = AnswerDocument.GetSheetProtection(answerSheetIndex)

        If IsExistEither(workSheetProtection, answerSheetProtection) Then Return False

        If Not IsSameProtectedRanges(TargetSheetName) Then Return False

        ' Once the document checks pass, the result is the stored status value for this task
        ' rather than a plain True.
        Return Excel16Manager.Excel15Status.ExcelEx1_3_4Result

    End Function

End Class
