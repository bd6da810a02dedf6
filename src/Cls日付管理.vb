Option Strict Off
Option Explicit On

'日付管理クラス
Public Class Cls日付管理
    Public mint週開始 As Integer
    ''' <summary>
    ''' mint期首 must be 1 to 12 and mint締日 0 means month end; the Start and End output fields receive
    ''' yyyyMMdd integers.
    ''' </summary>
    Public mint期首 As Integer
    Public mint締日 As Integer
    Public mintStartDate As Integer
    Public mintEndDate As Integer
    Public mintStart月日付 As Integer
    Public mintEnd月日付 As Integer
    Public mintStart年日付 As Integer
    Public mintEnd年日付 As Integer

    '開始日・終了日がカレンダー上の日付か
    Public Function Fnc日付範囲取得() As Boolean
        Dim pdtmWk As Date
        ' And evaluates both sides, so both dates are parsed; any non-date such as 0 or month 13
        ' gives False, and the parsed value is discarded.
        Return fnc日付(mintStartDate, pdtmWk) And fnc日付(mintEndDate, pdtmWk)
    End Function

    '開始日を含む締め月（月日付）と年度（年日付）
    Public Function Fnc年月範囲取得() As Boolean
        Dim pdtmDate As Date
        Dim pdtmEnd As Date
        Dim pdtm期首 As Date

        ' On False the output fields are left untouched.
        If fnc日付(mintStartDate, pdtmDate) = False Or mint期首 < 1 Or mint期首 > 12 Then Return False

        '締め月：締日を過ぎていれば翌月の締日まで
        pdtmEnd = fnc締日(pdtmDate)
        ' Example with 締日 20 and a start on the 25th: that month's 20th is earlier, so the period
        ' ends on the 20th of the next month and starts on the 21st of the start month.
        If pdtmDate > pdtmEnd Then pdtmEnd = fnc締日(pdtmDate.AddMonths(1))
        mintStart月日付 = fnc数値(fnc締日(pdtmEnd.AddMonths(-1)).AddDays(1))
        mintEnd月日付 = fnc数値(pdtmEnd)

        '年度：期首の締め月から１２締め月
        pdtm期首 = New Date(pdtmEnd.Year, mint期首, 1)
        ' With 期首 4 and a closing month of 2, April is later than February, so the fiscal year
        ' began the previous April; it runs from the day after the March closing through the
        ' closing eleven months after April.
        If pdtm期首.Month > pdtmEnd.Month Then pdtm期首 = pdtm期首.AddYears(-1)
        mintStart年日付 = fnc数値(fnc締日(pdtm期首.AddMonths(-1)).AddDays(1))
        mintEnd年日付 = fnc数値(fnc締日(pdtm期首.AddMonths(11)))
        Return True
    End Function

    'その月の締日（締日0または月末超え：月末）
    Private Function fnc締日(ByVal pdtmDate As Date) As Date
        Dim pintLast As Integer = Date.DaysInMonth(pdtmDate.Year, pdtmDate.Month)
        ' A 締日 equal to or beyond the month length falls back to the last day, so 31 in February
        ' gives the 28th or 29th.
        Return New Date(pdtmDate.Year, pdtmDate.Month, If(mint締日 > 0 And mint締日 < pintLast, mint締日, pintLast))
    End Function

    Private Function fnc日付(ByVal pintYMD As Integer, ByRef pdtmDate As Date) As Boolean
        ' The format is fixed and the culture is the current one, since the provider is Nothing.
        Return Date.TryParseExact(CStr(pintYMD), "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, pdtmDate)
    End Function

    Private Function fnc数値(ByVal pdtmDate As Date) As Integer
        ' Year 2024, month 5 and day 21 give 20240521.
        Return pdtmDate.Year * 10000 + pdtmDate.Month * 100 + pdtmDate.Day
    End Function
End Class
