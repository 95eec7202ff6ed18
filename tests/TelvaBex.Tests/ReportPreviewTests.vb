Imports System.Windows.Forms
Imports TelvaBex

Public Class ReportPreviewTests
    <Fact>
    Public Sub CancerRegistryPreviewShowsItsSectionsWithBlankBodiesMarked()
        Dim sections As New DataTable()
        sections.Columns.Add("SectionTitle", GetType(String))
        sections.Columns.Add("SectionBody", GetType(String))
        sections.Rows.Add("Histology", "Adenocarcinoma")
        sections.Rows.Add("Staging", " ")
        Using report As New RptCancerRegistry()
            report.ConfigureReport(sections, "Patient 7", "Registry form")
            report.ShowPreview()
            Dim preview = Application.OpenForms.Cast(Of Form)().Last()
            Dim text = preview.Controls.OfType(Of TextBox)().Single().Text
            preview.Close()
            Assert.Contains("Adenocarcinoma", text)
            Assert.Contains("Staging", text)
            Assert.Contains("Not documented", text)
        End Using
    End Sub
End Class
