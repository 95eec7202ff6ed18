' Covers two parts of report printing: storing a rendered report PDF on a share link after the
' caller's authority snapshot is checked, and building the catalog of native trial-balance and
' fixed-asset reports shown in the report studio. StudioNativeFinancialEntries picks the entries
' the current user may see and builds each one with NativeFinancialEntry. NativeFinancialEntry
' takes its columns from the pipe-separated specs in NativeFinancialColumns and its parameters
' from NativeFinancialParameter. IsStudioNativeFinancialKey accepts the same six keys, and
' LoadStudioNativeFinancialReport hands loading to LoadNativeFinancialCore. The class also holds
' shared validation patterns and key sets that all calls share.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebPrints

    Public Const BatchSize As Integer = 3

    Private Const ReportPrintMaxRows As Integer = 10000

    Friend Const MergePerPrinter As Boolean = False

    Private Shared lastBrandingUtc As DateTime = DateTime.MinValue

    Private Shared ReadOnly DeliveryNoteTypes As Long() = New Long() {1, 2, 3, 4, 5, 6, 17}
    ''' <summary>
    ''' Anchored and case-sensitive, so only 1 to 40 lowercase letters, digits or underscores match;
    ''' "Trial_Balance" fails on its capitals.
    ''' </summary>
    Private Shared ReadOnly ReportNamePattern As New Regex("^[a-z0-9_]{1,40}$")
    ''' <summary>
    ''' Requires the literal prefix "v1_fn_" followed by 1 to 40 lowercase letters, digits or
    ''' underscores, so "v1_fn_trial_balance" matches and "fn_trial_balance" does not.
    ''' </summary>
    Private Shared ReadOnly ReportFunctionPattern As New Regex("^v1_fn_[a-z0-9_]{1,40}$")
    ''' <summary>
    ''' A column name must start with a letter and is at most 60 characters long: one leading letter
    ''' plus up to 59 letters, digits or underscores.
    ''' </summary>
    Private Shared ReadOnly ReportColumnPattern As New Regex("^[A-Za-z][A-Za-z0-9_]{0,59}$")
    ''' <summary>
    ''' Allows at most 18 digits with an optional minus sign; any such value fits in an Int64, whose
    ''' limit has 19 digits, so parsing a match cannot overflow.
    ''' </summary>
    Private Shared ReadOnly ReportIntPattern As New Regex("^-?[0-9]{1,18}$")
    ''' <summary>
    ''' Ordinal comparison makes membership case-sensitive, so "Account" is not treated as
    ''' "account".
    ''' </summary>
    Private Shared ReadOnly ReportIntKinds As New HashSet(Of String)(StringComparer.Ordinal) From {
        "account", "item", "store", "sheet", "category", "int", "select_int", "kind",
        "currency", "project", "costcenter", "branch", "user", "technician"}
    Private Shared ReadOnly ReportNumericTypes As New HashSet(Of String)(StringComparer.Ordinal) From {
        "money", "quantity", "number", "percent"}
    Private Shared ReadOnly FinancialReportKeys As New HashSet(Of String)(StringComparer.Ordinal) From {
        "account_statement", "cashbox_statement", "account_balances", "customer_debts", "supplier_debts",
        "trial_balance", "subledger_balances", "subledger_aging", "subledger_reconciliation",
        "final_trading", "final_profit_loss", "final_balance_sheet",
        "project_movement", "project_variance", "branch_compare", "branch_reconcile"}
    Private Shared ReadOnly CompanyStatementKeys As New HashSet(Of String)(StringComparer.Ordinal) From {
        "financial_position", "income_statement", "cash_flow"}
    ''' <summary>
    ''' Holds six keys; the first three are the same as CompanyStatementKeys, and the other three
    ''' appear only here.
    ''' </summary>
    Private Shared ReadOnly NativeStatementTitles As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"financial_position", "قائمة المركز المالي"},
        {"income_statement", "الربح أو الخسارة والدخل الشامل"},
        {"cash_flow", "قائمة التدفقات النقدية"},
        {"financial_equity", "التغيرات في حقوق الملكية"},
        {"financial_notes", "إيضاحات القوائم المالية"},
        {"financial_diagnostics", "تشخيص ومطابقة القوائم المالية"}}

    ''' <summary>
    ''' Returns False without writing anything when the share link's Kind is not "report". For a
    ''' report link it either updates exactly one row and returns True, or throws.
    ''' </summary>
    Private Shared Function CopyAuthorizedReportShare(c As SqlConnection, tx As SqlTransaction, job As DataRow,
                                                      pdf As Byte(), fileName As String,
                                                      stamp As SilaAiArtifactAuthority.Snapshot) As Boolean
        ' Convert.ToInt64 throws when the job row has no ShareLinkID (DBNull), so the job must
        ' carry one.
        Dim shareId = Convert.ToInt64(job("ShareLinkID"))
        If Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
                "SELECT Kind FROM sila_web.ShareLink WHERE ShareLinkID=@l", "@l", shareId)) <> "report" Then
            Return False
        End If
        ' OrElse short-circuits, so stamp is tested for Nothing before its UserNo or SessionId is
        ' read. The snapshot must belong to the same user and session that queued the job.
        If stamp Is Nothing OrElse tx Is Nothing OrElse
           Txt(job, "Kind") <> "report" OrElse stamp.UserNo <> Convert.ToInt64(job("UserNo")) OrElse
           stamp.SessionId <> CType(job("SessionID"), Guid) Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        End If
        ' The snapshot is checked again inside the same connection and transaction, so the check
        ' and the update that follows share one transaction.
        SilaAiArtifactAuthority.VerifyWithin(stamp, c, tx)
        ' The WHERE clause checks the link again: same user, report key and parameters, not
        ' revoked and not expired. ISNULL makes a NULL Params equal an empty one. If the row count
        ' is not 1, THROW 51433 raises a SqlException in place of a silent no-op. RelayState goes
        ' back to 'pending' only on links that already had a relay state, and the attempt count is
        ' reset.
        VelratoStoreRepository.Exec(c, tx,
            "UPDATE sila_web.ShareLink SET Pdf=@pdf,FileName=@file,FinancialSnapshotReady=1," &
            "FinancialSessionID=@session,FinancialAuthorityGeneration=@generation," &
            "FinancialPrivacyGeneration=@privacy," &
            "RelayState=CASE WHEN RelayState IS NULL THEN NULL ELSE 'pending' END," &
            "RelayAttempts=0,RelayError=NULL " &
            "WHERE ShareLinkID=@l AND Kind='report' AND UserNo=@user AND ReportKey=@key AND " &
            "ISNULL(Params,N'')=ISNULL(@params,N'') AND RevokedUtc IS NULL AND ExpiresUtc>SYSUTCDATETIME(); " &
            "IF @@ROWCOUNT<>1 THROW 51433,'WEB_PERMISSION_DENIED',1;",
            "@pdf", pdf, "@file", fileName, "@session", stamp.SessionId,
            "@generation", stamp.Generation, "@privacy", stamp.PrivacyGeneration, "@l", shareId,
            "@user", stamp.UserNo, "@key", Txt(job, "ReportKey"), "@params", Txt(job, "Params"))
        Return True
    End Function

    ''' <summary>
    ''' Checks authority both before and after the actor scope. If the user may not view amounts,
    ''' the Return inside Using returns an empty array, and the second check is skipped.
    ''' </summary>
    Friend Shared Function StudioNativeFinancialEntries(context As VelratoReportStudioContext) As JArray
        SilaReportStudioService.DemandCurrentAuthority(context)
        Dim result As New JArray()
        Using SilaReportStudioService.EnterActor(context)
            If Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then Return result
            ' Entries are added in a fixed order: the trial balance first, then the five
            ' fixed-asset reports. The fixed-asset reports also need the FixedAssets module scope.
            If context.ReportAllowed("BarMezanAlmoraja") Then result.Add(NativeFinancialEntry("trial_balance"))
            If context.ReportAllowed("BarFixedAssetReports") AndAlso
               VelratoModuleAccessService.ScopeAvailable("FixedAssets") Then
                For Each key In {
                    "fixed_asset_summary", "fixed_asset_card_report", "fixed_asset_stored",
                    "fixed_asset_disposals", "fixed_asset_reconciliation"
                }
                    result.Add(NativeFinancialEntry(key))
                Next
            End If
        End Using
        SilaReportStudioService.DemandCurrentAuthority(context)
        Return result
    End Function

    ''' <summary>
    ''' Accepts the same six keys that NativeFinancialEntry and NativeFinancialColumns handle. The
    ''' comparison is ordinal, so key case must match exactly.
    ''' </summary>
    Friend Shared Function IsStudioNativeFinancialKey(key As String) As Boolean
        Return {"trial_balance", "fixed_asset_summary", "fixed_asset_card_report", "fixed_asset_stored",
                "fixed_asset_disposals", "fixed_asset_reconciliation"}.
                Contains(key, StringComparer.Ordinal)
    End Function

    Private Shared Function NativeFinancialEntry(key As String) As JObject
        Dim title As String
        Select Case key
            Case "trial_balance" : title = "ميزان المراجعة"
            Case "fixed_asset_summary" : title = "إجمالي الأصول الثابتة"
            Case "fixed_asset_card_report" : title = "تقرير بطاقة الأصل"
            Case "fixed_asset_stored" : title = "الأصول بالمخزن"
            Case "fixed_asset_disposals" : title = "بيع واستبعاد الأصول"
            Case "fixed_asset_reconciliation" : title = "مطابقة قيود الأصول"
            ' An unregistered key throws before any column or parameter work is done.
            Case Else : Throw New ArgumentException("التقرير غير مسجل.")
        End Select
        Dim columns As New JArray()
        For Each item In NativeFinancialColumns(key)
            ' Each spec has the form "key|caption|type". The second segment is used both as the
            ' default caption and as native_field.
            Dim parts = item.Split("|"c)
            Dim caption = parts(1)
            If key = "trial_balance" Then
                ' Trial-balance specs repeat the field name as their caption, so the caption is
                ' replaced with an Arabic label looked up by key. For example, "ma1|ma1|money"
                ' gets the opening-debit label. A trial-balance column missing from this
                ' dictionary would throw KeyNotFoundException.
                caption = New Dictionary(Of String, String)() From {
                    {"TreeID", "معرف الحساب"}, {"TreeNum", "رقم الحساب"}, {"TreeName", "اسم الحساب"},
                    {"TreeID_3", "معرف الحساب الرئيسي"}, {"TreeNum_3", "رقم الحساب الرئيسي"},
                    {"TreeName_3", "الحساب الرئيسي"}, {"ma1", "أول المدة مدين"}, {"da1", "أول المدة دائن"},
                    {"ma", "حركة مدين"}, {"da", "حركة دائن"}, {"ma2", "الرصيد مدين"},
                    {"da2", "الرصيد دائن"}, {"melsavel", "صافي أول المدة"}}(parts(0))
            End If
            ' Totals are never enabled for native columns. For fixed-asset reports, native_field
            ' therefore holds the Arabic caption and not a field name.
            columns.Add(New JObject From {
                {"key", parts(0)}, {"caption", caption}, {"type", parts(2)}, {"total", False},
                {"native_field", parts(1)}})
        Next
        ' Parameters depend on the key: card report and stored assets get no dates, reconciliation
        ' gets only a required "to", and the summary, disposals and trial balance get both a
        ' required "from" and a required "to".
        Dim params As New JArray()
        If key <> "fixed_asset_card_report" AndAlso key <> "fixed_asset_stored" Then
            If key <> "fixed_asset_reconciliation" Then
                params.Add(NativeFinancialParameter("from", "من تاريخ", "date", True))
            End If
            params.Add(NativeFinancialParameter("to", "إلى تاريخ", "date", True))
        End If
        If key = "trial_balance" Then
            ' The trial balance adds four optional filters, taken from the same three-part pipe
            ' format.
            For Each item In {"tree_id|الحساب الرئيسي|account", "tree_cost_id|مركز التكلفة|cost",
                               "project_id|المشروع|project", "branch_id|الفرع|branch"}
                Dim parts = item.Split("|"c)
                params.Add(NativeFinancialParameter(parts(0), parts(1), parts(2), False))
            Next
        ElseIf key = "fixed_asset_card_report" Then
            params.Add(NativeFinancialParameter("asset_id", "معرف الأصل", "number", False))
        End If
        ' Only two notes exist: one for the trial balance and one shared by all fixed-asset
        ' reports.
        Dim note = If(key = "trial_balance",
                      "الرصيد الافتتاحي وحركة الفترة والرصيد الختامي بالعملة الأساسية للشركة من خدمة ميزان سيلا؛ " &
                      "دفتر الأستاذ كامل ضمن الحساب والفرع ومركز التكلفة والمشروع المحدد، دون اقتطاع قيود مالكين " &
                      "أو دفاتر أخرى. التجميع المخصص غير مفعل.",
                      "الأرقام بالعملة الأساسية للشركة من خدمة الأصول الأصلية؛ لا يدعم مخطط الأصول رصيد فرع " &
                      "منفصل، لذا يتطلب هذا المصدر نطاق الشركة الكامل. لا إعداد تلقائي للجداول.")
        ' The group and desktop_form values likewise choose between only two cases, trial balance
        ' or fixed assets.
        Return New JObject From {
            {"key", key}, {"title", title}, {"group", If(key = "trial_balance", "accounting", "assets")},
            {"source", "native"}, {"desktop_form", If(key = "trial_balance", "FrmMezanAlmoraja", "FrmFixedAssetReports")},
            {"orientation", "landscape"}, {"columns", columns}, {"params", params},
            {"notes", New JArray(CObj(note))}, {"coverage", "native-readonly-scoped-adapter; no inferred aggregates"}}
    End Function

    ''' <summary>
    ''' Each value is written under two names (key/name, caption/label, type/kind), so a reader of
    ''' either name gets the same value.
    ''' </summary>
    Private Shared Function NativeFinancialParameter(key As String, caption As String, kind As String,
                                                     required As Boolean) As JObject
        Return New JObject From {
            {"key", key}, {"name", key}, {"caption", caption}, {"label", caption},
            {"type", kind}, {"kind", kind}, {"required", required}}
    End Function

    ''' <summary>
    ''' Captions must not contain "|", or Split would move the type into the wrong segment. "/" as
    ''' in the gain/loss caption is harmless.
    ''' </summary>
    Private Shared Function NativeFinancialColumns(key As String) As String()
        Select Case key
            Case "trial_balance"
                Return {"TreeID|TreeID|int", "TreeNum|TreeNum|text", "TreeName|TreeName|text",
                        "TreeID_3|TreeID_3|int", "TreeNum_3|TreeNum_3|text", "TreeName_3|TreeName_3|text",
                        "ma1|ma1|money", "da1|da1|money", "ma|ma|money", "da|da|money",
                        "ma2|ma2|money", "da2|da2|money", "melsavel|melsavel|money"}
            Case "fixed_asset_summary"
                Return {"row_no|رقم|int", "asset_type|نوع الأصل|text", "opening_cost|التكلفة أول الفترة|money",
                        "additions|الإضافات خلال الفترة|money", "removals|الاستبعادات خلال الفترة|money",
                        "ending_cost|التكلفة نهاية الفترة|money", "depreciation_rate|نسبة الإهلاك|percent",
                        "period_depreciation|إهلاك الفترة|money", "opening_depreciation|مجمع الإهلاك السابق|money",
                        "ending_depreciation|مجمع الإهلاك نهاية الفترة|money", "book_value|القيمة الدفترية|money"}
            Case "fixed_asset_card_report"
                Return {"asset_id|رقم الأصل|int", "asset_code|كود الأصل|text", "asset_name|اسم الأصل|text",
                        "asset_status|الحالة|text", "movement_date|تاريخ الحركة|date",
                        "movement_type|نوع الحركة|text", "cost|تكلفة|money",
                        "released_depreciation|مجمع مستبعد|money", "book_value|قيمة دفترية|money",
                        "proceeds|متحصلات|money", "journal_id|رقم القيد|int", "journal_book_id|QaidDocumentType|int",
                        "journal_document_id|QaidDocumentID|int", "journal_book|دفتر القيد|text",
                        "document_id|رقم المستند|int", "document_book_id|نوع المستند|int", "note|البيان|text"}
            Case "fixed_asset_stored"
                Return {"asset_id|رقم الأصل|int", "asset_code|الكود|text", "asset_name|اسم الأصل|text",
                        "asset_status|الحالة|text", "acquisition_date|تاريخ الاقتناء|date",
                        "service_date|تاريخ التشغيل|date", "cost|التكلفة|money", "depreciation|مجمع الإهلاك|money",
                        "book_value|القيمة الدفترية|money", "store_id|المخزن|int", "custody|العهدة|text"}
            Case "fixed_asset_disposals"
                Return {"asset_id|رقم الأصل|int", "asset_name|اسم الأصل|text", "movement_date|تاريخ الحركة|date",
                        "movement_type|نوع الحركة|text", "cost|تكلفة مستبعدة|money",
                        "released_depreciation|مجمع مستبعد|money", "book_value|قيمة دفترية|money",
                        "proceeds|متحصلات|money", "gain_loss|ربح/خسارة|money", "journal_id|رقم القيد|int",
                        "journal_book_id|QaidDocumentType|int", "journal_document_id|QaidDocumentID|int",
                        "journal_book|دفتر القيد|text", "document_id|رقم المستند|int", "note|البيان|text"}
            Case "fixed_asset_reconciliation"
                Return {"reconciliation_type|نوع المطابقة|text", "account_id|رقم الحساب|int", "account_name|اسم الحساب|text",
                        "asset_register_balance|رصيد سجل الأصول|money", "ledger_balance|رصيد القيود|money",
                        "difference|الفرق|money"}
            Case Else
                Throw New ArgumentException("التقرير غير مسجل.")
        End Select
    End Function

    ''' <summary>
    ''' A thin pass-through to LoadNativeFinancialCore with False as its last argument.
    ''' </summary>
    Friend Shared Function LoadStudioNativeFinancialReport(context As VelratoReportStudioContext, key As String,
                                                           args As JObject) As ReportResult
        Return LoadNativeFinancialCore(context, key, args, False)
    End Function

End Class
