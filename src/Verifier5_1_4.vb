' Compares the first pivot table on the 男女別販売数量 sheet with the answer workbook's, first by its
' table definition and then by the pivot cache definition it draws from. Each pair is fetched by
' sheet index and pivot position 0, screened with IsExistEither, and then passed to the matching
' comparison helper. Any failure stops the check.
Imports Zalrovan.Mos.Mos2016.Core
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Drawing
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.Spreadsheet
Imports A = DocumentFormat.OpenXml.Drawing
Imports ClosedXML.Excel
Imports ClosedXML

Public Class Verifier5_1_4
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "男女別販売数量"

	Protected Overrides Function VerifyInner() As Boolean
		Dim sheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If sheetIndex < 0 Then Return False

		Dim workPivotTableDefinition As PivotTableDefinition = WorkDocument.GetPivotTableDefinition(sheetIndex, 0)
		Dim answerPivotTableDefinition As PivotTableDefinition = AnswerDocument.GetPivotTableDefinition(answerSheetIndex, 0)
		' Position 0 means only the first pivot table on each sheet takes part; any further pivot
		' tables on the sheet are not looked at.
		If IsExistEither(workPivotTableDefinition, answerPivotTableDefinition) Then Return False

		If Not IsSamePivotTableDefinition(workPivotTableDefinition, answerPivotTableDefinition) Then Return False


		Dim workPivotCacheDefinition As PivotCacheDefinition = WorkDocument.GetPivotCacheDefinition(sheetIndex, 0)
		Dim answerPivotCacheDefinition As PivotCacheDefinition = AnswerDocument.GetPivotCacheDefinition(answerSheetIndex, 0)
		If IsExistEither(workPivotCacheDefinition, answerPivotCacheDefinition) Then Return False

		If Not IsSamePivotCacheDefinition(workPivotCacheDefinition, answerPivotCacheDefinition) Then Return False

		Return True
	End Function

End Class
