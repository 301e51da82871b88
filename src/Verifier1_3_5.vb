' Checks the 都内店舗 sheet in three steps, in this order, stopping at the first failure. The workbook
' must have as many data connections as the answer. The sheet's first table must match the
' answer's range and style. The text in columns B to E of rows 3 to 34 must match.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_3_5
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "都内店舗"

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        If workSheetIndex < 0 Then Return False

        Dim workConnections As IEnumerable(Of Connection) = WorkDocument.GetConnections
        Dim answerConnections As IEnumerable(Of Connection) = AnswerDocument.GetConnections

        ' Only the number of connections is compared, not their sources or names.
        If workConnections.Count <> answerConnections.Count Then Return False

        ' Only the first table on each sheet is taken, both for its range and for its style. A work
        ' sheet without a table gives Nothing, which fails the comparisons.
        Dim ansTable As Table = AnswerDocument.GetTables(answerSheetIndex)(0)
        Dim workTable As Table = WorkDocument.GetTables(workSheetIndex).FirstOrDefault()

        If Not IsSameTableReference(workTable, ansTable) Then Return False
        If Not IsSameTableStyle(workTable, ansTable) Then Return False

        For rowIndex As Integer = 3 To 34

            ' IsSameString takes the sheet name rather than an index, so it looks the sheet up by
            ' name in both workbooks.
            If Not IsSameString(TargetSheetName, rowIndex, SpreadsheetDocument.GetColumnNumberFromLetter("B")) Then Return False
            If Not IsSameString(TargetSheetName, rowIndex, SpreadsheetDocument.GetColumnNumberFromLetter("C")) Then Return False
            If Not IsSameString(TargetSheetName, rowIndex, SpreadsheetDocument.GetColumnNumberFromLetter("D")) Then Return False
            If Not IsSameString(TargetSheetName, rowIndex, SpreadsheetDocument.GetColumnNumberFromLetter("E")) Then Return False

        Next

        Return True

    End Function

End Class
