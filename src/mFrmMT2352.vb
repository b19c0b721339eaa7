' Produces a supplier-by-store purchase listing. The form loads the shared settings and the
' database connection, then reads a screen-definition XML into the global item, checkbox, radio
' and header tables. It then opens the print-range form modally and closes itself once that form
' closes. Function keys pressed on the print-range form come back through gFrmプリント範囲_Out, which
' checks the conditions and runs two aggregation passes (current period, then prior year) through
' the aggregation form. Those passes are merged into gdtbMain by supplier, business type and
' store; ratios are added and the rows sorted. The result is shown, printed or written to PDF
' through the report form, or written out as CSV, and Load must finish before Shown hands its
' definition arrays to the print-range form.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports cls共通処理.clsSQL
Imports cls共通処理.cls日付管理
Imports System.Text
Imports DataDynamics.ActiveReports

Public Class mFrmMT2352
    '=========================================================================================
    '   クラス変数宣言
    '=========================================================================================
    Private mblnDBOpen As Boolean                                       'ＤＢオープンフラグ

    ''' <summary>
    ''' Relative to the application start folder: subXml_画面定義_Read puts gstrAPL_PATH in front of it,
    ''' and Shown passes the same relative path to the print-range form so both forms work from one
    ''' definition file.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\MT2352_仕入先店舗別仕入一覧表.xml"
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' Used both to read and to write the definition file, so a file written by subXML_NoFile with
    ''' Japanese captions reads back the same on the next start.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Filled either from the XML file or from the defaults in subXML_NoFile; each string field is
    ''' one comma-separated record that subXml_to_項目Data splits, and Shown also reads Xmlプリンター from
    ''' it directly.
    ''' </summary>
    Public mXml画面定義 As XmlData = Nothing
    ''' <summary>
    ''' One serializer for the XmlData layout, shared by the read path and the default-file write
    ''' path.
    ''' </summary>
    Private serializer As XmlSerializer = New XmlSerializer(GetType(XmlData))

    ''' <summary>
    ''' Row count of gdtbMain after the last retrieval; Fncデータ取得実行 treats 0 as no data and stops any
    ''' output.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0
    Private mTxtBox As NnsTextBox.NnsTextBox


    Private mintTag As Integer

    Private mstrCommand As String
    ''' <summary>
    ''' Control index from the last Got event of the print-range form; a Got event with the same
    ''' index returns early.
    ''' </summary>
    Private mintBakGot_e As Integer
    Private mblnBumonFree_Get As Boolean = False
    Private mblnMakerFree_Get As Boolean = False
    Private mblnkisetFree_Get As Boolean = False

    '=========================================================================================
    '   画面定義体
    '=========================================================================================
    Public Structure XmlData

        ''' <summary>
        ''' Caption record only: its names (Dummy, Name, Flag, Key, PosX, PosY, ...) give the field
        ''' order of the item records below, and field 0 of every record is a placeholder that the
        ''' converters skip.
        ''' </summary>
        Dim Xml名称 As String                   '画面ファンクション名称

        Dim Xmlタイトル As String
        Dim Xml店舗 As String
        Dim Xml年月 As String
        Dim Xml日付 As String
        Dim Xml大分類 As String
        Dim Xml分類 As String
        Dim Xml部門 As String
        Dim Xml仕入先 As String
        Dim Xmlメーカー As String
        Dim Xml商品 As String
        Dim Xml得意先 As String
        Dim Xml担当者 As String
        Dim Xmlクラス As String
        Dim Xml委託 As String
        Dim Xmlレポート As String
        Dim Xmlレジ As String
        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String
        Dim Xml年月日 As String
        Dim Xml年月日２ As String
        Dim Xml年月日３ As String
        Dim Xml年月日４ As String
        Dim Xml年月日５ As String
        Dim Xml店舗１ As String
        Dim Xmlテンダー As String

        ''' <summary>
        ''' Checkbox and radio records share one layout: after the placeholder come the group flag,
        ''' group caption, X, Y, width and height, then eight blocks of flag, X, Y and caption in
        ''' fields 7 to 38.
        ''' </summary>
        Dim Xmlチェック1 As String
        Dim Xmlチェック2 As String

        ''' <summary>
        ''' Radio groups 1 to 3 are read by SubRBox_CBox_Set as report type, period type and the
        ''' third option group, each only when its group flag is 1.
        ''' </summary>
        Dim Xmlラジオ1 As String
        Dim Xmlラジオ2 As String
        Dim Xmlラジオ3 As String

        ''' <summary>
        ''' Report header records; fields 1 to 30 become mstrHeaderNm1 to mstrHeaderNm30 of
        ''' gudt帳票ヘッダー項目Data 1 to 4, and record A supplies the CSV column titles.
        ''' </summary>
        Dim Xml帳票ヘッダーA As String
        Dim Xml帳票ヘッダーB As String
        Dim Xml帳票ヘッダーC As String
        Dim Xml帳票ヘッダーD As String

        ''' <summary>
        ''' Printer name; when not blank it is shown in title slot 11 and it is always copied to
        ''' gstrPrinterNm.
        ''' </summary>
        Dim Xmlプリンター As String

    End Structure



    ''' <summary>
    ''' Writes the operator number, level and last CSV folder back into the shared initial-settings
    ''' object before psb共通終了 runs, so that call sees the values from this session; operator 123 is
    ''' stored as "00123".
    ''' </summary>
    Private Sub mFrmMT2352_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '初期設定情報更新
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        ' Level is formatted with no padding, so level 3 is stored as "3".
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        gobjCommDB.psb共通終了()

        ' Closes only a connection that Load opened here; an inherited connection is left open.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If

        ' Releases the shared helper objects and sub-forms only after the connection has been
        ' handled, because the close above still goes through gobjCommDB.
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjBunri = Nothing
        gobjDBnri = Nothing
        gobjTanto = Nothing
        gobjSystm = Nothing
        gobjSiire = Nothing
        gobjSyohn = Nothing
        gFrmMs_Get = Nothing
        gFrm集計明細 = Nothing
        gFrmプリント範囲 = Nothing
        gobjSNAME = Nothing

    End Sub


    ''' <summary>
    ''' Startup order matters: common start-up, connection, wiring the shared connection and DB
    ''' object into every helper, copying the initial settings, the system record for period start
    ''' and closing day, then Command() before subXml_画面定義_Read, because that reader also splits the
    ''' command line into gudtCommandData. Last come the empty table schemas that the aggregation
    ''' searches by key.
    ''' </summary>
    Private Sub mFrmMT2352_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'バージョン情報の取得
        gstrVER = "Ver " & Me.ProductVersion

        'プログラムパスの取得
        gstrAPL_PATH = Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH


        '共通初期処理
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            ' End stops the whole process at once, so nothing after this point runs with a
            ' half-started common object.
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        'データベースオープン（ログオン画面で接続された時は、引き継ぐ）
        If mcnnMate.State = ConnectionState.Closed Then

            'データベースオープン
            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            ' Opened here, so this form owns the connection and FormClosed will close it.
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True

        Else

            ' Reuses the connection opened by the logon screen: it is shared with the common
            ' object but not owned, so FormClosed must leave it open.
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False

        End If

        ' Every helper object and sub-form gets the same connection, so all queries in this
        ' program run on one connection; the helpers below also get the common DB object.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjDBnri.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate

        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate


        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjDBnri.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB

        gobjSiire.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB
        gobjSNAME.mobjcommDB = gobjCommDB




        gobjCommDB.pfcGetSysdate()

        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        '初期設定値の使用
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        ' Copies the initial settings into globals that later code reads, e.g. gintIni処理店舗 decides
        ' whether the store range can be chosen, and gintIni下代表示 adds six cost columns to the CSV.
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintIni複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示
        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

        ' The lock value starts at 0 and is replaced by VALUE1 of the other-name entry for this
        ' company with main 999 and sub 40, only when that lookup succeeds.
        gintSyohnTenpoLock = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            If .fncその他名_get = True Then
                gintSyohnTenpoLock = .mudtSNAME(0).mdecVALUE1
            End If
        End With


        ' Captured before subXml_画面定義_Read, which splits it by commas into gudtCommandData slots 1
        ' to 5.
        mstrCommand = Command()


        subXml_画面定義_Read()          '画面定義体の読み込み


        ' Reads the company's system record; its period start and closing day go into globals and
        ' then into the shared date manager.
        With gobjSystm
            .subシステム_Clear_All()
            .mudtSYSTM(0).mintKAISYA = gintIni会社
            .fncシステム_get()
            gint期首 = .mudtSYSTM(0).mintHAJIME
            gint締日 = .mudtSYSTM(0).mintSIME
        End With

        ' The date manager takes the week start day from the initial settings and the period start
        ' and closing day from the system record just read.
        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日

        '現在日時取得
        gintSTART_Date = Format(Now(), "yyyyMMdd")
        gintSTART_Time = Format(Now(), "HHmmss")

        ' Both schemas must exist before any retrieval, because the aggregation looks rows up
        ' through the primary keys set there.
        subMainDataTable_Set()
        subSNAMEDataTable_Set()

    End Sub

    ''' <summary>
    ''' Runs when the host form is shown. It wires every print-range event to the handlers in this
    ''' class, gives the print-range form the definition arrays, fills the title and function-key
    ''' panels and sets the default check states. It then shows that form modally, and when the
    ''' dialog closes this form closes as well.
    ''' </summary>
    Private Sub FrmMT2352_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        '------------------------------------------------------------------------------------
        '   起動処理						
        '------------------------------------------------------------------------------------

        Dim mFrmPrint As Frmプリント範囲.mFrmプリント範囲

        ' The handlers are attached to the global print-range instance, so this same gFrmプリント範囲
        ' object is the one shown at the end of this method and the one every handler reads.
        mFrmPrint = gFrmプリント範囲

        'プリント範囲フォームが発行するイベント
        AddHandler mFrmPrint.Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo

        AddHandler mFrmPrint.Frmプリント範囲_Disp_New_Go, AddressOf gFrmプリント範囲_Disp_New_Go

        AddHandler mFrmPrint.Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out

        AddHandler mFrmPrint.Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn

        AddHandler mFrmPrint.Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost

        AddHandler mFrmPrint.Frmプリント範囲_Got, AddressOf gFrmプリント範囲_Got

        AddHandler mFrmPrint.Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg

        AddHandler mFrmPrint.Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg

        AddHandler mFrmPrint.Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg

        AddHandler mFrmPrint.Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg

        AddHandler mFrmPrint.Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg

        AddHandler mFrmPrint.Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg

        'Xml定義呼出
        mFrmPrint.mstr画面定義_File = mstr画面定義_File

        'システム設定共通項目内容（コンソール）設定
        ReDim mFrmPrint.gudtCommandData(UBound(gudtCommandData) + 1)
        ' Gives the print-range form the arrays built by subXml_to_項目Data, so it lays out its
        ' fields, checkboxes and radio groups from the same definition this class filters on.
        mFrmPrint.gudtCommandData = gudtCommandData

        'システム設定チェックボックス項目内容設定
        ReDim mFrmPrint.gudtチェックボックス項目Data(UBound(gudtチェックボックス項目Data) + 1)
        mFrmPrint.gudtチェックボックス項目Data = gudtチェックボックス項目Data

        'システム設定ラジオボックス項目内容設定
        ReDim mFrmPrint.gudtラジオボックス項目Data(UBound(gudtラジオボックス項目Data) + 1)
        mFrmPrint.gudtラジオボックス項目Data = gudtラジオボックス項目Data

        'システム設定項目内容設定
        ReDim mFrmPrint.gudt項目Data(UBound(gudt項目Data) + 1)
        mFrmPrint.gudt項目Data = gudt項目Data
        ' The title record's Memo1 (field 17 of Xmlタイトル) is the report title; trailing blanks are
        ' cut here, and all spaces are removed where it becomes a caption or file name.
        gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd

        mFrmPrint.Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

        mFrmPrint.CntHP.mcntHP_Init()

        ' Slots 0 to 8 of the title panel hold title, company name, version and label/value pairs;
        ' numbers are not padded here, so store 5 shows as "5".
        mFrmPrint.CntHP.mcntHP_NAME(0) = gHeaderTitle
        mFrmPrint.CntHP.mcntHP_NAME(1) = gstrIni名称
        mFrmPrint.CntHP.mcntHP_NAME(2) = gstrVER
        mFrmPrint.CntHP.mcntHP_NAME(3) = "店舗番号:"
        mFrmPrint.CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
        mFrmPrint.CntHP.mcntHP_NAME(5) = "端末番号:"
        mFrmPrint.CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
        mFrmPrint.CntHP.mcntHP_NAME(7) = "担当者:"
        mFrmPrint.CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")

        ' Slot 11 keeps whatever mcntHP_Init put there unless the definition names a printer.
        If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
            mFrmPrint.CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
        End If

        mFrmPrint.CntHP.mcntHP_Disp()                           'タイトルコントロールデータ表示（0:コントロール定義）

        mFrmPrint.CntFP.mcntFP_Init()

        ' Each function-key slot gets an enable flag, key label, caption and two colours; slots 13
        ' and 17 are labelled "F1 " and "F5 " with a trailing space.
        mFrmPrint.CntFP.mcntFPintF_FUNC(0) = True
        mFrmPrint.CntFP.mcntFPintF_FUNC(1) = True
        mFrmPrint.CntFP.mcntFPstrL_NAME(1) = "F1"
        mFrmPrint.CntFP.mcntFPstrB_NAME(1) = "終了"
        mFrmPrint.CntFP.mcntFPcolBColor(1) = Color.LightCoral
        mFrmPrint.CntFP.mcntFPcolFColor(1) = Color.Black

        mFrmPrint.CntFP.mcntFPintF_FUNC(3) = False
        mFrmPrint.CntFP.mcntFPstrL_NAME(3) = "F3"
        mFrmPrint.CntFP.mcntFPstrB_NAME(3) = "中止"
        mFrmPrint.CntFP.mcntFPcolBColor(3) = Color.LightPink
        mFrmPrint.CntFP.mcntFPcolFColor(3) = Color.Red

        mFrmPrint.CntFP.mcntFPintF_FUNC(5) = True
        mFrmPrint.CntFP.mcntFPstrL_NAME(5) = "F5"
        mFrmPrint.CntFP.mcntFPstrB_NAME(5) = "表示"
        mFrmPrint.CntFP.mcntFPcolBColor(5) = gcolB表示
        mFrmPrint.CntFP.mcntFPcolFColor(5) = gcolF表示
        mFrmPrint.CntFP.mcntFPintF_FUNC(6) = True
        mFrmPrint.CntFP.mcntFPstrL_NAME(6) = "F6"
        mFrmPrint.CntFP.mcntFPstrB_NAME(6) = "即印字"
        mFrmPrint.CntFP.mcntFPcolBColor(6) = gcolB即印字
        mFrmPrint.CntFP.mcntFPcolFColor(6) = gcolF即印字
        mFrmPrint.CntFP.mcntFPintF_FUNC(7) = True
        mFrmPrint.CntFP.mcntFPstrL_NAME(7) = "F7"
        mFrmPrint.CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
        mFrmPrint.CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
        mFrmPrint.CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ
        mFrmPrint.CntFP.mcntFPintF_FUNC(8) = True
        mFrmPrint.CntFP.mcntFPstrL_NAME(8) = "F8"
        mFrmPrint.CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
        mFrmPrint.CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
        mFrmPrint.CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ
        mFrmPrint.CntFP.mcntFPintF_FUNC(9) = False
        mFrmPrint.CntFP.mcntFPstrL_NAME(9) = "F9"
        mFrmPrint.CntFP.mcntFPstrB_NAME(9) = "再分析"
        mFrmPrint.CntFP.mcntFPcolBColor(9) = gcolBＣＳＶ
        mFrmPrint.CntFP.mcntFPcolFColor(9) = gcolFＣＳＶ

        mFrmPrint.CntFP.mcntFPintF_FUNC(12) = False
        mFrmPrint.CntFP.mcntFPstrL_NAME(12) = "F12"
        mFrmPrint.CntFP.mcntFPstrB_NAME(12) = "実行"
        mFrmPrint.CntFP.mcntFPcolBColor(12) = Color.White
        mFrmPrint.CntFP.mcntFPcolFColor(12) = Color.Black

        mFrmPrint.CntFP.mcntFPintF_FUNC(13) = False
        mFrmPrint.CntFP.mcntFPstrL_NAME(13) = "F1 "
        mFrmPrint.CntFP.mcntFPstrB_NAME(13) = "担当者"
        mFrmPrint.CntFP.mcntFPcolBColor(13) = Color.LightGray
        mFrmPrint.CntFP.mcntFPcolFColor(13) = Color.Black


        mFrmPrint.CntFP.mcntFPintF_FUNC(17) = False
        mFrmPrint.CntFP.mcntFPstrL_NAME(17) = "F5 "
        mFrmPrint.CntFP.mcntFPstrB_NAME(17) = "設定"
        mFrmPrint.CntFP.mcntFPcolBColor(17) = Color.LightGray
        mFrmPrint.CntFP.mcntFPcolFColor(17) = Color.Black

        Dim intKey As Integer
        ' Copies the panel's enable flags for keys 1 to 24 into the Fkey array; the settings
        ' further down then override keys 1, 3, 5 to 8, 12, 13 and 17, so F3 ends up enabled
        ' although its panel flag is False.
        For intKey = 1 To 24
            mFrmPrint.Fkey(intKey) = mFrmPrint.CntFP.mcntFPintF_FUNC(intKey)
        Next intKey

        mFrmPrint.CntFP.cntsubFP_Disp(1)

        ' Clears the cancel flag that gFrmプリント範囲_Lost checks before the dialog opens.
        mFrmPrint.mblnChk_Cancel = False

        ' Shows the operator again, now padded to five digits, e.g. 42 as "00042".
        mFrmPrint.CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
        mFrmPrint.CntHP.mcntHP_Disp()                           'タイトルコントロールデータ表示（0:コントロール定義）

        mFrmPrint.Fkey(1) = True
        mFrmPrint.Fkey(3) = True
        mFrmPrint.Fkey(5) = True
        mFrmPrint.Fkey(6) = True
        mFrmPrint.Fkey(7) = True
        mFrmPrint.Fkey(8) = True
        mFrmPrint.Fkey(12) = False
        mFrmPrint.Fkey(13) = True
        mFrmPrint.Fkey(17) = True

        ' Applies the Fkey flags to the form once all overrides are in place.
        mFrmPrint.subFkey_Function()

        'コマンドオプション処理
        subCommand_処理()

        ' Default selections before the dialog opens: boxes 1 to 3 of checkbox group 1, option 1
        ' of radio group 1 and option 3 of radio group 2.
        mFrmPrint.gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
        mFrmPrint.gudtチェックボックス項目Data(1).mblnchkNm2_Chk = True
        mFrmPrint.gudtチェックボックス項目Data(1).mblnchkNm3_Chk = True

        mFrmPrint.gudtラジオボックス項目Data(1).mblnchkNm1_Chk = True
        ' Option 3 of group 2 is the third period option in the definition; SubRBox_CBox_Set later
        ' turns it into gintRbn2_Type 3 for subDate_SET.
        mFrmPrint.gudtラジオボックス項目Data(2).mblnchkNm3_Chk = True

        'Home登録項目取得前へリセット
        mFrmPrint.gblnSNAME_Home_get = True
        '------------------------------------------------------------------------------------
        ' 出力範囲設定フォームを起動する
        '------------------------------------------------------------------------------------
        mFrmPrint.ShowDialog()                       'プリント範囲フォーム

        ' Reached only after the modal print-range form has closed, so closing here ends this form
        ' together with that dialog.
        Close()


    End Sub

    ''' <summary>
    ''' Turns the first command-line field into gint処理タイプ: an empty field gives 0, otherwise Val
    ''' reads the leading number, so "3" gives 3 and "2x" gives 2.
    ''' </summary>
    Private Sub subCommand_処理()
        If gudtCommandData(1).mstrCommand = "" Then
            gint処理タイプ = 0
        Else
            ' Val returns 0 for text that starts with no digit, so a non-numeric field gives type
            ' 0 instead of an error.
            gint処理タイプ = CInt(Val(gudtCommandData(1).mstrCommand))
        End If
    End Sub

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub


    ''' <summary>
    ''' Loads the screen definition from the start folder using Shift_JIS. When the file is missing,
    ''' defaults are built and written to that path first, so later starts read the file. Either way
    ''' subXml_to_項目Data then fills the global definition arrays.
    ''' </summary>
    Private Sub subXml_画面定義_Read()
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File

        ' A missing file is not treated as an error: subXML_NoFile creates it instead.
        If System.IO.File.Exists(mstrXml画面定義_File) Then
            Dim Reader As New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                ' The conversion call also sits inside the Try, so a record that fails a numeric
                ' conversion in subXml_to_項目Data lands in the same Catch as a malformed XML file.
                mXml画面定義 = CType(serializer.Deserialize(Reader), XmlData)
                Reader.Close()
                subXml_to_項目Data()
            Catch oExcept As Exception
                With gobjCommDB
                    ' Shows message 90 only if it can be fetched, then closes the reader and this
                    ' form.
                    If .FncGET_MSG(90, 90) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With

                Reader.Close()
                Me.Close()
            End Try
        Else
            ' mstrXml画面定義_File is already set above, so subXML_NoFile writes its defaults to the
            ' same path the next start will read.
            subXML_NoFile()
            subXml_to_項目Data()
        End If

    End Sub

    ''' <summary>
    ''' Builds the default definition one record at a time, each in the Xml名称 field order, and
    ''' serializes it to mstrXml画面定義_File.
    ''' </summary>
    Private Sub subXML_NoFile()
        With mXml画面定義
            .Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"

            ' Title record: flag 0000 in field 2 and the report title in Memo1, field 17;
            ' Fncデータ取得実行 branches on that flag and Shown uses the memo as the title.
            .Xmlタイトル = "Dummy,           ,0000,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,仕入先店舗別仕入詳細表                                        ,                  ,"

            '店舗項目
            .Xml店舗 = "Dummy,店舗*: 　　　　,0001,003,0220,0250,0004,0001,0003,00001,0000,部署                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"

            '年月項目
            .Xml年月 = "Dummy,基準年月*:     ,0001,000,0220,0180,0003,0001,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"

            '日付項目
            .Xml日付 = "Dummy,基準日付*:     ,0001,001,0220,0210,0002,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000088888888,0000000010,00000000,基準日付を設定してください。                                   ,                  ,"
            '大分類項目
            .Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0270,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"


            '分類項目
            .Xml分類 = "Dummy,分類*:         ,0000,005,0220,0370,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"

            '部門項目
            .Xml部門 = "Dummy,部門*: 　　 　 ,0000,006,0220,0270,0000,0000,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"

            '仕入先項目
            .Xml仕入先 = "Dummy,仕入先*:     ,0001,007,0220,0120,0001,0001,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
            'メーカー項目
            .Xmlメーカー = "Dummy,ブランド*: ,0000,008,0220,0260,0000,0000,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,ブランドを設定してください。　０－９９９９９９９９９       ,                  ,"

            '商品項目
            .Xml商品 = "Dummy,商品*:         ,0000,010,0220,0260,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
            '得意先項目
            .Xml得意先 = "Dummy,得意先*:     ,0000,012,0220,0554,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000000,0000000999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"

            '担当者項目
            .Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
            .Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
            ' This record's From and To defaults in fields 13 and 14 are 70 and 90 instead of
            ' starting at zero like most other items.
            .Xml委託 = "Dummy,ランク設定 :   ,0000,019,0220,0480,0000,0000,0999,00001,0001,　　                  ,000000001,0000000000070,0000000000090,0000000002,00000000,ＡＢランクの累積構成比を設定してください。　             　　　,                  ,"

            '******************************************************************************************
            'レポート項目
            .Xmlレポート = "Dummy,対象在庫 : ,0000,015,0220,0400,0000,0000,0999,00001,0000,対象在庫　　          ,000000001,         -100,0000000099999,0000000005,00000000,対象在庫数を設定してください。　０－９９９９  　　       ,                  ,"
            'レジ番号項目
            .Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"

            '品番項目
            .Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0436,0000,0000,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"

            'カラー項目
            .Xmlカラー = "Dummy,払出店舗*: 　,0000,021,0220,0170,0000,0000,1331,00001,0000,店舗　　              ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　　　　　　　　　　　　     ,                  ,"
            'サイズ項目
            .Xmlサイズ = "Dummy,入庫店舗*:   ,0000,021,0220,0345,0000,0000,1331,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　　　　　　　　　　　　     ,                  ,"

            '季節項目
            .Xml季節 = "Dummy,シーズン*: 　　,0000,021,0220,0160,0000,0000,1303,00001,0000,シーズン              ,000000001,0000000000000,0000000000009,0000000001,00000001,シーズン番号を設定してください。　　　　　　　　　　　　   ,                  ,"

            '年月日
            .Xml年月日 = "Dummy,  仕入期間*: ,0000,001,0220,0215,0000,0000,0900,00001,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,仕入対象期間を設定してください。                                 ,                  ,"
            '年月日２
            .Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"

            '年月日３
            .Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
            '年月日４
            .Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
            '年月日５
            .Xml年月日５ = "Dummy,年月日５*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"

            '店舗項目
            .Xml店舗１ = "Dummy,入庫部署*:   ,0000,003,0220,0395,0000,0000,0003,00001,0000,部署                  ,000000001,0000000000000,0000000099999,0000000005,00000001,入庫部署を設定してください。　０－９９９９９                   ,                  ,"

            .Xmlテンダー = "Dummy,テンダー*: ,0000,003,0220,0450,0000,0000,1307,00001,0000,テンダー              ,000000001,0000000000000,0000000000999,0000000003,00000000,テンダーを設定してください。　０－９９９                   ,                  ,"

            'チェックボックス（印字選択）
            .Xmlチェック1 = "Dummy,0,プリント    ,220,520,600,062,1,100,024,部署別　,1,250,024,店舗別　,1,400,024,全店合計,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
            .Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,050,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"

            'ラジオボックス項目（印字選択）
            .Xmlラジオ1 = "　Dummy,0,レポート種別,220,450,600,062,1,100,024,分類別  ,1,250,024,大分類別,0,250,030,分類別  ,0,250,060,部門別  ,0,400,030,仕入先別,0,550,030,単品別(数量)    ,0,550,060,単品別(金額),0,040,205,粗利益額,"
            ' Radio records begin with a full-width space before Dummy; that only changes field 0,
            ' which the converter never reads.
            .Xmlラジオ2 = "　Dummy,1,期間指定    ,010,100,200,300,1,040,040,日  次  ,1,040,080,週      ,1,040,120,月  次  ,1,040,160,４半期  ,1,040,200,年  次  ,1,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"
            .Xmlラジオ3 = "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"


            ' Record A's fields are read by fncCSV_Write_Title in its own order, not field order;
            ' e.g. field 10 (返品数量) is the sixth CSV column.
            .Xml帳票ヘッダーA = "Dummy,仕入先,店舗,店舗名称,仕入数量,数量合計,仕入原価,原価合計,仕入売価,売価合計,返品数量,前年比,返品原価,値引,前年比,予算対比,返品売価,売価変更,前年比,,,,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーB = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーC = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
            .Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
            .Xmlプリンター = ""

            ' Overwrites any file at that path (append False), using the same Shift_JIS encoding
            ' as the reader.
            Dim sw As New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
            serializer.Serialize(sw, mXml画面定義)
            sw.Close()
        End With
    End Sub

    ''' <summary>
    ''' Splits each definition record on commas and places it in a fixed slot: item records go to
    ''' gudt項目Data 0 to 24, 27 and 28 (0 title, 1 store, 4 major class, 5 class, 6 department, 7
    ''' supplier, 8 maker, 16 item number, 17 colour, 18 size, 27 store 1). Checkbox records go to 1
    ''' and 2, radio records to 1 to 3, and header records to 1 to 4. Other methods read these slots
    ''' by number, so each record must stay in its slot.
    ''' </summary>
    Private Sub subXml_to_項目Data()
        Dim strwork() As String


        gudt項目Data(0).mintHome = 14

        ' Slot 0 is the title record; its flag and Memo1 steer retrieval and the title.
        strwork = Split(mXml画面定義.Xmlタイトル, ",")
        sub各項目定義変換処理(strwork, 0)

        strwork = Split(mXml画面定義.Xml店舗, ",")
        sub各項目定義変換処理(strwork, 1)

        strwork = Split(mXml画面定義.Xml年月, ",")
        sub各項目定義変換処理(strwork, 2)

        strwork = Split(mXml画面定義.Xml日付, ",")
        sub各項目定義変換処理(strwork, 3)

        strwork = Split(mXml画面定義.Xml大分類, ",")
        sub各項目定義変換処理(strwork, 4)

        strwork = Split(mXml画面定義.Xml分類, ",")
        sub各項目定義変換処理(strwork, 5)

        strwork = Split(mXml画面定義.Xml部門, ",")
        sub各項目定義変換処理(strwork, 6)

        strwork = Split(mXml画面定義.Xml仕入先, ",")
        sub各項目定義変換処理(strwork, 7)

        strwork = Split(mXml画面定義.Xmlメーカー, ",")
        sub各項目定義変換処理(strwork, 8)

        strwork = Split(mXml画面定義.Xml商品, ",")
        sub各項目定義変換処理(strwork, 9)

        strwork = Split(mXml画面定義.Xml得意先, ",")
        sub各項目定義変換処理(strwork, 10)

        strwork = Split(mXml画面定義.Xml担当者, ",")
        sub各項目定義変換処理(strwork, 11)

        strwork = Split(mXml画面定義.Xmlクラス, ",")
        sub各項目定義変換処理(strwork, 12)

        strwork = Split(mXml画面定義.Xml委託, ",")
        sub各項目定義変換処理(strwork, 13)
        '******************************************************************************************
        'レポートタイプ
        strwork = Split(mXml画面定義.Xmlレポート, ",")
        sub各項目定義変換処理(strwork, 14)

        'レジタイプ
        strwork = Split(mXml画面定義.Xmlレジ, ",")
        sub各項目定義変換処理(strwork, 15)

        '品番項目
        strwork = Split(mXml画面定義.Xml品番, ",")
        sub各項目定義変換処理(strwork, 16)

        strwork = Split(mXml画面定義.Xmlカラー, ",")
        sub各項目定義変換処理(strwork, 17)

        strwork = Split(mXml画面定義.Xmlサイズ, ",")
        sub各項目定義変換処理(strwork, 18)

        '季節項目
        strwork = Split(mXml画面定義.Xml季節, ",")
        sub各項目定義変換処理(strwork, 19)

        '年月日
        strwork = Split(mXml画面定義.Xml年月日, ",")
        sub各項目定義変換処理(strwork, 20)

        '年月日２
        strwork = Split(mXml画面定義.Xml年月日２, ",")
        sub各項目定義変換処理(strwork, 21)

        '年月日３
        strwork = Split(mXml画面定義.Xml年月日３, ",")
        sub各項目定義変換処理(strwork, 22)

        '年月日４
        strwork = Split(mXml画面定義.Xml年月日４, ",")
        sub各項目定義変換処理(strwork, 23)

        '年月日５
        strwork = Split(mXml画面定義.Xml年月日５, ",")
        sub各項目定義変換処理(strwork, 24)

        ' Store 1 goes to slot 27, matching the check in sub集計明細_共通項目作成 that reads gudt項目Data(27).
        strwork = Split(mXml画面定義.Xml店舗１, ",")
        sub各項目定義変換処理(strwork, 27)

        strwork = Split(mXml画面定義.Xmlテンダー, ",")
        sub各項目定義変換処理(strwork, 28)

        '************************************************************************************
        'チェックボックス定義
        strwork = Split(mXml画面定義.Xmlチェック1, ",")
        ' Checkbox group 1 supplies the three boxes that fnc実行条件チェック requires for report types 3
        ' to 7.
        subチェックボックス定義変換処理(strwork, 1)

        strwork = Split(mXml画面定義.Xmlチェック2, ",")
        subチェックボックス定義変換処理(strwork, 2)

        'ラジオボックス定義
        strwork = Split(mXml画面定義.Xmlラジオ1, ",")
        ' Radio group numbers 1 to 3 match the gintRbn1_Type, gintRbn2_Type and gintRbn3_Type
        ' globals set in SubRBox_CBox_Set.
        subラジオボックス定義変換処理(strwork, 1)

        strwork = Split(mXml画面定義.Xmlラジオ2, ",")
        subラジオボックス定義変換処理(strwork, 2)

        strwork = Split(mXml画面定義.Xmlラジオ3, ",")
        subラジオボックス定義変換処理(strwork, 3)

        '帳票ヘッダー項目定義変換処理
        strwork = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        ' Only header record 1 is used by the CSV title line in this class.
        sub帳票ヘッダー項目定義変換処理(strwork, 1)

        strwork = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        sub帳票ヘッダー項目定義変換処理(strwork, 2)

        strwork = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        sub帳票ヘッダー項目定義変換処理(strwork, 3)

        strwork = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        sub帳票ヘッダー項目定義変換処理(strwork, 4)


        ' The printer named in the definition becomes the global printer name, blank when the
        ' definition has none.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        'コマンドライン引数解析
        strwork = Split(mstrCommand, ",")
        ' The command line is parsed last, after the definition, so its values fill
        ' gudtCommandData 1 to 5 for subCommand_処理 in Shown.
        subＣｏｍｍａｎｄ項目定義変換処理(strwork)
    End Sub


    ''' <summary>
    ''' Copies fields 1 to 38 into one checkbox group, so each record needs at least 39 fields or
    ''' the index access throws. Flags and coordinates go through VB's implicit string-to-number
    ''' conversion, so "1" becomes True and "0" False.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        '設定ファイルの１レコードをgudtチェックBOX項目にセットする

        With gudtチェックボックス項目Data(intI)
            ' Field 1 is the group flag that SubRBox_CBox_Set checks for 1 before reading any box
            ' of the group.
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)

            ' Each box takes four fields starting at 7 + 4 × (box − 1), e.g. box 3 reads fields 15
            ' to 18; captions are trimmed of outer spaces.
            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10).Trim

            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14).Trim

            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18).Trim

            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22).Trim

            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26).Trim

            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30).Trim

            .mblnchkNm7Flag = strData(31)
            .mintchkNm7_X = strData(32)
            .mintchkNm7_Y = strData(33)
            .mstrchkNm7 = strData(34).Trim

            .mblnchkNm8Flag = strData(35)
            .mintchkNm8_X = strData(36)
            .mintchkNm8_Y = strData(37)
            .mstrchkNm8 = strData(38).Trim

        End With

    End Sub

    ''' <summary>
    ''' Same layout and rules as the checkbox converter, filling gudtラジオボックス項目Data; e.g. the default
    ''' Xmlラジオ2 gives group caption 期間指定 and option 1 at (040, 040) with caption "日  次".
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        '設定ファイルの１レコードをgudtラジオBOX項目にセットする

        With gudtラジオボックス項目Data(intI)
            .mintFlag = strData(1)
            .mstrGbxNm = strData(2)
            .mintLocationX = strData(3)
            .mintLocationY = strData(4)
            .mintSizeWidth = strData(5)
            .mintSizeHeight = strData(6)

            .mblnchkNm1Flag = strData(7)
            .mintchkNm1_X = strData(8)
            .mintchkNm1_Y = strData(9)
            .mstrchkNm1 = strData(10).Trim

            .mblnchkNm2Flag = strData(11)
            .mintchkNm2_X = strData(12)
            .mintchkNm2_Y = strData(13)
            .mstrchkNm2 = strData(14).Trim

            .mblnchkNm3Flag = strData(15)
            .mintchkNm3_X = strData(16)
            .mintchkNm3_Y = strData(17)
            .mstrchkNm3 = strData(18).Trim

            .mblnchkNm4Flag = strData(19)
            .mintchkNm4_X = strData(20)
            .mintchkNm4_Y = strData(21)
            .mstrchkNm4 = strData(22).Trim

            .mblnchkNm5Flag = strData(23)
            .mintchkNm5_X = strData(24)
            .mintchkNm5_Y = strData(25)
            .mstrchkNm5 = strData(26).Trim

            .mblnchkNm6Flag = strData(27)
            .mintchkNm6_X = strData(28)
            .mintchkNm6_Y = strData(29)
            .mstrchkNm6 = strData(30).Trim

            .mblnchkNm7Flag = strData(31)
            .mintchkNm7_X = strData(32)
            .mintchkNm7_Y = strData(33)
            .mstrchkNm7 = strData(34).Trim

            .mblnchkNm8Flag = strData(35)
            .mintchkNm8_X = strData(36)
            .mintchkNm8_Y = strData(37)
            .mstrchkNm8 = strData(38).Trim

        End With

    End Sub

    ''' <summary>
    ''' Copies one item record: fields 1 to 11 and 15 to 18 straight across, field 12 only when the
    ''' item flag is 1, and fields 13 and 14 as range defaults. Implicit conversion means a
    ''' non-numeric value in a numeric field throws, which subXml_画面定義_Read catches.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudt項目Data(intI)
            .mstrName = strData(1)                                          '項目名
            .mintFlag = strData(2)
            .mintKey = strData(3)
            .mintPosX = strData(4)
            .mintPosY = strData(5)
            .mintIndex = strData(6)
            .mintTabStop = strData(7)
            .mintHome = strData(8)
            .mintOrder = strData(9)
            .mintNoteFlag = strData(10)
            .mstrNoteContents = strData(11)                                 '内容
            ' Items whose flag is not 1 always get a To-box flag of 0, whatever field 12 holds.
            If .mintFlag = 1 Then
                .mintToTxtFlag = strData(12)                                '同行TXTフラグ
            Else
                .mintToTxtFlag = 0
            End If
            ' Slot 16 keeps its range defaults as text because its default range runs from blanks
            ' to a run of z's; every other slot converts them to Long.
            If intI = 16 Then
                .mstrInitFrom = strData(13)                                 '初期値From
                .mstrInitTo = strData(14).Trim                              '初期値To
            Else
                .mlngInitFrom = strData(13)                             '初期値From
                .mlngInitTo = strData(14)                               '初期値To
            End If


            .mintNnsMaxByte = CType(strData(15), Integer)  'テキスト長さ
            .mintCopyFlag = strData(16)
            .mstrMemo1 = strData(17)                                  'メモ１
            .mstrMemo2 = strData(18)                                        'メモ２
        End With
    End Sub


    ''' <summary>
    ''' Copies up to five comma fields of the command line into gudtCommandData 1 to 5; extra fields
    ''' are ignored and missing ones leave their slots as they were, so "2,1" sets slot 1 to "2" and
    ''' slot 2 to "1".
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)

        '共通項目
        Dim intI As Integer
        ' Array index n goes to slot n + 1, so slot 1 holds the first field that subCommand_処理
        ' reads.
        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0                                       '処理タイプ
                    gudtCommandData(1).mstrCommand = strData(0)
                Case 1                                       '作成タイプ
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2                                       '行項目
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3                                       '集計対象項目
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4                                       '単位タイプ
                    gudtCommandData(5).mstrCommand = strData(4)
            End Select
        Next intI
    End Sub


    ''' <summary>
    ''' Copies fields 1 to 30 of one header record without trimming, so any padding in the record
    ''' also shows up in the CSV titles; the record needs at least 31 fields.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudt帳票ヘッダー項目Data(intI)

            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)

        End With


    End Sub

#Region "その他"

    ''' <summary>
    ''' No index leads to any action here; the handler is the target of the event registered in
    ''' Shown.
    ''' </summary>
    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)

        Select Case e
        End Select

    End Sub

    '=========================================================================================
    '   Frmプリント範囲が発行するイベントの処理
    '   Public Event Frmプリント範囲_ShownGo()
    '=========================================================================================
    Public Sub gFrmプリント範囲_ShownGo()


        ' Refreshes the title panel when the print-range form reports it is shown, then puts the
        ' cursor in the supplier From box.
        With gFrmプリント範囲

            .CntHP.mcntHP_NAME(0) = gHeaderTitle                    'タイトル名　表示更新

            .CntHP.mcntHP_Disp()                                    'タイトルコントロールデータ表示（0:コントロール定義）

            ' The supplier From box is the field focused after showing, after any radio change in
            ' groups 1 and 2, and after an empty result.
            .txt仕入先From.Focus()

        End With

    End Sub

    '=========================================================================================
    '   Frmプリント範囲が発行するイベントの処理
    '   Public Event Frmプリント範囲_Disp_New_Go()
    '=========================================================================================
    Public Sub gFrmプリント範囲_Disp_New_Go()
        With gFrmプリント範囲


        End With

    End Sub

    '   Frmプリント範囲が発行するイベントの処理
    '   Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    '=========================================================================================
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

        With gFrmプリント範囲

            Select Case e

                Case Else


            End Select
        End With

    End Sub

    '   Frmプリント範囲が発行するイベントの処理
    '   Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    '=========================================================================================
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)


        ' Guards against a Lost event that arrives after the print-range reference has been
        ' released in FormClosed.
        If gFrmプリント範囲 Is Nothing Then

        Else

            With gFrmプリント範囲

                ' No index leads to any check inside this guard.
                If .mblnChk_Cancel = False Then

                    Select Case e
                    End Select
                End If

                ' The cancel flag is cleared after every Lost event, so it can hold back at most
                ' one check.
                .mblnChk_Cancel = False

            End With

        End If

    End Sub

    '   Frmプリント範囲が発行するイベントの処理
    '   Public Event Frmプリント範囲_Rbn1Chg(ByVal e as integer)
    '=========================================================================================
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)

        ' Options 1 to 6 lead to no action; whichever is picked, focus returns to the supplier
        ' From box.
        With gFrmプリント範囲
            Select Case e
                Case 1
                Case 2
                Case 3
                Case 4
                Case 5
                Case 6

            End Select

            ' Returns focus to supplier From after a report-type change.
            .txt仕入先From.Focus()

        End With

    End Sub

    '   Frmプリント範囲が発行するイベントの処理
    '   Public Event Frmプリント範囲_Rbn2Chg(ByVal e as integer)
    '=========================================================================================
    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)

        With gFrmプリント範囲
            Select Case e
                Case 1
                Case 2
                Case 3
                Case 4
                Case 5
                Case 6

            End Select

            ' Returns focus to supplier From after a period-type change.
            .txt仕入先From.Focus()

        End With

    End Sub

    '   Frmプリント範囲が発行するイベントの処理
    '   Public Event Frmプリント範囲_Rbn3Chg(ByVal e as integer)
    '=========================================================================================
    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)
        ' No option of radio group 3 leads to any action; the values are read later by
        ' SubRBox_CBox_Set.
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5


        End Select
    End Sub

    '   Frmプリント範囲が発行するイベントの処理
    '   Public Event Frmプリント範囲_Chk1Chg(ByVal e as integer)
    '=========================================================================================
    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5

        End Select
    End Sub

    '   Frmプリント範囲が発行するイベントの処理
    '   Public Event Frmプリント範囲_Chk2chg(ByVal e as integer)
    '=========================================================================================
    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)

        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5

        End Select

    End Sub


    '   Frmプリント範囲が発行するイベントの処理
    '   Public Event Frmプリント範囲_Got(ByVal e As Integer)
    '======================================================================================
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)

        ' Ignores a Got event for the same control index as the last one; only a change of index
        ' is recorded.
        If mintBakGot_e = e Then

            Exit Sub

        Else
            ' Stores the new index so the next Got event for the same control returns early.
            mintBakGot_e = e

            With gFrmプリント範囲

                Select Case e

                    Case Else

                End Select

            End With

        End If

    End Sub

#End Region

#Region "ＣＳＶファイル作成処理"

    ''' <summary>
    ''' Writes gdtbMain to a CSV file chosen through the common save routine. It sets title, folder,
    ''' default name and filter, then reads the status that routine leaves in mintCSV_Write_Status.
    ''' Only status 0 leads to writing the heading line, the column-title line and one line per row;
    ''' status 1, 2 and any other value each show their own message.
    ''' </summary>
    Private Sub subＣＳＶ書出処理()

        Dim lngCSV_Write_Status As Integer

        With gobjCommDB
            If .FncGET_MSG(26, 26) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        ' Shows message 26 on the panel before the save dialog opens.
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"
        ' With gintIniCSV_WRITE_Last = 1 the dialog starts in the last folder used; otherwise it
        ' starts in the configured CSV folder.
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        ' Default file name is the title without spaces, an underscore, gstrPGMID and ".csv".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        'ファイル選択
        gobjCommDB.pfcCSV_Write_Main()
        ' pfcCSV_Write_Main leaves its result in mintCSV_Write_Status, which is read right after
        ' the call.
        lngCSV_Write_Status = gobjCommDB.mintCSV_Write_Status

        ' Messages 21, 22 and 20 cover status 1, status 2 and every other non-zero status; none of
        ' them writes a line.
        Select Case lngCSV_Write_Status
            Case 0
                With gobjCommDB
                    If .FncGET_MSG(26, 26) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                If fncCSV_Write_Head() Then

                    If fncCSV_Write_Item() Then

                        With gobjCommDB
                            If .FncGET_MSG(27, 27) Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                        ' The folder is remembered only after every line was written; FormClosed
                        ' saves it into the initial settings.
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                    End If
                End If

            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With


            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With


        End Select

    End Sub

    ''' <summary>
    ''' Writes the first line (the title without spaces, then the program ID in brackets) and then
    ''' the column-title line. A failure shows message 20 (the title writer shows its own) and
    ''' returns False, so no data rows are written.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean

        Dim strCSV_DATA As String

        strCSV_DATA = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf
        ' This first write passes False as the second argument; all later writes in this class
        ' pass True.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strCSV_DATA) Then

            ' The column titles are written only after the heading line was accepted.
            If fncCSV_Write_Title() Then


                Return True

            Else

                Return False
            End If

        Else

            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False

        End If

    End Function

    ''' <summary>
    ''' Builds the column-title line from header record 1 in the same column order fncCSV_Write_Item
    ''' uses for data, so both lines have 13 columns, or 19 when gintIni下代表示 = 1 adds the six cost
    ''' columns.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean
        Dim strCSV_DATA As String

        strCSV_DATA = ""

        Dim lngI As Integer
        lngI = 1
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm1 & ","
        ' The second column reuses header 1 with 名称 appended, e.g. "仕入先名称", matching the name
        ' column that follows each supplier code.
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm1 & "名称,"
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm2 & ","
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm3 & ","
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm4 & ","
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm10 & ","
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm5 & ","
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm11 & ","
        ' Same condition as in fncCSV_Write_Item, so titles and data columns stay aligned whether
        ' or not the cost columns are written.
        If gintIni下代表示 = 1 Then
            strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm6 & ","
            strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm12 & ","
            strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm13 & ","
            strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm7 & ","
            strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm14 & ","
            strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm15 & ","
        End If
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm8 & ","
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm16 & ","
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm17 & ","
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm9 & ","
        strCSV_DATA = strCSV_DATA & gudt帳票ヘッダー項目Data(lngI).mstrHeaderNm18 & ","

        ' The title line is written with True, like the data lines that follow.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strCSV_DATA) Then
            Return True

        Else

            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False

        End If

    End Function

    ''' <summary>
    ''' Writes one line per gdtbMain row in table order, which Fncデータ取得実行 has already sorted by
    ''' supplier, business type and store. The loop stops at the first failed write and returns
    ''' False; an empty table writes nothing and returns True.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean

        'ＣＳＶファイルに出力する項目をセット

        Dim blnRetValue As Boolean
        Dim strCSV_DATA As String
        Dim objRow As DataRow


        blnRetValue = True

        Dim intI As Integer
        Dim lngLastRow As Integer
        ' Count taken once; the loop reads rows by position from 0 to count − 1.
        lngLastRow = gdtbMain.Rows.Count

        With gFrmプリント範囲

            ' The progress bar maximum is count − 1, e.g. 50 rows give a bar from 0 to 49 that the
            ' loop moves one step per row.
            .CntFP.mcntFPintPbar(0) = lngLastRow - 1                        'プログレスバーの設定
            .CntFP.mcntFPintPbar(1) = 0
            'レコード数ループ
            For intI = 0 To lngLastRow - 1

                'プログレスバー（１件終了）
                .CntFP.mcntFPintPbar(1) = intI
                .CntFP.cntsubFP_Disp(6)                                     'プログレスバーセット
                ' Refreshing the panel on each row keeps the progress bar visible while the loop
                ' holds the UI thread.
                .CntFP.Refresh()

                'データの１行を取得
                objRow = gdtbMain.Rows(intI)

                '出力データを編集
                strCSV_DATA = ""

                ' Codes are written with "#0", so store 7 is written as "7" with no padding;
                ' amounts are rounded to whole numbers, and the three ratio columns keep two
                ' decimals, e.g. 125.456 is written as "125.46".
                strCSV_DATA = strCSV_DATA & Format(CType(objRow("SIIRE"), Integer), "#0") & ","
                strCSV_DATA = strCSV_DATA & fncSiire_Nm_Get(CType(objRow("SIIRE"), Integer)) & ","

                strCSV_DATA = strCSV_DATA & Format(CType(objRow("TENPO"), Integer), "#0") & ","
                strCSV_DATA = strCSV_DATA & fncTenpo_Nm_Get(CType(objRow("TENPO"), Integer)) & ","

                strCSV_DATA = strCSV_DATA & Format(CType(objRow("S_KOSU"), Decimal), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CType(objRow("H_KOSU"), Decimal), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CType(objRow("KOSU"), Decimal), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CType(objRow("KOSU_Z"), Decimal), "#0.00") & ","

                ' The six cost columns, including DKEI_Y, are written only when setting 1 is in
                ' force.
                If gintIni下代表示 = 1 Then
                    strCSV_DATA = strCSV_DATA & Format(CType(objRow("S_DKEI"), Decimal), "#0") & ","
                    strCSV_DATA = strCSV_DATA & Format(CType(objRow("H_DKEI"), Decimal), "#0") & ","
                    strCSV_DATA = strCSV_DATA & Format(CType(objRow("N_DKEI"), Decimal), "#0") & ","
                    strCSV_DATA = strCSV_DATA & Format(CType(objRow("DKEI"), Decimal), "#0") & ","
                    strCSV_DATA = strCSV_DATA & Format(CType(objRow("DKEI_Z"), Decimal), "#0.00") & ","
                    strCSV_DATA = strCSV_DATA & Format(CType(objRow("DKEI_Y"), Decimal), "#0.00") & ","
                End If

                strCSV_DATA = strCSV_DATA & Format(CType(objRow("S_UKEI"), Decimal), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CType(objRow("H_UKEI"), Decimal), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CType(objRow("N_UKEI"), Decimal), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CType(objRow("UKEI"), Decimal), "#0") & ","
                strCSV_DATA = strCSV_DATA & Format(CType(objRow("UKEI_Z"), Decimal), "#0.00") & ","


                '******************************************************************************************************************
                If FncCSV_Write(strCSV_DATA) = False Then
                    blnRetValue = False
                    Exit For
                End If


            Next intI

        End With

        Return blnRetValue


    End Function

    ''' <summary>
    ''' Returns True unless the common writer rejects the line; each rejected line shows message 20
    ''' once.
    ''' </summary>
    Private Function FncCSV_Write(ByVal strData As String) As Boolean

        FncCSV_Write = True

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) Then

        Else

            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            FncCSV_Write = False

        End If

    End Function

#End Region

#Region "データ集計処理"

    ''' <summary>
    ''' Merges every row of the aggregation form's output table 1 into gdtbMain; intYear 0 fills the
    ''' current-period columns and 1 the prior-year columns.
    ''' </summary>
    Private Sub subdtbData_To_dtbMain_Syori(ByVal intYear As Integer)

        Dim mintROW_CNT As Integer
        Dim mintROW_MAX As Integer
        Dim dROW As DataRow

        With gFrm集計明細

            ' Read after the aggregation dialog has closed, so the table holds the result of the
            ' pass just run.
            mintROW_MAX = .gudtOutTable_1.Rows.Count                              '件数取得

            For mintROW_CNT = 0 To mintROW_MAX - 1
                dROW = .gudtOutTable_1.Rows.Item(mintROW_CNT)


                subRowData_Syori(intYear, dROW)

            Next mintROW_CNT

        End With

    End Sub


    '=========================================================================================
    '  集計処理
    '
    '=========================================================================================
    Private Sub subRowData_Syori(ByVal intYear As Integer, ByVal dROW As DataRow)
        ' Values must follow the primary key order SIIRE, GYOUTAI, TENPO set in
        ' subMainDataTable_Set, because Rows.Find matches by position.
        Dim mintFIND(2) As Object
        Dim rowFind As DataRow

        'Key情報のクリア
        gItemData.intSiire = 0
        ' Business type stays 0 while merging, so all rows for one supplier and store fall on one
        ' key; FncData_SET_比 fills it in from the store master afterwards.
        gItemData.intGyoutai = 0
        gItemData.intTenpo = 0

        '新しいキー情報設定
        '仕入先
        gItemData.intSiire = dROW.Item("GSIIRE")
        '店舗
        gItemData.intTenpo = dROW.Item("GTENPO")

        ' gItemData carries the key into subMain_Insert, which reads it again to fill the new
        ' row's key columns.
        mintFIND(0) = gItemData.intSiire
        mintFIND(1) = gItemData.intGyoutai
        mintFIND(2) = gItemData.intTenpo


        'Find
        rowFind = gdtbMain.Rows.Find(mintFIND)

        ' A key not yet present gets a new row; otherwise the amounts are added to the existing
        ' row, so two output rows for supplier 10 and store 3 end up as one row.
        If rowFind Is Nothing Then
            subMain_Insert(intYear, dROW)                       '新規レコード追加
        Else
            subMain_Update(intYear, rowFind, dROW)              '既存レコード更新

        End If

    End Sub


    ''' <summary>
    ''' Sets the three key columns, adds the amounts and only then adds the row, so it enters the
    ''' table already filled; the Decimal columns start at their DefaultValue 0 from NewRow, which
    ''' lets subMain_Update add to them with CDec.
    ''' </summary>
    Private Sub subMain_Insert(ByVal intYear As Integer, ByVal dROW As DataRow)
        Dim rowNew As DataRow

        rowNew = gdtbMain.NewRow
        rowNew.Item("SIIRE") = gItemData.intSiire
        rowNew.Item("GYOUTAI") = gItemData.intGyoutai
        rowNew.Item("TENPO") = gItemData.intTenpo

        ' Called on the detached new row so the same addition code serves both inserts and
        ' updates.
        subMain_Update(intYear, rowNew, dROW)

        gdtbMain.Rows.Add(rowNew)

    End Sub

    ''' <summary>
    ''' Adds one output row into the running totals. For intYear 0 each total is the sum of its
    ''' parts, e.g. SIR_KOSU 10 and SIR_H_KOSU 3 add 10, 3 and 13 to S_KOSU, H_KOSU and KOSU. For
    ''' intYear 1 only the three prior-year totals change; any other intYear changes nothing.
    ''' </summary>
    Private Sub subMain_Update(ByVal intYear As Integer, ByVal rowFind As DataRow, ByVal dROW As DataRow)


        Select Case intYear
            Case 0
                ' Every column is read, added and written back, so repeated calls for one key add
                ' up over all output rows and both passes.
                rowFind("S_KOSU") = CDec(rowFind.Item("S_KOSU")) + CDec(dROW.Item("SIR_KOSU"))
                rowFind("H_KOSU") = CDec(rowFind.Item("H_KOSU")) + CDec(dROW.Item("SIR_H_KOSU"))
                rowFind("KOSU") = CDec(rowFind.Item("KOSU")) + CDec(dROW.Item("SIR_KOSU")) + CDec(dROW.Item("SIR_H_KOSU"))

                rowFind("S_DKEI") = CDec(rowFind.Item("S_DKEI")) + CDec(dROW.Item("SIR_DKEI"))
                rowFind("H_DKEI") = CDec(rowFind.Item("H_DKEI")) + CDec(dROW.Item("SIR_H_DKEI"))
                rowFind("N_DKEI") = CDec(rowFind.Item("N_DKEI")) + CDec(dROW.Item("SIR_N_DKEI"))
                ' The cost total adds purchase, return and markdown cost; the selling-price total
                ' on the UKEI line does the same with SIR_B_UKEI as its third part.
                rowFind("DKEI") = CDec(rowFind.Item("DKEI")) + CDec(dROW.Item("SIR_DKEI")) + CDec(dROW.Item("SIR_H_DKEI")) + CDec(dROW.Item("SIR_N_DKEI"))
                rowFind("Y_DKEI") = CDec(rowFind.Item("Y_DKEI")) + CDec(dROW.Item("YOS_S_DKEI"))

                rowFind("S_UKEI") = CDec(rowFind.Item("S_UKEI")) + CDec(dROW.Item("SIR_UKEI"))
                rowFind("H_UKEI") = CDec(rowFind.Item("H_UKEI")) + CDec(dROW.Item("SIR_H_UKEI"))
                rowFind("N_UKEI") = CDec(rowFind.Item("N_UKEI")) + CDec(dROW.Item("SIR_B_UKEI"))
                rowFind("UKEI") = CDec(rowFind.Item("UKEI")) + CDec(dROW.Item("SIR_UKEI")) + CDec(dROW.Item("SIR_H_UKEI")) + CDec(dROW.Item("SIR_B_UKEI"))

            ' The prior-year pass fills only Z_KOSU, Z_DKEI and Z_UKEI, the divisors used by the
            ' ratios in FncData_SET_比.
            Case 1
                rowFind("Z_KOSU") = CDec(rowFind.Item("Z_KOSU")) + CDec(dROW.Item("SIRALL_KOSU"))
                rowFind("Z_DKEI") = CDec(rowFind.Item("Z_DKEI")) + CDec(dROW.Item("SIRALL_DKEI"))
                rowFind("Z_UKEI") = CDec(rowFind.Item("Z_UKEI")) + CDec(dROW.Item("SIRALL_UKEI"))

        End Select

    End Sub

    ''' <summary>
    ''' Defines gdtbMain: three Integer key columns forming the primary key, then Decimal total and
    ''' ratio columns, all with default 0. Columns are added to the existing table object; Load
    ''' calls this once before any retrieval.
    ''' </summary>
    Private Sub subMainDataTable_Set()

        gdtbMain.Clear()

        Dim cols(2) As DataColumn

        cols(0) = gdtbMain.Columns.Add("SIIRE", GetType(Integer))
        ' A default of 0 on each column means NewRow gives zeros, not DBNull, so CDec in
        ' subMain_Update never meets a null.
        gdtbMain.Columns("SIIRE").DefaultValue = 0
        cols(1) = gdtbMain.Columns.Add("GYOUTAI", GetType(Integer))
        gdtbMain.Columns("GYOUTAI").DefaultValue = 0
        cols(2) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
        gdtbMain.Columns("TENPO").DefaultValue = 0

        ' This composite key is what Rows.Find in subRowData_Syori searches, and the clone made
        ' for sorting keeps it.
        gdtbMain.PrimaryKey = cols

        gdtbMain.Columns.Add("S_KOSU", GetType(Decimal))                  '仕入数
        gdtbMain.Columns("S_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("H_KOSU", GetType(Decimal))                  '返品数
        gdtbMain.Columns("H_KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU", GetType(Decimal))                    '数量計
        gdtbMain.Columns("KOSU").DefaultValue = 0

        gdtbMain.Columns.Add("Z_KOSU", GetType(Decimal))                  '前年数量計
        gdtbMain.Columns("Z_KOSU").DefaultValue = 0

        gdtbMain.Columns.Add("KOSU_Z", GetType(Decimal))                  '前年比
        gdtbMain.Columns("KOSU_Z").DefaultValue = 0

        gdtbMain.Columns.Add("S_DKEI", GetType(Decimal))                  '仕入原価
        gdtbMain.Columns("S_DKEI").DefaultValue = 0
        gdtbMain.Columns.Add("H_DKEI", GetType(Decimal))                  '返品原価
        gdtbMain.Columns("H_DKEI").DefaultValue = 0

        gdtbMain.Columns.Add("N_DKEI", GetType(Decimal))                  '値引原価
        gdtbMain.Columns("N_DKEI").DefaultValue = 0

        gdtbMain.Columns.Add("DKEI", GetType(Decimal))                    '原価計
        gdtbMain.Columns("DKEI").DefaultValue = 0

        gdtbMain.Columns.Add("Z_DKEI", GetType(Decimal))                  '前年原価計
        gdtbMain.Columns("Z_DKEI").DefaultValue = 0

        gdtbMain.Columns.Add("Y_DKEI", GetType(Decimal))                  '予算原価計
        gdtbMain.Columns("Y_DKEI").DefaultValue = 0

        gdtbMain.Columns.Add("DKEI_Z", GetType(Decimal))                  '前年比
        gdtbMain.Columns("DKEI_Z").DefaultValue = 0

        gdtbMain.Columns.Add("DKEI_Y", GetType(Decimal))                  '予算対比
        gdtbMain.Columns("DKEI_Y").DefaultValue = 0

        gdtbMain.Columns.Add("S_UKEI", GetType(Decimal))                  '仕入売価
        gdtbMain.Columns("S_UKEI").DefaultValue = 0

        gdtbMain.Columns.Add("H_UKEI", GetType(Decimal))                  '返品売価
        gdtbMain.Columns("H_UKEI").DefaultValue = 0

        gdtbMain.Columns.Add("N_UKEI", GetType(Decimal))                   '売価変更
        gdtbMain.Columns("N_UKEI").DefaultValue = 0

        gdtbMain.Columns.Add("UKEI", GetType(Decimal))                       '売価計
        gdtbMain.Columns("UKEI").DefaultValue = 0

        gdtbMain.Columns.Add("Z_UKEI", GetType(Decimal))                      '前年売価計
        gdtbMain.Columns("Z_UKEI").DefaultValue = 0
        gdtbMain.Columns.Add("UKEI_Z", GetType(Decimal))                      '前年比
        gdtbMain.Columns("UKEI_Z").DefaultValue = 0

    End Sub

    ''' <summary>
    ''' Defines gdtbSNAME with a Long primary key SUB; Fncデータ取得実行 fills it with the other-name
    ''' entries for main 51.
    ''' </summary>
    Private Sub subSNAMEDataTable_Set()

        gdtbSNAME.Clear()

        Dim cols(0) As DataColumn

        cols(0) = gdtbSNAME.Columns.Add("SUB", GetType(Long))
        gdtbSNAME.Columns("SUB").DefaultValue = 0


        ' With SUB as the key, each sub number appears at most once in the table.
        gdtbSNAME.PrimaryKey = cols

        gdtbSNAME.Columns.Add("NM", GetType(String))
        gdtbSNAME.Columns("NM").DefaultValue = ""
        gdtbSNAME.Columns.Add("NM2", GetType(String))
        gdtbSNAME.Columns("NM2").DefaultValue = ""
        gdtbSNAME.Columns.Add("VALUE1", GetType(Long))
        gdtbSNAME.Columns("VALUE1").DefaultValue = 0
        gdtbSNAME.Columns.Add("VALUE2", GetType(Long))
        gdtbSNAME.Columns("VALUE2").DefaultValue = 0

    End Sub
#End Region

#Region "イベント処理"

    ''' <summary>
    ''' Handles function keys from the print-range form. 17 opens the settings dialog, and 1 copies
    ''' the operator back and closes both forms. 5, 6 and 7 check conditions, retrieve data and show
    ''' the report form with gintPrintType 1, 2 or 3; 8 writes CSV. Any other key only resets the
    ''' progress bar and message line.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)

        ' A new report form for each call; it is shown only after a successful retrieval.
        Dim mFrmPrint As New mFrmRptPrint
        Dim RetInt As Integer
        Dim mFrm設定 As FrmMT2352_設定

        With gFrmプリント範囲

            ' Resets the bar to 0 of 20 and clears the message line before any key is handled.
            .CntFP.mcntFPintPbar(0) = 20        'プログレスバーの設定
            .CntFP.mcntFPintPbar(1) = 0

            .CntFP.cntsubFP_Disp(6)             'プログレスバーセット
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            Select Case e
                ' The function-key panel is redrawn after the settings dialog closes.
                Case 17                                             '設定
                    mFrm設定 = New FrmMT2352_設定
                    mFrm設定.ShowDialog()
                    mFrm設定 = Nothing
                    .CntFP.cntsubFP_Disp(1)

                Case 1                                              '終了
                    ' The operator may have changed on the print-range form; copying it back lets
                    ' FormClosed save the new value.
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()

                Case 5                                              '表示
                    ' Each output key runs the same two gates: the condition check, then
                    ' retrieval, which also fails on cancel or an empty result.
                    If fnc実行条件チェック() Then
                        If Fncデータ取得実行() Then                '取得処理実行
                            gintPrintType = 1                       '印刷処理(1:表示)
                            mFrmPrint.ShowDialog()
                            mFrmPrint = Nothing
                        End If
                    End If

                Case 6                                              '即印字
                    If fnc実行条件チェック() Then
                        If Fncデータ取得実行() Then                '取得処理実行
                            gintPrintType = 2                       '印刷処理(2:即印字)

                            ' Message 24 is shown before printing and message 25 after the report
                            ' form returns.
                            With gobjCommDB
                                If .FncGET_MSG(24, 24) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            gFrmプリント範囲.CntFP.Refresh()

                            mFrmPrint.ShowDialog()
                            mFrmPrint = Nothing

                            With gobjCommDB
                                If .FncGET_MSG(25, 25) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        End If
                    End If

                Case 7                                              'ＰＤＦ作成
                    If fnc実行条件チェック() Then
                        If Fncデータ取得実行() Then                '取得処理実行
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) Then                     'PDF出力前
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                            ' The report form opens for PDF only when the save dialog returned
                            ' status 0; other statuses leave their own message on the panel.
                            RetInt = fncPDFFile_Out()
                            If RetInt = 0 Then
                                gintPrintType = 3                       '印刷処理(3:ＰＤＦ)
                                mFrmPrint.ShowDialog()
                                mFrmPrint = Nothing
                            End If

                        Else
                            '取得０件
                            With gobjCommDB
                                ' Retrieval was cancelled or found no rows, so the message line is
                                ' cleared.
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If


                    'CSV作成処理
                Case 8                                              'CSV

                    ' CSV output needs a successful retrieval first, since subＣＳＶ書出処理 only writes
                    ' what is in gdtbMain.
                    If fnc実行条件チェック() Then
                        If Fncデータ取得実行() Then                '取得処理実行
                            subＣＳＶ書出処理()
                        End If
                    End If

            End Select

        End With

        e = 0

    End Sub

    ''' <summary>
    ''' Returns False with message 17 while the print-range form reports an input error. Otherwise
    ''' it refreshes the radio and checkbox globals and, for report types 3 to 7, requires at least
    ''' one of the first three boxes of checkbox group 1. Types 0, 1, 2 and 8 need no box.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean
        Dim blnRetBuff As Boolean = True

        With gFrmプリント範囲
            ' The error branch skips the global refresh, so the radio and checkbox globals keep
            ' their values from the last check.
            If .mblnERR_On Then                         'エラーが発生している時。
                With gobjCommDB
                    If .FncGET_MSG(17, 17) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                blnRetBuff = False
            Else

                'プリント条件必須処理----------------------------------------------------------------
                SubRBox_CBox_Set()
                ' Report types 3 to 7 need at least one of boxes 1 to 3 of group 1; e.g. type 4
                ' with no box ticked shows message 17 and returns False.
                Select Case gintRbn1_Type
                    Case 3, 4, 5, 6, 7

                        ' All three must be unchecked for the check to fail; one ticked box is
                        ' enough.
                        If .chk1_1.Checked = False And .chk1_2.Checked = False And .chk1_3.Checked = False Then
                            With gobjCommDB
                                If .FncGET_MSG(17, 17) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            .CntFP.cntsubFP_Disp(5)

                            blnRetBuff = False
                        End If
                End Select


                'プリント条件必須処理-----------------------------------------------------------------
            End If
        End With

        Return blnRetBuff

    End Function


#End Region

#Region "プリントファイル作成処理"

    ''' <summary>
    ''' Turns the print-range inputs into filters in gFrm集計明細.gPara基本. For each enabled item, From 0
    ''' with To at or above the item's maximum means no filter. Otherwise the filter gets From and
    ''' To, or From twice when the item has no To box. Flags 10 and 11 switch store, department,
    ''' supplier and maker to the codes ticked on a selection form.
    ''' </summary>
    Private Sub sub集計明細_共通項目作成()

        With gFrm集計明細

            '------------------------------------------------------------------------------------
            '店舗
            If gudt項目Data(1).mintFlag <> 0 Then
                ' The store can be chosen only when the processing store is 99999; any other value
                ' fixes the filter to that one store, e.g. 12 gives 12 to 12.
                If gintIni処理店舗 = 99999 Then
                    If gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11 Then
                        sub店舗_範囲_To_集計()
                    Else
                        ' Store 0 to 99999 or more turns the store filter off; e.g. 1 to 5 gives a
                        ' filter of 1 to 5.
                        If CType(gFrmプリント範囲.txt店舗From.Text, Long) = 0 And _
                           CType(gFrmプリント範囲.txt店舗To.Text, Long) >= 99999 Then

                            .gPara基本(3).blnWhereFlag = False
                        Else
                            .gPara基本(3).blnWhereFlag = True
                            .gPara基本(3).lngFrom = CType(gFrmプリント範囲.txt店舗From.Text, Long)
                            .gPara基本(3).lngTo = CType(gFrmプリント範囲.txt店舗To.Text, Long)
                        End If
                    End If
                Else
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗

                End If
            End If
            '------------------------------------------------------------------------------------
            '大分類
            If gudt項目Data(4).mintFlag = 1 Then
                ' The maximums differ per item: 9999 for major class, class and department, 999999
                ' for supplier, 999999999 for maker and 99999 for colour, size and store 1.
                If CType(gFrmプリント範囲.txt大分類From.Text, Long) = 0 And _
                   CType(gFrmプリント範囲.txt大分類To.Text, Long) >= 9999 Then
                Else
                    .gPara基本(4).blnWhereFlag = True
                    ' Example: From 10, To 20 gives 10 to 20 when the item has a To box (flag 1),
                    ' and 10 to 10 when it has none.
                    If gudt項目Data(4).mintToTxtFlag = 1 Then
                        .gPara基本(4).lngFrom = CType(gFrmプリント範囲.txt大分類From.Text, Long)
                        .gPara基本(4).lngTo = CType(gFrmプリント範囲.txt大分類To.Text, Long)
                    Else
                        .gPara基本(4).lngFrom = CType(gFrmプリント範囲.txt大分類From.Text, Long)
                        .gPara基本(4).lngTo = CType(gFrmプリント範囲.txt大分類From.Text, Long)
                    End If
                End If
            End If
            '------------------------------------------------------------------------------------
            '分類
            If gudt項目Data(5).mintFlag = 1 Then
                If CType(gFrmプリント範囲.txt分類From.Text, Long) = 0 And _
                   CType(gFrmプリント範囲.txt分類To.Text, Long) >= 9999 Then
                Else
                    .gPara基本(5).blnWhereFlag = True
                    If gudt項目Data(5).mintToTxtFlag = 1 Then
                        .gPara基本(5).lngFrom = CType(gFrmプリント範囲.txt分類From.Text, Long)
                        .gPara基本(5).lngTo = CType(gFrmプリント範囲.txt分類To.Text, Long)
                    Else
                        .gPara基本(5).lngFrom = CType(gFrmプリント範囲.txt分類From.Text, Long)
                        .gPara基本(5).lngTo = CType(gFrmプリント範囲.txt分類From.Text, Long)
                    End If
                End If
            End If
            '------------------------------------------------------------------------------------
            '部門
            If gudt項目Data(6).mintFlag <> 0 Then
                ' Flags 10 and 11 replace the range with the ticked list, so the text boxes are
                ' not read for this item.
                If gudt項目Data(6).mintFlag = 10 Or gudt項目Data(6).mintFlag = 11 Then
                    sub部門_範囲_To_集計()
                Else
                    If CType(gFrmプリント範囲.txt部門From.Text, Long) = 0 And _
                       CType(gFrmプリント範囲.txt部門To.Text, Long) >= 9999 Then
                    Else
                        .gPara基本(6).blnWhereFlag = True
                        If gudt項目Data(6).mintToTxtFlag = 1 Then
                            .gPara基本(6).lngFrom = CType(gFrmプリント範囲.txt部門From.Text, Long)
                            .gPara基本(6).lngTo = CType(gFrmプリント範囲.txt部門To.Text, Long)
                        Else
                            .gPara基本(6).lngFrom = CType(gFrmプリント範囲.txt部門From.Text, Long)
                            .gPara基本(6).lngTo = CType(gFrmプリント範囲.txt部門From.Text, Long)
                        End If
                    End If
                End If
            End If
            '------------------------------------------------------------------------------------
            '仕入先
            If gudt項目Data(7).mintFlag <> 0 Then
                If gudt項目Data(7).mintFlag = 10 Or gudt項目Data(7).mintFlag = 11 Then
                    sub仕入先_範囲_To_集計()
                Else
                    If CType(gFrmプリント範囲.txt仕入先From.Text, Long) = 0 And _
                       CType(gFrmプリント範囲.txt仕入先To.Text, Long) >= 999999 Then
                    Else
                        .gPara基本(7).blnWhereFlag = True
                        If gudt項目Data(7).mintToTxtFlag = 1 Then
                            .gPara基本(7).lngFrom = CType(gFrmプリント範囲.txt仕入先From.Text, Long)
                            .gPara基本(7).lngTo = CType(gFrmプリント範囲.txt仕入先To.Text, Long)
                        Else
                            .gPara基本(7).lngFrom = CType(gFrmプリント範囲.txt仕入先From.Text, Long)
                            .gPara基本(7).lngTo = CType(gFrmプリント範囲.txt仕入先From.Text, Long)
                        End If
                    End If
                End If
            End If
            '------------------------------------------------------------------------------------
            'メーカー
            If gudt項目Data(8).mintFlag <> 0 Then
                If gudt項目Data(8).mintFlag = 10 Or gudt項目Data(8).mintFlag = 11 Then
                    subメーカー_範囲_To_集計()
                Else
                    If CType(gFrmプリント範囲.txtメーカーFrom.Text, Long) = 0 And _
                       CType(gFrmプリント範囲.txtメーカーTo.Text, Long) >= 999999999 Then
                    Else
                        .gPara基本(8).blnWhereFlag = True
                        If gudt項目Data(8).mintToTxtFlag = 1 Then
                            .gPara基本(8).lngFrom = CType(gFrmプリント範囲.txtメーカーFrom.Text, Long)
                            .gPara基本(8).lngTo = CType(gFrmプリント範囲.txtメーカーTo.Text, Long)
                        Else
                            .gPara基本(8).lngFrom = CType(gFrmプリント範囲.txtメーカーFrom.Text, Long)
                            .gPara基本(8).lngTo = CType(gFrmプリント範囲.txtメーカーFrom.Text, Long)
                        End If
                    End If
                End If
            End If
            '------------------------------------------------------------------------------------
            'カラー
            If gudt項目Data(17).mintFlag = 1 Then
                ' Colour, size and store 1 write to parameter slots 37, 43 and 41, not to their
                ' item slot numbers.
                If CType(gFrmプリント範囲.txtカラーFrom.Text, Long) = 0 And _
                   CType(gFrmプリント範囲.txtカラーTo.Text, Long) >= 99999 Then
                Else
                    .gPara基本(37).blnWhereFlag = True
                    If gudt項目Data(17).mintToTxtFlag = 1 Then
                        .gPara基本(37).lngFrom = CType(gFrmプリント範囲.txtカラーFrom.Text, Long)
                        .gPara基本(37).lngTo = CType(gFrmプリント範囲.txtカラーTo.Text, Long)
                    Else
                        .gPara基本(37).lngFrom = CType(gFrmプリント範囲.txtカラーFrom.Text, Long)
                        .gPara基本(37).lngTo = CType(gFrmプリント範囲.txtカラーFrom.Text, Long)
                    End If
                End If
            End If
            '------------------------------------------------------------------------------------
            'サイズ
            If gudt項目Data(18).mintFlag = 1 Then
                If CType(gFrmプリント範囲.txtサイズFrom.Text, Long) = 0 And _
                   CType(gFrmプリント範囲.txtサイズTo.Text, Long) >= 99999 Then
                Else
                    .gPara基本(43).blnWhereFlag = True
                    If gudt項目Data(18).mintToTxtFlag = 1 Then
                        .gPara基本(43).lngFrom = CType(gFrmプリント範囲.txtサイズFrom.Text, Long)
                        .gPara基本(43).lngTo = CType(gFrmプリント範囲.txtサイズTo.Text, Long)
                    Else
                        .gPara基本(43).lngFrom = CType(gFrmプリント範囲.txtサイズFrom.Text, Long)
                        .gPara基本(43).lngTo = CType(gFrmプリント範囲.txtサイズFrom.Text, Long)
                    End If
                End If
            End If
            '-----------------------------------------------------------------------------------
            '店舗１
            If gudt項目Data(27).mintFlag = 1 Then

                ' Store 1 uses the same 0 to 99999 no-filter rule as the main store range.
                If CType(gFrmプリント範囲.txt店舗１From.Text, Long) = 0 And _
                   CType(gFrmプリント範囲.txt店舗１To.Text, Long) >= 99999 Then

                Else
                    .gPara基本(41).blnWhereFlag = True
                    If gudt項目Data(27).mintToTxtFlag = 1 Then
                        .gPara基本(41).lngFrom = CType(gFrmプリント範囲.txt店舗１From.Text, Long)
                        .gPara基本(41).lngTo = CType(gFrmプリント範囲.txt店舗１To.Text, Long)
                    Else
                        .gPara基本(41).lngFrom = CType(gFrmプリント範囲.txt店舗１From.Text, Long)
                        .gPara基本(41).lngTo = CType(gFrmプリント範囲.txt店舗１From.Text, Long)
                    End If
                End If
            End If
            '-----------------------------------------------------------------------------------
        End With

    End Sub


    ''' <summary>
    ''' Copies the store codes ticked on the store selection form into a packed array on the
    ''' aggregation form; e.g. ticks at positions 1 and 4 of 5 give mudtTENPO_SET(0 to 1) and
    ''' mintTENPO_Free_MAX 2. With no ticks the array stays empty and the count 0, while the filter
    ''' and free flag are still set.
    ''' </summary>
    Private Sub sub店舗_範囲_To_集計()

        Dim mintCNT As Integer
        Dim mintTENPO_MAX As Integer

        Dim mintFREE_CNT As Integer

        mintTENPO_MAX = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max

        With gFrm集計明細
            ' Starts at −1 so the first tick becomes index 0.
            mintFREE_CNT = -1
            .gPara基本(3).blnWhereFlag = True


            ' ReDim to −1 gives a zero-length array, so each run starts with no codes.
            ReDim .mudtTENPO_SET(-1)
            .mintTENPO_Free_MAX = 0

            ' Tells the aggregation form to use the ticked list for stores.
            .mblnTenpoFree = True
            For mintCNT = 0 To mintTENPO_MAX - 1

                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(mintCNT).blnTSEL = True Then
                    mintFREE_CNT = mintFREE_CNT + 1
                    .mintTENPO_Free_MAX = mintFREE_CNT + 1
                    ' Grows the array by one element per tick, keeping the codes already stored.
                    ReDim Preserve .mudtTENPO_SET(mintFREE_CNT)
                    .mudtTENPO_SET(mintFREE_CNT) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(mintCNT).intCd
                End If
            Next mintCNT
        End With


    End Sub


    ''' <summary>
    ''' Same packing for departments: ticked codes go into mudtBUMON_SET, their count into
    ''' mintBUMON_Free_MAX, and parameter slot 6 is turned on.
    ''' </summary>
    Private Sub sub部門_範囲_To_集計()

        Dim mintCNT As Integer
        Dim mintBUMON_MAX As Integer

        Dim mintFREE_CNT As Integer

        mintBUMON_MAX = gFrmプリント範囲.gFrm部門選択.mintBumon_Max

        With gFrm集計明細
            mintFREE_CNT = -1
            .gPara基本(6).blnWhereFlag = True


            ReDim .mudtBUMON_SET(-1)
            .mintBUMON_Free_MAX = 0

            .mblnBumonFree = True
            For mintCNT = 0 To mintBUMON_MAX - 1

                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(mintCNT).blnBSEL = True Then
                    mintFREE_CNT = mintFREE_CNT + 1
                    .mintBUMON_Free_MAX = mintFREE_CNT + 1
                    ReDim Preserve .mudtBUMON_SET(mintFREE_CNT)
                    .mudtBUMON_SET(mintFREE_CNT) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(mintCNT).intCd
                End If
            Next mintCNT
        End With


    End Sub

    ''' <summary>
    ''' Same packing for suppliers into mudtSIIRE_SET and mintSIIRE_Free_MAX, turning on parameter
    ''' slot 7.
    ''' </summary>
    Private Sub sub仕入先_範囲_To_集計()

        Dim mintCNT As Integer
        Dim mintSIIRE_MAX As Integer

        Dim mintFREE_CNT As Integer

        mintSIIRE_MAX = gFrmプリント範囲.gFrm仕入選択.mintSiire_Max

        With gFrm集計明細
            mintFREE_CNT = -1
            .gPara基本(7).blnWhereFlag = True


            ReDim .mudtSIIRE_SET(-1)
            .mintSIIRE_Free_MAX = 0

            .mblnSiireFree = True
            For mintCNT = 0 To mintSIIRE_MAX - 1

                If gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(mintCNT).blnSEL = True Then
                    mintFREE_CNT = mintFREE_CNT + 1
                    .mintSIIRE_Free_MAX = mintFREE_CNT + 1
                    ReDim Preserve .mudtSIIRE_SET(mintFREE_CNT)
                    .mudtSIIRE_SET(mintFREE_CNT) = gFrmプリント範囲.gFrm仕入選択.mudtSiire_SET(mintCNT).intCd
                End If
            Next mintCNT
        End With


    End Sub


    ''' <summary>
    ''' Same packing for makers into mudtMAKER_SET and mintMAKER_Free_MAX, turning on parameter slot
    ''' 8.
    ''' </summary>
    Private Sub subメーカー_範囲_To_集計()

        Dim mintCNT As Integer
        Dim mintMAKER_MAX As Integer

        Dim mintFREE_CNT As Integer

        mintMAKER_MAX = gFrmプリント範囲.gFrmメーカー選択.mintmaker_Max

        With gFrm集計明細
            mintFREE_CNT = -1
            .gPara基本(8).blnWhereFlag = True


            ReDim .mudtMAKER_SET(-1)
            .mintMAKER_Free_MAX = 0

            .mblnMakerFree = True
            For mintCNT = 0 To mintMAKER_MAX - 1

                If gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(mintCNT).blnSEL = True Then
                    mintFREE_CNT = mintFREE_CNT + 1
                    .mintMAKER_Free_MAX = mintFREE_CNT + 1
                    ReDim Preserve .mudtMAKER_SET(mintFREE_CNT)
                    .mudtMAKER_SET(mintFREE_CNT) = gFrmプリント範囲.gFrmメーカー選択.mudtmaker_SET(mintCNT).intCd
                End If
            Next mintCNT
        End With


    End Sub

    ''' <summary>
    ''' Same packing for seasons into mudtKISETU_SET and mintKISETU_Free_MAX, turning on parameter
    ''' slot 29.
    ''' </summary>
    Private Sub sub季節_範囲_To_集計()

        Dim mintCNT As Integer
        Dim mintKISETU_MAX As Integer

        Dim mintFREE_CNT As Integer

        mintKISETU_MAX = gFrmプリント範囲.gFrm季節選択.mintKisetu_Max

        With gFrm集計明細
            mintFREE_CNT = -1
            .gPara基本(29).blnWhereFlag = True


            ReDim .mudtKISETU_SET(-1)
            .mintKISETU_Free_MAX = 0

            .mblnKisetuFree = True
            For mintCNT = 0 To mintKISETU_MAX - 1

                If gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(mintCNT).blnSEL = True Then
                    mintFREE_CNT = mintFREE_CNT + 1
                    .mintKISETU_Free_MAX = mintFREE_CNT + 1
                    ReDim Preserve .mudtKISETU_SET(mintFREE_CNT)
                    .mudtKISETU_SET(mintFREE_CNT) = gFrmプリント範囲.gFrm季節選択.mudtKISETU_SET(mintCNT).intCd
                End If
            Next mintCNT
        End With


    End Sub

    ''' <summary>
    ''' Asks for the PDF file through the same common save routine as the CSV path, starting in
    ''' gstrIniPDF_PATH with a default name of the title without spaces, an underscore, the program
    ''' ID and ".PDF". Returns the routine's status unchanged, and the caller goes on only on 0.
    ''' </summary>
    Private Function fncPDFFile_Out() As Integer

        Dim lngPDF_File_Status As Integer

        ' Reuses the CSV-named fields of the common object, because the save routine reads its
        ' title, folder, name and filter from them.
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"

        'ファイル選択
        gobjCommDB.pfcCSV_Write_Main()
        lngPDF_File_Status = gobjCommDB.mintCSV_Write_Status

        ' Status 0 shows message 29; 1, 2 and other values show 21, 22 and 20, as in the CSV path.
        Select Case lngPDF_File_Status
            Case 0

                With gobjCommDB
                    If .FncGET_MSG(29, 29) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)


            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With


            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With


        End Select

        ' The caller compares this value with 0 to decide whether the report form runs in PDF
        ' mode.
        fncPDFFile_Out = lngPDF_File_Status



    End Function

    ''' <summary>
    ''' Runs the whole retrieval: other names for main 51 into gdtbSNAME, base rows chosen by the
    ''' title flag, the current and prior-year passes, ratios and sorting. Returns False on cancel
    ''' or when no row remains, and the progress bar moves through steps 1 to 6 of 6.
    ''' </summary>
    Private Function Fncデータ取得実行() As Boolean
        Dim blnRetValue As Boolean

        Dim strOrderBy As String

        Dim objTable As DataTable
        Dim objView As DataView
        Dim objRowView As DataRowView

        blnRetValue = True


        ' Same order as the primary key, so the result lists each supplier's stores together.
        strOrderBy = " SIIRE , GYOUTAI , TENPO  "

        With gFrmプリント範囲

            .CntFP.mcntFPintPbar(0) = 6        'プログレスバーの設定
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)             'プログレスバーセット
            .CntFP.Refresh()
            SubMSG_Display_1(37, 37)

            'チェック状態取得
            SubRBox_CBox_Set()

            '------------------------------------------------------------------------------------
            'その他名の取得
            '************************************************************************************
            Dim strSQL_メソッド As String

            '抽出に必要なSELECT文を作成
            strSQL_メソッド = ""
            ' Clears the other-name object and builds a SELECT for this company's entries with
            ' main 51 and sub 0, then loads the result into gdtbSNAME.
            With gobjSNAME
                .subその他名_Clear_All()
                .mudtSNAME(0).mintKAISYA = gintIni会社
                .mudtSNAME(0).mintMAIN = 51
                .mudtSNAME(0).mlngSUB = 0

                strSQL_メソッド = .fncSNAME_Select()


                .FncSQL_DataTable_Get(gdtbSNAME, strSQL_メソッド)

            End With


            '------------------------------------------------------------------------------------
            '   即表示時は取得範囲内のデータのみ取得する。

            gdtbMain.Clear()

            ' Title flag 1 loads with the full supplier range 0 to 999999, flag 2 with the
            ' supplier boxes; with the default title flag 0000 neither call runs and gdtbMain
            ' starts empty.
            If gudt項目Data(0).mintFlag = 1 Then

                With gobjSiire
                    .mintKAISYA = gintIni会社


                    ' When the processing store is not 99999, the store From box is passed as both
                    ' bounds, matching the single-store filter in sub集計明細_共通項目作成.
                    If gintIni処理店舗 = 99999 Then
                        .FncSIIRE_DataTable_Get_A(gdtbMain, True, False, gFrmプリント範囲.txt店舗From.Text, gFrmプリント範囲.txt店舗To.Text, 0, 999999)
                    Else

                        .FncSIIRE_DataTable_Get_A(gdtbMain, True, False, gFrmプリント範囲.txt店舗From.Text, gFrmプリント範囲.txt店舗From.Text, 0, 999999)

                    End If
                End With
            End If


            If gudt項目Data(0).mintFlag = 2 Then

                With gobjSiire
                    .mintKAISYA = gintIni会社

                    If gintIni処理店舗 = 99999 Then

                        .FncSIIRE_DataTable_Get_A(gdtbMain, True, False, gFrmプリント範囲.txt店舗From.Text,
                                gFrmプリント範囲.txt店舗To.Text, gFrmプリント範囲.txt仕入先From.Text,
                                gFrmプリント範囲.txt仕入先To.Text)
                    Else

                        .FncSIIRE_DataTable_Get_A(gdtbMain, True, False, gFrmプリント範囲.txt店舗From.Text,
                               gFrmプリント範囲.txt店舗From.Text, gFrmプリント範囲.txt仕入先From.Text,
                       gFrmプリント範囲.txt仕入先To.Text)
                    End If
                End With
            End If


            ' Each later stage runs only while every earlier one succeeded, so a cancelled pass
            ' skips ratios, sorting and the count.
            If blnRetValue Then
                .CntFP.mcntFPintPbar(1) = 2        'プログレスバーの設定
                .CntFP.cntsubFP_Disp(6)             'プログレスバーセット
                .CntFP.Refresh()

                blnRetValue = FncData_Get_期間()
            End If

            If blnRetValue Then
                .CntFP.mcntFPintPbar(1) = 4        'プログレスバーの設定
                .CntFP.cntsubFP_Disp(6)             'プログレスバーセット
                .CntFP.Refresh()

                blnRetValue = FncData_SET_比()
            End If


            If blnRetValue Then
                .CntFP.mcntFPintPbar(1) = 5        'プログレスバーの設定
                .CntFP.cntsubFP_Disp(6)             'プログレスバーセット
                .CntFP.Refresh()

                ' Sorts through the default view, copies the rows in that order into a clone with
                ' the same columns and key, then makes the clone the new gdtbMain; the CSV writer
                ' and the report read rows in this order.
                objView = gdtbMain.DefaultView
                objTable = gdtbMain.Clone
                objView.Sort = strOrderBy
                For Each objRowView In objView
                    objTable.ImportRow(objRowView.Row)
                Next
                ' The old table is cleared before the global switches to the sorted clone.
                gdtbMain.Clear()
                gdtbMain = objTable
            End If

            If blnRetValue Then
                .CntFP.mcntFPintPbar(1) = 6        'プログレスバーの設定
                .CntFP.cntsubFP_Disp(6)             'プログレスバーセット
                .CntFP.mcntFPstrMsg = ""            '表示クリア
                .CntFP.cntsubFP_Disp(5)

                mdecRec_Cnt = gdtbMain.Rows.Count

                ' Zero rows: shows message 15, returns the cursor to supplier From and returns
                ' False, so no output starts.
                If mdecRec_Cnt = 0 Then
                    blnRetValue = False
                    SubMSG_Display_2(15, 15)        '対象データなし
                    .txt仕入先From.Focus()
                End If

            End If

        End With

        Return blnRetValue

    End Function


    ''' <summary>
    ''' Runs two aggregation passes, intI 0 then 1 (the loop ends once intI passes 1), and stops
    ''' early when a pass returns False.
    ''' </summary>
    Private Function FncData_Get_期間() As Boolean
        Dim blnRetValue As Boolean
        Dim intI As Integer


        blnRetValue = True

        With gFrmプリント範囲
            intI = 0

            ' Progress moves to 2 and then 3, one step for each pass.
            Do
                .CntFP.mcntFPintPbar(1) = intI + 2        'プログレスバーの設定
                .CntFP.cntsubFP_Disp(6)             'プログレスバーセット
                .CntFP.Refresh()

                blnRetValue = FncData_Get_仕入(intI)                    '仕入データ取得処理
                If blnRetValue = False Then
                    Exit Do
                End If


                intI = intI + 1

            Loop Until intI > 1
        End With

        Return blnRetValue


    End Function

    ''' <summary>
    ''' Prepares one run of the aggregation form: this pass's dates, output table 1, the common
    ''' filters, grouping by supplier then store, the date range and the fetch flags for the pass.
    ''' The form runs modally; unless its gblnCancel is True, its output is merged into gdtbMain.
    ''' </summary>
    Private Function FncData_Get_仕入(ByVal intYear As Integer) As Boolean
        Dim blnRetValue As Boolean

        blnRetValue = True

        ' subDate_SET gets the pass number and the period type from radio group 2 before the date
        ' range below is read.
        subDate_SET(intYear, gintRbn2_Type)

        With gFrm集計明細
            .subPara_new()

            ' Table 1 is the one subdtbData_To_dtbMain_Syori reads as gudtOutTable_1.
            .gintDataTableNo = 1                    '出力データテーブル[1]
            .gintBaraType = 0
            .gblnFrmDisp = True
            .gintTanaDate = 0
            '------------------------------------------------------------------------------------
            'パラメータ項目の設定

            Call sub集計明細_共通項目作成()

            '******************************************************************************************************************

            'グループ指定
            .gPara基本(7).intGroup = 0
            ' Supplier (slot 7) is group 0 and store (slot 3) group 1, matching the GSIIRE and
            ' GTENPO columns that subRowData_Syori reads.
            .gPara基本(3).intGroup = 1

            'askbdate   :=　現在日　　　　（H元号yymmdd）YYYYMMDD
            'pskeidateS :=　計上日from　　（H元号yymmdd）YYYYMMDD
            'pskeidateE :=　計上日to　　　（H元号yymmdd）YYYYMMDD
            'psb期間指定 :=　0:月日 1:月日年月　2:年月日　3:年月　4:年
            'psj期間指定 :=　期間指定値
            .gPara基本(1).blnWhereFlag = True       ' '条件有効
            ' glngDate_S and glngDate_E are read after subDate_SET has run for this pass, so the
            ' current and prior-year passes can use different ranges.
            .gPara基本(1).lngFrom = glngDate_S      '計上日from　　（H元号yymm00）YYYYMMDD
            .gPara基本(1).lngTo = glngDate_E        '計上日to　　　（H元号yymm00）YYYYMMDD

            ' Pass 0 requests fetch items 13 to 16 and 28, pass 1 only item 53; subMain_Update
            ' reads different output columns for each pass.
            If intYear = 0 Then
                .gPara取得(13).blnGetFlag = True
                .gPara取得(14).blnGetFlag = True
                .gPara取得(15).blnGetFlag = True
                .gPara取得(16).blnGetFlag = True
                .gPara取得(28).blnGetFlag = True
            Else
                .gPara取得(53).blnGetFlag = True
            End If
            .gPara明細(1).blnGetFlag = True
            .gPara明細(2).blnGetFlag = True
            .gPara明細(3).blnGetFlag = True

            'ヒント設定
            .gParaヒント(4).strHinto = " /*+ INDEX(urtzm urtzm_idx_1) */ "

            ' Shown modally, so the merge below runs only after the aggregation form closes.
            .ShowDialog()

            ' A cancelled pass returns False, which stops FncData_Get_期間 and every later stage.
            If .gblnCancel = False Then

                subdtbData_To_dtbMain_Syori(intYear)
            Else
                blnRetValue = False
            End If

        End With

        Return blnRetValue


    End Function

    '=========================================================================================
    '   比率項目をセット
    '=========================================================================================
    Private Function FncData_SET_比() As Boolean
        ' Fills GYOUTAI from the store master and computes three prior-year ratios and one budget
        ' ratio as percentages. A ratio is 0 when either side is below 1, which also covers zero
        ' and negative values; e.g. KOSU 150 against Z_KOSU 120 gives 125, and Z_KOSU 0 gives 0.
        ' Always returns True.
        Dim blnRetValue As Boolean
        Dim intI As Integer

        Dim objRow As DataRow


        blnRetValue = True


        With gobjTenpo
            .psbClear()
            .mudtTENPO(0).mintKAISYA = gintIni会社

            For intI = 0 To gdtbMain.Rows.Count - 1
                objRow = gdtbMain.Rows.Item(intI)

                ' Looks up each row's store for the company set once before the loop.
                .mudtTENPO(0).mintCD = objRow.Item("TENPO")
                If .fnc店舗_get Then
                    ' GYOUTAI is part of the primary key, but it depends only on TENPO, so rows
                    ' that already differ by supplier or store stay unique; when the store is not
                    ' found it keeps 0.
                    objRow.Item("GYOUTAI") = .mudtTENPO(0).mintGYOUTAICD
                End If

                ' The below-1 test on both sides keeps the division from ever dividing by zero.
                If CDec(objRow.Item("KOSU")) < 1 Or CDec(objRow.Item("Z_KOSU")) < 1 Then
                    objRow.Item("KOSU_Z") = 0
                Else
                    objRow.Item("KOSU_Z") = (CDec(objRow.Item("KOSU")) / CDec(objRow.Item("Z_KOSU"))) * 100

                End If

                If CDec(objRow.Item("DKEI")) < 1 Or CDec(objRow.Item("Z_DKEI")) < 1 Then
                    objRow.Item("DKEI_Z") = 0
                Else
                    objRow.Item("DKEI_Z") = (CDec(objRow.Item("DKEI")) / CDec(objRow.Item("Z_DKEI"))) * 100

                End If
                If CDec(objRow.Item("UKEI")) < 1 Or CDec(objRow.Item("Z_UKEI")) < 1 Then
                    objRow.Item("UKEI_Z") = 0
                Else
                    objRow.Item("UKEI_Z") = (CDec(objRow.Item("UKEI")) / CDec(objRow.Item("Z_UKEI"))) * 100

                End If

                ' DKEI_Y compares the cost total with the budget cost Y_DKEI, e.g. 900 against
                ' 1000 gives 90.
                If CDec(objRow.Item("DKEI")) < 1 Or CDec(objRow.Item("Y_DKEI")) < 1 Then
                    objRow.Item("DKEI_Y") = 0
                Else
                    objRow.Item("DKEI_Y") = (CDec(objRow.Item("DKEI")) / CDec(objRow.Item("Y_DKEI"))) * 100

                End If
            Next

        End With

        Return blnRetValue


    End Function


    ''' <summary>
    ''' Resets all radio and checkbox globals, then reads the print-range controls. A radio group is
    ''' read only when its group flag is 1; the first checked option in order 1 to 8 wins, and 0
    ''' remains when none is checked. Each checkbox of an enabled group sets its own flag.
    ''' </summary>
    Private Sub SubRBox_CBox_Set()

        gintRbn1_Type = 0           'レポート種別
        gintRbn2_Type = 0           '期間指定
        gintRbn3_Type = 0           '縦軸項目

        gblnChk1_Flag1 = False
        gblnChk1_Flag2 = False
        gblnChk1_Flag3 = False
        gblnChk1_Flag4 = False
        gblnChk1_Flag5 = False
        gblnChk1_Flag6 = False
        gblnChk1_Flag7 = False
        gblnChk1_Flag8 = False

        gblnChk2_Flag1 = False
        gblnChk2_Flag2 = False
        gblnChk2_Flag3 = False
        gblnChk2_Flag4 = False
        gblnChk2_Flag5 = False
        gblnChk2_Flag6 = False
        gblnChk2_Flag7 = False
        gblnChk2_Flag8 = False

        With gFrmプリント範囲

            ' A disabled group (flag not 1) leaves its type at 0, which fnc実行条件チェック then treats as
            ' needing no checkbox.
            If .gudtラジオボックス項目Data(1).mintFlag = 1 Then
                If .rbn1_1.Checked = True Then           'レポート種別
                    gintRbn1_Type = 1


                ElseIf .rbn1_2.Checked = True Then
                    gintRbn1_Type = 2

                ElseIf .rbn1_3.Checked = True Then
                    gintRbn1_Type = 3

                ElseIf .rbn1_4.Checked = True Then
                    gintRbn1_Type = 4

                ElseIf .rbn1_5.Checked = True Then
                    gintRbn1_Type = 5

                ElseIf .rbn1_6.Checked = True Then
                    gintRbn1_Type = 6

                ElseIf .rbn1_7.Checked = True Then
                    gintRbn1_Type = 7
                ElseIf .rbn1_8.Checked = True Then
                    gintRbn1_Type = 8
                End If

            End If
            If .gudtラジオボックス項目Data(2).mintFlag = 1 Then
                If .rbn2_1.Checked = True Then           '期間指定
                    gintRbn2_Type = 1
                ElseIf .rbn2_2.Checked = True Then
                    gintRbn2_Type = 2

                ElseIf .rbn2_3.Checked = True Then
                    gintRbn2_Type = 3
                ElseIf .rbn2_4.Checked = True Then
                    gintRbn2_Type = 4

                ElseIf .rbn2_5.Checked = True Then
                    gintRbn2_Type = 5
                ElseIf .rbn2_6.Checked = True Then
                    gintRbn2_Type = 6

                ElseIf .rbn2_7.Checked = True Then
                    gintRbn2_Type = 7

                ElseIf .rbn2_8.Checked = True Then
                    gintRbn2_Type = 8


                End If

            End If
            If .gudtラジオボックス項目Data(3).mintFlag = 1 Then
                If .rbn3_1.Checked = True Then           '縦軸項目
                    gintRbn3_Type = 1
                ElseIf .rbn3_2.Checked = True Then
                    gintRbn3_Type = 2

                ElseIf .rbn3_3.Checked = True Then
                    gintRbn3_Type = 3
                ElseIf .rbn3_4.Checked = True Then
                    gintRbn3_Type = 4

                ElseIf .rbn3_5.Checked = True Then
                    gintRbn3_Type = 5
                ElseIf .rbn3_6.Checked = True Then
                    gintRbn3_Type = 6

                ElseIf .rbn3_7.Checked = True Then
                    gintRbn3_Type = 7

                ElseIf .rbn3_8.Checked = True Then
                    gintRbn3_Type = 8


                End If

            End If


            ' Checkbox flags are independent, so several can be True at once, unlike the radio
            ' types.
            If .gudtチェックボックス項目Data(1).mintFlag = 1 Then
                If .chk1_1.Checked = True Then
                    gblnChk1_Flag1 = True


                End If
                If .chk1_2.Checked = True Then
                    gblnChk1_Flag2 = True


                End If
                If .chk1_3.Checked = True Then
                    gblnChk1_Flag3 = True


                End If
                If .chk1_4.Checked = True Then
                    gblnChk1_Flag4 = True


                End If
                If .chk1_5.Checked = True Then
                    gblnChk1_Flag5 = True

                End If
                If .chk1_6.Checked = True Then
                    gblnChk1_Flag6 = True

                End If
                If .chk1_7.Checked = True Then
                    gblnChk1_Flag7 = True

                End If
                If .chk1_8.Checked = True Then
                    gblnChk1_Flag8 = True

                End If
            End If
            If .gudtチェックボックス項目Data(2).mintFlag = 1 Then
                If .chk2_1.Checked = True Then
                    gblnChk2_Flag1 = True

                End If
                If .chk2_2.Checked = True Then
                    gblnChk2_Flag2 = True

                End If
                If .chk2_3.Checked = True Then
                    gblnChk2_Flag3 = True

                End If
                If .chk2_4.Checked = True Then
                    gblnChk2_Flag4 = True

                End If
                If .chk2_5.Checked = True Then
                    gblnChk2_Flag5 = True

                End If
                If .chk2_6.Checked = True Then
                    gblnChk2_Flag6 = True

                End If
                If .chk2_7.Checked = True Then
                    gblnChk2_Flag7 = True

                End If
                If .chk2_8.Checked = True Then
                    gblnChk2_Flag8 = True

                End If
            End If

        End With


    End Sub

#End Region

End Class
