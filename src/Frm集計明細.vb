Imports System.ComponentModel
Imports Npgsql

''' <summary>
''' Aggregation window: ShowDialog sums the purchase summary URTZM as the parameters say and keeps
''' the result in gudtOutTable_1 (columns G + grouped column, then the fetched measures). 中止 sets
''' gblnCancel and stops the query; nothing is kept then.
''' </summary>
Public Class Frm集計明細
    Inherits Form

    '=========================================================================================
    '   パラメータ
    '=========================================================================================
    Public Structure udtPara基本
        ''' <summary>
        ''' When set, fncSQL_Make adds a condition for this item: a match against the free selection
        ''' set when fncFree returns one, otherwise lngFrom to lngTo inclusive.
        ''' </summary>
        Dim blnWhereFlag As Boolean             '条件有効（lngFrom～lngTo、自由選択）
        Dim lngFrom As Long
        Dim lngTo As Long
        ''' <summary>
        ''' Used as a key of a SortedList, so each grouped item needs its own number, because
        ''' SortedList.Add throws on a repeated key. Gaps are allowed, and the GROUP BY order
        ''' follows these numbers rather than the item index.
        ''' </summary>
        Dim intGroup As Integer                 'GROUP BY の順（0, 1, …　-1:なし）
    End Structure

    Public Structure udtPara取得
        Dim blnGetFlag As Boolean
    End Structure

    Public Structure udtParaヒント
        Dim strHinto As String
    End Structure

    ''' <summary>
    ''' The connection the built command runs on; it must be set before the form is shown, because
    ''' the Shown handler builds the command from it.
    ''' </summary>
    Public gcnnMate As NpgsqlConnection
    ''' <summary>
    ''' Indexed by item number 0 to 60, the same range the loop in fncSQL_Make walks.
    ''' </summary>
    Public gPara基本(60) As udtPara基本
    Public gPara取得(60) As udtPara取得
    Public gPara明細(10) As udtPara取得
    ''' <summary>
    ''' The 11 hint strings are joined with no separator and placed straight after SELECT.
    ''' </summary>
    Public gParaヒント(10) As udtParaヒント
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    Public gblnFrmDisp As Boolean
    Public gintTanaDate As Integer
    ''' <summary>
    ''' Set by 中止 or by a failed query; after ShowDialog it tells the caller that gudtOutTable_1 was
    ''' not replaced and still holds whatever table it held before.
    ''' </summary>
    Public gblnCancel As Boolean
    ''' <summary>
    ''' Replaced by a new table on each run that succeeds.
    ''' </summary>
    Public gudtOutTable_1 As New DataTable

    '自由選択
    Public mudtTENPO_SET() As Integer
    Public mudtBUMON_SET() As Integer
    Public mudtSIIRE_SET() As Integer
    Public mudtMAKER_SET() As Integer
    Public mudtKISETU_SET() As Integer
    Public mintTENPO_Free_MAX, mintBUMON_Free_MAX, mintSIIRE_Free_MAX, mintMAKER_Free_MAX, mintKISETU_Free_MAX As Integer
    Public mblnTenpoFree, mblnBumonFree, mblnSiireFree, mblnMakerFree, mblnKisetuFree As Boolean

    ''' <summary>
    ''' Built in Shown, read by the worker thread, cancelled by 中止 and disposed in the completion
    ''' handler.
    ''' </summary>
    Private mcmd As NpgsqlCommand
    ''' <summary>
    ''' Runs the Fill off the UI thread, so the marquee keeps moving and 中止 can still be clicked.
    ''' </summary>
    Private WithEvents mbgwSQL As New BackgroundWorker
    Private WithEvents mbtn中止 As New Button With {.Text = "中止", .Location = New Point(130, 60), .Size = New Size(80, 28)}

    ''' <summary>
    ''' The form has no control box, so the window can only end through the completion handler
    ''' setting DialogResult.
    ''' </summary>
    Public Sub New()
        Text = "集計中"
        ClientSize = New Size(340, 100)
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(New ProgressBar With {.Location = New Point(20, 20), .Size = New Size(300, 20), .Style = ProgressBarStyle.Marquee})
        Controls.Add(mbtn中止)
    End Sub

    ''' <summary>
    ''' Call this before setting the parameters for each run, because the form is reused. ReDim
    ''' without Preserve gives fresh zeroed structures: no condition and nothing fetched.
    ''' </summary>
    Public Sub subPara_new()
        ReDim gPara基本(60), gPara取得(60), gPara明細(10), gParaヒント(10)
        For intI As Integer = 0 To 60
            ' -1 marks an item as not grouped, because 0 is a valid first group position.
            gPara基本(intI).intGroup = -1
        Next
        ' These are empty arrays, not Nothing. If a free flag is set with an empty set, "= ANY" of
        ' an empty array matches no row.
        mudtTENPO_SET = {} : mudtBUMON_SET = {} : mudtSIIRE_SET = {} : mudtMAKER_SET = {} : mudtKISETU_SET = {}
        mintTENPO_Free_MAX = 0 : mintBUMON_Free_MAX = 0 : mintSIIRE_Free_MAX = 0 : mintMAKER_Free_MAX = 0 : mintKISETU_Free_MAX = 0
        mblnTenpoFree = False : mblnBumonFree = False : mblnSiireFree = False : mblnMakerFree = False : mblnKisetuFree = False
        ' Cleared so a cancel from the previous run does not suppress this run's result.
        gblnCancel = False
    End Sub

    ''' <summary>
    ''' The URTZM column behind gPara基本(n); 1 is the booking date (YYYYMMDD).
    ''' </summary>
    Private Function fncColumn(ByVal intI As Integer) As String
        ' Only these item numbers have a column. Any other number returns Nothing and is skipped
        ' for both grouping and conditions. For item 1, lngFrom and lngTo are compared as YYYYMMDD
        ' numbers.
        Select Case intI
            Case 1 : Return "KDATE"
            Case 3 : Return "TENPO"
            Case 4 : Return "DBNRI"
            Case 5 : Return "BUNRI"
            Case 6 : Return "BUMON"
            Case 7 : Return "SIIRE"
            Case 8 : Return "MAKER"
            Case 29 : Return "KISETU"
            Case 37 : Return "HTENPO"
            Case 41 : Return "NBUSYO"
            Case 43 : Return "NTENPO"
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The sums of fetch item gPara取得(n).
    ''' </summary>
    Private Function fncMeasure(ByVal intI As Integer) As String
        Select Case intI
            Case 13 : Return "SUM(SIR_KOSU) AS SIR_KOSU, SUM(SIR_DKEI) AS SIR_DKEI, SUM(SIR_UKEI) AS SIR_UKEI"
            Case 14 : Return "SUM(SIR_H_KOSU) AS SIR_H_KOSU, SUM(SIR_H_DKEI) AS SIR_H_DKEI, SUM(SIR_H_UKEI) AS SIR_H_UKEI"
            Case 15 : Return "SUM(SIR_N_DKEI) AS SIR_N_DKEI"
            Case 16 : Return "SUM(SIR_B_UKEI) AS SIR_B_UKEI"
            Case 28 : Return "SUM(YOS_S_DKEI) AS YOS_S_DKEI"
            ' Each fragment carries its own aliases, so fragments can be joined with commas into
            ' the select list.
            Case 53 : Return "SUM(SIR_KOSU + SIR_H_KOSU) AS SIRALL_KOSU, SUM(SIR_DKEI + SIR_H_DKEI + SIR_N_DKEI) AS SIRALL_DKEI," &
                             " SUM(SIR_UKEI + SIR_H_UKEI + SIR_B_UKEI) AS SIRALL_UKEI"
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The free selection of gPara基本(n), or Nothing when the range applies.
    ''' </summary>
    Private Function fncFree(ByVal intI As Integer) As Integer()
        ' Only items 3, 6, 7, 8 and 29 can use a free set, and only while their flag is set. Every
        ' other case falls through to Nothing, so the range applies.
        Select Case True
            Case intI = 3 And mblnTenpoFree : Return mudtTENPO_SET
            Case intI = 6 And mblnBumonFree : Return mudtBUMON_SET
            Case intI = 7 And mblnSiireFree : Return mudtSIIRE_SET
            Case intI = 8 And mblnMakerFree : Return mudtMAKER_SET
            Case intI = 29 And mblnKisetuFree : Return mudtKISETU_SET
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The statement for the current parameters, with its values as parameters.
    ''' </summary>
    Public Function fncSQL_Make() As NpgsqlCommand
        Dim cmd As New NpgsqlCommand With {.Connection = gcnnMate}
        Dim lstGroup As New SortedList(Of Integer, String)
        Dim lstSelect As New List(Of String)
        Dim lstWhere As New List(Of String)
        Dim strHint As String = ""

        For intI As Integer = 0 To 60
            If fncColumn(intI) IsNot Nothing Then
                If gPara基本(intI).intGroup >= 0 Then
                    lstGroup.Add(gPara基本(intI).intGroup, fncColumn(intI))
                End If
                If gPara基本(intI).blnWhereFlag Then
                    If fncFree(intI) IsNot Nothing Then
                        ' Parameter names carry the item number (S3 for TENPO, F3/T3 for its
                        ' range), so no two conditions share a name.
                        lstWhere.Add(fncColumn(intI) & " = ANY(@S" & intI & ")")
                        ' Npgsql sends the Integer() as an integer array parameter for ANY.
                        cmd.Parameters.AddWithValue("S" & intI, fncFree(intI))
                    Else
                        lstWhere.Add(fncColumn(intI) & " BETWEEN @F" & intI & " AND @T" & intI)
                        cmd.Parameters.AddWithValue("F" & intI, gPara基本(intI).lngFrom)
                        cmd.Parameters.AddWithValue("T" & intI, gPara基本(intI).lngTo)
                    End If
                End If
            End If
            ' Fetch items share the 0 to 60 loop; a flag on a number without a measure adds
            ' nothing.
            If gPara取得(intI).blnGetFlag And fncMeasure(intI) IsNot Nothing Then
                lstSelect.Add(fncMeasure(intI))
            End If
        Next
        For intI As Integer = 0 To 10
            strHint = strHint & gParaヒント(intI).strHinto
        Next

        Dim strGroup As String = String.Join(", ", lstGroup.Values)
        ' Group columns go first, aliased G plus the column name, in intGroup order. Example:
        ' BUMON intGroup 0 and TENPO intGroup 1 give "BUMON AS GBUMON, TENPO AS GTENPO", then the
        ' measures in item order.
        lstSelect.InsertRange(0, lstGroup.Values.Select(Function(strColumn) strColumn & " AS G" & strColumn))
        ' Example: TENPO grouped with range 1 to 5 and fetch 13 gives "SELECT TENPO AS GTENPO,
        ' SUM(SIR_KOSU) … FROM URTZM urtzm WHERE TENPO BETWEEN @F3 AND @T3 GROUP BY TENPO ORDER BY
        ' TENPO". With no group, the result is one row of totals.
        cmd.CommandText = "SELECT" & strHint & " " & String.Join(", ", lstSelect) & " FROM URTZM urtzm" &
                          If(lstWhere.Count > 0, " WHERE " & String.Join(" AND ", lstWhere), "") &
                          If(strGroup <> "", " GROUP BY " & strGroup & " ORDER BY " & strGroup, "")
        Return cmd
    End Function

    ''' <summary>
    ''' Handled on Shown rather than Load, so the dialog is painted before the query starts. The
    ''' command is built on the UI thread from the parameters as they stand.
    ''' </summary>
    Private Sub Frm集計明細_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        mcmd = fncSQL_Make()
        mbgwSQL.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread; an exception here reaches the completion handler as e.Error.
    ''' </summary>
    Private Sub mbgwSQL_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles mbgwSQL.DoWork
        Dim dtb As New DataTable
        Using adp As New NpgsqlDataAdapter(mcmd)
            ' DbDataAdapter.Fill opens a closed connection and closes it again afterwards; an open
            ' connection is left open.
            adp.Fill(dtb)
        End Using
        e.Result = dtb
    End Sub

    Private Sub mbgwSQL_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles mbgwSQL.RunWorkerCompleted
        ' The cancel flag is checked first: a cancelled query ends in an error, and this order
        ' skips the message box and keeps nothing.
        If gblnCancel = False Then
            If e.Error Is Nothing Then
                gudtOutTable_1 = e.Result
            Else
                gblnCancel = True
                MsgBox(e.Error.Message)
            End If
        End If
        ' The command is not reused; the next run builds a new one.
        mcmd.Dispose()
        ' DialogResult ends the modal window; Mono refuses Close while another modal form is active.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub mbtn中止_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtn中止.Click
        ' The flag is set before Cancel so that, when the failed Fill reaches the completion
        ' handler, it is already seen as a cancel.
        gblnCancel = True
        mcmd.Cancel()
    End Sub

End Class
