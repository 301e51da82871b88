' Finds the table セミナー申込状況 on the 申込状況 sheet of both files. It passes only when
' IsSameTableReference judges the work table's reference equal to the answer's. Neither the sheet
' indexes nor the table lookups are checked first, so that method receives whatever GetSheetIndex
' and GetTable return.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_5_1
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "申込状況"
    Private Const TargetTableName As String = "セミナー申込状況"

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(TargetSheetName)

        Dim answerTable As DocumentFormat.OpenXml.Spreadsheet.Table = Me.AnswerDocument.GetTable(answerSheetIndex, TargetTableName)
        Dim workTable As DocumentFormat.OpenXml.Spreadsheet.Table = Me.WorkDocument.GetTable(workSheetIndex, TargetTableName)

        If (Not Me.IsSameTableReference(workTable, answerTable)) Then

            Return False

        End If

        Return True

    End Function

End Class
