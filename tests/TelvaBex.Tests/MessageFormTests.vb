Imports System.Windows.Forms
Imports TelvaBex

Public Class MessageFormTests
    <Fact>
    Public Sub ClickedButtonIsHandedBackAndClosesTheQuestion()
        Using form As New FrmMessage()
            form.Show()
            Application.DoEvents()
            CType(form.Controls.Find("Btn2", True).Single(), Button).PerformClick()
            Assert.Equal("Btn2", form.ResponseButton)
            Assert.False(form.Visible)
        End Using
    End Sub
End Class
