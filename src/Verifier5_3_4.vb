' Verifies the slicer filter task on [高評価] in three stages. First the pivot table definitions must
' match, then the two sheets must hold the same number of slicers, and then each slicer pair taken
' by position must agree on cache name, source field and selected items. Selected items are
' compared by what they point to, not by raw position: each selected atom is resolved through the
' pivot cache field named by the slicer's source. The shared items found there are compared by
' kind and, for numbers, by value and unused flag. The first difference returns False.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Office2010.Excel
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' モデル解答.xlsxを開き、[高評価]シートに以下の操作を行ってください。
''' 操作：
''' ピボットテーブルに 評価（[レビュー]列の[★の数]フィールド）と[評価数]フィールドを抽出する、フィルターを設定してください。
''' 　　・評価：
''' 　　　★4つ、★5つ
''' 　　・[評価数]：
''' 　　　5を超えた数、10を超えた数
''' モデル解答.xlsxを上書き保存してください。
''' </summary>
Public Class Verifier5_3_4
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "高評価"

    Protected Overrides Function VerifyInner() As Boolean
        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If workSheetIndex < 0 Then
            Return False
        End If
        Dim workPivotTableDefinition As DocumentFormat.OpenXml.Spreadsheet.PivotTableDefinition = WorkDocument.GetPivotTableDefinition(workSheetIndex, 0)
        Dim answerPivotTableDefinition As DocumentFormat.OpenXml.Spreadsheet.PivotTableDefinition = AnswerDocument.GetPivotTableDefinition(answerSheetIndex, 0)
        If Not Me.IsSamePivotTableDefinition(workPivotTableDefinition, answerPivotTableDefinition) Then
            Return False
        End If

        ' Slicers are paired by their order on the sheet, so the same slicers created in a
        ' different order can fail the name check below.
        Dim workSlicers As IEnumerable(Of Slicer) = WorkDocument.GetSlicers(workSheetIndex)
        Dim answerSlicers As IEnumerable(Of Slicer) = AnswerDocument.GetSlicers(answerSheetIndex)
        If Not workSlicers.Count = answerSlicers.Count Then
            Return False
        End If
        For index As Integer = 0 To workSlicers.Count - 1
            Dim work As Slicer = workSlicers.ElementAtOrDefault(index)
            Dim answer As Slicer = answerSlicers.ElementAtOrDefault(index)
            Dim workSlicerCache As SlicerCacheDefinition = WorkDocument.GetSlicerCacheDefinition(work)
            Dim answerSlicerCache As SlicerCacheDefinition = AnswerDocument.GetSlicerCacheDefinition(answer)
            ' Name and SourceName tie the slicer to its cache and to the pivot cache field it
            ' filters; SourceName is used below to find that field.
            If Not Me.IsSameVal_OpenXmlSimpleType(workSlicerCache.Name, answerSlicerCache.Name, Nothing) Then
                Return False
            End If
            If Not Me.IsSameVal_OpenXmlSimpleType(workSlicerCache.SourceName, answerSlicerCache.SourceName, Nothing) Then
                Return False
            End If

            Dim workTabularSlicerCacheItems As TabularSlicerCacheItems = workSlicerCache.SlicerCacheData.TabularSlicerCache.TabularSlicerCacheItems
            Dim answerTabularSlicerCacheItems As TabularSlicerCacheItems = answerSlicerCache.SlicerCacheData.TabularSlicerCache.TabularSlicerCacheItems
            ' Only items marked selected count. Atom is an index into all the cache field's
            ' shared items, blanks and text included, so atom 3 points to the fourth item.
            Dim workTabularSlicerCacheItemList As List(Of Integer) = workTabularSlicerCacheItems.Elements(Of TabularSlicerCacheItem).Where(Function(item) item.IsSelected IsNot Nothing AndAlso item.IsSelected.Value).ToList.ConvertAll(Of Integer)(Function(i As TabularSlicerCacheItem) CType(i.Atom.Value, Integer))
            Dim answerTabularSlicerCacheItemList As List(Of Integer) = answerTabularSlicerCacheItems.Elements(Of TabularSlicerCacheItem).Where(Function(item) item.IsSelected IsNot Nothing AndAlso item.IsSelected.Value).ToList.ConvertAll(Of Integer)(Function(i As TabularSlicerCacheItem) CType(i.Atom.Value, Integer))
            ' Equal counts are required before the index-by-index loop below, which reads the
            ' answer list at each work position.
            If workTabularSlicerCacheItemList.Count <> answerTabularSlicerCacheItemList.Count Then
                Return False
            End If

            '  選択しているSharedItemの開始番号、終端番号と選択されているスライサーが一致していると
            '  推定される。その後に、選択されているアイテムを比べる

            Dim workPivotCacheDefinition As DocumentFormat.OpenXml.Spreadsheet.PivotCacheDefinition = WorkDocument.GetPivotCacheDefinition(workSheetIndex, 0)
            ' Cache 0 of each sheet is taken for every slicer, so all slicers here are resolved
            ' against the same pivot cache.
            Dim answerPivotCacheDefinition As DocumentFormat.OpenXml.Spreadsheet.PivotCacheDefinition = AnswerDocument.GetPivotCacheDefinition(answerSheetIndex, 0)

            ' The cache field whose name equals the slicer's source name holds the shared items
            ' that the atoms index into.
            Dim workCacheField As DocumentFormat.OpenXml.Spreadsheet.CacheField = workPivotCacheDefinition.CacheFields.Elements(Of DocumentFormat.OpenXml.Spreadsheet.CacheField).FirstOrDefault(Function(c As DocumentFormat.OpenXml.Spreadsheet.CacheField) c.Name.Value.Equals(CStr(workSlicerCache.SourceName)))
            Dim answerCacheField As DocumentFormat.OpenXml.Spreadsheet.CacheField = answerPivotCacheDefinition.CacheFields.Elements(Of DocumentFormat.OpenXml.Spreadsheet.CacheField).FirstOrDefault(Function(c As DocumentFormat.OpenXml.Spreadsheet.CacheField) c.Name.Value.Equals(CStr(answerSlicerCache.SourceName)))
            Dim workSharedItems As IEnumerable(Of OpenXmlElement) = workCacheField.SharedItems.ChildElements
            Dim answerSharedItems As IEnumerable(Of OpenXmlElement) = answerCacheField.SharedItems.ChildElements
            ' Selections are paired in list order. For example, work atoms 3 and 4 against answer
            ' atoms 3 and 4 compare shared item 3 with 3 and 4 with 4. Work atom 2 against answer
            ' atom 5 still passes when both items hold the same number.
            For indexC As Integer = 0 To workTabularSlicerCacheItemList.Count - 1
                Dim workTableItemNum As Integer = workTabularSlicerCacheItemList(indexC)
                Dim answerTableItemNum As Integer = answerTabularSlicerCacheItemList(indexC)
                ' A selected blank or text item matches only the same kind of item.
                Dim workNumberItem As DocumentFormat.OpenXml.Spreadsheet.NumberItem = TryCast(workSharedItems.ElementAtOrDefault(workTableItemNum), DocumentFormat.OpenXml.Spreadsheet.NumberItem)
                Dim answerNumberItem As DocumentFormat.OpenXml.Spreadsheet.NumberItem = TryCast(answerSharedItems.ElementAtOrDefault(answerTableItemNum), DocumentFormat.OpenXml.Spreadsheet.NumberItem)
                If workNumberItem Is Nothing OrElse answerNumberItem Is Nothing Then
                    ' Both items are looked up again by index and compared by XML element name, so
                    ' a blank matches a blank and a string item matches a string item, while a
                    ' number paired with a non-number fails here.
                    If workSharedItems.ElementAtOrDefault(workTableItemNum)?.LocalName <> answerSharedItems.ElementAtOrDefault(answerTableItemNum)?.LocalName Then
                        Return False
                    End If
                    Continue For
                End If

                ' Unused is compared along with Val, so the same value flagged as unused in one
                ' workbook and not in the other counts as a difference.
                If Not Me.IsSameVal_OpenXmlSimpleType(workNumberItem.Unused, answerNumberItem.Unused, Nothing) Then
                    Return False
                End If
                If Not Me.IsSameVal_OpenXmlSimpleType(workNumberItem.Val, answerNumberItem.Val, Nothing) Then
                    Return False
                End If
            Next
        Next
        Return True
    End Function
End Class
