' Checks formatting on the 健康情報記録 sheet against the answer workbook. It compares the cell styles
' of A6 to A17 and of B7 and B16, then the worksheet's column definitions. Column entries are
' matched by position, so both sheets need the same number of entries and each pair must cover the
' same Min-to-Max column span. Other column attributes, such as width, are not compared here.
Imports Zalrovan.Mos.Mos2016.Core
Imports DocumentFormat.OpenXml.Spreadsheet

Public Class Verifier5_2_2
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "健康情報記録"

	Private Shared _ExpectedDateFormats As List(Of String)
	Private ReadOnly Property ExpectedDateFormats As List(Of String)
		Get
			If _ExpectedDateFormats Is Nothing Then
				_ExpectedDateFormats = New List(Of String)
				_ExpectedDateFormats.Add("m/d\ \(aaa\)")
			End If
			Return _ExpectedDateFormats
		End Get
	End Property


	Protected Overrides Function VerifyInner() As Boolean
		Dim sheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If sheetIndex < 0 Then Return False

		' 6行目～17行目はA列を比較する
		For rIndex As Integer = 6 To 17
			If Not IsSameCellStyle(sheetIndex, rIndex, SpreadsheetDocument.GetColumnNumberFromLetter("A"), answerSheetIndex) Then Return False
		Next

		If Not IsSameCellStyle(sheetIndex, 7, SpreadsheetDocument.GetColumnNumberFromLetter("B"), answerSheetIndex) Then Return False
		If Not IsSameCellStyle(sheetIndex, 16, SpreadsheetDocument.GetColumnNumberFromLetter("B"), answerSheetIndex) Then Return False

		Dim workShetColumns As Columns = WorkDocument.GetWorkSheet(sheetIndex).Descendants(Of Columns)().FirstOrDefault()
		Dim answerSheetColumns As Columns = AnswerDocument.GetWorkSheet(answerSheetIndex).Descendants(Of Columns)().FirstOrDefault()
		' A sheet whose column widths were never changed has no cols element.
		If workShetColumns Is Nothing Then Return False

		Dim workSheetColumnList As IEnumerable(Of Column) = workShetColumns.Descendants(Of Column)()
		Dim answerSheetColumnList As IEnumerable(Of Column) = answerSheetColumns.Descendants(Of Column)()

		' A different entry count fails before any pairing, so the indexed reads below stay within
		' the answer list.
		If workSheetColumnList.Count() <> answerSheetColumnList.Count() Then Return False

		For i As Integer = 0 To workSheetColumnList.Count() - 1
			Dim workColumn As Column = workSheetColumnList(i)
			Dim answerColumn As Column = answerSheetColumnList(i)
			' For example, an entry with Min 1 and Max 1 covers column A only, so a work entry
			' spanning 1 to 2 fails against it even if the widths agree.
			If Not IsSameVal_OpenXmlSimpleType(workColumn.Min, answerColumn.Min, Nothing) Then Return False
			If Not IsSameVal_OpenXmlSimpleType(workColumn.Max, answerColumn.Max, Nothing) Then Return False
		Next

		Return True
	End Function

End Class
