' A plain stand-in for Excel (Excel.Application), for machines without Excel. It is not Excel: it
' has only the members that the program's Excel16Manager calls, and each answers from the workbook
' file on disk or from the registry values that Excel keeps, never with a fixed answer. The learner
' edits the work copy with any spreadsheet tool; Save writes nothing of its own.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports OfficeOpenXml

<ProgId("Excel.Application")>
Public Class Application
    Private Const OptionsKey As String = "Software\Microsoft\Office\16.0\Excel\Options"

    ''' <summary>
    ''' The value is only stored here; unlike Excel's property, setting it shows or hides no window.
    ''' </summary>
    Public Property Visible As Boolean
    Public ReadOnly Property Workbooks As New WorkbookCollection

    Public Sub Quit()
        Workbooks.Clear()
    End Sub

    ''' <summary>Excel's option to write GETPIVOTDATA for pivot references; on where unset.</summary>
    Public ReadOnly Property GenerateGetPivotData As Boolean
        Get
            Return CInt(ReadOption("GenerateGetPivotData", 1)) <> 0
        End Get
    End Property

    ' Opens and closes the Options key for each read: under Mono a key left open keeps the
    ' process's own copy, and what the learner sets from outside during a run would not be seen.
    Private Shared Function ReadOption(valueName As String, defaultValue As Object) As Object
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(OptionsKey)
            Return If(key Is Nothing, defaultValue, key.GetValue(valueName, defaultValue))
        End Using
    End Function

    ' The custom lists are kept in the registry value SmartList: UTF-8 text, a line a list, its
    ' items separated by tabs.
    Private Shared Function ReadCustomLists() As List(Of String())
        Dim data As Byte() = TryCast(ReadOption("SmartList", Nothing), Byte())
        If data Is Nothing Then Return New List(Of String())
        Return Encoding.UTF8.GetString(data).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(line) line.Split(ControlChars.Tab)).ToList()
    End Function

    Public ReadOnly Property CustomListCount As Integer
        Get
            ' Only the lists kept in SmartList are counted; Excel's count also includes its
            ' built-in lists of days and months.
            Return ReadCustomLists().Count
        End Get
    End Property

    Public Function GetCustomListContents(listNum As Integer) As Object()
        Return ReadCustomLists()(listNum - 1)
    End Function

    Public Sub AddCustomList(listArray As Object)
        Dim lists As List(Of String()) = ReadCustomLists()
        lists.Add(CType(listArray, IEnumerable).Cast(Of Object).Select(Function(item) CStr(item)).ToArray())
        Dim text As String = String.Join(vbLf, lists.Select(Function(items) String.Join(ControlChars.Tab, items)))
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(OptionsKey)
            key.SetValue("SmartList", Encoding.UTF8.GetBytes(text), RegistryValueKind.Binary)
        End Using
    End Sub

    Public Class WorkbookCollection
        Inherits List(Of Workbook)

        Public Function Open(filename As String) As Workbook
            If Not File.Exists(filename) Then Throw New COMException("'" & filename & "' が見つかりません。")
            Dim book As New Workbook(Me, filename)
            Add(book)
            Return book
        End Function
    End Class

    ''' <summary>An open workbook: the file on disk, read at each call.</summary>
    Public Class Workbook
        Private ReadOnly _owner As WorkbookCollection
        Friend ReadOnly FileName As String

        Friend Sub New(owner As WorkbookCollection, fileName As String)
            _owner = owner
            Me.FileName = fileName
        End Sub

        Public Sub Save()
        End Sub

        Public Sub Close(Optional saveChanges As Object = Nothing)
            ' The saveChanges argument is ignored and nothing is written, whereas Excel saves the
            ' workbook when it is True.
            _owner.Remove(Me)
        End Sub

        Public ReadOnly Property ProtectStructure As Boolean
            Get
                Using document As SpreadsheetDocument = SpreadsheetDocument.Open(FileName, False)
                    Dim protection As WorkbookProtection = document.WorkbookPart.Workbook.WorkbookProtection
                    Return protection IsNot Nothing AndAlso protection.LockStructure IsNot Nothing AndAlso protection.LockStructure.Value
                End Using
            End Get
        End Property

        Public ReadOnly Property Worksheets(name As String) As Worksheet
            Get
                Using document As SpreadsheetDocument = SpreadsheetDocument.Open(FileName, False)
                    If Not document.WorkbookPart.Workbook.Sheets.Elements(Of Sheet).Any(Function(s) s.Name.Value = name) Then Throw New COMException("インデックスが有効範囲にありません。")
                End Using
                Return New Worksheet(Me, name)
            End Get
        End Property

        ''' <summary>The workbook's VBA project, read with EPPlus.</summary>
        Public ReadOnly Property VBProject As VBProject
            Get
                ' The project is read whether or not the AccessVBOM option is set, whereas Excel
                ' refuses access to VBProject unless that trust option is on.
                Return New VBProject(FileName)
            End Get
        End Property
    End Class

    Public Class VBProject
        Public ReadOnly Property VBComponents As New List(Of VBComponent)

        Friend Sub New(fileName As String)
            Using package As New ExcelPackage(New FileInfo(fileName))
                If package.Workbook.VbaProject Is Nothing Then Return
                For Each vbaModule As VBA.ExcelVBAModule In package.Workbook.VbaProject.Modules
                    VBComponents.Add(New VBComponent With {.CodeModule = New CodeModule(vbaModule.Code)})
                Next
            End Using
        End Sub
    End Class

    Public Class VBComponent
        Public Property CodeModule As CodeModule
    End Class

    Public Class CodeModule
        Private ReadOnly _lines As String()

        Friend Sub New(code As String)
            Dim text As String = If(code, String.Empty).Replace(vbCrLf, vbLf).TrimEnd(ControlChars.Lf)
            _lines = If(text.Length = 0, {}, text.Split(ControlChars.Lf))
        End Sub

        Public ReadOnly Property CountOfLines As Integer
            Get
                Return _lines.Length
            End Get
        End Property

        Public ReadOnly Property Lines(startLine As Integer, count As Integer) As String
            Get
                Return String.Join(vbCrLf, _lines.Skip(startLine - 1).Take(count))
            End Get
        End Property
    End Class

    Public Class Worksheet
        Private ReadOnly _book As Workbook
        Private ReadOnly _name As String

        Friend Sub New(book As Workbook, name As String)
            _book = book
            _name = name
        End Sub

        Private Function Read(Of T)(reader As Func(Of WorksheetPart, T)) As T
            Using document As SpreadsheetDocument = SpreadsheetDocument.Open(_book.FileName, False)
                Dim sheet As Sheet = document.WorkbookPart.Workbook.Sheets.Elements(Of Sheet).First(Function(s) s.Name.Value = _name)
                Return reader(CType(document.WorkbookPart.GetPartById(sheet.Id.Value), WorksheetPart))
            End Using
        End Function

        Public ReadOnly Property ProtectContents As Boolean
            Get
                Return Read(Function(part)
                                Dim protection As SheetProtection = part.Worksheet.GetFirstChild(Of SheetProtection)()
                                Return protection IsNot Nothing AndAlso (protection.Sheet Is Nothing OrElse protection.Sheet.Value)
                            End Function)
            End Get
        End Property

        Public Sub Unprotect(Optional password As Object = Nothing)
            ' This only checks the password and the file keeps its protection, so ProtectContents
            ' still gives True afterwards, whereas Excel's Unprotect lifts the sheet's protection.
            Dim protection As SheetProtection = Read(Function(part) CType(part.Worksheet.GetFirstChild(Of SheetProtection)()?.CloneNode(True), SheetProtection))
            If protection Is Nothing Then Return
            If Not PasswordHash.Matches(CStr(password), protection.Password?.Value, protection.AlgorithmName?.Value, protection.HashValue?.Value, protection.SaltValue?.Value, protection.SpinCount?.Value) Then
                Throw New COMException("パスワードが正しくありません。")
            End If
        End Sub

        Public ReadOnly Property Protection As Protection
            Get
                Return New Protection(Read(Function(part) part.Worksheet.Descendants(Of ProtectedRange).Select(Function(r) New AllowEditRange(CType(r.CloneNode(True), ProtectedRange))).ToList()))
            End Get
        End Property

        Public ReadOnly Property Range(address As String) As Range
            Get
                Return New Range(address, Read(Function(part) part.Worksheet.Descendants(Of MergeCell).Select(Function(m) m.Reference.Value).ToList()))
            End Get
        End Property
    End Class

    Public Class Protection
        Public ReadOnly Property AllowEditRanges As List(Of AllowEditRange)

        Friend Sub New(ranges As List(Of AllowEditRange))
            AllowEditRanges = ranges
        End Sub
    End Class

    Public Class AllowEditRange
        Private ReadOnly _range As ProtectedRange

        Friend Sub New(range As ProtectedRange)
            _range = range
        End Sub

        Public Sub Unprotect(Optional password As Object = Nothing)
            ' Like the sheet's Unprotect, this only checks the password; Excel's
            ' AllowEditRange.Unprotect removes the password from the range.
            If Not PasswordHash.Matches(CStr(password), _range.Password?.Value, _range.AlgorithmName?.Value, _range.HashValue?.Value, _range.SaltValue?.Value, _range.SpinCount?.Value) Then
                Throw New COMException("パスワードが正しくありません。")
            End If
        End Sub
    End Class

    Public Class Range
        Private ReadOnly _address As String
        Private ReadOnly _mergedAreas As List(Of String)

        Friend Sub New(address As String, mergedAreas As List(Of String))
            _address = address.Replace("$", "").ToUpperInvariant()
            _mergedAreas = mergedAreas
        End Sub

        ''' <summary>Whether the range is one merged area.</summary>
        Public ReadOnly Property MergeCells As Boolean
            Get
                ' This gives True only when the address equals a merged area exactly; in Excel a
                ' cell or range inside a merged area also gives True, and a partly merged range
                ' gives Null.
                Return _mergedAreas.Any(Function(area) area.ToUpperInvariant() = _address)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Checks a password against the hash that the file stores: the legacy 16-bit hash, or the
    ''' salted, iterated hash of ECMA-376.
    ''' </summary>
    Private NotInheritable Class PasswordHash
        Friend Shared Function Matches(password As String, legacyPasswordHash As String, algorithmName As String, hashValue As String, saltValue As String, spinCount As UInteger?) As Boolean
            password = If(password, String.Empty)
            If hashValue IsNot Nothing Then
                Using algorithm As HashAlgorithm = HashAlgorithm.Create(algorithmName.Replace("-", ""))
                    Dim hash As Byte() = algorithm.ComputeHash(Convert.FromBase64String(saltValue).Concat(Encoding.Unicode.GetBytes(password)).ToArray())
                    For iterator As UInteger = 1 To spinCount.GetValueOrDefault()
                        hash = algorithm.ComputeHash(hash.Concat(BitConverter.GetBytes(iterator - 1UI)).ToArray())
                    Next
                    Return Convert.ToBase64String(hash) = hashValue
                End Using
            End If
            If legacyPasswordHash Is Nothing Then Return True
            Return LegacyHash(password) = Convert.ToInt32(legacyPasswordHash, 16)
        End Function

        Private Shared Function LegacyHash(password As String) As Integer
            Dim hash As Integer = 0
            For index As Integer = password.Length - 1 To 0 Step -1
                hash = ((hash >> 14) And 1) Or ((hash << 1) And &H7FFF)
                hash = hash Xor AscW(password(index))
            Next
            hash = ((hash >> 14) And 1) Or ((hash << 1) And &H7FFF)
            Return hash Xor password.Length Xor &HCE4B
        End Function
    End Class
End Class
