' Verifies the Data Consolidate settings on the target sheet. VerifyInner takes the first
' DataConsolidate element from each sheet and passes it to IsSameDataConsolidate. That method
' compares top labels and link, requires the work workbook's function to be Sum when set, then
' compares the reference count. Finally it matches the data reference of each listed source sheet
' through the inherited IsSameDataReference, stopping at the first difference.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_5_2
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "上半期集計"

    ''' <summary>
    ''' Source sheet names, each matched exactly against a data reference's Sheet attribute, and
    ''' checked in this order.
    ''' </summary>
    Private Shared ReadOnly Property ConsolidateSheetList As New List(Of String) From {
        "南青山店",
        "西新宿店",
        "自由が丘店"
    }

    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(TargetSheetName)

        ' The sheet must exist in both workbooks.
        If workSheetIndex = -1 OrElse answerSheetIndex = -1 Then
            Return False
        End If

        Dim workSheet As Worksheet = Me.WorkDocument.GetWorkSheet(workSheetIndex)
        Dim answerSheet As Worksheet = Me.AnswerDocument.GetWorkSheet(answerSheetIndex)

        ' Descendants finds the element anywhere under the worksheet; only the first one is used.
        Dim workDataConsolidate As DataConsolidate = workSheet.Descendants(Of DataConsolidate)().FirstOrDefault()
        Dim answerDataConsolidate As DataConsolidate = answerSheet.Descendants(Of DataConsolidate)().FirstOrDefault()

        If Not Me.IsSameDataConsolidate(workDataConsolidate, answerDataConsolidate, ConsolidateSheetList) Then
            Return False
        End If

        Return True
    End Function

    Private Function IsSameDataConsolidate(ByVal workDataConsolidate As DataConsolidate, ByVal answerDataConsolidate As DataConsolidate, ByVal consolidateSheetList As List(Of String)) As Boolean
        If Me.IsExistEither(workDataConsolidate, answerDataConsolidate) Then
            Return False
        End If

        ' Neither sheet having consolidation settings counts as a match.
        If workDataConsolidate Is Nothing AndAlso answerDataConsolidate Is Nothing Then
            Return True
        End If

        ' 統合の基準（上端行）を検証
        If Not Me.IsSameVal_OpenXmlSimpleType(workDataConsolidate.TopLabels, answerDataConsolidate.TopLabels, Nothing) Then
            Return False
        End If

        ' 統合元データとのリンクを検証
        If Not Me.IsSameVal_OpenXmlSimpleType(workDataConsolidate.Link, answerDataConsolidate.Link, Nothing) Then
            Return False
        End If

        ' 集計方法（合計であればOK）を検証
        If workDataConsolidate.Function IsNot Nothing Then
            If workDataConsolidate.Function.Value <> DataConsolidateFunctionValues.Sum Then
                Return False
            End If
        End If

        Dim workDataReferences = workDataConsolidate.DataReferences
        Dim answerDataReferences = answerDataConsolidate.DataReferences

        ' 統合元範囲が存在するか検証
        If Me.IsExistEither(workDataReferences, answerDataReferences) Then
            Return False
        End If

        If workDataReferences Is Nothing AndAlso answerDataReferences Is Nothing Then
            Return True
        End If

        ' 統合元範囲の数が一致するか検証
        If Not Me.IsSameVal_OpenXmlSimpleType(workDataReferences.Count, answerDataReferences.Count, Nothing) Then
            Return False
        End If

        ' 各シート指定の統合元範囲が一致しているか検証
        For Each sheetName As String In consolidateSheetList
            ' References are found by sheet name rather than by position, so their order in the
            ' file does not affect the result.
            Dim workDataReference = workDataReferences.Elements(Of DataReference)().FirstOrDefault(Function(dr) dr.Sheet IsNot Nothing AndAlso dr.Sheet.Value.Equals(sheetName))
            Dim answerDataReference = answerDataReferences.Elements(Of DataReference)().FirstOrDefault(Function(dr) dr.Sheet IsNot Nothing AndAlso dr.Sheet.Value.Equals(sheetName))

            If Not Me.IsSameDataReference(workDataReference, answerDataReference) Then
                Return False
            End If
        Next

        Return True
    End Function
End Class
