' Backs up and restores one theme font file in the user's roaming Theme Fonts template folder,
' copying it to or from the backup folder that RestoreMode picks. Backup first deletes any earlier
' copy, so the backup reflects the current state, even a missing file. Restore then deletes the
' target and copies nothing back, so the user again has no file. With no settings to clear, both
' Remove methods are empty.
Imports System.IO

Imports Zalrovan.Mos.Mos2016.Core


''' <summary>
''' レポート_途中経過_4.1.1
''' </summary>
Public Class SettingsWorker4_1_1
    Inherits AbstractSettingsWorker

    Const ThemeFileName As String = "ギフト.xml"

    ''' <summary>
    '''レポート_途中経過_4.1.1 テーマバックアップを行う
    ''' </summary>
    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        Dim method As GetBackupPathMethod = Nothing
        ' Only BackupExam and UserRestore select a backup folder. The chosen delegate is invoked
        ' below.
        Select Case mode
            Case RestoreMode.BackupExam
                method = AddressOf GetBackupPath
            Case RestoreMode.UserRestore
                method = AddressOf GetBackupWorkPath
        End Select

        Try
            Dim themefile As FileInfo = GetThemeFileInfo()
            Dim backupedThemefile As FileInfo = New FileInfo(Path.Combine(method.Invoke.FullName, themefile.Name))
            If backupedThemefile.Exists Then
                ' FileInfo.CopyTo without overwrite throws IOException when the destination
                ' exists, so the older backup is deleted before copying.
                backupedThemefile.Delete()
            End If

            If themefile.Exists Then
                themefile.CopyTo(backupedThemefile.FullName)
            End If

        Catch ex As IOException
            Mos2016.Core.LogUtility.WriteException(ex, TraceEventType.Error, "themefile backup")
        End Try
    End Sub

    ''' <summary>
    ''' レポート_途中経過_4.1.1 テーマファイルのリストアを実行する。
    ''' </summary>
    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        Dim method As GetBackupPathMethod = Nothing
        Select Case mode
            Case RestoreMode.BackupExam
                method = AddressOf GetBackupPath
            Case RestoreMode.UserRestore
                method = AddressOf GetBackupWorkPath
        End Select
        ' Uses the same ThemeFileName as GetThemeFileInfo, so it matches the file the backup
        ' saved. Failures in this method are not caught.
        Dim themefile As FileInfo = New FileInfo(Path.Combine(method.Invoke.FullName, ThemeFileName))
        Dim targetthemeFile As FileInfo = GetThemeFileInfo()
        If targetthemeFile.Exists Then
            targetthemeFile.Delete()
        End If
        If themefile.Exists Then themefile.CopyTo(GetThemeFileInfo.FullName)
    End Sub

    ''' <summary>
    '''レポート_途中経過_4.1.1 設定消去はないので処理を空ける
    ''' </summary>
    Protected Overrides Sub RemoveSettingsInner()

    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)

    End Sub

    ''' <summary>
    ''' ユーザーテンプレートフォルダのテーマファイルのパスを取得する
    ''' </summary>
    Friend Shared Function GetThemeFileInfo() As FileInfo
        Return New FileInfo(Path.Combine(GetRoamingThemeFontsPath.FullName, ThemeFileName))
    End Function

    ''' <summary>
    ''' ユーザーテンプレートフォルダのドキュメントテーマ格納フォルダのパスを取得する
    ''' </summary>
    Private Shared Function GetRoamingThemeFontsPath() As DirectoryInfo
        ' Based on the per-user ApplicationData folder. Theme Fonts is not created here.
        Dim roaming As New DirectoryInfo(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData))
        Return New DirectoryInfo(Path.Combine(roaming.FullName, "Microsoft\Templates\Document Themes\Theme Fonts"))
    End Function
End Class
