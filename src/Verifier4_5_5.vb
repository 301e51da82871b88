' Checks that F2 on the 銀座 sheet holds a GETPIVOTDATA formula that reads 売上金額 for 教室 銀座. Its
' reference may point at any cell in A3:F8 of 売上集計, written either relative or absolute.
' ExpectedFormulaBaseList builds the two templates, and VerifyInner expands them into every
' accepted formula before calling IsSameFormulaA1.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_5_5
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "銀座"

    ''' <summary>
    ''' The list is built on the first read of the property and reused by this instance afterwards.
    ''' </summary>
    Private _expectedFormulaBaseList As List(Of String)
    Private ReadOnly Property ExpectedFormulaBaseList() As List(Of String)
        Get
            If (_expectedFormulaBaseList Is Nothing) Then
                _expectedFormulaBaseList = New List(Of String)
                _expectedFormulaBaseList.Add("GETPIVOTDATA(""売上金額"",売上集計!{0}{1},""教室"",""銀座"")")
                _expectedFormulaBaseList.Add("GETPIVOTDATA(""売上金額"",売上集計!${0}${1},""教室"",""銀座"")")
            End If
            Return _expectedFormulaBaseList
        End Get
    End Property

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(TargetSheetName)

        Dim expectedFormulaA1List As New List(Of String)

        For Each currentFormula As String In Me.ExpectedFormulaBaseList

            Dim startColumnIndex As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("A")
            Dim endColumnIndex As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("F")

            For columnIndex As Integer = startColumnIndex To endColumnIndex

                Dim columnLetter As String = SpreadsheetDocument.GetColumnLetterFromNumber(columnIndex)

                For rowIndex As Integer = 3 To 8

                    ' For example, the second template with column C and row 5 gives
                    ' GETPIVOTDATA("売上金額",売上集計!$C$5,"教室","銀座"). Two templates times 6 columns
                    ' times 6 rows make 72 candidates.
                    expectedFormulaA1List.Add(String.Format(currentFormula, columnLetter, rowIndex))

                Next

            Next

        Next

        ' Only the single cell F2 is checked, against all 72 candidates.
        If (Not Me.IsSameFormulaA1(workSheetIndex, 2, SpreadsheetDocument.GetColumnNumberFromLetter("F"), answerSheetIndex, expectedFormulaA1List)) Then

            Return False

        End If

        Return True

    End Function

End Class
