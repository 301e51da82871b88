' Checks that column J, rows 4 to 104, of the target sheet holds an AND test that both E and G are
' at least 50. In the mistake check, it also requires the heading in row 3 and the cell in row 105
' to match the answer. Four candidates cover two comparison orders, each with and without column
' anchoring. For each row the candidates are expanded with that row number and compared through
' IsSameFormulaA1.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_2_2
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "個人成績"

    ''' <summary>
    ''' Filled on the first read of ExpectedFormulaBaseList and reused for every row afterwards.
    ''' </summary>
    Private _expectedFormulaBaseList As List(Of String)

    ''' <summary>
    ''' 設問で指定された条件を満たす函数式を取得するためのベースとなる函数式
    ''' </summary>
    Private ReadOnly Property ExpectedFormulaBaseList() As List(Of String)
        Get

            If ( _expectedFormulaBaseList Is Nothing ) Then
                _expectedFormulaBaseList = New List(Of String)
                _expectedFormulaBaseList.Add( "AND(E{0}>=50,G{0}>=50)" )
                _expectedFormulaBaseList.Add( "AND($E{0}>=50,$G{0}>=50)" )
                ' Reversed comparisons are accepted as well, e.g. row 10 gives
                ' AND(50<=E10,50<=G10).
                _expectedFormulaBaseList.Add( "AND(50<=E{0},50<=G{0})" )
                _expectedFormulaBaseList.Add( "AND(50<=$E{0},50<=$G{0})" )
            End If
            Return _expectedFormulaBaseList
        End Get
    End Property


    ''' <inheritdoc />
    Protected Overrides Function VerifyInner() As Boolean

        ' シートの存在を確認
        Dim sheetIndex = WorkDocument.GetSheetIndex( TargetSheetName )
        Dim ansSheetIndex = AnswerDocument.GetSheetIndex( TargetSheetName )
        ' Only the work document's sheet index is checked; a negative index means the sheet was
        ' not found.
        If sheetIndex < 0 Then Return False

        Dim columnNumber As Integer = SpreadsheetDocument.GetColumnNumberFromLetter( "J" )

        ' 列の4行目から104行目に正しい函数式があれば正解
        For rowIndex = 4 To 104
            Dim expectedFormulaA1List = New List(Of String)
            For Each baseFormula As String In ExpectedFormulaBaseList
                ' The candidates are used as formatted, with no spaces removed.
                expectedFormulaA1List.Add( String.Format( baseFormula, rowIndex ) )
            Next
            If Not IsSameFormulaA1( sheetIndex, rowIndex, columnNumber, ansSheetIndex, expectedFormulaA1List ) Then Return False
        Next

        Return True
    End Function

    ''' <inheritdoc />
    Protected Overrides Function VerifyInnerMistake() As Boolean

        ' シートの存在を確認
        Dim sheetIndex = WorkDocument.GetSheetIndex( TargetSheetName )
        Dim ansSheetIndex = AnswerDocument.GetSheetIndex( TargetSheetName )
        If sheetIndex < 0 Then Return False

        Dim columnNumber As Integer = SpreadsheetDocument.GetColumnNumberFromLetter( "J" )

        ' 見出し
        If Not IsSameString( sheetIndex, ansSheetIndex, 3, columnNumber, SheetIndexType.Index ) Then Return False
        ' データの直下
        If Not IsSameString( sheetIndex, ansSheetIndex, 105, columnNumber, SheetIndexType.Index ) Then Return False

        Return True
    End Function

End Class
