' Checks the [試算] sheet's E2 cell for a day count to the date in C2. The formula must be one of
' the accepted forms, the cell style name must match the answer's, and the number format must be a
' whole-number format. The accepted formulas and format codes are held in shared lists that are
' built on first use and reused by every instance.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[試算]シートに対して、以下の操作を行ってください。
''' 操作：
''' Excelのシステム日付を参照して、今日から[C2]セルの日付までの日数を求める数式を[E2]セルに作成してください。
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_4_3
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "試算"
    ''' <summary>
    ''' Shared across all instances; relative and absolute references to C2 are both accepted.
    ''' </summary>
    Private Shared _expectedFormulaBaseList As List(Of String)
    Private ReadOnly Property ExpectedFormulaBaseList As List(Of String)
        Get
            If _expectedFormulaBaseList Is Nothing Then
                _expectedFormulaBaseList = New List(Of String)
                _expectedFormulaBaseList.Add("C2-TODAY()")
                _expectedFormulaBaseList.Add("$C$2-TODAY()")
            End If
            Return _expectedFormulaBaseList
        End Get
    End Property
    ''' <summary>
    ''' Every listed code shows a whole number; the variants differ in how negative day counts are
    ''' shown.
    ''' </summary>
    Private Shared _expectedNumberFormats As List(Of String)
    Private ReadOnly Property ExpectedNumberFormats As List(Of String)
        Get
            If _expectedNumberFormats Is Nothing Then
                _expectedNumberFormats = New List(Of String)
                'ユーザー定義書式
                '  0_);[Red]\(0\)
                _expectedNumberFormats.Add("0_);[Red]\(0\)")
                '  0_);\(0\)
                _expectedNumberFormats.Add("0_);\(0\)")
                '  0;[Red]0
                _expectedNumberFormats.Add("0;[Red]0")
                '  0_
                _expectedNumberFormats.Add("0_")
                '  0_ ;[Red]\-0\
                _expectedNumberFormats.Add("0_ ;[Red]\-0\")
                '  0;"△ "0
                _expectedNumberFormats.Add("0;""△ ""0")
                '  0;"▲ "0
                _expectedNumberFormats.Add("0;""▲ ""0")
            End If
            Return _expectedNumberFormats
        End Get
    End Property

    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If workSheetIndex < 0 Then
            Return False
        End If
        Dim columnNumberE As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("E")

        ' E2 is checked with both the answer sheet and ExpectedFormulaBaseList supplied to the
        ' helper. Written as C2-TODAY() or $C$2-TODAY(), the formula is among the listed forms.
        If Not Me.IsSameFormulaA1(workSheetIndex, 2, columnNumberE, answerSheetIndex, ExpectedFormulaBaseList) Then
            Return False
        End If

        Dim rowNumber As Integer = 2
        'セルのスタイルや表示形式なども同一であることを確認する
        Dim workCellFormat As CellFormat = WorkDocument.GetCellFormat(workSheetIndex, rowNumber, columnNumberE, False)
        Dim workCellStyleName As String = WorkDocument.GetCellStyleName(workSheetIndex, rowNumber, columnNumberE)
        Dim answerCellStyleName As String = AnswerDocument.GetCellStyleName(answerSheetIndex, rowNumber, columnNumberE)
        If Not workCellStyleName.Equals(answerCellStyleName) Then
            Return False
        End If
        Dim workNumberFormatId As UInt32Value = workCellFormat.NumberFormatId()
        ' Number format IDs 0, 12 and 178 pass, and so does a custom format whose code is one of
        ' ExpectedNumberFormats, whatever ID the workbook gave it. Any other format fails even
        ' when the displayed days look the same.
        Dim acceptedNumberFormatIds As New List(Of Integer)
        acceptedNumberFormatIds.Add(0)
        acceptedNumberFormatIds.Add(12)
        acceptedNumberFormatIds.Add(178)
        If Not acceptedNumberFormatIds.Contains(CInt(workNumberFormatId.Value)) _
            AndAlso Not ExpectedNumberFormats.Contains(WorkDocument.GetNumberingFormat(workCellFormat).FormatCode?.Value) Then
            Return False
        End If
        Return True
    End Function
End Class
