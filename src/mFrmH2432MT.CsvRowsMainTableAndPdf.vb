' Builds an in-memory table keyed by store, major category and season, folds rows from the
' aggregation form's output table into it, writes each row as one comma-separated record, and runs
' a PDF save step that reports its status. The order of calls matters: subMainDataTable_Set first
' defines the columns and primary key. subdtbData_To_dtbMain_Syori then runs once for each data
' kind, sending every source row through subRowData_Syori into subMain_Insert or subMain_Update.
' fncCSV_Write_Item reads the finished table last. The shared gItemData holds the current row's
' key values between subRowData_Syori and subMain_Insert, and the progress control on gFrmプリント範囲
' is updated while records are written.
Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports Oracle.DataAccess.Client

Partial Public Class mFrmH2432MT
    Inherits System.Windows.Forms.Form

#Region "メイン処理"
    '------------------------------------------------------------------------
    '　機能：ＣＳＶ書出し処理
    '
    '　戻値：True=正常、False=異常
    '
    '　備考：
    '------------------------------------------------------------------------
    Private Function fncCSV_Write_Item() As Boolean
        Dim drowMain As DataRow
        Dim intCount As Integer
        Dim strRecord As String

        ' The counter starts at zero so the progress display begins empty before the first row is
        ' written.
        intCount = 0  '処理件数

        Dim decARARI As Decimal
        Dim decUrikin As Decimal

        With gFrmプリント範囲.CntFP
            ' The row count is set as the progress total before the loop. With an empty table the
            ' loop body never runs, nothing is written, and the function returns True.
            .mcntFPintPbar(0) = gdtbMain.Rows.Count '件数取得
            .mcntFPintPbar(1) = intCount           'カウンタカウント
            'ＣＳＶ書出し処理
            fncCSV_Write_Item = True
            For Each drowMain In gdtbMain.Rows
                intCount = intCount + 1               'カウント
                ' The counter is stored before cntsubFP_Disp is called, so each redisplay shows
                ' the row about to be written.
                .mcntFPintPbar(1) = intCount          'カウンタカウント
                .cntsubFP_Disp(6)
                '*** ACCESS情報出力
                strRecord = ""
                ' Store 99999 marks the all-store total row that subRowData_Syori creates. Its
                ' store code cell is left empty and a fixed label takes the name cell, so total
                ' rows keep the same column count as per-store rows.
                If CInt(drowMain.Item("TENPO")) = 99999 Then
                    strRecord = strRecord & ","
                    strRecord = strRecord & "店舗合計,"
                Else
                    strRecord = strRecord & drowMain.Item("TENPO").ToString & ","
                    strRecord = strRecord & gFnc店舗名称取得(drowMain.Item("TENPO")) & ","
                End If
                strRecord = strRecord & drowMain.Item("DBNRI").ToString & ","
                strRecord = strRecord & gFnc大分類名称取得(drowMain.Item("DBNRI")) & ","

                ' Season code and name are written only when gblnKisetuOutput is on, so turning it
                ' off shifts every later column two places left. In that mode subRowData_Syori
                ' stores season 0 for every row.
                If gblnKisetuOutput Then
                    strRecord = strRecord & drowMain.Item("KISETU").ToString & ","
                    strRecord = strRecord & gFnc季節名称取得(drowMain.Item("KISETU")) & ","
                End If
                '先月在庫
                strRecord = strRecord & drowMain.Item("SZAI_TA_KOSU").ToString & ","
                strRecord = strRecord & drowMain.Item("SZAI_TA_DKEI").ToString & ","
                strRecord = strRecord & drowMain.Item("SZAI_TA_UKEI").ToString & ","
                '仕入
                strRecord = strRecord & drowMain.Item("SIRALL_KOSU").ToString & ","
                strRecord = strRecord & drowMain.Item("SIRALL_DKEI").ToString & ","
                strRecord = strRecord & drowMain.Item("SIRALL_UKEI").ToString & ","
                '移動入
                strRecord = strRecord & drowMain.Item("IDO_I_KOSU").ToString & ","
                strRecord = strRecord & drowMain.Item("IDO_I_DKEI").ToString & ","
                strRecord = strRecord & drowMain.Item("IDO_I_UKEI").ToString & ","
                '移動出
                strRecord = strRecord & drowMain.Item("IDO_O_KOSU").ToString & ","
                strRecord = strRecord & drowMain.Item("IDO_O_DKEI").ToString & ","
                strRecord = strRecord & drowMain.Item("IDO_O_UKEI").ToString & ","
                '返品出
                strRecord = strRecord & Format(drowMain.Item("FUR_I_KOSU"), "0") & ","
                strRecord = strRecord & Format(drowMain.Item("FUR_I_DKEI"), "0") & ","
                strRecord = strRecord & Format(drowMain.Item("FUR_I_UKEI"), "0") & ","
                '返品入
                strRecord = strRecord & Format(drowMain.Item("FUR_O_KOSU"), "0") & ","
                strRecord = strRecord & Format(drowMain.Item("FUR_O_DKEI"), "0") & ","
                strRecord = strRecord & Format(drowMain.Item("FUR_O_UKEI"), "0") & ","

                ' The in-quantity total adds purchases, moves in, moves out and both return
                ' columns as stored, with no subtraction. Any sign convention must already be in
                ' the values: 10, 3, 2, 1 and 0 give "16".
                strRecord = strRecord & Format(CDec(drowMain.Item("SIRALL_KOSU")) + CDec(drowMain.Item("IDO_I_KOSU")) + CDec(drowMain.Item("IDO_O_KOSU")) + CDec(drowMain.Item("FUR_I_KOSU")) + CDec(drowMain.Item("FUR_O_KOSU")), "0") & ","
                ' This is the same five-way sum for the DKEI amounts, rounded to a whole number.
                strRecord = strRecord & Format(CDec(drowMain.Item("SIRALL_DKEI")) + CDec(drowMain.Item("IDO_I_DKEI")) + CDec(drowMain.Item("IDO_O_DKEI")) + CDec(drowMain.Item("FUR_I_DKEI")) + CDec(drowMain.Item("FUR_O_DKEI")), "0") & ","
                ' This is the same five-way sum for the UKEI amounts, rounded to a whole number.
                strRecord = strRecord & Format(CDec(drowMain.Item("SIRALL_UKEI")) + CDec(drowMain.Item("IDO_I_UKEI")) + CDec(drowMain.Item("IDO_O_UKEI")) + CDec(drowMain.Item("FUR_I_UKEI")) + CDec(drowMain.Item("FUR_O_UKEI")), "0") & ","

                '売上
                strRecord = strRecord & drowMain.Item("URIALL_KOSU").ToString & ","
                strRecord = strRecord & drowMain.Item("URIALL_DKEI").ToString & ","
                strRecord = strRecord & drowMain.Item("URIALL_URKEI").ToString & ","
                '在庫
                strRecord = strRecord & drowMain.Item("ZAI_R_KOSU").ToString & ","
                strRecord = strRecord & drowMain.Item("ZAI_R_DKEI").ToString & ","
                strRecord = strRecord & drowMain.Item("ZAI_R_UKEI").ToString & ","
                '予定在庫
                strRecord = strRecord & drowMain.Item("EZAI_TY_KOSU").ToString & ","
                strRecord = strRecord & drowMain.Item("EZAI_TY_DKEI").ToString & ","
                strRecord = strRecord & drowMain.Item("EZAI_TY_UKEI").ToString & ","

                '前月在庫
                strRecord = strRecord & drowMain.Item("YOS_B_ZAIKO").ToString & ","
                '予定在庫率
                If CDec(drowMain.Item("YOS_B_ZAIKO")) = 0 Or CDec(drowMain.Item("EZAI_TY_DKEI")) = 0 Then
                    ' If either value is zero, "0.00" is written instead of dividing. This also
                    ' avoids a division by zero when YOS_B_ZAIKO is 0.
                    strRecord = strRecord & Format(0, "###0.00") & ","
                Else
                    ' The ratio is a percentage with two decimals. EZAI_TY_DKEI 1500 over
                    ' YOS_B_ZAIKO 1200 gives 1500 / 1200 * 100 = "125.00".
                    strRecord = strRecord & Format(CDec(drowMain.Item("EZAI_TY_DKEI")) / CDec(drowMain.Item("YOS_B_ZAIKO")) * 100, "###0.00") & ","
                End If

                ' Both working values are reset for each row so nothing carries over from the
                ' previous record.
                decARARI = 0
                decUrikin = 0

                ' With gintSORI_Type 0 the cost is URIALL_DKEI alone. Any other value subtracts
                ' ROSS first, so 800 and 50 give 750.
                If gintSORI_Type = 0 Then
                    ' Option Strict Off lets the cell value be assigned to the Decimal variable
                    ' without an explicit CDec.
                    decARARI = drowMain.Item("URIALL_DKEI")
                Else
                    decARARI = CDec(drowMain.Item("URIALL_DKEI")) - CDec(drowMain.Item("ROSS"))
                End If
                ' URIALL_URKEI is the sales figure that the margin is measured against.
                decUrikin = drowMain.Item("URIALL_URKEI")
                '荒利額
                strRecord = strRecord & Format(decUrikin - decARARI, "#0") & ","
                '荒利率
                If decUrikin - decARARI < 1 Or decUrikin < 1 Then
                    ' A margin below 1 or sales below 1 gives a plain "0" here, not "0.00" as in
                    ' the ratio column above.
                    strRecord = strRecord & "0" & ","
                Else
                    ' Sales 1000 and cost 750 give a margin of 250 and a rate of 250 / 1000 * 100
                    ' = "25.00".
                    strRecord = strRecord & Format((decUrikin - decARARI) / decUrikin * 100, "##0.00") & ","
                End If
                '売上粗利額
                If gintUriNebki = 1 Then
                    ' When gintUriNebki is 1, the column holds URIALL_UNEBIK negated, so 300 is
                    ' written as "-300".
                    Dim decCal As Decimal

                    decCal = CDec(drowMain.Item("URIALL_UNEBIK")) * -1

                    strRecord = strRecord & Format(decCal, "0") & ","


                Else
                    ' Otherwise the column holds URIALL_UKEI minus URIALL_URKEI, rounded to a
                    ' whole number.
                    strRecord = strRecord & Format(CDec(drowMain.Item("URIALL_UKEI")) - CDec(drowMain.Item("URIALL_URKEI")), "0") & ","
                End If
                strRecord = strRecord & drowMain.Item("BHN_O_UKEI").ToString & ","
                ' Every field is followed by a comma, including this last one, so each record ends
                ' with a trailing comma.
                strRecord = strRecord & drowMain.Item("URIALL_UKEI").ToString & ","
                '以上
                If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strRecord) = False Then
                    With gobjCommDB
                        ' Message 20 is shown only if FncGET_MSG finds it.
                        If .FncGET_MSG(20, 20) Then
                            MsgBox(.mstrMsg_1)
                        End If
                    End With
                    ' The loop stops at the first row that fails, so later rows are not attempted
                    ' and the caller receives False.
                    fncCSV_Write_Item = False
                    Exit For
                End If

            Next
        End With

    End Function

