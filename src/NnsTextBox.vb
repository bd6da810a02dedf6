Option Strict Off
Option Explicit On

Namespace NnsTextBox
    'バイト数（Shift_JIS）で入力を制限するテキストボックス
    Public Class NnsTextBox
        Inherits System.Windows.Forms.TextBox

        ''' <summary>
        ''' 0 or less turns off both checks below.
        ''' </summary>
        Public mintMaxByte As Integer          '最大バイト数（0:制限なし）
        Private Shared ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        'キー入力：最大バイト数を超える文字は受け付けない
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            ' Control keys such as Backspace always pass. The count is taken after the selection
            ' is replaced by the typed key: with a limit of 4, "ab" plus "あ" is 4 bytes and is
            ' accepted, while "abc" plus "あ" is 5 and is rejected.
            If mintMaxByte > 0 AndAlso Not Char.IsControl(e.KeyChar) AndAlso
               Shift_JIS.GetByteCount(Text.Remove(SelectionStart, SelectionLength) & e.KeyChar) > mintMaxByte Then
                e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub

        '貼付け・設定：最大バイト数で切り捨てる
        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            ' Characters are dropped from the end until the text fits. Assigning Text raises this
            ' method again with text that now fits, so the base call runs there, and Exit Sub
            ' skips it for the over-long text.
            If mintMaxByte > 0 AndAlso Shift_JIS.GetByteCount(Text) > mintMaxByte Then
                Dim strText As String = Text
                Do While Shift_JIS.GetByteCount(strText) > mintMaxByte
                    strText = strText.Substring(0, strText.Length - 1)
                Loop
                Text = strText
                SelectionStart = strText.Length
                Exit Sub
            End If
            MyBase.OnTextChanged(e)
        End Sub
    End Class
End Namespace
