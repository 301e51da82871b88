Imports System.Globalization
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
    ''' <summary>
    ''' The codes of the built-in number formats that a workbook names by id alone (ECMA-376 18.8.30).
    ''' The ids left out depend on the language of Excel and have no fixed code.
    ''' </summary>
    Private Shared ReadOnly BuiltInFormatCodes As New Dictionary(Of UInteger, String) From {
        {0UI, "General"}, {1UI, "0"}, {2UI, "0.00"}, {3UI, "#,##0"}, {4UI, "#,##0.00"},
        {9UI, "0%"}, {10UI, "0.00%"}, {11UI, "0.00E+00"}, {12UI, "# ?/?"}, {13UI, "# ??/??"},
        {14UI, "mm-dd-yy"}, {15UI, "d-mmm-yy"}, {16UI, "d-mmm"}, {17UI, "mmm-yy"},
        {18UI, "h:mm AM/PM"}, {19UI, "h:mm:ss AM/PM"}, {20UI, "h:mm"}, {21UI, "h:mm:ss"},
        {22UI, "m/d/yy h:mm"}, {37UI, "#,##0 ;(#,##0)"}, {38UI, "#,##0 ;[Red](#,##0)"},
        {39UI, "#,##0.00;(#,##0.00)"}, {40UI, "#,##0.00;[Red](#,##0.00)"}, {45UI, "mm:ss"},
        {46UI, "[h]:mm:ss"}, {47UI, "mmss.0"}, {48UI, "##0.0E+0"}, {49UI, "@"}}

    ''' <summary>
    ''' Whether any of the cells (such as "A8") lies inside reference, a list of ranges separated by
    ''' spaces as in a sqref ("A9:A13 C2"). flag is False at every call site and is not read.
    ''' </summary>
    Public Shared Function IsInnerCell(reference As String, cells As List(Of String), flag As Boolean) As Boolean
        Dim ranges As String() = reference.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Return cells.Any(
            Function(cell)
                Dim target = ToCellPosition(cell)
                Return ranges.Any(
                    Function(range)
                        Dim corners As String() = range.Split(":"c)
                        Dim first = ToCellPosition(corners.First())
                        Dim last = ToCellPosition(corners.Last())
                        Return first.Column <= target.Column AndAlso target.Column <= last.Column AndAlso
                            first.Row <= target.Row AndAlso target.Row <= last.Row
                    End Function)
            End Function)
    End Function

    ''' <summary>The 1-based column and row of a cell reference such as "B9" or "$B$9".</summary>
    Private Shared Function ToCellPosition(reference As String) As (Column As Integer, Row As Integer)
        Dim plain As String = reference.Replace("$", String.Empty)
        Dim letters As String = New String(plain.TakeWhile(AddressOf Char.IsLetter).ToArray())
        Return (GetColumnNumberFromLetter(letters), Integer.Parse(plain.Substring(letters.Length), CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' The cell format (the cellXfs entry) in effect at the cell: the cell's own style index; for a
    ''' cell that is not in the file, its row's style where the row has a custom format, else its
    ''' column's style, else the default format 0. Nothing when there is no work sheet at the index.
    ''' flag is False at every call site and is not read.
    ''' </summary>
    Public Function GetCellFormat(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, flag As Boolean) As S.CellFormat
        If GetWorkSheet(sheetIndex) Is Nothing Then Return Nothing
        Dim styleIndex As UInteger
        Dim cell As S.Cell = GetCell(sheetIndex, rowIndex, columnIndex)
        Dim row As S.Row = GetRow(sheetIndex, rowIndex)
        If cell IsNot Nothing Then
            styleIndex = If(cell.StyleIndex?.Value, 0UI)
        ElseIf row?.CustomFormat IsNot Nothing AndAlso row.CustomFormat.Value AndAlso row.StyleIndex IsNot Nothing Then
            styleIndex = row.StyleIndex.Value
        Else
            styleIndex = If(GetColumn(sheetIndex, columnIndex)?.Style?.Value, 0UI)
        End If
        Return GetStyleSheet()?.CellFormats?.Elements(Of S.CellFormat)().ElementAtOrDefault(CInt(styleIndex))
    End Function

    ''' <summary>
    ''' The name of the named cell style that the cell's format is based on, or Nothing.
    ''' </summary>
    Public Function GetCellStyleName(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer) As String
        Dim cellFormat As S.CellFormat = GetCellFormat(sheetIndex, rowIndex, columnIndex, False)
        If cellFormat Is Nothing Then Return Nothing
        Dim formatId As UInteger = If(cellFormat.FormatId?.Value, 0UI)
        Return GetStyleSheet().CellStyles?.Elements(Of S.CellStyle)().FirstOrDefault(Function(style) If(style.FormatId?.Value, 0UI) = formatId)?.Name?.Value
    End Function

    ''' <summary>
    ''' The format (the cellStyleXfs entry) of the named cell style, or Nothing.
    ''' </summary>
    Public Function GetCellStyleFormat(styleName As String) As S.CellFormat
        Dim style As S.CellStyle = GetCellStyle(styleName)
        If style Is Nothing Then Return Nothing
        Return GetStyleSheet().CellStyleFormats?.Elements(Of S.CellFormat)().ElementAtOrDefault(CInt(If(style.FormatId?.Value, 0UI)))
    End Function

    ''' <summary>The named cell style (cellStyle element) with exactly this name, or Nothing.</summary>
    Public Function GetCellStyle(styleName As String) As S.CellStyle
        Return GetStyleSheet()?.CellStyles?.Elements(Of S.CellStyle)().FirstOrDefault(Function(style) style.Name?.Value = styleName)
    End Function

    ''' <summary>
    ''' The number format that the format's numFmtId names: the workbook's numFmt element, or for a
    ''' built-in id a new element with that id and, where the id has a fixed code, its code.
    ''' </summary>
    Public Function GetNumberingFormat(cellFormat As S.CellFormat) As S.NumberingFormat
        If cellFormat Is Nothing Then Return Nothing
        Dim formatId As UInteger = If(cellFormat.NumberFormatId?.Value, 0UI)
        Dim numberingFormat As S.NumberingFormat = GetStyleSheet()?.NumberingFormats?.Elements(Of S.NumberingFormat)().FirstOrDefault(
            Function(format) format.NumberFormatId IsNot Nothing AndAlso format.NumberFormatId.Value = formatId)
        If numberingFormat IsNot Nothing Then Return numberingFormat
        numberingFormat = New S.NumberingFormat With {.NumberFormatId = formatId}
        Dim code As String = Nothing
        If BuiltInFormatCodes.TryGetValue(formatId, code) Then numberingFormat.FormatCode = code
        Return numberingFormat
    End Function

    ''' <summary>The differential format (dxf) at the 0-based position, or Nothing.</summary>
    Public Function GetDifferentialFormat(formatId As Integer) As S.DifferentialFormat
        Return GetStyleSheet()?.DifferentialFormats?.Elements(Of S.DifferentialFormat)().ElementAtOrDefault(formatId)
    End Function

    ''' <summary>
    ''' The text that the cell holds: a shared or inline string resolved (without its phonetic
    ''' reading), else its value as stored, for a formula its cached result. Empty for a missing cell.
    ''' </summary>
    Friend Function GetCellText(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer) As String
        Dim cell As S.Cell = GetCell(sheetIndex, rowIndex, columnIndex)
        If cell Is Nothing Then Return String.Empty
        Select Case If(cell.DataType?.Value, S.CellValues.Number)
            Case S.CellValues.SharedString
                Dim sharedStrings As S.SharedStringTable = Document.WorkbookPart.SharedStringTablePart?.SharedStringTable
                Return GetStringItemText(sharedStrings?.Elements(Of S.SharedStringItem)().ElementAtOrDefault(Integer.Parse(cell.CellValue.Text, CultureInfo.InvariantCulture)))
            Case S.CellValues.InlineString
                Return GetStringItemText(cell.InlineString)
            Case Else
                Return If(cell.CellValue?.Text, String.Empty)
        End Select
    End Function

    ''' <summary>The text of a string item: its own text or its runs, leaving out phonetic runs.</summary>
    Private Shared Function GetStringItemText(item As OpenXmlElement) As String
        If item Is Nothing Then Return String.Empty
        Return String.Concat(item.ChildElements.Select(
            Function(child)
                If TypeOf child Is S.Text Then Return DirectCast(child, S.Text).Text
                If TypeOf child Is S.Run Then Return DirectCast(child, S.Run).Text?.Text
                Return String.Empty
            End Function))
    End Function

    ''' <summary>
    ''' The cell's text as it is shown: a number, or a string with a text section in its format,
    ''' formatted with the cell's number format in the given culture; TRUE or FALSE for a flag.
    ''' Empty for a missing cell.
    ''' </summary>
    Friend Function GetCellShownText(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, culture As CultureInfo) As String
        Dim cell As S.Cell = GetCell(sheetIndex, rowIndex, columnIndex)
        If cell Is Nothing Then Return String.Empty
        Dim text As String = GetCellText(sheetIndex, rowIndex, columnIndex)
        Dim value As Object = text
        Select Case If(cell.DataType?.Value, S.CellValues.Number)
            Case S.CellValues.Number
                Dim number As Double
                If Not Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return text
                value = number
            Case S.CellValues.Boolean
                Return If(text = "1", "TRUE", "FALSE")
            Case S.CellValues.Error
                Return text
        End Select
        Dim formatCode As String = GetNumberingFormat(GetCellFormat(sheetIndex, rowIndex, columnIndex, False))?.FormatCode?.Value
        Dim format As New ExcelNumberFormat.NumberFormat(If(formatCode, "General"))
        Return If(format.IsValid, format.Format(value, culture), text)
    End Function

    ''' <summary>
    ''' The cached result stored with the cell's formula (as GetCellText gives it), or Nothing when
    ''' the cell holds no formula.
    ''' </summary>
    Friend Function GetCellCachedValue(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer) As String
        If GetCell(sheetIndex, rowIndex, columnIndex)?.CellFormula Is Nothing Then Return Nothing
        Return GetCellText(sheetIndex, rowIndex, columnIndex)
    End Function
End Class
