' Checks that the conditional formatting on A4:J56 of the 予約 sheet matches the answer. It passes
' as expected formulas four spellings that test whether column F holds a time of 20:00 or later,
' with and without $ on the column.
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_1_3
    Inherits AbstractSpreadsheetVerifier
    Private Const TargetSheetName As String = "予約"
    Private ExpectedList As List(Of String) = New List(Of String)({"F4>=TIME(20,0,0)", "$F4>=TIME(20,0,0)", "HOUR(F4)>=20", "HOUR($F4)>=20"})
    Protected Overrides Function VerifyInner() As Boolean
        Dim iWorkSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim iAnswerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If iWorkSheetIndex < 0 Then Return False

        '条件チェック
        If Not IsSameConditionalFormatting(iWorkSheetIndex, "A4:J56", iAnswerSheetIndex, ExpectedList) Then Return False
        Return True
    End Function
End Class
