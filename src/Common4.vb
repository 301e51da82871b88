Imports System.IO
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' Backs up, overwrites and restores six registry values. Backup, restore and clearing act only
''' in OTHER_TEST mode; the overwrite in RemoveSettingsInner runs in every mode.
''' </summary>
Public Class SettingsWorker4
    Inherits AbstractSettingsWorker
    ''' <summary>
    ''' Shared, so the saved values outlive any one instance; a second backup before a restore
    ''' replaces the first.
    ''' </summary>
    Private Shared _smartListUserValues As RegistoryInfo(Of Byte())
    Private Shared _vbaWarningsUserValues As RegistoryInfo(Of Integer)
    Private Shared _numberAsText As RegistoryInfo(Of Integer)
    Private Shared _generateGetPivotData As RegistoryInfo(Of Integer)
    Private Shared _developerTools As RegistoryInfo(Of Integer)
    Private Shared _accessVBOMUserValues As RegistoryInfo(Of Integer)

    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        Select Case mode
            Case RestoreMode.OTHER_TEST
                _smartListUserValues = Excel2016Registry(Of Byte()).SmartList.GetRegistoryInfo()
                _vbaWarningsUserValues = Excel2016Registry(Of Integer).VBAWarnings.GetRegistoryInfo()
                _accessVBOMUserValues = Excel2016Registry(Of Integer).AccessVBOM.GetRegistoryInfo()
                _numberAsText = Excel2016Registry(Of Integer).NumberAsText.GetRegistoryInfo()
                _generateGetPivotData = Excel2016Registry(Of Integer).GenerateGetPivotData.GetRegistoryInfo()
                _developerTools = Excel2016Registry(Of Integer).DeveloperTools.GetRegistoryInfo()
        End Select
    End Sub

    ''' <summary>
    ''' Writes back whatever BackupSettingsInner captured, so an OTHER_TEST backup must come
    ''' first; until then the fields are Nothing.
    ''' </summary>
    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        Select Case mode
            Case RestoreMode.OTHER_TEST
                Excel2016Registry(Of Byte()).SmartList.SetRegistoryInfo(_smartListUserValues)
                Excel2016Registry(Of Integer).VBAWarnings.SetRegistoryInfo(_vbaWarningsUserValues)
                Excel2016Registry(Of Integer).AccessVBOM.SetRegistoryInfo(_accessVBOMUserValues)
                Excel2016Registry(Of Integer).NumberAsText.SetRegistoryInfo(_numberAsText)
                Excel2016Registry(Of Integer).GenerateGetPivotData.SetRegistoryInfo(_generateGetPivotData)
                Excel2016Registry(Of Integer).DeveloperTools.SetRegistoryInfo(_developerTools)
        End Select
    End Sub

    Protected Overrides Sub RemoveSettingsInner()
        ' SmartList is deleted rather than set; the other five values are forced to the fixed
        ' numbers below.
        Excel2016Registry(Of Byte()).SmartList.DeleteValue()
        Excel2016Registry(Of Integer).VBAWarnings.SetValueToRegistry(4)
        Excel2016Registry(Of Integer).AccessVBOM.SetValueToRegistry(1)
        Excel2016Registry(Of Integer).NumberAsText.SetValueToRegistry(1)
        Excel2016Registry(Of Integer).GenerateGetPivotData.SetValueToRegistry(0)
        Excel2016Registry(Of Integer).DeveloperTools.SetValueToRegistry(1)
    End Sub

    ''' <summary>
    ''' Dropping the saved values keeps a later restore from reapplying an old backup.
    ''' </summary>
    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
        Select Case mode
            Case RestoreMode.OTHER_TEST
                _smartListUserValues = Nothing
                _vbaWarningsUserValues = Nothing
                _accessVBOMUserValues = Nothing
                _numberAsText = Nothing
                _generateGetPivotData = Nothing
                _developerTools = Nothing
        End Select
    End Sub
End Class

''' <summary>
''' Every step is skipped unless the current test content runs in WORK mode, whatever mode is
''' passed. On removal NumberAsText is set to 0.
''' </summary>
Public Class SettingsWorker4_2_5
    Inherits AbstractSettingsWorker
    Private Shared _numberAsText As RegistoryInfo(Of Integer)

    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        If TestManager.Instance.CurrentTestContent.TestMode <> TestMode.WORK Then Exit Sub

        _numberAsText = Excel2016Registry(Of Integer).NumberAsText.GetRegistoryInfo()
    End Sub

    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        If TestManager.Instance.CurrentTestContent.TestMode <> TestMode.WORK Then Exit Sub
        ' The null check lets a restore without a prior backup leave the registry as it is.
        If _numberAsText IsNot Nothing Then Excel2016Registry(Of Integer).NumberAsText.SetRegistoryInfo(_numberAsText)
    End Sub

    Protected Overrides Sub RemoveSettingsInner()
        If TestManager.Instance.CurrentTestContent.TestMode <> TestMode.WORK Then Exit Sub
        Excel2016Registry(Of Integer).NumberAsText.SetValueToRegistry(0)
    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
        If TestManager.Instance.CurrentTestContent.TestMode <> TestMode.WORK Then Exit Sub
        _numberAsText = Nothing
    End Sub
End Class

''' <summary>
''' Handles NumberAsText in every mode and writes 1 on removal.
''' </summary>
Public Class SettingsWorker4_2_4
    Inherits AbstractSettingsWorker
    Private Shared _numberAsText As RegistoryInfo(Of Integer)

    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        _numberAsText = Excel2016Registry(Of Integer).NumberAsText.GetRegistoryInfo
    End Sub

    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        If _numberAsText IsNot Nothing Then Excel2016Registry(Of Integer).NumberAsText.SetRegistoryInfo(_numberAsText)
    End Sub

    Protected Overrides Sub RemoveSettingsInner()
        Excel2016Registry(Of Integer).NumberAsText.SetValueToRegistry(1)
    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
        _numberAsText = Nothing
    End Sub
