Imports System.IO
Imports MT2352

''' <summary>
''' The common layer: the period rules and the settings kept from one start to the next.
''' </summary>
Public Class CommonTest

    ''' <summary>
    ''' Traced from base 2026/11/20: type 1 is the day, 2 its Sunday-to-Saturday week and 3 the
    ''' month closing on the cutoff day (20 gives 10/21–11/20; 0 and 31 give the calendar month).
    ''' Type 4 is the quarter of a year starting at 期首, 5 the fiscal year and 6 the given month
    ''' range. Year 1 moves the week back 364 days, keeping the weekday, and moves a December-start
    ''' fiscal year back to 2024/12–2025/11.
    ''' </summary>
    <Theory>
    <InlineData(1, 0, 20, 4, 20261120L, 20261120L)>
    <InlineData(1, 1, 20, 4, 20251120L, 20251120L)>
    <InlineData(2, 0, 20, 4, 20261115L, 20261121L)>
    <InlineData(2, 1, 20, 4, 20251116L, 20251122L)>
    <InlineData(3, 0, 20, 4, 20261021L, 20261120L)>
    <InlineData(3, 1, 20, 4, 20251021L, 20251120L)>
    <InlineData(3, 0, 0, 4, 20261101L, 20261130L)>
    <InlineData(3, 0, 31, 4, 20261101L, 20261130L)>
    <InlineData(4, 0, 0, 4, 20261001L, 20261231L)>
    <InlineData(4, 0, 20, 5, 20261021L, 20270120L)>
    <InlineData(5, 0, 0, 4, 20260401L, 20270331L)>
    <InlineData(5, 1, 0, 12, 20241201L, 20251130L)>
    <InlineData(6, 0, 0, 4, 20260901L, 20261130L)>
    Public Sub Period_FollowsTypeYearCutoffAndFiscalStart(intType As Integer, intYear As Integer, int締日 As Integer, int期首 As Integer,
                                                          lngS As Long, lngE As Long)
        ' Base date 2026/11/20 (a Friday), base month 2026/11, 期間指定 2026/09 to 2026/11, weeks from Sunday.
        Dim obj As New cls共通処理.cls日付管理 With {.mint週開始 = 0, .mint期首 = int期首, .mint締日 = int締日}
        Dim lngResultS, lngResultE As Long

        ' The third argument is the starting month, which only type 6 uses (2026/09); the fourth
        ' is the base month.
        obj.psb期間_get(intType, 20261120, IIf(intType = 6, 202609, 202611), 202611, intYear, lngResultS, lngResultE)

        Assert.Equal({lngS, lngE}, {lngResultS, lngResultE})
    End Sub

    <Fact>
    Public Sub Settings_OperatorAndCsvFolder_KeptAfterF1()
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "mt2352_csv")
        Directory.CreateDirectory(strFolder)
        ' A purchase dated today falls in the default base month, so F8 has data to write.
        subSetup(Nothing, "INSERT INTO URTZM (KDATE, TENPO, SIIRE, SIR_KOSU) VALUES (" & Format(Today, "yyyyMMdd") & ", 1, 100, 5);")

        ' Shift+F1 opens the 担当者 entry, and "123" comes back zero-padded to five digits in header
        ' slot 8.
        subRun(fncKey(13),
               fncStep(Function() fncTop().Text = "担当者",
                       Sub()
                           fncControls(fncTop()).OfType(Of TextBox).First.Text = "123"
                           fncTop().AcceptButton.PerformClick()
                       End Sub),
               fncDialog(Sub(d) Assert.Equal("00123", d.CntHP.mcntHP_NAME(8))),
               fncKey(8),
               fncSaveAs(Path.Combine(strFolder, "a.csv")),
               fncKey(1))

        ' Both values survive F1 and are read back from a fresh load of the settings.
        Assert.Equal({"00123", strFolder}, {fncIni().Xml担当者, fncIni().XmlCSV_WRITE_PATHLast})
    End Sub

End Class
