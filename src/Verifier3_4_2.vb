' Grades a per-row formula: I2 to I21 on the target sheet must hold MAX minus MIN over columns E
' to H of the same row, with relative or column-absolute references. VerifyInnerMistake checks
' that I1 and I22 keep their answer text and that the formula check on I22 passes with no expected
' list.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports Zalrovan.Mos.Mos2016.Core


Public Class Verifier3_4_2
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "測定結果"
	''' <summary>
	''' For row 2 the patterns become MAX(E2:H2)-MIN(E2:H2) and MAX($E2:$H2)-MIN($E2:$H2).
	''' </summary>
	Private ExpectedPatternList As New List(Of String)(
	{"MAX(E{0}:H{0})-MIN(E{0}:H{0})",
	"MAX($E{0}:$H{0})-MIN($E{0}:$H{0})"})

	Protected Overrides Function VerifyInner() As Boolean
		'シート有無の確認をする
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If workSheetIndex < 0 Then Return False

		For i As Integer = 2 To 21
			Dim rowExpected As New List(Of String)
			For Each e In ExpectedPatternList
				rowExpected.Add(String.Format(e, i))
			Next
			If Not IsSameFormulaA1(workSheetIndex, i, "I", answerSheetIndex, rowExpected) Then Return False
		Next

		Return True
	End Function

	Protected Overrides Function VerifyInnerMistake() As Boolean
		'シート有無の確認をする
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If workSheetIndex < 0 Then Return False

		If Not IsSameString(workSheetIndex, answerSheetIndex, 1, "I", SheetIndexType.Index) Then Return False
		If Not IsSameString(workSheetIndex, answerSheetIndex, 22, "I", SheetIndexType.Index) Then Return False

		'22行目が変更されていないこと
		If Not IsSameFormulaA1(workSheetIndex, 22, "I", answerSheetIndex, Nothing) Then Return False

		Return True
	End Function

End Class
