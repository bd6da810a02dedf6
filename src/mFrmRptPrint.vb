Option Strict Off
Option Explicit On

'帳票出力フォーム（1:プレビュー 2:印刷 3:ＰＤＦ）
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form
End Class
