Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports PdfSharp.Pdf.IO

' The report (print/PDF through mFrmRptPrint) and its printer (Shift+F5).
Public Class ReportTests
    ''' <summary>
    ''' The Shift+F5 test deletes this file, lets Load write it again, then checks where the chosen
    ''' printer lands.
    ''' </summary>
    Private ReadOnly mstrDefFile As String = IniPath & "H2432MT_大分類別商品管理表(シーズン別).xml"
    ''' <summary>
    ''' The definition file is read in Shift_JIS, so the XML assertions see its text correctly.
    ''' </summary>
    Private ReadOnly SJIS As Encoding = Encoding.GetEncoding("Shift_JIS")

    ' 3 stores x 5 大分類 with figures in the DB.
    Private Sub Seed()
        ClearData()
        ' Only store 1, category 1 (stock and purchases) and store 2, category 2 (sales) carry
        ' figures; the other pairs become zero rows.
        Sql("INSERT INTO TENPO VALUES (1,1,'本店'),(1,2,'駅前店'),(1,3,'郊外店')",
            "INSERT INTO DBNRI SELECT 1, g, '大分類' || g FROM generate_series(1,5) g",
            "INSERT INTO ZAIZM (KAISYA,KBN,YMD,TENPO,DBNRI,KOSU,DKEI,UKEI) VALUES (1,1,20260401,1,1,10,1000,2000)",
            "INSERT INTO SITZM (KAISYA,KBN,YMD,TENPO,DBNRI,KOSU,DKEI,UKEI) VALUES (1,3,20260410,1,1,5,500,1000)",
            "INSERT INTO URTZM (KAISYA,KBN,YMD,TENPO,DBNRI,KOSU,DKEI,URKEI) VALUES (1,20,20260412,2,2,3,300,540)")
    End Sub

    ' The dialog set for 月次 2026/04 without seasons, zero rows kept (15 store rows and 5
    ' 店舗合計 rows in gdtbMain); act presses the keys.
    Private Sub Run(ByVal act As Action(Of Frmプリント範囲))
        Seed()
        Dim frm As mFrmH2432MT = Nothing
        OnUI(Sub() frm = Load())
        RunDialog(frm, Sub(dlg)
                           dlg.txt日付From.Text = "2026/04/15"
                           dlg.rbn2_3.Checked = True
                           dlg.chk2_1.Checked = False
                           dlg.chk2_2.Checked = False
                           act(dlg)
                       End Sub)
    End Sub

    ''' <summary>
    ''' These Xlib calls are used only to hand the input focus to the dialog's window, as a window
    ''' manager would.
    ''' </summary>
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XSetInputFocus Lib "libX11.so.6" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal revert As Integer, ByVal time As IntPtr) As Integer
    Private Declare Function XSync Lib "libX11.so.6" (ByVal display As IntPtr, ByVal discard As Boolean) As Integer

    ' The dialog holds the input focus, as a window manager leaves it: the aggregation and report
    ' forms must still close themselves. One left open is closed after 30 s, and the test fails.
    <Fact>
    Public Sub F7_writes_a_landscape_PDF_with_a_page_per_15_blocks()
        Dim strPdf As String = Path.GetTempPath() & "H2432MT_report.pdf"
        ' The watchdog sets this flag when it has to cancel a form.
        Dim blnLeftOpen As Boolean = False
        Dim sw = Diagnostics.Stopwatch.StartNew()
        ' A Windows Forms timer ticks on the UI thread, so it still runs inside the modal loops of
        ' the aggregation and report forms.
        Dim tmr As New Timer With {.Interval = 500}
        AddHandler tmr.Tick, Sub()
                                 ' Ticks during the first 30 s do nothing; after that, every open
                                 ' Frm集計明細 or mFrmRptPrint is cancelled.
                                 If sw.Elapsed.TotalSeconds < 30 Then Exit Sub
                                 For Each f In Application.OpenForms.OfType(Of Form).Where(Function(x) TypeOf x Is Frm集計明細 OrElse TypeOf x Is mFrmRptPrint).ToList
                                     blnLeftOpen = True : f.DialogResult = DialogResult.Cancel
                                 Next
                             End Sub
        File.Delete(strPdf)
        Run(Sub(dlg)
                AnswerSaveDialog(strPdf)
                Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
                XSetInputFocus(display, dlg.Handle, 2, IntPtr.Zero)
                ' XSync pushes the focus request to the X server before F7 starts, so the dialog
                ' really holds focus.
                XSync(display, False)
                ' Restarting here keeps Seed and Load time out of the 30 s limit.
                sw.Restart()
                tmr.Start()
                CallPrivate(dlg, "subFkey_Go", 7)
                tmr.Stop()
            End Sub)
        Assert.False(blnLeftOpen)
        Assert.Equal(20, gdtbMain.Rows.Count)
        Using pdf = PdfReader.Open(strPdf, PdfDocumentOpenMode.Import)
            ' 20 blocks at 15 per page give 2 pages; width greater than height means landscape.
            Assert.Equal(2, pdf.PageCount)
            Assert.True(pdf.Pages(0).Width.Point > pdf.Pages(0).Height.Point)
        End Using
    End Sub

    <Fact>
    Public Sub F6_prints_on_the_default_printer_and_reports_an_unknown_one()
        ' A default-printer job is detected by a PDF newer than the start appearing in the user's
        ' PDF folder.
        Dim strDir As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "/PDF"
        ' One second back, so a file stamped within the same second still counts.
        Dim dtmStart As Date = Now.AddSeconds(-1)
        Dim strMsg As String = Nothing
        Run(Sub(dlg)
                ' An unknown printer name makes F6 show a message box naming it; the box's text is
                ' captured and the box is closed.
                gstrPrinterNm = "NoSuch"
                WhenShown(Of Form)(Sub(f)
                                       strMsg = MsgText(f)
                                       f.Close()
                                   End Sub, "MessageBoxForm")
                CallPrivate(dlg, "subFkey_Go", 6)
                ' With an empty name, F6 goes to the default printer.
                gstrPrinterNm = ""
                CallPrivate(dlg, "subFkey_Go", 6)
            End Sub)
        Assert.Contains("NoSuch", strMsg)
        Dim sw = Diagnostics.Stopwatch.StartNew()
        ' The loop polls every 0.5 s, and the assertion fails the test after 60 s.
        Do Until Directory.Exists(strDir) AndAlso Directory.GetFiles(strDir, "*.pdf").Any(Function(f) File.GetLastWriteTime(f) > dtmStart)
            Assert.True(sw.Elapsed.TotalSeconds < 60)
            Threading.Thread.Sleep(500)
        Loop
    End Sub

    ' The block shows the CSV's figures and formulas; fed through the host's merge of an
    ' aggregation output row (measure 2: purchases, sales, transfers; 3: budget).
    <Fact>
    Public Sub A_block_carries_the_CSV_formulas_and_the_store_total_label()
        Dim s1(), s2(), s3() As String
        Seed()
        OnUI(Sub()
                 Dim frm = Load()
                 gblnItemTenpo = True : gblnAllTenpo = True : gblnKisetuOutput = False
                 Dim dt As New DataTable
                 ' Only the columns the merge reads are built: keys, budget, and five measures per
                 ' prefix that default to 0.
                 For Each c In {"GTENPO", "GDBNRI", "GKISETU", "YOS_B_ZAIKO"}
                     dt.Columns.Add(c, GetType(Decimal))
                 Next
                 For Each p In {"SIRALL_", "URIALL_", "TOT1_", "TOT2_", "TOT3_", "TOT4_", "ZAI_R_"}
                     For Each c In {"KOSU", "DKEI", "UKEI", "URKEI", "UNEBIK"}
                         dt.Columns.Add(p & c, GetType(Decimal)).DefaultValue = 0
                     Next
                 Next
                 ' The row is store 3, category 3, season 0, budget 1000. The values after it fill
                 ' SIRALL 10/1000/2000/0/0, URIALL 4/400/900/800/30, TOT1 2/200/400/0/0, TOT2
                 ' -1/-100/-200/0/0 and TOT3 1/100/200; everything else defaults to 0.
                 dt.Rows.Add(3, 3, 0, 1000, 10, 1000, 2000, 0, 0, 4, 400, 900, 800, 30, 2, 200, 400, 0, 0, -1, -100, -200, 0, 0, 1, 100, 200)
                 gFrm集計明細.gudtOutTable_1 = dt
                 ' The same row is merged as measure 2 and as measure 3, so it supplies both the
                 ' movements and the budget.
                 CallPrivate(frm, "subdtbData_To_dtbMain_Syori", 2)
                 CallPrivate(frm, "subdtbData_To_dtbMain_Syori", 3)
                 Dim v As New mFrmRptPrint, r = gdtbMain.Rows.Find(New Object() {3, 3, 0})
                 s1 = v.fnc明細文字(r)
                 ' The 店舗合計 row for a category is found under store key 99999.
                 s2 = v.fnc明細文字(gdtbMain.Rows.Find(New Object() {99999, 3, 0}))
                 gintUriNebki = 1
                 s3 = v.fnc明細文字(r)
             End Sub)
        Assert.Equal({"3", "郊外店", "3", "大分類3"}, s1.Take(4))
        ' 入庫計 (12, 1,200), 売上's 売価 is URKEI, then 予算, 粗利益, (売上値引), 達成率, 粗利率
        Assert.Equal({"12", "1,200", "800", "1,000", "400", "100", "80.00", "50.00"}, {s1(12), s1(22), s1(33), s1(36), s1(37), s1(38), s1(39), s1(40)})
        Assert.Equal({"", "店舗合計", "3"}, s2.Take(3))
        ' With gintUriNebki at 1, slot 38 shows -30, matching URIALL_UNEBIK 30 with its sign
        ' turned.
        Assert.Equal("-30", s3(38))
    End Sub

    ' Shift+F5 (key 17): the settings form, PDF chosen, OK.
    Private Sub Choose(ByVal frm As mFrmH2432MT)
        ' This arms the handler for the settings form: PDF is chosen, the accept button is
        ' pressed, and the form is closed.
        WhenShown(Of FrmH2432MT_設定)(Sub(f)
                                          f.lstプリンター.SelectedItem = "PDF"
                                          DirectCast(f.AcceptButton, Button).PerformClick()
                                          f.Close()
                                      End Sub)
        ' Key 17 opens the settings form modally, so WhenShown must be armed before this call.
        CallPrivate(frm, "gFrmプリント範囲_Out", 17)
    End Sub

    <Fact>
    Public Sub Shift_F5_keeps_the_chosen_printer_in_the_definition_for_the_next_start()
        Dim strSrv As String = Path.GetTempPath() & "H2432MT_srv", strMsg As String = Nothing
        ' The server copy sits in SYSTEM_DIR/INI under the same file name as the local definition.
        Dim strSrvDef As String = strSrv & "/INI/" & Path.GetFileName(mstrDefFile)
        File.Delete(mstrDefFile)
        Directory.CreateDirectory(strSrv & "/INI")
        OnUI(Sub()
                 Dim frm = Load()
                 ' The dialog is given the host's definition path, which is where the save goes.
                 gFrmプリント範囲.mstr画面定義_File = GetPrivate(frm, "mstr画面定義_File")
                 ' With a server (SYS_TYPE 1) the server's copy is the one kept.
                 File.Copy(mstrDefFile, strSrvDef, True)
                 gobjCommDB.gintSYS_TYPE = 1
                 gobjCommDB.mstrSYSTEM_DIR = strSrv
                 Choose(frm)
                 Assert.Contains("<Xmlプリンター>PDF<", File.ReadAllText(strSrvDef, SJIS))
                 Assert.DoesNotContain("<Xmlプリンター>PDF<", File.ReadAllText(mstrDefFile, SJIS))
                 ' Back on SYS_TYPE 0, the local definition is written, and the header's slot 11
                 ' shows PDF.
                 gobjCommDB.gintSYS_TYPE = 0
                 gstrPrinterNm = ""
                 Choose(frm)
                 Assert.Equal("PDF", gFrmプリント範囲.CntHP.mcntHP_NAME(11))
                 ' An unreadable definition: message 90, nothing kept.
                 File.Copy(mstrDefFile, mstrDefFile & ".bak", True)
                 File.WriteAllText(mstrDefFile, "<XmlData><broken")
                 gstrPrinterNm = ""
                 WhenShown(Of Form)(Sub(f)
                                        strMsg = MsgText(f)
                                        f.Close()
                                    End Sub, "MessageBoxForm")
                 Choose(frm)
                 ' After the failed save the printer name stays empty.
                 Assert.Equal("", gstrPrinterNm)
                 ' The good file is restored and loaded again; gstrPrinterNm then reads PDF back
                 ' from the write made in the SYS_TYPE 0 step.
                 File.Copy(mstrDefFile & ".bak", mstrDefFile, True)
                 Load()
             End Sub)
        Assert.Contains("画面定義ファイルが読み込めませんでした。", strMsg)
        Assert.Equal("PDF", gstrPrinterNm)
    End Sub
End Class
