Public Enum RestoreMode
    ''' <summary>The user's own settings around a real exam.</summary>
    BackupExam
    ''' <summary>The user's own settings around a practice run.</summary>
    UserRestore
    OTHER_TEST = BackupExam
    WORK_TEST = UserRestore
End Enum

Public Delegate Function GetBackupPathMethod() As DirectoryInfo

''' <summary>
''' Puts Excel's options or the user's template files into a run's start state and gives the
''' user's own back afterwards.
''' </summary>
Public MustInherit Class AbstractSettingsWorker
    Protected Sub New()
    End Sub

    Protected MustOverride Sub BackupSettingsInner(mode As RestoreMode)
    Protected MustOverride Sub RestoreSettingsInner(mode As RestoreMode)
    Protected MustOverride Sub RemoveSettingsInner()
    Protected MustOverride Sub RemoveBackupSettingsInner(mode As RestoreMode)

    Public Sub BackupSettings(mode As RestoreMode)
        BackupSettingsInner(mode)
    End Sub

    Public Sub RestoreSettings(mode As RestoreMode)
        RestoreSettingsInner(mode)
    End Sub

    Public Sub RemoveSettings()
        RemoveSettingsInner()
    End Sub

    Public Sub RemoveBackupSettings(mode As RestoreMode)
        RemoveBackupSettingsInner(mode)
    End Sub

    ''' <summary>The backup folder of a real exam.</summary>
    Protected Function GetBackupPath() As DirectoryInfo
        Return FileUtility.GetLocalApplicationDirectory("Backup")
    End Function

    ''' <summary>The backup folder of a practice run.</summary>
    Protected Function GetBackupWorkPath() As DirectoryInfo
        Return FileUtility.GetLocalApplicationDirectory("BackupWork")
    End Function
End Class
