' Grades a chart task by comparing the first bar chart on the target sheet with the answer's,
' using the IsSameBarChart visible to this class rather than the private one in Verifier3_2_5,
' which this class cannot reach.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier3_3_3
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "間取り別物件数"

	Protected Overrides Function VerifyInner() As Boolean
		'シート有無の確認をする
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

		If workSheetIndex < 0 Then Return False

		Dim workChart As BarChart = WorkDocument.GetBarCharts(workSheetIndex).FirstOrDefault
		Dim ansChart As BarChart = AnswerDocument.GetBarCharts(answerSheetIndex).FirstOrDefault
		If Not IsSameBarChart(workChart, ansChart) Then Return False

		Return True
	End Function

End Class
