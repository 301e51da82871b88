''' <summary>
''' Finds the 会員集計 sheet by name in the work and answer documents, takes the pivot table at position
''' 0 on each, and returns whatever IsSamePivotTableDefinition reports for the pair.
''' </summary>
Public Class Verifier1_4_5
  Inherits Mos2016.Core.AbstractSpreadsheetVerifier

  Private Const SheetName As String = "会員集計"

  Protected Overrides Function VerifyInner() As Boolean
    Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(SheetName)
    Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(SheetName)

    Dim workPivotTableDefinition As DocumentFormat.OpenXml.Spreadsheet.PivotTableDefinition = WorkDocument.GetPivotTableDefinition(workSheetIndex, 0)
    Dim answerPivotTableDefinition As DocumentFormat.OpenXml.Spreadsheet.PivotTableDefinition = AnswerDocument.GetPivotTableDefinition(answerSheetIndex, 0)

    If IsSamePivotTableDefinition(workPivotTableDefinition, answerPivotTableDefinition) = False Then Return False

    Return True

  End Function

End Class
