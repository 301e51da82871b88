Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports D = DocumentFormat.OpenXml.Drawing
Imports XDR = DocumentFormat.OpenXml.Drawing.Spreadsheet
Imports X14 = DocumentFormat.OpenXml.Office2010.Excel
Imports V = DocumentFormat.OpenXml.Vml

''' <summary>
''' The getters of cell formats, named cell styles and number formats.
''' </summary>
Partial Public Class SpreadsheetDocument
    Public Shared Function IsInnerCell(reference As String, cells As List(Of String), flag As Boolean) As Boolean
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
End Class
