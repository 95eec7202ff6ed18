' Shows FrmSilaScanner and checks what it offers and hands back. ShowNoting displays the form
' while a 100 ms WinForms timer closes every other open form and keeps its caption. The tests then
' read the form's device list, the captions gathered, its FilesPathDT rows after a save, and
' whether it is still visible.
Imports TaldeTra

Public Class ScannerFormTests

    ''' <summary>Shows the form, closing and noting any message box it raises meanwhile.</summary>
    Private Shared Function ShowNoting(form As Form) As List(Of String)
        Dim boxes As New List(Of String)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' Any open form other than the one under test counts as a
                                        ' box, modal or not. ToList copies the matches first
                                        ' because closing a form changes Application.OpenForms
                                        ' during the loop.
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList()
                                            boxes.Add(box.Text)
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            form.Show()
            ' One DoEvents after Show lets messages the form queued while showing run while the
            ' timer is still alive.
            Application.DoEvents()
        End Using
        Return boxes
    End Function

    <Fact>
    Public Sub WithoutTheDriverTheFormOpensListingNoDeviceAndWarns()
        Using form As New FrmSilaScanner()
            Dim boxes = ShowNoting(form)
            Assert.True(form.Visible)
            Assert.Empty(CType(form.Controls.Find("selectDevice", True).Single(), ComboBox).Items)
            Assert.Equal({"Sila Scanner"}, boxes)
        End Using
    End Sub

    <Fact>
    Public Sub SaveWithoutTheDriverHandsBackNoFiles()
        Using form As New FrmSilaScanner()
            ShowNoting(form)
            CType(form.Controls.Find("BtnSave", True).Single(), Button).PerformClick()
            Assert.Empty(form.FilesPathDT.Rows)
            Assert.False(form.Visible)
        End Using
    End Sub

End Class
