Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports D = DocumentFormat.OpenXml.Drawing
Imports XDR = DocumentFormat.OpenXml.Drawing.Spreadsheet
Imports X14 = DocumentFormat.OpenXml.Office2010.Excel
Imports V = DocumentFormat.OpenXml.Vml

''' <summary>
''' The getters of chart sheets and charts. A sheet index may name a work sheet or a chart sheet:
''' the charts are read from the drawing of either.
''' </summary>
Partial Public Class SpreadsheetDocument
    ''' <summary>The namespace of the c14:style element that Excel 2010 and later write in mc:AlternateContent.</summary>
    Private Const C14Namespace As String = "http://schemas.microsoft.com/office/drawing/2007/8/2/chart"

    ''' <summary>The chart element of each chart in the sheet's drawing, in the drawing's order.</summary>
    Public Function GetCharts(sheetIndex As Integer) As IEnumerable(Of C.Chart)
        Return GetChartParts(sheetIndex).Select(Function(part) part.ChartSpace.GetFirstChild(Of C.Chart)()).Where(Function(chart) chart IsNot Nothing)
    End Function
    ''' <summary>
    ''' The chart parts that the sheet's drawing shows, in the order of their frames in the drawing
    ''' (not the order of the relationships); empty when the sheet has no drawing or does not exist.
    ''' </summary>
    Public Function GetChartParts(sheetIndex As Integer) As IEnumerable(Of ChartPart)
        Dim drawingsPart As DrawingsPart = GetDrawingsPart(sheetIndex)
        If drawingsPart?.WorksheetDrawing Is Nothing Then Return Enumerable.Empty(Of ChartPart)()
        Return drawingsPart.WorksheetDrawing.Descendants(Of C.ChartReference)() _
            .Select(Function(reference) TryCast(drawingsPart.GetPartById(reference.Id.Value), ChartPart)) _
            .Where(Function(part) part IsNot Nothing).ToList()
    End Function
    ''' <summary>
    ''' The chart's style as text: the id of its chart style part (the style chosen from the chart
    ''' styles of Excel 2013 and later); without one, the value of the c14:style element, else of
    ''' c:style; Nothing when the chart records no style.
    ''' </summary>
    Public Function GetChartStyleId(chartPart As ChartPart) As String
        Dim chartStyle = chartPart.GetPartsOfType(Of ChartStylePart)().FirstOrDefault()?.ChartStyle
        If chartStyle?.Id IsNot Nothing Then Return chartStyle.Id.Value.ToString()
        Dim styles As List(Of OpenXmlElement) = chartPart.ChartSpace.Descendants().Where(Function(element) element.LocalName = "style").ToList()
        Dim style As OpenXmlElement = If(styles.FirstOrDefault(Function(element) element.NamespaceUri = C14Namespace), styles.OfType(Of C.Style)().FirstOrDefault())
        Return style?.GetAttributes().FirstOrDefault(Function(attribute) attribute.LocalName = "val").Value
    End Function
    Public Function GetBarCharts(sheetIndex As Integer) As IEnumerable(Of C.BarChart)
        Return GetPlotAreas(sheetIndex).SelectMany(Function(plotArea) plotArea.Elements(Of C.BarChart)())
    End Function
    Public Function GetLineCharts(sheetIndex As Integer) As IEnumerable(Of C.LineChart)
        Return GetPlotAreas(sheetIndex).SelectMany(Function(plotArea) plotArea.Elements(Of C.LineChart)())
    End Function
    Public Function GetAreaCharts(sheetIndex As Integer) As IEnumerable(Of C.AreaChart)
        Return GetPlotAreas(sheetIndex).SelectMany(Function(plotArea) plotArea.Elements(Of C.AreaChart)())
    End Function
    ''' <summary>The plot area of each chart of the sheet, in the order of GetCharts.</summary>
    Public Function GetPlotAreas(sheetIndex As Integer) As IEnumerable(Of C.PlotArea)
        Return GetCharts(sheetIndex).Select(Function(chart) chart.PlotArea).Where(Function(plotArea) plotArea IsNot Nothing)
    End Function
    ''' <summary>The legends of the sheet's charts, in the order of GetCharts; a chart without a legend adds none.</summary>
    Public Function GetLegends(sheetIndex As Integer) As List(Of C.Legend)
        Return GetCharts(sheetIndex).Select(Function(chart) chart.Legend).Where(Function(legend) legend IsNot Nothing).ToList()
    End Function
    ''' <summary>The trendlines of every series of the line chart, in series order; empty for Nothing.</summary>
    Public Function GetTrendLines(lineChart As C.LineChart) As List(Of C.Trendline)
        If lineChart Is Nothing Then Return New List(Of C.Trendline)()
        Return lineChart.Elements(Of C.LineChartSeries)().SelectMany(Function(series) series.Elements(Of C.Trendline)()).ToList()
    End Function

    ''' <summary>The drawing part of a work sheet or chart sheet, or Nothing.</summary>
    Private Function GetDrawingsPart(sheetIndex As Integer) As DrawingsPart
        Dim sheet As S.Sheet = GetSheets().ElementAtOrDefault(sheetIndex)
        If sheet Is Nothing OrElse sheetIndex < 0 Then Return Nothing
        Dim part As OpenXmlPart = Document.WorkbookPart.GetPartById(sheet.Id.Value)
        If TypeOf part Is WorksheetPart Then Return DirectCast(part, WorksheetPart).DrawingsPart
        If TypeOf part Is ChartsheetPart Then Return DirectCast(part, ChartsheetPart).DrawingsPart
        Return Nothing
    End Function
End Class
