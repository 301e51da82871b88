Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' Backs up and restores VBAWarnings in every mode; removal writes 2.
''' </summary>
Public Class SettingsWorker5_1_5
    Inherits AbstractSettingsWorker
    Private Shared _vbaWarnings As RegistoryInfo(Of Integer)

    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        ' The mode is ignored, so each backup replaces the shared value taken by the previous one.
        _vbaWarnings = Excel2016Registry(Of Integer).VBAWarnings.GetRegistoryInfo()
    End Sub

    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        ' With no backup since the last clearing the field is Nothing, and VBAWarnings is left as
        ' it is.
        If _vbaWarnings IsNot Nothing Then Excel2016Registry(Of Integer).VBAWarnings.SetRegistoryInfo(_vbaWarnings)
    End Sub

    Protected Overrides Sub RemoveSettingsInner()
        Excel2016Registry(Of Integer).VBAWarnings.SetValueToRegistry(2)
    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
        ' Clearing happens in every mode, like the backup and restore above.
        _vbaWarnings = Nothing
    End Sub
End Class
