' Adds amounts from a source DataRow into a matching target row, with the set of columns chosen by
' a numeric type, and handles the buttons on the print-range panel gFrmプリント範囲. On every button
' event, the handler first resets the panel display and records which of six radio buttons is
' checked. For preview, print, PDF and CSV, the order of steps is fixed: fnc実行条件チェック must pass,
' then subプリント実行処理 runs, and output continues only when mdecRec_Cnt is above zero. gintPrintType
' is set to 1, 2 or 3 just before the shared mFrmRptPrint viewer is shown. Messages are passed by
' writing CntFP.mcntFPstrMsg and then calling cntsubFP_Disp(5).
Partial Public Class mFrmH2432MT
	Inherits System.Windows.Forms.Form

	'********************************************************************************
	' 機能　: 更新処理(指定列の加算)
	' 戻り値: 
	' 備考　: intType:加算する項目
	'********************************************************************************
	Private Sub subMain_Update(ByVal intType As Integer, ByVal rowFind As DataRow, ByVal dRow As DataRow)
		
		' Each case adds source columns into rowFind with CDec, so every column touched must hold
		' a numeric value; CDec throws on DBNull. A type outside 1 to 5 leaves rowFind unchanged.
		' Because every step adds to what is already there, calling twice with the same dRow
		' counts it twice.
		Select Case intType
			
			Case 1	'移動
				' TOT1 amounts go both into the SZAI_TA columns and into the EZAI_TY running
				' totals. EZAI_TY_URKEI receives TOT1_UKEI, because dRow is not read for a
				' separate URKEI amount here.
				rowFind.Item("SZAI_TA_KOSU") = CDec(rowFind.Item("SZAI_TA_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
				rowFind.Item("SZAI_TA_DKEI") = CDec(rowFind.Item("SZAI_TA_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
				rowFind.Item("SZAI_TA_UKEI") = CDec(rowFind.Item("SZAI_TA_UKEI")) + CDec(dRow.Item("TOT1_UKEI"))
				
				rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
				rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
				rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("TOT1_UKEI"))
				rowFind.Item("EZAI_TY_URKEI") = CDec(rowFind.Item("EZAI_TY_URKEI")) + CDec(dRow.Item("TOT1_UKEI"))
				
			Case 2	'売上分類計
				' Across the whole of case 2, the net change to EZAI_TY_KOSU is SIRALL − URIALL +
				' TOT2 + TOT1 + ZAI_R + TOT4 + TOT3. For example, starting at 10 with SIRALL 5,
				' URIALL 3, TOT2 1, TOT1 2 and the rest 0 gives 10 + 5 − 3 + 1 + 2 = 15.
				rowFind.Item("SIRALL_KOSU") = CDec(rowFind.Item("SIRALL_KOSU")) + CDec(dRow.Item("SIRALL_KOSU"))
				rowFind.Item("SIRALL_DKEI") = CDec(rowFind.Item("SIRALL_DKEI")) + CDec(dRow.Item("SIRALL_DKEI"))
				rowFind.Item("SIRALL_UKEI") = CDec(rowFind.Item("SIRALL_UKEI")) + CDec(dRow.Item("SIRALL_UKEI"))
				
				rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("SIRALL_KOSU"))
				rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("SIRALL_DKEI"))
				rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("SIRALL_UKEI"))
				rowFind.Item("EZAI_TY_URKEI") = CDec(rowFind.Item("EZAI_TY_URKEI")) + CDec(dRow.Item("SIRALL_UKEI"))
				
				rowFind.Item("URIALL_KOSU") = CDec(rowFind.Item("URIALL_KOSU")) + CDec(dRow.Item("URIALL_KOSU"))
				rowFind.Item("URIALL_DKEI") = CDec(rowFind.Item("URIALL_DKEI")) + CDec(dRow.Item("URIALL_DKEI"))
				rowFind.Item("URIALL_URKEI") = CDec(rowFind.Item("URIALL_URKEI")) + CDec(dRow.Item("URIALL_URKEI"))
				rowFind.Item("URIALL_UKEI") = CDec(rowFind.Item("URIALL_UKEI")) + CDec(dRow.Item("URIALL_UKEI"))
				rowFind.Item("URIALL_UNEBIK") = CDec(rowFind.Item("URIALL_UNEBIK")) + CDec(dRow.Item("URIALL_UNEBIK"))
				
				' URIALL is the only group subtracted from EZAI_TY. Its URKEI column subtracts
				' URIALL_URKEI, while every addition into EZAI_TY_URKEI uses a UKEI amount.
				rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) - CDec(dRow.Item("URIALL_KOSU"))
				rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) - CDec(dRow.Item("URIALL_DKEI"))
				rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) - CDec(dRow.Item("URIALL_UKEI"))
				rowFind.Item("EZAI_TY_URKEI") = CDec(rowFind.Item("EZAI_TY_URKEI")) - CDec(dRow.Item("URIALL_URKEI"))
				
				'振替出
				rowFind.Item("IDO_O_KOSU") = CDec(rowFind.Item("IDO_O_KOSU")) + CDec(dRow.Item("TOT2_KOSU"))
				rowFind.Item("IDO_O_DKEI") = CDec(rowFind.Item("IDO_O_DKEI")) + CDec(dRow.Item("TOT2_DKEI"))
				rowFind.Item("IDO_O_UKEI") = CDec(rowFind.Item("IDO_O_UKEI")) + CDec(dRow.Item("TOT2_UKEI"))
				
				' TOT2 is added to EZAI_TY, not subtracted, even though it is stored in the IDO_O
				' columns.
				rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("TOT2_KOSU"))
				rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("TOT2_DKEI"))
				rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("TOT2_UKEI"))
				rowFind.Item("EZAI_TY_URKEI") = CDec(rowFind.Item("EZAI_TY_URKEI")) + CDec(dRow.Item("TOT2_UKEI"))
				
				'振替入
				rowFind.Item("IDO_I_KOSU") = CDec(rowFind.Item("IDO_I_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
				rowFind.Item("IDO_I_DKEI") = CDec(rowFind.Item("IDO_I_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
				rowFind.Item("IDO_I_UKEI") = CDec(rowFind.Item("IDO_I_UKEI")) + CDec(dRow.Item("TOT1_UKEI"))
				
				rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("TOT1_KOSU"))
				rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("TOT1_DKEI"))
				rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("TOT1_UKEI"))
				rowFind.Item("EZAI_TY_URKEI") = CDec(rowFind.Item("EZAI_TY_URKEI")) + CDec(dRow.Item("TOT1_UKEI"))
				
				'在庫
				rowFind.Item("ZAI_R_KOSU") = CDec(rowFind.Item("ZAI_R_KOSU")) + CDec(dRow.Item("ZAI_R_KOSU"))
				rowFind.Item("ZAI_R_DKEI") = CDec(rowFind.Item("ZAI_R_DKEI")) + CDec(dRow.Item("ZAI_R_DKEI"))
				rowFind.Item("ZAI_R_UKEI") = CDec(rowFind.Item("ZAI_R_UKEI")) + CDec(dRow.Item("ZAI_R_UKEI"))
				
				rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("ZAI_R_KOSU"))
				rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("ZAI_R_DKEI"))
				rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("ZAI_R_UKEI"))
				rowFind.Item("EZAI_TY_URKEI") = CDec(rowFind.Item("EZAI_TY_URKEI")) + CDec(dRow.Item("ZAI_R_UKEI"))
				
				'不良出庫
				rowFind.Item("FUR_O_KOSU") = CDec(rowFind.Item("FUR_O_KOSU")) + CDec(dRow.Item("TOT4_KOSU"))
				rowFind.Item("FUR_O_DKEI") = CDec(rowFind.Item("FUR_O_DKEI")) + CDec(dRow.Item("TOT4_DKEI"))
				rowFind.Item("FUR_O_UKEI") = CDec(rowFind.Item("FUR_O_UKEI")) + CDec(dRow.Item("TOT4_UKEI"))
				
				rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("TOT4_KOSU"))
				rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("TOT4_DKEI"))
				rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("TOT4_UKEI"))
				rowFind.Item("EZAI_TY_URKEI") = CDec(rowFind.Item("EZAI_TY_URKEI")) + CDec(dRow.Item("TOT4_UKEI"))
				
				'不良入庫
				rowFind.Item("FUR_I_KOSU") = CDec(rowFind.Item("FUR_I_KOSU")) + CDec(dRow.Item("TOT3_KOSU"))
				rowFind.Item("FUR_I_DKEI") = CDec(rowFind.Item("FUR_I_DKEI")) + CDec(dRow.Item("TOT3_DKEI"))
				rowFind.Item("FUR_I_UKEI") = CDec(rowFind.Item("FUR_I_UKEI")) + CDec(dRow.Item("TOT3_UKEI"))
				
				rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("TOT3_KOSU"))
				rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("TOT3_DKEI"))
				rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("TOT3_UKEI"))
				rowFind.Item("EZAI_TY_URKEI") = CDec(rowFind.Item("EZAI_TY_URKEI")) + CDec(dRow.Item("TOT3_UKEI"))
				
			Case 3	'前月在庫
				
				' Case 3 touches only YOS_B_ZAIKO; the EZAI_TY totals are left as they are.
				rowFind.Item("YOS_B_ZAIKO") = CDec(rowFind.Item("YOS_B_ZAIKO")) + CDec(dRow.Item("YOS_B_ZAIKO"))
				
			Case 4	'中消

				' The ZAI_R and EZAI_TY columns change only when gblnBumonZkubnNot2 is True. In
				' that case EZAI_TY gets TOT1 − URIALL, and ZAI_R is not added to it as it is in
				' case 2. For example, EZAI_TY_KOSU 10 with TOT1 4 and URIALL 6 becomes 8.
				If gblnBumonZkubnNot2 Then
					rowFind.Item("ZAI_R_KOSU") = CDec(rowFind.Item("ZAI_R_KOSU")) + CDec(dRow.Item("ZAI_R_KOSU"))
					rowFind.Item("ZAI_R_DKEI") = CDec(rowFind.Item("ZAI_R_DKEI")) + CDec(dRow.Item("ZAI_R_DKEI"))
					rowFind.Item("ZAI_R_UKEI") = CDec(rowFind.Item("ZAI_R_UKEI")) + CDec(dRow.Item("ZAI_R_UKEI"))
					
					rowFind.Item("EZAI_TY_KOSU") = CDec(rowFind.Item("EZAI_TY_KOSU")) + CDec(dRow.Item("TOT1_KOSU")) - CDec(dRow.Item("URIALL_KOSU"))
					rowFind.Item("EZAI_TY_DKEI") = CDec(rowFind.Item("EZAI_TY_DKEI")) + CDec(dRow.Item("TOT1_DKEI")) - CDec(dRow.Item("URIALL_DKEI"))
					rowFind.Item("EZAI_TY_UKEI") = CDec(rowFind.Item("EZAI_TY_UKEI")) + CDec(dRow.Item("TOT1_UKEI")) - CDec(dRow.Item("URIALL_UKEI"))
					rowFind.Item("EZAI_TY_URKEI") = CDec(rowFind.Item("EZAI_TY_URKEI")) + CDec(dRow.Item("TOT1_UKEI")) - CDec(dRow.Item("URIALL_URKEI"))
				End If
				' ROSS takes ZAI_R_DKEI whatever the flag, so the flag only decides whether ZAI_R
				' and EZAI_TY change alongside it.
				rowFind.Item("ROSS") = CDec(rowFind.Item("ROSS")) + CDec(dRow.Item("ZAI_R_DKEI"))
			Case 5 '納品書用計
				' Case 5 changes a single column, moving FUR_O_UKEI from dRow into BHN_O_UKEI.
				rowFind.Item("BHN_O_UKEI") = CDec(rowFind.Item("BHN_O_UKEI")) + CDec(dRow.Item("FUR_O_UKEI"))
				
		End Select

	End Sub
    '===============================================================================
    '   処理概要:   プリント範囲処理
    '   注意事項:   なし
    '-------------------------------------------------------------------------------
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        ' One viewer is created per call. Each output branch shows it at most once and then drops
        ' the reference. The settings and close branches never use it.
        Dim objView As New mFrmRptPrint
        Dim intBetu As Integer
        Dim objSub As FrmH2432MT_設定
        With gFrmプリント範囲

            '' プリントメニュー制御
            .CntFP.mcntFPintPbar(1) = 0

            ' Progress slot 1 is reset to 0 before this display call. The message is then cleared
            ' and redisplayed, so a message left by an earlier button disappears on every event.
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""

            .CntFP.cntsubFP_Disp(5)

            'プリント区分処理
            gintRbnFlag2 = 0
            ' The radio buttons are tested in order from 2_1 to 2_6, and the first checked one
            ' sets the value. If none is checked, the value stays 0, and gintRbn2_Type copies it
            ' either way.
            If (gFrmプリント範囲.rbn2_1.Checked) Then
                gintRbnFlag2 = 1
            ElseIf (gFrmプリント範囲.rbn2_2.Checked) Then
                gintRbnFlag2 = 2
            ElseIf (gFrmプリント範囲.rbn2_3.Checked) Then
                gintRbnFlag2 = 3
            ElseIf (gFrmプリント範囲.rbn2_4.Checked) Then
                gintRbnFlag2 = 4
            ElseIf (gFrmプリント範囲.rbn2_5.Checked) Then
                gintRbnFlag2 = 5
            ElseIf (gFrmプリント範囲.rbn2_6.Checked) Then
                gintRbnFlag2 = 6
            End If
            gintRbn2_Type = gintRbnFlag2

            ' e is a button code: 17 opens settings, 1 closes, 5 previews, 6 prints, 7 writes a
            ' PDF and 8 writes a CSV. Any other code does only the reset and radio reading above.
            Select Case e
                Case 17 '//　HAEDﾊﾟﾈﾙコントロールの処理
                    ' The settings form is shown modally, and cntsubFP_Disp(1) runs only after it
                    ' closes.
                    objSub = New FrmH2432MT_設定
                    objSub.ShowDialog()
                    objSub = Nothing

                    .CntFP.cntsubFP_Disp(1)
                Case 1  '//　終了ボタン押下
                    ' The panel's 担当者 value is copied to the global before the panel and this form
                    ' are closed.
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()
                Case 5  '//　「プレビュー」ボタン押下

                    '実行条件チェック
                    If Me.fnc実行条件チェック() Then

                        'プリント実行処理
                        subプリント実行処理()

                        ' Preview needs a positive mdecRec_Cnt, read after subプリント実行処理. With no
                        ' records nothing more happens here, and unlike the PDF and CSV branches
                        ' the message is not cleared.
                        If mdecRec_Cnt > 0 Then
                            gintPrintType = 1   'プレビュー
                            objView.ShowDialog()
                            objView = Nothing
                        End If
                    End If

                Case 6  '//　「印刷」ボタン押下

                    '実行条件チェック
                    If Me.fnc実行条件チェック() Then

                        'プリント実行処理
                        subプリント実行処理()

                        If mdecRec_Cnt > 0 Then
                            ' This follows the same path as preview, but sets gintPrintType to 2
                            ' before the viewer opens.
                            gintPrintType = 2   '印刷
                            objView.ShowDialog()
                            objView = Nothing
                        End If
                    End If

                Case 7  '//　「PDFファイル出力」ボタン押下

                    '実行条件チェック
                    If Me.fnc実行条件チェック() Then

                        'プリント実行処理
                        subプリント実行処理()

                        If mdecRec_Cnt > 0 Then
                            With gobjCommDB
                                ' Message 28 is loaded before fncPDFFile_Out runs and is shown
                                ' during the output.
                                If .FncGET_MSG(28, 28) = True Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With

                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            intBetu = Me.fncPDFFile_Out()

                            ' The viewer opens in mode 3 only when fncPDFFile_Out returns 0.
                            If intBetu = 0 Then
                                gintPrintType = 3
                                objView.ShowDialog()
                                objView = Nothing
                            End If
                        Else
                            ' With no records, the message loaded earlier is cleared and
                            ' redisplayed, and no PDF is written.
                            gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If
                Case 8  '　「csv書出」ボタン押下
                    '実行条件チェック
                    If Me.fnc実行条件チェック() Then

                        'プリント実行処理
                        subプリント実行処理()

                        If mdecRec_Cnt > 0 Then
                            ' The CSV path neither sets gintPrintType nor opens the viewer.
                            subＣＳＶ書出処理()
                        Else
                            .CntFP.mcntFPstrMsg = ""
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If
            End Select

        End With

    End Sub

	'===============================================================================
	'   処理概要:   実行条件チェック処理
	'   注意事項:   なし
	'-------------------------------------------------------------------------------
	Private Function fnc実行条件チェック() As Boolean
		' Returns False and shows message 17 when the panel's mblnERR_On is set or when neither
		' chk1_1 nor chk1_2 is checked; both failures show the same message. If FncGET_MSG returns
		' False, the message text is left unchanged, but the display is still refreshed.
		With gFrmプリント範囲

			If .mblnERR_On = True Then
				' Inside this With, the dot refers to gobjCommDB, so the panel has to be named in
				' full to set its message.
				With gobjCommDB
					If .FncGET_MSG(17, 17) = True Then
						gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
					End If
				End With

				.CntFP.cntsubFP_Disp(5)

				Return (False)
			End If

			' 物品区分
			If .chk1_1.Checked = False And .chk1_2.Checked = False Then
				With gobjCommDB
					If .FncGET_MSG(17, 17) = True Then
						gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
					End If
				End With

				.CntFP.cntsubFP_Disp(5)
				Return (False)
			End If
		End With

		' Reached only after both checks pass; the caller then runs subプリント実行処理.
		Return True
	End Function

End Class
