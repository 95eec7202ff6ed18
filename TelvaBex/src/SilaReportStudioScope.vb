' Builds SQL branch-filter fragments, loads one verified account balance for the report studio,
' and checks cost-center and project choices. Every database step opens its own serializable
' transaction and locks the company for reading. It then rejects the call if the actor's
' permission generation or source binding no longer match the values held in the context. Load
' runs in this order: parse parameters, resolve the currency, resolve and validate dimensions
' through the validation class, take three balance captures, then read all three in one
' transaction that checks opening plus net equals closing. Failures become provider result states,
' not thrown errors.
Imports System.Data.SqlClient
Friend NotInheritable Class SilaReportStudioScope
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a fragment to append to a WHERE clause: empty means no branch restriction, " AND 1=0
    ''' " means no rows, and anything else comes from the branch-scope helpers. The column must be
    ''' exactly two identifiers joined by a dot, such as t.BranchID, and selected must not be
    ''' negative; otherwise ArgumentException is raised before any connection opens.
    ''' </summary>
    Friend Shared Function BranchFilter(context As VelratoReportStudioContext, column As String, selected As Long) As String
        If Not System.Text.RegularExpressions.Regex.IsMatch(column, "^[A-Za-z_][A-Za-z0-9_]*\.[A-Za-z_][A-Za-z0-9_]*$") OrElse selected < 0L Then
            Throw New ArgumentException("مرشح الفرع غير صالح.")
        End If
        Using connection As New SqlConnection(context.Source)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                ' A generation or binding mismatch means permissions changed after the context was
                ' built, so the call is refused with a message-less exception.
                If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(connection, transaction, context.Actor) <> context.Generation OrElse SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> context.SourceBinding Then Throw New UnauthorizedAccessException()
                ' With the branch feature off, no restriction is applied; returning here skips
                ' Commit, so disposal rolls back the read-only transaction.
                If Not SilaBranchSession.ReadFeatureEnabled(connection, transaction) Then Return ""
                ' A user without a work branch sees nothing rather than everything.
                If context.WorkBranch <= 0L Then Return " AND 1=0 "
                ' The main branch is the lowest non-deleted BranchID flagged as main, held by
                ' HOLDLOCK for the transaction; the query yields 0 when none exists, which is
                ' refused just below.
                Dim mainBranchId = Convert.ToInt64(VelratoStoreRepository.Scalar(connection, transaction,
                    "SELECT ISNULL((SELECT TOP(1) BranchID FROM dbo.TblBranch WITH(HOLDLOCK) WHERE Del=0 AND ISNULL(IsMainBranch,0)<>0 ORDER BY BranchID),0)"), Globalization.CultureInfo.InvariantCulture)
                If mainBranchId <= 0L Then Throw New UnauthorizedAccessException("تعذر تحديد الفرع الرئيسي.")
                ' Actor 0 or the ShowAllBranches report right skips the allowed-list check
                ' entirely.
                Dim unrestricted As Boolean = context.Actor = 0L OrElse context.ReportAllowed("ShowAllBranches")
                ' Blank branch values are counted as the main branch.
                Dim allowed = VelratoBranchService.AllowedBranchIds(connection, transaction, context.Actor).
                    Select(Function(id) If(id > 0L, id, mainBranchId)).Where(Function(id) id > 0L).Distinct().ToList()
                ' Example with main branch 1: allowed ids {0, 3, 3} become {1, 3}, since the zero
                ' maps to the main branch and duplicates are removed.
                Dim condition As String
                ' A specific branch passes only if unrestricted or in the list; with {1, 3},
                ' selecting 3 gives the report condition for branch 3, while selecting 5 gives no
                ' rows.
                If selected > 0L Then
                    condition = If(unrestricted OrElse allowed.Contains(selected),
                        VelratoBranchScope.ReportCondition(column, selected, mainBranchId), " AND 1=0 ")
                Else
                    ' Selected 0 means all permitted branches: none is filtered when unrestricted,
                    ' otherwise the allowed list is turned into a document condition.
                    condition = If(unrestricted, "", VelratoBranchScope.BuildDocumentCondition(column, mainBranchId, allowed, 0L))
                End If
                transaction.Commit()
                Return condition
            End Using
        End Using
    End Function
End Class

