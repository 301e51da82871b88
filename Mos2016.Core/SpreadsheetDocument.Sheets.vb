Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports D = DocumentFormat.OpenXml.Drawing
Imports XDR = DocumentFormat.OpenXml.Drawing.Spreadsheet
Imports X14 = DocumentFormat.OpenXml.Office2010.Excel
Imports V = DocumentFormat.OpenXml.Vml

''' <summary>
''' The getters of sheet and workbook parts: themes, tables, names, protection, connections, links, conditional formatting, validation, timelines and drawings.
''' </summary>
Partial Public Class SpreadsheetDocument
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
    Public Function GetTimelines(sheetIndex As Integer, index As Integer) As IEnumerable(Of OpenXmlElement)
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
