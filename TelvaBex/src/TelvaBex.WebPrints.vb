' Builds web print output from captured, session-bound report data. CopyNativeStatementShare
' writes a native account statement, its totals and its PDF onto an existing statement share link
' in one SQL batch. ReadCapturedCatalog checks the captured Report Studio context against the
' requesting user and current authority, records it on the ReportResult, and hands financial and
' final keys to their own readers. It handles account balances and customer debts itself: it
' resolves a root account, reads a scoped balance snapshot and maps it onto the requested columns.
' Authority is demanded before the read and again after the rows are built.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Control
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports ZaldaTor

Partial Public NotInheritable Class SilaWebPrints
    ''' <summary>
    ''' Returns False, writing nothing, when the link is not a statement link. Otherwise it either
    ''' fills the link and replaces its lines inside the caller's transaction and returns True, or
    ''' throws a WEB_PERMISSION_DENIED rejection.
    ''' </summary>
    Private Shared Function CopyNativeStatementShare(c As SqlConnection, tx As SqlTransaction, job As DataRow,
                                                     pdf As Byte(), fileName As String,
                                                     stamp As SilaAiArtifactAuthority.Snapshot) As Boolean
        Dim shareLinkId = Convert.ToInt64(job("ShareLinkID"), Globalization.CultureInfo.InvariantCulture)
        If Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT Kind FROM sila_web.ShareLink WHERE ShareLinkID=@l",
                                   "@l", shareLinkId), Globalization.CultureInfo.InvariantCulture) <> "statement" Then
            Return False
        End If
        ' The native statement travels on the job table's ExtendedProperties. When it is absent,
        ' the check below rejects the job.
        Dim native = TryCast(job.Table.ExtendedProperties("NativeStatement"), SilaWebNativeStatement)
        ' A transaction and a stamp are required. The statement must come from the stamp's own
        ' user and web session and must still be current, so one session's snapshot can never be
        ' published under another.
        If tx Is Nothing OrElse stamp Is Nothing OrElse native Is Nothing OrElse
           native.Request.Actor <> stamp.UserNo OrElse native.Request.WebSessionID <> stamp.SessionId OrElse
           Not SilaScopedAccountBalance.IsWebStatementCurrent(native) Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        End If
        ' Runs after the in-memory checks and before any row is serialised, so the authority check
        ' happens on the same connection and transaction that perform the write.
        SilaAiArtifactAuthority.VerifyWithin(stamp, c, tx)

        ' Amounts are serialised as invariant "G29" strings and read back by OPENJSON as varchar.
        ' This carries the exact decimal text to SQL without any float conversion.
        Dim rows As New JArray
        For Each r As DataRow In native.Rows.Rows
            rows.Add(New JObject From {
                {"no", Convert.ToInt64(r("RowNo"), Globalization.CultureInfo.InvariantCulture)},
                {"date", Convert.ToDateTime(r("DocumentDate"), Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd",
                                            Globalization.CultureInfo.InvariantCulture)},
                {"title", Convert.ToString(r("DocumentTypeName"), Globalization.CultureInfo.InvariantCulture) + " " +
                          Convert.ToString(r("DocumentNo"), Globalization.CultureInfo.InvariantCulture)},
                {"note", Convert.ToString(r("Note"), Globalization.CultureInfo.InvariantCulture)},
                {"debit", Convert.ToDecimal(r("Debit"), Globalization.CultureInfo.InvariantCulture).ToString("G29",
                           Globalization.CultureInfo.InvariantCulture)},
                {"credit", Convert.ToDecimal(r("Credit"), Globalization.CultureInfo.InvariantCulture).ToString("G29",
                            Globalization.CultureInfo.InvariantCulture)},
                {"sheet", Convert.ToInt64(Num(r, "SheetID"), Globalization.CultureInfo.InvariantCulture)},
                {"document", Convert.ToInt64(Num(r, "DocumentID"), Globalization.CultureInfo.InvariantCulture)}})
        Next
        ' The opening amount comes from the first amount row and the period debit and credit from
        ' the second. Closing is derived as opening + debit − credit, so 100 + 50 − 30 gives 120.
        Dim opening = native.Amount(0, "__Number_TreeMelsavel")
        Dim debit = native.Amount(1, "__Number_Debit")
        Dim credit = native.Amount(1, "__Number_Credit")
        ' The UPDATE only matches a link that is live, unrevoked, unexpired and owned by this
        ' user, account and date range. If it does not match exactly one row, error 51433 aborts
        ' the batch before the lines are touched. The old lines are then replaced wholesale. A
        ' zero sheet or document id becomes NULL. Family is set to 'invoice' or 'receipt' only for
        ' the listed sheet document types and stays NULL otherwise. A link that already had a
        ' relay state is reset to 'pending', with attempts and error cleared.
        VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.ShareLink SET Pdf=@pdf,FileName=@file," &
             "FinancialSnapshotReady=1,FinancialSessionID=@session,FinancialAuthorityGeneration=@generation," &
             "FinancialPrivacyGeneration=@privacy,FinancialOpening=@opening,FinancialDebit=@debit," &
             "FinancialCredit=@credit,FinancialClosing=@closing,OpeningBalance=NULL,TotalDebit=NULL," &
             "TotalCredit=NULL,ClosingBalance=NULL,CurrencyName=@currency,PartyName=LEFT(@accountName,300)," &
             "Note=LEFT(@scope,500),LinesTruncated=0,RelayState=CASE WHEN RelayState IS NULL THEN NULL ELSE 'pending' END," &
             "RelayAttempts=0,RelayError=NULL WHERE ShareLinkID=@l AND Kind='statement' AND UserNo=@user " &
             "AND AccountID=@account AND FromDate=@from AND ToDate=@to AND RevokedUtc IS NULL AND ExpiresUtc>SYSUTCDATETIME(); " &
             "IF @@ROWCOUNT<>1 THROW 51433,'WEB_PERMISSION_DENIED',1; " &
             "DELETE sila_web.ShareLinkLine WHERE ShareLinkID=@l; " &
             "INSERT sila_web.ShareLinkLine(ShareLinkID,RowNo,LineDate,Title,Detail,FinancialDebit,FinancialCredit,SheetID,DocumentID,Family) " &
             "SELECT @l,x.no,x.[date],LEFT(x.title,400),LEFT(x.note,500),x.debit,x.credit,NULLIF(x.sheet,0),NULLIF(x.document,0)," &
             "CASE WHEN x.document>0 AND sh.DocumentType IN(1,2,3,4,5,6,10,13,15,16,17,18) THEN 'invoice' " &
             "WHEN x.document>0 AND sh.DocumentType IN(8,9,19,20) THEN 'receipt' END " &
             "FROM OPENJSON(@lines) WITH(no int,[date] date,title nvarchar(400),note nvarchar(max)," &
             "debit varchar(80),credit varchar(80),sheet bigint,document bigint) x " &
             "LEFT JOIN dbo.TblSheet sh ON sh.SheetID=x.sheet;",
             "@pdf", pdf, "@file", fileName, "@session", stamp.SessionId, "@generation", stamp.Generation,
             "@privacy", stamp.PrivacyGeneration,
             "@opening", opening.ToString("G29", Globalization.CultureInfo.InvariantCulture),
             "@debit", debit.ToString("G29", Globalization.CultureInfo.InvariantCulture),
             "@credit", credit.ToString("G29", Globalization.CultureInfo.InvariantCulture),
             "@closing", (opening + debit - credit).ToString("G29", Globalization.CultureInfo.InvariantCulture),
             "@currency", native.CurrencyName, "@accountName", native.AccountName, "@scope", native.Request.ScopeLabel,
             "@l", shareLinkId, "@user", stamp.UserNo, "@account", native.Request.TreeID,
             "@from", native.FromDate.Date, "@to", native.ToDate.Date, "@lines", rows.ToString(Newtonsoft.Json.Formatting.None))
        Return True
    End Function

    ''' <summary>
    ''' Lists the keys that ReadCapturedCatalog can serve from a captured context.
    ''' </summary>
    Private Shared Function UsesCapturedCatalog(key As String) As Boolean
        Return key = "account_balances" OrElse key = "customer_debts" OrElse
               IsStudioNativeFinancialKey(key) OrElse IsCapturedFinalKey(key)
    End Function

    ''' <summary>
    ''' The other paths depend on the order here. The context is validated and stored on result
    ''' before dispatch, and the financial and final readers receive it already checked.
    ''' </summary>
    Private Shared Function ReadCapturedCatalog(connection As SqlConnection, transaction As SqlTransaction,
                                                source As String, user As PrintUser, key As String,
                                                result As ReportResult) As DataTable
        ' The capture is keyed by the source and the caller's session. It must be valid and
        ' captured by the same web user, otherwise the request is rejected.
        Dim context = VelratoReportStudioContext.CaptureWeb(source, user.SessionID)
        If Not context.CaptureValid OrElse context.Actor <> user.Web.UserNo Then _
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        SilaReportStudioService.DemandCurrentAuthority(context)
        result.NativeCatalogContext = context

        If IsStudioNativeFinancialKey(key) Then
            Return ReadCapturedFinancialCatalog(context, key, result)
        End If
        If IsCapturedFinalKey(key) Then
            Return ReadCapturedFinalCatalog(context, key, result)
        End If

        ' From here on, only the account_balances and customer_debts paths run. Debt mode fixes
        ' the root kind to customer and ignores the tree, level and side filters.
        Dim debt = key = "customer_debts"
        Dim shown = result.Shown
        Dim treeId = CompatLong(shown, "tree_id")
        Dim rootId As Long = 0
        If debt OrElse treeId = 0 Then
            'A zero/all or type mnemonic filters inside the SAME native snapshot; the customer family
            '  keeps its own token and is never promoted to the balance report.
            Dim rootKind = If(debt, "customer", CompatText(shown, "root"))
            ' Maps each root mnemonic to its column in the company's static tree settings. Any
            ' mnemonic outside this map, other than empty or "all", is an invalid envelope.
            Dim columns = New Dictionary(Of String, String)(StringComparer.Ordinal) From {
                {"customer", "TreeID_Customer"}, {"supplier", "TreeID_Supplier"},
                {"cashbox", "TreeID_Khazena"}, {"bank", "TreeID_Bank"},
                {"employee", "TreeID_Employee"}, {"expense", "TreeID_Masrof"}}
            If rootKind <> "" AndAlso rootKind <> "all" Then
                If Not columns.ContainsKey(rootKind) Then _
                    Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
                ' The column name is spliced into the SQL text only after passing the dictionary
                ' lookup. The first settings row by IDNumber is used, and a missing or
                ' non-positive value means the company root is not configured.
                rootId = Convert.ToInt64(VelratoStoreRepository.Scalar(connection, transaction,
                    "SELECT TOP(1) ISNULL([" & columns(rootKind) & "],0) FROM dbo.TblTreeStatic WITH(HOLDLOCK) ORDER BY IDNumber"),
                    Globalization.CultureInfo.InvariantCulture)
                If rootId <= 0 Then Throw New SilaWebRejection("WEB_REPORT_NOT_READY",
                                                               "الحساب الرئيسي غير مضبوط في إعدادات الشركة.")
                ' For balances the resolved root becomes the selected tree. For debts, treeId
                ' keeps its shown value and the root is passed separately to the scoped reader.
                If Not debt Then treeId = rootId
            End If
        End If

        ' Group rows are hidden for debts and for an unrooted "all" balance report, because no
        ' level band applies there.
        Dim minimumLevel = 0, maximumLevel = 0, hideGroups = debt OrElse treeId = 0
        If treeId > 0 Then
            'Rows are materialized from the exact level band below the root.
            Dim rootRows = VelratoStoreRepository.Table(connection, transaction,
                "SELECT TreeLevel FROM dbo.TblTree WITH(HOLDLOCK) WHERE TreeID=@id AND ISNULL(Del,0)<>1", "@id", treeId)
            If rootRows.Rows.Count <> 1 Then _
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "الحساب غير موجود.")
            ' The band covers the next two levels below the root, capped at 10. A root at level 2
            ' gives levels 3 to 4, and a root at level 9 gives 10 to 10 with groups hidden.
            minimumLevel = Convert.ToInt32(rootRows.Rows(0)("TreeLevel"), Globalization.CultureInfo.InvariantCulture) + 1
            maximumLevel = Math.Min(minimumLevel + 1, 10)
            If minimumLevel = 10 Then hideGroups = True
        End If

        Dim asOf = If(CompatDate(shown, "as_of"), Date.Today),
            days = CompatLong(shown, "days")
        ' Rejects a day count larger than the span from Date.MinValue to the as-of date, so the
        ' AddDays(-days) below cannot fall before the earliest date.
        If days > (asOf - Date.MinValue.Date).Days Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        ' A positive days value turns on the overdue window, which runs from asOf minus days up to
        ' asOf. Zero balances are shown unless hide_zero is set, and they are never shown for
        ' debts.
        Dim selection = New SilaAccountBalanceReportSelection(
            If(debt, 0, treeId), If(debt, 0, minimumLevel), If(debt, 0, maximumLevel), hideGroups,
            context.ReportAllowed("ShowHideTree"), CompatText(shown, "group"), "", days > 0,
            asOf.AddDays(-Math.Max(days, 0L)), asOf, If(debt, 1, CInt(CompatLong(shown, "side"))), Not debt AndAlso Not CompatBool(shown, "hide_zero"))
        ' Debts take no from date and end at as_of. Balances use the from and to fields instead.
        Dim fromDate = If(debt, Nothing, CompatDate(shown, "from")),
            theAsOf = If(debt, CompatDate(shown, "as_of"), CompatDate(shown, "to"))
        ' Date.MaxValue is rejected because the exclusive end below adds one day to the chosen
        ' date.
        If theAsOf.HasValue AndAlso theAsOf.Value.Date = Date.MaxValue.Date Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        Dim toDateExclusive = If(theAsOf Is Nothing, CType(Nothing, Date?), theAsOf.Value.Date.AddDays(1))
        ' The permission key and the root argument both depend on the mode. Only debts pass the
        ' customer root, and balances pass 0.
        Dim read = SilaScopedAccountBalance.ReadWebAccountReportScoped(
            source, user.SessionID, user.Web.UserNo, selection,
            If(debt, "accounting.customerdebts", "accounting.balances"),
            If(debt, rootId, 0), fromDate, toDateExclusive,
            CompatNullableId(shown, "branch_id", True), CompatLong(shown, "curr_id"),
            CompatNullableId(shown, "tree_cost_id", False), CompatNullableId(shown, "project_id", False))
        ' All three conditions are needed: the snapshot must be ready, complete for every account
        ' in scope and still current. A partial or stale read therefore never reaches the output.
        If Not read.Ready OrElse Not read.AllComplete OrElse
           Not SilaScopedAccountBalance.IsAccountReportCurrent(read) Then _
            Throw New SilaWebRejection("WEB_REPORT_NOT_READY",
                                       "تعذر إثبات اكتمال أرصدة الحسابات ضمن نطاق التقرير.")

        result.NativeAccount = read
        result.FinancialScope = read.ScopeLabel
        ' The output table is built from the requested columns. Every value below is copied or
        ' derived from the snapshot's native row names.
        Dim table = CompatTable(result.Columns)
        Dim search = CompatText(shown, "search")
        For Each sourceRow As DataRow In read.Rows.Rows
            ' The search is case-insensitive in the current culture and matches any of the four
            ' columns that exist in the snapshot. Columns missing from the snapshot are skipped
            ' rather than failing.
            If search <> "" AndAlso
               Not {"TreeNum", "TreeName", "MobileNo", "TreeGroup"}.Any(
                   Function(column) sourceRow.Table.Columns.Contains(column) AndAlso
                                    sourceRow(column).ToString.IndexOf(search, StringComparison.CurrentCultureIgnoreCase) >= 0) Then
                Continue For
            End If

            ' An account is over its limit only when a positive limit exists and the balance
            ' exceeds it. A limit of 1000 with a balance of 1250 gives an excess of 250, and a
            ' limit of 0 never flags.
            Dim debtAmount = Convert.ToDecimal(sourceRow("TreeMelsavel"), Globalization.CultureInfo.InvariantCulture),
                limit = Convert.ToDecimal(sourceRow("CreditLimit"), Globalization.CultureInfo.InvariantCulture),
                overLimit = limit > 0 AndAlso debtAmount > limit
            ' The only_over_limit filter applies to debts only and is ignored for balances.
            If debt AndAlso CompatBool(shown, "only_over_limit") AndAlso Not overLimit Then Continue For
            Dim out = table.NewRow()
            ' Renamed columns are redirected to their native names, and the debt mode reads the
            ' direct parent instead of the catalog parent. Derived columns are filled and skip the
            ' shared copy below.
            For Each column As DataColumn In table.Columns
                Dim sourceName = column.ColumnName
                Select Case column.ColumnName
                    Case "Balance" : sourceName = "TreeMelsavel"
                    Case "Debit", "DebitMovement" : sourceName = "HarakaMa"
                    Case "Credit", "CreditMovement" : sourceName = "HarakaDa"
                    Case "OverdueDebit" : sourceName = "MelsavelMa"
                    Case "OverdueCredit" : sourceName = "MelsavelDa"
                    Case "ParentTreeID" : sourceName = If(debt, "DirectParentID", "ParentTreeID")
                    Case "ParentName" : sourceName = If(debt, "DirectParentName", "CatalogParentName")
                    Case "OverLimit" : out(column) = overLimit : Continue For
                    Case "OverLimitAmount" : out(column) = If(overLimit, debtAmount - limit, 0D) : Continue For
                    Case "DaysSinceLastMovement"
                        'The elapsed days are measured from the report's as-of date.
                        If Not sourceRow.IsNull("LastMovementDate") Then _
                            out(column) = CLng((asOf - CType(sourceRow("LastMovementDate"), Date).Date).Days)
                        Continue For
                End Select
                ' Any requested column with no native source fails the whole report instead of
                ' producing an empty column.
                If Not sourceRow.Table.Columns.Contains(sourceName) Then _
                    Throw New InvalidOperationException("حقل تقرير أصيل غير موجود: " & sourceName)
                ' Overdue columns stay empty when no overdue window was requested, because the
                ' snapshot has no window to report against.
                If (column.ColumnName = "OverdueDebit" OrElse column.ColumnName = "OverdueCredit") AndAlso days <= 0 Then Continue For
                out(column) = sourceRow(sourceName)
            Next
            table.Rows.Add(out)
        Next
        ' Authority is checked again after the rows are built. If it changes during the read, the
        ' request fails instead of returning the table.
        SilaReportStudioService.DemandCurrentAuthority(context)
        Return table
    End Function

    ''' <summary>
    ''' Loads the native rows for one financial key and copies them into the requested columns
    ''' through a fixed output-to-source name table per key.
    ''' </summary>
    Private Shared Function ReadCapturedFinancialCatalog(context As VelratoReportStudioContext,
                                                         key As String,
                                                         result As ReportResult) As DataTable
        ' The scope label comes from the same native load as the rows, so the label and the data
        ' always describe one read.
        Dim source = LoadNativeFinancialCore(context, key, CompatNativeParameters(result.Shown), True)
        result.FinancialScope = source.FinancialScope
        Dim names = New Dictionary(Of String, String)(StringComparer.Ordinal)
        Dim handoffs As String()
        ' Each entry is "output|source". Several outputs may share one source, such as AssetStatus
        ' and AssetStatusName. A key with no table is rejected as unavailable.
        Select Case key
            Case "trial_balance"
                handoffs = {"TreeID|TreeID", "TreeNum|TreeNum", "TreeName|TreeName", "TreeParentID|TreeParentID",
                            "TreeLevel|TreeLevel", "IsGroup|IsGroup", "GroupID|TreeID_3", "GroupNum|TreeNum_3",
                            "GroupName|TreeName_3", "AccountCount|AccountCount",
                            "MissingAccounts|MissingAccountCount", "OpeningDebit|ma1", "OpeningCredit|da1",
                            "PeriodDebit|ma", "PeriodCredit|da", "ClosingDebit|ma2", "ClosingCredit|da2"}
            Case "fixed_asset_summary"
                handoffs = {"RowNo|رقم", "TypeName|نوع الأصل", "OpeningCost|التكلفة أول الفترة", "PeriodAdditions|الإضافات خلال الفترة",
                            "PeriodDisposals|الاستبعادات خلال الفترة", "EndingCost|التكلفة نهاية الفترة", "DepRateAnnual|نسبة الإهلاك",
                            "PeriodDepreciation|إهلاك الفترة", "OpeningAccumulated|مجمع الإهلاك السابق",
                            "EndingAccumulated|مجمع الإهلاك نهاية الفترة", "BookValue|القيمة الدفترية"}
            Case "fixed_asset_card_report"
                handoffs = {"MovementID|MovementID", "FixedAssetID|رقم الأصل", "AssetCode|كود الأصل", "AssetName|اسم الأصل",
                            "AssetStatusName|الحالة", "MovementDate|تاريخ الحركة", "MovementTypeName|نوع الحركة",
                            "CostAmount|تكلفة", "AccumDepRelease|مجمع مستبعد", "BookValueAmount|قيمة دفترية",
                            "ProceedsAmount|متحصلات", "QaidID|رقم القيد", "QaidSheetName|دفتر القيد",
                            "FatoraID|رقم المستند", "DocumentType|نوع المستند", "MovementNote|البيان"}
            Case "fixed_asset_stored"
                handoffs = {"FixedAssetID|رقم الأصل", "AssetCode|الكود", "AssetName|اسم الأصل", "AssetStatus|الحالة",
                            "AssetStatusName|الحالة", "AcquisitionDate|تاريخ الاقتناء",
                            "InServiceDate|تاريخ التشغيل", "CapitalizedCost|التكلفة", "AccumulatedDepreciation|مجمع الإهلاك",
                            "CurrentBookValue|القيمة الدفترية", "StoreName|StoreName", "CustodyName|العهدة"}
            Case "fixed_asset_disposals"
                handoffs = {"MovementID|MovementID", "FixedAssetID|رقم الأصل", "AssetName|اسم الأصل",
                            "MovementDate|تاريخ الحركة", "MovementTypeName|نوع الحركة", "CostAmount|تكلفة مستبعدة",
                            "AccumDepRelease|مجمع مستبعد", "BookValueAmount|قيمة دفترية", "ProceedsAmount|متحصلات",
                            "GainLoss|ربح/خسارة", "QaidID|رقم القيد", "QaidSheetName|دفتر القيد",
                            "FatoraID|رقم المستند", "MovementNote|البيان"}
            Case "fixed_asset_reconciliation"
                handoffs = {"KindOrder|نوع المطابقة", "ReconcileType|نوع المطابقة", "TreeID|رقم الحساب",
                            "TreeName|اسم الحساب", "RegisterBalance|رصيد سجل الأصول", "JournalBalance|رصيد القيود",
                            "Difference|الفرق"}
            Case Else : Throw New SilaWebRejection("WEB_REPORT_NOT_AVAILABLE", "")
        End Select
        ' Dictionary.Add throws if an output name appears twice in one list, so each list must
        ' name every output only once.
        For Each item In handoffs
            Dim parts = item.Split("|"c) : names.Add(parts(0), parts(1))
        Next

        Dim table = CompatTable(result.Columns)
        For Each item As DataRow In source.NativeSourceRows.Rows
            Dim row = table.NewRow()
            For Each column As DataColumn In table.Columns
                Dim sourceName As String = Nothing
                ' A requested column is allowed only if it is registered for this key and present
                ' in the native rows. Anything else aborts the whole report.
                If Not names.TryGetValue(column.ColumnName, sourceName) OrElse
                   Not item.Table.Columns.Contains(sourceName) Then _
                    Throw New InvalidOperationException("حقل أصيل غير مسجل في كتالوج التقرير: " & column.ColumnName)
                ' Null sources leave the output cell at its default. Status and movement codes go
                ' through the asset display helpers, and everything else is copied unchanged.
                If Not item.IsNull(sourceName) Then
                    Select Case column.ColumnName
                        Case "AssetStatusName" : row(column) = FendaTraedAssetUiSupport.StatusDisplay(CStr(item(sourceName)))
                        Case "MovementTypeName" : row(column) = FendaTraedAssetUiSupport.MovementDisplay(CStr(item(sourceName)))
                        ' Gives reconcile rows a numeric sort order: 1 when the type matches this
                        ' literal label, 2 for every other type.
                        Case "KindOrder" : row(column) = If(CStr(item(sourceName)) = "حساب تكلفة الأصل", 1L, 2L)
                        Case Else : row(column) = item(sourceName)
                    End Select
                End If
            Next
            table.Rows.Add(row)
        Next
        Return table
    End Function

    ''' <summary>
    ''' These three final-statement keys are handled by ReadCapturedFinalCatalog, and
    ''' UsesCapturedCatalog accepts them as captured keys.
    ''' </summary>
    Private Shared Function IsCapturedFinalKey(key As String) As Boolean
        Return key = "final_trading" OrElse key = "final_profit_loss" OrElse key = "final_balance_sheet"
    End Function

End Class
