''' <summary>
''' 日付管理: the week, the closing month and the fiscal year that contain a date (yyyyMMdd).
''' </summary>
Public Class cls日付管理

    '週開始曜日（FirstDayOfWeek の番号）
    Public mint週開始 As Integer
    '期首月
    Public mint期首 As Integer
    '締日（0 または月末を越える日は月末）
    Public mint締日 As Integer

    Public mintStartDate As Integer
    Public mintEndDate As Integer

    Public mintStart週日付 As Integer
    Public mintEnd週日付 As Integer
    Public mintStart月日付 As Integer
    Public mintEnd月日付 As Integer
    Public mintEnd年日付 As Integer

    ''' <summary>
    ''' The 7-day week that contains mintStartDate.
    ''' </summary>
    Public Function Fnc日付範囲取得() As Boolean
        Dim dtWork As Date = fncDate(mintStartDate)
        dtWork = dtWork.AddDays(1 - Weekday(dtWork, CType(mint週開始, FirstDayOfWeek)))
        mintStart週日付 = fncInt(dtWork)
        mintEnd週日付 = fncInt(dtWork.AddDays(6))
        Return True
    End Function

    ''' <summary>
    ''' The closing month that contains mintStartDate (the day after the previous closing day to the
    ''' closing day), and the last day of the fiscal year that contains that closing month.
    ''' </summary>
    Public Function Fnc年月範囲取得() As Boolean
        Dim dtWork As Date = fncDate(mintStartDate)
        Dim dtMonth As New Date(dtWork.Year, dtWork.Month, 1)
        Dim intLastMonth As Integer

        If dtWork > fnc締日(dtMonth) Then
            dtMonth = dtMonth.AddMonths(1)
        End If
        mintStart月日付 = fncInt(fnc締日(dtMonth.AddMonths(-1)).AddDays(1))
        mintEnd月日付 = fncInt(fnc締日(dtMonth))

        '期末月
        intLastMonth = ((mint期首 + 10) Mod 12) + 1
        If dtMonth.Month > intLastMonth Then
            dtMonth = dtMonth.AddYears(1)
        End If
        mintEnd年日付 = fncInt(fnc締日(New Date(dtMonth.Year, intLastMonth, 1)))
        Return True
    End Function

    '月の締日
    Private Function fnc締日(ByVal dtMonth As Date) As Date
        Dim intDays As Integer = Date.DaysInMonth(dtMonth.Year, dtMonth.Month)
        If mint締日 < 1 Or mint締日 > intDays Then
            Return New Date(dtMonth.Year, dtMonth.Month, intDays)
        End If
        Return New Date(dtMonth.Year, dtMonth.Month, mint締日)
    End Function

    Private Function fncDate(ByVal intDate As Integer) As Date
        Return New Date(intDate \ 10000, (intDate \ 100) Mod 100, intDate Mod 100)
    End Function

    Private Function fncInt(ByVal dtDate As Date) As Integer
        Return CType(Format(dtDate, "yyyyMMdd"), Integer)
    End Function

End Class
