' Checks that the check box on the fee-calculation sheet is linked to the same cell as in the
' answer workbook. In each workbook, the worksheet part is searched for the first control
' properties part whose form control is a check box. Only the FmlaLink attributes of the two are
' compared. Other check box settings, and any further check boxes on the sheet, are not examined.
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Office2010.Excel
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_3_3
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "料金計算"

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        If workSheetIndex < 0 Then Return False

        Dim workWorkSheetPart As WorksheetPart = WorkDocument.GetWorkSheetPart(workSheetIndex)
        Dim answerWorkSheetPart As WorksheetPart = AnswerDocument.GetWorkSheetPart(answerSheetIndex)

        Dim workSheetControlPropertyPart As ControlPropertiesPart
        ' Both null tests guard the read of Value, because a control properties part may lack
        ' FormControlProperties or an ObjectType. Such parts are skipped rather than raising an
        ' error.
        workSheetControlPropertyPart = workWorkSheetPart.ControlPropertiesParts.FirstOrDefault(Function(c) (c.FormControlProperties IsNot Nothing AndAlso
                                                                                               c.FormControlProperties.ObjectType IsNot Nothing AndAlso
                                                                                               (c.FormControlProperties.ObjectType.Value = ObjectTypeValues.CheckBox)))

        Dim answerSheetControlPropertyPart As ControlPropertiesPart
        answerSheetControlPropertyPart = answerWorkSheetPart.ControlPropertiesParts.FirstOrDefault(Function(c) (c.FormControlProperties IsNot Nothing AndAlso
                                                                                                      c.FormControlProperties.ObjectType IsNot Nothing AndAlso
                                                                                                      (c.FormControlProperties.ObjectType.Value = ObjectTypeValues.CheckBox)))

        ' A work sheet with no check box fails here.
        If workSheetControlPropertyPart Is Nothing Then Return False

        Dim workFormControlProperties As FormControlProperties = workSheetControlPropertyPart.FormControlProperties
        Dim ansFormControlProperties As FormControlProperties = answerSheetControlPropertyPart.FormControlProperties

        ' FmlaLink holds the linked cell reference, so a box linked to a different cell fails.
        If Not IsSameVal_OpenXmlSimpleType(workFormControlProperties.FmlaLink, ansFormControlProperties.FmlaLink, Nothing) Then Return False

        Return True

    End Function

End Class
