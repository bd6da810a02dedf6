Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports System.IO
Imports System.Xml.Serialization

'設定フォーム（Shift+F5：この帳票のプリンター）
'選んだプリンターを画面定義ファイル・gstrPrinterNm・ヘッダー（11）に設定する。
Public Class FrmH2432MT_設定
    Inherits System.Windows.Forms.Form

    Public lbl現在 As New Label With {.Location = New Point(12, 12), .AutoSize = True}
    Public lstプリンター As New ListBox With {.Location = New Point(12, 40), .Size = New Size(396, 160)}
    ''' <summary>
    ''' This button has no DialogResult, so whether the dialog closes is decided inside btnOK_Click.
    ''' </summary>
    Private WithEvents btnOK As New Button With {.Text = "ＯＫ", .Location = New Point(232, 212), .Size = New Size(84, 28)}
    ''' <summary>
    ''' Its DialogResult closes the modal dialog without any handler; as CancelButton, Esc does the
    ''' same.
    ''' </summary>
    Private WithEvents btnCancel As New Button With {.Text = "キャンセル", .Location = New Point(324, 212), .Size = New Size(84, 28), .DialogResult = DialogResult.Cancel}

    Private Sub FrmH2432MT_設定_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Text = gHeaderTitle & "　設定"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(420, 252)
        Me.Controls.AddRange(New Control() {lbl現在, lstプリンター, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel

        ' A blank printer name means the default printer is in use.
        lbl現在.Text = "現在のプリンター：" & If(Len(Trim(gstrPrinterNm)) > 0, gstrPrinterNm, "（既定のプリンター）")
        For Each strNm As String In PrinterSettings.InstalledPrinters
            lstプリンター.Items.Add(strNm)
        Next
        lstプリンター.SelectedItem = gstrPrinterNm
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim strNm As String
        Dim strFile As String
        Dim serializer As New XmlSerializer(GetType(mFrmH2432MT.XmlData))
        Dim Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim xml画面定義 As mFrmH2432MT.XmlData

        ' Without a selection the click does nothing and the dialog stays open.
        If lstプリンター.SelectedItem Is Nothing Then Exit Sub
        strNm = lstプリンター.SelectedItem.ToString

        '画面定義ファイル（サーバーありでサーバーにあればサーバー、なければＡＰＬパス：画面定義読込みと同じ）
        strFile = gobjCommDB.mstrSYSTEM_DIR & gFrmプリント範囲.mstr画面定義_File
        ' The server copy is used only when gintSYS_TYPE is 1 and the file exists there; otherwise
        ' the copy under the application path is changed.
        If gobjCommDB.gintSYS_TYPE <> 1 OrElse Not File.Exists(strFile) Then
            strFile = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        End If

        Try
            Using sr As New StreamReader(strFile, Shift_JIS)
                ' The whole definition is read and written back in Shift_JIS with only Xmlプリンター
                ' changed, so its other settings are preserved.
                xml画面定義 = CType(serializer.Deserialize(sr), mFrmH2432MT.XmlData)
            End Using
            xml画面定義.Xmlプリンター = strNm
            Using sw As New StreamWriter(strFile, False, Shift_JIS)
                serializer.Serialize(sw, xml画面定義)
            End Using
        Catch ex As Exception
            ' On failure the error is logged, message 90 is shown if it is found, and the form
            ' stays open with the global name and header unchanged.
            gobjCommDB.psbログ出力ERR(gstrPGMID, strFile, ex)
            If gobjCommDB.FncGET_MSG(90, 90) Then
                MsgBox(gobjCommDB.mstrMsg_1)
            End If
            Exit Sub
        End Try

        ' These are updated only after the file write succeeded, so the file, gstrPrinterNm and
        ' header slot 11 agree.
        gstrPrinterNm = strNm
        gFrmプリント範囲.CntHP.mcntHP_NAME(11) = strNm
        gFrmプリント範囲.CntHP.mcntHP_Disp()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
