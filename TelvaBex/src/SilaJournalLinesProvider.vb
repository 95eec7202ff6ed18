' Exposes posted journal lines as a report dataset, one row per line joined to its header.
' Describe publishes dimensions, parameters and, only for users allowed to see amounts, the money
' measures. Load builds the matching SQL step by step. It checks the report flag, resolves the
' period and parameters, and adds the posted and not-deleted filters. It then adds the optional
' opening and closing exclusions, the user's cost-centre lock, the branch, date and account
' filters, and the sort order. The same CanViewAmounts check decides both the measures Describe
' lists and the columns Load selects, so the two stay in step.
Option Explicit On

Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Text
Imports System.Threading
Imports ZaldaTor.Core

''' <summary>
''' سطور القيود المرحلة: حركات كل حساب. نطاقها تقرير الحركة اليومية الأصيل
''' حصرًا: قيود مرحلة غير محذوفة في السطر والرأس، مركز التكلفة المقفل على
''' المستخدم هو السقف (مستخدم مقفل المركز) أو يُطابَق بالمركز المختار (غير مقفل)،
''' الفرع اختياري. المدين والدائن بالعملة الأساسية وبعملة المستند معًا دون
''' جمع الأعمدة (لا تُجمع عملتان بلا تحويل معلن). أعمدة المبالغ حساسة.
''' </summary>
Friend NotInheritable Class SilaJournalLinesProvider
    Inherits SilaReportDatasetProvider

    Public Overrides ReadOnly Property Id As String
        Get
            Return "journal_lines"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportFlag As String
        Get
            Return "BarQaidHaraka"
        End Get
    End Property

    Friend Overrides ReadOnly Property SupportsYears As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function Describe(ByVal ctx As VelratoReportStudioContext) As SilaReportDatasetMetadata
        Dim metadata As New SilaReportDatasetMetadata() With {
            .DatasetId = Id,
            .Title = "سطور القيود",
            .Grain = "سطر قيد (TblQaid) مع رأسه (TblQaidNo.QaidID)",
            .Description = "حركات القيود المرحلة لكل حساب؛ مدين ودائن بالعملة الأساسية وبعملة المستند، ولا تُجمع عملتان بلا تحويل معلن."}
        metadata.Notes.Add("النطاق هو نطاق تقرير الحركة اليومية الأصيل: قيود مرحلة غير محذوفة في السطر والرأس، مركز التكلفة المقفل على المستخدم، وفرع التقرير.")
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "qaid_id", .Caption = "رقم القيد", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "document_date", .Caption = "التاريخ", .Type = "date"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "sheet_name", .Caption = "الدفتر", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "account_tree_id", .Caption = "الحساب", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "account_number", .Caption = "رقم الحساب", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "account_name", .Caption = "اسم الحساب", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "cost_center_name", .Caption = "مركز التكلفة", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "currency_name", .Caption = "العملة", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "note", .Caption = "البيان", .Type = "text"})
        ' The amount measures are listed only when the caller may view amounts. Load uses the same
        ' check to decide whether it selects these columns. Net is the one measure marked
        ' Sensitive.
        If SilaInventoryReportQueryPolicy.CanViewAmounts() Then
            metadata.Measures.Add(New SilaReportFieldMetadata() With {.Key = "debit", .Caption = "مدين بالعملة الأساسية", .Type = "number", .Aggregates = {"sum"}.ToList(), .Currency = "base"})
            metadata.Measures.Add(New SilaReportFieldMetadata() With {.Key = "credit", .Caption = "دائن بالعملة الأساسية", .Type = "number", .Aggregates = {"sum"}.ToList(), .Currency = "base"})
            metadata.Measures.Add(New SilaReportFieldMetadata() With {.Key = "net", .Caption = "صافي الحركة (مدين-دائن)", .Type = "number", .Aggregates = {"sum"}.ToList(), .Currency = "base", .Sensitive = True})
            metadata.Measures.Add(New SilaReportFieldMetadata() With {.Key = "currency_debit", .Caption = "مدين بعملة المستند", .Type = "number", .Aggregates = {"sum"}.ToList(), .Currency = "document"})
            metadata.Measures.Add(New SilaReportFieldMetadata() With {.Key = "currency_credit", .Caption = "دائن بعملة المستند", .Type = "number", .Aggregates = {"sum"}.ToList(), .Currency = "document"})
        Else
            metadata.Notes.Add("قيم المبالغ مخفية لعدم صلاحية عرض المبالغ؛ أعمدة المبالغ غير متاحة في هذا المصدر.")
        End If
        metadata.Params.Add(New SilaReportFieldMetadata() With {.Key = "date_from", .Caption = "من تاريخ", .Type = "date"})
        metadata.Params.Add(New SilaReportFieldMetadata() With {.Key = "date_to", .Caption = "إلى تاريخ", .Type = "date"})
        metadata.Params.Add(New SilaReportFieldMetadata() With {.Key = "account_tree_id", .Caption = "الحساب", .Type = "number"})
        metadata.Params.Add(New SilaReportFieldMetadata() With {.Key = "branch_id", .Caption = "الفرع", .Type = "number"})
        metadata.Params.Add(New SilaReportFieldMetadata() With {.Key = "cost_center_id", .Caption = "مركز التكلفة", .Type = "number"})
        ' Only date_from and date_to are registered as date parameter keys. The other parameters
        ' are numeric identifiers.
        metadata.DateParamKeys.Add("date_from")
        metadata.DateParamKeys.Add("date_to")
        Return metadata
    End Function

    Public Overrides Function Load(ByVal ctx As VelratoReportStudioContext, ByVal definition As VelratoReportDefinition, ByVal resolvedPeriod As KeyValuePair(Of Date, Date), ByVal token As CancellationToken, ByVal errors As List(Of String)) As SilaReportProviderResult
        ' The permission check runs before any parameter is parsed. A user without the flag gets
        ' Denied even when the input is also invalid.
        If Not ctx.ReportAllowed(ReportFlag) Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Denied, "لا تملك صلاحية تقرير الحركة اليومية.")
        Dim dtFrom As Date? = Nothing
        Dim dtTo As Date? = Nothing
        ' A definition that has a Period uses the caller's already resolved range, and any
        ' date_from or date_to parameters are ignored. Without a Period, both dates are parsed
        ' strictly from Params, and parse failures are added to errors.
        If definition.Period IsNot Nothing Then
            dtFrom = resolvedPeriod.Key
            dtTo = resolvedPeriod.Value
        Else
            dtFrom = VelratoReportDefinition.StrictDate(definition.Params, "date_from", errors)
            dtTo = VelratoReportDefinition.StrictDate(definition.Params, "date_to", errors)
        End If
        ' StrictLong may add to the shared errors list. All three values are parsed before errors
        ' is checked, so one Invalid result reports every bad parameter at once.
        Dim accountId = VelratoReportDefinition.StrictLong(definition.Params, "account_tree_id", errors)
        Dim branchId = VelratoReportDefinition.StrictLong(definition.Params, "branch_id", errors)
        Dim centerId = VelratoReportDefinition.StrictLong(definition.Params, "cost_center_id", errors)
        ' Messages are joined with " | ". For example, a bad date_from and a bad branch_id come
        ' back as "msg1 | msg2".
        If errors.Count > 0 Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid, String.Join(" | ", errors))
        Dim query As New StringBuilder()
        ' Style 23 formats the date as yyyy-mm-dd, so document_date reaches the reader as text,
        ' not as a datetime.
        query.Append("SELECT b.QaidID AS qaid_id, CONVERT(varchar(10),a.DocumentDate,23) AS document_date, ")
        query.Append("(SELECT sh.SheetName FROM dbo.TblSheet sh WHERE sh.SheetID=b.DocumentType) AS sheet_name, ")
        query.Append("b.TreeID AS account_tree_id, ")
        query.Append("(SELECT t.TreeNum FROM dbo.TblTree t WHERE t.TreeID=b.TreeID) AS account_number, ")
        query.Append("(SELECT t.TreeName FROM dbo.TblTree t WHERE t.TreeID=b.TreeID) AS account_name, ")
        query.Append("(SELECT tc.TreeCostName FROM dbo.TblTreeCost tc WHERE tc.TreeCostID=b.TreeCostID) AS cost_center_name, ")
        query.Append("(SELECT cu.CurrName FROM dbo.TblCurrency cu WHERE cu.CurrID=b.CurrID) AS currency_name, ")
        query.Append("ISNULL(b.Note,N'') AS note")
        If SilaInventoryReportQueryPolicy.CanViewAmounts() Then
            ' Net is computed per line as debit minus credit, with nulls read as zero. For
            ' example, ma = 150 and da = NULL give debit 150, credit 0 and net 150. Base and
            ' document currencies are kept in separate columns and are never added together.
            query.Append(", ISNULL(b.ma,0) AS debit, ISNULL(b.da,0) AS credit, ISNULL(b.ma,0)-ISNULL(b.da,0) AS net, ")
            query.Append("ISNULL(b.Currma,0) AS currency_debit, ISNULL(b.Currda,0) AS currency_credit")
        End If
        query.Append(" FROM dbo.TblQaidNo a JOIN dbo.TblQaid b ON a.QaidID=b.QaidID ")
        ' Both the line (b) and its header (a) must be not deleted and not waiting. A line
        ' survives only if neither level is flagged. Lines with QaidID 0 are dropped.
        query.Append("WHERE b.QaidID<>0 AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1 ")
        query.Append("AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(a.Del,0)<>1")
        ' The closing and opening exclusions apply only if the flag column exists. On a database
        ' without IsQaidLast or IsQaidFirst, the Exclude options have no effect.
        If definition.ExcludeClosingJournal AndAlso VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblQaidNo", "IsQaidLast") Then
            query.Append(" AND ISNULL(a.IsQaidLast,0)<>1")
        End If
        If definition.ExcludeOpeningJournal AndAlso VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblQaidNo", "IsQaidFirst") Then
            query.Append(" AND ISNULL(a.IsQaidFirst,0)<>1")
        End If
        Dim params As New List(Of SqlParameter)()
        Dim userRow = ctx.UserRow
        ' The cost-centre scope must be provable. A non-zero Actor with no user row, or a user row
        ' missing TreeCostID or ChangeTreeCost, fails as Denied. Only a null user row with Actor 0
        ' goes on without a lock.
        If (userRow Is Nothing AndAlso ctx.Actor <> 0) OrElse (userRow IsNot Nothing AndAlso (Not userRow.Table.Columns.Contains("TreeCostID") OrElse Not userRow.Table.Columns.Contains("ChangeTreeCost"))) Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Denied, "تعذر التحقق من نطاق مركز التكلفة للمستخدم.")
        ' With no user row the lock is 0, which means no lock. Otherwise TreeCostID is converted
        ' through OBJ.ToDec and CLng.
        Dim lockedCost As Long = If(userRow Is Nothing, 0&, CLng(OBJ.ToDec(userRow("TreeCostID"), Nothing)))
        ' A lock applies only when the user has a positive cost centre and ChangeTreeCost is 0. A
        ' user who may change the centre falls through to the optional cost_center_id filter
        ' instead.
        If lockedCost > 0 AndAlso userRow IsNot Nothing AndAlso OBJ.ToDec(userRow("ChangeTreeCost"), Nothing) = 0 Then
            ' When locked, a request for a different positive centre is Invalid. For example, with
            ' a lock of 5, cost_center_id 7 fails, while 5, 0 or no value all filter to centre 5.
            If centerId.HasValue AndAlso centerId.Value > 0 AndAlso centerId.Value <> lockedCost Then
                Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid, "مركز التكلفة مقفل على نطاق مستخدمك.")
            End If
            ' ISNULL maps lines with no cost centre to 0, which can never equal a positive lock.
            ' Such lines are excluded for locked users.
            query.Append(" AND ISNULL(b.TreeCostID,0)=@LockedCost")
            params.Add(New SqlParameter("@LockedCost", SqlDbType.BigInt) With {.Value = lockedCost})
        ElseIf centerId.HasValue AndAlso centerId.Value > 0 Then
            query.Append(" AND b.TreeCostID=@QaidCost")
            params.Add(New SqlParameter("@QaidCost", SqlDbType.BigInt) With {.Value = centerId.Value})
        End If
        ' A missing branch_id is passed as 0 through GetValueOrDefault. The scope helper returns
        ' the SQL fragment and receives the context.
        query.Append(SilaReportStudioScope.BranchFilter(ctx, "b.BranchID", branchId.GetValueOrDefault()))
        ' Missing bounds are passed as Nothing, and present ones are boxed as Object. DateRange
        ' receives the shared params list and the @QaidDate prefix for any parameters it adds.
        query.Append(SilaInventoryReportQueryPolicy.DateRange("a.DocumentDate", If(dtFrom.HasValue, DirectCast(dtFrom.Value, Object), Nothing), If(dtTo.HasValue, DirectCast(dtTo.Value, Object), Nothing), params, "@QaidDate"))
        ' The account filter matches the line's own TreeID exactly. A value of 0 or less disables
        ' it.
        If accountId.HasValue AndAlso accountId.Value > 0 Then
            query.Append(" AND b.TreeID=@QaidAccount")
            params.Add(New SqlParameter("@QaidAccount", SqlDbType.BigInt) With {.Value = accountId.Value})
        End If
        ' Rows are ordered by date, then journal, then line number, so a journal's lines stay
        ' together in entry order.
        query.Append(" ORDER BY a.DocumentDate,a.QaidID,b.IDNumber")
        ' The SQL text and every parameter added above are handed to the scoped reader together
        ' with the cancellation token.
        Return VelratoReportScopedReader.Read(ctx, query.ToString(), params, token)
    End Function

End Class
