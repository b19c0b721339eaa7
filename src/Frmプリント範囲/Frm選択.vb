Imports Npgsql

Namespace Global.Frmプリント範囲

    ''' <summary>
    ''' Master list form: the codes and names of one master of the company, each with a tick box.
    ''' 決定 keeps the codes and their ticks (sub選択_SET hands them to the members the callers read);
    ''' closing the window keeps the earlier ones.
    ''' </summary>
    Public Class FrmMs_Get
        Inherits Form

        Public mcnnMate As NpgsqlConnection
        Public mintKAISYA As Integer
        Protected mstrSQL As String
        ''' <summary>
        ''' Codes and ticks kept from the last 決定, in parallel: mblnSel(i) is the tick of mintCd(i).
        ''' Both are empty until the first 決定.
        ''' </summary>
        Protected mintCd() As Integer = {}
        Protected mblnSel() As Boolean = {}
        ''' <summary>
        ''' Codes of the list now shown, in row order, so row i of mclbList is code mintList(i).
        ''' </summary>
        Private mintList() As Integer = {}
        Private mclbList As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
        Private WithEvents mbtnOK As New Button With {.Text = "決定", .Dock = DockStyle.Bottom}

        Public Sub New()
            ClientSize = New Size(320, 400)
            StartPosition = FormStartPosition.CenterParent
            Controls.Add(mclbList)
            Controls.Add(mbtnOK)
        End Sub

        ''' <summary>
        ''' The subclasses call this to supply their title and query.
        ''' </summary>
        Protected Sub New(ByVal strTitle As String, ByVal strSQL As String)
            Me.New()
            Text = strTitle
            mstrSQL = strSQL
        End Sub

        Private Sub FrmMs_Get_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            Dim lstCd As New List(Of Integer)

            mclbList.Items.Clear()
            Using cmd As New NpgsqlCommand(mstrSQL, mcnnMate)
                cmd.Parameters.AddWithValue("KAISYA", mintKAISYA)
                Using dr = cmd.ExecuteReader()
                    While dr.Read()
                        lstCd.Add(dr(0))
                        ' A row starts ticked only if its code was in the kept list and was ticked
                        ' there. A code that is new to the master starts unticked, and a kept code
                        ' that is no longer returned drops out at the next 決定.
                        mclbList.Items.Add(Format(dr(0), "#0") & " " & dr(1).ToString,
                                           Array.IndexOf(mintCd, CInt(dr(0))) >= 0 AndAlso mblnSel(Array.IndexOf(mintCd, CInt(dr(0)))))
                    End While
                End Using
            End Using
            mintList = lstCd.ToArray
        End Sub

        Private Sub mbtnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtnOK.Click
            ' Row order and mintList order are the same, so GetItemChecked(intI) is the tick of
            ' code intI. An empty list gives two empty arrays.
            mintCd = mintList
            ReDim mblnSel(mintCd.Length - 1)
            For intI As Integer = 0 To mintCd.Length - 1
                mblnSel(intI) = mclbList.GetItemChecked(intI)
            Next
            ' Runs before DialogResult is set, so the subclass members are filled by the time
            ' ShowDialog returns to the caller.
            sub選択_SET()
            DialogResult = DialogResult.OK
        End Sub

        ''' <summary>
        ''' Does nothing here. Each subclass copies the kept list into the members its callers read.
        ''' </summary>
        Protected Overridable Sub sub選択_SET()
        End Sub

        ''' <summary>
        ''' The kept list as an array of T, each made from a code and its tick.
        ''' </summary>
        Protected Function fncSel_SET(Of T)(ByVal fncMake As Func(Of Integer, Boolean, T)) As T()
            ' The indexed Select pairs each code with the tick at the same position. Codes {3, 5}
            ' with ticks {True, False} give two items, made from (3, True) and (5, False).
            Return mintCd.Select(Function(intCd, intI) fncMake(intCd, mblnSel(intI))).ToArray
        End Function
    End Class

    Public Structure udtSEL_SET
        Dim intCd As Integer
        Dim blnSEL As Boolean
    End Structure

    Public Class Frm店舗選択
        Inherits FrmMs_Get

        Public Structure udtTENPO_SET
            Dim intCd As Integer
            Dim blnTSEL As Boolean
        End Structure
        ''' <summary>
        ''' Stays 0, and mudtTENPO_SET stays Nothing, until the first 決定.
        ''' </summary>
        Public mintTenpo_Max As Integer
        Public mudtTENPO_SET() As udtTENPO_SET

        Public Sub New()
            MyBase.New("店舗選択", "SELECT TENPO, NM FROM M_TENPO WHERE KAISYA = @KAISYA ORDER BY TENPO")
        End Sub

        Protected Overrides Sub sub選択_SET()
            mudtTENPO_SET = fncSel_SET(Function(intCd, blnSel) New udtTENPO_SET With {.intCd = intCd, .blnTSEL = blnSel})
            mintTenpo_Max = mudtTENPO_SET.Length
        End Sub
    End Class

    Public Class Frm部門選択
        Inherits FrmMs_Get

        Public Structure udtBUMON_SET
            Dim intCd As Integer
            Dim blnBSEL As Boolean
        End Structure
        ''' <summary>
        ''' Stays 0, and mudtBUMON_SET stays Nothing, until the first 決定.
        ''' </summary>
        Public mintBumon_Max As Integer
        Public mudtBUMON_SET() As udtBUMON_SET

        Public Sub New()
            MyBase.New("部門選択", "SELECT BUMON, NM FROM M_BUMON WHERE KAISYA = @KAISYA ORDER BY BUMON")
        End Sub

        Protected Overrides Sub sub選択_SET()
            mudtBUMON_SET = fncSel_SET(Function(intCd, blnSel) New udtBUMON_SET With {.intCd = intCd, .blnBSEL = blnSel})
            mintBumon_Max = mudtBUMON_SET.Length
        End Sub
    End Class

    ''' <summary>
    ''' The selection of a master whose callers read udtSEL_SET: 仕入先, メーカー, 季節.
    ''' </summary>
    Public Class FrmSEL選択
        Inherits FrmMs_Get

        ''' <summary>
        ''' Filled for all three subclasses below, which expose them under their own read-only
        ''' names. They stay 0 and Nothing until the first 決定.
        ''' </summary>
        Protected mintSel_Max As Integer
        Protected mudtSel_SET() As udtSEL_SET

        Protected Sub New(ByVal strTitle As String, ByVal strSQL As String)
            MyBase.New(strTitle, strSQL)
        End Sub

        Protected Overrides Sub sub選択_SET()
            mudtSel_SET = fncSel_SET(Function(intCd, blnSel) New udtSEL_SET With {.intCd = intCd, .blnSEL = blnSel})
            mintSel_Max = mudtSel_SET.Length
        End Sub
    End Class

    Public Class Frm仕入選択
        Inherits FrmSEL選択

        Public Sub New()
            MyBase.New("仕入先選択", "SELECT SIIRE, NM FROM M_SIIRE WHERE KAISYA = @KAISYA ORDER BY SIIRE")
        End Sub

        Public ReadOnly Property mintSiire_Max As Integer
            Get
                Return mintSel_Max
            End Get
        End Property

        Public ReadOnly Property mudtSiire_SET As udtSEL_SET()
            Get
                Return mudtSel_SET
            End Get
        End Property
    End Class

    Public Class Frmメーカー選択
        Inherits FrmSEL選択

        Public Sub New()
            MyBase.New("メーカー選択", "SELECT MAKER, NM FROM M_MAKER WHERE KAISYA = @KAISYA ORDER BY MAKER")
        End Sub

        Public ReadOnly Property mintmaker_Max As Integer
            Get
                Return mintSel_Max
            End Get
        End Property

        Public ReadOnly Property mudtmaker_SET As udtSEL_SET()
            Get
                Return mudtSel_SET
            End Get
        End Property
    End Class

    Public Class Frm季節選択
        Inherits FrmSEL選択

        Public Sub New()
            MyBase.New("季節選択", "SELECT KISETU, NM FROM M_KISETU WHERE KAISYA = @KAISYA ORDER BY KISETU")
        End Sub

        Public ReadOnly Property mintKisetu_Max As Integer
            Get
                Return mintSel_Max
            End Get
        End Property

        Public ReadOnly Property mudtKISETU_SET As udtSEL_SET()
            Get
                Return mudtSel_SET
            End Get
        End Property
    End Class

End Namespace