End Class

''' <summary>
''' Handles only GenerateGetPivotData, forced to 0 on removal; backup, restore and clearing act
''' only in OTHER_TEST mode.
''' </summary>
Public Class SettingsWorker5
    Inherits AbstractSettingsWorker
    Private Shared _generateGetPivotData As RegistoryInfo(Of Integer)

    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        Select Case mode
            Case RestoreMode.OTHER_TEST
                _generateGetPivotData = Excel2016Registry(Of Integer).GenerateGetPivotData.GetRegistoryInfo()
        End Select
    End Sub

    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        Select Case mode
            Case RestoreMode.OTHER_TEST
                Excel2016Registry(Of Integer).GenerateGetPivotData.SetRegistoryInfo(_generateGetPivotData)
        End Select
    End Sub

    Protected Overrides Sub RemoveSettingsInner()
        Excel2016Registry(Of Integer).GenerateGetPivotData.SetValueToRegistry(0)
    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
        Select Case mode
            Case RestoreMode.OTHER_TEST
                _generateGetPivotData = Nothing
        End Select
    End Sub
End Class

''' <summary>
''' Backs up and restores VBAWarnings in every mode; removal writes 2.
''' </summary>
Public Class SettingsWorker5_1_5
    Inherits AbstractSettingsWorker
    Private Shared _vbaWarnings As RegistoryInfo(Of Integer)

    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        _vbaWarnings = Excel2016Registry(Of Integer).VBAWarnings.GetRegistoryInfo()
    End Sub

    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        If _vbaWarnings IsNot Nothing Then Excel2016Registry(Of Integer).VBAWarnings.SetRegistoryInfo(_vbaWarnings)
    End Sub

    Protected Overrides Sub RemoveSettingsInner()
        Excel2016Registry(Of Integer).VBAWarnings.SetValueToRegistry(2)
    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
        _vbaWarnings = Nothing
    End Sub
End Class

''' <summary>
''' Copies a theme file from the roaming Document Themes folder into a backup folder chosen by
''' mode and copies it back later. The remove steps are empty, so the file in use stays as is
''' between backup and restore.
''' </summary>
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
            Dim fiBackup As New FileInfo(Path.Combine(pathMethod().FullName, fi.Name))
            ' FileInfo.CopyTo without overwrite throws if the target exists, so the old backup
            ' is deleted first. If the theme file is absent, no backup is left, and a later
            ' restore removes the theme file as well.
            If (fiBackup.Exists) Then fiBackup.Delete()
            If (fi.Exists) Then fi.CopyTo(fiBackup.FullName)
        Catch ex As IOException
            Dim theme = ex
            LogUtility.WriteException(theme, TraceEventType.[Error], "themefile backup")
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

        ' Built from ThemeFileName, the same name GetThemeFileInfo gives the file at backup
        ' time.
        Dim fiBackup As New FileInfo(Path.Combine(pathMethod().FullName, ThemeFileName))
        Dim fi As FileInfo = GetThemeFileInfo()
        ' Delete first because CopyTo does not overwrite. With no backup present, the theme
        ' file ends up absent. There is no Try here, so IO errors reach the caller.
        If fi.Exists Then fi.Delete()
        If (fiBackup.Exists) Then fiBackup.CopyTo(GetThemeFileInfo.FullName)
    End Sub

    Protected Overrides Sub RemoveSettingsInner()
    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
    End Sub

    Friend Shared Function GetThemeFileInfo() As FileInfo
        Dim fi As New FileInfo(Path.Combine(GetRoamingThemePath.FullName, ThemeFileName))
        Return fi
    End Function

    Private Shared Function GetRoamingThemePath() As DirectoryInfo
        Dim di As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))
        Dim diCharts As New DirectoryInfo(Path.Combine(di.FullName, "Microsoft\Templates\Document Themes"))
        Return diCharts
    End Function

End Class
