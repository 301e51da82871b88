' Checks the highlight conditional formatting on J4:J441 of the sales list. The formatting for
' that range is fetched from both workbooks and must exist on both sides. It must also cover the
' same reference sequence, and its formula must match one of the accepted forms through
' IsSameConditionalFormatting. The accepted forms allow either order of the two OR conditions, the
' comparison written either way round, and relative or column-absolute references.
Imports System.Collections.Generic
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Zalrovan.Mos.Mos2016.Core

''' <summary>
''' [4_1_4] 5週間以上経過した取引日には強調書式で表示
''' </summary>
Public Class Verifier4_1_4
    Inherits AbstractSpreadsheetVerifier
    Private Const TargetSheetName As String = "売上一覧"
    ''' <summary>
    ''' The range covers rows 4 to 441. Its top cell, J4, is the cell the rule formulas are written
    ''' against, which is why every accepted form refers to row 4.
    ''' </summary>
    Private Const TargetAddress As String = "J4:J441"

    ''' <summary>
    ''' 5週間以上経過した取引日には強調書式で表示
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' [4_1_4] 内部検証を行います
    ''' </summary>
    ''' <returns>内部検証が成功した場合True、失敗した場合Falseを返します</returns>
    Protected Overrides Function VerifyInner() As Boolean

        '前処理
        'option1
        '「条件付き書式」ウィンドウ＞「ルールの対象」欄＞「次の書式を満たすセル」＞「強調」
        '回答例に書式を当てはめたときの書式設定の理想的な参照範囲は対象となるセル範囲である
        '
        '「ルールの対象」欄に「強調」が表示された状態で「ルールの編集」画面にて書式を設定したとき式に対して設定される参照範囲は、
        '一見対象となるセル範囲（例: =$J$4=""）に見えるが、実際には条件付き書式が設定された中で
        '一番上に位置するセルのアドレス（=J$4=""）になる。（今回の問題文の場合=J$4=""となる）
        '
        '書式設定の解決策
        '「条件付き書式」ウィンドウ＞「新規作成」ボタンにて「新しい書式ルール」画面＞
        'ルールの種類を選択｛「指定の文字列を含むセルだけを書式設定」｝
        '「ルールの編集」欄レイアウト上部のドロップダウンリストから「セルの値」を選択（デフォルトは「文字列(指定の値を含む)」）
        'ドロップダウンリストの右に表示される入力欄に対象範囲の表示領域外のセルのアドレスを設定
        ' （例：回答シートJ441セルなら「=$J$444=""」を指定、スピンボタンにより数値を増減可能）
        '「ルール」画面の状態でOKボタンをクリック
        '「条件付き書式」ウィンドウの表示状態で「ルールの対象」を確認 例：「=$J$444=""」
        '「条件付き書式」ウィンドウにて新規作成したルールにマウスカーソル
        '「ルール」画面が表示され、「ルールの編集」欄の表示内容が「セル値」から「指定の文字列を含むセルだけを書式設定」へ変わる
        '「ルールの編集」欄レイアウト上部のドロップダウンリストから「セルの値」を選択
        '対象範囲はどの式を入力したかが分かるように入力された文字列がFormat()されている（例：OR($J4=""。$J4-$A4>=5)）
        '自動Format()が行われたことを確認し、条件付き書式が解除され表示内容が消える状態(canselボタン表示)にてcanselボタンクリック

        ' シートが存在しない場合
        Dim sheetIndexWork = WorkDocument.GetSheetIndex(TargetSheetName)
        Dim sheetIndexAnswer = AnswerDocument.GetSheetIndex(TargetSheetName)
        If sheetIndexWork < 0 Then Return False
        'J列の条件付き書式
        '測定の対象は4行目～441行目（Rangeの一番上はJ4、回答シートで設定された数式=OR($J4="",$J4-$A4>4)）
        Dim cf_w As ConditionalFormatting = WorkDocument.GetConditionalFormatting(sheetIndexWork, TargetAddress)
        Dim cf_a As ConditionalFormatting = AnswerDocument.GetConditionalFormatting(sheetIndexAnswer, TargetAddress)
        ' A True result from IsExistEither, meaning formatting was found on only one side, fails
        ' before the reference sequences are read.
        If IsExistEither(cf_w, cf_a) Then Return False

        'J列に設定された条件書式の範囲が一致しない場合
        If Not IsSameVal_OpenXmlSimpleType(cf_w.SequenceOfReferences, cf_a.SequenceOfReferences, Nothing) Then Return False

        '条件書式の数式を比較(生成する数式の種類が多岐にわたる)
        If Not IsSameConditionalFormatting(sheetIndexWork, TargetAddress, sheetIndexAnswer, ExpectedFormulaBaseList) Then Return False

        Return True

    End Function

    ''' <summary>
    ''' The eight forms are two orderings of the OR arguments, times two ways to write the
    ''' comparison (J4-A4&gt;=5 or 5&lt;=J4-A4), times relative or column-absolute references, so
    ''' 2×2×2=8. In every form a blank J cell also satisfies the rule.
    ''' </summary>
    Private Shared _expectedFormulaBaseList As List(Of String)
    Private ReadOnly Property ExpectedFormulaBaseList As List(Of String)
        Get
            If _expectedFormulaBaseList Is Nothing Then
                _expectedFormulaBaseList = New List(Of String)
                _expectedFormulaBaseList.Add("OR(J4-A4>=5,J4="""")")
                _expectedFormulaBaseList.Add("OR(J4="""",J4-A4>=5)")
                _expectedFormulaBaseList.Add("OR(5<=J4-A4,J4="""")")
                _expectedFormulaBaseList.Add("OR(J4="""",5<=J4-A4)")

                _expectedFormulaBaseList.Add("OR($J4-$A4>=5,$J4="""")")
                _expectedFormulaBaseList.Add("OR($J4="""",$J4-$A4>=5)")
                _expectedFormulaBaseList.Add("OR(5<=$J4-$A4,$J4="""")")
                _expectedFormulaBaseList.Add("OR($J4="""",5<=$J4-$A4)")
            End If
            Return _expectedFormulaBaseList
        End Get
    End Property

End Class
