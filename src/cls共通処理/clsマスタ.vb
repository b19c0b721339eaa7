Imports Npgsql

Namespace Global.cls共通処理

    ''' <summary>
    ''' What every master object shares: the connection, the common object and a query with
    ''' parameters (name, value, name, value, …) into a new or a given table.
    ''' </summary>
    Public Class clsマスタ
        ''' <summary>
        ''' Connection every query of the derived classes runs on; it has to be assigned before any
        ''' _get call. DataAdapter.Fill opens it when it is closed and closes it again afterwards.
        ''' </summary>
        Public mcnnMate As NpgsqlConnection
        Public mobjcommDB As clsCommDB

        Protected Function fncDataTable_Get(ByVal strSQL As String, ByVal ParamArray objPara() As Object) As DataTable
            Return fncDataTable_Fill(New DataTable, strSQL, objPara)
        End Function

        ''' <summary>
        ''' Runs strSQL and adds its rows to dtb, returning that same table, so callers can pass a
        ''' table with its own columns or take a fresh one.
        ''' </summary>
        Protected Function fncDataTable_Fill(ByVal dtb As DataTable, ByVal strSQL As String, ByVal objPara() As Object) As DataTable
            Using cmd As New NpgsqlCommand(strSQL, mcnnMate)
                ' Only whole name/value pairs are bound: with four items UBound is 3 and intI
                ' takes 0 and 2; with five the last name is left out; with none UBound is -1 and
                ' the loop is skipped.
                For intI As Integer = 0 To UBound(objPara) - 1 Step 2
                    cmd.Parameters.AddWithValue(objPara(intI), objPara(intI + 1))
                Next
                Using adp As New NpgsqlDataAdapter(cmd)
                    ' Fill appends to the rows already in dtb rather than replacing them.
                    adp.Fill(dtb)
                End Using
            End Using
            Return dtb
        End Function
    End Class

    Public Class clsBunri
        Inherits clsマスタ
    End Class

    Public Class clsDBnri
        Inherits clsマスタ
    End Class

    Public Class clsTanto
        Inherits clsマスタ
    End Class

    Public Class clsSyohn
        Inherits clsマスタ
    End Class

    '=========================================================================================
    '   店舗マスタ
    '=========================================================================================
    Public Class clsTenpo
        Inherits clsマスタ

        Public Structure udtTENPO
            Dim mintKAISYA As Integer
            Dim mintCD As Integer
            Dim mstrNM As String
            Dim mintGYOUTAICD As Integer
        End Structure
        ''' <summary>
        ''' A one-element array; every method works on element 0, whose KAISYA and CD the caller
        ''' sets before fnc店舗_get.
        ''' </summary>
        Public mudtTENPO(0) As udtTENPO

        Public Sub psbClear()
            ' Resets the keys and the read values to 0 and Nothing.
            mudtTENPO(0) = New udtTENPO
        End Sub

        ''' <summary>
        ''' Looks up the store by company and store code; when no row matches it returns False and
        ''' leaves NM and GYOUTAICD as they were.
        ''' </summary>
        Public Function fnc店舗_get() As Boolean
            Dim dtb As DataTable = fncDataTable_Get("SELECT NM, GYOUTAI FROM M_TENPO WHERE KAISYA = @KAISYA AND TENPO = @CD",
                                                   "KAISYA", mudtTENPO(0).mintKAISYA, "CD", mudtTENPO(0).mintCD)
            If dtb.Rows.Count = 0 Then
                Return False
            End If
            ' A NULL name becomes "" through ToString, while a NULL GYOUTAI would fail the
            ' conversion to Integer on the next line.
            mudtTENPO(0).mstrNM = dtb.Rows(0)("NM").ToString
            mudtTENPO(0).mintGYOUTAICD = dtb.Rows(0)("GYOUTAI")
            Return True
        End Function
    End Class

    '=========================================================================================
    '   仕入先マスタ
    '=========================================================================================
    Public Class clsSiire
        Inherits clsマスタ

        Public mintKAISYA As Integer
        Public mintCD As Integer
        Public mstrNM As String

        ''' <summary>
        ''' Same lookup pattern for a supplier: mintKAISYA and mintCD in, mstrNM out, False when no
        ''' row matches.
        ''' </summary>
        Public Function fnc仕入先_get() As Boolean
            Dim dtb As DataTable = fncDataTable_Get("SELECT NM FROM M_SIIRE WHERE KAISYA = @KAISYA AND SIIRE = @CD",
                                                   "KAISYA", mintKAISYA, "CD", mintCD)
            If dtb.Rows.Count = 0 Then
                Return False
            End If
            mstrNM = dtb.Rows(0)("NM").ToString
            Return True
        End Function

        ''' <summary>
        ''' Adds a row (SIIRE, GYOUTAI 0, TENPO) to dtb for every supplier × store of the company in the
        ''' ranges. blnTenpo and blnName are kept for the callers' signature.
        ''' </summary>
        Public Function FncSIIRE_DataTable_Get_A(ByVal dtb As DataTable, ByVal blnTenpo As Boolean, ByVal blnName As Boolean,
                                                 ByVal lngTenpoFrom As Long, ByVal lngTenpoTo As Long,
                                                 ByVal lngSiireFrom As Long, ByVal lngSiireTo As Long) As Boolean
            ' The two tables are joined without a join condition, so each supplier in the range
            ' pairs with each store in the range; 3 suppliers and 2 stores give 6 rows, ordered by
            ' supplier then store. @KAISYA is one parameter used for both tables.
            Dim dtbSiire As DataTable = fncDataTable_Get(
                "SELECT S.SIIRE, T.TENPO FROM M_SIIRE S, M_TENPO T WHERE S.KAISYA = @KAISYA AND T.KAISYA = @KAISYA" &
                " AND T.TENPO BETWEEN @TFROM AND @TTO AND S.SIIRE BETWEEN @SFROM AND @STO ORDER BY S.SIIRE, T.TENPO",
                "KAISYA", mintKAISYA, "TFROM", lngTenpoFrom, "TTO", lngTenpoTo, "SFROM", lngSiireFrom, "STO", lngSiireTo)

            For Each objRow As DataRow In dtbSiire.Rows
                ' dtb must already have SIIRE, GYOUTAI and TENPO columns; rows are added to
                ' whatever it holds, and the function returns True even when none were found.
                Dim objNew As DataRow = dtb.NewRow
                objNew("SIIRE") = objRow("SIIRE")
                objNew("GYOUTAI") = 0
                objNew("TENPO") = objRow("TENPO")
                dtb.Rows.Add(objNew)
            Next
            Return True
        End Function
    End Class

    '=========================================================================================
    '   システムマスタ（期首月・締日）
    '=========================================================================================
    Public Class clsSystm
        Inherits clsマスタ

        Public Structure udtSYSTM
            Dim mintKAISYA As Integer
            Dim mintHAJIME As Integer
            Dim mintSIME As Integer
        End Structure
        Public mudtSYSTM(0) As udtSYSTM

        Public Sub subシステム_Clear_All()
            mudtSYSTM(0) = New udtSYSTM
        End Sub

        ''' <summary>
        ''' Needs mintKAISYA set in element 0; a False result leaves HAJIME and SIME unchanged, and
        ''' a NULL in either column would fail the Integer conversion.
        ''' </summary>
        Public Function fncシステム_get() As Boolean
            Dim dtb As DataTable = fncDataTable_Get("SELECT HAJIME, SIME FROM M_SYSTM WHERE KAISYA = @KAISYA",
                                                   "KAISYA", mudtSYSTM(0).mintKAISYA)
            If dtb.Rows.Count = 0 Then
                Return False
            End If
            mudtSYSTM(0).mintHAJIME = dtb.Rows(0)("HAJIME")
            mudtSYSTM(0).mintSIME = dtb.Rows(0)("SIME")
            Return True
        End Function
    End Class

    '=========================================================================================
    '   その他名マスタ（会社・MAIN・SUB → NM, NM2, VALUE1, VALUE2）
    '=========================================================================================
    Public Class clsSNAME
        Inherits clsマスタ

        Public Structure udtSNAME
            Dim mintKAISYA As Integer
            Dim mintMAIN As Integer
            Dim mlngSUB As Long
            Dim mstrNM As String
            Dim mdecVALUE1 As Decimal
        End Structure
        Public mudtSNAME(0) As udtSNAME

        Public Sub subその他名_Clear_All()
            mudtSNAME(0) = New udtSNAME
        End Sub

        ''' <summary>
        ''' The key is company, MAIN and SUB together; NM and VALUE1 are copied into element 0 only
        ''' when a row matches.
        ''' </summary>
        Public Function fncその他名_get() As Boolean
            Dim dtb As DataTable = fncDataTable_Get(
                "SELECT NM, VALUE1 FROM M_SNAME WHERE KAISYA = @KAISYA AND MAIN = @MAIN AND SUB = @SUB",
                "KAISYA", mudtSNAME(0).mintKAISYA, "MAIN", mudtSNAME(0).mintMAIN, "SUB", mudtSNAME(0).mlngSUB)
            If dtb.Rows.Count = 0 Then
                Return False
            End If
            mudtSNAME(0).mstrNM = dtb.Rows(0)("NM").ToString
            mudtSNAME(0).mdecVALUE1 = dtb.Rows(0)("VALUE1")
            Return True
        End Function

        ''' <summary>
        ''' The SELECT of every row of mudtSNAME(0)'s company and MAIN, for FncSQL_DataTable_Get.
        ''' </summary>
        Public Function fncSNAME_Select() As String
            ' Only the text is returned; its @KAISYA and @MAIN names match the two parameters
            ' FncSQL_DataTable_Get binds, so any other SELECT passed there can use only those two.
            Return "SELECT SUB, NM, NM2, VALUE1, VALUE2 FROM M_SNAME WHERE KAISYA = @KAISYA AND MAIN = @MAIN ORDER BY SUB"
        End Function

        ''' <summary>
        ''' Refills dtb with the rows of strSQL, with mudtSNAME(0)'s company and MAIN as parameters.
        ''' </summary>
        Public Function FncSQL_DataTable_Get(ByVal dtb As DataTable, ByVal strSQL As String) As Boolean
            ' Needed because fncDataTable_Fill appends: without Clear, a second call would hold
            ' every row twice.
            dtb.Clear()
            ' The array is passed as it is, so its name/value pairs follow the same pairing rule
            ' as the ParamArray form.
            fncDataTable_Fill(dtb, strSQL, {"KAISYA", mudtSNAME(0).mintKAISYA, "MAIN", mudtSNAME(0).mintMAIN})
            Return True
        End Function
    End Class

End Namespace
