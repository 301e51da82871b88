' Saves and restores one theme file in the user's roaming Document Themes folder around a run. The
' restore mode picks the backup folder it is copied to. RemoveSettingsInner and
' RemoveBackupSettingsInner do nothing, so the theme is not removed before the task and the backup
' copy stays in place.
Imports System.IO
Imports Zalrovan.Mos.Mos2016.Core

Public Class SettingsWorker5_2_5
    Inherits AbstractSettingsWorker
    Private Const ThemeFileName As String = "健康管理用.thmx"

    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        Dim pathMethod As GetBackupPathMethod = Nothing
        Select Case mode
            Case RestoreMode.OTHER_TEST
                pathMethod = AddressOf GetBackupPath
            Case RestoreMode.WORK_TEST
                pathMethod = AddressOf GetBackupWorkPath
        End Select


        Try
            '保存元
            Dim fi As FileInfo = GetThemeFileInfo()
            ' Any older backup is deleted first, because CopyTo without overwrite fails on an
            ' existing file. When the theme is missing no backup is written, and the restore reads
            ' that as no theme.
            Dim fiBackup As New FileInfo(Path.Combine(pathMethod().FullName, fi.Name))
            If (fiBackup.Exists) Then fiBackup.Delete()
            If (fi.Exists) Then fi.CopyTo(fiBackup.FullName)
        Catch ex As IOException
            ' Copy failures are only logged, so the run goes on without a backup.
            LogUtility.WriteException(ex, TraceEventType.Error, "themefile backup")
        End Try
    End Sub

    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        Dim pathMethod As GetBackupPathMethod = Nothing
        Select Case mode
            Case RestoreMode.OTHER_TEST
                pathMethod = AddressOf GetBackupPath
            Case RestoreMode.WORK_TEST
                pathMethod = AddressOf GetBackupWorkPath
        End Select

        Dim fiBackup As New FileInfo(Path.Combine(pathMethod().FullName, ThemeFileName))
        Dim fi As FileInfo = GetThemeFileInfo()
        ' The current theme is deleted in every case, so with no backup the folder ends with no
        ' theme, as it was when backed up.
        If fi.Exists Then fi.Delete()
        If (fiBackup.Exists) Then fiBackup.CopyTo(GetThemeFileInfo.FullName)
    End Sub

    Protected Overrides Sub RemoveSettingsInner()
    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
    End Sub

    Friend Shared Function GetThemeFileInfo() As FileInfo
        Return New FileInfo(Path.Combine(GetRoamingThemePath.FullName, ThemeFileName))
    End Function

    Private Shared Function GetRoamingThemePath() As DirectoryInfo
        Dim di As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))
        Return New DirectoryInfo(Path.Combine(di.FullName, "Microsoft\Templates\Document Themes"))
    End Function

End Class
