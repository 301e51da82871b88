Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' [3_5_3] できなかった項目
''' </summary>
Public Class Verifier3_5_3
    Inherits AbstractSpreadsheetVerifier
    ' できなかった項目

    ''' <summary>
    ''' [3_5_3] できなかった項目
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' [3_5_3] 内部検証を行います
    ''' </summary>
    ''' <returns>内部検証が成功した場合True、失敗した場合Falseを返します</returns>
    Protected Overrides Function VerifyInner() As Boolean

        '検証
        Return Excel16Manager.Excel15Status.ExcelEx3_5_3Result

    End Function

End Class
