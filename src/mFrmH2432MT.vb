' Hosts a report-condition screen: on load it starts the shared common object, opens or reuses the
' database connection, hands that connection and common object to the global helpers and to the
' print-range dialog, copies XML startup settings into globals and reads the screen-definition
' XML. When shown, it passes its definition arrays to the print-range dialog, builds that dialog's
' header and function-key panels, applies any command value, shows the dialog modally and then
' closes itself. Closing writes a few settings back, ends the common object, closes the connection
' only if this form opened it, and sets the globals to Nothing. The order Load, Shown, dialog,
' Close, FormClosed matters because each step uses objects the previous one prepared, and
' FormClosed releases them.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Export.Csv
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document
Imports System.Xml
Imports System.Xml.Serialization

Imports System.IO

Partial Public Class mFrmH2432MT
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' True only when Load opened the connection itself through pfcDBOpen; False when an already
    ''' open connection was reused, so FormClosed leaves a connection it did not open alone.
    ''' </summary>
    Private mblnDBOpen As Boolean
    ''' <summary>
    ''' Relative path beginning with a backslash, appended to either the system directory or the
    ''' application startup path by subXml_画面定義_Read; Shown also hands it to the print-range dialog.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\H2432MT_大分類別商品管理表(シーズン別).xml"
    ''' <summary>
    ''' Full path chosen by subXml_画面定義_Read: the system-directory copy when the system type is 1
    ''' and that file exists, otherwise the copy under the application path.
    ''' </summary>
    Private mstrXml画面定義_File As String                  'ＸＭＬ既定値ファイルパス名
    ''' <summary>
    ''' The screen-definition file is decoded with this encoding when it is read.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Holds the deserialized screen definition; subXml_画面定義_Read replaces it, and Shown reads its
    ''' printer name from it.
    ''' </summary>
    Public mXml画面定義 As New XmlData          'ＸＭＬデータクラス
    Private serializer As New XmlSerializer(GetType(XmlData)) 'シリアライズクラス
    Private mdecRec_Cnt As Decimal          'レコードカウンタ
    Private mdecRec_Cnt_M As Decimal          'レコードカウンタ
    Private mdecRec_Cnt_T As Decimal          'レコードカウンタ
    Private mTxtBox As NnsTextBox.NnsTextBox    '選択テキストボックス
    Private mintTag As Integer
    Private mstrCommand As String
    Private mlngDate_S As Long
    Private mlngDate_E As Long

    Private Sub mFrmH2432MT_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'Xml  初期値セッティング
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        '' 共通関数終了処理
        gobjCommDB.psb共通終了()
        ' Only a connection opened by this form's Load is closed here; one that was already open
        ' at Load is left open.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If

        ' From here the globals are Nothing, so no code may use them after this handler has run;
        ' Load's IsDisposed check guards that case.
        gobjCommDB = Nothing              '共通クラス

        gobjTenpo = Nothing              '店舗クラス
        gobjDbnri = Nothing              'ＤＢ管理クラス
        gobjBunri = Nothing              '分類クラス
        gobjBumon = Nothing              '部門クラス
        gobjTanto = Nothing              '担当者クラス
        gobjSiire = Nothing              '仕入先クラス
        gobjMaker = Nothing              'メーカークラス
        gobjRegmf = Nothing              'レジＭクラス
        gobjSystm = Nothing              'システムクラス
        gobjClass = Nothing              'クラス
        gobjSNAME = Nothing              'その他名
        gFrmMs_Get = Nothing              'クラス
        gFrm集計明細 = Nothing              'クラス
        gFrmプリント範囲 = Nothing

    End Sub

    Private Sub mFrmH2432MT_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Shown later puts this string into the dialog header.
        gstrVER = "Ver " & Me.ProductVersion
        gstrAPL_PATH = System.Windows.Forms.Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH
        '' 共通関数開始処理
        If gobjCommDB.pfc共通開始() = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        Else
            ' An already open connection is reused and given to the common object; otherwise the
            ' common object opens one and this form records that it owns it.
            If mcnnMate.State = ConnectionState.Closed Then
                If gobjCommDB.pfcDBOpen = False Then
                    MsgBox("データベースに接続できませんでした。強制終了いたします。")
                    End
                Else
                    mcnnMate = gobjCommDB.mcnnMate
                    mblnDBOpen = True
                End If
            Else
                gobjCommDB.mcnnMate = mcnnMate
                mblnDBOpen = False
            End If
        End If

        '   クラスオブジェクトの共通パラメータ設定を行う 2006.11.15
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        ' These assignments give the helpers and subforms the connection set up above before any
        ' of them is used for the lookups further down.
        gobjDbnri.mcnnMate = gobjCommDB.mcnnMate
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate
        gobjClass.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate
        gobjRegmf.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate

        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        ' Besides the connection, the helpers and the print-range dialog also get the common
        ' object itself.
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjDbnri.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB
        gobjRegmf.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gobjClass.mobjcommDB = gobjCommDB
        gobjSNAME.mobjcommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB
        '   コマンドラインパラメータを取得する
        gobjCommDB.pfcGetSysdate()
        ' pfcGetSysdate is called just above, so these read its fresh date and time.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        ' Each XML startup setting is copied into its own global; later code reads the globals,
        ' and FormClosed writes only the staff number, staff level and last CSV write path back.
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社                         '1999.08.23
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称

        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動

        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル                 '1999.08.30

        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH       '1999.08.27
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast       '1999.08.27
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last       '1999.08.27

        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH      '1999.08.27
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast      '1999.08.27
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last      '1999.08.27

        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH             '1999.08.27
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH

        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH                 '2006.11.15
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG                           '2007.01.22

        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level         'Modify 2006.03.01
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗

        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日

        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

        '------2006.02.15
        gintSORI_Type = 0                                              'Default:　総額なし
        ' Each of the three lookups below sets a default first, then keys the その他名 record by
        ' company, main code 999 and a sub code (96, 97, 308), and overwrites the global with
        ' VALUE1 only when the record is found.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 96
            If .fncその他名_get() Then
                gintSORI_Type = .mudtSNAME(0).mdecVALUE1
            End If
        End With

        'デフォルトであるいは１にされたとき、部門コードが2桁の場合は部門階層のZ区分を考慮する。ただし、２にされたときはそのまま2で出力する。
        gblnBumonZkubnNot2 = False                   'Default:　しない
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 97
            If .fncその他名_get() Then
                ' Under Option Strict Off the Decimal VALUE1 converts to Boolean: 0 gives False
                ' and any other value, such as 2, gives True.
                gblnBumonZkubnNot2 = .mudtSNAME(0).mdecVALUE1
            End If
        End With
        '(2006.11.02) End

        'グローバルタイプ
        gintUriNebki = 0                                               'Default:　売上単価原価なし
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 308
            If .fncその他名_get() Then
                gintUriNebki = .mudtSNAME(0).mdecVALUE1
            End If
        End With
        '------　2006.02.15 End

        '// 追加2018/10/12
        mstrCommand = Command()    'コマンドラインパラメータを表示

        Call subXml_画面定義_Read()   '画面定義読込み
        ' A Close after message 90 has run FormClosed, which released the objects used below.
        If Me.IsDisposed Then Exit Sub

        ' Clears the system buffer, keys it by company and reads it; the fiscal start and closing
        ' day below come from that record.
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME  '1:12月決算
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME
        ''１）初期処理

        Call subMainDataTable_Set()

    End Sub

    Private Sub gFrmプリント範囲_ShownGo()

        ' Runs when the dialog raises its ShownGo event; a processing-store value of 99999 leaves
        ' the dialog as it is, any other value clears item 1's To-text flag and selects the From
        ' year-month text.
        If gintIni処理店舗 <> 99999 Then
            gFrmプリント範囲.gudt項目Data(1).mintToTxtFlag = 0   'hontennsya NOT display
            gFrmプリント範囲.txt年月From.SelectAll()
        End If

    End Sub


    Private Sub FrmH2432MT_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        '   初期設定
        With gFrmプリント範囲
            ' The dialog reports back to this form through these two events.
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo

            .mstr画面定義_File = Me.mstr画面定義_File 'Ｘｍｌ画面設定ファイル名设定

            ' The dialog receives this form's command, checkbox, radio and item definition arrays.
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData

            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data

            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data
            ' Item 0's Memo1, with trailing spaces removed, becomes the title shown in the dialog
            ' header.
            gHeaderTitle = RTrim(gudt項目Data(0).mstrMemo1)

            '// ヘッダー出力
            .CntHP.mcntHP_Init()                '初期処理
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.cntHPlblName.Left = 255
            .CntHP.cntHPlblName.Width = 570

            .CntHP.mcntHP_NAME(1) = gstrPGMID
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            If Len(Trim(mXml画面定義.Xmlプリンター)) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .CntHP.mcntHP_Disp()

            .CntFP.mcntFP_Init()                'ファンクションキー初期化

            ' Each numbered key slot gets an enable flag, a label, a caption and colors; F3 and
            ' the shifted F1 and F5 in slots 13 and 17 start disabled.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(1) = True
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = System.Drawing.Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = System.Drawing.Color.Black

            .CntFP.mcntFPintF_FUNC(3) = False
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = System.Drawing.Color.LightPink
            .CntFP.mcntFPcolFColor(3) = System.Drawing.Color.Red

            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示

            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字

            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ

            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = System.Drawing.Color.LightGray
            .CntFP.mcntFPcolFColor(13) = System.Drawing.Color.Black

            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = System.Drawing.Color.LightGray
            .CntFP.mcntFPcolFColor(17) = System.Drawing.Color.Black

            ' Slots 1 through 24 are copied into Fkey before the panel is drawn.
            For w_cnt As Integer = 1 To 24
                .Fkey(w_cnt) = .CntFP.mcntFPintF_FUNC(w_cnt)
            Next
            .CntFP.cntsubFP_Disp(1)            'ファンクションキー貼付け

            '1999.02.15 End

            .mblnChk_Cancel = False


            ' Header slot 8 is rewritten with zero padding, so staff 42 shows "00042" instead of
            ' the "42" set above.
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()
            ' These Fkey flags are set after the panel is drawn, so slots 3, 13 and 17 end True in
            ' Fkey although their panel flags above are False.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = True
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(13) = True
            .Fkey(17) = True
            .subFkey_Function()               'ファンクションキー表示

            ' With a processing store other than 99999, the second name flag of checkbox item 1 is
            ' cleared before the dialog opens.
            If gintIni処理店舗 <> 99999 Then
                .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = False  ' hontensya  NOT display
            End If

            '//　追加　2018/10/12
            subCommand_処理()  '2019/01/23 コマンドをチェックする

            ' ShowDialog blocks until the dialog closes; Close then ends this form and triggers
            ' the FormClosed cleanup.
            .ShowDialog()
            Me.Close()

        End With
    End Sub

    ''' <summary>
    ''' Picks the initial option of radio item 2 from the first command value, and only when that
    ''' item's flag is 1; it sets one option True and does not clear the others.
    ''' </summary>
    Private Sub subCommand_処理()
        With gFrmプリント範囲.gudtラジオボックス項目Data(2)
            If .mintFlag = 1 Then
                ' A missing, non-numeric or zero value chooses option 6; for example "3" selects
                ' option 3, while "9" or "abc" select option 6.
                If gudtCommandData(1).mstrCommand = Nothing Then
                    .mblnchkNm6_Chk = True
                ElseIf IsNumeric(gudtCommandData(1).mstrCommand) = False Then
                    .mblnchkNm6_Chk = True
                ElseIf CInt(gudtCommandData(1).mstrCommand) = 0 Then
                    .mblnchkNm6_Chk = True
                Else
                    ' CInt rounds a numeric string to the nearest integer, halves to even, so
                    ' "1.5" and "2.5" both give 2 and select option 2.
                    Select Case CInt(gudtCommandData(1).mstrCommand)
                        Case 1
                            .mblnchkNm1_Chk = True
                        Case 2
                            .mblnchkNm2_Chk = True
                        Case 3
                            .mblnchkNm3_Chk = True
                        Case 4
                            .mblnchkNm4_Chk = True
                        Case 5
                            .mblnchkNm5_Chk = True
                        Case 6
                            .mblnchkNm6_Chk = True
                        Case Else
                            .mblnchkNm6_Chk = True
                    End Select
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Resolves the screen-definition path, deserializes the file into mXml画面定義 and converts it
    ''' into item data; when the file is absent it sets up defaults first and then converts the same
    ''' way.
    ''' </summary>
    Private Sub subXml_画面定義_Read()

        With gobjCommDB
            ' With system type 1 the system-directory copy is preferred, and the copy under the
            ' application path is only a fallback when it is missing.
            If .gintSYS_TYPE = 1 Then  'サーバーあり
                mstrXml画面定義_File = .mstrSYSTEM_DIR & mstr画面定義_File
                'サーバー上にファイルがない場合はローカルを見る。これでファイルが更新しない限りローカルを見ることになる。また、ローカルをＡＰＬパスで見るようになる。
                If Not System.IO.File.Exists(mstrXml画面定義_File) Then
                    mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
                End If
            Else
                mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
            End If
        End With

        If System.IO.File.Exists(mstrXml画面定義_File) = True Then

            ' The reader is closed on both the success and the failure path.
            Dim sr As System.IO.StreamReader = New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)

            Try
                ' A failure in either the deserialization or the conversion that follows lands in
                ' the Catch.
                mXml画面定義 = CType(serializer.Deserialize(sr), XmlData)
                sr.Close()
                Call subXml_to_項目Data()
            Catch ex As Exception
                With gobjCommDB
                    ' Message 90 is shown only when FncGET_MSG finds it, but the form is closed
                    ' either way.
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                sr.Close()
                Me.Close()
            End Try
        Else                                       'ファイルがない場合デフォルトで初期化
            ' Defaults are set up first so the conversion below has data to work from.
            Call subXML_NoFile()
            Call subXml_to_項目Data()
        End If

    End Sub

End Class
