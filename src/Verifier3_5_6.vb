' Checks the result of a find-and-replace on the member list sheet. It compares the workbook
' connections, the first table on the sheet and the cell strings in a fixed block. The connection
' counts must match before the table range and table style are compared. Every cell from A1 to I65
' must then hold the same string as in the answer.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' 	[3_5_6] セルのうち、文字列が一致するセルを検索
''' </summary>
Public Class Verifier3_5_6
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "会員名簿_一般"
    ''' <summary>
    ''' 	[3_5_6] セルのうち、文字列が一致するセルを検索
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' [3_5_6] 内部検証を行います
    ''' </summary>
    ''' <returns>内部検証が成功した場合True、失敗した場合Falseを返します</returns>
    Protected Overrides Function VerifyInner() As Boolean
        Dim sheetIndexWork = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim sheetIndexAnswer = AnswerDocument.GetSheetIndex(TargetSheetName)

        If sheetIndexWork < 0 Then Return False

        ' ブックレベルに存在するconnectionタグの定義情報を取得
        Dim connections_w As IEnumerable(Of Connection) = WorkDocument.GetConnections()
        Dim connections_a As IEnumerable(Of Connection) = AnswerDocument.GetConnections()

        ' 2つのブックのconnectionタグの個数が一致しない場合
        If connections_w.Count <> connections_a.Count Then Return False

        'シートのテーブルを取得
        Dim tbl_a As Table = AnswerDocument.GetTables(sheetIndexAnswer)(0)
        Dim tbl_w As Table = WorkDocument.GetTables(sheetIndexWork)(0)

        'boolを返す比較処理で異なるケースの時にFalseにしている

        'テーブルの参照範囲を比較
        If Not IsSameTableReference(tbl_w, tbl_a) Then Return False

        'テーブルのスタイルを比較
        If Not IsSameTableStyle(tbl_w, tbl_a) Then Return False

        ' 文字列の検証
        ' 回答シートの 1行目から 65行目まで
        ' 回答シートのA列～I列を検索
        For iRow = 1 To 65
            ' Columns run from the number for A to the number for I. Nine columns by 65 rows gives
            ' 585 cell comparisons, which stop at the first difference.
            For iCol = SpreadsheetDocument.GetColumnNumberFromLetter("A") To SpreadsheetDocument.GetColumnNumberFromLetter("I")
                If Not IsSameString(TargetSheetName, iRow, iCol) Then Return False
            Next
        Next

        Return True

    End Function

End Class
