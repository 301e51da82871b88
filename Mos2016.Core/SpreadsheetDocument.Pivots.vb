Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports D = DocumentFormat.OpenXml.Drawing
Imports XDR = DocumentFormat.OpenXml.Drawing.Spreadsheet
Imports X14 = DocumentFormat.OpenXml.Office2010.Excel
Imports V = DocumentFormat.OpenXml.Vml

''' <summary>
''' The getters of pivot tables, pivot caches and slicers.
''' </summary>
Partial Public Class SpreadsheetDocument
    ''' <summary>The pivotIndex-th (0-based) pivot table on the sheet, or Nothing.</summary>
    Public Function GetPivotTableDefinition(sheetIndex As Integer, pivotIndex As Integer) As S.PivotTableDefinition
        Return GetPivotTableParts(sheetIndex).ElementAtOrDefault(pivotIndex)?.PivotTableDefinition
    End Function
    ''' <summary>The cache of the pivotIndex-th (0-based) pivot table on the sheet, or Nothing.</summary>
    Public Function GetPivotCacheDefinition(sheetIndex As Integer, pivotIndex As Integer) As S.PivotCacheDefinition
        Return GetPivotTableParts(sheetIndex).ElementAtOrDefault(pivotIndex)?.PivotTableCacheDefinitionPart?.PivotCacheDefinition
    End Function
    ''' <summary>
    ''' The pivot table parts of the sheet, in the order of the sheet's relationships; empty for a
    ''' chart sheet or a missing sheet.
    ''' </summary>
    Public Function GetPivotTableParts(sheetIndex As Integer) As IEnumerable(Of PivotTablePart)
        Dim part As WorksheetPart = GetWorkSheetPart(sheetIndex)
        If part Is Nothing Then Return Enumerable.Empty(Of PivotTablePart)()
        Return part.PivotTableParts
    End Function
    ''' <summary>The slicers of the sheet's x14 slicer parts; empty for a missing sheet.</summary>
    Public Function GetSlicers(sheetIndex As Integer) As IEnumerable(Of X14.Slicer)
        Dim part As WorksheetPart = GetWorkSheetPart(sheetIndex)
        If part Is Nothing Then Return Enumerable.Empty(Of X14.Slicer)()
        Return part.SlicersParts.SelectMany(Function(slicersPart) slicersPart.Slicers.Elements(Of X14.Slicer)())
    End Function
    ''' <summary>
    ''' The workbook's slicer cache that the slicer names in its cache attribute, or Nothing.
    ''' </summary>
    Public Function GetSlicerCacheDefinition(slicer As X14.Slicer) As X14.SlicerCacheDefinition
        If slicer Is Nothing Then Return Nothing
        Return Document.WorkbookPart.SlicerCacheParts.Select(Function(part) part.SlicerCacheDefinition) _
            .FirstOrDefault(Function(cache) cache.Name?.Value = slicer.Cache?.Value)
    End Function
End Class
