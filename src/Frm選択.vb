Option Strict Off
Option Explicit On

'店舗選択
Public Class Frm店舗選択
    Inherits System.Windows.Forms.Form
    Public Structure udtTENPO_SET
        Dim intCd As Integer
        Dim blnTSEL As Boolean
    End Structure
    Public mudtTENPO_SET() As udtTENPO_SET
    Public mintTenpo_Max As Integer
End Class

'部門選択
Public Class Frm部門選択
    Inherits System.Windows.Forms.Form
    Public Structure udtBUMON_SET
        Dim intCd As Integer
        Dim blnBSEL As Boolean
    End Structure
    Public mudtBUMON_SET() As udtBUMON_SET
    Public mintBumon_Max As Integer
End Class

'コードと選択
Public Structure udtSEL_SET
    Dim intCd As Integer
    Dim blnSEL As Boolean
End Structure

'仕入先選択
Public Class Frm仕入選択
    Inherits System.Windows.Forms.Form
    Public mudtSiire_SET() As udtSEL_SET
    Public mintSiire_Max As Integer
End Class

'メーカー選択
Public Class Frmメーカー選択
    Inherits System.Windows.Forms.Form
    Public mudtmaker_SET() As udtSEL_SET
    Public mintmaker_Max As Integer
End Class

'季節選択
Public Class Frm季節選択
    Inherits System.Windows.Forms.Form
    Public mudtKISETU_SET() As udtSEL_SET
    Public mintKisetu_Max As Integer
End Class
