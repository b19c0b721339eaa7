Imports System.IO
Imports MT2352

''' <summary>
''' The start shows the dialog with its header and function bar; F1 ends the program.
''' </summary>
Public Class StartTest

    <Fact>
    Public Sub Start_ShowsDialog_F1Ends()
        Dim strText As String = Nothing
        Dim strHeader() As String = Nothing
        Dim strKeys As String = ""

        ' The store, terminal and staff values set here must appear in the dialog header.
        subSetup(Sub(c)
                     c.Xml初期設定.Xml店舗 = "12"
                     c.Xml初期設定.Xml端末 = "3"
                     c.Xml初期設定.Xml担当者 = "00045"
                 End Sub)
        subRun(fncDialog(Sub(d)
                             strText = d.Text
                             ' Entry 0 is trimmed before comparing, and entry 2 is not checked.
                             strHeader = d.CntHP.mcntHP_NAME.ToArray
                             ' Only visible buttons out of the 24 are collected, with line breaks
                             ' in their text turned into spaces, giving "F1 終了;" and so on.
                             For intI As Integer = 1 To 24
                                 If d.CntFP.mbtnFunc(intI).Visible Then strKeys &= d.CntFP.mbtnFunc(intI).Text.Replace(vbCrLf, " ") & ";"
                             Next
                         End Sub),
               fncKey(1))

        Assert.Equal("MT2352仕入先店舗別仕入詳細表", strText)
        Assert.Equal({"仕入先店舗別仕入詳細表", "本部", "店舗番号:", "12", "端末番号:", "3", "担当者:", "00045"},
                     {strHeader(0).Trim, strHeader(1), strHeader(3), strHeader(4), strHeader(5), strHeader(6), strHeader(7), strHeader(8)})
        Assert.Equal("F1 終了;F5 表示;F6 即印字;F7 ＰＤＦ;F8 ＣＳＶ;", strKeys)
        ' After F1 ends the program, gFrmプリント範囲 must be Nothing.
        Assert.Null(gFrmプリント範囲)
        Assert.True(File.Exists(strDef))
    End Sub

    <Fact>
    Public Sub Start_BrokenDefinition_Message90AndEnds()
        Dim strMsg As String = Nothing
        subSetup()
        ' The definition file cannot be read, so the start shows a message and ends without the
        ' dialog. The only scripted step is therefore the message box.
        File.WriteAllText(strDef, "broken")

        subRun(fncMsgBox(Sub(s) strMsg = s))

        Assert.Equal("画面定義ファイルが読み込めません。", strMsg)
        Assert.Null(gFrmプリント範囲)
    End Sub

End Class
