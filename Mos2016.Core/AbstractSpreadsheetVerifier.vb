Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports X15 = DocumentFormat.OpenXml.Office2013.Excel
Imports VS = DocumentFormat.OpenXml.Vml.Spreadsheet

''' <summary>
''' Base of the task graders: VerifyInner compares the learner's workbook (WorkDocument) with the
''' model answer (AnswerDocument) through the helpers below.
''' </summary>
Public MustInherit Class AbstractSpreadsheetVerifier
    Protected Sub New()
    End Sub
    Public Enum SheetIndexType
        OPEN_XML
        Index
        Work
        Answer
        WorkAndAnswer
        CurrentCulture
    End Enum
    Private _workOfficeDocument As ClosedXML.Excel.XLWorkbook

    ''' <summary>
    ''' Grades the task: VerifyInner, and VerifyInnerMistake too in practice or where
    ''' IsNeedMistakeCheckAtReal is True.
    ''' </summary>
    Friend Function Verify(work As SpreadsheetDocument, answer As SpreadsheetDocument, manager As Excel16Manager, testMode As TestMode, task As TaskRow) As Boolean
        _WorkDocument = work
        _AnswerDocument = answer
        _WorkOfficeManager = manager
        _Mode = testMode
        _TaskRow = task
        Try
            If Not VerifyInner() Then Return False
            If testMode = TestMode.WORK OrElse IsNeedMistakeCheckAtReal Then Return VerifyInnerMistake()
            Return True
        Finally
            _workOfficeDocument?.Dispose()
        End Try
    End Function

    Protected MustOverride Function VerifyInner() As Boolean
    Protected Overridable Function VerifyInnerMistake() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' In a real exam VerifyInnerMistake counts only where a verifier turns this on.
    ''' </summary>
    Protected Overridable ReadOnly Property IsNeedMistakeCheckAtReal As Boolean
        Get
            Return False
        End Get
    End Property
    Protected ReadOnly Property WorkDocument As SpreadsheetDocument
    Protected ReadOnly Property AnswerDocument As SpreadsheetDocument
    ''' <summary>
    ''' The ClosedXML view of the work workbook, loaded when a verifier first reads it.
    ''' </summary>
    Protected ReadOnly Property WorkOfficeDocument As ClosedXML.Excel.XLWorkbook
        Get
            If _workOfficeDocument Is Nothing Then _workOfficeDocument = New ClosedXML.Excel.XLWorkbook(WorkDocument.File.FullName)
            Return _workOfficeDocument
        End Get
    End Property
    Protected ReadOnly Property WorkOfficeManager As Excel16Manager
    Protected ReadOnly Property Mode As TestMode
    Protected ReadOnly Property TaskRow As TaskRow
    Protected Function IsExistEither(work As Object, answer As Object) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameVal_OpenXmlSimpleType(Of T As OpenXmlSimpleType)(work As T, answer As T, expected As T) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameVal_OpenXmlLeafElement(Of T As OpenXmlLeafElement)(work As T, answer As T) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameBooleanTypeVal(work As C.BooleanType, answer As C.BooleanType) As Boolean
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
    Protected Function IsSamePivotTableDefinition(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotTableDefinition_PivotFields(work As S.PivotTableDefinition, answer As S.PivotTableDefinition, flag As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotTableDefinition_RowItems(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotTableDefinition_Location(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotTableDefinition_DataFields(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotTableDefinitionOnlySelfAttribute(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotTablePart(work As PivotTablePart, answer As PivotTablePart) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotCacheDefinition(work As S.PivotCacheDefinition, answer As S.PivotCacheDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotCacheDefinition_CacheSource(work As S.PivotCacheDefinition, answer As S.PivotCacheDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotCacheDefinition_CacheFields(work As S.PivotCacheDefinition, answer As S.PivotCacheDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotCacheDefinitionOnlySelfAttribute(work As S.PivotCacheDefinition, answer As S.PivotCacheDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCacheField(work As S.CacheField, answer As S.CacheField) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameBarChart(work As C.BarChart, answer As C.BarChart) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameLineChart(work As C.LineChart, answer As C.LineChart) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameAreaChart(work As C.AreaChart, answer As C.AreaChart) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameGraphTitle(work As C.Chart, answer As C.Chart) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCategoryAxis(work As C.CategoryAxis, answer As C.CategoryAxis) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameValueAxis(work As C.ValueAxis, answer As C.ValueAxis) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameLegend(work As C.Legend, answer As C.Legend) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameTrendLine(work As C.Trendline, answer As C.Trendline) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
