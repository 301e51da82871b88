' Backs up and restores one chart template file in the user's roaming Charts template folder,
' copying it to or from the folder that RestoreMode selects. Backup removes any older copy first,
' so the backup matches the current state. If no template exists, no backup remains, and restore
' then deletes the target and copies nothing, so the user again has no template. Both Remove
' methods are empty because there is nothing to clear.
Imports System.IO

Imports Zalrovan.Mos.Mos2016.Core


Public Class SettingsWorker3_4_5
    Inherits AbstractSettingsWorker

    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        Dim method As GetBackupPathMethod = Nothing
        ' Only BackupExam and UserRestore choose a backup folder. The delegate is invoked below.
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
                ' CopyTo without overwrite throws IOException if the destination already exists,
                ' so the stale copy is deleted first.
                backupedChartfile.Delete()
            End If

            If chartfile.Exists Then
                chartfile.CopyTo(backupedChartfile.FullName)
            End If

        Catch ex As IOException
            Mos2016.Core.LogUtility.WriteException(ex, TraceEventType.Error, "chartfile backup")
        End Try
    End Sub

    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        Dim method As GetBackupPathMethod = Nothing
        Select Case mode
            Case RestoreMode.BackupExam
                method = AddressOf GetBackupPath
            Case RestoreMode.UserRestore
                method = AddressOf GetBackupWorkPath
        End Select
        ' Same fixed name GetChartFileInfo uses, so it matches the name the backup saved under. IO
        ' failures are not caught here.
        Dim chartfile As FileInfo = New FileInfo(Path.Combine(method.Invoke.FullName, "規格グラフ.crtx"))
        Dim targetChartFile As FileInfo = GetChartFileInfo()
        If targetChartFile.Exists Then
            targetChartFile.Delete()
        End If
        If chartfile.Exists Then chartfile.CopyTo(GetChartFileInfo.FullName)
    End Sub

    Protected Overrides Sub RemoveSettingsInner()

    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)

    End Sub

    ''' <summary>
    ''' ユーザーテンプレートフォルダのグラフ回答ファイルのパスを取得する
    ''' </summary>
    Friend Shared Function GetChartFileInfo() As FileInfo
        Return New FileInfo(Path.Combine(GetRoamingChartsTemplatesPath.FullName, "規格グラフ.crtx"))
    End Function

    ''' <summary>
    ''' ユーザーテンプレートフォルダのチャートテンプレート格納フォルダのパスを取得する
    ''' </summary>
    Friend Shared Function GetRoamingChartsTemplatesPath() As DirectoryInfo
        ' Derived from the per-user ApplicationData folder. The folder is not created.
        Dim roaming As New DirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData))
        Return New DirectoryInfo(Path.Combine(roaming.FullName, "Microsoft\Templates\Charts"))
    End Function

End Class
