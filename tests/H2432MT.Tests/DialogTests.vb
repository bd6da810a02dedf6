Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.IO

' The print-range dialog, opened by the host form's own Shown handler.
Public Class DialogTests
    ''' <summary>
    ''' Start deletes this file before each Load, so every test in this class lays the dialog out
    ''' from the built-in default.
    ''' </summary>
    Private ReadOnly mstrDefFile As String = IniPath & "H2432MT_大分類別商品管理表(シーズン別).xml"
    ''' <summary>
    ''' This is message 17's text, compared verbatim with the dialog's message line when a
    ''' whole-form check stops the output.
    ''' </summary>
    Private Const MSG17 As String = "入力内容に誤りがあります。確認してください。"

    ' Starts with the default definition, a command-line first argument and a processing store.
    Private Function Start(ByVal strCmd As String, Optional ByVal intTenpo As Integer = 99999) As mFrmH2432MT
        Dim frm As mFrmH2432MT = Nothing
        File.Delete(mstrDefFile)
        ' ReDim without Preserve clears both arrays before Load: 3 check-box entries (0..2) and 4
        ' radio entries (0..3), so no ticks from an earlier test carry over.
        ReDim gudtチェックボックス項目Data(2)
        ReDim gudtラジオボックス項目Data(3)
        ' 777 is set before Load, yet the first test finds 1 in the dialog's own staff field.
        glngIni担当者 = 777
        OnUI(Sub() frm = Load())
        ' The argument and the processing store are set after Load, and the Shown handler reads
        ' them later when it opens the dialog.
        gudtCommandData(1).mstrCommand = strCmd
        ' With the default 99999, the store boxes stay open and From shows 0; with 5 (second
        ' case), the box is filled and locked.
        gintIni処理店舗 = intTenpo
        Return frm
    End Function

    ''' <summary>
    ''' Validation messages appear on the function-key panel, so the private label is read through
    ''' reflection.
    ''' </summary>
    Private Function MsgLine(ByVal dlg As Frmプリント範囲) As String
        Return GetPrivate(dlg.CntFP, "mlblMsg").Text
    End Function

    <Fact>
    Public Sub The_default_definition_lays_out_the_dialog_and_the_first_argument_picks_the_period()
        ClearData()
        RunDialog(Start("3"), Sub(dlg)
                                  ' 日付To is hidden under 月次; the last step of this case shows that
                                  ' ticking 期間指定 reveals it.
                                  For Each txt In {dlg.txt店舗From, dlg.txt店舗To, dlg.txt年月From, dlg.txt日付From, dlg.txt大分類From, dlg.txt大分類To}
                                      Assert.True(txt.Visible)
                                  Next
                                  For Each txt In {dlg.txt日付To, dlg.txt分類From, dlg.txt部門From, dlg.txt品番From, dlg.txt季節To}
                                      Assert.False(txt.Visible)
                                  Next
                                  ' The location pins the layout the default definition gives: the
                                  ' store From box sits at 400, 124.
                                  Assert.Equal(New System.Drawing.Point(400, 124), dlg.txt店舗From.Location)
                                  Assert.Equal("0", dlg.txt店舗From.Text)
                                  ' Hidden boxes still carry defaults; 9999 is the top of the 分類
                                  ' range.
                                  Assert.Equal("9999", dlg.txt分類To.Text)
                                  ' Both date boxes default to today and are formatted with the
                                  ' invariant culture, so the slash separators match on any
                                  ' machine.
                                  Assert.Equal(Today.ToString("yyyy/MM", CultureInfo.InvariantCulture), dlg.txt年月From.Text)
                                  Assert.Equal(Today.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture), dlg.txt日付From.Text)
                                  Assert.True(dlg.rbn2_3.Checked)
                                  Assert.Equal("月　次", dlg.rbn2_3.Text)
                                  Assert.True(dlg.rbn2_5.Visible And dlg.rbn2_6.Visible And Not dlg.rbn2_1.Visible)
                                  Assert.Equal("店舗合計", dlg.chk1_2.Text)
                                  Assert.True(dlg.chk1_1.Checked And dlg.chk1_2.Checked And dlg.chk2_2.Checked)
                                  ' Header slot 8 shows the staff number padded to five digits (1
                                  ' gives 00001), and slot 11 shows the printer.
                                  Assert.Equal(1, dlg.glngIni担当者)
                                  Assert.Equal("PDF", dlg.CntHP.mcntHP_NAME(11))
                                  Assert.Equal("00001", dlg.CntHP.mcntHP_NAME(8))
                                  dlg.rbn2_6.Checked = True
                                  Assert.True(dlg.txt日付To.Visible)
                              End Sub)

        ' "x" selects 期間指定; a fixed store fills and locks the store box and hides its To box.
        RunDialog(Start("x", 5), Sub(dlg)
                                     ' "x" is not a period argument that the dialog recognises,
                                     ' and the dialog lands on 期間指定.
                                     Assert.True(dlg.rbn2_6.Checked)
                                     Assert.True(dlg.txt日付To.Visible)
                                     Assert.Equal("5", dlg.txt店舗From.Text)
                                     Assert.False(dlg.txt店舗From.Enabled)
                                     Assert.False(dlg.txt店舗To.Visible)
                                     ' With a fixed store, the 店舗合計 tick starts cleared.
                                     Assert.False(dlg.chk1_2.Checked)
                                     ' The whole 7-character yyyy/MM text is selected when the
                                     ' dialog opens.
                                     Assert.Equal(7, dlg.txt年月From.SelectionLength)
                                 End Sub)
    End Sub

    <Fact>
    Public Sub A_wrong_entry_or_no_store_ticked_stops_the_output_with_message_17()
        ClearData()
        Dim frm As mFrmH2432MT = Start("x")
        ' A single marker row in gdtbMain; the count stays 1 after each stopped key, which shows
        ' that no output reached it.
        gdtbMain.Rows.Add(1, 1, 0)
        RunDialog(frm, Sub(dlg)
                           ' Each case holds the box, bad text, good text and the item whose memo
                           ' is the expected message. For example, 大分類From 12 against 大分類To 5
                           ' fails with item 4's memo.
                           Dim objCase(,) As Object = {{dlg.txt店舗From, "abc", "0", 1}, {dlg.txt店舗From, "-1", "0", 1},
                                                       {dlg.txt大分類From, "12", "0", 4}, {dlg.txt日付From, "2026/02/30", dlg.txt日付From.Text, 3},
                                                       {dlg.txt日付To, "2000/01/01", dlg.txt日付To.Text, 3}}
                           dlg.txt大分類To.Text = "5"
                           For i As Integer = 0 To objCase.GetUpperBound(0)
                               objCase(i, 0).Text = objCase(i, 1)
                               ' Leaving the box validates it and sets the error flag.
                               CallPrivate(objCase(i, 0), "OnLeave", EventArgs.Empty)
                               Assert.True(dlg.mblnERR_On)
                               Assert.Equal(Trim(gudt項目Data(objCase(i, 3)).mstrMemo1), MsgLine(dlg))
                               ' Putting the good text back clears the flag with no second Leave,
                               ' so the check also runs on a text change.
                               objCase(i, 0).Text = objCase(i, 2)
                               Assert.False(dlg.mblnERR_On)
                           Next

                           ' "x1" is never leave-validated here; F5 checks every entry itself and
                           ' shows message 17 rather than an item memo.
                           dlg.txt店舗From.Text = "x1"
                           CallPrivate(dlg, "OnKeyDown", New KeyEventArgs(Keys.F5))
                           Assert.Equal(MSG17, MsgLine(dlg))
                           Assert.Equal(1, gdtbMain.Rows.Count)

                           ' Both プリント店舗 boxes unticked: the key button stops too.
                           dlg.txt店舗From.Text = "0"
                           dlg.chk1_1.Checked = False
                           dlg.chk1_2.Checked = False
                           ' mbtnF(5) is the on-screen F5 button, which gives the same stop as the
                           ' key.
                           GetPrivate(dlg.CntFP, "mbtnF")(5).PerformClick()
                           Assert.Equal(MSG17, MsgLine(dlg))
                           Assert.Equal(1, gdtbMain.Rows.Count)
                       End Sub)
    End Sub

    <Fact>
    Public Sub Ticks_in_the_selection_form_reach_the_free_list()
        ClearData()
        ' Three departments belong to company 1 and one to company 2; the list max of 3 shows that
        ' the company 2 row is left out.
        Sql("INSERT INTO BUMON VALUES (1, 10, '婦人', 0), (1, 20, '紳士', 0), (1, 30, '子供', 0), (2, 40, '他社', 0)")
        Dim frm As mFrmH2432MT = Start("3")
        ' Flag 11 on item 6 makes the 部門 box visible; the default definition hides it.
        gudt項目Data(6).mintFlag = 11
        RunDialog(frm, Sub(dlg)
                           Assert.True(dlg.txt部門From.Visible)
                           ' List positions 0 and 2 hold codes 10 and 30 in list order.
                           WhenShown(Of Frm部門選択)(Sub(f)
                                                      Dim lst As CheckedListBox = f.Controls.OfType(Of CheckedListBox).First
                                                      lst.SetItemChecked(0, True)
                                                      lst.SetItemChecked(2, True)
                                                      f.Close()
                                                  End Sub)
                           ' Enter opens the selection form modally, and WhenShown's timer does
                           ' the ticking inside that modal loop.
                           CallPrivate(dlg.txt部門From, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                           ' Building the common items copies the dialog's free list into
                           ' gFrm集計明細.
                           CallPrivate(frm, "sub集計明細_共通項目作成")
                       End Sub)
        With gFrm集計明細
            Assert.Equal(3, gFrmプリント範囲.gFrm部門選択.mintBumon_Max)
            Assert.True(.mblnBumonFree)
            Assert.Equal(2, .mintBUMON_Free_MAX)
            Assert.Equal({10, 30}, .mudtBUMON_SET.Select(Function(u) u.intCd))
        End With
    End Sub

    <Fact>
    Public Sub Shift_F1_takes_a_staff_number_and_F1_hands_it_back()
        ClearData()
        RunDialog(Start("3"), Sub(dlg)
                                  ' The next window is the staff-number input; it gets 42 and
                                  ' closes with OK.
                                  WhenShown(Of Form)(Sub(f)
                                                         f.Controls.OfType(Of TextBox).First.Text = "42"
                                                         f.DialogResult = DialogResult.OK
                                                     End Sub)
                                  CallPrivate(dlg, "OnKeyDown", New KeyEventArgs(Keys.F1 Or Keys.Shift))
                                  Assert.Equal(42, dlg.glngIni担当者)
                                  Assert.Equal("00042", dlg.CntHP.mcntHP_NAME(8))
                                  ' F1 hides the dialog, and after it closes the global staff
                                  ' number holds 42.
                                  CallPrivate(dlg, "OnKeyDown", New KeyEventArgs(Keys.F1))
                                  Assert.False(dlg.Visible)
                              End Sub)
        Assert.Equal(42, glngIni担当者)
    End Sub
End Class
