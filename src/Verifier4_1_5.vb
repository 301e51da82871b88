' Checks that the first chart on the target sheet of the work book matches the model answer's
' first chart as a combined bar and line chart. VerifyInner looks up the sheet index in both
' documents and takes the first chart from each. It then runs three checks in order: the bar-chart
' part, the line-chart part, then the value axes, and the first failing check returns False. The
' bar and line checks compare grouping settings and data labels, then compare each series' marker,
' name, category reference and value reference, pairing series in document order. The string and
' number comparers handle the references. The axis check reads the plot areas again by sheet index
' and compares each value axis title's text.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Drawing
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_1_5
  Inherits AbstractSpreadsheetVerifier

  Private Const SheetName As String = "月別集計"

  ''' <summary>判定</summary>
  Protected Overrides Function VerifyInner() As Boolean
    ' Both indexes are looked up by the same sheet name and are passed on unchecked, first to the
    ' chart lookup and later to IsSameValueAxis.
    Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(SheetName)
    Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(SheetName)
    ' Only the first chart on each sheet is compared, and any further chart is ignored.
    Dim workChart As DocumentFormat.OpenXml.Drawing.Charts.Chart = WorkDocument.GetCharts(workSheetIndex).FirstOrDefault()
    Dim answerChart As DocumentFormat.OpenXml.Drawing.Charts.Chart = AnswerDocument.GetCharts(answerSheetIndex).FirstOrDefault()

    '2軸グラフであること
    '縦棒グラフと折れ線グラフが、それぞれ存在すること
    '縦軸が使用されていること

    If workChart Is Nothing Then
      ' A work sheet with no chart fails at once, before any part of the answer chart is read.
      Return False
    End If

    ' The bar, line and axis checks must all pass. Because each chart check returns False when the
    ' work plot area lacks that chart type, the work chart must contain both a bar chart and a
    ' line chart.
    If Not IsSameBarChart(workChart.PlotArea.GetFirstChild(Of BarChart), answerChart.PlotArea.GetFirstChild(Of BarChart)) Then
      Return False
    ElseIf Not IsSameLineChart(workChart.PlotArea.GetFirstChild(Of LineChart), answerChart.PlotArea.GetFirstChild(Of LineChart)) Then
      Return False
    ElseIf Not IsSameValueAxis(workSheetIndex, answerSheetIndex) Then
      Return False
    End If

    Return True
  End Function


  ''' <summary>縦棒の判定</summary>
  ''' <param name="work">作業中ブック</param>
  ''' <param name="answer">模範解答</param>
  Private Function IsSameBarChart(ByVal work As BarChart, ByVal answer As BarChart) As Boolean
    If work Is Nothing Then
      Return False
    End If
    ' Direction and grouping are compared before any series is read, so a chart with a different
    ' bar direction or a stacked grouping fails here.
    If Not IsSameVal_OpenXmlLeafElement(work.BarDirection, answer.BarDirection) Then
      Return False
    ElseIf Not IsSameVal_OpenXmlLeafElement(work.BarGrouping, answer.BarGrouping) Then
      Return False
    ElseIf Not IsSameDataLabels(work.GetFirstChild(Of DataLabels), answer.GetFirstChild(Of DataLabels)) Then
      Return False
    ElseIf Not work.Elements(Of BarChartSeries).Count() = answer.Elements(Of BarChartSeries).Count() Then
      Return False
    Else
      For i = 0 To work.Elements(Of BarChartSeries).Count - 1
        Dim workBarChartSeries As BarChartSeries = work.Elements(Of BarChartSeries).ElementAt(i)
        Dim answerBarChartSeries As BarChartSeries = answer.Elements(Of BarChartSeries).ElementAt(i)

        ' マーカー

        Dim workMarker As Marker = workBarChartSeries.GetFirstChild(Of Marker)
        Dim answerMarker As Marker = answerBarChartSeries.GetFirstChild(Of Marker)
        ' The marker symbol is compared only when the answer series has a marker. If the answer
        ' series has none, any marker in the work series is accepted.
        If answerMarker IsNot Nothing Then
          If Not IsSameVal_OpenXmlLeafElement(workMarker.Symbol, answerMarker.Symbol) Then
            Return False
          End If
        End If

        ' 系列データ

        If Not IsSameStringReference(workBarChartSeries.SeriesText.StringReference, answerBarChartSeries.SeriesText.StringReference) Then
          Return False
        End If
        If Not IsSameStringReference(workBarChartSeries.GetFirstChild(Of CategoryAxisData).StringReference,
        answerBarChartSeries.GetFirstChild(Of CategoryAxisData).StringReference) Then
          Return False
        End If
        If Not IsSameNumberReference(workBarChartSeries.GetFirstChild(Of Values).NumberReference,
        answerBarChartSeries.GetFirstChild(Of Values).NumberReference) Then
          Return False
        End If
      Next
    End If

    Return True
  End Function


  ''' <summary>線の判定</summary>
  ''' <param name="work">作業中ブック</param>
  ''' <param name="answer">模範解答</param>
  Private Function IsSameLineChart(ByVal work As LineChart, ByVal answer As LineChart) As Boolean
    If work Is Nothing Then
      Return False
    End If
    ' Line charts are compared on grouping, the show-marker flag and the smooth flag before their
    ' data labels. A work chart whose lines are smoothed differently from the answer therefore
    ' fails here.
    If Not IsSameVal_OpenXmlLeafElement(work.Grouping, answer.Grouping) Then
      Return False
    ElseIf Not IsSameVal_OpenXmlLeafElement(work.GetFirstChild(Of ShowMarker), answer.GetFirstChild(Of ShowMarker)) Then
      Return False
    ElseIf Not IsSameVal_OpenXmlLeafElement(work.GetFirstChild(Of Smooth), answer.GetFirstChild(Of Smooth)) Then
      Return False
    ElseIf Not IsSameDataLabels(work.GetFirstChild(Of DataLabels), answer.GetFirstChild(Of DataLabels)) Then
      Return False
    ElseIf Not (work.Elements(Of LineChartSeries).Count() = answer.Elements(Of LineChartSeries).Count()) Then
      Return False
    Else
      For i = 0 To work.Elements(Of LineChartSeries).Count - 1
        Dim workLineChartSeries As LineChartSeries = work.Elements(Of LineChartSeries).ElementAt(i)
        Dim answerLineChartSeries As LineChartSeries = answer.Elements(Of LineChartSeries).ElementAt(i)

        ' マーカー

        Dim workMarker As Marker = workLineChartSeries.GetFirstChild(Of Marker)
        Dim answerMarker As Marker = answerLineChartSeries.GetFirstChild(Of Marker)
        If answerMarker IsNot Nothing Then
          ' The null-conditional passes Nothing as the work symbol when the work series has no
          ' marker, so the comparison receives an empty side instead of throwing.
          If Not IsSameVal_OpenXmlLeafElement(workMarker?.Symbol, answerMarker.Symbol) Then
            Return False
          End If
        End If

        ' 系列データ

        If Not IsSameStringReference(workLineChartSeries.SeriesText.StringReference, answerLineChartSeries.SeriesText.StringReference) Then
          Return False
        End If
        If Not IsSameStringReference(workLineChartSeries.GetFirstChild(Of CategoryAxisData).StringReference,
        answerLineChartSeries.GetFirstChild(Of CategoryAxisData).StringReference) Then
          Return False
        End If
        If Not IsSameNumberReference(workLineChartSeries.GetFirstChild(Of Values).NumberReference,
        answerLineChartSeries.GetFirstChild(Of Values).NumberReference) Then
          Return False
        End If
      Next
    End If

    Return True
  End Function


  ''' <summary>データラベルの比較</summary>
  ''' <param name="work">作業中ブック</param>
  ''' <param name="answer">模範解答</param>
  Private Function IsSameDataLabels(ByVal work As DataLabels, ByVal answer As DataLabels) As Boolean
    ' Two absent label sets count as a match. When labels are present they are compared as raw
    ' inner XML strings, so any difference in child order, attribute values or extra label
    ' settings fails even if the rendered labels look alike.
    If work Is Nothing AndAlso answer Is Nothing Then
      Return True
    ElseIf IsExistEither(work, answer) Then
      Return False
    End If
    Return work.InnerXml.Equals(answer.InnerXml)
  End Function


  ''' <summary>文字列の参照値の比較</summary>
  ''' <param name="work">作業中ブック</param>
  ''' <param name="answer">模範解答</param>
  Private Function IsSameStringReference(ByVal work As StringReference, ByVal answer As StringReference) As Boolean
    ' Two absent references count as a match. After that, the formula text must match exactly, so
    ' 'Sheet'!$A$1 and Sheet!$A$1 differ.
    If work Is Nothing AndAlso answer Is Nothing Then
      Return True
    ElseIf IsExistEither(work, answer) Then
      Return False
    ElseIf Not work.Formula.Text.Equals(answer.Formula.Text) Then
      Return False
    ElseIf Not IsSameVal_OpenXmlLeafElement(work.StringCache.PointCount, answer.StringCache.PointCount) Then
      Return False
    Else
      Dim workStringPoints As IEnumerable(Of StringPoint) = work.StringCache.Elements(Of StringPoint)
      Dim answerStringPoints As IEnumerable(Of StringPoint) = answer.StringCache.Elements(Of StringPoint)
      ' Cached string points are compared in order by the text of their value. For a point count
      ' of 12, the loop runs i = 0 to 11.
      For i = 0 To workStringPoints.Count - 1
        If Not workStringPoints(i).NumericValue.Text.Equals(answerStringPoints(i).NumericValue.Text) Then
          Return False
        End If
      Next
    End If
    Return True
  End Function


  ''' <summary>数値の参照値の比較</summary>
  ''' <param name="work">作業中ブック</param>
  ''' <param name="answer">模範解答</param>
  Private Function IsSameNumberReference(ByVal work As NumberReference, ByVal answer As NumberReference) As Boolean
    ' Two absent references count as a match. Otherwise the formula, the point count and each
    ' cached numeric value must match as text, so a cached 1 and 1.0 differ.
    If work Is Nothing AndAlso answer Is Nothing Then
      Return True
    ElseIf Not work.Formula.Text.Equals(answer.Formula.Text) Then
      Return False
    ElseIf Not IsSameVal_OpenXmlLeafElement(work.NumberingCache.PointCount, answer.NumberingCache.PointCount) Then
      Return False
    Else
      Dim workNumericPoints As IEnumerable(Of NumericPoint) = work.NumberingCache.Elements(Of NumericPoint)
      Dim answerNumericPoints As IEnumerable(Of NumericPoint) = answer.NumberingCache.Elements(Of NumericPoint)
      For i = 0 To workNumericPoints.Count - 1
        If Not workNumericPoints(i).NumericValue.Text.Equals(answerNumericPoints(i).NumericValue.Text) Then
          Return False
        End If
      Next
    End If
    Return True
  End Function


  ''' <summary>軸の判定</summary>
  ''' <param name="workSheetIndex">作業中ブックシート インデックス番号</param>
  ''' <param name="answerSheetIndex">模範解答ブックのシート インデックス番号</param>
  Private Function IsSameValueAxis(ByVal workSheetIndex As Integer, ByVal answerSheetIndex As Integer) As Boolean
    ' The plot areas are fetched again by sheet index rather than taken from the charts used
    ' above, and the first plot area found on each sheet is used.
    Dim workPlotArea As PlotArea = WorkDocument.GetPlotAreas(workSheetIndex).FirstOrDefault()
    Dim answerPlotArea As PlotArea = AnswerDocument.GetPlotAreas(answerSheetIndex).FirstOrDefault()

    If workPlotArea Is Nothing OrElse answerPlotArea Is Nothing Then
      Return False
    Else
      Dim workValueAxises As List(Of ValueAxis) = workPlotArea.Elements(Of ValueAxis).ToList
      Dim answerValueAxises As List(Of ValueAxis) = answerPlotArea.Elements(Of ValueAxis).ToList
      ' The value axis counts must match, so a single-axis work chart fails against a two-axis
      ' answer. The axes are then paired by their order in the plot area.
      If Not workValueAxises.Count = answerValueAxises.Count Then
        Return False
      Else
        For i = 0 To workValueAxises.Count - 1
          Dim workValueAxis As ValueAxis = workValueAxises(i)
          Dim answerValueAxis As ValueAxis = answerValueAxises(i)

          ' 存在確認

          If IsExistEither(workValueAxis, answerValueAxis) Then
            Return False
          End If

          ' タイトル

          Dim workTitle As Title = workValueAxis.GetFirstChild(Of Title)
          Dim answerTitle As Title = answerValueAxis.GetFirstChild(Of Title)

          ' 存在確認

          If IsExistEither(workTitle, answerTitle) Then
            Return False
          End If

          ' 内容がある場合

          If workTitle IsNot Nothing Then

            ' 文字列

            Dim workChartTexts As IEnumerable(Of ChartText) = workTitle.Elements(Of ChartText)()
            Dim answerChartTexts As IEnumerable(Of ChartText) = answerTitle.Elements(Of ChartText)()

            If Not workChartTexts.Count = answerChartTexts.Count Then
              Return False
            Else
              ' Chart texts are paired by position, and only the first run inside each one is
              ' compared. Text split across several runs is therefore judged by its first run
              ' alone.
              For j = 0 To workChartTexts.Count - 1
                Dim workRun As Run = workChartTexts(j).Descendants(Of Run).FirstOrDefault()
                Dim answerRun As Run = answerChartTexts(j).Descendants(Of Run).FirstOrDefault()

                ' 存在確認

                If IsExistEither(workRun, answerRun) Then
                  Return False
                End If

                ' 文字

                If IsExistEither(workRun.Text, answerRun.Text) Then
                  Return False
                End If
                If workRun.Text IsNot Nothing Then
                  ' Title text must match exactly, including case and spacing.
                  If Not workRun.Text.InnerText.Equals(answerRun.Text.InnerText) Then
                    Return False
                  End If
                End If
              Next
            End If
          End If
        Next
        ' Reached only after every pair of value axes has passed.
        Return True
      End If
    End If
  End Function

End Class
