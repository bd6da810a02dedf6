Option Strict Off
Option Explicit On

Imports System.IO

' F8 in the dialog the host shows, the save dialog answered as a user does.
Public Class CsvTests
    Private ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    ' Two stores, one 大分類, two seasons; store 1 holds 1200 (cost) at the start of April 2026
    ' against a stock budget of 1000 at its end. F8 with 月次 on 2026/04/15.
    Private Function RunF8(ByVal strFile As String) As mFrmH2432MT
        ClearData()
        Sql("INSERT INTO TENPO VALUES (1, 1, '本店'), (1, 2, '駅前店')",
            "INSERT INTO DBNRI VALUES (1, 10, '婦人衣料')",
            "INSERT INTO SNAME (KAISYA, MAIN, SUB, NAME) VALUES (1, 3, 1, '春夏'), (1, 3, 2, '秋冬')",
            "INSERT INTO ZAIZM (KAISYA, KBN, YMD, TENPO, DBNRI, KISETU, KOSU, DKEI, UKEI) VALUES (1, 1, 20260401, 1, 10, 1, 12, 1200, 2400)",
            "INSERT INTO ZAIZM (KAISYA, KBN, YMD, TENPO, DBNRI, KISETU, UKEI) VALUES (1, 27, 20260430, 1, 10, 1, 1000)")
        Dim frm As mFrmH2432MT = Nothing
        OnUI(Sub() frm = Load())
        ' The dialog as the user fills it: 月次, seasons on, zero rows kept; then F8.
        RunDialog(frm, Sub(dlg)
                           dlg.txt日付From.Text = "2026/04/15"
                           dlg.rbn2_3.Checked = True
                           dlg.chk2_2.Checked = False
                           AnswerSaveDialog(strFile)
                           CallPrivate(dlg, "subFkey_Go", 8)
                       End Sub)
        Return frm
    End Function

    <Fact>
    Public Sub F8_writes_title_headings_and_a_row_per_store_category_and_season()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "h2432mt_test.csv")
        File.Delete(strFile)
        RunF8(strFile)
        Dim lines() As String = File.ReadAllLines(strFile, Shift_JIS)
        Assert.Equal("大分類別商品管理表(シーズン別)(月次)(H2432MT)", lines(0))
        Assert.Equal(43, lines(1).Split(","c).Length - 1)
        Assert.StartsWith("店舗,店舗名称,大分類,大分類名称,季節,季節名称,繰越在庫_数量,", lines(1))
        ' 2 stores and 店舗合計, each with 2 seasons.
        Assert.Equal(2 + 6, lines.Length)
        Dim row() As String = lines(2).Split(","c)
        Assert.Equal({"1", "本店", "10", "婦人衣料", "1", "春夏", "12", "1200", "2400"}, row.Take(9).ToArray)
        Assert.Equal("1000", row(36))
        Assert.Equal("120.00", row(37))
        Assert.StartsWith(",店舗合計,10,婦人衣料,1,春夏,12,1200,2400,", lines(6))
        Assert.Equal("駅前店", lines(4).Split(","c)(1))
        OnUI(Sub() gobjCommDB.FncGET_MSG(27, 27))
        Assert.Equal(gobjCommDB.mstrMsg_1, gFrmプリント範囲.CntFP.mcntFPstrMsg)
        Assert.Equal(Path.GetDirectoryName(strFile), gstrIniCSV_WRITE_PATHLast)
    End Sub

    <Fact>
    Public Sub A_cancelled_save_dialog_writes_nothing_and_shows_message_21()
        Dim strDefault As String = Path.Combine(Path.GetTempPath(), "大分類別商品管理表(シーズン別)_H2432MT.csv")
        File.Delete(strDefault)
        RunF8(Nothing)
        Assert.False(File.Exists(strDefault))
        Assert.Equal(1, gobjCommDB.mintCSV_Write_Status)
        OnUI(Sub() gobjCommDB.FncGET_MSG(21, 21))
        Assert.Equal(gobjCommDB.mstrMsg_1, gFrmプリント範囲.CntFP.mcntFPstrMsg)
        Assert.Equal(gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast, gstrIniCSV_WRITE_PATHLast)
    End Sub
End Class
