Option Strict Off
Option Explicit On

Imports System.Globalization

'プリント範囲画面
Public Class Frmプリント範囲
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised with the key number 1 to 24 after subFkey_Go has confirmed that key is enabled in
    ''' Fkey.
    ''' </summary>
    Public Event Frmプリント範囲_Out(ByVal intFkey As Integer)
    ''' <summary>
    ''' Raised from Shown before the items are redisplayed and rechecked, so changes a handler makes
    ''' to item data or controls take effect on screen.
    ''' </summary>
    Public Event Frmプリント範囲_ShownGo()

    Public mstr画面定義_File As String
    Public gudtCommandData() As udtCommandData
    ''' <summary>
    ''' These arrays are read from index 1 and must be filled before Load: items 1 to 19, check box
    ''' groups 1 to 2 and radio groups 1 to 3.
    ''' </summary>
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data
    Public gudt項目Data() As udt項目Data
    ''' <summary>
    ''' A copy taken at construction and again at Load; F13 entry changes only this form's copy and
    ''' header slot 8.
    ''' </summary>
    Public glngIni担当者 As Long = ModH2432MT_Main.glngIni担当者
    Public mblnChk_Cancel As Boolean
    ''' <summary>
    ''' True while any active, enabled item fails fnc項目チェック, kept up to date by sub入力チェック.
    ''' </summary>
    Public mblnERR_On As Boolean
    Public mcnnMate As OracleConnection
    Public gobjCommDB As ClsCommDB
    ''' <summary>
    ''' Indexes 1 to 24 decide whether a key or button does anything; subFkey_Function copies them
    ''' to the panel buttons.
    ''' </summary>
    Public Fkey(24) As Boolean

    Public CntHP As New CntHP
    Public CntFP As New CntFP

    Public txt店舗From As New NnsTextBox.NnsTextBox
    Public txt店舗To As New NnsTextBox.NnsTextBox
    Public txt日付From As New NnsTextBox.NnsTextBox
    Public txt日付To As New NnsTextBox.NnsTextBox
    Public txt大分類From As New NnsTextBox.NnsTextBox
    Public txt大分類To As New NnsTextBox.NnsTextBox
    Public txt分類From As New NnsTextBox.NnsTextBox
    Public txt分類To As New NnsTextBox.NnsTextBox
    Public txt部門From As New NnsTextBox.NnsTextBox
    Public txt部門To As New NnsTextBox.NnsTextBox
    Public txt仕入先From As New NnsTextBox.NnsTextBox
    Public txt仕入先To As New NnsTextBox.NnsTextBox
    Public txtメーカーFrom As New NnsTextBox.NnsTextBox
    Public txtメーカーTo As New NnsTextBox.NnsTextBox
    Public txtクラスFrom As New NnsTextBox.NnsTextBox
    Public txtクラスTo As New NnsTextBox.NnsTextBox
    Public txt商品From As New NnsTextBox.NnsTextBox
    Public txt商品To As New NnsTextBox.NnsTextBox
    Public txt担当者From As New NnsTextBox.NnsTextBox
    Public txt担当者To As New NnsTextBox.NnsTextBox
    Public txt得意先From As New NnsTextBox.NnsTextBox
    Public txt得意先To As New NnsTextBox.NnsTextBox
    Public txt委託From As New NnsTextBox.NnsTextBox
    Public txt委託To As New NnsTextBox.NnsTextBox
    Public txtレポートFrom As New NnsTextBox.NnsTextBox
    Public txtレポートTo As New NnsTextBox.NnsTextBox
    Public txtレジFrom As New NnsTextBox.NnsTextBox
    Public txtレジTo As New NnsTextBox.NnsTextBox
    Public txt品番From As New NnsTextBox.NnsTextBox
    Public txt品番To As New NnsTextBox.NnsTextBox
    Public txtカラーFrom As New NnsTextBox.NnsTextBox
    Public txtカラーTo As New NnsTextBox.NnsTextBox
    Public txtサイズFrom As New NnsTextBox.NnsTextBox
    Public txtサイズTo As New NnsTextBox.NnsTextBox
    Public txt季節From As New NnsTextBox.NnsTextBox
    Public txt季節To As New NnsTextBox.NnsTextBox
    Public txt年月From As New NnsTextBox.NnsTextBox
    Public chk1_1 As New CheckBox
    Public chk1_2 As New CheckBox
    Public chk2_1 As New CheckBox
    Public chk2_2 As New CheckBox
    Public rbn2_1 As New RadioButton
    Public rbn2_2 As New RadioButton
    Public rbn2_3 As New RadioButton
    Public rbn2_4 As New RadioButton
    Public rbn2_5 As New RadioButton
    Public rbn2_6 As New RadioButton

    Public gFrm店舗選択 As New Frm店舗選択
    Public gFrm部門選択 As New Frm部門選択
    Public gFrm仕入選択 As New Frm仕入選択
    Public gFrmメーカー選択 As New Frmメーカー選択
    Public gFrm季節選択 As New Frm季節選択

    '項目 1-19 のテキストボックス（2:年月は From のみ）
    Private ReadOnly mtxtFrom() As NnsTextBox.NnsTextBox = {Nothing, txt店舗From, txt年月From, txt日付From, txt大分類From, txt分類From, txt部門From,
        txt仕入先From, txtメーカーFrom, txt商品From, txt得意先From, txt担当者From, txtクラスFrom, txt委託From, txtレポートFrom, txtレジFrom,
        txt品番From, txtカラーFrom, txtサイズFrom, txt季節From}
    ''' <summary>
    ''' Index 2 is Nothing because year-month has no To box, so every use checks for Nothing first.
    ''' </summary>
    Private ReadOnly mtxtTo() As NnsTextBox.NnsTextBox = {Nothing, txt店舗To, Nothing, txt日付To, txt大分類To, txt分類To, txt部門To,
        txt仕入先To, txtメーカーTo, txt商品To, txt得意先To, txt担当者To, txtクラスTo, txt委託To, txtレポートTo, txtレジTo,
        txt品番To, txtカラーTo, txtサイズTo, txt季節To}
    Private ReadOnly mlblItem(19) As Label
    Private ReadOnly mlblKara(19) As Label
    '1,2:チェックボックス 3,4,5:ラジオボックス（各 1-6）
    Private ReadOnly mgbxBox(5) As GroupBox
    ''' <summary>
    ''' Groups 1 and 2 hold check boxes and 3 to 5 radio buttons; index 0 is unused in both
    ''' dimensions, and group 4 holds rbn2_1 to rbn2_6, whose sixth button controls the date To box.
    ''' </summary>
    Private ReadOnly mbtnBox()() As ButtonBase = {Nothing,
        New ButtonBase() {Nothing, chk1_1, chk1_2, New CheckBox, New CheckBox, New CheckBox, New CheckBox},
        New ButtonBase() {Nothing, chk2_1, chk2_2, New CheckBox, New CheckBox, New CheckBox, New CheckBox},
        New ButtonBase() {Nothing, New RadioButton, New RadioButton, New RadioButton, New RadioButton, New RadioButton, New RadioButton},
        New ButtonBase() {Nothing, rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6},
        New ButtonBase() {Nothing, New RadioButton, New RadioButton, New RadioButton, New RadioButton, New RadioButton, New RadioButton}}
    ''' <summary>
    ''' Stays False during construction and Load, so TextChanged events raised while defaults are
    ''' filled in do not run checks.
    ''' </summary>
    Private mblnLoad As Boolean

    Public Sub New()
        Me.Font = New Font("IPAGothic", 10)
        Me.ClientSize = New Size(940, 732)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ControlBox = False
        Me.KeyPreview = True
        CntHP.Dock = DockStyle.Top
        CntFP.Dock = DockStyle.Bottom
        Me.Controls.AddRange({CntHP, CntFP})
        For n As Integer = 1 To 19
            mlblItem(n) = New Label
            mlblKara(n) = New Label With {.Text = "～", .AutoSize = True}
            Me.Controls.AddRange({mlblItem(n), mlblKara(n)})
            For Each txt As NnsTextBox.NnsTextBox In {mtxtFrom(n), mtxtTo(n)}
                If txt Is Nothing Then Continue For
                ' The Tag carries the item number used by the Enter and double-click handlers;
                ' TabIndex puts From before To item by item, so item 3 gets 6 and 7.
                txt.Tag = n
                txt.TabIndex = n * 2 + If(txt Is mtxtTo(n), 1, 0)
                AddHandler txt.KeyDown, AddressOf txt_KeyDown
                AddHandler txt.DoubleClick, Sub(sender, e) fnc選択_Open(DirectCast(sender, Control).Tag)
                ' Leaving a box checks and shows the failing item's message; typing only updates
                ' the error state.
                AddHandler txt.Leave, Sub() sub入力チェック(True)
                AddHandler txt.TextChanged, Sub() sub入力チェック(False)
                Me.Controls.Add(txt)
            Next
        Next
        For g As Integer = 1 To 5
            ' TabIndex 101 to 105 comes after every text box, since the highest is 39.
            mgbxBox(g) = New GroupBox With {.TabIndex = 100 + g}
            For k As Integer = 1 To 6
                mbtnBox(g)(k).AutoSize = True
                ' Each group's buttons sit in their own GroupBox, so radio buttons exclude each
                ' other only within their group.
                mgbxBox(g).Controls.Add(mbtnBox(g)(k))
            Next
            Me.Controls.Add(mgbxBox(g))
        Next
        ' Checking or unchecking rbn2_6 shows or hides the date To box and re-validates, since
        ' fnc項目チェック compares To only when it is shown.
        AddHandler rbn2_6.CheckedChanged, Sub()
                                              Call sub項目_Disp()
                                              Call sub入力チェック(False)
                                          End Sub
        ' Panel button clicks go through the same handler as the keyboard, so Fkey gating applies
        ' to both.
        AddHandler CntFP.cntFP_Click, AddressOf subFkey_Go
    End Sub

    '画面表示：項目・チェックボックス・ラジオボックスを画面定義から配置する
    Private Sub Frmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        glngIni担当者 = ModH2432MT_Main.glngIni担当者
        Me.Text = gHeaderTitle
        For n As Integer = 1 To 19
            With gudt項目Data(n)
                ' Date items get a fixed length, 7 for "yyyy/MM" and 10 for "yyyy/MM/dd"; the box
                ' width is max(length, 2) × 9 + 12, so 10 gives 102 px.
                Dim intByte As Integer = If(.mintNoteFlag = 2, If(n = 2, 7, 10), .mintNnsMaxByte)
                mlblItem(n).Text = Trim(.mstrName)
                mlblItem(n).SetBounds(.mintPosX, .mintPosY + 3, 130, 20)
                mtxtFrom(n).SetBounds(.mintPosX + 130, .mintPosY, Math.Max(intByte, 2) * 9 + 12, 24)
                mtxtFrom(n).mintMaxByte = intByte
                If .mintNoteFlag = 2 Then
                    ' The invariant culture keeps "/" as the separator regardless of regional
                    ' settings, matching the format fnc項目チェック parses.
                    mtxtFrom(n).Text = Today.ToString(If(n = 2, "yyyy/MM", "yyyy/MM/dd"), CultureInfo.InvariantCulture)
                ElseIf n = 16 Then
                    mtxtFrom(n).Text = Trim(.mstrInitFrom)
                Else
                    ' Numeric items start at their lower bound in From and their upper bound in
                    ' To, so the default is the whole allowed range.
                    mtxtFrom(n).Text = CStr(.mlngInitFrom)
                End If
                If mtxtTo(n) IsNot Nothing Then
                    mlblKara(n).Location = New Point(mtxtFrom(n).Right + 4, .mintPosY + 3)
                    mtxtTo(n).SetBounds(mtxtFrom(n).Right + 26, .mintPosY, mtxtFrom(n).Width, 24)
                    mtxtTo(n).mintMaxByte = intByte
                    ' The date To starts equal to From, so the default is a single day or month.
                    mtxtTo(n).Text = If(.mintNoteFlag = 2, mtxtFrom(n).Text, If(n = 16, .mstrInitTo, CStr(.mlngInitTo)))
                End If
            End With
        Next
        '処理店舗固定
        If gintIni処理店舗 <> 99999 Then
            txt店舗From.Text = CStr(gintIni処理店舗)
            txt店舗To.Text = CStr(gintIni処理店舗)
            txt店舗From.Enabled = False
            txt店舗To.Enabled = False
        End If

        For g As Integer = 1 To 5
            ' Groups 1 and 2 take check box definitions 1 and 2, and groups 3 to 5 take radio
            ' definitions 1 to 3.
            Dim udtBox As udtボックス項目Data = If(g <= 2, gudtチェックボックス項目Data(g), gudtラジオボックス項目Data(g - 2))
            mgbxBox(g).Text = Trim(udtBox.mstrGbxNm)
            mgbxBox(g).SetBounds(udtBox.mintLocationX, udtBox.mintLocationY, udtBox.mintSizeWidth, udtBox.mintSizeHeight)
            mgbxBox(g).Visible = (udtBox.mintFlag <> 0)
            For k As Integer = 1 To 6
                mbtnBox(g)(k).Text = Trim(fncBox(udtBox, "mstrchkNm#", k))
                mbtnBox(g)(k).Location = New Point(fncBox(udtBox, "mintchkNm#_X", k), fncBox(udtBox, "mintchkNm#_Y", k))
                mbtnBox(g)(k).Visible = fncBox(udtBox, "mblnchkNm#Flag", k)
                If TypeOf mbtnBox(g)(k) Is CheckBox Then
                    DirectCast(mbtnBox(g)(k), CheckBox).Checked = fncBox(udtBox, "mblnchkNm#_Chk", k)
                ElseIf fncBox(udtBox, "mblnchkNm#_Chk", k) Then
                    DirectCast(mbtnBox(g)(k), RadioButton).Checked = True
                End If
            Next
        Next
        ' Visibility is settled first, then checks are enabled and run once without a message, so
        ' an invalid default sets mblnERR_On silently.
        Call sub項目_Disp()
        mblnLoad = True
        Call sub入力チェック(False)
    End Sub

    '表示後：最初の入力項目へ、ShownGo の変更を表示に反映
    Private Sub Frmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        For n As Integer = 1 To 19
            ' Focus goes to the first active, enabled From box, skipping a store box locked by
            ' gintIni処理店舗.
            If gudt項目Data(n).mintFlag <> 0 AndAlso mtxtFrom(n).Enabled Then
                mtxtFrom(n).Focus()
                Exit For
            End If
        Next
        RaiseEvent Frmプリント範囲_ShownGo()
        Call sub項目_Disp()
        Call sub入力チェック(False)
    End Sub

    'ボックス定義の k 番目の値（# に k）
    Private Function fncBox(ByVal udtBox As udtボックス項目Data, ByVal strName As String, ByVal k As Integer) As Object
        ' Builds a field name such as "mintchkNm3_X" for k 3 and reads it by reflection; a name
        ' with no matching field makes GetField return Nothing and the GetValue call fails.
        Return GetType(udtボックス項目Data).GetField(Replace(strName, "#", CStr(k))).GetValue(udtBox)
    End Function

    'To 表示（日付 To は期間指定でも表示）
    Private Function fncTo表示(ByVal n As Integer) As Boolean
        ' Requires a To box, an active item and mintToTxtFlag 1; the date item also shows its To
        ' box while rbn2_6 is checked.
        Return mtxtTo(n) IsNot Nothing AndAlso gudt項目Data(n).mintFlag <> 0 AndAlso
               (gudt項目Data(n).mintToTxtFlag = 1 OrElse (n = 3 AndAlso rbn2_6.Checked))
    End Function

    '項目の表示・非表示
    Private Sub sub項目_Disp()
        For n As Integer = 1 To 19
            mlblItem(n).Visible = (gudt項目Data(n).mintFlag <> 0)
            mtxtFrom(n).Visible = (gudt項目Data(n).mintFlag <> 0)
            mlblKara(n).Visible = fncTo表示(n)
            If mtxtTo(n) IsNot Nothing Then mtxtTo(n).Visible = fncTo表示(n)
        Next
    End Sub

    '入力チェック：誤りがあれば mblnERR_On（blnMsg のときその項目の Memo1 を表示）、正しくなれば解除
    Private Sub sub入力チェック(ByVal blnMsg As Boolean)
        If Not mblnLoad Then Exit Sub
        ' Remembers the earlier state so the message line is cleared only on the change from error
        ' to valid, not on every keystroke.
        Dim blnERR As Boolean = mblnERR_On
        ' Stops at the first failing item, so only that item's Memo1 is shown.
        For n As Integer = 1 To 19
            If Not fnc項目チェック(n) Then
                mblnERR_On = True
                If blnMsg Then
                    CntFP.mcntFPstrMsg = Trim(gudt項目Data(n).mstrMemo1)
                    CntFP.cntsubFP_Disp(5)
                End If
                Exit Sub
            End If
        Next
        mblnERR_On = False
        If blnERR Then
            CntFP.mcntFPstrMsg = ""
            CntFP.cntsubFP_Disp(5)
        End If
    End Sub

    '項目チェック（数字・範囲 InitFrom..InitTo・From≦To・日付）
    Private Function fnc項目チェック(ByVal n As Integer) As Boolean
        With gudt項目Data(n)
            ' Inactive or disabled items always pass.
            If .mintFlag = 0 OrElse Not mtxtFrom(n).Enabled Then Return True
            Dim strFrom As String = mtxtFrom(n).Text
            ' When To is hidden, From is compared with itself, so only From's own validity counts.
            Dim strTo As String = If(fncTo表示(n), mtxtTo(n).Text, strFrom)
            If .mintNoteFlag = 2 Then
                Dim strFmt As String = If(n = 2, "yyyy/MM", "yyyy/MM/dd")
                Dim dtmFrom, dtmTo As Date
                ' Both texts must parse exactly and From must not be later than To; a month of 13
                ' or a missing zero fails.
                Return Date.TryParseExact(strFrom, strFmt, CultureInfo.InvariantCulture, DateTimeStyles.None, dtmFrom) AndAlso
                       Date.TryParseExact(strTo, strFmt, CultureInfo.InvariantCulture, DateTimeStyles.None, dtmTo) AndAlso dtmFrom <= dtmTo
            ElseIf n = 16 Then
                ' The trimmed From is compared ordinally with To, so "A10" sorts before "A9".
                Return String.CompareOrdinal(Trim(strFrom), strTo) <= 0
            End If
            Dim lngFrom, lngTo As Long
            ' Both values must parse, stay within mlngInitFrom to mlngInitTo, and keep From ≤ To;
            ' with bounds 0 to 999, 5 to 12 passes, while 12 to 5, 1000 or an empty box fails.
            Return Long.TryParse(strFrom, lngFrom) AndAlso Long.TryParse(strTo, lngTo) AndAlso
                   lngFrom >= .mlngInitFrom AndAlso lngTo <= .mlngInitTo AndAlso lngFrom <= lngTo
        End With
    End Function

    'Enter：選択項目は選択画面、他は次の項目へ
    Private Sub txt_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' SuppressKeyPress keeps the Enter key from reaching the text box itself.
            e.SuppressKeyPress = True
            ' If no selection screen opened, focus moves to the next tab stop, wrapping around.
            If Not fnc選択_Open(DirectCast(sender, Control).Tag) Then Me.SelectNextControl(sender, True, True, True, True)
        End If
    End Sub

    '選択画面（Flag 10・11 の店舗・部門・仕入先・メーカー・季節）
    Private Function fnc選択_Open(ByVal n As Integer) As Boolean
        ' Only items with flag 10 or 11 open a selector; for others Enter just moves on and a
        ' double-click does nothing.
        If gudt項目Data(n).mintFlag <> 10 AndAlso gudt項目Data(n).mintFlag <> 11 Then Return False
        Dim frm As Frm選択
        ' Items 1, 6, 7, 8 and 19 have selectors; any other item with flag 10 or 11 returns False.
        Select Case n
            Case 1 : frm = gFrm店舗選択
            Case 6 : frm = gFrm部門選択
            Case 7 : frm = gFrm仕入選択
            Case 8 : frm = gFrmメーカー選択
            Case 19 : frm = gFrm季節選択
            Case Else : Return False
        End Select
        frm.sub選択_Show(mcnnMate, Me)
        Return True
    End Function

    'F1-F12・Shift+F1-F12（13-24）
    Private Sub Frmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' F1 to F12 are consecutive key codes, so F5 gives 5 and Shift+F5 gives 17; KeyPreview
        ' lets the form see them before the focused box.
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
            e.Handled = True
            Call subFkey_Go(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
        End If
    End Sub

    'ファンクションキー・ボタン処理（13:担当者入力）
    Private Sub subFkey_Go(ByVal intNo As Integer)
        ' Disabled keys are ignored here, whether they come from the keyboard or a panel button.
        If Not Fkey(intNo) Then Exit Sub
        ' For 13 the staff entry runs first and the Out event is still raised afterwards.
        If intNo = 13 Then Call sub担当者入力()
        RaiseEvent Frmプリント範囲_Out(intNo)
    End Sub

    '担当者入力
    Private Sub sub担当者入力()
        Dim lng担当者 As Long
        Dim frm As New Form With {.Text = "担当者", .Font = Me.Font, .ClientSize = New Size(360, 48), .FormBorderStyle = FormBorderStyle.FixedDialog,
                                  .StartPosition = FormStartPosition.CenterParent, .MaximizeBox = False, .MinimizeBox = False, .ShowInTaskbar = False}
        Dim txt As New NnsTextBox.NnsTextBox With {.mintMaxByte = 5, .Text = Format(glngIni担当者, "00000")}
        Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim btnCancel As New Button With {.Text = "取消", .DialogResult = DialogResult.Cancel}
        txt.SetBounds(80, 12, 70, 24)
        btnOK.SetBounds(164, 10, 90, 28)
        btnCancel.SetBounds(260, 10, 90, 28)
        frm.Controls.AddRange({New Label With {.Text = "担当者:", .Location = New Point(12, 15), .AutoSize = True}, txt, btnOK, btnCancel})
        frm.AcceptButton = btnOK
        frm.CancelButton = btnCancel
        ' The value is taken only on OK with a non-negative integer; cancel or bad input leaves it
        ' unchanged, and 42 is shown as "00042".
        If frm.ShowDialog(Me) = DialogResult.OK AndAlso Long.TryParse(txt.Text, lng担当者) AndAlso lng担当者 >= 0 Then
            glngIni担当者 = lng担当者
            CntHP.mcntHP_NAME(8) = Format(lng担当者, "00000")
            CntHP.mcntHP_Disp()
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
        frm.Dispose()
    End Sub

    'ファンクションキー表示
    Public Sub subFkey_Function()
        ' Must be called after changing Fkey so the panel buttons' enabled state matches the keys
        ' that subFkey_Go accepts.
        For i As Integer = 1 To 24
            CntFP.mcntFPintF_FUNC(i) = Fkey(i)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub

End Class
