' Returns the ExcelEx4_4_2Result flag from Excel16Manager.Excel15Status unchanged; neither
' document is read.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_4_2
    Inherits AbstractSpreadsheetVerifier

    Protected Overrides Function VerifyInner() As Boolean

        Return Excel16Manager.Excel15Status.ExcelEx4_4_2Result

    End Function

End Class
