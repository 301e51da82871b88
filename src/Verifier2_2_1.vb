' Checks that column F, rows 4 to 104, of the target sheet holds the formula
' (E-筆記平均)/筆記標準偏差*10+50, with E written either relative or column-anchored.
' IsNeedMistakeCheckAtReal is overridden to return True, and VerifyInnerMistake is overridden as
' well. That second check compares the heading in row 3 and the cell in row 105, just below the
' data, including row 105's cached value.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_2_1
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
                _expectedFormulaBaseList.Add( "(E{0}-筆記平均)/筆記標準偏差*10+50" )
                ' $E{0} accepts an anchored column, e.g. row 7 gives ($E7-筆記平均)/筆記標準偏差*10+50.
                _expectedFormulaBaseList.Add( "($E{0}-筆記平均)/筆記標準偏差*10+50" )
            End If
            Return _expectedFormulaBaseList
        End Get
    End Property

    ''' <inheritdoc />
    Protected Overrides ReadOnly Property IsNeedMistakeCheckAtReal As Boolean
        Get
            Return True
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

        Dim columnNumber As Integer = SpreadsheetDocument.GetColumnNumberFromLetter( "F" )

        ' 列の4行目から104行目に正しい函数式があれば正解
        For rowIndex = 4 To 104
            Dim expectedFormulaA1List = New List(Of String)
            For Each baseFormula As String In ExpectedFormulaBaseList
                ' Unlike Verifier1_5_5, spaces are not stripped from these candidates.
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

        Dim columnNumber As Integer = SpreadsheetDocument.GetColumnNumberFromLetter( "F" )

        ' 見出し
        If Not IsSameString( sheetIndex, ansSheetIndex, 3, columnNumber, SheetIndexType.Index ) Then Return False
        ' データの直下
        If Not IsSameString( sheetIndex, ansSheetIndex, 105, columnNumber, SheetIndexType.Index ) Then Return False
        ' プロパティにキャッシュ値を持っている
        If Not IsSameValueCached( sheetIndex, ansSheetIndex, 105, columnNumber, SheetIndexType.Index ) Then Return False

        Return True
    End Function

End Class
