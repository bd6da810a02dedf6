' Collects stock figures for a stock report by running a modal aggregation form several times and
' merging each result into the shared table gdtbMain. subプリント実行処理 is the entry point. It reads the
' options on gFrmプリント範囲, works out the date range into mlngDate_S and mlngDate_E, and may pre-fill
' gdtbMain with every store, major category and season combination. It then runs the fetch
' functions in a fixed order and stops at the first one the user cancels. Each fetch sets flags on
' gFrm集計明細, shows it, and on success passes the output to subdtbData_To_dtbMain_Syori with its own
' mode number. The range subs copy checked codes from the selection forms into gFrm集計明細 as free
' WHERE lists.
Imports System.Data.OleDb
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports Oracle.DataAccess.Client
Imports Oracle.DataAccess.Types

Partial Public Class mFrmH2432MT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds one string per screen setting: names, title, store, date forms, category levels,
    ''' supplier, maker, item, customer, staff, season, radio and check states, four report header
    ''' lines and the printer.
    ''' </summary>
    Structure XmlData
        ''/** XML用構造 02.02.26 ADD START **/
        Dim Xml名称 As String
        Dim Xmlタイトル As String  '' 20.06.29 ADD
        Dim Xml店舗 As String
        Dim Xml年月 As String
        Dim Xml日付 As String
        Dim Xml大分類 As String
        Dim Xml分類 As String
        Dim Xml部門 As String
        Dim Xml仕入先 As String
        Dim Xmlメーカー As String
        Dim Xml商品 As String ''01.12.05 ADD
        Dim Xml得意先 As String ''01.12.05 ADD
        Dim Xml担当者 As String ''01.12.11 ADD
        Dim Xmlクラス As String ''02.05.20 ADD
        Dim Xml委託 As String ''02.06.27 ADD
        Dim Xmlレポート As String ''07.04.02 ADD
        Dim Xmlレジ As String 'H16/04/07
        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String
        Dim Xml年月日 As String
        Dim Xml年月日２ As String
        Dim Xml年月日３ As String
        Dim Xml年月日４ As String
        Dim Xmlラジオ3 As String
        Dim Xmlチェック1 As String
        Dim Xmlチェック2 As String
        Dim Xmlラジオ1 As String
        Dim Xmlラジオ2 As String
        Dim Xml帳票ヘッダーA As String
        Dim Xml帳票ヘッダーB As String
        Dim Xml帳票ヘッダーC As String
        Dim Xml帳票ヘッダーD As String
        Dim Xmlプリンター As String
    End Structure
    ''/** XML用構造 02.02.26 ADD END **/

#Region " プリント範囲画面関連情報 "
    ''' <summary>
    ''' 部門 範囲 ===> 集計明細 設定
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub sub部門_範囲_To_集計()

        ' Copies only the checked department codes from the department selection form into
        ' gFrm集計明細 as a packed list, and sets both the department WHERE flag (basic item 6) and
        ' the free-list flag. The target array is emptied first. pintWk is the last filled index,
        ' so mintBUMON_Free_MAX always equals the number of copied codes. With five departments
        ' where entries 1 and 3 are checked, the array ends with two elements and the count is 2.
        ' If nothing is checked, the array stays empty with a count of 0, but both flags are still
        ' True.
        Dim pintLoopCnt As Integer
        Dim pintMax As Integer
        Dim pintWk As Integer

        pintMax = gFrmプリント範囲.gFrm部門選択.mintBumon_Max

        With gFrm集計明細   '集計明細
            pintWk = -1
            '部門条件(From..To)
            .gPara基本(6).blnWhereFlag = True
            'Free項目 - WHERE部門条件
            ReDim .mudtBUMON_SET(-1)
            .mintBUMON_Free_MAX = 0
            .mblnBumonFree = True    'Free項目 - WHERE部門条件
            For pintLoopCnt = 0 To pintMax - 1
                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(pintLoopCnt).blnBSEL = True Then 'SEL条件

                    pintWk = pintWk + 1
                    .mintBUMON_Free_MAX = pintWk + 1
                    ' ReDim Preserve grows the array by one element per checked entry and keeps
                    ' the codes already copied, in the order they appear on the selection form.
                    ReDim Preserve .mudtBUMON_SET(pintWk)
                    .mudtBUMON_SET(pintWk).intCd = _
                    gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(pintLoopCnt).intCd

                End If
            Next

        End With
    End Sub

    ''' <summary>
    ''' 仕入先 範囲 ===> 集計明細 設定
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub sub仕入先_範囲_To_集計()

        ' Uses the same packing as the department version, but for supplier codes, basic item 7
        ' and the supplier free-list fields; an empty selection likewise leaves the flags True
        ' with a count of 0.
        Dim pintLoopCnt As Integer
        Dim pintMax As Integer
        Dim pintWk As Integer

        pintMax = gFrmプリント範囲.gFrm仕入選択.mintSiire_Max

        With gFrm集計明細   '集計明細
            pintWk = -1
            '仕入条件(From..To)
            .gPara基本(7).blnWhereFlag = True
            'Free項目 - WHERE仕入先条件
            ReDim .mudtSIIRE_SET(-1)
            .mintSIIRE_Free_MAX = 0
            .mblnSiireFree = True    'Free項目 - WHERE仕入先条件
            For pintLoopCnt = 0 To pintMax - 1
                If gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(pintLoopCnt).blnSEL = True Then 'SEL条件

                    pintWk = pintWk + 1
                    .mintSIIRE_Free_MAX = pintWk + 1
                    ReDim Preserve .mudtSIIRE_SET(pintWk)
                    .mudtSIIRE_SET(pintWk).intCd = _
                    gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(pintLoopCnt).intCd

                End If
            Next

        End With
    End Sub

    ''' <summary>
    ''' メーカー 範囲 ===> 集計明細 設定
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub subメーカー_範囲_To_集計()

        ' Uses the same packing for maker codes, driven by basic item 8 and the maker free-list
        ' fields.
        Dim pintLoopCnt As Integer
        Dim pintMax As Integer
        Dim pintWk As Integer

        pintMax = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max

        With gFrm集計明細   '集計明細
            pintWk = -1
            'メーカー条件(From..To)
            .gPara基本(8).blnWhereFlag = True
            'Free項目 - WHEREメーカー条件
            ReDim .mudtMAKER_SET(-1)
            .mintMAKER_Free_MAX = 0
            .mblnMakerFree = True    'Free項目 - WHEREメーカー条件
            For pintLoopCnt = 0 To pintMax - 1
                If gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(pintLoopCnt).blnSEL = True Then 'SEL条件

                    pintWk = pintWk + 1
                    .mintMAKER_Free_MAX = pintWk + 1
                    ReDim Preserve .mudtMAKER_SET(pintWk)
                    .mudtMAKER_SET(pintWk).intCd = _
                    gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(pintLoopCnt).intCd

                End If
            Next

        End With
    End Sub

    ''' <summary>
    ''' 季節 範囲 ===> 集計明細 設定
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub sub季節_範囲_To_集計()

        ' Uses the same packing for season codes, driven by basic item 29 and the season free-list
        ' fields.
        Dim pintLoopCnt As Integer
        Dim pintMax As Integer
        Dim pintWk As Integer

        pintMax = gFrmプリント範囲.gFrm季節選択.mintKisetu_Max

        With gFrm集計明細   '集計明細
            pintWk = -1
            '季節条件(From..To)
            .gPara基本(29).blnWhereFlag = True
            'Free項目 - WHERE季節条件
            ReDim .mudtKISETU_SET(-1)
            .mintKISETU_Free_MAX = 0
            .mblnKisetuFree = True    'Free項目 - WHERE季節条件
            For pintLoopCnt = 0 To pintMax - 1
                If gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(pintLoopCnt).blnSEL = True Then

                    pintWk = pintWk + 1
                    .mintKISETU_Free_MAX = pintWk + 1
                    ReDim Preserve .mudtKISETU_SET(pintWk)
                    .mudtKISETU_SET(pintWk).intCd = _
                    gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(pintLoopCnt).intCd

                End If
            Next


        End With
    End Sub
#End Region

#Region "   在庫取得処理 "
    ''' <summary>
    ''' 初期在庫取得処理
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Fnc初期在庫取得() As Boolean

        ' Fetches opening stock and returns True unless the user cancels the aggregation form; the
        ' caller relies on this result to skip every later stage.
        Fnc初期在庫取得 = True

        '共通項目設定
        Call sub集計明細_共通項目作成()


        ' The common items are prepared first, so the settings below are layered on top of them;
        ' the department-Not2 switch is copied from this form's global.
        With gFrm集計明細

            .gblnBumonZkubnNot2 = gblnBumonZkubnNot2

            ' From and To are both mlngDate_S, so the opening figures cover only the first day of
            ' the range.
            .gPara基本(1).blnWhereFlag = True   '日付(from..to)
            .gPara基本(1).lngFrom = mlngDate_S  '日付(from)
            .gPara基本(1).lngTo = mlngDate_S    '日付(to)

            .gPara取得(41).blnGetFlag = True    '大分類（コード）
            .gPara取得(1).blnGetFlag = True       '初在・庫数
            .gPara取得(1).intTotal41 = 1    '集計バッファ（大分類ｺｰﾄﾞ）
            ' Outbound quantities (items 7 to 10) carry +1 and inbound ones (items 11 and 12)
            ' carry -1 in their intTotal41 setting, so the two directions enter that buffer with
            ' opposite signs.
            .gPara取得(7).blnGetFlag = True       '出庫・数 振出
            .gPara取得(7).intTotal41 = 1    '集計バッファ（大分類ｺｰﾄﾞ）
            .gPara取得(8).blnGetFlag = True       '出庫・数 不良
            .gPara取得(8).intTotal41 = 1    '集計バッファ（大分類ｺｰﾄﾞ）
            .gPara取得(9).blnGetFlag = True       '出庫・数 他部返品
            .gPara取得(9).intTotal41 = 1    '集計バッファ（大分類ｺｰﾄﾞ）
            .gPara取得(10).blnGetFlag = True       '出庫・数 他店出荷
            .gPara取得(10).intTotal41 = 1    '集計バッファ（大分類ｺｰﾄﾞ）
            .gPara取得(11).blnGetFlag = True       '入庫・数 受入
            .gPara取得(11).intTotal41 = -1    '集計バッファ（大分類ｺｰﾄﾞ）
            .gPara取得(12).blnGetFlag = True       '入庫・数 他店受入
            .gPara取得(12).intTotal41 = -1    '集計バッファ（大分類ｺｰﾄﾞ）

            .gPara明細(1).blnGetFlag = True     '店舗
            .gPara明細(2).blnGetFlag = True     '大分類
            .gPara明細(3).blnGetFlag = True     '分類
        End With


        ' ShowDialog blocks until the aggregation form closes. Its gblnCancel then decides between
        ' merging the rows as mode 1 and returning False.
        gFrm集計明細.ShowDialog()
        If gFrm集計明細.gblnCancel = False Then
            mdecRec_Cnt = mdecRec_Cnt + gFrm集計明細.gudtOutTable_1.Rows.Count
            Call subdtbData_To_dtbMain_Syori(1)
        Else
            Fnc初期在庫取得 = False
        End If


    End Function
    ''' <summary>
    ''' 期間在庫取得処理
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Fnc期間在庫取得() As Boolean

        ' Fetches movements over the whole range mlngDate_S to mlngDate_E, grouped down to code
        ' and subcode, and merges them as mode 2; it returns False only on cancel.
        Fnc期間在庫取得 = True

        '共通項目設定
        Call sub集計明細_共通項目作成()


        With gFrm集計明細

            .gPara基本(1).blnWhereFlag = True   '日付(from..to)
            .gPara基本(1).lngFrom = mlngDate_S  '日付(from)
            .gPara基本(1).lngTo = mlngDate_E    '日付(to)

            .gPara取得(41).blnGetFlag = True    '大分類（コード）
            .gPara取得(42).blnGetFlag = True      '集計バッファ（大分類ｺｰﾄﾞTO分類ｺｰﾄﾞ）
            .gPara取得(43).blnGetFlag = True      '集計バッファ（分類ｺｰﾄﾞ）
            .gPara取得(44).blnGetFlag = True    '集計バッファ（分類ｺｰﾄﾞ）
            .gPara取得(53).blnGetFlag = True    '出庫・数 他店返品 追加 2003/09/12
            .gPara取得(51).blnGetFlag = True    '入庫・数　ロス
            .gPara取得(3).blnGetFlag = True       '入庫・数　戻入
            .gPara取得(18).blnGetFlag = True       '出庫・数　廃却
            ' Each movement is routed to one buffer. Disposal and marked-price sales go to 41,
            ' returns and marked-price returns to 42, sales to 43, and marked-price sales returns
            ' to 44. Items 53, 51 and 3 are fetched with no buffer setting here.
            .gPara取得(18).intTotal41 = 1        '廃却数－仮在庫数
            .gPara取得(20).blnGetFlag = True       '出庫・数　売上
            .gPara取得(20).intTotal43 = 1        '売上数－職入在庫数
            .gPara取得(22).blnGetFlag = True       '出庫・数　上代売上
            .gPara取得(22).intTotal41 = 1        '上代売上数－仮在庫数
            .gPara取得(17).blnGetFlag = True       '入庫・数　返品
            .gPara取得(17).intTotal42 = 1        '返品数－職入在庫数
            .gPara取得(19).blnGetFlag = True       '入庫・数  上代売上返品
            .gPara取得(19).intTotal44 = 1        '上代売上返品数－職入在庫数
            .gPara取得(21).blnGetFlag = True       '入庫・数  返品　上代返品
            .gPara取得(21).intTotal42 = 1        '上代返品数－職入在庫数

            .gPara明細(1).blnGetFlag = True        '店舗
            .gPara明細(2).blnGetFlag = True        '大分類
            .gPara明細(3).blnGetFlag = True        '分類
            .gPara明細(4).blnGetFlag = True        'コード
            .gPara明細(11).blnGetFlag = True        'サブコード
        End With


        gFrm集計明細.ShowDialog()
        If gFrm集計明細.gblnCancel = False Then
            mdecRec_Cnt = mdecRec_Cnt + gFrm集計明細.gudtOutTable_1.Rows.Count
            Call subdtbData_To_dtbMain_Syori(2)
        Else
            Fnc期間在庫取得 = False
        End If

    End Function

    ''' <summary>
    ''' 在庫予算取得処理
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Fnc在庫予算取得() As Boolean

        ' Fetches the stock budget amount (item 27) for the end date only, grouped by date, and
        ' merges it as mode 3.
        Fnc在庫予算取得 = True

        '共通項目設定
        Call sub集計明細_共通項目作成()


        With gFrm集計明細


            .gPara基本(1).blnWhereFlag = True   '日付(from..to)
            .gPara基本(1).lngFrom = mlngDate_E  '日付(from)
            .gPara基本(1).lngTo = mlngDate_E    '日付(to)

            .gPara取得(27).blnGetFlag = True        '在庫予算額

            .gPara明細(5).blnGetFlag = True            '日付

        End With


        gFrm集計明細.ShowDialog()
        If gFrm集計明細.gblnCancel = False Then
            mdecRec_Cnt = mdecRec_Cnt + gFrm集計明細.gudtOutTable_1.Rows.Count
            Call subdtbData_To_dtbMain_Syori(3)
        Else
            Fnc在庫予算取得 = False
        End If

    End Function

    ''' <summary>
    ''' 期間在庫取得処理
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Fnc期間在庫取得ZkubnNot2() As Boolean

        ' Runs a variant of the period fetch. It sets gblnBumonZkubnNot2 on the form to True
        ' whatever this form's global holds, and sends every movement it requests to buffer 41
        ' with +1 instead of spreading them over buffers 41 to 44. It groups by store, categories
        ' and code, without subcode, and merges as mode 4.
        Fnc期間在庫取得ZkubnNot2 = True

        '共通項目設定
        Call sub集計明細_共通項目作成()


        With gFrm集計明細

            .gblnBumonZkubnNot2 = True
            .gPara基本(1).blnWhereFlag = True   '日付(from..to)
            .gPara基本(1).lngFrom = mlngDate_S  '日付(from)
            .gPara基本(1).lngTo = mlngDate_E    '日付(to)

            .gPara取得(41).blnGetFlag = True    '大分類（コード）
            .gPara取得(53).blnGetFlag = True    '集計バッファ（大分類ｺｰﾄﾞTO分類ｺｰﾄﾞ）
            .gPara取得(53).intTotal41 = 1        '出庫数（他店返品)
            .gPara取得(51).blnGetFlag = True    '集計バッファ（分類ｺｰﾄﾞ）
            .gPara取得(3).blnGetFlag = True       '入庫・数　戻入
            .gPara取得(3).intTotal41 = 1        '戻入数－仮在庫数
            .gPara取得(18).blnGetFlag = True       '出庫・数　廃却
            .gPara取得(18).intTotal41 = 1        '廃却数－仮在庫数
            .gPara取得(20).blnGetFlag = True       '出庫・数　売上
            .gPara取得(20).intTotal41 = 1        '売上数－仮在庫数
            .gPara取得(22).blnGetFlag = True       '出庫・数　上代売上
            .gPara取得(22).intTotal41 = 1        '上代売上数－仮在庫数
            .gPara取得(17).blnGetFlag = True       '入庫・数　返品
            .gPara取得(17).intTotal41 = 1        '返品数－仮在庫数
            .gPara取得(19).blnGetFlag = True       '入庫・数  上代売上返品
            .gPara取得(19).intTotal41 = 1        '上代売上返品数－仮在庫数
            .gPara取得(21).blnGetFlag = True       '入庫・数  返品　上代返品
            .gPara取得(21).intTotal41 = 1        '上代返品数－仮在庫数

            .gPara明細(1).blnGetFlag = True        '店舗
            .gPara明細(2).blnGetFlag = True        '大分類
            .gPara明細(3).blnGetFlag = True        '分類
            .gPara明細(4).blnGetFlag = True        'コード
        End With


        gFrm集計明細.ShowDialog()
        If gFrm集計明細.gblnCancel = False Then
            mdecRec_Cnt = mdecRec_Cnt + gFrm集計明細.gudtOutTable_1.Rows.Count
            Call subdtbData_To_dtbMain_Syori(4)
        Else
            Fnc期間在庫取得ZkubnNot2 = False
        End If

    End Function

    ''' <summary>
    ''' 移動格下情報取得処理
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Fnc移動格下取得() As Boolean

        ' Fetches markdown figures for the range, reading item 19 as the markdown adjustment
        ' count, and merges them as mode 5. Its row count is not added to mdecRec_Cnt, so these
        ' rows on their own never prevent the zero-record message.
        Fnc移動格下取得 = True

        '共通項目設定
        Call sub集計明細_共通項目作成()


        With gFrm集計明細


            .gPara基本(1).blnWhereFlag = True   '日付(from..to)
            .gPara基本(1).lngFrom = mlngDate_S  '日付(from)
            .gPara基本(1).lngTo = mlngDate_E    '日付(to)
            ' SPAC From and To are both 0, which limits the rows to SPAC value 0.
            .gPara基本(40).blnWhereFlag = True  'SPAC(from..to)
            .gPara基本(40).lngFrom = 0        'SPAC(from)
            .gPara基本(40).lngTo = 0      'SPAC(to)

            .gPara取得(19).blnGetFlag = True        '返品数　上代売上返品　→　在庫調整数　格下

            .gPara明細(1).blnGetFlag = True        '店舗
            .gPara明細(2).blnGetFlag = True        '大分類
            .gPara明細(3).blnGetFlag = True        '分類

        End With


        gFrm集計明細.ShowDialog()
        If gFrm集計明細.gblnCancel = False Then
            Call subdtbData_To_dtbMain_Syori(5)
        Else
            Fnc移動格下取得 = False
        End If


    End Function

#End Region

#Region "   メーターテーブル設定処理    "
    '--------------------------------------------------------------------------------
    '   処理概要：プリント実行処理
    '   関 数 名：subプリント実行処理
    '   作 成 日：00/xx/xx
    '   備    考：
    '--------------------------------------------------------------------------------
    Private Sub subプリント実行処理()
        Dim pblnFlag As Boolean
        Dim pintLoopCnt As Integer
        Dim pdtrRow As DataRow
        Dim pstrSortKey As String = ""
        Dim pdtbSort_Table As Data.DataTable
        Dim pdtvDataView As DataView
        Dim pdtvRowView As DataRowView

        ' Runs one full fetch for a print request in stages, and each stage runs only if every
        ' earlier one returned True.
        pblnFlag = True

        With gFrmプリント範囲
            ' The progress bar gets a maximum of 8 and moves one step per stage below. It is reset
            ' to 0 at the end on every path.
            .CntFP.mcntFPintPbar(0) = 8
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)         ' Progress Bar 設定

            With gobjCommDB
                If .FncGET_MSG(37, 37) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)   ' ANS_PRG 設定

            gblnItemTenpo = gFrmプリント範囲.chk1_1.Checked '
            gblnAllTenpo = gFrmプリント範囲.chk1_2.Checked

            gblnNotZeroOutput = gFrmプリント範囲.chk2_2.Checked

            ' Season output is honoured only when check-box item 2 is enabled in the settings;
            ' otherwise it is forced off, whatever the box shows.
            If gudtチェックボックス項目Data(2).mblnchkNm1Flag = True Then
                gblnKisetuOutput = gFrmプリント範囲.chk2_1.Checked
            Else
                gblnKisetuOutput = False
            End If

            ' gdtbMain is cleared before any fetch so that figures from an earlier run never carry
            ' over.
            Call gdtbMain.Clear()    'メンバテーブルＣｌｅａｒ 

            With gobj日付管理
                .mint週開始 = gintIni週開始曜日
                .mint期首 = gint期首
                .mint締日 = gint締日
                ' Slashes are removed from the typed yyyy/mm/dd text to give a yyyymmdd number.
                ' The date object then derives the month and year ranges used below.
                .mintStartDate = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
                .mintEndDate = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")

                Call .Fnc日付範囲取得()             'カレンダーか？
                Call .Fnc年月範囲取得()
            End With

            mdecRec_Cnt = 0

            '日編集
            Select Case gintRbnFlag2
                ' Radio value 3 takes the month range, 5 the year range and 6 the two typed dates.
                ' Any other value leaves mlngDate_S and mlngDate_E unchanged.
                Case 3
                    mlngDate_S = gobj日付管理.mintStart月日付
                    mlngDate_E = gobj日付管理.mintEnd月日付
                Case 5
                    mlngDate_S = gobj日付管理.mintStart年日付
                    mlngDate_E = gobj日付管理.mintEnd年日付
                Case 6
                    mlngDate_S = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
                    mlngDate_E = Replace(gFrmプリント範囲.txt日付To.Text, "/", "")
            End Select

            ' When zero rows are not suppressed, gdtbMain is pre-filled with every combination, so
            ' combinations with no movement still get a row. Otherwise it holds only the rows the
            ' merges create.
            If gblnNotZeroOutput = False Then

                Call subメインテーブル初期設定()  'メンバテーブルＣｌｅａｒ '' 02.10.19 ADD

            End If

            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)         ' Progress Bar 設定
            ' A cancel at any dialog returns False, and the remaining fetches, the sort and the
            ' zero-record check are then all skipped.
            pblnFlag = Fnc初期在庫取得()

            If pblnFlag = True Then
                .CntFP.mcntFPintPbar(1) = 3
                .CntFP.cntsubFP_Disp(6)         ' Progress Bar 設定
                pblnFlag = Fnc期間在庫取得()
            End If

            If pblnFlag = True Then
                .CntFP.mcntFPintPbar(1) = 4
                .CntFP.cntsubFP_Disp(6)         ' Progress Bar 設定
                pblnFlag = Fnc在庫予算取得()
            End If


            If pblnFlag = True Then
                .CntFP.mcntFPintPbar(1) = 5
                .CntFP.cntsubFP_Disp(6)         ' Progress Bar 設定
                pblnFlag = Fnc移動格下取得()
            End If

            If pblnFlag = True Then
                ' Before the Not2 pass, each row's ending stock columns are seeded from its
                ' SZAI_TA values and the ZAI_R counts are zeroed; EZAI_TY_URKEI also takes
                ' SZAI_TA_UKEI. Only this seeding and progress step 6 depend on the flag. The Not2
                ' fetch below runs whenever the earlier stages succeeded.
                If gblnBumonZkubnNot2 = True Then
                    .CntFP.mcntFPintPbar(1) = 6
                    .CntFP.cntsubFP_Disp(6)         ' Progress Bar 設定
                    For pintLoopCnt = 0 To gdtbMain.Rows.Count - 1
                        pdtrRow = gdtbMain.Rows(pintLoopCnt)
                        pdtrRow.Item("EZAI_TY_KOSU") = pdtrRow.Item("SZAI_TA_KOSU")
                        pdtrRow.Item("EZAI_TY_DKEI") = pdtrRow.Item("SZAI_TA_DKEI")
                        pdtrRow.Item("EZAI_TY_UKEI") = pdtrRow.Item("SZAI_TA_UKEI")
                        pdtrRow.Item("EZAI_TY_URKEI") = pdtrRow.Item("SZAI_TA_UKEI")
                        pdtrRow.Item("ZAI_R_KOSU") = 0
                        pdtrRow.Item("ZAI_R_DKEI") = 0
                        pdtrRow.Item("ZAI_R_UKEI") = 0
                    Next
                End If

                pblnFlag = Fnc期間在庫取得ZkubnNot2()
            End If
            If pblnFlag = True Then
                .CntFP.mcntFPintPbar(1) = 7
                .CntFP.cntsubFP_Disp(6)         ' Progress Bar 設定

                '各々のテーブルをソートする
                pdtvDataView = gdtbMain.DefaultView
                ' Clone copies only the column layout. Rows are imported in the DefaultView sort
                ' order, and the clone then replaces gdtbMain. Later readers therefore see rows
                ' ordered by store and major category, plus season when season output is on.
                pdtbSort_Table = gdtbMain.Clone

                If gblnKisetuOutput = True Then
                    pstrSortKey = "TENPO , DBNRI , KISETU "
                Else
                    pstrSortKey = "TENPO , DBNRI "
                End If


                pdtvDataView.Sort = pstrSortKey

                For Each pdtvRowView In pdtvDataView
                    pdtbSort_Table.ImportRow(pdtvRowView.Row)
                Next

                gdtbMain.Clear()
                gdtbMain = pdtbSort_Table

                .CntFP.mcntFPintPbar(1) = 8
                .CntFP.cntsubFP_Disp(6)         ' Progress Bar 設定

                .CntFP.mcntFPstrMsg = ""
                .CntFP.cntsubFP_Disp(5)   ' ANS_PRG 設定

                ' mdecRec_Cnt sums the rows returned by the first four fetches. When it is zero,
                ' message 15 is shown and focus returns to the store From box, or to the date From
                ' box if the store box is disabled.
                If mdecRec_Cnt = 0 Then

                    With gobjCommDB
                        If .FncGET_MSG(15, 15) = True Then
                            MsgBox(.mstrMsg_1)
                        End If
                    End With
                    If .txt店舗From.Enabled = True Then
                        .txt店舗From.Focus()
                    Else
                        .txt日付From.Focus()
                    End If

                    .CntFP.mcntFPintPbar(1) = 0
                    .CntFP.cntsubFP_Disp(6)         ' Progress Bar 設定

                End If

            Else
                '日付エラーで処理中止時に 　０件メッセージを出さないための処理
            End If
            ' These resets also run after a cancel, so the progress bar and message area never
            ' stay in a mid-run state.
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)         ' Progress Bar 設定

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)   ' ANS_PRG 設定
        End With

    End Sub

    '↓↓2014/07/14 ADD START
    Private Sub subメインテーブル初期設定()

        ' Fills gdtbMain with one empty row per store, major category and, when season output is
        ' on, season code from the master tables, so the later merges find a row for each. Stores
        ' come from the typed range when gintIni処理店舗 is 99999, and otherwise only from the From
        ' store. For example, stores 1 to 3 and major categories 10 to 11 give six rows. If the
        ' all-stores option is also checked, two more rows with TENPO 99999 are added by UNION
        ' ALL.
        Dim pstrSQL As String
        Dim pODBCcmdDB As OracleCommand
        Dim pODBCrdr As OracleDataReader = Nothing
        Dim pintSTen As Integer       '店舗(From)
        Dim pintETen As Integer       '店舗(To)
        Dim pintSDBN As Integer       '大分類(From)
        Dim pintEDBN As Integer       '大分類(To)

        pstrSQL = ""

        'コマンド生成
        pODBCcmdDB = New OracleCommand


        With gFrmプリント範囲
            '前画面からコード取得
            If gintIni処理店舗 = 99999 Then
                pintSTen = CInt(.txt店舗From.Text)
                pintETen = CInt(.txt店舗To.Text)
            Else
                pintSTen = CInt(.txt店舗From.Text)
                pintETen = CInt(.txt店舗From.Text)
            End If

            pintSDBN = CInt(.txt大分類From.Text)
            pintEDBN = CInt(.txt大分類To.Text)
        End With

        pstrSQL = ""

        ' The FROM lists have no join condition, so each branch yields the cross product of the
        ' filtered tables. Season codes are the SNAME rows of the company with MAIN 3 and SUB
        ' other than 0.
        If gblnItemTenpo = True Then
            pstrSQL = pstrSQL + " SELECT A.CD       AS  TENPO            "
            pstrSQL = pstrSQL + "      , B.CD       AS  DBNRI            "
            '期首
            If gblnKisetuOutput = True Then
                pstrSQL = pstrSQL + "  , C.SUB      AS  KISETU           "
            End If

            If gblnKisetuOutput = True Then
                pstrSQL = pstrSQL + "  FROM  TENPO A, DBNRI B, SNAME C   "
            Else
                pstrSQL = pstrSQL + "  FROM  TENPO A, DBNRI B            "
            End If

            pstrSQL = pstrSQL + " WHERE  A.KAISYA   = " & CStr(gintIni会社)
            pstrSQL = pstrSQL + "   AND  A.CD       BETWEEN " & CStr(pintSTen) & " AND " & CStr(pintETen)
            pstrSQL = pstrSQL + "   AND  B.KAISYA   = " & CStr(gintIni会社)
            pstrSQL = pstrSQL + "   AND  B.CD       BETWEEN " & CStr(pintSDBN) & " AND " & CStr(pintEDBN)

            If gblnKisetuOutput = True Then
                pstrSQL = pstrSQL + "   AND  C.KAISYA   = " & CStr(gintIni会社)
                pstrSQL = pstrSQL + "   AND  C.MAIN     = 3"
                pstrSQL = pstrSQL + "   AND  C.SUB     <> 0"
            End If

        End If

        If (gblnItemTenpo = True) And (gblnAllTenpo = True) Then
            pstrSQL = pstrSQL + " UNION ALL "
        End If

        If gblnAllTenpo = True Then

            ' The all-stores branch selects the literal store code 99999 in the same column
            ' positions as the per-store branch, which keeps the UNION ALL column lists aligned.
            pstrSQL = pstrSQL + " SELECT 99999      AS  TENPO            "
            pstrSQL = pstrSQL + "      , B.CD       AS  DBNRI            "
            '期首
            If gblnKisetuOutput = True Then
                pstrSQL = pstrSQL + "  , C.SUB      AS  KISETU           "
            End If

            If gblnKisetuOutput = True Then
                pstrSQL = pstrSQL + "  FROM  DBNRI B, SNAME C            "
            Else
                pstrSQL = pstrSQL + "  FROM  DBNRI B                     "
            End If

            pstrSQL = pstrSQL + " WHERE  B.KAISYA   = " & CStr(gintIni会社)
            pstrSQL = pstrSQL + "   AND  B.CD       BETWEEN " & CStr(pintSDBN) & " AND " & CStr(pintEDBN)

            If gblnKisetuOutput = True Then
                pstrSQL = pstrSQL + "   AND  C.KAISYA   = " & CStr(gintIni会社)
                pstrSQL = pstrSQL + "   AND  C.MAIN     = 3"
                pstrSQL = pstrSQL + "   AND  C.SUB     <> 0"
            End If

        End If

        ' ORDER BY uses column positions, so season becomes the third sort key only when that
        ' column was selected.
        If gblnKisetuOutput = True Then
            pstrSQL = pstrSQL + " ORDER BY 1,2,3 "
        Else
            pstrSQL = pstrSQL + " ORDER BY 1,2 "
        End If

        'DataTable初期化  2004/01/09
        gdtbMain.Clear()

        ' The command runs on the shared connection gobjCommDB.mcnnMate, which must already be
        ' open for ExecuteReader to succeed. Any failure during execute or load is only logged
        ' with the SQL text through psbログ出力ERR. The method then returns normally, and gdtbMain
        ' holds whatever was loaded, possibly nothing.
        Try
            'コマンド生成(日付の小さい順)
            With pODBCcmdDB
                .CommandType = CommandType.Text
                .CommandText = pstrSQL
                .Connection = gobjCommDB.mcnnMate
            End With

            'データロード(日付の小さい順)
            pODBCrdr = pODBCcmdDB.ExecuteReader

            'DataTableに読み込む
            gdtbMain.Load(pODBCrdr, LoadOption.OverwriteChanges)

        Catch e As Exception
            'エラー時処理終了 
            Call gobjCommDB.psbログ出力ERR(gstrPGMID, pstrSQL, Nothing)
        End Try

        ' The reader is closed after the Try block, not in a Finally. The guard skips a reader
        ' that was never created or is already closed.
        If pODBCrdr IsNot Nothing AndAlso pODBCrdr.IsClosed = False Then
            pODBCrdr.Close()
        End If

    End Sub
    '↑↑2014/07/14 ADD END
#End Region
End Class
