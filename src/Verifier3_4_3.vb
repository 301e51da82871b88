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
		Dim workSheetId As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetId As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If workSheetId < 0 Then Return False

		' The conditional formatting on E2:H21 is compared with the answer; these are the same
		' rows, 2 to 21, checked in the other tasks on this sheet.
		If Not IsSameConditionalFormatting(workSheetId, "E2:H21", answerSheetId, Nothing) Then Return False

		Return True
	End Function

End Class
