Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports X15 = DocumentFormat.OpenXml.Office2013.Excel
Imports VS = DocumentFormat.OpenXml.Vml.Spreadsheet

''' <summary>
''' The helpers that compare charts: bar, line and area charts, titles, axes, legends and trendlines.
''' </summary>
Partial Public MustInherit Class AbstractSpreadsheetVerifier
    Protected Function IsSameBooleanTypeVal(work As C.BooleanType, answer As C.BooleanType) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameBarChart(work As C.BarChart, answer As C.BarChart) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameLineChart(work As C.LineChart, answer As C.LineChart) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameAreaChart(work As C.AreaChart, answer As C.AreaChart) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameGraphTitle(work As C.Chart, answer As C.Chart) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCategoryAxis(work As C.CategoryAxis, answer As C.CategoryAxis) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameValueAxis(work As C.ValueAxis, answer As C.ValueAxis) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameLegend(work As C.Legend, answer As C.Legend) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameTrendLine(work As C.Trendline, answer As C.Trendline) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
