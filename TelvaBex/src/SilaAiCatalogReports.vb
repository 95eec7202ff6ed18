' Exposes the SQL report catalog to the agent as one tool with two actions. The list action reads
' the catalog view under the caller's web session and prints each report's key, title and visible
' filters. The run action builds a single job row, loads and optionally renders the report through
' SilaWebPrints on an STA thread, and returns its numbers to the model. Both actions need a
' non-empty TurnWebSession, and Run turns any SilaWebRejection into a failed result. Execute
' attaches PDF and/or Excel files, registers the data with the current commitments object, and
' uses statement cards when NativeStatement is set or up to four column totals otherwise.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Public NotInheritable Class SilaAiCatalogReports

    ''' <summary>
    ''' Private, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>تقارير سيلا المعرّفة كبيانات (sila_web.v1_report_catalog) — ما ترسمه
    ''' صفحة التقارير بأرقام مفتاح وعنوان وفلاتر. قائمة ثم تنفيذ: يُعرَض من تقارير
    ''' سيلا نفسها (PDF/Excel) ويولَّد كشف الأرصدة كبطاقة/شرائح. بإذن الجلسة.</summary>
    Public Shared Function Tool() As SilaAgentTool
        ' Only action is required; format is limited to four values, and report_key is meant to
        ' come from an earlier list call.
        Dim schema = SilaAgentText.ObjectSchema(New JProperty() {
            SilaAgentText.Prop("action", "string",
                "list = قائمة التقارير المتاحة وفلاترها؛ run = تشغيل تقرير.", New String() {"list", "run"}),
            SilaAgentText.Prop("search", "string", "list: كلمة من اسم التقرير (اختياري).", Nothing),
            SilaAgentText.Prop("report_key", "string", "run: مفتاح التقرير من list.", Nothing),
            SilaAgentText.Prop("format", "string",
                "run: text (الأرقام فقط) أو pdf (ملف سيلا، الافتراضي) أو xlsx أو both.", New String() {"text", "pdf", "xlsx", "both"})},
            New String() {"action"})
        ' params is added after the builder as an open object with no fixed properties; at run
        ' time its JSON is serialized unchanged into the job row.
        CType(schema("properties"), JObject).Add("params", New JObject(New JProperty("type", "object"), New JProperty("description",
            "run: الفلاتر بأسمائها من list (التواريخ yyyy-MM-dd، الحسابات والأصناف والمخازن بمعرّفاتها من find_*). فلتر غير مذكور = قيمته الافتراضية.")))

        Dim agentTool As New SilaAgentTool() With {
            .Name = "catalog_report",
            .Description = "كل تقارير سيلا الجاهزة (أرصدة، كشوف، مبيعات، مشتريات، مخزون، تحليلات، قوائم مالية…): action=list لمعرفة المفتاح والفلاتر، ثم action=run. يُسلَّم تقرير سيلا نفسه PDF (أو Excel) بصلاحيات المستخدم، وترجع لك أرقامه. استعمله قبل build_report لأي تقرير موجود.",
            .Schema = schema
        }
        ' The handler runs synchronously and wraps its result in an already completed task.
        agentTool.Handler = Function(ctx, args) Task.FromResult(Run(ctx, args))
        Return agentTool
    End Function

    Private Shared Function Run(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim session = VelratoAiEngine.TurnWebSession
        ' Without a web session there is nothing to put into the session context for the catalog
        ' view or the print job, so the tool fails before touching the database.
        If session = Guid.Empty Then
            Return SilaAgentToolResult.Fail("تقارير الكتالوج تعمل من سيلا ويب (جلسة دخول فعّالة).")
        End If
        ' Action is lower-cased so that LIST or Run also match; an empty or unknown action falls
        ' out of the Select to the final failure.
        Dim action = SilaAgentText.Str(args, "action").ToLowerInvariant()
        Try
            Select Case action
                Case "list" : Return List(ctx, session, SilaAgentText.Str(args, "search").Trim())
                Case "run" : Return Execute(ctx, session, args)
            End Select
        Catch rej As SilaWebRejection
            Return SilaAgentToolResult.Fail(SilaWebSyncCenterService.ErrorText(rej.Code, rej.Field, ""))
        End Try
        Return SilaAgentToolResult.Fail("action يجب أن يكون list أو run.")
    End Function

    Private Shared Function Catalog(cs As String, session As Guid) As DataTable
        ' Pooling is off, so the connection that receives the session context is a fresh one that
        ' closes at the end of the Using block.
        Dim b As New SqlConnectionStringBuilder(cs) With {.Pooling = False}
        Using conn As New SqlConnection(b.ConnectionString)
            conn.Open()
            ' The session key must be in SESSION_CONTEXT before the view is queried, so the rows
            ' returned can depend on it; results are ordered by group, sort order, then key.
            VelratoStoreRepository.Exec(conn, Nothing, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@s", "@s", session.ToString())
            Return VelratoStoreRepository.Table(conn, Nothing,
                "SELECT ReportKey,GroupKey,Title,Params,Source FROM sila_web.v1_report_catalog ORDER BY GroupKey,SortOrder,ReportKey")
        End Using
    End Function

    Private Shared Function List(ctx As SilaAgentToolContext, session As Guid, search As String) As SilaAgentToolResult
        Dim rows = Catalog(ctx.ConnectionString, session)
        Dim sb As New Text.StringBuilder()
        ' The count in this header, and RowCount below, is the whole catalog, not the rows left
        ' after the search filter.
        sb.AppendLine("تقارير سيلا المتاحة لهذا المستخدم (" & rows.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture) & "). الصيغة: المفتاح — العنوان — الفلاتر (الاسم:النوع[=الافتراضي]{الخيارات}):")
        For Each r As DataRow In rows.Rows
            Dim title = Convert.ToString(r("Title"), Globalization.CultureInfo.InvariantCulture)
            ' A non-empty search keeps a row only if the text occurs in its title or its key,
            ' ignoring case; an empty search keeps every row.
            If search <> "" AndAlso title.IndexOf(search, StringComparison.OrdinalIgnoreCase) < 0 AndAlso
               Convert.ToString(r("ReportKey"), Globalization.CultureInfo.InvariantCulture).IndexOf(search, StringComparison.OrdinalIgnoreCase) < 0 Then Continue For
            Dim parts As New List(Of String)
            Try
                For Each p As JObject In JArray.Parse(Convert.ToString(r("Params"), Globalization.CultureInfo.InvariantCulture)).OfType(Of JObject)()
                    ' A filter counts as hidden when hidden is the string "true" or a JSON boolean
                    ' true, and hidden filters are left out of the listing.
                    If p.Value(Of String)("hidden") = "true" OrElse (p("hidden") IsNot Nothing AndAlso p("hidden").Type = JTokenType.Boolean AndAlso p.Value(Of Boolean)("hidden")) Then Continue For
                    Dim s = p.Value(Of String)("name") & ":" & p.Value(Of String)("kind")
                    ' Example: a filter with name store, kind int, default 1 and option values 1
                    ' and 2 prints as store:int=1{1|2}; a null default adds nothing.
                    If p("default") IsNot Nothing AndAlso p("default").Type <> JTokenType.Null Then s &= "=" & p("default").ToString()
                    Dim opts = TryCast(p("options"), JArray)
                    ' Only the first eight option values are shown.
                    If opts IsNot Nothing AndAlso opts.Count > 0 Then s &= "{" & String.Join("|", opts.OfType(Of JObject)().Take(8).Select(Function(o) o.Value(Of String)("value"))) & "}"
                    parts.Add(s)
                Next
            Catch : End Try
            sb.AppendLine("- " & Convert.ToString(r("ReportKey"), Globalization.CultureInfo.InvariantCulture) & " — " & title &
                          If(parts.Count > 0, " — " & String.Join("، ", parts), ""))
        Next
        ' The text sent to the model is cut to 12000 characters by Truncate.
        Return New SilaAgentToolResult() With {.Succeeded = True, .RowCount = rows.Rows.Count, .TextForModel = SilaAgentText.Truncate(sb.ToString(), 12000)}
    End Function

    Friend Shared Function Execute(ctx As SilaAgentToolContext, session As Guid, args As JObject) As SilaAgentToolResult
        ' The key is trimmed and lower-cased before it goes into the job row and the PDF file
        ' name.
        Dim key = SilaAgentText.Str(args, "report_key").Trim().ToLowerInvariant()
        If key = "" Then Return SilaAgentToolResult.Fail("report_key مطلوب (من action=list).")
        Dim output = SilaAgentText.Str(args, "format").ToLowerInvariant()
        ' Any other format, including an empty one, becomes pdf.
        If output <> "text" AndAlso output <> "xlsx" AndAlso output <> "both" Then output = "pdf"
        ' Missing or non-object params become an empty object, so the job row always carries a
        ' JSON object.
        Dim params = TryCast(args("params"), JObject), spParams = If(params, New JObject())

        Dim cs = ctx.ConnectionString
        ' The job row's Output is always pdf whatever format was asked; format only decides which
        ' files are attached below.
        Dim job = JobRow(key, spParams, session, ctx.Session.UserNo)
        Dim pu = SilaWebPrints.LoadPrintUser(cs, ctx.Session.UserNo)
        ' LoadReport and RenderReport go through OnSta, which runs them on a dedicated STA thread
        ' and rethrows their exceptions here.
        Dim report = OnSta(Function() SilaWebPrints.LoadReport(cs, pu, job, False))
        Dim title = Convert.ToString(report.Entry("Title"), Globalization.CultureInfo.InvariantCulture)
        ' Column renaming and aggregate marks are applied to a copy, which then feeds the cards,
        ' the Excel file and the model text.
        Dim dt = Captioned(report)

        If SilaAgentCommitments.Current IsNot Nothing Then SilaAgentCommitments.Current.RegisterReportData(dt)
        ' Shown filters with a null value are skipped, and dates print as yyyy-MM-dd through
        ' ShownText.
        Dim shown = String.Join("، ", report.Shown.Where(Function(p) p.Value IsNot Nothing).Select(Function(p) p.Key & ": " & ShownText(p.Value)))

        Dim attachments As New List(Of SilaTelegramDocumentAttachment)()
        If output = "pdf" OrElse output = "both" Then
            Dim pdf = OnSta(Function() SilaWebPrints.RenderReport(cs, pu, job, report))
            Dim pdfDir = IO.Path.Combine(IO.Path.GetTempPath(), "SilaAi", "PdfResults")
            IO.Directory.CreateDirectory(pdfDir)
            ' Each PDF gets a unique name under the temp folder: the key plus the first eight hex
            ' digits of a new GUID, for example sales-1a2b3c4d.pdf.
            Dim pdfPath = IO.Path.Combine(pdfDir, key & "-" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".pdf")
            IO.File.WriteAllBytes(pdfPath, pdf)
            Dim dbFileName = SilaWebPrints.FileNameFor(cs, job)
            ' A file name from FileNameFor wins; an empty one falls back to the title plus .pdf.
            attachments.Add(New SilaTelegramDocumentAttachment() With {.DocumentPath = pdfPath,
                .DocumentFileName = If(dbFileName = "", title & ".pdf", dbFileName),
                .DocumentCaption = title, .DocumentMimeType = "application/pdf", .NativeSilaReport = True})
        End If
        If output = "xlsx" OrElse output = "both" Then
            ' Excel is written only when the table has rows; the flag after shown is true when
            ' there are more than six columns.
            If dt.Rows.Count > 0 Then attachments.AddRange(SilaAiReportFiles.Write(dt, title, shown, dt.Columns.Count > 6, False, True, Nothing))
        End If

        ' أرقام البطاقة/الشرائح العامة.
        Dim det = report.NativeStatement
        Dim com = SilaAgentCommitments.Current
        Dim cards As List(Of KeyValuePair(Of String, Decimal))
        If det IsNot Nothing Then
            ' Opening comes from amount index 0, the debit and credit totals from index 1; closing
            ' adds the index-1 balance amount to opening, so opening 100 with 40 gives closing
            ' 140.
            Dim opening = det.Amount(0, "__Number_TreeMelsavel"), debit = det.Amount(1, "__Number_Debit"), credit = det.Amount(1, "__Number_Credit")
            Dim closing = opening + det.Amount(1, "__Number_TreeMelsavel")
            cards = New List(Of KeyValuePair(Of String, Decimal))() From {
                New KeyValuePair(Of String, Decimal)("رصيد أول المدة", opening),
                New KeyValuePair(Of String, Decimal)("مجموع المدين", debit),
                New KeyValuePair(Of String, Decimal)("مجموع الدائن", credit),
                New KeyValuePair(Of String, Decimal)("الرصيد الختامي", closing)}
            If com IsNot Nothing Then com.AddStatementCard(det.AccountName, det.FromDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture), det.ToDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture), opening, debit, credit, closing, det.Rows.Rows.Count)
        Else
            ' Without a statement, up to four totals from the captioned table serve as cards.
            cards = SilaAiReportFiles.Totals(dt).Take(4).ToList()
            If com IsNot Nothing Then com.AddReportCard(title, shown, dt.Rows.Count, cards)
        End If

        Dim sb As New Text.StringBuilder()
        sb.AppendLine("«" & title & "» (" & key & ")" & If(shown <> "", " — " & shown, "") & ": " &
                      dt.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " صف" & If(report.Truncated, " (مقتطع)", "") & ".")
        ' The attachment kind is read from the file name, so any file not ending in .xlsx is
        ' reported as PDF.
        If attachments.Count > 0 Then sb.AppendLine("REPORT_FILES: أُرفق للمستخدم " & String.Join(" و", attachments.Select(Function(d) If(d.DocumentFileName.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase), "Excel", "PDF"))) & ". لا تعِد الجدول كاملًا.")
        ' This note is added only for a statement that has a PDF attached.
        If det IsNot Nothing AndAlso attachments.Any(Function(document) String.Equals(document.DocumentMimeType, "application/pdf", StringComparison.OrdinalIgnoreCase)) Then sb.AppendLine("[سيُرفق تحت ردك ملف PDF بتصميم سيلا تلقائيًا (لا تطلب output=pdf ولا تعتذر عن الملف). اكتب الملخص والتحليل فقط.]")
        ' Values get thousands separators and no trailing zeros, so 1234.50 prints as 1,234.5.
        For Each c In cards : sb.AppendLine("إجمالي «" & c.Key & "»: " & c.Value.ToString("#,##0.############################", Globalization.CultureInfo.InvariantCulture)) : Next
        sb.Append(SilaAgentText.TableForModel(dt, 30, 3500))
        Dim result As New SilaAgentToolResult() With {.Succeeded = True, .RowCount = dt.Rows.Count, .TextForModel = sb.ToString()}
        ' The user-facing document batch is set only when at least one file was attached.
        If attachments.Count > 0 Then result.UserFacing = SilaProcessResult.CreateDocumentBatch("«" & title & "»", attachments, "", dt.Rows.Count, "silaai_catalog_report")
        Return result
    End Function

    Friend Shared Function JobRow(key As String, parameters As JObject, session As Guid, userNo As Long) As DataRow
        ' The row stays attached to this new table; only the row is returned, and it supplies the
        ' key, params, session and user to the print calls.
        Dim t As New DataTable()
        t.Columns.Add("Kind", GetType(String)) : t.Columns.Add("ReportKey", GetType(String)) : t.Columns.Add("Params", GetType(String)) : t.Columns.Add("SessionID", GetType(Guid)) : t.Columns.Add("UserNo", GetType(Long)) : t.Columns.Add("Output", GetType(String))
        Dim r = t.NewRow() : r("Kind") = "report" : r("ReportKey") = key : r("Params") = parameters.ToString(Newtonsoft.Json.Formatting.None) : r("SessionID") = session : r("UserNo") = userNo : r("Output") = "pdf" : t.Rows.Add(r) : Return r
    End Function



    ''' <summary>نسخة من بيانات التقرير تحمل أعمدته عناوينها (caption) وعلامة الجمع
    ''' (SilaAggregate) لكل عمود معلن في مواصفة التقرير.</summary>
    Private Shared Function Captioned(report As SilaWebPrints.ReportResult) As DataTable
        ' Copying keeps report.Data untouched while columns are renamed and marked.
        Dim dt = report.Data.Copy()
        ' عناوين فريدة: عمودان بنفس النص يضربان مفتاح الخادم في لوحات المرئيات.
        Dim used As New HashSet(Of String)(StringComparer.Ordinal)
        For Each c In report.Columns
            Dim key = c.Value(Of String)("key")
            ' Columns declared in the specification but absent from the data are skipped.
            If key IsNot Nothing AndAlso dt.Columns.Contains(key) Then
                ' الإجماليات: كل عمود أُعلن total=true ولم تُقتطع بيانات التقرير يُعلَّم sum،
                ' وغيره none (total غير مذكور = لا يُجمَع).
                dt.Columns(key).ExtendedProperties("SilaAggregate") = If(Not report.Truncated AndAlso c("total") IsNot Nothing AndAlso c("total").Type = JTokenType.Boolean AndAlso c.Value(Of Boolean)("total"), "sum", "none")
                Dim caption = If(c.Value(Of String)("caption"), key).Trim()
                ' عناوين فريدة: عمودان بنفس النص يضربان مفتاح الخادم في لوحات المرئيات
                If caption = "" OrElse Not used.Add(caption) Then caption = key
                dt.Columns(key).ColumnName = caption
            End If
        Next
        Return dt
    End Function

    Private Shared Function ShownText(value As Object) As String
        If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Runs work on a new background STA thread and blocks the caller until it finishes.
    ''' </summary>
    Private Shared Function OnSta(Of T)(work As Func(Of T)) As T
        Dim value As T = Nothing
        Dim failure As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Dim worker As New Threading.Thread(Sub()
                                               Try
                                                   value = work()
                                               Catch ex As Exception
                                                   failure = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                                               End Try
                                           End Sub) With {.IsBackground = True}
        worker.SetApartmentState(Threading.ApartmentState.STA)
        worker.Start()
        worker.Join()
        ' The failure is rethrown after Join with its original stack trace, so the caller sees the
        ' worker's exception as if thrown here.
        If failure IsNot Nothing Then failure.Throw()
        Return value
    End Function

End Class
