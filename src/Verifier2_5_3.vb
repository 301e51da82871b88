' Passes only when the named cell style in the work workbook matches the same-named style in the
' answer workbook under the inherited IsSameCellStyleFull comparison.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_5_3
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetStyleName As String = "見出し"

    Protected Overrides Function VerifyInner() As Boolean
        ' スタイルを検証
        If Not Me.IsSameCellStyleFull(Me.WorkDocument.GetCellStyle(TargetStyleName), Me.AnswerDocument.GetCellStyle(TargetStyleName)) Then
            Return False
        End If

        Return True
    End Function

End Class
