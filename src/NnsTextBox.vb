Namespace Global.NnsTextBox

    ''' <summary>
    ''' Shift_JIS のバイト数で入力を制限するテキストボックス（MaxByte = 0 は制限なし）
    ''' </summary>
    Public Class NnsTextBox
        Inherits TextBox

        ''' <summary>
        ''' Shared across all instances for byte counting; a full-width character counts 2 bytes.
        ''' </summary>
        Private Shared mencShift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        Public Property MaxByte As Integer = 0

        '入力文字のチェック
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            ' Control characters such as Backspace always pass.
            If MaxByte > 0 AndAlso Not Char.IsControl(e.KeyChar) Then
                ' Bytes after the key = current - selection being replaced + new character;
                ' MaxByte 10, text 9 bytes plus a 2-byte character gives 11, so the key is
                ' rejected.
                If mencShift_JIS.GetByteCount(Me.Text) - mencShift_JIS.GetByteCount(Me.SelectedText) _
                    + mencShift_JIS.GetByteCount(CStr(e.KeyChar)) > MaxByte Then
                    e.Handled = True
                End If
            End If
            MyBase.OnKeyPress(e)
        End Sub

        '超えた分を切り捨てる（貼り付け等）
        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            If MaxByte > 0 Then
                Dim strText As String = Me.Text
                ' Drops one character at a time from the end until the text fits.
                Do While mencShift_JIS.GetByteCount(strText) > MaxByte
                    strText = strText.Substring(0, strText.Length - 1)
                Loop
                If strText <> Me.Text Then
                    ' Exit Sub stops the base event from firing twice.
                    Me.Text = strText       '再度 OnTextChanged が呼ばれる
                    Exit Sub
                End If
            End If
            MyBase.OnTextChanged(e)
        End Sub

    End Class

End Namespace
