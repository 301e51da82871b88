' Checks the conditional formatting on A6:H80 of the 注文一覧 sheet against the answer, with no list
' of accepted formulas. It then checks that 割引対象 is among the workbook's macro names. In WORK mode
' the names come from WorkOfficeManager.LastStatus. Otherwise they come from the status stored for
' this task's project in the current RealTestContent.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_2_2
    Inherits AbstractSpreadsheetVerifier
    Private Const TargetSheetName As String = "注文一覧"
    Private Const TargetMacroName As String = "割引対象"

    Protected Overrides Function VerifyInner() As Boolean
        Dim iWorkSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim iAnswerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If iWorkSheetIndex < 0 Then Return False

        '条件チェック
        If Not IsSameConditionalFormatting(iWorkSheetIndex, "A6:H80", iAnswerSheetIndex, Nothing) Then Return False

        If Mode = TestMode.WORK Then
            If Not WorkOfficeManager.LastStatus.WorkBookMacroNames.Contains(TargetMacroName) Then Return False
        Else
            Dim realTest As RealTestContent = CType(TestManager.Instance.CurrentTestContent, RealTestContent)
            ' CType throws if the stored status is not an Excel15Status, and the line above throws
            ' if the current content is not a RealTestContent.
            Dim lastStatus As Excel16Manager.Excel15Status = CType(realTest.LastStatuses(TaskRow.ProjectRow), Excel16Manager.Excel15Status)
            If Not lastStatus.WorkBookMacroNames.Contains(TargetMacroName) Then Return False
        End If

        Return True
    End Function
End Class
