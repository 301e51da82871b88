' Runs the application as a single instance, stops if Excel is not installed, copies the stored
' user settings into SettingUtility and then hands control to the core Main. Later changes made
' through SettingUtility come back through SettingsChanged, which saves them. Office applications
' are shut down in Main's Finally, and also when an unhandled UI-thread exception ends the
' program.
Imports System.IO

Imports ClosedXML.Excel

Imports Zalrovan.Mos.Mos2016.Core
Public Class Main
    Const IsTrial = False

    <STAThread()>
    Public Shared Sub Main()
        ' The count includes this process, so more than one means another process with the same
        ' name is running. This return sits outside the Try, so the second copy never reaches
        ' QuitOfficeApplications.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            MessageBox.Show(My.Resources.MessageDoubleBoot, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            AddHandler Application.ThreadException, AddressOf Application_ThreadException
            Dim courseApplicationExtension As New List(Of String)
            courseApplicationExtension.AddRange(My.Resources.CourseApplicationExtension.Split(","c))
            If Not Excel16Manager.Instance.IsInstalledApplication Then
                MessageBox.Show(My.Resources.MessageIsNotInstalledOfficeApplication, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            'ユーザー設定情報の初期化
            SettingUtility.Instance.SettingsButton_Visible = My.Settings.SettingsButton_Visible
            SettingUtility.Instance.ResultDatSavePath = My.Settings.ResultDatSavePath
            SettingUtility.Instance.UserName = My.Settings.UserName
            SettingUtility.Instance.LastUpdateVersion = My.Settings.LastUpdateVersion
            ' The handler is attached only after the four values above are copied in, so those
            ' assignments cannot reach SettingsChanged.
            AddHandler SettingUtility.Instance.ValueChanged, AddressOf SettingsChanged

            Mos2016.Core.Main.Main(My.Application.CommandLineArgs, IsTrial, String.Empty)
        Catch ex As Exception
            LogUtility.WriteException(ex, TraceEventType.Critical, "Main Exception")
        Finally
            QuitOfficeApplications()
        End Try

    End Sub

    Private Shared Sub QuitOfficeApplications()
        OfficeManagerFactory.Quit()
    End Sub


    Private Shared Sub Application_ThreadException(
        ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)

        LogUtility.WriteException(e.Exception, TraceEventType.Critical, "Application_ThreadException Start")

        Try
            'Officeアプリケーションの終了処理
            QuitOfficeApplications()
        Catch ex As Exception
            LogUtility.WriteException(ex, TraceEventType.Critical, "Application_ThreadException Quit")
        Finally
            ' Placed in Finally so the program exits even when quitting Office throws.
            Application.Exit()
        End Try
    End Sub

#Region "イベントの処理"
    Private Shared Sub SettingsChanged(key As String, value As String)
        ' The old folder is read from My.Settings before the assignment below overwrites it, so
        ' existing result data moves from the old folder to the new one. A blank old path means
        ' there is nothing to move.
        If key.Equals("ResultDatSavePath") AndAlso Not String.IsNullOrWhiteSpace(My.Settings.ResultDatSavePath) Then
            FileUtility.MoveResultData(New DirectoryInfo(My.Settings.ResultDatSavePath), New DirectoryInfo(value))
        End If
        My.Settings.Item(key) = value
        My.Settings.Save()
    End Sub
#End Region
End Class
