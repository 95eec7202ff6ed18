' Prints sales invoices, collection/payment receipts and kitchen tickets while the agent is
' offline, building each one only from the cached snapshot (books, settings, company, user,
' accounts, items, printer aliases) and the queued item's JSON payload. For a receipt or invoice,
' PrintOfflineReceipt copies the snapshot under _gate and then calls RenderOffline on the print
' thread. RenderOffline picks BuildOfflineReceipt or BuildOfflineInvoice by item kind, and
' BuildOfflineInvoice gets its line rows and totals from BuildInvoiceTable. PrintOfflineKitchen
' maps each kitchen block to a printer through KitchenAlias and reports printed, failed and
' skipped counts. Both entry points return failures as error codes rather than throwing.
Imports System.IO
Imports System.Text
Imports DevExpress.Drawing.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json.Linq

Partial Friend NotInheritable Class SilaCashierAgentHost

    ''' <summary>
    ''' When set, receipts and invoices are exported to a PDF under Root instead of being printed.
    ''' Kitchen tickets still print, and the blocks that printed are also written to a JSON file.
    ''' </summary>
    Private Shared _testMode As Boolean
    ''' <summary>
    ''' Always read under _gate. Both print paths copy the reference into a local first and fail
    ''' with 409 AGENT_SNAPSHOT_MISSING while it is Nothing.
    ''' </summary>
    Private Shared _snapshot As JObject

    ''' <summary>طباعة فاتورة/إيصال من المسار المحلى — يبنى التقرير من لقطة السناب ثم يطبعه.</summary>
    Private Shared Function PrintOfflineReceipt(item As QueueItem, spec As JObject) As String
        ' Returns an empty string on success; otherwise returns the AgentFailure code, or
        ' AGENT_PRINT_FAILED for any other exception.
        Try
            Dim snap As JObject
            ' Taking a local copy means a later reassignment of _snapshot does not switch
            ' snapshots halfway through building this document.
            SyncLock _gate : snap = _snapshot : End SyncLock
            If snap Is Nothing Then Throw New AgentFailure(409, "AGENT_SNAPSHOT_MISSING")
            Dim printer = ResolvePrinter(TextOf(spec("printer")), True)
            ' Copies are clamped to 1..10. A missing or zero value gives 1, and 25 gives 10.
            Dim copies = CInt(Math.Max(1L, Math.Min(10L, LongOf(spec("copies")))))
            Dim payload = DirectCast(ParseToken(item.PayloadJson), JObject)
            ' An empty target means print. In test mode the PDF is named from the item's Ref, so a
            ' repeated Ref overwrites the earlier file.
            Dim exportTarget = If(_testMode, Path.Combine(Root, "offline-" & item.Ref & ".pdf"), String.Empty)
            OnPrintThread(Sub() RenderOffline(item, payload, snap, printer, copies, exportTarget))
            ' The drawer opens only after rendering has returned, and its failure is only logged,
            ' so the receipt still reports success.
            If BoolOf(spec("openDrawer")) Then
                Try
                    OpenDrawer(printer)
                Catch ex As Exception
                    Log("DRAWER_FAILED " & ex.GetType().Name)
                End Try
            End If
            Log("OFFLINE_PRINTED kind=" & item.Kind & " copies=" & copies.ToString(Globalization.CultureInfo.InvariantCulture))
            Return String.Empty
        Catch f As AgentFailure
            Log("OFFLINE_PRINT_FAILED " & f.Code)
            Return f.Code
        Catch ex As Exception
            Log("OFFLINE_PRINT_FAILED " & ex.GetType().Name)
            Return "AGENT_PRINT_FAILED"
        End Try
    End Function

    ''' <summary>
    ''' Runs inside OnPrintThread. It owns the temporary logo file and the report for the duration
    ''' of one print or export.
    ''' </summary>
    Private Shared Sub RenderOffline(item As QueueItem, payload As JObject, snapshot As JObject, printer As String, copies As Integer, exportTarget As String)
        ' اللوجو يُكتب ملفًا مؤقتًا ويُحذف بعد الطباعة.
        Dim logoFile As String = WriteLogoFile(snapshot)
        Try
            ' Only the kind "receipt.collection" uses the receipt template; every other kind,
            ' returns included, is built as an invoice.
            Dim report As XtraReport = If(item.Kind = "receipt.collection",
                DirectCast(BuildOfflineReceipt(item, payload, snapshot, logoFile), XtraReport),
                DirectCast(BuildOfflineInvoice(item, payload, snapshot, logoFile), XtraReport))
            ' Disposing the report at the end of Using releases its printing system once all
            ' copies or the export are done.
            Using report
                ' Both dialogs are turned off so an unattended print does not stop to show a
                ' status window or a margins prompt.
                report.PrintingSystem.ShowPrintStatusDialog = False
                report.PrintingSystem.ShowMarginsWarning = False
                VelratoNumberDisplayHooks.PrepareBound(report)
                ' Number display hooks are attached before CreateDocument so the generated pages
                ' already use them; export and print both reuse this one document.
                report.CreateDocument()
                ' Export replaces printing completely, so the copies count is ignored in test
                ' mode.
                If exportTarget.Length > 0 Then
                    report.ExportToPdf(exportTarget)
                    Return
                End If
                ' Each copy is a separate Print call on the same created document.
                For i = 1 To copies
                    report.Print(printer)
                Next
            End Using
        Finally
            ' Runs even if building or printing threw. A failed delete is swallowed so it cannot
            ' hide the print result.
            If logoFile.Length > 0 Then
                Try : File.Delete(logoFile) : Catch : End Try
            End If
        End Try
    End Sub

    ''' <summary>بناء تقرير فاتورة المبيعات والمرتجع من لقطة السناب.</summary>
    Friend Shared Function BuildOfflineInvoice(item As QueueItem, payload As JObject, snapshot As JObject,
        logoFile As String) As XtraReport
        ' The payload's sheet_id picks the book (document type) in the snapshot; an unknown id
        ' fails with 409 AGENT_BOOK_MISSING.
        Dim docTypeId = LongOf(payload("sheet_id"))
        Dim book = FindById(snapshot("books"), docTypeId)
        If book Is Nothing Then Throw New AgentFailure(409, "AGENT_BOOK_MISSING")
        Dim settings = ObjectOf(snapshot("settings"))
        Dim company = ObjectOf(snapshot("company"))
        Dim user = ObjectOf(snapshot("user"))
        Dim docType = LongOf(book("documentType"))
        Dim paperKind = DecOf(settings("paperType"))
        ' A positive settings paperType is shifted down by one, but the book's value is used as
        ' is. For example, settings 3 gives 2 (thermal), settings 2 gives 1 (A5), and settings 0
        ' falls back to the book's value.
        Dim printedPaperKind = If(paperKind > 0, paperKind - 1, DecOf(book("paperType")))
        ' These three flags are on when either the global settings or the book sets them to 1.
        Dim showAlbaad = DecOf(settings("showAlbaad")) = 1 OrElse DecOf(book("showAlbaad")) = 1
        Dim outBarcode = DecOf(settings("chFatoraBarcode")) = 1 OrElse DecOf(book("chFatoraBarcode")) = 1
        Dim resturant = DecOf(settings("resturant")) = 1 OrElse DecOf(book("resturant")) = 1
        Dim sheetName = TextOf(book("name"))
        Dim paySheetNote = TextOf(book("bottomNote"))
        Dim account = FindById(snapshot("accounts"), LongOf(payload("account_id")))
        Dim accountName = AccountDisplayName(account)
        Dim currName = CurrencyName(snapshot, LongOf(payload("currency_id")))
        Dim fatoraNote = TextOf(payload("note")).Trim()
        Dim totalSum As Decimal, sumTotal As Decimal
        ' BuildInvoiceTable returns the total quantity in totalSum and the net amount after the
        ' invoice discount in sumTotal through ByRef.
        Dim data = BuildInvoiceTable(item, payload, snapshot, docTypeId, totalSum, sumTotal)
        ' The quantity is formatted with three decimals in the current culture; 3 prints as
        ' "3.000" under en-US.
        Dim pieces = totalSum.ToString("n3", Globalization.CultureInfo.CurrentCulture)
        Dim userName = TextOf(user("name"))

        ' الورق الحرارى له قالب مستقل.
        If printedPaperKind = 2 Then
            Dim receipt As New RptFatoraReceipt()
            ApplySnapshotLayout(receipt, book, "RptFatoraReceipt")
            ' Hiding the QR removes the whole page header and the barcode label, and shrinks the
            ' page footer to a fixed 145 units.
            If DecOf(settings("hideFatoraQR")) = 1 Then
                Dim headerBand = receipt.Bands(BandKind.PageHeader)
                If headerBand IsNot Nothing Then headerBand.Visible = False
                ReportVisible(receipt, "BarCode_label", False)
                Dim footerBand = receipt.Bands(BandKind.PageFooter)
                If footerBand IsNot Nothing Then footerBand.HeightF = 145.0F
            End If
            receipt.DataSource = data
            Dim logoPicture = TryCast(receipt.FindControl("Logo", True), XRPictureBox)
            If logoPicture IsNot Nothing Then logoPicture.ImageUrl = logoFile
            ReportParam(receipt, "FatoraTitel", TextOf(company("title")))
            ReportParam(receipt, "Note", If(paySheetNote <> "", paySheetNote, TextOf(company("note"))))
            ReportParam(receipt, "Adress", TextOf(company("address")))
            ReportParam(receipt, "ReportTitel", sheetName & " رقـم : ")
            ReportParam(receipt, "FatoraID", item.Ref)
            ReportParam(receipt, "UserName", userName)
            ' فى المطعم: الملاحظة الفارغة تأخذ اسم الحساب.
            If resturant AndAlso fatoraNote = "" AndAlso account IsNot Nothing Then fatoraNote = TextOf(account("name")).Trim()
            ReportParam(receipt, "FatoraNote", fatoraNote)
            ReportParam(receipt, "FatoraPCs", pieces)
            ReportParam(receipt, "TreeName", accountName)
            ReportParam(receipt, "LblTreeMelsavel", "")
            ReportParam(receipt, "FatoraInfo", "")
            ' With no matching account, the account info block is hidden rather than showing empty
            ' fields.
            If account Is Nothing Then ReportVisible(receipt, "XrHesabInfo", False)
            Return receipt
        End If

        ' The same flag picks both the template class and the layout name that ApplySnapshotLayout
        ' looks up.
        Dim reportTitle = If(showAlbaad, "RptFatora_Cysarex", "RptFatora")
        Dim report As XtraReport
        If Not showAlbaad Then
            report = New RptFatora()
        Else
            report = New RptFatora_Cysarex()
        End If
        ApplySnapshotLayout(report, book, reportTitle)
        report.DataSource = data
        ApplyCompany(report, company, paySheetNote, logoFile)
        Dim userSing = TextOf(book("documentSing"))
        ReportParam(report, "DocumentSing", userSing)
        ' When the book has a signature text, the signature image is cleared and the signature
        ' label hidden.
        If userSing <> "" Then
            Dim singImage = TryCast(report.FindControl("UserSingImage", True), XRPictureBox)
            If singImage IsNot Nothing Then singImage.ImageUrl = ""
            ReportVisible(report, "XrLabelUserSing", False)
        End If
        ReportParam(report, "ReportTitel", sheetName)
        ReportParam(report, "UserName", userName)
        ' The paid/unpaid label is shown only for document types 1, 2, 3, 4 and 13. A payment mode
        ' other than "credit" or "cash" leaves it empty.
        If docType = 1 OrElse docType = 2 OrElse docType = 3 OrElse docType = 4 OrElse docType = 13 Then
            Dim paymentMode = TextOf(ObjectOf(payload("payment"))("mode")).Trim().ToLowerInvariant()
            ReportParam(report, "FatoraType", If(paymentMode = "credit", "غير خالص",
                If(paymentMode = "cash", "خالص", "")))
        End If
        ReportParam(report, "TreeName", accountName)
        ReportParam(report, "FatoraNote", fatoraNote)
        ReportParam(report, "FatoraPCs", pieces)
        ReportParam(report, "CharTotal", AmountWords(sumTotal, currName))
        ReportParam(report, "LblTreeMelsavel", "")
        ' عمود رقم الصنف يعرض الباركود بدلًا منه.
        If outBarcode AndAlso Not showAlbaad Then
            Dim barcodeCell = TryCast(report.FindControl("XrTableCellItemID", True), XRTableCell)
            Dim itemIdCell = TryCast(report.FindControl("XrItemID", True), XRTableCell)
            If barcodeCell IsNot Nothing AndAlso itemIdCell IsNot Nothing Then
                barcodeCell.Text = "الباركود"
                itemIdCell.ExpressionBindings.Clear()
                itemIdCell.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[DefultItemBarcode]"))
            End If
        End If
        ' بدون عرض السعر والمجموع: الفاتورة تُطبع إذن صرف/استلام.
        If user("showSarPay") IsNot Nothing AndAlso user("showSarPay").Type <> JTokenType.Null AndAlso
            Not BoolOf(user("showSarPay")) Then
            ' This block runs only when showSarPay is present, non-null and false; a missing or
            ' null flag keeps prices. It turns the invoice into an issue or receipt voucher by
            ' prefixing the title, hiding the totals table and blanking the price and sum cells.
            Dim titlePrefix = ""
            ' Types 1, 4, 5, 17 and 14 get the issue prefix and 2, 3 and 6 the receipt prefix; any
            ' other type keeps the plain book name.
            If docType = 1 OrElse docType = 4 OrElse docType = 5 OrElse docType = 17 OrElse docType = 14 Then
                titlePrefix = "إذن صـرف - "
            ElseIf docType = 2 OrElse docType = 3 OrElse docType = 6 Then
                titlePrefix = "إذن استلام - "
            End If
            ReportParam(report, "ReportTitel", titlePrefix & sheetName)
            ReportVisible(report, "XrTableTotal", False)
            ReportText(report, "XrTableSar", "ملاحظــات")
            ReportText(report, "XrTableSum", "الجــرد")
            ReportFormat(report, "XrSar", " ")
            ReportFormat(report, "XrSum", " ")
        End If
        ' The Snap carries the account, note, quantity, net total, store and currency that
        ' SilaWebPrints uses to build the tree-info and extra-info text.
        Dim snap As New SilaWebPrints.Snap With {.TreeName = accountName,
            .TreeOnlyName = If(account Is Nothing, "", TextOf(account("name"))),
            .MobileNo = If(account Is Nothing, "", TextOf(account("mobile"))),
            .FatoraNote = fatoraNote, .FatoraPCs = pieces, .CurrFatoraAlsafy = sumTotal,
            .StoreName = StoreName(snapshot, payload, book), .CurrName = currName}
        ' BuildTreeInfo takes a DataRow, so a one-row table holds just the system type from
        ' settings.
        Dim sysTable As New DataTable("Prog")
        sysTable.Columns.Add("SystemType", GetType(Decimal))
        sysTable.Rows.Add(DecOf(settings("systemType")))
        ReportParam(report, "TreeInfo", SilaWebPrints.BuildTreeInfo(snap, currName, "", sysTable.Rows(0), docType, False) _
            & SilaWebPrints.BuildExtraInfo(snap))
        ' Only paper kind 1 changes the page size; any other value keeps the template's own paper.
        If printedPaperKind = 1 Then report.PaperKind = DXPaperKind.A5
        Return report
    End Function

    ''' <summary>بناء تقرير إيصال التحصيل والصرف بقالب RptEsal من لقطة السناب.</summary>
    Friend Shared Function BuildOfflineReceipt(item As QueueItem, payload As JObject, snapshot As JObject,
        logoFile As String) As XtraReport
        ' The same book lookup and 409 failure as the invoice path apply here.
        Dim docTypeId = LongOf(payload("sheet_id"))
        Dim book = FindById(snapshot("books"), docTypeId)
        If book Is Nothing Then Throw New AgentFailure(409, "AGENT_BOOK_MISSING")
        Dim settings = ObjectOf(snapshot("settings"))
        Dim company = ObjectOf(snapshot("company"))
        Dim user = ObjectOf(snapshot("user"))
        Dim docType = LongOf(book("documentType"))
        Dim account = FindById(snapshot("accounts"), LongOf(payload("account_id")))
        ' الخزنة من الحمولة، وإلا فخزنة المستخدم.
        Dim cashboxId = LongOf(payload("cashbox_id"))
        ' A zero or missing payload cashbox_id falls back to the user's cashbox; if both are zero,
        ' the lookup finds no account.
        If cashboxId = 0L Then cashboxId = LongOf(user("cashboxId"))
        Dim cashboxAccount = FindById(snapshot("accounts"), cashboxId)
        ' Only the text before the first hyphen is kept. A name such as "X - Y" becomes "X", and a
        ' name with no hyphen is kept whole.
        Dim currName = CurrencyName(snapshot, LongOf(payload("currency_id"))).Split("-"c)(0).Trim()
        Dim amount = DecOf(payload("amount"))
        ' The capture time is shown in local time, split into a date column and a time column
        ' without fractions of a second.
        Dim local As DateTime = item.CapturedUtc.ToLocalTime()
        ' The table name and column names are the ones RptEsal binds to. EsalID, QaidID and
        ' FatoraID are created but left null in the single row.
        Dim data As New DataTable("FatroaDT")
        For Each keyName In {"EsalID", "QaidID", "FatoraID", "DocumentType"}
            data.Columns.Add(keyName, GetType(Long))
        Next
        data.Columns.Add("DocumentNo", GetType(String))
        data.Columns.Add("DocumentDate", GetType(DateTime))
        data.Columns.Add("SaveTime", GetType(TimeSpan))
        data.Columns.Add("CurrEsalAlQema", GetType(Decimal))
        data.Columns.Add("CurrEsalAlkhasm", GetType(Decimal))
        data.Columns.Add("EsalNote", GetType(String))
        data.Columns.Add("TreeName_da", GetType(String))
        data.Columns.Add("TreeName_ma", GetType(String))
        Dim fatora = data.NewRow()
        fatora("DocumentType") = docTypeId
        fatora("DocumentNo") = item.Ref
        fatora("DocumentDate") = local.Date
        fatora("SaveTime") = New TimeSpan(local.Hour, local.Minute, local.Second)
        fatora("CurrEsalAlQema") = amount
        fatora("CurrEsalAlkhasm") = DecOf(payload("discount"))
        fatora("EsalNote") = TextOf(payload("note")).Trim()
        fatora("TreeName_da") = AccountDisplayName(account)
        fatora("TreeName_ma") = AccountDisplayName(cashboxAccount)
        data.Rows.Add(fatora)

        Dim esal As New RptEsal()
        ApplySnapshotLayout(esal, book, "RptEsal")
        esal.DataSource = data
        ApplyCompany(esal, company, "", logoFile)
        ReportParam(esal, "ReportTitel", TextOf(book("name")) & " - " & currName)
        ReportParam(esal, "UserName", TextOf(user("name")))
        ' For types 8 and 12 the customer account comes first and the cashbox second; type 9
        ' reverses them. Other types set neither parameter.
        If docType = 8 OrElse docType = 12 Then
            ReportParam(esal, "TreeName", AccountDisplayName(account))
            ReportParam(esal, "TreeName2", AccountDisplayName(cashboxAccount))
        ElseIf docType = 9 Then
            ReportParam(esal, "TreeName", AccountDisplayName(cashboxAccount))
            ReportParam(esal, "TreeName2", AccountDisplayName(account))
        End If
        ReportParam(esal, "CharTotal", AmountWords(amount, currName))
        ReportParam(esal, "LblTreeMelsavel", "")
        ' The signature caption is added only for the same three types.
        If docType = 8 OrElse docType = 12 OrElse docType = 9 Then
            ReportParam(esal, "Sig", "اسم المستلم والتوقيع")
        End If
        ' Unlike the invoice, this reads only the settings value. paperType 2 gives landscape A5
        ' with 20-unit side margins, and there is no fallback to the book's paper type.
        If DecOf(settings("paperType")) - 1 = 1 Then
            esal.PaperKind = DXPaperKind.A5
            esal.Landscape = True
            esal.Margins.Right = 20
            esal.Margins.Left = 20
        End If
        Return esal
    End Function

    ''' <summary>جدول سطور الفاتورة بأسماء الأعمدة التى تعتمدها قوالب الفاتورة.</summary>
    Private Shared Function BuildInvoiceTable(item As QueueItem, payload As JObject, snapshot As JObject,
        sheetId As Long, ByRef pieces As Decimal, ByRef alsafy As Decimal) As DataTable
        ' The table and column names must match what the invoice templates bind to, including the
        ' spelling of FatroaDT.
        Dim data As New DataTable("FatroaDT")
        For Each keyName In {"ItemID", "DocumentType", "FatoraID", "QaidID"}
            data.Columns.Add(keyName, GetType(Long))
        Next
        For Each keyName In {"ItemName", "DefultItemBarcode", "UnitName", "ItemAledafat", "DocumentNo", "FatoraTalabyaType"}
            data.Columns.Add(keyName, GetType(String))
        Next
        For Each keyName In {"FatoraKmia", "Sar", "CurrSar", "Sum", "Aladad", "Alard", "Altol",
            "CurrFatoraTotal", "CurrFatoraAlkhasm", "CurrFatoraAlsafy"}
            data.Columns.Add(keyName, GetType(Decimal))
        Next
        data.Columns.Add("DocumentDate", GetType(DateTime))
        data.Columns.Add("SaveTime", GetType(TimeSpan))
        ' رقم السطر فى الحمولة.
        data.Columns.Add("PayloadLine", GetType(Long))

        Dim lines = TryCast(payload("lines"), JArray)
        ' A missing or empty lines array fails with 400 AGENT_INVALID. Entries that are not
        ' objects are skipped later, so an array of only such entries yields an empty table.
        If lines Is Nothing OrElse lines.Count = 0 Then Throw New AgentFailure(400, "AGENT_INVALID")
        Dim showTotal As Decimal = 0
        pieces = 0
        Dim rows = New List(Of DataRow)
        Dim nameFixes = PrintNames(item)
        ' The index advances before the non-object check, so skipped entries still use up a
        ' position and PayloadLine stays aligned with the payload.
        Dim index As Integer = -1
        For Each entry In lines
            index += 1
            Dim line = TryCast(entry, JObject)
            If line Is Nothing Then Continue For
            Dim itemId = LongOf(line("item_id"))
            Dim stockItem = FindById(snapshot("items"), itemId)
            Dim unit = If(stockItem Is Nothing, Nothing, FindById(stockItem("units"), LongOf(line("unit_id"))))
            Dim quantity = DecOf(line("quantity"))
            Dim price = DecOf(line("price"))
            ' Line total is quantity × price − line_discount. For example, 2 × 5 with a discount
            ' of 1 gives 9.
            Dim total = quantity * price - DecOf(line("line_discount"))
            Dim row = data.NewRow()
            Dim fixed As PendingLineName = Nothing
            ' Saved name fixes are consulted only for items missing from the snapshot.
            If stockItem Is Nothing Then nameFixes.TryGetValue(index, fixed)
            row("ItemID") = itemId
            row("PayloadLine") = index
            ' The name comes from the snapshot item first, then from the fix for this index, then
            ' from the payload's item_name.
            row("ItemName") = If(stockItem IsNot Nothing, TextOf(stockItem("name")),
                If(fixed IsNot Nothing, fixed.ItemName, TextOf(line("item_name"))))
            row("DefultItemBarcode") = If(stockItem Is Nothing, "", TextOf(stockItem("barcode")))
            ' A unit is looked up only on a found item. Otherwise a non-empty fixed unit name is
            ' used, then the payload's unit_name.
            row("UnitName") = If(unit IsNot Nothing, TextOf(unit("name")),
                If(fixed IsNot Nothing AndAlso fixed.UnitName.Length > 0, fixed.UnitName, TextOf(line("unit_name"))))
            row("ItemAledafat") = ""
            row("FatoraKmia") = quantity
            row("Sar") = price
            row("CurrSar") = price
            row("Sum") = total
            rows.Add(row)
            showTotal += total
            pieces += quantity
        Next
        Dim discount = DecOf(payload("discount"))
        ' The net amount is the sum of line totals minus the invoice discount. With lines of 9 and
        ' 3 and a discount of 2, showTotal is 12, alsafy is 10, and pieces is the summed quantity.
        alsafy = showTotal - discount
        Dim local As DateTime = item.CapturedUtc.ToLocalTime()
        ' Rows are added only after the loop because every row repeats the invoice totals, which
        ' are known only once all lines are summed.
        For Each row In rows
            row("DocumentType") = sheetId
            row("DocumentNo") = item.Ref
            row("FatoraTalabyaType") = ""
            row("CurrFatoraTotal") = showTotal
            row("CurrFatoraAlkhasm") = discount
            row("CurrFatoraAlsafy") = alsafy
            row("DocumentDate") = local.Date
            row("SaveTime") = New TimeSpan(local.Hour, local.Minute, local.Second)
            data.Rows.Add(row)
        Next
        Return data
    End Function

    ' طباعة المطبخ من المسار المحلى: كل بلوك يُطبع على طابعته، والنتيجة تُعاد للكاشير.
    Private Shared Function PrintOfflineKitchen(item As QueueItem) As JObject
        ' The result starts as failed with zero counts, so an exception before printing returns
        ' that state with only the code filled in.
        Dim result As New JObject From {
            {"status", "failed"}, {"printed", 0}, {"failed", 0}, {"code", JValue.CreateNull()}}
        Try
            Dim snap As JObject
            SyncLock _gate : snap = _snapshot : End SyncLock
            If snap Is Nothing Then Throw New AgentFailure(409, "AGENT_SNAPSHOT_MISSING")
            Dim payload = DirectCast(ParseToken(item.PayloadJson), JObject)
            ' printerAliases maps kitchen printer names from the payload to local printer names.
            Dim aliases = ObjectOf(snap("printerAliases"))
            Dim printed As Integer = 0, failed As Integer = 0
            Dim failCode = String.Empty, skipCode = String.Empty
            Dim ticket As New JArray
            ' The counters and codes are captured by the lambda and read after OnPrintThread
            ' returns, so the result relies on the blocks having run by then.
            OnPrintThread(Sub()
                              For Each block In KitchenBlocks(payload)
                                  Dim silaName = TextOf(block.SelectToken("printer.name"))
                                  Dim sourcePrinter = KitchenAlias(aliases, silaName)
                                  ' A block with no printer name is not counted as printed or
                                  ' failed; it only records the skip code.
                                  If sourcePrinter.Length = 0 Then skipCode = "AGENT_PRINTER_MISSING" : Continue For
                                  Dim targetPrinter As String
                                  Try
                                      ' The resolve failure is counted per block, and the loop
                                      ' moves on so the other kitchen printers still print.
                                      targetPrinter = ResolvePrinter(sourcePrinter, False)
                                  Catch f As AgentFailure
                                      failCode = f.Code
                                      failed += 1
                                      Continue For
                                  End Try
                                  Try
                                      PrintKitchenBlock(block, targetPrinter)
                                      printed += 1
                                      ' Only blocks that printed are added to the ticket that test
                                      ' mode writes out.
                                      ticket.Add(block)
                                  Catch f As AgentFailure
                                      failCode = f.Code
                                      failed += 1
                                  Catch
                                      failCode = "AGENT_PRINT_FAILED"
                                      failed += 1
                                  End Try
                              Next
                          End Sub)
            ' The ticket is written as compact JSON in UTF-8 without a byte order mark.
            If _testMode Then File.WriteAllText(Path.Combine(Root, "offline-kitchen-" & item.Ref & ".json"), ticket.ToString(Newtonsoft.Json.Formatting.None), New UTF8Encoding(False))
            result("printed") = printed
            result("failed") = failed
            ' A skip overrides the status even when other blocks printed or failed, and its code
            ' replaces any failure code.
            If skipCode.Length > 0 Then
                result("status") = "skipped"
                result("code") = skipCode
            Else
                ' With no skip, no failures means printed, failures with no successes means
                ' failed, and a mix means partial. The code is only the last failure seen.
                result("status") = If(failed = 0, "printed", If(printed = 0, "failed", "partial"))
                If failCode.Length > 0 Then result("code") = failCode
            End If
            Log("OFFLINE_KITCHEN printed=" & printed.ToString(Globalization.CultureInfo.InvariantCulture) &
                " failed=" & failed.ToString(Globalization.CultureInfo.InvariantCulture) &
                If(skipCode.Length > 0, " skipped=" & skipCode, "") & If(failCode.Length > 0, " code=" & failCode, ""))
        Catch f As AgentFailure
            ' Counts stay zero and the status stays failed for errors outside the per-block
            ' handling, such as a missing snapshot.
            Log("OFFLINE_KITCHEN_FAILED " & f.Code)
            result("code") = f.Code
        Catch ex As Exception
            Log("OFFLINE_KITCHEN_FAILED " & ex.GetType().Name)
            result("code") = "AGENT_PRINT_FAILED"
        End Try
        Return result
    End Function

    ' اسم الطابعة المربوط فى aliases، وإلا فالاسم نفسه.
    Private Shared Function KitchenAlias(aliases As JObject, silaName As String) As String
        ' The key is the trimmed name, with Nothing treated as empty; an empty key makes the
        ' caller skip the block.
        Dim key = (If(silaName, String.Empty)).Trim()
        If aliases IsNot Nothing Then
            For Each prop In aliases.Properties()
                ' The "receipt" entry is never used for kitchen blocks. Names match
                ' case-insensitively after trimming, and a blank alias value is passed over.
                If Not String.Equals(prop.Name.Trim(), "receipt", StringComparison.OrdinalIgnoreCase) AndAlso
                    String.Equals(prop.Name.Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    Dim rebound = TextOf(prop.Value).Trim()
                    If rebound.Length > 0 Then Return rebound
                End If
            Next
        End If
        ' With no usable alias the trimmed name itself is returned. For example, " Grill " with an
        ' alias "grill" → "P2" gives "P2", and without one gives "Grill".
        Return key
    End Function

    ''' <summary>
    ''' Printer names are compared trimmed and case-insensitively, with Nothing treated as an empty
    ''' name.
    ''' </summary>
    Private Shared Function SamePrinter(a As String, b As String) As Boolean
        Return String.Equals((If(a, String.Empty)).Trim(), (If(b, String.Empty)).Trim(),
            StringComparison.OrdinalIgnoreCase)
    End Function

End Class
