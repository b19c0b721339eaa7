Namespace Global.NnsTextBox

    ''' <summary>
    ''' A text box that takes no more than mintMaxByte bytes of Shift_JIS (0: no limit).
    ''' </summary>
    Public Class NnsTextBox
        Inherits System.Windows.Forms.TextBox

        Public mintMaxByte As Integer
        Private Shared Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If mintMaxByte > 0 AndAlso Not Char.IsControl(e.KeyChar) AndAlso
               Shift_JIS.GetByteCount(Text.Remove(SelectionStart, SelectionLength) & e.KeyChar) > mintMaxByte Then
                e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub
    End Class

End Namespace
