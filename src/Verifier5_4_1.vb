' Checks the merge of C4:D6 on [競合店調査① ] by comparing cell styles with the answer workbook. The
' main check walks all six cells of the block, column by column. The mistake check compares the
' cells just outside the block: B4:B6, C3, D3, C7, D7 and E4:E6. A style change that spills onto
' those neighbours therefore also fails.
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[競合店調査① ]シートに対して、以下の操作を行ってください。
''' 操作：
''' [C4:D6]セルを結合してください。
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_4_1
    Inherits AbstractSpreadsheetVerifier

    ''' <summary>
    ''' The trailing space is part of the sheet name and must match the workbook exactly for the
    ''' lookup to succeed.
    ''' </summary>
    Private Const TargetSheetName As String = "競合店調査① "


    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If workSheetIndex < 0 Then
            Return False
        End If
        Dim columnNumberC As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("C")
        Dim columnNumberD As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("D")
        For columnNumber As Integer = columnNumberC To columnNumberD
            For rowNumber As Integer = 4 To 6
                ' Each cell's style must equal the answer's at the same address; the first
                ' mismatch ends the check.
                If Not Me.IsSameCellStyle(workSheetIndex, rowNumber, columnNumber, answerSheetIndex) Then
                    Return False
                End If
            Next
        Next
        Return True
    End Function

    Protected Overrides Function VerifyInnerMistake() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If workSheetIndex < 0 Then
            Return False
        End If
        Dim columnNumberB As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("B")
        For rowNumber As Integer = 4 To 6
            If Not Me.IsSameCellStyle(workSheetIndex, rowNumber, columnNumberB, answerSheetIndex) Then
                Return False
            End If
        Next
        Dim columnNumberC As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("C")
        ' Above and below the block only columns C and D are checked, in rows 3 and 7; the corners
        ' B3, E3, B7 and E7 are not compared.
        If Not Me.IsSameCellStyle(workSheetIndex, 3, columnNumberC, answerSheetIndex) Then
            Return False
        End If
        If Not Me.IsSameCellStyle(workSheetIndex, 7, columnNumberC, answerSheetIndex) Then
            Return False
        End If

        Dim columnNumberD As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("D")
        If Not Me.IsSameCellStyle(workSheetIndex, 3, columnNumberD, answerSheetIndex) Then
            Return False
        End If
        If Not Me.IsSameCellStyle(workSheetIndex, 7, columnNumberD, answerSheetIndex) Then
            Return False
        End If

        Dim columnNumberE As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("E")
        For rowNumber As Integer = 4 To 6
            If Not Me.IsSameCellStyle(workSheetIndex, rowNumber, columnNumberE, answerSheetIndex) Then
                Return False
            End If
        Next
        Return True
    End Function
End Class
