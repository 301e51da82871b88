' Looks up the defined name 手ぶらキャンペーン among the work file's names for the 入会者数 sheet. It passes
' only if the name's reference text is exactly one of the ExpectedList strings.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_3_4
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "入会者数"
    Private Const DefinedName As String = "手ぶらキャンペーン"

    ''' <summary>
    ''' Both entries name the same two absolute ranges, C5:C42 and J5:O42, in either order; the
    ''' comparison is by exact text.
    ''' </summary>
    Public Shared ExpectedList As List(Of String) = _
        New List(Of String)(
            {
             "入会者数!$J$5:$O$42,入会者数!$C$5:$C$42",
             "入会者数!$C$5:$C$42,入会者数!$J$5:$O$42"
            }
        )

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)

        If (workSheetIndex < 0) Then

            Return False

        End If

        Dim dn_work As DocumentFormat.OpenXml.Spreadsheet.DefinedName

        dn_work = Me.WorkDocument.GetDefinedNames(workSheetIndex).FirstOrDefault(Function(dn) DefinedName.Equals(dn.Name))

        If (dn_work Is Nothing) Then

            Return False

        End If

        Return ExpectedList.Contains(dn_work.InnerText)

    End Function

End Class
