Namespace Global.cls共通処理

    ''' <summary>
    ''' Period arithmetic on YYYYMMDD / YYYYMM numbers: week start day (0 Sunday … 6 Saturday),
    ''' first month of the fiscal year and the monthly cut-off day (0 or 31: the month's end).
    ''' </summary>
    Public Class cls日付管理
        Public mint週開始 As Integer
        Public mint期首 As Integer
        Public mint締日 As Integer

        ''' <summary>
        ''' lngS～lngE (YYYYMMDD) of period type 1 日次, 2 週, 3 月次, 4 ４半期, 5 年次, 6 期間指定 from the base
        ''' date lngDate (YYYYMMDD) and the base months lngFrom, lngTo (YYYYMM); intYear 1 gives the same
        ''' period one year earlier. Other types leave lngS and lngE as they are.
        ''' </summary>
        Public Sub psb期間_get(ByVal intType As Integer, ByVal lngDate As Long, ByVal lngFrom As Long, ByVal lngTo As Long,
                              ByVal intYear As Integer, ByRef lngS As Long, ByRef lngE As Long)
            Dim dtm基準 As Date
            Dim intMonth As Integer

            Select Case intType
                Case 1, 2
                    dtm基準 = fncDate(lngDate).AddYears(-intYear)
                    If intType = 2 Then
                        dtm基準 = dtm基準.AddDays(-((dtm基準.DayOfWeek - mint週開始 + 7) Mod 7))
                        lngE = fncYMD(dtm基準.AddDays(6))
                    Else
                        lngE = fncYMD(dtm基準)
                    End If
                    lngS = fncYMD(dtm基準)

                Case 3
                    lngS = fnc月_Start(lngFrom, -intYear * 12)
                    lngE = fnc月_End(lngFrom, -intYear * 12)

                Case 4, 5
                    ' Months counted from the fiscal start: the quarter or the year holding the base
                    ' month begins that many months earlier.
                    intMonth = ((lngFrom Mod 100) - mint期首 + 12) Mod 12
                    If intType = 4 Then
                        intMonth = intMonth Mod 3
                    End If
                    lngS = fnc月_Start(lngFrom, -intYear * 12 - intMonth)
                    lngE = fnc月_End(lngFrom, -intYear * 12 - intMonth + IIf(intType = 4, 2, 11))

                Case 6
                    lngS = fnc月_Start(lngFrom, -intYear * 12)
                    lngE = fnc月_End(lngTo, -intYear * 12)
            End Select
        End Sub

        ''' <summary>
        ''' First day of the month lngYM (YYYYMM) moved by intAdd months: the day after the previous
        ''' month's cut-off.
        ''' </summary>
        Private Function fnc月_Start(ByVal lngYM As Long, ByVal intAdd As Integer) As Long
            Return fncYMD(fncDate(fnc月_End(lngYM, intAdd - 1)).AddDays(1))
        End Function

        ''' <summary>
        ''' Cut-off day of the month lngYM (YYYYMM) moved by intAdd months; never past the month's end.
        ''' </summary>
        Private Function fnc月_End(ByVal lngYM As Long, ByVal intAdd As Integer) As Long
            Dim dtm月 As Date = New Date(lngYM \ 100, lngYM Mod 100, 1).AddMonths(intAdd)
            Dim intLast As Integer = Date.DaysInMonth(dtm月.Year, dtm月.Month)

            If mint締日 > 0 And mint締日 < intLast Then
                intLast = mint締日
            End If
            Return fncYMD(New Date(dtm月.Year, dtm月.Month, intLast))
        End Function

        Private Function fncDate(ByVal lngYMD As Long) As Date
            Return New Date(lngYMD \ 10000, (lngYMD \ 100) Mod 100, lngYMD Mod 100)
        End Function

        Private Function fncYMD(ByVal dtmDate As Date) As Long
            Return dtmDate.Year * 10000L + dtmDate.Month * 100 + dtmDate.Day
        End Function

    End Class

End Namespace
