' Passes when IsSameScenarios judges the scenarios on the target sheet to be the same in the work
' and answer documents; the sheet is found by name in each.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_5_6
    Inherits AbstractSpreadsheetVerifier

    Const SheetName As String = "横浜支店売上平均"

    ''' <inheritdoc />
    Protected Overrides Function VerifyInner() As Boolean

        Dim sheetIndex = WorkDocument.GetSheetIndex( SheetName )
        Dim sheetIndexAns = AnswerDocument.GetSheetIndex( SheetName )

        If Not IsSameScenarios( sheetIndex, sheetIndexAns ) Then Return False

        Return True
    End Function

End Class
