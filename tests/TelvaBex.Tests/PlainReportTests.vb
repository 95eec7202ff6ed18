' Binds a two-row table to the company claim report, opens its preview and checks the preview's
' text for the title, a line and the column totals.
Imports System.Windows.Forms
Imports TelvaBex

Public Class PlainReportTests
    <Fact>
    Public Sub CompanyClaimListsTheLinesAndTotalsAmountPaidAndRest()
        Dim lines As New DataTable()
        For Each name In {"DocNo", "SaveDate", "SickName", "EmpName", "DocName", "alsefa", "ItemName"}
            lines.Columns.Add(name, GetType(String))
        Next
        For Each name In {"sum", "SumAlmadfo", "albaky"}
            lines.Columns.Add(name, GetType(Decimal))
        Next
        lines.Rows.Add("11", "2024-01-02", "Patient A", "-", "Dr B", "-", "X-ray", 50D, 20D, 30D)
        lines.Rows.Add("12", "2024-01-03", "Patient C", "-", "Dr B", "-", "Blood test", 25.5D, 0D, 25.5D)
        Using report As New Rpt_com_motalaba()
            report.DataSource = lines
            report.Parameters("titel").Value = "Claim for Company Z"
            report.ShowPreview()
            ' The newest open form is taken as the preview, and it is closed before the asserts so
            ' a failure does not leave it open.
            Dim preview = Application.OpenForms.Cast(Of Form)().Last()
            Dim text = preview.Controls.OfType(Of TextBox)().Single().Text
            preview.Close()
            Assert.Contains("Claim for Company Z", text)
            Assert.Contains("Blood test", text)
            ' 75.5 is 50 + 25.5 in the sum column, and 55.5 is 30 + 25.5 in the albaky column.
            Assert.Contains("75.5", text)
            Assert.Contains("55.5", text)
        End Using
    End Sub
End Class
