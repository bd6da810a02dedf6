' Fills the aggregation-detail form's parameter set from the print-range form before an
' aggregation runs. The form's new parameters are cleared first, fixed options and index hints are
' set, and then each criterion is handled according to its gudt項目Data flag. Flags 10 and 11 hand
' the choice to a matching _範囲_To_集計 routine that copies the selected codes. Other active flags
' turn the From/To text boxes into Long bounds on a gPara基本 slot. A From of 0 with a To at the
' field's maximum leaves that slot untouched, so no filter is applied.
Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports.Viewer.Win
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Partial Public Class mFrmH2432MT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the common parameters for gFrm集計明細. The gudt項目Data index does not always match the
    ''' gPara基本 slot it feeds: class item 12 goes to slot 9, product 9 to 10, customer 10 to 12,
    ''' consignment 13 to 19, report 14 to 15, register 15 to 20, part number 16 to 26, colour 17 to
    ''' 27, size 18 to 28 and season 19 to 29. Every numeric text box read here must hold numeric
    ''' text, because CLng raises an exception on anything else.
    ''' </summary>
    Private Sub sub集計明細_共通項目作成()

        '集計明細送り先
        With gFrm集計明細
            'NEWパラメータのみクリア
            Call .subPara_new()
            'パラメータセット()
            .gintDataTableNo = 1 'テーブルNO
            .gintBaraType = 1   'データタイプ（1:実績）
            .gblnFrmDisp = True 'フォーム表示()
            .gintTanaDate = 0   '棚卸基準日

            ' The store slot gets group 0, while the large category below gets 1 and the season
            ' gets 2.
            .gPara基本(3).intGroup = 0

            '改行設定
            .gPara基本(4).intGroup = 1 '大分類
            ' Season grouping is set only when gblnKisetuOutput is on; otherwise slot 29 keeps its
            ' cleared group.
            If gblnKisetuOutput = True Then .gPara基本(29).intGroup = 2 '季節
            ' 2010/11/09 ヒント追加
            .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_3) */ " 'URTZM)
            .gParaヒント(6).strHinto = " /*+ INDEX(sitzm sitzm_idx_3) */ " 'SITZM)
            .gParaヒント(8).strHinto = " /*+ INDEX(idotz idotz_idx_3) */ " 'IDOTZ)

            '-----------------------------------------------
            '店舗
            If gudt項目Data(1).mintFlag <> 0 Then '(1).mintFlag 0=なし 1=単一 
                ' 99999 means the store is chosen on screen. Any other value forces that one store
                ' as both bounds; for example, 120 gives lngFrom = lngTo = 120.
                If gintIni処理店舗 = 99999 Then
                    ' Flags 10 and 11 mean stores were picked in the selection form, so a code
                    ' list is copied instead of a From/To range.
                    If gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11 Then   '店舗(範囲・複数)
                        Call sub店舗_範囲_To_集計()
                    Else
                        ' From 0 with To of 99999 or more covers every store. This branch is the
                        ' only one that clears blnWhereFlag explicitly; the other criteria just
                        ' skip the slot.
                        If CLng(gFrmプリント範囲.txt店舗From.Text) = 0 And CLng(gFrmプリント範囲.txt店舗To.Text) >= 99999 Then
                            .gPara基本(3).blnWhereFlag = False
                        Else
                            .gPara基本(3).blnWhereFlag = True
                            .gPara基本(3).lngFrom = CLng(gFrmプリント範囲.txt店舗From.Text)
                            .gPara基本(3).lngTo = CLng(gFrmプリント範囲.txt店舗To.Text)
                        End If
                    End If
                Else
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗
                End If
            End If

            '-----------------------------------------------
            '大分類
            If gudt項目Data(4).mintFlag = 1 Then '(4).mintFlag 0=なし 1=単一 10=選択(複数)
                ' Only flag 1 is handled for the large category; any other non-zero flag sets
                ' nothing. The empty Then branch means a full 0–9999 range adds no condition.
                If CLng(gFrmプリント範囲.txt大分類From.Text) = 0 And CLng(gFrmプリント範囲.txt大分類To.Text) >= 9999 Then
                Else
                    .gPara基本(4).blnWhereFlag = True
                    ' With mintToTxtFlag = 1 the To box supplies the upper bound. Otherwise the
                    ' From value is used for both ends, giving an exact match: From 12 and To 30
                    ' yields 12..12.
                    If gudt項目Data(4).mintToTxtFlag = 1 Then
                        .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類To.Text)
                    Else
                        .gPara基本(4).lngFrom = CLng(gFrmプリント範囲.txt大分類From.Text)
                        .gPara基本(4).lngTo = CLng(gFrmプリント範囲.txt大分類From.Text)
                    End If
                End If
            End If

            '-----------------------------------------------
            '分類
            If gudt項目Data(5).mintFlag = 1 Then '(5).mintFlag 0=なし 1=単一
                ' Same full-range test and single-value rule as the large category, applied to
                ' slot 5.
                If CLng(gFrmプリント範囲.txt分類From.Text) = 0 And CLng(gFrmプリント範囲.txt分類To.Text) >= 9999 Then
                Else
                    .gPara基本(5).blnWhereFlag = True
                    If gudt項目Data(5).mintToTxtFlag = 1 Then
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類To.Text)
                    Else
                        .gPara基本(5).lngFrom = CLng(gFrmプリント範囲.txt分類From.Text)
                        .gPara基本(5).lngTo = CLng(gFrmプリント範囲.txt分類From.Text)
                    End If
                End If
            End If

            '-----------------------------------------------
            '部門
            If gudt項目Data(6).mintFlag <> 0 Then '部門
                ' Department accepts selection flags 10 and 11 as well as a typed range, unlike
                ' the large category and category.
                If gudt項目Data(6).mintFlag = 10 Or gudt項目Data(6).mintFlag = 11 Then   '部門(範囲・複数)
                    Call sub部門_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt部門From.Text) = 0 And CLng(gFrmプリント範囲.txt部門To.Text) >= 9999 Then
                    Else
                        .gPara基本(6).blnWhereFlag = True
                        If gudt項目Data(6).mintToTxtFlag = 1 Then
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門To.Text)
                        Else
                            .gPara基本(6).lngFrom = CLng(gFrmプリント範囲.txt部門From.Text)
                            .gPara基本(6).lngTo = CLng(gFrmプリント範囲.txt部門From.Text)
                        End If
                    End If
                End If
            End If

            '-----------------------------------------------
            '仕入先FROM
            If gudt項目Data(7).mintFlag <> 0 Then '(7).mintFlag 0=なし 1=単一 10=選択(範囲) 11=選択(複数)
                If gudt項目Data(7).mintFlag = 10 Or gudt項目Data(7).mintFlag = 11 Then   '仕入先(範囲・複数)
                    Call sub仕入先_範囲_To_集計()
                Else
                    ' The supplier full range runs up to 999999, two digits wider than the
                    ' department limit.
                    If CLng(gFrmプリント範囲.txt仕入先From.Text) = 0 And CLng(gFrmプリント範囲.txt仕入先To.Text) >= 999999 Then
                    Else
                        .gPara基本(7).blnWhereFlag = True
                        If gudt項目Data(7).mintToTxtFlag = 1 Then
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先To.Text)
                        Else
                            .gPara基本(7).lngFrom = CLng(gFrmプリント範囲.txt仕入先From.Text)
                            .gPara基本(7).lngTo = CLng(gFrmプリント範囲.txt仕入先From.Text)
                        End If
                    End If
                End If
            End If

            '-----------------------------------------------
            'メーカー
            If gudt項目Data(8).mintFlag <> 0 Then
                If gudt項目Data(8).mintFlag = 10 Or gudt項目Data(8).mintFlag = 11 Then   'メーカー(範囲・複数)
                    Call subメーカー_範囲_To_集計()
                Else
                    ' For makers the full range is only recognised from a To of 999999999 upward.
                    If CLng(gFrmプリント範囲.txtメーカーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtメーカーTo.Text) >= 999999999 Then
                    Else
                        .gPara基本(8).blnWhereFlag = True
                        If gudt項目Data(8).mintToTxtFlag = 1 Then
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーTo.Text)
                        Else
                            .gPara基本(8).lngFrom = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                            .gPara基本(8).lngTo = CLng(gFrmプリント範囲.txtメーカーFrom.Text)
                        End If
                    End If
                End If
            End If

            '-----------------------------------------------
            'クラス
            If gudt項目Data(12).mintFlag = 1 Then
                ' Class reads item 12 but writes slot 9.
                If CLng(gFrmプリント範囲.txtクラスFrom.Text) = 0 And CLng(gFrmプリント範囲.txtクラスTo.Text) >= 9999 Then
                Else
                    .gPara基本(9).blnWhereFlag = True
                    If gudt項目Data(12).mintToTxtFlag = 1 Then
                        .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスTo.Text)
                    Else
                        .gPara基本(9).lngFrom = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                        .gPara基本(9).lngTo = CLng(gFrmプリント範囲.txtクラスFrom.Text)
                    End If
                End If
            End If

            '-----------------------------------------------
            '商品
            If gudt項目Data(9).mintFlag <> 0 Then
                ' The 13-digit limit fits in a Long, so CLng does not overflow here. Product item
                ' 9 writes slot 10.
                If CLng(gFrmプリント範囲.txt商品From.Text) = 0 And CLng(gFrmプリント範囲.txt商品To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(10).blnWhereFlag = True
                    If gudt項目Data(9).mintToTxtFlag = 1 Then
                        .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品To.Text)
                    Else
                        .gPara基本(10).lngFrom = CLng(gFrmプリント範囲.txt商品From.Text)
                        .gPara基本(10).lngTo = CLng(gFrmプリント範囲.txt商品From.Text)
                    End If
                End If
            End If

            '-----------------------------------------------
            '担当者
            If gudt項目Data(11).mintFlag = 1 Then
                ' Staff item 11 writes slot 11 and uses the same 13-digit full-range limit as
                ' product.
                If CLng(gFrmプリント範囲.txt担当者From.Text) = 0 And CLng(gFrmプリント範囲.txt担当者To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(11).blnWhereFlag = True
                    If gudt項目Data(11).mintToTxtFlag = 1 Then
                        .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者To.Text)
                    Else
                        .gPara基本(11).lngFrom = CLng(gFrmプリント範囲.txt担当者From.Text)
                        .gPara基本(11).lngTo = CLng(gFrmプリント範囲.txt担当者From.Text)
                    End If
                End If
            End If
            '得意先
            If gudt項目Data(10).mintFlag = 1 Then
                ' Customer item 10 writes slot 12.
                If CLng(gFrmプリント範囲.txt得意先From.Text) = 0 And CLng(gFrmプリント範囲.txt得意先To.Text) >= 9999999999999 Then
                Else
                    .gPara基本(12).blnWhereFlag = True
                    If gudt項目Data(10).mintToTxtFlag = 1 Then
                        .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先To.Text)
                    Else
                        .gPara基本(12).lngFrom = CLng(gFrmプリント範囲.txt得意先From.Text)
                        .gPara基本(12).lngTo = CLng(gFrmプリント範囲.txt得意先From.Text)
                    End If
                End If
            End If

            '-----------------------------------------------
            '委託コード
            If gudt項目Data(13).mintFlag = 1 Then
                ' Here only a To equal to 999999999 counts as the full range, not >= as elsewhere.
                ' So From 0 with To 1000000000 still sets slot 19 to 0..1000000000.
                If CLng(gFrmプリント範囲.txt委託From.Text) = 0 And CLng(gFrmプリント範囲.txt委託To.Text) = 999999999 Then
                Else
                    .gPara基本(19).blnWhereFlag = True
                    If gudt項目Data(13).mintToTxtFlag = 1 Then
                        .gPara基本(19).lngFrom = CLng(gFrmプリント範囲.txt委託From.Text)
                        .gPara基本(19).lngTo = CLng(gFrmプリント範囲.txt委託To.Text)
                    Else
                        .gPara基本(19).lngFrom = CLng(gFrmプリント範囲.txt委託From.Text)
                        .gPara基本(19).lngTo = CLng(gFrmプリント範囲.txt委託From.Text)
                    End If
                End If
            End If

            '-----------------------------------------------
            'レポート
            If gudt項目Data(14).mintFlag = 1 Then
                ' Report item 14 fills slot 15.
                If CLng(gFrmプリント範囲.txtレポートFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレポートTo.Text) >= 9999 Then
                Else
                    .gPara基本(15).blnWhereFlag = True
                    If gudt項目Data(14).mintToTxtFlag = 1 Then
                        .gPara基本(15).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                        .gPara基本(15).lngTo = CLng(gFrmプリント範囲.txtレポートTo.Text)
                    Else
                        .gPara基本(15).lngFrom = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                        .gPara基本(15).lngTo = CLng(gFrmプリント範囲.txtレポートFrom.Text)
                    End If
                End If
            End If

            '-----------------------------------------------
            'レジ
            If gudt項目Data(15).mintFlag = 1 Then
                ' Register item 15 fills slot 20.
                If CLng(gFrmプリント範囲.txtレジFrom.Text) = 0 And CLng(gFrmプリント範囲.txtレジTo.Text) >= 9999 Then
                Else
                    .gPara基本(20).blnWhereFlag = True
                    If gudt項目Data(15).mintToTxtFlag = 1 Then
                        .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)
                        .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジTo.Text)
                    Else
                        .gPara基本(20).lngFrom = CLng(gFrmプリント範囲.txtレジFrom.Text)
                        .gPara基本(20).lngTo = CLng(gFrmプリント範囲.txtレジFrom.Text)
                    End If
                End If
            End If

            '品番
            If gudt項目Data(16).mintFlag = 1 Then
                ' Part numbers are compared as text with the default binary string comparison.
                ' Only From is trimmed, and the untrimmed text goes into gstrHINBANFrom/To rather
                ' than the Long bounds, while slot 26 marks the filter as active.
                If gFrmプリント範囲.txt品番From.Text.Trim = "" And gFrmプリント範囲.txt品番to.Text >= "zzzzzzzzzzzzzzz" Then '更新
                Else
                    .gPara基本(26).blnWhereFlag = True
                    If gudt項目Data(16).mintToTxtFlag = 1 Then
                        .gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                        .gstrHINBANTo = gFrmプリント範囲.txt品番to.Text '更新
                    Else
                        .gstrHINBANFrom = gFrmプリント範囲.txt品番From.Text
                        .gstrHINBANTo = gFrmプリント範囲.txt品番From.Text
                    End If
                End If
            End If

            'カラー
            If gudt項目Data(17).mintFlag = 1 Then
                ' Colour and size both treat 0..999 as the full range and fill slots 27 and 28.
                If CLng(gFrmプリント範囲.txtカラーFrom.Text) = 0 And CLng(gFrmプリント範囲.txtカラーTo.Text) >= 999 Then
                Else
                    .gPara基本(27).blnWhereFlag = True
                    If gudt項目Data(17).mintToTxtFlag = 1 Then
                        .gPara基本(27).lngFrom = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                        .gPara基本(27).lngTo = CLng(gFrmプリント範囲.txtカラーTo.Text)
                    Else
                        .gPara基本(27).lngFrom = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                        .gPara基本(27).lngTo = CLng(gFrmプリント範囲.txtカラーFrom.Text)
                    End If
                End If
            End If

            'サイズ
            If gudt項目Data(18).mintFlag = 1 Then
                If CLng(gFrmプリント範囲.txtサイズFrom.Text) = 0 And CLng(gFrmプリント範囲.txtサイズTo.Text) >= 999 Then
                Else
                    .gPara基本(28).blnWhereFlag = True
                    If gudt項目Data(18).mintToTxtFlag = 1 Then
                        .gPara基本(28).lngFrom = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                        .gPara基本(28).lngTo = CLng(gFrmプリント範囲.txtサイズTo.Text)
                    Else
                        .gPara基本(28).lngFrom = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                        .gPara基本(28).lngTo = CLng(gFrmプリント範囲.txtサイズFrom.Text)
                    End If
                End If
            End If

            'ｼｰｽﾞﾝCD更新 2016/08/02
            '-----------------------------------------------
            '季節FROM
            If gudt項目Data(19).mintFlag <> 0 Then '(19).mintFlag 0=なし 1=単一 10=選択(範囲) 11=選択(複数)
                ' Season follows the supplier pattern, with flags 10 and 11 delegated and a full
                ' range of 0..999, writing slot 29.
                If gudt項目Data(19).mintFlag = 10 Or gudt項目Data(19).mintFlag = 11 Then   '季節(範囲・複数)
                    Call sub季節_範囲_To_集計()
                Else
                    If CLng(gFrmプリント範囲.txt季節From.Text) = 0 And CLng(gFrmプリント範囲.txt季節To.Text) >= 999 Then
                    Else
                        .gPara基本(29).blnWhereFlag = True
                        If gudt項目Data(19).mintToTxtFlag = 1 Then
                            .gPara基本(29).lngFrom = CLng(gFrmプリント範囲.txt季節From.Text)
                            .gPara基本(29).lngTo = CLng(gFrmプリント範囲.txt季節To.Text)
                        Else
                            .gPara基本(29).lngFrom = CLng(gFrmプリント範囲.txt季節From.Text)
                            .gPara基本(29).lngTo = CLng(gFrmプリント範囲.txt季節From.Text)
                        End If
                    End If
                End If
            End If

            '-----------------------------------------------
        End With

    End Sub

    ''' <summary>
    ''' Rebuilds the target form's store code array from the rows ticked in the store selection
    ''' form. For example, with intMax 5 and rows 1 and 3 ticked, the array becomes the codes of
    ''' those two rows and mintTENPO_Free_MAX becomes 2.
    ''' </summary>
    Private Sub sub店舗_範囲_To_集計()

        Dim intMax As Integer,       '店舗選択フォームの最大数
            i As Integer = 0,               '添字
            c As Integer = -1          '対象新SET用添字

        ' Only the first intMax rows of the selection form's array are examined.
        intMax = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max

        With gFrm集計明細

            ' The filter is switched on even if no row is ticked. In that case the array stays
            ' empty and its count stays 0.
            .gPara基本(3).blnWhereFlag = True '対象

            '各SET配列を初期化
            ReDim .mudtTENPO_SET(-1)                 '配列

            .mintTENPO_Free_MAX = 0                   '配列の最大数
            .mblnTenpoFree = True                   '複数選択する場合はTrue

            ' 対象データのみを新SET変数へRedim
            For i = 0 To intMax - 1
                ' c starts at -1, so the first ticked row lands at index 0. Each hit grows the
                ' array by one with Preserve, keeping earlier codes in selection order, and the
                ' count is kept as c + 1.
                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(i).blnTSEL = True Then
                    c = c + 1
                    .mintTENPO_Free_MAX = c + 1                        '配列の最大数
                    ReDim Preserve .mudtTENPO_SET(c)                  '配列
                    ' Only the store code intCd is copied, so the target array holds codes rather
                    ' than whole selection records.
                    .mudtTENPO_SET(c) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(i).intCd
                End If
            Next

        End With
    End Sub
End Class
