Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' Handles only GenerateGetPivotData, forced to 0 on removal; backup, restore and clearing act
''' only in OTHER_TEST mode.
''' </summary>
Public Class SettingsWorker5
    Inherits AbstractSettingsWorker
    ''' <summary>
    ''' The field is Shared, so the saved value outlives any one instance, and a second OTHER_TEST
    ''' backup replaces the first.
    ''' </summary>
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
                ' Writes back whatever the last OTHER_TEST backup captured, with no Nothing check,
                ' so before any backup the field's Nothing is what is passed on.
                Excel2016Registry(Of Integer).GenerateGetPivotData.SetRegistoryInfo(_generateGetPivotData)
        End Select
    End Sub

    Protected Overrides Sub RemoveSettingsInner()
        ' There is no mode here, so 0 is written in every mode, also where no backup was taken.
        Excel2016Registry(Of Integer).GenerateGetPivotData.SetValueToRegistry(0)
    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
        Select Case mode
            Case RestoreMode.OTHER_TEST
                ' In other modes the saved value stays, so a later OTHER_TEST restore still
                ' applies it.
                _generateGetPivotData = Nothing
        End Select
    End Sub
End Class
