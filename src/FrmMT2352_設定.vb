Imports Npgsql

''' <summary>
''' Settings: the company's その他名 rows of MAIN 51 (業態 names: SUB, NM, NM2, VALUE1, VALUE2), edited
''' in a grid (追加 adds an empty row to type into) and saved in one transaction. A save the database
''' refuses keeps nothing.
''' </summary>
Public Class FrmMT2352_設定
    Inherits Form

    Private Const mintMAIN As Integer = 51
    Private mdtbSNAME As New DataTable
    Private mdgvSNAME As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}
    Private WithEvents mbtn追加 As New Button With {.Text = "追加", .Dock = DockStyle.Bottom}
    Private WithEvents mbtn保存 As New Button With {.Text = "保存", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "業態設定"
        ClientSize = New Size(560, 360)
        StartPosition = FormStartPosition.CenterScreen
        mdtbSNAME.Columns.Add("SUB", GetType(Long))
        mdtbSNAME.Columns.Add("NM", GetType(String))
        mdtbSNAME.Columns.Add("NM2", GetType(String))
        mdtbSNAME.Columns.Add("VALUE1", GetType(Long))
        mdtbSNAME.Columns.Add("VALUE2", GetType(Long))
        KeyPreview = True
        Controls.Add(mdgvSNAME)
        Controls.Add(mbtn追加)
        Controls.Add(mbtn保存)
    End Sub

    ''' <summary>
    ''' Esc closes the window; DialogResult ends it even while Mono sees another modal form active.
    ''' </summary>
    Private Sub FrmMT2352_設定_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Sub FrmMT2352_設定_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        With gobjSNAME
            .subその他名_Clear_All()
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = mintMAIN
            .FncSQL_DataTable_Get(mdtbSNAME, .fncSNAME_Select())
        End With
        mdtbSNAME.AcceptChanges()
        mdgvSNAME.DataSource = mdtbSNAME
        ' Unsorted, so that no edit moves a row (Mono's DataGridView loses the current cell when one does).
        For Each dgvColumn As DataGridViewColumn In mdgvSNAME.Columns
            dgvColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
    End Sub

    ''' <summary>
    ''' An empty row of the table with its SUB as the current cell (Mono's DataGridView breaks on the grid's own new row).
    ''' </summary>
    Private Sub mbtn追加_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtn追加.Click
        mdtbSNAME.Rows.Add()
        mdgvSNAME.CurrentCell = mdgvSNAME.Rows(mdgvSNAME.Rows.Count - 1).Cells("SUB")
        mdgvSNAME.Focus()
    End Sub

    Private Sub mbtn保存_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mbtn保存.Click
        mdgvSNAME.EndEdit()
        Using trn As NpgsqlTransaction = gobjCommDB.mcnnMate.BeginTransaction()
            Try
                Using cmd As New NpgsqlCommand("DELETE FROM M_SNAME WHERE KAISYA = @KAISYA AND MAIN = @MAIN", gobjCommDB.mcnnMate, trn)
                    cmd.Parameters.AddWithValue("KAISYA", gintIni会社)
                    cmd.Parameters.AddWithValue("MAIN", mintMAIN)
                    cmd.ExecuteNonQuery()
                End Using
                For Each objRow As DataRow In mdtbSNAME.Select()
                    Using cmd As New NpgsqlCommand("INSERT INTO M_SNAME (KAISYA, MAIN, SUB, NM, NM2, VALUE1, VALUE2)" &
                                                   " VALUES (@KAISYA, @MAIN, @SUB, @NM, @NM2, @VALUE1, @VALUE2)", gobjCommDB.mcnnMate, trn)
                        cmd.Parameters.AddWithValue("KAISYA", gintIni会社)
                        cmd.Parameters.AddWithValue("MAIN", mintMAIN)
                        For Each strColumn As String In {"SUB", "NM", "NM2", "VALUE1", "VALUE2"}
                            cmd.Parameters.AddWithValue(strColumn, objRow(strColumn))
                        Next
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                trn.Commit()
                mdtbSNAME.AcceptChanges()
                MsgBox("保存しました。")
            Catch oExcept As Exception
                trn.Rollback()
                MsgBox("保存できませんでした。" & vbCrLf & oExcept.Message)
            End Try
        End Using
    End Sub

End Class
