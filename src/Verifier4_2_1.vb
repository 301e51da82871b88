' Passes when the workbook contains the named macro and a fixed block of cells on each of two
' target sheets matches the model answer. VerifyInner first reads the macro name list from the
' last Excel status. In example mode that status comes from the work Office manager; otherwise it
' comes from the current real test's stored statuses. VerifyInner then calls IsSameCells for each
' sheet name in turn.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier4_2_1
  Inherits AbstractSpreadsheetVerifier

#Region " 読み込むマクロの宣言 "

  ''' <summary>対象のマクロの名前</summary>
  Private Const TargetMacroName As String = "データ消去"

#End Region

#Region " 設問毎の個別項目 読み込み対象のシートの宣言と読み込み "

  ''' <summary>対象のシート名</summary>
  Private Shared _targetSheetNames As List(Of String)
  ''' <summary>対象のシート名</summary>
  Private ReadOnly Property TargetSheetNames As List(Of String)
    Get
      ' The list is built on first access and kept in a shared field, so every instance of this
      ' class reuses the same two sheet names.
      If _targetSheetNames Is Nothing Then
        _targetSheetNames = New List(Of String)()
        _targetSheetNames.Add("見積書")
        _targetSheetNames.Add("請求書")
      End If
      Return _targetSheetNames
    End Get
  End Property
#End Region

#Region " 設問毎の個別項目 読み込み対象データの宣言と読み込み "

  ''' <summary>対象のセル</summary>
  Private Shared _targetCells As List(Of String)

#End Region

  ''' <summary>バリデーション。このプロジェクトひとつ分の作業内容をバリデーションします。</summary>
  Protected Overrides Function VerifyInner() As Boolean

    ' ブック内のマクロの結果から判定
    Dim lastStatus As Excel16Manager.Excel15Status
    ' In example mode the status comes from this verifier's own Office manager. Otherwise it is
    ' looked up in the current test content by the task's project row, which requires the current
    ' content to be a RealTestContent.
    If Me.Mode = TestMode.Example Then
      If Not Me.WorkOfficeManager.LastStatus.WorkBookMacroNames.Contains(TargetMacroName) Then
        Return False
      End If
    Else
      Dim testContent = CType(TestManager.Instance.CurrentTestContent, RealTestContent)
      lastStatus = CType(testContent.LastStatuses(Me.TaskRow.ProjectRow), Excel16Manager.Excel15Status)
      If Not lastStatus.WorkBookMacroNames.Contains(TargetMacroName) Then
        Return False
      End If
    End If

    ' Sheets are checked in list order, and the first mismatch ends the check.
    For Each targetSheetName In TargetSheetNames
      If Not IsSameCells(targetSheetName) Then
        Return False
      End If
    Next

    Return True
  End Function

  Private Function IsSameCells(ByVal sheetName As String) As Boolean
    ' Rows 8 through 14 inclusive (seven rows) are compared in columns A and E. The column is
    ' passed as a number converted from its letter.
    For rowIndex = 8 To 14
      If Not IsSameString(sheetName, rowIndex, SpreadsheetDocument.GetColumnNumberFromLetter("A")) Then
        Return False
      End If
      If Not IsSameString(sheetName, rowIndex, SpreadsheetDocument.GetColumnNumberFromLetter("E")) Then
        Return False
      End If
    Next

    ' Five further cells are checked by column letter: B9, D9, F9, D13 and F13.
    If Not IsSameString(sheetName, 9, "B") Then
      Return False
    ElseIf Not IsSameString(sheetName, 9, "D") Then
      Return False
    ElseIf Not IsSameString(sheetName, 9, "F") Then
      Return False
    ElseIf Not IsSameString(sheetName, 13, "D") Then
      Return False
    ElseIf Not IsSameString(sheetName, 13, "F") Then
      Return False
    End If
    Return True
  End Function

End Class
