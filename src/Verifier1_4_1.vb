' Checks the named cell style 表見出し in the work workbook against the answer. It compares the six
' Apply flags, whether an alignment element exists, the horizontal alignment and the number format
' the style refers to. The style is fetched by name from each workbook, and every comparison must
' pass.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_4_1
    Inherits AbstractSpreadsheetVerifier

    Protected Overrides Function VerifyInner() As Boolean

        Dim workCellFormat As CellFormat = WorkDocument.GetCellStyleFormat("表見出し")
        Dim answerCellFormat As CellFormat = AnswerDocument.GetCellStyleFormat("表見出し")

        ' The six flags say which parts of the style take effect. Comparing them first catches a
        ' style whose alignment or format values match but are not switched on.
        If Not IsSameVal_OpenXmlSimpleType(workCellFormat.ApplyAlignment, answerCellFormat.ApplyAlignment, Nothing) Then Return False
        If Not IsSameVal_OpenXmlSimpleType(workCellFormat.ApplyBorder, answerCellFormat.ApplyBorder, Nothing) Then Return False
        If Not IsSameVal_OpenXmlSimpleType(workCellFormat.ApplyFill, answerCellFormat.ApplyFill, Nothing) Then Return False
        If Not IsSameVal_OpenXmlSimpleType(workCellFormat.ApplyFont, answerCellFormat.ApplyFont, Nothing) Then Return False
        If Not IsSameVal_OpenXmlSimpleType(workCellFormat.ApplyNumberFormat, answerCellFormat.ApplyNumberFormat, Nothing) Then Return False
        If Not IsSameVal_OpenXmlSimpleType(workCellFormat.ApplyProtection, answerCellFormat.ApplyProtection, Nothing) Then Return False

        Dim workCellAlignment As Alignment = workCellFormat.Alignment
        Dim answerCellAlignment As Alignment = answerCellFormat.Alignment

        ' A True result here fails the check before the horizontal value is read from either
        ' alignment.
        If IsExistEither(workCellAlignment, answerCellAlignment) Then Return False

        If Not IsSameVal_OpenXmlSimpleType(workCellAlignment.Horizontal, answerCellAlignment.Horizontal, Nothing) Then Return False

        ' Each numbering format is looked up in its own workbook, because a custom format id only
        ' has meaning within that workbook's stylesheet.
        Dim workNumberingFormat As NumberingFormat = WorkDocument.GetNumberingFormat(workCellFormat)
        Dim answerNumberingFormat As NumberingFormat = AnswerDocument.GetNumberingFormat(answerCellFormat)

        If Not IsSameNumberingFormat(workNumberingFormat, answerNumberingFormat) Then Return False
        Return True

    End Function

End Class
