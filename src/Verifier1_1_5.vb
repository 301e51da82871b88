' Checks that H3:H8 on the リフォーム sheet hold PMT formulas taking the rate in E3 divided by 12, the
' same row's column G times 12, and the amount in E2. VerifyInner fills the row number into each
' pattern to build that row's accepted spellings. VerifyInnerMistake checks that H2 and H9, just
' outside the range, hold the same strings as the answer.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_1_5
    Inherits AbstractSpreadsheetVerifier
    Private Const TargetSheetName As String = "リフォーム"
    ''' <summary>
    ''' {0} is replaced with the row number. The four forms differ only in whether the optional
    ''' fourth and fifth arguments are left out, given as 0, or left empty.
    ''' </summary>
    Private Const ExpectedPattern1 As String = "PMT($E$3/12,G{0}*12,$E$2)"
    Private Const ExpectedPattern2 As String = "PMT($E$3/12,G{0}*12,$E$2,0,0)"
    Private Const ExpectedPattern3 As String = "PMT($E$3/12,G{0}*12,$E$2,0)"
    Private Const ExpectedPattern4 As String = "PMT($E$3/12,G{0}*12,$E$2,,0)"
    ''' <summary>
    ''' The last four repeat the first four with the G column made absolute as $G.
    ''' </summary>
    Private ExpectedPatternList As List(Of String) = New List(Of String)({ExpectedPattern1, ExpectedPattern2,
                                                                 ExpectedPattern3, ExpectedPattern4,
                                                                 "PMT($E$3/12,$G{0}*12,$E$2)",
                                                                 "PMT($E$3/12,$G{0}*12,$E$2,0,0)",
                                                                 "PMT($E$3/12,$G{0}*12,$E$2,0)",
                                                                 "PMT($E$3/12,$G{0}*12,$E$2,,0)"})
    Protected Overrides Function VerifyInner() As Boolean
        Dim iWorkSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim iAnswerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If iWorkSheetIndex < 0 Then Return False

        Dim iColum As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("H")
        ' A new list is built for each row because each row's formula refers to its own G cell.
        For iRow As Integer = 3 To 8 Step 1
            Dim oCellExpectedList As New List(Of String)
            For Each oExpectedPattern As String In ExpectedPatternList
                ' For row 5, pattern 1 becomes PMT($E$3/12,G5*12,$E$2).
                oCellExpectedList.Add(String.Format(oExpectedPattern, iRow))
            Next
            If Not IsSameFormulaA1(iWorkSheetIndex, iRow, iColum, iAnswerSheetIndex, oCellExpectedList) Then Return False
        Next
        Return True
    End Function
    Protected Overrides Function VerifyInnerMistake() As Boolean
        Dim iWorkSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim iAnswerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If iWorkSheetIndex < 0 Then Return False

        If Not IsSameString(iWorkSheetIndex, iAnswerSheetIndex, 2, "H", SheetIndexType.OPEN_XML) Then Return False
        If Not IsSameString(iWorkSheetIndex, iAnswerSheetIndex, 9, "H", SheetIndexType.OPEN_XML) Then Return False
        Return True
    End Function

End Class
