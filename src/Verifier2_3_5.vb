' Checks that the work document defines the name コース一覧 and that its reference text equals an entry
' in ExpectedList.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_3_5
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "会費"
    Const DefinedName As String = "コース一覧"

    Public Shared ExpectedList As New List(Of String)(New String() {"会費!$A$4:$D$9"})

    Protected Overrides Function VerifyInner() As Boolean
        Dim work_sheet_index As Integer = WorkDocument.GetSheetIndex(TargetSheetName)

        ' シート存在なし
        If work_sheet_index < 0 Then
            Return False
        End If

        ' 名前定義の取得
        Dim w_defined_name As DocumentFormat.OpenXml.Spreadsheet.DefinedName
        ' Inside this class, DefinedName resolves to the string constant, which is why the OpenXml
        ' type is spelled in full above. CStr turns the Name attribute into a plain String for
        ' Equals.
        w_defined_name = WorkDocument.GetDefinedNames(work_sheet_index).FirstOrDefault(Function(dn) DefinedName.Equals(CStr(dn.Name)))

        ' 名前定義なし
        If w_defined_name Is Nothing Then
            Return False
        End If

        ' 参照範囲の比較
        Return ExpectedList.Contains(w_defined_name.InnerText)
    End Function
End Class
