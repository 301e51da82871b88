' Grades a combination chart on the target sheet. First the number of charts, area charts and bar
' charts must equal the answer's, and the title must match. Next the category and value axes are
' compared pairwise in document order, then the area and bar parts. Finally the bar chart must
' reference the first category axis by its axis ID.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier3_3_2
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "物件分析"
	Private Const GraphTitle As String = "間取り別平均価格と物件数"


	Protected Overrides Function VerifyInner() As Boolean
		'シート有無の確認をする
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

		If workSheetIndex < 0 Then Return False

		' These count checks run first, so the FirstOrDefault calls below do not pair a chart of
		' one type with a chart of another.
		If WorkDocument.GetCharts(workSheetIndex).Count <> AnswerDocument.GetCharts(answerSheetIndex).Count Then Return False
		If WorkDocument.GetAreaCharts(workSheetIndex).Count <> AnswerDocument.GetAreaCharts(answerSheetIndex).Count Then Return False
		If WorkDocument.GetBarCharts(workSheetIndex).Count <> AnswerDocument.GetBarCharts(answerSheetIndex).Count Then Return False

		Dim workChart As Chart = WorkDocument.GetCharts(workSheetIndex).FirstOrDefault
		Dim ansChart As Chart = AnswerDocument.GetCharts(answerSheetIndex).FirstOrDefault

		'グラフタイトル
		If Not IsSameGraphTitle(workChart, ansChart) Then Return False

		' Descendants returns axes in document order, and the loop pairs them by position, so the
		' axes must appear in the same order as in the answer.
		Dim workAxis As IEnumerable(Of CategoryAxis) = workChart.Descendants(Of CategoryAxis)()
		Dim answerAxis As IEnumerable(Of CategoryAxis) = ansChart.Descendants(Of CategoryAxis)()
		If workAxis.Count <> answerAxis.Count Then Return False
		For i As Integer = 0 To workAxis.Count - 1
			If Not IsSameCategoryAxis(workAxis(i), answerAxis(i)) Then Return False
		Next


		Dim workValAxis As IEnumerable(Of ValueAxis) = workChart.Descendants(Of ValueAxis)()
		Dim ansValAxis As IEnumerable(Of ValueAxis) = ansChart.Descendants(Of ValueAxis)()

		If workValAxis.Count <> ansValAxis.Count Then Return False
		For i As Integer = 0 To workValAxis.Count - 1
			If Not IsSameValueAxis(workValAxis(i), ansValAxis(i)) Then Return False
		Next

		'エリア
		Dim workArea As AreaChart = WorkDocument.GetAreaCharts(workSheetIndex).FirstOrDefault
		Dim ansArea As AreaChart = AnswerDocument.GetAreaCharts(answerSheetIndex).FirstOrDefault
		If Not IsSameAreaChart(workArea, ansArea) Then Return False

		Dim workBar As BarChart = WorkDocument.GetBarCharts(workSheetIndex).FirstOrDefault
		Dim ansBar As BarChart = AnswerDocument.GetBarCharts(answerSheetIndex).FirstOrDefault
		If Not IsSameBarChart(workBar, ansBar) Then Return False

		'縦軸を第2軸にしていればよいことにする
		Dim existAxis As Boolean = False
		' The count check above allows this indexing only when the answer also has a category
		' axis.
		Dim catAxis As CategoryAxis = workAxis(0)
		For Each e In workBar.Elements(Of AxisId)
			' OrElse keeps existAxis True once any of the bar chart's AxisId elements equals the
			' category axis ID.
			existAxis = existAxis OrElse IsSameVal_OpenXmlLeafElement(Of AxisId)(catAxis.AxisId, e)
		Next
		If Not existAxis Then Return False

		Return True
	End Function


End Class
