Imports System.Globalization
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports X15 = DocumentFormat.OpenXml.Office2013.Excel
Imports VS = DocumentFormat.OpenXml.Vml.Spreadsheet

''' <summary>
''' The generic comparisons, and the helpers that compare cells: text, values, formulas, styles, fonts and fills.
''' </summary>
''' <remarks>
''' Sheet indexes are 0-based, as GetSheetIndex gives them; rows and columns are 1-based. Where a
''' helper takes a work and an answer index, each names a sheet of its own workbook whatever the
''' SheetIndexType. Where it takes one index, that is the work's, and the answer's sheet is the one
''' with the same name.
''' </remarks>
Partial Public MustInherit Class AbstractSpreadsheetVerifier

    ''' <summary>True when exactly one of the two is Nothing: something exists on one side only.</summary>
    Protected Function IsExistEither(work As Object, answer As Object) As Boolean
        Return (work Is Nothing) Xor (answer Is Nothing)
    End Function

    ''' <summary>
    ''' Two attribute values agree when both are absent or both have the same text. expected is
    ''' Nothing at every call site and is not read.
    ''' </summary>
    Protected Function IsSameVal_OpenXmlSimpleType(Of T As OpenXmlSimpleType)(work As T, answer As T, expected As T) As Boolean
        If work Is Nothing OrElse answer Is Nothing Then Return work Is Nothing AndAlso answer Is Nothing
        Return work.InnerText = answer.InnerText
    End Function

    ''' <summary>
    ''' Two leaf elements (such as a chart's axis id or bar direction) agree when both are absent, or
    ''' when they have the same attributes (such as val) and the same text.
    ''' </summary>
    Protected Function IsSameVal_OpenXmlLeafElement(Of T As OpenXmlLeafElement)(work As T, answer As T) As Boolean
        If work Is Nothing OrElse answer Is Nothing Then Return work Is Nothing AndAlso answer Is Nothing
        Return IsSameAttributeSet(work, answer) AndAlso work.InnerText = answer.InnerText
    End Function

    Protected Function IsSameString(workSheetIndex As Integer, answerSheetIndex As Integer, rowIndex As Integer, columnLetter As String, type As SheetIndexType) As Boolean
        Return IsSameString(workSheetIndex, answerSheetIndex, rowIndex, SpreadsheetDocument.GetColumnNumberFromLetter(columnLetter), type)
    End Function

    ''' <summary>
    ''' Compares the cell's text in the two sheets. CurrentCulture compares the shown text, each cell
    ''' formatted with its own number format in the current culture; every other type compares the
    ''' text that the cells hold (strings resolved, other values as stored). A missing cell has empty text.
    ''' </summary>
    Protected Function IsSameString(workSheetIndex As Integer, answerSheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, type As SheetIndexType) As Boolean
        If type = SheetIndexType.CurrentCulture Then
            Return WorkDocument.GetCellShownText(workSheetIndex, rowIndex, columnIndex, CultureInfo.CurrentCulture) =
                AnswerDocument.GetCellShownText(answerSheetIndex, rowIndex, columnIndex, CultureInfo.CurrentCulture)
        End If
        Return WorkDocument.GetCellText(workSheetIndex, rowIndex, columnIndex) = AnswerDocument.GetCellText(answerSheetIndex, rowIndex, columnIndex)
    End Function

    ''' <summary>
    ''' As the two-index form, with the answer's sheet found by the name of the work's sheet. False
    ''' when the work has no sheet at the index.
    ''' </summary>
    Protected Function IsSameString(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, type As SheetIndexType) As Boolean
        If sheetIndex < 0 Then Return False
        Return IsSameString(sheetIndex, AnswerSheetIndexOf(sheetIndex), rowIndex, columnIndex, type)
    End Function

    ''' <summary>Compares the text that the cell holds on the sheet of this name in each workbook.</summary>
    Protected Function IsSameString(sheetName As String, rowIndex As Integer, columnIndex As Integer) As Boolean
        Return IsSameString(WorkDocument.GetSheetIndex(sheetName), AnswerDocument.GetSheetIndex(sheetName), rowIndex, columnIndex, SheetIndexType.Index)
    End Function

    Protected Function IsSameString(sheetName As String, rowIndex As Integer, columnLetter As String) As Boolean
        Return IsSameString(sheetName, rowIndex, SpreadsheetDocument.GetColumnNumberFromLetter(columnLetter))
    End Function

    ''' <summary>
    ''' Compares the cached results of the cell's formulas: the same when neither cell holds a formula,
    ''' or both do and their stored results agree (numbers by value). A typed value therefore differs
    ''' from a formula that shows it. type does not change the comparison.
    ''' </summary>
    Protected Function IsSameValueCached(workSheetIndex As Integer, answerSheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, type As SheetIndexType) As Boolean
        Dim workValue As String = WorkDocument.GetCellCachedValue(workSheetIndex, rowIndex, columnIndex)
        Dim answerValue As String = AnswerDocument.GetCellCachedValue(answerSheetIndex, rowIndex, columnIndex)
        If workValue Is Nothing OrElse answerValue Is Nothing Then Return workValue Is Nothing AndAlso answerValue Is Nothing
        Dim workNumber, answerNumber As Double
        If Double.TryParse(workValue, NumberStyles.Float, CultureInfo.InvariantCulture, workNumber) AndAlso
            Double.TryParse(answerValue, NumberStyles.Float, CultureInfo.InvariantCulture, answerNumber) Then Return workNumber = answerNumber
        Return workValue = answerValue
    End Function

    ''' <summary>
    ''' The work cell's formula passes when it is one of the expected formulas or the same as the
    ''' answer's cell. Formulas are read as ClosedXML's FormulaA1 gives them (no "=", a shared formula
    ''' written out for its own cell, an array formula in braces) and compared with spaces removed.
    ''' A cell without a formula matches an answer cell without one. An empty or Nothing list leaves
    ''' the answer alone to decide.
    ''' </summary>
    Protected Function IsSameFormulaA1(workSheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, answerSheetIndex As Integer, expectedFormulaList As List(Of String)) As Boolean
        Dim workFormula As String = GetCellFormulaA1(WorkOfficeDocument, WorkDocument, workSheetIndex, rowIndex, columnIndex)
        If IsListedFormula(workFormula, expectedFormulaList) Then Return True
        Return answerSheetIndex >= 0 AndAlso workFormula = GetCellFormulaA1(AnswerOfficeDocument, AnswerDocument, answerSheetIndex, rowIndex, columnIndex)
    End Function

    Protected Function IsSameFormulaA1(workSheetIndex As Integer, rowIndex As Integer, columnLetter As String, answerSheetIndex As Integer, expectedFormulaList As List(Of String)) As Boolean
        Return IsSameFormulaA1(workSheetIndex, rowIndex, SpreadsheetDocument.GetColumnNumberFromLetter(columnLetter), answerSheetIndex, expectedFormulaList)
    End Function

    ''' <summary>
    ''' With a list, the work cell's formula must be one of the list, and the answer is not read;
    ''' with Nothing, it must be the same as the answer's cell on the sheet of the same name. False
    ''' when the work has no sheet at the index. Formulas are compared as in the other forms.
    ''' </summary>
    Protected Function IsSameFormulaA1(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, expectedFormulaList As List(Of String), type As SheetIndexType) As Boolean
        If sheetIndex < 0 Then Return False
        If expectedFormulaList IsNot Nothing Then Return IsListedFormula(GetCellFormulaA1(WorkOfficeDocument, WorkDocument, sheetIndex, rowIndex, columnIndex), expectedFormulaList)
        Return IsSameFormulaA1(sheetIndex, rowIndex, columnIndex, AnswerSheetIndexOf(sheetIndex), Nothing)
    End Function

    ''' <summary>
    ''' Compares the formatting in effect at the cell, each side resolved in its own workbook's
    ''' stylesheet: number format, font, fill, border, alignment and protection. A work number format
    ''' whose code is in expectedNumberFormats passes as well. flag is False at every call site and is
    ''' not read.
    ''' </summary>
    Protected Function IsSameCellStyle(workSheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, answerSheetIndex As Integer, Optional expectedNumberFormats As List(Of String) = Nothing, Optional flag As Boolean = False) As Boolean
        Dim workFormat As S.CellFormat = WorkDocument.GetCellFormat(workSheetIndex, rowIndex, columnIndex, False)
        Dim answerFormat As S.CellFormat = AnswerDocument.GetCellFormat(answerSheetIndex, rowIndex, columnIndex, False)
        If workFormat Is Nothing OrElse answerFormat Is Nothing Then Return workFormat Is Nothing AndAlso answerFormat Is Nothing
        Return IsSameFormatting(workFormat, answerFormat, expectedNumberFormats)
    End Function

    ''' <summary>Compares the fill in effect at the cell, each side from its own workbook's stylesheet.</summary>
    Protected Function IsSameCellFill(workSheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, answerSheetIndex As Integer) As Boolean
        Dim workFormat As S.CellFormat = WorkDocument.GetCellFormat(workSheetIndex, rowIndex, columnIndex, False)
        Dim answerFormat As S.CellFormat = AnswerDocument.GetCellFormat(answerSheetIndex, rowIndex, columnIndex, False)
        If workFormat Is Nothing OrElse answerFormat Is Nothing Then Return workFormat Is Nothing AndAlso answerFormat Is Nothing
        Return IsSameFill(GetStyleItem(Of S.Fill)(WorkDocument.GetStyleSheet().Fills, workFormat.FillId),
                          GetStyleItem(Of S.Fill)(AnswerDocument.GetStyleSheet().Fills, answerFormat.FillId))
    End Function

    ''' <summary>
    ''' Compares two named cell styles (work's from the work workbook, answer's from the answer's) in
    ''' full: built-in id, the parts the style includes (its apply flags) and the formatting of its
    ''' format, as IsSameCellStyle compares a cell's. Two missing styles agree.
    ''' </summary>
    Protected Function IsSameCellStyleFull(work As S.CellStyle, answer As S.CellStyle) As Boolean
        If work Is Nothing OrElse answer Is Nothing Then Return work Is Nothing AndAlso answer Is Nothing
        If Not IsSameVal_OpenXmlSimpleType(work.BuiltinId, answer.BuiltinId, Nothing) Then Return False
        Dim workFormat As S.CellFormat = GetStyleItem(Of S.CellFormat)(WorkDocument.GetStyleSheet().CellStyleFormats, work.FormatId)
        Dim answerFormat As S.CellFormat = GetStyleItem(Of S.CellFormat)(AnswerDocument.GetStyleSheet().CellStyleFormats, answer.FormatId)
        If workFormat Is Nothing OrElse answerFormat Is Nothing Then Return workFormat Is Nothing AndAlso answerFormat Is Nothing
        Return IsSameVal_OpenXmlSimpleType(workFormat.ApplyNumberFormat, answerFormat.ApplyNumberFormat, Nothing) AndAlso
            IsSameVal_OpenXmlSimpleType(workFormat.ApplyFont, answerFormat.ApplyFont, Nothing) AndAlso
            IsSameVal_OpenXmlSimpleType(workFormat.ApplyFill, answerFormat.ApplyFill, Nothing) AndAlso
            IsSameVal_OpenXmlSimpleType(workFormat.ApplyBorder, answerFormat.ApplyBorder, Nothing) AndAlso
            IsSameVal_OpenXmlSimpleType(workFormat.ApplyAlignment, answerFormat.ApplyAlignment, Nothing) AndAlso
            IsSameVal_OpenXmlSimpleType(workFormat.ApplyProtection, answerFormat.ApplyProtection, Nothing) AndAlso
            IsSameFormatting(workFormat, answerFormat, Nothing)
    End Function

    ''' <summary>
    ''' Two number formats agree when both are Nothing, or by format code where both have one (so a
    ''' workbook's own id does not matter), else by id.
    ''' </summary>
    Protected Function IsSameNumberingFormat(work As S.NumberingFormat, answer As S.NumberingFormat) As Boolean
        If work Is Nothing OrElse answer Is Nothing Then Return work Is Nothing AndAlso answer Is Nothing
        If work.FormatCode IsNot Nothing AndAlso answer.FormatCode IsNot Nothing Then Return work.FormatCode.Value = answer.FormatCode.Value
        Return If(work.NumberFormatId?.Value, 0UI) = If(answer.NumberFormatId?.Value, 0UI)
    End Function

    ''' <summary>Whether both fonts are bold or neither is; a missing font is plain.</summary>
    Protected Function IsSameCellFontBold(work As S.Font, answer As S.Font) As Boolean
        Return IsFontFlagOn(work?.Bold) = IsFontFlagOn(answer?.Bold)
    End Function

    Protected Function IsSameCellFontItalic(work As S.Font, answer As S.Font) As Boolean
        Return IsFontFlagOn(work?.Italic) = IsFontFlagOn(answer?.Italic)
    End Function

    ''' <summary>Whether both fonts have the same kind of underline (a u element without val is single).</summary>
    Protected Function IsSameCellFontUnderLine(work As S.Font, answer As S.Font) As Boolean
        Return GetUnderlineKind(work) = GetUnderlineKind(answer)
    End Function

    ''' <summary>Whether both fonts state the same size, or neither states one.</summary>
    Protected Function IsSameCellFontSize(work As S.Font, answer As S.Font) As Boolean
        Return Nullable.Equals(work?.FontSize?.Val?.Value, answer?.FontSize?.Val?.Value)
    End Function

    ''' <summary>Whether both fonts state the same colour (rgb, theme and tint, indexed or auto), or neither states one.</summary>
    Protected Function IsSameCellFontColor(work As S.Font, answer As S.Font) As Boolean
        Return IsSameStyleElement(work?.Color, answer?.Color)
    End Function

    ''' <summary>
    ''' Two fills agree when their pattern or gradient and its colours are the same; a missing fill is
    ''' an empty one.
    ''' </summary>
    Protected Function IsSameFill(work As S.Fill, answer As S.Fill) As Boolean
        Return IsSameStyleElement(work, answer)
    End Function

    ''' <summary>
    ''' The model answer opened with ClosedXML on first use, so that its formulas are read the same
    ''' way as the work's through WorkOfficeDocument. ClosedXML keeps no file open once it has loaded.
    ''' </summary>
    Private ReadOnly Property AnswerOfficeDocument As ClosedXML.Excel.XLWorkbook
        Get
            If _answerOfficeDocument Is Nothing Then _answerOfficeDocument = New ClosedXML.Excel.XLWorkbook(AnswerDocument.File.FullName)
            Return _answerOfficeDocument
        End Get
    End Property

    ''' <summary>The answer's index of the sheet with the name of the work's sheet at workSheetIndex, or -1.</summary>
    Private Function AnswerSheetIndexOf(workSheetIndex As Integer) As Integer
        Dim sheetName As String = WorkDocument.GetSheetNames().ElementAtOrDefault(workSheetIndex)
        Return If(sheetName Is Nothing, -1, AnswerDocument.GetSheetIndex(sheetName))
    End Function

    ''' <summary>
    ''' The cell's formula as ClosedXML's FormulaA1 gives it, spaces removed; empty when the cell
    ''' holds none or the sheet is missing. The sheet is found by name, as ClosedXML leaves chart
    ''' sheets out of its numbering.
    ''' </summary>
    Private Shared Function GetCellFormulaA1(book As ClosedXML.Excel.XLWorkbook, document As SpreadsheetDocument, sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer) As String
        Dim sheetName As String = document.GetSheetNames().ElementAtOrDefault(sheetIndex)
        Dim sheet As ClosedXML.Excel.IXLWorksheet = Nothing
        If sheetName Is Nothing OrElse Not book.TryGetWorksheet(sheetName, sheet) Then Return String.Empty
        Return sheet.Cell(rowIndex, columnIndex).FormulaA1.Replace(" ", String.Empty)
    End Function

    Private Shared Function IsListedFormula(formula As String, expectedFormulaList As List(Of String)) As Boolean
        Return formula <> String.Empty AndAlso expectedFormulaList IsNot Nothing AndAlso
            expectedFormulaList.Any(Function(expected) expected.Replace(" ", String.Empty) = formula)
    End Function

    ''' <summary>
    ''' Compares two formats (cellXfs or cellStyleXfs entries), the work's resolved in the work's
    ''' stylesheet and the answer's in the answer's.
    ''' </summary>
    Private Function IsSameFormatting(workFormat As S.CellFormat, answerFormat As S.CellFormat, expectedNumberFormats As List(Of String)) As Boolean
        Dim workStyles As S.Stylesheet = WorkDocument.GetStyleSheet()
        Dim answerStyles As S.Stylesheet = AnswerDocument.GetStyleSheet()
        Dim workNumberingFormat As S.NumberingFormat = WorkDocument.GetNumberingFormat(workFormat)
        Dim workCode As String = workNumberingFormat.FormatCode?.Value
        If Not IsSameNumberingFormat(workNumberingFormat, AnswerDocument.GetNumberingFormat(answerFormat)) AndAlso
            Not (expectedNumberFormats IsNot Nothing AndAlso workCode IsNot Nothing AndAlso expectedNumberFormats.Contains(workCode)) Then Return False
        Dim workFont As S.Font = GetStyleItem(Of S.Font)(workStyles.Fonts, workFormat.FontId)
        Dim answerFont As S.Font = GetStyleItem(Of S.Font)(answerStyles.Fonts, answerFormat.FontId)
        Return IsSameCellFontBold(workFont, answerFont) AndAlso IsSameCellFontItalic(workFont, answerFont) AndAlso
            IsSameCellFontUnderLine(workFont, answerFont) AndAlso IsSameCellFontSize(workFont, answerFont) AndAlso
            IsSameCellFontColor(workFont, answerFont) AndAlso IsFontFlagOn(workFont?.Strike) = IsFontFlagOn(answerFont?.Strike) AndAlso
            workFont?.FontName?.Val?.Value = answerFont?.FontName?.Val?.Value AndAlso
            IsSameStyleElement(workFont?.VerticalTextAlignment, answerFont?.VerticalTextAlignment) AndAlso
            IsSameFill(GetStyleItem(Of S.Fill)(workStyles.Fills, workFormat.FillId), GetStyleItem(Of S.Fill)(answerStyles.Fills, answerFormat.FillId)) AndAlso
            IsSameStyleElement(GetStyleItem(Of S.Border)(workStyles.Borders, workFormat.BorderId), GetStyleItem(Of S.Border)(answerStyles.Borders, answerFormat.BorderId)) AndAlso
            IsSameStyleElement(workFormat.Alignment, answerFormat.Alignment) AndAlso
            IsSameStyleElement(workFormat.Protection, answerFormat.Protection)
    End Function

    ''' <summary>The item of a stylesheet list (fonts, fills, borders, cellStyleXfs) at a 0-based id; a missing id is 0.</summary>
    Private Shared Function GetStyleItem(Of T As OpenXmlElement)(items As OpenXmlElement, id As UInt32Value) As T
        Return items?.Elements(Of T)().ElementAtOrDefault(CInt(If(id?.Value, 0UI)))
    End Function

    ''' <summary>Whether a font flag such as b or i is on: present, with no val or a true one.</summary>
    Private Shared Function IsFontFlagOn(flag As S.BooleanPropertyType) As Boolean
        Return flag IsNot Nothing AndAlso (flag.Val Is Nothing OrElse flag.Val.Value)
    End Function

    Private Shared Function GetUnderlineKind(font As S.Font) As String
        If font?.Underline Is Nothing Then Return "none"
        Return If(font.Underline.Val?.InnerText, "single")
    End Function

    ''' <summary>
    ''' Compares two stylesheet elements by their attributes and their children, matched by name and
    ''' order. A missing element counts as an empty one, as a missing border side or alignment means
    ''' the default.
    ''' </summary>
    Private Shared Function IsSameStyleElement(work As OpenXmlElement, answer As OpenXmlElement) As Boolean
        If Not IsSameAttributeSet(work, answer) Then Return False
        Dim workChildren As List(Of OpenXmlElement) = If(work?.ChildElements.ToList(), New List(Of OpenXmlElement))
        Dim answerChildren As List(Of OpenXmlElement) = If(answer?.ChildElements.ToList(), New List(Of OpenXmlElement))
        For Each name As String In workChildren.Concat(answerChildren).Select(Function(child) child.LocalName).Distinct()
            Dim workNamed As List(Of OpenXmlElement) = workChildren.Where(Function(child) child.LocalName = name).ToList()
            Dim answerNamed As List(Of OpenXmlElement) = answerChildren.Where(Function(child) child.LocalName = name).ToList()
            For index As Integer = 0 To System.Math.Max(workNamed.Count, answerNamed.Count) - 1
                If Not IsSameStyleElement(workNamed.ElementAtOrDefault(index), answerNamed.ElementAtOrDefault(index)) Then Return False
            Next
        Next
        Return True
    End Function

    ''' <summary>Whether two elements have the same attributes with the same values, in any order; Nothing has none.</summary>
    Private Shared Function IsSameAttributeSet(work As OpenXmlElement, answer As OpenXmlElement) As Boolean
        Dim workAttributes As IList(Of OpenXmlAttribute) = If(work?.GetAttributes(), New List(Of OpenXmlAttribute))
        Dim answerAttributes As IList(Of OpenXmlAttribute) = If(answer?.GetAttributes(), New List(Of OpenXmlAttribute))
        Return workAttributes.Count = answerAttributes.Count AndAlso workAttributes.All(
            Function(attribute) answerAttributes.Any(
                Function(other) other.LocalName = attribute.LocalName AndAlso other.NamespaceUri = attribute.NamespaceUri AndAlso other.Value = attribute.Value))
    End Function
End Class
