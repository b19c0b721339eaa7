Namespace Global.Frmプリント範囲

    ''' <summary>
    ''' Header panel: slot 0 the title, 1 the name, 2 the version, 3–8 store, terminal and operator
    ''' (caption, value), 9–11 the printer.
    ''' </summary>
    Public Class CntHeaderPanel
        Inherits Panel

        ''' <summary>
        ''' Texts of the twelve header labels, by the slot numbers in the class summary. Setting
        ''' them changes nothing on screen until mcntHP_Disp copies them into the labels.
        ''' </summary>
        Public mcntHP_NAME(11) As String
        Private mlblName(11) As Label

        Public Sub New()
            ' Slot i sits at (intX(i), intY(i)). The title is at (10, 8), the name and version are
            ' stacked at x 620 (y 8 and 30), and slots 3–11 run along one row at y 60.
            Dim intX() As Integer = {10, 620, 620, 10, 80, 150, 220, 290, 350, 620, 700, 780}
            Dim intY() As Integer = {8, 8, 30, 60, 60, 60, 60, 60, 60, 60, 60, 60}

            Dock = DockStyle.Top
            Height = 90
            BackColor = Color.Navy
            For intI As Integer = 0 To 11
                mlblName(intI) = New Label With {.Location = New Point(intX(intI), intY(intI)), .AutoSize = True, .ForeColor = Color.White}
                Controls.Add(mlblName(intI))
            Next
            ' Only the title gets the large bold font; the other labels keep the panel's font, in
            ' white on navy.
            mlblName(0).Font = New Font(Font.FontFamily, 18, FontStyle.Bold)
        End Sub

        ''' <summary>
        ''' Clears the texts only. The labels keep showing the old ones until mcntHP_Disp is called.
        ''' </summary>
        Public Sub mcntHP_Init()
            For intI As Integer = 0 To 11
                mcntHP_NAME(intI) = ""
            Next
        End Sub

        Public Sub mcntHP_Disp()
            For intI As Integer = 0 To 11
                mlblName(intI).Text = mcntHP_NAME(intI)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Function bar: a button for each key 1–24 whose mcntFPintF_FUNC is on (1–12 F1–F12, 13–24
    ''' Shift+F1–F12 on the same places), the message line and a progress bar.
    ''' cntsubFP_Disp: 1 buttons, 5 message, 6 progress bar (mcntFPintPbar 0: maximum, 1: value).
    ''' </summary>
    Public Class CntFunctionPanel
        Inherits Panel

        ''' <summary>
        ''' Indexed by key number 1–24. Slot 0 is reset by mcntFP_Init but is never shown.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean
        Public mcntFPstrL_NAME(24) As String
        Public mcntFPstrB_NAME(24) As String
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String
        ''' <summary>
        ''' Read only by cntsubFP_Disp(6); mcntFP_Init leaves it as it is.
        ''' </summary>
        Public mcntFPintPbar(1) As Integer

        Public Event FuncClick(ByVal intKey As Integer)

        Public mbtnFunc(24) As FuncButton
        Private mlblMsg As New Label With {.Location = New Point(10, 8), .Size = New Size(760, 20)}
        Private mpgbBar As New ProgressBar With {.Location = New Point(780, 6), .Size = New Size(230, 18)}

        ''' <summary>
        ''' A button that never takes the focus, so a click leaves the focused box as it is.
        ''' </summary>
        Public Class FuncButton
            Inherits Button
            ''' <summary>
            ''' Because of this, clicking a function button leaves the form's ActiveControl on the
            ''' box being typed in, which is the box mFrmプリント範囲 checks before it passes the key on.
            ''' </summary>
            Public Sub New()
                SetStyle(ControlStyles.Selectable, False)
            End Sub
        End Class

        Public Sub New()
            Dock = DockStyle.Bottom
            Height = 80
            Controls.Add(mlblMsg)
            Controls.Add(mpgbBar)
            For intI As Integer = 1 To 24
                ' Copy of the loop counter, so that each click handler raises FuncClick with its
                ' own key number.
                Dim intKey As Integer = intI
                ' Keys n and n + 12 share a place: x = 8 + ((n − 1) Mod 12) × 84. F2 and Shift+F2
                ' (key 14) therefore both sit at x 92, and only mcntFPintF_FUNC decides which of
                ' them shows. Every button starts hidden.
                mbtnFunc(intI) = New FuncButton With {.Location = New Point(8 + ((intI - 1) Mod 12) * 84, 32), .Size = New Size(80, 42), .Visible = False}
                AddHandler mbtnFunc(intI).Click, Sub() RaiseEvent FuncClick(intKey)
                Controls.Add(mbtnFunc(intI))
            Next
            mcntFP_Init()
        End Sub

        ''' <summary>
        ''' Sets each key to off with blank captions and black on light grey, and empties the
        ''' message. Nothing on screen changes until cntsubFP_Disp is called.
        ''' </summary>
        Public Sub mcntFP_Init()
            For intI As Integer = 0 To 24
                mcntFPintF_FUNC(intI) = False
                mcntFPstrL_NAME(intI) = ""
                mcntFPstrB_NAME(intI) = ""
                mcntFPcolBColor(intI) = Color.LightGray
                mcntFPcolFColor(intI) = Color.Black
            Next
            mcntFPstrMsg = ""
        End Sub

        Public Sub cntsubFP_Disp(ByVal intType As Integer)
            ' Any intType other than 1, 5 and 6 does nothing.
            Select Case intType
                Case 1
                    For intI As Integer = 1 To 24
                        With mbtnFunc(intI)
                            ' Two-line caption, with mcntFPstrL_NAME above mcntFPstrB_NAME.
                            .Text = mcntFPstrL_NAME(intI) & vbCrLf & mcntFPstrB_NAME(intI)
                            .BackColor = mcntFPcolBColor(intI)
                            .ForeColor = mcntFPcolFColor(intI)
                            .Visible = mcntFPintF_FUNC(intI)
                        End With
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                Case 6
                    ' Negative values are clamped to 0. {100, 150} gives maximum 100 and value
                    ' 100, and {−5, 3} gives maximum 0 and value 0. The maximum is set first, so
                    ' the value is clamped against the new one.
                    mpgbBar.Maximum = Math.Max(mcntFPintPbar(0), 0)
                    mpgbBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpgbBar.Maximum)
            End Select
        End Sub
    End Class

End Namespace
