''' <summary>
''' Turns the rows of gdtbMain into an ActiveReports report with one detail line per row, group
''' footers that derive ratio columns from their totals, and a header that lists the print
''' conditions. DataInitialize runs first: it applies the ini display settings, fills the header
''' labels through sub検索条件設定処理, declares the fields and resets the counters and the gcntFP progress
''' bar. FetchData then copies row mintI into the fields and advances mintI until the table is
''' exhausted. Detail_Format shades rows and adds bookmarks, and GrpFSIIRE_Format computes the
''' footer ratios and resets mintGrpRow so the next group's shading restarts.
''' </summary>
Public Class RptMT2352_Out

    ''' <summary>
    ''' Index of the next gdtbMain row to fetch. It starts at 0 and only FetchData advances it, so
    ''' it also counts the rows fetched so far.
    ''' </summary>
    Private mintI As Integer = 0
    Private mintGyo As Integer
    Private mintDataMax As Integer
    Private mintMaxPage As Integer
    Private mintPage As Integer
    Private mbln1LinePrint As Boolean

    ''' <summary>
    ''' Prepares the report before the first FetchData: it adjusts visibility from the ini settings,
    ''' fills the header condition and heading labels, declares the fields that the header
    ''' assignments below and FetchData later fill, and primes the progress bar.
    ''' </summary>
    Private Sub RptMT2352_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles Me.DataInitialize

        ' With a total page setting of 1, the current-page box and its label are hidden, Label6 is
        ' moved to 9.66, and txtTotalPage's running summary is set to span the whole report.
        If gintIniTotalPage = 1 Then
            Label6.Left = 9.66
            txtTotalPage.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.All
            txtPage.Visible = False
            Label5.Visible = False
        End If

        ' When gintIni下代表示 is 0, the DKEI boxes are hidden in both the detail (txt*_DKEI) and
        ' total (txtT*) rows, along with headings lblH4, lblH5 and lblH11 to lblH14. FetchData
        ' still fills the DKEI fields and GrpFSIIRE_Format still reads txtTDKEI, so only the
        ' display changes.
        If gintIni下代表示 = 0 Then
            lblH4.Visible = False
            lblH5.Visible = False

            lblH11.Visible = False
            lblH12.Visible = False
            lblH13.Visible = False
            lblH14.Visible = False

            txtS_DKEI.Visible = False
            txtH_DKEI.Visible = False
            txtN_DKEI.Visible = False
            txtDKEI.Visible = False
            txtDKEI_Z.Visible = False
            txtDKEI_Y.Visible = False

            txtTS_DKEI.Visible = False
            txtTH_DKEI.Visible = False
            txtTN_DKEI.Visible = False
            txtTDKEI.Visible = False
            txtTDKEI_Z.Visible = False
            txtTDKEI_Y.Visible = False
        End If

        '**ヘッダ部**

        Call sub検索条件設定処理()

        ' Each name used with Fields(...) in this class is added here. The five header fields
        ' (PGMID, VER, SEQ, DATE, TITLE) are set once below and FetchData never overwrites them.
        ' FetchData assigns every other field on each row.
        Fields.Add("PGMID")
        Fields.Add("VER")
        Fields.Add("SEQ")
        Fields.Add("DATE")
        Fields.Add("TITLE")
        Fields.Add("HSIIRE_CD")
        Fields.Add("HSIIRE_NM")
        Fields.Add("SIIRE_KEY")
        Fields.Add("GYOUTAI_KEY")
        Fields.Add("GYOUTAI_CD")
        Fields.Add("GYOUTAI_NM")
        Fields.Add("TENPO_CD")
        Fields.Add("TENPO_NM")
        Fields.Add("S_KOSU")
        Fields.Add("H_KOSU")
        Fields.Add("KOSU")
        Fields.Add("Z_KOSU")
        Fields.Add("KOSU_Z")
        Fields.Add("S_DKEI")
        Fields.Add("H_DKEI")
        Fields.Add("N_DKEI")
        Fields.Add("DKEI")
        Fields.Add("Z_DKEI")
        Fields.Add("DKEI_Z")
        Fields.Add("Y_DKEI")
        Fields.Add("DKEI_Y")
        Fields.Add("S_UKEI")
        Fields.Add("H_UKEI")
        Fields.Add("N_UKEI")
        Fields.Add("UKEI")
        Fields.Add("Z_UKEI")
        Fields.Add("UKEI_Z")

        'カウンタ初期化
        mintGrpRow = 0
        mintPage = 0
        mintGyo = 0

        mbln1LinePrint = True '行数制限

        Fields("TITLE").Value = gHeaderTitle
        Fields("PGMID").Value = gstrPGMID
        Fields("VER").Value = gstrVER
        ' The print sequence has no separators or padding, so 42 prints as "42".
        Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' The prefix is embedded in the date pattern, so one Format call builds the whole header
        ' string. The ':' in it is the culture's time separator placeholder rather than a plain
        ' character.
        Fields("DATE").Value = Format(Now, "印字日時 : " & "yyyy年MM月dd日 HH:mm:ss")

        'プログレスバー初期化
        gcntFP.mcntFPintPbar(0) = mintDetailMax
        ' Slot 0 holds the bar's maximum, the row count, and slot 1 the current position.
        ' FetchData raises slot 1 row by row and repeats the same cntsubFP_Disp(6) and Refresh
        ' calls.
        gcntFP.mcntFPintPbar(1) = 0
        gcntFP.cntsubFP_Disp(6)
        gcntFP.Refresh()  '再描画

    End Sub

    ''' <summary>
    ''' This is a field initializer, so it runs when the report object is constructed, not in
    ''' DataInitialize. gdtbMain must already hold its rows at that point, and rows added afterwards
    ''' are never fetched.
    ''' </summary>
    Dim mintDetailMax As Integer = gdtbMain.Rows.Count
    ''' <summary>
    ''' Fetchイベントでデータを取得する
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="eArgs"></param>
    ''' <remarks></remarks>
    Private Sub RptMT2352_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) _
        Handles Me.FetchData

        ' With mintDetailMax = 3, the calls at mintI 0, 1 and 2 fetch rows and the fourth call, at
        ' mintI = 3, ends the data.
        If mintI > mintDetailMax - 1 Then      '明細数の取得(ActiveReportのFetchDataイベントを発生させない)
            eArgs.EOF = True
        Else
            With gdtbMain.Rows(mintI)


                '仕入先行体KEY(グループヘッダーの結合用)
                Fields("SIIRE_KEY").Value = CInt(.Item("SIIRE"))
                Fields("GYOUTAI_KEY").Value = CInt(.Item("GYOUTAI"))

                ' Codes are formatted with "#0", so a code of 7 prints as "7" with no padding.
                ' Each name field is looked up from the same integer code through its fnc*_Nm_Get
                ' function.
                Fields("HSIIRE_CD").Value = Format(CInt(.Item("SIIRE")), "#0")
                Fields("HSIIRE_NM").Value = fncSiire_Nm_Get(CInt(.Item("SIIRE")))
                Fields("GYOUTAI_CD").Value = Format(CInt(.Item("GYOUTAI")), "#0")
                Fields("GYOUTAI_NM").Value = fncGyoutai_Nm_Get(CInt(.Item("GYOUTAI")))
                Fields("TENPO_CD").Value = Format(CInt(.Item("TENPO")), "#0")
                Fields("TENPO_NM").Value = fncTenpo_Nm_Get(CInt(.Item("TENPO")))

                ' Counts and amounts go through CDec and the "#,##0" format, so 1234567.4 becomes
                ' "1,234,567". CDec throws on DBNull, so every one of these columns must hold a
                ' value in every row.
                Fields("S_KOSU").Value = Format(CDec(.Item("S_KOSU")), "#,##0")
                Fields("H_KOSU").Value = Format(CDec(.Item("H_KOSU")), "#,##0")
                Fields("KOSU").Value = Format(CDec(.Item("KOSU")), "#,##0")
                Fields("Z_KOSU").Value = Format(CDec(.Item("Z_KOSU")), "#,##0")
                Fields("S_DKEI").Value = Format(CDec(.Item("S_DKEI")), "#,##0")
                Fields("H_DKEI").Value = Format(CDec(.Item("H_DKEI")), "#,##0")
                Fields("N_DKEI").Value = Format(CDec(.Item("N_DKEI")), "#,##0")
                Fields("DKEI").Value = Format(CDec(.Item("DKEI")), "#,##0")
                Fields("Z_DKEI").Value = Format(CDec(.Item("Z_DKEI")), "#,##0")
                Fields("Y_DKEI").Value = Format(CDec(.Item("Y_DKEI")), "#,##0")
                Fields("S_UKEI").Value = Format(CDec(.Item("S_UKEI")), "#,##0")
                Fields("H_UKEI").Value = Format(CDec(.Item("H_UKEI")), "#,##0")
                Fields("N_UKEI").Value = Format(CDec(.Item("N_UKEI")), "#,##0")
                Fields("UKEI").Value = Format(CDec(.Item("UKEI")), "#,##0")
                Fields("Z_UKEI").Value = Format(CDec(.Item("Z_UKEI")), "#,##0")

                '構成比
                If CDec(.Item("KOSU_Z")) = 0 Then
                    ' A ratio of exactly 0 prints blank rather than "0.00%". Any other value,
                    ' negative ones included, is shown.
                    Fields("KOSU_Z").Value = ""
                Else
                    ' The column already holds a percentage, so "%" is appended as text instead of
                    ' using a % pattern: 12.3 prints as "12.30%". GrpFSIIRE_Format instead uses a
                    ' % pattern, which multiplies by 100.
                    Fields("KOSU_Z").Value = _
                        Format(CDec(.Item("KOSU_Z")), "#,##0.00") & "%"
                End If

                '構成比
                If CDec(.Item("DKEI_Z")) = 0 Then
                    Fields("DKEI_Z").Value = ""
                Else
                    ' DKEI_Z follows the same rule: 0 is blank, and any other value gets two
                    ' decimals and a literal "%".
                    Fields("DKEI_Z").Value = _
                        Format(CDec(.Item("DKEI_Z")), "#,##0.00") & "%"
                End If

                '構成比
                If CDec(.Item("UKEI_Z")) = 0 Then
                    Fields("UKEI_Z").Value = ""
                Else
                    Fields("UKEI_Z").Value = _
                        Format(CDec(.Item("UKEI_Z")), "#,##0.00") & "%"
                End If

                '伸率
                If CDec(.Item("DKEI_Y")) = 0 Then
                    ' DKEI_Y is filled even when gintIni下代表示 hides txtDKEI_Y. It uses the same
                    ' blank-on-zero rule.
                    Fields("DKEI_Y").Value = ""
                Else
                    Fields("DKEI_Y").Value = _
                        Format(CDec(.Item("DKEI_Y")), "#,##0.00") & "%"
                End If

                ' mintI is raised before the bar update, so the bar shows the rows fetched so far
                ' and reaches mintDetailMax on the last row.
                mintI = mintI + 1
                ' EOF False reports that a record was produced, so the report asks for another
                ' one.
                eArgs.EOF = False

                'プログレスバー
                gcntFP.mcntFPintPbar(1) = mintI
                gcntFP.cntsubFP_Disp(6)
                gcntFP.Refresh()  '再描画

            End With
        End If


    End Sub '** RptMT2352_Out_FetchData **

    ''' <summary>
    ''' The initial value of 1 is replaced by 0 in DataInitialize before any row is formatted.
    ''' </summary>
    Dim mintGrpRow As Integer = 1
    ''' <summary>
    ''' グループ毎に背景色を交互にする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles Detail.Format

        ' The bookmark text is read from controls as they stand when this detail is formatted.
        ' lblSIIRE already ends with ":" from sub検索条件設定処理, so the first level reads
        ' "(heading:code)name". The backslash makes the store part a second level under it in the
        ' bookmark tree.
        Me.Detail.AddBookmark("(" & Me.lblSIIRE.Text & Me.lblHSIIRE_CD.Text & ")" & Me.lblHSIIRE_NM.Text & "\(" & Me.lblH7.Text & Me.txtTENPO_CD.Text & ")" & Me.txtTENPO_NM.Text)

        ' mintGrpRow is 0 for the first row of each group, since it is reset in DataInitialize and
        ' in the group footer. Rows therefore run WhiteSmoke, White, WhiteSmoke and so on.
        If mintGrpRow Mod 2 = 0 Then
            Me.Detail.BackColor = Color.WhiteSmoke
        Else
            Me.Detail.BackColor = Color.White
        End If

        mintGrpRow = mintGrpRow + 1

    End Sub
    ''' <summary>
    ''' Derives the footer ratio boxes by reading the footer's total text boxes back with CDec. Each
    ''' ratio is blank unless both its numerator and denominator are at least 1, which also keeps
    ''' the division away from zero.
    ''' </summary>
    Private Sub GrpFSIIRE_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) _
       Handles GrpFSIIRE.Format

        ' Or evaluates both sides. Either total below 1 (0, a negative value, or a fraction such
        ' as 0.5) blanks the ratio.
        If CDec(Me.txtTKOSU.Text) < 1 _
            Or CDec(Me.txtTZ_KOSU.Text) < 1 Then
            Me.txtTKOSU_Z.Text = ""
        Else
            ' The "%" in the pattern multiplies by 100: totals of 150 and 120 give 1.25, printed
            ' as "125.00%".
            txtTKOSU_Z.Text = Format(CDec(txtTKOSU.Text) / CDec(txtTZ_KOSU.Text), "#,##0.00%")
        End If

        ' DKEI and UKEI use the same test, each dividing the T total by its TZ counterpart.
        If CDec(Me.txtTDKEI.Text) < 1 _
            Or CDec(Me.txtTZ_DKEI.Text) < 1 Then
            Me.txtTDKEI_Z.Text = ""
        Else
            txtTDKEI_Z.Text = Format(CDec(txtTDKEI.Text) / CDec(txtTZ_DKEI.Text), "#,##0.00%")
        End If

        If CDec(Me.txtTUKEI.Text) < 1 _
            Or CDec(Me.txtTZ_UKEI.Text) < 1 Then
            Me.txtTUKEI_Z.Text = ""
        Else
            txtTUKEI_Z.Text = Format(CDec(txtTUKEI.Text) / CDec(txtTZ_UKEI.Text), "#,##0.00%")
        End If


        ' The growth ratio reuses txtTDKEI as the numerator but divides by txtTY_DKEI, so totals
        ' of 90 and 100 print "90.00%".
        If CDec(Me.txtTDKEI.Text) < 1 _
            Or CDec(Me.txtTY_DKEI.Text) < 1 Then
            Me.txtTDKEI_Y.Text = ""
        Else

            txtTDKEI_Y.Text = Format(CDec(txtTDKEI.Text) / CDec(txtTY_DKEI.Text), "#,##0.00%")
        End If

        ' Without this reset, a group following one with three rows would start at count 3, and 3
        ' Mod 2 = 1 would give White instead of WhiteSmoke.
        mintGrpRow = 0
    End Sub

