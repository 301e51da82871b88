' Keeps six Excel registry values steady for exam 4's run. In OTHER_TEST mode, BackupSettingsInner
' reads each value into a shared field. RemoveSettingsInner deletes SmartList and writes fixed
' values to the other five. RestoreSettingsInner later writes the saved values back, and
' RemoveBackupSettingsInner clears the fields. The backup must come before the removal, because
' afterwards the registry holds only the fixed values.
Imports Zalrovan.Mos.Mos2016.Core

Public Class SettingsWorker4
    Inherits AbstractSettingsWorker
    ''' <summary>
    ''' These fields are shared, so every instance of this class sees the same backup, whichever
    ''' instance took it.
    ''' </summary>
    Private Shared _smartListUserValues As RegistoryInfo(Of Byte())
    Private Shared _vbaWarningsUserValues As RegistoryInfo(Of Integer)
    Private Shared _numberAsText As RegistoryInfo(Of Integer)
    Private Shared _generateGetPivotData As RegistoryInfo(Of Integer)
    Private Shared _developerTools As RegistoryInfo(Of Integer)
    Private Shared _accessVBOMUserValues As RegistoryInfo(Of Integer)

    Protected Overrides Sub BackupSettingsInner(mode As RestoreMode)
        ' Only OTHER_TEST takes a backup; any other mode leaves the fields as they were.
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

    Protected Overrides Sub RestoreSettingsInner(mode As RestoreMode)
        ' Mirrors the backup: each value read there goes back to the same registry entry.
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

    ''' <summary>
    ''' Runs whatever the mode; SmartList is deleted rather than set.
    ''' </summary>
    Protected Overrides Sub RemoveSettingsInner()
        Excel2016Registry(Of Byte()).SmartList.DeleteValue()
        Excel2016Registry(Of Integer).VBAWarnings.SetValueToRegistry(4)
        Excel2016Registry(Of Integer).AccessVBOM.SetValueToRegistry(1)
        Excel2016Registry(Of Integer).NumberAsText.SetValueToRegistry(1)
        Excel2016Registry(Of Integer).GenerateGetPivotData.SetValueToRegistry(0)
        Excel2016Registry(Of Integer).DeveloperTools.SetValueToRegistry(1)
    End Sub

    Protected Overrides Sub RemoveBackupSettingsInner(mode As RestoreMode)
        ' Clears only in OTHER_TEST, the one mode that fills these fields.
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
