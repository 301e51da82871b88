Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports D = DocumentFormat.OpenXml.Drawing
Imports XDR = DocumentFormat.OpenXml.Drawing.Spreadsheet
Imports X14 = DocumentFormat.OpenXml.Office2010.Excel
Imports V = DocumentFormat.OpenXml.Vml

''' <summary>
''' A workbook file opened read-only through the Open XML SDK, with the getters that the verifiers
''' read. Sheet indexes are 0-based, in the order of the workbook's sheets element.
''' </summary>
Public Class SpreadsheetDocument
    Implements IDisposable

    ''' <summary>
    ''' Opens the file read-only; the package's failure to open a broken file comes through.
    ''' </summary>
    Public Sub New(file As FileInfo)
        Me.File = file
        Document = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(file.FullName, False)
    End Sub

    Public ReadOnly Property File As FileInfo
    Public ReadOnly Property Document As DocumentFormat.OpenXml.Packaging.SpreadsheetDocument

    Public Sub Dispose() Implements IDisposable.Dispose
        Document.Dispose()
    End Sub

    Public Shared Function GetColumnNumberFromLetter(columnLetter As String) As Integer
        Throw New NotImplementedException()
    End Function
    Public Shared Function GetColumnLetterFromNumber(columnNumber As Integer) As String
        Throw New NotImplementedException()
    End Function
    Public Shared Function IsInnerCell(reference As String, cells As List(Of String), flag As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function
    Public Function GetSheetIndex(sheetName As String) As Integer
        Throw New NotImplementedException()
    End Function
    Public Function GetSheets() As IEnumerable(Of S.Sheet)
        Throw New NotImplementedException()
    End Function
    Public Function GetSheetNames() As IEnumerable(Of String)
        Throw New NotImplementedException()
    End Function
    Public Function GetGraphSheet() As S.Sheet
        Throw New NotImplementedException()
    End Function
    Public Function GetWorkSheet(sheetIndex As Integer) As S.Worksheet
        Throw New NotImplementedException()
    End Function
    Public Function GetWorkSheetPart(sheetIndex As Integer) As WorksheetPart
        Throw New NotImplementedException()
    End Function
    Public Function GetRow(sheetIndex As Integer, rowIndex As Integer) As S.Row
        Throw New NotImplementedException()
    End Function
    Public Function GetColumn(sheetIndex As Integer, columnIndex As Integer) As S.Column
        Throw New NotImplementedException()
    End Function
    Public Function GetCell(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer) As S.Cell
        Throw New NotImplementedException()
    End Function
    Public Function GetCellFormat(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, flag As Boolean) As S.CellFormat
        Throw New NotImplementedException()
    End Function
    Public Function GetCellStyleName(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer) As String
        Throw New NotImplementedException()
    End Function
    Public Function GetCellStyleFormat(styleName As String) As S.CellFormat
        Throw New NotImplementedException()
    End Function
    Public Function GetCellStyle(styleName As String) As S.CellStyle
        Throw New NotImplementedException()
    End Function
    Public Function GetNumberingFormat(cellFormat As S.CellFormat) As S.NumberingFormat
        Throw New NotImplementedException()
    End Function
    Public Function GetDifferentialFormat(formatId As Integer) As S.DifferentialFormat
        Throw New NotImplementedException()
    End Function
    Public Function GetStyleSheet() As S.Stylesheet
        Throw New NotImplementedException()
    End Function
    Public Function GetWorkBookTheme() As D.Theme
        Throw New NotImplementedException()
    End Function
    Public Function GetTables(sheetIndex As Integer) As List(Of S.Table)
        Throw New NotImplementedException()
    End Function
    Public Function GetTable(sheetIndex As Integer, tableName As String) As S.Table
        Throw New NotImplementedException()
    End Function
    Public Function GetDefinedNames(sheetIndex As Integer) As IEnumerable(Of S.DefinedName)
        Throw New NotImplementedException()
    End Function
    Public Function GetWorkbookProtection() As S.WorkbookProtection
        Throw New NotImplementedException()
    End Function
    Public Function GetSheetProtection(sheetIndex As Integer) As S.SheetProtection
        Throw New NotImplementedException()
    End Function
    Public Function GetCalculationProperties() As S.CalculationProperties
        Throw New NotImplementedException()
    End Function
    Public Function GetConnections() As IEnumerable(Of S.Connection)
        Throw New NotImplementedException()
    End Function
    Public Function GetExternalLink() As S.ExternalLink
        Throw New NotImplementedException()
    End Function
    Public Function GetConditionalFormatting(sheetIndex As Integer, address As String) As S.ConditionalFormatting
        Throw New NotImplementedException()
    End Function
    Public Function GetConditionalFormattings(sheetIndex As Integer) As IEnumerable(Of S.ConditionalFormatting)
        Throw New NotImplementedException()
    End Function
    Public Function GetX14DataValidations(sheetIndex As Integer) As X14.DataValidations
        Throw New NotImplementedException()
    End Function
    Public Function GetPivotTableDefinition(sheetIndex As Integer, pivotIndex As Integer) As S.PivotTableDefinition
        Throw New NotImplementedException()
    End Function
    Public Function GetPivotCacheDefinition(sheetIndex As Integer, pivotIndex As Integer) As S.PivotCacheDefinition
        Throw New NotImplementedException()
    End Function
    Public Function GetPivotTableParts(sheetIndex As Integer) As IEnumerable(Of PivotTablePart)
        Throw New NotImplementedException()
    End Function
    Public Function GetSlicers(sheetIndex As Integer) As IEnumerable(Of X14.Slicer)
        Throw New NotImplementedException()
    End Function
    Public Function GetSlicerCacheDefinition(slicer As X14.Slicer) As X14.SlicerCacheDefinition
        Throw New NotImplementedException()
    End Function
    Public Function GetTimelines(sheetIndex As Integer, index As Integer) As IEnumerable(Of OpenXmlElement)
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
    Public Function GetTwoCellAncor(sheetIndex As Integer, flag As Boolean) As IEnumerable(Of XDR.TwoCellAnchor)
        Throw New NotImplementedException()
    End Function
    Public Function GetVmlDrawingParts(sheetIndex As Integer) As IEnumerable(Of VmlDrawingPart)
        Throw New NotImplementedException()
    End Function
    Public Function GetVmlShape(sheetIndex As Integer, shapeIndex As Integer) As V.Shape
        Throw New NotImplementedException()
    End Function
End Class
