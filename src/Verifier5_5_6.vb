' Checks that a separate workbook was moved into the open one. The attached file must still exist
' in the document directory but fail to open, with one specific HResult. It is then deleted, and
' the work document must contain a sheet named ExpectedSheetName.
Imports System.IO
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' OUTLINE/5-5_名前/5_5_6.vb
''' 5-5-6．「受験者名簿.xlsx」のシート名を「受験者名簿」に変更し、このファイルをブック「入会申込書.xlsx」のシート「入会申込書」の後ろに移動します。
''' ただし、ブック「入会申込書.xlsx」が開かれている状態で操作してください。
''' </summary>
Public Class Verifier5_5_6
    Inherits AbstractSpreadsheetVerifier

    Private Const ExpectedFileName As String = "受験者名簿.xlsx"
    Private Const ExpectedSheetName As String = "受験者名簿"

    Protected Overrides Function VerifyInner() As Boolean
        '何かをしたら失敗の条件を先に記載する
        '・受験者名簿.xlsxが消されていたらNG
        '   または受験者名簿.xlsxが正常に開けたらNG
        Dim directory As DirectoryInfo = FileUtility.GetDocumentDirectory(New FileInfo(ExpectedFileName))
        Dim attachedFile As New FileInfo(Path.Combine(directory.FullName, ExpectedFileName))
        If attachedFile.Exists = False Then
            Return False
        End If

        Try
            ' If the file opens without error, it was left in an openable state, so verification
            ' fails.
            Dim shouldNotOpenDocument As SpreadsheetDocument = New SpreadsheetDocument(attachedFile)
            Return False
        Catch e As Exception
            ' An exception with any other HResult fails; only this code is accepted.
            If Not (e.HResult = &H80131537) Then
                Return False
            End If
            Try
                ' A failed delete is ignored, so it never changes the result.
                attachedFile.Delete()
            Catch e2 As Exception

            End Try
        End Try

        'するべき操作ができていればOK
        '・「受験者名簿.xlsx」のシート名をAnswerの通りに変更されたシートがあればOK
        '   ※ワークブックのパスは問わない
        Dim index As Integer = WorkDocument.GetSheetIndex(ExpectedSheetName)
        ' A negative index from GetSheetIndex is treated as the sheet not being found.
        If index < 0 Then
            Return False
        End If
        Return True
    End Function

End Class
