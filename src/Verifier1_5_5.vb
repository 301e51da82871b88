' Checks that cells C4 to C6 of the target sheet hold an AVERAGEIFS formula over the expected
' ranges and criteria. The two accepted base formulas differ only in the order of their two
' criteria pairs. For each row, the row's own B-column cell is filled in and spaces are removed,
' and IsSameFormulaA1 then compares the work cell against the candidates.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_5_5
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "横浜支店売上平均"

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
                ' {0} becomes the row number, so row 5 uses B5 as the second criterion.
                _expectedFormulaBaseList.Add( "AVERAGEIFS(担当者別売上!$H$4:$H$51,担当者別売上!$B$4:$B$51,""横浜"",担当者別売上!$C$4:$C$51,B{0})" )
                _expectedFormulaBaseList.Add( "AVERAGEIFS(担当者別売上!$H$4:$H$51,担当者別売上!$C$4:$C$51,B{0},担当者別売上!$B$4:$B$51,""横浜"")" )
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

        Dim columnNumber As Integer = SpreadsheetDocument.GetColumnNumberFromLetter( "C" )

        ' 列の4行目から6行目に正しい函数式があれば正解
        For rowIndex = 4 To 6
            Dim expectedFormulaA1List = New List(Of String)
            For Each baseFormula As String In ExpectedFormulaBaseList
                ' Every space is removed from each candidate, e.g. row 4 of the first base ends in
                ' ,B4) with no spaces anywhere.
                expectedFormulaA1List.Add( String.Format( baseFormula, rowIndex ).Replace( Space( 1 ), String.Empty ) )
            Next
            If Not IsSameFormulaA1( sheetIndex, rowIndex, columnNumber, ansSheetIndex, expectedFormulaA1List ) Then Return False
        Next

        Return True
    End Function

End Class
