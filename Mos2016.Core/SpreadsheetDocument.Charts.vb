Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports D = DocumentFormat.OpenXml.Drawing
Imports XDR = DocumentFormat.OpenXml.Drawing.Spreadsheet
Imports X14 = DocumentFormat.OpenXml.Office2010.Excel
Imports V = DocumentFormat.OpenXml.Vml

''' <summary>
''' The getters of chart sheets and charts.
''' </summary>
Partial Public Class SpreadsheetDocument
    Public Function GetGraphSheet() As S.Sheet
        Throw New NotImplementedException()
    End Function
    Public Function GetCharts(sheetIndex As Integer) As IEnumerable(Of C.Chart)
        Throw New NotImplementedException()
    End Function
    Public Function GetChartParts(sheetIndex As Integer) As IEnumerable(Of ChartPart)
        Throw New NotImplementedException()
    End Function
    Public Function GetChartStyleId(chartPart As ChartPart) As String
        Throw New NotImplementedException()
    End Function
    Public Function GetBarCharts(sheetIndex As Integer) As IEnumerable(Of C.BarChart)
        Throw New NotImplementedException()
    End Function
    Public Function GetLineCharts(sheetIndex As Integer) As IEnumerable(Of C.LineChart)
        Throw New NotImplementedException()
    End Function
    Public Function GetAreaCharts(sheetIndex As Integer) As IEnumerable(Of C.AreaChart)
        Throw New NotImplementedException()
    End Function
    Public Function GetPlotAreas(sheetIndex As Integer) As IEnumerable(Of C.PlotArea)
        Throw New NotImplementedException()
    End Function
    Public Function GetLegends(sheetIndex As Integer) As List(Of C.Legend)
        Throw New NotImplementedException()
    End Function
    Public Function GetTrendLines(lineChart As C.LineChart) As List(Of C.Trendline)
        Throw New NotImplementedException()
    End Function
End Class
