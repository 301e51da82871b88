' VerifyInner requires the cell styles of D2 to D21 on the target sheet to match the answer.
' VerifyInnerMistake instead checks the cells around that range. D1 and D22 must keep their answer
' text and style, column D must have no column-level style, and D1's number format must be absent
' or ID 0.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier3_4_1
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "測定結果"

	Protected Overrides Function VerifyInner() As Boolean
		'シート有無の確認をする
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If workSheetIndex < 0 Then Return False

		' Converts the letter D to the column number that GetColumn and the cell style helpers
		' take.
		Dim col As Integer = Mos2016.Core.SpreadsheetDocument.GetColumnNumberFromLetter("D")
		' Rows 2 to 21 are the data rows whose style must match; row 1 and row 22 are left to
		' VerifyInnerMistake.
		For i As Integer = 2 To 21
			If Not IsSameCellStyle(workSheetIndex, i, col, answerSheetIndex) Then Return False
		Next

		Return True
	End Function

	Protected Overrides Function VerifyInnerMistake() As Boolean
		'シート有無の確認をする
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If workSheetIndex < 0 Then Return False

		Dim col As Integer = Mos2016.Core.SpreadsheetDocument.GetColumnNumberFromLetter("D")

		'書式設定がリセットされていることの確認
		If WorkDocument.GetColumn(workSheetIndex, col).Style IsNot Nothing Then Return False
		If Not IsSameString(workSheetIndex, answerSheetIndex, 1, "D", SheetIndexType.Index) Then Return False
		If Not IsSameCellStyle(workSheetIndex, 1, col, answerSheetIndex) Then Return False
		'書式設定がリセットされていることの確認
		Dim wf As CellFormat = WorkDocument.GetCellFormat(workSheetIndex, 1, col, False)
		' Number format ID 0 is the built-in General format, so an absent ID and 0 both count as
		' unformatted.
		If wf.NumberFormatId IsNot Nothing AndAlso wf.NumberFormatId.Value <> 0 Then Return False

		If Not IsSameString(workSheetIndex, answerSheetIndex, 22, "D", SheetIndexType.Index) Then Return False
		If Not IsSameCellStyle(workSheetIndex, 22, col, answerSheetIndex) Then Return False

		Return True
	End Function

End Class
