Imports System.IO
Imports System.Text.RegularExpressions
Imports MT2352

''' <summary>
''' F5 preview, F6 print, F7 PDF of RptMT2352_Out, with the group totals and ratio rules.
''' </summary>
Public Class ReportTest

    ''' <summary>
    ''' The pages' lines with the runs of spaces made one.
    ''' </summary>
    Private Function fncLines(ByVal lstLine As IEnumerable(Of String)) As String()
        Return lstLine.Select(Function(s) Regex.Replace(s, "[ 　]+", " ").Trim).ToArray
    End Function

    ''' <summary>
    ''' Sends F5 and waits for the preview form. It reads the lines of every page from its viewer's
    ''' document, closes the preview with Escape, and ends the program with F1. The result stays
    ''' Nothing if the preview step never ran.
    ''' </summary>
    Private Function fncPreview() As String()
        Dim strLines() As String = Nothing
        subRun(AggregationTest.fncBase(
               fncKey(5),
               fncStep(Function() TypeOf fncTop() Is mFrmRptPrint,
                       Sub()
                           Dim doc = fncControls(fncTop()).OfType(Of DataDynamics.ActiveReports.Viewer.Viewer).First.Document
                           strLines = fncLines(doc.Pages.SelectMany(Function(p) p.Lines))
                           subKey(fncTop(), Keys.Escape)
                       End Sub),
               fncKey(1)))
        Return strLines
    End Function

    <Fact>
    Public Sub Preview_GroupsStoresTotalsAndRatios()
        subSetup(Nothing, AggregationTest.strData)

        Dim strLines() As String = fncPreview()

        Assert.Contains("PGM-ID: MT2352 SEQ: 1 Version: Ver 1.0.0.0 Page: 1/1", strLines)
        Assert.Contains("仕入先: 0 ～ 999999 期間指定 月 次", strLines)
        Assert.Contains("基準年月: 2026/11 ～ 2026/11", strLines)
        Assert.Contains("店舗 店舗名称 仕入数量 返品数量 数量合計 前年比 仕入原価 返品原価 値引 原価合計 前年比 予算対比 仕入売価 返品売価 売価変更 売価合計 前年比", strLines)
        ' The range line also starts with "仕入先: " but contains "～", so it is filtered out. This
        ' leaves the group headers, which must appear in this order.
        Assert.Equal({"仕入先: 100 山田商事", "仕入先: 200 佐藤物産"}, strLines.Where(Function(s) s.StartsWith("仕入先: ") And Not s.Contains("～")))
        ' The total columns are sums of the row's parts: 120 + -5 = 115, 6,000 - 250 - 50 = 5,700,
        ' and 12,000 - 500 - 100 = 11,400.
        Assert.Contains("1 本店 120 -5 115 115.00% 6,000 -250 -50 5,700 114.00% 95.00% 12,000 -500 -100 11,400 114.00%", strLines)
        ' A group total adds up its stores in the same way: 170 - 5 = 165 and 8,500 - 250 - 50 =
        ' 8,200.
        Assert.Contains("仕入先 合計 170 -5 165 165.00% 8,500 -250 -50 8,200 164.00% 102.50% 17,000 -500 -100 16,400 164.00%", strLines)
        ' No prior year for supplier 200: its ratios stay blank, the budget ratio does not.
        Assert.Contains("仕入先 合計 37 -2 35 970 -60 0 910 91.00% 1,940 -120 0 1,820", strLines)
        ' The print number kept in the settings reads "1" after the preview, matching the SEQ in
        ' the page header.
        Assert.Equal("1", fncIni().XmlPrintNo)

        ' Xml下代表示 "0" takes the cost columns out of the header and rows. With XmlTotalPage "1",
        ' the page line shows no total, and the two supplier groups fill two pages.
        subSetup(Sub(c)
                     c.Xml初期設定.Xml下代表示 = "0"
                     c.Xml初期設定.XmlTotalPage = "1"
                 End Sub, AggregationTest.strData)

        strLines = fncPreview()

        Assert.Contains("店舗 店舗名称 仕入数量 返品数量 数量合計 前年比 仕入売価 返品売価 売価変更 売価合計 前年比", strLines)
        Assert.Contains("仕入先 合計 37 -2 35 1,940 -120 0 1,820", strLines)
        ' Cutting each page line at "Page:" drops the rest of the header, so only the page numbers
        ' are compared.
        Assert.Equal({"Page: 1", "Page: 2"}, strLines.Where(Function(s) s.Contains("Page:")).Select(Function(s) s.Substring(s.IndexOf("Page:"))))
    End Sub

    <Fact>
    Public Sub Print_DefinitionPrinterElseSettingsPrinter_Spool()
        ' The spool folder is removed first, so the files checked below can only come from this
        ' test's two runs.
        Dim strSpool As String = Path.Combine(strAPL, "SPOOL")
        If Directory.Exists(strSpool) Then Directory.Delete(strSpool, True)
        subSetup(Sub(c) c.Xml初期設定.Xmlプリンター = "SETPRN", AggregationTest.strData)

        ' The first F6 run has an empty printer element in the definition, so it spools to the
        ' settings printer SETPRN. The definition is then given DEFPRN, and the second run must
        ' spool there instead.
        subRun(AggregationTest.fncBase(fncKey(6), fncKey(1)))
        subDefinition("<Xmlプリンター />", "<Xmlプリンター>DEFPRN</Xmlプリンター>")
        subRun(AggregationTest.fncBase(fncKey(6), fncKey(1)))

        Dim strLines() As String = fncLines(File.ReadAllLines(Path.Combine(strSpool, "SETPRN.txt")))
        Assert.Contains("仕入先: 200 佐藤物産", strLines)
        ' Supplier 200 has no prior year, so its store row has no ratio columns at all.
        Assert.Contains("3 北店 7 0 7 70 0 0 70 140 0 0 140", strLines)
        ' SETPRN.txt holds two headers with SEQ 1, while the second run's header at DEFPRN carries
        ' SEQ 2.
        Assert.Equal(2, strLines.Count(Function(s) s.Contains("PGM-ID: MT2352 SEQ: 1 ")))
        Assert.Contains("PGM-ID: MT2352 SEQ: 2 Version: Ver 1.0.0.0 Page: 1/1", fncLines(File.ReadAllLines(Path.Combine(strSpool, "DEFPRN.txt"))))
    End Sub

    <Fact>
    Public Sub Pdf_ChosenFileElseMessage21()
        ' The PDF is deleted first, so the text read later can only come from the second F7.
        Dim strPdf As String = Path.Combine(Path.GetTempPath(), "mt2352.PDF")
        Dim strMsg As String = Nothing
        File.Delete(strPdf)
        subSetup(Nothing, AggregationTest.strData)

        ' The first F7 cancels the save dialog, and the message is read from the function bar of
        ' the dialog that follows. The second F7 saves to strPdf, and F1 ends the program.
        subRun(AggregationTest.fncBase(fncKey(7), fncSaveAs(Nothing),
                                       fncDialog(Sub(d) strMsg = d.CntFP.mcntFPstrMsg),
                                       fncKey(7), fncSaveAs(strPdf), fncKey(1)))

        Assert.Equal("ファイルの選択が取り消されました。", strMsg)
        ' pdftotext with "-layout" and "-" writes the PDF text, keeping its columns, to standard
        ' output.
        Dim prc As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout " & strPdf & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim strLines() As String = fncLines(prc.StandardOutput.ReadToEnd.Split(vbLf))
        ' Only the prefix up to today's date is checked, because the print time that follows it
        ' changes with each run.
        Assert.Contains(strLines, Function(s) s.StartsWith("仕入先店舗別仕入詳細表 印字日時 : " & Format(Today, "yyyy年MM月dd日")))
        Assert.Contains("1 本店 120 -5 115 115.00% 6,000 -250 -50 5,700 114.00% 95.00% 12,000 -500 -100 11,400 114.00%", strLines)
    End Sub

End Class