''' <summary>
''' Report dataset giving opening, period net and closing balance for one account and currency,
''' guarded by the report flag below.
''' </summary>
Friend NotInheritable Class SilaReportAccountBalancesProvider
    Inherits SilaReportDatasetProvider
    Private _Id As String = "account_balances"
    Private _ReportFlag As String = "BarTreeHaraka"

    Public Overrides ReadOnly Property Id As String
        Get
            Return _Id
        End Get
    End Property

    Public Overrides ReadOnly Property ReportFlag As String
        Get
            Return _ReportFlag
        End Get
    End Property

    ''' <summary>
    ''' Metadata only, with no database access; the keys here must match the DataTable columns built
    ''' in Load.
    ''' </summary>
    Public Overrides Function Describe(context As VelratoReportStudioContext) As SilaReportDatasetMetadata
        Dim meta As New SilaReportDatasetMetadata With {.DatasetId = Id, .Title = "رصيد حساب موثّق",
            .Grain = "حساب واحد وعملة واحدة وفترة وفروع مصرح بها",
            .Description = "رصيد افتتاحي وصافي الفترة ورصيد ختامي من خدمة رصيد سيلا الأصلية؛ يرفض الرصيد الناقص أو الافتتاح غير الممثل في القيود."}
        ' account_id and currency_id are each added as both a dimension and a parameter; a
        ' currency of zero or blank means the base currency.
        For Each key In {"account_id", "currency_id"}
            meta.Dimensions.Add(New SilaReportFieldMetadata With {.Key = key, .Caption = If(key = "account_id", "الحساب", "العملة"), .Type = "number"})
            meta.Params.Add(New SilaReportFieldMetadata With {.Key = key, .Caption = If(key = "account_id", "معرف الحساب المطلوب", "معرف العملة؛ صفر أو فارغ للتحويل الأساسي، والعملة الأجنبية تفصل حركاتها"), .Type = "number"})
        Next
        meta.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "currency_name", .Caption = "عملة العرض", .Type = "text"})
        meta.Dimensions.Add(New SilaReportFieldMetadata With {.Key = "scope_label", .Caption = "نطاق الفروع والعملة والأبعاد", .Type = "text"})
        meta.Params.Add(New SilaReportFieldMetadata With {.Key = "tree_cost_id", .Caption = "مركز التكلفة؛ اتركه فارغًا لتطبيق نطاق المستخدم الأصلي", .Type = "number"})
        meta.Params.Add(New SilaReportFieldMetadata With {.Key = "project_id", .Caption = "المشروع؛ صفر دون فلتر إضافي", .Type = "number"})
        For Each key In {"opening_balance", "period_net", "closing_balance"}
            meta.Measures.Add(New SilaReportFieldMetadata With {.Key = key, .Caption = If(key = "opening_balance", "الرصيد الافتتاحي", If(key = "period_net", "صافي حركة الفترة", "الرصيد الختامي")), .Type = "number", .Currency = "document"})
        Next
        meta.Params.Add(New SilaReportFieldMetadata With {.Key = "date_from", .Caption = "من تاريخ", .Type = "date"})
        meta.Params.Add(New SilaReportFieldMetadata With {.Key = "date_to", .Caption = "إلى تاريخ", .Type = "date"})
        meta.Params.Add(New SilaReportFieldMetadata With {.Key = "branch_id", .Caption = "الفرع؛ صفر لكل الفروع المسموحة", .Type = "number"})
        ' Both date parameters are marked as date keys, and Load requires both.
        meta.DateParamKeys.Add("date_from") : meta.DateParamKeys.Add("date_to")
        Return meta
    End Function

    Public Overrides Function Load(context As VelratoReportStudioContext, definition As VelratoReportDefinition,
        period As KeyValuePair(Of Date, Date), token As Threading.CancellationToken,
        errors As List(Of String)) As SilaReportProviderResult
        ' Needs both the report right and permission to see amounts; refused as Denied before any
        ' parameter is read.
        If Not context.ReportAllowed(ReportFlag) OrElse Not SilaInventoryReportQueryPolicy.CanViewAmounts() Then
            Return SilaReportProviderResult.Failed(SilaReportProviderState.Denied, "لا تملك صلاحية كشف الحساب ومبالغه.")
        End If
        ' All parameters are parsed before checking errors, so every parse and range problem is
        ' reported together, joined with " | ".
        Dim accountId = VelratoReportDefinition.StrictLong(definition.Params, "account_id", errors)
        Dim requestedCurrency = VelratoReportDefinition.StrictLong(definition.Params, "currency_id", errors)
        Dim branchId = VelratoReportDefinition.StrictLong(definition.Params, "branch_id", errors)
        Dim costId = VelratoReportDefinition.StrictLong(definition.Params, "tree_cost_id", errors)
        Dim projectId = VelratoReportDefinition.StrictLong(definition.Params, "project_id", errors)
        Dim fromDate = VelratoReportDefinition.StrictDate(definition.Params, "date_from", errors)
        Dim toDate = VelratoReportDefinition.StrictDate(definition.Params, "date_to", errors)
        If accountId Is Nothing OrElse accountId.Value <= 0L Then
            errors.Add("حدد معرف حساب صحيحًا؛ لا يجري تخمين الحساب.")
        End If
        If fromDate Is Nothing OrElse toDate Is Nothing Then
            errors.Add("حدد بداية ونهاية الفترة لحساب الافتتاح والختام.")
        End If
        If errors.Count > 0 Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid, String.Join(" | ", errors))
        ' Cancellation is checked before the first database call and again just before the final
        ' commit.
        token.ThrowIfCancellationRequested()
        Try
            Dim baseCurrency As Long
            Using baseConnection As New SqlClient.SqlConnection(context.Source)
                baseConnection.Open()
                ' Base currency is the first TblProgSetting row with group 0, ordered by IDNumber,
                ' read outside any transaction.
                baseCurrency = Convert.ToInt64(VelratoStoreRepository.Scalar(baseConnection, Nothing, "SELECT TOP(1) CurrID FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"), Globalization.CultureInfo.InvariantCulture)
            End Using
            ' Blank or zero picks the base currency; for example, requesting 4 when the base is 1
            ' keeps 4 but then needs CurrencyAccess.
            Dim currency As Long = If(requestedCurrency.GetValueOrDefault() = 0L, baseCurrency, requestedCurrency.Value)
            If currency <= 0L Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid, "العملة غير صالحة.")
            If currency <> baseCurrency AndAlso Not context.CurrencyAccess Then
                Throw New UnauthorizedAccessException("لا تملك صلاحية عرض الأرصدة بالعملات الأجنبية.")
            End If
            Dim currencyName As String
            Using connection As New SqlConnection(context.Source)
                connection.Open()
                Dim rows = VelratoStoreRepository.Table(connection, Nothing, "SELECT CurrName FROM dbo.TblCurrency WHERE CurrID=@id", "@id", currency)
                ' The currency must match exactly one row; its name is used in the output and the
                ' scope label.
                If rows.Rows.Count <> 1 Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid, "العملة المحددة غير موجودة.")
                currencyName = Convert.ToString(rows.Rows(0)("CurrName"), Globalization.CultureInfo.InvariantCulture)
            End Using
            ' May return the user's card cost center instead of the request, or throw; see
            ' ResolveCost.
            Dim effectiveCost As Long? = SilaReportStudioDimensionValidation.ResolveCost(context, costId)
            ' A project of zero or blank means no project filter, represented as Nothing.
            Dim effectiveProject As Long? = If(projectId.GetValueOrDefault() <> 0L, projectId, CType(Nothing, Long?))
            If effectiveProject.HasValue AndAlso Not SilaReportDimensions.ProjectsVisible() Then
                Throw New UnauthorizedAccessException()
            End If
            SilaReportStudioDimensionValidation.Demand(context, effectiveCost, effectiveProject)
            ' Opening has no start and ends at date_from. Net runs from date_from to the day after
            ' date_to. Closing has no start and ends at that same day. Opening's end equals net's
            ' start, so opening plus net should equal closing.
            Dim opening = SilaScopedAccountBalance.CaptureForBranchRequest(context.Source, accountId.Value, currency,
                baseCurrency, branchId.GetValueOrDefault(), Nothing, New Date?(fromDate.Value), effectiveCost, effectiveProject)
            Dim net = SilaScopedAccountBalance.CaptureForBranchRequest(context.Source, accountId.Value, currency,
                baseCurrency, branchId.GetValueOrDefault(), New Date?(fromDate.Value), New Date?(toDate.Value.AddDays(1)), effectiveCost, effectiveProject)
            Dim closing = SilaScopedAccountBalance.CaptureForBranchRequest(context.Source, accountId.Value, currency,
                baseCurrency, branchId.GetValueOrDefault(), Nothing, New Date?(toDate.Value.AddDays(1)), effectiveCost, effectiveProject)
            ' An unavailable capture fails the report rather than showing zero.
            If Not opening.IsAvailable OrElse Not net.IsAvailable OrElse Not closing.IsAvailable Then
                Return SilaReportProviderResult.Failed(SilaReportProviderState.Unavailable,
                    "تعذر إثبات اكتمال نطاق الرصيد؛ لا يعرض النظام صفرًا بديلًا.")
            End If
            Using connection As New SqlClient.SqlConnection(context.Source)
                connection.Open()
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                    ' Authority is re-verified, and all three reads share this serializable
                    ' transaction so they see one consistent state.
                    If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(connection, transaction, context.Actor) <> context.Generation OrElse SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> context.SourceBinding Then Throw New UnauthorizedAccessException()
                    Dim strictOpening = SilaScopedAccountBalance.Read(connection, transaction, opening)
                    Dim periodNet = SilaScopedAccountBalance.Read(connection, transaction, net)
                    Dim strictClosing = SilaScopedAccountBalance.Read(connection, transaction, closing)
                    ' Incomplete or withheld amounts fail as Unavailable rather than being shown
                    ' partially.
                    If Not strictOpening.IsComplete OrElse Not periodNet.IsComplete OrElse Not strictClosing.IsComplete OrElse
                       strictOpening.Amount Is Nothing OrElse periodNet.Amount Is Nothing OrElse strictClosing.Amount Is Nothing Then
                        Return SilaReportProviderResult.Failed(SilaReportProviderState.Unavailable,
                            "الرصيد غير مكتمل أو محجوب؛ راجع تقرير الحساب الأصلي.")
                    End If
                    ' Exact reconciliation: opening 100 plus net -30 must give closing 70; any
                    ' difference fails.
                    If strictOpening.Amount.Value + periodNet.Amount.Value <> strictClosing.Amount.Value Then
                        Return SilaReportProviderResult.Failed(SilaReportProviderState.Unavailable,
                            "لم تتطابق معادلة الافتتاح وحركة الفترة والختام.")
                    End If
                    Dim data As New DataTable()
                    data.Columns.Add("account_id", GetType(Long))
                    data.Columns.Add("currency_id", GetType(Long))
                    For Each col In {"opening_balance", "period_net", "closing_balance"}
                        data.Columns.Add(col, GetType(Decimal))
                    Next
                    data.Columns.Add("currency_name", GetType(String))
                    data.Columns.Add("scope_label", GetType(String))
                    ' With the base currency, movements in all currencies are counted at their
                    ' base entry values; with another currency, only that currency's movements are
                    ' counted, at their original value.
                    Dim currencyScope = If(currency = baseCurrency, "كل العملات بقيم القيود الأساسية", "حركات العملة المحددة بقيمتها الأصلية فقط")
                    ' Combines the closing capture's scope label with the currency, and shows the
                    ' cost center and project ids, or the "all permitted" text when unset.
                    Dim dimensionScope = strictClosing.ScopeLabel & " | " & currencyName & ": " & currencyScope &
                        " | مركز التكلفة: " & If(effectiveCost.HasValue, effectiveCost.Value.ToString(Globalization.CultureInfo.InvariantCulture), "كل المسموح") &
                        " | المشروع: " & If(effectiveProject.HasValue, effectiveProject.Value.ToString(Globalization.CultureInfo.InvariantCulture), "كل المسموح")
                    data.Rows.Add(accountId.Value, currency, strictOpening.Amount.Value, periodNet.Amount.Value,
                        strictClosing.Amount.Value, currencyName, dimensionScope)
                    ' The same scope text is also attached to the table under SilaFinancialScope
                    ' for consumers that read table properties.
                    data.ExtendedProperties("SilaFinancialScope") = dimensionScope
                    token.ThrowIfCancellationRequested()
                    transaction.Commit()
                    Return New SilaReportProviderResult With {.State = SilaReportProviderState.Ok, .Table = data, .Complete = True}
                End Using
            End Using
        Catch ex As UnauthorizedAccessException
            ' Permission mismatches throw with no message, so an empty or default message is
            ' replaced by a "permissions changed" text, while explicit messages pass through.
            Dim defaultMessage = New UnauthorizedAccessException().Message
            Return SilaReportProviderResult.Failed(SilaReportProviderState.Denied,
                If(String.IsNullOrEmpty(ex.Message) OrElse ex.Message = defaultMessage, "تغيرت صلاحيات الحساب.", ex.Message))
        Catch ex As ArgumentException
            ' ArgumentException, such as a missing cost center or project from Demand, is reported
            ' as Invalid with its message.
            Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid, ex.Message)
        Catch ex As Exception
            ' Any other failure is logged under ReportStudio.AccountBalances and shown only as a
            ' generic unavailable message.
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.AccountBalances", "", Nothing)
            Return SilaReportProviderResult.Failed(SilaReportProviderState.Unavailable, "تعذر قراءة الرصيد الكامل من خدمة سيلا الأصلية.")
        End Try
    End Function
