' Checks that cell styles on the 部屋一覧 sheet of the work document match the answer document at
' fixed cells. VerifyInner compares the target cells D2, C4:C24, G9:G12 and D4:D24.
' VerifyInnerMistake compares the cells just outside those ranges, so styling that reaches past
' the intended block fails. Both methods find the sheet by name in each document and return False
' at the first style that differs.
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_1_1
    Inherits AbstractSpreadsheetVerifier
    Private Const TargetSheetName As String = "部屋一覧"
    Protected Overrides Function VerifyInner() As Boolean
        Dim iWorkSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim iAnswerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        ' Only a missing sheet in the work document stops here; the answer sheet index is not
        ' tested.
        If iWorkSheetIndex < 0 Then Return False

        ' Column letters are turned into numbers once, so the loops can pass them to
        ' IsSameCellStyle together with each row.
        Dim iRoomColumNo As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("C")
        Dim iPeopleColumNo As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("D")
        Dim iTimeColumNo As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("G")
        If Not IsSameCellStyle(iWorkSheetIndex, 2, iPeopleColumNo, iAnswerSheetIndex) Then Return False
        ' Rows 4 to 24 inclusive make 21 cells in column C, and the first differing style returns
        ' False.
        For iRow = 4 To 24 Step 1
            If Not IsSameCellStyle(iWorkSheetIndex, iRow, iRoomColumNo, iAnswerSheetIndex) Then Return False
        Next
        For iRow = 9 To 12 Step 1
            If Not IsSameCellStyle(iWorkSheetIndex, iRow, iTimeColumNo, iAnswerSheetIndex) Then Return False
        Next
        For iRow = 4 To 24 Step 1
            If Not IsSameCellStyle(iWorkSheetIndex, iRow, iPeopleColumNo, iAnswerSheetIndex) Then Return False
        Next
        Return True
    End Function
    Protected Overrides Function VerifyInnerMistake() As Boolean
        Dim iWorkSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim iAnswerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If iWorkSheetIndex < 0 Then Return False

        Dim iRoomColumNo As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("C")
        Dim iPeopleColumNo As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("D")
        Dim iTimeColumNo As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("G")
        ' Rows 3 and 25 lie just above and below the 4 to 24 block, and columns B and E flank C
        ' and D at row 4, so these catch styles applied beyond the block.
        If Not IsSameCellStyle(iWorkSheetIndex, 3, iRoomColumNo, iAnswerSheetIndex) Then Return False
        If Not IsSameCellStyle(iWorkSheetIndex, 25, iRoomColumNo, iAnswerSheetIndex) Then Return False
        If Not IsSameCellStyle(iWorkSheetIndex, 3, iPeopleColumNo, iAnswerSheetIndex) Then Return False
        If Not IsSameCellStyle(iWorkSheetIndex, 25, iPeopleColumNo, iAnswerSheetIndex) Then Return False
        If Not IsSameCellStyle(iWorkSheetIndex, 4, SpreadsheetDocument.GetColumnNumberFromLetter("B"), iAnswerSheetIndex) Then Return False
        If Not IsSameCellStyle(iWorkSheetIndex, 4, SpreadsheetDocument.GetColumnNumberFromLetter("E"), iAnswerSheetIndex) Then Return False
        ' Rows 8 and 13 bracket G9:G12, and columns F and H flank G at row 9.
        If Not IsSameCellStyle(iWorkSheetIndex, 8, iTimeColumNo, iAnswerSheetIndex) Then Return False
        If Not IsSameCellStyle(iWorkSheetIndex, 13, iTimeColumNo, iAnswerSheetIndex) Then Return False
        If Not IsSameCellStyle(iWorkSheetIndex, 9, SpreadsheetDocument.GetColumnNumberFromLetter("F"), iAnswerSheetIndex) Then Return False
        If Not IsSameCellStyle(iWorkSheetIndex, 9, SpreadsheetDocument.GetColumnNumberFromLetter("H"), iAnswerSheetIndex) Then Return False
        Return True
    End Function

End Class
