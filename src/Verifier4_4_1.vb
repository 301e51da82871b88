' Passes when the work workbook has as many connections as the answer workbook and every work
' connection carries a Deleted attribute set to true.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_4_1
    Inherits AbstractSpreadsheetVerifier

    Protected Overrides Function VerifyInner() As Boolean

        Dim workConnections As IEnumerable(Of DocumentFormat.OpenXml.Spreadsheet.Connection) = Me.WorkDocument.GetConnections()
        Dim answerConnections As IEnumerable(Of DocumentFormat.OpenXml.Spreadsheet.Connection) = Me.AnswerDocument.GetConnections()

        If (Not workConnections.Count = answerConnections.Count) Then

            Return False

        End If

        For Each crrConnection As DocumentFormat.OpenXml.Spreadsheet.Connection In workConnections

            ' A connection without a Deleted attribute counts as not deleted. With zero
            ' connections in both files the loop never runs and the check passes.
            If (crrConnection.Deleted Is Nothing OrElse Not crrConnection.Deleted.Value) Then

                Return False

            End If

        Next

        Return True

    End Function

End Class
