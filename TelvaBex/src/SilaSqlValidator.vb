' Validates model-generated SQL against a query plan and returns the rewritten, capped SELECT or
' throws on the first rule it breaks. PrepareAndValidate cleans the text and rejects comments and
' semicolons. It then checks every referenced table or view against a whitelist built for the
' plan, picks column and join caps from the plan type, and passes everything to
' VelratoSqlPipeline.PrepareSafeSelectQuery. Business and alias rules run last, on the pipeline's
' output rather than the input. The Is…Plan helpers classify the plan and are shared by the
' whitelist, the caps and the business rules; the only shared state is the compiled comment regex.
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaSqlValidator
    Private Shared ReadOnly CommentPattern As New Regex("(/\*|--)", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Private constructor plus NotInheritable means the class is used only through its shared
    ''' members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Marks the validation stage and loads the schema reference before any check, because the
    ''' whitelist and object extraction below depend on it. Returns the SQL produced by the
    ''' pipeline, not the input text.
    ''' </summary>
    Public Shared Function PrepareAndValidate(sql As String, plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        SilaAiRuntimeLogger.MarkStage(logContext, "validation")
        SilaSchemaCatalog.EnsureSchemaReferenceLoaded(logContext)
        Try
            Dim cleanedSql As String = VelratoSqlPipeline.CleanModelSql(sql)
            If String.IsNullOrWhiteSpace(cleanedSql) Then
                Throw New Exception("تعذر توليد SQL صالح.")
            End If
            If CommentPattern.IsMatch(cleanedSql) Then
                Throw New Exception("SQL يحتوي على تعليقات غير مسموحة.")
            End If
            ' Any semicolon rejects the query, even one inside a string literal, so only single
            ' statements pass.
            If cleanedSql.Contains(";") Then
                Throw New Exception("SQL متعدد العبارات غير مسموح.")
            End If

            ' The whitelist is built per plan; journal, inventory-movement and account-statement
            ' plans get extra objects beyond the catalog set.
            Dim allowedObjects As HashSet(Of String) = BuildAllowedObjectsForPlan(plan)
            AuditSchemaWhitelist(cleanedSql, logContext, allowedObjects)
            Dim enforcedLimit As Integer? = Nothing
            ' A limit is passed on only when the plan gives a positive value: Limit 50 gives 50,
            ' while Limit 0 or no limit leaves enforcedLimit as Nothing.
            If plan IsNot Nothing AndAlso plan.Limit.HasValue AndAlso plan.Limit.Value > 0 Then
                enforcedLimit = Math.Max(1, plan.Limit.Value)
            End If
            Dim maxColumns As Integer? = Nothing
            Dim maxJoins As Integer? = Nothing
            ' Branches are tested in order and the first match wins. For example, Measure
            ' "item_profitability" gets 32/32 whatever its domain, and "receipt_detail" matches
            ' IsDetailPrintPlan and gets 12/8. Customer-scope plans set only a join cap of 6 and
            ' leave maxColumns as Nothing. This measure comparison is not trimmed, unlike the
            ' helpers.
            If IsSalesInvoiceProfitReportPlan(plan) OrElse (plan IsNot Nothing AndAlso {"total_sales_value", "item_profitability"}.Contains(If(plan.Measure, "").ToLowerInvariant())) Then
                maxColumns = 32
                maxJoins = 32
            ElseIf IsDetailPrintPlan(plan) Then
                maxColumns = 12
                maxJoins = 8
            ElseIf IsInvoiceMovementReportPlan(plan) Then
                maxColumns = 16
                maxJoins = 16
            ElseIf IsReceiptMovementReportPlan(plan) Then
                maxColumns = 10
                maxJoins = 6
            ElseIf IsJournalMovementReportPlan(plan) Then
                maxColumns = 12
                maxJoins = 8
            ElseIf IsInventoryMovementPlan(plan) Then
                maxColumns = 16
                maxJoins = 16
            ElseIf IsCustomerScopeAccountPlan(plan) Then
                maxJoins = 6
            End If
            ' Caps left as Nothing are passed through unset for plans that match no branch.
            Dim safeSql As String = VelratoSqlPipeline.PrepareSafeSelectQuery(cleanedSql, allowedObjects, enforcedLimit, maxColumns, maxJoins)

            ' Business rules see the rewritten SQL, so they check what will actually be returned
            ' to the caller.
            ValidateBusinessRules(safeSql, plan)
            Return safeSql
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs the same checks as PrepareAndValidate and discards the prepared SQL; callers only learn
    ''' pass or throw.
    ''' </summary>
    Public Shared Sub ValidateOrThrow(sql As String, plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing)
        PrepareAndValidate(sql, plan, logContext)
    End Sub

    ''' <summary>
    ''' Enforces domain rules on prepared SQL: alias declarations, the invoice header/line join
    ''' shape, accounts source tables and hiding ItemCost.
    ''' </summary>
    Private Shared Sub ValidateBusinessRules(sql As String, plan As SilaQueryPlan)
        If String.IsNullOrWhiteSpace(sql) Then Throw New Exception("SQL فارغ.")
        ValidateAliasRules(sql)

        Dim objects = VelratoSqlPipeline.ExtractSqlObjects(sql)
        ' Objects come from the pipeline's extractor and are compared trimmed and
        ' case-insensitively through ContainsObject.
        Dim hasMainFatora As Boolean = ContainsObject(objects, "TblFatora")
        Dim hasHaraka As Boolean = ContainsObject(objects, "TblFatoraHaraka")

        If hasMainFatora AndAlso hasHaraka Then
            ' Accepts either a bare or an alias-qualified left side. Any equality of that shape
            ' anywhere in the text counts, not just one inside an ON clause.
            Dim hasFatoraIdJoin As Boolean = Regex.IsMatch(
                sql,
                "\bFatoraID\b\s*=\s*\w+\.\s*FatoraID|" &
                "\w+\.\s*FatoraID\s*=\s*\w+\.\s*FatoraID",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
            )
            Dim hasDocumentTypeJoin As Boolean = Regex.IsMatch(
                sql,
                "\bDocumentType\b\s*=\s*\w+\.\s*DocumentType|" &
                "\w+\.\s*DocumentType\s*=\s*\w+\.\s*DocumentType",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
            )
            If Not hasFatoraIdJoin OrElse Not hasDocumentTypeJoin Then
                Throw New Exception("الاستعلام التفصيلي يجب أن يربط TblFatora وTblFatoraHaraka على FatoraID وDocumentType معًا.")
            End If
            ' Counts declarations written exactly as "TblFatoraHaraka h" after FROM or a JOIN.
            ' "JOIN dbo.TblFatoraHaraka h" and "JOIN TblFatoraHaraka AS h" add nothing to this
            ' count.
            Dim harakaAliasDeclarations As Integer = Regex.Matches(
                sql,
                "\b(?:FROM|(?:INNER|LEFT|RIGHT|FULL|CROSS)\s+JOIN|JOIN)\s+TblFatoraHaraka\s+h\b",
                RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
            ).Count
            ' Exception for invoice movement reports: no h declaration, exactly one "FROM
            ' TblFatoraHaraka profitLine", and profitLine tied to alias a on both FatoraID and
            ' DocumentType.
            Dim isInvoiceMovementWithAliasJoin As Boolean =
                IsInvoiceMovementReportPlan(plan) AndAlso
                harakaAliasDeclarations = 0 AndAlso
                Regex.Matches(
                    sql,
                    "\bFROM\s+TblFatoraHaraka\s+profitLine\b",
                    RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
                ).Count = 1 AndAlso
                Regex.IsMatch(
                    sql,
                    "\bprofitLine\.FatoraID\s*=\s*a\.FatoraID\b",
                    RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
                ) AndAlso
                Regex.IsMatch(
                    sql,
                    "\bprofitLine\.DocumentType\s*=\s*a\.DocumentType\b",
                    RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
                )
            ' Exception for inventory movement: no h declaration, exactly one "FROM
            ' dbo.TblFatoraHaraka em", and a derived table aliased h joined to "TblFatora f".
            Dim isInventoryMovementWithExplicitJoinSet As Boolean =
                IsInventoryMovementPlan(plan) AndAlso
                harakaAliasDeclarations = 0 AndAlso
                Regex.Matches(
                    sql,
                    "\bFROM\s+dbo\.TblFatoraHaraka\s+em\b",
                    RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
                ).Count = 1 AndAlso
                Regex.IsMatch(
                    sql,
                    "\)\s+h\s+(?:INNER\s+)?JOIN\s+TblFatora\s+f\b",
                    RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
                )
            ' With both tables present, the line table must be declared as h exactly once unless
            ' one of the two shapes above applies. Zero or two h declarations otherwise throw.
            If harakaAliasDeclarations <> 1 AndAlso Not isInvoiceMovementWithAliasJoin AndAlso Not isInventoryMovementWithExplicitJoinSet Then
                Throw New Exception("SQL يجب أن يعلن TblFatoraHaraka مرة واحدة فقط بالاسم المختصر h.")
            End If
        End If

        If plan IsNot Nothing Then
            ' Accounts queries may not touch TblQaid. customer_contacts must read TblTree, and
            ' every other accounts measure must read ViewQaidHaraka. The domain match is not
            ' trimmed.
            If String.Equals(If(plan.Domain, ""), "accounts", StringComparison.OrdinalIgnoreCase) Then
                If ContainsObject(objects, "TblQaid") Then
                    Throw New Exception("استعلامات الحسابات يجب ألا تعتمد على TblQaid في المسار التشغيلي الرئيسي.")
                End If
                If String.Equals(If(plan.Measure, ""), "customer_contacts", StringComparison.OrdinalIgnoreCase) Then
                    If Not ContainsObject(objects, "TblTree") Then
                        Throw New Exception("Customer contact reports must use TblTree as the customer identity/contact source.")
                    End If
                ElseIf Not ContainsObject(objects, "ViewQaidHaraka") Then
                    Throw New Exception("استعلامات الحسابات يجب أن تعتمد على ViewQaidHaraka كمصدر تشغيلي معتمد.")
                End If
            End If

            ' ItemCost is hidden unless the plan asks for cost, is an invoices plan wanting
            ' invoice profit, or is an invoice_detail or invoice_detail_batch measure. The \b
            ' match means a column such as ItemCostTotal does not trigger this.
            If Not SilaBusinessRules.WantsCost(plan) Then
                If Not (SilaBusinessRules.IsInvoicesPlan(plan) AndAlso SilaBusinessRules.WantsInvoiceProfit(plan)) AndAlso
                   Not String.Equals(plan.Measure, "invoice_detail", StringComparison.OrdinalIgnoreCase) AndAlso
                   Not String.Equals(plan.Measure, "invoice_detail_batch", StringComparison.OrdinalIgnoreCase) AndAlso
                   Regex.IsMatch(sql, "\bItemCost\b", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
                    Throw New Exception("سعر التكلفة محجوب افتراضيًا ولا يظهر إلا عند طلبه صراحة.")
                End If
            End If

            ' This check sits outside the WantsCost block, so item_balance rejects ItemCost even
            ' when cost was requested.
            If String.Equals(plan.Measure, "item_balance", StringComparison.OrdinalIgnoreCase) AndAlso Regex.IsMatch(sql, "\bItemCost\b", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant) Then
                Throw New Exception("استعلام رصيد الصنف لا يجب أن يعرض ItemCost.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects every non-whitelisted object before throwing, so the message lists all offenders at
    ''' once. CTE names are skipped because they are defined inside the query itself.
    ''' </summary>
    Private Shared Sub AuditSchemaWhitelist(sql As String, logContext As SilaAiLogContext, allowedObjects As HashSet(Of String))
        Dim objects As List(Of String) = VelratoSqlPipeline.ExtractSqlObjects(sql)
        If allowedObjects Is Nothing Then
            ' Falls back to the plain catalog set when no plan-specific whitelist was supplied.
            allowedObjects = SilaSchemaCatalog.GetAllowedObjects()
        End If
        Dim cteNames As HashSet(Of String) = ExtractCteNames(sql)
        Dim invalid As New List(Of String)()
        For Each obj As String In objects
            If String.IsNullOrWhiteSpace(obj) Then Continue For
            If cteNames.Contains(obj) Then Continue For
            If Not allowedObjects.Contains(obj) Then
                invalid.Add(obj)
            End If
        Next

        If invalid.Count > 0 Then
            Throw New Exception("الاستعلام يشير إلى جدول أو عرض غير مسموح: " & String.Join(", ", invalid.ToArray()))
        End If
    End Sub

    ''' <summary>
    ''' Finds names followed by "AS (" at the start, after WITH, or after a comma. For "WITH a AS
    ''' (...), b AS (...)" it returns {a, b}. The set is case-insensitive.
    ''' </summary>
    Private Shared Function ExtractCteNames(sql As String) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If String.IsNullOrWhiteSpace(sql) Then Return result

        Dim matches As MatchCollection = Regex.Matches(
            sql,
            "(?:^|\bWITH\b|,)\s*([A-Za-z_][\w]*)\s+AS\s*\(",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
        )

        For Each match As Match In matches
            ' Names are normalized through the pipeline so they compare equal to what
            ' ExtractSqlObjects returns in the whitelist audit.
            Dim objectName As String = VelratoSqlPipeline.NormalizeSqlObjectName(match.Groups(1).Value)
            If objectName <> "" Then result.Add(objectName)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Builds a map of every declared name (CTEs, explicit aliases, unaliased objects, derived
    ''' tables), then requires each "x." prefix in the text to be in it. "SELECT t.Name FROM
    ''' TblTree" throws for t, while "FROM TblTree WHERE TblTree.ID = 1" passes because the
    ''' unaliased object maps to itself.
    ''' </summary>
    Private Shared Sub ValidateAliasRules(sql As String)
        Dim aliasMap As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' CTEs are registered first as "(cte)", so aliasing a table with a CTE's name makes
        ' RegisterAlias throw for a conflicting object.
        For Each cteName As String In ExtractCteNames(sql)
            If Not String.IsNullOrWhiteSpace(cteName) AndAlso Not aliasMap.ContainsKey(cteName) Then
                aliasMap(cteName) = "(cte)"
            End If
        Next
        ' Captures object and alias after FROM/JOIN, with an optional dbo. prefix and AS. For
        ' "FROM TblTree WHERE" it captures WHERE as the alias, which RegisterAlias drops as
        ' reserved.
        Dim explicitAliasMatches As MatchCollection = Regex.Matches(
            sql,
            "\b(?:FROM|(?:INNER|LEFT|RIGHT|FULL|CROSS)\s+JOIN|JOIN)\s+(?:dbo\.)?([A-Za-z_][\w]*)\s+(?:AS\s+)?([A-Za-z_][\w]*)\b",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
        )

        For Each match As Match In explicitAliasMatches
            RegisterAlias(aliasMap, match.Groups(2).Value.Trim(), match.Groups(1).Value.Trim())
        Next

        ' Unaliased objects count only when followed by WHERE, GROUP BY, ORDER BY, a JOIN or the
        ' end of text. This pattern has no dbo. prefix.
        Dim objectWithoutAliasMatches As MatchCollection = Regex.Matches(
            sql,
            "\b(?:FROM|(?:INNER|LEFT|RIGHT|FULL|CROSS)\s+JOIN|JOIN)\s+([A-Za-z_][\w]*)\b(?=\s*(?:WHERE|GROUP\s+BY|ORDER\s+BY|INNER\s+JOIN|LEFT\s+JOIN|RIGHT\s+JOIN|FULL\s+JOIN|CROSS\s+JOIN|JOIN|$))",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
        )

        For Each match As Match In objectWithoutAliasMatches
            Dim objectName As String = match.Groups(1).Value.Trim()
            If objectName <> "" AndAlso Not aliasMap.ContainsKey(objectName) Then
                aliasMap(objectName) = objectName
            End If
        Next
        ' A closing parenthesis followed by a name before a clause keyword, another ")" or the end
        ' is treated as a derived-table alias. Existing entries are not overwritten.
        For Each derivedAliasMatch As Match In Regex.Matches(
            sql,
            "\)\s+(?:AS\s+)?([A-Za-z_][\w]*)(?=\s*(?:\)|ON\b|WHERE\b|GROUP\s+BY|ORDER\s+BY|INNER\s+JOIN|LEFT\s+JOIN|RIGHT\s+JOIN|FULL\s+JOIN|CROSS\s+(?:JOIN|APPLY)|OUTER\s+APPLY|JOIN\b|$))",
            RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
        )
            Dim aliasName As String = derivedAliasMatch.Groups(1).Value.Trim()
            If aliasName <> "" AndAlso Not IsReservedSqlKeyword(aliasName) AndAlso Not aliasMap.ContainsKey(aliasName) Then
                aliasMap(aliasName) = "(derived)"
            End If
        Next

        Dim usedAliases As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Any identifier directly followed by a dot counts as an alias use. "dbo" is excluded so
        ' schema-qualified names are not treated as undeclared aliases.
        For Each match As Match In Regex.Matches(sql, "\b([A-Za-z_][\w]*)\.", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            Dim aliasName As String = match.Groups(1).Value.Trim()
            If aliasName <> "" AndAlso aliasName <> "dbo" Then
                usedAliases.Add(aliasName)
            End If
        Next

        For Each aliasName As String In usedAliases
            If Not aliasMap.ContainsKey(aliasName) Then
                Throw New Exception("SQL يستخدم الاسم المختصر '" & aliasName & "' قبل تعريفه.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Registering the same alias again for the same object is allowed, since several patterns can
    ''' match one declaration. The same alias for a different object throws, and reserved words are
    ''' ignored.
    ''' </summary>
    Private Shared Sub RegisterAlias(target As IDictionary(Of String, String), aliasName As String, objectName As String)
        If String.IsNullOrWhiteSpace(aliasName) Then Return
        Dim normalized As String = aliasName.Trim()
        If IsReservedSqlKeyword(normalized) Then Return

        If target.ContainsKey(normalized) Then
            If Not String.Equals(target(normalized), (If(objectName, "")).Trim(), StringComparison.OrdinalIgnoreCase) Then
                Throw New Exception("SQL يعيد استخدام الاسم المختصر '" & normalized & "' أكثر من مرة.")
            End If
        Else
            target(normalized) = (If(objectName, "")).Trim()
        End If
    End Sub

    ''' <summary>
    ''' A fixed list of keywords that the alias patterns can capture by mistake. Null is treated as
    ''' an empty string and yields False.
    ''' </summary>
    Private Shared Function IsReservedSqlKeyword(token As String) As Boolean
        Select Case (If(token, "")).Trim().ToUpperInvariant()
            Case "SELECT", "FROM", "WHERE", "GROUP", "ORDER", "BY", "HAVING",
                 "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "JOIN", "ON",
                 "OUTER", "APPLY", "UNION", "ALL", "AS", "AND", "OR"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Returns False for a null list. Both sides are trimmed and compared case-insensitively.
    ''' </summary>
    Private Shared Function ContainsObject(objects As IEnumerable(Of String), objectName As String) As Boolean
        If objects Is Nothing Then Return False
        For Each item As String In objects
            If String.Equals((If(item, "")).Trim(), (If(objectName, "")).Trim(), StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Matches the four invoice and receipt detail measures whatever the plan's domain.
    ''' </summary>
    Private Shared Function IsDetailPrintPlan(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Dim measure As String = (If(plan.Measure, "")).Trim()
        Return String.Equals(measure, "invoice_detail", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(measure, "invoice_detail_batch", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(measure, "receipt_detail", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(measure, "receipt_detail_batch", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Starts from the catalog set and adds plan-specific objects. Journal movement reports get
    ''' TblQaid and TblQaidNo, and inventory movement gets the effective-movement link table.
    ''' </summary>
    Private Shared Function BuildAllowedObjectsForPlan(plan As SilaQueryPlan) As HashSet(Of String)
        Dim allowed As HashSet(Of String) = SilaSchemaCatalog.GetAllowedObjects()
        If IsJournalMovementReportPlan(plan) Then
            allowed.Add("TblQaid")
            allowed.Add("TblQaidNo")
        End If
        If IsInventoryMovementPlan(plan) Then
            allowed.Add("TblInventoryEffectiveMovementLink")
        End If
        If plan IsNot Nothing AndAlso String.Equals((If(plan.Domain, "")).Trim(), "accounts", StringComparison.OrdinalIgnoreCase) Then
            If String.Equals((If(plan.Measure, "")).Trim(), "account_statement", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals((If(plan.Measure, "")).Trim(), "account_statement_with_items", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals((If(plan.Action, "")).Trim(), "statement", StringComparison.OrdinalIgnoreCase) Then
                ' TblQaidNo is added for account statement plans only when the clearance level
                ' read for the current connection string is zero or higher.
                If SilaDocumentReaderClearance.CurrentTelegramLevel(SilaSqlExecutor.GetConnectionString()) >= 0 Then
                    allowed.Add("TblQaidNo")
                End If
            End If
        End If
        Return allowed
    End Function

    ''' <summary>
    ''' Compares Measure and Domain without trimming. Measure must be item_movement and Domain must
    ''' be inventory or items.
    ''' </summary>
    Private Shared Function IsInventoryMovementPlan(plan As SilaQueryPlan) As Boolean
        Return plan IsNot Nothing AndAlso
               String.Equals(plan.Measure, "item_movement", StringComparison.OrdinalIgnoreCase) AndAlso
               (String.Equals(plan.Domain, "inventory", StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(plan.Domain, "items", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Requires both measure invoice_movement_report and domain invoices, trimmed and
    ''' case-insensitive.
    ''' </summary>
    Private Shared Function IsInvoiceMovementReportPlan(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Return String.Equals((If(plan.Measure, "")).Trim(), "invoice_movement_report", StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals((If(plan.Domain, "")).Trim(), "invoices", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Requires both measure receipt_movement_report and domain receipts.
    ''' </summary>
    Private Shared Function IsReceiptMovementReportPlan(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Return String.Equals((If(plan.Measure, "")).Trim(), "receipt_movement_report", StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals((If(plan.Domain, "")).Trim(), "receipts", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The journals domain with either the movement report or the grouped movement report measure.
    ''' </summary>
    Private Shared Function IsJournalMovementReportPlan(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Dim measure As String = (If(plan.Measure, "")).Trim()
        Return String.Equals((If(plan.Domain, "")).Trim(), "journals", StringComparison.OrdinalIgnoreCase) AndAlso
               (String.Equals(measure, "journal_movement_report", StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(measure, "journal_movement_group_report", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Checks only the measure; the domain is ignored.
    ''' </summary>
    Private Shared Function IsSalesInvoiceProfitReportPlan(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Return String.Equals((If(plan.Measure, "")).Trim(), "sales_invoice_profit_report", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Lower-cases the trimmed measure, then checks it against five customer and debtor measures.
    ''' These plans get a join cap with no column cap.
    ''' </summary>
    Private Shared Function IsCustomerScopeAccountPlan(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Dim measure As String = (If(plan.Measure, "")).Trim.ToLowerInvariant
        Return measure = "debtor_customers" OrElse
               measure = "debtor_customers_count" OrElse
               measure = "debtor_customers_total_balance" OrElse
               measure = "top_debtors" OrElse
               measure = "customer_contacts"
    End Function
End Class
