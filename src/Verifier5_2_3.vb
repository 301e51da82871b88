' Checks the conditional formatting on the 健康情報記録 sheet. The direct path passes when
' IsSameConditionalFormatting accepts range A8:F16 with one of the formulas in
' ExpectedFomulaList2. Otherwise, the work sheet's rule on A7:F16 is compared by hand with the
' answer's rule on A8:F16. The two need the same rule count, and the top-priority rule must have
' the same type, percent and rank. Its formula must equal the answer's or appear in
' ExpectedFomulaList. When the answer rule has a differential format, the font traits and fill
' must also match.
Imports Zalrovan.Mos.Mos2016.Core
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.Linq

Public Class Verifier5_2_3
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "健康情報記録"

	Private Shared _ExpectedFomulaList As List(Of String)
	''' <summary>
	''' Accepted formulas for the A7:F16 range. Both express the same test, that column B of a row
	''' exceeds column B of the row above, with the comparison written in opposite directions.
	''' </summary>
	Private ReadOnly Property ExpectedFomulaList As List(Of String)
		Get
			If _ExpectedFomulaList Is Nothing Then
				_ExpectedFomulaList = New List(Of String)
				_ExpectedFomulaList.Add("$B7>$B6")
				_ExpectedFomulaList.Add("$B6<$B7")
			End If
			Return _ExpectedFomulaList
		End Get
	End Property

	Private Shared _ExpectedFomulaList2 As List(Of String)
	''' <summary>
	''' The same test anchored at row 8 for the A8:F16 range, written as $B8&gt;$B7 or $B7&lt;$B8.
	''' </summary>
	Private ReadOnly Property ExpectedFomulaList2 As List(Of String)
		Get
			If _ExpectedFomulaList2 Is Nothing Then
				_ExpectedFomulaList2 = New List(Of String)
				_ExpectedFomulaList2.Add("$B8>$B7")
				_ExpectedFomulaList2.Add("$B7<$B8")
			End If
			Return _ExpectedFomulaList2
		End Get
	End Property

	Protected Overrides Function VerifyInner() As Boolean
		Dim sheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		If sheetIndex < 0 Then Return False

		If Not IsSameConditionalFormatting(sheetIndex, "A8:F16", answerSheetIndex, ExpectedFomulaList2) Then

			Dim work As ConditionalFormatting = WorkDocument.GetConditionalFormatting(sheetIndex, "A7:F16")
			Dim answer As ConditionalFormatting = AnswerDocument.GetConditionalFormatting(answerSheetIndex, "A8:F16")

			If work Is Nothing Then Return False

			' Sorting by Priority puts the rule Excel applies first at the front, so
			' FirstOrDefault below picks the corresponding rule on both sides whatever the XML
			' order.
			Dim workRuleList As IEnumerable(Of ConditionalFormattingRule) = work.Elements(Of ConditionalFormattingRule)().OrderBy(Function(cfr As ConditionalFormattingRule) cfr.Priority.Value)
			Dim answerRuleList As IEnumerable(Of ConditionalFormattingRule) = answer.Elements(Of ConditionalFormattingRule)().OrderBy(Function(cfr As ConditionalFormattingRule) cfr.Priority.Value)

			If workRuleList.Count() <> answerRuleList.Count() Then Return False

			Dim workRule As ConditionalFormattingRule = workRuleList.FirstOrDefault()
			Dim answerRule As ConditionalFormattingRule = answerRuleList.FirstOrDefault()


			If Not IsSameVal_OpenXmlSimpleType(workRule.Type, answerRule.Type, Nothing) Then Return False
			If Not IsSameVal_OpenXmlSimpleType(workRule.Percent, answerRule.Percent, Nothing) Then Return False
			If Not IsSameVal_OpenXmlSimpleType(workRule.Rank, answerRule.Rank, Nothing) Then Return False

			Dim wFirstChildFormula As Formula = workRule.GetFirstChild(Of Formula)()
			Dim aFirstChildFormula As Formula = answerRule.GetFirstChild(Of Formula)()

			' 式の書き方が異なる形式は、別に設定されているフォーマットExpectedFomulaListに指定する
			If Not wFirstChildFormula.Text.Equals(aFirstChildFormula.Text) Then If Not ExpectedFomulaList.Contains(wFirstChildFormula.Text) Then Return False

			' Format ids are not compared directly; each is resolved through its own document's
			' GetDifferentialFormat. Different ids therefore pass as long as bold, italic,
			' underline, size, colour and fill agree.
			If answerRule.FormatId IsNot Nothing Then
				If workRule.FormatId Is Nothing Then Return False
				Dim workDifferentialFormat As DifferentialFormat = WorkDocument.GetDifferentialFormat(CType(workRule.FormatId.Value, Integer))
				Dim answerDifferentialFormat As DifferentialFormat = AnswerDocument.GetDifferentialFormat(CType(answerRule.FormatId.Value, Integer))

				Dim workFont As Font = workDifferentialFormat.Font
				Dim answerFont As Font = answerDifferentialFormat.Font
				If Not IsSameCellFontBold(workFont, answerFont) Then Return False
				If Not IsSameCellFontItalic(workFont, answerFont) Then Return False
				If Not IsSameCellFontUnderLine(workFont, answerFont) Then Return False
				If Not IsSameCellFontSize(workFont, answerFont) Then Return False
				If Not IsSameCellFontColor(workFont, answerFont) Then Return False

				Dim workFill As Fill = workDifferentialFormat.Fill
				Dim answerFill As Fill = answerDifferentialFormat.Fill
				If Not IsSameFill(workFill, answerFill) Then Return False

			End If
		End If

		Return True
	End Function

End Class
