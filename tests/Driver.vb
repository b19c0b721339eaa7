Imports System.IO
Imports System.Reflection
Imports Npgsql
Imports MT2352

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program as a user does (ModMT2352.Main) against the test database and plays a script
''' of steps on a timer inside its message loops: each step waits until it is ready, then acts.
''' </summary>
Public Module Driver
    Public ReadOnly strAPL As String = Application.StartupPath
    Public Const strCnn As String = "Host=localhost;Port=5432;Database=mt2352_test;Username=mt2352;Password=mt2352"
    Public ReadOnly strIni As String = Path.Combine(strAPL, "INI", "初期設定.xml")
    Public ReadOnly strDef As String = Path.Combine(strAPL, "INI", "MT2352_仕入先店舗別仕入一覧表.xml")
    Public ReadOnly SJIS As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")

    Public Class ScriptStep
        Public ready As Func(Of Boolean)
        Public act As Action
        Public blnIdle As Boolean           'only once the actions before it have returned
    End Class

    '=========================================================================================
    '   準備：データベース、初期設定、画面定義
    '=========================================================================================
    Public Sub subSQL(ParamArray strSQL() As String)
        Using cnn As New NpgsqlConnection(strCnn)
            cnn.Open()
            For Each str As String In strSQL
                Using cmd As New NpgsqlCommand(str, cnn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A new database from the schema plus the given rows, the default settings on the test
    ''' database changed by edit, and no screen definition (the program writes the default).
    ''' </summary>
    Public Sub subSetup(Optional ByVal edit As Action(Of cls共通処理.clsCommDB) = Nothing, Optional ByVal strData As String = "")
        subSQL("DROP SCHEMA public CASCADE; CREATE SCHEMA public;", File.ReadAllText(Path.Combine(strAPL, "DB", "schema.sql")) & strData)
        File.Delete(strIni)
        File.Delete(strDef)
        Dim obj As New cls共通処理.clsCommDB With {.mstrPATH = strAPL}
        obj.pfc共通開始(Nothing)
        obj.Xml初期設定.Xmlオラクル = strCnn
        If edit IsNot Nothing Then edit(obj)
        obj.psb共通終了()
    End Sub

    Public Function fncIni() As cls共通処理.clsCommDB.XmlData初期設定
        Dim obj As New cls共通処理.clsCommDB With {.mstrPATH = strAPL}
        obj.pfc共通開始(Nothing)
        Return obj.Xml初期設定
    End Function

    ''' <summary>
    ''' Replaces one item string of the screen definition (written by a start when missing).
    ''' </summary>
    Public Sub subDefinition(ByVal strOld As String, ByVal strNew As String)
        If Not File.Exists(strDef) Then subRun(fncKey(1))
        Dim strText As String = File.ReadAllText(strDef, SJIS)
        Assert.Contains(strOld, strText)
        File.WriteAllText(strDef, strText.Replace(strOld, strNew), SJIS)
    End Sub

    '=========================================================================================
    '   実行
    '=========================================================================================
    Public Sub subRun(ParamArray steps() As ScriptStep)
        Dim intStep As Integer = 0
        Dim intBusy As Integer = 0
        Dim dtmEnd As Date = Now.AddSeconds(60)
        Dim strFail As String = Nothing
        Dim tmr As New Timer With {.Interval = 50}

        AddHandler tmr.Tick,
            Sub()
                If Now > dtmEnd Then
                    tmr.Stop()
                    strFail = "timed out at step " & intStep
                    ' Application.Exit ends no modal loop under Mono: each open form ends its own.
                    For Each frm As Form In Application.OpenForms.Cast(Of Form).Reverse.ToArray
                        frm.DialogResult = DialogResult.Cancel
                    Next
                    Application.Exit()
                ElseIf intStep < steps.Length AndAlso Not (steps(intStep).blnIdle And intBusy > 0) AndAlso steps(intStep).ready() Then
                    ' Posted, not run in the tick: Mono does not tick a timer again inside its own tick,
                    ' so a window the step opens would wait for ever.
                    Dim act As Action = steps(intStep).act
                    intStep += 1
                    intBusy += 1
                    fncTop().BeginInvoke(Sub()
                                             act()
                                             intBusy -= 1
                                         End Sub)
                End If
            End Sub
        tmr.Start()
        ModMT2352.Main()
        tmr.Dispose()
        Assert.True(strFail Is Nothing, strFail)
        Assert.Equal(steps.Length, intStep)
    End Sub

    Public Function fncStep(ByVal ready As Func(Of Boolean), ByVal act As Action) As ScriptStep
        Return New ScriptStep With {.ready = ready, .act = act}
    End Function

    ''' <summary>
    ''' Acts on the print-range dialog once it is the form on top and what the steps before did is over.
    ''' </summary>
    Public Function fncDialog(ByVal act As Action(Of Frmプリント範囲.mFrmプリント範囲)) As ScriptStep
        Dim stp As ScriptStep = fncStep(Function() gFrmプリント範囲 IsNot Nothing AndAlso fncTop() Is gFrmプリント範囲, Sub() act(gFrmプリント範囲))
        stp.blnIdle = True
        Return stp
    End Function

    Public Sub subKey(ByVal ctl As Control, ByVal keyData As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, {New KeyEventArgs(keyData)})
    End Sub

    ''' <summary>
    ''' A mouse click (PerformClick skips a button that takes no focus).
    ''' </summary>
    Public Sub subClick(ByVal ctl As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Function key n (1–12, 13–24 with Shift) on the dialog.
    ''' </summary>
    Public Function fncKey(ByVal intKey As Integer) As ScriptStep
        Return fncDialog(Sub(d) subKey(d, (Keys.F1 + (intKey - 1) Mod 12) Or If(intKey > 12, Keys.Shift, Keys.None)))
    End Function

    ''' <summary>
    ''' Types into a box as a user does: into the box, the text, then out of it to the next one.
    ''' </summary>
    Public Sub subType(ByVal txt As TextBox, ByVal strText As String)
        txt.Focus()
        txt.Text = strText
        txt.FindForm().SelectNextControl(txt, True, True, False, True)
    End Sub

    ''' <summary>
    ''' Answers the save dialog with a new file (Nothing: cancels it).
    ''' </summary>
    Public Function fncSaveAs(ByVal strFile As String) As ScriptStep
        Return fncStep(Function() TypeName(fncTop()) = "DialogForm",
                       Sub()
                           Dim frm As Form = fncTop()
                           If strFile Is Nothing Then
                               frm.CancelButton.PerformClick()
                           Else
                               File.Delete(strFile)
                               fncControls(frm).OfType(Of ComboBox).Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = strFile
                               frm.AcceptButton.PerformClick()
                           End If
                       End Sub)
    End Function

    ''' <summary>
    ''' Closes the message box on top, handing its text to got.
    ''' </summary>
    Public Function fncMsgBox(ByVal got As Action(Of String)) As ScriptStep
        Return fncStep(Function() TypeName(fncTop()) = "MessageBoxForm",
                       Sub()
                           Dim frm As Form = fncTop()
                           got(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm))
                           frm.AcceptButton.PerformClick()
                       End Sub)
    End Function

    Public Function fncTop() As Form
        Return Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
    End Function

    Public Iterator Function fncControls(ByVal ctl As Control) As IEnumerable(Of Control)
        For Each c As Control In ctl.Controls
            Yield c
            For Each d As Control In fncControls(c)
                Yield d
            Next
        Next
    End Function

End Module
