' Compares the first chart on the 推移グラフ sheet with the answer's chart: its bar series group, its
' line series group, and then each value axis of the plot area. Value axes are paired by their
' order in the plot area, so a chart with a primary and a secondary axis is checked as two pairs.
' For each pair, IsSameValueAxis compares deletion, position, tick marks, tick label placement and
' scaling.
Imports Zalrovan.Mos.Mos2016.Core
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports System.Linq

Public Class Verifier5_2_4
	Inherits AbstractSpreadsheetVerifier

	Private Const TargetSheetName As String = "推移グラフ"

	Protected Overrides Function VerifyInner() As Boolean
		Dim sheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

		Dim workChart As Chart = WorkDocument.GetCharts(sheetIndex).FirstOrDefault()
		Dim answerChart As Chart = AnswerDocument.GetCharts(answerSheetIndex).FirstOrDefault()
		' A missing sheet or a sheet without a chart fails.
		If workChart Is Nothing Then Return False

		' A combined bar-and-line chart is expected. GetFirstChild returns Nothing when a group is
		' absent, and that Nothing is passed to the comparison helper unchanged.
		If Not IsSameBarChart(workChart.PlotArea.GetFirstChild(Of BarChart), answerChart.PlotArea.GetFirstChild(Of BarChart)) Then Return False
		If Not IsSameLineChart(workChart.PlotArea.GetFirstChild(Of LineChart), answerChart.PlotArea.GetFirstChild(Of LineChart)) Then Return False

		Dim workPlotArea As PlotArea = WorkDocument.GetPlotAreas(sheetIndex).FirstOrDefault()
		Dim answerPlotArea As PlotArea = AnswerDocument.GetPlotAreas(answerSheetIndex).FirstOrDefault()
		If workPlotArea Is Nothing OrElse answerPlotArea Is Nothing Then Return False

		Dim workValueAxixList As List(Of ValueAxis) = workPlotArea.Elements(Of ValueAxis)().ToList()
		Dim answerValueAxixList As List(Of ValueAxis) = answerPlotArea.Elements(Of ValueAxis)().ToList()
		' Differing axis counts fail here, which keeps the index loop within both lists.
		If workValueAxixList.Count <> answerValueAxixList.Count Then Return False

		For i As Integer = 0 To workValueAxixList.Count - 1
			Dim workValueAxix As ValueAxis = workValueAxixList(i)
			Dim answerValueAxix As ValueAxis = answerValueAxixList(i)
			If Not IsSameValueAxis(workValueAxix, answerValueAxix) Then Return False
		Next

		Return True
	End Function

	Private Function IsSameValueAxis(ByVal work As ValueAxis, ByVal answer As ValueAxis) As Boolean
		' Two absent axes count as equal; once IsExistEither has been passed, the reads below use
		' both axes directly.
		If work Is Nothing AndAlso answer Is Nothing Then Return True
		If IsExistEither(work, answer) Then Return False

		If Not IsSameVal_OpenXmlLeafElement(work.Delete, answer.Delete) Then Return False
		If Not IsSameVal_OpenXmlLeafElement(work.AxisPosition, answer.AxisPosition) Then Return False
		If Not IsSameVal_OpenXmlLeafElement(work.MajorTickMark, answer.MajorTickMark) Then Return False
		If Not IsSameVal_OpenXmlLeafElement(work.MinorTickMark, answer.MinorTickMark) Then Return False
		If Not IsSameVal_OpenXmlLeafElement(work.TickLabelPosition, answer.TickLabelPosition) Then Return False

		' Orientation and the optional minimum and maximum come from Scaling, so a fixed axis
		' bound set on only one side fails.
		If IsExistEither(work.Scaling, answer.Scaling) Then Return False

		If Not IsSameVal_OpenXmlLeafElement(work.Scaling.Orientation, answer.Scaling.Orientation) Then Return False
		If Not IsSameVal_OpenXmlLeafElement(work.Scaling.MinAxisValue, answer.Scaling.MinAxisValue) Then Return False
		If Not IsSameVal_OpenXmlLeafElement(work.Scaling.MaxAxisValue, answer.Scaling.MaxAxisValue) Then Return False

		Return True
	End Function

End Class
