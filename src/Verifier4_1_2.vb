Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' [4_1_2] ブックの保護
''' </summary>
Public Class Verifier4_1_2
    Inherits AbstractSpreadsheetVerifier
    ' ブックの保護は <WorkbookProtection> 要素。lockStructureの属性が対応。

    ''' <summary>
    ''' [4_1_2] ブックの保護
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' [4_1_2] 内部検証を行います
    ''' </summary>
    ''' <returns>内部検証が成功した場合True、失敗した場合Falseを返します</returns>
    Protected Overrides Function VerifyInner() As Boolean

        ' workbook.xmlの<WorkbookProtection>要素を検証

        Dim workbookProtection_w As WorkbookProtection = WorkDocument.GetWorkbookProtection()
        ' The answer document supplies the expected protection settings. The checks below pair it
        ' with the work document's element in three steps: a presence test on the two elements, a
        ' comparison of their LockStructure attributes, and a test on their WorkbookHashValue
        ' attributes. The method returns False at the first step that fails and True only after
        ' all three pass.
        Dim workbookProtection_a As WorkbookProtection = AnswerDocument.GetWorkbookProtection()

        ' <WorkbookProtection> 要素が存在しない場合
        If IsExistEither(workbookProtection_w, workbookProtection_a) Then Return False

        '正しい lockStructure 属性が指定されていない場合
        If Not IsSameVal_OpenXmlSimpleType(workbookProtection_w.LockStructure, workbookProtection_a.LockStructure, Nothing) Then Return False

        '暗号化されたパスワードが含まれている場合
        If IsExistEither(workbookProtection_w.WorkbookHashValue, workbookProtection_a.WorkbookHashValue) Then Return False

        '暗号化されたパスワードそのものはワークブック毎に異なる値のため、値の比較は行わない

        Return True
    End Function

End Class
