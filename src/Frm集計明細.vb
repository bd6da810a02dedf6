Option Strict Off
Option Explicit On

Imports System.Linq

'集計明細フォーム
Public Class Frm集計明細
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Indexed by base item number. intGroup is the grouping order (-1 means not grouped),
    ''' blnWhereFlag adds a WHERE condition, and lngFrom/lngTo are its range.
    ''' </summary>
    Public Structure udtPara基本
        Dim intGroup As Integer
        Dim blnWhereFlag As Boolean
        Dim lngFrom As Long
        Dim lngTo As Long
    End Structure
    Public Structure udtParaヒント
        Dim strHinto As String
    End Structure
    Public Structure udtPara取得
        Dim blnGetFlag As Boolean
        ''' <summary>
        ''' Multipliers used by sub加算: a row of this KBN adds intTotal4n times its value into the
        ''' TOTn_ columns when buffer 40+n is enabled.
        ''' </summary>
        Dim intTotal41 As Integer
        Dim intTotal42 As Integer
        Dim intTotal43 As Integer
        Dim intTotal44 As Integer
    End Structure
    Public Structure udtPara明細
        Dim blnGetFlag As Boolean
    End Structure
    Public Structure udtCd_SET
        Dim intCd As Integer
    End Structure

    ''' <summary>
    ''' Used for every aggregation command, so it must be open before the form is shown.
    ''' </summary>
    Public gcnnMate As OracleConnection
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    Public gblnFrmDisp As Boolean
    Public gintTanaDate As Integer
    Public gblnBumonZkubnNot2 As Boolean
    ''' <summary>
    ''' Set after aggregation to True when fnc集計 returned False, either because 中止 was pressed or
    ''' because a query failed.
    ''' </summary>
    Public gblnCancel As Boolean

    ''' <summary>
    ''' Array bounds match the largest keys used: 40 for mdic基本, 8 for the hint numbers, 53 for KBN,
    ''' and 11 for mdic明細.
    ''' </summary>
    Public gPara基本(40) As udtPara基本
    Public gParaヒント(8) As udtParaヒント
    Public gPara取得(53) As udtPara取得
    Public gPara明細(11) As udtPara明細
    Public gstrHINBANFrom As String
    Public gstrHINBANTo As String

    ''' <summary>
    ''' Unlike the other Free lists, the store selection is a plain Integer array.
    ''' </summary>
    Public mudtTENPO_SET() As Integer
    Public mintTENPO_Free_MAX As Integer
    Public mblnTenpoFree As Boolean
    Public mudtBUMON_SET() As udtCd_SET
    Public mintBUMON_Free_MAX As Integer
    Public mblnBumonFree As Boolean
    Public mudtSIIRE_SET() As udtCd_SET
    Public mintSIIRE_Free_MAX As Integer
    Public mblnSiireFree As Boolean
    Public mudtMAKER_SET() As udtCd_SET
    Public mintMAKER_Free_MAX As Integer
    Public mblnMakerFree As Boolean
    Public mudtKISETU_SET() As udtCd_SET
    Public mintKISETU_Free_MAX As Integer
    Public mblnKisetuFree As Boolean

    ''' <summary>
    ''' Replaced by a new table on each run of fnc集計.
    ''' </summary>
    Public gudtOutTable_1 As New DataTable

    '基本項目（条件・グループ）の列、明細項目の列
    Private ReadOnly mdic基本 As New Dictionary(Of Integer, String) From {
        {1, "YMD"}, {3, "TENPO"}, {4, "DBNRI"}, {5, "BUNRI"}, {6, "BUMON"}, {7, "SIIRE"}, {8, "MAKER"},
        {9, "CLASS"}, {10, "SYOHN"}, {11, "TANTO"}, {12, "TOKUI"}, {15, "REPORT"}, {19, "ITAKU"},
        {20, "REGI"}, {26, "HINBAN"}, {27, "COLOR"}, {28, "SAIZU"}, {29, "KISETU"}, {40, "SPAC"}}
    ''' <summary>
    ''' Detail item numbers mapped to key columns; these are added after the grouped base columns,
    ''' without the G prefix.
    ''' </summary>
    Private ReadOnly mdic明細 As New Dictionary(Of Integer, String) From {
        {1, "TENPO"}, {2, "DBNRI"}, {3, "BUNRI"}, {4, "SYOHN"}, {5, "YMD"}, {11, "HINBAN"}}
    '集計テーブル（ヒント番号・取得項目）、独自の出力列を持つ取得項目
    Private ReadOnly mstrテーブル() As String = {"ZAIZM", "SITZM", "IDOTZ", "URTZM"}
    ''' <summary>
    ''' Per table, the index in gParaヒント of the text placed right after SELECT, with 0 meaning none.
    ''' For example, SITZM uses gParaヒント(6).
    ''' </summary>
    Private ReadOnly mintヒント() As Integer = {0, 6, 8, 4}
    ''' <summary>
    ''' KBN numbers that may be read from each table, in the same order as mstrテーブル.
    ''' </summary>
    Private ReadOnly mint取得()() As Integer = {New Integer() {1, 27}, New Integer() {3, 11},
        New Integer() {7, 8, 9, 10, 12, 51, 53}, New Integer() {17, 18, 19, 20, 21, 22}}
    ''' <summary>
    ''' KBN values whose sums also go into their own prefixed columns. For example, KBN 3 rows add
    ''' into SIRALL_KOSU through SIRALL_UNEBIK.
    ''' </summary>
    Private ReadOnly mdic出力 As New Dictionary(Of Integer, String) From {
        {3, "SIRALL_"}, {51, "ZAI_R_"}, {19, "FUR_O_"}, {20, "URIALL_"}}
    ''' <summary>
    ''' The five columns summed in every query; each output prefix carries one column per name.
    ''' </summary>
    Private ReadOnly mstr数値() As String = {"KOSU", "DKEI", "UKEI", "URKEI", "UNEBIK"}

    Private WithEvents btn中止 As New Button With {.Text = "中止", .Location = New Point(110, 60), .Size = New Size(80, 28)}
    Private WithEvents tmr開始 As New System.Windows.Forms.Timer With {.Interval = 150}
    ''' <summary>
    ''' A maximum of 4 matches the four tables, and the bar advances once before each table is read.
    ''' </summary>
    Private pgb進捗 As New ProgressBar With {.Location = New Point(12, 32), .Size = New Size(276, 18), .Maximum = 4}
    ''' <summary>
    ''' Set by the 中止 button and checked before each table.
    ''' </summary>
    Private mblnStop As Boolean

    Public Sub New()
        Text = "集計中"
        ClientSize = New Size(300, 100)
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(New Label With {.Text = "集計中です。しばらくお待ちください。", .Location = New Point(12, 10), .AutoSize = True})
        Controls.Add(pgb進捗)
        Controls.Add(btn中止)
    End Sub

    'NEWパラメータのみクリア（gblnBumonZkubnNot2 はそのまま）
    Public Sub subPara_new()
        ' ReDim without Preserve sets every element back to its default.
        ReDim gPara基本(40), gParaヒント(8), gPara取得(53), gPara明細(11)
        For pintI As Integer = 0 To 40
            ' -1 means not grouped, so after a reset fnc集計 adds no G columns until a caller sets
            ' an order.
            gPara基本(pintI).intGroup = -1
        Next
        gstrHINBANFrom = "" : gstrHINBANTo = ""
        ' A bound of -1 gives empty arrays, so Take in fncFree works even before a selection is
        ' made.
        ReDim mudtTENPO_SET(-1), mudtBUMON_SET(-1), mudtSIIRE_SET(-1), mudtMAKER_SET(-1), mudtKISETU_SET(-1)
        mintTENPO_Free_MAX = 0 : mintBUMON_Free_MAX = 0 : mintSIIRE_Free_MAX = 0 : mintMAKER_Free_MAX = 0 : mintKISETU_Free_MAX = 0
        mblnTenpoFree = False : mblnBumonFree = False : mblnSiireFree = False : mblnMakerFree = False : mblnKisetuFree = False
    End Sub

    '表示後、少し待ってから集計（中止を押せるように）
    Private Sub Frm集計明細_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        mblnStop = False
        pgb進捗.Value = 0
        ' The work starts from a timer tick, so the dialog is painted before the long aggregation
        ' runs.
        tmr開始.Start()
    End Sub

    Private Sub btn中止_Click(sender As Object, e As EventArgs) Handles btn中止.Click
        mblnStop = True
    End Sub

    Private Sub tmr開始_Tick(sender As Object, e As EventArgs) Handles tmr開始.Tick
        ' Stopped first so the tick cannot fire again while fnc集計 runs.
        tmr開始.Stop()
        gblnCancel = Not fnc集計()
        ' Setting DialogResult ends the modal ShowDialog.
        Me.DialogResult = DialogResult.OK    'Close は他のモーダル画面にフォーカスがあると Mono で無視される
    End Sub

    '集計処理：テーブルごとに KBN 別の合計を読み、出力行（グループ＋明細）に加える
    Private Function fnc集計() As Boolean
        ' Key column names in output order: grouped base items sorted by intGroup, then the detail
        ' items. A column can appear twice if it is both grouped and a detail item.
        Dim pstrKey As New List(Of String)      '出力行のキー列
        Dim pdic行 As New Dictionary(Of String, DataRow)
        Dim pstrSQL As String = ""

        gudtOutTable_1 = New DataTable
        ' For example, TENPO with group 0 and BUMON with group 1 give the columns GTENPO and
        ' GBUMON, in that order.
        For Each pintN As Integer In mdic基本.Keys.Where(Function(n) gPara基本(n).intGroup >= 0).OrderBy(Function(n) gPara基本(n).intGroup)
            pstrKey.Add(mdic基本(pintN))
            gudtOutTable_1.Columns.Add("G" & mdic基本(pintN), If(pintN = 26, GetType(String), GetType(Long)))
        Next
        For Each pintN As Integer In mdic明細.Keys.Where(Function(n) gPara明細(n).blnGetFlag)
            pstrKey.Add(mdic明細(pintN))
            gudtOutTable_1.Columns.Add(mdic明細(pintN), If(pintN = 11, GetType(String), GetType(Long)))
        Next
        ' Eight prefixes times five measures give 40 Decimal columns. Their default of 0 lets +=
        ' work on newly added rows.
        For Each pstrPre As String In {"TOT1_", "TOT2_", "TOT3_", "TOT4_", "SIRALL_", "URIALL_", "ZAI_R_", "FUR_O_"}
            For Each pstr数値 As String In mstr数値
                gudtOutTable_1.Columns.Add(pstrPre & pstr数値, GetType(Decimal)).DefaultValue = 0D
            Next
        Next
        gudtOutTable_1.Columns.Add("YOS_B_ZAIKO", GetType(Decimal)).DefaultValue = 0D

        Try
            For pintT As Integer = 0 To 3
                ' DoEvents lets a click on 中止 be handled. A query already running still finishes,
                ' because the flag is checked only between tables.
                pgb進捗.Value = pintT
                Application.DoEvents()
                If mblnStop Then Return False
                ' Only KBN values whose get flag is set are queried, and a table with none is
                ' skipped.
                Dim pint取得 = mint取得(pintT).Where(Function(n) gPara取得(n).blnGetFlag).ToArray
                If pint取得.Length = 0 Then Continue For

                Using pcmd As New OracleCommand("", gcnnMate)
                    ' For example, table 3 with KBN 17 and 20 and key TENPO gives: SELECT hint
                    ' KBN, TENPO, SUM(KOSU) AS KOSU, … FROM URTZM T WHERE KAISYA = :KAISYA AND KBN
                    ' IN (:K17, :K20) plus the conditions, GROUP BY KBN, TENPO. Distinct removes
                    ' duplicate key columns from the SQL.
                    pstrSQL = "SELECT " & If(mintヒント(pintT) > 0, gParaヒント(mintヒント(pintT)).strHinto, "") &
                        " KBN" & String.Concat(pstrKey.Distinct.Select(Function(c) ", " & c)) &
                        String.Concat(mstr数値.Select(Function(c) ", SUM(" & c & ") AS " & c)) &
                        " FROM " & mstrテーブル(pintT) & " T WHERE KAISYA = :KAISYA AND KBN IN (" &
                        String.Join(", ", pint取得.Select(Function(n) ":K" & n)) & ")" & fnc条件(pcmd) &
                        " GROUP BY KBN" & String.Concat(pstrKey.Distinct.Select(Function(c) ", " & c))
                    pcmd.CommandText = pstrSQL
                    pcmd.Parameters.Add(New OracleParameter("KAISYA", gintIni会社))
                    For Each pintN As Integer In pint取得
                        pcmd.Parameters.Add(New OracleParameter("K" & pintN, pintN))
                    Next

                    Using prdr As OracleDataReader = pcmd.ExecuteReader()
                        While prdr.Read()
                            ' Read by name, so a key column listed twice in pstrKey fills both
                            ' output columns with the same value.
                            Dim pobjKey = pstrKey.Select(Function(c) prdr(c)).ToArray
                            ' Rows with the same key values merge into one output row, whatever
                            ' their KBN or source table.
                            Dim pstrWk As String = String.Join(vbTab, pobjKey)
                            If Not pdic行.ContainsKey(pstrWk) Then
                                ' The object array fills the key columns in order, and the measure
                                ' columns take their default of 0.
                                pdic行(pstrWk) = gudtOutTable_1.Rows.Add(pobjKey)
                            End If
                            sub加算(pdic行(pstrWk), prdr("KBN"), prdr)
                        End While
                    End Using
                End Using
            Next
        Catch ex As Exception
            ' The last SQL built is logged, and the False result makes gblnCancel True.
            gobjCommDB.psbログ出力ERR(gstrPGMID, pstrSQL, ex)
            Return False
        End Try
        Return True
    End Function

    '取得項目 pintN の数値を、独自の出力列と集計バッファ（41～44）へ
    Private Sub sub加算(ByVal prow As DataRow, ByVal pintN As Integer, ByVal prdr As OracleDataReader)
        With gPara取得(pintN)
            For Each pstr数値 As String In mstr数値
                ' A null sum counts as 0.
                Dim pdecWk As Decimal = If(IsDBNull(prdr(pstr数値)), 0D, prdr(pstr数値))
                If mdic出力.ContainsKey(pintN) Then prow(mdic出力(pintN) & pstr数値) += pdecWk
                ' The UKEI of KBN 27 also goes into YOS_B_ZAIKO.
                If pintN = 27 And pstr数値 = "UKEI" Then prow("YOS_B_ZAIKO") += pdecWk
                ' For example, with buffer 2 enabled and intTotal42 = -1 for this KBN, a KOSU of 5
                ' subtracts 5 from TOT2_KOSU.
                For pintB As Integer = 1 To 4
                    If gPara取得(40 + pintB).blnGetFlag Then
                        prow("TOT" & pintB & "_" & pstr数値) += Choose(pintB, .intTotal41, .intTotal42, .intTotal43, .intTotal44) * pdecWk
                    End If
                Next
            Next
        End With
    End Sub

    'WHERE 条件（範囲・Free項目・部門Z区分）
    Private Function fnc条件(ByVal pcmd As OracleCommand) As String
        Dim pstrWhere As String = ""
        ' Each flagged base item adds one condition: an IN list when fncFree returns a selection,
        ' otherwise a BETWEEN range.
        For Each pintN As Integer In mdic基本.Keys.Where(Function(n) gPara基本(n).blnWhereFlag)
            Dim pintCd() As Integer = fncFree(pintN)
            If pintCd IsNot Nothing Then
                ' An empty selection adds 1 = 0, so the table returns no rows. Stores 5 and 9 give
                ' TENPO IN (:S3_0, :S3_1).
                pstrWhere &= " AND " & If(pintCd.Length = 0, "1 = 0", mdic基本(pintN) & " IN (" &
                    String.Join(", ", pintCd.Select(Function(c, i) ":S" & pintN & "_" & i)) & ")")
                For pintI As Integer = 0 To pintCd.Length - 1
                    pcmd.Parameters.Add(New OracleParameter("S" & pintN & "_" & pintI, pintCd(pintI)))
                Next
            Else
                pstrWhere &= " AND " & mdic基本(pintN) & " BETWEEN :F" & pintN & " AND :T" & pintN
                ' HINBAN uses the string bounds and every other item uses its Long range; CObj
                ' gives the If expression an Object type.
                pcmd.Parameters.Add(New OracleParameter("F" & pintN, If(pintN = 26, CObj(gstrHINBANFrom), gPara基本(pintN).lngFrom)))
                pcmd.Parameters.Add(New OracleParameter("T" & pintN, If(pintN = 26, CObj(gstrHINBANTo), gPara基本(pintN).lngTo)))
            End If
        Next
        If gblnBumonZkubnNot2 Then
            ' Drops rows whose BUMON record has ZKUBN 2, reusing the :KAISYA bind variable.
            pstrWhere &= " AND NOT EXISTS (SELECT 1 FROM BUMON B WHERE B.KAISYA = :KAISYA AND B.CD = T.BUMON AND B.ZKUBN = 2)"
        End If
        Return pstrWhere
    End Function

    'Free項目の選択コード（Free でなければ Nothing）
    Private Function fncFree(ByVal pintN As Integer) As Integer()
        Select Case pintN
            ' Only the first Max entries count, even when the array is longer. A Free flag that is
            ' off returns Nothing, which selects the range condition.
            Case 3 : If mblnTenpoFree Then Return mudtTENPO_SET.Take(mintTENPO_Free_MAX).ToArray
            Case 6 : If mblnBumonFree Then Return mudtBUMON_SET.Take(mintBUMON_Free_MAX).Select(Function(s) s.intCd).ToArray
            Case 7 : If mblnSiireFree Then Return mudtSIIRE_SET.Take(mintSIIRE_Free_MAX).Select(Function(s) s.intCd).ToArray
            Case 8 : If mblnMakerFree Then Return mudtMAKER_SET.Take(mintMAKER_Free_MAX).Select(Function(s) s.intCd).ToArray
            Case 29 : If mblnKisetuFree Then Return mudtKISETU_SET.Take(mintKISETU_Free_MAX).Select(Function(s) s.intCd).ToArray
        End Select
        Return Nothing
    End Function
End Class
