Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports X15 = DocumentFormat.OpenXml.Office2013.Excel
Imports VS = DocumentFormat.OpenXml.Vml.Spreadsheet

''' <summary>
''' The helpers that compare pivot tables and pivot caches. They compare what the pivot table shows
''' and what the task sets, never the ids, versions and refresh data that Excel renumbers freely:
''' fields are named by their cache field and items by the cache values they point to. Two missing
''' elements count as equal; one missing element does not.
''' </summary>
Partial Public MustInherit Class AbstractSpreadsheetVerifier
    ''' <summary>
    ''' The options that the pivot table's options dialog and Design tab set, with the value that an
    ''' absent attribute has. The name, data caption, cache id, versions and format flags are left out.
    ''' </summary>
    Private Shared ReadOnly PivotTableAttributes As New Dictionary(Of String, String) From {
        {"dataOnRows", "0"}, {"grandTotalCaption", ""}, {"errorCaption", ""}, {"showError", "0"},
        {"missingCaption", ""}, {"showMissing", "1"}, {"showItems", "1"}, {"editData", "0"},
        {"showDrill", "1"}, {"printDrill", "0"}, {"showMemberPropertyTips", "1"}, {"showDataTips", "1"},
        {"enableDrill", "1"}, {"preserveFormatting", "1"}, {"useAutoFormatting", "0"}, {"pageWrap", "0"},
        {"pageOverThenDown", "0"}, {"subtotalHiddenItems", "0"}, {"rowGrandTotals", "1"},
        {"colGrandTotals", "1"}, {"fieldPrintTitles", "0"}, {"itemPrintTitles", "0"}, {"mergeItem", "0"},
        {"showEmptyRow", "0"}, {"showEmptyCol", "0"}, {"showHeaders", "1"}, {"compact", "1"},
        {"outline", "0"}, {"outlineData", "0"}, {"compactData", "1"}, {"gridDropZones", "0"},
        {"multipleFieldFilters", "1"}, {"rowHeaderCaption", ""}, {"colHeaderCaption", ""},
        {"fieldListSortAscending", "0"}, {"customListSort", "1"}}
    Private Shared ReadOnly PivotTableStyleAttributes As New Dictionary(Of String, String) From {
        {"name", ""}, {"showRowHeaders", "0"}, {"showColHeaders", "0"}, {"showRowStripes", "0"},
        {"showColStripes", "0"}, {"showLastColumn", "0"}}
    Private Shared ReadOnly LocationAttributes As New Dictionary(Of String, String) From {
        {"ref", ""}, {"firstHeaderRow", ""}, {"firstDataRow", ""}, {"firstDataCol", ""},
        {"rowPageCount", "0"}, {"colPageCount", "0"}}
    ''' <summary>The area of a pivot field: rows, columns, filters, and whether it is a value.</summary>
    Private Shared ReadOnly PivotFieldAreaAttributes As New Dictionary(Of String, String) From {
        {"axis", ""}, {"dataField", "0"}}
    ''' <summary>A pivot field's sort, subtotals and layout (its caption is compared apart).</summary>
    Private Shared ReadOnly PivotFieldAttributes As New Dictionary(Of String, String) From {
        {"sortType", "manual"}, {"defaultSubtotal", "1"}, {"sumSubtotal", "0"}, {"countASubtotal", "0"},
        {"avgSubtotal", "0"}, {"maxSubtotal", "0"}, {"minSubtotal", "0"}, {"productSubtotal", "0"},
        {"countSubtotal", "0"}, {"stdDevSubtotal", "0"}, {"stdDevPSubtotal", "0"}, {"varSubtotal", "0"},
        {"varPSubtotal", "0"}, {"compact", "1"}, {"outline", "1"}, {"subtotalTop", "1"},
        {"insertBlankRow", "0"}, {"insertPageBreak", "0"}}
    ''' <summary>The options of the cache that the pivot table's options dialog sets.</summary>
    Private Shared ReadOnly PivotCacheAttributes As New Dictionary(Of String, String) From {
        {"saveData", "1"}, {"refreshOnLoad", "0"}, {"enableRefresh", "1"}, {"missingItemsLimit", ""}}
    Private Shared ReadOnly CacheSourceAttributes As New Dictionary(Of String, String) From {{"type", "worksheet"}}
    Private Shared ReadOnly CacheFieldAttributes As New Dictionary(Of String, String) From {
        {"name", ""}, {"caption", ""}, {"formula", ""}, {"databaseField", "1"}}
    Private Shared ReadOnly RangeGroupAttributes As New Dictionary(Of String, String) From {
        {"autoStart", "1"}, {"autoEnd", "1"}, {"groupBy", "range"}, {"startNum", ""}, {"endNum", ""},
        {"startDate", ""}, {"endDate", ""}, {"groupInterval", "1"}}
    ''' <summary>The ways of showing values that read a base field.</summary>
    Private Shared ReadOnly ShowAsWithBaseField As String() = {"difference", "percent", "percentDiff", "runTotal",
        "percentOfParent", "percentOfRunningTotal", "rankAscending", "rankDescending"}
    ''' <summary>The ways of showing values that also read a base item.</summary>
    Private Shared ReadOnly ShowAsWithBaseItem As String() = {"difference", "percent", "percentDiff"}

    ''' <summary>
    ''' Compares two pivot tables as a whole: options and style, location, the fields with their
    ''' area, items, sort and subtotals, the row, column and filter fields, the data fields, the
    ''' filters, and the row and column labels shown. The name is not compared.
    ''' </summary>
    Protected Function IsSamePivotTableDefinition(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        Return IsSamePivotTableDefinitionOnlySelfAttribute(work, answer) AndAlso
            IsSameAttributes(work.PivotTableStyle, answer.PivotTableStyle, PivotTableStyleAttributes) AndAlso
            IsSamePivotTableDefinition_Location(work, answer) AndAlso
            IsSamePivotTableDefinition_PivotFields(work, answer, True) AndAlso
            IsSamePivotFieldSettings(work, answer) AndAlso
            GetPivotFilterTexts(work).SequenceEqual(GetPivotFilterTexts(answer)) AndAlso
            IsSamePivotTableDefinition_RowItems(work, answer) AndAlso
            GetShownItemTexts(work, True).SequenceEqual(GetShownItemTexts(answer, True))
    End Function
    ''' <summary>
    ''' Compares the kinds of the fields: the same source fields, each in the same area (rows,
    ''' columns, filters, values), the row, column and filter fields in the same order, with the
    ''' same item chosen in each filter. When withDataFields is True the data fields (source field,
    ''' aggregation, display) are compared too.
    ''' </summary>
    Protected Function IsSamePivotTableDefinition_PivotFields(work As S.PivotTableDefinition, answer As S.PivotTableDefinition, withDataFields As Boolean) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        Dim workFields As List(Of S.PivotField) = GetPivotFields(work)
        Dim answerFields As List(Of S.PivotField) = GetPivotFields(answer)
        If workFields.Count <> answerFields.Count Then Return False
        For index As Integer = 0 To workFields.Count - 1
            If GetFieldName(work, index) <> GetFieldName(answer, index) Then Return False
            If Not IsSameAttributes(workFields(index), answerFields(index), PivotFieldAreaAttributes) Then Return False
        Next
        If Not GetAxisFieldNames(work, work.RowFields).SequenceEqual(GetAxisFieldNames(answer, answer.RowFields)) Then Return False
        If Not GetAxisFieldNames(work, work.ColumnFields).SequenceEqual(GetAxisFieldNames(answer, answer.ColumnFields)) Then Return False
        If Not GetPageFieldTexts(work).SequenceEqual(GetPageFieldTexts(answer)) Then Return False
        Return Not withDataFields OrElse IsSamePivotTableDefinition_DataFields(work, answer)
    End Function
    ''' <summary>
    ''' Compares the row labels in the order shown, each by the values of its items.
    ''' </summary>
    Protected Function IsSamePivotTableDefinition_RowItems(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        Return GetShownItemTexts(work, False).SequenceEqual(GetShownItemTexts(answer, False))
    End Function
    ''' <summary>
    ''' Compares the range the pivot table fills, its header and data offsets and its filter rows
    ''' and columns.
    ''' </summary>
    Protected Function IsSamePivotTableDefinition_Location(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        Return IsSameAttributes(work.Location, answer.Location, LocationAttributes)
    End Function
    ''' <summary>
    ''' Compares the data fields in order: the source field, caption, aggregation, how the values
    ''' are shown (with the base field and item where that way reads one) and the number format.
    ''' </summary>
    Protected Function IsSamePivotTableDefinition_DataFields(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        Return GetDataFieldTexts(work).SequenceEqual(GetDataFieldTexts(answer))
    End Function
    ''' <summary>
    ''' Compares only the pivot table's own attributes that its options set (see
    ''' PivotTableAttributes), an absent attribute counting as its default. Child elements are not read.
    ''' </summary>
    Protected Function IsSamePivotTableDefinitionOnlySelfAttribute(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        Return IsSameAttributes(work, answer, PivotTableAttributes)
    End Function
    ''' <summary>Compares a pivot table part: its pivot table and its cache, each as a whole.</summary>
    Protected Function IsSamePivotTablePart(work As PivotTablePart, answer As PivotTablePart) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        Return IsSamePivotTableDefinition(work.PivotTableDefinition, answer.PivotTableDefinition) AndAlso
            IsSamePivotCacheDefinition(work.PivotTableCacheDefinitionPart?.PivotCacheDefinition, answer.PivotTableCacheDefinitionPart?.PivotCacheDefinition)
    End Function
    ''' <summary>Compares a pivot cache as a whole: its options, its source and its fields.</summary>
    Protected Function IsSamePivotCacheDefinition(work As S.PivotCacheDefinition, answer As S.PivotCacheDefinition) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        Return IsSamePivotCacheDefinitionOnlySelfAttribute(work, answer) AndAlso
            IsSamePivotCacheDefinition_CacheSource(work, answer) AndAlso
            IsSamePivotCacheDefinition_CacheFields(work, answer)
    End Function
    ''' <summary>
    ''' Compares the data source: its type and the sheet and range it reads. A source named by a
    ''' table counts as that table's sheet and range, so a range and the table over it match.
    ''' </summary>
    Protected Function IsSamePivotCacheDefinition_CacheSource(work As S.PivotCacheDefinition, answer As S.PivotCacheDefinition) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        Return IsSameAttributes(work.CacheSource, answer.CacheSource, CacheSourceAttributes) AndAlso
            GetSourceText(work) = GetSourceText(answer)
    End Function
    ''' <summary>Compares the cache fields in order, each with IsSameCacheField.</summary>
    Protected Function IsSamePivotCacheDefinition_CacheFields(work As S.PivotCacheDefinition, answer As S.PivotCacheDefinition) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        Dim workFields As List(Of S.CacheField) = GetCacheFields(work)
        Dim answerFields As List(Of S.CacheField) = GetCacheFields(answer)
        If workFields.Count <> answerFields.Count Then Return False
        Return Enumerable.Range(0, workFields.Count).All(Function(index) IsSameCacheField(workFields(index), answerFields(index)))
    End Function
    ''' <summary>
    ''' Compares only the cache's own options (see PivotCacheAttributes), an absent attribute
    ''' counting as its default. Child elements are not read.
    ''' </summary>
    Protected Function IsSamePivotCacheDefinitionOnlySelfAttribute(work As S.PivotCacheDefinition, answer As S.PivotCacheDefinition) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        Return IsSameAttributes(work, answer, PivotCacheAttributes)
    End Function
    ''' <summary>
    ''' Compares a cache field: name, caption, formula of a calculated field, whether it comes from
    ''' the source, its grouping (parent and base fields by name, range settings, groups and their
    ''' items) and, when both sides list them, its values in use, in any order.
    ''' </summary>
    Protected Function IsSameCacheField(work As S.CacheField, answer As S.CacheField) As Boolean
        If work Is Nothing AndAlso answer Is Nothing Then Return True
        If IsExistEither(work, answer) Then Return False
        If Not IsSameAttributes(work, answer, CacheFieldAttributes) Then Return False
        Dim workItems As List(Of String) = GetSharedItemTexts(work.SharedItems)
        Dim answerItems As List(Of String) = GetSharedItemTexts(answer.SharedItems)
        If workItems.Count > 0 AndAlso answerItems.Count > 0 AndAlso
            Not workItems.OrderBy(Function(text) text, StringComparer.Ordinal).SequenceEqual(answerItems.OrderBy(Function(text) text, StringComparer.Ordinal)) Then Return False
        Return GetFieldGroupTexts(work).SequenceEqual(GetFieldGroupTexts(answer))
    End Function

    ''' <summary>
    ''' The value of an attribute without namespace, absent giving defaultValue and booleans
    ''' written as 1 or 0.
    ''' </summary>
    Private Shared Function GetAttributeText(element As OpenXmlElement, localName As String, defaultValue As String) As String
        If element Is Nothing Then Return defaultValue
        Dim value As String = element.GetAttributes().FirstOrDefault(Function(attribute) attribute.LocalName = localName AndAlso String.IsNullOrEmpty(attribute.NamespaceUri)).Value
        If value Is Nothing Then Return defaultValue
        Return NormalizeValue(value)
    End Function
    ''' <summary>True when every listed attribute has the same value on both, Nothing counting as all defaults.</summary>
    Private Shared Function IsSameAttributes(work As OpenXmlElement, answer As OpenXmlElement, defaults As Dictionary(Of String, String)) As Boolean
        Return defaults.All(Function(pair) GetAttributeText(work, pair.Key, pair.Value) = GetAttributeText(answer, pair.Key, pair.Value))
    End Function
    Private Shared Function GetIntegerAttribute(element As OpenXmlElement, localName As String, defaultValue As Integer) As Integer
        Return CInt(Long.Parse(GetAttributeText(element, localName, CStr(defaultValue))))
    End Function

    Private Shared Function GetPivotFields(definition As S.PivotTableDefinition) As List(Of S.PivotField)
        If definition.PivotFields Is Nothing Then Return New List(Of S.PivotField)()
        Return definition.PivotFields.Elements(Of S.PivotField)().ToList()
    End Function
    Private Shared Function GetCacheFields(cache As S.PivotCacheDefinition) As List(Of S.CacheField)
        If cache?.CacheFields Is Nothing Then Return New List(Of S.CacheField)()
        Return cache.CacheFields.Elements(Of S.CacheField)().ToList()
    End Function
    Private Shared Function GetCache(definition As S.PivotTableDefinition) As S.PivotCacheDefinition
        Return definition.PivotTablePart?.PivotTableCacheDefinitionPart?.PivotCacheDefinition
    End Function
    ''' <summary>The name of the cache field behind a field index; -2 is the values field.</summary>
    Private Shared Function GetFieldName(definition As S.PivotTableDefinition, fieldIndex As Integer) As String
        If fieldIndex = -2 Then Return "(values)"
        Dim field As S.CacheField = GetCacheFields(GetCache(definition)).ElementAtOrDefault(fieldIndex)
        If field Is Nothing Then Return "#" & fieldIndex
        Return field.Name?.Value
    End Function
    Private Shared Function GetAxisFieldNames(definition As S.PivotTableDefinition, fields As OpenXmlElement) As IEnumerable(Of String)
        Return GetAxisFieldIndexes(fields).Select(Function(index) GetFieldName(definition, index))
    End Function
    Private Shared Function GetAxisFieldIndexes(fields As OpenXmlElement) As List(Of Integer)
        If fields Is Nothing Then Return New List(Of Integer)()
        Return fields.Elements(Of S.Field)().Select(Function(field) GetIntegerAttribute(field, "x", 0)).ToList()
    End Function
    ''' <summary>Each filter field with the one item chosen in it, if any.</summary>
    Private Shared Function GetPageFieldTexts(definition As S.PivotTableDefinition) As IEnumerable(Of String)
        If definition.PageFields Is Nothing Then Return Enumerable.Empty(Of String)()
        Return definition.PageFields.Elements(Of S.PageField)().Select(
            Function(pageField)
                Dim fieldIndex As Integer = GetIntegerAttribute(pageField, "fld", 0)
                Dim item As String = If(pageField.Item Is Nothing, "(all)", GetPivotItemValue(definition, fieldIndex, CInt(pageField.Item.Value)))
                Return GetFieldName(definition, fieldIndex) & "=" & item
            End Function)
    End Function
    Private Shared Function GetDataFieldTexts(definition As S.PivotTableDefinition) As IEnumerable(Of String)
        If definition.DataFields Is Nothing Then Return Enumerable.Empty(Of String)()
        Return definition.DataFields.Elements(Of S.DataField)().Select(
            Function(dataField)
                Dim showAs As String = GetAttributeText(dataField, "showDataAs", "normal")
                Dim newShowAs As String = GetAttributeText(dataField.Descendants().FirstOrDefault(Function(element) element.LocalName = "dataField"), "pivotShowAs", "")
                Dim baseText As String = String.Empty
                If ShowAsWithBaseField.Contains(showAs) OrElse ShowAsWithBaseField.Contains(newShowAs) Then
                    Dim baseField As Integer = GetIntegerAttribute(dataField, "baseField", -1)
                    baseText = GetFieldName(definition, baseField)
                    If ShowAsWithBaseItem.Contains(showAs) Then baseText &= "/" & GetPivotItemValue(definition, baseField, GetIntegerAttribute(dataField, "baseItem", 0))
                End If
                Return String.Join("|", GetFieldName(definition, GetIntegerAttribute(dataField, "fld", 0)), GetAttributeText(dataField, "name", ""),
                                   GetAttributeText(dataField, "subtotal", "sum"), showAs, newShowAs, baseText, GetNumberFormatText(definition, dataField))
            End Function)
    End Function
    ''' <summary>A data field's number format: its code when the workbook lists it, else its built-in id.</summary>
    Private Shared Function GetNumberFormatText(definition As S.PivotTableDefinition, dataField As S.DataField) As String
        Dim id As String = GetAttributeText(dataField, "numFmtId", "0")
        Dim package As DocumentFormat.OpenXml.Packaging.SpreadsheetDocument = TryCast(definition.PivotTablePart?.OpenXmlPackage, DocumentFormat.OpenXml.Packaging.SpreadsheetDocument)
        Dim formats As S.NumberingFormats = package?.WorkbookPart?.WorkbookStylesPart?.Stylesheet?.NumberingFormats
        Dim format As S.NumberingFormat = formats?.Elements(Of S.NumberingFormat)().FirstOrDefault(Function(numberingFormat) CStr(numberingFormat.NumberFormatId?.Value) = id)
        If format IsNot Nothing Then Return format.FormatCode?.Value
        Return "#" & id
    End Function
    ''' <summary>
    ''' Each pivot field's caption, sort, subtotals and layout, and its items (value, hidden,
    ''' collapsed) where the field is on an area or hides some; the fields are already paired.
    ''' </summary>
    Private Function IsSamePivotFieldSettings(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        Dim workFields As List(Of S.PivotField) = GetPivotFields(work)
        Dim answerFields As List(Of S.PivotField) = GetPivotFields(answer)
        For index As Integer = 0 To workFields.Count - 1
            Dim workField As S.PivotField = workFields(index)
            Dim answerField As S.PivotField = answerFields(index)
            If Not IsSameAttributes(workField, answerField, PivotFieldAttributes) Then Return False
            If GetFieldCaption(work, index) <> GetFieldCaption(answer, index) Then Return False
            If GetSortScopeText(workField) <> GetSortScopeText(answerField) Then Return False
            Dim workItems As List(Of String) = GetFieldItemTexts(work, index)
            Dim answerItems As List(Of String) = GetFieldItemTexts(answer, index)
            If (IsShownField(workField) OrElse IsShownField(answerField)) AndAlso Not workItems.SequenceEqual(answerItems) Then Return False
        Next
        Return True
    End Function
    ''' <summary>The field's own caption; one equal to the source field's name counts as none.</summary>
    Private Shared Function GetFieldCaption(definition As S.PivotTableDefinition, fieldIndex As Integer) As String
        Dim caption As String = GetAttributeText(GetPivotFields(definition)(fieldIndex), "name", "")
        Return If(caption = GetFieldName(definition, fieldIndex), "", caption)
    End Function
    ''' <summary>The data fields that a sort by value reads, or empty.</summary>
    Private Shared Function GetSortScopeText(field As S.PivotField) As String
        If field.AutoSortScope Is Nothing Then Return String.Empty
        Return String.Join(",", field.AutoSortScope.Descendants().Where(Function(element) element.LocalName = "x").Select(Function(element) GetAttributeText(element, "v", "0")))
    End Function
    ''' <summary>True when the field sits on an area or hides some of its items.</summary>
    Private Shared Function IsShownField(field As S.PivotField) As Boolean
        Return field.Axis IsNot Nothing OrElse (field.Items IsNot Nothing AndAlso field.Items.Elements(Of S.Item)().Any(Function(item) GetAttributeText(item, "h", "0") = "1"))
    End Function
    Private Shared Function GetFieldItemTexts(definition As S.PivotTableDefinition, fieldIndex As Integer) As List(Of String)
        Dim items As S.Items = GetPivotFields(definition)(fieldIndex).Items
        If items Is Nothing Then Return New List(Of String)()
        Return items.Elements(Of S.Item)().Select(Function(item) GetItemValue(definition, fieldIndex, item) & "|" & GetAttributeText(item, "h", "0") & "|" & GetAttributeText(item, "sd", "1")).ToList()
    End Function
    ''' <summary>The value of the itemIndex-th item of a pivot field.</summary>
    Private Shared Function GetPivotItemValue(definition As S.PivotTableDefinition, fieldIndex As Integer, itemIndex As Integer) As String
        Dim item As S.Item = GetPivotFields(definition).ElementAtOrDefault(fieldIndex)?.Items?.Elements(Of S.Item)().ElementAtOrDefault(itemIndex)
        If item Is Nothing Then Return "#" & itemIndex
        Return GetItemValue(definition, fieldIndex, item)
    End Function
    ''' <summary>
    ''' A pivot item as the cache value it points to (a group item for a grouped field), or its
    ''' kind for a subtotal item; with its own caption if it has one.
    ''' </summary>
    Private Shared Function GetItemValue(definition As S.PivotTableDefinition, fieldIndex As Integer, item As S.Item) As String
        Dim kind As String = GetAttributeText(item, "t", "data")
        Dim value As String = kind
        If kind = "data" Then
            Dim field As S.CacheField = GetCacheFields(GetCache(definition)).ElementAtOrDefault(fieldIndex)
            Dim values As OpenXmlElement = If(CType(field?.FieldGroup?.GetFirstChild(Of S.GroupItems)(), OpenXmlElement), field?.SharedItems)
            value = GetSharedItemText(values?.ChildElements.ElementAtOrDefault(GetIntegerAttribute(item, "x", 0)))
        End If
        Return value & "|" & GetAttributeText(item, "n", "")
    End Function
    ''' <summary>A cache value as its kind and value, numbers written the same way whatever their form.</summary>
    Private Shared Function GetSharedItemText(item As OpenXmlElement) As String
        If item Is Nothing Then Return "?"
        Dim value As String = GetAttributeText(item, "v", "")
        Dim number As Double
        If item.LocalName = "n" AndAlso Double.TryParse(value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then
            value = number.ToString("R", Globalization.CultureInfo.InvariantCulture)
        End If
        Return item.LocalName & ":" & value
    End Function
    ''' <summary>The values of a cache field that are in use, leaving out those kept but unused.</summary>
    Private Shared Function GetSharedItemTexts(items As S.SharedItems) As List(Of String)
        If items Is Nothing Then Return New List(Of String)()
        Return items.ChildElements.Where(Function(item) GetAttributeText(item, "u", "0") <> "1").Select(AddressOf GetSharedItemText).ToList()
    End Function
    ''' <summary>
    ''' A cache field's grouping: parent and base fields by name, range settings, the group of each
    ''' item and the group items; empty when the field is not grouped.
    ''' </summary>
    Private Shared Function GetFieldGroupTexts(field As S.CacheField) As List(Of String)
        Dim texts As New List(Of String)()
        Dim group As S.FieldGroup = field.FieldGroup
        If group Is Nothing Then Return texts
        Dim siblings As List(Of S.CacheField) = field.Parent.Elements(Of S.CacheField)().ToList()
        texts.Add("par:" & If(group.ParentId Is Nothing, "", siblings.ElementAtOrDefault(CInt(group.ParentId.Value))?.Name?.Value))
        texts.Add("base:" & If(group.Base Is Nothing, "", siblings.ElementAtOrDefault(CInt(group.Base.Value))?.Name?.Value))
        Dim range As S.RangeProperties = group.GetFirstChild(Of S.RangeProperties)()
        If range IsNot Nothing Then texts.AddRange(RangeGroupAttributes.Select(Function(pair) pair.Key & ":" & GetAttributeText(range, pair.Key, pair.Value)))
        Dim discrete As S.DiscreteProperties = group.GetFirstChild(Of S.DiscreteProperties)()
        If discrete IsNot Nothing Then texts.Add("discrete:" & String.Join(",", discrete.ChildElements.Select(Function(element) GetAttributeText(element, "v", "0"))))
        Dim groupItems As S.GroupItems = group.GetFirstChild(Of S.GroupItems)()
        If groupItems IsNot Nothing Then texts.AddRange(groupItems.ChildElements.Select(AddressOf GetSharedItemText))
        Return texts
    End Function
    ''' <summary>
    ''' The row (or column) labels as shown: each line's kind, data field and the values of its
    ''' items from the outermost field in, repeated items filled in from the line above.
    ''' </summary>
    Private Shared Function GetShownItemTexts(definition As S.PivotTableDefinition, columns As Boolean) As List(Of String)
        Dim texts As New List(Of String)()
        Dim fields As List(Of Integer) = GetAxisFieldIndexes(If(columns, CType(definition.ColumnFields, OpenXmlElement), definition.RowFields))
        Dim lines As OpenXmlElement = If(columns, CType(definition.ColumnItems, OpenXmlElement), definition.RowItems)
        If lines Is Nothing Then Return texts
        Dim path As New List(Of String)()
        For Each line As S.RowItem In lines.Elements(Of S.RowItem)()
            Dim kind As String = GetAttributeText(line, "t", "data")
            path = path.Take(GetIntegerAttribute(line, "r", 0)).ToList()
            For Each x As OpenXmlElement In line.Elements(Of S.MemberPropertyIndex)()
                Dim itemIndex As Integer = GetIntegerAttribute(x, "v", 0)
                If kind = "grand" OrElse path.Count >= fields.Count Then
                    path.Add(CStr(itemIndex))
                ElseIf fields(path.Count) = -2 Then
                    path.Add("(value " & itemIndex & ")")
                Else
                    path.Add(GetPivotItemValue(definition, fields(path.Count), itemIndex))
                End If
            Next
            texts.Add(kind & "|" & GetAttributeText(line, "i", "0") & "|" & String.Join("/", path))
        Next
        Return texts
    End Function
    ''' <summary>The label, value and date filters: field, kind, data field and criteria.</summary>
    Private Shared Function GetPivotFilterTexts(definition As S.PivotTableDefinition) As IEnumerable(Of String)
        If definition.PivotFilters Is Nothing Then Return Enumerable.Empty(Of String)()
        Return definition.PivotFilters.Elements(Of S.PivotFilter)().Select(
            Function(filter) String.Join("|", GetFieldName(definition, GetIntegerAttribute(filter, "fld", 0)), GetAttributeText(filter, "type", ""),
                                         GetAttributeText(filter, "iMeasureFld", ""), GetAttributeText(filter, "stringValue1", ""), GetAttributeText(filter, "stringValue2", ""),
                                         String.Join(";", If(filter.AutoFilter?.Descendants(), Enumerable.Empty(Of OpenXmlElement)()).Select(AddressOf GetElementText))))
    End Function
    ''' <summary>An element's name and attributes, in name order.</summary>
    Private Shared Function GetElementText(element As OpenXmlElement) As String
        Return element.LocalName & "(" & String.Join(",", element.GetAttributes().OrderBy(Function(attribute) attribute.LocalName, StringComparer.Ordinal).Select(Function(attribute) attribute.LocalName & "=" & attribute.Value)) & ")"
    End Function
    ''' <summary>
    ''' The cache's source as sheet!range without $ signs; a named source as its table's sheet and
    ''' range when a table has that name, else as the name.
    ''' </summary>
    Private Shared Function GetSourceText(cache As S.PivotCacheDefinition) As String
        Dim source As S.WorksheetSource = cache.CacheSource?.WorksheetSource
        If source Is Nothing Then Return String.Empty
        If source.Name Is Nothing Then Return GetRangeText(source.Sheet?.Value, source.Reference?.Value)
        Dim workbookPart As WorkbookPart = TryCast(cache.PivotTableCacheDefinitionPart?.OpenXmlPackage, DocumentFormat.OpenXml.Packaging.SpreadsheetDocument)?.WorkbookPart
        If workbookPart IsNot Nothing Then
            For Each sheetPart As WorksheetPart In workbookPart.WorksheetParts
                Dim table As S.Table = sheetPart.TableDefinitionParts.Select(Function(part) part.Table).FirstOrDefault(Function(candidate) candidate.Name?.Value = source.Name.Value OrElse candidate.DisplayName?.Value = source.Name.Value)
                If table Is Nothing Then Continue For
                Dim relationshipId As String = workbookPart.GetIdOfPart(sheetPart)
                Dim sheet As S.Sheet = workbookPart.Workbook.Sheets.Elements(Of S.Sheet)().FirstOrDefault(Function(candidate) candidate.Id?.Value = relationshipId)
                Return GetRangeText(sheet?.Name?.Value, table.Reference?.Value)
            Next
        End If
        Return "name:" & source.Name.Value
    End Function
    Private Shared Function GetRangeText(sheetName As String, reference As String) As String
        Return (If(sheetName, "").Trim("'"c) & "!" & If(reference, "").Replace("$", "")).ToUpperInvariant()
    End Function
End Class
