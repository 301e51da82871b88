' Delegates entirely to the base class, which compares the conditional formatting priority on the
' 申込状況 sheets of the work and answer files. Whether either sheet was found is not checked here.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_5_2
    Inherits AbstractSpreadsheetVerifier

    Private Const SheetName As String = "申込状況"

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(SheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(SheetName)

        Return MyBase.IsSameConditionalFormattingPriority(workSheetIndex, answerSheetIndex)

    End Function

End Class
