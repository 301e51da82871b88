' Compares the first timeline on the 売上集計 sheet of the work and answer files through
' IsSameTimeLine. Only the absence of the work sheet short-circuits the check.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_5_6
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "売上集計"

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(TargetSheetName)

        If (workSheetIndex < 0) Then

            Return False

        End If

        ' FirstOrDefault yields Nothing when the sheet has no timelines, and CType keeps Nothing,
        ' so IsSameTimeLine then receives Nothing for that side.
        Dim workTimeline As DocumentFormat.OpenXml.Office2013.Excel.Timeline =
            CType(Me.WorkDocument.GetTimelines(workSheetIndex, 0).FirstOrDefault(), DocumentFormat.OpenXml.Office2013.Excel.Timeline)

        Dim answerTimeline As DocumentFormat.OpenXml.Office2013.Excel.Timeline =
            CType(Me.AnswerDocument.GetTimelines(answerSheetIndex, 0).FirstOrDefault(), DocumentFormat.OpenXml.Office2013.Excel.Timeline)

        If (Not IsSameTimeLine(workTimeline, answerTimeline)) Then

            Return False

        End If

        Return True

    End Function

End Class
