' Compares the first chart on 利用状況分析 in the work file with the one in the answer file. The chart
' style ids must be equal first. Then the chart-level data-label show flags of the first bar chart
' in each file must agree one by one. Only missing work-side parts short-circuit with False.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_4_5
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "利用状況分析"

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(TargetSheetName)

        ' Only the work sheet index is tested; the answer index is used as found.
        If (workSheetIndex < 0) Then

            Return False

        End If

        Dim workChartPart As DocumentFormat.OpenXml.Packaging.ChartPart =
            Me.WorkDocument.GetChartParts(workSheetIndex).FirstOrDefault()
        Dim answerChartPart As DocumentFormat.OpenXml.Packaging.ChartPart =
            Me.AnswerDocument.GetChartParts(answerSheetIndex).FirstOrDefault()

        If (workChartPart Is Nothing) Then

            Return False

        End If

        Dim workChartStyleId As String = Me.WorkDocument.GetChartStyleId(workChartPart)
        Dim answerChartStyleId As String = Me.AnswerDocument.GetChartStyleId(answerChartPart)

        ' String.Equals is ordinal and case-sensitive here, and a Nothing work id never equals an
        ' answer id.
        If (Not answerChartStyleId.Equals(workChartStyleId)) Then

            Return False

        End If

        Dim workBarChart As DocumentFormat.OpenXml.Drawing.Charts.BarChart =
            Me.WorkDocument.GetBarCharts(workSheetIndex).FirstOrDefault()
        Dim answerBarChart As DocumentFormat.OpenXml.Drawing.Charts.BarChart =
            Me.AnswerDocument.GetBarCharts(answerSheetIndex).FirstOrDefault()

        If (workBarChart Is Nothing) Then

            Return False

        End If

        ' Elements returns direct children only, so this reads the labels set on the bar chart as
        ' a whole, not labels set on individual series.
        Dim workDataLabels As DocumentFormat.OpenXml.Drawing.Charts.DataLabels =
            workBarChart.Elements(Of DocumentFormat.OpenXml.Drawing.Charts.DataLabels)().FirstOrDefault()
        Dim answerDataLabels As DocumentFormat.OpenXml.Drawing.Charts.DataLabels =
            answerBarChart.Elements(Of DocumentFormat.OpenXml.Drawing.Charts.DataLabels)().FirstOrDefault()

        ' Legend key, value, category name, series name, percent and bubble size are checked in
        ' that order. The first flag that differs ends the check. Without labels every flag is off.
        If (Not Me.IsSameBooleanTypeVal(workDataLabels?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.ShowLegendKey), _
                                        answerDataLabels?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.ShowLegendKey))) Then

            Return False

        End If

        ' The ?. operator passes Nothing for a side that has no labels element, and
        ' IsSameBooleanTypeVal then compares that with the other side's flag.
        If (Not Me.IsSameBooleanTypeVal(workDataLabels?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.ShowValue), _
                                        answerDataLabels?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.ShowValue))) Then

            Return False

        End If

        If (Not Me.IsSameBooleanTypeVal(workDataLabels?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.ShowCategoryName), _
                                        answerDataLabels?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.ShowCategoryName))) Then

            Return False

        End If

        If (Not Me.IsSameBooleanTypeVal(workDataLabels?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.ShowSeriesName), _
                                        answerDataLabels?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.ShowSeriesName))) Then

            Return False

        End If

        If (Not Me.IsSameBooleanTypeVal(workDataLabels?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.ShowPercent), _
                                        answerDataLabels?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.ShowPercent))) Then

            Return False

        End If

        If (Not Me.IsSameBooleanTypeVal(workDataLabels?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.ShowBubbleSize), _
                                        answerDataLabels?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Charts.ShowBubbleSize))) Then

            Return False

        End If

        ' Reaching here means the style id and all six label flags agreed.
        Return True

    End Function

End Class
