Imports Microsoft.Win32

''' <summary>
''' A snapshot of one registry value: whether it was there, and its value (the type's default when
''' it was not).
''' </summary>
Public Class RegistoryInfo(Of T)
    ''' <summary>
    ''' Holds hasKey and value as given. GetRegistoryInfo passes Nothing, the type's default, when
    ''' the value is absent.
    ''' </summary>
    Public Sub New(hasKey As Boolean, value As T)
        Me.HasKey = hasKey
        Me.Value = value
    End Sub

    Public ReadOnly Property HasKey As Boolean
    Public ReadOnly Property Value As T
End Class

''' <summary>
''' One of Excel 2016's values under HKEY_CURRENT_USER\Software\Microsoft\Office\16.0\Excel.
''' </summary>
Public Class Excel2016Registry(Of T)
    Private Const ExcelKey As String = "Software\Microsoft\Office\16.0\Excel\"

    ''' <summary>
    ''' Each closed type such as Excel2016Registry(Of Integer) has its own set of these fields. T
    ''' must match the kind of data stored in the registry, or DirectCast in GetRegistoryInfo
    ''' throws.
    ''' </summary>
    Public Shared ReadOnly SmartList As New Excel2016Registry(Of T)("Options", "SmartList")
    Public Shared ReadOnly VBAWarnings As New Excel2016Registry(Of T)("Security", "VBAWarnings")
    Public Shared ReadOnly AccessVBOM As New Excel2016Registry(Of T)("Security", "AccessVBOM")
    Public Shared ReadOnly NumberAsText As New Excel2016Registry(Of T)("Options", "NumberAsText")
    Public Shared ReadOnly GenerateGetPivotData As New Excel2016Registry(Of T)("Options", "GenerateGetPivotData")
    Public Shared ReadOnly DeveloperTools As New Excel2016Registry(Of T)("Options", "DeveloperTools")

    Private ReadOnly _keyName As String
    Private ReadOnly _valueName As String

    Private Sub New(keyName As String, valueName As String)
        _keyName = ExcelKey & keyName
        _valueName = valueName
    End Sub

    Public Function GetRegistoryInfo() As RegistoryInfo(Of T)
        ' OpenSubKey opens the key read-only and gives Nothing for a missing key. The ?. then
        ' leaves value Nothing, so a missing key and a missing value both give HasKey False.
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(_keyName)
            Dim value As Object = key?.GetValue(_valueName)
            If value Is Nothing Then Return New RegistoryInfo(Of T)(False, Nothing)
            Return New RegistoryInfo(Of T)(True, DirectCast(value, T))
        End Using
    End Function

    ''' <summary>
    ''' Writes a snapshot back: its value where it had one, else the value is removed.
    ''' </summary>
    Public Sub SetRegistoryInfo(info As RegistoryInfo(Of T))
        ' A Nothing snapshot is treated like an absent value, so the value gets deleted.
        If info Is Nothing OrElse Not info.HasKey Then
            DeleteValue()
        Else
            SetValueToRegistry(info.Value)
        End If
    End Sub

    Public Sub SetValueToRegistry(value As T)
        ' CreateSubKey creates any missing part of the path and opens the key for writing.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(_keyName)
            ' A Byte() is written as Binary; anything else is written as DWord, which SetValue
            ' rejects unless the value converts to a 32-bit integer.
            key.SetValue(_valueName, value, If(TypeOf value Is Byte(), RegistryValueKind.Binary, RegistryValueKind.DWord))
        End Using
    End Sub

    Public Sub DeleteValue()
        ' The key is opened writable. A missing key is skipped, and the False argument stops an
        ' absent value from throwing.
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(_keyName, True)
            key?.DeleteValue(_valueName, False)
        End Using
    End Sub
End Class
