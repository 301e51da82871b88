' Checks that the work workbook defines two named ranges over fixed blocks of the target sheet,
' and stops at the first condition that fails. The sheet must exist first. Its index is then used
' to fetch the defined names, and each expected name is located and checked in turn.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_2_5
    Inherits AbstractSpreadsheetVerifier

    Private Const WorkSheetName As String = "VIP会員来月売上目標"
    Private Const ExpectedDefineName1 As String = "VIP会員今月売上数"
    Private Const ExpectedDefinedNameArea1 As String = "VIP会員来月売上目標!$A$3:$C$8"
    Private Const ExpectedDefineName2 As String = "VIP会員来月目標数"
    Private Const ExpectedDefinedNameArea2 As String = "VIP会員来月売上目標!$A$10:$C$15"

    Protected Overrides Function VerifyInner() As Boolean

        Dim targetIndex As Integer = WorkDocument.GetSheetIndex(WorkSheetName)
        If targetIndex < 0 Then Return False

        Dim targetDefinedName As DefinedName

        Dim definedNames1 As IEnumerable(Of DefinedName) = WorkDocument.GetDefinedNames(targetIndex)
        targetDefinedName = definedNames1.FirstOrDefault(Function(n) n.Name.Value.Equals(ExpectedDefineName1))
        If targetDefinedName Is Nothing Then Return False
        ' A name carrying a LocalSheetId is scoped to one sheet, so only a workbook-level name
        ' passes.
        If targetDefinedName.LocalSheetId IsNot Nothing Then Return False
        ' The reference text must match exactly, including the sheet name and the absolute $
        ' markers, so a relative form such as A3:C8 would fail.
        If Not targetDefinedName.InnerText.Equals(ExpectedDefinedNameArea1) Then Return False

        Dim definedNames2 As IEnumerable(Of DefinedName) = WorkDocument.GetDefinedNames(targetIndex)
        targetDefinedName = definedNames2.FirstOrDefault(Function(n) n.Name.Value.Equals(ExpectedDefineName2))
        If targetDefinedName Is Nothing Then Return False
        If targetDefinedName.LocalSheetId IsNot Nothing Then Return False
        If Not targetDefinedName.InnerText.Equals(ExpectedDefinedNameArea2) Then Return False

        Return True

    End Function

End Class
