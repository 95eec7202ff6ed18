Imports System.Globalization

''' <summary>
''' Builds the immutable hierarchical statement directly from the prepared final-accounts data.
''' The grid then displays this tree without changing the line order, descendant assignments,
''' roll-up formulas, or special profit/inventory roots.
''' </summary>
Friend NotInheritable Class SilaFinalAccountsTreeProjection

    ''' <summary>
    ''' Hides the unused default constructor because the class exposes shared tree-building helpers only.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds immutable hierarchical lines for the selected statement and side.
    ''' </summary>
    ''' <param name="result">The prepared final-accounts result containing account data and balance movements.</param>
    ''' <param name="statement">The statement whose hierarchy should be projected.</param>
    ''' <param name="side">The debit or credit side being displayed.</param>
    ''' <returns>Read-only tree lines in the order produced by the report projection model.</returns>
    Friend Shared Function Build(result As SilaFinalAccountsResult,
                                 statement As SilaFinalAccountsStatement,
                                 side As SilaFinalAccountsSide) As IReadOnlyList(Of VelratoFinalAccountsLine)
        ' A null result is rejected before any working state is created.
        If result Is Nothing Then Throw New ArgumentNullException(NameOf(result))
        Return New StatementTree(result, statement, side).Build()
    End Function

    ''' <summary>
    ''' Calculates whether one built tree line owns its full amount or carries a partial amount when its parent is displayed.
    ''' </summary>
    ''' <param name="line">The immutable line being placed in the rendered tree.</param>
    ''' <param name="hasDisplayedChildren">Indicates whether the rendered tree contains child nodes under this line.</param>
    ''' <returns>The calculated owner or partial flag together with the amount for that mode.</returns>
    Friend Shared Function Placement(line As VelratoFinalAccountsLine,
                                     hasDisplayedChildren As Boolean) As VelratoFinalAccountsPlacement
        If line Is Nothing Then Throw New ArgumentNullException(NameOf(line))
        Dim computesSpecialAmount =
            line.Kind = SilaFinalAccountsLineKind.GrossProfit OrElse
            line.Kind = SilaFinalAccountsLineKind.NetProfit OrElse
            line.Kind = SilaFinalAccountsLineKind.BalanceDifference OrElse
            line.Kind = SilaFinalAccountsLineKind.RoundingDifference
        ' Top-level lines, lines with displayed children and computed special kinds get False
        ' with their full total. Any other line gets True with its partial amount, or its
        ' total when no partial amount exists.
        If line.ParentNodeId = 0 OrElse
           hasDisplayedChildren OrElse
           computesSpecialAmount Then
            Return New VelratoFinalAccountsPlacement(False, line.TotalAmount)
        End If
        Return New VelratoFinalAccountsPlacement(True, If(line.PartialAmount, line.TotalAmount))
    End Function

    ''' <summary>
    ''' Holds the mutable working state used while translating prepared report data into an immutable tree.
    ''' </summary>
    Private NotInheritable Class StatementTree

        ''' <summary>Prepared result that provides calculated report values, account metadata, and legacy statement rows.</summary>
        Private ReadOnly _result As SilaFinalAccountsResult

        ''' <summary>Statement currently being projected into a tree.</summary>
        Private ReadOnly _statement As SilaFinalAccountsStatement

        ''' <summary>Debit or credit side requested by the caller.</summary>
        Private ReadOnly _side As SilaFinalAccountsSide

        ''' <summary>Money parser and rounder used for legacy text amounts and report rounding.</summary>
        Private ReadOnly _numeric As New SilaDataAccess()

        ''' <summary>Chart-of-accounts rows indexed by account identifier for trail and numbering lookups.</summary>
        Private ReadOnly _catalog As Dictionary(Of Long, DataRow)

        ''' <summary>Unique containers created for real accounts that need roll-up sums.</summary>
        Private ReadOnly _accounts As New Dictionary(Of Long, DraftLine)

        ''' <summary>Top-level lines before the final immutable projection is written out.</summary>
        Private ReadOnly _roots As New List(Of DraftLine)

        ''' <summary>Cached natural side for each root account so the sign map is determined once.</summary>
        Private ReadOnly _rootSides As New Dictionary(Of Long, SilaFinalAccountsSide)

        ''' <summary>Grouped accounts whose balance rows have already been distributed to descendants.</summary>
        Private ReadOnly _distributedGroups As New HashSet(Of Long)

        ''' <summary>
        ''' Raw signed balance accumulated per top-level root before natural side signs are applied. Used
        ''' to infer a root's natural side from its actual balance when no nature code or keyword exists.
        ''' </summary>
        Private ReadOnly _rootNets As New Dictionary(Of Long, Decimal)

        ''' <summary>Classifications whose natural side is credit (a credit balance is shown positively).</summary>
        Private Shared ReadOnly CreditClasses As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "payable",
            "current_liability",
            "noncurrent_liability",
            "equity",
            "current_year_earnings",
            "income",
            "other_income"
        }

        ''' <summary>
        ''' Stores the prepared statement object shared by every recursive node in this projection.
        ''' </summary>
        ''' <param name="result">The calculated final-accounts result whose service artifacts and account data remain authoritative.</param>
        ''' <param name="statement">The statement whose hierarchy is translated into immutable lines.</param>
        ''' <param name="side">The debit or credit side carried by this projection.</param>
        Friend Sub New(result As SilaFinalAccountsResult,
                       statement As SilaFinalAccountsStatement,
                       side As SilaFinalAccountsSide)
            _result = result
            _statement = statement
            _side = side
            ' ToDictionary throws on duplicate keys. Every catalog row must therefore have a
            ' distinct TreeID, and at most one row may read as 0.
            _catalog = result.AccountCatalog.AsEnumerable().ToDictionary(
                Function(row) ReadId(row("TreeID")))
        End Sub

        ''' <summary>
        ''' Projects the existing movement and balance artifacts into the finalized immutable line order.
        ''' </summary>
        ''' <returns>The complete immutable statement line sequence for the selected side.</returns>
        Friend Function Build() As IReadOnlyList(Of VelratoFinalAccountsLine)
            Dim prefix As String
            Select Case _statement
                Case SilaFinalAccountsStatement.Trading
                    prefix = "Motajara"
                Case SilaFinalAccountsStatement.ProfitAndLoss
                    prefix = "Arbah"
                Case SilaFinalAccountsStatement.BalanceSheet
                    prefix = "Mezania"
                Case SilaFinalAccountsStatement.Operating
                    prefix = "Tashgeel"
                Case SilaFinalAccountsStatement.IncomeSummary
                    prefix = "Aldakhl"
                Case Else
                    ' Any other statement value is rejected before any table is read.
                    Throw New ArgumentOutOfRangeException(NameOf(_statement))
            End Select

            ' A statement with no prepared table produces an empty list rather than an error.
            Dim table = _result.LegacyTables.Tables(prefix & "Dt")
            If table Is Nothing Then Return Array.Empty(Of VelratoFinalAccountsLine)()

            ' This must run before the row loop. NaturalSide caches a root's side on first
            ' use, and its last fallback reads _rootNets. If the nets were collected later, a
            ' root resolved from partial nets would keep that side for the rest of the build.
            CollectRootNets(prefix, table)

            For Each row As DataRow In table.Rows
                Dim debit = ReadLegacyAmount(row, prefix & "Ma")
                Dim credit = ReadLegacyAmount(row, prefix & "Da")
                If Not debit.HasValue AndAlso Not credit.HasValue Then Continue For
                ' The caption is read from the same column side as the chosen amount, with
                ' debit preferred.
                Dim caption = Convert.ToString(row(prefix & If(debit.HasValue, "Ma", "Da") & "Albayan"),
                                               CultureInfo.CurrentCulture)
                Dim accountId = ReadId(row(prefix & "TreeID"))
                Dim kind = Classify(accountId, caption)

                ' Net-profit rows from the balance-sheet table are dropped. The balance
                ' sheet's net-profit line is added once from _result.NetProfit after the loop,
                ' so keeping these rows would show it twice.
                If _statement = SilaFinalAccountsStatement.BalanceSheet AndAlso
                   kind = SilaFinalAccountsLineKind.NetProfit Then
                    Continue For
                End If

                ' An Account-kind row whose id is not in the catalog cannot be placed in the
                ' hierarchy. It becomes a flat top-level special line instead.
                If kind = SilaFinalAccountsLineKind.Account AndAlso _catalog.ContainsKey(accountId) Then
                    ' Raw sign is debit minus credit, before the natural-side factor is
                    ' applied. For example, debit 200 and credit 50 give 150.
                    Dim signedLegacy = If(debit, 0D) - If(credit, 0D)
                    AddLegacyLine(accountId, caption, signedLegacy, kind)
                Else
                    ' When both columns hold amounts, the debit amount and side are used. The
                    ' amount is kept unsigned, and the side alone decides whether the line is
                    ' shown.
                    AddSpecialLine(accountId, caption, If(debit.HasValue, debit.Value, credit.Value), If(debit.HasValue,
                                              SilaFinalAccountsSide.Debit,
                                              SilaFinalAccountsSide.Credit), kind)
                End If
            Next

            If _statement = SilaFinalAccountsStatement.BalanceSheet Then
                AddBalanceLine(_result.NetProfit, "صافي أرباح العام",
                               "صافي الخسارة", SilaFinalAccountsLineKind.NetProfit)
                ' A material difference is shown under its own caption. Any other non-zero
                ' difference is shown as a rounding line, and a zero difference adds nothing.
                If _result.HasMaterialBalanceDifference Then
                    AddBalanceLine(_result.BalanceDifference,
                                   _result.BalanceDifferenceCaption,
                                   _result.BalanceDifferenceCaption,
                                   SilaFinalAccountsLineKind.BalanceDifference)
                ElseIf _result.BalanceDifference <> 0D Then
                    AddBalanceLine(_result.BalanceDifference,
                                   "فرق التقريب", "فرق التقريب",
                                   SilaFinalAccountsLineKind.RoundingDifference)
                End If
            End If

            Dim output As New List(Of VelratoFinalAccountsLine)()
            For Each root In EmittableRoots()
                ' Parent id 0 marks the grid's root level, and levels start at 1.
                WriteLine(root, parentId:=0, level:=1, output)
            Next

            Return output.AsReadOnly()
        End Function

        ''' <summary>
        ''' Accumulates the raw signed balance of every account under its top-level root, so the
        ''' root's natural side can later be inferred when it cannot be read from other sources.
        ''' </summary>
        ''' <param name="prefix">Legacy field prefix identifying the statement table.</param>
        ''' <param name="table">Legacy table whose account balances are summed per top-level root.</param>
        Private Sub CollectRootNets(prefix As String, table As DataTable)
            For Each sourceRow As DataRow In table.Rows
                Dim debit = ReadLegacyAmount(sourceRow, prefix & "Ma")
                Dim credit = ReadLegacyAmount(sourceRow, prefix & "Da")
                If Not debit.HasValue AndAlso Not credit.HasValue Then Continue For
                Dim accountId = ReadId(sourceRow(prefix & "TreeID"))
                If Not _catalog.ContainsKey(accountId) Then Continue For
                Dim caption = Convert.ToString(sourceRow(prefix & If(debit.HasValue, "Ma", "Da") & "Albayan"),
                                               CultureInfo.CurrentCulture)
                ' Only rows that the main loop would treat as real accounts contribute to a
                ' root's net. This keeps the inference consistent with what is actually placed
                ' in the tree.
                If Classify(accountId, caption) <> SilaFinalAccountsLineKind.Account Then Continue For

                Dim signedBalance = If(debit, 0D) - If(credit, 0D)
                Dim rootId = TopRootOf(accountId)
                Dim runningNet As Decimal
                If _rootNets.TryGetValue(rootId, runningNet) Then
                    _rootNets(rootId) = runningNet + signedBalance
                Else
                    _rootNets.Add(rootId, signedBalance)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Places a legacy account row below its chart-of-accounts hierarchy and retains the displayed movement text as one child.
        ''' </summary>
        ''' <param name="accountId">Account identifier used to rebuild the account path.</param>
        ''' <param name="caption">Displayed account or movement caption taken from the report table.</param>
        ''' <param name="signedAmount">Signed amount represented by the legacy debit or credit amount.</param>
        ''' <param name="kind">Business role retained for the projected node.</param>
        Private Sub AddLegacyLine(accountId As Long,
                                  caption As String,
                                  signedAmount As Decimal,
                                  kind As SilaFinalAccountsLineKind)
            Dim account = AccountNode(accountId)
            account.Caption = caption
            ' Convert to the account's natural side when placing amounts in the hierarchy.
            Dim directAmount = signedAmount * NaturalSideFactor(accountId)
            ' The first movement for an account becomes the container's own Amount. Any later
            ' movement for the same account is added as a separate child. WriteLine then moves
            ' the own Amount into a synthesized child, so every movement ends up as a sibling.
            If account.Amount.HasValue Then
                account.Children.Add(New DraftLine(accountId, caption, kind) With {
                    .Amount = directAmount
                })
            ElseIf _statement <> SilaFinalAccountsStatement.BalanceSheet OrElse
                    Not _distributedGroups.Add(accountId) OrElse
                    Not TryAddBalanceChildren(accountId, account, directAmount) Then
                account.Amount = directAmount
            End If
        End Sub

        ''' <summary>
        ''' Adds a non-regular projected value as its own top-level tree entry.
        ''' </summary>
        ''' <param name="accountId">Optional account identifier carried by the special line.</param>
        ''' <param name="caption">Displayed caption carried by the special line.</param>
        ''' <param name="amount">Positive amount for the requested side.</param>
        ''' <param name="side">Balance side associated with this amount.</param>
        ''' <param name="kind">Business role of the special line.</param>
        Private Sub AddSpecialLine(accountId As Long,
                                   caption As String,
                                   amount As Decimal,
                                   side As SilaFinalAccountsSide,
                                   kind As SilaFinalAccountsLineKind)
            ' Special lines are filtered here by the column their amount came from. Account
            ' lines are filtered later in EmittableRoots by their root's natural side.
            If side <> _side Then Return
            Dim identity As Long? = Nothing
            ' Only Account or OperatingDetail lines with a positive id keep an identity. Every
            ' other special line has no AccountId, so TreeNumberKey puts it last among its
            ' siblings.
            If accountId > 0L AndAlso
               (kind = SilaFinalAccountsLineKind.Account OrElse
                kind = SilaFinalAccountsLineKind.OperatingDetail) Then
                identity = accountId
            End If
            _roots.Add(New DraftLine(identity, caption, kind) With {
                .Amount = amount
            })
        End Sub

        ''' <summary>
        ''' Distributes a grouped balance amount to descendants that directly carry balance rows,
        ''' retaining any rounding difference inside the designated group.
        ''' </summary>
        ''' <param name="groupId">Grouped account identifier whose balance rows require distribution.</param>
        ''' <param name="account">Account container that owns the grouped balance.</param>
        ''' <param name="referenceAmount">Total amount that must be preserved by the distributed rows.</param>
        ''' <returns>True when distributed rows consume the grouped balance; otherwise False.</returns>
        Private Function TryAddBalanceChildren(groupId As Long,
                                               account As DraftLine,
                                               referenceAmount As Decimal) As Boolean
            Dim accounts = _result.BalanceAccounts.Find(groupId)
            If accounts Is Nothing OrElse accounts.Count = 0 Then Return False
            Dim factor = NaturalSideFactor(groupId)
            Dim total As Decimal
            Dim matched As Boolean
            For Each item In accounts
                ' Rows that are not descendants of groupId in the chart trail are ignored. If
                ' none match, the method returns False and the caller keeps the whole amount
                ' on the group container.
                If Not AccountTrail(item.Key).Contains(groupId) Then Continue For
                Dim amount = RoundLegacy(item.Value * factor)
                AccountNode(item.Key).Amount = amount
                total += amount
                matched = True
            Next
            If Not matched Then Return False
            ' Each distributed amount is rounded on its own, so their sum can drift from the
            ' reference. For example, a reference of 10.000 split into three rows of 3.333
            ' gives 9.999. A rounding child of 0.001 is then added so the group total still
            ' equals the reference.
            If total <> referenceAmount Then
                account.Children.Add(New DraftLine(Nothing, "فرق التقريب",
                                                   SilaFinalAccountsLineKind.RoundingDifference) With {
                    .Amount = referenceAmount - total
                })
            End If
            Return True
        End Function

        ''' <summary>
        ''' Adds profit, loss, or balance-difference amounts when their balance-sheet lines belong to the requested side.
        ''' </summary>
        ''' <param name="value">Signed calculated value of the business result or difference.</param>
        ''' <param name="profitCaption">Caption used when the calculated value is positive.</param>
        ''' <param name="lossCaption">Caption used when the calculated value is negative.</param>
        ''' <param name="kind">Business role of the calculated line.</param>
        Private Sub AddBalanceLine(value As Decimal,
                                   profitCaption As String,
                                   lossCaption As String,
                                   kind As SilaFinalAccountsLineKind)
            ' Positive values belong to the credit side and negative values to the debit side.
            ' Zero counts as positive, so a zero value produces a credit-side line of 0. For
            ' example, a net result of -1200 shows 1200 on the debit side with the loss
            ' caption.
            If value >= 0D AndAlso _side = SilaFinalAccountsSide.Debit Then Return
            If value < 0D AndAlso _side = SilaFinalAccountsSide.Credit Then Return
            Dim caption = If(value < 0D, lossCaption, profitCaption)
            _roots.Add(New DraftLine(Nothing, caption, kind) With {
                .Amount = Math.Abs(value)
            })
        End Sub

        ''' <summary>
        ''' Converts a raw signed balance into the value shown on the account's own side - a credit-natured
        ''' account is displayed positively instead of negatively.
        ''' </summary>
        ''' <param name="accountId">Account whose natural side is resolved through its top-level root.</param>
        ''' <returns>+1 for a debit-natured account, -1 otherwise.</returns>
        Private Function NaturalSideFactor(accountId As Long) As Decimal
            ' Any side other than Debit gives -1. For example, a credit-natured account with a
            ' raw balance of -500 (debit 0, credit 500) is shown as 500.
            Return If(NaturalSide(accountId) <> SilaFinalAccountsSide.Debit, -1D, 1D)
        End Function

        ''' <summary>
        ''' Identifies the natural side of an account through its top-level root. Caching the root in
        ''' <see cref="_rootSides"/> guarantees one decision per root across the whole build.
        ''' </summary>
        ''' <param name="accountId">Account whose natural side is required by a projected amount.</param>
        ''' <returns>The natural debit or credit side of the account.</returns>
        Private Function NaturalSide(accountId As Long) As SilaFinalAccountsSide
            Dim rootId = TopRootOf(accountId)
            Dim cached As SilaFinalAccountsSide
            ' The first decision for a root is final for the whole build. Every account under
            ' that root is therefore signed with the same factor.
            If _rootSides.TryGetValue(rootId, cached) Then Return cached
            Dim name = "", row As DataRow = Nothing
            If _catalog.TryGetValue(rootId, row) Then
                name = Convert.ToString(row("TreeName"), CultureInfo.CurrentCulture)
            End If
            Dim side = DecideRootSide(rootId, name)
            _rootSides.Add(rootId, side)
            Return side
        End Function

        ''' <summary>
        ''' Resolves the natural side of one root account from these sources, checked in order:
        ''' its root-category side, a keyword classification of its name, its nature columns (IsMa/IsDa),
        ''' the accumulated raw account balances, and finally a debit-side default.
        ''' </summary>
        ''' <param name="rootId">Identifier of the top-level root account.</param>
        ''' <param name="name">Root account name, used by the category and keyword lookups.</param>
        ''' <returns>The natural debit or credit side of the root.</returns>
        Private Function DecideRootSide(rootId As Long, name As String) As SilaFinalAccountsSide
            ' Prefer the side of the root category.
            Select Case VelratoAccountClassifier.RootSide(name)
                ' The category side is checked first. Keyword, nature flags and balance
                ' inference are only reached when RootSide returns none of these values.
                Case "asset", "expense", "manufacturing" : Return SilaFinalAccountsSide.Debit
                Case "liability", "equity", "income" : Return SilaFinalAccountsSide.Credit
            End Select

            Dim code = VelratoAccountClassifier.KeywordCode(name)
            If code.Length > 0 Then
                Return If(CreditClasses.Contains(code),
                          SilaFinalAccountsSide.Credit, SilaFinalAccountsSide.Debit)
            End If

            Dim accountRow As DataRow = Nothing
            If _catalog.TryGetValue(rootId, accountRow) Then
                Dim isDebitNature = ReadNatureFlag(accountRow, "IsMa")
                Dim isCreditNature = ReadNatureFlag(accountRow, "IsDa")
                ' When both flags are set, or neither is, the flags decide nothing and the
                ' next source is tried.
                If isDebitNature AndAlso Not isCreditNature Then Return SilaFinalAccountsSide.Debit
                If isCreditNature AndAlso Not isDebitNature Then Return SilaFinalAccountsSide.Credit
            End If

            ' Infer from the accumulated raw balance of the root's descendants. The root's net signed
            ' balance indicates which natural side its own total amount lives on.
            Dim net As Decimal
            ' A zero or positive net, or a root with no counted accounts, falls through to the
            ' debit default.
            If _rootNets.TryGetValue(rootId, net) AndAlso net < 0D Then Return SilaFinalAccountsSide.Credit

            ' Last resort: debit side.
            Return SilaFinalAccountsSide.Debit
        End Function

        ''' <summary>
        ''' Returns the top-level root identifier of an account path, used to correlate descendant balances to their root.
        ''' </summary>
        ''' <param name="accountId">Account whose root ancestor is required.</param>
        ''' <returns>The root identifier, or the account itself when the path is empty.</returns>
        Private Function TopRootOf(accountId As Long) As Long
            Dim path = AccountTrail(accountId)
            ' An account missing from the catalog has an empty trail and is treated as its own
            ' root.
            Return If(path.Count > 0, path(0), accountId)
        End Function

        ''' <summary>
        ''' Reads one nature-flag column as a business flag rather than relying on ADO.NET conversion of SQL bit values.
        ''' </summary>
        ''' <param name="row">Chart-of-accounts row being inspected.</param>
        ''' <param name="column">Name of the nature-flag column.</param>
        ''' <returns>True when the column is present and contains a non-zero numeric value; otherwise False.</returns>
        Private Function ReadNatureFlag(row As DataRow, column As String) As Boolean
            If Not row.Table.Columns.Contains(column) Then Return False
            Dim value = row(column)
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return False
            ' Any non-zero value counts as set, and a boolean True converts to 1.
            Return Convert.ToInt64(value, CultureInfo.InvariantCulture) <> 0L
        End Function

        ''' <summary>
        ''' Sorts sibling lines by their existing tree-number text so children appear in natural account-numbering order.
        ''' </summary>
        ''' <param name="lines">Sibling lines that currently share a parent.</param>
        ''' <returns>Lines ordered by tree number, with unnumbered special lines placed last and stably.</returns>
        Private Function SortByTreeNumber(lines As IList(Of DraftLine)) As IEnumerable(Of DraftLine)
            ' Lists with fewer than two items are returned unchanged, without a sort.
            If lines.Count < 2 Then Return lines
            ' OrderBy is stable. Siblings with equal keys, including every unnumbered line at
            ' Decimal.MaxValue, keep the order in which they were added. Numbers compare
            ' numerically, so "12" sorts before "101".
            Return lines.OrderBy(AddressOf TreeNumberKey)
        End Function

        ''' <summary>
        ''' Converts a draft line's optional account identifier and tree number into a
        ''' numeric key for stable sibling ordering.
        ''' </summary>
        ''' <param name="line">Draft line whose sort key is required.</param>
        ''' <returns>The parsed tree-number key, or the largest decimal for lines without a usable number.</returns>
        Private Function TreeNumberKey(line As DraftLine) As Decimal
            If Not line.AccountId.HasValue Then Return Decimal.MaxValue
            Dim account As DataRow = Nothing
            If Not _catalog.TryGetValue(line.AccountId.Value, account) Then Return Decimal.MaxValue
            Dim text = Convert.ToString(account("TreeNum"), CultureInfo.CurrentCulture).Trim()
            Dim parsed As Decimal
            ' Blank or non-numeric tree numbers sort last, the same as lines with no account.
            Return If(text.Length = 0 OrElse
                      Not Decimal.TryParse(text, NumberStyles.Number,
                                           CultureInfo.InvariantCulture, parsed),
                      Decimal.MaxValue, parsed)
        End Function

        ''' <summary>
        ''' Maps legacy table captions and account identifiers to semantic line kinds.
        ''' </summary>
        ''' <param name="accountId">Account identifier stored with the legacy row.</param>
        ''' <param name="caption">Displayed caption from the legacy row.</param>
        ''' <returns>Kind used by the immutable line projection.</returns>
        Private Function Classify(accountId As Long, caption As String) As SilaFinalAccountsLineKind
            ' Order matters here. The fixed identifiers win first, then the opening-inventory
            ' caption, then identifier 0. In the Operating statement every remaining row
            ' becomes OperatingDetail, so it is never placed in the account hierarchy.
            If accountId = 88888888L Then Return SilaFinalAccountsLineKind.GrossProfit
            If accountId = 999999999L Then Return SilaFinalAccountsLineKind.InventoryClosing
            If caption = "مخزون أول المدة" Then Return SilaFinalAccountsLineKind.InventoryOpening
            If accountId = 0L Then Return SilaFinalAccountsLineKind.NetProfit
            If _statement = SilaFinalAccountsStatement.Operating OrElse
               (_statement = SilaFinalAccountsStatement.BalanceSheet AndAlso
                caption = "إنتاج تحت التشغيل أخر المدة") Then Return SilaFinalAccountsLineKind.OperatingDetail
            Return SilaFinalAccountsLineKind.Account
        End Function

        ''' <summary>
        ''' Returns the account container referenced by the path, creating one container per real account identifier when sibling movements share the same account.
        ''' </summary>
        ''' <param name="accountId">Account whose path must be projected into the tree.</param>
        ''' <returns>The account container that will hold the projected movement.</returns>
        Private Function AccountNode(accountId As Long) As DraftLine
            Dim path = AccountTrail(accountId)
            ' The top-level root is skipped whenever the path has deeper levels.
            If path.Count > 1 Then path.RemoveAt(0)
            Dim containers = _roots
            Dim container As DraftLine = Nothing
            For Each id In path
                ' _accounts makes each account id map to one container. Revisiting a path
                ' reuses the existing node and adds nothing new to the parent list, so shared
                ' ancestors are never duplicated.
                If Not _accounts.TryGetValue(id, container) Then
                    container = New DraftLine(
                        id, Convert.ToString(_catalog(id)("TreeName"), CultureInfo.CurrentCulture),
                        SilaFinalAccountsLineKind.Account)
                    _accounts.Add(id, container)
                    containers.Add(container)
                End If
                containers = container.Children
            Next
            ' For an id with an empty trail, the loop never runs and Nothing is returned.
            ' Callers only pass ids present in the catalog, or ids whose trail contains the
            ' group.
            Return container
        End Function

        ''' <summary>
        ''' Returns the hierarchical path from the top-level account down to the account identifier.
        ''' </summary>
        ''' <param name="accountId">Account that terminates the requested path.</param>
        ''' <returns>Ordered account identifiers beginning with the top-level account.</returns>
        Private Function AccountTrail(accountId As Long) As List(Of Long)
            Dim path As New List(Of Long)()
            Dim seen As New HashSet(Of Long)()
            Dim row As DataRow = Nothing
            Dim current = accountId
            ' The walk stops at id 0 or at a parent missing from the catalog. The highest
            ' ancestor that was found becomes the root of the path.
            While current > 0L AndAlso _catalog.TryGetValue(current, row)
                ' A cycle in the parent chain returns a one-element path holding only the
                ' account. The account then acts as its own root instead of looping forever.
                If Not seen.Add(current) Then Return New List(Of Long) From {accountId}
                path.Add(current)
                current = ReadId(row("TreeParentID"))
            End While
            path.Reverse()
            Return path
        End Function

        ''' <summary>
        ''' Reads an optional legacy amount by preferring the persisted numeric value and falling back to editable text.
        ''' </summary>
        ''' <param name="row">Legacy source row containing both the text amount and the mirrored numeric amount.</param>
        ''' <param name="field">Legacy amount field to read.</param>
        ''' <returns>The numeric amount, or Nothing when the side has no amount.</returns>
        Private Function ReadLegacyAmount(row As DataRow, field As String) As Decimal?
            ' The mirrored numeric column is preferred. The text column is only parsed when
            ' the numeric one is DBNull, and blank text means that side has no amount.
            Dim numeric = row("__Number_" & field)
            If Not Convert.IsDBNull(numeric) Then
                Return Convert.ToDecimal(numeric, CultureInfo.InvariantCulture)
            End If

            Dim text = Convert.ToString(row(field), CultureInfo.CurrentCulture)
            Return If(String.IsNullOrWhiteSpace(text), CType(Nothing, Decimal?),
                      Convert.ToDecimal(_numeric.ToDec(text, Nothing), CultureInfo.CurrentCulture))
        End Function

        ''' <summary>
        ''' Applies the three-digit monetary rounding used by the reports.
        ''' </summary>
        ''' <param name="value">Decimal amount that requires report rounding.</param>
        ''' <returns>The amount rounded to three decimals.</returns>
        Private Function RoundLegacy(value As Decimal) As Decimal
            Return Convert.ToDecimal(_numeric.ToDec(value, "n3"), CultureInfo.CurrentCulture)
        End Function

        ''' <summary>
        ''' Converts a persisted hierarchical identifier to its numeric representation.
        ''' </summary>
        ''' <param name="value">Identifier value read from the data row.</param>
        ''' <returns>The numeric identifier, or zero when the value is missing.</returns>
        Private Shared Function ReadId(value As Object) As Long
            ' A missing or unparsable identifier reads as 0. Classify treats account 0 as
            ' NetProfit, so a row with a blank TreeID becomes a profit line unless its caption
            ' matches the opening-inventory text first.
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0L
            Dim result As Long
            Long.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture),
                          NumberStyles.Integer, CultureInfo.InvariantCulture, result)
            Return result
        End Function

        ''' <summary>
        ''' Emits the draft tree in pre-order so identifiers, levels, and grid metadata remain stable.
        ''' </summary>
        ''' <param name="line">Draft line currently being converted to its immutable form.</param>
        ''' <param name="parentId">Immediate parent identifier; zero represents the grid root level.</param>
        ''' <param name="level">One-based grid level of the supplied draft.</param>
        ''' <param name="output">List receiving immutable lines in final grid order.</param>
        Private Sub WriteLine(line As DraftLine,
                              parentId As Integer,
                              level As Integer,
                              output As List(Of VelratoFinalAccountsLine))
            ' Identifiers are 1-based positions in the output. Because the tree is written in
            ' pre-order, every parent's identifier is smaller than its children's.
            Dim identifier = output.Count + 1
            Dim hasChildren = line.Children.Count > 0
            ' A line with children shows no direct amount. Its own Amount is re-emitted below
            ' as a separate child. CalculateTotal still counts it exactly once, because that
            ' synthesized child is never added to line.Children.
            Dim directAmount As Decimal? = If(hasChildren, CType(Nothing, Decimal?), line.Amount)
            ' Top-level lines that are not accounts always report depth 2, whatever their own
            ' subtree looks like. Other lines report their measured subtree depth.
            Dim depth = If(parentId = 0 AndAlso line.Kind <> SilaFinalAccountsLineKind.Account,
                            2, line.CalculateDepth())
            output.Add(New VelratoFinalAccountsLine(identifier, parentId, level, depth,
                                                 line.AccountId, line.Caption, directAmount,
                                                 line.CalculateTotal(), hasChildren, line.Kind))
            ' The synthesized movement child is written before the sorted real children, so it
            ' always appears first under its parent.
            If hasChildren AndAlso line.Amount.HasValue Then
                WriteLine(New DraftLine(line.AccountId, "حركة الحساب", line.Kind) With {
                    .Amount = line.Amount
                }, identifier, level + 1, output)
            End If
            For Each child In SortByTreeNumber(line.Children)
                WriteLine(child, identifier, level + 1, output)
            Next
        End Sub

        ''' <summary>
        ''' Supplies the projection tree with top-level lines filtered by the active statement side.
        ''' </summary>
        ''' <returns>Root lines that belong to the requested debit or credit side.</returns>
        Private Iterator Function EmittableRoots() As IEnumerable(Of DraftLine)
            For Each root In SortByTreeNumber(_roots)
                ' Only Account-kind roots with a catalog id are filtered by natural side. Special and
                ' balance lines were already filtered by side when they were added.
                If root.Kind = SilaFinalAccountsLineKind.Account AndAlso
                   root.AccountId.HasValue AndAlso
                   _catalog.ContainsKey(root.AccountId.Value) AndAlso
                   NaturalSide(root.AccountId.Value) <> _side Then
                    Continue For
                End If
                Yield root
            Next
        End Function
    End Class

    ''' <summary>
    ''' Mutable draft line used during recursive tree construction before immutable report lines are emitted.
    ''' </summary>
    Private NotInheritable Class DraftLine

        ''' <summary>Account identifier used by the grid for descendant lookups and summary updates.</summary>
        Private _AccountId As Long?

        ''' <summary>Displayed caption for the draft line.</summary>
        Private _Caption As String

        ''' <summary>Business role used by total formulas, totals, and visual selection.</summary>
        Private _Kind As SilaFinalAccountsLineKind

        ''' <summary>Direct amount owned by this line.</summary>
        Private _Amount As Decimal?

        ''' <summary>Children belonging to this draft line in their display order.</summary>
        Private _Children As New List(Of DraftLine)()

        ''' <summary>
        ''' Initializes a mutable tree node before it is converted to its immutable report form.
        ''' </summary>
        ''' <param name="accountId">Account identifier carried by the node, if one exists.</param>
        ''' <param name="caption">Displayed caption used by the particulars grid.</param>
        ''' <param name="kind">Business role used by summaries, totals, and visual selection.</param>
        Friend Sub New(accountId As Long?, caption As String, kind As SilaFinalAccountsLineKind)
            _AccountId = accountId
            Me.Caption = caption
            _Kind = kind
        End Sub

        ''' <summary>
        ''' Gets the account identifier carried by the draft node, if any.
        ''' </summary>
        Friend ReadOnly Property AccountId As Long?
            Get
                Return _AccountId
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the displayed caption for the node.
        ''' </summary>
        Friend Property Caption As String
            Get
                Return _Caption
            End Get
            Set(value As String)
                _Caption = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the business role used by summaries and total formulas.
        ''' </summary>
        Friend ReadOnly Property Kind As SilaFinalAccountsLineKind
            Get
                Return _Kind
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the direct amount owned by this node.
        ''' </summary>
        Friend Property Amount As Decimal?
            Get
                Return _Amount
            End Get
            Set(value As Decimal?)
                _Amount = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the mutable child list in display order.
        ''' </summary>
        Friend ReadOnly Property Children As List(Of DraftLine)
            Get
                Return _Children
            End Get
        End Property

        ''' <summary>
        ''' Calculates the node total that should be shown when its children are collapsed.
        ''' </summary>
        ''' <returns>The direct amount plus every descendant amount.</returns>
        Friend Function CalculateTotal() As Decimal
            ' A missing Amount counts as 0, so a pure grouping node totals exactly its
            ' descendants.
            Return Amount.GetValueOrDefault() +
                Children.Sum(Function(child) child.CalculateTotal())
        End Function

        ''' <summary>
        ''' Measures the remaining subtree depth so collapsed account roots show
        ''' the intermediate grouping layers below them.
        ''' </summary>
        ''' <returns>The number of descendant generations below this node.</returns>
        Friend Function CalculateDepth() As Integer
            ' A leaf has depth 0. For example, a group that holds an account that holds one
            ' movement has depth 2.
            If Children.Count = 0 Then Return 0
            Dim maxChildDepth = 0
            For Each child In Children
                maxChildDepth = Math.Max(maxChildDepth, child.CalculateDepth())
            Next
            Return maxChildDepth + 1
        End Function
    End Class

End Class
