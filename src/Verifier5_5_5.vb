' Checks a workbook's defined names against an answer workbook. VerifyInner requires both to hold
' the same number of names, and each work name must match some answer name on both name text and
' reference. Before comparing, GetReference drops any sheet prefix ending in '!', so only the
' range part is compared.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' OUTLINE/5-5_名前/5_5_5.vb
''' 5-5-5．セル範囲「A1:E1」に定義されている名前「印刷対象」をすべて削除します。
''' </summary>
Public Class Verifier5_5_5
    Inherits AbstractSpreadsheetVerifier
    Private Shared _definedNames As List(Of String)

    Protected Overrides Function VerifyInner() As Boolean
        Dim definedNames = Me.WorkDocument.Document.WorkbookPart.Workbook.DefinedNames
        ' A work book with no DefinedNames element fails outright, whatever the answer holds.
        If definedNames Is Nothing Then
            Return False
        End If
        Dim workNames = definedNames.ToList()
        Dim answerNames = Me.AnswerDocument.Document.WorkbookPart.Workbook.DefinedNames.ToList()
        ' The work book must keep as many names as the answer, and every name left in it needs an
        ' answer name with the same name and reference; any extra or missing name fails.
        If workNames.Count <> answerNames.Count Then
            Return False
        End If
        For Each workDefinedName As DefinedName In workNames
            Dim isDeleted As Boolean = False
            Dim workReference As String = GetReference(workDefinedName.InnerText)
            For Each answerDefinedName As DefinedName In answerNames
                Dim answerReference As String = GetReference(answerDefinedName.InnerText)
                ' String.Equals compares ordinally, so a difference only in letter case counts as
                ' a mismatch.
                If workReference.Equals(answerReference) _
                    AndAlso workDefinedName.Name.InnerText.Equals(answerDefinedName.Name.InnerText) Then
                    isDeleted = True
                    Exit For
                End If
            Next
            ' 問題で指定された名前がひとつでも削除されていない場合、不正解
            If Not isDeleted Then
                Return False
            End If
        Next
        Return True
    End Function

    Private Function GetReference(definedNameValue As String) As String
        ' Only the segment between the first and second '!' is returned; e.g. "Sheet1!$A$1:$E$1"
        ' gives "$A$1:$E$1", while text without '!' comes back unchanged.
        Dim splitedValue() As String = definedNameValue.Split("!"c)
        If splitedValue.Count() = 1 Then
            Return definedNameValue
        Else
            Return splitedValue(1)
        End If
    End Function

End Class
