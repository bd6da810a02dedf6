Option Strict Off
Option Explicit On

'選択フォーム共通（マスタのコードと名称をチェック付きで一覧し、閉じるときに選択を保持する）
Public MustInherit Class Frm選択
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Query text fixed by each subclass; column 0 must be an integer code and column 1 the name,
    ''' and the text must use a :KAISYA bind variable, because only that parameter is added.
    ''' </summary>
    Private ReadOnly mstrSQL As String
    ''' <summary>
    ''' Item i of this list belongs to mintCd(i), because both are filled row by row in the same
    ''' read loop.
    ''' </summary>
    Private ReadOnly mlstSEL As New CheckedListBox
    ''' <summary>
    ''' Nothing until the first show, so it doubles as the "already loaded" flag; afterwards it
    ''' holds the codes in query order.
    ''' </summary>
    Private mintCd() As Integer

    Protected Sub New(ByVal strTitle As String, ByVal strSQL As String)
        ' Clicking this button closes the modal dialog with OK, and as AcceptButton it is also
        ' pressed by Enter.
        Dim btnOK As New Button With {.Text = "確定", .Dock = DockStyle.Bottom, .Height = 32, .DialogResult = DialogResult.OK}
        mstrSQL = strSQL
        Me.Text = strTitle
        Me.Font = New Font("IPAGothic", 10)
        Me.ClientSize = New Size(360, 420)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        mlstSEL.Dock = DockStyle.Fill
        mlstSEL.CheckOnClick = True
        Me.Controls.AddRange({mlstSEL, btnOK})
        Me.AcceptButton = btnOK
    End Sub

    '選択画面表示（一覧は初回に読込み）
    Public Sub sub選択_Show(ByVal cnnMate As OracleConnection, ByVal frmOwner As Form)
        ' The master is read only on the first call. Later calls reuse the list, so the checks
        ' from the previous show stay in place.
        If mintCd Is Nothing Then
            Dim lstCd As New List(Of Integer)
            Try
                Using cmd As New OracleCommand(mstrSQL, cnnMate)
                    cmd.Parameters.Add(New OracleParameter("KAISYA", gintIni会社))
                    Using rdr As OracleDataReader = cmd.ExecuteReader()
                        Do While rdr.Read()
                            lstCd.Add(rdr.GetInt32(0))
                            ' The code is right-aligned in nine characters, followed by two spaces
                            ' and the name; a null name becomes empty. For example, code 12 with
                            ' name A gives seven spaces, 12, two spaces, A.
                            mlstSEL.Items.Add(Format(rdr.GetInt32(0), "0").PadLeft(9) & "  " & If(rdr.IsDBNull(1), "", rdr.GetString(1)))
                        Loop
                    End Using
                End Using
            Catch ex As Exception
                ' The error is logged and not rethrown. Rows read before the failure stay in the
                ' list, and because mintCd is still set below, the query is not run again on later
                ' shows.
                gobjCommDB.psbログ出力ERR(gstrPGMID, mstrSQL, ex)
            End Try
            mintCd = lstCd.ToArray
        End If
        ' This blocks until the dialog closes. The checks are copied out afterwards whether it
        ' closed by the button or by the window's close box.
        Me.ShowDialog(frmOwner)
        Call subSEL_Set()
    End Sub

    '選択の保持
    Private Sub subSEL_Set()
        ' With no codes loaded the array is empty and the loop does not run, so the subclass
        ' receives two empty arrays.
        Dim blnSEL(mintCd.Length - 1) As Boolean
        For i As Integer = 0 To mintCd.Length - 1
            blnSEL(i) = mlstSEL.GetItemChecked(i)
        Next
        Call subSET(mintCd, blnSEL)
    End Sub

    ''' <summary>
    ''' Each subclass copies the codes and checks into its own public fields, where callers read
    ''' them after sub選択_Show returns.
    ''' </summary>
    Protected MustOverride Sub subSET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean)

    'コードと選択の配列
    Protected Function fncSEL_SET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean) As udtSEL_SET()
        ' Pairs the two arrays by index; blnSEL must be at least as long as intCd.
        Dim udtSET(intCd.Length - 1) As udtSEL_SET
        For i As Integer = 0 To intCd.Length - 1
            udtSET(i).intCd = intCd(i)
            udtSET(i).blnSEL = blnSEL(i)
        Next
        Return udtSET
    End Function
