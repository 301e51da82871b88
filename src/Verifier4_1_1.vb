' Checks a changed font scheme by comparing the workbook themes of the work and answer documents.
' A theme or font scheme missing from both sides counts as not applicable and passes, while one
' present on only one side fails. Otherwise the scheme name and then the East Asian typefaces of
' the major and minor fonts must match, checked in that order.
Imports DocumentFormat.OpenXml.Drawing
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' [4_1_1] フォント スキームの変更
''' </summary>
Public Class Verifier4_1_1
    Inherits AbstractSpreadsheetVerifier

    ''' <summary>
    ''' [4_1_1] フォント スキームの変更
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' [4_1_1] 内部検証を行います
    ''' </summary>
    ''' <returns>内部検証が成功した場合True、失敗した場合Falseを返します</returns>
    Protected Overrides Function VerifyInner() As Boolean
        Dim theme_w As Theme = WorkDocument.GetWorkBookTheme()
        Dim theme_a As Theme = AnswerDocument.GetWorkBookTheme()

        ' Theme xmlがない場合は対象外とする
        If theme_w Is Nothing AndAlso theme_a Is Nothing Then Return True

        '' theme*.xmlがどちらか片方にしか存在しない場合
        If IsExistEither(theme_w, theme_a) Then Return False

        ' ThemeElements is read directly on both themes, because both themes are known to exist
        ' after the two checks above.
        Dim fontSchem_w As FontScheme = theme_w.ThemeElements.FontScheme
        Dim fontSchem_a As FontScheme = theme_a.ThemeElements.FontScheme

        ' <ThemeElements /FontScheme> 要素が存在しない場合
        ' 対象要素がないため、本検証の対象外とする。
        If fontSchem_w Is Nothing AndAlso fontSchem_a Is Nothing Then Return True

        '  <ThemeElements /FontScheme> 要素がどちらか片方にしか存在しない場合
        If IsExistEither(fontSchem_w, fontSchem_a) Then Return False

        '   属性 name の値が一致しない場合
        If Not IsSameVal_OpenXmlSimpleType(fontSchem_w.Name, fontSchem_a.Name, Nothing) Then Return False

        '   <MajorFont /EastAsianFont> 要素が存在しない場合
        If fontSchem_w.MajorFont Is Nothing Then Return False
        Dim eAsianFont_w As EastAsianFont = fontSchem_w.MajorFont.EastAsianFont
        Dim eAsianFont_a As EastAsianFont = fontSchem_a.MajorFont.EastAsianFont

        '    <EastAsianFont /Typeface> 要素のフォント名と異なる
        If Not IsSameVal_OpenXmlSimpleType(eAsianFont_w.Typeface, eAsianFont_a.Typeface, Nothing) Then Return False

        '  <MinorFont /EastAsianFont> 要素が存在しない場合
        If fontSchem_w.MinorFont Is Nothing Then Return False
        ' The minor font is compared only after the major font, so a major font mismatch stops the
        ' check before the minor font is read.
        Dim eAsianFont_w2 As EastAsianFont = fontSchem_w.MinorFont.EastAsianFont
        Dim eAsianFont_a2 As EastAsianFont = fontSchem_a.MinorFont.EastAsianFont

        '    <EastAsianFont /Typeface> 要素のフォント名と異なる
        If Not IsSameVal_OpenXmlSimpleType(eAsianFont_w2.Typeface, eAsianFont_a2.Typeface, Nothing) Then Return False

        Return True
    End Function
End Class
