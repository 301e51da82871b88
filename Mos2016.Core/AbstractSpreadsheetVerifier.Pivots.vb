Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports S = DocumentFormat.OpenXml.Spreadsheet
Imports C = DocumentFormat.OpenXml.Drawing.Charts
Imports X15 = DocumentFormat.OpenXml.Office2013.Excel
Imports VS = DocumentFormat.OpenXml.Vml.Spreadsheet

''' <summary>
''' The helpers that compare pivot tables and pivot caches.
''' </summary>
Partial Public MustInherit Class AbstractSpreadsheetVerifier
    Protected Function IsSamePivotTableDefinition(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotTableDefinition_PivotFields(work As S.PivotTableDefinition, answer As S.PivotTableDefinition, flag As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotTableDefinition_RowItems(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotTableDefinition_Location(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotTableDefinition_DataFields(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotTableDefinitionOnlySelfAttribute(work As S.PivotTableDefinition, answer As S.PivotTableDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotTablePart(work As PivotTablePart, answer As PivotTablePart) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotCacheDefinition(work As S.PivotCacheDefinition, answer As S.PivotCacheDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotCacheDefinition_CacheSource(work As S.PivotCacheDefinition, answer As S.PivotCacheDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotCacheDefinition_CacheFields(work As S.PivotCacheDefinition, answer As S.PivotCacheDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSamePivotCacheDefinitionOnlySelfAttribute(work As S.PivotCacheDefinition, answer As S.PivotCacheDefinition) As Boolean
        Throw New NotImplementedException()
    End Function
    Protected Function IsSameCacheField(work As S.CacheField, answer As S.CacheField) As Boolean
        Throw New NotImplementedException()
    End Function
End Class
