' Checks the lookup formulas in D7 and D8 of the fee-calculation sheet, and that those cells keep
' the answer workbook's fill. For each row, the formula templates are filled in with the row
' number and passed to IsSameFormulaA1 along with the answer cell. The first row that does not
' match ends the check.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_3_2
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "料金計算"

    Private Shared _expectedFormulaBaseList As List(Of String)
    Private ReadOnly Property ExpectedFormulaBaseList As List(Of String)
        Get
            If _expectedFormulaBaseList Is Nothing Then
                _expectedFormulaBaseList = New List(Of String)

                _expectedFormulaBaseList.Add("INDEX(料金表!$C$4:$D$6,$D$4,B{0})")
                ' Doubled braces are escapes in String.Format, so this template yields the
                ' array-formula form. For example, row 7 gives {INDEX(料金表!$C$4:$D$6,$D$4,B7)}.
                _expectedFormulaBaseList.Add("{{INDEX(料金表!$C$4:$D$6,$D$4,B{0})}}")
            End If

            Return _expectedFormulaBaseList
        End Get
    End Property

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        If workSheetIndex < 0 Then Return False
        If workSheetIndex = -1 OrElse answerSheetIndex = -1 Then Return False

        Dim expectedFormulaList As List(Of String)
        For rowIndex As Integer = 7 To 8

            ' The list is rebuilt for each row because {0} is replaced with that row's number. For
            ' row 8, B{0} becomes B8.
            expectedFormulaList = New List(Of String)
            For Each expectedFormulaBase In ExpectedFormulaBaseList
                expectedFormulaList.Add(String.Format(expectedFormulaBase, rowIndex.ToString))
            Next

            If Not IsSameFormulaA1(workSheetIndex, rowIndex, SpreadsheetDocument.GetColumnNumberFromLetter("D"), answerSheetIndex,
                                   expectedFormulaList) Then Return False

            If Not IsSameCellFill(workSheetIndex, rowIndex, SpreadsheetDocument.GetColumnNumberFromLetter("D"), answerSheetIndex) _
            Then Return False

        Next

        Return True

    End Function

End Class
