Option Strict Off
Option Explicit On

'ヘッダーパネル（0:タイトル 1:ＰＧＭＩＤ 2:バージョン 3-8:店舗・端末・担当者 11:プリンター）
Public Class CntHP
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Text for the 12 labels, indexed by the slot numbers in the class comment; it appears on
    ''' screen only after mcntHP_Disp.
    ''' </summary>
    Public mcntHP_NAME(11) As String
    ''' <summary>
    ''' This label is slot 0 itself, so outside changes to it, such as its font, change the title
    ''' label.
    ''' </summary>
    Public cntHPlblName As New Label
    Private ReadOnly mlblName(11) As Label

    Public Sub New()
        ' Each row gives left, top, width and height for the label with the same index.
        Dim intPos(,) As Integer = {{255, 8, 570, 34}, {8, 8, 120, 20}, {8, 30, 120, 20}, {832, 6, 66, 20}, {900, 6, 38, 20},
                                    {832, 28, 66, 20}, {900, 28, 38, 20}, {832, 50, 66, 20}, {888, 50, 50, 20},
                                    {8, 52, 120, 20}, {130, 52, 120, 20}, {255, 50, 570, 22}}
        Me.Height = 80
        Me.BorderStyle = BorderStyle.FixedSingle
        For i As Integer = 0 To 11
            mlblName(i) = If(i = 0, cntHPlblName, New Label)
            mlblName(i).SetBounds(intPos(i, 0), intPos(i, 1), intPos(i, 2), intPos(i, 3))
            ' Slots 1 to 10 size themselves to their text, so only slots 0 and 11 keep the widths
            ' from the table.
            mlblName(i).AutoSize = (i >= 1 AndAlso i <= 10)
            Me.Controls.Add(mlblName(i))
        Next
        cntHPlblName.Font = New Font("IPAGothic", 16, FontStyle.Bold)
        cntHPlblName.TextAlign = ContentAlignment.MiddleCenter
        mlblName(11).TextAlign = ContentAlignment.MiddleCenter
    End Sub

    '初期処理（プリンターは初期設定の値）
    Public Sub mcntHP_Init()
        ' Clears every slot and puts the global printer name into slot 11; the screen changes only
        ' when mcntHP_Disp runs.
        For i As Integer = 0 To 11
            mcntHP_NAME(i) = ""
        Next
        mcntHP_NAME(11) = gstrIniプリンター
    End Sub

    '表示
    Public Sub mcntHP_Disp()
        For i As Integer = 0 To 11
            mlblName(i).Text = mcntHP_NAME(i)
        Next
    End Sub
End Class

'ファンクションパネル（1-12:F1-F12 13-24:Shift+F1-F12、メッセージ、プログレスバー）
Public Class CntFP
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Arrays of 25 entries: buttons use indexes 1 to 24, and index 0 is only cleared.
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String
    ''' <summary>
    ''' Index 0 is the maximum and index 1 the value, both applied by cntsubFP_Disp(6).
    ''' </summary>
    Public mcntFPintPbar(1) As Integer
    Public Event cntFP_Click(ByVal intNo As Integer)

    Private ReadOnly mbtnF(24) As Button
    Private ReadOnly mlblMsg As New Label
    Private ReadOnly mpbr As New ProgressBar

    Public Sub New()
        Me.Height = 112
        mlblMsg.SetBounds(8, 4, 700, 22)
        mlblMsg.BorderStyle = BorderStyle.Fixed3D
        mlblMsg.ForeColor = Color.Red
        mpbr.SetBounds(716, 5, 204, 20)
        Me.Controls.AddRange({mlblMsg, mpbr})
        For i As Integer = 1 To 24
            ' A fresh copy per iteration lets each handler raise its own button number; a lambda
            ' capturing the For variable i would share one variable across all buttons.
            Dim intNo As Integer = i
            mbtnF(i) = New Button With {.TabStop = False}
            ' Twelve columns 74 px apart with an extra 12 px after every four, and Shift keys on a
            ' second row; button 5 lands at x 316, y 30, and button 13 at x 8, y 70.
            mbtnF(i).SetBounds(8 + ((i - 1) Mod 12) * 74 + (((i - 1) Mod 12) \ 4) * 12, 30 + ((i - 1) \ 12) * 40, 72, 38)
            AddHandler mbtnF(i).Click, Sub() RaiseEvent cntFP_Click(intNo)
            Me.Controls.Add(mbtnF(i))
        Next
        ' The panel starts with every button disabled and blank until the owner sets the arrays
        ' and redraws.
        Call mcntFP_Init()
        Call cntsubFP_Disp(1)
    End Sub

    '初期化
    Public Sub mcntFP_Init()
        For i As Integer = 0 To 24
            mcntFPintF_FUNC(i) = False
            mcntFPstrL_NAME(i) = ""
            mcntFPstrB_NAME(i) = ""
            mcntFPcolBColor(i) = SystemColors.Control
            mcntFPcolFColor(i) = SystemColors.ControlText
        Next
        mcntFPstrMsg = ""
        mcntFPintPbar(0) = 0
        mcntFPintPbar(1) = 0
    End Sub

    '表示 1:ファンクションキー 5:メッセージ 6:プログレスバー（(0)最大 (1)値）
    Public Sub cntsubFP_Disp(ByVal intNo As Integer)
        Select Case intNo
            Case 1
                For i As Integer = 1 To 24
                    mbtnF(i).Text = Trim(mcntFPstrL_NAME(i)) & vbCrLf & mcntFPstrB_NAME(i)
                    mbtnF(i).BackColor = mcntFPcolBColor(i)
                    mbtnF(i).ForeColor = mcntFPcolFColor(i)
                    ' A button stays disabled unless its flag is True.
                    mbtnF(i).Enabled = mcntFPintF_FUNC(i)
                Next
            Case 5
                mlblMsg.Text = mcntFPstrMsg
                ' Refresh repaints at once, so the message shows during long processing that does
                ' not return to the message loop.
                mlblMsg.Refresh()
            Case 6
                ' Clamped because ProgressBar rejects a Value outside its range; a maximum of 100
                ' with value 150 shows 100, a negative maximum becomes 0, and other intNo values
                ' do nothing.
                mpbr.Maximum = Math.Max(mcntFPintPbar(0), 0)
                mpbr.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbr.Maximum)
                mpbr.Refresh()
        End Select
    End Sub
End Class
