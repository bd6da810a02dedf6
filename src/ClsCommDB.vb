Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml.Serialization

'初期設定ファイルの内容
Public Class XmlIniData
    Public XmlSYS_TYPE As String
    Public XmlSYSTEM_DIR As String
    Public Xml会社 As String
    Public Xml店舗 As String
    Public Xml名称 As String
    Public Xml端末 As String
    Public Xml端末名称 As String
    Public Xml担当者 As String
    Public Xml複数起動 As String
    Public Xmlオラクル As String
    Public XmlCSV_READ_PATH As String
    Public XmlCSV_READ_PATHLast As String
    Public XmlCSV_READ_Last As String
    Public XmlCSV_WRITE_PATH As String
    Public XmlCSV_WRITE_PATHLast As String
    Public XmlCSV_WRITE_Last As String
    Public XmlEXCEL_PATH As String
    Public XmlPDF_PATH As String
    Public XmlLOG_PATH As String
    Public XmlLOG As String
    Public Xml端末Level As String
    Public Xml担当Level As String
    Public XmlメンテMode As String
    Public Xml実行チェック As String
    Public XmlSuperPassWord As String
    Public XmlPrintNo As String
    Public Xml検索 As String
    Public Xml処理店舗 As String
    Public Xmlプリンター As String
    Public Xml週開始曜日 As String
    Public XmlTotalPage As String
End Class

