Namespace NnsTextBox
    ''' <summary>The entry box: a TextBox that takes at most mintNnsMaxByte Shift_JIS bytes from the keyboard.</summary>
    Public Class NnsTextBox
        Inherits TextBox

        Private Shared Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Public mintNnsMaxByte As Integer

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If mintNnsMaxByte > 0 AndAlso Not Char.IsControl(e.KeyChar) Then
                Dim strNew As String = Text.Remove(SelectionStart, SelectionLength) & e.KeyChar
                If Shift_JIS.GetByteCount(strNew) > mintNnsMaxByte Then e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub
    End Class
End Namespace
