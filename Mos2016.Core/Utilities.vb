Imports System.Text

''' <summary>
''' Writes exceptions to a log file under the user's local application data.
''' </summary>
Public NotInheritable Class LogUtility
    Private Shared ReadOnly SyncRoot As New Object

    Public Shared ReadOnly Property LogFile As FileInfo
        Get
            Return New FileInfo(Path.Combine(FileUtility.GetLocalApplicationDirectory("Log").FullName, "error.log"))
        End Get
    End Property

    Public Shared Sub WriteException(ex As Exception, eventType As TraceEventType, message As String)
        SyncLock SyncRoot
            File.AppendAllText(LogFile.FullName, String.Format("{0:yyyy/MM/dd HH:mm:ss} [{1}] {2}{3}{4}{3}", Date.Now, eventType, message, Environment.NewLine, ex), Encoding.UTF8)
        End SyncLock
    End Sub
End Class

''' <summary>
''' Folders of the program: the work folder that the course files are copied to, the result
''' data, and the folders under local application data.
''' </summary>
Public NotInheritable Class FileUtility
    Private Shared ReadOnly ApplicationFolderName As String = Path.Combine("Zalrovan", "Mos2016", "Excel2016Ex")
    Private Const ResultDataPattern As String = "*.dat"

    ''' <summary>
    ''' The folder under local application data that holds the program's own files.
    ''' </summary>
    Friend Shared Function GetLocalApplicationDirectory(name As String) As DirectoryInfo
        Dim localData As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        Return Directory.CreateDirectory(Path.Combine(localData, ApplicationFolderName, name))
    End Function

    ''' <summary>
    ''' The work folder in the user's documents where a course file is placed, whatever folder the
    ''' given file names.
    ''' </summary>
    Public Shared Function GetDocumentDirectory(file As FileInfo) As DirectoryInfo
        Dim documents As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Return Directory.CreateDirectory(Path.Combine(documents, ApplicationFolderName))
    End Function

    ''' <summary>
    ''' The folder the result data is written to: ResultDatSavePath, or a folder under local
    ''' application data while that setting is empty.
    ''' </summary>
    Public Shared Function GetResultDataDirectory() As DirectoryInfo
        If String.IsNullOrWhiteSpace(SettingUtility.Instance.ResultDatSavePath) Then Return GetLocalApplicationDirectory("Result")
        Return Directory.CreateDirectory(SettingUtility.Instance.ResultDatSavePath)
    End Function

    ''' <summary>
    ''' Moves every result data file from source to destination.
    ''' </summary>
    Public Shared Sub MoveResultData(source As DirectoryInfo, destination As DirectoryInfo)
        If Not source.Exists Then Return
        destination.Create()
        For Each resultFile As FileInfo In source.GetFiles(ResultDataPattern)
            Dim target As String = Path.Combine(destination.FullName, resultFile.Name)
            If File.Exists(target) Then File.Delete(target)
            resultFile.MoveTo(target)
        Next
    End Sub
End Class

''' <summary>
''' Quits the office application that the program started.
''' </summary>
Public NotInheritable Class OfficeManagerFactory
    Public Shared Sub Quit()
        Excel16Manager.Instance.Quit()
    End Sub
End Class

''' <summary>
''' The user settings as the program sees them. Each setter raises ValueChanged when the value
''' changes, with the setting's name as the key.
''' </summary>
Public Class SettingUtility
    Public Shared ReadOnly Property Instance As New SettingUtility

    Private _settingsButton_Visible As Boolean
    Private _resultDatSavePath As String = String.Empty
    Private _userName As String = String.Empty
    Private _lastUpdateVersion As String = String.Empty

    Public Event ValueChanged(key As String, value As String)

    Public Property SettingsButton_Visible As Boolean
        Get
            Return _settingsButton_Visible
        End Get
        Set(value As Boolean)
            If _settingsButton_Visible = value Then Return
            _settingsButton_Visible = value
            RaiseEvent ValueChanged(NameOf(SettingsButton_Visible), value.ToString())
        End Set
    End Property

    Public Property ResultDatSavePath As String
        Get
            Return _resultDatSavePath
        End Get
        Set(value As String)
            If _resultDatSavePath = value Then Return
            _resultDatSavePath = value
            RaiseEvent ValueChanged(NameOf(ResultDatSavePath), value)
        End Set
    End Property

    Public Property UserName As String
        Get
            Return _userName
        End Get
        Set(value As String)
            If _userName = value Then Return
            _userName = value
            RaiseEvent ValueChanged(NameOf(UserName), value)
        End Set
    End Property

    Public Property LastUpdateVersion As String
        Get
            Return _lastUpdateVersion
        End Get
        Set(value As String)
            If _lastUpdateVersion = value Then Return
            _lastUpdateVersion = value
            RaiseEvent ValueChanged(NameOf(LastUpdateVersion), value)
        End Set
    End Property
End Class
