Imports System.Windows.Forms
Imports TelvaBex

Public Class StartTests
    ' No registry server answers on this machine: the company screen shows an empty list and
    ' its own message instead of failing.
    <Fact>
    Public Sub CompanyScreenShowsItsMessageWhenTheRegistryCannotBeReached()
        Dim boxes As New List(Of String)
        Using form As New FrmChoseCombany(), closer As New Timer With {.Interval = 200}
            ' A box that opens meanwhile (the load's own message, or an error window) is noted and closed.
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            boxes.Add(box.GetType().Name)
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            form.Show()
            Application.DoEvents()
            Assert.DoesNotContain(NameOf(FrmVelratoErrorDetails), boxes)
            form.show_company(True)
            Dim status = form.Controls.Find("ResidentStartupStatus", True).Single()
            Assert.Equal("تعذر تحميل قائمة الشركات. تحقق من إعدادات الاتصال بقاعدة النظام، أو افتح الدعم الفني.", status.Text)
            Dim grid = CType(form.Controls.Find("GridControl1", True).Single(), DevExpress.XtraGrid.GridControl)
            Assert.Equal(0, CType(grid.DataSource, DataTable).Rows.Count)
        End Using
    End Sub
End Class
