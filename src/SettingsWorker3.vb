' Saves the single DeveloperTools registry value in a Shared field, sets it to 0 and later writes
' the saved value back. Only RestoreMode.BackupExam triggers backup, restore or discarding of the
' snapshot. RemoveSettingsInner writes on every call.
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' 請求書_3
''' </summary>
Public Class SettingsWorker3
    Inherits AbstractSettingsWorker

    ''' <summary>
    ''' Shared by all instances, and Nothing until a BackupExam backup has run.
    ''' </summary>
    Private Shared _developerTools As RegistoryInfo(Of Integer)

    ''' <summary>
    '''請求書_3のマクロ関連の設定をバックアップする
    ''' </summary>
    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        If Not mode = RestoreMode.BackupExam Then
            Return
        End If

        '対象コース用レジストリ情報の取得
        _developerTools = Excel2016Registry(Of Integer).DeveloperTools.GetRegistoryInfo()

    End Sub

    ''' <summary>
    ''' 請求書_3のマクロ関連の設定をリストアする。
    ''' </summary>
    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        If Not mode = RestoreMode.BackupExam Then
            Return
        End If

        ' Writes back whatever BackupSettingsInner stored, which is Nothing if it never ran with
        ' BackupExam.
        Excel2016Registry(Of Integer).DeveloperTools.SetRegistoryInfo(_developerTools)

    End Sub

    ''' <summary>
    '''請求書_3のマクロ関連の設定を消去する
    ''' </summary>
    Protected Overrides Sub RemoveSettingsInner()
        '対象コースのレジストリ情報の設定、消去
        Excel2016Registry(Of Integer).DeveloperTools.SetValueToRegistry(0)
    End Sub

    ''' <summary>
    ''' 請求書_3のバックアップしたマクロ関連の設定をすべて削除する
    ''' </summary>
    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
        If Not mode = RestoreMode.BackupExam Then
            Return
        End If

        _developerTools = Nothing
    End Sub
End Class
