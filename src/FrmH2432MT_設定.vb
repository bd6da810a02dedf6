Option Strict Off
Option Explicit On

'設定フォーム（帳票のプリンター）
Public Class FrmH2432MT_設定
    Inherits System.Windows.Forms.Form
End Class
