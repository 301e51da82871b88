' Checks that the slicer on the target sheet matches the answer document in three ways: the same
' number of slicers, the same cache name and source, and the same selected items. Control runs
' from each sheet index to its slicers, then from the first slicer to its cache definition, whose
' tabular items yield the atoms of the selected entries. Those atoms are resolved through the
' shared items of the FieldName cache field in pivot cache 0. The items are then compared by
' element kind and string value rather than by atom number. The first mismatch returns False.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Office2010.Excel
Imports DocumentFormat.OpenXml.Spreadsheet

Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_5_4
    Inherits AbstractSpreadsheetVerifier

    ''' <summary>
    ''' Sheet looked up by name in both documents; its slicers and its first pivot cache are both
    ''' read from it.
    ''' </summary>
    Const SheetName As String = "支店別売上"
    ''' <summary>
    ''' Cache field whose shared items the selected atoms index into; matched with String.Equals, so
    ''' the name must match exactly.
    ''' </summary>
    Const FieldName As String = "部署"

    ''' <inheritdoc />
    Protected Overrides Function VerifyInner() As Boolean

        Dim sheetIndex = WorkDocument.GetSheetIndex(SheetName)
        Dim sheetIndexAns = AnswerDocument.GetSheetIndex(SheetName)

        ' スライサーの数が一致するか
        Dim slicers As IEnumerable(Of Slicer) = WorkDocument.GetSlicers(sheetIndex)
        Dim slicersAns As IEnumerable(Of Slicer) = AnswerDocument.GetSlicers(sheetIndexAns)
        ' Counts are compared before the first slicer of each is taken, so an extra or missing
        ' slicer fails here.
        If slicers.Count() <> slicersAns.Count() Then Return False

        ' 比較対象のスライサー・キャッシュを取り出す
        Dim slicer As Slicer = slicers.FirstOrDefault()
        Dim slicerAns As Slicer = slicersAns.FirstOrDefault()
        ' Only the first slicer of each document is compared further; its cache definition carries
        ' the name, source and item states.
        Dim slicerCache As SlicerCacheDefinition = WorkDocument.GetSlicerCacheDefinition(slicer)
        Dim slicerCacheAns As SlicerCacheDefinition = AnswerDocument.GetSlicerCacheDefinition(slicerAns)

        ' 名前、元になっているフィールド名が一致するか（必要か）
        If Not IsSameVal_OpenXmlSimpleType(slicerCache.Name, slicerCacheAns.Name, Nothing) Then Return False
        If Not IsSameVal_OpenXmlSimpleType(slicerCache.SourceName, slicerCacheAns.SourceName, Nothing) Then Return False

        ' 選択されている項目が一致するか
        Dim tscitms As TabularSlicerCacheItems = slicerCache.SlicerCacheData.TabularSlicerCache.TabularSlicerCacheItems
        Dim tscitmsAns As TabularSlicerCacheItems = slicerCacheAns.SlicerCacheData.TabularSlicerCache.TabularSlicerCacheItems
        ' Keeps, in document order, the atoms of items whose IsSelected attribute is present and
        ' true; an item without the attribute is left out. For example, atoms 0, 1 and 2 with
        ' IsSelected true, absent and true give [0, 2].
        Dim selectedAtoms As List( Of Integer ) = tscitms.Elements(Of TabularSlicerCacheItem)().Where(Function(item) item.IsSelected IsNot Nothing _
                                                                         AndAlso item.IsSelected.Value).ToList() _
                                                                                                .ConvertAll(Of Integer)(Function(i) CInt(i.Atom.Value))
        Dim selectedAtomsAns As List( Of Integer ) = tscitmsAns.Elements(Of TabularSlicerCacheItem)().Where(Function(item) item.IsSelected IsNot Nothing _
                                                                         AndAlso item.IsSelected.Value).ToList() _
                                                                                                .ConvertAll(Of Integer)(Function(i) CInt(i.Atom.Value))
        ' Only the number of selections is compared here; the loop below pairs atoms by position
        ' and indexes selectedAtomsAns, so both lists must have the same length.
        If selectedAtoms.Count <> selectedAtomsAns.Count Then Return False

        ' Pivot cache 0 of each sheet supplies the shared items that the atoms point into.
        Dim pcd As Spreadsheet.PivotCacheDefinition = WorkDocument.GetPivotCacheDefinition(sheetIndex, 0)
        Dim pcdAns As Spreadsheet.PivotCacheDefinition = AnswerDocument.GetPivotCacheDefinition(sheetIndexAns, 0)

        Dim cacheField As Spreadsheet.CacheField = pcd.CacheFields.Elements(Of Spreadsheet.CacheField)().FirstOrDefault(Function(c) c.Name.Value.Equals(FieldName))
        Dim cacheFieldAns As Spreadsheet.CacheField = pcdAns.CacheFields.Elements(Of Spreadsheet.CacheField)().FirstOrDefault(Function(c) c.Name.Value.Equals(FieldName))
        ' An atom is a position among all the field's shared items, blanks and non-text items included.
        Dim sharedItems As IEnumerable(Of OpenXmlElement) = cacheField.SharedItems.ChildElements
        Dim sharedItemsAns As IEnumerable(Of OpenXmlElement) = cacheFieldAns.SharedItems.ChildElements

        ' The i-th selected atom of the work file is paired with the i-th of the answer, and each
        ' is resolved in its own document's shared items. Different atom numbers can therefore
        ' still match when they point to equal items, e.g. work [2, 5] against answer [3, 5].
        For index = 0 To selectedAtoms.Count - 1
            Dim indexFrom = selectedAtoms(index)
            Dim indexFromAns = selectedAtomsAns(index)
            Dim stringitem As StringItem = TryCast(sharedItems(indexFrom), StringItem)
            Dim stringitemAns As StringItem = TryCast(sharedItemsAns(indexFromAns), StringItem)
            ' A selected blank or other non-text item matches only the same kind of item.
            If stringitem Is Nothing OrElse stringitemAns Is Nothing Then
                ' When at least one side is not a string item, only the element kinds are
                ' compared, so a string item paired with a blank item fails.
                If sharedItems(indexFrom)?.LocalName <> sharedItemsAns(indexFromAns)?.LocalName Then Return False
                Continue For
            End If

            ' Two string items match only when both their Unused flag and their Val text agree.
            If Not IsSameVal_OpenXmlSimpleType(stringitem.Unused, stringitemAns.Unused, Nothing) Then Return False
            If Not IsSameVal_OpenXmlSimpleType(stringitem.Val, stringitemAns.Val, Nothing) Then Return False
        Next

        Return True
    End Function

End Class
