' Passes when the work workbook has a sheet named 記録 holding a table named ランチ記録. The answer
' workbook is not consulted, and the table's contents are not checked.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier5_3_1
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "記録"
	Private Const TargetTableName As String = "ランチ記録"

	Protected Overrides Function VerifyInner() As Boolean
		Dim sheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		If sheetIndex < 0 Then Return False

		If WorkDocument.GetTable(sheetIndex, TargetTableName) Is Nothing Then Return False

		Return True
	End Function

End Class