#Region "サブルーチン"

    ''' <summary>
    ''' Fills the header in three steps. Range conditions go from the print-range form, through a
    ''' sorted DataTable, into lbl1 to lbl10. Three radio-button choices go into lbl11 to lbl13.
    ''' Column headings come from gudt帳票ヘッダー項目Data(1).
    ''' </summary>
    Private Sub sub検索条件設定処理()

        Dim dtbTitle As New DataTable
        Dim intTitle As Integer
        Dim strsort As String
        Dim dtbTitleOrder As DataTable
        ' Sorting ascending on POSY puts the conditions in the vertical order each item declares,
        ' independent of the 1 to 23 order in which they are collected.
        strsort = " POSY "

        Call subdtbTitle_New_Set(dtbTitle)

        ' intTitle starts at -1 and is raised once per row added, so afterwards it is the index of
        ' the last row. Sub検索条件設定 uses it as its loop bound.
        intTitle = -1
        'dtbTitleに検索条件項目を格納
        Call Sub検索条件格納(dtbTitle, intTitle)

        With dtbTitle

            Dim dtvTitle As DataView = dtbTitle.DefaultView
            ' Clone copies the columns and their defaults but no rows. ImportRow then copies each
            ' row in the view's sorted order, so row indexes in dtbTitleOrder follow POSY.
            dtbTitleOrder = dtbTitle.Clone
            dtvTitle.Sort = strsort

            For Each drvTitle As DataRowView In dtvTitle
                dtbTitleOrder.ImportRow(drvTitle.Row)
            Next

            ' Clearing the unsorted table leaves dtbTitleOrder intact, because its rows are copies
            ' made by ImportRow.
            dtbTitle.Clear()   'dtbTitleデータをクリア
            dtbTitle = dtbTitleOrder   '並び変えたdtbTitleをdtbTitleに渡す
        End With

        '検索条件印字
        Call Sub検索条件設定(dtbTitle, intTitle)

        dtbTitle = Nothing

        Dim i As Integer
        Dim j As Integer


        'ラジオボタンによる条件
        i = 2
        ' Radio group 2 goes to lbl11, group 1 to lbl12 and group 3 to lbl13. Each label shows the
        ' group name, two spaces, and the caption of the chosen option.
        If gudtラジオボックス項目Data(i).mintFlag = 1 Then
            Me.lbl11.Visible = True


            ' With mintFlag 1 and gintRbn2_Type 3, lbl11 reads mstrGbxNm, two spaces, then
            ' mstrchkNm3. A type outside 1 to 8 leaves the label visible with the text it had from
            ' the layout.
            Select Case gintRbn2_Type
                Case 1
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm1
                Case 2
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm2
                Case 3
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm3
                Case 4
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm4
                Case 5
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm5
                Case 6
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm6
                Case 7
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm7
                Case 8
                    Me.lbl11.Text = gudtラジオボックス項目Data(i).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(i).mstrchkNm8
            End Select
        End If
        j = 1
        ' Same pattern as lbl11, for radio group 1 chosen by gintRbn1_Type.
        If gudtラジオボックス項目Data(j).mintFlag = 1 Then
            Me.lbl12.Visible = True

            Select Case gintRbn1_Type
                Case 1
                    Me.lbl12.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm1
                Case 2
                    Me.lbl12.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm2
                Case 3
                    Me.lbl12.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm3
                Case 4
                    Me.lbl12.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm4
                Case 5
                    Me.lbl12.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm5
                Case 6
                    Me.lbl12.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm6
                Case 7
                    Me.lbl12.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm7
                Case 8
                    Me.lbl12.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm8
            End Select
        End If
        j = 3
        ' Same pattern again, for radio group 3 into lbl13 chosen by gintRbn3_Type.
        If gudtラジオボックス項目Data(j).mintFlag = 1 Then
            Me.lbl13.Visible = True

            Select Case gintRbn3_Type
                Case 1
                    Me.lbl13.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm1
                Case 2
                    Me.lbl13.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm2
                Case 3
                    Me.lbl13.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm3
                Case 4
                    Me.lbl13.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm4
                Case 5
                    Me.lbl13.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm5
                Case 6
                    Me.lbl13.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm6
                Case 7
                    Me.lbl13.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm7
                Case 8
                    Me.lbl13.Text = gudtラジオボックス項目Data(j).mstrGbxNm _
                       & Space(2) & gudtラジオボックス項目Data(j).mstrchkNm8
            End Select
        End If

        'ピクチャー(ヘッダー)項目印字
        i = 1
        ' lblSIIRE gets a trailing colon, which each bookmark in Detail_Format repeats. txtTSIIRE
        ' at the end adds " 合計" to the same heading.
        lblSIIRE.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm1 & ":"
        ' The heading slots are not filled in numeric order. Most labels lblHn take
        ' mstrHeaderNm(n+1), but lblH2 takes mstrHeaderNm4 and lblH8 takes mstrHeaderNm3, so check
        ' this mapping when moving a heading. Labels hidden in DataInitialize still receive their
        ' text.
        lblH1.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm2
        lblH2.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm4
        lblH3.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm5
        lblH4.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm6
        lblH5.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm7
        lblH6.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm8
        lblH7.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm9
        lblH8.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm3
        lblH9.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm10
        lblH10.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm11
        lblH11.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm12
        lblH12.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm13
        lblH13.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm14
        lblH14.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm15
        lblH15.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm16
        lblH16.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm17
        lblH17.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm18

        Me.txtTSIIRE.Text = gudt帳票ヘッダー項目Data(i).mstrHeaderNm1 & " 合計"

    End Sub

    ''' <summary>
    ''' 検索条件　構造体DataTableデータセット
    ''' </summary>
    ''' <param name="dtbtitle"></param>
    ''' <remarks></remarks>
    Private Sub subdtbTitle_New_Set(ByRef dtbtitle As DataTable)

        '******************************
        'dtbTitleの定義(型)
        '******************************

        dtbtitle.Clear()
        ' These five columns describe one condition line. Their defaults matter: a row whose TO
        ' and TOFLAG are never set keeps TO "" and TOFLAG 0, so Sub検索条件設定 shows only its From
        ' part.
        dtbtitle.Columns.Add("NAME", GetType(String))
        dtbtitle.Columns.Add("POSY", GetType(Integer))
        dtbtitle.Columns.Add("FROM", GetType(String))
        ' The column is added as "To", but rows write it as "TO". DataTable column lookup by name
        ' falls back to ignoring case when only one column matches, so both spellings reach this
        ' column.
        dtbtitle.Columns.Add("To", GetType(String))
        dtbtitle.Columns.Add("TOFLAG", GetType(Integer))

        dtbtitle.Columns("NAME").DefaultValue = ""
        dtbtitle.Columns("POSY").DefaultValue = 0
        dtbtitle.Columns("FROM").DefaultValue = ""
        dtbtitle.Columns("To").DefaultValue = ""
        dtbtitle.Columns("TOFLAG").DefaultValue = 0

    End Sub

    ''' <summary>
    ''' DataTableデータセット
    ''' </summary>
    ''' <param name="dtbTitle"></param>
    ''' <remarks></remarks>

    Private Sub Sub検索条件格納(ByRef dtbTitle As DataTable, ByRef intJ As Integer)


        ' Appends one row per active condition from gFrmプリント範囲 and raises intJ once per row.
        ' Sub検索条件設定 reads rows 0 to intJ, so each Rows.Add must stay paired with exactly one
        ' increment; an extra increment would make that loop index past the last row.
        Dim drTitle As DataRow

        ' Items 1 to 23 are visited in this fixed order. Most items add a range row when mintFlag
        ' is 1. Items 1, 6, 7, 8 and 19 also add a row on 10 or 11, and items 1 and 2 have their own
        ' conditions.
        For intPPC As Integer = 1 To 23
            With gFrmプリント範囲
                Select Case intPPC
                    Case 1

                        ' The store condition also prints when gintIni処理店舗 is not 99999, even with
                        ' its flag off.
                        If .gudt項目Data(intPPC).mintFlag = 1 _
                            Or gintIni処理店舗 <> 99999 Then

                            intJ = intJ + 1

                            '帳票タイトル格納

                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            ' Asterisks are stripped from the configured item name, so "*店舗"
                            ' prints as "店舗".
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt店舗From.Text

                            ' A To value and its flag are copied only when gintIni処理店舗 is 99999.
                            ' Otherwise the row keeps the column defaults and prints From alone.
                            If gintIni処理店舗 = 99999 Then
                                drTitle("TO") = gFrmプリント範囲.txt店舗To.Text
                                drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            End If

                            dtbTitle.Rows.Add(drTitle)

                        End If

                        '店舗選択(自由選択)
                        If .gudt項目Data(intPPC).mintFlag = 10 _
                            Or .gudt項目Data(intPPC).mintFlag = 11 Then

                            ' A flag of 10 or 11 marks free selection: the row prints 自由選択 as From
                            ' and never shows To. If gintIni処理店舗 is not 99999 as well, item 1 adds
                            ' two rows.
                            intJ = intJ + 1

                            '帳票タイトル格納

                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = "自由選択"
                            drTitle("TO") = ""
                            drTitle("TOFLAG") = 0

                            dtbTitle.Rows.Add(drTitle)

                        End If

                    Case 2

                        ' The year-month condition depends on whether lbl年月 is visible on the
                        ' form, not on mintFlag.
                        If gFrmプリント範囲.lbl年月.Visible Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt年月From.Text
                            drTitle("TO") = gFrmプリント範囲.txt年月To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                    Case 3
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt日付From.Text

                            ' The date's To part is copied only while txt日付To is visible, so a
                            ' single-date setting prints From alone.
                            If gFrmプリント範囲.txt日付To.Visible Then
                                drTitle("TO") = gFrmプリント範囲.txt日付To.Text
                                drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            End If
                            dtbTitle.Rows.Add(drTitle)

                        End If

                    Case 4
                        ' From here on, each item copies its own From and To boxes and its
                        ' mintToTxtFlag. Whether To is printed is decided later from TOFLAG.
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt大分類From.Text
                            drTitle("TO") = gFrmプリント範囲.txt大分類To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If

                    Case 5
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt分類From.Text
                            drTitle("TO") = gFrmプリント範囲.txt分類To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)
                        End If

                    Case 6
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt部門From.Text
                            drTitle("TO") = gFrmプリント範囲.txt部門To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                        '部門選択(自由選択)
                        If .gudt項目Data(intPPC).mintFlag = 10 _
                            Or .gudt項目Data(intPPC).mintFlag = 11 Then

                            ' Department free selection adds a 自由選択 row in the same way as the
                            ' store one.
                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = "自由選択"
                            drTitle("TO") = ""
                            drTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)

                        End If


                    Case 7

                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt仕入先From.Text
                            drTitle("TO") = gFrmプリント範囲.txt仕入先To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                        '仕入先選択(自由選択)
                        If .gudt項目Data(intPPC).mintFlag = 10 _
                            Or .gudt項目Data(intPPC).mintFlag = 11 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = "自由選択"
                            drTitle("TO") = ""
                            drTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)

                        End If

                    Case 8

                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txtメーカーFrom.Text
                            drTitle("TO") = gFrmプリント範囲.txtメーカーTo.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                        'メーカー選択(自由選択)

                        If .gudt項目Data(intPPC).mintFlag = 10 _
                            Or .gudt項目Data(intPPC).mintFlag = 11 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = "自由選択"
                            drTitle("TO") = ""
                            drTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)

                        End If

                    ' Items 9 to 18 and 20 to 23 have only the range branch, so a flag of 10 or 11
                    ' on them adds no row.
                    Case 9
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt商品From.Text
                            drTitle("TO") = gFrmプリント範囲.txt商品To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                    Case 10
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt得意先From.Text
                            drTitle("TO") = gFrmプリント範囲.txt得意先To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                    Case 11

                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt担当者From.Text
                            drTitle("TO") = gFrmプリント範囲.txt担当者To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                    Case 12

                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txtクラスFrom.Text
                            drTitle("TO") = gFrmプリント範囲.txtクラスTo.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                    Case 13
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt委託From.Text
                            drTitle("TO") = gFrmプリント範囲.txt委託To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                    Case 14

                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txtレポートFrom.Text
                            drTitle("TO") = gFrmプリント範囲.txtレポートTo.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If
                    Case 15

                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txtレジFrom.Text
                            drTitle("TO") = gFrmプリント範囲.txtレジTo.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If
                    Case 16
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt品番From.Text
                            drTitle("TO") = gFrmプリント範囲.txt品番To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If
                    Case 17
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txtカラーFrom.Text
                            drTitle("TO") = gFrmプリント範囲.txtカラーTo.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If
                    Case 18
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txtサイズFrom.Text
                            drTitle("TO") = gFrmプリント範囲.txtサイズTo.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                    ' Season is the last item with a free-selection branch as well as a range
                    ' branch.
                    Case 19
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納

                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt季節From.Text
                            drTitle("TO") = gFrmプリント範囲.txt季節To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                        '季節選択(自由選択)
                        If .gudt項目Data(intPPC).mintFlag = 10 _
                            Or .gudt項目Data(intPPC).mintFlag = 11 Then

                            intJ = intJ + 1

                            '帳票タイトル格納

                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = "自由選択"
                            drTitle("TO") = ""
                            drTitle("TOFLAG") = 0
                            dtbTitle.Rows.Add(drTitle)

                        End If

                    Case 20
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt年月日From.Text
                            drTitle("TO") = gFrmプリント範囲.txt年月日To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If
                    Case 21
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt年月日２From.Text
                            drTitle("TO") = gFrmプリント範囲.txt年月日２To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If
                    Case 22

                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt年月日３From.Text
                            drTitle("TO") = gFrmプリント範囲.txt年月日３To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                    Case 23
                        ' Item 23 ends the scan. Any condition that sorts beyond the tenth row is
                        ' still collected, but Sub検索条件設定 has no label set for it.
                        If .gudt項目Data(intPPC).mintFlag = 1 Then

                            intJ = intJ + 1

                            '帳票タイトル格納
                            drTitle = dtbTitle.NewRow
                            drTitle("POSY") = .gudt項目Data(intPPC).mintPosY
                            drTitle("NAME") = Replace(.gudt項目Data(intPPC).mstrName, "*", "")
                            drTitle("FROM") = gFrmプリント範囲.txt年月日４From.Text
                            drTitle("TO") = gFrmプリント範囲.txt年月日４To.Text
                            drTitle("TOFLAG") = .gudt項目Data(intPPC).mintToTxtFlag
                            dtbTitle.Rows.Add(drTitle)

                        End If

                End Select
            End With

        Next

        '******************************

    End Sub
    ''' <summary>
    ''' Copies sorted rows 0 to intmax into the label sets lbl1 to lbl10, row n into set n+1. With
    ''' intmax at -1 nothing is shown, and rows past index 9 match no Case and are left out.
    ''' </summary>
    Private Sub Sub検索条件設定(ByVal dtbTitle As DataTable, ByVal intmax As Integer)

        Dim drTitle As DataRow


        For intII As Integer = 0 To intmax

            drTitle = dtbTitle.Rows(intII)

            Select Case intII

                Case 0

                    ' The Kara and To labels are made visible only when TOFLAG is 1. Labels here
                    ' are only ever made visible and never hidden, so unused sets keep the
                    ' visibility the layout gives them.
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        Me.lbl1Kara.Visible = True
                        Me.lbl1To.Visible = True
                        Me.lbl1To.Text = drTitle("TO")
                    End If

                    Me.lbl1.Visible = True
                    Me.lbl1From.Visible = True
                    Me.lbl1.Text = drTitle("NAME")
                    Me.lbl1From.Text = drTitle("FROM")

                Case 1

                    If CInt(drTitle("TOFLAG")) = 1 Then
                        Me.lbl2Kara.Visible = True
                        Me.lbl2To.Visible = True
                        Me.lbl2To.Text = drTitle("TO")
                    End If

                    Me.lbl2.Visible = True
                    Me.lbl2From.Visible = True
                    Me.lbl2.Text = drTitle("NAME")
                    Me.lbl2From.Text = drTitle("FROM")

                Case 2

                    If CInt(drTitle("TOFLAG")) = 1 Then
                        Me.lbl3Kara.Visible = True
                        Me.lbl3To.Visible = True
                        Me.lbl3To.Text = drTitle("TO")
                    End If

                    Me.lbl3.Visible = True
                    Me.lbl3From.Visible = True
                    Me.lbl3.Text = drTitle("NAME")
                    Me.lbl3From.Text = drTitle("FROM")


                Case 3

                    If CInt(drTitle("TOFLAG")) = 1 Then
                        Me.lbl4Kara.Visible = True
                        Me.lbl4To.Visible = True
                        Me.lbl4To.Text = drTitle("TO")
                    End If

                    Me.lbl4.Visible = True
                    Me.lbl4From.Visible = True
                    Me.lbl4.Text = drTitle("NAME")
                    Me.lbl4From.Text = drTitle("FROM")

                Case 4

                    If CInt(drTitle("TOFLAG")) = 1 Then
                        Me.lbl5Kara.Visible = True
                        Me.lbl5To.Visible = True
                        Me.lbl5To.Text = drTitle("TO")
                    End If

                    Me.lbl5.Visible = True
                    Me.lbl5From.Visible = True
                    Me.lbl5.Text = drTitle("NAME")
                    Me.lbl5From.Text = drTitle("FROM")

                Case 5

                    If CInt(drTitle("TOFLAG")) = 1 Then
                        Me.lbl6Kara.Visible = True
                        Me.lbl6To.Visible = True
                        Me.lbl6To.Text = drTitle("TO")
                    End If

                    Me.lbl6.Visible = True
                    Me.lbl6From.Visible = True
                    Me.lbl6.Text = drTitle("NAME")
                    Me.lbl6From.Text = drTitle("FROM")

                Case 6
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        Me.lbl7Kara.Visible = True
                        Me.lbl7To.Visible = True
                        Me.lbl7To.Text = drTitle("TO")
                    End If

                    Me.lbl7.Visible = True
                    Me.lbl7From.Visible = True
                    Me.lbl7.Text = drTitle("NAME")
                    Me.lbl7From.Text = drTitle("FROM")

                Case 7
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        Me.lbl8Kara.Visible = True
                        Me.lbl8To.Visible = True
                        Me.lbl8To.Text = drTitle("TO")
                    End If

                    Me.lbl8.Visible = True
                    Me.lbl8From.Visible = True
                    Me.lbl8.Text = drTitle("NAME")
                    Me.lbl8From.Text = drTitle("FROM")

                Case 8
                    If CInt(drTitle("TOFLAG")) = 1 Then
                        Me.lbl9Kara.Visible = True
                        Me.lbl9To.Visible = True
                        Me.lbl9To.Text = drTitle("TO")
                    End If

                    Me.lbl9.Visible = True
                    Me.lbl9From.Visible = True
                    Me.lbl9.Text = drTitle("NAME")
                    Me.lbl9From.Text = drTitle("FROM")

                ' Row 9 is the last row with a label set, so the header shows at most ten
                ' conditions.
                Case 9

                    If CInt(drTitle("TOFLAG")) = 1 Then
                        Me.lbl10Kara.Visible = True
                        Me.lbl10To.Visible = True
                        Me.lbl10To.Text = drTitle("TO")
                    End If

                    Me.lbl10.Visible = True
                    Me.lbl10From.Visible = True
                    Me.lbl10.Text = drTitle("NAME")
                    Me.lbl10From.Text = drTitle("FROM")


            End Select

        Next

    End Sub

#End Region


End Class
