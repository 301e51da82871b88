' Checks a form button on the 会員情報 sheet through its VML drawing. The number of VML drawing parts
' must equal the answer's. The first VML shape must then have a text box reading exactly 検索, and
' the same client data and anchor as the answer's first shape. Each step returns False at the
' first difference.
Imports Vml = DocumentFormat.OpenXml.Vml
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier2_3_4
    Inherits AbstractSpreadsheetVerifier

    Const TargetSheetName As String = "会員情報"
    Const TargetButtonName As String = "検索"

    Protected Overrides Function VerifyInner() As Boolean
        Dim work_sheet_index As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answer_sheet_index As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        ' シート存在なし
        If work_sheet_index < 0 Then
            Return False
        End If

        ' VML描画パーツ数の比較
        If WorkDocument.GetVmlDrawingParts(work_sheet_index).Count <> AnswerDocument.GetVmlDrawingParts(answer_sheet_index).Count Then
            Return False
        End If

        ' ボタンの取得
        Dim w_shape As Vml.Shape
        w_shape = WorkDocument.GetVmlShape(work_sheet_index, 0)
        Dim a_shape As Vml.Shape
        a_shape = AnswerDocument.GetVmlShape(answer_sheet_index, 0)

        ' ボタンの文字列
        Dim w_text_box As Vml.TextBox = w_shape.GetFirstChild(Of Vml.TextBox)()
        If w_text_box Is Nothing Then
            Return False
        End If
        If String.Equals(w_text_box.InnerText, TargetButtonName) = False Then
            Return False
        End If

        ' クライアントデータの比較
        If IsSameVmlClientData(w_shape.Elements(Of Vml.Spreadsheet.ClientData)().FirstOrDefault(),
                               a_shape.Elements(Of Vml.Spreadsheet.ClientData)().FirstOrDefault()) = False Then
            Return False
        End If

        ' アンカーの比較
        Dim w_anchor As Vml.Spreadsheet.Anchor = w_shape.Elements(Of Vml.Spreadsheet.Anchor)().FirstOrDefault()
        Dim a_anchor As Vml.Spreadsheet.Anchor = a_shape.Elements(Of Vml.Spreadsheet.Anchor)().FirstOrDefault()
        If IsSameAnchor(w_anchor, a_anchor) = False Then
            Return False
        Else
            Return True
        End If
    End Function
End Class
