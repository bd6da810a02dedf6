Option Strict Off
Option Explicit On

Public Module ModH2432MT_Main

    '項目定義
    Public Structure udt項目Data
        Dim mstrName As String
        Dim mintFlag As Integer
        Dim mintKey As Integer
        Dim mintPosX As Integer
        Dim mintPosY As Integer
        Dim mintIndex As Integer
        Dim mintTabStop As Integer
        Dim mintHome As Integer
        Dim mintOrder As Integer
        Dim mintNoteFlag As Integer
        Dim mstrNoteContents As String
        Dim mintToTxtFlag As Integer
        Dim mstrInitFrom As String
        Dim mstrInitTo As String
        Dim mlngInitFrom As Long
        Dim mlngInitTo As Long
        Dim mintNnsMaxByte As Integer
        Dim mintCopyFlag As Integer
        Dim mstrMemo1 As String
        Dim mstrMemo2 As String
    End Structure

    'チェックボックス・ラジオボックス定義
    Public Structure udtボックス項目Data
        Dim mintFlag As Integer
        Dim mstrGbxNm As String
        Dim mintLocationX As Integer
        Dim mintLocationY As Integer
        Dim mintSizeWidth As Integer
        Dim mintSizeHeight As Integer
        Dim mblnchkNm1Flag As Boolean
        Dim mintchkNm1_X As Integer
        Dim mintchkNm1_Y As Integer
        Dim mstrchkNm1 As String
        Dim mblnchkNm1_Chk As Boolean
        Dim mblnchkNm2Flag As Boolean
        Dim mintchkNm2_X As Integer
        Dim mintchkNm2_Y As Integer
        Dim mstrchkNm2 As String
        Dim mblnchkNm2_Chk As Boolean
        Dim mblnchkNm3Flag As Boolean
        Dim mintchkNm3_X As Integer
        Dim mintchkNm3_Y As Integer
        Dim mstrchkNm3 As String
        Dim mblnchkNm3_Chk As Boolean
        Dim mblnchkNm4Flag As Boolean
        Dim mintchkNm4_X As Integer
        Dim mintchkNm4_Y As Integer
        Dim mstrchkNm4 As String
        Dim mblnchkNm4_Chk As Boolean
        Dim mblnchkNm5Flag As Boolean
        Dim mintchkNm5_X As Integer
        Dim mintchkNm5_Y As Integer
        Dim mstrchkNm5 As String
        Dim mblnchkNm5_Chk As Boolean
        Dim mblnchkNm6Flag As Boolean
        Dim mintchkNm6_X As Integer
        Dim mintchkNm6_Y As Integer
        Dim mstrchkNm6 As String
        Dim mblnchkNm6_Chk As Boolean
    End Structure

    '帳票ヘッダー定義
    Public Structure udt帳票ヘッダー項目Data
        Dim mstrHeaderNm1 As String
        Dim mstrHeaderNm2 As String
        Dim mstrHeaderNm3 As String
        Dim mstrHeaderNm4 As String
        Dim mstrHeaderNm5 As String
        Dim mstrHeaderNm6 As String
        Dim mstrHeaderNm7 As String
        Dim mstrHeaderNm8 As String
        Dim mstrHeaderNm9 As String
        Dim mstrHeaderNm10 As String
        Dim mstrHeaderNm11 As String
        Dim mstrHeaderNm12 As String
        Dim mstrHeaderNm13 As String
        Dim mstrHeaderNm14 As String
        Dim mstrHeaderNm15 As String
        Dim mstrHeaderNm16 As String
        Dim mstrHeaderNm17 As String
        Dim mstrHeaderNm18 As String
        Dim mstrHeaderNm19 As String
        Dim mstrHeaderNm20 As String
        Dim mstrHeaderNm21 As String
        Dim mstrHeaderNm22 As String
        Dim mstrHeaderNm23 As String
        Dim mstrHeaderNm24 As String
        Dim mstrHeaderNm25 As String
        Dim mstrHeaderNm26 As String
        Dim mstrHeaderNm27 As String
        Dim mstrHeaderNm28 As String
        Dim mstrHeaderNm29 As String
        Dim mstrHeaderNm30 As String
    End Structure

    'コマンドラインデータ
    Public Structure udtCommandData
        Dim mstrCommand As String
    End Structure

    '集計行キー
    Public Structure udtItemData
        Dim intTENPO As Integer
        Dim intDbnri As Integer
        Dim intKisetu As Integer
    End Structure

    ''' <summary>
    ''' The bounds give 24 item entries, 3 check box groups, 4 radio groups, 5 header sets and 6
    ''' command entries.
    ''' </summary>
    Public gudt項目Data(23) As udt項目Data
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
    Public gudtCommandData(5) As udtCommandData
    ''' <summary>
    ''' Key of the row being added to gdtbMain; subRowData_Syori sets it before each insert, and the
    ''' insert reads it.
    ''' </summary>
    Public gItemData As udtItemData

    'オブジェクト
    Public gobjCommDB As ClsCommDB              '共通クラス
    ''' <summary>
    ''' These objects are all created in subObject_New, which Main calls before any form runs.
    ''' </summary>
    Public gobjTenpo As ClsTENPO                '店舗クラス
    Public gobjDbnri As ClsDBNRI                '大分類クラス
    Public gobjBunri As ClsBUNRI                '分類クラス
    Public gobjBumon As ClsBUMON                '部門クラス
    Public gobjTanto As ClsTANTO                '担当者クラス
    Public gobjSiire As ClsSIIRE                '仕入先クラス
    Public gobjMaker As ClsMAKER                'メーカークラス
    Public gobjSyohn As ClsSYOHN                '商品クラス
    Public gobjKmf As ClsKMF                    '区分クラス
    Public gobjClass As ClsCLASS                'クラス
    Public gobjSNAME As ClsSNAME                'その他名
    Public gobjRegmf As ClsREGMF                'レジＭクラス
    Public gobjSystm As ClsSYSTM                'システムクラス
    Public gFrmMs_Get As ClsMs_Get              'マスタ取得
    ''' <summary>
    ''' A single instance that is reused; subPara_new clears its parameters between runs.
    ''' </summary>
    Public gFrm集計明細 As Frm集計明細
    Public gFrmプリント範囲 As Frmプリント範囲
    Public gobj日付管理 As Cls日付管理

    ''' <summary>
    ''' Created here without being opened.
    ''' </summary>
    Public mcnnMate As New OracleConnection
    ''' <summary>
    ''' Its columns are added by subMainDataTable_Set, and the CSV writer reads its rows.
    ''' </summary>
    Public gdtbMain As New DataTable

    '共通値
    Public gstrPGMID As String = "H2432MT"
    Public gstrVER As String
    Public gstrAPL_PATH As String
    Public gHeaderTitle As String
    Public gHeaderTitle2 As String
    Public gstrPrinterNm As String
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer

    '初期設定値
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIniTotalPage As Integer

    'その他名・システム
    Public gintSORI_Type As Integer
    ''' <summary>
    ''' Separate from the field of the same name on Frm集計明細, which is the one fnc条件 reads.
    ''' </summary>
    Public gblnBumonZkubnNot2 As Boolean
    ''' <summary>
    ''' 1 makes the CSV write the negated URIALL_UNEBIK; any other value writes URIALL_UKEI minus
    ''' URIALL_URKEI.
    ''' </summary>
    Public gintUriNebki As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer

    'プリント条件
    Public gintRbnFlag2 As Integer
    Public gintRbn2_Type As Integer
    Public gintPrintType As Integer
    ''' <summary>
    ''' With gblnItemTenpo, rows are kept per store; with gblnAllTenpo, rows are also totalled under
    ''' store 99999.
    ''' </summary>
    Public gblnItemTenpo As Boolean
    Public gblnAllTenpo As Boolean
    Public gblnNotZeroOutput As Boolean
    ''' <summary>
    ''' Adds season columns to the CSV and keeps KISETU in the row key; when off, KISETU is 0.
    ''' </summary>
    Public gblnKisetuOutput As Boolean

    'ファンクションキー色
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Plum
    Public gcolFＣＳＶ As Color = Color.Black

    ''' <summary>
    ''' The shared objects must exist before the host form loads. Application.Run returns when
    ''' FrmHost closes, which ends the program.
    ''' </summary>
    Public Sub Main()
        Call subObject_New()

        Application.EnableVisualStyles()
        Application.Run(New FrmHost)
    End Sub

    ' The host form as Sub Main runs it. Mono ignores Close on the disabled host form and raises
    ' Shown even after a Close, so a Close asked for in Load (message 90) is kept and done in
    ' place of Shown, and the dialog never opens; after the dialog, the form is closed here too.
    ' Either way FormClosed writes the settings and the program ends.
    Private Class FrmHost
        Inherits mFrmH2432MT
        ''' <summary>
        ''' True once a WM_CLOSE has passed through WndProc.
        ''' </summary>
        Private mblnClose As Boolean

        Protected Overrides Sub WndProc(ByRef m As Message)
            ' Recorded before the base class handles the message, so a close asked for in Load is
            ' remembered even if it is ignored.
            If m.Msg = &H10 Then mblnClose = True   'WM_CLOSE
            MyBase.WndProc(m)
        End Sub

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            ' The base OnShown, which raises Shown and opens the dialog, is skipped when a close
            ' was already asked for.
            If Not mblnClose Then MyBase.OnShown(e)
            Enabled = True
            Close()
        End Sub
    End Class

    '共通クラス・マスタ・画面の生成（mFrmH2432MT_Load の前）
    Public Sub subObject_New()
        ' Reassigned to the same value as the field initializer.
        gstrPGMID = "H2432MT"
        gobjCommDB = New ClsCommDB
        gobjTenpo = New ClsTENPO
        gobjDbnri = New ClsDBNRI
        gobjBunri = New ClsBUNRI
        gobjBumon = New ClsBUMON
        gobjTanto = New ClsTANTO
        gobjSiire = New ClsSIIRE
        gobjMaker = New ClsMAKER
        gobjSyohn = New ClsSYOHN
        gobjKmf = New ClsKMF
        gobjClass = New ClsCLASS
        gobjSNAME = New ClsSNAME
        gobjRegmf = New ClsREGMF
        gobjSystm = New ClsSYSTM
        gFrmMs_Get = New ClsMs_Get
        ' Created without being shown; Frm集計明細 is shown later with its parameters set.
        gFrm集計明細 = New Frm集計明細
        gFrmプリント範囲 = New Frmプリント範囲
        gobj日付管理 = New Cls日付管理
    End Sub

    '店舗名称
    Public Function gFnc店舗名称取得(ByVal intCd As Integer) As String
        Return gobjTenpo.fnc名称_get(intCd)
    End Function

    '大分類名称
    Public Function gFnc大分類名称取得(ByVal intCd As Integer) As String
        Return gobjDbnri.fnc名称_get(intCd)
    End Function

    '季節名称（その他名 MAIN 3）
    Public Function gFnc季節名称取得(ByVal intCd As Integer) As String
        With gobjSNAME
            ' The lookup keys go into element 0, and the name is read back from that same element.
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 3
            .mudtSNAME(0).mlngSUB = intCd
            If .fncその他名_get() Then
                Return .mudtSNAME(0).mstrNAME
            End If
        End With
        ' Returned when the lookup reports failure.
        Return ""
    End Function

End Module
