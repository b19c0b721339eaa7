Imports System.IO
Imports System.Xml.Serialization
Imports Npgsql

Namespace Global.cls共通処理

    ''' <summary>
    ''' The connection shared by the programs of the suite. A logon screen opens it first; a program
    ''' started alone finds it closed and opens its own through clsCommDB.pfcDBOpen.
    ''' </summary>
    Public Class clsSQL
        ''' <summary>
        ''' Shared, so one connection object serves the whole process; clsCommDB.mcnnMate is a
        ''' separate field that only pfcDBOpen sets.
        ''' </summary>
        Public Shared mcnnMate As New NpgsqlConnection
    End Class

    ''' <summary>
    ''' The common object behind gobjCommDB: initial settings, connection, messages, server date,
    ''' print number and the file dialog with the CSV writer.
    ''' </summary>
    Public Class clsCommDB
        '=========================================================================================
        '   クラス変数宣言
        '=========================================================================================
        Public mstrPATH As String
        Public mcnnMate As NpgsqlConnection
        ''' <summary>
        ''' Filled by pfc共通開始 and written back by psb共通終了.
        ''' </summary>
        Public Xml初期設定 As XmlData初期設定
        ''' <summary>
        ''' The server date as a YYYYMMDD integer, set by pfcGetSysdate.
        ''' </summary>
        Public mintSYSDATE As Integer
        Public mintSYSDATE_Time As Integer
        Public mstrMsg_1 As String
        ''' <summary>
        ''' Taken from XmlPrintNo by Val, so non-numeric text gives 0.
        ''' </summary>
        Public mintPrintSEQ_999 As Integer

        ''' <summary>
        ''' Title to mstrCSV_Write_Filter_Chk are inputs to pfcCSV_Write_Main; File_Name and Status
        ''' are its outputs, and Path is updated on success.
        ''' </summary>
        Public mstrCSV_Write_Title As String
        Public mstrCSV_Write_Path As String
        Public mstrCSV_Write_Name As String
        Public mstrCSV_Write_Filter As String
        ''' <summary>
        ''' Compared with Path.GetExtension, so it includes the dot, for example ".csv".
        ''' </summary>
        Public mstrCSV_Write_Filter_Chk As String
        Public mstrCSV_Write_File_Name As String
        Public mintCSV_Write_Status As Integer

        Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        ''' <summary>
        ''' XmlSerializer maps each public field to an element of the same name. Renaming a field
        ''' below leaves that value Nothing when an existing file is read.
        ''' </summary>
        Private serializer As New XmlSerializer(GetType(XmlData初期設定))

        '=========================================================================================
        '   初期設定情報（INI\初期設定.xml）
        '=========================================================================================
        Public Structure XmlData初期設定
            Dim Xml会社 As String
            Dim Xml店舗 As String
            Dim Xml名称 As String
            Dim Xml端末 As String
            Dim Xml端末名称 As String
            Dim Xml担当者 As String
            Dim Xml複数起動 As String
            Dim Xmlオラクル As String
            Dim XmlCSV_READ_PATH As String
            Dim XmlCSV_READ_PATHLast As String
            Dim XmlCSV_READ_Last As String
            Dim XmlCSV_WRITE_PATH As String
            Dim XmlCSV_WRITE_PATHLast As String
            Dim XmlCSV_WRITE_Last As String
            Dim XmlEXCEL_PATH As String
            Dim XmlPDF_PATH As String
            Dim XmlLOG_PATH As String
            Dim XmlLOG As String
            Dim Xml端末Level As String
            Dim Xml担当Level As String
            Dim XmlメンテMode As String
            Dim Xml実行チェック As String
            Dim XmlSuperPassWord As String
            Dim XmlPrintNo As String
            Dim Xml検索 As String
            Dim Xml処理店舗 As String
            Dim Xmlプリンター As String
            Dim Xml週開始曜日 As String
            Dim Xml下代表示 As String
            Dim XmlTotalPage As String
        End Structure

        ''' <summary>
        ''' mstrPATH\INI\初期設定.xml
        ''' </summary>
        Private ReadOnly Property mstrIni_File As String
            Get
                Return Path.Combine(mstrPATH, "INI", "初期設定.xml")
            End Get
        End Property

        ''' <summary>
        ''' Reads the initial settings; a missing file is first written with the defaults.
        ''' </summary>
        Public Function pfc共通開始(ByVal objForm As Object) As Boolean
            ' Any failure, such as unreadable XML or an I/O error, returns False, and Xml初期設定
            ' keeps what it held.
            Try
                ' On first run, the defaults are put into Xml初期設定 and written out, then read back
                ' by the same path as an existing file.
                If Not File.Exists(mstrIni_File) Then
                    With Xml初期設定
                        .Xml会社 = "1"
                        .Xml店舗 = "1"
                        .Xml名称 = "本部"
                        .Xml端末 = "1"
                        .Xml端末名称 = ""
                        .Xml担当者 = "00000"
                        .Xml複数起動 = "0"
                        ' The connection string that pfcDBOpen uses.
                        .Xmlオラクル = "Host=localhost;Port=5432;Database=mt2352;Username=mt2352;Password=mt2352"
                        .XmlCSV_READ_PATH = mstrPATH
                        .XmlCSV_READ_PATHLast = mstrPATH
                        .XmlCSV_READ_Last = "1"
                        .XmlCSV_WRITE_PATH = mstrPATH
                        .XmlCSV_WRITE_PATHLast = mstrPATH
                        .XmlCSV_WRITE_Last = "1"
                        .XmlEXCEL_PATH = mstrPATH
                        .XmlPDF_PATH = mstrPATH
                        .XmlLOG_PATH = mstrPATH
                        .XmlLOG = "0"
                        .Xml端末Level = "0"
                        .Xml担当Level = "0"
                        .XmlメンテMode = "0"
                        .Xml実行チェック = "0"
                        .XmlSuperPassWord = "0"
                        .XmlPrintNo = "0"
                        .Xml検索 = "0"
                        .Xml処理店舗 = "99999"
                        .Xmlプリンター = "PRINTER"
                        .Xml週開始曜日 = "0"
                        .Xml下代表示 = "1"
                        .XmlTotalPage = "0"
                    End With
                    psb共通終了()
                End If

                Using Reader As New StreamReader(mstrIni_File, Shift_JIS)
                    ' Replaces the whole structure with the file's contents.
                    Xml初期設定 = CType(serializer.Deserialize(Reader), XmlData初期設定)
                End Using
                mintPrintSEQ_999 = Val(Xml初期設定.XmlPrintNo)
                Return True
            Catch oExcept As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes the initial settings back, with what the program changed in Xml初期設定.
        ''' </summary>
        Public Sub psb共通終了()
            ' Creates the INI folder on first run; CreateDirectory does nothing when the folder
            ' exists.
            Directory.CreateDirectory(Path.GetDirectoryName(mstrIni_File))
            ' False overwrites the file rather than appending to it.
            Using sw As New StreamWriter(mstrIni_File, False, Shift_JIS)
                serializer.Serialize(sw, Xml初期設定)
            End Using
        End Sub

        Public Function pfcDBOpen() As Boolean
            Try
                ' The connection string comes from Xmlオラクル. On failure the method returns False
                ' and the exception text is not kept.
                mcnnMate = New NpgsqlConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
                Return True
            Catch oExcept As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The server's date (YYYYMMDD) and time (HHMMSS).
        ''' </summary>
        Public Sub pfcGetSysdate()
            ' PostgreSQL's now() is fixed for the transaction, so the date and the time come from
            ' one instant.
            Using cmd As New NpgsqlCommand("SELECT to_char(now(), 'YYYYMMDD'), to_char(now(), 'HH24MISS')", mcnnMate)
                Using dr = cmd.ExecuteReader()
                    dr.Read()
                    ' The YYYYMMDD text becomes an integer such as mintSYSDATE.
                    mintSYSDATE = CInt(dr.GetString(0))
                    mintSYSDATE_Time = CInt(dr.GetString(1))
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' mstrMsg_1 gets the first message numbered intFrom to intTo; False when there is none.
        ''' </summary>
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            mstrMsg_1 = ""
            ' mcnnMate must already be open through pfcDBOpen.
            Using cmd As New NpgsqlCommand("SELECT MSG FROM M_MSG WHERE MSGNO BETWEEN @FROM AND @TO ORDER BY MSGNO", mcnnMate)
                cmd.Parameters.AddWithValue("FROM", intFrom)
                cmd.Parameters.AddWithValue("TO", intTo)
                ' ExecuteScalar returns the first row, which is the lowest MSGNO in range.
                ' Example: range 10 to 20 with messages 12 and 15 gives message 12. No row gives
                ' Nothing.
                Dim objMsg As Object = cmd.ExecuteScalar()
                If objMsg Is Nothing Then
                    Return False
                End If
                ' A NULL message arrives as DBNull, which is not Nothing, so the method returns
                ' True with an empty text.
                mstrMsg_1 = objMsg.ToString
            End Using
            Return True
        End Function

        '=========================================================================================
        '   ファイル選択　mintCSV_Write_Status 0:選択 1:キャンセル 2:拡張子誤り 9:エラー
        '=========================================================================================
        Public Sub pfcCSV_Write_Main()
            Try
                Using dlg As New SaveFileDialog
                    dlg.Title = mstrCSV_Write_Title
                    dlg.InitialDirectory = mstrCSV_Write_Path
                    dlg.FileName = mstrCSV_Write_Name
                    dlg.Filter = mstrCSV_Write_Filter
                    If dlg.ShowDialog() <> DialogResult.OK Then
                        mintCSV_Write_Status = 1
                    ElseIf UCase(Path.GetExtension(dlg.FileName)) <> UCase(mstrCSV_Write_Filter_Chk) Then
                        mintCSV_Write_Status = 2
                    Else
                        mstrCSV_Write_File_Name = dlg.FileName
                        ' Remembers the chosen folder so the next dialog opens there.
                        mstrCSV_Write_Path = Path.GetDirectoryName(dlg.FileName)
                        mintCSV_Write_Status = 0
                    End If
                End Using
            Catch oExcept As Exception
                ' Status 9 means the dialog itself failed.
                mintCSV_Write_Status = 9
            End Try
        End Sub

        ''' <summary>
        ''' Writes one line in Shift_JIS to the chosen file; blnAppend False starts a new file.
        ''' </summary>
        Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
            Try
                ' The file is opened and closed for each line. The first call should pass
                ' blnAppend False to start the file; later calls append.
                Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                    ' Data that already ends in CRLF is written as it is, so a line never gets a
                    ' double break.
                    If strData.EndsWith(vbCrLf) Then
                        sw.Write(strData)
                    Else
                        sw.Write(strData & vbCrLf)
                    End If
                End Using
                Return True
            Catch oExcept As Exception
                ' An I/O failure returns False, and the line is not written.
                Return False
            End Try
        End Function

    End Class

End Namespace
