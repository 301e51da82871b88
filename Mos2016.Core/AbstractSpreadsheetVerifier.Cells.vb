Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports X15 = DocumentFormat.OpenXml.Office2013.Excel
Imports VS = DocumentFormat.OpenXml.Vml.Spreadsheet

''' <summary>
''' The helpers that compare generic comparisons, and cells: text, values, formulas, styles, fonts and fills.
''' </summary>
Partial Public MustInherit Class AbstractSpreadsheetVerifier
    Protected Function IsExistEither(work As Object, answer As Object) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameVal_OpenXmlSimpleType(Of T As OpenXmlSimpleType)(work As T, answer As T, expected As T) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameVal_OpenXmlLeafElement(Of T As OpenXmlLeafElement)(work As T, answer As T) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameString(workSheetIndex As Integer, answerSheetIndex As Integer, rowIndex As Integer, columnLetter As String, type As SheetIndexType) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameString(workSheetIndex As Integer, answerSheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, type As SheetIndexType) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameString(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, type As SheetIndexType) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameString(sheetName As String, rowIndex As Integer, columnIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameString(sheetName As String, rowIndex As Integer, columnLetter As String) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameValueCached(workSheetIndex As Integer, answerSheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, type As SheetIndexType) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameFormulaA1(workSheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, answerSheetIndex As Integer, expectedFormulaList As List(Of String)) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameFormulaA1(workSheetIndex As Integer, rowIndex As Integer, columnLetter As String, answerSheetIndex As Integer, expectedFormulaList As List(Of String)) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameFormulaA1(sheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, expectedFormulaList As List(Of String), type As SheetIndexType) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCellStyle(workSheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, answerSheetIndex As Integer, Optional expectedNumberFormats As List(Of String) = Nothing, Optional flag As Boolean = False) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCellFill(workSheetIndex As Integer, rowIndex As Integer, columnIndex As Integer, answerSheetIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCellStyleFull(work As S.CellStyle, answer As S.CellStyle) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameNumberingFormat(work As S.NumberingFormat, answer As S.NumberingFormat) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCellFontBold(work As S.Font, answer As S.Font) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCellFontItalic(work As S.Font, answer As S.Font) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCellFontUnderLine(work As S.Font, answer As S.Font) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCellFontSize(work As S.Font, answer As S.Font) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCellFontColor(work As S.Font, answer As S.Font) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameFill(work As S.Fill, answer As S.Fill) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
