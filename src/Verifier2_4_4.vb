' Checks a slicer on one sheet of the work workbook against the answer workbook. It compares the
' slicer count, then the first slicer's cache name and source name. It then gathers the selected
' items from the tabular slicer cache as atom indexes and resolves each index to a string item of
' the named field in the pivot cache. The resolved items are compared pair by pair in order, and
' the first difference returns False.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Office2010.Excel
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_4_4
    Inherits AbstractSpreadsheetVerifier

    ''' <summary>
    ''' Sheet looked up by exact name in both workbooks; the same name is used on both sides.
    ''' </summary>
    Private Const SheetName As String = "担当者別集計"
    ''' <summary>
    ''' Pivot cache field whose shared string items the slicer atoms index into.
    ''' </summary>
    Private Const FieldName As String = "問い合わせ内容"

    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = Me.WorkDocument.GetSheetIndex(SheetName)
        Dim answerSheetIndex As Integer = Me.AnswerDocument.GetSheetIndex(SheetName)

        Dim workSlicers = Me.WorkDocument.GetSlicers(workSheetIndex)
        Dim answerSlicers = Me.AnswerDocument.GetSlicers(answerSheetIndex)

        ' 適用されているスライサー数を確認
        If workSlicers.Count <> answerSlicers.Count Then
            Return False
        End If

        ' Only the first slicer on each sheet is examined further, so with several slicers the
        ' rest are judged by count alone.
        Dim workSlicer = workSlicers.FirstOrDefault()
        Dim answerSlicer = answerSlicers.FirstOrDefault()
        Dim workSlicerCacheDef = Me.WorkDocument.GetSlicerCacheDefinition(workSlicer)
        Dim answerSlicerCacheDef = Me.AnswerDocument.GetSlicerCacheDefinition(answerSlicer)

        ' スライサー名を検証
        If Not IsSameVal_OpenXmlSimpleType(workSlicerCacheDef.Name, answerSlicerCacheDef.Name, Nothing) Then
            Return False
        End If
        ' ソース名を検証
        If Not IsSameVal_OpenXmlSimpleType(workSlicerCacheDef.SourceName, answerSlicerCacheDef.SourceName, Nothing) Then
            Return False
        End If

        Dim workTabularSlicerCacheItems As TabularSlicerCacheItems = workSlicerCacheDef.SlicerCacheData.TabularSlicerCache.TabularSlicerCacheItems
        Dim answerTabularSlicerCacheItems As TabularSlicerCacheItems = answerSlicerCacheDef.SlicerCacheData.TabularSlicerCache.TabularSlicerCacheItems

        ' An item with no IsSelected attribute counts as unselected, so only items explicitly
        ' marked true are kept, in document order.
        Dim workSelectedItems = (From item In workTabularSlicerCacheItems.Elements(Of TabularSlicerCacheItem)() Where item.IsSelected IsNot Nothing AndAlso item.IsSelected.Value).ToList() ' filter selected(checked) items.
        ' Atom is the item's position in the field's shared items, so selected atoms 0 and 3 give
        ' the list [0, 3].
        Dim workIndexes As List(Of Integer) = workSelectedItems.ConvertAll(Function(i As TabularSlicerCacheItem) CType(i.Atom.Value, Integer)) ' Convert to index(atom) list.
        Dim answerSelectedItems = (From item In answerTabularSlicerCacheItems.Elements(Of TabularSlicerCacheItem)() Where item.IsSelected IsNot Nothing AndAlso item.IsSelected.Value).ToList()
        Dim answerIndexes As List(Of Integer) = answerSelectedItems.ConvertAll(Function(i As TabularSlicerCacheItem) CType(i.Atom.Value, Integer))

        ' スライサーで選択されたアイテム数を検証
        If workIndexes.Count <> answerIndexes.Count Then
            Return False
        End If

        ' Both sides read the pivot cache found with second argument 0 on the sheet, which must
        ' hold the field named above.
        Dim workPivotCacheDef = Me.WorkDocument.GetPivotCacheDefinition(workSheetIndex, 0)
        Dim answerPivotCacheDef = Me.AnswerDocument.GetPivotCacheDefinition(answerSheetIndex, 0)

        ' The field is matched by exact, case-sensitive name; a field absent on either side yields
        ' Nothing.
        Dim workField = workPivotCacheDef.CacheFields.Elements(Of Spreadsheet.CacheField)().FirstOrDefault(Function(c As Spreadsheet.CacheField) c.Name.Value.Equals(FieldName))
        Dim answerField = answerPivotCacheDef.CacheFields.Elements(Of Spreadsheet.CacheField)().FirstOrDefault(Function(c As Spreadsheet.CacheField) c.Name.Value.Equals(FieldName))

        Dim workStringItems = workField.SharedItems.Elements(Of StringItem)()
        Dim answerStringItems = answerField.SharedItems.Elements(Of StringItem)()

        ' 適切なアイテムが選択されているか検証
        For i As Integer = 0 To workIndexes.Count - 1
            Dim workStringItem = workStringItems(workIndexes(i))
            Dim answerStringItem = answerStringItems(answerIndexes(i))

            ' Unused and Val are both compared, so an item with the same text but a different
            ' Unused flag fails.
            If Not IsSameVal_OpenXmlSimpleType(workStringItem.Unused, answerStringItem.Unused, Nothing) Then
                Return False
            End If

            If Not IsSameVal_OpenXmlSimpleType(workStringItem.Val, answerStringItem.Val, Nothing) Then
                Return False
            End If
        Next

        Return True
    End Function

End Class
