Namespace NnsTextBox

    ''' <summary>
    ''' A TextBox that limits what the user enters to mintNnsMaxByte bytes of Shift_JIS
    ''' (a full-width character counts 2). 0 means no limit. Text set by code is not cut.
    ''' </summary>
    Public Class NnsTextBox
        Inherits System.Windows.Forms.TextBox

        Private Shared ReadOnly mencSJIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        ''' <summary>入力できる最大バイト数 (Shift_JIS)</summary>
        Public mintNnsMaxByte As Integer

        ''' <summary>
        ''' While the user edits (the box has the focus), characters just before the caret are
        ''' removed until the text fits, so what was typed or pasted last is what gets dropped.
        ''' </summary>
        Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
            Dim strText As String
            Dim intPos As Integer

            If Me.Focused AndAlso mintNnsMaxByte > 0 AndAlso mencSJIS.GetByteCount(Me.Text) > mintNnsMaxByte Then
                strText = Me.Text
                intPos = Me.SelectionStart
                Do While intPos > 0 AndAlso mencSJIS.GetByteCount(strText) > mintNnsMaxByte
                    strText = strText.Remove(intPos - 1, 1)
                    intPos = intPos - 1
                Loop
                Do While mencSJIS.GetByteCount(strText) > mintNnsMaxByte
                    strText = strText.Remove(strText.Length - 1)
                Loop
                ' 設定し直すとこのメソッドがもう一度呼ばれ、そこで TextChanged が上がる
                Me.Text = strText
                Me.SelectionStart = intPos
                Exit Sub
            End If

            MyBase.OnTextChanged(e)
        End Sub

    End Class

End Namespace
