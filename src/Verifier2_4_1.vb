' Checks that cell I3 of the 問い合わせ記録 sheet holds a COUNTIFS formula counting rows where column C
' is 操作方法 and column E is ○. Either order of the two criteria pairs is accepted.
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_4_1
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "問い合わせ記録"

    ''' <summary>
    ''' The backing field is Shared, so the list is built on its first read and reused by every
    ''' instance of this class.
    ''' </summary>
    Private Shared _expectedFormulaBaseList As List(Of String)
    Private ReadOnly Property ExpectedFormulaBaseList() As List(Of String)
        Get
            If _expectedFormulaBaseList Is Nothing Then
                _expectedFormulaBaseList = New List(Of String)
                _expectedFormulaBaseList.Add("COUNTIFS(C4:C100,""操作方法"",E4:E100,""○"")")
                _expectedFormulaBaseList.Add("COUNTIFS(E4:E100,""○"",C4:C100,""操作方法"")")
            End If
            Return _expectedFormulaBaseList
        End Get
    End Property

    Protected Overrides Function VerifyInner() As Boolean
        Dim work_sheet_index As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answer_sheet_index As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        ' シート存在なし
        If work_sheet_index = -1 OrElse answer_sheet_index = -1 Then
            Return False
        End If

        ' 数式の比較
        If IsSameFormulaA1(work_sheet_index, 3, "I", answer_sheet_index, ExpectedFormulaBaseList) = False Then
            Return False
        End If

        Return True
    End Function
End Class
