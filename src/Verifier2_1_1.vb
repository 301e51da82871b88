' Passes when the conditional formatting on the target sheet covering the whole of column K, rows
' 1 to 1048576, matches as judged by IsSameConditionalFormatting.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_1_1
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "アンケートデータ"

    ''' <inheritdoc />
    Protected Overrides Function VerifyInner() As Boolean

        Dim sheetIndex = WorkDocument.GetSheetIndex( TargetSheetName )
        If Not IsSameConditionalFormatting( sheetIndex, "K1:K1048576", Nothing ) Then Return False

        Return True

    End Function

End Class
