' Compares the sheet protection settings of one named sheet between the work and answer workbooks.
' Both sheet indexes are looked up by name, and the protection element is fetched from each
' document. A single comparison then decides the result.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' [3_5_2] シートの保護
''' </summary>
Public Class Verifier3_5_2
    Inherits AbstractSpreadsheetVerifier
    ' シートの保護には、sheet?.xmlの<SheetProtection>要素が対応

    Private Const SheetName As String = "9月公演一覧"

    ''' <summary>
    ''' [3_5_2] シートの保護
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' [3_5_2] 内部検証を行います
    ''' </summary>
    ''' <returns>内部検証が成功した場合True、失敗した場合Falseを返します</returns>
    Protected Overrides Function VerifyInner() As Boolean

        Dim sheetIndexWork = WorkDocument.GetSheetIndex(SheetName)
        Dim sheetIndexAnswer = AnswerDocument.GetSheetIndex(SheetName)

        ' Both elements are passed to IsSameSheetProtection without a null check, so a missing
        ' element is judged inside that comparison.
        Dim sheetProtectionWork As SheetProtection = WorkDocument.GetSheetProtection(sheetIndexWork)
        Dim sheetProtectionAnswer As SheetProtection = AnswerDocument.GetSheetProtection(sheetIndexAnswer)

        ' shet *.xml の <sheetProtection> 要素を比較
        '# <sheetProtection> 要素が存在しない場合
        '   <sheetProtection>要素に必須の属性がない場合(sheet.use, objects.use, scenarios.use)
        If Not IsSameSheetProtection(sheetProtectionWork, sheetProtectionAnswer) Then Return False

        Return True

    End Function

End Class
