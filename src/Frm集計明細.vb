Option Strict Off
Option Explicit On

'集計明細フォーム
Public Class Frm集計明細
    Inherits System.Windows.Forms.Form

    Public Structure udtPara基本
        Dim intGroup As Integer
        Dim blnWhereFlag As Boolean
        Dim lngFrom As Long
        Dim lngTo As Long
    End Structure
    Public Structure udtParaヒント
        Dim strHinto As String
    End Structure
    Public Structure udtPara取得
        Dim blnGetFlag As Boolean
        Dim intTotal41 As Integer
        Dim intTotal42 As Integer
        Dim intTotal43 As Integer
        Dim intTotal44 As Integer
    End Structure
    Public Structure udtPara明細
        Dim blnGetFlag As Boolean
    End Structure
    Public Structure udtCd_SET
        Dim intCd As Integer
    End Structure

    Public gcnnMate As OracleConnection
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    Public gblnFrmDisp As Boolean
    Public gintTanaDate As Integer
    Public gblnBumonZkubnNot2 As Boolean
    Public gblnCancel As Boolean

    Public gPara基本(40) As udtPara基本
    Public gParaヒント(8) As udtParaヒント
    Public gPara取得(53) As udtPara取得
    Public gPara明細(11) As udtPara明細
    Public gstrHINBANFrom As String
    Public gstrHINBANTo As String

    Public mudtTENPO_SET() As Integer
    Public mintTENPO_Free_MAX As Integer
    Public mblnTenpoFree As Boolean
    Public mudtBUMON_SET() As udtCd_SET
    Public mintBUMON_Free_MAX As Integer
    Public mblnBumonFree As Boolean
    Public mudtSIIRE_SET() As udtCd_SET
    Public mintSIIRE_Free_MAX As Integer
    Public mblnSiireFree As Boolean
    Public mudtMAKER_SET() As udtCd_SET
    Public mintMAKER_Free_MAX As Integer
    Public mblnMakerFree As Boolean
    Public mudtKISETU_SET() As udtCd_SET
    Public mintKISETU_Free_MAX As Integer
    Public mblnKisetuFree As Boolean

    Public gudtOutTable_1 As New DataTable

    Public Sub subPara_new()
    End Sub
End Class
