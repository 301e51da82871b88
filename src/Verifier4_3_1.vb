' Checks a carry-forward formula in column B of the target sheet, with a separate mistake path for
' the rows above and below it. For each row from 6 to 42, VerifyInner builds four accepted
' formulas that take column A when it is filled and otherwise take the value of column B in the
' row above. VerifyInnerMistake compares B5 and B43 as strings and then checks the B43 formula
' with no expected list.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_3_1
  Inherits AbstractSpreadsheetVerifier

#Region " 設問毎の個別項目 読み込み対象のシートの宣言と読み込み "

  ''' <summary>対象のシート名</summary>
  Private Const TargetSheetName As String = "入会者数"
#End Region

#Region " 設問毎の個別項目 読み込み対象データの宣言と読み込み "
#End Region

  ''' <summary>バリデーション。このプロジェクトひとつ分の作業内容をバリデーションします。</summary>
  Protected Overrides Function VerifyInner() As Boolean

    ' シート indexNumber

    Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
    Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

    ' シート存在確認

    If workSheetIndex < 0 Then
      Return False
    Else
      ' Rows 6 to 42 inclusive are checked. For row 6 the first form is IF(NOT(A6=""),A6,B5), so
      ' each row refers to the row above.
      For index = 6 To 42
        Dim expectedFormulaList As New List(Of String)

        expectedFormulaList.Add(String.Format("IF(NOT(A{0}=""""),A{0},B{1})", index, index - 1)) ' 表記ゆれ対策
        expectedFormulaList.Add(String.Format("IF(ISBLANK(A{0}),B{1},A{0})", index, index - 1))

        ' The OFFSET forms express the same carry-forward as an offset of one row up from the
        ' current B cell.
        expectedFormulaList.Add(String.Format("IF(A{0}="""",OFFSET(B{0},-1,0),A{0})", index))
        expectedFormulaList.Add(String.Format("IF(A{0}<>"""",A{0},OFFSET(B{0},-1,0))", index))

        If Not IsSameFormulaA1(workSheetIndex, index, "B", answerSheetIndex, expectedFormulaList) Then
          Return False
        End If
      Next
    End If

    Return True
  End Function

  Protected Overrides Function VerifyInnerMistake() As Boolean

    ' シート indexNumber

    Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
    Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

    ' Only a missing work sheet is caught here, and the answer index is passed on as it was looked
    ' up.
    If workSheetIndex < 0 Then
      Return False
    ElseIf Not IsSameString(workSheetIndex, answerSheetIndex, 5, "B", SheetIndexType.Work) Then
      Return False
    ElseIf Not IsSameString(workSheetIndex, answerSheetIndex, 43, "B", SheetIndexType.Work) Then
      Return False
    ElseIf Not IsSameFormulaA1(workSheetIndex, 43, "B", answerSheetIndex, Nothing) Then

      '誤答パターンが以下の場合
      '1.1～2019年12月までの累計入会者数が表示されていない場合
      Return False
    Else
      Return True
    End If
  End Function

End Class
