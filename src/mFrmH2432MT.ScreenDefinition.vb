' Builds the form's screen definition and copies it into the shared records in ModH2432MT_Main.
' subXML_NoFile fills the definition object with default comma-separated strings and serializes it
' to the definition file. Each string describes one input item, checkbox group, radio group or
' report header row. subXml_to_項目Data splits each string on commas and passes the parts to a
' converter for its kind, which writes them into a fixed array slot. It then adjusts the title and
' the checkbox layout, and copies the printer name and the command fields. The checkbox, radio and
' header converters skip element 0 and read up to element 30 directly, so each of those strings
' needs at least 31 elements.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.IO.File
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Text
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document

Partial Public Class mFrmH2432MT
    Inherits System.Windows.Forms.Form

#Region "XMLデータ変換処理"

    ''' <summary>
    ''' Writes the built-in default definition. Each value is kept as a zero-padded fixed-width
    ''' column, and CInt later drops the padding, so "062" becomes 62.
    ''' </summary>
    Private Sub subXML_NoFile()
        '画面定義XMLデータの設定

        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        mXml画面定義.Xmlタイトル = "Dummy,           ,0002,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,大分類別商品管理表                                         ,                  ,"
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0001,003,0270,0124,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0001,000,0270,0176,0002,0001,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,基準日付*:     ,0001,001,0270,0202,0003,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000099999999,0000000007,00000000,日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0001,004,0270,0234,0004,0001,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0270,0286,0005,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:         ,0000,006,0270,0336,0000,0000,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0270,0386,0000,0000,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0000,008,0270,0442,0000,0000,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0270,0498,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,0999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,得意先*:     ,0000,012,0270,0554,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000000,0999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0270,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0270,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,委託   :     　,0000,019,0270,0554,0000,0000,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,レポート : ,0000,015,0270,0582,0000,0000,0999,00001,0000,レポート　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レポート番号を設定してください。　０－９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0270,0480,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' Unlike the other items, this record's InitFrom column is blank and its InitTo column is
        ' letters rather than digits, so those two columns of this record cannot be treated as
        ' numbers.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0270,0400,0000,0000,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,カラー*: 　　,0000,021,0270,0450,0000,0000,1308,00001,0000,カラー　　            ,000000001,0000000000000,0000000000999,0000000003,00000001,カラー番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,サイズ*: 　　,0000,021,0270,0500,0000,0000,1306,00001,0000,サイズ                ,000000001,0000000000000,0000000000099,0000000003,00000001,サイズ番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,シーズン*: 　　,0000,021,0270,0550,0000,0000,1303,00001,0000,シーズン              ,000000001,0000000000000,0000000000009,0000000001,00000001,シーズン番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        ' The four date-range records share Key 001 with 日付. Each still lands in its own slot, 20
        ' to 23, because subXml_to_項目Data passes the slot number with each call.
        mXml画面定義.Xml年月日 = "Dummy,  仕入期間*: ,0000,001,0220,0215,0000,0000,0900,00001,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,仕入対象期間を設定してください。                           ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                           ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"


        ' Checkbox record layout: element 0 is a label that is not read. Element 1 is the group
        ' flag and element 2 the group box caption. Elements 3 to 6 are X, Y, width and height.
        ' Elements 7 to 30 hold six options of four elements each: flag, X, Y and caption. The
        ' box7 and box8 groups at elements 31 to 38 are never read. Here both real options carry
        ' flag 2, so both start checked.
        mXml画面定義.Xmlチェック1 = "Use     ,1,プリント店舗,270,410,590,062,2,152,024,個別店舗,2,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "Use     ,1,プリント条件,270,500,590,062,2,152,024,シーズン別に出力,2,388,024,ゼロ出力しない,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"

        ' Radio records use the checkbox layout. In all three radio records no option flag is 2,
        ' so none of them starts with an option selected.
        mXml画面定義.Xmlラジオ1 = "　使用禁止,0,プリント明細,220,480,590,062,1,152,024,部門別  ,1,388,024,分類別  ,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ2 = "　Use     ,1,期間指定    ,030,114,220,180,0,060,040,NotUse  ,0,060,080,NotUse  ,1,060,040,月　次  ,0,060,160,NotUse  ,1,060,080,年　次  ,1,060,120,期間指定,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ3 = "　Dummy   ,0,集計単位    ,220,505,590,050,1,100,018,アイテム  ,1,300,018,ブランド,0,450,018,月 間     ,0,040,105,仕入額    ,0,040,130,在庫数　  ,0,040,155,在庫額　        ,0,040,180,粗利益率,0,040,205,粗利益額,"

        ' In each header row, element 0 is skipped and elements 1 to 30 become header names 1 to
        ' 30. The trailing empty elements pad each row to at least 31, so the converter never
        ' indexes past the end. Row A fills names 1 to 24 and leaves the rest empty.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,大分類,大分類名称,数量,原価,売価,繰越在庫,仕入,売上,(売上値引),移動入,移動出,棚卸ロス,帳簿在庫,予算,達成率,粗利益,粗利率,入庫計,振替＋,振替－,季節,季節名称,(売変格下),在庫売上,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,店舗,店舗名称,大分類,大分類名称,季節,季節名称,          ,　　　　  ,　　　　　,　　　　　,　　　　　,　　　　  ,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,商品名称　,        ,金額　　　,　　　　　,　　　　　,          ,          ,　　　　  ,　　　　　,　　　　　,達成率　　,　　      ,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' subXml_to_項目Data copies this entry unchanged into gstrPrinterNm.
        mXml画面定義.Xmlプリンター = ""

        ' Passing False for append creates or overwrites the definition file, using the Shift_JIS
        ' encoding. mXml画面定義 keeps the values set above in memory, so subXml_to_項目Data can convert
        ' them right away without reading the file back.
        Dim sw As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        'シリアル化し、XMLファイルに保存する
        serializer.Serialize(sw, mXml画面定義)
        ' Closing flushes the buffered XML to disk; without it the file could be left incomplete.
        sw.Close()

    End Sub

    '項目定義に変換処理
    Private Sub subXml_to_項目Data()

        ' The title record's home value is set to 14 before any record is converted. Split keeps
        ' empty elements, so padding and trailing commas add elements rather than disappear. For
        ' example, Xml店舗 ends with a comma, which yields an empty element 19.
        ModH2432MT_Main.gudt項目Data(0).mintHome = 14


        Dim strData() As String

        '項目定義
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strData, 0)   'タイトル

        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, 1)        '店舗
        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, 2)        '年月
        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, 3)        '基準日付
        strData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strData, 4)        '大分類
        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, 5)   '分類
        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, 6)   '部門
        strData = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strData, 7)   '仕入先
        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, 8)   'メーカー
        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, 9)   '商品
        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, 10)   '得意先
        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, 11)   '担当者
        strData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strData, 12)   'クラス
        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, 13)   '委託
        strData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strData, 14)   'レポート
        strData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strData, 15)   'レジ番号
        ' Checkbox and radio groups are written to their own arrays, so converting them between
        ' item slots 15 and 16 does not disturb the item slots.
        strData = Split(mXml画面定義.Xmlチェック1, ",")
        Call subチェックボックス定義変換処理(strData, 1)  'プリント店舗
        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, 2)   'プリント条件
        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, 1)   'プリント明細
        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, 2)   '期間指定
        '帳票ヘッダー定義
        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 2)
        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 3)
        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 4)
        ' Items 16 to 23 are converted after the headers. Their slot comes from the second
        ' argument, so where these calls sit in the sequence does not change where they land.
        strData = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strData, 16)   '品番
        strData = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strData, 17)   'カラー
        strData = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strData, 18)   'サイズ
        strData = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strData, 19)   'シーズン/ﾌﾞﾗﾝﾄﾞ
        strData = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(strData, 20)   '年月日
        strData = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strData, 21)   '年月日
        strData = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strData, 22)   '年月日
        strData = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strData, 23)   '年月日

        ' Radio group 3 is converted last; nothing below in this method reads it.
        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, 3)   '集計単位

        'タイトル表示
        ModH2432MT_Main.gudt項目Data(0).mstrMemo1 = Trim(ModH2432MT_Main.gudt項目Data(0).mstrMemo1)
        ' This captures the trimmed title before the "(シーズン別)" suffix below is added, so
        ' gHeaderTitle2 never carries the suffix added there.
        gHeaderTitle2 = ModH2432MT_Main.gudt項目Data(0).mstrMemo1

        ' This reads checkbox group 2, so that group must already be converted above. When its
        ' first option is off, the second option moves to the first option's X, e.g. 388 becomes
        ' 152, so no gap is left. A title that already ends with the suffix keeps it once.
        If ModH2432MT_Main.gudtチェックボックス項目Data(2).mblnchkNm1Flag = True Then
            If Not gudt項目Data(0).mstrMemo1.EndsWith("(シーズン別)") Then gudt項目Data(0).mstrMemo1 = gudt項目Data(0).mstrMemo1 & "(シーズン別)"
        Else
            gudtチェックボックス項目Data(2).mintchkNm2_X = gudtチェックボックス項目Data(2).mintchkNm1_X
        End If

        ' The printer name is used exactly as stored, whether it came from subXML_NoFile's
        ' defaults or from the definition object.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        'Commandデータ定義変換処理
        strData = Split(mstrCommand, ",")
        ' Only the first five fields of mstrCommand are kept, each one slot higher in
        ' gudtCommandData.
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)


    End Sub

    'Commandデータ定義変換処理
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)

        ' Each element 0 to 4 goes to gudtCommandData one slot higher: element 0 to slot 1, up to
        ' element 4 to slot 5. Elements past index 4 are ignored. With fewer than five elements,
        ' the remaining slots keep whatever they held; for example, "A,B,C" fills slots 1 to 3
        ' only.
        Dim intI As Integer
        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                ' プログラムコード
                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)

                    ' 実行コマンド
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)

                    ' 実行元メニューコード
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)

                    ' ｼｽﾃﾑクラス名
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)

                    ' ﾒﾆｭｰコード
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)

            End Select
        Next

    End Sub

    '帳票ヘッダー項目定義変換処理
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Copies elements 1 to 30 into the thirty header names of row intI, skipping element 0.
        ' The array must have at least 31 elements, or the element access throws
        ' IndexOutOfRangeException. Values are stored untrimmed, so any padding spaces in the
        ' definition reach the header names.
        With ModH2432MT_Main.gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With
    End Sub

    'チェックボックス項目定義変換処理
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)


        ' Numeric positions go through CInt and flags through CBool, so non-numeric text in those
        ' positions raises InvalidCastException. CBool turns "0" into False and any other number,
        ' including "2", into True. Captions are copied untrimmed.
        With ModH2432MT_Main.gudtチェックボックス項目Data(intI)
            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))
            .mintLocationY = CInt(strData(4))
            .mintSizeWidth = CInt(strData(5))
            .mintSizeHeight = CInt(strData(6))

            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = strData(10)

            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = strData(14)

            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = strData(18)

            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = strData(22)

            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = strData(26)

            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = strData(30)

            ' The checked state comes from the same flag element read again: only the value 2 sets
            ' _Chk. Flag "2" gives Flag True and Chk True, while flag "1" gives Flag True and
            ' leaves Chk as it was. Each option is tested separately, so any number of checkboxes
            ' may start checked.
            If CInt(strData(7)) = 2 Then
                .mblnchkNm1_Chk = True
            End If
            If CInt(strData(11)) = 2 Then
                .mblnchkNm2_Chk = True
            End If
            If CInt(strData(15)) = 2 Then
                .mblnchkNm3_Chk = True
            End If
            If CInt(strData(19)) = 2 Then
                .mblnchkNm4_Chk = True
            End If
            If CInt(strData(23)) = 2 Then
                .mblnchkNm5_Chk = True
            End If
            If CInt(strData(27)) = 2 Then
                .mblnchkNm6_Chk = True
            End If

        End With

    End Sub

    'ラジオボックス項目定義変換処理
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Reads the same layout with the same conversions as the checkbox converter, but into the
        ' radio array, so the same 31-element and numeric-field rules apply.
        With ModH2432MT_Main.gudtラジオボックス項目Data(intI)

            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))
            .mintLocationY = CInt(strData(4))
            .mintSizeWidth = CInt(strData(5))
            .mintSizeHeight = CInt(strData(6))

            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = strData(10)

            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = strData(14)

            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = strData(18)

            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = strData(22)

            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = strData(26)

            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = strData(30)

            ' Because of the ElseIf chain, only the first option whose flag is 2 is marked
            ' checked, so at most one radio option starts selected. For example, flags of 2 at
            ' elements 11 and 23 select option 2 only.
            If CInt(strData(7)) = 2 Then
                .mblnchkNm1_Chk = True
            ElseIf CInt(strData(11)) = 2 Then
                .mblnchkNm2_Chk = True
            ElseIf CInt(strData(15)) = 2 Then
                .mblnchkNm3_Chk = True
            ElseIf CInt(strData(19)) = 2 Then
                .mblnchkNm4_Chk = True
            ElseIf CInt(strData(23)) = 2 Then
                .mblnchkNm5_Chk = True
            ElseIf CInt(strData(27)) = 2 Then
                .mblnchkNm6_Chk = True
            End If

        End With

    End Sub

#End Region

End Class
