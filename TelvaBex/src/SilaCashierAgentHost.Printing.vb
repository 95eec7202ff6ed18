Imports Newtonsoft.Json.Linq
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

    ''' <summary>
    ''' The kitchen and bar tickets the cashier page built for an offline sale: the objects of the
    ''' payload's "kitchen_blocks" array, each naming its printer under printer.name. A payload
    ''' without blocks has none.
    ''' </summary>
    Private Shared Function KitchenBlocks(payload As JObject) As List(Of JObject)
        Dim blocks = TryCast(payload?("kitchen_blocks"), JArray)
        If blocks Is Nothing Then Return New List(Of JObject)()
        Return blocks.OfType(Of JObject)().ToList()
    End Function

    ''' <summary>
    ''' Prints one block as the desk prints a grouped order ticket (RptTalabia_Group): its lines
    ''' (item_name, note, quantity, unit_name) with the order number, note and user; a "bar" block
    ''' takes the bar heading and note. In test mode the ticket is rendered but not sent.
    ''' </summary>
    Private Shared Sub PrintKitchenBlock(block As JObject, printer As String)
        Dim lines = TryCast(block("lines"), JArray)
        If lines Is Nothing OrElse lines.Count = 0 Then Throw New AgentFailure(400, "AGENT_INVALID")
        Dim data As New DataTable("FatroaDT")
        For Each columnName As String In {"ItemName", "ItemAledafat", "UnitName", "FatoraTalabyaType", "TalabyaID", "FatoraNote"}
            data.Columns.Add(columnName, GetType(String))
        Next
        data.Columns.Add("FatoraKmia", GetType(Decimal))
        data.Columns.Add("DocumentDate", GetType(DateTime))
        data.Columns.Add("SaveTime", GetType(TimeSpan))
        Dim printedAt = DateTime.Now
        Dim note = TextOf(block("note")).Trim()
        For Each line In lines.OfType(Of JObject)()
            data.Rows.Add(TextOf(line("item_name")), TextOf(line("note")), TextOf(line("unit_name")), "",
                          TextOf(block("ref")), note, DecOf(line("quantity")), printedAt.Date, printedAt.TimeOfDay)
        Next
        Using rpt As New RptTalabia_Group()
            If String.Equals(TextOf(block("role")), "bar", StringComparison.OrdinalIgnoreCase) Then
                rpt.XrLabelTalabya.Visible = False
                rpt.XrLabelBar.Visible = True
                rpt.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
                rpt.Parameters("BarNote").Value = TextOf(block("bar_note"))
            End If
            rpt.Parameters("FatoraNote").Value = note
            rpt.Parameters("UserName").Value = TextOf(block("user"))
            rpt.DataSource = data
            rpt.PrintingSystem.ShowPrintStatusDialog = False
            rpt.CreateDocument()
            If Not _testMode Then rpt.Print(printer)
        End Using
    End Sub
End Class
