Imports Npgsql
Imports MT2352

''' <summary>
''' Shift+F5 opens FrmMT2352_設定, which saves the 業態 names in one transaction.
''' </summary>
Public Class SettingsTest

    ''' <summary>
    ''' Shift+F5, edit the rows in the grid, 保存 (its message to strMsg), Esc.
    ''' </summary>
    Private Function fncEdit(ByVal edit As Action(Of DataGridView), ByVal strMsg As List(Of String)) As ScriptStep()
        ' These steps run in order: open the settings form, edit and press 保存, capture the message
        ' box, then close the form with Escape once it is the top form again.
        Return {fncKey(17),
                fncStep(Function() TypeOf fncTop() Is FrmMT2352_設定,
                        Sub()
                            edit(fncControls(fncTop()).OfType(Of DataGridView).First)
                            subClick(fncButton("保存"))
                        End Sub),
                fncMsgBox(AddressOf strMsg.Add),
                fncStep(Function() TypeOf fncTop() Is FrmMT2352_設定, Sub() subKey(fncTop(), Keys.Escape))}
    End Function

    Private Function fncButton(ByVal strText As String) As Button
        ' First throws if no button on the top form carries that text.
        Return fncControls(fncTop()).OfType(Of Button).First(Function(b) b.Text = strText)
    End Function

    ''' <summary>
    ''' Types into a cell as a user does: a click on it, the text in its editing box, Enter.
    ''' </summary>
    Private Sub subCell(ByVal cell As DataGridViewCell, ByVal strText As String)
        ' The cell must be current before BeginEdit, which opens the editor on the current cell.
        ' EndEdit then commits the typed text into the cell's value.
        cell.DataGridView.CurrentCell = cell
        cell.DataGridView.BeginEdit(True)
        cell.DataGridView.EditingControl.Text = strText
        cell.DataGridView.EndEdit()
    End Sub

    ''' <summary>
    ''' 追加, then SUB into the cell it makes current and the name beside it.
    ''' </summary>
    Private Sub subAdd(ByVal dgv As DataGridView, ByVal strSUB As String, ByVal strNM As String)
        subClick(fncButton("追加"))
        ' The row is taken from the cell that 追加 made current, because subCell changes CurrentCell
        ' when the name cell is filled.
        Dim row As DataGridViewRow = dgv.CurrentCell.OwningRow
        subCell(dgv.CurrentCell, strSUB)
        subCell(row.Cells("NM"), strNM)
    End Sub

    ''' <summary>
    ''' Returns the saved rows of KAISYA 1 and MAIN 51 as "SUB:NM;" pairs in SUB order, for example
    ''' "2:薬局;", or an empty string when there are none.
    ''' </summary>
    Private Function fncRows() As String
        Dim strRows As String = ""
        Using cnn As New NpgsqlConnection(strCnn)
            cnn.Open()
            Using dr = New NpgsqlCommand("SELECT SUB, NM FROM M_SNAME WHERE KAISYA = 1 AND MAIN = 51 ORDER BY SUB", cnn).ExecuteReader()
                While dr.Read()
                    strRows &= dr(0) & ":" & dr(1) & ";"
                End While
            End Using
        End Using
        Return strRows
    End Function

    <Fact>
    Public Sub Save_AddThenChangeAndDelete()
        Dim strMsg As New List(Of String)
        Dim intListed As Integer
        subSetup()

        ' The second edit reopens the form, so the row count shows what the first save stored. It
        ' then renames row 1 and deletes row 0 with the Delete key while that row is selected.
        subRun(fncEdit(Sub(g)
                           subAdd(g, "1", "スーパー")
                           subAdd(g, "2", "ドラッグ")
                       End Sub, strMsg).Concat(
               fncEdit(Sub(g)
                           intListed = g.Rows.Count
                           subCell(g.Rows(1).Cells("NM"), "薬局")
                           g.CurrentCell = g.Rows(0).Cells(0)
                           g.Rows(0).Selected = True
                           subKey(g, Keys.Delete)
                       End Sub, strMsg)).Concat({fncKey(1)}).ToArray)

        Assert.Equal(2, intListed)
        Assert.Equal({"保存しました。", "保存しました。"}, strMsg)
        ' Only SUB 2 remains, under its new name, so both the change and the delete were saved.
        Assert.Equal("2:薬局;", fncRows())
    End Sub

    <Fact>
    Public Sub Save_SubTwice_RefusedNothingSaved()
        Dim strMsg As New List(Of String)
        ' One row is seeded so the test can show that a refused save leaves existing data
        ' untouched.
        subSetup(Nothing, "INSERT INTO M_SNAME (KAISYA, MAIN, SUB, NM) VALUES (1, 51, 1, 'スーパー');")

        subRun(fncEdit(Sub(g)
                           subAdd(g, "2", "ドラッグ")
                           ' SUB 2 entered twice in one save makes it fail as a whole. Neither new
                           ' row is written, and the seeded row is all that remains.
                           subAdd(g, "2", "薬局")
                       End Sub, strMsg).Concat({fncKey(1)}).ToArray)

        Assert.StartsWith("保存できませんでした。", strMsg(0))
        Assert.Equal("1:スーパー;", fncRows())
    End Sub

End Class
