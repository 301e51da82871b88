' Checks the 入会者数 sheet of the work file. VerifyInner requires column I, rows 6 through 42, to
' hold one of two accepted IF/ROUND ratio formulas. VerifyInnerMistake compares I5 and I43 with
' the answer file. Both look up the sheet by name in the work and answer documents, and both fail
' at once when the work sheet is missing.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_3_2
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "入会者数"

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(TargetSheetName)

        If (workSheetIndex < 0) Then

            Return False

        End If

        ' 合計列に入っている数式を取得し、想定される数式と一致するか検証
        For rowIndex As Integer = 6 To 42

            Dim expectedFormulaList As New List(Of String)

            ' Both spellings of the same test are accepted; for row 6 the first gives
            ' IF(D6>0,ROUND(H6/D6,3),0). Only {0} appears in the templates, so the extra rowIndex
            ' - 1 argument has no effect on the text.
            expectedFormulaList.Add(String.Format("IF(D{0}>0,ROUND(H{0}/D{0},3),0)", rowIndex, rowIndex - 1))
            expectedFormulaList.Add(String.Format("IF(0<D{0},ROUND(H{0}/D{0},3),0)", rowIndex, rowIndex - 1))

            ' The first row that matches neither form ends the check with False, so all 37 rows
            ' must match.
            If (Not Me.IsSameFormulaA1(workSheetIndex, rowIndex, "I", answerSheetIndex, expectedFormulaList)) Then

                Return False

            End If

        Next

        Return True

    End Function
    Protected Overrides Function VerifyInnerMistake() As Boolean

        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(TargetSheetName)

        If (workSheetIndex < 0) Then

            Return False

        End If

        ' タイトル文字列のチェック
        If (Not Me.IsSameString(workSheetIndex, answerSheetIndex, 5, "I", AbstractSpreadsheetVerifier.SheetIndexType.CurrentCulture)) Then

            Return False

        End If

        ' 合計行
        If (Not Me.IsSameString(workSheetIndex, answerSheetIndex, 43, "I", AbstractSpreadsheetVerifier.SheetIndexType.CurrentCulture)) Then

            Return False

        End If

        ' Here the formula in I43 is compared with no list of accepted strings, unlike the rows
        ' checked in VerifyInner.
        If (Not Me.IsSameFormulaA1(workSheetIndex, 43, "I", answerSheetIndex, Nothing)) Then

            Return False

        End If

        Return True

    End Function

End Class
