' Holds the NumberAsText registry value at 0 while task 4_2_5 is practised, and puts the learner's
' value back afterwards through a shared field.
Imports Zalrovan.Mos.Mos2016.Core

Public Class SettingsWorker4_2_5
    Inherits AbstractSettingsWorker
    Private Shared _numberAsText As RegistoryInfo(Of Integer)

    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        ' Checks the run's test mode rather than the mode argument, so TestManager's current
        ' content must be set first; in a real exam the value is left alone.
        If TestManager.Instance.CurrentTestContent.TestMode <> TestMode.WORK Then Exit Sub

        _numberAsText = Excel2016Registry(Of Integer).NumberAsText.GetRegistoryInfo()
    End Sub

    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        If TestManager.Instance.CurrentTestContent.TestMode <> TestMode.WORK Then Exit Sub
        ' Skipped when no backup was taken.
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
