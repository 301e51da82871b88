' Checks that HLOOKUP formulas were put into the unit price column of the sales list for rows 3 to
' 442. For each row, the product name in C and the total in E must hold the same strings as the
' answer. The formula in D must equal one of the accepted forms with the row number filled in. The
' accepted forms are built once in a shared list and formatted anew for each row.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' [4_1_3] HLOOKUP 関数の置換
''' </summary>
Public Class Verifier4_1_3
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "売上一覧"
    ''' <summary>
    ''' [4_1_3] HLOOKUP 関数の置換
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' [4_1_3] 内部検証を行います
    ''' </summary>
    ''' <returns>内部検証が成功した場合True、失敗した場合Falseを返します</returns>
    Protected Overrides Function VerifyInner() As Boolean

        ' シートが存在しない場合
        Dim sheetIndexWork = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim sheetIndexAnswer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If sheetIndexWork = -1 OrElse sheetIndexAnswer = -1 Then Return False

        ' 行・列どちらの列名・行番号がずれても検証エラー。
        For iRow = 3 To 442
            ' A new list for each row holds the templates with {0} replaced by the row. For
            ' example, row 10 gives HLOOKUP(C10,商品一覧!$E$4:$G$5,2,0) and the same formula ending in
            ' FALSE.
            Dim expectedFormulaList As New List(Of String)

            For Each exp In ExpectedFormulaBaseList
                expectedFormulaList.Add(String.Format(exp, iRow))
            Next

            ' 商品名
            ' HLOOKUP関数で参照しているセルの値
            If Not IsSameString(sheetIndexWork, sheetIndexAnswer, iRow, SpreadsheetDocument.GetColumnNumberFromLetter("C"), AbstractSpreadsheetVerifier.SheetIndexType.WorkAndAnswer) Then Return False

            ' 単価
            If Not IsSameFormulaA1(sheetIndexWork, iRow, SpreadsheetDocument.GetColumnNumberFromLetter("D"), sheetIndexAnswer, expectedFormulaList) Then Return False

            ' 合計 
            ' HLOOKUP関数で参照しているセルの値
            If Not IsSameString(sheetIndexWork, sheetIndexAnswer, iRow, SpreadsheetDocument.GetColumnNumberFromLetter("E"), AbstractSpreadsheetVerifier.SheetIndexType.WorkAndAnswer) Then Return False
        Next

        Return True

    End Function

    ''' <summary>
    ''' The field is Shared, so the templates are created on first access and then reused by every
    ''' instance.
    ''' </summary>
    Private Shared _expectedFormulaBaseList As List(Of String)
    Private ReadOnly Property ExpectedFormulaBaseList As List(Of String)
        Get
            If _expectedFormulaBaseList Is Nothing Then
                _expectedFormulaBaseList = New List(Of String)
                _expectedFormulaBaseList.Add("HLOOKUP(C{0},商品一覧!$E$4:$G$5,2,0)")
                _expectedFormulaBaseList.Add("HLOOKUP(C{0},商品一覧!$E$4:$G$5,2,FALSE)")
            End If
            Return _expectedFormulaBaseList
        End Get
    End Property

End Class
