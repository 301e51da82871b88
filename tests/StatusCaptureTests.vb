Imports ClosedXML.Excel
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Microsoft.Win32
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' Excel's status as Excel16Manager captures it through the stand-in, on workbooks where each
''' flag holds and where it does not.
''' </summary>
Public Class StatusCaptureTests
    ''' <summary>
    ''' Maps a project id to the status flag that capturing its workbook sets. For a project missing
    ''' here, such as 4_3 or 5_3, Capture returns False.
    ''' </summary>
    Private Shared ReadOnly Flags As New Dictionary(Of String, Func(Of Boolean)) From {
        {"1_3", Function() Excel16Manager.Excel15Status.ExcelEx1_3_4Result},
        {"2_2", Function() Excel16Manager.Excel15Status.ExcelEx2_2_5Result},
        {"2_5", Function() Excel16Manager.Excel15Status.ExcelEx2_5_5Result},
        {"3_5", Function() Excel16Manager.Excel15Status.ExcelEx3_5_3Result},
        {"4_4", Function() Excel16Manager.Excel15Status.ExcelEx4_4_2Result},
        {"5_4", Function() Excel16Manager.Excel15Status.ExcelEx5_4_2Result}}

    ''' <summary>
    ''' Captures the workbook as the project's and returns the project's flag, if it has one.
    ''' </summary>
    Private Shared Function Capture(projectId As String, book As XLWorkbook, Optional rangePassword As String = Nothing) As Boolean
        ' There is one file per project in the temp folder, overwritten on each call.
        Dim file As New FileInfo(Path.Combine(Path.GetTempPath(), "capture_" & projectId & ".xlsx"))
        book.SaveAs(file.FullName)
        ' The protected range is added after ClosedXML has saved, by editing the package directly.
        If rangePassword IsNot Nothing Then AddProtectedRange(file, rangePassword)
        Excel16Manager.Instance.Open(file)
        ' Opening the file and calling SaveAndClose with the project id is the capture. The flag
        ' is then read from Excel15Status.
        Excel16Manager.Instance.SaveAndClose(projectId)
        Return Flags.ContainsKey(projectId) AndAlso Flags(projectId)()
    End Function

    ''' <summary>
    ''' Adds a protected range whose password hash is the one ClosedXML writes for the sheet.
    ''' </summary>
    Private Shared Sub AddProtectedRange(file As FileInfo, password As String)
        Using document As DocumentFormat.OpenXml.Packaging.SpreadsheetDocument = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(file.FullName, True)
            ' Book always makes a single sheet, so the first worksheet part is that sheet.
            Dim worksheet As Worksheet = document.WorkbookPart.WorksheetParts.First().Worksheet
            Dim protection As SheetProtection = worksheet.GetFirstChild(Of SheetProtection)()
            ' The range takes the sheet protection's stored password hash, so it opens with the
            ' same password the sheet was protected with. Its name and B2:C4 are fixed.
            Dim ranges As New ProtectedRanges(New ProtectedRange With {.Name = "範囲1", .Password = protection.Password.Value, .SequenceOfReferences = New DocumentFormat.OpenXml.ListValue(Of DocumentFormat.OpenXml.StringValue) With {.InnerText = "B2:C4"}})
            ' The ranges go directly after SheetProtection, where the spreadsheet schema orders
            ' them.
            worksheet.InsertAfter(ranges, protection)
        End Using
    End Sub

    ''' <summary>
    ''' This is a workbook of one sheet with the given name and A1 set. The sheet name must match
    ''' what the project's check expects.
    ''' </summary>
    Private Shared Function Book(sheetName As String) As XLWorkbook
        Dim result As New XLWorkbook()
        result.AddWorksheet(sheetName).Cell(1, 1).Value = "x"
        Return result
    End Function

    <Theory>
    <InlineData("1_3", "料金表", "ryokin")>
    <InlineData("2_5", "価格表", "kakaku")>
    Public Sub ProtectedRangesOpenOnlyWithTheCoursePassword(projectId As String, sheetName As String, password As String)
        ' There are three cases: the course password with a range gives True, another password
        ' with a range gives False, and the course password without any range gives False. So both
        ' the password and the range count.
        Dim withCoursePassword As XLWorkbook = Book(sheetName)
        withCoursePassword.Worksheet(1).Protect(password)
        Assert.True(Capture(projectId, withCoursePassword, password))
        Dim withOtherPassword As XLWorkbook = Book(sheetName)
        withOtherPassword.Worksheet(1).Protect("other")
        Assert.False(Capture(projectId, withOtherPassword, "other"))
        Dim withoutRanges As XLWorkbook = Book(sheetName)
        withoutRanges.Worksheet(1).Protect(password)
        Assert.False(Capture(projectId, withoutRanges))
    End Sub

    <Fact>
    Public Sub WorkbookStructureProtection()
        Dim locked As XLWorkbook = Book("Sheet1")
        ' ClosedXML's Protect(True, False) locks the workbook structure but not its windows, and
        ' that is enough for 2_2's flag.
        locked.Protect(True, False)
        Assert.True(Capture("2_2", locked))
        Assert.False(Capture("2_2", Book("Sheet1")))
    End Sub

    <Fact>
    Public Sub SheetUnprotectsWithTheCoursePassword()
        Dim protectedSheet As XLWorkbook = Book("9月公演一覧")
        protectedSheet.Worksheet(1).Protect("koen")
        Assert.True(Capture("3_5", protectedSheet))
        Dim otherPassword As XLWorkbook = Book("9月公演一覧")
        otherPassword.Worksheet(1).Protect("other")
        Assert.False(Capture("3_5", otherPassword))
        ' An unprotected sheet of the right name also leaves the flag False.
        Assert.False(Capture("3_5", Book("9月公演一覧")))
    End Sub

    <Fact>
    Public Sub GenerateGetPivotDataOption()
        Dim pivotOption As Excel2016Registry(Of Integer) = Excel2016Registry(Of Integer).GenerateGetPivotData
        ' The user's value is saved and written back in Finally, even when an assertion fails.
        Dim userValue As RegistoryInfo(Of Integer) = pivotOption.GetRegistoryInfo()
        Try
            pivotOption.SetValueToRegistry(1)
            Assert.True(Capture("4_4", Book("Sheet1")))
            pivotOption.SetValueToRegistry(0)
            Assert.False(Capture("4_4", Book("Sheet1")))
        Finally
            pivotOption.SetRegistoryInfo(userValue)
        End Try
    End Sub

    <Fact>
    Public Sub MergedCells()
        ' The sheet name ends in a space, and it is kept exactly as the project expects it.
        Dim merged As XLWorkbook = Book("競合店調査① ")
        merged.Worksheet(1).Range("C8:D10").Merge()
        Assert.True(Capture("5_4", merged))
        Dim otherArea As XLWorkbook = Book("競合店調査① ")
        otherArea.Worksheet(1).Range("C8:D9").Merge()
        ' Only C8:D10 merged sets the flag. C8:D9 covers part of the area and does not.
        Assert.False(Capture("5_4", otherArea))
    End Sub

    <Fact>
    Public Sub FlagIsSetOnlyByItsOwnProject()
        Dim merged As XLWorkbook = Book("競合店調査① ")
        merged.Worksheet(1).Range("C8:D10").Merge()
        Assert.True(Capture("5_4", merged))
        ' Capturing for 5_3, which has no flag, must leave 5_4's flag as it was.
        Capture("5_3", Book("競合店調査① "))
        Assert.True(Excel16Manager.Excel15Status.ExcelEx5_4_2Result)
    End Sub

    <Fact>
    Public Sub CustomListsComeFromTheApplication()
        Dim smartList As Excel2016Registry(Of Byte()) = Excel2016Registry(Of Byte()).SmartList
        Dim userValue As RegistoryInfo(Of Byte()) = smartList.GetRegistoryInfo()
        Try
            ' With the stored list removed, the only custom list is the one added through the
            ' application below.
            smartList.DeleteValue()
            Dim excel As Object = CreateObject("Excel.Application")
            excel.AddCustomList(New Object() {"東京", "大阪"})
            Capture("4_3", Book("Sheet1"))
            ' Single requires exactly one custom list in the captured status, and its items must
            ' be in the order they were added.
            Assert.Equal({"東京", "大阪"}, Excel16Manager.Instance.LastStatus.CustomList.Single())
        Finally
            smartList.SetRegistoryInfo(userValue)
        End Try
    End Sub
End Class
