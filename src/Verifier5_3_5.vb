' Checks that B4 to B6 of [和食支出] each hold a GETPIVOTDATA formula for the average 和食 lunch price
' at that row's station. A separate mistake check confirms that the headings in B3 and B7 still
' match the answer. For each row, a list of accepted formulas is built from two templates and
' every anchor cell from A3 to E9 of [集計], and the work cell must match one of them.
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[和食支出]シートに対して、以下の操作を行ってください。
''' 操作：
''' [B4]セルに和食のランチ代（平均）を出すGETPIVOTDATA関数を設定してください。※[集計]ピボットテーブルから求めます。
''' [B4]セルをコピーして、[B5]～[B6]セルに貼り付けてください。ただし、行番号を必要な行に変更してください。
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_3_5
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "和食支出"
    'C2の置換パターン、[最寄り駅]フィールドが配置された行番号の置換パターン、各セル行番号
    Private _expectedFormulaBaseList As List(Of String)
    ''' <summary>
    ''' The two templates differ only in the order of the field and item pairs. {0} and {1} give the
    ''' anchor column and row, and {2} gives the row of the station name in column A. The list is
    ''' built once per instance, on first read.
    ''' </summary>
    Private ReadOnly Property ExpectedFormulaBaseList As List(Of String)
        Get
            If _expectedFormulaBaseList Is Nothing Then
                _expectedFormulaBaseList = New List(Of String)
                _expectedFormulaBaseList.Add("GETPIVOTDATA(""価格"",集計!${0}${1},""ジャンル"",""和食"",""最寄り駅"",A{2})")
                _expectedFormulaBaseList.Add("GETPIVOTDATA(""価格"",集計!${0}${1},""最寄り駅"",A{2},""ジャンル"",""和食"")")
            End If
            Return _expectedFormulaBaseList
        End Get
    End Property

    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)

        'GETPIVOTDATA式で格納されているセル列番号
        Dim formulaColumnNumber As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("B")

        Dim formulaRowNumber As Integer
        For formulaRowNumber = 4 To 6
            Dim expectedFormulaA1List As New List(Of String)
            'ExpectedFormulaBaseからGETPIVOTDATA式を生成して、予測値リストを作成する
            For Each expectedFormulaBase As String In ExpectedFormulaBaseList
                Dim startColumnNumber As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("A")
                Dim endColumnNumber As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("E")
                For currentColumnNumber As Integer = startColumnNumber To endColumnNumber

                    Dim columnLetter As String = SpreadsheetDocument.GetColumnLetterFromNumber(currentColumnNumber)

                    ' Two templates, five columns and seven rows give 70 candidates per cell. For
                    ' example, column C, anchor row 5 and formula row 4 give
                    ' GETPIVOTDATA("価格",集計!$C$5,"ジャンル","和食","最寄り駅",A4).
                    For currentMatchingRowNumber As Integer = 3 To 9
                        expectedFormulaA1List.Add(String.Format(expectedFormulaBase, columnLetter, currentMatchingRowNumber, formulaRowNumber))
                    Next
                Next
            Next

            If Not Me.IsSameFormulaA1(workSheetIndex, formulaRowNumber, formulaColumnNumber, expectedFormulaA1List, SheetIndexType.Index) Then
                Return False
            End If
        Next

        Return True
    End Function

    Protected Overrides Function VerifyInnerMistake() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If workSheetIndex < 0 Then
            Return False
        End If
        '"価格（最高値）" '見出し B3
        If Not Me.IsSameString(workSheetIndex, answerSheetIndex, 3, "B", SheetIndexType.Index) Then
            Return False
        End If
        '"価格（平均）" '見出し B7
        If Not Me.IsSameString(workSheetIndex, answerSheetIndex, 7, "B", SheetIndexType.Index) Then
            Return False
        End If
        Return True
    End Function

End Class
