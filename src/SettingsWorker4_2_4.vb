Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' Handles NumberAsText in every mode and writes 1 on removal.
''' </summary>
Public Class SettingsWorker4_2_4
    Inherits AbstractSettingsWorker
    Private Shared _numberAsText As RegistoryInfo(Of Integer)

    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        ' The mode is ignored, so every call takes a fresh copy and replaces the shared value
        ' saved by an earlier backup.
        _numberAsText = Excel2016Registry(Of Integer).NumberAsText.GetRegistoryInfo
    End Sub

    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        ' With no backup since the last clearing the field is Nothing, and NumberAsText is left as
        ' it is.
        If _numberAsText IsNot Nothing Then Excel2016Registry(Of Integer).NumberAsText.SetRegistoryInfo(_numberAsText)
    End Sub

    Protected Overrides Sub RemoveSettingsInner()
        Excel2016Registry(Of Integer).NumberAsText.SetValueToRegistry(1)
    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
        _numberAsText = Nothing
    End Sub
End Class
