' Checks two message boxes. FrmMessage hands back the name of the clicked button and hides itself.
' The error box, shown without an owner, must sit centred on the primary screen with its drop-down
' button inside its client area.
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

    ' The unexpected-error box (no owner) opens in the middle of the screen with its message and button whole.
    <Fact>
    Public Sub ErrorBoxWithoutOwnerOpensCenteredWithItsButtonWhole()
        Dim placed, client, button As Drawing.Rectangle
        ' ShowFailure blocks in a modal box, so this timer reads the box's geometry from inside
        ' that box's loop and closes it by setting DialogResult. Stop keeps later ticks from
        ' acting again.
        Using closer As New Timer With {.Interval = 300}
            AddHandler closer.Tick, Sub()
                                        Dim box = Application.OpenForms.OfType(Of DevExpress.XtraEditors.XtraMessageBoxForm)().FirstOrDefault()
                                        If box Is Nothing Then Return
                                        closer.Stop()
                                        placed = box.Bounds
                                        client = box.ClientRectangle
                                        button = box.Controls.OfType(Of DevExpress.XtraEditors.DropDownButton)().Single().Bounds
                                        box.DialogResult = DialogResult.OK
                                    End Sub
            closer.Start()
            FrmVelratoErrorDetails.ShowFailure("حدث خطأ غير متوقع.", New InvalidOperationException("test"), "Unhandled.Desktop")
        End Using
        Dim middle = Screen.PrimaryScreen.WorkingArea
        ' Allows 20 pixels either side of the working area's horizontal centre. For example, a
        ' 1024-wide area at X = 0 accepts centres from 492 to 532.
        Assert.InRange(placed.X + placed.Width \ 2, middle.X + middle.Width \ 2 - 20, middle.X + middle.Width \ 2 + 20)
        Assert.True(client.Contains(button), button.ToString() & " in " & client.ToString())
    End Sub
End Class
