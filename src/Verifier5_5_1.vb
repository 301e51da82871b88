' Checks conditional formatting on [筆記試験] for the ranges B4:B13, C4:C13 and D4:D13 against the
' answer workbook, in that order. It returns False at the first range that differs.
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[筆記試験]シートに対して、以下の操作を行ってください。
''' 操作：
''' [B4:B13]セルに条件付き書式を設定してください。
''' [C4:C13]セルに条件付き書式を設定してください。
''' [D4:D13]セルに条件付き書式を設定してください。
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_5_1
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "筆記試験"
    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If workSheetIndex < 0 Then
            Return False
        End If
        ' Each range is passed as an A1 address string, one column wide and ten rows tall.
        If Not Me.IsSameConditionalFormatting(workSheetIndex, "B4:B13", answerSheetIndex, Nothing) Then
            Return False
        End If
        If Not Me.IsSameConditionalFormatting(workSheetIndex, "C4:C13", answerSheetIndex, Nothing) Then
            Return False
        End If
        If Not Me.IsSameConditionalFormatting(workSheetIndex, "D4:D13", answerSheetIndex, Nothing) Then
            Return False
        End If
        Return True
    End Function
End Class
