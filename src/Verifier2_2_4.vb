' Checks a single cell on the クラス別成績 sheet of the work document. Cell D4 must hold a formula that
' matches one of four accepted CUBERANKEDMEMBER texts. The expected texts are built lazily by
' ExpectedFormulaBaseList and run through String.Format with the row number. They are then passed,
' with both sheet indexes, to IsSameFormulaA1 from the base class, and any miss returns False.
Imports DocumentFormat.OpenXml
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_2_4
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "クラス別成績"

    Private _expectedFormulaBaseList As List(Of String)
    ''' <summary>
    ''' The list is cached per instance after its first read. The four variants differ only in
    ''' whether CUBESET's third argument is left out or given as an empty string, and in Children
    ''' versus children.
    ''' </summary>
    Private ReadOnly Property ExpectedFormulaBaseList() As List(Of String)
        Get
            If _expectedFormulaBaseList Is Nothing Then
                _expectedFormulaBaseList = New List(Of String)
                _expectedFormulaBaseList.Add("CUBERANKEDMEMBER(""ThisWorkbookDataModel"",CUBESET(""ThisWorkbookDataModel"",""([範囲].[クラス].&[3組],[範囲].[氏名].Children)"",,2,""[Measures].[合計/合計]""),1)")
                _expectedFormulaBaseList.Add("CUBERANKEDMEMBER(""ThisWorkbookDataModel"",CUBESET(""ThisWorkbookDataModel"",""([範囲].[クラス].&[3組],[範囲].[氏名].Children)"","""",2,""[Measures].[合計/合計]""),1)")
                _expectedFormulaBaseList.Add("CUBERANKEDMEMBER(""ThisWorkbookDataModel"",CUBESET(""ThisWorkbookDataModel"",""([範囲].[クラス].&[3組],[範囲].[氏名].children)"",,2,""[Measures].[合計/合計]""),1)")
                _expectedFormulaBaseList.Add("CUBERANKEDMEMBER(""ThisWorkbookDataModel"",CUBESET(""ThisWorkbookDataModel"",""([範囲].[クラス].&[3組],[範囲].[氏名].children)"","""",2,""[Measures].[合計/合計]""),1)")
            End If
            Return _expectedFormulaBaseList
        End Get
    End Property

    Protected Overrides Function VerifyInner() As Boolean
        Dim target_sheet_index As Integer = WorkDocument.GetSheetIndex(TargetSheetName)

        ' 正解データ側のインデックスは比較対象セルと同じセルのセル値を取得するために必要

        ' 正解データ側からも検索する必要あり
        Dim ansr_sheet_index As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        ' セル位置の確定
        Dim row_num As Integer
        Dim col_num As Integer

        ' シート名を元にセル位置の特定
        ' 列位置
        col_num = SpreadsheetDocument.GetColumnNumberFromLetter("D")
        ' 行位置
        row_num = 4

        ' 数式の取得
        Dim formulaA1_list As New List(Of String)
        ' None of these texts contain braces, so String.Format with row 4 returns each one
        ' unchanged. The loop only has an effect if a base text gains a {0} placeholder.
        For Each formula_base As String In Me.ExpectedFormulaBaseList
            formulaA1_list.Add(String.Format(formula_base, row_num))
        Next

        ' シート存在なし
        If target_sheet_index < 0 Then
            Return False
        End If

        ' シート内に数式がない
        If IsSameFormulaA1(target_sheet_index,
                        row_num, col_num,
                        ansr_sheet_index,
                        formulaA1_list) = False Then
            Return False
        End If

        Return True
    End Function
End Class
