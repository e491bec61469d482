''' <summary>
''' Date ranges (yyyyMMdd). mint週開始 is the weekday a week starts on (1 Sunday … 7 Saturday, as
''' Weekday returns it); mint締日 is the closing day of the month, 0 or 31 meaning the calendar month
''' end. A closing month ends on its closing day and starts the day after the previous one.
''' </summary>
Public Class cls日付管理

    Public mint週開始 As Integer
    Public mint期首 As Integer
    Public mint締日 As Integer
    Public mintStartDate As Integer
    Public mintEndDate As Integer

    Public mintStart週日付 As Integer
    Public mintEnd週日付 As Integer
    Public mintStart月日付 As Integer
    Public mintEnd月日付 As Integer
    Public mintEnd年月度 As Integer

    '------------------------------------------------------------------------------
    '   週の範囲：開始日を含む週の初日から終了日を含む週の末日まで
    '------------------------------------------------------------------------------
    Public Sub Fnc日付範囲取得()
        Dim dtStart As DateTime = fnc日付(mintStartDate)
        Dim dtEnd As DateTime = fnc日付(mintEndDate)

        dtStart = dtStart.AddDays(-((Weekday(dtStart) - mint週開始 + 7) Mod 7))
        dtEnd = dtEnd.AddDays(-((Weekday(dtEnd) - mint週開始 + 7) Mod 7)).AddDays(6)
        mintStart週日付 = CInt(Format(dtStart, "yyyyMMdd"))
        mintEnd週日付 = CInt(Format(dtEnd, "yyyyMMdd"))
    End Sub

    '------------------------------------------------------------------------------
    '   締月の範囲：開始日を含む締月の初日から終了日を含む締月の締日まで、終了日の年月度
    '------------------------------------------------------------------------------
    Public Sub Fnc年月範囲取得()
        Dim dtStart As DateTime = fnc締日(fnc締日(fnc日付(mintStartDate)).AddMonths(-1)).AddDays(1)
        Dim dtEnd As DateTime = fnc締日(fnc日付(mintEndDate))

        mintStart月日付 = CInt(Format(dtStart, "yyyyMMdd"))
        mintEnd月日付 = CInt(Format(dtEnd, "yyyyMMdd"))
        mintEnd年月度 = CInt(Format(dtEnd, "yyyyMM"))
    End Sub

    ''' <summary>The closing day of the closing month that holds dtDate.</summary>
    Private Function fnc締日(ByVal dtDate As DateTime) As DateTime
        Dim dtSime As DateTime = fnc月締日(dtDate.Year, dtDate.Month)
        If dtDate > dtSime Then
            dtSime = fnc月締日(dtDate.AddMonths(1).Year, dtDate.AddMonths(1).Month)
        End If
        Return dtSime
    End Function

    Private Function fnc月締日(ByVal intYY As Integer, ByVal intMM As Integer) As DateTime
        Dim intDays As Integer = DateTime.DaysInMonth(intYY, intMM)
        If mint締日 = 0 Or mint締日 > intDays Then
            Return New DateTime(intYY, intMM, intDays)
        End If
        Return New DateTime(intYY, intMM, mint締日)
    End Function

    Private Function fnc日付(ByVal intDate As Integer) As DateTime
        Return CDate(Format(intDate, "0000/00/00"))
    End Function

End Class
