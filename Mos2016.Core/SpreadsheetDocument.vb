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
Partial Public Class SpreadsheetDocument
    Implements IDisposable

    ''' <summary>
    ''' Opens a copy of the file in memory, read-only, so that the file stays free for the learner
    ''' and the next run; the package's failure to open a broken file comes through.
    ''' </summary>
    Public Sub New(file As FileInfo)
        Me.File = file
        Document = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(New MemoryStream(IO.File.ReadAllBytes(file.FullName)), False)
    End Sub

    Public ReadOnly Property File As FileInfo
    Public ReadOnly Property Document As DocumentFormat.OpenXml.Packaging.SpreadsheetDocument

    Public Sub Dispose() Implements IDisposable.Dispose
        Document.Dispose()
    End Sub

    ''' <summary>The 1-based column number of a column letter: A is 1.</summary>
    Public Shared Function GetColumnNumberFromLetter(columnLetter As String) As Integer
        Dim number As Integer = 0
        For Each letter As Char In columnLetter.ToUpperInvariant()
            number = number * 26 + (AscW(letter) - AscW("A"c) + 1)
        Next
        Return number
    End Function
    Public Shared Function GetColumnLetterFromNumber(columnNumber As Integer) As String
        Dim letters As String = String.Empty
        While columnNumber > 0
            columnNumber -= 1
            letters = ChrW(AscW("A"c) + columnNumber Mod 26) & letters
            columnNumber \= 26
        End While
        Return letters
    End Function
    ''' <summary>The 0-based index of the sheet with exactly this name, or -1.</summary>
    Public Function GetSheetIndex(sheetName As String) As Integer
        Return GetSheetNames().ToList().IndexOf(sheetName)
    End Function
    Public Function GetSheets() As IEnumerable(Of S.Sheet)
        Return Document.WorkbookPart.Workbook.Sheets.Elements(Of S.Sheet)()
    End Function
    Public Function GetSheetNames() As IEnumerable(Of String)
        Return GetSheets().Select(Function(sheet) sheet.Name.Value)
    End Function
    Public Function GetWorkSheet(sheetIndex As Integer) As S.Worksheet
        Return GetWorkSheetPart(sheetIndex)?.Worksheet
    End Function
    ''' <summary>The part of a work sheet; Nothing for a chart sheet or an index out of range.</summary>
    Public Function GetWorkSheetPart(sheetIndex As Integer) As WorksheetPart
        Dim sheet As S.Sheet = GetSheets().ElementAtOrDefault(sheetIndex)
        If sheet Is Nothing OrElse sheetIndex < 0 Then Return Nothing
        Return TryCast(Document.WorkbookPart.GetPartById(sheet.Id.Value), WorksheetPart)
    End Function
    Public Function GetRow(sheetIndex As Integer, rowIndex As Integer) As S.Row
        Return GetWorkSheet(sheetIndex)?.GetFirstChild(Of S.SheetData)()?.Elements(Of S.Row)().FirstOrDefault(Function(row) row.RowIndex IsNot Nothing AndAlso row.RowIndex.Value = rowIndex)
    End Function
    ''' <summary>The col element that covers the 1-based column, or Nothing.</summary>
    Public Function GetColumn(sheetIndex As Integer, columnIndex As Integer) As S.Column
        Return GetWorkSheet(sheetIndex)?.Descendants(Of S.Column)().FirstOrDefault(Function(column) column.Min.Value <= columnIndex AndAlso columnIndex <= column.Max.Value)
    End Function
    ''' <summary>The cell at the 1-based row and column, or Nothing.</summary>
    Public Function GetCell(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer) As S.Cell
        Dim reference As String = GetColumnLetterFromNumber(columnIndex) & rowIndex
        Return GetRow(sheetIndex, rowIndex)?.Elements(Of S.Cell)().FirstOrDefault(Function(cell) cell.CellReference?.Value = reference)
    End Function
    Public Function GetStyleSheet() As S.Stylesheet
        Return Document.WorkbookPart.WorkbookStylesPart?.Stylesheet
    End Function
End Class
