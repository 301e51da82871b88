' Grades conditional formatting by comparing the rule on range E2:H21 of the target sheet with the
' answer's, passing Nothing as the last argument.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports Zalrovan.Mos.Mos2016.Core


Public Class Verifier3_4_3
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "測定結果"

	Protected Overrides Function VerifyInner() As Boolean
		'シート有無の確認をする
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If workSheetIndex < 0 Then Return False

		If Not IsSameConditionalFormatting(workSheetIndex, "E2:H21", answerSheetIndex, Nothing) Then Return False

		Return True
	End Function

End Class
