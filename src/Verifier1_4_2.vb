' Checks the ticket reservation table on the September sheet. Its calculated columns must match
' the answer workbook, and its date column must carry an accepted month-day format. The table is
' found in both workbooks by its range, A3:K30, and its columns are compared position by position.
' After that, each entry of TargetDateColumnList is checked through the table column's
' differential format. If there is no differential format, or its format code is not one of the
' accepted ones, the number formats of the cells themselves are compared instead.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

Public Class Verifier1_4_2
    Inherits AbstractSpreadsheetVerifier

    Private Const TargetSheetName As String = "9月公演チケット予約"

    Private Const TargetAddress As String = "A3:K30"

    Private Shared _expectedFormulaList As List(Of String)
    Private ReadOnly Property ExpectedFormulaList As List(Of String)
        Get
            If _expectedFormulaList Is Nothing Then
                _expectedFormulaList = New List(Of String)

                ' This is the calculated-column formula accepted besides the answer's own text.
                ' WORKDAY adds 10 working days to the row's 予約日 value and treats dates listed in
                ' $C$2 as holidays.
                _expectedFormulaList.Add("WORKDAY(チケット予約_9月[[#This Row],[予約日]],10,$C$2)")
            End If
            Return _expectedFormulaList
        End Get
    End Property

    Private Shared _targetDateColumnList As Dictionary(Of Integer, String)
    Private ReadOnly Property TargetDateColumnList As Dictionary(Of Integer, String)
        Get
            If _targetDateColumnList Is Nothing Then
                _targetDateColumnList = New Dictionary(Of Integer, String)

                ' The key is the zero-based position among the table's columns, and the value is
                ' the sheet column letter. Because the table starts at column A, position 9 is the
                ' tenth column, J.
                _targetDateColumnList.Add(9, "J")
            End If
            Return _targetDateColumnList
        End Get
    End Property

    Private Shared _expectedDateFormats As List(Of String)
    Private ReadOnly Property ExpectedDateFormats As List(Of String)
        Get
            If _expectedDateFormats Is Nothing Then
                _expectedDateFormats = New List(Of String)

                ' Both variants are accepted as the column's date format; the second adds a text
                ' section, ";@".
                _expectedDateFormats.Add("m""月""d""日""")
                _expectedDateFormats.Add("m""月""d""日"";@")
            End If
            Return _expectedDateFormats
        End Get
    End Property

    Protected Overrides Function VerifyInner() As Boolean

        Dim workSheetIndex As Integer = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim answerSheetIndex As Integer = AnswerDocument.GetSheetIndex(TargetSheetName)

        If workSheetIndex < 0 Then
            Return False

        Else

            Dim workTableList As List(Of Table) = WorkDocument.GetTables(workSheetIndex)
            ' The table is chosen by its exact range text. A table resized to, say, A3:K31 is not
            ' found, and the check fails.
            Dim workTable As Table = workTableList.FirstOrDefault(Function(t) t.Reference.Value.Equals(TargetAddress))

            Dim answerTableList As List(Of Table) = AnswerDocument.GetTables(answerSheetIndex)
            Dim answerTable As Table = answerTableList.FirstOrDefault(Function(t) t.Reference.Value.Equals(TargetAddress))

            If workTable Is Nothing Then
                Return False
            End If

            Dim workTableColumns As IEnumerable(Of TableColumn) = workTable.TableColumns.Elements(Of TableColumn)
            Dim answerTableColumns As IEnumerable(Of TableColumn) = answerTable.TableColumns.Elements(Of TableColumn)

            ' Columns are paired by index, so differing column counts fail before any position is
            ' compared.
            If workTableColumns.Count <> answerTableColumns.Count Then
                Return False

            Else

                For i As Integer = 0 To workTableColumns.Count - 1

                    Dim workCalculatedColumnFormula As CalculatedColumnFormula = workTableColumns(i).CalculatedColumnFormula
                    Dim answerCalculatedColumnFormula As CalculatedColumnFormula = answerTableColumns(i).CalculatedColumnFormula

                    ' The answer decides. Where the answer column has no calculated formula, the
                    ' work column must have none either. Where the answer column has one, the work
                    ' column must have one too.
                    If answerTableColumns(i).CalculatedColumnFormula Is Nothing Then

                        If workTableColumns(i).CalculatedColumnFormula IsNot Nothing Then
                            Return False
                        End If

                    Else

                        If workTableColumns(i).CalculatedColumnFormula Is Nothing Then
                            Return False
                        End If

                        Dim workFormula As String = workCalculatedColumnFormula.InnerText
                        Dim answerFormula As String = answerCalculatedColumnFormula.InnerText

                        ' Identical text passes at once. Otherwise the work formula must be in the
                        ' accepted list, and any other formula returns False.
                        If workFormula = answerFormula Then
                            Continue For
                        End If

                        If ExpectedFormulaList.Contains(workFormula) Then
                            Continue For
                        End If

                        Return False

                    End If

                Next

            End If

            Dim workStyleSheet As Stylesheet = WorkDocument.GetStyleSheet

            '日付判定
            For Each targetColumn In TargetDateColumnList

                ' Indexing the column sequence this way gives Nothing past its end, so a table
                ' with fewer columns than the key fails below.
                Dim workTableColumn As TableColumn = workTableColumns(targetColumn.Key)

                If workTableColumn Is Nothing Then

                    Return False

                Else

                    ' DataFormatId is the zero-based index of the column's differential format
                    ' in the stylesheet's dxf list. For example, 3 selects the fourth entry. A
                    ' column without one has no number format of its own.
                    Dim dataFormatId As UInt32Value = workTableColumn.DataFormatId
                    Dim diffFormats As IEnumerable(Of DifferentialFormat) = workStyleSheet.DifferentialFormats?.Elements(Of DifferentialFormat)
                    ' With no DataFormatId there is no column-level format, and numberFormat stays
                    ' Nothing. A differential format with no numFmt child also yields Nothing.
                    Dim numberFormat As NumberingFormat = If(dataFormatId Is Nothing, Nothing, diffFormats(CInt(dataFormatId.Value)).Elements(Of NumberingFormat).FirstOrDefault)

                    If numberFormat IsNot Nothing Then

                        ' An accepted column format is enough on its own. Only a format code not
                        ' in the list leads on to comparing the individual cells.
                        If Not ExpectedDateFormats.Contains(numberFormat.FormatCode.Value) Then

                            Dim targetColumnNumber As Integer = SpreadsheetDocument.GetColumnNumberFromLetter(targetColumn.Value)

                            ' Rows 5 to 26 of the date column are compared one by one. Each work
                            ' cell's NumberFormatId must equal the answer cell's, and a work cell
                            ' with no format fails.
                            For rowIndex As Integer = 5 To 26

                                Dim workCellFormat As CellFormat = WorkDocument.GetCellFormat(workSheetIndex, rowIndex, targetColumnNumber, False)
                                Dim answerCellFormat As CellFormat = AnswerDocument.GetCellFormat(answerSheetIndex, rowIndex, targetColumnNumber, False)

                                If workCellFormat Is Nothing Then
                                    Return False
                                End If

                                If workCellFormat.NumberFormatId.Value.Equals(answerCellFormat.NumberFormatId.Value) Then
                                Else
                                    Return False
                                End If

                            Next

                        End If

                    ElseIf numberFormat Is Nothing Then
                        ' When the column has no number format at all, the same cell-by-cell
                        ' comparison over rows 5 to 26 decides the result.
                        Dim targetColumnNumber As Integer = SpreadsheetDocument.GetColumnNumberFromLetter(targetColumn.Value)

                        For rowIndex As Integer = 5 To 26

                            Dim workCellFormat As CellFormat = WorkDocument.GetCellFormat(workSheetIndex, rowIndex, targetColumnNumber, False)
                            Dim answerCellFormat As CellFormat = AnswerDocument.GetCellFormat(answerSheetIndex, rowIndex, targetColumnNumber, False)

                            If workCellFormat Is Nothing Then
                                Return False
                            End If

                            If workCellFormat.NumberFormatId.Value.Equals(answerCellFormat.NumberFormatId.Value) Then
                            Else
                                Return False
                            End If
                        Next
                    End If
                End If
            Next

        End If

        Return True

    End Function

End Class
