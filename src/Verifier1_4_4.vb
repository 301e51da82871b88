' Checks a line chart on the 年度別集計 sheet by comparing the first chart found there in the work
' document with the first one in the answer document. VerifyInner finds both charts and hands them
' to IsSameChart, which runs the legend, plot area and title comparisons in that order. The plot
' area check centres on the first trendline of the first line chart in each chart. It compares
' that trendline's settings and shape formatting, then the value and category references of the
' series that owns it. Each comparison returns False at its first difference.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports System.Text

Public Class Verifier1_4_4
  Inherits Mos2016.Core.AbstractSpreadsheetVerifier

  Private Const TargetSheetName As String = "年度別集計"

  Protected Overrides Function VerifyInner() As Boolean
    ' Both documents are searched for the same sheet name, so the two charts come from sheets with
    ' matching names.
    Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
    Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

    ' Only the first chart on each sheet is compared; any further charts are ignored.
    Dim workChart As Chart = WorkDocument.GetCharts(workSheetIndex).FirstOrDefault()
    Dim answerChart As Chart = AnswerDocument.GetCharts(answerSheetIndex).FirstOrDefault()

    ' A work sheet without any chart fails at once, while the answer chart is passed on as found.
    If workChart Is Nothing Then Return False
    If IsSameChart(workChart, answerChart) = False Then Return False

    Return True
  End Function


  Private Function IsSameChart(ByVal workChart As Chart, ByVal answerChart As Chart) As Boolean

    ' The first False ends the comparison, so later checks run only when the earlier ones pass.
    If IsSameLegend(workChart, answerChart) = False Then Return False
    If IsSamePlotArea(workChart, answerChart) = False Then Return False
    If IsSameGraphTitle(workChart, answerChart) = False Then Return False

    Return True
  End Function

  ''' <summary>
  ''' 凡例の表示が一致するか
  ''' </summary>
  Private Function IsSameLegend(ByVal workChart As Chart, ByVal answerChart As Chart) As Boolean
    Dim work As Legend = workChart.Legend
    Dim answer As Legend = answerChart.Legend

    ' Two charts with no legend match; otherwise IsExistEither must return False before either
    ' legend's position element is read.
    If work Is Nothing AndAlso answer Is Nothing Then Return True
    If IsExistEither(work, answer) Then Return False
    If IsExistEither(answer.LegendPosition, work.LegendPosition) Then Return False
    ' Position values are compared only when the answer legend carries a position element.
    If answer.LegendPosition IsNot Nothing AndAlso _
       IsSameVal_OpenXmlSimpleType(work.LegendPosition.Val, answer.LegendPosition.Val, Nothing) = False Then Return False

    Return True
  End Function


  ''' <summary>
  ''' グラフタイトルが一致するか。
  ''' </summary>
  Private Function IsSameGraphTitle(ByVal workChart As Chart, ByVal answerChart As Chart) As Boolean
    Dim workTitle As Title = workChart.Title
    Dim answerTitle As Title = answerChart.Title

    ' Two charts without a title match.
    If workTitle Is Nothing AndAlso answerTitle Is Nothing Then Return True
    If IsExistEither(workTitle, answerTitle) Then Return False

    Dim workParagraphs As IEnumerable(Of Drawing.Paragraph) = workTitle.Descendants(Of Drawing.Paragraph)()
    Dim answerParagraphs As IEnumerable(Of Drawing.Paragraph) = answerTitle.Descendants(Of Drawing.Paragraph)()

    ' The paragraph count is checked before the text, so a title split over more paragraphs fails
    ' even when its joined text is identical.
    If workParagraphs.Count <> answerParagraphs.Count Then Return False

    Dim workTitleStr As String = GetGraphTitle(workChart)
    Dim answerTitleStr As String = GetGraphTitle(answerChart)

    ' String.Equals is ordinal and case-sensitive, so a trailing space or a full-width letter
    ' makes the titles differ.
    If workTitleStr.Equals(answerTitleStr) = False Then Return False

    Return True
  End Function

  ''' <summary>
  ''' Joins the text of every run under the title's ChartText with no separator, so runs "年度別" and
  ''' "売上" give "年度別売上" however the text is split; a missing title, a missing ChartText or no runs
  ''' give an empty string.
  ''' </summary>
  Private Function GetGraphTitle(ByVal chart As Chart) As String
    If chart.Title Is Nothing Then Return String.Empty
    If chart.Title.ChartText Is Nothing Then Return String.Empty

    Dim runs As IEnumerable(Of Drawing.Run) = chart.Title.ChartText.Descendants(Of Drawing.Run)
    If runs.Count <= 0 Then Return String.Empty

    Dim builder As New StringBuilder
    For Each r As Drawing.Run In runs
      ' A run with no text element adds nothing to the joined title.
      If r.Text Is Nothing Then Continue For
      builder.Append(r.Text.InnerText)
    Next
    Return builder.ToString()
  End Function

  ''' <summary>
  ''' プロットエリアの書式が一致するか。
  ''' </summary>
  Private Function IsSamePlotArea(ByVal workChart As Chart, ByVal answerChart As Chart) As Boolean
    Dim workPlotArea As PlotArea = workChart.PlotArea
    Dim answerPlotArea As PlotArea = answerChart.PlotArea
    ' A chart with no plot area, or with no line chart in it, fails.
    If workPlotArea Is Nothing OrElse answerPlotArea Is Nothing Then Return False
    Dim answerLineChart As LineChart = answerPlotArea.Elements(Of LineChart)().FirstOrDefault()
    Dim workLineChart As LineChart = workPlotArea.Elements(Of LineChart)().FirstOrDefault()
    If workLineChart Is Nothing OrElse answerLineChart Is Nothing Then Return False

    ' Only the first trendline below each line chart is taken, whichever series holds it, and both
    ' charts must have one.
    Dim workTrendline As Trendline = workLineChart.Descendants(Of Trendline).FirstOrDefault()
    Dim answerTrendline As Trendline = answerLineChart.Descendants(Of Trendline).FirstOrDefault()

    If workTrendline Is Nothing OrElse answerTrendline Is Nothing Then Return False
    If IsSameVal_OpenXmlLeafElement(workTrendline.TrendlineName, answerTrendline.TrendlineName) = False Then Return False
    ' The trendline type, forward period, R-squared display and equation display must each match;
    ' an optional element left out matches only where the other trendline leaves it out too.
    If IsSameVal_OpenXmlSimpleType(workTrendline.TrendlineType.Val, answerTrendline.TrendlineType.Val, Nothing) = False Then Return False
    If IsSameVal_OpenXmlSimpleType(workTrendline.Forward?.Val, answerTrendline.Forward?.Val, Nothing) = False Then Return False
    If IsSameVal_OpenXmlSimpleType(workTrendline.DisplayRSquaredValue?.Val, answerTrendline.DisplayRSquaredValue?.Val, Nothing) = False Then Return False
    If IsSameVal_OpenXmlSimpleType(workTrendline.DisplayEquation?.Val, answerTrendline.DisplayEquation?.Val, Nothing) = False Then Return False
    If IsSameChartShapeProperties(workTrendline, answerTrendline) = False Then Return False

    ' The owning series is found through the trendline's ancestors, so the values and categories
    ' checked belong to the trendline's own series.
    Dim workAncesterLineChartSeries As LineChartSeries = workTrendline.Ancestors(Of LineChartSeries).FirstOrDefault()
    Dim answerAncesterLineChartSeries As LineChartSeries = answerTrendline.Ancestors(Of LineChartSeries).FirstOrDefault()
    If IsSameValues(workAncesterLineChartSeries, answerAncesterLineChartSeries) = False Then Return False
    If IsSameCategoryAxisData(workAncesterLineChartSeries, answerAncesterLineChartSeries) = False Then Return False

    Return True
  End Function

  ''' <summary>
  ''' Two trendlines without shape properties match; otherwise the inner XML must be identical text,
  ''' so the same formatting written in another element order counts as different.
  ''' </summary>
  Private Function IsSameChartShapeProperties(ByVal work As Trendline, ByVal answer As Trendline) As Boolean
    Dim workChartShapeProperty As ChartShapeProperties = work.ChartShapeProperties
    Dim answerChartShapeProperty As ChartShapeProperties = answer.ChartShapeProperties
    If IsExistEither(workChartShapeProperty, answerChartShapeProperty) Then Return False
    If workChartShapeProperty Is Nothing Then Return True
    If workChartShapeProperty.InnerXml.Equals(answerChartShapeProperty.InnerXml) = False Then Return False
    Return True
  End Function

  Private Function IsSameValues(ByVal work As LineChartSeries, ByVal answer As LineChartSeries) As Boolean
    '1. Values
    Dim workValue As Values = work.Elements(Of Values).FirstOrDefault()
    Dim answerValue As Values = answer.Elements(Of Values).FirstOrDefault()
    ' The formula is compared as text, so a relative and an absolute reference to the same cells
    ' do not match.
    Dim workNumberReferenceFormula As String = workValue.NumberReference.Formula.InnerText
    Dim answerNumberReferenceFormula As String = answerValue.NumberReference.Formula.InnerText
    If workNumberReferenceFormula.Equals(answerNumberReferenceFormula) = False Then Return False

    Return True
  End Function

  ''' <summary>
  ''' Compares the category reference formula text, then the cached point count, then each cached
  ''' label in order; a different label at any position fails.
  ''' </summary>
  Private Function IsSameCategoryAxisData(ByVal work As LineChartSeries, ByVal answer As LineChartSeries) As Boolean
    Dim workCategoryAxisData As CategoryAxisData = work.Elements(Of CategoryAxisData).FirstOrDefault()
    Dim answerCategoryAxisData As CategoryAxisData = answer.Elements(Of CategoryAxisData).FirstOrDefault()

    'StringReference
    Dim workStringRef As StringReference = workCategoryAxisData.StringReference
    Dim answerStringRef As StringReference = answerCategoryAxisData.StringReference

    Dim workRefFormula As String = workStringRef.Formula.InnerText
    Dim answerRefFormula As String = answerStringRef.Formula.InnerText
    If workRefFormula.Equals(answerRefFormula) = False Then Return False
    If workStringRef.StringCache.PointCount.Val.Value <> answerStringRef.StringCache.PointCount.Val.Value Then Return False
    Dim workStringPoints As List(Of StringPoint) = workStringRef.StringCache.Elements(Of StringPoint).ToList()
    Dim answerStringPoints As List(Of StringPoint) = answerStringRef.StringCache.Elements(Of StringPoint).ToList()

    ' Points are walked by the work cache's count, and each is paired with the answer point at the
    ' same index.
    For pointIndex As Integer = 0 To workStringPoints.Count - 1
      Dim workRefString As StringPoint = workStringPoints(pointIndex)
      Dim answerRefString As StringPoint = answerStringPoints(pointIndex)
      If workRefString.NumericValue.InnerText.Equals(answerRefString.NumericValue.InnerText) = False Then Return False
    Next
    Return True
  End Function

End Class
