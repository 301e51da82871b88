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
Partial Public MustInherit Class AbstractSpreadsheetVerifier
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
    Private _answerOfficeDocument As ClosedXML.Excel.XLWorkbook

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
            _answerOfficeDocument?.Dispose()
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
End Class
