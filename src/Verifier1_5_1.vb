''' <summary>
''' Checks column D of the 担当者別売上 sheet for rows 5 through 51: each row must pass IsSameFormulaA1 on
''' the work sheet and then IsSameString, and the first failing row returns False.
''' </summary>
Public Class Verifier1_5_1
  Inherits Mos2016.Core.AbstractSpreadsheetVerifier

  Private Const TargetSheetName As String = "担当者別売上"

  Protected Overrides Function VerifyInner() As Boolean
    Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)

    Dim columnIndex As Integer = Mos2016.Core.SpreadsheetDocument.GetColumnNumberFromLetter("D")
    For rowIndex As Integer = 5 To 51
      If IsSameFormulaA1(workSheetIndex, rowIndex, columnIndex, Nothing, SheetIndexType.Work) = False Then Return False
      If IsSameString(TargetSheetName, rowIndex, columnIndex) = False Then Return False
    Next

    Return True

  End Function

End Class
