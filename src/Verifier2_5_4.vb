' VerifyInner compares cell watches on the target sheet through the inherited check.
' VerifyInnerMistake fails if any other sheet in the work workbook contains a CellWatches element.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_5_4
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "南青山店"

    Protected Overrides Function VerifyInner() As Boolean
        Return Me.IsSameCellWathes(TargetSheetName)
    End Function

    Protected Overrides Function VerifyInnerMistake() As Boolean
        Dim sheetNames = Me.WorkDocument.GetSheetNames()
        For Each sheetName In sheetNames
            ' The empty Then branch skips the target sheet, so only the other sheets are
            ' inspected.
            If sheetName.Equals(TargetSheetName) Then
            Else
                Dim sheetIndex As Integer = Me.WorkDocument.GetSheetIndex(sheetName)

                Dim workSheet As Worksheet = Me.WorkDocument.GetWorkSheet(sheetIndex)
                Dim cellWatches As CellWatches = workSheet.Descendants(Of CellWatches)().FirstOrDefault()

                ' TargetSheet以外にウォッチ式が設定されていればNG
                If cellWatches IsNot Nothing Then
                    Return False
                End If

            End If
        Next

        Return True
    End Function

End Class
