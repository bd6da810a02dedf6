Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

'帳票出力フォーム（gintPrintType 1:プレビュー 2:即印字 3:ＰＤＦ）
'gdtbMain を１行１ブロック（数量・原価・売価の３段）で印字する。
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form

    Public Const mcint頁行数 As Integer = 15          '１頁の明細ブロック数
    Private Const mcint行高 As Integer = 12           '行の高さ（1/100インチ）
    Private Const mcint金額幅 As Integer = 68         '数量・原価・売価の欄幅

    Private WithEvents mdocPrint As New PrintDocument  '帳票（頁画像とプレビューを描く）
    Private WithEvents mdoc印刷 As New PrintDocument   '即印字（頁画像を貼る）
    Private WithEvents ppvPreview As New PrintPreviewControl
    Private WithEvents btn閉じる As New Button With {.Text = "閉じる(F1)"}
    Private WithEvents btn前頁 As New Button With {.Text = "前頁"}
    Private WithEvents btn次頁 As New Button With {.Text = "次頁"}
    Private WithEvents btn全体 As New Button With {.Text = "全体"}
    Private mfnt明細 As New Font("IPAGothic", 7)
    Private mfntタイトル As New Font("IPAGothic", 12, FontStyle.Bold)
    Private mintRow As Integer                        '次に印字する行
    Private mintPage As Integer                       '印字中の頁
    Private mctl頁画像 As New Cls頁画像                '頁画像（PNG）
    Private Const mcint倍率 As Integer = 2            '頁画像は 200dpi

    '段ごとの列（入庫計は仕入～振替－の合計、売上の売価は URKEI）
    Private ReadOnly mstr項目() As String = {"SZAI_TA", "SIRALL", "IDO_I", "IDO_O", "FUR_I", "FUR_O", "", "URIALL", "ZAI_R", "EZAI_TY"}
    Private ReadOnly mstr段() As String = {"_KOSU", "_DKEI", "_UKEI"}

    Private Sub mFrmRptPrint_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        'Ａ４横。頁画像（1/100インチ＝1画素）は用紙の縦横のまま作られるので、横長で２倍（200dpi）の用紙として渡す
        With mdocPrint.DefaultPageSettings
            .PaperSize = New PaperSize("A4", 1169 * mcint倍率, 827 * mcint倍率)
            .Landscape = False
            .Margins = New Margins(35 * mcint倍率, 35 * mcint倍率, 35 * mcint倍率, 35 * mcint倍率)
        End With
        Try
            If gintPrintType = 2 Or gintPrintType = 3 Then
                mdocPrint.PrintController = mctl頁画像
                mdocPrint.Print()
            End If
            Select Case gintPrintType
                Case 2  '即印字：帳票のプリンター、なければ初期設定のプリンター、なければ既定
                    With mdoc印刷
                        .DocumentName = gHeaderTitle
                        Dim strNm As String = If(Len(Trim(gstrPrinterNm)) > 0, gstrPrinterNm, gstrIniプリンター)
                        If Len(Trim(strNm)) > 0 Then
                            For Each strInst As String In PrinterSettings.InstalledPrinters
                                If strInst = strNm Then .PrinterSettings.PrinterName = strNm
                            Next
                            If .PrinterSettings.PrinterName <> strNm Then Throw New Exception("プリンター「" & strNm & "」がありません。")
                        End If
                        For Each ps As PaperSize In .PrinterSettings.PaperSizes
                            If ps.Kind = PaperKind.A4 Then .DefaultPageSettings.PaperSize = ps
                        Next
                        .DefaultPageSettings.Landscape = False
                        .PrintController = New StandardPrintController
                        mintPage = 0
                        .Print()
                    End With
                    'Load の中で閉じるのは DialogResult で（Mono は他のモーダル画面にフォーカスがあると Close を無視する）
                    Me.DialogResult = DialogResult.OK
                Case 3  'ＰＤＦ：頁画像をＰＤＦの頁に貼る
                    Using pdf As New PdfDocument
                        For Each bytPNG As Byte() In mctl頁画像.mlstPNG
                            Dim page As PdfPage = pdf.AddPage()
                            page.Width = XUnit.FromInch(11.69)
                            page.Height = XUnit.FromInch(8.27)
                            Using ms As New MemoryStream(bytPNG), xg As XGraphics = XGraphics.FromPdfPage(page), img As XImage = XImage.FromStream(ms)
                                xg.DrawImage(img, 0, 0, page.Width.Point, page.Height.Point)
                            End Using
                        Next
                        pdf.Save(gobjCommDB.mstrCSV_Write_File_Name)
                    End Using
                    Me.DialogResult = DialogResult.OK
                Case Else  'プレビュー
                    Me.Text = gHeaderTitle
                    Me.Bounds = Screen.PrimaryScreen.WorkingArea
                    Me.WindowState = FormWindowState.Maximized
                    Me.KeyPreview = True
                    Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 32}
                    pnl.Controls.AddRange(New Control() {btn閉じる, btn前頁, btn次頁, btn全体})
                    ppvPreview.Dock = DockStyle.Fill
                    ppvPreview.Zoom = 1 / mcint倍率    '原寸
                    ppvPreview.Document = mdocPrint
                    Me.Controls.Add(ppvPreview)
                    Me.Controls.Add(pnl)
            End Select
        Catch ex As Exception
            gobjCommDB.psbログ出力ERR(gstrPGMID, gHeaderTitle, ex)
            MsgBox(ex.Message)
            Me.DialogResult = DialogResult.Cancel
        End Try
    End Sub

    '即印字：Ａ４縦の用紙に横長の頁画像を90度回して貼る
    '（横向き印刷は Mono では２頁目から回転が重なり、Graphics も頁をまたいで変換を持ち越すため）
    Private Sub mdoc印刷_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles mdoc印刷.PrintPage
        Using ms As New MemoryStream(mctl頁画像.mlstPNG(mintPage)), img As Image = Image.FromStream(ms)
            e.Graphics.ResetTransform()
            e.Graphics.TranslateTransform(827, 0)
            e.Graphics.RotateTransform(90)
            e.Graphics.DrawImage(img, 0, 0, 1169, 827)
        End Using
        mintPage = mintPage + 1
        e.HasMorePages = mintPage < mctl頁画像.mlstPNG.Count
    End Sub

    '頁画像を作る印刷コントローラー（用紙の大きさの画像に描き、頁ごとに PNG にして持つ）
    Private Class Cls頁画像
        Inherits PrintController
        Public mlstPNG As New List(Of Byte())
        Private mbmp As Bitmap

        Public Overrides Function OnStartPage(ByVal document As PrintDocument, ByVal e As PrintPageEventArgs) As Graphics
            mbmp = New Bitmap(e.PageSettings.PaperSize.Width, e.PageSettings.PaperSize.Height, Imaging.PixelFormat.Format24bppRgb)
            Dim g As Graphics = Graphics.FromImage(mbmp)
            g.Clear(Color.White)
            Return g
        End Function

        Public Overrides Sub OnEndPage(ByVal document As PrintDocument, ByVal e As PrintPageEventArgs)
            e.Graphics.Dispose()
            Using ms As New MemoryStream
                mbmp.Save(ms, Imaging.ImageFormat.Png)
                mlstPNG.Add(ms.ToArray)
            End Using
            mbmp.Dispose()
        End Sub
    End Class

    Private Sub mdocPrint_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles mdocPrint.BeginPrint
        mintRow = 0
        mintPage = 0
    End Sub

    'プレビューの頁ができたら（印刷中の表示が消えた後）キー入力をこのフォームに戻す
    Private Sub mdocPrint_EndPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles mdocPrint.EndPrint
        If gintPrintType = 1 Then Me.BeginInvoke(New MethodInvoker(Sub() btn閉じる.Focus()))
    End Sub

    Private Sub mdocPrint_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles mdocPrint.PrintPage
        Dim g As Graphics = e.Graphics
        Dim x As Integer = e.MarginBounds.Left / mcint倍率
        Dim y As Integer = e.MarginBounds.Top / mcint倍率
        Dim intRight As Integer = e.MarginBounds.Right / mcint倍率
        Dim intCnt As Integer
        Dim strDate As String = gFrmプリント範囲.txt日付From.Text

        g.ScaleTransform(mcint倍率, mcint倍率)
        mintPage = mintPage + 1
        '頁ヘッダー
        g.DrawString(gHeaderTitle, mfntタイトル, Brushes.Black, New RectangleF(x, y, intRight - x, 25), New StringFormat With {.Alignment = StringAlignment.Center})
        y = y + 28
        Select Case gintRbnFlag2
            Case 3 : strDate = "【月次】 " & strDate
            Case 5 : strDate = "【年次】 " & strDate
            Case 6 : strDate = "【期間指定】 " & strDate & " ～ " & gFrmプリント範囲.txt日付To.Text
        End Select
        g.DrawString(strDate, mfnt明細, Brushes.Black, x, y)
        subStr(g, gstrPGMID & "   " & mintPage & " / " & Math.Max(1, Math.Ceiling(gdtbMain.Rows.Count / mcint頁行数)) & " 頁", x, y, intRight - x, True)
        y = y + mcint行高 + 4
        g.DrawLine(Pens.Black, x, y, intRight, y)

        '見出し
        With gudt帳票ヘッダー項目Data(2)
            sub左欄(g, x, y, Trim(.mstrHeaderNm1), Trim(.mstrHeaderNm2), Trim(.mstrHeaderNm3), Trim(.mstrHeaderNm4), Trim(.mstrHeaderNm5), Trim(.mstrHeaderNm6))
        End With
        With gudt帳票ヘッダー項目Data(1)
            Dim str見出し() As String = {.mstrHeaderNm6, .mstrHeaderNm7, .mstrHeaderNm10, .mstrHeaderNm11, If(.mstrHeaderNm19 = "", "振替＋", .mstrHeaderNm19),
                                      If(.mstrHeaderNm20 = "", "振替－", .mstrHeaderNm20), .mstrHeaderNm18, .mstrHeaderNm8, .mstrHeaderNm12, .mstrHeaderNm13}
            For i As Integer = 0 To 9
                subStr(g, Trim(str見出し(i)), x + 200 + i * mcint金額幅, y + mcint行高 + 2, mcint金額幅, True)
            Next
            sub右欄(g, x, y, New String() {.mstrHeaderNm14, .mstrHeaderNm16, .mstrHeaderNm9, .mstrHeaderNm15, .mstrHeaderNm17,
                                          If(.mstrHeaderNm23 = "", "(売変格下)", .mstrHeaderNm23), "", "", If(.mstrHeaderNm24 = "", "在庫売上", .mstrHeaderNm24)}, 0)
        End With
        y = y + mcint行高 * 3 + 6
        g.DrawLine(Pens.Black, x, y, intRight, y)

        '明細（１行１ブロック）
        Do While mintRow < gdtbMain.Rows.Count And intCnt < mcint頁行数
            sub明細印字(g, gdtbMain.Rows(mintRow), x, y + 2)
            y = y + mcint行高 * 3 + 6
            g.DrawLine(Pens.Gray, x, y, intRight, y)
            mintRow = mintRow + 1
            intCnt = intCnt + 1
        Loop
        e.HasMorePages = mintRow < gdtbMain.Rows.Count
    End Sub

    '１ブロックの印字
    Private Sub sub明細印字(ByVal g As Graphics, ByVal drow As DataRow, ByVal x As Integer, ByVal y As Integer)
        Dim str() As String = fnc明細文字(drow)
        sub左欄(g, x, y, str(0), str(1), str(2), str(3), str(4), str(5))
        With gudt帳票ヘッダー項目Data(1)
            Dim str段() As String = {.mstrHeaderNm3, .mstrHeaderNm4, .mstrHeaderNm5}
            For k As Integer = 0 To 2
                subStr(g, Trim(str段(k)), x + 170, y + k * mcint行高, 30, False)
                For i As Integer = 0 To 9
                    subStr(g, str(6 + k * 10 + i), x + 200 + i * mcint金額幅, y + k * mcint行高, mcint金額幅, True)
                Next
            Next
        End With
        sub右欄(g, x, y, str, 36)
    End Sub

    '１ブロックの文字（ＣＳＶと同じ値・計算）
    '0-5:店舗・店舗名称・大分類・大分類名称・季節・季節名称、6-35:10項目×(数量・原価・売価)の段順、
    '36-44:予算・粗利益・(売上値引)／達成率・粗利率・(売変格下)／空・空・在庫売上
    Public Function fnc明細文字(ByVal drow As DataRow) As String()
        Dim str(44) As String
        Dim decARARI As Decimal
        Dim decUrikin As Decimal

        If CInt(drow.Item("TENPO")) = 99999 Then
            str(0) = ""
            str(1) = "店舗合計"
        Else
            str(0) = drow.Item("TENPO").ToString
            str(1) = gFnc店舗名称取得(drow.Item("TENPO"))
        End If
        str(2) = drow.Item("DBNRI").ToString
        str(3) = gFnc大分類名称取得(drow.Item("DBNRI"))
        If gblnKisetuOutput Then
            str(4) = drow.Item("KISETU").ToString
            str(5) = gFnc季節名称取得(drow.Item("KISETU"))
        End If

        For k As Integer = 0 To 2
            For i As Integer = 0 To 9
                Dim dec値 As Decimal = 0
                If i = 6 Then   '入庫計：仕入～振替－の合計
                    For j As Integer = 1 To 5
                        dec値 = dec値 + CDec(drow.Item(mstr項目(j) & mstr段(k)))
                    Next
                ElseIf i = 7 And k = 2 Then   '売上の売価は売上金額
                    dec値 = CDec(drow.Item("URIALL_URKEI"))
                Else
                    dec値 = CDec(drow.Item(mstr項目(i) & mstr段(k)))
                End If
                str(6 + k * 10 + i) = Format(dec値, "#,##0")
            Next
        Next

        '予算
        str(36) = Format(CDec(drow.Item("YOS_B_ZAIKO")), "#,##0")
        '達成率（帳簿在庫原価／予算）
        If CDec(drow.Item("YOS_B_ZAIKO")) = 0 Or CDec(drow.Item("EZAI_TY_DKEI")) = 0 Then
            str(39) = Format(0, "0.00")
        Else
            str(39) = Format(CDec(drow.Item("EZAI_TY_DKEI")) / CDec(drow.Item("YOS_B_ZAIKO")) * 100, "#,##0.00")
        End If
        '粗利益・粗利率
        If gintSORI_Type = 0 Then
            decARARI = drow.Item("URIALL_DKEI")
        Else
            decARARI = CDec(drow.Item("URIALL_DKEI")) - CDec(drow.Item("ROSS"))
        End If
        decUrikin = drow.Item("URIALL_URKEI")
        str(37) = Format(decUrikin - decARARI, "#,##0")
        If decUrikin - decARARI < 1 Or decUrikin < 1 Then
            str(40) = Format(0, "0.00")
        Else
            str(40) = Format((decUrikin - decARARI) / decUrikin * 100, "##0.00")
        End If
        '(売上値引)
        If gintUriNebki = 1 Then
            str(38) = Format(CDec(drow.Item("URIALL_UNEBIK")) * -1, "#,##0")
        Else
            str(38) = Format(CDec(drow.Item("URIALL_UKEI")) - CDec(drow.Item("URIALL_URKEI")), "#,##0")
        End If
        '(売変格下)・在庫売上
        str(41) = Format(CDec(drow.Item("BHN_O_UKEI")), "#,##0")
        str(42) = ""
        str(43) = ""
        str(44) = Format(CDec(drow.Item("URIALL_UKEI")), "#,##0")
        Return str
    End Function

    '左欄：店舗・大分類・季節（季節は季節別出力のときだけ）
    Private Sub sub左欄(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal str店舗 As String, ByVal str店舗名 As String,
                      ByVal str大分類 As String, ByVal str大分類名 As String, ByVal str季節 As String, ByVal str季節名 As String)
        subStr(g, str店舗, x, y, 40, True)
        subStr(g, str店舗名, x + 42, y, 128, False)
        subStr(g, str大分類, x, y + mcint行高, 40, True)
        subStr(g, str大分類名, x + 42, y + mcint行高, 128, False)
        If gblnKisetuOutput Then
            subStr(g, str季節, x, y + mcint行高 * 2, 40, True)
            subStr(g, str季節名, x + 42, y + mcint行高 * 2, 128, False)
        End If
    End Sub

    '右欄：３列×３段（予算・粗利益・売上値引／達成率・粗利率・売変格下／在庫売上）
    Private Sub sub右欄(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal str値() As String, ByVal intStart As Integer)
        For i As Integer = 0 To 8
            subStr(g, Trim(str値(intStart + i)), x + 200 + 10 * mcint金額幅 + (i Mod 3) * 70, y + (i \ 3) * mcint行高, 70, True)
        Next
    End Sub

    Private Sub subStr(ByVal g As Graphics, ByVal str As String, ByVal x As Integer, ByVal y As Integer, ByVal intWidth As Integer, ByVal blnRight As Boolean)
        Dim sf As New StringFormat With {.Alignment = If(blnRight, StringAlignment.Far, StringAlignment.Near), .Trimming = StringTrimming.None, .FormatFlags = StringFormatFlags.NoWrap}
        g.DrawString(str, mfnt明細, Brushes.Black, New RectangleF(x, y, intWidth - 2, mcint行高), sf)
    End Sub

    Private Sub btn閉じる_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn閉じる.Click
        Me.Close()
    End Sub

    Private Sub btn前頁_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn前頁.Click
        ppvPreview.StartPage = Math.Max(0, ppvPreview.StartPage - 1)
    End Sub

    Private Sub btn次頁_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn次頁.Click
        ppvPreview.StartPage = ppvPreview.StartPage + 1
    End Sub

    '原寸と全体（頁を画面に合わせる）の切替
    Private Sub btn全体_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn全体.Click
        If ppvPreview.AutoZoom Then
            ppvPreview.Zoom = 1 / mcint倍率
            btn全体.Text = "全体"
        Else
            ppvPreview.AutoZoom = True
            btn全体.Text = "原寸"
        End If
    End Sub

    Private Sub mFrmRptPrint_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1, Keys.Escape : Me.Close()
            Case Keys.PageUp : btn前頁.PerformClick()
            Case Keys.PageDown : btn次頁.PerformClick()
        End Select
    End Sub

End Class
