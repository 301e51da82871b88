' Checks the 男性時間帯別売上 sheet for rows 4 to 8. In each row, columns B and D must hold the same
' strings as the answer workbook, and column C must hold a SUMIFS formula that matches one of a
' fixed set of accepted spellings. The accepted spellings are stored as templates with a {0} row
' placeholder. They are built once into a shared list and filled in with the row number before
' each comparison. The first mismatch ends the check with failure.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier5_1_2
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "男性時間帯別売上"

	Private Shared _ExpectedFormulaBaseList As List(Of String)
	''' <summary>
	''' Fills the shared template list lazily on first read, so later calls and every instance see
	''' the same 24 strings. The strings differ in the order of the criteria pairs on 性別 and 時刻 and
	''' in whether the A or B reference carries a $. An equivalent formula written in another order
	''' or anchoring therefore still matches.
	''' </summary>
	Private ReadOnly Property ExpectedFormulaBaseList As List(Of String)
		Get
			If _ExpectedFormulaBaseList Is Nothing Then
				_ExpectedFormulaBaseList = New List(Of String)
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,性別,""男"",時刻,"">=""&A{0},時刻,""<""&B{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,性別,""男"",時刻,""<""&B{0},時刻,"">=""&A{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,"">=""&A{0},性別,""男"",時刻,""<""&B{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,""<""&B{0},性別,""男"",時刻,"">=""&A{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,"">=""&A{0},時刻,""<""&B{0},性別,""男"")")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,""<""&B{0},時刻,"">=""&A{0},性別,""男"")")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,性別,""男"",時刻,"">=""&$A{0},時刻,""<""&B{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,性別,""男"",時刻,""<""&B{0},時刻,"">=""&$A{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,"">=""&$A{0},性別,""男"",時刻,""<""&B{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,""<""&$B{0},性別,""男"",時刻,"">=""&A{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,"">=""&$A{0},時刻,""<""&B{0},性別,""男"")")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,""<""&B{0},時刻,"">=""&$A{0},性別,""男"")")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,性別,""男"",時刻,"">=""&A{0},時刻,""<""&$B{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,性別,""男"",時刻,""<""&$B{0},時刻,"">=""&A{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,"">=""&A{0},性別,""男"",時刻,""<""&$B{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,""<""&B{0},性別,""男"",時刻,"">=""&$A{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,"">=""&A{0},時刻,""<""&$B{0},性別,""男"")")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,""<""&$B{0},時刻,"">=""&A{0},性別,""男"")")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,性別,""男"",時刻,"">=""&$A{0},時刻,""<""&$B{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,性別,""男"",時刻,""<""&$B{0},時刻,"">=""&$A{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,"">=""&$A{0},性別,""男"",時刻,""<""&$B{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,""<""&$B{0},性別,""男"",時刻,"">=""&$A{0})")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,"">=""&$A{0},時刻,""<""&$B{0},性別,""男"")")
				_ExpectedFormulaBaseList.Add("SUMIFS(価格,時刻,""<""&$B{0},時刻,"">=""&$A{0},性別,""男"")")
			End If
			Return _ExpectedFormulaBaseList
		End Get
	End Property

	Protected Overrides Function VerifyInner() As Boolean
		Dim sheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		' Both workbooks must contain the sheet here, because the B and D cells are compared
		' against answer cells.
		If sheetIndex = -1 OrElse answerSheetIndex = -1 Then Return False

		For rIndex As Integer = 4 To 8
			Dim expectedList As New List(Of String)
			For Each expected As String In ExpectedFormulaBaseList
				' For rIndex 4, the first template becomes SUMIFS(価格,性別,"男",時刻,">="&A4,時刻,"<"&B4).
				expectedList.Add(String.Format(expected, rIndex))
			Next
			If Not IsSameString(sheetIndex, answerSheetIndex, rIndex, SpreadsheetDocument.GetColumnNumberFromLetter("B"), SheetIndexType.Answer) Then Return False
			If Not IsSameFormulaA1(sheetIndex, rIndex, SpreadsheetDocument.GetColumnNumberFromLetter("C"), answerSheetIndex, expectedList) Then Return False
			If Not IsSameString(sheetIndex, answerSheetIndex, rIndex, SpreadsheetDocument.GetColumnNumberFromLetter("D"), SheetIndexType.Answer) Then Return False
		Next

		Return True
	End Function

End Class
