' Builds T-SQL text for account statements and item master listings in the Sila select builder.
' AppendAccountStatementPeriodRunningCte appends a query body that reads a relation named Base,
' which must already be in scope. It produces a synthetic opening-balance row followed by every
' Base row with a running balance. Small helpers supply escaped literals, numeric and text filter
' conditions, joins to TblFatora and TblTree, and bracket-captioned column lists. Item columns all
' go through BuildCanonicalItemColumnInternal, which normalizes the field name, withholds cost
' unless it is allowed, and resolves the rest through SilaSchemaCatalog.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaSqlSelectBuilder

    ''' <summary>
    ''' Holds debit and credit column names together with free-form mode and match-basis strings for
    ''' one statement amount selection.
    ''' </summary>
    Private NotInheritable Class SilaStatementAmountBasisSelection
        Public Property DebitColumn As String
        Public Property CreditColumn As String
        Public Property Mode As String
        Public Property MatchBasis As String
    End Class

    ''' <summary>
    ''' Appends two SELECTs joined by UNION ALL over Base, without the WITH header or a CTE name, so
    ''' the caller must wrap it. UNION ALL matches columns by position, so both branches must list
    ''' the same columns in the same order. restrictedReader adds HiddenValue at the same position
    ''' in both branches.
    ''' </summary>
    Private Shared Sub AppendAccountStatementPeriodRunningCte(ByVal sb As StringBuilder,
                                                              ByVal plan As SilaQueryPlan,
                                                              ByVal fromDateText As String,
                                                              ByVal toDateText As String,
                                                              Optional ByVal restrictedReader As Boolean = False)
        ' Date text is placed inside the quotes unchanged, so it must already be in a form SQL
        ' Server casts to date, such as the yyyy-MM-dd text from FormatSqlDate.
        Dim fromLiteral As String = "CAST(N'" & fromDateText & "' AS date)"
        Dim toLiteral As String = "CAST(N'" & toDateText & "' AS date)"
        ' When the plan has no account, the Id falls back to 0 below, and the opening row reports
        ' that 0 only if Base is also empty.
        Dim selectedAccountId As Integer? = If(plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Account IsNot Nothing,
                                               plan.Entities.Account.Id,
                                               CType(Nothing, Integer?))
        Dim selectedAccountIdText As String = If(selectedAccountId.HasValue,
                                                 selectedAccountId.Value.ToString(CultureInfo.InvariantCulture),
                                                 "0")
        Dim selectedAccountNameLiteral As String = BuildSqlNVarCharLiteral(GetStatementAccountDisplayName(plan))
        Dim selectedAccountCodeLiteral As String = BuildSqlNVarCharLiteral(GetStatementAccountCode(plan))

        ' Opening-balance row. It aggregates Base with no GROUP BY, so it always yields exactly
        ' one row, even when Base is empty. In that case each MAX is NULL and the plan-derived
        ' fallbacks are used.
        sb.AppendLine("  SELECT")
        sb.AppendLine("    CAST(0 AS INT) AS RowSortGroup,")
        sb.AppendLine("    CAST(1 AS INT) AS IncludeInResult,")
        ' Example: Base is empty and the plan account Id is 42, so AccountId is 42. With no plan
        ' account it is 0.
        sb.AppendLine("    CAST(ISNULL(MAX(AccountId), " & selectedAccountIdText & ") AS INT) AS AccountId,")
        ' NULLIF turns an empty MAX into NULL, so COALESCE falls through to the escaped literal
        ' from GetStatementAccountDisplayName.
        sb.AppendLine("    COALESCE(NULLIF(MAX(AccountName), N''), " & selectedAccountNameLiteral & ") AS AccountName,")
        sb.AppendLine("    COALESCE(NULLIF(MAX(AccountCode), N''), " & selectedAccountCodeLiteral & ") AS AccountCode,")
        ' The opening row is dated at the period start and is given RowSortGroup 0, so it can sort
        ' ahead of every movement row.
        sb.AppendLine("    " & fromLiteral & " AS DocumentDateValue,")
        sb.AppendLine("    CAST(0 AS INT) AS SortQaidNumeric,")
        sb.AppendLine("    N'' AS SortQaidDisplay,")
        sb.AppendLine("    CAST(0 AS INT) AS SortLine,")
        sb.AppendLine("    N'رصيد سابق' AS DocumentTypeValue,")
        sb.AppendLine("    N'' AS DocumentNoValue,")
        sb.AppendLine("    N'رصيد سابق قبل الفترة' AS StatementDescriptionValue,")
        sb.AppendLine("    CAST(0 AS INT) AS DocumentIdValue,")
        sb.AppendLine("    CAST(0 AS INT) AS DocumentTypeIdValue,")
        If restrictedReader Then
            sb.AppendLine("    CAST(0 AS INT) AS HiddenValue,")
        End If
        sb.AppendLine("    CAST(0 AS DECIMAL(38,3)) AS DebitValue,")
        sb.AppendLine("    CAST(0 AS DECIMAL(38,3)) AS CreditValue,")
        ' Opening balance is debit minus credit over rows dated strictly before the start.
        ' Example: a prior row with debit 100 and credit 30 plus one with credit 20 gives 100 − 30
        ' − 20 = 50. An empty Base gives 0 through the outer ISNULL.
        sb.AppendLine("    CAST(ISNULL(SUM(CASE")
        sb.AppendLine("      WHEN Base.DocumentDateValue < " & fromLiteral & " THEN ISNULL(Base.DebitValue, 0) - ISNULL(Base.CreditValue, 0)")
        sb.AppendLine("      ELSE 0")
        sb.AppendLine("    END), 0) AS DECIMAL(38,3)) AS RunningBalance")
        sb.AppendLine("  FROM Base")
        ' Every Base row is emitted, including rows before or after the period. IncludeInResult
        ' marks which ones the outer query should keep.
        sb.AppendLine("  UNION ALL")
        sb.AppendLine("  SELECT")
        sb.AppendLine("    CAST(1 AS INT) AS RowSortGroup,")
        ' BETWEEN includes both ends, so rows dated on the from date or the to date count as
        ' in-period.
        sb.AppendLine("    CAST(CASE WHEN Base.DocumentDateValue BETWEEN " & fromLiteral & " AND " & toLiteral & " THEN 1 ELSE 0 END AS INT) AS IncludeInResult,")
        sb.AppendLine("    Base.AccountId,")
        sb.AppendLine("    Base.AccountName,")
        sb.AppendLine("    Base.AccountCode,")
        sb.AppendLine("    Base.DocumentDateValue,")
        sb.AppendLine("    Base.SortQaid AS SortQaidNumeric,")
        ' A SortQaid of 0 is shown as an empty string rather than the digit 0.
        sb.AppendLine("    CASE WHEN Base.SortQaid = 0 THEN N'' ELSE CONVERT(NVARCHAR(100), Base.SortQaid) END AS SortQaidDisplay,")
        sb.AppendLine("    Base.SortLine,")
        sb.AppendLine("    Base.DocumentTypeValue,")
        sb.AppendLine("    Base.DocumentNoValue,")
        sb.AppendLine("    Base.StatementDescriptionValue,")
        sb.AppendLine("    Base.DocumentIdValue,")
        sb.AppendLine("    Base.DocumentTypeIdValue,")
        If restrictedReader Then
            sb.AppendLine("    Base.HiddenValue,")
        End If
        sb.AppendLine("    Base.DebitValue,")
        sb.AppendLine("    Base.CreditValue,")
        ' Running balance is the opening total, computed with OVER () across all rows, plus the
        ' cumulative in-period movement in date, SortQaid, SortLine order. Example: opening 50,
        ' then in-period debit 10 and credit 25, gives 60 then 35. Pre-period rows show the
        ' opening balance, and rows after the period show the closing balance.
        sb.AppendLine("    CAST(")
        sb.AppendLine("      SUM(CASE")
        sb.AppendLine("        WHEN Base.DocumentDateValue < " & fromLiteral & " THEN ISNULL(Base.DebitValue, 0) - ISNULL(Base.CreditValue, 0)")
        sb.AppendLine("        ELSE 0")
        sb.AppendLine("      END) OVER () +")
        sb.AppendLine("      SUM(CASE")
        sb.AppendLine("        WHEN Base.DocumentDateValue BETWEEN " & fromLiteral & " AND " & toLiteral & " THEN ISNULL(Base.DebitValue, 0) - ISNULL(Base.CreditValue, 0)")
        sb.AppendLine("        ELSE 0")
        sb.AppendLine("      END) OVER (")
        sb.AppendLine("        ORDER BY Base.DocumentDateValue, Base.SortQaid, Base.SortLine")
        ' The explicit ROWS frame accumulates tied rows one at a time. Without it, the default
        ' RANGE frame would give rows sharing date, SortQaid and SortLine the same total.
        sb.AppendLine("        ROWS BETWEEN UNBOUNDED PRECEDING AND CURRENT ROW")
        sb.AppendLine("      )")
        sb.AppendLine("    AS DECIMAL(38,3)) AS RunningBalance")
        sb.AppendLine("  FROM Base")
    End Sub

    ''' <summary>
    ''' Picks the first non-blank value from Name, Text, then Code, trimmed. It falls back to a
    ''' fixed Arabic label when there is no account or all three are blank.
    ''' </summary>
    Private Shared Function GetStatementAccountDisplayName(ByVal plan As SilaQueryPlan) As String
        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Account IsNot Nothing Then
            Dim account As VelratoEntityRef = plan.Entities.Account
            If Not String.IsNullOrWhiteSpace(account.Name) Then Return account.Name.Trim()
            If Not String.IsNullOrWhiteSpace(account.Text) Then Return account.Text.Trim()
            If Not String.IsNullOrWhiteSpace(account.Code) Then Return account.Code.Trim()
        End If

        Return "الحساب"
    End Function

    ''' <summary>
    ''' Returns an empty string when no code is available, which BuildSqlNVarCharLiteral renders as
    ''' N''.
    ''' </summary>
    Private Shared Function GetStatementAccountCode(ByVal plan As SilaQueryPlan) As String
        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Account IsNot Nothing AndAlso
           Not String.IsNullOrWhiteSpace(plan.Entities.Account.Code) Then
            Return plan.Entities.Account.Code.Trim()
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Doubles embedded single quotes and treats null as empty. Example: O'Neil becomes N'O''Neil'.
    ''' </summary>
    Private Shared Function BuildSqlNVarCharLiteral(ByVal value As String) As String
        Return "N'" & (If(value, "")).Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Returns an empty string whenever a condition cannot be formed, so callers can simply skip
    ''' it.
    ''' </summary>
    Private Shared Function BuildStatementNumericFilterCondition(ByVal columnExpression As String,
                                                                 ByVal filterItem As VelratoPlanFilter) As String
        If String.IsNullOrWhiteSpace(columnExpression) OrElse filterItem Is Nothing Then Return ""

        Dim normalizedOperator As String = NormalizeStatementComparisonOperator(filterItem.Operator)
        If normalizedOperator = "" Then Return ""

        Dim firstValue As Decimal = 0D
        ' The value is parsed with invariant culture and emitted again through Decimal.ToString,
        ' so only a formatted number reaches the SQL. Example: "1,500.5" becomes 1500.5.
        If Not Decimal.TryParse((If(filterItem.Value, "")).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, firstValue) Then
            Return ""
        End If

        ' between needs a parsable ValueTo as well, or the whole condition is dropped. The column
        ' expression is inserted as given.
        If normalizedOperator = "between" Then
            Dim secondValue As Decimal = 0D
            If Not Decimal.TryParse((If(filterItem.ValueTo, "")).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, secondValue) Then
                Return ""
            End If

            Return columnExpression & " BETWEEN " &
                firstValue.ToString(CultureInfo.InvariantCulture) & " AND " &
                secondValue.ToString(CultureInfo.InvariantCulture)
        End If

        Return columnExpression & " " & normalizedOperator & " " & firstValue.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Only = and &lt;&gt; are supported for text. A blank value gives no condition, and quotes in
    ''' the value are doubled inside an N'' literal.
    ''' </summary>
    Private Shared Function BuildStatementTextFilterCondition(ByVal columnExpression As String,
                                                              ByVal filterItem As VelratoPlanFilter) As String
        If String.IsNullOrWhiteSpace(columnExpression) OrElse filterItem Is Nothing Then Return ""

        Dim normalizedOperator As String = NormalizeStatementComparisonOperator(filterItem.Operator)
        If normalizedOperator <> "=" AndAlso normalizedOperator <> "<>" Then Return ""

        Dim value As String = (If(filterItem.Value, "")).Trim()
        If value = "" Then Return ""

        Return columnExpression & " " & normalizedOperator & " N'" & value.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Returns the trimmed, lower-cased operator when it is one of the seven supported forms,
    ''' otherwise an empty string. Example: " BETWEEN " becomes "between", and null becomes "".
    ''' </summary>
    Private Shared Function NormalizeStatementComparisonOperator(ByVal operatorValue As String) As String
        Select Case (If(operatorValue, "")).Trim().ToLowerInvariant()
            Case ">", ">=", "<", "<=", "=", "<>", "between"
                Return operatorValue.Trim().ToLowerInvariant()
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Produces invariant yyyy-MM-dd text, the form expected by the CAST(N'...' AS date) literals
    ''' above.
    ''' </summary>
    Private Shared Function FormatSqlDate(ByVal value As DateTime) As String
        Return value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Each entry reads from the alias Running, carries a leading indent, has no trailing comma and
    ''' ends in a bracketed Arabic caption. The caller joins the entries.
    ''' </summary>
    Private Shared Function BuildAccountStatementColumns(ByVal logContext As SilaAiLogContext,
                                                        Optional ByVal includeInvoiceItemKeys As Boolean = False) As List(Of String)
        Dim columns As New List(Of String) From {
            "  Running.DocumentDateValue AS [التاريخ]",
            "  Running.DocumentNoValue AS [رقم المستند]",
            "  Running.SortQaidDisplay AS [رقم القيد]",
            "  Running.DocumentTypeValue AS [نوع المستند]",
            "  Running.AccountName AS [اسم الحساب]",
            "  Running.DebitValue AS [مدين]",
            "  Running.CreditValue AS [دائن]",
            "  Running.RunningBalance AS [الرصيد]",
            "  Running.StatementDescriptionValue AS [البيان]"
        }
        ' Document id and type keys are appended last under double-underscore captions, so the
        ' visible column order is unchanged.
        If includeInvoiceItemKeys Then
            columns.Add("  Running.DocumentIdValue AS [__DocumentID]")
            columns.Add("  Running.DocumentTypeIdValue AS [__DocumentType]")
        End If
        Return columns
    End Function

    ''' <summary>
    ''' The column is converted to NVARCHAR(100), and NULL or empty values become N'', so the
    ''' expression never yields NULL.
    ''' </summary>
    Private Shared Function BuildAccountStatementDocumentNoExpression(ByVal binding As SilaAccountsViewBinding) As String
        If String.IsNullOrWhiteSpace(binding.DocumentNoColumn) Then
            Return "N''"
        End If

        Return "COALESCE(NULLIF(CONVERT(NVARCHAR(100), v." & binding.DocumentNoColumn & "), N''), N'')"
    End Function

    ''' <summary>
    ''' The first non-empty value wins, the view note before the invoice note. The
    ''' f.FatoraDetailsNote part assumes the caller also added the TblFatora join aliased f, which
    ''' canJoinFatora signals. With neither source available the result is N''.
    ''' </summary>
    Private Shared Function BuildAccountStatementDescriptionExpression(ByVal binding As SilaAccountsViewBinding,
                                                                       ByVal canJoinFatora As Boolean) As String
        Dim parts As New List(Of String)()

        If Not String.IsNullOrWhiteSpace(binding.NoteColumn) Then
            parts.Add("NULLIF(CONVERT(NVARCHAR(500), v." & binding.NoteColumn & "), N'')")
        End If

        If canJoinFatora Then
            parts.Add("NULLIF(CONVERT(NVARCHAR(500), f.FatoraDetailsNote), N'')")
        End If

        If parts.Count = 0 Then
            Return "N''"
        End If

        Return "COALESCE(" & String.Join(", ", parts.ToArray()) & ", N'')"
    End Function

    ''' <summary>
    ''' Returns an empty string when the binding or either document key column is missing. It is a
    ''' LEFT JOIN, so statement rows without a matching TblFatora row are kept.
    ''' </summary>
    Private Shared Function BuildAccountStatementFatoraJoinClause(ByVal binding As SilaAccountsViewBinding) As String
        If binding Is Nothing OrElse
           String.IsNullOrWhiteSpace(binding.DocumentIdColumn) OrElse
           String.IsNullOrWhiteSpace(binding.DocumentTypeColumn) Then
            Return ""
        End If

        Return "  LEFT JOIN TblFatora f ON f.FatoraID = v." & binding.DocumentIdColumn & " AND f.DocumentType = v." & binding.DocumentTypeColumn
    End Function

    ''' <summary>
    ''' The binding is dereferenced directly, so it must be non-null with a TreeIdColumn, which
    ''' RequireAccountsBinding guarantees. Soft-delete filtering on TblTree.Del is left to
    ''' SilaRuntimeSchemaInspector.
    ''' </summary>
    Private Shared Function BuildAccountsTreeJoinClause(ByVal binding As SilaAccountsViewBinding) As String
        Return SilaRuntimeSchemaInspector.AppendOptionalSoftDeleteJoin(
            "  LEFT JOIN TblTree t ON t.TreeID = v." & binding.TreeIdColumn,
            "TblTree",
            "t",
            "Del")
    End Function

    ''' <summary>
    ''' Prefers the view's own name column, then the tree's TreeName, and finally a fixed Arabic
    ''' placeholder. Empty strings count as missing at each step.
    ''' </summary>
    Private Shared Function BuildAccountStatementNameExpression(ByVal binding As SilaAccountsViewBinding,
                                                                ByVal viewAlias As String,
                                                                ByVal treeAlias As String) As String
        Return "COALESCE(NULLIF(CONVERT(NVARCHAR(300), " & viewAlias & "." & binding.TreeNameColumn & "), N''), " &
            "NULLIF(CONVERT(NVARCHAR(300), " & treeAlias & ".TreeName), N''), " &
            "N'غير محدد')"
    End Function

    ''' <summary>
    ''' When a projection is requested and at least one field resolves, only those columns are
    ''' returned. Otherwise a default set is built from measure, itemQueryMode and the plan filters.
    ''' </summary>
    Private Shared Function BuildItemMasterColumns(ByVal plan As SilaQueryPlan,
                                                   ByVal requestedFields As List(Of String),
                                                   ByVal includeRequestedProjection As Boolean,
                                                   ByVal wantsCost As Boolean,
                                                   ByVal measure As String,
                                                   ByVal itemQueryMode As String,
                                                   Optional ByVal logContext As SilaAiLogContext = Nothing) As List(Of String)
        Dim columns As New List(Of String)()

        If includeRequestedProjection Then
            Dim acceptedFields As New List(Of String)()
            Dim rejectedFields As New List(Of Object)()
            For Each fieldName As String In requestedFields
                Dim rejectionReason As String = ""
                Dim columnSql As String = ResolveRequestedItemColumn(fieldName, wantsCost, rejectionReason)
                If columnSql <> "" Then
                    columns.Add(columnSql)
                    acceptedFields.Add(SilaBusinessRules.GetItemFieldCaption(fieldName))
                Else
                    ' Each rejected field is recorded with the reason set by
                    ' BuildCanonicalItemColumnInternal.
                    rejectedFields.Add(New Dictionary(Of String, Object) From {
                        {"field", fieldName},
                        {"reason", rejectionReason}
                    })
                End If
            Next

            ' If every requested field was rejected, columns stays empty and control falls through
            ' to the default set.
            If columns.Count > 0 Then Return columns
        End If

        ' Balance is shown for the balance and details measures and for item lists. Reorder level
        ' is shown for details or when the plan has a reorder_needed filter.
        Dim includeBalance As Boolean = (measure = "item_balance" OrElse measure = "item_details" OrElse itemQueryMode = "item_list")
        Dim includeReorder As Boolean = (measure = "item_details" OrElse HasFilter(plan, "reorder_needed"))
        Dim c As String = ""

        ' A single-item details request gets a fixed, fuller field list, with cost appended only
        ' when wantsCost is set. Fields the catalog cannot resolve are skipped silently.
        If itemQueryMode = "single_item" AndAlso measure = "item_details" Then
            Dim requestedDetailFields As New List(Of String) From {
                "item_id",
                "item_name",
                "item_barcode",
                "item_balance",
                "item_category",
                "item_group",
                "item_classification",
                "item_unit",
                "item_price",
                "item_second_price",
                "item_third_price",
                "item_currency"
            }

            If wantsCost Then
                requestedDetailFields.Add("item_cost")
            End If

            For Each fieldName As String In requestedDetailFields
                c = BuildCanonicalItemColumn(fieldName, "i", wantsCost)
                If c <> "" Then columns.Add(c)
            Next
        Else
            ' The two-argument overload passes wantsCost as True, so cost is kept out here only
            ' because item_cost is requested solely under the wantsCost check below.
            c = BuildCanonicalItemColumn("item_id", "i")
            If c <> "" Then columns.Add(c)
            c = BuildCanonicalItemColumn("item_name", "i")
            If c <> "" Then columns.Add(c)
            c = BuildCanonicalItemColumn("item_category", "i")
            If c <> "" Then columns.Add(c)
            c = BuildCanonicalItemColumn("item_group", "i")
            If c <> "" Then columns.Add(c)
            c = BuildCanonicalItemColumn("item_classification", "i")
            If c <> "" Then columns.Add(c)

            If includeBalance Then
                c = BuildCanonicalItemColumn("item_balance", "i")
                If c <> "" Then columns.Add(c)
            End If

            If measure = "item_price" OrElse measure = "item_details" Then
                c = BuildCanonicalItemColumn("item_price", "i")
                If c <> "" Then columns.Add(c)
            End If

            If includeReorder Then
                c = BuildCanonicalItemColumn("item_reorder_level", "i")
                If c <> "" Then columns.Add(c)
            End If

            If wantsCost Then
                c = BuildCanonicalItemColumn("item_cost", "i", wantsCost)
                If c <> "" Then columns.Add(c)
            End If
        End If

        Return columns
    End Function

    ''' <summary>
    ''' Uses the fixed alias i and passes the rejection reason back through the ByRef argument.
    ''' </summary>
    Private Shared Function ResolveRequestedItemColumn(ByVal fieldName As String,
                                                       ByVal wantsCost As Boolean,
                                                       Optional ByRef rejectionReason As String = "") As String
        Return BuildCanonicalItemColumnInternal(fieldName, "i", wantsCost, rejectionReason)
    End Function

    ''' <summary>
    ''' Returns the text between the first "AS [" (matched case-insensitively) and the next "]".
    ''' Example: "  i.ItemName AS [Name]" gives Name. Entries without a caption give their whole
    ''' trimmed text, and blank or null entries are skipped.
    ''' </summary>
    Private Shared Function ExtractSelectedColumnCaptions(ByVal columns As IEnumerable(Of String)) As List(Of String)
        Dim result As New List(Of String)()
        If columns Is Nothing Then Return result

        For Each columnSql As String In columns
            Dim text As String = (If(columnSql, "")).Trim()
            If text = "" Then Continue For

            Dim captionIndex As Integer = text.IndexOf("AS [", StringComparison.OrdinalIgnoreCase)
            If captionIndex >= 0 Then
                captionIndex += 4
                Dim decoratedEndIndex As Integer = text.IndexOf("]", captionIndex, StringComparison.Ordinal)
                If decoratedEndIndex > captionIndex Then
                    result.Add(text.Substring(captionIndex, decoratedEndIndex - captionIndex))
                    Continue For
                End If
            End If

            result.Add(text)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Matches filter Field names case-insensitively and ignores null filter entries. A null plan
    ''' or filter list gives False.
    ''' </summary>
    Private Shared Function HasFilter(ByVal plan As SilaQueryPlan, ByVal fieldName As String) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False

        For Each filterItem As VelratoPlanFilter In plan.Filters
            If filterItem Is Nothing Then Continue For
            If String.Equals(If(filterItem.Field, ""), fieldName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' This overload always allows cost, so any item_cost request passes the cost check.
    ''' </summary>
    Private Shared Function BuildCanonicalItemColumn(ByVal fieldName As String, ByVal aliasName As String) As String
        Dim rejectionReason As String = ""
        Return BuildCanonicalItemColumnInternal(fieldName, aliasName, True, rejectionReason)
    End Function

    Private Shared Function BuildCanonicalItemColumn(ByVal fieldName As String, ByVal aliasName As String, ByVal wantsCost As Boolean) As String
        Dim rejectionReason As String = ""
        Return BuildCanonicalItemColumnInternal(fieldName, aliasName, wantsCost, rejectionReason)
    End Function

    ''' <summary>
    ''' Order matters: name normalization first, then the cost gate, then four fields with
    ''' hand-built SQL, and only then the schema catalog. The four special fields therefore never
    ''' depend on a catalog entry.
    ''' </summary>
    Private Shared Function BuildCanonicalItemColumnInternal(ByVal fieldName As String,
                                                             ByVal aliasName As String,
                                                             ByVal wantsCost As Boolean,
                                                             ByRef rejectionReason As String) As String
        rejectionReason = ""

        Dim normalizedField As String = SilaBusinessRules.NormalizeItemFieldName(fieldName)
        If normalizedField = "" Then
            rejectionReason = "unsupported_requested_projection"
            Return ""
        End If

        If String.Equals(normalizedField, "item_cost", StringComparison.OrdinalIgnoreCase) AndAlso Not wantsCost Then
            rejectionReason = "item_cost_not_explicitly_allowed"
            Return ""
        End If

        ' Picks the unit flagged UnitDefult = 1 first, otherwise the lowest UnitID. The subquery
        ' gives NULL when the item has no units.
        If String.Equals(normalizedField, "item_unit", StringComparison.OrdinalIgnoreCase) Then
            Return "  (SELECT TOP 1 u.UnitName FROM TblUnity u WHERE u.ItemID = " & aliasName.Trim() & ".ItemID " &
                "ORDER BY CASE WHEN ISNULL(u.UnitDefult,0)=1 THEN 0 ELSE 1 END, u.UnitID) AS [الوحدة]"
        End If

        If String.Equals(normalizedField, "item_group", StringComparison.OrdinalIgnoreCase) Then
            Return "  " & SilaItemMasterQueryHelper.FilterGroupNameExpression(aliasName) & " AS [المجموعة]"
        End If

        If String.Equals(normalizedField, "item_category", StringComparison.OrdinalIgnoreCase) Then
            Return "  " & SilaItemMasterQueryHelper.CategoryNameExpression(aliasName) & " AS [الفئة]"
        End If

        If String.Equals(normalizedField, "item_classification", StringComparison.OrdinalIgnoreCase) Then
            Return "  " & SilaItemMasterQueryHelper.FilterClassificationNameExpression(aliasName) & " AS [التصنيف]"
        End If

        ' The catalog definition is required, not just the SQL expression, because its DisplayName
        ' becomes the bracketed caption.
        Dim definition As SilaCanonicalFieldDefinition = Nothing
        If Not SilaSchemaCatalog.TryGetCanonicalFieldDefinition(normalizedField, definition) OrElse definition Is Nothing Then
            rejectionReason = "unsupported_by_schema_reference"
            Return ""
        End If

        Dim expression As String = SilaSchemaCatalog.GetCanonicalFieldSqlExpression(normalizedField, aliasName)
        If expression = "" Then
            rejectionReason = "missing_sql_mapping_for_canonical_field"
            Return ""
        End If

        Return "  " & expression & " AS [" & definition.DisplayName & "]"
    End Function

    ''' <summary>
    ''' Uses the catalog expression when one exists and returns the fallback text unchanged when the
    ''' catalog gives an empty string.
    ''' </summary>
    Private Shared Function GetCanonicalItemExpression(ByVal fieldName As String,
                                                       ByVal aliasName As String,
                                                       ByVal fallbackExpression As String) As String
        Dim canonicalExpression As String = SilaSchemaCatalog.GetCanonicalFieldSqlExpression(fieldName, aliasName)
        If canonicalExpression <> "" Then Return canonicalExpression
        Return fallbackExpression
    End Function

    ''' <summary>
    ''' Throws instead of returning Nothing, so callers can rely on the tree id, tree name, debit
    ''' and credit columns. Document number, note and document key columns may still be blank, which
    ''' the helpers above check separately.
    ''' </summary>
    Private Shared Function RequireAccountsBinding() As SilaAccountsViewBinding
        Dim binding As SilaAccountsViewBinding = SilaSchemaCatalog.GetAccountsViewBinding()
        If binding Is Nothing OrElse
           String.IsNullOrWhiteSpace(binding.TreeIdColumn) OrElse
           String.IsNullOrWhiteSpace(binding.TreeNameColumn) OrElse
           String.IsNullOrWhiteSpace(binding.DebitColumn) OrElse
           String.IsNullOrWhiteSpace(binding.CreditColumn) Then
            Throw New InvalidOperationException("Accounts binding for ViewQaidHaraka is incomplete.")
        End If

        Return binding
    End Function

End Class
