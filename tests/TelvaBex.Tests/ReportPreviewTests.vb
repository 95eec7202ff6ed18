' Two report checks. The cancer registry preview built from section rows shows each section and
' marks a blank body. The report window hides its publishing commands once its scope function
' returns False.
Imports System.Windows.Forms
Imports TelvaBex

Public Class ReportPreviewTests
    <Fact>
    Public Sub CancerRegistryPreviewShowsItsSectionsWithBlankBodiesMarked()
        Dim sections As New DataTable()
        sections.Columns.Add("SectionTitle", GetType(String))
        sections.Columns.Add("SectionBody", GetType(String))
        sections.Rows.Add("Histology", "Adenocarcinoma")
        ' A body of a single space counts as blank and must print as "Not documented".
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

Public Class ReportPublicationScopeTests
    <Fact>
    Public Sub ReportPreviewHidesPublishingOnceItsScopeNoLongerHolds()
        Dim current As Boolean = True
        Using report As New FrmReport(), printing As New DevExpress.XtraPrinting.PrintingSystem()
            report.Controls.OfType(Of DevExpress.XtraPrinting.Preview.DocumentViewer)().Single().DocumentSource = printing
            ' The scope is a function, so setting current to False takes effect only when
            ' RefreshConsultationCommandState reads it again.
            report.PublicationScope = Function() current
            Assert.Equal(DevExpress.XtraPrinting.CommandVisibility.All, printing.GetCommandVisibility(DevExpress.XtraPrinting.PrintingSystemCommand.Print))
            current = False
            report.RefreshConsultationCommandState()
            ' Before the refresh, Print had visibility All. Afterwards, ExportFile must have
            ' visibility None.
            Assert.Equal(DevExpress.XtraPrinting.CommandVisibility.None, printing.GetCommandVisibility(DevExpress.XtraPrinting.PrintingSystemCommand.ExportFile))
        End Using
    End Sub
End Class
