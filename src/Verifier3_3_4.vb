' Grades a pivot table task: the first pivot table definition on the target sheet must match the
' one at the same position in the answer.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports Zalrovan.Mos.Mos2016.Core


Public Class Verifier3_3_4
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "エリア別価格"

	Protected Overrides Function VerifyInner() As Boolean
		'①カレントシートの第1ピボットテーブルを取得
		'シート有無の確認をする
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If workSheetIndex < 0 Then Return False

		' Index 0 selects the first pivot table on each sheet, so only one pivot table per sheet
		' is graded.
		Dim workPvd As PivotTableDefinition = WorkDocument.GetPivotTableDefinition(workSheetIndex, 0)
		Dim answerPvd As PivotTableDefinition = AnswerDocument.GetPivotTableDefinition(answerSheetIndex, 0)
		If Not IsSamePivotTableDefinition(workPvd, answerPvd) Then Return False

		Return True
	End Function

End Class
