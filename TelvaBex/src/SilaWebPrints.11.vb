' Two web print paths live here. LoadStudioNativeStatement checks filter arguments against a
' native statement definition, checks authority and branch scope, reads a financial statement
' package inside a captured read, then wraps the chosen table with row numbers and a one-row
' descriptor into a ReportResult. RenderCapturedStatementForMessage checks that a captured
' statement still belongs to the caller's user and session, both before and after rendering it on
' an STA thread. ProcessKitchen runs RenderKitchen on an STA thread, which decides whether kitchen
' tickets apply and collects message, kitchen and bar reports through KitchenDelete or
' KitchenSaveOrEdit. ProcessKitchen then replaces the job's stored tickets and marks the job done
' in one transaction.
Imports DevExpress.XtraReports.UI
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebPrints
    ''' <summary>
    ''' Builds a studio report for a native financial statement identified by key. A null args
    ''' object counts as no filters, and zero-valued ids mean "not given" and are resolved further
    ''' down.
    ''' </summary>
    Friend Shared Function LoadStudioNativeStatement(context As VelratoReportStudioContext, key As String, args As JObject) As ReportResult
        Dim def = NativeStatementEntry(key)
        args = If(args, New JObject())
        ' Each argument name must be declared in the definition's params list. Unknown names are
        ' rejected, while declared names that are absent are allowed.
        Dim keys = CType(def("params"), JArray).OfType(Of JObject)().Select(Function(p) CStr(p("key"))).ToArray()
        If args.Properties().Any(Function(p) Array.IndexOf(keys, p.Name) < 0) Then Throw New ArgumentException("مرشح غير معرف للقوائم المالية.")

        Dim periodId = NativeReportId(args, "period_id")
        Dim issueId = NativeReportId(args, "issue_id")
        ' A display scale of 0 keeps the request's own DisplayScale, and only 1 and 1000 may
        ' override it.
        Dim scale = NativeReportId(args, "display_scale")
        Dim branchId = NativeReportId(args, "branch_id")
        If scale <> 0 AndAlso scale <> 1 AndAlso scale <> 1000 Then Throw New ArgumentException("وحدة العرض يجب أن تكون 1 أو 1000.")

        Dim statement As SilaFinancialStatementPackageResult
        Dim request As SilaFinancialStatementRequest
        Dim scopeLabel As String
        ' The actor scope stays open for the whole read. Authority is demanded here and again once
        ' the scope has been left.
        Using SilaReportStudioService.EnterActor(context)
            SilaReportStudioService.DemandCurrentAuthority(context)
            If Not context.ReportAllowed("BarFinancialStatements") OrElse
               Not VelratoModuleAccessService.ScopeAvailable("FinancialSheets") OrElse
               Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then
                Throw New UnauthorizedAccessException("لا توجد صلاحية أو ترخيص القوائم المالية والمبالغ.")
            End If
            ' Passing Nothing asks for the context's own cost centre. If one resolves, the request
            ' is refused, because these statements are never produced for a single cost centre.
            If SilaReportStudioDimensionValidation.ResolveCost(context, Nothing).HasValue Then Throw New InvalidOperationException("القوائم الأصلية لا تدعم قوائم مكتملة لمركز تكلفة منفرد.")
            ' A branch id of 0 is narrowed to the work branch only for users who cannot see all
            ' branches. Users who can see all branches keep 0 through to CaptureScope.
            If branchId = 0 AndAlso Not context.SeeAllBranches Then branchId = context.WorkBranch
            Dim scope = SilaFinancialStatementsScopedRead.CaptureScope(context.Source, branchId)
            ' A denied scope becomes an authorization error. Any other non-empty reason becomes an
            ' invalid-operation error.
            If scope.Denied Then Throw New UnauthorizedAccessException(scope.UnavailableReason)
            If scope.UnavailableReason <> "" Then Throw New InvalidOperationException(scope.UnavailableReason)

            Using read = SilaCapturedFinancialRead.Begin(context)
                ' With no period given, the first row returned by LoadPeriodsReadOnly is used, so
                ' the default depends on that method's row order.
                If periodId = 0 Then
                    Dim periods = VelratoFinancialStatementsSchemaService.LoadPeriodsReadOnly(context.Source)
                    If periods.Rows.Count = 0 Then Throw New InvalidOperationException("لم تعرف فترات مالية في هذه الشركة.")
                    periodId = Convert.ToInt64(periods.Rows(0)("PeriodID"), CultureInfo.InvariantCulture)
                End If
                request = SilaFinancialStatementsService.GetRequestForPeriod(periodId, context.Source)
                If request Is Nothing Then Throw New ArgumentException("الفترة المالية غير موجودة.")
                ' Both connection strings are forced to the context's source, whatever
                ' GetRequestForPeriod filled in.
                request.ConnectionString = context.Source
                request.MappingConnectionString = context.Source
                If scale <> 0 Then request.DisplayScale = scale
                ' A saved issue is accepted only when exactly one row matches both the issue and
                ' the resolved period. This stops an issue from another period being read under
                ' this period's label.
                If issueId > 0 AndAlso
                   Convert.ToInt32(SilaCapturedFinancialRead.Scalar(context.Source, "SELECT COUNT(*) FROM dbo.TblFinancialStatementIssue WHERE IssueID=@issue AND PeriodID=@period", New SqlParameter() {New SqlParameter("@issue", SqlDbType.BigInt) With {.Value = issueId}, New SqlParameter("@period", SqlDbType.BigInt) With {.Value = periodId}}, False), CultureInfo.InvariantCulture) <> 1 Then Throw New ArgumentException("الإصدار لا ينتمي إلى الفترة المحددة.")
                ' The diagnostics statement still accepts packages with hard errors and carries
                ' the read message into ValidationMessage, so the problems appear in the output
                ' instead of stopping it.
                Dim ownData = key = "financial_diagnostics"
                Dim scoped = SilaFinancialStatementsScopedRead.ReadDraftReadOnly(request, scope, issueId, ownData)
                If scoped.State <> SilaFinancialReadState.Complete OrElse scoped.Package Is Nothing OrElse (scoped.Package.HasHardErrors AndAlso Not ownData) Then
                    Throw New InvalidOperationException(If(scoped.Message <> "", scoped.Message, "لم تكتمل قراءة القوائم المالية الأصلية."))
                End If
                statement = scoped.Package
                If ownData AndAlso scoped.Message <> "" Then statement.ValidationMessage = scoped.Message
                ' Example: scope label "Main", period "P1", no issue, scale 1000 gives "Main — P1
                ' — " followed by the draft-only text ending in "1000". With issue 7, the
                ' saved-issue text ends in "7" instead.
                scopeLabel = scoped.ScopeLabel & " — " & request.PeriodName & If(issueId > 0, " — إصدار محفوظ " & issueId.ToString(CultureInfo.InvariantCulture), " — مسودة قراءة فقط؛ وحدة العرض " & request.DisplayScale.ToString("G29", CultureInfo.InvariantCulture))
                If Not String.IsNullOrWhiteSpace(statement.ValidationMessage) Then scopeLabel &= " — " & statement.ValidationMessage
                ' The read is marked complete only after every check above has passed. Any
                ' exception leaves the Using block without reaching this call.
                read.CompleteRead()
            End Using
        End Using
        ' Authority is checked again outside the actor scope, after the database work, before any
        ' result is returned.
        SilaReportStudioService.DemandCurrentAuthority(context)

        ' The package table is copied, so adding RowNo does not change the statement package.
        ' RowNo is 1-based in the existing row order.
        Dim raw = StatementTable(statement, key).Copy()
        raw.Columns.Add("RowNo", GetType(Long))
        For i = 0 To raw.Rows.Count - 1 : raw.Rows(i)("RowNo") = CLng(i + 1) : Next
        Dim result As New DataTable()
        For Each column In {"ReportKey", "Title", "Orientation", "Columns", "Params", "DesktopForm", "Source"}
            result.Columns.Add(column, GetType(String))
        Next
        ' The descriptor row is fixed to landscape and the native source, and it stores the
        ' definition's columns and params as JSON text.
        Dim row = result.Rows.Add(key, CStr(def("title")), "landscape", def("columns").ToString(), def("params").ToString(), "FrmFinancialStatements", "native")
        ' Shown echoes the caller's arguments and then records the resolved period id, so a
        ' defaulted period 0 shows as the period actually read.
        Dim shown = args.Properties().ToDictionary(Function(p) p.Name, Function(p) CObj(p.Value))
        shown("period_id") = periodId
        ' Data is a second copy of Raw, so later changes to Data do not reach Raw.
        Return New ReportResult() With {.Entry = row, .Columns = CType(def("columns"), JArray).OfType(Of JObject)().ToList(), .Shown = shown, .Raw = raw, .Data = raw.Copy(), .Truncated = False, .FinancialScope = scopeLabel}
    End Function
    ' Renders one captured web statement on the STA thread for the captured web session.
    Friend Shared Function RenderCapturedStatementForMessage(cs As String, userNo As Long, session As Guid, captured As SilaWebNativeStatement) As Byte()
        ' The statement is rejected if it is missing, was captured for another user or web
        ' session, or is no longer current. All of these give the same permission code.
        If captured Is Nothing OrElse captured.Request.Actor <> userNo OrElse
           captured.Request.WebSessionID <> session OrElse
           Not SilaScopedAccountBalance.IsWebStatementCurrent(captured) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        ' The print identity is bound to the captured web session before rendering, so the
        ' rendered output runs as that session.
        Using scope As New PrintIdentityScope(cs, userNo)
            scope.User.SessionID = session
            Dim body = OnSta(Function() RenderNativeStatement(cs, scope.User, captured, "تقرير كـشـف حسـاب"))
            ' Currency is checked again after rendering, so a statement that became stale during
            ' the render is not returned.
            If Not SilaScopedAccountBalance.IsWebStatementCurrent(captured) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
            Return body
        End Using
    End Function
    ''' <summary>
    ''' Renders kitchen tickets for one queued print job and stores them against the job id.
    ''' </summary>
    Private Shared Sub ProcessKitchen(cs As String, job As DataRow, id As Guid)
        Dim us = LoadPrintUser(cs, Convert.ToInt64(job("UserNo")))
        Dim evt = Txt(job, "Event").Trim()
        ' A blank event is treated as a save.
        If evt = "" Then evt = "save"
        Dim sheetId = Convert.ToInt64(job("SheetID"))
        Dim doc = Convert.ToInt64(job("DocumentID"))
        Dim result = OnSta(Function() RenderKitchen(cs, us, sheetId, doc, evt))
        ' Collects distinct printer names in first-seen order. For example, tickets for A, B and A
        ' give ["A","B"].
        Dim printerList As New JArray()
        For Each ticket In result.Tickets
            If printerList.Any(Function(p) CStr(p) = ticket.Printer) Then Continue For
            printerList.Add(ticket.Printer)
        Next
        ' "skipped" is JSON null when RenderKitchen produced tickets, or the skip reason
        ' otherwise.
        Dim body As New JObject() From {
            {"printers", printerList},
            {"skipped", If(result.Skipped Is Nothing, JValue.CreateNull(), CType(result.Skipped, JToken))}
        }
        ' Rendering finishes before this transaction starts, so a rendering failure leaves the
        ' stored tickets and job state as they were.
        Using c As New SqlConnection(cs)
            c.Open()
            Using tx = c.BeginTransaction()
                ' Existing tickets for the job are deleted first, so a rerun replaces them instead
                ' of adding to them.
                VelratoStoreRepository.Exec(c, tx, "DELETE FROM sila_web.PrintTicket WHERE JobID=@id", "@id", id)
                Dim n = 0
                For Each ticket In result.Tickets
                    ' TicketNo is a 1-based sequence in the order RenderKitchen produced the
                    ' tickets.
                    n += 1
                    VelratoStoreRepository.Exec(c, tx,
                        "INSERT sila_web.PrintTicket(JobID,TicketNo,Printer,Role,Pages,Pdf) VALUES(@id,@n,@p,@r,@g,@pdf)",
                        "@id", id, "@n", n, "@p", ticket.Printer, "@r", ticket.Role, "@g", ticket.Pages, "@pdf", ticket.Pdf)
                Next
                ' The job is marked done with the printer summary in the same transaction as its
                ' tickets.
                VelratoStoreRepository.Exec(c, tx,
                    "UPDATE sila_web.PrintJob SET State='done',Json=@j,PaperName='80',ErrorCode=NULL,DoneUtc=SYSUTCDATETIME() WHERE JobID=@id",
                    "@j", body.ToString(Newtonsoft.Json.Formatting.None), "@id", id)
                tx.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Checks event kind, sheet, restaurant mode, permission and paper type in that order. Each
    ''' check returns early with a Skipped reason or throws, and only after all of them are prints
    ''' built and exported as tickets.
    ''' </summary>
    Friend Shared Function RenderKitchen(cs As String, user As PrintUser, sheetId As Long, documentId As Long, eventKind As String) As KitchenResult
        Dim result As New KitchenResult()
        ' Only save, edit and delete events are accepted.
        If eventKind <> "save" AndAlso eventKind <> "edit" AndAlso eventKind <> "delete" Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        Dim mainSheet = FirstRow(cs, "SELECT * FROM dbo.TblSheet WHERE SheetID=@s", "@s", sheetId)
        If mainSheet Is Nothing Then Throw New SilaWebRejection("WEB_PRINT_NOT_FOUND", "")
        ' Kitchen tickets print only in restaurant mode.
        Dim prg = user.Prog
        ' A program setting of 1 forces restaurant mode. Otherwise the sheet's own flag decides.
        Dim restaurantMode = If(Num(prg, "SystemEdit_Resturant") = 1, 1D, Num(mainSheet, "Fatora_Resturant"))
        If restaurantMode <> 1 Then
            result.Skipped = "not_restaurant"
            Return result
        End If
        ' The permission skip applies only to a non-zero web user whose security row has the
        ' setting and whose value is not 1. A missing setting does not block printing.
        If user.Web.UserNo <> 0 AndAlso HasValue(user.Security, "AllowPrintTalabya") AndAlso
           Num(user.Security, "AllowPrintTalabya") <> 1 Then
            result.Skipped = "permission"
            Return result
        End If
        ' A configured prog paper type (stored one higher) overrides the sheet's paper type.
        Dim paper = If(Num(prg, "PaperType") > 0, Num(prg, "PaperType") - 1, Num(mainSheet, "PaperType"))

        ' Deletes skip the paper check, so cancel notices still go out whatever the paper type.
        If eventKind <> "delete" AndAlso paper <> 2D Then
            result.Skipped = "paper"
            Return result
        End If
        Dim prints As New List(Of KitchenPrint)()
        If eventKind = "delete" Then
            KitchenDelete(cs, sheetId, documentId, prints)
        Else
            KitchenSaveOrEdit(cs, user, sheetId, documentId, eventKind = "edit", prints)
        End If
        For Each ticket In ExportKitchen(prints)
            result.Tickets.Add(ticket)
        Next
        Return result
    End Function
    ''' <summary>
    ''' Sends deletion notices only for an order that is marked printed. An order that was never
    ''' printed has no kitchen tickets to cancel.
    ''' </summary>
    Private Shared Sub KitchenDelete(cs As String, sheetId As Long, documentId As Long, prints As List(Of KitchenPrint))
        Dim header = FirstRow(cs, "SELECT TOP(1) FatoraPrinted FROM TblFatora WHERE  FatoraID=@f AND DocumentType=@s", "@f", documentId, "@s", sheetId)
        If Num(header, "FatoraPrinted") <> 1 Then Return
        Dim lines = Table(cs, "SELECT ISNULL(b.ItemName, c.ItemName) AS ItemName, *, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.FromTreeCostID) AS FromTreeCostName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.ToTreeCostID) AS ToTreeCostName FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType ) JOIN TblItem c ON b.ItemID=c.ItemID JOIN TblUnity d ON b.UnitID=d.UnitID   WHERE  a.FatoraID=@f AND a.DocumentType=@s ORDER BY b.IDNumber ASC", "@f", documentId, "@s", sheetId)
        ' The order number comes from the first line's TalabyaID, or 0 when there are no lines.
        Dim number = If(lines.Rows.Count > 0, CLng(Num(lines.Rows(0), "TalabyaID")), 0)
        ' The cancel message goes to the kitchen printers, then to the bar printers,
        ' around clearing the print flag.
        Dim map = PrinterMap(cs, lines)
        Dim message As String = ""
        AddMessages(prints, lines, map, False, "تم حـذف الطلبية", number, False, message)
        SetPrinted(cs, sheetId, documentId, 0)
        AddMessages(prints, lines, map, True, "تم حـذف الطلبية", number, False, message)
    End Sub

    ''' <summary>
    ''' On edit of a printed order, edit notices go out first. On save of a printed order, duplicate
    ''' notices go out. Then the order is marked printed and kitchen and bar tickets are built. The
    ''' message set by AddMessages is shown as a banner on those tickets.
    ''' </summary>
    Private Shared Sub KitchenSaveOrEdit(cs As String, user As PrintUser, sheetId As Long, documentId As Long, isEdit As Boolean, prints As List(Of KitchenPrint))
        Dim message As String = ""
        Dim edited As DataTable = Nothing
        Dim editedMap As Dictionary(Of Long, SilaTalabyaPrintPlanner.EffectivePrinterPair) = Nothing
        Dim editedNumber As Long = 0
        ' The edit snapshot uses the print query without the hidden-row filter, so hidden lines
        ' also receive the edit notice.
        If isEdit AndAlso PrintedFlag(cs, sheetId, documentId) = 1 Then
            edited = Table(cs, SilaFatoraPrintQueryBuilder.BuildFatoraPrintQuery("", documentId, sheetId, "", False))
            editedNumber = Snapshot(edited, user.SysCurrName).TalabyaID
            editedMap = PrinterMap(cs, edited)
            AddMessages(prints, edited, editedMap, False, "تم التعديل على الطلبية", editedNumber, True, message)
            ' The flag is cleared between kitchen and bar notices, so the check at the duplicate
            ' step then sees 0 and no duplicate notice follows an edit.
            SetPrinted(cs, sheetId, documentId, 0)
            AddMessages(prints, edited, editedMap, True, "تم التعديل على الطلبية", editedNumber, True, message)
        End If

        Dim saved = Table(cs, SilaFatoraPrintQueryBuilder.BuildFatoraPrintQuery("", documentId, sheetId, "AND (HideRow=0 OR HideRow IS NULL)", False))
        ' With no visible lines the method returns before SetPrinted, so an edit that cleared the
        ' flag leaves the order unmarked.
        If saved.Rows.Count = 0 Then Return
        Dim current = Snapshot(saved, user.SysCurrName)
        Dim note = current.FatoraNote
        ' With a blank order note, the tree name is used as the note.
        If note.Trim() = "" AndAlso current.TreeOnlyName.Trim() <> "" Then note = current.TreeOnlyName
        If PrintedFlag(cs, sheetId, documentId) = 1 Then
            ' Duplicate notices use the edit snapshot when it has rows, otherwise a copy of the
            ' saved lines.
            Dim oldLines = If(edited Is Nothing OrElse edited.Rows.Count = 0, saved.Copy(), edited)
            Dim duplicateMap = PrinterMap(cs, oldLines)
            AddMessages(prints, oldLines, duplicateMap, False, "طلبية مـكررة", current.TalabyaID, False, message)
            AddMessages(prints, oldLines, duplicateMap, True, "طلبية مـكررة", current.TalabyaID, False, message)
        End If
        ' The order is marked printed before the tickets are built, so the next save of this order
        ' is treated as a duplicate.
        SetPrinted(cs, sheetId, documentId, 1)

        Dim c As New SqlConnection(cs)
        ' Kind 0 gives one ticket per line and kind 1 gives one ticket per category and printer
        ' bucket. Any other value builds no kitchen tickets, but bar tickets are still built
        ' below.
        Dim kind = Num(user.Prog, "GroupTalabyaPrinter")
        If kind = 0 Then
            Dim map = PrinterMap(cs, saved)
            For i = 0 To saved.Rows.Count - 1
                Dim printer = SilaTalabyaPrintPlanner.TalabyaPrinterOf(map, CLng(Num(saved.Rows(i), "ItemID")))
                If Not SilaTalabyaPrintPlanner.ShouldPrintTicket(printer) Then Continue For
                Dim report As New RptTalabia()
                ' Each per-line ticket is bound to a table holding only line i.
                report.DataSource = SilaTalabyaPrintPlanner.ExtractSingleLineTable(saved, i)
                If message <> "" Then
                    report.XrLabelMessage.Visible = True
                    report.Parameters("Message").Value = message
                End If
                report.Parameters("FatoraNote").Value = note
                report.Parameters("ItemName").Value = saved.Rows(i)("ItemName").ToString()
                report.Parameters("FatoraKmia").Value = saved.Rows(i)("FatoraKmia").ToString()
                report.Parameters("UserName").Value = user.Name
                prints.Add(New KitchenPrint() With {.Printer = printer, .Role = "kitchen", .Report = report})
            Next
        ElseIf kind = 1 Then
            Dim groups = SilaTalabyaPrintPlanner.FetchGroupBuckets(c, CDec(documentId), CDec(sheetId), Nothing)
            For i = 0 To groups.Rows.Count - 1
                Dim category = Num(groups.Rows(i), "ItemCategoryID")
                Dim printer = Convert.ToString(groups.Rows(i)("ItemPrinter"), CultureInfo.InvariantCulture)
                If Not SilaTalabyaPrintPlanner.ShouldPrintTicket(printer) Then Continue For
                Dim details = SilaTalabyaPrintPlanner.FetchGroupDetails(c, CDec(documentId), CDec(sheetId), category, printer, Nothing)
                If details.Rows.Count = 0 Then Continue For
                Dim report As New RptTalabia_Group()
                report.DataSource = details
                If message <> "" Then
                    report.XrLabelMessage.Visible = True
                    report.Parameters("Message").Value = message
                End If
                report.Parameters("FatoraNote").Value = note
                report.Parameters("UserName").Value = user.Name
                prints.Add(New KitchenPrint() With {.Printer = printer.Trim(), .Role = "kitchen", .Report = report})
            Next
        End If

        ' Bar tickets are built for every grouping kind, one per bar printer bucket that has
        ' detail rows.
        Dim bars = SilaTalabyaPrintPlanner.FetchBarPrinterBuckets(c, CDec(documentId), CDec(sheetId), Nothing)
        For i = 0 To bars.Rows.Count - 1
            Dim barPrinter = Convert.ToString(bars.Rows(i)("ItemBarPrinter"), CultureInfo.InvariantCulture)
            If Not SilaTalabyaPrintPlanner.ShouldPrintTicket(barPrinter) Then Continue For
            Dim details = SilaTalabyaPrintPlanner.FetchBarPrinterDetails(c, CDec(documentId), CDec(sheetId), barPrinter, Nothing)
            If details.Rows.Count = 0 Then Continue For
            Dim printer = barPrinter.Trim()
            ' The name is checked again after trimming, because the untrimmed value passed the
            ' earlier check.
            If Not SilaTalabyaPrintPlanner.ShouldPrintTicket(printer) Then Continue For
            Dim report As New RptTalabia_Group()
            report.XrLabelTalabya.Visible = False
            report.XrLabelBar.Visible = True
            If message <> "" Then
                report.XrLabelMessage.Visible = True
                report.Parameters("Message").Value = message
            End If
            report.Parameters("FatoraNote").Value = note
            report.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
            ' The extra bar note appears only when the order is split across more than one bar
            ' printer.
            report.Parameters("BarNote").Value = If(bars.Rows.Count > 1, "يوجد أصـنـاف أخرى لـهذه الـطلبيــة", "")
            report.Parameters("UserName").Value = user.Name
            CType(report, XtraReportBase).DataSource = details
            prints.Add(New KitchenPrint() With {.Printer = printer, .Role = "bar", .Report = report})
        Next
    End Sub

    ''' <summary>
    ''' Adds one notice per printer found over the lines, using the kitchen or bar printer of each
    ''' item. Message is set to text whenever a notice is added, so it stays unchanged when nothing
    ''' is printed.
    ''' </summary>
    Private Shared Sub AddMessages(prints As List(Of KitchenPrint), lines As DataTable, map As Dictionary(Of Long, SilaTalabyaPrintPlanner.EffectivePrinterPair), bar As Boolean, text As String, talabyaNo As Long, barLabelsAlways As Boolean, ByRef message As String)
        Dim printers As String = ""
        For i = 0 To lines.Rows.Count - 1
            Dim itemId = CLng(Num(lines.Rows(i), "ItemID"))
            Dim printer = If(bar, SilaTalabyaPrintPlanner.BarPrinterOf(map, itemId), SilaTalabyaPrintPlanner.TalabyaPrinterOf(map, itemId))
            ' The first line's printer always gets a notice when printable. Its bar labels follow
            ' the bar flag, not barLabelsAlways.
            If i = 0 AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(printer) Then
                prints.Add(MessageReport(printer, bar, bar, text, talabyaNo))
                message = text
                printers &= " " & printer
            End If
            ' Later lines add a notice only when their printer name does not already appear in the
            ' accumulated space-separated list.
            If Not printers.Contains(printer) AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(printer) Then
                ' Kitchen notices never use bar labels. Later bar notices use them only when
                ' barLabelsAlways is set, so on delete only the first bar printer's notice has
                ' them.
                prints.Add(MessageReport(printer, bar, If(Not bar, False, barLabelsAlways), text, talabyaNo))
                message = text
                printers &= " " & printer
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a data-less notice report that shows only the order number and the text.
    ''' </summary>
    Private Shared Function MessageReport(printer As String, bar As Boolean, barLabels As Boolean, text As String, talabyaNo As Long) As KitchenPrint
        Dim report As New RptMessage()
        If barLabels Then
            report.XrLabelTalabya.Visible = False
            report.XrLabelBar.Visible = True
            report.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
        End If
        CType(report, XtraReportBase).DataSource = Nothing
        report.Parameters("TalabyaNo").Value = talabyaNo
        report.Parameters("Message").Value = text
        Return New KitchenPrint() With {.Printer = printer, .Role = "message", .Report = report}
    End Function

    ''' <summary>
    ''' Looks up effective printers for every line's item. Ids are passed as found, so repeated
    ''' items stay repeated.
    ''' </summary>
    Private Shared Function PrinterMap(cs As String, lines As DataTable) As Dictionary(Of Long, SilaTalabyaPrintPlanner.EffectivePrinterPair)
        Dim ids As New List(Of Long)
        For Each line As DataRow In lines.Rows
            ids.Add(CLng(Num(line, "ItemID")))
        Next
        Return SilaTalabyaPrintPlanner.FetchEffectivePrinterMap(New SqlConnection(cs), ids)
    End Function

    Private Shared Function PrintedFlag(cs As String, sheetId As Long, documentId As Long) As Decimal
        ' Rows flagged Del=1 are ignored here, unlike the header read in KitchenDelete.
        Dim row = FirstRow(cs, "SELECT TOP(1) FatoraPrinted FROM TblFatora WHERE Del<>1 AND FatoraID=@f AND DocumentType=@s", "@f", documentId, "@s", sheetId)
        Return Num(row, "FatoraPrinted")
    End Function

    ''' <summary>
    ''' Updates the printed flag outside any transaction, on its own connection, and only for rows
    ''' not flagged deleted.
    ''' </summary>
    Private Shared Sub SetPrinted(cs As String, sheetId As Long, documentId As Long, value As Integer)
        Using c As New SqlConnection(cs)
            c.Open()
            VelratoStoreRepository.Exec(c, Nothing, "UPDATE  TblFatora SET FatoraPrinted=@v WHERE Del<>1 AND FatoraID=@f AND DocumentType=@s", "@v", value, "@f", documentId, "@s", sheetId)
        End Using
    End Sub
End Class
