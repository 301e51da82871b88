' Snapshots three Excel registry values, overwrites them with fixed values and later writes the
' snapshots back. The snapshots are kept in Shared fields, so RestoreSettingsInner only has
' something to write after BackupSettingsInner has run in this process. RemoveBackupSettingsInner
' sets them back to Nothing. The three methods that take a mode act only for
' RestoreMode.BackupExam. RemoveSettingsInner takes no mode and writes its values on every call.
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' レポート_部屋別集計_1
''' </summary>
Public Class SettingsWorker1
    Inherits AbstractSettingsWorker

    ''' <summary>
    ''' Shared by every SettingsWorker1 instance, and Nothing until BackupSettingsInner runs with
    ''' BackupExam.
    ''' </summary>
    Private Shared _vbaWarningsUserValues As RegistoryInfo(Of Integer)
    Private Shared _developerTools As RegistoryInfo(Of Integer)
    Private Shared _accessVBOMUserValues As RegistoryInfo(Of Integer)

    ''' <summary>
    '''レポート_部屋別集計_1のマクロ関連の設定をバックアップする
    ''' </summary>
    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        If Not mode = RestoreMode.BackupExam Then
            Return
        End If

        '対象コース用レジストリ情報の取得
        _vbaWarningsUserValues = Excel2016Registry(Of Integer).VBAWarnings.GetRegistoryInfo()
        _accessVBOMUserValues = Excel2016Registry(Of Integer).AccessVBOM.GetRegistoryInfo()
        _developerTools = Excel2016Registry(Of Integer).DeveloperTools.GetRegistoryInfo()

    End Sub

    ''' <summary>
    ''' レポート_部屋別集計_1のマクロ関連の設定をリストアする。
    ''' </summary>
    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        If Not mode = RestoreMode.BackupExam Then
            Return
        End If

        ' Writes back the values captured by BackupSettingsInner. These fields are still Nothing
        ' if that backup did not run first with BackupExam.
        Excel2016Registry(Of Integer).VBAWarnings.SetRegistoryInfo(_vbaWarningsUserValues)
        Excel2016Registry(Of Integer).AccessVBOM.SetRegistoryInfo(_accessVBOMUserValues)
        Excel2016Registry(Of Integer).DeveloperTools.SetRegistoryInfo(_developerTools)

    End Sub

    ''' <summary>
    '''レポート_部屋別集計_1のマクロ関連の設定を消去する
    ''' </summary>
    Protected Overrides Sub RemoveSettingsInner()
        '対象コースのレジストリ情報の設定、消去
        Excel2016Registry(Of Integer).VBAWarnings.SetValueToRegistry(1)
        ' The fixed values are 1, 1 and 0. They are applied whatever mode the caller is in.
        Excel2016Registry(Of Integer).AccessVBOM.SetValueToRegistry(1)
        Excel2016Registry(Of Integer).DeveloperTools.SetValueToRegistry(0)
    End Sub

    ''' <summary>
    ''' レポート_部屋別集計_1のバックアップしたマクロ関連の設定をすべて削除する
    ''' </summary>
    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
        If Not mode = RestoreMode.BackupExam Then
            Return
        End If

        _vbaWarningsUserValues = Nothing
        _accessVBOMUserValues = Nothing
        _developerTools = Nothing
    End Sub
End Class
