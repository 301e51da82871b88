' Checks [合否判定] in two parts. E4 to E13 must hold the pass/fail AND formula for their own row, in
' any of four orderings, and show the same text as the answer. The mistake check then requires E14
' to match the answer both as text and as a cached value, which covers the 0 entered there.
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[合否判定]シートに対して、以下の操作を行ってください。
''' 操作：
''' [E4]セルに適切な数式を入力してください。
''' [E4]セルを[E5]セルから[E13]セルまでコピーしてください。
''' 次に、[E14]セルに 0 を入力してください。
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_5_4
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "合否判定"
    '{0}は各セルの行番号で置換する
    Private _expectedFormulaBaseList As List(Of String)
    ''' <summary>
    ''' The four templates cover every ordering of the two AND conditions and of the two OR
    ''' operands. {0} becomes the row, so row 7 yields AND(B7&gt;=240,OR(C7="A",D7="A")) and three
    ''' reorderings.
    ''' </summary>
    Private ReadOnly Property ExpectedFormulaBaseList As List(Of String)
        Get
            If _expectedFormulaBaseList Is Nothing Then
                _expectedFormulaBaseList = New List(Of String)
                _expectedFormulaBaseList.Add("AND(B{0}>=240,OR(C{0}=""A"",D{0}=""A""))")
                _expectedFormulaBaseList.Add("AND(B{0}>=240,OR(D{0}=""A"",C{0}=""A""))")
                _expectedFormulaBaseList.Add("AND(OR(C{0}=""A"",D{0}=""A""),B{0}>=240)")
                _expectedFormulaBaseList.Add("AND(OR(D{0}=""A"",C{0}=""A""),B{0}>=240)")
            End If
            Return _expectedFormulaBaseList
        End Get
    End Property

    ''' <summary>
    ''' Returns True for this task, which has a separate mistake check on E14 below.
    ''' </summary>
    Protected Overrides ReadOnly Property IsNeedMistakeCheckAtReal As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)

        Dim columnNumberE As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("E")
        Dim rowNumber As Integer
        For rowNumber = 4 To 13
            Dim expectedFormulaA1List As New List(Of String)
            For Each expectedFormulaBase As String In ExpectedFormulaBaseList
                expectedFormulaA1List.Add(String.Format(expectedFormulaBase, rowNumber))
            Next

            If Not Me.IsSameFormulaA1(workSheetIndex, rowNumber, columnNumberE, expectedFormulaA1List, SheetIndexType.Index) Then
                Return False
            End If
            If Not Me.IsSameString(TargetSheetName, rowNumber, columnNumberE) Then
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
        Dim columnNumberE As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("E")
        If Not Me.IsSameString(workSheetIndex, answerSheetIndex, 14, columnNumberE, SheetIndexType.Index) Then
            Return False
        End If
        ' The stored value is compared as well as the text, so E14 must carry the same cached
        ' result as the answer cell.
        If Not Me.IsSameValueCached(workSheetIndex, answerSheetIndex, 14, columnNumberE, SheetIndexType.Index) Then
            Return False
        End If
        Return True
    End Function

End Class
