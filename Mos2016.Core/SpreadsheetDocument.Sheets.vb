Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports D = DocumentFormat.OpenXml.Drawing
Imports XDR = DocumentFormat.OpenXml.Drawing.Spreadsheet
Imports X14 = DocumentFormat.OpenXml.Office2010.Excel
Imports X15 = DocumentFormat.OpenXml.Office2013.Excel
Imports V = DocumentFormat.OpenXml.Vml

''' <summary>
''' The getters of sheet and workbook parts: themes, tables, names, protection, connections, links, conditional formatting, validation, timelines and drawings.
''' </summary>
Partial Public Class SpreadsheetDocument
    ''' <summary>The theme of the workbook, or Nothing when it has no theme part.</summary>
    Public Function GetWorkBookTheme() As D.Theme
        Return Document.WorkbookPart.ThemePart?.Theme
    End Function
    ''' <summary>The tables of a work sheet in the order of its tableParts element; empty when there are none.</summary>
    Public Function GetTables(sheetIndex As Integer) As List(Of S.Table)
        Dim part As WorksheetPart = GetWorkSheetPart(sheetIndex)
        If part Is Nothing Then Return New List(Of S.Table)
        Return part.Worksheet.Descendants(Of S.TablePart)().Select(Function(tablePart) CType(part.GetPartById(tablePart.Id.Value), TableDefinitionPart).Table).ToList()
    End Function
    ''' <summary>The table with this name (the name Excel shows and formulas use), or Nothing.</summary>
    Public Function GetTable(sheetIndex As Integer, tableName As String) As S.Table
        Return GetTables(sheetIndex).FirstOrDefault(Function(table) table.DisplayName?.Value = tableName)
    End Function
    ''' <summary>
    ''' The names that the sheet can use: the workbook-scoped names and the names scoped to this sheet
    ''' (LocalSheetId is the same 0-based sheet index), in document order.
    ''' </summary>
    Public Function GetDefinedNames(sheetIndex As Integer) As IEnumerable(Of S.DefinedName)
        Dim names As S.DefinedNames = Document.WorkbookPart.Workbook.DefinedNames
        If names Is Nothing Then Return Enumerable.Empty(Of S.DefinedName)()
        Return names.Elements(Of S.DefinedName)().Where(Function(name) name.LocalSheetId Is Nothing OrElse name.LocalSheetId.Value = sheetIndex)
    End Function
    Public Function GetWorkbookProtection() As S.WorkbookProtection
        Return Document.WorkbookPart.Workbook.WorkbookProtection
    End Function
    Public Function GetSheetProtection(sheetIndex As Integer) As S.SheetProtection
        Return GetWorkSheet(sheetIndex)?.GetFirstChild(Of S.SheetProtection)()
    End Function
    Public Function GetCalculationProperties() As S.CalculationProperties
        Return Document.WorkbookPart.Workbook.CalculationProperties
    End Function
    ''' <summary>The connections of the workbook (its connections part); empty when there are none.</summary>
    Public Function GetConnections() As IEnumerable(Of S.Connection)
        Dim connections As S.Connections = Document.WorkbookPart.ConnectionsPart?.Connections
        If connections Is Nothing Then Return Enumerable.Empty(Of S.Connection)()
        Return connections.Elements(Of S.Connection)()
    End Function
    ''' <summary>The first external link of the workbook's externalReferences, or Nothing.</summary>
    Public Function GetExternalLink() As S.ExternalLink
        Dim reference As S.ExternalReference = Document.WorkbookPart.Workbook.ExternalReferences?.Elements(Of S.ExternalReference)().FirstOrDefault()
        If reference Is Nothing Then Return Nothing
        Return CType(Document.WorkbookPart.GetPartById(reference.Id.Value), ExternalWorkbookPart).ExternalLink
    End Function
    ''' <summary>The first conditionalFormatting element whose range (sqref) is this address (see IsSameRange), or Nothing.</summary>
    Public Function GetConditionalFormatting(sheetIndex As Integer, address As String) As S.ConditionalFormatting
        Return GetConditionalFormattings(sheetIndex)?.FirstOrDefault(Function(formatting) IsSameRange(formatting.SequenceOfReferences?.InnerText, address))
    End Function
    ''' <summary>
    ''' The conditionalFormatting elements of a work sheet (the Office 2010 extension ones are not
    ''' included); Nothing when there is no work sheet at this index.
    ''' </summary>
    Public Function GetConditionalFormattings(sheetIndex As Integer) As IEnumerable(Of S.ConditionalFormatting)
        Return GetWorkSheet(sheetIndex)?.Elements(Of S.ConditionalFormatting)()
    End Function
    ''' <summary>The data validations held in the sheet's Office 2010 extension, or Nothing.</summary>
    Public Function GetX14DataValidations(sheetIndex As Integer) As X14.DataValidations
        Return GetWorkSheet(sheetIndex)?.Descendants(Of X14.DataValidations)().FirstOrDefault()
    End Function
    ''' <summary>
    ''' The timelines (Office 2013 Timeline elements) of the sheet's timeline part at this 0-based
    ''' index, in the order of the sheet's timelineRefs; empty when there is no such part.
    ''' </summary>
    Public Function GetTimelines(sheetIndex As Integer, index As Integer) As IEnumerable(Of OpenXmlElement)
        Dim part As WorksheetPart = GetWorkSheetPart(sheetIndex)
        Dim reference As X15.TimelineReference = part?.Worksheet.Descendants(Of X15.TimelineReference)().ElementAtOrDefault(index)
        If reference Is Nothing Then Return Enumerable.Empty(Of OpenXmlElement)()
        Return CType(part.GetPartById(reference.Id.Value), TimeLinePart).Timelines.Elements(Of X15.Timeline)()
    End Function
    ''' <summary>
    ''' The two-cell anchors of the sheet's drawing in document order; with chartOnly True only those
    ''' whose graphic frame holds a chart.
    ''' </summary>
    Public Function GetTwoCellAncor(sheetIndex As Integer, chartOnly As Boolean) As IEnumerable(Of XDR.TwoCellAnchor)
        Dim drawing As XDR.WorksheetDrawing = GetWorkSheetPart(sheetIndex)?.DrawingsPart?.WorksheetDrawing
        If drawing Is Nothing Then Return Enumerable.Empty(Of XDR.TwoCellAnchor)()
        Return drawing.Elements(Of XDR.TwoCellAnchor)().Where(Function(anchor) Not chartOnly OrElse anchor.Descendants(Of C.ChartReference)().Any())
    End Function
    ''' <summary>The VML drawing parts of a work sheet (form controls, comments); empty when there is no work sheet.</summary>
    Public Function GetVmlDrawingParts(sheetIndex As Integer) As IEnumerable(Of VmlDrawingPart)
        Dim part As WorksheetPart = GetWorkSheetPart(sheetIndex)
        If part Is Nothing Then Return Enumerable.Empty(Of VmlDrawingPart)()
        Return part.VmlDrawingParts
    End Function
    ''' <summary>
    ''' The v:shape at this 0-based index, in document order, in the sheet's legacy drawing (the VML part
    ''' that holds its form controls and comments), or Nothing.
    ''' </summary>
    Public Function GetVmlShape(sheetIndex As Integer, shapeIndex As Integer) As V.Shape
        Dim part As WorksheetPart = GetWorkSheetPart(sheetIndex)
        Dim legacyDrawing As S.LegacyDrawing = part?.Worksheet.GetFirstChild(Of S.LegacyDrawing)()
        If legacyDrawing Is Nothing Then Return Nothing
        Dim text As String
        Using reader As New StreamReader(part.GetPartById(legacyDrawing.Id.Value).GetStream())
            text = reader.ReadToEnd()
        End Using
        ' The part has no typed root in the SDK. Excel writes HTML-style <br> in text boxes, which
        ' is not well-formed XML, so it is closed before parsing.
        Dim root As XElement = XElement.Parse(Regex.Replace(text, "<br\s*>", "<br/>"))
        Dim shape As XElement = root.Descendants(XNamespace.Get("urn:schemas-microsoft-com:vml") + "shape").ElementAtOrDefault(shapeIndex)
        If shape Is Nothing Then Return Nothing
        Return New V.Shape(shape.ToString(SaveOptions.DisableFormatting))
    End Function
    ''' <summary>
    ''' Whether a range list (sqref) names exactly this address. A whole column may be written short
    ''' (D:D, as some tools write it) or in full (D1:D1048576, as Excel writes it); both count as the same.
    ''' </summary>
    Friend Shared Function IsSameRange(sqref As String, address As String) As Boolean
        Return sqref IsNot Nothing AndAlso ExpandColumns(sqref) = ExpandColumns(address)
    End Function
    Private Shared Function ExpandColumns(range As String) As String
        Return Regex.Replace(range, "(?<![\w$])([A-Z]+):([A-Z]+)(?![\w$])", "${1}1:${2}1048576")
    End Function
End Class
