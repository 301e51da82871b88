' Checks the formulas in E4 and F4 on the 健康情報記録 sheet. E4 first gets an exact match against four
' accepted VLOOKUP forms. If that fails, E4 is still accepted when, after spaces are removed and
' letters uppercased, it contains an accepted prefix followed by a fourth argument, its cached
' value equals the answer's, and that argument does not end in FALSE or 0.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier5_2_1
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "健康情報記録"

	Private Shared ReadOnly ExpectedFomulaList As New List(Of String) From {
			"VLOOKUP(B4,血圧平均値!A5:C10,IF(A4=""男"",2,3))", _
			"VLOOKUP(B4,血圧平均値!A5:C10,IF(A4=""男"",2,3),TRUE)", _
			"VLOOKUP(B4,血圧平均値!A5:C10,IF(A4=""女"",3,2))", _
			"VLOOKUP(B4,血圧平均値!A5:C10,IF(A4=""女"",3,2),TRUE)"}

	Protected Overrides Function VerifyInner() As Boolean
		Dim sheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If sheetIndex < 0 Then Return False

		' E4 式

		If Not IsSameFormulaA1(sheetIndex, 4, SpreadsheetDocument.GetColumnNumberFromLetter("E"), answerSheetIndex, ExpectedFomulaList) Then

			Dim ignoreFomulaList As New List(Of String) From {"FALSE)", "0)"}

			' Worksheet takes a 1-based position, hence sheetIndex + 1. For example, a fourth
			' argument written as 1) passes these tests, while 0) or false) fails, because
			' uppercasing turns false into FALSE.
			Dim formula As String = (WorkOfficeDocument.Worksheet(sheetIndex + 1).Cell(4, SpreadsheetDocument.GetColumnNumberFromLetter("E"))).FormulaA1.Replace(Space(1), String.Empty).ToUpper()
			Dim acceptedPrefix1 As String = "VLOOKUP(B4,血圧平均値!A5:C10,IF(A4=""男"",2,3),"
			Dim acceptedPrefix2 As String = "VLOOKUP(B4,血圧平均値!A5:C10,IF(A4=""女"",3,2),"

			If Not formula.Contains(acceptedPrefix1) AndAlso Not formula.Contains(acceptedPrefix2) Then Return False
			If Not IsSameValueCached(sheetIndex, answerSheetIndex, 4, SpreadsheetDocument.GetColumnNumberFromLetter("E"), SheetIndexType.Answer) Then Return False

			For Each ignoreFomula As String In ignoreFomulaList
				If formula.Contains(ignoreFomula) Then Return False
			Next

		End If

		' F4 式

		If Not IsSameFormulaA1(sheetIndex, 4, SpreadsheetDocument.GetColumnNumberFromLetter("F"), answerSheetIndex, Nothing) Then Return False

		Return True
	End Function

End Class
