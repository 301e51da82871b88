Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports X15 = DocumentFormat.OpenXml.Office2013.Excel
Imports VS = DocumentFormat.OpenXml.Vml.Spreadsheet

''' <summary>
''' The helpers that compare sheet and workbook parts: conditional formatting, validation, protection, filters, scenarios, watches, themes, tables, timelines and form controls.
''' </summary>
Partial Public MustInherit Class AbstractSpreadsheetVerifier
    Protected Function IsSameConditionalFormatting(workSheetIndex As Integer, address As String, answerSheetIndex As Integer, expectedFormulaList As List(Of String)) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameConditionalFormatting(sheetIndex As Integer, address As String, expectedFormulaList As List(Of String)) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameConditionalFormattingPriority(workSheetIndex As Integer, answerSheetIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameDataValidation(sheetName As String, address As String) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameX14DataValidation(sheetName As String, address As String) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameProtectedRanges(sheetName As String) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameSheetProtection(work As S.SheetProtection, answer As S.SheetProtection) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameAutoFilter(workSheetIndex As Integer, answerSheetIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameScenarios(workSheetIndex As Integer, answerSheetIndex As Integer) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCellWathes(sheetName As String) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameWorkBookColorTheme(flag As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameWorkBookFontTheme() As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameTableReference(work As S.Table, answer As S.Table) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameTableStyle(work As S.Table, answer As S.Table) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameDataReference(work As S.DataReference, answer As S.DataReference) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameTimeLine(work As X15.Timeline, answer As X15.Timeline) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameVmlClientData(work As VS.ClientData, answer As VS.ClientData) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameAnchor(work As VS.Anchor, answer As VS.Anchor) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
