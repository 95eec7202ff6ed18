' Checks that a report-studio caller's session, company binding and permission generations still
' match the database before any studio work runs. It then builds the catalog the client and the AI
' model see, validates report definitions by source kind, and drives AI generation of definitions.
' In GenerateCoreAsync, access and quota are checked and a catalog is built without sharing and
' templates. A request body is built with cached system-prompt blocks, and replies are sent,
' metered, parsed, entity-resolved or validated, and access is reconfirmed, with up to three
' corrective rounds. The two system-prompt strings are shared, built once and guarded by one lock.
' Dataset access runs inside an EnterActor scope that callers must dispose.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Holds only shared members; the private constructor keeps it from being instantiated.
''' </summary>
Friend NotInheritable Class SilaReportStudioService
    ''' <summary>
    ''' Total number of tries, including the first, that RetryOnDeadlock allows, so a deadlocked
    ''' action is rerun at most twice.
    ''' </summary>
    Friend Const DeadlockAttempts As Integer = 3

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Opens an isolated execution-user scope and fills its current user, user row and table,
    ''' program snapshot and work branch from the context. The caller must dispose the returned
    ''' scope, usually with Using, so those values do not outlive the studio call.
    ''' </summary>
    Friend Shared Function EnterActor(ByVal context As VelratoReportStudioContext) As IDisposable
        Dim scope = SilaExecutionUserContext.BeginIsolatedScope()
        Dim current = SilaExecutionUserContext.Current
        current.User = context.Actor.ToString(Globalization.CultureInfo.InvariantCulture)
        current.UserDr = context.UserRow
        ' With no user row the table is left as Nothing rather than dereferencing a null row.
        current.UserDt = If(context.UserRow Is Nothing, Nothing, context.UserRow.Table)
        current.ProgDt = context.ProgramSnapshot
        ' Expects the program snapshot to hold at least one row; an empty table makes Rows(0)
        ' throw here.
        current.ProgDr = context.ProgramSnapshot.Rows(0)
        current.CurrentBranchID = context.WorkBranch
        Return scope
    End Function

    ''' <summary>
    ''' The authority check runs first, so a stale session is reported before the product check.
    ''' </summary>
    Friend Shared Sub Demand(ByVal context As VelratoReportStudioContext)
        DemandCurrentAuthority(context)
        If Not SilaReportStudioAccess.IsSilaProduct() Then Throw New UnauthorizedAccessException("استوديو التقارير متاح في نظام سيلا.")
    End Sub

    ''' <summary>
    ''' Returns the evaluated capabilities so callers can branch on AiMode, for example to choose
    ''' the admin route or the quota gate.
    ''' </summary>
    Friend Shared Function DemandAi(ByVal context As VelratoReportStudioContext) As SilaReportStudioCapabilities
        Demand(context)
        Dim capabilities = SilaReportStudioAccess.Evaluate(context, True)
        If Not capabilities.CanGenerateAi Then
            ' A quota refusal is raised as VelratoAiQuotaException, so it stays distinct from a
            ' permission refusal.
            If capabilities.ReasonCode = "quota" Then Throw New VelratoAiQuotaException(capabilities.ReasonText, "studio_quota", Nothing)
            Throw New UnauthorizedAccessException(capabilities.ReasonText)
        End If
        Return capabilities
    End Function

    ''' <summary>
    ''' Re-captures access inputs after generation and rejects the result if the mode the request
    ''' started under no longer holds. Only "admin" and "licensed" are accepted; any other mode
    ''' string, including Nothing, throws.
    ''' </summary>
    Friend Shared Sub ReconfirmAi(ByVal context As VelratoReportStudioContext, ByVal mode As String)
        Demand(context)
        Dim inputs = SilaReportStudioAccess.Capture(context, False)
        If mode = "admin" Then
            ' Admin mode fails for web sessions, an inactive workspace shell or a missing admin
            ' credential. The company-administrator requirement is skipped only when Actor is 0.
            If inputs.IsWeb OrElse
                (inputs.Actor <> 0 AndAlso Not inputs.CompanyAdministrator) OrElse Not inputs.WorkspaceShellActive OrElse Not inputs.AdminCredentialPresent Then
                Throw New UnauthorizedAccessException("تغيرت الجلسة أو الإتاحة؛ أعد الطلب.")
            End If
        ElseIf mode = "licensed" Then
            If Not inputs.AiPermission OrElse Not inputs.AiLicence Then Throw New UnauthorizedAccessException("تغيرت الجلسة أو الإتاحة؛ أعد الطلب.")
        Else
            Throw New UnauthorizedAccessException("تغيرت الجلسة أو الإتاحة؛ أعد الطلب.")
        End If
    End Sub

    ''' <summary>
    ''' Repeats the authority and product gates of Demand, then requires the BarSilaAi report flag
    ''' and the AI licence; it does not go through Evaluate, so no quota reason is consulted here.
    ''' </summary>
    Friend Shared Sub DemandAiLicensed(ByVal context As VelratoReportStudioContext)
        DemandCurrentAuthority(context)
        If Not SilaReportStudioAccess.IsSilaProduct() Then Throw New UnauthorizedAccessException("استوديو التقارير متاح في نظام سيلا.")
        If Not context.ReportAllowed("BarSilaAi") OrElse Not VelratoModuleAccessService.HasVelratoAiLicence() Then
            Throw New UnauthorizedAccessException("محرك التقارير يحتاج صلاحية وترخيص سيلا AI.")
        End If
    End Sub

    ''' <summary>
    ''' Runs a cheap in-memory validity check first, then re-reads authority state from the
    ''' database. A failed comparison throws UnauthorizedAccessException, with different messages
    ''' for data-privacy changes and company-permission changes.
    ''' </summary>
    Friend Shared Sub DemandCurrentAuthority(ByVal context As VelratoReportStudioContext)
        If context Is Nothing OrElse Not context.StillValidBeforeLockedDemand() Then
            Throw New UnauthorizedAccessException("تغيرت الجلسة أو الشركة أو الصلاحيات؛ أعد فتح التقرير.")
        End If
        ' The whole connection and transaction block is the retried unit, so a deadlock victim
        ' reruns with a fresh connection and transaction.
        RetryOnDeadlock(Sub()
                            Using connection As New SqlConnection(context.Source)
                                connection.Open()
                                ' Serializable isolation plus the company read lock keeps the
                                ' privacy generation, the actor's native generation and the source
                                ' binding consistent with one another during the comparison.
                                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                                    SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                                    ' The privacy generation is compared before the permission
                                    ' generation, so a change to both is reported as a
                                    ' data-privacy change.
                                    If SilaAiArtifactAuthority.ReadPrivacyWithin(connection, transaction) <> context.PrivacyGeneration Then
                                        Throw New UnauthorizedAccessException("تغيرت صلاحيات البيانات؛ أعد فتح التقرير.")
                                    End If
                                    If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(connection, transaction, context.Actor) <> context.Generation OrElse
                                       SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> context.SourceBinding Then
                                        Throw New UnauthorizedAccessException("تغيرت صلاحيات الشركة؛ أعد فتح التقرير.")
                                    End If
                                    ' Reached only when every comparison matched; an exception
                                    ' before it leaves the transaction uncommitted when it is
                                    ' disposed.
                                    transaction.Commit()
                                End Using
                            End Using
                        End Sub)
    End Sub

    ''' <summary>
    ''' Runs the action and, for SQL error 1205 only, waits 150 ms times the attempt number and
    ''' tries again. With three attempts: failure one waits 150 ms, failure two waits 300 ms, and
    ''' failure three no longer matches the filter, so the exception propagates. Any other exception
    ''' propagates at once. The action must be safe to run more than once.
    ''' </summary>
    Friend Shared Sub RetryOnDeadlock(ByVal action As Action)
        Dim attempt = 1
        Do
            Try
                action()
                Exit Do
            Catch ex As SqlException When ex.Number = 1205 AndAlso attempt < DeadlockAttempts
                System.Threading.Thread.Sleep(150 * attempt)
            End Try
            ' Success leaves through Exit Do, so the counter advances only after a caught
            ' deadlock.
            attempt += 1
        Loop While attempt <= DeadlockAttempts
    End Sub

    ''' <summary>
    ''' Builds the studio catalog payload, which GenerateCoreAsync also sends to the model. It
    ''' contains the permitted datasets, the free-query note, native reports, templates, sharing for
    ''' administrators, capabilities and, on desktop, archive years.
    ''' </summary>
    Friend Shared Function Catalog(ByVal context As VelratoReportStudioContext) As JObject
        Demand(context)
        Dim datasets As New JArray()
        Using EnterActor(context)
            ' Providers are enumerated inside the actor scope, and a provider is listed only if
            ' the registry can find it and its report flag is allowed for this context.
            For Each provider In VelratoReportDatasetRegistry.Catalog(context)
                Dim entry = VelratoReportDatasetRegistry.Find(provider.DatasetId)
                If entry IsNot Nothing AndAlso context.ReportAllowed(entry.ReportFlag) Then
                    datasets.Add(New JObject(
                        New JProperty("dataset_id", provider.DatasetId),
                        New JProperty("title", provider.Title),
                        New JProperty("description", provider.Description),
                        New JProperty("grain", provider.Grain),
                        New JProperty("schema_version", provider.SchemaVersion),
                        New JProperty("implemented", provider.Implemented),
                        New JProperty("dimensions", Fields(provider.Dimensions)),
                        New JProperty("measures", Fields(provider.Measures)),
                        New JProperty("params", Fields(provider.Params)),
                        New JProperty("relationships", New JArray()),
                        New JProperty("notes", New JArray(provider.Notes))))
                End If
            Next
        End Using
        ' Authority is demanded again after the dataset enumeration, so capabilities and the rest
        ' of the payload are read against a state confirmed after that work.
        Demand(context)
        Dim capabilities = SilaReportStudioAccess.Evaluate(context, True).ToJson()
        ' Design is always granted here, while share and templates follow IsAdministrator.
        capabilities("design") = True
        capabilities("share") = SilaReportStudioRepository.IsAdministrator(context)
        capabilities("templates") = SilaReportStudioRepository.IsAdministrator(context)
        Dim freeQuery = VelratoReportStudioFreeQuery.Available(context)
        Dim templates As JArray
        ' Only permission failures abort the catalog. Any other template failure is logged and
        ' replaced with an empty list, so the rest of the catalog still loads.
        Try
            templates = VelratoReportStudioTemplates.Catalog(context)
        Catch ex As UnauthorizedAccessException
            Throw
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.TemplatesCatalog", "", Nothing)
            templates = New JArray()
        End Try
        Dim payload = New JObject(
            New JProperty("definition_version", 1),
            New JProperty("datasets", datasets),
            New JProperty("free_query", New JObject(
                New JProperty("available", freeQuery),
                New JProperty("note", If(freeQuery, "الاستعلام الحر متاح لمدير النظام الأصلي على هذا الجهاز حين يعجز كل مصدر وتقرير أصلي؛ نتيجته ليست تقرير سيلا رسميًا.", "الاستعلام الحر متاح لمدير النظام الأصلي على جهاز سيلا فقط.")))),
            New JProperty("reports", VelratoReportStudioCatalog.Entries(context)),
            New JProperty("templates", templates),
            New JProperty("sharing", If(SilaReportStudioRepository.IsAdministrator(context),
                                       SilaReportStudioRepository.Execute(context, "sharing", New JObject(), Nothing),
                                       New JObject())),
            New JProperty("capabilities", capabilities))
        ' Archive years are added only for non-web contexts, with period dates in invariant
        ' yyyy-MM-dd form.
        If Not context.IsWeb Then
            Dim archiveYears As New JArray()
            For Each yearItem In VelratoReportStudioArchives.List(context)
                archiveYears.Add(New JObject(
                    New JProperty("fiscal_year", yearItem.FiscalYear),
                    New JProperty("from", yearItem.PeriodFrom.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)),
                    New JProperty("to", yearItem.PeriodTo.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))))
            Next
            payload("archive_years") = archiveYears
        End If
        Return payload
    End Function

    ''' <summary>
    ''' Maps field metadata to the JSON shape the client and model read. The caption is written
    ''' under both caption and label, and currency and unit appear only when they are not Nothing.
    ''' </summary>
    Private Shared Function Fields(ByVal entries As IEnumerable(Of SilaReportFieldMetadata)) As JArray
        Dim result As New JArray()
        For Each entry In entries
            Dim item As New JObject(
                New JProperty("key", entry.Key),
                New JProperty("caption", entry.Caption),
                New JProperty("label", entry.Caption),
                New JProperty("type", entry.Type),
                New JProperty("aggregates", New JArray(entry.Aggregates)))
            If entry.Currency IsNot Nothing Then item("currency") = entry.Currency
            If entry.Unit IsNot Nothing Then item("unit") = entry.Unit
            result.Add(item)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Parses the definition and throws ArgumentException with all parse errors joined by " | ". It
    ''' checks the shape of every column key, then validates by source kind: catalog, analysis and
    ''' query are handled explicitly, and any other kind is treated as a registry dataset id.
    ''' </summary>
    Friend Shared Function Validate(ByVal context As VelratoReportStudioContext, ByVal definition As JObject) As VelratoReportDefinition
        Demand(context)
        Dim parsed = VelratoReportDefinition.Parse(definition)
        If Not parsed.Ok Then Throw New ArgumentException(String.Join(" | ", parsed.Errors))
        For Each column In parsed.Definition.Columns
            ' مفتاح كل عمود يُتحقق منه هنا بنمط اسم آمن.
            If Not Regex.IsMatch(column.Key, "^[A-Za-z_][A-Za-z0-9_]{0,79}$") Then Throw New ArgumentException("اسم الحقل المحسوب غير صالح.")
        Next
        ' Catalog definitions are checked against the metadata of the named native report, and the
        ' errors are joined like parse errors.
        If parsed.Definition.SourceKind = "catalog" Then
            Dim catalogEntry = VelratoReportStudioCatalog.Entry(context, parsed.Definition.SourceKey)
            Dim catalogErrors As New List(Of String)()
            If Not SilaReportStudio.Validate(parsed.Definition, VelratoReportStudioCatalog.Metadata(catalogEntry), catalogErrors) Then
                Throw New ArgumentException(String.Join(" | ", catalogErrors))
            End If
            Return parsed.Definition
        End If
        If parsed.Definition.SourceKind = "analysis" Then
            SilaReportStudioAnalysis.Validate(context, parsed.Definition)
            Return parsed.Definition
        End If
        ' For query sources, the only check here beyond parsing and key shape is that free query
        ' is available to this context.
        If parsed.Definition.SourceKind = "query" Then
            ' الاستعلام الحر حصرًا لمن أُتيح له، ونتيجته لا تُعتمد كتقرير سيلا رسمي.
            If Not VelratoReportStudioFreeQuery.Available(context) Then Throw New UnauthorizedAccessException("الاستعلام الحر متاح لمدير النظام الأصلي فقط على جهاز سيلا.")
            Return parsed.Definition
        End If
        Dim provider = VelratoReportDatasetRegistry.Find(parsed.Definition.SourceKey)
        ' An unknown dataset and a forbidden one give the same refusal.
        If provider Is Nothing OrElse Not context.ReportAllowed(provider.ReportFlag) Then Throw New UnauthorizedAccessException("المصدر غير متاح بصلاحياتك الحالية.")
        ' Archived-year requests are refused on web sessions and for providers without year
        ' support, before any metadata is read.
        If parsed.Definition.YearsRequested Then
            If context.IsWeb Then Throw New UnauthorizedAccessException("تقارير السنوات المؤرشفة متاحة من سطح المكتب على جهاز سيلا فقط.")
            If Not provider.SupportsYears Then Throw New ArgumentException("هذا المصدر يقرأ السنة الحالية فقط.")
        End If
        ' Describe and year extension run inside the actor scope, so the metadata reflects the
        ' current user, program and branch.
        Using EnterActor(context)
            Dim errors As New List(Of String)()
            Dim metadata = provider.Describe(context)
            If parsed.Definition.YearsRequested Then metadata = SilaReportStudioYears.ExtendMetadata(metadata)
            ' An unimplemented source raises InvalidOperationException rather than
            ' ArgumentException; GenerateCoreAsync catches both as a reason to ask the model for a
            ' correction.
            If Not metadata.Implemented Then Throw New InvalidOperationException("هذا المصدر لم يرتبط بعد بمزوّد بيانات معتمد.")
            If Not SilaReportStudio.Validate(parsed.Definition, metadata, errors) Then Throw New ArgumentException(String.Join(" | ", errors))
        End Using
        Return parsed.Definition
    End Function

    ''' <summary>
    ''' Forwards to the dialogue layer; the arguments are reordered there, with dialogue and
    ''' requestID placed before the token.
    ''' </summary>
    Friend Shared Function GenerateAsync(ByVal context As VelratoReportStudioContext,
                                         ByVal prompt As String,
                                         ByVal current As JObject,
                                         ByVal token As Threading.CancellationToken,
                                         Optional ByVal dialogue As JObject = Nothing,
                                         Optional ByVal requestID As Guid = Nothing,
                                         Optional ByVal history As JArray = Nothing) As Task(Of JObject)
        Return SilaReportStudioDialogue.GenerateAsync(context, prompt, current, dialogue, requestID, token, history)
    End Function

    ''' <summary>
    ''' Meters one model call. The prompt side counts input plus cache-read plus cache-write tokens.
    ''' For example, 1000 input, 200 output, 500 cache-read and 300 cache-write tokens give 1800
    ''' prompt tokens and a captured total of 2000. A call with no tokens registers nothing.
    ''' </summary>
    Friend Shared Sub RegisterGenerateUsage(ByVal response As SilaAiClaudeClient.Result, ByVal access As SilaReportStudioCapabilities, ByVal clientId As String, ByVal liteOnly As Boolean, ByVal prompt As String, ByVal logContext As SilaAiLogContext)
        Dim totalTokens = response.InputTokens + response.OutputTokens + response.CacheReadTokens + response.CacheWriteTokens
        If totalTokens > 0 Then
            Dim promptTokens = response.InputTokens + response.CacheReadTokens + response.CacheWriteTokens
            AiProviderClient.AddCapturedUsage(response.Model, promptTokens,
                                              response.OutputTokens, response.CacheReadTokens,
                                              0, promptTokens + response.OutputTokens, response.CostUsd, False)
            ' Admin mode books usage against a fixed admin client id with a "studio-admin:" route
            ' tag. Other modes use the quota gate's client id and lite flag with a "studio:" tag.
            If access.AiMode = "admin" Then
                SilaAiQuotaService.RegisterUsage("sila-admin-studio", response.Model, promptTokens, response.OutputTokens, response.CostUsd, prompt, False, False, "studio-admin:" & response.Route, logContext)
            Else
                SilaAiQuotaService.RegisterUsage(clientId, response.Model, promptTokens, response.OutputTokens, response.CostUsd, prompt, liteOnly, False, "studio:" & response.Route, logContext)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cuts a single JSON object out of model text and returns an empty string for null, blank or
    ''' brace-less input, which the JSON reader then rejects.
    ''' </summary>
    Friend Shared Function ExtractJsonObject(ByVal text As String) As String
        If text Is Nothing Then Return ""
        Dim trimmed = text.Trim()
        If trimmed.Length = 0 Then Return ""
        ' For a fenced reply, the first line with its language tag is dropped and text is kept up
        ' to the last fence. For example, a json-tagged fence around {"a":1} yields {"a":1}, and
        ' with no closing fence the rest of the text is kept.
        If trimmed.StartsWith("```", StringComparison.Ordinal) Then
            Dim firstBreak = trimmed.IndexOf(vbLf, StringComparison.Ordinal)
            If firstBreak < 0 Then Return ""
            Dim fence = trimmed.LastIndexOf("```", StringComparison.Ordinal)
            Return (If(fence > firstBreak, trimmed.Substring(firstBreak + 1, fence - firstBreak - 1), trimmed.Substring(firstBreak + 1))).Trim()
        End If
        ' Prose around an object is trimmed from the first { to the last }; for example, Here:
        ' {"a":1} done yields {"a":1}. Text that already starts with { is returned whole, and
        ' trailing data is caught later by the reader.
        If Not trimmed.StartsWith("{", StringComparison.Ordinal) Then
            Dim first = trimmed.IndexOf("{"c)
            Dim last = trimmed.LastIndexOf("}"c)
            If first < 0 OrElse last <= first Then Return ""
            trimmed = trimmed.Substring(first, last - first + 1)
        End If
        Return trimmed
    End Function

    ''' <summary>
    ''' Process-wide caches of the general and free-query system prompts, each built on first use;
    ''' the lock below serializes both builds.
    ''' </summary>
    Private Shared _studioSystemBlockA As String
    Private Shared _studioSystemBlockFreeQuery As String
    Private Shared ReadOnly _studioSystemLock As New Object()

    ''' <summary>
    ''' Returns the same cached string on every call after the first, which keeps the first system
    ''' block identical across requests.
    ''' </summary>
    Friend Shared Function StudioSystemPrompt() As String
        SyncLock _studioSystemLock
            If _studioSystemBlockA IsNot Nothing Then Return _studioSystemBlockA
            Dim blockA = New StringBuilder()
            blockA.AppendLine(VelratoAiEngine.Knowledge("SILA_AI_PERSONA.md"))
            blockA.AppendLine()
            blockA.AppendLine("## دورك في استوديو التقارير")
            blockA.AppendLine("تصمم تعريف تقرير واحد لكل طلب، وتكمل طلبات المتابعة على التعريف الحالي؛ لا تكلم المستخدم نصًا خارج JSON.")
            blockA.AppendLine()
            blockA.AppendLine(StudioRules())
            _studioSystemBlockA = blockA.ToString().Trim()
            Return _studioSystemBlockA
        End SyncLock
    End Function

    ''' <summary>
    ''' The free-query variant is the general block followed by the free-query rules and the
    ''' database notes. It calls StudioSystemPrompt() while holding the same lock, which works
    ''' because SyncLock is re-entrant on one thread.
    ''' </summary>
    Friend Shared Function StudioSystemPrompt(ByVal includeFreeQuery As Boolean) As String
        ' قواعد الاستعلام الحر تدخل كتلة النظام المخزّنة مؤقتًا فقط لمن أُتيح له،
        ' فتبقى كتلة التعليمات العامة بلا تغيير لغيره.
        If Not includeFreeQuery Then Return StudioSystemPrompt()
        SyncLock _studioSystemLock
            If _studioSystemBlockFreeQuery IsNot Nothing Then Return _studioSystemBlockFreeQuery
            Dim blockF = New StringBuilder()
            blockF.AppendLine(StudioSystemPrompt())
            blockF.AppendLine()
            blockF.AppendLine(FreeQueryRules())
            blockF.AppendLine()
            blockF.AppendLine(VelratoAiEngine.Knowledge("SILA_AI_DATABASE.md"))
            _studioSystemBlockFreeQuery = blockF.ToString().Trim()
            Return _studioSystemBlockFreeQuery
        End SyncLock
    End Function

    ''' <summary>
    ''' Only reaches the model through the free-query block, so contexts without free query never
    ''' receive these rules.
    ''' </summary>
    Private Shared Function FreeQueryRules() As String
        ' قواعد الاستعلام الحر — قطعة قصيرة تُلحق بالتعليمات المخزّنة مؤقتًا لمن أُتيح له
        ' حصرًا؛ لا تدخل في الكتلة العامة التي يراها غيره.
        Dim s = New StringBuilder()
        s.AppendLine("## الاستعلام الحر (متاح لهذا المستخدم فقط)")
        s.AppendLine("- استعمل source:{kind:'query',sql,purpose} فقط حين لا يجيب الطلبَ مصدرٌ من datasets ولا تقريرٌ من reports؛ المصادر المنسقة أدق وأسلم دائمًا.")
        s.AppendLine("- اتبع قواعد قاعدة البيانات المرفقة حرفيًا: نوع المستند من الدفتر (JOIN TblSheet على DocumentType)، استبعد المحذوف والمعلق (ISNULL(Del,0)<>1 وISNULL(DocumentWait,0)<>1)، واربط بنود الفواتير برأسها على FatoraID+DocumentType معًا، ولا تذكر التكلفة أو الربح إلا إن طُلبا صراحة.")
        s.AppendLine("- استعلام واحد SELECT أو WITH بلا تعليقات، بأعمدة صريحة وأسماء إنجليزية مستعارة (AS doc_no) والعناوين العربية في columns.caption، وpurpose شرحٌ عربي قصير لما يحسبه.")
        s.AppendLine("- اذكر في explanation أن النتيجة استعلام حر وليست تقرير سيلا رسميًا.")
        Return s.ToString().Trim()
    End Function

    ''' <summary>
    ''' The opening rules are joined with Append and form one paragraph; the dialogue rules after it
    ''' use AppendLine, one rule per line.
    ''' </summary>
    Private Shared Function StudioRules() As String
        Dim builder = New StringBuilder()
        builder.Append("أنت مصمم تقارير سيلا. أعد JSON فقط {definition:...,explanation:...,suggestions:[...]} أو {clarification:...}. ")
        builder.Append("استعمل فقط المصادر implemented=true والحقول والعمليات المعلنة في القاموس. لا SQL ولا سكربتات ولا تخمين حقول. ")
        builder.Append("دليل اختيار المصدر: ملخصات البيع والشراء من رؤوس الفواتير invoice_headers؛ الأصناف والكميات المبيعة أو المشتراة بالصنف أو الحساب أو المخزن من سطور الفواتير invoice_lines؛ سندات القبض والدفع من receipt_headers؛ حركة الحسابات والمصروفات ومراكز التكلفة من سطور القيود journal_lines؛ أرصدة الأصناف الحالية في المخازن من item_stock؛ رصيد حساب واحد موثّق من account_balances؛ وإذا وُجد تقرير أصلي مطابق في reports ففضّله على أي مصدر. ")
        builder.Append("اعرض الأسماء (حقول *_name) لا المعرفات. ")
        builder.Append("إذا سمّى المستخدم حسابًا أو عملة أو فرعًا أو مركز تكلفة أو مشروعًا أو صنفًا أو مخزنًا فاستعمل {text:'نص حرفي من الطلب'} في بارامتر المعرف المعلن، ولا تخمن رقمًا. ")
        builder.Append("إذا بقيت الدلالة المحاسبية مبهمة بعد الافتراضات أدناه فاطلب توضيحًا؛ لا تختر تفسيرًا ماليًا صامتًا. ")
        builder.Append("للعرض اختر أسماء الدفاتر والعملات والأنواع المعلنة مثل sheet_name وcurrency_name وkind، ولا تعرض المعرفات الداخلية افتراضيًا إلا بطلب صريح. أبق المعرفات اللازمة للتجميع وفصل العملات والربط؛ تشابه الأسماء لا يعني تطابق الهوية. يمكن تضمينها في columns مع visible:false مع بقاء مفاتيح التجميع الأصلية. لا تستبدل مفتاح العملة باسمها في قواعد التجميع. ")
        builder.Append("في مرشحات المعرفات لا تكتب أرقامًا من عندك. للاسم المذكور في طلب المستخدم استعمل {text:'نص حرفي من الطلب'} بدل قيمة المعرف؛ سيحله سيلا إلى حساب أو عملة أو فرع أو مركز تكلفة أو مشروع مصرح. احتفظ باختيارات current_definition المعلّمة $selected: كما هي ولا تحذفها أو تستبدلها برقم. لا تختلق أسماء بحث. إذا لم تكن هوية الكيان واضحة اطلب اختيارًا. ")
        builder.Append("يمكن عرض تقرير أصلي من reports باستعمال source:{kind:catalog,report_key,params} وأعمدته المعتمدة دون اختراع تجميع نقدي. ")
        builder.Append("التعريف: {v:1,title,")
        builder.Append("source:{kind:'semantic',dataset_id,params,period?:{preset:'this_month|last_month|year_to_date',from_key,to_key}},")
        builder.Append("columns:[{key,caption,visible,expression?:{op:'add|subtract|multiply|divide',left:{field:key}|{value:number}|expression,right:operand},bucket?:'day|week|month|quarter|year'}],")
        builder.Append("metrics:[{key,aggregate:'sum|count|distinct|min|max|weighted_average',weight_key?}],group_by:[key],")
        builder.Append("filters?:[{key,op,value|value2|values}],having?:[{key,op,value}],sort:[{key,direction:'asc|desc'}],limit?:N,layout:{orientation:'portrait|landscape',paper:'A4|A5',show_totals:true}}. ")
        builder.Append("يمكن إضافة chart:{type:'bar|line|pie',category_key:key,value_keys:[key]}؛ حقول الرسم ظاهرة ورقمية للقيم، من 1 إلى 8 سلاسل، والدائري سلسلة واحدة. الرسم يعرض نتيجة نفس التقرير ولا يحسب مجاميع جديدة. ")
        builder.Append("أعمدة المجموعة يجب أن تكون مفاتيح تجميع أو مقاييس لها عملية صريحة. النسب متوسط موزون بالمقام، لا متوسط نسب. لا تجمع العملات الأصلية أو وحدات أصناف مختلفة. وفر شرحًا عربيًا ومعنى كل اقتراح، دون ادعاء قراءة أرقام العملاء.")
        builder.AppendLine()
        builder.AppendLine("قواعد الحوار والافتراضات:")
        builder.AppendLine("- إن لم تُذكر الفترة فاستعمل من بداية السنة المالية حتى اليوم (period.preset:'year_to_date') واذكر ذلك في الرد؛ «هذا الشهر/الشهر الماضي/اليوم/أمس/هذا الأسبوع» تُترجم إلى params تواريخ مباشرة بلا سؤال.")
        builder.AppendLine("- المبالغ بالعملة المحلية (الأساسية) افتراضيًا. لا تسأل عن العملة إلا إذا طلب المستخدم عملة بعينها وتعذر تحديدها.")
        ' The doubled quotes put a literal "all" into the text as the whole-range value for
        ' source.years.
        builder.AppendLine("- إذا سأل المستخدم عن سنوات سابقة أو قارن بين سنوات: ضع source.years مصفوفة السنوات المطلوبة (أو ""all"" لكل السنوات) وأضف fiscal_year إلى group_by وcolumns؛ لا تخترع سنة غير مدرجة في archive_years بالقاموس، ويجوز إضافة السنة المالية الحالية نفسها. السنوات تعمل في invoice_headers وinvoice_lines وreceipt_headers وjournal_lines فقط.")
        builder.AppendLine("- اسأل توضيحًا فقط عندما يكون الكيان المذكور غامضًا أو الطلب مستحيلًا من المصادر المتاحة؛ عندها اقترح أقرب تقرير ممكن.")
        builder.AppendLine("- طلب متابعة («أضف…»، «احذف…»، «حسب الشهر»، «رتبها…»، «ارسم…») يعدّل current_definition ولا يبدأ من الصفر؛ حافظ على ما بناه الطلب السابق وغيّر المطلوب فقط.")
        builder.AppendLine("- history في الطلب محادثة سابقة قصيرة ({user,reply})؛ استعملها لفهم الإحالات مثل «نفس الفترة» و«العمود نفسه» ولا تعيدها للمستخدم.")
        builder.AppendLine("- explanation = رد سيلا القصير للمستخدم (1–3 جمل بأسلوب الشخصية): ماذا يعرض التقرير والافتراضات التي اتخذتها (الفترة، العملة)، بلا مصطلحات تقنية ولا أسماء حقول إنجليزية ولا ادعاء أرقام.")
        builder.AppendLine("- suggestions = طلبات متابعة قصيرة (2–4) تُرسل كما هي بكبسة واحدة (مثل «حسب الشهر»، «أضف رسمًا»، «أظهر أكثر 10 أصناف»).")
        builder.AppendLine("- clarification أيضًا بأسلوب سيلا: سؤال واحد قصير مع خيارين أو ثلاثة إن أمكن.")
        builder.AppendLine("- للتصفية بقيمة حقل استعمل filters:[{key,op,value|value2|values}] على حقول المصدر قبل التجميع؛ العمليات: eq, ne, gt, ge, lt, le, between, in, not_in, contains, not_contains, starts_with, ends_with, is_empty, not_empty. مثال: مبيعات فقط = {key:'kind',op:'eq',value:'بيع'}؛ اسم يحوي نصًا = {key:'account_name',op:'contains',value:'نص من الطلب'}.")
        builder.AppendLine("- للتصفية بعد التجميع (مثل «أكبر من 1000») استعمل having:[{key,op,value}] على أعمدة الناتج.")
        builder.AppendLine("- «أعلى/أكثر/أقل N» = sort صريح ثم limit:N. لا تستعمل limit بلا sort.")
        builder.AppendLine("- للتجميع الزمني أضف bucket:'day|week|month|quarter|year' إلى عمود التاريخ وضع مفتاحه في group_by؛ الأسبوع يبدأ السبت.")
        Return builder.ToString().Trim()
    End Function

    ' ذاكرة المحادثة: آخر التبادلات بين المستخدم وسيلا لنموذج التقارير ليفهم الإحالة
    ' (نفس الفترة / العمود نفسه). تُنظَّف وتُقصّ عددًا وحجمًا حتى لا تنفخ الدخل.
    Friend Shared Function NormalizeHistory(ByVal history As JArray) As JArray
        ' A null history gives an empty array, so callers can always test Count.
        Dim result As New JArray()
        If history Is Nothing Then Return result
        ' Non-object entries are dropped before the window is taken, and only the last six objects
        ' are considered.
        Dim pairs = history.OfType(Of JObject)().ToList()
        Dim start = Math.Max(0, pairs.Count - 6)
        Dim accepted As New List(Of JObject)()
        Dim total = 0
        ' Walks newest first, and each side is capped at 1000 characters by HistoryText. The
        ' newest non-empty pair is always kept, and the walk stops when the next pair would push
        ' the total past 6000 characters. With six pairs of 1000 plus 1000 characters, three are
        ' kept.
        For index = pairs.Count - 1 To start Step -1
            Dim user = HistoryText(pairs(index)("user"))
            Dim reply = HistoryText(pairs(index)("reply"))
            ' Empty pairs are skipped but still use one of the six window slots.
            If user.Length + reply.Length = 0 Then Continue For
            Dim pair As New JObject(
                New JProperty("user", user),
                New JProperty("reply", reply))
            If accepted.Count > 0 AndAlso total + user.Length + reply.Length > 6000 Then Exit For
            total += user.Length + reply.Length
            ' Inserting at the front turns the newest-first walk back into chronological order.
            accepted.Insert(0, pair)
        Next
        For Each pair In accepted
            result.Add(pair)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Treats a missing or JSON-null token as empty and truncates anything longer than 1000
    ''' characters.
    ''' </summary>
    Private Shared Function HistoryText(ByVal value As JToken) As String
        Dim text As String = If(value Is Nothing OrElse value.Type = JTokenType.Null, "", CStr(value))
        If text Is Nothing Then text = ""
        If text.Length > 1000 Then text = text.Substring(0, 1000)
        Return text
    End Function

    ''' <summary>
    ''' Builds the model request body. The free-query flag is read back from the catalog payload,
    ''' the static prompt block comes first with a one-hour cache lifetime, and a per-request block
    ''' follows with today's date, the fiscal-year start when known, and the compact catalog JSON.
    ''' </summary>
    Friend Shared Function BuildGenerateBody(ByVal model As String, ByVal catalogJson As JObject, ByVal current As JObject, ByVal prompt As String, ByVal history As JArray, ByVal today As Date, ByVal yearStart As Date?) As JObject
        Dim freeQuery = TryCast(catalogJson("free_query"), JObject)
        ' من أُتيح له الاستعلام الحر يأخذ كتلة تعليمات أولى مستقلة مخزّنة مؤقتًا؛
        ' غيره لا يرى نص قواعدها.
        Dim freeQueryEnabled = freeQuery IsNot Nothing AndAlso freeQuery.Value(Of Boolean?)("available").GetValueOrDefault()
        Dim dynamicBuilder = New StringBuilder()
        dynamicBuilder.AppendLine("تاريخ اليوم: " & today.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
        If yearStart.HasValue Then dynamicBuilder.AppendLine("بداية السنة المالية: " & yearStart.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
        dynamicBuilder.AppendLine("قاموس المصادر والحقول (JSON):")
        dynamicBuilder.AppendLine(catalogJson.ToString(Formatting.None))
        Dim systemBlocks As New JArray(
            New JObject(
                New JProperty("type", "text"),
                New JProperty("text", StudioSystemPrompt(freeQueryEnabled)),
                New JProperty("cache_control", New JObject(
                    New JProperty("type", "ephemeral"),
                    New JProperty("ttl", "1h")))),
            New JObject(
                New JProperty("type", "text"),
                New JProperty("text", dynamicBuilder.ToString().Trim()),
                New JProperty("cache_control", New JObject(New JProperty("type", "ephemeral")))))
        ' History is only attached when normalization leaves at least one pair, so a first request
        ' carries no history key.
        Dim cleanHistory = NormalizeHistory(history)
        ' The user message is one compact JSON envelope holding the masked current definition and
        ' the raw request text.
        Dim envelope As New JObject(
            New JProperty("current_definition", VelratoReportStudioEntityResolution.MaskCurrent(current)),
            New JProperty("request", prompt))
        If cleanHistory.Count > 0 Then envelope("history") = cleanHistory
        Return New JObject(
            New JProperty("model", model),
            New JProperty("max_tokens", 6000),
            New JProperty("system", systemBlocks),
            New JProperty("messages", New JArray(New JObject(
                New JProperty("role", "user"),
                New JProperty("content", envelope.ToString(Formatting.None))))),
            New JProperty("output_config", New JObject(New JProperty("effort", "medium"))),
            New JProperty("fallbacks", "default"))
    End Function

    Friend Shared Async Function GenerateCoreAsync(ByVal context As VelratoReportStudioContext,
                                                   ByVal prompt As String,
                                                   ByVal current As JObject,
                                                   ByVal token As Threading.CancellationToken,
                                                   Optional ByVal history As JArray = Nothing) As Task(Of JObject)
        ' DemandAi runs before any other work, and its AiMode decides the route, the quota path
        ' and the model.
        Dim access = DemandAi(context)
        ' Blank prompts and prompts longer than 24000 characters are rejected with the same
        ' message.
        If String.IsNullOrWhiteSpace(prompt) OrElse prompt.Length > 24000 Then Throw New ArgumentException("طال الطلب؛ احفظ تعريفه وابدأ تعديلًا جديدًا.")
        Dim catalogJson = Catalog(context)
        ' Sharing and templates are removed so they are not sent to the model.
        catalogJson.Remove("sharing")
        catalogJson.Remove("templates")
        Dim logContext = New SilaAiLogContext() With {.Source = "report-studio", .UserText = prompt}
        Using EnterActor(context)
            Dim route As SilaAiClaudeClient.Route = Nothing
            Dim clientId = ""
            Dim liteOnly = False
            If access.AiMode = "admin" Then
                ' Admin mode needs a resolved route; without one the request stops before any call
                ' is made.
                route = SilaAiAdminCredential.ResolveRoute()
                If route Is Nothing Then Throw New InvalidOperationException("وضع الإدارة غير مهيأ على هذا الجهاز.")
            Else
                ' الحصة تُفحص قبل أي طلب خارجي.
                Dim gate = SilaAiQuotaService.EvaluateExecution("", logContext, prompt)
                ' A missing gate, a gate that cannot execute, a blocked gate or a gate with AI
                ' disabled all raise a quota exception, keeping quota refusals distinct from
                ' permission refusals.
                If gate Is Nothing OrElse Not gate.CanExecute OrElse gate.IsBlocked OrElse gate.IsAiDisabled Then
                    Throw New VelratoAiQuotaException(If(gate Is Nothing, "تعذر التحقق من الحصة.", gate.MessageText), "studio_quota", Nothing)
                End If
                clientId = gate.ClientID
                liteOnly = gate.IsLiteOnly
            End If
            Dim yearStartDate As Date? = Nothing
            Try
                ' A failure to read the fiscal-year start is ignored, and the body is then built
                ' without the year-start line.
                Dim fiscalStart = SilaSchemaCatalog.GetProgramYearStartDate()
                If fiscalStart.HasValue Then yearStartDate = fiscalStart.Value
            Catch
            End Try
            ' Admin and full-quota users get the same model; only a lite-only gate switches to the
            ' other model name.
            Dim body = BuildGenerateBody(If(access.AiMode = "admin", "claude-sonnet-5-5", If(liteOnly, "claude-haiku-5-5", "claude-sonnet-5-5")),
                                         catalogJson, current, prompt, history, Date.Today, yearStartDate)
            ' Holds the same array that is inside body, so the corrective messages appended below
            ' change what the next SendAsync sends.
            Dim workingMessages = CType(body("messages"), JArray)
            Dim lastFault As Exception = Nothing
            ' الرد غير المقبول يُطلب تصحيحه حتى ثلاث محاولات؛ وإلا يُطلب من المستخدم صياغة أبسط.
            Dim attempt = 1
            Do
                Dim response = Await SilaAiClaudeClient.SendAsync(body, Nothing, token, route).ConfigureAwait(False)
                ' Usage is registered before the success check, so failed calls that consumed
                ' tokens are still metered.
                RegisterGenerateUsage(response, access, clientId, liteOnly, prompt, logContext)
                If Not response.Succeeded Then
                    Dim failureCode = If(response.ErrorCode, "")
                    ' Error codes beginning with budget_ get budget text with the reset time;
                    ' other failures get the engine's general failure text.
                    Throw New InvalidOperationException(If(failureCode.StartsWith("budget_", StringComparison.Ordinal), VelratoAiEngine.BudgetText(failureCode, response.ResetUtc), VelratoAiEngine.FailureText(response)))
                End If
                If response.Text.Length > 64000 Then Throw New InvalidOperationException("تعريف النموذج أكبر من المسموح.")
                Dim payload As JObject = Nothing
                Dim rejectionReason As String = Nothing
                Try
                    ' The reader limits nesting to 16 levels, parses floats as Decimal and leaves
                    ' date-like strings as strings, so numbers and dates reach validation
                    ' unchanged.
                    Using reader As New JsonTextReader(New StringReader(ExtractJsonObject(response.Text)))
                        reader.MaxDepth = 16
                        reader.FloatParseHandling = FloatParseHandling.Decimal
                        reader.DateParseHandling = DateParseHandling.None
                        Dim loaded = JObject.Load(reader)
                        ' Any token after the first object marks the reply as invalid, and that
                        ' InvalidOperationException is caught below as a rejection reason.
                        If reader.Read() Then Throw New InvalidOperationException("الرد يحتوي بيانات إضافية غير معتمدة.")
                        payload = loaded
                    End Using
                Catch ex As JsonException
                    rejectionReason = "رد النموذج ليس JSON صالحًا."
                    lastFault = ex
                Catch ex As InvalidOperationException
                    rejectionReason = ex.Message
                    lastFault = ex
                End Try
                ' A clarification is returned at once as a plain string, with no definition
                ' validation and no ReconfirmAi.
                If payload IsNot Nothing AndAlso payload("clarification") IsNot Nothing Then
                    Return New JObject(New JProperty("clarification", CStr(payload("clarification"))))
                End If
                If payload IsNot Nothing Then
                    Dim candidate = TryCast(payload("definition"), JObject)
                    If candidate Is Nothing Then
                        rejectionReason = "لم يعطِ النموذج تعريف تقرير صالحًا."
                        lastFault = New InvalidOperationException(rejectionReason)
                    Else
                        Try
                            ' حل أسماء الكيانات قد يُرجع عرض اختيار للمستخدم؛
                            ' وإلا يُتحقق من التعريف كالمعتاد.
                            Dim resolved = VelratoReportStudioEntityResolution.Resolve(context, prompt, current, candidate)
                            If resolved IsNot Nothing Then Return resolved
                            ' Only ArgumentException and InvalidOperationException become
                            ' correction reasons; an UnauthorizedAccessException from Validate
                            ' propagates out of the loop.
                            Validate(context, candidate)
                        Catch ex As ArgumentException
                            rejectionReason = ex.Message
                            lastFault = ex
                        Catch ex As InvalidOperationException
                            rejectionReason = ex.Message
                            lastFault = ex
                        End Try
                        ' On success, access is re-checked against the mode captured at the start,
                        ' and the whole payload is returned with its definition, explanation and
                        ' suggestions.
                        If rejectionReason Is Nothing Then
                            ReconfirmAi(context, access.AiMode)
                            Return payload
                        End If
                    End If
                End If
                ' At most three requests are sent in total; the third failed reply leaves the loop
                ' without asking for another correction.
                If attempt = 3 Then Exit Do
                ' The rejected reply and a corrective instruction naming the reason are appended
                ' as a new exchange. An empty reply is replaced by a placeholder so the assistant
                ' turn has content.
                workingMessages.Add(New JObject(
                    New JProperty("role", "assistant"),
                    New JProperty("content", If(String.IsNullOrWhiteSpace(response.Text), "(رد فارغ)", response.Text))))
                workingMessages.Add(New JObject(
                    New JProperty("role", "user"),
                    New JProperty("content", "تعذر اعتماد الرد: " & rejectionReason & ". أعد JSON واحدًا صحيحًا بالشكل المطلوب فقط، وصحّح هذا الخطأ دون تغيير بقية التعريف.")))
                attempt += 1
            Loop
            ' Only the last fault is logged, and the user gets a generic message rather than the
            ' model's error.
            If lastFault IsNot Nothing Then VelratoFailureDiagnostics.Capture(lastFault, "ReportStudio.Generate", "", Nothing)
            Throw New InvalidOperationException("لم أتمكن من تجهيز هذا التقرير. اكتب الطلب بصيغة أبسط أو اختر تقريرًا من «أفكار للتقارير».")
        End Using
    End Function
End Class
