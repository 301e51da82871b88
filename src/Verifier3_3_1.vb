' Checks that column H of the target sheet holds, on rows 6 to 48, one of four accepted spellings
' of an IF formula built from YEAR($B$3) and column G. VerifyInnerMistake only compares the text
' of H49 with the answer.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier3_3_1
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "物件一覧"
	''' <summary>
	''' Each pattern takes the row number at {0}; the variants differ only in whether G is
	''' column-absolute and in the operand order of the subtraction tested against zero.
	''' </summary>
	Private ExpectedPatternList As New List(Of String)(
		{"IF(G{0}-YEAR($B$3)=0,""新築"",YEAR($B$3)-G{0})",
		"IF($G{0}-YEAR($B$3)=0,""新築"",YEAR($B$3)-$G{0})",
		"IF(YEAR($B$3)-G{0}=0,""新築"",YEAR($B$3)-G{0})",
		"IF(YEAR($B$3)-$G{0}=0,""新築"",YEAR($B$3)-$G{0})"})

	Protected Overrides Function VerifyInner() As Boolean
		'シート有無の確認をする
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

		If workSheetIndex < 0 Then Return False

		For i As Integer = 6 To 48
			Dim rowExpected As New List(Of String)
			For Each e In ExpectedPatternList
				' For row 6 the first pattern becomes IF(G6-YEAR($B$3)=0,"新築",YEAR($B$3)-G6).
				rowExpected.Add(String.Format(e, i))
			Next
			If Not IsSameFormulaA1(workSheetIndex, i, "H", answerSheetIndex, rowExpected) Then Return False
		Next

		Return True
	End Function

	Protected Overrides Function VerifyInnerMistake() As Boolean
		'シート有無の確認をする
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If workSheetIndex < 0 Then Return False

		' Row 49 sits just below the graded range and is compared with the answer as a string.
		If Not IsSameString(workSheetIndex, answerSheetIndex, 49, "H", SheetIndexType.Index) Then Return False

		Return True
	End Function

End Class
