Option Strict Off
Option Explicit On

Imports System.IO

' The start, through the host form's own Load.
Public Class StartTests
    Private ReadOnly mstrDefFile As String = IniPath & "H2432MT_大分類別商品管理表(シーズン別).xml"

    <Fact>
    Public Sub Load_opens_the_database_reads_the_switches_and_writes_then_reads_the_definition()
        ClearData()
        Sql("INSERT INTO SNAME VALUES (1, 999, 96, '総額', 1), (1, 999, 97, 'Z区分', 1), (1, 999, 308, '値引', 1)",
            "UPDATE SYSTM SET HAJIME = 3, SIME = 20")
        File.Delete(mstrDefFile)
        OnUI(Sub() Load())
        Assert.Equal(ConnectionState.Open, gobjCommDB.mcnnMate.State)
        Assert.Equal(1, gintSORI_Type)
        Assert.True(gblnBumonZkubnNot2)
        Assert.Equal(1, gintUriNebki)
        Assert.Equal(3, gint期首)
        Assert.Equal(20, gint締日)
        Assert.True(File.Exists(mstrDefFile))
        Assert.Equal("大分類別商品管理表", gHeaderTitle2)
        Assert.Equal("大分類別商品管理表(シーズン別)", RTrim(gudt項目Data(0).mstrMemo1))
        Assert.Equal(1, gudt項目Data(1).mintFlag)

        ' An existing definition is read back: 店舗 hidden, a printer named, a title that already
        ' ends with the season suffix.
        Dim strDef As String = File.ReadAllText(mstrDefFile, System.Text.Encoding.GetEncoding("Shift_JIS"))
        strDef = strDef.Replace("Dummy,店舗コード*:   ,0001", "Dummy,店舗コード*:   ,0000").Replace("<Xmlプリンター />", "<Xmlプリンター>PDF</Xmlプリンター>")
        strDef = strDef.Replace(",大分類別商品管理表 ", ",大分類別商品管理表(シーズン別) ")
        File.WriteAllText(mstrDefFile, strDef, System.Text.Encoding.GetEncoding("Shift_JIS"))
        Sql("DELETE FROM SNAME")
        OnUI(Sub() Load())
        Assert.Equal(0, gudt項目Data(1).mintFlag)
        Assert.Equal("PDF", gstrPrinterNm)
        Assert.Equal("大分類別商品管理表(シーズン別)", RTrim(gudt項目Data(0).mstrMemo1))
        Assert.Equal(0, gintSORI_Type)
        Assert.False(gblnBumonZkubnNot2)
    End Sub

    ' Through Sub Main: after message 90 the program ends, and the dialog never opens.
    <Fact>
    Public Sub A_broken_definition_shows_message_90()
        File.WriteAllText(mstrDefFile, "<XmlData><broken")
        Dim strShown As String = Nothing
        Dim blnDialog As Boolean = False
        ' Sub Main runs on a thread of its own: its message loop ends with the program. The main
        ' table is new, as in a new process.
        gdtbMain = New DataTable
        Dim th As New Threading.Thread(Sub()
                                           WhenShown(Of Form)(Sub(f)
                                                                  strShown = MsgText(f)
                                                                  AddHandler gFrmプリント範囲.Shown, Sub(s, e)
                                                                                                       blnDialog = True
                                                                                                       DirectCast(s, Form).Close()
                                                                                                   End Sub
                                                                  f.Close()
                                                              End Sub, "MessageBoxForm")
                                           Main()
                                       End Sub)
        th.SetApartmentState(Threading.ApartmentState.STA)
        th.Start()
        Assert.True(th.Join(60000))
        File.Delete(mstrDefFile)
        Assert.Contains("画面定義ファイルが読み込めませんでした。", strShown)
        Assert.False(blnDialog)
        Assert.Null(gobjCommDB)
    End Sub
End Class
