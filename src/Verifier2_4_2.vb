' Scans rows 3 through 101 of the 問い合わせ記録 sheet. In each row, columns E and G are compared with
' the answer document, and column F must hold one of eight accepted IF(AND(...)) formulas with
' that row number filled in. The shared expected list is expanded afresh for every row. The first
' failing check ends the scan with False.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_4_2
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "問い合わせ記録"

    ''' <summary>
    ''' The backing field is Shared, so the eight base texts are built once for the whole class.
    ''' </summary>
    Private Shared _expectedFormulaBaseList As List(Of String)
    ''' <summary>
    ''' Accepts either criteria order with an absolute column on C, on E, on both or on neither. Each {0} becomes the row, so
    ''' row 3 gives IF(AND(C3="故障",E3="○"),"修理","").
    ''' </summary>
    Private ReadOnly Property ExpectedFormulaBaseList() As List(Of String)
        Get
            If _expectedFormulaBaseList Is Nothing Then
                _expectedFormulaBaseList = New List(Of String)
                ' Doubled quotes are the VB escape, so the trailing """""" becomes "" in the
                ' formula, which is the empty result when the test is false.
                _expectedFormulaBaseList.Add("IF(AND(C{0}=""故障"",E{0}=""○""),""修理"","""")")
                _expectedFormulaBaseList.Add("IF(AND(E{0}=""○"",C{0}=""故障""),""修理"","""")")
                _expectedFormulaBaseList.Add("IF(AND($C{0}=""故障"",$E{0}=""○""),""修理"","""")")
                _expectedFormulaBaseList.Add("IF(AND($E{0}=""○"",$C{0}=""故障""),""修理"","""")")
                _expectedFormulaBaseList.Add("IF(AND($C{0}=""故障"",E{0}=""○""),""修理"","""")")
                _expectedFormulaBaseList.Add("IF(AND(C{0}=""故障"",$E{0}=""○""),""修理"","""")")
                _expectedFormulaBaseList.Add("IF(AND($E{0}=""○"",C{0}=""故障""),""修理"","""")")
                _expectedFormulaBaseList.Add("IF(AND(E{0}=""○"",$C{0}=""故障""),""修理"","""")")
            End If
            Return _expectedFormulaBaseList
        End Get
    End Property

    Protected Overrides Function VerifyInner() As Boolean
        Dim work_sheet_index As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answer_sheet_index As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        ' シート存在なし
        If work_sheet_index = -1 OrElse answer_sheet_index = -1 Then
            Return False
        End If

        ' The range covers 99 rows, from 3 to 101 inclusive; a mismatch on any one of them fails
        ' the whole check.
        For row_num As Integer = 3 To 101
            ' 数式の取得
            Dim formulaA1_list As New List(Of String)
            ' Row 50 turns the fourth text into IF(AND($E50="○",$C50="故障"),"修理",""). The list is
            ' rebuilt on every pass because the row changes.
            For Each formula_base As String In Me.ExpectedFormulaBaseList
                formulaA1_list.Add(String.Format(formula_base, row_num))
            Next

            ' E列の値
            If IsSameString(work_sheet_index, answer_sheet_index, row_num,
                            SpreadsheetDocument.GetColumnNumberFromLetter("E"),
                            AbstractSpreadsheetVerifier.SheetIndexType.Answer) = False Then
                Return False
            End If

            ' F列の数式
            If IsSameFormulaA1(work_sheet_index, row_num,
                               SpreadsheetDocument.GetColumnNumberFromLetter("F"),
                               answer_sheet_index, formulaA1_list) = False Then
                Return False
            End If

            ' G列の値
            If IsSameString(work_sheet_index, answer_sheet_index, row_num,
                            SpreadsheetDocument.GetColumnNumberFromLetter("G"),
                            AbstractSpreadsheetVerifier.SheetIndexType.Answer) = False Then
                Return False
            End If
        Next

        Return True
    End Function
End Class
