' Passes when cell L4 on the target sheet holds a COUNTIFS formula in one of four accepted forms.
' The forms cover both orders of the two criteria, with the colour pattern written with or without
' a trailing wildcard. IsSameFormulaA1 receives all four forms together with the answer sheet
' index.
Imports Zalrovan.Mos.Mos2016.Core
Imports System.Collections.Generic

Public Class Verifier4_2_3
  Inherits AbstractSpreadsheetVerifier

#Region " 設問毎の個別項目 読み込み対象のシートの宣言と読み込み "

  ''' <summary>対象のシート名</summary>
  Private Const TargetSheetName As String = "商品一覧"

#End Region

#Region " 設問毎の個別項目 読み込み対象データの宣言と読み込み "

  ''' <summary>検索式</summary>
  Private Shared _expectedFormulaBaseList As List(Of String)
  ''' <summary>検索式</summary>
  Private ReadOnly Property ExpectedFormulaBaseList As List(Of String)
    Get
      ' The list is built once and shared by all instances. Its entries are formula bodies without
      ' a leading equals sign.
      If _expectedFormulaBaseList Is Nothing Then
        _expectedFormulaBaseList = New List(Of String)()
        _expectedFormulaBaseList.Add("COUNTIFS(商品一覧[在庫],"">=100"",商品一覧[色],""*ブルー"")")
        _expectedFormulaBaseList.Add("COUNTIFS(商品一覧[在庫],"">=100"",商品一覧[色],""*ブルー*"")")
        _expectedFormulaBaseList.Add("COUNTIFS(商品一覧[色],""*ブルー"",商品一覧[在庫],"">=100"")")
        _expectedFormulaBaseList.Add("COUNTIFS(商品一覧[色],""*ブルー*"",商品一覧[在庫],"">=100"")")
      End If
      Return _expectedFormulaBaseList
    End Get
  End Property
#End Region

  ''' <summary>バリデーション。このプロジェクトひとつ分の作業内容をバリデーションします。</summary>
  Protected Overrides Function VerifyInner() As Boolean

    Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
    Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

    ' シート ( シート名 ) 存在確認

    If workSheetIndex = -1 OrElse answerSheetIndex = -1 Then
      ' A sheet index of -1 means the sheet was not found, so a missing sheet in either book fails
      ' before any formula is read.
      Return False
    ElseIf Not IsSameFormulaA1(workSheetIndex, 4, "L", answerSheetIndex, ExpectedFormulaBaseList) Then
      Return False
    End If

    Return True
  End Function

End Class
