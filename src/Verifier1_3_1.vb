' Checks cell G1 of the fee-calculation sheet against the answer workbook: G1 must have a NOW()
' formula and a date-time number format. Both sheets must be found. The style check runs before
' the formula check, and either one failing ends the verification. The expected values come from
' two lists that are built on first use and shared by all instances.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_3_1
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "料金計算"

    ''' <summary>
    ''' The list is shared across instances and filled on the first read of the property, so it is
    ''' built once per process.
    ''' </summary>
    Private Shared _expectedNumberFormats As List(Of String)
    Private ReadOnly Property ExpectedNumberFormats As List(Of String)
        Get
            If _expectedNumberFormats Is Nothing Then
                _expectedNumberFormats = New List(Of String)

                ' This is the number format code handed to IsSameCellStyle together with the
                ' answer cell for the comparison.
                _expectedNumberFormats.Add("[$-409]yyyy/m/d\ h:mm\ AM/PM;@")
            End If

            Return _expectedNumberFormats
        End Get
    End Property

    Private Shared _expectedFormulaBaseList As List(Of String)
    Private ReadOnly Property ExpectedFormulaBaseList As List(Of String)
        Get
            If _expectedFormulaBaseList Is Nothing Then
                _expectedFormulaBaseList = New List(Of String)

                _expectedFormulaBaseList.Add("NOW()")
            End If

            Return _expectedFormulaBaseList
        End Get
    End Property

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        If workSheetIndex < 0 Then Return False
        ' A missing answer sheet also fails here, before any cell is read.
        If workSheetIndex = -1 OrElse answerSheetIndex = -1 Then Return False

        If Not IsSameCellStyle(workSheetIndex, 1, SpreadsheetDocument.GetColumnNumberFromLetter("G"), answerSheetIndex,
                               ExpectedNumberFormats, False) Then Return False
        If Not IsSameFormulaA1(workSheetIndex, 1, SpreadsheetDocument.GetColumnNumberFromLetter("G"), answerSheetIndex,
                               ExpectedFormulaBaseList) Then Return False

        Return True

    End Function

End Class
