Imports System.Windows.Forms
Imports TelvaBex

Public Class StartTests
    ' No registry server answers on this machine: the company screen shows an empty list and
    ' its own message instead of failing.
    <Fact>
    Public Sub CompanyScreenShowsItsMessageWhenTheRegistryCannotBeReached()
        Using form As New FrmChoseCombany()
            form.Show()
            Application.DoEvents()
            form.show_company(True)
            Dim status = form.Controls.Find("ResidentStartupStatus", True).Single()
            Assert.Equal("تعذر تحميل قائمة الشركات. تحقق من إعدادات الاتصال بقاعدة النظام، أو افتح الدعم الفني.", status.Text)
            Dim grid = CType(form.Controls.Find("GridControl1", True).Single(), DevExpress.XtraGrid.GridControl)
            Assert.Equal(0, CType(grid.DataSource, DataTable).Rows.Count)
        End Using
    End Sub
End Class
