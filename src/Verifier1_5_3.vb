' Checks that column K of the 担当者別売上 sheet, in rows 4 to 51, holds a formula that shows 毎月売上アップ
' when the values in E, F and G strictly rise, and an empty string otherwise. For each row, the
' four candidate wordings are filled in with the row number, stripped of spaces and passed to
' IsSameFormulaA1 together with both sheet indexes.
Imports DocumentFormat.OpenXml.Spreadsheet
Public Class Verifier1_5_3
  Inherits Mos2016.Core.AbstractSpreadsheetVerifier

  Private Const TargetSheetName As String = "担当者別売上"

  Private _expectedFormulaBaseList As List(Of String)

  ''' <summary>
  ''' The list is built on first read and reused for every row; its four entries state E&lt;F&lt;G
  ''' with the comparisons in different orders and directions, and {0} marks the row number.
  ''' </summary>
  Private ReadOnly Property ExpectedFormulaBaseList() As List(Of String)
    Get
      If _expectedFormulaBaseList Is Nothing Then
        _expectedFormulaBaseList = New List(Of String)

        _expectedFormulaBaseList.Add("IF(AND(F{0}>E{0},G{0}>F{0}), ""毎月売上アップ"","""")")
        _expectedFormulaBaseList.Add("IF(AND(G{0}>F{0},F{0}>E{0}), ""毎月売上アップ"","""")")
        _expectedFormulaBaseList.Add("IF(AND(E{0}<F{0},F{0}<G{0}), ""毎月売上アップ"","""")")
        _expectedFormulaBaseList.Add("IF(AND(F{0}<G{0},E{0}<F{0}), ""毎月売上アップ"","""")")

      End If
      Return _expectedFormulaBaseList
    End Get
  End Property

  Protected Overrides Function VerifyInner() As Boolean

    Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
    Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

    ' A missing work sheet fails before any formula is read.
    If workSheetIndex < 0 Then Return False

    Dim columnIndex As Integer = Mos2016.Core.SpreadsheetDocument.GetColumnNumberFromLetter("K")

    For i As Integer = 4 To 51


      '判定基準確認
      Dim expectedA1List As New List(Of String)
      For Each expectedA1Base As String In ExpectedFormulaBaseList
        ' For row 4 the first entry becomes IF(AND(F4>E4,G4>F4),"毎月売上アップ",""), because every space
        ' is removed.
        Dim expectedA1 As String = String.Format(expectedA1Base, i).Replace(Strings.Space(1), String.Empty)
        expectedA1List.Add(expectedA1)

      Next

      If IsSameFormulaA1(workSheetIndex, i, columnIndex, answerSheetIndex, expectedA1List) = False Then Return False

    Next

    Return True

  End Function

End Class
