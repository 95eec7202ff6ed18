''' <summary>
''' A question with up to three answers. The caller sets the caption, lbl_text and the button
''' texts; after ShowDialog, ResponseButton holds the clicked button's name ("Btn1", "Btn2" or
''' "Btn3"), or Nothing when the form was closed by Escape or the title bar.
''' </summary>
Public Class FrmMessage
    Public Property ResponseButton As String

    Private Sub FrmMessage_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub btn_Click(sender As Object, e As EventArgs) Handles Btn1.Click, Btn2.Click, Btn3.Click
        Me.ResponseButton = DirectCast(sender, Control).Name
        Me.Close()
    End Sub
End Class
