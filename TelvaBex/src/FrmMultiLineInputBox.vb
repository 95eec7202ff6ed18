''' <summary>
''' Multi-line text dialog: the caller seeds TempReturnedText, and on close it holds the trimmed
''' edited text, or the literal Cancel when Escape dismissed it.
''' </summary>
Public Class FrmMultiLineInputBox
    Public Property TempReturnedText As String

    Private Sub FrmMultiLineInputBox_Load(sender As Object, e As EventArgs) Handles Me.Load
        ReturnedText.Text = TempReturnedText.Trim
        ReturnedText.Select()
        ReturnedText.SelectAll()
    End Sub


    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
        TempReturnedText = ReturnedText.Text.Trim
        Me.Close()
    End Sub

    Private Sub CloseFromEsc()
        ' Only the Escape path sets DialogResult, and the OK path leaves it at its default.
        TempReturnedText = "Cancel"
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FrmMultiLineInputBox_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            CloseFromEsc()
        End If
    End Sub

    Private Sub ReturnedText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ReturnedText.KeyPress
        ' Plain Enter submits, while Shift+Enter is let through so the user can type a new line.
        If e.KeyChar = ControlChars.Cr AndAlso My.Computer.Keyboard.ShiftKeyDown = False Then
            e.Handled = True
            BtnOK_Click(Nothing, Nothing)
        End If
    End Sub

End Class
