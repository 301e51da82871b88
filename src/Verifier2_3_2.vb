Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' Passes only if the macro exists and both listed sheets have filters matching the model answer.
''' </summary>
Public Class Verifier2_3_2
    Inherits AbstractSpreadsheetVerifier

    ''' <summary>
    ''' Looked up in the macro name list held by the last recorded Excel status.
    ''' </summary>
    Const TargetMacroName As String = "小学生ビギナー"

    Private Shared _targetSheetNames As List(Of String)
    Private Shared _targetCells As List(Of String)
    ''' <summary>
    ''' Shared, so every instance reuses the same list once it has been filled.
    ''' </summary>
    Private ReadOnly Property TargetSheetNames() As List(Of String)
        Get
            ' Filled once on first access; the order of the two names sets the order in which the
            ' sheets are compared.
            If _targetSheetNames Is Nothing Then
                _targetSheetNames = New List(Of String)
                _targetSheetNames.Add("秋葉原教室（小学生、ビギナー）")
                _targetSheetNames.Add("横浜教室（小学生、ビギナー）")
            End If
            Return _targetSheetNames
        End Get
    End Property

    ''' <summary>
    ''' The macro check runs first, then each listed sheet in turn; the first failure returns False
    ''' and later checks are skipped.
    ''' </summary>
    Protected Overrides Function VerifyInner() As Boolean
        ' マクロの存在確認
        If Mode = TestMode.Practice Then
            ' Practice mode reads the status from WorkOfficeManager directly.
            If WorkOfficeManager.LastStatus.WorkBookMacroNames.Contains(TargetMacroName) = False Then
                Return False
            End If
        Else
            Dim real_content As RealTestContent
            ' Outside practice mode the current content must be a RealTestContent, or CType raises
            ' InvalidCastException.
            real_content = CType(TestManager.Instance.CurrentTestContent, RealTestContent)
            Dim last_status As Excel16Manager.Excel15Status
            ' Statuses are kept per project, so this task's ProjectRow selects the one to inspect.
            last_status = CType(real_content.LastStatuses(TaskRow.ProjectRow), Excel16Manager.Excel15Status)
            If last_status.WorkBookMacroNames.Contains(TargetMacroName) = False Then
                Return False
            End If
        End If

        ' オートフィルターの比較
        For Each sheet_name As String In TargetSheetNames
            Dim work_sheet_index As Integer = WorkDocument.GetSheetIndex(sheet_name)
            Dim answer_sheet_index As Integer = AnswerDocument.GetSheetIndex(sheet_name)
            ' Indices are passed to IsSameAutoFilter as GetSheetIndex returns them, so a sheet
            ' absent from either document is handled there.
            If IsSameAutoFilter(work_sheet_index, answer_sheet_index) = False Then
                Return False
            End If
        Next

        Return True
    End Function
End Class
