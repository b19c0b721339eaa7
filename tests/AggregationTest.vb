Imports System.IO
Imports Npgsql
Imports MT2352

''' <summary>
''' F8 ＣＳＶ through the program, its error paths, the definition-driven filters, and the
''' statement the aggregation form builds.
''' </summary>
Public Class AggregationTest

    ''' <summary>
    ''' Fixture rows: three stores, three suppliers and two category names. Of the six summary rows,
    ''' four fall in 2026/11, one in 2025/11 (the prior-year figures) and one in 2026/04, which only
    ''' a year-long period reaches. Supplier 300 never buys.
    ''' </summary>
    Public Const strData As String =
        "INSERT INTO M_TENPO VALUES (1, 1, '本店', 1), (1, 2, '駅前店', 2), (1, 3, '北店', 1);" &
        "INSERT INTO M_SIIRE VALUES (1, 100, '山田商事'), (1, 200, '佐藤物産'), (1, 300, '鈴木食品');" &
        "INSERT INTO M_SNAME (KAISYA, MAIN, SUB, NM) VALUES (1, 51, 1, 'スーパー'), (1, 51, 2, 'ドラッグ');" &
        "INSERT INTO URTZM (KDATE, TENPO, SIIRE, BUMON, SIR_KOSU, SIR_DKEI, SIR_UKEI, SIR_H_KOSU, SIR_H_DKEI, SIR_H_UKEI," &
        " SIR_N_DKEI, SIR_B_UKEI, YOS_S_DKEI) VALUES" &
        " (20261105, 1, 100, 10, 120, 6000, 12000, -5, -250, -500, -50, -100, 6000)," &
        " (20251110, 1, 100, 10, 100, 5000, 10000, 0, 0, 0, 0, 0, 0)," &
        " (20261110, 2, 100, 20, 50, 2500, 5000, 0, 0, 0, 0, 0, 2000)," &
        " (20261111, 1, 200, 10, 30, 900, 1800, -2, -60, -120, 0, 0, 1000)," &
        " (20261112, 3, 200, 10, 7, 70, 140, 0, 0, 0, 0, 0, 0)," &
        " (20260415, 1, 100, 10, 40, 2000, 4000, 0, 0, 0, 0, 0, 0);"
    ''' <summary>
    ''' Fixed temp path shared by every CSV test. Each run deletes it first, so a file left from an
    ''' earlier run cannot pass an assertion.
    ''' </summary>
    Public Shared ReadOnly strFile As String = Path.Combine(Path.GetTempPath(), "mt2352.csv")

    ''' <summary>
    ''' Base month 2026/11 and base date 2026/11/12, then the given steps.
    ''' </summary>
    Public Shared Function fncBase(ParamArray steps() As ScriptStep) As ScriptStep()
        ' The dialog step comes first, so the caller's steps act on a dialog that already holds
        ' the base month and date.
        Return {fncDialog(Sub(d)
                              subType(d.txt年月From, "2026/11")
                              subType(d.txt年月To, "2026/11")
                              subType(d.txt日付From, "2026/11/12")
                          End Sub)}.Concat(steps).ToArray
    End Function

    ''' <summary>
    ''' The CSV lines of F8 after the given steps (base month 2026/11).
    ''' </summary>
    Private Function fncCsv(ParamArray steps() As ScriptStep) As String()
        File.Delete(strFile)
        ' The caller's steps go between the base and F8. The save dialog then gets strFile and F1
        ' ends the program, so ReadAllLines reads a finished file.
        subRun(fncBase(steps.Concat({fncKey(8), fncSaveAs(strFile), fncKey(1)}).ToArray))
        ' The program writes the CSV in Shift_JIS, and reading it in another encoding would garble
        ' the Japanese names.
        Return File.ReadAllLines(strFile, SJIS)
    End Function

    ''' <summary>
    ''' Supplier and store ("100,1") of each data line of F8 after the given steps.
    ''' </summary>
    Private Function fncCsvKeys(ParamArray steps() As ScriptStep) As IEnumerable(Of String)
        ' Skips the title and header lines and keeps columns 0 and 2, so "100,山田商事,1,本店,..." gives
        ' "100,1".
        Return fncCsv(steps).Skip(2).Select(Function(s) s.Split(","c)(0) & "," & s.Split(","c)(2))
    End Function

    <Fact>
    Public Sub Csv_Default_OneLinePerSupplierAndStore()
        subSetup(Nothing, strData)

        ' Worked row 100,1: quantity 120-5=115, and 115 over last November's 100 gives 115.00.
        ' Cost 6000-250-50=5700, which is 114.00 of 5000 and 95.00 of the 6000 budget. Retail
        ' 12000-500-100=11400, which is 114.00. Pairs with no prior-year or budget figure show
        ' 0.00, and the April row stays out of the month.
        Assert.Equal({"仕入先店舗別仕入詳細表(MT2352)",
                      "仕入先,仕入先名称,店舗,店舗名称,仕入数量,返品数量,数量合計,前年比,仕入原価,返品原価,値引,原価合計,前年比,予算対比,仕入売価,返品売価,売価変更,売価合計,前年比,",
                      "100,山田商事,1,本店,120,-5,115,115.00,6000,-250,-50,5700,114.00,95.00,12000,-500,-100,11400,114.00,",
                      "100,山田商事,2,駅前店,50,0,50,0.00,2500,0,0,2500,0.00,125.00,5000,0,0,5000,0.00,",
                      "200,佐藤物産,1,本店,30,-2,28,0.00,900,-60,0,840,0.00,84.00,1800,-120,0,1680,0.00,",
                      "200,佐藤物産,3,北店,7,0,7,0.00,70,0,0,70,0.00,0.00,140,0,0,140,0.00,"}, fncCsv())
        ' The folder of the saved file is kept in the settings without a trailing slash.
        Assert.Equal(Path.GetTempPath().TrimEnd("/"c), fncIni().XmlCSV_WRITE_PATHLast)
        ' Category code 1 gives the M_SNAME name whose SUB is 1.
        Assert.Equal("スーパー", fncGyoutai_Nm_Get(1))
    End Sub

    <Fact>
    Public Sub Csv_CostHiddenAndStoreRange_NoCostColumnsOnlyThatStore()
        ' 下代表示 "0" drops the six cost columns, the budget ratio included, as the expected header
        ' shows.
        subSetup(Sub(c) c.Xml初期設定.Xml下代表示 = "0", strData)

        ' Skip(1) leaves out the title, and the store range 2 to 2 leaves only the 駅前店 row.
        Assert.Equal({"仕入先,仕入先名称,店舗,店舗名称,仕入数量,返品数量,数量合計,前年比,仕入売価,返品売価,売価変更,売価合計,前年比,",
                      "100,山田商事,2,駅前店,50,0,50,0.00,5000,0,0,5000,0.00,"},
                     fncCsv(fncDialog(Sub(d)
                                          subType(d.txt店舗From, "2")
                                          subType(d.txt店舗To, "2")
                                      End Sub)).Skip(1))
    End Sub

    <Fact>
    Public Sub Csv_PeriodType_WeekAndYear()
        subSetup(Nothing, strData)

        ' Week 2026/11/08–14; supplier 100 at store 1 bought only in the prior year's week.
        Assert.Equal({"100,1", "100,2", "200,1", "200,3"}, fncCsvKeys(fncDialog(Sub(d) d.rbn2_2.Checked = True)))
        ' The year period adds the April purchase to November's: 40+120=160, and 160-5=155.
        Assert.StartsWith("100,山田商事,1,本店,160,-5,155,", fncCsv(fncDialog(Sub(d) d.rbn2_5.Checked = True))(2))
    End Sub

    <Fact>
    Public Sub Csv_Definition_TitleFlagDepartmentFixedStoreAndFreeSelection()
        subSetup(Nothing, strData)
        ' With this flag switched, every supplier and store pair is written, 3 × 3 = 9 lines, with
        ' zeros where nothing was bought, as for supplier 300.
        subDefinition("Dummy,           ,0000,", "Dummy,           ,0001,")
        ' Minus two for the title and header lines.
        Assert.Equal(9, fncCsv().Length - 2)
        Assert.Contains("300,鈴木食品,2,駅前店,0,0,0,0.00,0,0,0,0,0.00,0.00,0,0,0,0,0.00,", File.ReadAllLines(strFile, SJIS))

        subSetup(Sub(c) c.Xml初期設定.Xml処理店舗 = "3", strData)
        subDefinition("部門*: 　　 　 ,0000,", "部門*: 　　 　 ,0001,")
        ' Of the three November department-10 rows (100 and 200 at store 1, 200 at store 3), only
        ' store 3's remains once the processing store is 3.
        Assert.Equal({"200,3"}, fncCsvKeys(fncDialog(Sub(d)
                                                         subType(d.txt部門From, "10")
                                                         subType(d.txt部門To, "10")
                                                     End Sub)))

        ' 入庫店舗 0 to 1000 leaves out the purchases received at store 2000.
        subSetup(Nothing, strData & "UPDATE URTZM SET NTENPO = 2000 WHERE TENPO = 3;")
        ' The 入庫店舗 item takes its range from the サイズ boxes, and only the upper bound is typed.
        subDefinition("入庫店舗*:   ,0000,", "入庫店舗*:   ,0001,")
        Assert.Equal({"100,1", "100,2", "200,1"}, fncCsvKeys(fncDialog(Sub(d) subType(d.txtサイズTo, "1000"))))

        subSetup(Nothing, strData)
        ' This flag turns the store item into a free selection, which shows the "選択..." button.
        subDefinition("店舗*: 　　　　,0001,", "店舗*: 　　　　,0010,")
        ' Ticking the first and third entries selects stores 1 and 3, so 100 at store 2 is the
        ' only pair dropped.
        Assert.Equal({"100,1", "200,1", "200,3"},
                     fncCsvKeys(fncDialog(Sub(d) subClick(fncControls(d).OfType(Of Button).First(Function(b) b.Visible And b.Text = "選択..."))),
                                fncStep(Function() TypeOf fncTop() Is Frmプリント範囲.Frm店舗選択,
                                        Sub()
                                            Dim clb As CheckedListBox = fncControls(fncTop()).OfType(Of CheckedListBox).First
                                            clb.SetItemChecked(0, True)
                                            clb.SetItemChecked(2, True)
                                            ' The first button of the selection form confirms the
                                            ' ticks and returns to the dialog.
                                            fncControls(fncTop()).OfType(Of Button).First.PerformClick()
                                        End Sub)))
    End Sub

    <Fact>
    Public Sub Csv_NoRowsCancelledOrRefused_NoFile()
        Dim strMsg As New List(Of String)
        subSetup(Nothing, strData)
        File.Delete(strFile)

        ' Supplier 300 has no purchases, so F8 shows the no-data message box instead of the save
        ' dialog.
        subRun(fncBase(fncDialog(Sub(d)
                                     subType(d.txt仕入先From, "300")
                                     subType(d.txt仕入先To, "300")
                                     subKey(d, Keys.F8)
                                 End Sub),
                       fncMsgBox(AddressOf strMsg.Add),
                       fncDialog(Sub(d)
                                     ' Only From changes, so the range becomes 0 to 300 and has
                                     ' data. The save dialog is then cancelled, and the bar's
                                     ' message is read.
                                     subType(d.txt仕入先From, "0")
                                     subKey(d, Keys.F8)
                                 End Sub),
                       fncSaveAs(Nothing),
                       fncDialog(Sub(d) strMsg.Add(d.CntFP.mcntFPstrMsg)),
                       fncKey(1)))
        Assert.Equal({"対象データがありません。", "ファイルの選択が取り消されました。"}, strMsg)

        ' 中止 while the query waits for a lock on the summary.
        Using cnn As New NpgsqlConnection(strCnn)
            cnn.Open()
            Using trn As NpgsqlTransaction = cnn.BeginTransaction()
                Using cmd As New NpgsqlCommand("LOCK TABLE URTZM IN ACCESS EXCLUSIVE MODE", cnn, trn)
                    cmd.ExecuteNonQuery()
                End Using
                ' F8 starts the query. Once Frm集計明細 is on top, its first button stops it, and F1
                ' ends the program with no save dialog.
                subRun(fncKey(8),
                       fncStep(Function() TypeOf fncTop() Is Frm集計明細, Sub() subClick(fncControls(fncTop()).OfType(Of Button).First)),
                       fncKey(1))
            End Using
        End Using
        ' None of the refused, cancelled or stopped runs may leave a file; it was deleted before
        ' the first of them.
        Assert.False(File.Exists(strFile))
    End Sub

    <Fact>
    Public Sub Query_FiltersGroupsAndMeasures()
        subSetup(Nothing, strData)
        Dim dtb As New DataTable
        ' The form is used outside the program: it gets an open connection and hand-set
        ' parameters, and only the statement it builds is run.
        Dim frm As New Frm集計明細

        Using cnn As New NpgsqlConnection(strCnn)
            cnn.Open()
            With frm
                .gcnnMate = cnn
                .subPara_new()
                .gPara基本(3).intGroup = 0
                .gPara基本(1).blnWhereFlag = True
                .gPara基本(1).lngFrom = 20260101
                .gPara基本(1).lngTo = 20261231
                .gPara基本(6).blnWhereFlag = True
                .gPara基本(6).lngFrom = 10
                .gPara基本(6).lngTo = 10
                .gPara基本(7).blnWhereFlag = True
                ' Suppliers come from a free set rather than a range, here only 100.
                .mblnSiireFree = True
                .mudtSIIRE_SET = {100}
                .gPara取得(53).blnGetFlag = True
                ' To PostgreSQL the hint is a block comment, so the statement still runs with it
                ' in place.
                .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_1) */ "
                Using adp As New NpgsqlDataAdapter(.fncSQL_Make())
                    adp.Fill(dtb)
                End Using
            End With
        End Using

        ' Only the store group column and the three measures that item 53 asks for come back.
        Assert.Equal({"gtenpo", "sirall_kosu", "sirall_dkei", "sirall_ukei"}, dtb.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' For supplier 100, department 10, in 2026: 120-5+40=155 pieces, 6000-250-50+2000=7700
        ' cost and 12000-500-100+4000=15400 retail. The 2025 row and the department-20 row stay
        ' out.
        Assert.Equal({1D, 155D, 7700D, 15400D}, dtb.Rows(0).ItemArray.Select(Function(o) CDec(o)))
        Assert.Equal(1, dtb.Rows.Count)
    End Sub

End Class
