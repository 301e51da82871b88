' Passes when IsSameDataValidation finds matching validation over columns F to J in every row of
' the target sheet, which it receives by name rather than by index.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_1_2
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "アンケートデータ"

    ''' <inheritdoc />
    Protected Overrides Function VerifyInner() As Boolean

        If Not IsSameDataValidation( TargetSheetName, "F1:J1048576" ) Then Return False

        Return True
    End Function

End Class
