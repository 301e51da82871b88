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
End Class