#End Region

    ''' <summary>
    ''' Columns.Clear is never called here, and Columns.Add throws for a name that already exists.
    ''' This setup therefore must run only once for a given table instance; gdtbMain.Clear only
    ''' empties rows.
    ''' </summary>
    Private Sub subMainDataTable_Set()
        ' 変数宣言 
        Dim PK(2) As DataColumn '主キー

        gdtbMain.Clear()                                                    ' データテーブルクリア

        '主キー設定
        PK(0) = gdtbMain.Columns.Add("TENPO", System.Type.GetType("System.Int32"))        '店舗
        PK(1) = gdtbMain.Columns.Add("DBNRI", System.Type.GetType("System.Int32"))        '分類
        ' The three integer columns form a composite key, so their order here must match the
        ' keyValue arrays built in subRowData_Syori.
        PK(2) = gdtbMain.Columns.Add("KISETU", System.Type.GetType("System.Int32"))        '季節

        gdtbMain.Columns("TENPO").DefaultValue = 0
        gdtbMain.Columns("DBNRI").DefaultValue = 0
        gdtbMain.Columns("KISETU").DefaultValue = 0
        ' Setting the primary key enables the Rows.Find lookups in subRowData_Syori and makes
        ' Rows.Add reject a second row with the same key triple.
        gdtbMain.PrimaryKey = PK
        '先月在庫
        gdtbMain.Columns.Add("SZAI_TA_KOSU", System.Type.GetType("System.Decimal"))      '個数
        ' Every amount column defaults to 0 rather than DBNull. A row that receives data of only
        ' one kind still has zeros that CDec and Format in fncCSV_Write_Item can read.
        gdtbMain.Columns("SZAI_TA_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("SZAI_TA_DKEI", System.Type.GetType("System.Decimal"))      '売価
        gdtbMain.Columns("SZAI_TA_DKEI").DefaultValue = 0
        gdtbMain.Columns.Add("SZAI_TA_UKEI", System.Type.GetType("System.Decimal"))      '売上原価
        gdtbMain.Columns("SZAI_TA_UKEI").DefaultValue = 0
        '在庫
        gdtbMain.Columns.Add("ZAI_R_KOSU", System.Type.GetType("System.Decimal"))      '個数
        gdtbMain.Columns("ZAI_R_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("ZAI_R_DKEI", System.Type.GetType("System.Decimal"))      '売価
        gdtbMain.Columns("ZAI_R_DKEI").DefaultValue = 0
        gdtbMain.Columns.Add("ZAI_R_UKEI", System.Type.GetType("System.Decimal"))      '売上原価
        gdtbMain.Columns("ZAI_R_UKEI").DefaultValue = 0
        '予定在庫
        gdtbMain.Columns.Add("EZAI_TY_KOSU", System.Type.GetType("System.Decimal"))      '入数
        gdtbMain.Columns("EZAI_TY_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("EZAI_TY_DKEI", System.Type.GetType("System.Decimal"))      '単価
        gdtbMain.Columns("EZAI_TY_DKEI").DefaultValue = 0
        gdtbMain.Columns.Add("EZAI_TY_UKEI", System.Type.GetType("System.Decimal"))     '上代金額
        gdtbMain.Columns("EZAI_TY_UKEI").DefaultValue = 0
        gdtbMain.Columns.Add("EZAI_TY_URKEI", System.Type.GetType("System.Decimal"))     '売上原価金額
        gdtbMain.Columns("EZAI_TY_URKEI").DefaultValue = 0

        '移動出
        gdtbMain.Columns.Add("IDO_O_KOSU", System.Type.GetType("System.Decimal"))      '個数
        gdtbMain.Columns("IDO_O_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("IDO_O_DKEI", System.Type.GetType("System.Decimal"))      '売価
        gdtbMain.Columns("IDO_O_DKEI").DefaultValue = 0
        gdtbMain.Columns.Add("IDO_O_UKEI", System.Type.GetType("System.Decimal"))      '売上原価
        gdtbMain.Columns("IDO_O_UKEI").DefaultValue = 0
        '移動入
        gdtbMain.Columns.Add("IDO_I_KOSU", System.Type.GetType("System.Decimal"))      '個数
        gdtbMain.Columns("IDO_I_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("IDO_I_DKEI", System.Type.GetType("System.Decimal"))      '売価
        gdtbMain.Columns("IDO_I_DKEI").DefaultValue = 0
        gdtbMain.Columns.Add("IDO_I_UKEI", System.Type.GetType("System.Decimal"))      '売上原価
        gdtbMain.Columns("IDO_I_UKEI").DefaultValue = 0
        '売上
        gdtbMain.Columns.Add("URIALL_KOSU", System.Type.GetType("System.Decimal"))      '個数
        gdtbMain.Columns("URIALL_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("URIALL_DKEI", System.Type.GetType("System.Decimal"))      '売価
        gdtbMain.Columns("URIALL_DKEI").DefaultValue = 0
        gdtbMain.Columns.Add("URIALL_UKEI", System.Type.GetType("System.Decimal"))     '売上原価
        gdtbMain.Columns("URIALL_UKEI").DefaultValue = 0
        gdtbMain.Columns.Add("URIALL_URKEI", System.Type.GetType("System.Decimal"))     '売上原価
        gdtbMain.Columns("URIALL_URKEI").DefaultValue = 0
        ' URIALL_UNEBIK is read by the CSV writer only when gintUriNebki is 1.
        gdtbMain.Columns.Add("URIALL_UNEBIK", System.Type.GetType("System.Decimal"))     '売上原価値引き
        gdtbMain.Columns("URIALL_UNEBIK").DefaultValue = 0
        '仕入れ
        gdtbMain.Columns.Add("SIRALL_KOSU", System.Type.GetType("System.Decimal"))      '個数
        gdtbMain.Columns("SIRALL_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("SIRALL_DKEI", System.Type.GetType("System.Decimal"))      '売価
        gdtbMain.Columns("SIRALL_DKEI").DefaultValue = 0
        gdtbMain.Columns.Add("SIRALL_UKEI", System.Type.GetType("System.Decimal"))      '売上原価
        gdtbMain.Columns("SIRALL_UKEI").DefaultValue = 0
        '予定在庫
        gdtbMain.Columns.Add("YOS_B_ZAIKO", System.Type.GetType("System.Decimal"))      '売価
        gdtbMain.Columns("YOS_B_ZAIKO").DefaultValue = 0
        '返品
        gdtbMain.Columns.Add("FUR_O_KOSU", System.Type.GetType("System.Decimal"))     '個数
        gdtbMain.Columns("FUR_O_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("FUR_O_DKEI", System.Type.GetType("System.Decimal"))     '売価
        gdtbMain.Columns("FUR_O_DKEI").DefaultValue = 0
        gdtbMain.Columns.Add("FUR_O_UKEI", System.Type.GetType("System.Decimal"))     '上代金額
        gdtbMain.Columns("FUR_O_UKEI").DefaultValue = 0
        gdtbMain.Columns.Add("FUR_I_KOSU", System.Type.GetType("System.Decimal"))     '個数
        gdtbMain.Columns("FUR_I_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("FUR_I_DKEI", System.Type.GetType("System.Decimal"))     '売価
        gdtbMain.Columns("FUR_I_DKEI").DefaultValue = 0
        gdtbMain.Columns.Add("FUR_I_UKEI", System.Type.GetType("System.Decimal"))     '上代金額
        gdtbMain.Columns("FUR_I_UKEI").DefaultValue = 0

        ' ROSS is read only when gintSORI_Type is not 0, where it is subtracted from URIALL_DKEI.
        gdtbMain.Columns.Add("ROSS", System.Type.GetType("System.Decimal"))     '売価
        gdtbMain.Columns("ROSS").DefaultValue = 0

        gdtbMain.Columns.Add("BHN_O_UKEI", System.Type.GetType("System.Decimal"))     '上代金額
        gdtbMain.Columns("BHN_O_UKEI").DefaultValue = 0

    End Sub

#Region "ＰＤＦ出力処理"
    '------------------------------------------------------------------------
    '　機能：ＰＤＦ書出し処理
    '
    '　戻値：
    '
    '　備考：
    '------------------------------------------------------------------------
    Private Function fncPDFFile_Out() As Integer

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        ' pfcCSV_Write_Main uses the title, path, name and filter set above, and leaves its
        ' outcome in mintCSV_Write_Status.
        gobjCommDB.pfcCSV_Write_Main()
        '  戻り値
        fncPDFFile_Out = gobjCommDB.mintCSV_Write_Status
        Select Case fncPDFFile_Out
            Case 0
                With gobjCommDB
                    If .FncGET_MSG(29, 29) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                ' In every branch the progress control is redisplayed with mode 5, even when the
                ' message lookup fails and mstrMsg_1 is not copied.
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
        End Select

    End Function

#End Region

#Region "集計データからの変換処理"
    ''' <summary>
    ''' Reads the aggregation form's gudtOutTable_1, which must already hold the rows for the
    ''' requested kind. Types 1 to 5 each send every row to subRowData_Syori with that same type,
    ''' and any other value does nothing.
    ''' </summary>
    Private Sub subdtbData_To_dtbMain_Syori(ByVal intType As Integer)
        ' 変数宣言
        Dim intRowCount As Integer '行数
        Dim intRow As Integer '行インデックス
        With gFrm集計明細

            ' The row count is read once before looping, and an empty table skips the loop
            ' entirely.
            intRowCount = .gudtOutTable_1.Rows.Count

            Select Case intType
                Case 1    '【先月在庫】
                    For intRow = 0 To intRowCount - 1

                        subRowData_Syori(1, .gudtOutTable_1.Rows(intRow))
                    Next

                Case 2    '【仕入】
                    For intRow = 0 To intRowCount - 1
                        subRowData_Syori(2, .gudtOutTable_1.Rows(intRow))
                    Next

                Case 3
                    '移動
                    For intRow = 0 To intRowCount - 1
                        subRowData_Syori(3, .gudtOutTable_1.Rows(intRow))
                    Next

                Case 4
                    '移動
                    For intRow = 0 To intRowCount - 1
                        subRowData_Syori(4, .gudtOutTable_1.Rows(intRow))
                    Next
                Case 5
                    '売上
                    For intRow = 0 To intRowCount - 1
                        subRowData_Syori(intType, .gudtOutTable_1.Rows(intRow))
                    Next
            End Select
        End With


    End Sub
    '取得した一行を調べて、データ集計処理を行う。
    Private Sub subRowData_Syori(ByVal intTYpe As Integer, ByVal dROW As DataRow)
        ' The key values must be in the order TENPO, DBNRI, KISETU to match the primary key set in
        ' subMainDataTable_Set.
        Dim keyValue(2) As Object   'プライマリーキー値
        Dim wrkRow As DataRow       '作業用行オブジェクト
        '項目データに取得値を設定する
        With gItemData

            .intTENPO = dROW.Item("GTENPO")
            .intDbnri = dROW.Item("GDBNRI")
            ' With season output off, the season is forced to 0, so all seasons of a store and
            ' category merge into one row.
            If gblnKisetuOutput Then
                .intKisetu = dROW.Item("GKISETU")
            Else
                .intKisetu = 0
            End If

        End With

        If gblnItemTenpo Then
            '項目店舗別の処理
            keyValue(0) = gItemData.intTENPO
            keyValue(1) = gItemData.intDbnri
            keyValue(2) = gItemData.intKisetu
            ' Find returns Nothing for a new key triple, which leads to an insert. Otherwise the
            ' source row is added into the existing row.
            wrkRow = gdtbMain.Rows.Find(keyValue)
            If wrkRow Is Nothing Then
                subMain_Insert(intTYpe, dROW)
            Else
                subMain_Update(intTYpe, wrkRow, dROW)
            End If
        End If

        ' Both flags can be on, and then the same source row is added both to its store's row and
        ' to the all-store row. With neither flag on, the source row is ignored.
        If gblnAllTenpo Then
            '全店舗に対する処理

            gItemData.intTENPO = 99999
            ' gItemData.intTENPO is overwritten with 99999 and stays that way. This pass must come
            ' after the per-store pass, because subMain_Insert takes its store key from gItemData.
            keyValue(0) = gItemData.intTENPO
            keyValue(1) = gItemData.intDbnri
            keyValue(2) = gItemData.intKisetu

            wrkRow = gdtbMain.Rows.Find(keyValue)
            If wrkRow Is Nothing Then
                subMain_Insert(intTYpe, dROW)
            Else
                subMain_Update(intTYpe, wrkRow, dROW)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The key cells are filled from gItemData, not from drow, so the all-store pass inserts store
    ''' 99999 rather than the source row's store.
    ''' </summary>
    Private Sub subMain_Insert(ByVal inttype As Integer, ByVal drow As DataRow)
        '新規行を追加する
        Dim row_add As DataRow
        ' NewRow returns a detached row whose amount columns already hold their default of 0.
        row_add = gdtbMain.NewRow

        row_add.Item("TENPO") = gItemData.intTENPO

        row_add.Item("DBNRI") = gItemData.intDbnri
        row_add.Item("KISETU") = gItemData.intKisetu

        ' Values are filled in before the row is added, so Rows.Add checks the key and stores the
        ' row complete in one step.
        subMain_Update(inttype, row_add, drow)

        ' The Find check in subRowData_Syori has already ruled out an existing row with this key,
        ' so the primary key constraint is not violated here.
        gdtbMain.Rows.Add(row_add) '行追加

    End Sub

#End Region

End Class