End Class

Friend NotInheritable Class SilaReportStudioDimensionValidation
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the cost center to filter by, where Nothing means no cost filter, or throws
    ''' UnauthorizedAccessException. The card cost is read under the same locked, generation-checked
    ''' transaction as elsewhere.
    ''' </summary>
    Friend Shared Function ResolveCost(context As VelratoReportStudioContext, requested As Long?) As Long?
        SilaReportStudioService.DemandCurrentAuthority(context)
        Dim effectiveId As Long
        Using connection As New SqlConnection(context.Source)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(connection, transaction, context.Actor) <> context.Generation OrElse SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> context.SourceBinding Then Throw New UnauthorizedAccessException()
                effectiveId = SilaFinancialCostScope.EffectiveCardCost(connection, transaction, context.Subject, context.WorkBranch)
                transaction.Commit()
            End Using
        End Using
        ' Without ChangeTreeCost and with card cost 7: Nothing or 7 returns 7, while 0 or any
        ' other id throws. Without a card cost, any positive request throws, and Nothing is
        ' returned otherwise.
        If Not context.ReportAllowed("ChangeTreeCost") Then
            If effectiveId > 0L Then
                If requested.HasValue AndAlso requested.Value <> effectiveId Then
                    Throw New UnauthorizedAccessException("مركز التكلفة مقيد بنطاق بطاقة المستخدم؛ لا يمكن اختيار الكل أو مركز آخر.")
                End If
                Return effectiveId
            End If
            If requested.GetValueOrDefault() > 0L Then
                Throw New UnauthorizedAccessException("لا تملك صلاحية تغيير مركز التكلفة في التقرير.")
            End If
            Return Nothing
        End If
        ' With ChangeTreeCost, zero or blank means no filter; existence of the returned id is
        ' checked later by Demand, not here.
        If requested.GetValueOrDefault() = 0L Then Return Nothing
        If requested.Value < 0L OrElse Not SilaReportDimensions.CostCentersVisible() Then
            Throw New UnauthorizedAccessException("مركز التكلفة غير متاح.")
        End If
        Return requested
    End Function

    ''' <summary>
    ''' Checks that each given cost center or project id is positive and matches exactly one row not
    ''' marked deleted, where a NULL Del counts as not deleted. Failures raise ArgumentException,
    ''' which Load reports as Invalid.
    ''' </summary>
    Friend Shared Sub Demand(context As VelratoReportStudioContext, cost As Long?, project As Long?)
        SilaReportStudioService.DemandCurrentAuthority(context)
        ' Nothing to validate when neither dimension is set, so no connection is opened.
        If Not cost.HasValue AndAlso Not project.HasValue Then Return
        Using connection As New SqlConnection(context.Source)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(connection, transaction, context.Actor) <> context.Generation OrElse SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> context.SourceBinding Then Throw New UnauthorizedAccessException()
                If cost.HasValue AndAlso (cost.Value <= 0L OrElse Convert.ToInt64(VelratoStoreRepository.Scalar(
                    connection, transaction,
                    "SELECT COUNT_BIG(*) FROM dbo.TblTreeCost WHERE TreeCostID=@id AND ISNULL(Del,0)<>1",
                    "@id", cost.Value), Globalization.CultureInfo.InvariantCulture) <> 1L) Then
                    Throw New ArgumentException("مركز التكلفة غير موجود أو محذوف.")
                End If
                If project.HasValue AndAlso (project.Value <= 0L OrElse Convert.ToInt64(VelratoStoreRepository.Scalar(
                    connection, transaction,
                    "SELECT COUNT_BIG(*) FROM dbo.TblProject WHERE ProjectID=@id AND ISNULL(Del,0)<>1",
                    "@id", project.Value), Globalization.CultureInfo.InvariantCulture) <> 1L) Then
                    Throw New ArgumentException("المشروع غير موجود أو محذوف.")
                End If
                transaction.Commit()
            End Using
        End Using
        ' Authority is checked again after the database validation as well as before it.
        SilaReportStudioService.DemandCurrentAuthority(context)
    End Sub
End Class
