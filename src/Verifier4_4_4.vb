' Checks the first pivot table and the first bar chart on 利用状況分析 in the work file, in this order.
' The data fields are compared with those of the answer's pivot table. The chart must contain an
' h:mm time format code. The work pivot table must carry no format entries.
' IsSamePivotTableDefinition_DataFields compares the count attribute, then walks the DataField
' children pairwise and hands each pair to IsSameDataField. Both methods return True when both
' sides are Nothing, and return False when IsExistEither reports the pair.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_4_4
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "利用状況分析"

    ''' <summary>
    ''' The plain time format and its ;@ variant are both accepted, since either can describe the
    ''' same display.
    ''' </summary>
    Public Shared ExpectedList As List(Of String) = _
        New List(Of String)(
            {
             "h:mm;@",
             "h:mm"
            }
        )

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(TargetSheetName)

        If (workSheetIndex < 0) Then

            Return False

        End If

        Dim workPivotTableDef As DocumentFormat.OpenXml.Spreadsheet.PivotTableDefinition
        Dim answerPivotTableDef As DocumentFormat.OpenXml.Spreadsheet.PivotTableDefinition

        ' ピボットテーブルの取得
        workPivotTableDef = Me.WorkDocument.GetPivotTableDefinition(workSheetIndex, 0)
        answerPivotTableDef = Me.AnswerDocument.GetPivotTableDefinition(answerSheetIndex, 0)

        ' データフィールド
        If (Not Me.IsSamePivotTableDefinition_DataFields(workPivotTableDef, answerPivotTableDef)) Then

            Return False

        End If

        ' 軸ラベル
        Dim workBarChart As DocumentFormat.OpenXml.Drawing.Charts.BarChart =
            Me.WorkDocument.GetBarCharts(workSheetIndex).FirstOrDefault()

        If (workBarChart Is Nothing) Then

            Return False

        End If

        ' Descendants searches the bar chart element at every depth, so a matching FormatCode
        ' anywhere beneath it satisfies this check.
        If (workBarChart.Descendants(Of DocumentFormat.OpenXml.Drawing.Charts.FormatCode).FirstOrDefault(Function(fc) ExpectedList.Contains(fc.Text)) Is Nothing) Then

            Return False

        End If

        ' テーブルスタイルオプション
        If (Not workPivotTableDef.Formats Is Nothing AndAlso 0 < workPivotTableDef.Formats.Count.Value) Then

            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' Compares the two pivot tables' data fields by count and then pair by pair in document order.
    ''' For example, work fields (A, B) against answer fields (A, B) compare index 0 with 0 and 1
    ''' with 1, and (B, A) against (A, B) fails at index 0.
    ''' </summary>
    Protected Function IsSamePivotTableDefinition_DataFields(workPivotTableDefinition As DocumentFormat.OpenXml.Spreadsheet.PivotTableDefinition, answerPivotTableDefinition As DocumentFormat.OpenXml.Spreadsheet.PivotTableDefinition) As Boolean

        If (workPivotTableDefinition Is Nothing AndAlso answerPivotTableDefinition Is Nothing) Then

            Return True

        End If

        If (Me.IsExistEither(workPivotTableDefinition, answerPivotTableDefinition)) Then

            Return False

        End If

        Dim workDataFields As DocumentFormat.OpenXml.Spreadsheet.DataFields = workPivotTableDefinition.DataFields
        Dim answerDataFields As DocumentFormat.OpenXml.Spreadsheet.DataFields = answerPivotTableDefinition.DataFields

        If (workDataFields Is Nothing AndAlso answerDataFields Is Nothing) Then

            Return True

        End If

        If (Me.IsExistEither(workDataFields, answerDataFields)) Then

            Return False

        End If

        ' The count attribute is compared first, so the pairwise loop below normally visits
        ' equally long sequences.
        If (Not Me.IsSameVal_OpenXmlSimpleType(workDataFields.Count, answerDataFields.Count, Nothing)) Then

            Return False

        End If

        Dim workChildNodes As IEnumerable(Of DocumentFormat.OpenXml.Spreadsheet.DataField) = _
            workDataFields.Elements(Of DocumentFormat.OpenXml.Spreadsheet.DataField)()
        Dim answerChildNodes As IEnumerable(Of DocumentFormat.OpenXml.Spreadsheet.DataField) = _
            answerDataFields.Elements(Of DocumentFormat.OpenXml.Spreadsheet.DataField)()

        ' Only the work side's children drive the loop. A missing answer child at some position
        ' becomes Nothing through ElementAtOrDefault, and IsSameDataField decides that pair.
        For nodeIndex As Integer = 0 To workChildNodes.Count - 1

            If (Not Me.IsSameDataField(workChildNodes.ElementAtOrDefault(nodeIndex), answerChildNodes.ElementAtOrDefault(nodeIndex))) Then

                Return False

            End If

        Next

        Return True

    End Function

    ''' <summary>
    ''' Two data fields match when both are Nothing, or when both exist and their Name caption and
    ''' Field index are equal.
    ''' </summary>
    Protected Function IsSameDataField(work As DocumentFormat.OpenXml.Spreadsheet.DataField, answer As DocumentFormat.OpenXml.Spreadsheet.DataField) As Boolean

        If (work Is Nothing AndAlso answer Is Nothing) Then

            Return True

        End If

        If (Me.IsExistEither(work, answer)) Then

            Return False

        End If

        If (Not Me.IsSameVal_OpenXmlSimpleType(work.Name, answer.Name, Nothing)) Then

            Return False

        End If

        ' Field is the index of the source field in the pivot cache, so two data fields with the
        ' same caption over different sources still differ.
        If (Not Me.IsSameVal_OpenXmlSimpleType(work.Field, answer.Field, Nothing)) Then

            Return False

        End If

        Return True

    End Function

End Class
