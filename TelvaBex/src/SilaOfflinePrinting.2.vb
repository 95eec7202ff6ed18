' Turns a desktop offline snapshot into the agent's JSON snapshot shape, then uses the agent
' host's offline report builders either to render a queued entry as PDF for preview or to print
' it. Render and Print both convert the snapshot, wrap the entry in a QueueItem and parse its
' payload. They then do all report work inside SilaCashierAgentHost.OnPrintThread, around a
' temporary logo file that a Finally block deletes. Before a paper report's document is created,
' its data is rescaled and bound to digit-format hooks; kitchen tickets are reordered when
' grouping is on. Exceptions become result codes through FailureCode, so one failed job leaves
' later jobs running. The shared TestSinkFolder and TestMissingPrinters drive ResolveTarget,
' SendToPrinter and PulseDrawer together.
Imports System.IO
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json.Linq

''' <summary>
''' Renders and prints queued offline entries with the agent's report builders
''' (BuildOfflineInvoice / BuildOfflineReceipt / BuildOfflineKitchen) and its agent
''' snapshot shape. Two phases:
''' - Render : builds the selected paper report and the kitchen tickets as PDF for
'''          queue preview, without sending anything to a printer.
''' - Print  : builds the reports from the queued capture again and sends them to the
'''          resolved printers.</summary>
Public NotInheritable Class SilaOfflinePrinting

    ''' <summary>Test seam: when set, prints are diverted into this folder - every
    ''' printer becomes a PDF file there (plus a drawer-*.bin file for a drawer pulse),
    ''' and printers listed in <see cref="TestMissingPrinters"/> fail with the
    ''' AGENT_PRINTER code. In production this is always empty: real targets come from
    ''' the agent's ResolvePrinter and the drawer is opened through the agent.</summary>
    Public Shared Property TestSinkFolder As String = String.Empty

    ''' <summary>Test seam: printer names treated as missing - diverted prints to these
    ''' fail with the AGENT_PRINTER code instead of writing a file. Matched
    ''' case-insensitively after trimming. Empty in production.</summary>
    Public Shared ReadOnly TestMissingPrinters As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' PulseDrawer writes these bytes as the drawer-*.bin file when the test sink is active; in
    ''' production the drawer is opened through the agent's OpenDrawer and this array is not
    ''' written.
    ''' </summary>
    Private Shared ReadOnly DrawerPulse As Byte() = {27, 112, 0, 25, 250}

    ''' <summary>The agent host's nested failure type, looked up by name so its Code
    ''' field can be read.</summary>
    Private Shared ReadOnly AgentFailureType As Type = GetType(SilaCashierAgentHost).GetNestedType(
        "AgentFailure", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
    ''' <summary>
    ''' Stays Nothing when the nested type is not found; FailureCode checks AgentFailureType before
    ''' it reads this field.
    ''' </summary>
    Private Shared ReadOnly AgentFailureCodeField As Reflection.FieldInfo =
        If(AgentFailureType Is Nothing, Nothing, AgentFailureType.GetField("Code"))

    ''' <summary>
    ''' Only shared members are exposed, so the class cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Converts a desktop snapshot to the agent's existing snapshot shape.</summary>
    Public Shared Function ToAgentSnapshot(snapshot As VelratoOfflineSnapshot) As JObject
        ' A null snapshot fails at once instead of building a partial JObject; Render and Print
        ' check for it before they call here.
        If snapshot Is Nothing Then Throw New ArgumentNullException(NameOf(snapshot))
        Dim agentSnapshot = New JObject()
        ' The version is "desktop-" plus the raw tick count of BuiltUtc in invariant culture, so a
        ' snapshot built at tick 5 gets "desktop-5". Two builds at different times therefore never
        ' share a version string.
        agentSnapshot("version") = "desktop-" & snapshot.BuiltUtc.Ticks.ToString(Globalization.CultureInfo.InvariantCulture)
        agentSnapshot("company") = New JObject From {
            {"title", snapshot.Company.Title},
            {"subtitle", snapshot.Company.SubTitle},
            {"address", snapshot.Company.Address},
            {"title2", snapshot.Company.Title2},
            {"subtitle2", snapshot.Company.SubTitle2},
            {"address2", snapshot.Company.Address2},
            {"note", snapshot.Company.Note},
            {"logoSetting", snapshot.Company.LogoSetting},
            {"logoBase64", snapshot.Company.LogoBase64}
        }
        agentSnapshot("user") = New JObject From {
            {"name", snapshot.User.Name},
            {"cashboxId", snapshot.User.CashBoxId},
            {"showSarPay", snapshot.User.ShowSarPay}
        }
        ' Flags go out as 1 or 0 integers. The key names are the agent snapshot shape:
        ' settings use showAlbaad while books use showCysarex.
        agentSnapshot("settings") = New JObject From {
            {"paperType", snapshot.Settings.GroupPaperType},
            {"showAlbaad", If(snapshot.Settings.ShowAlbaad, 1, 0)},
            {"chFatoraBarcode", If(snapshot.Settings.BarcodeEntry, 1, 0)},
            {"resturant", If(snapshot.Settings.Restaurant, 1, 0)},
            {"hideFatoraQR", If(snapshot.Settings.HideInvoiceQr, 1, 0)},
            {"hideTreeMelsavel", If(snapshot.Settings.HideBalance, 1, 0)},
            {"systemType", snapshot.Settings.SystemType}
        }
        ' Digits stay in their original positions, and an unset entry becomes a JSON null rather
        ' than being dropped. FormatsOf relies on this, since it reads the array by index and
        ' needs exactly six entries.
        Dim digits = New JArray()
        For Each digit In snapshot.Settings.NumberDigits
            If digit.HasValue Then
                digits.Add(digit.Value)
            Else
                digits.Add(JValue.CreateNull())
            End If
        Next
        agentSnapshot("numberDigits") = digits
        Dim systemCurrency = New JObject From {
            {"id", snapshot.Settings.BaseCurrencyId}
        }
        ' When the base currency id has no matching currency, the name falls back to an empty
        ' string instead of failing.
        Dim baseCurrency = snapshot.FindCurrency(snapshot.Settings.BaseCurrencyId)
        systemCurrency("name") = If(baseCurrency IsNot Nothing, baseCurrency.Name, String.Empty)
        agentSnapshot("systemCurrency") = systemCurrency
        Dim currencies = New JArray()
        For Each currency In snapshot.Currencies
            currencies.Add(New JObject From {{"id", currency.Id}, {"name", currency.Name}})
        Next
        agentSnapshot("currencies") = currencies
        Dim stores = New JArray()
        For Each store In snapshot.Stores
            stores.Add(New JObject From {{"id", store.Id}, {"name", store.Name}})
        Next
        agentSnapshot("stores") = stores
        Dim accounts = New JArray()
        For Each account In snapshot.Accounts
            ' Mobiles pass through PrintMobile, which drops one leading zero, so the agent
            ' receives the same form for every account.
            accounts.Add(New JObject From {
                {"id", account.Id},
                {"num", account.Number},
                {"name", account.Name},
                {"mobile", PrintMobile(account.Mobile)}
            })
        Next
        ' Book cash accounts whose id is not already among the snapshot accounts are appended with
        ' an empty mobile. Each id used by a book can then be resolved, and an account found in
        ' both places is listed once.
        For Each cashAccount In snapshot.BookCashAccounts
            If snapshot.FindAccount(cashAccount.AccountId) Is Nothing Then
                accounts.Add(New JObject From {
                    {"id", cashAccount.AccountId},
                    {"num", cashAccount.Number},
                    {"name", cashAccount.Name},
                    {"mobile", String.Empty}
                })
            End If
        Next
        agentSnapshot("accounts") = accounts
        Dim books = New JArray()
        For Each book In snapshot.Books
            ' Each book carries only the layouts whose document type matches it; see BookToAgent.
            books.Add(BookToAgent(book, snapshot.Layouts))
        Next
        agentSnapshot("books") = books
        Dim items = New JArray()
        ' Items keep their units and a printers object. LinePrinters reads kitchen and bar from
        ' that object for repeat slips, and CategoryOfSlip reads categoryId for ticket sorting.
        For Each item In snapshot.Items
            Dim agentUnits = New JArray()
            For Each unit In item.Units
                agentUnits.Add(New JObject From {{"id", unit.UnitId}, {"name", unit.Name}})
            Next
            items.Add(New JObject From {
                {"id", item.Id}, {"name", item.Name}, {"barcode", item.DefaultBarcode},
                {"units", agentUnits},
                {"printers", New JObject From {{"kitchen", item.KitchenPrinter}, {"bar", item.BarPrinter}, {"categoryId", item.CategoryId}, {"categoryPath", item.CategoryPath}}}
            })
        Next
        agentSnapshot("items") = items
        ' groupTickets here decides whether OrderTicketsLikeProduct reorders kitchen slips in both
        ' Render and Print.
        agentSnapshot("kitchen") = New JObject From {
            {"enabled", snapshot.Kitchen.Enabled},
            {"groupTickets", snapshot.Kitchen.GroupTickets},
            {"allowKitchenPrint", snapshot.Kitchen.AllowKitchenPrint},
            {"allowReceiptPrint", snapshot.Kitchen.AllowReceiptPrint}
        }
        ' Printer aliases stay empty; each item already carries its printers.
        agentSnapshot("printerAliases") = New JObject()
        Return agentSnapshot
    End Function

    ''' <summary>
    ''' Null becomes empty, then the value is trimmed. One leading "0" is removed only when more
    ''' characters follow: "0912" gives "912", " 00 " gives "0", and "0" alone stays "0".
    ''' </summary>
    Private Shared Function PrintMobile(mobile As String) As String
        Dim value = If(mobile, String.Empty).Trim()
        If value.Length > 1 AndAlso value.StartsWith("0", StringComparison.Ordinal) Then Return value.Substring(1)
        Return value
    End Function

    ''' <summary>
    ''' Reports are keyed by report name and keep only the first non-empty layout found. The match
    ''' compares the layout's document type with SheetId truncated toward zero, not with book.Kind,
    ''' which goes out as documentType.
    ''' </summary>
    Private Shared Function BookToAgent(book As SilaSnapBook, layouts As IEnumerable(Of SilaSnapLayout)) As JObject
        Dim reports = New JObject()
        ' The first non-empty layout per report name for this book's document type wins.
        For Each layout As SilaSnapLayout In layouts
            If layout.Base64.Length > 0 AndAlso layout.DocumentType = CInt(Fix(book.SheetId)) AndAlso
               Not reports.ContainsKey(layout.ReportName) Then
                reports(layout.ReportName) = layout.Base64
            End If
        Next
        ' Flags go out as 1 or 0. The book's ShowAlbaad value is written under showCysarex,
        ' matching the agent's book shape.
        Return New JObject From {
            {"id", book.SheetId}, {"name", book.Name}, {"documentType", CLng(book.Kind)},
            {"paperType", CLng(book.PaperType)}, {"storeId", book.StoreId}, {"resturant", If(book.Restaurant, 1, 0)},
            {"showCysarex", If(book.ShowAlbaad, 1, 0)}, {"chFatoraBarcode", If(book.BarcodeEntry, 1, 0)},
            {"bottomNote", book.BottomNote}, {"documentSing", book.Signature}, {"layouts", reports}
        }
    End Function

    ''' <summary>Render phase. Builds the selected paper's report and the kitchen
    ''' tickets with the agent's builders and stores them on the result as PDF for
    ''' queue preview. Nothing is sent to a printer.</summary>
    Public Shared Function Render(entry As SilaOfflineEntry, snapshot As VelratoOfflineSnapshot,
                                  parts As SilaOfflinePrintParts) As SilaOfflineRenderResult
        ' A null entry, a null snapshot or a control kind returns code "ARGS" with no papers, and
        ' no conversion or thread work happens.
        If entry Is Nothing OrElse snapshot Is Nothing OrElse SilaOfflineSeal.IsControlKind(entry.Kind) Then
            Return New SilaOfflineRenderResult With {.Code = "ARGS"}
        End If
        ' Conversion and payload parsing happen on the calling thread; only report building and
        ' export run inside OnPrintThread.
        Dim agentSnapshot = ToAgentSnapshot(snapshot)
        Dim item = AgentItem(entry, String.Empty)
        ' The parsed token is cast to JObject, so the payload must be a JSON object.
        Dim payload = DirectCast(SilaCashierAgentHost.ParseToken(entry.Payload), JObject)
        Dim outcome = New SilaOfflineRenderResult()
        ' The lambda fills outcome, and outcome is returned once OnPrintThread has returned.
        SilaCashierAgentHost.OnPrintThread(Sub()
                                               ' The logo file is written once per call and shared
                                               ' by every report built here. The Finally below
                                               ' removes it even when rendering throws.
                                               Dim logoFile = SilaCashierAgentHost.WriteLogoFile(agentSnapshot)
                                               Try
                                                   ' parts is a flag set: with both bits set, the paper
                                                   ' is rendered first and its papers come before the
                                                   ' kitchen tickets in outcome.Papers.
                                                   If (parts And SilaOfflinePrintParts.Paper) <> 0 Then
                                                       RenderPaper(entry.Kind, item, payload, agentSnapshot, snapshot, logoFile, outcome)
                                                   End If
                                                   If (parts And SilaOfflinePrintParts.Kitchen) <> 0 Then
                                                       RenderKitchen(item, payload, agentSnapshot, outcome)
                                                   End If
                                               Catch ex As Exception
                                                   ' RenderPaper and RenderKitchen catch their own
                                                   ' failures, so this catch only sees what escapes
                                                   ' them; any code set here replaces an earlier one.
                                                   outcome.Code = FailureCode(ex)
                                               Finally
                                                   DeleteLogo(logoFile)
                                               End Try
                                           End Sub)
        Return outcome
    End Function

    Private Shared Sub RenderPaper(kind As String, item As SilaCashierAgentHost.QueueItem,
                                   payload As JObject, agentSnapshot As JObject,
                                   source As VelratoOfflineSnapshot, logoFile As String,
                                   outcome As SilaOfflineRenderResult)
        Try
            ' The Using disposes the report once its page count and PDF have been taken.
            Using report = BuildPaper(kind, item, payload, agentSnapshot, logoFile)
                ' Rescaling and hook binding must happen before CreateDocument, otherwise the
                ' generated pages would show the unadjusted values.
                AlignWithProductPaper(kind, report, agentSnapshot, source)
                PrepareForOutput(report)
                ' Pages.Count and the PDF export both depend on the document built here.
                report.CreateDocument()
                ' Print uses the same kind mapping for its paper job: "collection" for a receipt
                ' collection, "paper" for everything else.
                outcome.Papers.Add(New SilaOfflinePrintPaper With {
                    .Kind = If(kind = "receipt.collection", "collection", "paper"),
                    .Pages = report.Pages.Count,
                    .Pdf = PdfOf(report)})
            End Using
        Catch ex As Exception
            ' outcome.Code holds a single value. If the paper and the kitchen both fail, the
            ' kitchen's code wins because it runs second.
            outcome.Code = FailureCode(ex)
        End Try
    End Sub

    Private Shared Sub RenderKitchen(item As SilaCashierAgentHost.QueueItem,
                                     payload As JObject, agentSnapshot As JObject,
                                     outcome As SilaOfflineRenderResult)
        Try
            ' The plan supplies the slips plus the skipped entries; skipped lines are only
            ' reported here, while Print refuses to print tickets when any exist.
            Dim plan = SilaCashierAgentHost.BuildOfflineKitchen(item, payload, agentSnapshot)
            ' Print sorts the same way before printing, so the rendered tickets match
            ' the printed order instead of the capture order.
            OrderTicketsLikeProduct(plan, payload, agentSnapshot)
            ' Render still renders every slip even when some lines were skipped, so a preview can
            ' show what would print.
            outcome.SkippedKitchen = plan.Skipped
            For Each slip In plan.Slips
                ' Disposing each slip report right after export keeps only the PDF bytes alive in
                ' the result.
                Using slip.Report
                    PrepareTicket(slip.Report)
                    slip.Report.CreateDocument()
                    outcome.Papers.Add(New SilaOfflinePrintPaper With {
                        .Kind = slip.Role, .SilaPrinter = slip.SilaPrinter,
                        .Pages = slip.Report.Pages.Count,
                        .Pdf = PdfOf(slip.Report)})
                End Using
            Next
        Catch ex As Exception
            ' Even when paper rendering succeeded, a kitchen failure sets this code.
            outcome.Code = FailureCode(ex)
        End Try
    End Sub

    ''' <summary>Print phase, always on the agent print thread. Builds the report from
    ''' the queued capture with the agent's builders and sends it to the resolved paper
    ''' printer (optionally opening the drawer after a successful paper print). For a
    ''' sale invoice, kitchen tickets follow when none were skipped; a reprint adds the
    ''' repeat message slips first and marks every ticket with the repeat message. Each
    ''' job records its own failure code; later jobs still run.</summary>
    Public Shared Function Print(entry As SilaOfflineEntry, snapshot As VelratoOfflineSnapshot,
                                 options As SilaOfflinePrintOptions) As SilaOfflinePrintResult
        ' Failures of the arguments are reported through NumberUsed = "ARGS" with an empty job
        ' list; this result has no separate code field.
        If entry Is Nothing OrElse snapshot Is Nothing OrElse SilaOfflineSeal.IsControlKind(entry.Kind) Then
            Return New SilaOfflinePrintResult With {.NumberUsed = "ARGS"}
        End If
        Dim printOptions = If(options, New SilaOfflinePrintOptions())
        ' Copies is clamped to the range 1 to 10 after widening to Long: 0 gives 1, 25 gives 10, 3
        ' stays 3.
        Dim copies = CInt(Math.Max(1L, Math.Min(10L, CLng(printOptions.Copies))))
        Dim outcome = New SilaOfflinePrintResult()
        ' An official number, once trimmed, takes priority over entry.Ref. AgentItem applies the
        ' same rule, so the printed reference and NumberUsed agree.
        Dim officialNumber = If(printOptions.OfficialNumber, String.Empty).Trim()
        outcome.NumberUsed = If(officialNumber.Length > 0, officialNumber, entry.Ref)
        Dim agentSnapshot = ToAgentSnapshot(snapshot)
        Dim item = AgentItem(entry, officialNumber)
        Dim payload = DirectCast(SilaCashierAgentHost.ParseToken(entry.Payload), JObject)
        ' Ensures at most one drawer pulse for each Print call.
        Dim drawerDone = False
        SilaCashierAgentHost.OnPrintThread(Sub()
                                               Dim logoFile = SilaCashierAgentHost.WriteLogoFile(agentSnapshot)
                                               Try
                                                   If printOptions.Paper Then
                                                       Dim job = New SilaOfflinePrintJob With {
                                                           .Kind = If(entry.Kind = "receipt.collection", "collection", "paper")}
                                                       ' Printer is set only after ResolveTarget succeeds,
                                                       ' so a job that failed to resolve has a code but no
                                                       ' printer name.
                                                       Dim target As String = Nothing
                                                       Try
                                                           target = ResolveTarget(printOptions.PaperPrinter)
                                                           job.Printer = target
                                                           Using report = BuildPaper(entry.Kind, item, payload, agentSnapshot, logoFile)
                                                               AlignWithProductPaper(entry.Kind, report, agentSnapshot, snapshot)
                                                               PrepareForOutput(report)
                                                               report.CreateDocument()
                                                               job.Pages = report.Pages.Count
                                                               job.Pdf = PdfOf(report)
                                                               ' The PDF is captured before sending, so a job that
                                                               ' fails to print still carries its rendered PDF.
                                                               SendToPrinter(report, target, job.Pdf, copies)
                                                               job.Printed = True
                                                           End Using
                                                           ' Reached only when every step above succeeded,
                                                           ' because any exception jumps to the Catch.
                                                           ' PulseDrawer returns False instead of throwing, so
                                                           ' a failed pulse leaves the job marked as printed.
                                                           If printOptions.OpenDrawer AndAlso Not drawerDone Then
                                                               outcome.DrawerOpened = PulseDrawer(target)
                                                               drawerDone = True
                                                           End If
                                                       Catch ex As Exception
                                                           job.Code = FailureCode(ex)
                                                       End Try
                                                       ' The job is recorded whether it printed or failed,
                                                       ' and its Code says which.
                                                       outcome.Jobs.Add(job)
                                                   End If
                                                   ' Kitchen tickets are printed only for sale
                                                   ' invoices; other kinds ignore the Kitchen option.
                                                   If printOptions.Kitchen AndAlso entry.Kind = "sale.invoice" Then
                                                       Try
                                                       Dim plan = SilaCashierAgentHost.BuildOfflineKitchen(item, payload, agentSnapshot)
                                                       OrderTicketsLikeProduct(plan, payload, agentSnapshot)
                                                       outcome.SkippedKitchen = plan.Skipped
                                                       ' If any line was skipped, no ticket prints at all,
                                                       ' and the reports are disposed here because
                                                       ' PrintSlip, which would dispose them, is never
                                                       ' called.
                                                       If plan.Skipped.Length = 0 Then
                                                           If printOptions.Reprint Then
                                                               ' On a reprint, the message slips go out first, one
                                                               ' copy each, ahead of the real tickets.
                                                               For Each message In RepeatMessageSlips(payload, agentSnapshot, outcome.NumberUsed)
                                                                   outcome.Jobs.Add(PrintSlip(message, String.Empty, 1))
                                                               Next
                                                           End If
                                                           For Each slip In plan.Slips
                                                               ' Tickets use the clamped copy count, and a reprint
                                                               ' adds the repeat message to each one through
                                                               ' ApplyTicketMessage.
                                                               outcome.Jobs.Add(PrintSlip(slip, If(printOptions.Reprint, "طلبية مـكررة", String.Empty), copies))
                                                           Next
                                                       Else
                                                           For Each slip In plan.Slips
                                                               slip.Report.Dispose()
                                                           Next
                                                       End If
                                                       Catch ex As Exception
                                                           ' A failure while building or ordering the plan is
                                                           ' recorded as a single "kitchen" job rather than one
                                                           ' per slip.
                                                           outcome.Jobs.Add(New SilaOfflinePrintJob With {.Kind = "kitchen", .Code = FailureCode(ex)})
                                                       End Try
                                                   End If
                                               Finally
                                                   DeleteLogo(logoFile)
                                               End Try
                                           End Sub)
        Return outcome
    End Function

    ''' <summary>
    ''' Unlike the paper job, Printer here stays the slip's own printer name, not the resolved
    ''' target. The message is applied before CreateDocument so it appears on the rendered pages.
    ''' </summary>
    Private Shared Function PrintSlip(slip As SilaCashierAgentHost.OfflineSlip, ticketMessage As String,
                                      copies As Integer) As SilaOfflinePrintJob
        Dim job = New SilaOfflinePrintJob With {.Kind = slip.Role, .Printer = slip.SilaPrinter}
        Try
            ' Using disposes the slip report even when resolving or printing fails.
            Using slip.Report
                If ticketMessage.Length > 0 Then ApplyTicketMessage(slip.Report, ticketMessage)
                Dim target = ResolveTarget(slip.SilaPrinter)
                PrepareTicket(slip.Report)
                slip.Report.CreateDocument()
                job.Pages = slip.Report.Pages.Count
                job.Pdf = PdfOf(slip.Report)
                SendToPrinter(slip.Report, target, job.Pdf, copies)
                job.Printed = True
            End Using
        Catch ex As Exception
            job.Code = FailureCode(ex)
        End Try
        Return job
    End Function

    ''' <summary>
    ''' Pass 0 walks the kitchen printers and pass 1 the bar printers, in line order, and each pass
    ''' deduplicates its own names. With lines [(K1,B1),(K1,B2),(K2,B1)], all printable, pass 0
    ''' yields K1 and K2; pass 1 yields B1 with bar labels, then B2. That makes four slips.
    ''' </summary>
    Private Shared Function RepeatMessageSlips(payload As JObject, agentSnapshot As JObject,
                                               numberText As String) As List(Of SilaCashierAgentHost.OfflineSlip)
        Dim messages = New List(Of SilaCashierAgentHost.OfflineSlip)()
        Dim printers = LinePrinters(payload, agentSnapshot)
        For pass = 0 To 1
            Dim seen = New HashSet(Of String)(StringComparer.Ordinal)
            For index = 0 To printers.Count - 1
                Dim printer = If(pass = 0, printers(index).Item1, printers(index).Item2)
                ' Names that ShouldPrintTicket rejects get no slip; when the first line's printer
                ' is rejected, that pass has no bar-labelled slip.
                If Not SilaTalabyaPrintPlanner.ShouldPrintTicket(printer) Then Continue For
                ' Only the first line's printer in the bar pass gets bar labels. It goes into seen
                ' at once, so the check below does not add it again.
                If index = 0 Then
                    messages.Add(MessageSlip(printer, pass = 1, "طلبية مـكررة", numberText))
                    seen.Add(printer)
                End If
                If Not seen.Contains(printer) Then
                    messages.Add(MessageSlip(printer, False, "طلبية مـكررة", numberText))
                    seen.Add(printer)
                End If
            Next
        Next
        Return messages
    End Function

    ''' <summary>
    ''' The bar variant hides the Talabya label, shows the bar label and sets the ReportTitel
    ''' parameter. A null DataSource means the slip shows only parameter values.
    ''' </summary>
    Private Shared Function MessageSlip(printer As String, barLabels As Boolean,
                                        text As String, numberText As String) As SilaCashierAgentHost.OfflineSlip
        Dim report = New RptMessage()
        If barLabels Then
            report.XrLabelTalabya.Visible = False
            report.XrLabelBar.Visible = True
            SetParam(report, "ReportTitel", " طـلبيـة مجمعة ")
        End If
        report.DataSource = Nothing
        SetParam(report, "TalabyaNo", numberText)
        SetParam(report, "Message", text)
        Return New SilaCashierAgentHost.OfflineSlip With {.SilaPrinter = printer, .Role = "message", .Report = report}
    End Function

    ''' <summary>
    ''' One tuple per line, in order. A line that is not an object, or whose item is unknown, still
    ''' adds a pair of empty strings, so indexes match line positions. Without a lines array the
    ''' list is empty.
    ''' </summary>
    Private Shared Function LinePrinters(payload As JObject, agentSnapshot As JObject) As List(Of Tuple(Of String, String))
        Dim result = New List(Of Tuple(Of String, String))()
        Dim lines = TryCast(payload("lines"), JArray)
        If lines Is Nothing Then Return result
        For Each token In lines
            Dim line = TryCast(token, JObject)
            Dim item = If(line Is Nothing, Nothing, FindAgentItem(agentSnapshot("items"), SilaCashierAgentHost.LongOf(line("item_id"))))
            Dim printers = If(item Is Nothing, Nothing, TryCast(item("printers"), JObject))
            result.Add(Tuple.Create(If(printers Is Nothing, String.Empty, SilaCashierAgentHost.TextOf(printers("kitchen")).Trim()),
                                    If(printers Is Nothing, String.Empty, SilaCashierAgentHost.TextOf(printers("bar")).Trim())))
        Next
        Return result
    End Function

    ''' <summary>
    ''' The label is searched recursively. When it is missing, only the Message parameter is set.
    ''' </summary>
    Private Shared Sub ApplyTicketMessage(report As XtraReport, text As String)
        Dim label = TryCast(report.FindControl("XrLabelMessage", True), XRLabel)
        If label IsNot Nothing Then label.Visible = True
        SetParam(report, "Message", text)
    End Sub

    ''' <summary>Presentation sort: when kitchen tickets are grouped, home slips first
    ''' (category, then printer name), bar slips last sorted by printer name.</summary>
    Private Shared Sub OrderTicketsLikeProduct(plan As SilaCashierAgentHost.OfflineKitchenPlan,
                                               payload As JObject, agentSnapshot As JObject)
        ' When grouping is off or the kitchen object is missing, slips keep the order the builder
        ' produced.
        Dim kitchen = TryCast(agentSnapshot("kitchen"), JObject)
        If kitchen Is Nothing OrElse Not SilaCashierAgentHost.BoolOf(kitchen("groupTickets")) Then Return
        Dim slips = plan.Slips
        Dim home = New List(Of SilaCashierAgentHost.OfflineSlip)()
        Dim bar = New List(Of SilaCashierAgentHost.OfflineSlip)()
        ' Any role other than "bar" counts as home, so home slips always come before bar slips.
        For Each slip In slips
            If slip.Role = "bar" Then bar.Add(slip) Else home.Add(slip)
        Next
        ' Home slips sort by category id, then by printer name ignoring case. Slips whose category
        ' cannot be found get 0 and so sort before positive category ids.
        home.Sort(Function(x, y)
                      Dim xCategory = CategoryOfSlip(x, agentSnapshot)
                      Dim yCategory = CategoryOfSlip(y, agentSnapshot)
                      If xCategory <> yCategory Then Return xCategory.CompareTo(yCategory)
                      Return String.Compare(x.SilaPrinter, y.SilaPrinter, StringComparison.OrdinalIgnoreCase)
                  End Function)
        bar.Sort(Function(x, y) String.Compare(x.SilaPrinter, y.SilaPrinter, StringComparison.OrdinalIgnoreCase))
        ' The plan's own collection is cleared and refilled, so the caller's plan.Slips sees the
        ' new order without any reassignment.
        slips.Clear()
        For Each slip In home
            slips.Add(slip)
        Next
        For Each slip In bar
            slips.Add(slip)
        Next
    End Sub

    ''' <summary>
    ''' The category is taken from the item of the first data row only. The result is 0 when the
    ''' source is not a DataTable, has no rows or lacks ItemID, or when the item has no printers
    ''' object.
    ''' </summary>
    Private Shared Function CategoryOfSlip(slip As SilaCashierAgentHost.OfflineSlip,
                                           agentSnapshot As JObject) As Long
        Dim data = TryCast(slip.Report.DataSource, System.Data.DataTable)
        If data IsNot Nothing AndAlso data.Rows.Count > 0 AndAlso data.Columns.Contains("ItemID") Then
            Dim item = FindAgentItem(agentSnapshot("items"), Convert.ToInt64(data.Rows(0)("ItemID"), Globalization.CultureInfo.InvariantCulture))
            Dim printers = If(item Is Nothing, Nothing, TryCast(item("printers"), JObject))
            If printers IsNot Nothing Then Return SilaCashierAgentHost.LongOf(printers("categoryId"))
        End If
        Return 0L
    End Function

    ''' <summary>
    ''' The reference follows the same trimmed official-number rule as Print. State "print_only" and
    ''' an empty PrintJson are what is handed to the agent builders with the captured payload.
    ''' </summary>
    Private Shared Function AgentItem(entry As SilaOfflineEntry,
                                      officialNumber As String) As SilaCashierAgentHost.QueueItem
        Dim reference = If(officialNumber, String.Empty).Trim()
        If reference.Length = 0 Then reference = entry.Ref
        Return New SilaCashierAgentHost.QueueItem With {
            .Ref = reference, .Device = entry.Device, .Kind = entry.Kind,
            .CapturedUtc = entry.CapturedUtc, .CapturedText = SilaOfflineSeal.FormatUtc(entry.CapturedUtc),
            .PayloadJson = entry.Payload, .PrintJson = String.Empty, .State = "print_only"}
    End Function

    ''' <summary>
    ''' Receipt collections use the receipt builder; every other kind falls through to the invoice
    ''' builder.
    ''' </summary>
    Private Shared Function BuildPaper(kind As String, item As SilaCashierAgentHost.QueueItem,
                                       payload As JObject, agentSnapshot As JObject,
                                       logoFile As String) As XtraReport
        ' Delegates to the agent's report builders.
        If kind = "receipt.collection" Then
            Return SilaCashierAgentHost.BuildOfflineReceipt(item, payload, agentSnapshot, logoFile)
        End If
        Return SilaCashierAgentHost.BuildOfflineInvoice(item, payload, agentSnapshot, logoFile)
    End Function

    ''' <summary>
    ''' Paper reports also get the number display hooks prepared, while tickets in PrepareTicket get
    ''' only the dialog settings.
    ''' </summary>
    Private Shared Sub PrepareForOutput(report As XtraReport)
        ' No print status dialog and no margins warning, so nothing blocks the queue.
        report.PrintingSystem.ShowPrintStatusDialog = False
        report.PrintingSystem.ShowMarginsWarning = False
        VelratoNumberDisplayHooks.PrepareBound(report)
    End Sub

    Private Shared Sub PrepareTicket(report As XtraReport)
        report.PrintingSystem.ShowPrintStatusDialog = False
        report.PrintingSystem.ShowMarginsWarning = False
    End Sub

    ''' <summary>
    ''' Receipt amounts are rescaled to 4 decimals. For invoices, Sar and CurrSar take 6 and the
    ''' other listed columns take 3. Missing columns are skipped, and nothing is rescaled when the
    ''' report has no DataTable rows.
    ''' </summary>
    Private Shared Sub AlignWithProductPaper(kind As String, report As XtraReport,
                                             agentSnapshot As JObject, snapshot As VelratoOfflineSnapshot)
        Dim data = TryCast(report.DataSource, System.Data.DataTable)
        If data IsNot Nothing AndAlso data.Rows.Count > 0 Then
            If kind = "receipt.collection" Then
                Rescale(data, "CurrEsalAlQema", 4)
                Rescale(data, "CurrEsalAlkhasm", 4)
            Else
                Rescale(data, "Sar", 6)
                Rescale(data, "CurrSar", 6)
                Rescale(data, "FatoraKmia", 3)
                Rescale(data, "Kmia", 3)
                Rescale(data, "Aladad", 3)
                Rescale(data, "Alard", 3)
                Rescale(data, "Altol", 3)
                Rescale(data, "Sum", 3)
                Rescale(data, "CurrFatoraTotal", 3)
                Rescale(data, "CurrFatoraAlkhasm", 3)
                Rescale(data, "CurrFatoraAlsafy", 3)
                ' Add TalabyaID, copied from DocumentNo, when the data lacks it.
                If Not data.Columns.Contains("TalabyaID") AndAlso data.Columns.Contains("DocumentNo") Then
                    data.Columns.Add("TalabyaID", GetType(String))
                    For Each row As System.Data.DataRow In data.Rows
                        row("TalabyaID") = Convert.ToString(row("DocumentNo"), Globalization.CultureInfo.InvariantCulture)
                    Next
                End If
                ' Cost visibility requires both ShowSarPay and CanSeeCost; the inventory balance
                ' flag comes from the "inventory.balance.access" permission.
                Dim showSarPay = snapshot.User.ShowSarPay
                Dim cost = showSarPay AndAlso snapshot.User.CanSeeCost
                SilaInventoryReportQueryPolicy.ProtectInvoiceReport(
                    report, showSarPay, cost, snapshot.Can("inventory.balance.access"))
            End If
        End If
        ' Bind the digit-aware number format hooks to the report.
        Dim format = FormatsOf(agentSnapshot)
        ' Without a valid six-entry digit array, no format hooks are bound and the report keeps
        ' its own formatting.
        If format Is Nothing Then Return
        If kind = "receipt.collection" Then
            VelratoNumberDisplayHooks.BindOutput(report, New VelratoNumberDisplayHooks.OutputContext(format, Nothing, Nothing))
        Else
            ' For invoices, FinalAlsafy is taken from the first row's CurrFatoraAlsafy when it is
            ' not null and is passed with "FatoraPCs" to the output context.
            Dim itemRates = New Dictionary(Of String, Decimal)()
            If data IsNot Nothing AndAlso data.Columns.Contains("CurrFatoraAlsafy") AndAlso
               data.Rows.Count > 0 AndAlso Not data.Rows(0).IsNull("CurrFatoraAlsafy") Then
                itemRates("FinalAlsafy") = Convert.ToDecimal(data.Rows(0)("CurrFatoraAlsafy"), Globalization.CultureInfo.InvariantCulture)
            End If
            VelratoNumberDisplayHooks.BindOutput(report,
                New VelratoNumberDisplayHooks.OutputContext(format, itemRates, New String() {"FatoraPCs"}))
        End If
    End Sub

    ''' <summary>
    ''' Rounds by formatting to a fixed pattern and parsing back: scale 3 gives "0.000", so 1.23456
    ''' becomes "1.235" and then 1.235. Null cells are left as they are, and a missing column is a
    ''' no-op.
    ''' </summary>
    Private Shared Sub Rescale(data As System.Data.DataTable, column As String, scale As Integer)
        If Not data.Columns.Contains(column) Then Return
        Dim pattern = "0." & New String("0"c, scale)
        For Each row As System.Data.DataRow In data.Rows
            If row.IsNull(column) Then Continue For
            Dim value = Convert.ToDecimal(row(column), Globalization.CultureInfo.InvariantCulture)
            row(column) = Decimal.Parse(value.ToString(pattern, Globalization.CultureInfo.InvariantCulture),
                                        Globalization.CultureInfo.InvariantCulture)
        Next
    End Sub

    Private Shared Function FormatsOf(agentSnapshot As JObject) As VelratoNumberFormat.Snapshot
        Dim digits = TryCast(agentSnapshot("numberDigits"), JArray)
        ' Any count other than six disables digit formatting entirely.
        If digits Is Nothing OrElse digits.Count <> 6 Then Return Nothing
        Dim values(5) As Integer?
        For index = 0 To 5
            ' Null entries leave their slot as Nothing, so an unset digit stays distinct from a
            ' zero.
            If digits(index).Type <> JTokenType.Null Then
                values(index) = CInt(SilaCashierAgentHost.LongOf(digits(index)))
            End If
        Next
        Return New VelratoNumberFormat.Snapshot(String.Empty, 1L, values, True, True, String.Empty, False)
    End Function

    ''' <summary>
    ''' Exports with the default PDF options into memory; the bytes are returned and the stream is
    ''' disposed.
    ''' </summary>
    Private Shared Function PdfOf(report As XtraReport) As Byte()
        Using stream = New MemoryStream()
            report.ExportToPdf(stream, CType(Nothing, PdfExportOptions))
            Return stream.ToArray()
        End Using
    End Function

    ''' <summary>Returns the printer name to print to. Production: the agent's own
    ''' ResolvePrinter, with its errors passed through.
    ''' Test seam (TestSinkFolder set): names in TestMissingPrinters fail with
    ''' AGENT_PRINTER; a ''FILE:'' name is accepted only inside the sink folder; any
    ''' other name is diverted to a new PDF file in the sink.</summary>
    Private Shared Function ResolveTarget(requested As String) As String
        ' The name is trimmed before any check, so " P1 " matches a missing-printer entry "p1".
        Dim printer = If(requested, String.Empty).Trim()
        If TestSinkFolder.Length > 0 Then
            If TestMissingPrinters.Contains(printer) Then Throw New SilaOfflinePrintException("AGENT_PRINTER")
            ' The full path of the FILE: target must start with the full path of the sink folder,
            ' so a name using ".." to leave the sink is refused with AGENT_PRINTER.
            If printer.StartsWith("FILE:", StringComparison.OrdinalIgnoreCase) Then
                ' Containing folder, not substring: ".."-escapes must not pass the check.
                If Not IO.Path.GetFullPath(printer.Substring(5)).StartsWith(
                        IO.Path.GetFullPath(TestSinkFolder), StringComparison.OrdinalIgnoreCase) Then
                    Throw New SilaOfflinePrintException("AGENT_PRINTER")
                End If
                Return printer
            End If
            ' Each diverted job gets a unique file name from a new GUID, so repeated prints never
            ' overwrite each other.
            Return "FILE:" & IO.Path.Combine(TestSinkFolder, "print-" & Guid.NewGuid().ToString("N") & ".pdf")
        End If
        Return SilaCashierAgentHost.ResolvePrinter(printer, False)
    End Function

    Private Shared Sub SendToPrinter(report As XtraReport, printer As String, pdf As Byte(), copies As Integer)
        ' In sink mode the PDF is written once, whatever the copy count; production prints the
        ' report once per copy.
        If TestSinkFolder.Length > 0 AndAlso printer.StartsWith("FILE:", StringComparison.OrdinalIgnoreCase) Then
            IO.File.WriteAllBytes(printer.Substring(5), pdf)
            Return
        End If
        For copy = 1 To copies
            report.Print(printer)
        Next
    End Sub

    ''' <summary>Opens the cash drawer on the given printer; called only after the paper
    ''' print succeeded. Returns False when the pulse fails.</summary>
    Private Shared Function PulseDrawer(printer As String) As Boolean
        ' Any exception from writing the file or from OpenDrawer becomes False; it is never passed
        ' on to Print.
        Try
            If TestSinkFolder.Length > 0 Then
                IO.File.WriteAllBytes(IO.Path.Combine(TestSinkFolder,
                    "drawer-" & Guid.NewGuid().ToString("N") & ".bin"), DrawerPulse)
                Return True
            End If
            SilaCashierAgentHost.OpenDrawer(printer)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Sub DeleteLogo(logoFile As String)
        ' An empty path means no logo file was written. Deletion errors are ignored, so cleanup
        ' never replaces the result code.
        If logoFile.Length = 0 Then Return
        Try
            IO.File.Delete(logoFile)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function FindAgentItem(items As JToken, id As Long) As JObject
        Dim array = TryCast(items, JArray)
        ' An id of 0 never matches, which lets CategoryOfSlip and LinePrinters treat a missing
        ' item id as not found.
        If array Is Nothing OrElse id = 0 Then Return Nothing
        For Each item In array
            Dim value = TryCast(item, JObject)
            ' The first item with an equal id wins.
            If value IsNot Nothing AndAlso SilaCashierAgentHost.LongOf(value("id")) = id Then Return value
        Next
        Return Nothing
    End Function

    Private Shared Sub SetParam(report As XtraReport, name As String, value As Object)
        ' When the report has no parameter by this name, the value is dropped without error.
        Dim parameter = report.Parameters(name)
        If parameter IsNot Nothing Then parameter.Value = value
    End Sub

    ''' <summary>Maps an exception to a result code: the Code of the agent's nested
    ''' failure type, the Code of an offline print exception, otherwise PRINT_FAILED.</summary>
    Private Shared Function FailureCode(ex As Exception) As String
        ' The type comparison is exact, so a subclass of the agent failure type falls through to
        ' the later checks; anything unrecognised becomes PRINT_FAILED.
        If ex Is Nothing Then Return "PRINT_FAILED"
        If AgentFailureType IsNot Nothing AndAlso ex.[GetType]() Is AgentFailureType Then
            Return Convert.ToString(AgentFailureCodeField.GetValue(ex), Globalization.CultureInfo.InvariantCulture)
        End If
        Dim plain = TryCast(ex, SilaOfflinePrintException)
        If plain IsNot Nothing Then Return plain.Code
        Return "PRINT_FAILED"
    End Function
End Class
