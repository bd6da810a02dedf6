Option Strict Off
Option Explicit On

Namespace NnsTextBox
    'バイト数（Shift_JIS）で入力を制限するテキストボックス
    Public Class NnsTextBox
        Inherits System.Windows.Forms.TextBox
    End Class
End Namespace
