Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports Zalrovan.Mos.Mos2016.Core

Imports VML = DocumentFormat.OpenXml.Vml
Imports VMLSS = DocumentFormat.OpenXml.Vml.Spreadsheet
Imports OVML = DocumentFormat.OpenXml.Office.Vml


''' <summary>
''' Checks the worked spreadsheet against the answer by finding the named sheet in both documents,
''' requiring the same number of VML drawing parts, and then comparing the client data of the first
''' VML shape on each sheet with the inherited IsSameVmlClientData.
''' </summary>
Public Class Verifier3_4_4
	Inherits AbstractSpreadsheetVerifier

	''' <summary>
	''' The same sheet name is looked up in both the work and answer documents.
	''' </summary>
	Private Const TargetSheetName As String = "測定結果"

	Protected Overrides Function VerifyInner() As Boolean
		'シート有無の確認をする
		Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
		Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
		' A negative index means the work document lacks the sheet, so verification fails before
		' any drawing parts are read.
		If workSheetIndex < 0 Then Return False

		'VMLドローイングパーツの件数確認
		If WorkDocument.GetVmlDrawingParts(workSheetIndex).Count <> AnswerDocument.GetVmlDrawingParts(answerSheetIndex).Count Then Return False

		' Only the first VML shape on each sheet is compared.
		Dim workVml As VML.Shape = WorkDocument.GetVmlShape(workSheetIndex, 0)
		Dim answerVml As VML.Shape = AnswerDocument.GetVmlShape(answerSheetIndex, 0)

		'クライアントデータは必ず存在
		If Not IsSameVmlClientData(workVml.Elements(Of VMLSS.ClientData).FirstOrDefault, _
								   answerVml.Elements(Of VMLSS.ClientData).FirstOrDefault) Then Return False


		' Reaching here means the drawing-part counts and the first shape's client data matched;
		' this method compares nothing else on the sheet.
		Return True
	End Function

End Class
