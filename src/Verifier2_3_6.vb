Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' Checks the workbook calculation settings against the model answer.
''' </summary>
Public Class Verifier2_3_6
    Inherits AbstractSpreadsheetVerifier

    ''' <summary>
    ''' Compares two attributes of the workbook calculation properties, CalculationOnSave then
    ''' CalculationMode, and fails on the first that differs from the model answer.
    ''' </summary>
    Protected Overrides Function VerifyInner() As Boolean
        Dim target_calc_properties As CalculationProperties
        target_calc_properties = WorkDocument.GetCalculationProperties()
        Dim expected_calc_properties As CalculationProperties
        expected_calc_properties = AnswerDocument.GetCalculationProperties()

        ' 保存前に再計算
        If IsSameVal_OpenXmlSimpleType(target_calc_properties.CalculationOnSave, _
                                       expected_calc_properties.CalculationOnSave, _
                                       Nothing) = False Then
            ' A mismatch in recalculation before save ends the check without looking at the mode.
            Return False
        End If

        ' 計算方法
        If IsSameVal_OpenXmlSimpleType(target_calc_properties.CalculationMode, _
                                       expected_calc_properties.CalculationMode, _
                                       Nothing) = False Then
            ' CalculationMode must also match; for example, manual against automatic fails.
            Return False
        End If

        ' Both attributes matched.
        Return True
    End Function
End Class
