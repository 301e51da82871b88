' Checks cell F1 on the 男性時間帯別売上 sheet against the answer workbook. Its formula goes through
' IsSameFormulaA1 and its style through IsSameCellStyle, with "h:mm;@" as the expected number
' format. Both lists are shared and created on first access; the accepted-formula list starts
' empty and nothing in this class adds to it.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier5_1_3
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "男性時間帯別売上"

	Private Shared _ExpectedFormulaList As List(Of String)
	Private ReadOnly Property ExpectedFormulaList As List(Of String)
		Get
			If _ExpectedFormulaList Is Nothing Then
				_ExpectedFormulaList = New List(Of String)
			End If
			Return _ExpectedFormulaList
		End Get
	End Property

	Private Shared _ExpectedDateFormats As List(Of String)
	Private ReadOnly Property ExpectedDateFormats As List(Of String)
		Get
			If _ExpectedDateFormats Is Nothing Then
				_ExpectedDateFormats = New List(Of String)
				' This format shows hours and minutes, and its @ section applies to text entries.
				_ExpectedDateFormats.Add("h:mm;@")
			End If
			Return _ExpectedDateFormats
		End Get
	End Property

	Protected Overrides Function VerifyInner() As Boolean
		Dim sheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If sheetIndex < 0 Then Return False

		If Not IsSameFormulaA1(sheetIndex, 1, "F", answerSheetIndex, ExpectedFormulaList) Then
			Return False
		End If

		If Not IsSameCellStyle(sheetIndex, 1, SpreadsheetDocument.GetColumnNumberFromLetter("F"), answerSheetIndex, ExpectedDateFormats, False) Then
			Return False
		End If

		Return True
	End Function

End Class
