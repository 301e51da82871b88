' Takes its result from a flag read through Excel16Manager.Excel15Status rather than from either
' workbook, so no sheet is inspected here.
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[競合店調査① ]シートに対して、以下の操作を行ってください。
''' 操作：
''' [C8:D10]セルを結合してください。
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_4_2
    Inherits AbstractSpreadsheetVerifier

    Protected Overrides Function VerifyInner() As Boolean
        Return Excel16Manager.Excel15Status.ExcelEx5_4_2Result
    End Function

End Class
