Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports D = DocumentFormat.OpenXml.Drawing
Imports X14 = DocumentFormat.OpenXml.Office2010.Excel
Imports X15 = DocumentFormat.OpenXml.Office2013.Excel
Imports VS = DocumentFormat.OpenXml.Vml.Spreadsheet

''' <summary>
''' The helpers that compare sheet and workbook parts: conditional formatting, validation, protection, filters, scenarios, watches, themes, tables, timelines and form controls.
''' </summary>
Partial Public MustInherit Class AbstractSpreadsheetVerifier
    ''' <summary>The attributes that hold a password or its hash; they are never compared.</summary>
    Private Shared ReadOnly PasswordAttributes As String() = {"password", "algorithmName", "hashValue", "saltValue", "spinCount"}
    ''' <summary>The flags of a sheetProtection element with the value each has when absent.</summary>
    Private Shared ReadOnly SheetProtectionDefaults As New Dictionary(Of String, String) From {
        {"sheet", "0"}, {"objects", "0"}, {"scenarios", "0"},
        {"formatCells", "1"}, {"formatColumns", "1"}, {"formatRows", "1"},
        {"insertColumns", "1"}, {"insertRows", "1"}, {"insertHyperlinks", "1"},
        {"deleteColumns", "1"}, {"deleteRows", "1"}, {"selectLockedCells", "0"},
        {"sort", "1"}, {"autoFilter", "1"}, {"pivotTables", "1"}, {"selectUnlockedCells", "0"}}
    ''' <summary>The settings of a dataValidation element (also in the Office 2010 extension) with the value each has when absent.</summary>
    Private Shared ReadOnly DataValidationDefaults As New Dictionary(Of String, String) From {
        {"type", "none"}, {"operator", "between"}, {"errorStyle", "stop"}, {"imeMode", "noControl"},
        {"allowBlank", "0"}, {"showDropDown", "0"}, {"showInputMessage", "0"}, {"showErrorMessage", "0"},
        {"errorTitle", ""}, {"error", ""}, {"promptTitle", ""}, {"prompt", ""}}

    ''' <summary>
    ''' The conditional formatting rules on exactly this range must match the answer's on the same
    ''' range, rule by rule in priority order (their counts too): the same kind of rule with the same
    ''' settings (type, operator, colour scale, data bar or icon set, and its Office 2010 extension),
    ''' formulas equal to the answer's or, for a one-formula rule, to one of expectedFormulaList
    ''' (Nothing: the answer's only), spaces ignored, and where the answer's rule has a format, the
    ''' same font and fill. False when the work sheet has no rule on the range.
    ''' </summary>
    Protected Function IsSameConditionalFormatting(workSheetIndex As Integer, address As String, answerSheetIndex As Integer, expectedFormulaList As List(Of String)) As Boolean
        Dim workRules As List(Of S.ConditionalFormattingRule) = GetConditionalFormattingRules(WorkDocument, workSheetIndex, address)
        Dim answerRules As List(Of S.ConditionalFormattingRule) = GetConditionalFormattingRules(AnswerDocument, answerSheetIndex, address)
        If workRules.Count = 0 OrElse workRules.Count <> answerRules.Count Then Return False
        For i As Integer = 0 To workRules.Count - 1
            If Not IsSameConditionalFormattingRule(workRules(i), answerRules(i), expectedFormulaList) Then Return False
        Next
        Return True
    End Function
    ''' <summary>As the four-argument form, with the sheet at the same index in both workbooks.</summary>
    Protected Function IsSameConditionalFormatting(sheetIndex As Integer, address As String, expectedFormulaList As List(Of String)) As Boolean
        Return IsSameConditionalFormatting(sheetIndex, address, sheetIndex, expectedFormulaList)
    End Function
    ''' <summary>
    ''' Every conditional formatting rule of the sheet, taken in priority order, must match the
    ''' answer's at the same place in that order: the same range, the same rule (apart from its
    ''' priority number) and the same format. So the rules must be in the answer's order.
    ''' </summary>
    Protected Function IsSameConditionalFormattingPriority(workSheetIndex As Integer, answerSheetIndex As Integer) As Boolean
        Dim workRules As List(Of S.ConditionalFormattingRule) = GetConditionalFormattingRules(WorkDocument, workSheetIndex, Nothing)
        Dim answerRules As List(Of S.ConditionalFormattingRule) = GetConditionalFormattingRules(AnswerDocument, answerSheetIndex, Nothing)
        If workRules.Count <> answerRules.Count Then Return False
        For i As Integer = 0 To workRules.Count - 1
            Dim work As S.ConditionalFormattingRule = workRules(i)
            Dim answer As S.ConditionalFormattingRule = answerRules(i)
            If Not SpreadsheetDocument.IsSameRange(CType(work.Parent, S.ConditionalFormatting).SequenceOfReferences?.InnerText, CType(answer.Parent, S.ConditionalFormatting).SequenceOfReferences?.InnerText) Then Return False
            If Not IsSameElement(work, answer, "priority", "dxfId") Then Return False
            If Not IsSameElement(GetRuleFormat(WorkDocument, work), GetRuleFormat(AnswerDocument, answer)) Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' The data validation on exactly this range of the named sheet must exist in both books with the
    ''' same settings: type, operator, flags, messages (an absent setting read as its default) and
    ''' formulas.
    ''' </summary>
    Protected Function IsSameDataValidation(sheetName As String, address As String) As Boolean
        Return IsSameValidationSettings(GetDataValidation(WorkDocument, sheetName, address), GetDataValidation(AnswerDocument, sheetName, address))
    End Function
    ''' <summary>
    ''' As IsSameDataValidation, for the validations kept in the sheet's Office 2010 extension (lists
    ''' that refer to another sheet).
    ''' </summary>
    Protected Function IsSameX14DataValidation(sheetName As String, address As String) As Boolean
        Return IsSameValidationSettings(GetX14DataValidation(WorkDocument, sheetName, address), GetX14DataValidation(AnswerDocument, sheetName, address))
    End Function
    ''' <summary>
    ''' The protected ranges (allow users to edit ranges) of the named sheet must be the answer's:
    ''' the same number, and for each of the answer's one with the same name, range and permissions.
    ''' Passwords are left to the status flags.
    ''' </summary>
    Protected Function IsSameProtectedRanges(sheetName As String) As Boolean
        Dim workRanges As List(Of S.ProtectedRange) = GetProtectedRanges(WorkDocument, sheetName)
        Dim answerRanges As List(Of S.ProtectedRange) = GetProtectedRanges(AnswerDocument, sheetName)
        If workRanges.Count <> answerRanges.Count Then Return False
        Return answerRanges.All(Function(answer) workRanges.Any(Function(work) IsSameElement(work, answer, PasswordAttributes)))
    End Function
    ''' <summary>
    ''' Both sheets must be protected (False when either element is missing) with the same
    ''' permissions: each flag, such as sheet, objects, scenarios or formatCells, read with its default
    ''' when absent. Passwords are not compared.
    ''' </summary>
    Protected Function IsSameSheetProtection(work As S.SheetProtection, answer As S.SheetProtection) As Boolean
        If work Is Nothing OrElse answer Is Nothing Then Return False
        Return IsSameAttributes(work, answer, SheetProtectionDefaults)
    End Function
    ''' <summary>
    ''' The sheet's autoFilter must be the answer's: the same range, filtered columns and criteria.
    ''' False when the work sheet is missing; True when neither sheet has a filter.
    ''' </summary>
    Protected Function IsSameAutoFilter(workSheetIndex As Integer, answerSheetIndex As Integer) As Boolean
        Dim workSheet As S.Worksheet = WorkDocument.GetWorkSheet(workSheetIndex)
        If workSheet Is Nothing Then Return False
        Return IsSameElement(workSheet.GetFirstChild(Of S.AutoFilter)(), AnswerDocument.GetWorkSheet(answerSheetIndex)?.GetFirstChild(Of S.AutoFilter)())
    End Function
    ''' <summary>
    ''' The sheet's scenarios must be the answer's: the same number, and for each of the answer's one
    ''' with the same name, settings and changing cells with their values. The author and comment are
    ''' not compared, nor which scenario was shown last. True when neither sheet has scenarios.
    ''' </summary>
    Protected Function IsSameScenarios(workSheetIndex As Integer, answerSheetIndex As Integer) As Boolean
        Dim workScenarios As S.Scenarios = WorkDocument.GetWorkSheet(workSheetIndex)?.GetFirstChild(Of S.Scenarios)()
        Dim answerScenarios As S.Scenarios = AnswerDocument.GetWorkSheet(answerSheetIndex)?.GetFirstChild(Of S.Scenarios)()
        If workScenarios Is Nothing OrElse answerScenarios Is Nothing Then Return workScenarios Is answerScenarios
        Dim workList As List(Of S.Scenario) = workScenarios.Elements(Of S.Scenario)().ToList()
        Dim answerList As List(Of S.Scenario) = answerScenarios.Elements(Of S.Scenario)().ToList()
        If workList.Count <> answerList.Count Then Return False
        Return answerList.All(Function(answer) workList.Any(Function(work) IsSameElement(work, answer, "user", "comment")))
    End Function
    ''' <summary>
    ''' The cell watches of the named sheet must be the answer's: both absent, or the same set of
    ''' watched cells in any order.
    ''' </summary>
    Protected Function IsSameCellWathes(sheetName As String) As Boolean
        Dim workWatches As S.CellWatches = GetCellWatches(WorkDocument, sheetName)
        Dim answerWatches As S.CellWatches = GetCellWatches(AnswerDocument, sheetName)
        If workWatches Is Nothing OrElse answerWatches Is Nothing Then Return workWatches Is answerWatches
        Dim workCells As IEnumerable(Of String) = workWatches.Elements(Of S.CellWatch)().Select(Function(watch) watch.CellReference?.Value).OrderBy(Function(cell) cell, StringComparer.Ordinal)
        Dim answerCells As IEnumerable(Of String) = answerWatches.Elements(Of S.CellWatch)().Select(Function(watch) watch.CellReference?.Value).OrderBy(Function(cell) cell, StringComparer.Ordinal)
        Return workCells.SequenceEqual(answerCells)
    End Function
    ''' <summary>
    ''' The colour scheme of the workbook's theme must be the answer's: its name and its twelve colours
    ''' (a system colour counts as the colour it was last shown as). With withThemeName True the
    ''' theme's own name must match too. True when neither workbook has a theme.
    ''' </summary>
    Protected Function IsSameWorkBookColorTheme(withThemeName As Boolean) As Boolean
        Dim workTheme As D.Theme = WorkDocument.GetWorkBookTheme()
        Dim answerTheme As D.Theme = AnswerDocument.GetWorkBookTheme()
        If workTheme Is Nothing OrElse answerTheme Is Nothing Then Return workTheme Is answerTheme
        If withThemeName AndAlso workTheme.Name?.Value <> answerTheme.Name?.Value Then Return False
        Dim workScheme As D.ColorScheme = workTheme.ThemeElements.ColorScheme
        Dim answerScheme As D.ColorScheme = answerTheme.ThemeElements.ColorScheme
        If workScheme.Name?.Value <> answerScheme.Name?.Value Then Return False
        Return workScheme.Elements(Of D.Color2Type)().Select(AddressOf GetColorText).SequenceEqual(answerScheme.Elements(Of D.Color2Type)().Select(AddressOf GetColorText))
    End Function
    ''' <summary>
    ''' The font scheme of the workbook's theme must be the answer's: its name and the Latin and East
    ''' Asian typefaces of the heading (major) and body (minor) fonts. True when neither workbook has a
    ''' theme.
    ''' </summary>
    Protected Function IsSameWorkBookFontTheme() As Boolean
        Dim workTheme As D.Theme = WorkDocument.GetWorkBookTheme()
        Dim answerTheme As D.Theme = AnswerDocument.GetWorkBookTheme()
        If workTheme Is Nothing OrElse answerTheme Is Nothing Then Return workTheme Is answerTheme
        Dim workScheme As D.FontScheme = workTheme.ThemeElements.FontScheme
        Dim answerScheme As D.FontScheme = answerTheme.ThemeElements.FontScheme
        Return workScheme.Name?.Value = answerScheme.Name?.Value AndAlso
            GetFontText(workScheme.MajorFont) = GetFontText(answerScheme.MajorFont) AndAlso
            GetFontText(workScheme.MinorFont) = GetFontText(answerScheme.MinorFont)
    End Function
    ''' <summary>The two tables must cover the same range; both Nothing counts as the same, one Nothing does not.</summary>
    Protected Function IsSameTableReference(work As S.Table, answer As S.Table) As Boolean
        If work Is Nothing OrElse answer Is Nothing Then Return work Is answer
        Return work.Reference?.Value = answer.Reference?.Value
    End Function
    ''' <summary>
    ''' The two tables must have the same table style and style options (first column, last column,
    ''' banded rows, banded columns); both Nothing counts as the same, one Nothing does not.
    ''' </summary>
    Protected Function IsSameTableStyle(work As S.Table, answer As S.Table) As Boolean
        If work Is Nothing OrElse answer Is Nothing Then Return work Is answer
        Return GetTableStyleText(work) = GetTableStyleText(answer)
    End Function
    ''' <summary>
    ''' The two consolidation sources must have the same range, name and sheet; both Nothing counts as
    ''' the same, one Nothing does not.
    ''' </summary>
    Protected Function IsSameDataReference(work As S.DataReference, answer As S.DataReference) As Boolean
        Return IsSameElement(work, answer)
    End Function
    ''' <summary>
    ''' The two timelines must have the same cache (the date field), caption, time level, selection
    ''' level, shown parts and style. The name and the scroll position are not compared. Both Nothing
    ''' counts as the same, one Nothing does not.
    ''' </summary>
    Protected Function IsSameTimeLine(work As X15.Timeline, answer As X15.Timeline) As Boolean
        Return IsSameElement(work, answer, "name", "scrollPosition")
    End Function
    ''' <summary>
    ''' The two form controls' client data must agree in object type and in every setting (such as the
    ''' macro, the linked cell or the cell a note belongs to), apart from the anchor, which
    ''' IsSameAnchor compares. Both Nothing counts as the same, one Nothing does not.
    ''' </summary>
    Protected Function IsSameVmlClientData(work As VS.ClientData, answer As VS.ClientData) As Boolean
        Return IsSameElement(work, answer, "Anchor")
    End Function
    ''' <summary>
    ''' The two controls must start in the same cell: the same left column and top row of the anchor.
    ''' Offsets within the cell and the size are not compared. Both Nothing counts as the same, one
    ''' Nothing does not.
    ''' </summary>
    Protected Function IsSameAnchor(work As VS.Anchor, answer As VS.Anchor) As Boolean
        If work Is Nothing OrElse answer Is Nothing Then Return work Is answer
        ' The text lists left column, left offset, top row, top offset, right column, right offset,
        ' bottom row and bottom offset.
        Dim workValues As String() = work.Text.Split(","c).Select(Function(value) value.Trim()).ToArray()
        Dim answerValues As String() = answer.Text.Split(","c).Select(Function(value) value.Trim()).ToArray()
        Return workValues(0) = answerValues(0) AndAlso workValues(2) = answerValues(2)
    End Function

    ''' <summary>
    ''' The rules on exactly this range (all ranges when address is Nothing) of a work sheet, from
    ''' every conditionalFormatting element, in priority order; empty when there is no work sheet.
    ''' </summary>
    Private Shared Function GetConditionalFormattingRules(document As SpreadsheetDocument, sheetIndex As Integer, address As String) As List(Of S.ConditionalFormattingRule)
        Dim formattings As IEnumerable(Of S.ConditionalFormatting) = document.GetConditionalFormattings(sheetIndex)
        If formattings Is Nothing Then Return New List(Of S.ConditionalFormattingRule)
        Return formattings.
            Where(Function(formatting) address Is Nothing OrElse SpreadsheetDocument.IsSameRange(formatting.SequenceOfReferences?.InnerText, address)).
            SelectMany(Function(formatting) formatting.Elements(Of S.ConditionalFormattingRule)()).
            OrderBy(Function(rule) rule.Priority?.Value).
            ToList()
    End Function
    Private Function IsSameConditionalFormattingRule(work As S.ConditionalFormattingRule, answer As S.ConditionalFormattingRule, expectedFormulaList As List(Of String)) As Boolean
        ' The kind of rule and its settings; formulas and the format follow.
        If Not IsSameElement(work, answer, "priority", "dxfId", "formula") Then Return False
        If Not IsSameElement(GetExtensionRule(work), GetExtensionRule(answer), "id") Then Return False

        Dim workFormulas As List(Of String) = work.Elements(Of S.Formula)().Select(Function(formula) RemoveSpaces(formula.Text)).ToList()
        Dim answerFormulas As List(Of String) = answer.Elements(Of S.Formula)().Select(Function(formula) RemoveSpaces(formula.Text)).ToList()
        If Not workFormulas.SequenceEqual(answerFormulas) Then
            If expectedFormulaList Is Nothing OrElse workFormulas.Count <> 1 Then Return False
            If Not expectedFormulaList.Any(Function(expected) RemoveSpaces(expected) = workFormulas(0)) Then Return False
        End If

        If answer.FormatId Is Nothing Then Return True
        If work.FormatId Is Nothing Then Return False
        Dim workFormat As S.DifferentialFormat = GetRuleFormat(WorkDocument, work)
        Dim answerFormat As S.DifferentialFormat = GetRuleFormat(AnswerDocument, answer)
        Return IsSameCellFontBold(workFormat.Font, answerFormat.Font) AndAlso
            IsSameCellFontItalic(workFormat.Font, answerFormat.Font) AndAlso
            IsSameCellFontUnderLine(workFormat.Font, answerFormat.Font) AndAlso
            IsSameCellFontSize(workFormat.Font, answerFormat.Font) AndAlso
            IsSameCellFontColor(workFormat.Font, answerFormat.Font) AndAlso
            IsSameFill(workFormat.Fill, answerFormat.Fill)
    End Function
    ''' <summary>The differential format (dxf) a rule applies, or Nothing when it has none.</summary>
    Private Shared Function GetRuleFormat(document As SpreadsheetDocument, rule As S.ConditionalFormattingRule) As S.DifferentialFormat
        If rule.FormatId Is Nothing Then Return Nothing
        Return document.GetDifferentialFormat(CInt(rule.FormatId.Value))
    End Function
    ''' <summary>
    ''' The Office 2010 rule that extends a rule (data bar fill, border and axis settings), found by
    ''' the id in the rule's extension list; Nothing when it has none.
    ''' </summary>
    Private Shared Function GetExtensionRule(rule As S.ConditionalFormattingRule) As X14.ConditionalFormattingRule
        Dim id As X14.Id = rule.Descendants(Of X14.Id)().FirstOrDefault()
        If id Is Nothing Then Return Nothing
        Return rule.Ancestors(Of S.Worksheet)().First().Descendants(Of X14.ConditionalFormattingRule)().FirstOrDefault(Function(extension) extension.Id?.Value = id.Text)
    End Function
    Private Shared Function RemoveSpaces(formula As String) As String
        Return formula.Replace(" ", String.Empty)
    End Function
    Private Shared Function GetDataValidation(document As SpreadsheetDocument, sheetName As String, address As String) As S.DataValidation
        Dim validations As S.DataValidations = document.GetWorkSheet(document.GetSheetIndex(sheetName))?.GetFirstChild(Of S.DataValidations)()
        Return validations?.Elements(Of S.DataValidation)().FirstOrDefault(Function(validation) SpreadsheetDocument.IsSameRange(validation.SequenceOfReferences?.InnerText, address))
    End Function
    Private Shared Function GetX14DataValidation(document As SpreadsheetDocument, sheetName As String, address As String) As X14.DataValidation
        Dim validations As X14.DataValidations = document.GetX14DataValidations(document.GetSheetIndex(sheetName))
        Return validations?.Elements(Of X14.DataValidation)().FirstOrDefault(Function(validation) SpreadsheetDocument.IsSameRange(validation.ReferenceSequence?.Text, address))
    End Function
    ''' <summary>Both validations exist and agree in their settings and formulas.</summary>
    Private Shared Function IsSameValidationSettings(work As OpenXmlElement, answer As OpenXmlElement) As Boolean
        If work Is Nothing OrElse answer Is Nothing Then Return False
        Return IsSameAttributes(work, answer, DataValidationDefaults) AndAlso GetValidationFormulas(work) = GetValidationFormulas(answer)
    End Function
    ''' <summary>The texts of formula1 and formula2 (in the extension wrapped in xm:f); an empty one counts as absent.</summary>
    Private Shared Function GetValidationFormulas(validation As OpenXmlElement) As String
        Return String.Join(vbTab, validation.ChildElements.
            Where(Function(child) child.LocalName = "formula1" OrElse child.LocalName = "formula2").
            Select(Function(child) child.InnerText.Trim()).
            Where(Function(text) text <> String.Empty))
    End Function
    Private Shared Function GetProtectedRanges(document As SpreadsheetDocument, sheetName As String) As List(Of S.ProtectedRange)
        Dim ranges As S.ProtectedRanges = document.GetWorkSheet(document.GetSheetIndex(sheetName))?.GetFirstChild(Of S.ProtectedRanges)()
        If ranges Is Nothing Then Return New List(Of S.ProtectedRange)
        Return ranges.Elements(Of S.ProtectedRange)().ToList()
    End Function
    Private Shared Function GetCellWatches(document As SpreadsheetDocument, sheetName As String) As S.CellWatches
        Return document.GetWorkSheet(document.GetSheetIndex(sheetName))?.GetFirstChild(Of S.CellWatches)()
    End Function
    ''' <summary>Whether two elements agree in each of these attributes (no namespace), an absent one read as its default.</summary>
    Private Shared Function IsSameAttributes(work As OpenXmlElement, answer As OpenXmlElement, defaults As Dictionary(Of String, String)) As Boolean
        Return defaults.All(Function(attribute) GetAttributeText(work, attribute.Key, attribute.Value) = GetAttributeText(answer, attribute.Key, attribute.Value))
    End Function
    Private Shared Function GetAttributeText(element As OpenXmlElement, localName As String, defaultValue As String) As String
        For Each attribute As OpenXmlAttribute In element.GetAttributes()
            If attribute.LocalName = localName AndAlso String.IsNullOrEmpty(attribute.NamespaceUri) Then Return NormalizeValue(attribute.Value)
        Next
        Return defaultValue
    End Function
    ''' <summary>An attribute value with XML booleans written one way: true and false become 1 and 0.</summary>
    Private Shared Function NormalizeValue(value As String) As String
        If value = "true" Then Return "1"
        If value = "false" Then Return "0"
        Return value
    End Function
    ''' <summary>A scheme colour as its slot and RGB value: an sRGB colour, or a system colour's last shown colour.</summary>
    Private Shared Function GetColorText(color As D.Color2Type) As String
        Dim rgb As String = If(color.RgbColorModelHex?.Val?.Value, color.SystemColor?.LastColor?.Value)
        Return color.LocalName & "=" & rgb?.ToUpperInvariant()
    End Function
    Private Shared Function GetFontText(fonts As D.FontCollectionType) As String
        Return fonts?.LatinFont?.Typeface?.Value & vbTab & fonts?.EastAsianFont?.Typeface?.Value
    End Function
    Private Shared Function GetTableStyleText(table As S.Table) As String
        Dim info As S.TableStyleInfo = table.TableStyleInfo
        Return String.Join(vbTab, info?.Name?.Value,
                           If(info?.ShowFirstColumn?.Value, False), If(info?.ShowLastColumn?.Value, False),
                           If(info?.ShowRowStripes?.Value, False), If(info?.ShowColumnStripes?.Value, False))
    End Function
    ''' <summary>
    ''' Compares two elements as XML: the same name; the same attributes without a namespace, in any
    ''' order, with booleans written one way and empty ones left out (namespaced ones such as xr:uid
    ''' or r:id differ from file to file); and the same child elements in order, or the same trimmed
    ''' text when neither has any child element. Extension lists are left out, and so are the
    ''' attributes and child elements of the two elements themselves that ignoredNames names. Both
    ''' Nothing counts as the same, one Nothing does not.
    ''' </summary>
    Private Shared Function IsSameElement(work As OpenXmlElement, answer As OpenXmlElement, ParamArray ignoredNames As String()) As Boolean
        If work Is Nothing OrElse answer Is Nothing Then Return work Is answer
        If work.LocalName <> answer.LocalName OrElse work.NamespaceUri <> answer.NamespaceUri Then Return False
        If Not GetComparedAttributes(work, ignoredNames).SequenceEqual(GetComparedAttributes(answer, ignoredNames)) Then Return False
        Dim workChildren As List(Of OpenXmlElement) = GetComparedChildren(work, ignoredNames)
        Dim answerChildren As List(Of OpenXmlElement) = GetComparedChildren(answer, ignoredNames)
        If workChildren.Count <> answerChildren.Count Then Return False
        If Not work.HasChildren AndAlso Not answer.HasChildren Then Return work.InnerText.Trim() = answer.InnerText.Trim()
        For i As Integer = 0 To workChildren.Count - 1
            If Not IsSameElement(workChildren(i), answerChildren(i)) Then Return False
        Next
        Return True
    End Function
    Private Shared Function GetComparedAttributes(element As OpenXmlElement, ignoredNames As String()) As IEnumerable(Of String)
        Return element.GetAttributes().
            Where(Function(attribute) String.IsNullOrEmpty(attribute.NamespaceUri) AndAlso attribute.Value <> String.Empty AndAlso Not ignoredNames.Contains(attribute.LocalName)).
            Select(Function(attribute) attribute.LocalName & "=" & NormalizeValue(attribute.Value)).
            OrderBy(Function(text) text, StringComparer.Ordinal)
    End Function
    Private Shared Function GetComparedChildren(element As OpenXmlElement, ignoredNames As String()) As List(Of OpenXmlElement)
        Return element.ChildElements.
            Where(Function(child) TypeOf child IsNot OpenXmlMiscNode AndAlso child.LocalName <> "extLst" AndAlso Not ignoredNames.Contains(child.LocalName)).
            ToList()
    End Function
End Class
