' Compares the first chart on one sheet of the work and answer workbooks: first the chart style
' ID, then the colors of the pivot chart formats. VerifyInner hands the chart spaces to
' IsSamePivotChartColor, which pairs the pivot formats by position and passes each pair to
' IsSamePivotFormat. That method checks the format's shape-property fill and then its marker fill,
' both through IsSameSolidFill. Every step gates on IsExistEither before reading child elements,
' and the first difference returns False.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Drawing
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.Packaging
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_4_5
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "担当者別グラフ"

    Protected Overrides Function VerifyInner() As Boolean
        ' シートを検証
        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(TargetSheetName)

        ' A missing sheet in the work workbook fails at once; only the work index is tested here.
        If workSheetIndex < 0 Then
            Return False
        End If

        ' Only the first chart part on the sheet is compared.
        Dim workChartPart = Me.WorkDocument.GetChartParts(workSheetIndex).FirstOrDefault()
        Dim answerChartPart = Me.AnswerDocument.GetChartParts(answerSheetIndex).FirstOrDefault()

        If workChartPart Is Nothing Then
            Return False
        End If

        Dim workStyleId As String = Me.WorkDocument.GetChartStyleId(workChartPart)
        Dim answerStyleId As String = Me.AnswerDocument.GetChartStyleId(answerChartPart)

        ' スタイルIDを検証
        If Not answerStyleId.Equals(workStyleId) Then
            Return False
        End If

        Dim workChartSpace = workChartPart.ChartSpace
        Dim answerChartSpace = answerChartPart.ChartSpace

        ' シート内のChartSpaceが取得出来なければfalse
        If workChartSpace Is Nothing Then
            Return False
        End If

        ' ピボットグラフの色を検証
        If Not IsSamePivotChartColor(workChartSpace, answerChartSpace) Then
            Return False
        End If

        Return True
    End Function

    Private Function IsSamePivotChartColor(workChartSpace As ChartSpace, answerChartSpace As ChartSpace) As Boolean

        ' Only the first Chart element in each chart space is used.
        Dim workChart = workChartSpace.Elements(Of Charts.Chart)().FirstOrDefault()
        Dim answerChart = answerChartSpace.Elements(Of Charts.Chart)().FirstOrDefault()

        ' グラフを検証
        If Me.IsExistEither(workChart, answerChart) Then
            Return False
        End If

        Dim workPivotFormats = workChart.PivotFormats
        Dim answerPivotFormats = answerChart.PivotFormats

        ' ピボットグラフの書式を検証
        If Me.IsExistEither(workPivotFormats, answerPivotFormats) Then
            Return False
        End If

        Dim workPivotFormatList = workPivotFormats.Elements(Of PivotFormat)()
        Dim answerPivotFormatList = answerPivotFormats.Elements(Of PivotFormat)()

        ' ピボットグラフの書式数を検証
        If workPivotFormatList.Count <> answerPivotFormatList.Count Then
            Return False
        End If

        For i As Integer = 0 To workPivotFormatList.Count - 1
            Dim workPivotFormat = workPivotFormatList(i)
            Dim answerPivotFormat = answerPivotFormatList(i)

            ' ピボットグラフの各書式を検証
            If Not Me.IsSamePivotFormat(workPivotFormat, answerPivotFormat) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Fill is compared in two places: the format's own shape properties and the fill of its
    ''' marker's shape properties.
    ''' </summary>
    Private Function IsSamePivotFormat(ByVal workPivotFormat As PivotFormat, ByVal answerPivotFormat As PivotFormat) As Boolean
        Dim workShapeProperties = workPivotFormat.ShapeProperties
        Dim answerShapeProperties = answerPivotFormat.ShapeProperties

        ' 書式のスタイルを検証
        If Me.IsExistEither(workShapeProperties, answerShapeProperties) Then
            Return False
        End If

        If Not IsSameShapeProperty(workShapeProperties, answerShapeProperties) Then
            Return False
        End If

        Dim workMarker = workPivotFormat.Marker
        Dim answerMarker = answerPivotFormat.Marker

        Dim workChartShapeProperties = workMarker.ChartShapeProperties
        Dim answerChartShapeProperties = answerMarker.ChartShapeProperties

        If Me.IsExistEither(workChartShapeProperties, answerChartShapeProperties) Then
            Return False
        End If

        ' Markers without shape properties on both sides match.
        If workChartShapeProperties Is Nothing Then
            Return True
        End If

        ' Only the first SolidFill child is considered.
        Dim workSolidFill = workChartShapeProperties.Elements(Of SolidFill).FirstOrDefault()
        Dim answerSolidFill = answerChartShapeProperties.Elements(Of SolidFill).FirstOrDefault()

        If Me.IsExistEither(workSolidFill, answerSolidFill) Then
            Return False
        End If

        If Not IsSameSolidFill(workSolidFill, answerSolidFill) Then
            Return False
        End If

        Return True
    End Function

    Private Function IsSameShapeProperty(ByVal workShapeProperty As Charts.ShapeProperties, ByVal answerShapeProperty As Charts.ShapeProperties) As Boolean
        ' Both absent counts as a match, so formats without shape properties on either side pass
        ' this step.
        If workShapeProperty Is Nothing AndAlso answerShapeProperty Is Nothing Then
            Return True
        End If

        Dim workSolidFill = workShapeProperty.Elements(Of SolidFill).FirstOrDefault()
        Dim answerSolidFill = answerShapeProperty.Elements(Of SolidFill).FirstOrDefault()

        ' 塗りつぶしを検証
        If Me.IsExistEither(workSolidFill, answerSolidFill) Then
            Return False
        End If

        If Not IsSameSolidFill(workSolidFill, answerSolidFill) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Exactly one side missing fails and both missing passes; the same rule then applies to the
    ''' SchemeColor child. Only theme colors are compared, so two fills that both lack a SchemeColor
    ''' child count as equal whatever other color they hold.
    ''' </summary>
    Private Function IsSameSolidFill(ByVal workSolidFill As SolidFill, ByVal answerSolidFill As SolidFill) As Boolean

        If ((workSolidFill Is Nothing) Xor (answerSolidFill Is Nothing)) Then
            Return False
        End If

        If workSolidFill Is Nothing AndAlso answerSolidFill Is Nothing Then
            Return True
        End If

        Dim workSchemeColor = workSolidFill.Elements(Of SchemeColor).FirstOrDefault()
        Dim answerSchemeColor = answerSolidFill.Elements(Of SchemeColor).FirstOrDefault()

        If ((workSchemeColor Is Nothing) Xor (answerSchemeColor Is Nothing)) Then
            Return False
        End If

        If workSchemeColor Is Nothing AndAlso answerSchemeColor Is Nothing Then
            Return True
        End If

        ' 色を検証
        If Not Me.IsSameVal_OpenXmlSimpleType(Of EnumValue(Of SchemeColorValues))(workSchemeColor.Val, answerSchemeColor.Val, Nothing) Then
            Return False
        End If

        Return True
    End Function
End Class
