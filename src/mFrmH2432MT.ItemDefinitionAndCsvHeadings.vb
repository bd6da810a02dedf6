' Loads one item-definition record into the shared item table, and writes the screen's data out as
' a CSV file. The CSV export runs as a chain. subＣＳＶ書出処理 sets the common DB object's title,
' folder, file name and filter, then calls pfcCSV_Write_Main. Only on status 0 does it call
' fncCSV_Write_Head, which writes a report-type line and then calls fncCSV_Write_Title for the
' column-heading row, and only after both succeed is fncCSV_Write_Item called. Each stage returns
' False to stop the chain, and status messages are fetched by number from gobjCommDB and shown on
' the print-range form's CntFP.
Option Strict Off
Option Explicit On

Partial Public Class mFrmH2432MT
	Inherits System.Windows.Forms.Form

	'=========================================================================================
	'機能:  各項目定義のデータへの変換処理
	'
	'
	'引数:   strData  - 項目データ
	'        intI     - 開始位置
	'
	'
	'備考:  ファイルから配列へ
	'=========================================================================================
	Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
		' strData(0) is never read, because columns 1 to 18 map by position onto the record, so
		' the array needs at least 19 elements or an IndexOutOfRangeException is thrown. String
		' columns convert implicitly under Option Strict Off, so a column that cannot convert to a
		' field's type throws at run time.
		With gudt項目Data(intI)
			.mstrName = strData(1)
			.mintFlag = strData(2)
			.mintKey = strData(3)
			.mintPosX = strData(4)
			.mintPosY = strData(5)
			.mintIndex = strData(6)
			.mintTabStop = strData(7)
			.mintHome = strData(8)
			.mintOrder = strData(9)
			.mintNoteFlag = strData(10)
			.mstrNoteContents = strData(11)
			' Column 12 is read only for items whose flag is 1, and every other item gets 0
			' whatever the column holds.
			If .mintFlag = 1 Then
				.mintToTxtFlag = strData(12)
			Else
				.mintToTxtFlag = 0
			End If

			' Record 16 keeps its initial range as text, with the upper bound trimmed. Every other
			' record converts columns 13 and 14 into the Long range fields.
			If intI = 16 Then
				.mstrInitFrom = strData(13)
				.mstrInitTo = Trim(strData(14))
			Else
				.mlngInitFrom = strData(13)
				.mlngInitTo = strData(14)
			End If

			.mintNnsMaxByte = strData(15)
			.mintCopyFlag = strData(16)
			.mstrMemo1 = strData(17)
			.mstrMemo2 = strData(18)
		End With
	End Sub

	'=========================================================================================
	'機能:  ＣＳＶ書出処理
	'
	'
	'引数:
	'
	'
	'戻値:
	'
	'備考:
	'=========================================================================================
	Private Sub subＣＳＶ書出処理()
		Dim intRtn As Integer

		With gobjCommDB
			If .FncGET_MSG(26, 26) = True Then
				gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
			End If
		End With

		gFrmプリント範囲.CntFP.cntsubFP_Disp(5)


		gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"

		If gintIniCSV_WRITE_Last = 1 Then
			gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
		Else
			gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
		End If
		gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
		gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"										'edit preview translate で追加
		gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
		gobjCommDB.pfcCSV_Write_Main()
		intRtn = gobjCommDB.mintCSV_Write_Status
		' Status 0 goes on to writing. Status 1 (cancel), 2 and any other value only display
		' message 21, 23 or 20 respectively, and nothing is written.
		Select Case intRtn
			Case 0
				' Head and item writing run strictly in order. A False from either one skips the
				' completion message 27 and leaves the remembered path unchanged.
				If fncCSV_Write_Head() Then
					'変換処理
					If fncCSV_Write_Item() Then
						If gobjCommDB.FncGET_MSG(27, 27) = True Then
							gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
						End If
						gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

						gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
					End If
				End If

			Case 1		    '中止
				If gobjCommDB.FncGET_MSG(21, 21) = True Then
					gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
				End If
				gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

			Case 2			'エラー
				If gobjCommDB.FncGET_MSG(23, 23) = True Then
					gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
				End If
				gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

			Case Else          'エラー
				If gobjCommDB.FncGET_MSG(20, 20) = True Then
					gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
				End If
				gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
		End Select

	End Sub

	'=========================================================================================
	'機能:  ＣＳＶヘッダー見出し出力処理
	'
	'
	'引数:  中止の場合False、それ以外ではTrueを返します
	'
	'戻値:
	'
	'備考:
	'=========================================================================================
	Private Function fncCSV_Write_Head() As Boolean

		Dim strGetData As String = ""

		' The first line names the period type for gintRbnFlag2 values 3, 5 and 6. Any other value
		' leaves strGetData empty, and that empty string is still passed to the writer.
		Select Case gintRbnFlag2
			Case 3
				strGetData = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(月次)(" & gstrPGMID & ")" & vbCrLf

			Case 5
				strGetData = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(年次)(" & gstrPGMID & ")" & vbCrLf

			Case 6
				strGetData = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(期間指定)(" & gstrPGMID & ")" & vbCrLf

		End Select



		' A failure here shows message 20 in a MsgBox. When the title row fails instead,
		' fncCSV_Write_Title shows its own message, so only one message appears per failure.
		If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strGetData) Then
			If fncCSV_Write_Title() Then
				fncCSV_Write_Head = True
			Else
				fncCSV_Write_Head = False
			End If
		Else
			If gobjCommDB.FncGET_MSG(20, 20) = True Then
				MsgBox(gobjCommDB.mstrMsg_1)
			End If
			fncCSV_Write_Head = False
		End If

	End Function

	'=========================================================================================
	'機能:  タイトル出力処理
	'
	'
	'引数:  中止の場合False、それ以外ではTrueを返します
	'
	'戻値:
	'
	'備考:
	'=========================================================================================
	Private Function fncCSV_Write_Title() As Boolean
		Dim strGetData As String = ""

		' Record 2 supplies the leading key columns: four names, or six when gblnKisetuOutput is
		' True.
		With gudt帳票ヘッダー項目Data(2)
			strGetData = strGetData & Trim(.mstrHeaderNm1) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm2) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm3) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm4) & ","
			If gblnKisetuOutput = True Then
				strGetData = strGetData & Trim(.mstrHeaderNm5) & ","
				strGetData = strGetData & Trim(.mstrHeaderNm6) & ","
			End If

		End With

		' From record 1, each measure name (6, 7, 10, 11, the two transfer names, 18, 8, 12, 13)
		' is joined to each of the suffix names 3, 4 and 5, giving 30 columns such as
		' "<Nm6>_<Nm3>". With the single columns that follow, the row has 41 columns, or 43 with
		' the seasonal pair. Every column is followed by a comma, so the row ends in a trailing
		' comma.
		With gudt帳票ヘッダー項目Data(1)
			strGetData = strGetData & Trim(.mstrHeaderNm6) & "_" & Trim(.mstrHeaderNm3) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm6) & "_" & Trim(.mstrHeaderNm4) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm6) & "_" & Trim(.mstrHeaderNm5) & ","

			strGetData = strGetData & Trim(.mstrHeaderNm7) & "_" & Trim(.mstrHeaderNm3) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm7) & "_" & Trim(.mstrHeaderNm4) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm7) & "_" & Trim(.mstrHeaderNm5) & ","

			strGetData = strGetData & Trim(.mstrHeaderNm10) & "_" & Trim(.mstrHeaderNm3) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm10) & "_" & Trim(.mstrHeaderNm4) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm10) & "_" & Trim(.mstrHeaderNm5) & ","

			strGetData = strGetData & Trim(.mstrHeaderNm11) & "_" & Trim(.mstrHeaderNm3) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm11) & "_" & Trim(.mstrHeaderNm4) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm11) & "_" & Trim(.mstrHeaderNm5) & ","

			'2005/08/29追加 改
			If .mstrHeaderNm19 = "" Then
				strGetData = strGetData & Trim("振替＋") & "_" & Trim(.mstrHeaderNm3) & ","
				strGetData = strGetData & Trim("振替＋") & "_" & Trim(.mstrHeaderNm4) & ","
				strGetData = strGetData & Trim("振替＋") & "_" & Trim(.mstrHeaderNm5) & ","
			Else
				strGetData = strGetData & Trim(.mstrHeaderNm19) & "_" & Trim(.mstrHeaderNm3) & ","
				strGetData = strGetData & Trim(.mstrHeaderNm19) & "_" & Trim(.mstrHeaderNm4) & ","
				strGetData = strGetData & Trim(.mstrHeaderNm19) & "_" & Trim(.mstrHeaderNm5) & ","
			End If

			If .mstrHeaderNm20 = "" Then
				strGetData = strGetData & Trim("振替－") & "_" & Trim(.mstrHeaderNm3) & ","
				strGetData = strGetData & Trim("振替－") & "_" & Trim(.mstrHeaderNm4) & ","
				strGetData = strGetData & Trim("振替－") & "_" & Trim(.mstrHeaderNm5) & ","
			Else
				strGetData = strGetData & Trim(.mstrHeaderNm20) & "_" & Trim(.mstrHeaderNm3) & ","
				strGetData = strGetData & Trim(.mstrHeaderNm20) & "_" & Trim(.mstrHeaderNm4) & ","
				strGetData = strGetData & Trim(.mstrHeaderNm20) & "_" & Trim(.mstrHeaderNm5) & ","
			End If

			strGetData = strGetData & Trim(.mstrHeaderNm18) & "_" & Trim(.mstrHeaderNm3) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm18) & "_" & Trim(.mstrHeaderNm4) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm18) & "_" & Trim(.mstrHeaderNm5) & ","

			strGetData = strGetData & Trim(.mstrHeaderNm8) & "_" & Trim(.mstrHeaderNm3) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm8) & "_" & Trim(.mstrHeaderNm4) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm8) & "_" & Trim(.mstrHeaderNm5) & ","

			strGetData = strGetData & Trim(.mstrHeaderNm12) & "_" & Trim(.mstrHeaderNm3) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm12) & "_" & Trim(.mstrHeaderNm4) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm12) & "_" & Trim(.mstrHeaderNm5) & ","

			strGetData = strGetData & Trim(.mstrHeaderNm13) & "_" & Trim(.mstrHeaderNm3) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm13) & "_" & Trim(.mstrHeaderNm4) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm13) & "_" & Trim(.mstrHeaderNm5) & ","

			strGetData = strGetData & Trim(.mstrHeaderNm14) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm15) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm16) & ","
			strGetData = strGetData & Trim(.mstrHeaderNm17) & ","

			strGetData = strGetData & Trim(.mstrHeaderNm9) & ","


			' Names 23 and 24 also fall back to fixed labels when empty, which keeps the column
			' count the same either way.
			If .mstrHeaderNm23 = "" Then
				strGetData = strGetData & Trim("(売変格下)") & ","
			Else
				strGetData = strGetData & Trim(.mstrHeaderNm23) & ","
			End If

			'在庫売上金額を追加する為に下記を追加
			If .mstrHeaderNm24 = "" Then
				strGetData = strGetData & Trim("在庫売上") & ","
			Else
				strGetData = strGetData & Trim(.mstrHeaderNm24) & ","
			End If

		End With

		' The heading row is sent with True as the second argument, where the report-type line
		' used False. A False result here makes fncCSV_Write_Head fail too, so subＣＳＶ書出処理 never
		' calls fncCSV_Write_Item.
		If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strGetData) Then
			fncCSV_Write_Title = True
		Else
			If gobjCommDB.FncGET_MSG(20, 20) = True Then
				MsgBox(gobjCommDB.mstrMsg_1)
			End If
			fncCSV_Write_Title = False
		End If

	End Function

End Class
