' Writes a document source to a PDF file, trying in order a report, a printable component link, a
' printing system, and finally the viewer's printing system. Reports and links build their
' document first. Every path requires at least one page before exporting, and a file that exists
' and is non-empty afterwards. Each failure throws InvalidOperationException with a code string as
' its message.
Option Strict On
Option Explicit On

Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports System.IO

Public NotInheritable Class VelratoWhatsAppDevExpressPdfExporter
    Private Sub New()
    End Sub

    Public Shared Sub Export(documentSource As Object, viewerPrintingSystem As PrintingSystemBase, outputPath As String)
        If String.IsNullOrWhiteSpace(outputPath) Then Throw New ArgumentException("An output path is required.", NameOf(outputPath))

        Dim report = TryCast(documentSource, XtraReport)
        If report IsNot Nothing Then
            ' This runs before CreateDocument so that whatever it prepares on the report is in
            ' place when the pages are generated.
            VelratoNumberDisplayHooks.PrepareBound(report)
            report.CreateDocument()
            EnsurePages(report.PrintingSystem)
            ' Passing a typed Nothing picks the overload that takes PdfExportOptions, without
            ' supplying any options.
            report.ExportToPdf(outputPath, CType(Nothing, PdfExportOptions))
            EnsureFile(outputPath)
            Return
        End If

        Dim link = TryCast(documentSource, PrintableComponentLink)
        If link IsNot Nothing Then
            CType(link, LinkBase).CreateDocument()
            Dim linkPrinting = link.PrintingSystem
            EnsurePages(linkPrinting)
            linkPrinting.ExportToPdf(outputPath)
            EnsureFile(outputPath)
            Return
        End If

        ' A printing-system source is exported as it stands, without CreateDocument, so it must
        ' already contain pages.
        Dim printing = TryCast(documentSource, PrintingSystemBase)
        If printing IsNot Nothing Then
            ExportPrintingSystem(printing, outputPath)
            Return
        End If

        ' The viewer's printing system is used only when the source matches none of the types
        ' above, which includes a Nothing source.
        If viewerPrintingSystem IsNot Nothing Then
            ExportPrintingSystem(viewerPrintingSystem, outputPath)
            Return
        End If

        Throw New InvalidOperationException("WA_REPORT_PDF_UNSUPPORTED")
    End Sub

    Private Shared Sub ExportPrintingSystem(printingSystem As PrintingSystemBase, outputPath As String)
        EnsurePages(printingSystem)
        printingSystem.ExportToPdf(outputPath)
        EnsureFile(outputPath)
    End Sub

    Private Shared Sub EnsurePages(printingSystem As PrintingSystemBase)
        ' A missing printing system or document counts the same as zero pages.
        If printingSystem Is Nothing OrElse printingSystem.Document Is Nothing OrElse printingSystem.Document.PageCount <= 0 Then
            Throw New InvalidOperationException("WA_REPORT_PDF_NO_PAGES")
        End If
    End Sub

    Private Shared Sub EnsureFile(outputPath As String)
        ' A zero-byte file is treated as a failed export, just like a missing one.
        If Not File.Exists(outputPath) OrElse New FileInfo(outputPath).Length <= 0 Then
            Throw New InvalidOperationException("WA_REPORT_PDF_EMPTY")
        End If
    End Sub
End Class
