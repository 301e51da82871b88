' Checks that the target sheet holds a combination chart matching the answer. The counts of
' charts, line charts and bar charts must match, and so must the title. Category and value axes
' are compared pairwise in document order, and the first bar chart and first line chart must have
' the same settings. Finally, at least one AxisId of the line chart must equal the AxisId of the
' last category axis. Every step uses the first chart of each kind found on the sheet.
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml

Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' グラフの作成を確認するベリファイア
''' </summary>
Public Class Verifier2_2_3
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "クラス別平均"

    ''' <inheritdoc />
    Protected Overrides Function VerifyInner() As Boolean

        ' ターゲットシートの存在を確認
        Dim sheetIndex As Integer = WorkDocument.GetSheetIndex( TargetSheetName )
        Dim sheetIndexAns As Integer = AnswerDocument.GetSheetIndex( TargetSheetName )
        ' Only the work document's sheet index is checked; a negative index means the sheet was
        ' not found.
        If sheetIndex < 0 Then Return False

        ' グラフデータの存在を確認
        If WorkDocument.GetCharts( sheetIndex ).Count <> AnswerDocument.GetCharts( sheetIndexAns ).Count Then Return False
        ' Line and bar chart counts are compared separately, so the same total number of charts
        ' with different types still fails.
        If WorkDocument.GetLineCharts( sheetIndex ).Count <> AnswerDocument.GetLineCharts( sheetIndexAns ).Count Then Return False
        If WorkDocument.GetBarCharts( sheetIndex ).Count <> AnswerDocument.GetBarCharts( sheetIndexAns ).Count Then Return False

        ' 最初のChartを得る
        Dim chart As DocumentFormat.OpenXml.Drawing.Charts.Chart = WorkDocument.GetCharts( sheetIndex ).FirstOrDefault()
        Dim chartAns As DocumentFormat.OpenXml.Drawing.Charts.Chart = AnswerDocument.GetCharts( sheetIndexAns ).FirstOrDefault()

        ' 指定されたタイトルのグラフであることを確認
        If Not Me.IsSameGraphTitle( chart, chartAns ) Then Return False

        ' 自動削除されてない軸データの数が一致するか（現在はCategoryAxis確認）
        Dim catAxises As IEnumerable(Of CategoryAxis) = chart.Descendants(Of CategoryAxis)()
        Dim catAxisesAns As IEnumerable(Of CategoryAxis) = chartAns.Descendants(Of CategoryAxis)()
        ' Equal counts are required before pairing, so the loop below never reads past either
        ' sequence.
        If Not catAxises.Count() = catAxisesAns.Count() Then Return False

        ' 自動削除されている、いないフラグが一致するか（現在はCategoryAxis確認）
        For index = 0 To catAxises.Count() - 1
            If Not IsSameCategoryAxis( catAxises(index), catAxisesAns(index) ) Then Return False
        Next

        ' 自動削除されてない軸データの数が一致するか（現在はValueAxis確認）
        Dim valAxises As IEnumerable(Of ValueAxis) = chart.Descendants(Of ValueAxis)()
        Dim valAxisesAns As IEnumerable(Of ValueAxis) = chartAns.Descendants(Of ValueAxis)()
        ' Value axes are counted and paired by position in the same way as the category axes.
        If Not valAxises.Count() = valAxisesAns.Count() Then Return False

        ' 自動削除されている、いないフラグが一致するか（現在はValueAxis確認）
        For index = 0 To valAxises.Count() - 1
            If Not IsSameValueAxis( valAxises(index), valAxisesAns(index) ) Then Return False
        Next

        ' グラフの種類とその設定が一致するか（棒グラフ）
        Dim barChart As BarChart = WorkDocument.GetBarCharts( sheetIndex ).FirstOrDefault()
        Dim barChartAns As BarChart = AnswerDocument.GetBarCharts( sheetIndexAns ).FirstOrDefault()
        If Not IsSameBarChart( barChart, barChartAns ) Then Return False

        ' 指定された折れ線グラフのShapeTypeが一致するか
        Dim lineChart As LineChart = WorkDocument.GetLineCharts( sheetIndex ).FirstOrDefault()
        Dim lineChartAns As LineChart = AnswerDocument.GetLineCharts( sheetIndexAns ).FirstOrDefault()
        If Not IsSameLineChart( lineChart, lineChartAns ) Then Return False

        ' 主軸にBarChartも所属させているCategoryAxisを取得
        Dim isContainsMainGroup = False
        ' The last category axis in document order is taken as the main axis that the line chart
        ' must share.
        Dim mainCatAxis As CategoryAxis = catAxises.LastOrDefault()

        '  タイプの違う折れ線グラフの軸を、全部、主軸に含む
        For Each axid As AxisId In lineChart.Elements(Of AxisId)()
            ' OrElse stops comparing once one AxisId matches; if the line chart has no AxisId
            ' children, the flag stays False and the check fails.
            isContainsMainGroup = isContainsMainGroup OrElse Me.IsSameVal_OpenXmlLeafElement( mainCatAxis.AxisId, axid )
        Next
        If Not isContainsMainGroup Then Return False

        Return True
    End Function

End Class
