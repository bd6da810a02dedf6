Option Strict Off
Option Explicit On

'ヘッダーパネル
Public Class CntHP
    Inherits System.Windows.Forms.UserControl
    Public mcntHP_NAME(11) As String
    Public cntHPlblName As New Label

    Public Sub mcntHP_Init()
    End Sub

    Public Sub mcntHP_Disp()
    End Sub
End Class

'ファンクションパネル
Public Class CntFP
    Inherits System.Windows.Forms.UserControl
    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String
    Public mcntFPintPbar(1) As Integer

    Public Sub mcntFP_Init()
    End Sub

    Public Sub cntsubFP_Disp(ByVal intNo As Integer)
    End Sub
End Class
