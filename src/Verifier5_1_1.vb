' Compares the data validation on the 売上記録 sheet with the answer over D1:D1048576, the whole of
' column D, since 1048576 is the last row of an Excel worksheet.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier5_1_1
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "売上記録"

    Protected Overrides Function VerifyInner() As Boolean

        ' データの入力規則の設定は以下の順で検討する
        ' 一致
        ' 　設定内容一致
        ' 　入力範囲一致

        Return Me.IsSameDataValidation(TargetSheetName, "D1:D1048576")

    End Function

End Class
