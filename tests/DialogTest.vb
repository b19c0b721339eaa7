Imports MT2352

''' <summary>
''' The print-range dialog: layout from the definition, the checks on leaving a box, the keys.
''' </summary>
Public Class DialogTest

    <Fact>
    Public Sub Layout_FollowsDefinition()
        ' No definition file exists, so the dialog follows the default the program writes.
        subSetup()
        subRun(fncDialog(Sub(d)
                             Assert.True(d.txt店舗To.Visible And d.lbl年月.Visible And d.txt仕入先To.Visible)
                             Assert.True(d.txt日付From.Visible)
                             Assert.False(d.txt日付To.Visible)
                             Assert.False(d.txt大分類From.Visible)
                             Assert.Equal(Format(Today, "yyyy/MM"), d.txt年月From.Text)
                             Assert.Equal("999999", d.txt仕入先To.Text)
                             Assert.True(d.rbn2_3.Visible And d.rbn2_3.Checked And d.rbn2_3.Parent.Visible)
                             Assert.False(d.rbn2_7.Visible)
                             Assert.False(d.chk1_1.Parent.Visible)
                             ' The tab order runs supplier, then month, then store.
                             Assert.True(d.txt店舗From.TabIndex > d.txt年月To.TabIndex And d.txt年月From.TabIndex > d.txt仕入先To.TabIndex)
                         End Sub),
               fncKey(1))
    End Sub

    <Fact>
    Public Sub LeavingBox_WrongRangeOrMonth_Message17UntilCorrected()
        Dim strMsg As New List(Of String)
        Dim blnErr As New List(Of Boolean)

        subSetup()
        subRun(fncDialog(Sub(d)
                             subType(d.txt仕入先From, "300")
                             subType(d.txt仕入先To, "100")
                             ' 300 to 100 is a reversed range, so leaving the To box sets the
                             ' error flag.
                             blnErr.Add(d.mblnERR_On)
                             strMsg.Add(d.CntFP.mcntFPstrMsg)
                             ' F5 is pressed while the flag is on.
                             subKey(d, Keys.F5)
                         End Sub),
               fncDialog(Sub(d)
                             strMsg.Add(d.CntFP.mcntFPstrMsg)
                             ' 300 to 400 clears the flag, and month 13 sets it again.
                             subType(d.txt仕入先To, "400")
                             blnErr.Add(d.mblnERR_On)
                             subType(d.txt年月From, "2026/13")
                             blnErr.Add(d.mblnERR_On)
                             d.txt年月From.Focus()
                             ' With mblnChk_Cancel set, the next leave keeps the flag on even for
                             ' a valid month; leaving once more runs the check and clears it.
                             d.mblnChk_Cancel = True
                             subType(d.txt年月From, "2026/11")
                             blnErr.Add(d.mblnERR_On)
                             subType(d.txt年月From, "2026/11")
                             blnErr.Add(d.mblnERR_On)
                         End Sub),
               fncKey(1))

        ' F5 is refused: the bar still shows the error, not the aggregation's messages.
        Assert.Equal({"入力に誤りがあります。確認してください。", "入力に誤りがあります。確認してください。"}, strMsg.ToArray)
        ' In order: reversed range, corrected range, month 13, the leave after mblnChk_Cancel,
        ' then the second leave.
        Assert.Equal({True, False, True, True, False}, blnErr.ToArray)
    End Sub

    <Fact>
    Public Sub Keys_OnesSwitchedOnReachTheHost()
        Dim lstKey As New List(Of Integer)

        subSetup()
        subRun(fncDialog(Sub(d)
                             ' Records the number raised to the host for each key.
                             AddHandler d.Frmプリント範囲_Out, Sub(e) lstKey.Add(e)
                             subKey(d, Keys.F3)
                             subKey(d, Keys.F12)
                             subKey(d, Keys.F3 Or Keys.Shift)
                             subClick(d.CntFP.mbtnFunc(1))
                         End Sub))

        ' F3 and function button 1 reach the host as 3 and 1, while F12 and Shift+F3 raise nothing
        ' under the default definition. The script has no closing F1 step, so button 1 is what
        ' ends the run.
        Assert.Equal({3, 1}, lstKey.ToArray)
    End Sub

End Class
