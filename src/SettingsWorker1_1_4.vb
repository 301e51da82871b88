' Backs up and restores one chart template file in the user's roaming Charts template folder.
' RestoreMode picks the backup folder the file is copied to or from. Backup deletes any older copy
' first, so the backup reflects the current state, including a missing template. If the user has
' no template, no backup is left behind, and restore then deletes the target and copies nothing,
' so the user again has no template. There are no settings to clear, so both Remove methods are
' empty.
Imports System.IO

Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' レポート_部屋別集計_1.1.4
''' </summary>
Public Class SettingsWorker1_1_4
    Inherits AbstractSettingsWorker

    ''' <summary>
    '''レポート_部屋別集計_1.1.4 グラフ回答のバックアップ
    ''' </summary>
    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        Dim method As GetBackupPathMethod = Nothing
        ' Only BackupExam and UserRestore choose a folder. The chosen delegate is invoked below to
        ' get the backup directory.
        Select Case mode
            Case RestoreMode.BackupExam
                method = AddressOf GetBackupPath
            Case RestoreMode.UserRestore
                method = AddressOf GetBackupWorkPath
        End Select
        Try
            Dim chartfile As FileInfo = GetChartFileInfo()
            Dim backupedChartfile As FileInfo = New FileInfo(Path.Combine(method.Invoke.FullName, chartfile.Name))
            If backupedChartfile.Exists Then
                ' FileInfo.CopyTo without the overwrite flag throws IOException when the
                ' destination exists, so the old backup is deleted first.
                backupedChartfile.Delete()
            End If

            If chartfile.Exists Then
                chartfile.CopyTo(backupedChartfile.FullName)
            End If

        Catch ex As IOException
            Mos2016.Core.LogUtility.WriteException(ex, TraceEventType.Error, "chartfile backup")
        End Try
    End Sub

    ''' <summary>
    ''' レポート_部屋別集計_1.1.4 グラフ回答のリストアを実行する。
    ''' </summary>
    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        Dim method As GetBackupPathMethod = Nothing
        Select Case mode
            Case RestoreMode.BackupExam
                method = AddressOf GetBackupPath
            Case RestoreMode.UserRestore
                method = AddressOf GetBackupWorkPath
        End Select
        ' This fixed name matches the name built by GetChartFileInfo, which is the name the backup
        ' was saved under. IO failures here are not caught and reach the caller.
        Dim chartfile As FileInfo = New FileInfo(Path.Combine(method.Invoke.FullName, "部屋別集計.crtx"))
        Dim targetChartFile As FileInfo = GetChartFileInfo()
        If targetChartFile.Exists Then
            targetChartFile.Delete()
        End If
        If chartfile.Exists Then chartfile.CopyTo(GetChartFileInfo.FullName)
    End Sub

    ''' <summary>
    '''レポート_部屋別集計_1.1.4 設定消去はないので処理を空ける
    ''' </summary>
    Protected Overrides Sub RemoveSettingsInner()

    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)

    End Sub

    ''' <summary>
    ''' レポート_部屋別集計_1.1.4 ユーザーテンプレートフォルダのグラフ回答ファイルのパスを取得する
    ''' </summary>
    Friend Shared Function GetChartFileInfo() As FileInfo
        Return New FileInfo(Path.Combine(GetRoamingChartsTemplatesPath.FullName, "部屋別集計.crtx"))
    End Function

    ''' <summary>
    ''' ユーザーテンプレートフォルダのチャートテンプレート格納フォルダのパスを取得する
    ''' </summary>
    Friend Shared Function GetRoamingChartsTemplatesPath() As DirectoryInfo
        ' Based on the per-user ApplicationData folder. The Charts folder is only named here, not
        ' created.
        Dim roaming As New DirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData))
        Return New DirectoryInfo(Path.Combine(roaming.FullName, "Microsoft\Templates\Charts"))
    End Function
End Class
