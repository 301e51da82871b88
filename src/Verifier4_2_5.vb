' Passes when the DeveloperTools registry value reads 0. The value is read without first testing
' whether the key exists.
#Region " 読み込むレジストリの宣言 "

#End Region

Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_2_5
  Inherits AbstractSpreadsheetVerifier

#Region " 設問毎の個別項目 読み込み対象のアイテムの宣言と読み込み "

#End Region

#Region " 設問毎の個別項目 読み込み対象データの宣言と読み込み "

#End Region

  ''' <summary>バリデーション。このプロジェクトひとつ分の作業内容をバリデーションします。</summary>
  Protected Overrides Function VerifyInner() As Boolean

    Dim developerToolsRegistoryInfo = Excel2016Registry(Of Integer).DeveloperTools.GetRegistoryInfo
    If developerToolsRegistoryInfo.Value <> 0 Then Return False

    Return True
  End Function

End Class
