' Passes only when the NumberAsText registry setting, read through the Excel2016Registry helper,
' exists and holds 0.
#Region " 読み込むレジストリの宣言 "

#End Region

Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_2_4
  Inherits AbstractSpreadsheetVerifier

#Region " 設問毎の個別項目 読み込み対象のアイテムの宣言と読み込み "

#End Region

#Region " 設問毎の個別項目 読み込み対象データの宣言と読み込み "

#End Region

  ''' <summary>バリデーション。このプロジェクトひとつ分の作業内容をバリデーションします。</summary>
  Protected Overrides Function VerifyInner() As Boolean

    Dim numberAsTextRegistoryInfo = Excel2016Registry(Of Integer).NumberAsText.GetRegistoryInfo
    ' A missing key fails in the same way as a nonzero value.
    If Not numberAsTextRegistoryInfo.HasKey Then Return False
    If Not numberAsTextRegistoryInfo.Value = 0 Then Return False

    Return True
  End Function

End Class
