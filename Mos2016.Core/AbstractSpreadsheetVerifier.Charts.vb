Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports D = DocumentFormat.OpenXml.Drawing
Imports X15 = DocumentFormat.OpenXml.Office2013.Excel
Imports VS = DocumentFormat.OpenXml.Vml.Spreadsheet

''' <summary>
''' The helpers that compare charts: bar, line and area charts, titles, axes, legends and trendlines.
''' They compare what a learner sets in Excel (chart type and grouping, the data each series names,
''' which axes a chart uses, texts, positions and options), not the ids and numbering that Excel
''' gives anew to each chart. Two Nothing values are equal; Nothing and a value differ.
''' </summary>
Partial Public MustInherit Class AbstractSpreadsheetVerifier
    ''' <summary>
    ''' Whether two flags have the same meaning: a flag without val is on, as the schema's default
    ''' says; a missing flag is off.
    ''' </summary>
    Protected Function IsSameBooleanTypeVal(work As C.BooleanType, answer As C.BooleanType) As Boolean
        Return IsOn(work) = IsOn(answer)
    End Function
    ''' <summary>
    ''' Direction and grouping (clustered when not written), then the series and the axes they use.
    ''' </summary>
    Protected Function IsSameBarChart(work As C.BarChart, answer As C.BarChart) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        If If(work.BarDirection?.Val?.Value, C.BarDirectionValues.Column) <> If(answer.BarDirection?.Val?.Value, C.BarDirectionValues.Column) Then Return False
        If If(work.BarGrouping?.Val?.Value, C.BarGroupingValues.Clustered) <> If(answer.BarGrouping?.Val?.Value, C.BarGroupingValues.Clustered) Then Return False
        Return IsSameSeriesList(work.Elements(Of C.BarChartSeries)(), answer.Elements(Of C.BarChartSeries)()) AndAlso IsSameAxisRoles(work, answer)
    End Function
    ''' <summary>
    ''' Grouping (standard when not written), then the series, with whether each shows markers and
    ''' is smoothed (line or line with markers), and the axes they use.
    ''' </summary>
    Protected Function IsSameLineChart(work As C.LineChart, answer As C.LineChart) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        If If(work.Grouping?.Val?.Value, C.GroupingValues.Standard) <> If(answer.Grouping?.Val?.Value, C.GroupingValues.Standard) Then Return False
        Dim workSeries As List(Of C.LineChartSeries) = work.Elements(Of C.LineChartSeries)().ToList()
        Dim answerSeries As List(Of C.LineChartSeries) = answer.Elements(Of C.LineChartSeries)().ToList()
        If Not IsSameSeriesList(workSeries, answerSeries) Then Return False
        For i As Integer = 0 To workSeries.Count - 1
            If ShowsMarkers(workSeries(i)) <> ShowsMarkers(answerSeries(i)) Then Return False
            If Not IsSameBooleanTypeVal(workSeries(i).GetFirstChild(Of C.Smooth)(), answerSeries(i).GetFirstChild(Of C.Smooth)()) Then Return False
        Next
        Return IsSameAxisRoles(work, answer)
    End Function
    ''' <summary>Grouping (standard when not written), then the series and the axes they use.</summary>
    Protected Function IsSameAreaChart(work As C.AreaChart, answer As C.AreaChart) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        If If(work.Grouping?.Val?.Value, C.GroupingValues.Standard) <> If(answer.Grouping?.Val?.Value, C.GroupingValues.Standard) Then Return False
        Return IsSameSeriesList(work.Elements(Of C.AreaChartSeries)(), answer.Elements(Of C.AreaChartSeries)()) AndAlso IsSameAxisRoles(work, answer)
    End Function
    ''' <summary>
    ''' Both charts have a title or neither, and the titles read the same: paragraphs joined by line
    ''' breaks, or the cached text of a title linked to a cell.
    ''' </summary>
    Protected Function IsSameGraphTitle(work As C.Chart, answer As C.Chart) As Boolean
        Return String.Equals(GetTitleText(work?.Title), GetTitleText(answer?.Title))
    End Function
    ''' <summary>Deleted (hidden) flag, axis title and scaling: see IsSameAxis.</summary>
    Protected Function IsSameCategoryAxis(work As C.CategoryAxis, answer As C.CategoryAxis) As Boolean
        Return IsSameAxis(work, answer)
    End Function
    ''' <summary>Deleted (hidden) flag, axis title and scaling: see IsSameAxis.</summary>
    Protected Function IsSameValueAxis(work As C.ValueAxis, answer As C.ValueAxis) As Boolean
        Return IsSameAxis(work, answer)
    End Function
    ''' <summary>Position (right when not written) and whether the legend overlaps the plot area.</summary>
    Protected Function IsSameLegend(work As C.Legend, answer As C.Legend) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        If If(work.LegendPosition?.Val?.Value, C.LegendPositionValues.Right) <> If(answer.LegendPosition?.Val?.Value, C.LegendPositionValues.Right) Then Return False
        Return IsSameBooleanTypeVal(work.GetFirstChild(Of C.Overlay)(), answer.GetFirstChild(Of C.Overlay)())
    End Function
    ''' <summary>
    ''' Type, order, period, forecasts, intercept, the R-squared and equation flags, a name of its own,
    ''' and the data of the series that the trendline belongs to.
    ''' </summary>
    Protected Function IsSameTrendLine(work As C.Trendline, answer As C.Trendline) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        If Not Equals(work.TrendlineType?.Val?.Value, answer.TrendlineType?.Val?.Value) Then Return False
        If Not Equals(work.PolynomialOrder?.Val?.Value, answer.PolynomialOrder?.Val?.Value) Then Return False
        If Not Equals(work.Period?.Val?.Value, answer.Period?.Val?.Value) Then Return False
        If If(work.Forward?.Val?.Value, 0) <> If(answer.Forward?.Val?.Value, 0) Then Return False
        If If(work.Backward?.Val?.Value, 0) <> If(answer.Backward?.Val?.Value, 0) Then Return False
        If Not Equals(work.Intercept?.Val?.Value, answer.Intercept?.Val?.Value) Then Return False
        If Not IsSameBooleanTypeVal(work.DisplayRSquaredValue, answer.DisplayRSquaredValue) Then Return False
        If Not IsSameBooleanTypeVal(work.DisplayEquation, answer.DisplayEquation) Then Return False
        If Not String.Equals(work.TrendlineName?.Text, answer.TrendlineName?.Text) Then Return False
        Return String.Equals(GetSeriesData(work.Parent?.GetFirstChild(Of C.Values)()), GetSeriesData(answer.Parent?.GetFirstChild(Of C.Values)()))
    End Function

    Private Shared Function IsOn(flag As C.BooleanType) As Boolean
        Return flag IsNot Nothing AndAlso (flag.Val Is Nothing OrElse flag.Val.Value)
    End Function
    ''' <summary>A line series shows markers unless its marker symbol is none.</summary>
    Private Shared Function ShowsMarkers(series As C.LineChartSeries) As Boolean
        Return If(series.Marker?.Symbol?.Val?.Value, C.MarkerStyleValues.Auto) <> C.MarkerStyleValues.None
    End Function
    ''' <summary>
    ''' The same number of series, and series by series in document order the same name, categories
    ''' and values.
    ''' </summary>
    Private Shared Function IsSameSeriesList(work As IEnumerable(Of OpenXmlCompositeElement), answer As IEnumerable(Of OpenXmlCompositeElement)) As Boolean
        Dim workSeries As List(Of OpenXmlCompositeElement) = work.ToList()
        Dim answerSeries As List(Of OpenXmlCompositeElement) = answer.ToList()
        If workSeries.Count <> answerSeries.Count Then Return False
        For i As Integer = 0 To workSeries.Count - 1
            If Not String.Equals(GetSeriesData(workSeries(i).GetFirstChild(Of C.SeriesText)()), GetSeriesData(answerSeries(i).GetFirstChild(Of C.SeriesText)())) Then Return False
            If Not String.Equals(GetSeriesData(workSeries(i).GetFirstChild(Of C.CategoryAxisData)()), GetSeriesData(answerSeries(i).GetFirstChild(Of C.CategoryAxisData)())) Then Return False
            If Not String.Equals(GetSeriesData(workSeries(i).GetFirstChild(Of C.Values)()), GetSeriesData(answerSeries(i).GetFirstChild(Of C.Values)())) Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' What a series' name, categories or values (tx, cat, val) hold: the range of its reference,
    ''' without $ and quotes so that A1 and $A$1 name the same cells; or, for literal data, the
    ''' values one per line. Nothing when the element is missing.
    ''' </summary>
    Private Shared Function GetSeriesData(data As OpenXmlElement) As String
        If data Is Nothing Then Return Nothing
        Dim formula As C.Formula = data.Descendants(Of C.Formula)().FirstOrDefault()
        If formula IsNot Nothing Then Return formula.Text.Replace("$", String.Empty).Replace("'", String.Empty)
        Return String.Join(vbLf, data.Descendants(Of C.NumericValue)().Select(Function(value) value.Text))
    End Function
    ''' <summary>
    ''' The axes that two chart groups use must play the same roles. Excel numbers axis ids anew in
    ''' each chart, so an axis is named by its kind and its place among the plot area's axes of that
    ''' kind: Excel writes the primary axes before the secondary ones.
    ''' </summary>
    Private Shared Function IsSameAxisRoles(work As OpenXmlCompositeElement, answer As OpenXmlCompositeElement) As Boolean
        Return GetAxisRoles(work).SequenceEqual(GetAxisRoles(answer))
    End Function
    ''' <summary>Each axis id of the chart group as "kind:place", e.g. "valAx:1" for a secondary value axis.</summary>
    Private Shared Function GetAxisRoles(chartGroup As OpenXmlCompositeElement) As List(Of String)
        Dim axes As List(Of OpenXmlCompositeElement) = chartGroup.Parent.Elements(Of OpenXmlCompositeElement)().Where(Function(element) TypeOf element Is C.CategoryAxis OrElse TypeOf element Is C.ValueAxis OrElse TypeOf element Is C.DateAxis OrElse TypeOf element Is C.SeriesAxis).ToList()
        Dim roles As New List(Of String)
        For Each axisId As C.AxisId In chartGroup.Elements(Of C.AxisId)()
            Dim axis As OpenXmlCompositeElement = axes.FirstOrDefault(Function(element) element.GetFirstChild(Of C.AxisId)().Val?.Value = axisId.Val?.Value)
            If axis Is Nothing Then
                roles.Add("?")
            Else
                roles.Add(axis.LocalName & ":" & axes.Where(Function(element) element.LocalName = axis.LocalName).ToList().IndexOf(axis))
            End If
        Next
        Return roles
    End Function
    ''' <summary>
    ''' Both axes or neither; then the same deleted (hidden) flag, the same axis title, and the same
    ''' scaling: orientation (minMax when not written), minimum, maximum and log base.
    ''' </summary>
    Private Function IsSameAxis(work As OpenXmlCompositeElement, answer As OpenXmlCompositeElement) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        If Not IsSameBooleanTypeVal(work.GetFirstChild(Of C.Delete)(), answer.GetFirstChild(Of C.Delete)()) Then Return False
        If Not String.Equals(GetTitleText(work.GetFirstChild(Of C.Title)()), GetTitleText(answer.GetFirstChild(Of C.Title)())) Then Return False
        Dim workScaling As C.Scaling = work.GetFirstChild(Of C.Scaling)()
        Dim answerScaling As C.Scaling = answer.GetFirstChild(Of C.Scaling)()
        If If(workScaling?.Orientation?.Val?.Value, C.OrientationValues.MinMax) <> If(answerScaling?.Orientation?.Val?.Value, C.OrientationValues.MinMax) Then Return False
        If Not Equals(workScaling?.MinAxisValue?.Val?.Value, answerScaling?.MinAxisValue?.Val?.Value) Then Return False
        If Not Equals(workScaling?.MaxAxisValue?.Val?.Value, answerScaling?.MaxAxisValue?.Val?.Value) Then Return False
        Return Equals(workScaling?.LogBase?.Val?.Value, answerScaling?.LogBase?.Val?.Value)
    End Function
    ''' <summary>
    ''' The text of a chart or axis title: its paragraphs joined by line breaks, or the cached text of
    ''' a title linked to a cell; empty for a title with no text of its own, Nothing for no title.
    ''' </summary>
    Private Shared Function GetTitleText(title As C.Title) As String
        If title Is Nothing Then Return Nothing
        Dim text As C.ChartText = title.ChartText
        If text?.RichText IsNot Nothing Then
            Return String.Join(vbLf, text.RichText.Elements(Of D.Paragraph)().Select(Function(paragraph) String.Concat(paragraph.Descendants(Of D.Text)().Select(Function(t) t.Text))))
        End If
        If text?.StringReference IsNot Nothing Then
            Return String.Join(vbLf, text.StringReference.Descendants(Of C.NumericValue)().Select(Function(value) value.Text))
        End If
        Return String.Empty
    End Function
End Class
