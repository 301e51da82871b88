' Checks the cells added to the watch window by comparing the cell watch lists stored in the
' summary sheet of the work and answer workbooks. The sheet must be found in both, and the
' CellWatches element must be present on both sides. The number of watched cells must match, and
' then each cell reference is compared in order.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' 	[3_5_5] ウォッチウィンドウへのセルの追加
''' </summary>
Public Class Verifier3_5_5
    Inherits AbstractSpreadsheetVerifier
    Private Const TargetSheetName As String = "9月公演チケット売上集計"

    ''' <summary>
    ''' 	[3_5_5] ウォッチウィンドウへのセルの追加
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' [3_5_5] 内部検証を行います
    ''' </summary>
    ''' <returns>内部検証が成功した場合True、失敗した場合Falseを返します</returns>
    Protected Overrides Function VerifyInner() As Boolean
        Dim sheetIndexWork = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim sheetIndexAnswer = AnswerDocument.GetSheetIndex(TargetSheetName)

        If sheetIndexWork = -1 OrElse sheetIndexAnswer = -1 Then Return False

        Dim ws_w As Worksheet = WorkDocument.GetWorkSheet(sheetIndexWork)
        Dim ws_a As Worksheet = AnswerDocument.GetWorkSheet(sheetIndexAnswer)

        Dim cws_w As CellWatches = ws_w.Descendants(Of CellWatches).FirstOrDefault()
        Dim cws_a As CellWatches = ws_a.Descendants(Of CellWatches).FirstOrDefault()

        If IsExistEither(cws_w, cws_a) Then Return False

        Dim cellWatchList_w = cws_w.Descendants(Of CellWatch)()
        Dim cellWatchList_a = cws_a.Descendants(Of CellWatch)()

        If cellWatchList_w.Count <> cellWatchList_a.Count Then Return False

        ' Watches are compared by position, so the same cells added in a different order fail. For
        ' example, a work list of D5, D6 against an answer list of D6, D5 fails at index 0.
        For iCell = 0 To cellWatchList_w.Count - 1

            Dim cellWatch_w As CellWatch = cellWatchList_w(iCell)
            Dim cellWatch_a As CellWatch = cellWatchList_a(iCell)

            If Not IsSameVal_OpenXmlSimpleType(cellWatch_w.CellReference, cellWatch_a.CellReference, Nothing) Then Return False
        Next

        Return True
    End Function

End Class
