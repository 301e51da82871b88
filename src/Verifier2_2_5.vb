Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' Checks workbook structure protection.
''' </summary>
Public Class Verifier2_2_5
    Inherits AbstractSpreadsheetVerifier

    ''' <summary>
    ''' Passing both structural checks is not enough; the final result comes from
    ''' ExcelEx2_2_5Result, a Shared flag on Excel15Status, rather than from the saved file.
    ''' </summary>
    Protected Overrides Function VerifyInner() As Boolean
        Dim target_workbook_protection As WorkbookProtection
        target_workbook_protection = WorkDocument.GetWorkbookProtection()
        Dim expected_workbook_protection As WorkbookProtection
        expected_workbook_protection = AnswerDocument.GetWorkbookProtection()

        ' 要素存在
        If IsExistEither(target_workbook_protection, _
                         expected_workbook_protection) Then
            ' When IsExistEither returns true the check fails here, before LockStructure is read
            ' from either object.
            Return False
        End If

        ' 属性完全一致
        If IsSameVal_OpenXmlSimpleType(target_workbook_protection.LockStructure, _
                                       expected_workbook_protection.LockStructure, _
                                       Nothing) = False Then
            ' A LockStructure mismatch against the model answer fails without consulting the
            ' status flag.
            Return False
        End If

        ' 構造保護中かどうかのおかしい問題
        Return Excel16Manager.Excel15Status.ExcelEx2_2_5Result
    End Function
End Class
