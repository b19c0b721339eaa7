Imports System.Globalization

Namespace Global.Frmプリント範囲

    '=========================================================================================
    '   画面定義の項目（項目 0 タイトル、1 店舗 … 28 テンダー）
    '=========================================================================================
    Public Structure udt項目Data
        ''' <summary>
        ''' Shown trimmed in the item's name label.
        ''' </summary>
        Dim mstrName As String
        ''' <summary>
        ''' 0 hides the item. On items that have a list button, 10 and 11 show that button instead
        ''' of the boxes. Any other non-zero value shows the boxes.
        ''' </summary>
        Dim mintFlag As Integer
        Dim mintKey As Integer
        ''' <summary>
        ''' Position of the name label; the boxes start 130 pixels to its right, on the same row.
        ''' </summary>
        Dim mintPosX As Integer
        Dim mintPosY As Integer
        ''' <summary>
        ''' Sets the tab order: From gets mintIndex × 2 and To one more, so index 3 gives 6 and 7.
        ''' </summary>
        Dim mintIndex As Integer
        ''' <summary>
        ''' Tab stops on the boxes only when this is 1.
        ''' </summary>
        Dim mintTabStop As Integer
        Dim mintHome As Integer
        Dim mintOrder As Integer
        ''' <summary>
        ''' 2 marks a date item: its boxes start with today's date, and each value must be a real
        ''' date.
        ''' </summary>
        Dim mintNoteFlag As Integer
        Dim mstrNoteContents As String
        ''' <summary>
        ''' 1 shows "～" and the To box, and makes the check require From ≤ To.
        ''' </summary>
        Dim mintToTxtFlag As Integer
        ''' <summary>
        ''' Starting texts, used for item 16 only.
        ''' </summary>
        Dim mstrInitFrom As String
        Dim mstrInitTo As String
        ''' <summary>
        ''' Starting values of the items that are neither item 16 nor dates. They are also the
        ''' inclusive range every checked value must fall in, dates included once the slashes are
        ''' removed.
        ''' </summary>
        Dim mlngInitFrom As Long
        Dim mlngInitTo As Long
        ''' <summary>
        ''' Byte limit of both boxes. It also sets their width (× 8 + 12 pixels, so 6 gives 60), and
        ''' from 10 up it makes a date item show slashes.
        ''' </summary>
        Dim mintNnsMaxByte As Integer
        Dim mintCopyFlag As Integer
        ''' <summary>
        ''' Help line shown on the function bar when a box of the item gets focus.
        ''' </summary>
        Dim mstrMemo1 As String
        Dim mstrMemo2 As String
    End Structure

    Public Structure udtCommandData
        Dim mstrCommand As String
    End Structure

    ''' <summary>
    ''' A check box group or a radio button group: the group box and its buttons 1–8.
    ''' </summary>
    Public Structure udtボックス項目Data
        ''' <summary>
        ''' The group box is shown only when this is 1.
        ''' </summary>
        Dim mintFlag As Integer
        Dim mstrGbxNm As String
        ''' <summary>
        ''' Bounds of the group box on the form.
        ''' </summary>
        Dim mintLocationX, mintLocationY, mintSizeWidth, mintSizeHeight As Integer
        Dim mblnchkNm1Flag, mblnchkNm2Flag, mblnchkNm3Flag, mblnchkNm4Flag As Boolean
        Dim mblnchkNm5Flag, mblnchkNm6Flag, mblnchkNm7Flag, mblnchkNm8Flag As Boolean
        ''' <summary>
        ''' Button positions, relative to the group box.
        ''' </summary>
        Dim mintchkNm1_X, mintchkNm2_X, mintchkNm3_X, mintchkNm4_X As Integer
        Dim mintchkNm5_X, mintchkNm6_X, mintchkNm7_X, mintchkNm8_X As Integer
        Dim mintchkNm1_Y, mintchkNm2_Y, mintchkNm3_Y, mintchkNm4_Y As Integer
        Dim mintchkNm5_Y, mintchkNm6_Y, mintchkNm7_Y, mintchkNm8_Y As Integer
        Dim mstrchkNm1, mstrchkNm2, mstrchkNm3, mstrchkNm4 As String
        Dim mstrchkNm5, mstrchkNm6, mstrchkNm7, mstrchkNm8 As String
        ''' <summary>
        ''' Starting tick or selection of each button.
        ''' </summary>
        Dim mblnchkNm1_Chk, mblnchkNm2_Chk, mblnchkNm3_Chk, mblnchkNm4_Chk As Boolean
        Dim mblnchkNm5_Chk, mblnchkNm6_Chk, mblnchkNm7_Chk, mblnchkNm8_Chk As Boolean
    End Structure

    ''' <summary>
    ''' Print-range dialog: lays out the items and groups of the screen definition, checks what is
    ''' typed and hands every function key to its host through Frmプリント範囲_Out.
    ''' </summary>
    Public Class mFrmプリント範囲
        Inherits Form

        '=========================================================================================
        '   イベント
        '=========================================================================================
        Public Event Frmプリント範囲_ShownGo()
        Public Event Frmプリント範囲_Disp_New_Go()
        ''' <summary>
        ''' Key number 1–24 of a key that is on. It is raised after the focused box has been
        ''' checked.
        ''' </summary>
        Public Event Frmプリント範囲_Out(ByVal e As Integer)
        ''' <summary>
        ''' Item number when Enter is pressed in one of its boxes, raised before focus moves on.
        ''' </summary>
        Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
        ''' <summary>
        ''' Item number after a box is left, raised after the check when the check is not skipped.
        ''' </summary>
        Public Event Frmプリント範囲_Lost(ByVal e As Integer)
        Public Event Frmプリント範囲_Got(ByVal e As Integer)
        Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
        ''' <summary>
        ''' Number 1–8 of the radio button that became selected in group 3; Rbn2Chg and Rbn3Chg do
        ''' the same for groups 4 and 5.
        ''' </summary>
        Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
        ''' <summary>
        ''' Number 1–8 of a check box in group 1 whose tick changed, whichever way it changed;
        ''' Chk2chg does the same for group 2.
        ''' </summary>
        Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

        '=========================================================================================
        '   クラス変数宣言
        '=========================================================================================
        Public gudt項目Data() As udt項目Data
        Public gudtCommandData() As udtCommandData
        Public gudtチェックボックス項目Data() As udtボックス項目Data
        Public gudtラジオボックス項目Data() As udtボックス項目Data
        Public mstr画面定義_File As String
        Public mcnnMate As Npgsql.NpgsqlConnection
        Public gobjCommDB As cls共通処理.clsCommDB
        Public glngIni担当者 As Long
        ''' <summary>
        ''' The host sets this so that leaving a box skips the check and leaves the message bar as
        ''' it is.
        ''' </summary>
        Public mblnChk_Cancel As Boolean
        ''' <summary>
        ''' True while any item holds an input error. subGot then leaves the error message on the
        ''' bar.
        ''' </summary>
        Public mblnERR_On As Boolean
        Public gblnSNAME_Home_get As Boolean
        ''' <summary>
        ''' Keys the host wants on. They take effect only when subFkey_Function copies them.
        ''' </summary>
        Public Fkey(24) As Boolean
        ''' <summary>
        ''' The flags subFunc tests. They are all False until subFkey_Function runs, so every key is
        ''' ignored before then.
        ''' </summary>
        Private mblnFkey(24) As Boolean

        Public CntHP As New CntHeaderPanel
        Public WithEvents CntFP As New CntFunctionPanel

        Public txt店舗From, txt店舗To, txt年月From, txt年月To, txt日付From, txt日付To As New NnsTextBox.NnsTextBox
        Public txt大分類From, txt大分類To, txt分類From, txt分類To, txt部門From, txt部門To As New NnsTextBox.NnsTextBox
        Public txt仕入先From, txt仕入先To, txtメーカーFrom, txtメーカーTo, txt商品From, txt商品To As New NnsTextBox.NnsTextBox
        Public txt得意先From, txt得意先To, txt担当者From, txt担当者To, txtクラスFrom, txtクラスTo As New NnsTextBox.NnsTextBox
        Public txt委託From, txt委託To, txtレポートFrom, txtレポートTo, txtレジFrom, txtレジTo As New NnsTextBox.NnsTextBox
        Public txt品番From, txt品番To, txtカラーFrom, txtカラーTo, txtサイズFrom, txtサイズTo As New NnsTextBox.NnsTextBox
        Public txt季節From, txt季節To, txt年月日From, txt年月日To, txt年月日２From, txt年月日２To As New NnsTextBox.NnsTextBox
        Public txt年月日３From, txt年月日３To, txt年月日４From, txt年月日４To, txt店舗１From, txt店舗１To As New NnsTextBox.NnsTextBox
        Public lbl年月 As Label

        Public rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6, rbn1_7, rbn1_8 As New RadioButton
        Public rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6, rbn2_7, rbn2_8 As New RadioButton
        Public rbn3_1, rbn3_2, rbn3_3, rbn3_4, rbn3_5, rbn3_6, rbn3_7, rbn3_8 As New RadioButton
        Public chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6, chk1_7, chk1_8 As New CheckBox
        Public chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6, chk2_7, chk2_8 As New CheckBox

        Public gFrm店舗選択 As New Frm店舗選択
        Public gFrm部門選択 As New Frm部門選択
        Public gFrm仕入選択 As New Frm仕入選択
        Public gFrmメーカー選択 As New Frmメーカー選択
        Public gFrm季節選択 As New Frm季節選択

        Private mtxtFrom(), mtxtTo() As NnsTextBox.NnsTextBox
        Private mlblName(28), mlblKara(28) As Label
        Private mbtnSel(28) As Button
        Private mblnErr(28) As Boolean
        Private mgbxBox(5) As GroupBox
        Private mbtnBox(5)() As ButtonBase

        Public Sub New()
            ClientSize = New Size(1024, 700)
            StartPosition = FormStartPosition.CenterScreen
            FormBorderStyle = FormBorderStyle.FixedSingle
            MaximizeBox = False
            KeyPreview = True
            Controls.Add(CntHP)
            Controls.Add(CntFP)

            ' Indexed by item number, with slot 0 left as Nothing. Items 24–26 and 28 get boxes
            ' with no field, so that every item 1–28 has a From and a To box that the loops can
            ' treat alike.
            mtxtFrom = {Nothing, txt店舗From, txt年月From, txt日付From, txt大分類From, txt分類From, txt部門From, txt仕入先From,
                        txtメーカーFrom, txt商品From, txt得意先From, txt担当者From, txtクラスFrom, txt委託From, txtレポートFrom,
                        txtレジFrom, txt品番From, txtカラーFrom, txtサイズFrom, txt季節From, txt年月日From, txt年月日２From,
                        txt年月日３From, txt年月日４From, New NnsTextBox.NnsTextBox, New NnsTextBox.NnsTextBox,
                        New NnsTextBox.NnsTextBox, txt店舗１From, New NnsTextBox.NnsTextBox}
            mtxtTo = {Nothing, txt店舗To, txt年月To, txt日付To, txt大分類To, txt分類To, txt部門To, txt仕入先To,
                      txtメーカーTo, txt商品To, txt得意先To, txt担当者To, txtクラスTo, txt委託To, txtレポートTo,
                      txtレジTo, txt品番To, txtカラーTo, txtサイズTo, txt季節To, txt年月日To, txt年月日２To,
                      txt年月日３To, txt年月日４To, New NnsTextBox.NnsTextBox, New NnsTextBox.NnsTextBox,
                      New NnsTextBox.NnsTextBox, txt店舗１To, New NnsTextBox.NnsTextBox}

            For intI As Integer = 1 To 28
                ' Copy of the counter, so that each handler keeps its own item number.
                Dim intItem As Integer = intI
                mlblName(intI) = New Label With {.AutoSize = True, .Visible = False}
                mlblKara(intI) = New Label With {.Text = "～", .AutoSize = True, .Visible = False}
                Controls.Add(mlblName(intI))
                Controls.Add(mlblKara(intI))
                For Each txt As NnsTextBox.NnsTextBox In {mtxtFrom(intI), mtxtTo(intI)}
                    txt.Visible = False
                    ' The Tag holds the item number, which subFunc reads back to check the focused
                    ' box.
                    txt.Tag = intItem
                    AddHandler txt.Enter, Sub() subGot(intItem)
                    AddHandler txt.Leave, Sub() subLost(intItem)
                    AddHandler txt.TextChanged, Sub() RaiseEvent Frmプリント範囲_Txtchg(intItem)
                    AddHandler txt.KeyDown, Sub(sender As Object, e As KeyEventArgs) subKeyEnter(sender, e, intItem)
                    Controls.Add(txt)
                Next
            Next
            ' Gives the host item 2's name label under its own name.
            lbl年月 = mlblName(2)

            ' Items that may be chosen from a list (Flag 10, 11) instead of a typed range.
            Dim intSel() As Integer = {1, 6, 7, 8, 19}
            ' Paired by position with intSel: 店舗 is item 1, 部門 item 6, 仕入先 item 7, メーカー item 8 and
            ' 季節 item 19. Only these five items have a list button.
            Dim frmSel() As FrmMs_Get = {gFrm店舗選択, gFrm部門選択, gFrm仕入選択, gFrmメーカー選択, gFrm季節選択}
            For intJ As Integer = 0 To 4
                Dim frm As FrmMs_Get = frmSel(intJ)
                mbtnSel(intSel(intJ)) = New Button With {.Text = "選択...", .Size = New Size(80, 24), .Visible = False}
                AddHandler mbtnSel(intSel(intJ)).Click, Sub() subSel_Show(frm)
                Controls.Add(mbtnSel(intSel(intJ)))
            Next

            ' Slot 0 is Nothing, so that the buttons are numbered 1–8. Groups 1 and 2 hold check
            ' boxes, and groups 3–5 hold radio buttons.
            mbtnBox(1) = {Nothing, chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6, chk1_7, chk1_8}
            mbtnBox(2) = {Nothing, chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6, chk2_7, chk2_8}
            mbtnBox(3) = {Nothing, rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6, rbn1_7, rbn1_8}
            mbtnBox(4) = {Nothing, rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6, rbn2_7, rbn2_8}
            mbtnBox(5) = {Nothing, rbn3_1, rbn3_2, rbn3_3, rbn3_4, rbn3_5, rbn3_6, rbn3_7, rbn3_8}
            For intG As Integer = 1 To 5
                Dim intGroup As Integer = intG
                mgbxBox(intG) = New GroupBox With {.Visible = False}
                Controls.Add(mgbxBox(intG))
                For intN As Integer = 1 To 8
                    Dim intBtn As Integer = intN
                    Dim btn As ButtonBase = mbtnBox(intG)(intN)
                    btn.AutoSize = True
                    mgbxBox(intG).Controls.Add(btn)
                    If TypeOf btn Is CheckBox Then
                        AddHandler CType(btn, CheckBox).CheckedChanged, Sub() subBox_Chg(intGroup, intBtn)
                    Else
                        ' The event is raised only for the button turning on, so switching within
                        ' a group raises one event and none for the button turned off.
                        AddHandler CType(btn, RadioButton).CheckedChanged,
                            Sub() If CType(btn, RadioButton).Checked Then subBox_Chg(intGroup, intBtn)
                    End If
                Next
            Next
        End Sub

        '=========================================================================================
        '   画面の組立（画面定義から）
        '=========================================================================================
        Private Sub mFrmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            ' Val gives 0 when the setting is not a number.
            glngIni担当者 = Val(gobjCommDB.Xml初期設定.Xml担当者)
            ' Texts set here and check states set in subBox_Set can raise the TextChanged and
            ' CheckedChanged handlers, so the host's change events may fire during Load.
            For intI As Integer = 1 To 28
                subItem_Set(intI)
            Next
            For intG As Integer = 1 To 5
                ' Groups 1–2 take check box definitions 1–2, and groups 3–5 take radio definitions
                ' 1–3.
                subBox_Set(intG, If(intG <= 2, gudtチェックボックス項目Data(intG), gudtラジオボックス項目Data(intG - 2)))
            Next
            ' Cleared after layout, so the form starts with no error; subItem_Set has already
            ' reset each item's flag.
            mblnERR_On = False
            ' The host's own setup runs after the layout is finished, and ShownGo follows when the
            ' form is first shown.
            RaiseEvent Frmプリント範囲_Disp_New_Go()
        End Sub

        Private Sub mFrmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
            RaiseEvent Frmプリント範囲_ShownGo()
        End Sub

        ''' <summary>
        ''' Item intI: its name, the From box and, with ToTxtFlag 1, "～" and the To box, shown when its
        ''' Flag is not 0; a list button instead of the boxes for Flag 10 and 11.
        ''' </summary>
        Private Sub subItem_Set(ByVal intI As Integer)
            With gudt項目Data(intI)
                Dim blnShow As Boolean = .mintFlag <> 0
                ' Only items 1, 6, 7, 8 and 19 have a button. On any other item, Flag 10 or 11
                ' just shows the boxes like any non-zero flag.
                Dim blnSel As Boolean = mbtnSel(intI) IsNot Nothing And (.mintFlag = 10 Or .mintFlag = 11)
                Dim blnTo As Boolean = blnShow And Not blnSel And .mintToTxtFlag = 1
                Dim intX As Integer = .mintPosX + 130
                ' Item 2 is a month. Other date items use slashes only when the box holds at least
                ' 10 bytes, the length of "yyyy/MM/dd".
                Dim strFormat As String = IIf(intI = 2, "yyyy/MM", IIf(.mintNnsMaxByte >= 10, "yyyy/MM/dd", "yyyyMMdd"))

                mblnErr(intI) = False
                mlblName(intI).Text = Trim(.mstrName)
                mlblName(intI).Location = New Point(.mintPosX, .mintPosY + 3)
                mlblName(intI).Visible = blnShow
                If blnSel Then
                    mbtnSel(intI).Location = New Point(intX, .mintPosY)
                    mbtnSel(intI).Visible = True
                End If

                For Each txt As NnsTextBox.NnsTextBox In {mtxtFrom(intI), mtxtTo(intI)}
                    txt.mintMaxByte = .mintNnsMaxByte
                    txt.Width = .mintNnsMaxByte * 8 + 12
                    txt.Location = New Point(intX, .mintPosY)
                    txt.TabIndex = .mintIndex * 2 + IIf(txt Is mtxtTo(intI), 1, 0)
                    txt.TabStop = .mintTabStop = 1
                    ' Item 16 takes its string start texts; date items show today in strFormat;
                    ' every other item shows its numeric start values.
                    If intI = 16 Then
                        txt.Text = Trim(IIf(txt Is mtxtTo(intI), .mstrInitTo, .mstrInitFrom))
                    ElseIf .mintNoteFlag = 2 Then
                        txt.Text = Format(Today, strFormat)
                    Else
                        txt.Text = IIf(txt Is mtxtTo(intI), .mlngInitTo, .mlngInitFrom)
                    End If
                    ' The To box is placed 24 pixels to the right of From, and "～" goes in that
                    ' gap, 4 pixels right of From.
                    intX = txt.Right + 24
                Next
                ' A list item hides both boxes, but they keep their texts and settings.
                mtxtFrom(intI).Visible = blnShow And Not blnSel
                mtxtTo(intI).Visible = blnTo
                mlblKara(intI).Location = New Point(mtxtFrom(intI).Right + 4, .mintPosY + 3)
                mlblKara(intI).Visible = blnTo
            End With
        End Sub

        ''' <summary>
        ''' Group intG (1, 2 check boxes, 3–5 radio buttons 1–3) from its definition.
        ''' </summary>
        Private Sub subBox_Set(ByVal intG As Integer, ByVal udtBox As udtボックス項目Data)
            With udtBox
                Dim blnFlag() As Boolean = {False, .mblnchkNm1Flag, .mblnchkNm2Flag, .mblnchkNm3Flag, .mblnchkNm4Flag,
                                            .mblnchkNm5Flag, .mblnchkNm6Flag, .mblnchkNm7Flag, .mblnchkNm8Flag}
                Dim intX() As Integer = {0, .mintchkNm1_X, .mintchkNm2_X, .mintchkNm3_X, .mintchkNm4_X,
                                         .mintchkNm5_X, .mintchkNm6_X, .mintchkNm7_X, .mintchkNm8_X}
                Dim intY() As Integer = {0, .mintchkNm1_Y, .mintchkNm2_Y, .mintchkNm3_Y, .mintchkNm4_Y,
                                         .mintchkNm5_Y, .mintchkNm6_Y, .mintchkNm7_Y, .mintchkNm8_Y}
                Dim strNm() As String = {"", .mstrchkNm1, .mstrchkNm2, .mstrchkNm3, .mstrchkNm4,
                                         .mstrchkNm5, .mstrchkNm6, .mstrchkNm7, .mstrchkNm8}
                Dim blnChk() As Boolean = {False, .mblnchkNm1_Chk, .mblnchkNm2_Chk, .mblnchkNm3_Chk, .mblnchkNm4_Chk,
                                           .mblnchkNm5_Chk, .mblnchkNm6_Chk, .mblnchkNm7_Chk, .mblnchkNm8_Chk}

                mgbxBox(intG).Text = Trim(.mstrGbxNm)
                mgbxBox(intG).SetBounds(.mintLocationX, .mintLocationY, .mintSizeWidth, .mintSizeHeight)
                ' Each button keeps its own Visible setting, but a hidden group box hides all of
                ' them.
                mgbxBox(intG).Visible = .mintFlag = 1
                For intN As Integer = 1 To 8
                    With mbtnBox(intG)(intN)
                        .Text = strNm(intN)
                        .Location = New Point(intX(intN), intY(intN))
                        .Visible = blnFlag(intN)
                        If TypeOf mbtnBox(intG)(intN) Is CheckBox Then
                            CType(mbtnBox(intG)(intN), CheckBox).Checked = blnChk(intN)
                        Else
                            ' With AutoCheck on, checking a radio button clears the others in the
                            ' same group box, so if several are marked, the last one marked stays
                            ' selected.
                            CType(mbtnBox(intG)(intN), RadioButton).Checked = blnChk(intN)
                        End If
                    End With
                Next
            End With
        End Sub

        Private Sub subBox_Chg(ByVal intG As Integer, ByVal intN As Integer)
            Select Case intG
                Case 1 : RaiseEvent Frmプリント範囲_Chk1Chg(intN)
                Case 2 : RaiseEvent Frmプリント範囲_Chk2chg(intN)
                Case 3 : RaiseEvent Frmプリント範囲_Rbn1Chg(intN)
                Case 4 : RaiseEvent Frmプリント範囲_Rbn2Chg(intN)
                Case 5 : RaiseEvent Frmプリント範囲_Rbn3Chg(intN)
            End Select
        End Sub

        Private Sub subSel_Show(ByVal frmSel As FrmMs_Get)
            ' The connection and company are passed again at each opening, just before the list
            ' form loads.
            frmSel.mcnnMate = mcnnMate
            frmSel.mintKAISYA = Val(gobjCommDB.Xml初期設定.Xml会社)
            frmSel.ShowDialog(Me)
        End Sub

        '=========================================================================================
        '   入力項目のイベント
        '=========================================================================================
        ''' <summary>
        ''' The box's Memo1 on the function bar, unless an input error is shown there.
        ''' </summary>
        Private Sub subGot(ByVal intI As Integer)
            ' While an error is on, the error message stays on the bar instead of the help line.
            If mblnERR_On = False Then
                CntFP.mcntFPstrMsg = Trim(gudt項目Data(intI).mstrMemo1)
                CntFP.cntsubFP_Disp(5)
            End If
            RaiseEvent Frmプリント範囲_Got(intI)
        End Sub

        ''' <summary>
        ''' Leaving a box checks its item unless mblnChk_Cancel asks to skip the check once (the host's
        ''' Lost handler clears it).
        ''' </summary>
        Private Sub subLost(ByVal intI As Integer)
            ' Clears the bar before the check, so a box that passes leaves the bar empty.
            If mblnChk_Cancel = False Then
                CntFP.mcntFPstrMsg = ""
                CntFP.cntsubFP_Disp(5)
                subChk(intI)
            End If
            RaiseEvent Frmプリント範囲_Lost(intI)
        End Sub

        Private Sub subKeyEnter(ByVal sender As Object, ByVal e As KeyEventArgs, ByVal intI As Integer)
            If e.KeyCode = Keys.Enter Then
                RaiseEvent Frmプリント範囲_TxtIn(intI)
                ' Moving focus raises Leave on this box, so its check runs after the host's TxtIn.
                ' SuppressKeyPress keeps the Enter from reaching the box.
                SelectNextControl(sender, True, True, False, True)
                e.SuppressKeyPress = True
            End If
        End Sub

        '=========================================================================================
        '   入力チェック　誤りはメッセージ 17、直るまで mblnERR_On
        '=========================================================================================
        Private Sub subChk(ByVal intI As Integer)
            ' An item's flag stays set until that item checks clean. mblnERR_On is true while any
            ' flag is set; slot 0 is never set.
            mblnErr(intI) = Not fnc入力チェック(intI)
            mblnERR_On = Array.IndexOf(mblnErr, True) >= 0
            ' The message is shown only when fetching message 17 succeeds.
            If mblnErr(intI) AndAlso gobjCommDB.FncGET_MSG(17, 17) Then
                CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                CntFP.cntsubFP_Disp(5)
            End If
        End Sub

        ''' <summary>
        ''' From (and To when shown) within the item's init range, a real month (item 2) or date for a
        ''' date item, and From not above To. Item 16 is free text.
        ''' </summary>
        Private Function fnc入力チェック(ByVal intI As Integer) As Boolean
            Dim lngFrom, lngTo As Long

            ' Item 16 is free text and always passes.
            If intI = 16 Then
                Return True
            End If
            If Not fnc値_get(intI, mtxtFrom(intI).Text, lngFrom) Then
                Return False
            End If
            If gudt項目Data(intI).mintToTxtFlag = 1 Then
                ' The To box is read only when the item shows it. With From 500 and To 300, the
                ' check fails.
                Return fnc値_get(intI, mtxtTo(intI).Text, lngTo) AndAlso lngFrom <= lngTo
            End If
            Return True
        End Function

        Private Function fnc値_get(ByVal intI As Integer, ByVal strText As String, ByRef lngValue As Long) As Boolean
            Dim dtmDate As Date

            ' Slashes are removed, so a date typed with slashes compares as a plain yyyyMMdd
            ' number against the init range.
            strText = Replace(strText, "/", "")
            With gudt項目Data(intI)
                ' Empty or non-numeric text fails, and so does a number outside
                ' mlngInitFrom..mlngInitTo.
                If Not Long.TryParse(strText, lngValue) OrElse lngValue < .mlngInitFrom OrElse lngValue > .mlngInitTo Then
                    Return False
                End If
                If .mintNoteFlag = 2 Then
                    ' Item 2's yyyyMM gets day 01 appended. A month part of 13, or a day that the
                    ' month lacks, fails to parse.
                    Return Date.TryParseExact(IIf(intI = 2, strText & "01", strText), "yyyyMMdd",
                                              CultureInfo.InvariantCulture, DateTimeStyles.None, dtmDate)
                End If
            End With
            Return True
        End Function

        '=========================================================================================
        '   ファンクションキー　F1～F12: 1～12、Shift+F1～F12: 13～24
        '=========================================================================================
        Public Sub subFkey_Function()
            ' Enabled follows the same flags; whether a button is visible is set separately by
            ' mcntFPintF_FUNC through cntsubFP_Disp(1).
            For intI As Integer = 1 To 24
                mblnFkey(intI) = Fkey(intI)
                CntFP.mbtnFunc(intI).Enabled = Fkey(intI)
            Next
        End Sub

        Private Sub mFrmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
            ' Shift+F3 gives 3 + 12 = 15. Handled keeps the key from reaching the focused control.
            If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
                e.Handled = True
                subFunc(e.KeyCode - Keys.F1 + 1 + IIf(e.Shift, 12, 0))
            End If
        End Sub

        ''' <summary>
        ''' A key that is on goes to the host after the focused box is checked; Shift+F1 担当者 is
        ''' handled here.
        ''' </summary>
        Private Sub subFunc(ByVal intKey As Integer) Handles CntFP.FuncClick
            ' Clicks on the function bar arrive here too, through FuncClick, and are filtered the
            ' same way as keys.
            If mblnFkey(intKey) = False Then
                Exit Sub
            End If
            If intKey = 13 Then
                Dim strTanto As String = InputBox("担当者番号を入力してください。", "担当者", Format(glngIni担当者, "00000"))
                ' A cancelled or non-numeric entry, which includes the empty string returned on
                ' cancel, leaves the operator unchanged and the host is not told.
                If IsNumeric(strTanto) Then
                    glngIni担当者 = CLng(strTanto)
                    ' Slot 8 is the operator value in the header.
                    CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                    CntHP.mcntHP_Disp()
                End If
                Exit Sub
            End If
            ' Function buttons never take focus, so ActiveControl is still the box being edited.
            ' Checking it first means the host sees mblnERR_On up to date when Out arrives.
            If TypeOf ActiveControl Is NnsTextBox.NnsTextBox Then
                subChk(ActiveControl.Tag)
            End If
            RaiseEvent Frmプリント範囲_Out(intKey)
        End Sub

    End Class

End Namespace
