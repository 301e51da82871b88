' Grades a financial formula: cell C9 on the target sheet must hold one of four accepted spellings
' of a PV call over C5, C7 and C3.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing.Charts

Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier3_3_5
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "借入可能額"

	''' <summary>
	''' The variants pass the trailing future value and type arguments as zero, leave one empty, or
	''' omit them, so each spelling requests the same calculation.
	''' </summary>
	Private ExpectedList As New List(Of String)(
		{"PV(C5/12,C7*12,C3,0,0)",
		"PV(C5/12,C7*12,C3,0)",
		"PV(C5/12,C7*12,C3,,0)",
		"PV(C5/12,C7*12,C3)"})


	Protected Overrides Function VerifyInner() As Boolean
		'シート有無の確認をする
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If workSheetIndex < 0 Then Return False

		If Not IsSameFormulaA1(workSheetIndex, 9, "C", answerSheetIndex, ExpectedList) Then Return False


		Return True
	End Function


End Class
