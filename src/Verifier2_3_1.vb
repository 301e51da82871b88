Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' Checks that G2 on the 秋葉原教室 sheet holds TODAY().
''' </summary>
Public Class Verifier2_3_1
    Inherits AbstractSpreadsheetVerifier

    ''' <summary>
    ''' The same sheet name is looked up in both the work and answer documents.
    ''' </summary>
    Const TargetSheetName As String = "秋葉原教室"

    Private _expectedFormulaBaseList As List(Of String)
    ''' <summary>
    ''' Built on first read and then reused by this instance; each entry is a format pattern that
    ''' receives the row number.
    ''' </summary>
    Private ReadOnly Property ExpectedFormulaBaseList() As List(Of String)
        Get
            If _expectedFormulaBaseList Is Nothing Then
                _expectedFormulaBaseList = New List(Of String)
                _expectedFormulaBaseList.Add("TODAY()")
            End If
            Return _expectedFormulaBaseList
        End Get
    End Property

    Protected Overrides Function VerifyInner() As Boolean
        Dim target_sheet_index As Integer = WorkDocument.GetSheetIndex(TargetSheetName)

        ' 正解データ側からも検索する必要あり
        Dim ansr_sheet_index As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        ' セル位置の確定
        Dim row_num As Integer
        Dim col_num As Integer

        ' シート存在なし
        If target_sheet_index < 0 Then
            ' Only the work sheet index is checked here; the answer index goes to IsSameFormulaA1
            ' as found.
            Return False
        End If

        ' 列位置
        col_num = SpreadsheetDocument.GetColumnNumberFromLetter("G")
        ' 行位置
        row_num = 2

        ' 数式の取得
        Dim formulaA1_list As New List(Of String)
        ' TODAY() has no {0} placeholder, so formatting with row 2 leaves the text as is.
        For Each formula_base As String In Me.ExpectedFormulaBaseList
            ' A pattern written with {0} would receive 2 here, giving a reference to the target
            ' row.
            formulaA1_list.Add(String.Format(formula_base, row_num))
        Next

        ' シート内に数式がない
        If IsSameFormulaA1(target_sheet_index,
                        row_num, col_num,
                        ansr_sheet_index,
                        formulaA1_list) = False Then
            ' Fails when IsSameFormulaA1 rejects G2 on the work sheet for the prepared formula
            ' list and the answer sheet.
            Return False
        End If

        ' Reached only after the sheet exists and the formula check passes.
        Return True
    End Function
End Class
