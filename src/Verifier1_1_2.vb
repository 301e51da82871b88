' Checks that E4:E24 on the 部屋一覧 sheet holds a VLOOKUP of the same row's C cell into $G$9:$H$12
' that returns column 2 without an exact-match argument. The formula text is read through
' WorkOfficeDocument, stripped of spaces, upper-cased and compared with the accepted spellings.
' VerifyInnerMistake checks that E25 holds the same string as the answer, and that the ThickTop
' and ThickBot flags of rows 4 to 24 match the answer rows.
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_1_2
    Inherits AbstractSpreadsheetVerifier
    Private Const TargetSheetName As String = "部屋一覧"
    Protected Overrides Function VerifyInner() As Boolean
        Dim iWorkSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim iAnswerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If iWorkSheetIndex < 0 Then Return False

        Dim iRoomTimeColumNo As Integer = SpreadsheetDocument.GetColumnNumberFromLetter("E")
        ' These endings would mean a fourth argument of FALSE or 0 followed by the closing
        ' parenthesis.
        Dim aryRoomTimeCehck As List(Of String) = New List(Of String)({"FALSE)", "0)"})

        For iRow = 4 To 24 Step 1
            ' Worksheet takes a position one higher than the index from GetSheetIndex. Stripping
            ' spaces and upper-casing turns "vlookup(c4, $g$9:$h$12, 2)" into
            ' "VLOOKUP(C4,$G$9:$H$12,2)", which is in the list below.
            Dim strRoomTime As String = WorkOfficeDocument.Worksheet(iWorkSheetIndex + 1).Cell(iRow, iRoomTimeColumNo).FormulaA1.Replace(Space(1), "").ToUpper
            Dim sVLOOKUP As String = String.Format("VLOOKUP(C{0},$G$9:$H$12,2)", iRow)
            Dim sVLOOKUPTRUE As String = String.Format("VLOOKUP(C{0},$G$9:$H$12,2,TRUE)", iRow)
            Dim sVLOOKUPWorkSheetName As String = String.Format("VLOOKUP(C{0},部屋一覧!$G$9:$H$12,2)", iRow)
            Dim sVLOOKUPTRUEWorkSheetName As String = String.Format("VLOOKUP(C{0},部屋一覧!$G$9:$H$12,2,TRUE)", iRow)
            Dim aryExpected As New List(Of String) From {sVLOOKUP, sVLOOKUPTRUE, sVLOOKUPWorkSheetName, sVLOOKUPTRUEWorkSheetName}
            ' Any other text passes only if it contains the same first three arguments, gives the
            ' same value as the answer cell, and does not contain FALSE) or 0).
            If Not aryExpected.Contains(strRoomTime) Then
                Dim sVLOOKUPDIRECT As String = String.Format("VLOOKUP(C{0},$G$9:$H$12,2,", iRow)
                Dim sVLOOKUPWorkSheetNameDirect As String = String.Format("VLOOKUP(C{0},部屋一覧!$G$9:$H$12,2,", iRow)
                If Not strRoomTime.Contains(sVLOOKUPDIRECT) _
                    AndAlso Not strRoomTime.Contains(sVLOOKUPWorkSheetNameDirect) Then Return False
                If Not IsSameValueCached(iWorkSheetIndex, iAnswerSheetIndex, iRow, iRoomTimeColumNo, SheetIndexType.OPEN_XML) Then Return False

                'FALSEチェック
                For Each sCheckItem As String In aryRoomTimeCehck
                    If strRoomTime.Contains(sCheckItem) Then Return False
                Next
            End If
        Next
        Return True
    End Function
    Protected Overrides Function VerifyInnerMistake() As Boolean
        Dim iWorkSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim iAnswerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If iWorkSheetIndex < 0 Then Return False
        ' E25 is the cell just below the formula range.
        If Not IsSameString(iWorkSheetIndex, iAnswerSheetIndex, 25, "E", SheetIndexType.OPEN_XML) Then Return False

        For iRow = 4 To 24 Step 1
            Dim oWorkRow As Row = WorkDocument.GetRow(iWorkSheetIndex, iRow)
            Dim oAnswerRow As Row = AnswerDocument.GetRow(iAnswerSheetIndex, iRow)
            If Not IsSameVal_OpenXmlSimpleType(oWorkRow.ThickTop, oAnswerRow.ThickTop, Nothing) Then Return False
            If Not IsSameVal_OpenXmlSimpleType(oWorkRow.ThickBot, oAnswerRow.ThickBot, Nothing) Then Return False
        Next
        Return True
    End Function

End Class
