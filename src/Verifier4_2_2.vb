' Checks the extended data-validation rules on the target sheet. VerifyInner requires the
' validation for A9:A13 to match the answer. VerifyInnerMistake passes only when the work sheet
' has extended validations and none of them covers A8, A14 or B9.
Imports Zalrovan.Mos.Mos2016.Core
Imports DocumentFormat.OpenXml
Imports System.Collections.Generic
Imports DocumentFormat.OpenXml.Office2010.Excel
Imports DocumentFormat.OpenXml.Drawing

Public Class Verifier4_2_2
  Inherits AbstractSpreadsheetVerifier

#Region " 設問毎の個別項目 読み込み対象のシートの宣言と読み込み "

  ''' <summary>対象のシート名</summary>
  Private Const TargetSheetName As String = "請求書"

#End Region

  ''' <summary>バリデーション。このプロジェクトひとつ分の作業内容をバリデーションします。</summary>
  Protected Overrides Function VerifyInner() As Boolean

    If Not IsSameX14DataValidation(TargetSheetName, "A9:A13") Then
      Return False
    End If

    Return True
  End Function

  Protected Overrides Function VerifyInnerMistake() As Boolean


    '誤答パターンが以下の場合
    '1.入力規則セル(ドロップダウンリスト)の条件がすべて担保されている場合

    Dim condition As New List(Of String)(New String() {"A8", "A14", "B9"}) ' 入力規則セル範囲外

    Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)

    Dim workDataValidations As DataValidations = WorkDocument.GetX14DataValidations(workSheetIndex)

    ' A work sheet with no extended validation block fails the mistake check outright.
    If workDataValidations Is Nothing Then
      Return False
    ElseIf workDataValidations.Elements(Of DataValidation).Count(
      Function(dv As DataValidation)
        ' Counts the validations whose reference sequence includes any of the three out-of-range
        ' cells. A single match is enough to return False.
        Return SpreadsheetDocument.IsInnerCell(dv.ReferenceSequence.Text, condition, False)
      End Function) > 0 Then
      Return False
    End If
    Return True
  End Function

End Class
