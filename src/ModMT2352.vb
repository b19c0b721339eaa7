''' <summary>
''' Globals of MT2352, the start (Sub Main) and the helpers the forms and the report call.
''' </summary>
Public Module ModMT2352
    '=========================================================================================
    '   共通オブジェクト
    '=========================================================================================
    Public gobjCommDB As cls共通処理.clsCommDB
    ''' <summary>
    ''' Each common object is created once in Main and shared by every caller of this module.
    ''' </summary>
    Public gobjTenpo As cls共通処理.clsTenpo
    Public gobjBunri As cls共通処理.clsBunri
    Public gobjDBnri As cls共通処理.clsDBnri
    Public gobjTanto As cls共通処理.clsTanto
    Public gobjSystm As cls共通処理.clsSystm
    Public gobjSiire As cls共通処理.clsSiire
    Public gobjSyohn As cls共通処理.clsSyohn
    Public gobjSNAME As cls共通処理.clsSNAME
    Public gobj日付管理 As cls共通処理.cls日付管理
    Public gFrmMs_Get As Frmプリント範囲.FrmMs_Get
    ''' <summary>
    ''' Created once and reused for every aggregation, so its parameters need subPara_new before
    ''' each run.
    ''' </summary>
    Public gFrm集計明細 As Frm集計明細
    Public gFrmプリント範囲 As Frmプリント範囲.mFrmプリント範囲
    Public gcntFP As Frmプリント範囲.CntFunctionPanel

    Public gdtbMain As DataTable
    ''' <summary>
    ''' Rows.Find needs a primary key on this table's code column, set before fncGyoutai_Nm_Get is
    ''' called.
    ''' </summary>
    Public gdtbSNAME As DataTable

    '=========================================================================================
    '   画面定義体
    '=========================================================================================
    Public gudt項目Data(28) As Frmプリント範囲.udt項目Data
    Public gudtCommandData(5) As Frmプリント範囲.udtCommandData
    Public gudtチェックボックス項目Data(2) As Frmプリント範囲.udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As Frmプリント範囲.udtボックス項目Data
    ''' <summary>
    ''' Five report header rows, each with up to 30 column names in the structure below.
    ''' </summary>
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data

    Public Structure udt帳票ヘッダー項目Data
        Dim mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5 As String
        Dim mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
        Dim mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15 As String
        Dim mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
        Dim mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25 As String
        Dim mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
    End Structure

    Public Structure udtItemData
        Dim intSiire As Integer
        Dim intGyoutai As Integer
        Dim intTenpo As Integer
    End Structure
    Public gItemData As udtItemData

    '=========================================================================================
    '   プログラム情報
    '=========================================================================================
    Public Const gstrPGMID As String = "MT2352"
    Public gstrVER As String
    Public gstrAPL_PATH As String
    Public gHeaderTitle As String
    Public gstrPrinterNm As String
    Public gintPrintType As Integer
    Public gint処理タイプ As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    ''' <summary>
    ''' Set by subDate_SET.
    ''' </summary>
    Public glngDate_S As Long
    Public glngDate_E As Long
    Public gintRbn1_Type, gintRbn2_Type, gintRbn3_Type As Integer
    Public gblnChk1_Flag1, gblnChk1_Flag2, gblnChk1_Flag3, gblnChk1_Flag4 As Boolean
    Public gblnChk1_Flag5, gblnChk1_Flag6, gblnChk1_Flag7, gblnChk1_Flag8 As Boolean
    Public gblnChk2_Flag1, gblnChk2_Flag2, gblnChk2_Flag3, gblnChk2_Flag4 As Boolean
    Public gblnChk2_Flag5, gblnChk2_Flag6, gblnChk2_Flag7, gblnChk2_Flag8 As Boolean
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gintSyohnTenpoLock As Integer

    '=========================================================================================
    '   初期設定値
    '=========================================================================================
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer

    '=========================================================================================
    '   ファンクションキーの色
    '=========================================================================================
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Wheat
    Public gcolFＣＳＶ As Color = Color.Black

    '=========================================================================================
    '   起動
    '=========================================================================================
    Public Sub Main()
        ' Called before any form is created, so every form gets visual styles.
        Application.EnableVisualStyles()

        ' All shared objects exist before the host form is shown, so code run from it finds them
        ' set.
        gobjCommDB = New cls共通処理.clsCommDB
        gobjTenpo = New cls共通処理.clsTenpo
        gobjBunri = New cls共通処理.clsBunri
        gobjDBnri = New cls共通処理.clsDBnri
        gobjTanto = New cls共通処理.clsTanto
        gobjSystm = New cls共通処理.clsSystm
        gobjSiire = New cls共通処理.clsSiire
        gobjSyohn = New cls共通処理.clsSyohn
        gobjSNAME = New cls共通処理.clsSNAME
        gobj日付管理 = New cls共通処理.cls日付管理
        gFrmMs_Get = New Frmプリント範囲.FrmMs_Get
        gFrm集計明細 = New Frm集計明細
        gFrmプリント範囲 = New Frmプリント範囲.mFrmプリント範囲
        gdtbMain = New DataTable
        gdtbSNAME = New DataTable

        ' Under Mono a disabled form does not close, and a main form closed from inside its dialog
        ' does not end Application.Run; so the hidden host starts enabled and runs as a modal form,
        ' which ends as soon as it closes.
        Dim frmMain As New mFrmMT2352 With {.Enabled = True}
        frmMain.ShowDialog()
    End Sub

    '=========================================================================================
    '   名称取得
    '=========================================================================================
    Public Function fncSiire_Nm_Get(ByVal intCd As Integer) As String
        ' Sets the company and code on the shared object and reads its name. An unknown code
        ' returns "", and the object keeps the last key it was given.
        With gobjSiire
            .mintKAISYA = gintIni会社
            .mintCD = intCd
            If .fnc仕入先_get Then
                Return .mstrNM
            End If
        End With
        Return ""
    End Function

    Public Function fncTenpo_Nm_Get(ByVal intCd As Integer) As String
        ' Only element 0 of mudtTENPO is used for a single lookup.
        With gobjTenpo
            .psbClear()
            .mudtTENPO(0).mintKAISYA = gintIni会社
            .mudtTENPO(0).mintCD = intCd
            If .fnc店舗_get Then
                Return .mudtTENPO(0).mstrNM
            End If
        End With
        Return ""
    End Function

    ''' <summary>
    ''' The 業態 name of a code, from the その他名 rows (MAIN 51) loaded into gdtbSNAME before each run.
    ''' </summary>
    Public Function fncGyoutai_Nm_Get(ByVal lngCd As Long) As String
        ' Find uses the table's primary key; a code with no row returns "" rather than failing.
        Dim objRow As DataRow = gdtbSNAME.Rows.Find(lngCd)
        If objRow Is Nothing Then
            Return ""
        End If
        ' ToString turns a DBNull name into "".
        Return objRow("NM").ToString
    End Function

    '=========================================================================================
    '   対象期間（glngDate_S～glngDate_E）の設定　intYear 1:前年
    '=========================================================================================
    Public Sub subDate_SET(ByVal intYear As Integer, ByVal intType As Integer)
        ' Slashes are removed so that YYYY/MM/DD text becomes the number YYYYMMDD. Val stops at
        ' the first non-digit and gives 0 for empty text.
        Dim lngDate As Long = Val(Replace(gFrmプリント範囲.txt日付From.Text, "/", ""))
        Dim lngFrom As Long = Val(Replace(gFrmプリント範囲.txt年月From.Text, "/", ""))
        Dim lngTo As Long = Val(Replace(gFrmプリント範囲.txt年月To.Text, "/", ""))

        ' intYear and intType pass through unchanged; the period comes back in glngDate_S and
        ' glngDate_E.
        gobj日付管理.psb期間_get(intType, lngDate, lngFrom, lngTo, intYear, glngDate_S, glngDate_E)
    End Sub

    '=========================================================================================
    '   メッセージ表示　1:ファンクションバー　2:メッセージボックス
    '=========================================================================================
    Public Sub SubMSG_Display_1(ByVal intFrom As Integer, ByVal intTo As Integer)
        With gobjCommDB
            ' When no message exists in the range, nothing is shown and the panel keeps its text.
            If .FncGET_MSG(intFrom, intTo) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                gFrmプリント範囲.CntFP.Refresh()
            End If
        End With
    End Sub

    Public Sub SubMSG_Display_2(ByVal intFrom As Integer, ByVal intTo As Integer)
        With gobjCommDB
            ' Shows nothing when the range holds no message.
            If .FncGET_MSG(intFrom, intTo) Then
                MsgBox(.mstrMsg_1)
            End If
        End With
    End Sub

End Module
