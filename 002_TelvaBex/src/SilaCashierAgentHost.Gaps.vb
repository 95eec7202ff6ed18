Partial Friend NotInheritable Class SilaCashierAgentHost

    ''' <summary>
    ''' Prints a PDF on the named printer (already resolved by ResolvePrinter) the given number of
    ''' times; the caller runs it on the print thread.
    ''' </summary>
    Private Shared Sub PrintPdf(pdf As Byte(), printer As String, copies As Integer)
        Using stream As New IO.MemoryStream(pdf), processor As New DevExpress.Pdf.PdfDocumentProcessor()
            processor.LoadDocument(stream)
            Dim settings As New DevExpress.Pdf.PdfPrinterSettings()
            settings.Settings.PrinterName = printer
            settings.Settings.Copies = CShort(Math.Max(1, Math.Min(10, copies)))
            processor.Print(settings)
        End Using
    End Sub
End Class
