''' <summary>
''' Under Mono a form closed in its Load closes at once, so FormClosed drops the objects the rest of
''' Load uses, and it is still shown afterwards. Here a close asked for in Load (a broken screen
''' definition) waits until Load is over, and the form then closes instead of being shown.
''' </summary>
Partial Class mFrmMT2352
    Private mblnLoading As Boolean
    Private mblnCloseInLoad As Boolean

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        mblnLoading = True
        MyBase.OnLoad(e)
        mblnLoading = False
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        Const WM_CLOSE As Integer = &H10
        If m.Msg = WM_CLOSE AndAlso mblnLoading Then
            mblnCloseInLoad = True
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        If mblnCloseInLoad Then
            Close()
        Else
            MyBase.OnShown(e)
        End If
    End Sub
End Class
