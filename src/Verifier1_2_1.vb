' Passes when IsSameWorkBookColorTheme, called with False, reports a matching workbook colour
' theme.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_2_1
    Inherits AbstractSpreadsheetVerifier
    Protected Overrides Function VerifyInner() As Boolean
        Return IsSameWorkBookColorTheme(False)
    End Function
End Class