'共通クラス
Public Class ClsCommDB
    ''' <summary>
    ''' Appended directly to mstrPATH, so the settings file is both read by pfc共通開始 and rewritten by
    ''' psb共通終了 at mstrPATH plus this relative path.
    ''' </summary>
    Public Const mstrINI_File As String = "\INI\初期設定.xml"

    Public mstrPATH As String
    Public Xml初期設定 As New XmlIniData
    ''' <summary>
    ''' Set from XmlSYS_TYPE by pfc共通開始; Val takes only the leading numeric part, so empty or
    ''' non-numeric text gives 0.
    ''' </summary>
    Public gintSYS_TYPE As Integer
    Public mstrSYSTEM_DIR As String
    Public mcnnMate As New OracleConnection
    ''' <summary>
    ''' Filled by pfcGetSysdate as plain integers in yyyyMMdd and HHmmss form; the time loses its
    ''' leading zero, so 09:05:03 is stored as 90503.
    ''' </summary>
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String

    ''' <summary>
    ''' Inputs to pfcCSV_Write_Main that the caller sets before calling it; mstrCSV_Write_File_Name
    ''' and mstrCSV_Write_Path come back as outputs, and mintCSV_Write_Status is 0 for a chosen
    ''' file, 1 for cancel, 2 for an error.
    ''' </summary>
    Public mstrCSV_Write_Title As String
    Public mstrCSV_Write_Path As String
    Public mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter As String
    Public mstrCSV_Write_Filter_Chk As String
    Public mstrCSV_Write_File_Name As String
    Public mintCSV_Write_Status As Integer

    ''' <summary>
    ''' One serializer serves both loading and saving, so the file layout is exactly the public
    ''' fields of XmlIniData.
    ''' </summary>
    Private ReadOnly mserializer As New XmlSerializer(GetType(XmlIniData))
    Private ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    '初期設定ファイル読込
    Public Function pfc共通開始() As Boolean
        Try
            ' A missing file or bad XML throws before the assignment, so on False the previous
            ' Xml初期設定 object is kept.
            Using fs As New FileStream(mstrPATH & mstrINI_File, FileMode.Open, FileAccess.Read)
                Xml初期設定 = CType(mserializer.Deserialize(fs), XmlIniData)
            End Using
            gintSYS_TYPE = Val(Xml初期設定.XmlSYS_TYPE)
            mstrSYSTEM_DIR = Xml初期設定.XmlSYSTEM_DIR
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'データベース接続
    Public Function pfcDBOpen() As Boolean
        Try
            ' The connection string comes from the loaded settings, so pfc共通開始 must succeed first;
            ' if Open fails, mcnnMate already holds the new, unopened connection and False is
            ' returned.
            mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'システム日付取得
    Public Sub pfcGetSysdate()
        ' Reading Now once keeps the date and the time from the same instant, so a call just
        ' before midnight cannot pair one day's date with the next day's time.
        Dim dtmNow As Date = Now
        mintSYSDATE = CInt(Format(dtmNow, "yyyyMMdd"))
        mintSYSDATE_Time = CInt(Format(dtmNow, "HHmmss"))
    End Sub

    'メッセージ取得
    Public Function FncGET_MSG(ByVal intMsgNo As Integer, ByVal intMsgNo2 As Integer) As Boolean
        ' Only intMsgNo is bound; the text lands in mstrMsg_1, which keeps its previous value
        ' whenever False is returned.
        Dim strSQL As String = "SELECT MSG FROM MESSAGE WHERE MSGNO = :MSGNO"
        Try
            Using cmd As New OracleCommand(strSQL, mcnnMate)
                cmd.Parameters.Add(New OracleParameter("MSGNO", intMsgNo))
                Dim objMsg As Object = cmd.ExecuteScalar()
                ' ExecuteScalar gives Nothing when no row matches and DBNull when MSG is null;
                ' both count as not found and are not logged.
                If objMsg Is Nothing OrElse IsDBNull(objMsg) Then Return False
                mstrMsg_1 = objMsg
                Return True
            End Using
        Catch ex As Exception
            psbログ出力ERR(gstrPGMID, strSQL, ex)
            Return False
        End Try
    End Function

    'ファイル保存ダイアログ 0:選択 1:中止 2:エラー
    Public Sub pfcCSV_Write_Main()
        Try
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = mstrCSV_Write_Path
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                ' Any result other than OK, including closing the dialog, sets status 1 and leaves
                ' mstrCSV_Write_File_Name as it was.
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 1
                    Return
                End If
                mstrCSV_Write_File_Name = dlg.FileName
            End Using
            ' Case-insensitive extension check: with mstrCSV_Write_Filter_Chk ".csv", "sales"
            ' becomes "sales.csv" while "SALES.CSV" stays as typed.
            If Not mstrCSV_Write_File_Name.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) Then
                mstrCSV_Write_File_Name = mstrCSV_Write_File_Name & mstrCSV_Write_Filter_Chk
            End If
            ' Storing the chosen folder makes the next dialog open there.
            mstrCSV_Write_Path = Path.GetDirectoryName(mstrCSV_Write_File_Name)
            mintCSV_Write_Status = 0
        Catch ex As Exception
            psbログ出力ERR(gstrPGMID, mstrCSV_Write_Title, ex)
            mintCSV_Write_Status = 2
        End Try
    End Sub

    'ＣＳＶ１行書出し（Shift_JIS）
    Public Function pfcCSV_Write_Item(ByVal strPGM As String, ByVal blnAppend As Boolean, ByVal strLine As String) As Boolean
        Try
            ' The file is opened and closed for every line; blnAppend False truncates it, so the
            ' first line of an export is written with False and later lines with True.
            Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                sw.Write(strLine)
                ' Guarantees exactly one CRLF at the end of each line, whether or not the caller
                ' supplied it.
                If Not strLine.EndsWith(vbCrLf) Then sw.Write(vbCrLf)
            End Using
            Return True
        Catch ex As Exception
            psbログ出力ERR(strPGM, mstrCSV_Write_File_Name, ex)
            Return False
        End Try
    End Function

    'エラーログ出力
    Public Sub psbログ出力ERR(ByVal strPGM As String, ByVal strSQL As String, ByVal ex As Exception)
        Try
            ' Each entry holds a timestamp, the program ID, the SQL or context text and, when an
            ' exception is given, its message, separated by tabs, appended to "<program
            ' ID>_ERR.log" under XmlLOG_PATH.
            Dim strLine As String = Format(Now, "yyyy/MM/dd HH:mm:ss") & vbTab & strPGM & vbTab & strSQL
            If ex IsNot Nothing Then strLine = strLine & vbTab & ex.Message
            ' Any failure while logging is swallowed by the empty Catch, so this can be called
            ' from other Catch blocks without raising a second error.
            File.AppendAllText(Path.Combine(Xml初期設定.XmlLOG_PATH, strPGM & "_ERR.log"), strLine & vbCrLf)
        Catch
        End Try
    End Sub

    '初期設定ファイル書込
    Public Sub psb共通終了()
        Try
            ' FileMode.Create overwrites the whole file with the in-memory settings, so changes
            ' made to Xml初期設定 during the run persist.
            Using fs As New FileStream(mstrPATH & mstrINI_File, FileMode.Create)
                mserializer.Serialize(fs, Xml初期設定)
            End Using
        Catch ex As Exception
            psbログ出力ERR(gstrPGMID, mstrPATH & mstrINI_File, ex)
        End Try
    End Sub

End Class
