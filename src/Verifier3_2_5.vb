' Grades the work document by comparing the first chart on the target sheet with the first chart
' on the same sheet of the answer document. VerifyInner runs the checks in a fixed order and
' returns False at the first mismatch. The chart must have no title, and its bar chart must match
' the answer's. The first two-cell anchor's graphic frame must carry GraphName, and the first
' pivot table part must match. The private helpers each compare one chart piece; the reference and
' data-label helpers treat a pair where both are absent as equal.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing.Charts

Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier3_2_5
	Inherits AbstractSpreadsheetVerifier

	Private Const SheetName As String = "担当者別契約件数"
	''' <summary>
	''' The exact name the graphic frame of the new chart must have; it is compared with
	''' String.Equals, so case and width of characters must match.
	''' </summary>
	Private Const GraphName As String = "グラフ 1"

	Protected Overrides Function VerifyInner() As Boolean
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(SheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(SheetName)

		' FirstOrDefault yields Nothing when GetCharts returns no chart; only the first chart on
		' each sheet is graded.
		Dim workChart As Chart = WorkDocument.GetCharts(workSheetIndex).FirstOrDefault
		Dim ansChart As Chart = AnswerDocument.GetCharts(answerSheetIndex).FirstOrDefault
		' A missing sheet or a sheet without a chart fails.
		If workChart Is Nothing Then Return False

		'タイトルあり
		If workChart.Title IsNot Nothing Then Return False

		' GetFirstChild returns Nothing when the plot area has no BarChart, which IsSameBarChart
		' turns into a failure.
		If Not IsSameBarChart(workChart.PlotArea.GetFirstChild(Of BarChart), ansChart.PlotArea.GetFirstChild(Of BarChart)) Then
			Return False
		End If

		'新しくつくったグラフの名前
		Dim workAnchor As DocumentFormat.OpenXml.Drawing.Spreadsheet.TwoCellAnchor = WorkDocument.GetTwoCellAncor(workSheetIndex, False).FirstOrDefault
		' Only the first graphic frame under the first two-cell anchor is inspected, so a second
		' drawing on the sheet is never looked at.
		Dim workFrame As DocumentFormat.OpenXml.Drawing.Spreadsheet.GraphicFrame = workAnchor.Elements(Of DocumentFormat.OpenXml.Drawing.Spreadsheet.GraphicFrame).FirstOrDefault
		If workFrame Is Nothing Then Return False
		Dim nvPr As DocumentFormat.OpenXml.Drawing.Spreadsheet.NonVisualGraphicFrameProperties = workFrame.NonVisualGraphicFrameProperties
		If nvPr Is Nothing Then Return False
		' Name.Value is compared for an exact match against GraphName.
		If Not nvPr.NonVisualDrawingProperties.Name.Value.Equals(GraphName) Then Return False

		Dim workPivot As PivotTablePart = WorkDocument.GetPivotTableParts(workSheetIndex).FirstOrDefault
		Dim ansPivot As PivotTablePart = AnswerDocument.GetPivotTableParts(answerSheetIndex).FirstOrDefault

		' The pivot table check runs last, so a chart mismatch fails the task before any pivot
		' data is read.
		If Not IsSamePivotTablePart(workPivot, ansPivot) Then Return False

		Return True
	End Function

	''' <summary>
	''' 横棒グラフかどうか
	''' </summary>
	Private Function IsSameBarChart(ByVal work As BarChart, ByVal answer As BarChart) As Boolean
		' A chart of another type has no bar chart and fails.
		If work Is Nothing Then Return False

		'横棒かどうか
		If Not IsSameVal_OpenXmlLeafElement(Of BarDirection)(work.BarDirection, answer.BarDirection) Then
			Return False
		End If

		' Grouping must match as well as direction, so a stacked bar fails against a clustered
		' answer even when both are horizontal.
		If Not IsSameVal_OpenXmlLeafElement(Of BarGrouping)(work.BarGrouping, answer.BarGrouping) Then
			Return False
		End If

		'データラベル
		If Not IsSameDataLabels(work.GetFirstChild(Of DataLabels), answer.GetFirstChild(Of DataLabels)) Then
			Return False
		End If

		' Equal series counts are required before pairing; the loop below pairs series by
		' position, so reordered series fail even if their contents match.
		If work.Elements(Of BarChartSeries).Count <> answer.Elements(Of BarChartSeries).Count Then
			Return False
		End If

		For i As Integer = 0 To work.Elements(Of BarChartSeries).Count - 1
			Dim workSeries As BarChartSeries = work.Elements(Of BarChartSeries).ElementAt(i)
			Dim ansSeries As BarChartSeries = answer.Elements(Of BarChartSeries).ElementAt(i)

			Dim workMarker As Marker = workSeries.GetFirstChild(Of Marker)
			Dim ansMarker As Marker = ansSeries.GetFirstChild(Of Marker)
			' The marker symbol is compared only when the answer series has a marker; otherwise
			' any marker on the work series is ignored.
			If ansMarker IsNot Nothing AndAlso Not IsSameVal_OpenXmlLeafElement(Of Symbol)(workMarker.Symbol, ansMarker.Symbol) Then Return False

			' The series name reference must point at the same range with the same cached text.
			If Not IsSameStringReference(workSeries.SeriesText.StringReference, ansSeries.SeriesText.StringReference) Then Return False

			' Category labels and values are compared by their range formulas and cached points,
			' not by the live cell contents.
			If Not IsSameStringReference(workSeries.GetFirstChild(Of CategoryAxisData).StringReference, ansSeries.GetFirstChild(Of CategoryAxisData).StringReference) Then Return False
			If Not IsSameNumberReference(workSeries.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.Values).NumberReference, ansSeries.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.Values).NumberReference) Then Return False
		Next

		Return True
	End Function

	''' <summary>
	''' Compares the raw InnerXml strings, so the same settings written with a different child order
	''' or extra default elements count as different.
	''' </summary>
	Private Function IsSameDataLabels(ByVal work As DataLabels, ByVal answer As DataLabels) As Boolean
		'両方なし
		If work Is Nothing AndAlso answer Is Nothing Then Return True
		' Reached only when at least one side is present; a one-sided label set fails here, so the
		' InnerXml comparison below runs with both present.
		If IsExistEither(work, answer) Then Return False

		Return work.InnerXml.Equals(answer.InnerXml)
	End Function

	''' <summary>
	''' Matches when both formulas have the same text, the cached point counts agree, and each
	''' cached point's text agrees in order.
	''' </summary>
	Private Function IsSameStringReference(ByVal work As StringReference, ByVal answer As StringReference) As Boolean
		'両方なし
		If work Is Nothing AndAlso answer Is Nothing Then Return True
		If IsExistEither(work, answer) Then Return False

		'参照範囲が同じなら同じとする
		If Not work.Formula.Text.Equals(answer.Formula.Text) Then Return False

		'ポイント数が同じなら同じとする
		If Not IsSameVal_OpenXmlLeafElement(Of PointCount)(work.StringCache.PointCount, answer.StringCache.PointCount) Then Return False

		Dim workPoint As IEnumerable(Of StringPoint) = work.StringCache.Elements(Of StringPoint)
		Dim ansPoint As IEnumerable(Of StringPoint) = answer.StringCache.Elements(Of StringPoint)

		' Iterates over the work cache's point count and indexes the answer cache at the same
		' positions; for example, a two-point cache compares points 0 and 1 pairwise.
		For i As Integer = 0 To workPoint.Count - 1
			If Not workPoint(i).NumericValue.Text.Equals(ansPoint(i).NumericValue.Text) Then Return False
		Next

		Return True
	End Function

	''' <summary>
	''' Follows the same steps as IsSameStringReference but reads the numeric cache: formula text,
	''' then point count, then each point's text in order.
	''' </summary>
	Private Function IsSameNumberReference(ByVal work As NumberReference, ByVal answer As NumberReference) As Boolean
		'両方なし
		If work Is Nothing AndAlso answer Is Nothing Then Return True

		'参照範囲が同じなら同じとする
		If Not work.Formula.Text.Equals(answer.Formula.Text) Then Return False

		If Not IsSameVal_OpenXmlLeafElement(Of PointCount)(work.NumberingCache.PointCount, answer.NumberingCache.PointCount) Then Return False

		Dim workPoint As IEnumerable(Of NumericPoint) = work.NumberingCache.Elements(Of NumericPoint)
		Dim ansPoint As IEnumerable(Of NumericPoint) = answer.NumberingCache.Elements(Of NumericPoint)

		For i As Integer = 0 To workPoint.Count - 1
			' Values are compared as their stored text, so 10 and 10.0 would count as different.
			If Not workPoint(i).NumericValue.Text.Equals(ansPoint(i).NumericValue.Text) Then Return False
		Next

		Return True
	End Function

End Class