End Class

'店舗選択
Public Class Frm店舗選択
    Inherits Frm選択
    Public Structure udtTENPO_SET
        Dim intCd As Integer
        Dim blnTSEL As Boolean
    End Structure
    Public mudtTENPO_SET() As udtTENPO_SET
    Public mintTenpo_Max As Integer

    Public Sub New()
        MyBase.New("店舗選択", "SELECT CD, NAME FROM TENPO WHERE KAISYA = :KAISYA ORDER BY CD")
    End Sub

    Protected Overrides Sub subSET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean)
        ' The count covers every loaded code, checked or not. With zero codes, the ReDim to -1
        ' gives an empty array rather than Nothing.
        mintTenpo_Max = intCd.Length
        ReDim mudtTENPO_SET(mintTenpo_Max - 1)
        For i As Integer = 0 To mintTenpo_Max - 1
            mudtTENPO_SET(i).intCd = intCd(i)
            mudtTENPO_SET(i).blnTSEL = blnSEL(i)
        Next
    End Sub
End Class

'部門選択
Public Class Frm部門選択
    Inherits Frm選択
    Public Structure udtBUMON_SET
        Dim intCd As Integer
        Dim blnBSEL As Boolean
    End Structure
    Public mudtBUMON_SET() As udtBUMON_SET
    Public mintBumon_Max As Integer

    Public Sub New()
        MyBase.New("部門選択", "SELECT CD, NAME FROM BUMON WHERE KAISYA = :KAISYA ORDER BY CD")
    End Sub

    Protected Overrides Sub subSET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean)
        mintBumon_Max = intCd.Length
        ReDim mudtBUMON_SET(mintBumon_Max - 1)
        For i As Integer = 0 To mintBumon_Max - 1
            mudtBUMON_SET(i).intCd = intCd(i)
            mudtBUMON_SET(i).blnBSEL = blnSEL(i)
        Next
    End Sub
End Class

'コードと選択
Public Structure udtSEL_SET
    Dim intCd As Integer
    Dim blnSEL As Boolean
End Structure

'仕入先選択
Public Class Frm仕入選択
    Inherits Frm選択
    Public mudtSiire_SET() As udtSEL_SET
    Public mintSiire_Max As Integer

    Public Sub New()
        MyBase.New("仕入先選択", "SELECT CD, NAME FROM SIIRE WHERE KAISYA = :KAISYA ORDER BY CD")
    End Sub

    Protected Overrides Sub subSET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean)
        mintSiire_Max = intCd.Length
        mudtSiire_SET = fncSEL_SET(intCd, blnSEL)
    End Sub
End Class

'メーカー選択
Public Class Frmメーカー選択
    Inherits Frm選択
    Public mudtmaker_SET() As udtSEL_SET
    Public mintmaker_Max As Integer

    Public Sub New()
        MyBase.New("メーカー選択", "SELECT CD, NAME FROM MAKER WHERE KAISYA = :KAISYA ORDER BY CD")
    End Sub

    Protected Overrides Sub subSET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean)
        mintmaker_Max = intCd.Length
        mudtmaker_SET = fncSEL_SET(intCd, blnSEL)
    End Sub
End Class

'季節選択（その他名 MAIN 3）
Public Class Frm季節選択
    Inherits Frm選択
    Public mudtKISETU_SET() As udtSEL_SET
    Public mintKisetu_Max As Integer

    Public Sub New()
        ' Season codes are the SUB values of the SNAME rows with MAIN = 3; SUB 0 is left out.
        MyBase.New("季節選択", "SELECT SUB, NAME FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = 3 AND SUB <> 0 ORDER BY SUB")
    End Sub

    Protected Overrides Sub subSET(ByVal intCd() As Integer, ByVal blnSEL() As Boolean)
        mintKisetu_Max = intCd.Length
        mudtKISETU_SET = fncSEL_SET(intCd, blnSEL)
    End Sub
End Class
