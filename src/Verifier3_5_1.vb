Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' [3_5_1] テーマの作成
''' </summary>
Public Class Verifier3_5_1
    Inherits AbstractSpreadsheetVerifier
    
    ''' <summary>
    ''' [3_5_1] テーマの作成
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' [3_5_1] 内部検証を行います
    ''' </summary>
    ''' <returns>内部検証が成功した場合True、失敗した場合Falseを返します</returns>
    Protected Overrides Function VerifyInner() As Boolean

        ' テーマファイルの存在を確認
        Dim fi = SettingsWorker3_5_1.GetThemeFileInfo()

        ' テーマファイルが存在しない場合
        If Not fi.Exists Then Return False

        ' テーマファイルの内容を比較
        Return IsSameWorkBookColorTheme(False)
    End Function

End Class
