Option Strict Off
Option Explicit On

'日付管理クラス
Public Class Cls日付管理
    Public mint週開始 As Integer
    Public mint期首 As Integer
    Public mint締日 As Integer
    Public mintStartDate As Integer
    Public mintEndDate As Integer
    Public mintStart月日付 As Integer
    Public mintEnd月日付 As Integer
    Public mintStart年日付 As Integer
    Public mintEnd年日付 As Integer

    Public Function Fnc日付範囲取得() As Boolean
        Return True
    End Function

    Public Function Fnc年月範囲取得() As Boolean
        Return True
    End Function
End Class
