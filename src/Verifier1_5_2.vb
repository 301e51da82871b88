Imports DocumentFormat.OpenXml.Spreadsheet

Public Class Verifier1_5_2
  Inherits Mos2016.Core.AbstractSpreadsheetVerifier

  Private Const TargetSheetName As String = "担当者別売上"

  Protected Overrides Function VerifyInner() As Boolean
    Dim workExternalLink As DocumentFormat.OpenXml.Spreadsheet.ExternalLink = WorkDocument.GetExternalLink()
    ' A learner workbook without an external link fails at once.
    If workExternalLink Is Nothing Then Return False

    Dim answerExternalLink As DocumentFormat.OpenXml.Spreadsheet.ExternalLink = AnswerDocument.GetExternalLink()

    ' Only the first child element of each external link is taken as its external book, and any
    ' later children are not examined.
    Dim workExternalBook As ExternalBook = workExternalLink.ChildElements.FirstOrDefault()
    If workExternalBook Is Nothing Then Return False

    Dim answerExternalBook As ExternalBook = answerExternalLink.ChildElements.FirstOrDefault()
    Dim workSheetNames As SheetNames = workExternalBook.SheetNames()
    Dim answerSheetNames As SheetNames = answerExternalBook.SheetNames()

    ' The sheet-name counts must match, but only the first sheet name of each external book is
    ' compared by value.
    If workSheetNames.Count <> answerSheetNames.Count Then Return False
    Dim workSheetName As SheetName = workSheetNames.FirstOrDefault()
    Dim answerSheetName As SheetName = answerSheetNames.FirstOrDefault()

    If IsSameVal_OpenXmlLeafElement(workSheetName, answerSheetName) = False Then Return False

    ' The index is resolved once before the loop, so the formula check goes by index while the
    ' string check goes by sheet name.
    Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
    Dim columnIndex As Integer = Mos2016.Core.SpreadsheetDocument.GetColumnNumberFromLetter("I")
    ' Column I, rows 4 through 51 inclusive. Each row needs a matching formula and string.
    For rowIndex As Integer = 4 To 51
      If IsSameFormulaA1(workSheetIndex, rowIndex, columnIndex, Nothing, SheetIndexType.Work) = False Then Return False
      If IsSameString(TargetSheetName, rowIndex, columnIndex) = False Then Return False
    Next

    Return True

  End Function

  ''' <summary>
  ''' Runs the same formula and string pair as VerifyInner's loop, but on a single row, and returns
  ''' True only if both match.
  ''' </summary>
  Protected Overrides Function VerifyInnerMistake() As Boolean
    Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
    Dim columnIndex As Integer = Mos2016.Core.SpreadsheetDocument.GetColumnNumberFromLetter("I")
    ' Row 52 is one past the 4 to 51 range that VerifyInner checks.
    Dim rowIndex As Integer = 52
    If IsSameFormulaA1(workSheetIndex, rowIndex, columnIndex, Nothing, SheetIndexType.Work) = False Then Return False
    If IsSameString(TargetSheetName, rowIndex, columnIndex) = False Then Return False
    Return True
  End Function

End Class
