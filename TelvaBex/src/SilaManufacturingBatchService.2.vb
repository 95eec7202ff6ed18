' Keeps a manufacturing draft's raw-material lines, their per-output contribution rows and its
' output lines consistent with each other inside one SQL transaction. ResyncRawContributions
' reconciles contributions after raw lines change, and DeleteOutputCore and LoadRecipeIntoDraft
' remove or add an output's share. Each of them then corrects the raw line's physical quantity:
' relative documents shift it by a delta, and the others rebuild it from the summed contributions.
' RunDraft runs a draft edit either on a connection and transaction handed in through
' InCallerTransaction or on its own serializable transaction, then reloads the document and
' records the operation with before and after snapshots.
Option Strict Off

Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaManufacturingBatchService

    ''' <summary>
    ''' The attribute covers both fields, so each thread has its own caller connection and
    ''' transaction; InCallerTransaction sets them only while its delegate runs, and RunDraft reads
    ''' them to decide whether to reuse them.
    ''' </summary>
    <ThreadStatic>
    Private Shared _callerConnection As SqlConnection, _callerTransaction As SqlTransaction

    ''' <summary>
    ''' Requires an existing transaction and a draft whose DocumentWait is 1. It first drops
    ''' contributions whose raw line is gone, then reconciles each remaining raw line against its
    ''' contributions. An assignedOutputLineID of 0 means none was chosen; a positive one must name
    ''' an existing output or the call throws.
    ''' </summary>
    Public Shared Sub ResyncRawContributions(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, Optional assignedOutputLineID As Long = 0L)
        RequireTransaction(con, tx)
        Dim doc = Load(con, tx, invoice, sheet, True)
        If doc.DocumentWait <> 1 Then Throw New InvalidOperationException("الخامات لا تتغير إلا في مسودة تصنيع.")
        Using EnterBatchWriter(con, tx)
        EnsureMetadata(con, tx, invoice, sheet, doc.AllocationMode, doc.AnchorMovementID)
        EnsureLegacyContributions(con, tx, invoice, sheet, doc.Outputs)
        If assignedOutputLineID > 0 AndAlso Not doc.Outputs.Any(Function(x) x.OutputLineID = assignedOutputLineID) Then Throw New InvalidOperationException("المنتج المختار لتخصيص الخام غير موجود.")
        ' Removes contributions whose raw line no longer exists in this invoice and sheet, or has
        ' become an output row (IsEntajRow = 1), so the loop below only sees live raw lines.
        Execute(con, tx, "DELETE c FROM dbo.TblManufacturingBatchContribution c " &
        "WHERE c.FatoraID=@invoice AND c.DocumentType=@sheet " &
        "AND NOT EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h WHERE h.IDNumber=c.RawLineID AND h.FatoraID=c.FatoraID AND h.DocumentType=c.DocumentType AND ISNULL(h.IsEntajRow,0)<>1)",
        "@invoice", invoice, "@sheet", sheet)
        ' Relative documents only scale contributions down to the raw line's planned quantity.
        ' Other documents always redistribute the planned quantity across all contributions.
        Dim relative = IsRelativeDocument(con, tx, invoice, sheet)
        For Each raw As DataRow In ReadRaw(con, tx, invoice, sheet).Rows
            Dim rawLine = Convert.ToInt64(N(raw, "IDNumber")), planned = N(raw, "Kmia")
            Dim recipe = Query(con, tx, "SELECT * FROM dbo.TblManufacturingBatchContribution WHERE FatoraID=@invoice AND DocumentType=@sheet AND RawLineID=@raw ORDER BY ContributionID",
            "@invoice", invoice, "@sheet", sheet, "@raw", rawLine).Rows.Cast(Of DataRow)().Select(Function(value) ReadContribution(value)).ToList()
            ' A relative raw line with no contributions is left untouched. If planned is at least
            ' the contribution total, the actual quantities stay as they are. Example: planned 10
            ' against 4 and 4 keeps 4 and 4, while planned 6 against the same pair goes to
            ' Allocate.
            If relative Then
                If recipe.Count <> 0 Then
                Dim recipeTotal = recipe.Sum(Function(part) part.ActualBaseQuantity), actualAmounts As List(Of Decimal)
                If planned >= recipeTotal Then actualAmounts = recipe.Select(Function(part) part.ActualBaseQuantity).ToList() Else actualAmounts = Allocate(recipe.Select(Function(part) part.ActualBaseQuantity).ToList(), planned, recipe.Select(Function(part) part.ContributionID).ToList())
                ' The guard runs only when quantities will shrink, because growth leaves the
                ' contributions unchanged.
                If planned < recipeTotal Then GuardUntrackedMovement(con, tx, invoice, sheet, rawLine)
                For position = 0 To recipe.Count - 1
                    Dim part = recipe(position)
                    ' Writes a contribution only when its copied raw-line attributes or its
                    ' quantity differ, so unchanged rows are not rewritten.
                    If part.RawItemID <> Convert.ToInt64(N(raw, "ItemID")) OrElse part.RawUnitID <> Convert.ToInt64(N(raw, "UnitID")) OrElse part.RawUnitFactor <> N(raw, "UnitKmia", 1D) OrElse part.RawStoreID <> Convert.ToInt64(N(raw, "StoreID")) OrElse Not Nullable.Equals(part.SlahiaDate, D(raw, "SlahiaDate")) OrElse part.ActualBaseQuantity <> actualAmounts(position) Then
                        ' A contribution that did not come from a recipe line and whose quantity
                        ' is being changed is flagged manual; recipe-derived ones keep their flag.
                        If part.ActualBaseQuantity <> actualAmounts(position) AndAlso Not part.RecipeLineID.HasValue Then part.IsManual = True
                        part.RawItemID = Convert.ToInt64(N(raw, "ItemID"))
                        part.RawUnitID = Convert.ToInt64(N(raw, "UnitID"))
                        part.RawUnitFactor = N(raw, "UnitKmia", 1D)
                        part.RawStoreID = Convert.ToInt64(N(raw, "StoreID"))
                        part.SlahiaDate = D(raw, "SlahiaDate")
                        part.ActualBaseQuantity = actualAmounts(position)
                        UpdateContribution(con, tx, invoice, sheet, part)
                    End If
                Next
                End If
            ElseIf recipe.Count = 0 Then
                ' Picks the explicit assignment, else the only output, else 0. Example: two
                ' outputs and no assignment give 0, so the raw line stays without any
                ' contribution.
                Dim targetOutput = If(assignedOutputLineID > 0, assignedOutputLineID, If(doc.Outputs.Count = 1, doc.Outputs(0).OutputLineID, 0L))
                If targetOutput > 0 Then
                    InsertContribution(con, tx, invoice, sheet, New VelratoManufacturingBatchContribution With {
                    .OutputLineID = targetOutput, .RawLineID = rawLine, .RawItemID = Convert.ToInt64(N(raw, "ItemID")),
                    .RawUnitID = Convert.ToInt64(N(raw, "UnitID")), .RawUnitFactor = N(raw, "UnitKmia", 1D), .RawStoreID = Convert.ToInt64(N(raw, "StoreID")),
                    .SlahiaDate = D(raw, "SlahiaDate"), .ActualBaseQuantity = planned, .PlannedBaseQuantity = planned, .IsManual = True})
                End If
            Else
                ' With existing contributions, any mismatch between their total and planned must
                ' first pass the untracked-movement guard before quantities are rewritten.
                Dim recipeTotal = recipe.Sum(Function(part) part.ActualBaseQuantity)
                If recipeTotal <> planned Then GuardUntrackedMovement(con, tx, invoice, sheet, rawLine)
                Dim actualShares = recipe.Select(Function(part) part.ActualBaseQuantity).ToList()
                ' All-zero shares give no basis for splitting a positive quantity. A single
                ' contribution gets share 1 so it receives all of planned; two or more cause an
                ' error asking for the consuming product.
                If actualShares.Sum() = 0D AndAlso planned > 0D Then
                    If recipe.Count <> 1 Then Throw New InvalidOperationException("لا يوجد أساس لتوزيع كمية الخام؛ حدّد المنتج المستهلك.")
                    actualShares(0) = 1D
                End If
                Dim actuallyNeeded = Allocate(actualShares, planned, recipe.Select(Function(part) part.ContributionID).ToList())
                For position = 0 To recipe.Count - 1
                    Dim part = recipe(position)
                    part.RawItemID = Convert.ToInt64(N(raw, "ItemID"))
                    part.RawUnitID = Convert.ToInt64(N(raw, "UnitID"))
                    part.RawUnitFactor = N(raw, "UnitKmia", 1D)
                    part.RawStoreID = Convert.ToInt64(N(raw, "StoreID"))
                    part.SlahiaDate = D(raw, "SlahiaDate")
                    part.ActualBaseQuantity = actuallyNeeded(position)
                    ' Flags non-recipe contributions as manual only when the total actually
                    ' changed, so a plain attribute refresh does not mark them.
                    If recipeTotal <> planned AndAlso Not part.RecipeLineID.HasValue Then part.IsManual = True
                    UpdateContribution(con, tx, invoice, sheet, part)
                Next
            End If
        Next
        End Using
    End Sub

    ''' <summary>
    ''' Publishes the caller's connection and transaction so RunDraft calls made inside work join
    ''' them instead of opening their own. It is not reentrant and throws if a pair is already set.
    ''' Finally clears the pair even when work throws, so later calls on this thread open their own
    ''' connection again.
    ''' </summary>
    Friend Shared Function InCallerTransaction(Of T)(con As SqlConnection, tx As SqlTransaction, work As Func(Of T)) As T
        RequireTransaction(con, tx)
        If _callerTransaction IsNot Nothing Then Throw New InvalidOperationException("معاملة المستدعي مفتوحة بالفعل.")
        _callerConnection = con : _callerTransaction = tx
        Try
            Return work()
        Finally
            _callerConnection = Nothing : _callerTransaction = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks permission, then guards the draft against the caller's snapshot, runs the operation
    ''' inside the batch-writer scope, and reloads the document. The operation is recorded with the
    ''' passed snapshot as the before state and the reloaded snapshot as the after state. On the
    ''' caller's transaction it does not commit, because the caller owns the commit.
    ''' </summary>
    Private Shared Function RunDraft(connectionString As String, invoice As Long, sheet As Long, snapshot As String,
                                     operation As Action(Of SqlConnection, SqlTransaction)) As VelratoManufacturingBatchDocument
        AuthorizeDraft()
        If _callerTransaction IsNot Nothing Then
            Dim con = _callerConnection, tx = _callerTransaction
            GuardDraft(con, tx, invoice, sheet, snapshot)
            ' The writer scope closes before the reload, so Load and the record call see the
            ' finished operation.
            Using EnterBatchWriter(con, tx)
            operation(con, tx)
            End Using
            Dim marker = Load(con, tx, invoice, sheet, True)
            SilaInvoiceDocumentPostingService.RecordManufacturingOperation(con, tx, invoice, sheet, "تعديل مسودة التصنيع", snapshot, marker.Snapshot)
            Return marker
        End If
        ' Without a caller transaction it opens its own at Serializable isolation; an exception
        ' before Commit leaves the transaction uncommitted and disposal rolls it back.
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                GuardDraft(con, tx, invoice, sheet, snapshot)
                Using EnterBatchWriter(con, tx)
                operation(con, tx)
                End Using
                Dim marker = Load(con, tx, invoice, sheet, True)
                SilaInvoiceDocumentPostingService.RecordManufacturingOperation(con, tx, invoice, sheet, "تعديل مسودة التصنيع", snapshot, marker.Snapshot)
                tx.Commit()
                Return marker
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Every RunDraft call passes through this edit-permission check on the Tasnee document type
    ''' before touching the database.
    ''' </summary>
    Private Shared Sub AuthorizeDraft()
        If Not SilaPermissionEvaluator.CanExecuteDocument(InvoiceTypeEnum.Tasnee, "Edit", True) Then Throw New UnauthorizedAccessException("ليس لديك إذن تعديل مذكرة التصنيع.")
    End Sub

    ''' <summary>
    ''' Order matters here. Raw totals are read before the batch deletes this output's
    ''' contributions, and the raw lines are only corrected afterwards. Outputs with a committed
    ''' demand link cannot be deleted.
    ''' </summary>
    Private Shared Sub DeleteOutputCore(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, outputLineID As Long)
        GuardUntrackedMovement(con, tx, invoice, sheet, outputLineID)
        If Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblManufacturingDemandLink WHERE FatoraID=@invoice AND DocumentType=@sheet AND OutputLineID=@line AND IsCommitted=1 AND Del=0",
        "@invoice", invoice, "@sheet", sheet, "@line", outputLineID)) > 0 Then Throw New InvalidOperationException("المنتج مرتبط بتغطية معتمدة؛ ألغِ اعتماد المذكرة أولاً.")
        ' Only recipe-sourced contributions count toward RecipeQuantity. Example: 5 from a recipe
        ' plus 2 manual for this output gives an adjustment of -5 on a relative document.
        Dim rawTotals = Query(con, tx, "SELECT RawLineID,SUM(CASE WHEN RecipeLineID IS NOT NULL THEN ActualBaseQuantity ELSE 0 END) RecipeQuantity FROM dbo.TblManufacturingBatchContribution WHERE FatoraID=@invoice AND DocumentType=@sheet AND OutputLineID=@line GROUP BY RawLineID",
        "@invoice", invoice, "@sheet", sheet, "@line", outputLineID)
        Dim relative = IsRelativeDocument(con, tx, invoice, sheet)
        ' Demand links, expense origins and the output row are soft-deleted, while contributions
        ' and the output's movement line are removed. If the final DELETE does not hit exactly one
        ' output row, THROW 51071 aborts the whole batch.
        Execute(con, tx,
        "UPDATE dbo.TblManufacturingDemandLink SET Del=1,IsCommitted=0 WHERE FatoraID=@invoice AND DocumentType=@sheet AND OutputLineID=@line; " +
        "UPDATE dbo.TblManufacturingBatchExpenseOrigin SET Del=1 WHERE FatoraID=@invoice AND DocumentType=@sheet AND OutputLineID=@line AND Del=0; " +
        "DELETE dbo.TblManufacturingBatchContribution WHERE FatoraID=@invoice AND DocumentType=@sheet AND OutputLineID=@line; " +
        "UPDATE dbo.TblManufacturingBatchOutput SET Del=1 WHERE FatoraID=@invoice AND DocumentType=@sheet AND OutputLineID=@line; " +
        "DELETE dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND IDNumber=@line AND IsEntajRow=1; " +
        "IF @@ROWCOUNT<>1 THROW 51071,N'تغير منتج المذكرة قبل الحذف.',1;",
        "@invoice", invoice, "@sheet", sheet, "@line", outputLineID)
        ' Relative documents subtract only the recipe share; others rebuild each raw line from its
        ' remaining contributions, which deletes a line left with none.
        For Each row As DataRow In rawTotals.Rows
            If relative Then
                AdjustJointRawPhysical(con, tx, invoice, sheet, Convert.ToInt64(N(row, "RawLineID")), -N(row, "RecipeQuantity"))
            Else
                RebuildRawPhysical(con, tx, invoice, sheet, Convert.ToInt64(N(row, "RawLineID")))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Expands the output item's saved recipe into raw lines and contributions scaled to the
    ''' output's base quantity. The recipe rows are read under update locks and skip deleted or
    ''' stopped items. An empty recipe throws when requireRecipe is True and otherwise returns
    ''' without marking the output.
    ''' </summary>
    Private Shared Sub LoadRecipeIntoDraft(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long,
                                           output As SilaManufacturingBatchOutput, rawStore As Long, header As DataRow,
                                           Optional seedExpenses As Boolean = True, Optional requireRecipe As Boolean = True)
        If rawStore <= 0 Then Throw New InvalidOperationException("اختر مخزن صرف الخامات.")
        StoreAccount(con, tx, rawStore)
        Dim recipe = Query(con, tx,
            "SELECT r.*,u.UnitKmia RawFactor,i.ItemName CurrentItemName,i.ItemCost CurrentItemCost,i.ItemType CurrentItemType " &
            "FROM dbo.TblTarkeba r WITH(UPDLOCK,HOLDLOCK) " &
            "JOIN dbo.TblUnity u ON u.UnitID=r.UnitID AND u.ItemID=r.ItemID " &
            "JOIN dbo.TblItem i ON i.ItemID=r.ItemID " &
            "WHERE r.MontajID=@item AND ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemStopHaraka,0)<>1 ORDER BY r.IDNumber",
            "@item", output.ItemID)
        If recipe.Rows.Count = 0 Then
            If requireRecipe Then Throw New InvalidOperationException("لا يوجد قالب محفوظ للمنتج: " & output.ItemName)
            Return
        End If
        Dim documentRate = N(header, "CurrSarf"), currency = Convert.ToInt64(N(header, "CurrID"))
        ' The document's exchange rate and currency must both be positive, because the rate
        ' divides the cost figures written below.
        If documentRate <= 0 OrElse currency <= 0 Then Throw New InvalidOperationException("عملة المذكرة أو صرفها غير صالح.")
        Dim relative = IsRelativeDocument(con, tx, invoice, sheet)
        For Each component As DataRow In recipe.Rows
            Dim recipeOutput = N(component, "MontajKmia"), rawFactor = N(component, "RawFactor")
            ' Rejects the whole recipe if any component has a non-positive output quantity, factor
            ' or entered quantity, a negative cost, or an item type equal to 1.
            If recipeOutput <= 0 OrElse rawFactor <= 0 OrElse N(component, "CurrentItemType") = 1 OrElse N(component, "EnterKmia") <= 0 OrElse N(component, "CurrentItemCost") < 0 Then
                Throw New InvalidOperationException("وحدة أو كمية أو تكلفة أحد مكونات القالب غير صالحة.")
            End If
            ' Scales the component linearly. Example: EnterKmia 2 per MontajKmia 10 with
            ' BaseQuantity 25 gives rawFactual 5, and a RawFactor of 12 gives rawBase 60. A result
            ' Money brings to zero or below is rejected.
            Dim rawFactual = Money(N(component, "EnterKmia") * output.BaseQuantity / recipeOutput), rawBase = Money(rawFactual * rawFactor)
            If rawFactual <= 0 OrElse rawBase <= 0 Then Throw New InvalidOperationException("كمية أحد مكونات القالب بعد التحويل أقل من 0.001.")
            Dim itemID = Convert.ToInt64(N(component, "ItemID")), unitID = Convert.ToInt64(N(component, "UnitID"))
            ' Looks for a raw line that can be reused, taking the lowest IDNumber. It must be a
            ' non-output line with the same item, unit, factor and store, no SlahiaDate, matching
            ' UntrackedPredicate, and already carrying contributions.
            Dim existing = Query(con, tx,
                "SELECT TOP(1) h.IDNumber FROM dbo.TblFatoraHaraka h WITH(UPDLOCK,HOLDLOCK) " &
                "WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.IsEntajRow,0)<>1 AND h.ItemID=@item AND h.UnitID=@unit " &
                "AND h.UnitKmia=@factor AND h.StoreID=@store AND h.SlahiaDate IS NULL AND " & UntrackedPredicate("h") &
                " AND EXISTS(SELECT 1 FROM dbo.TblManufacturingBatchContribution c WHERE c.FatoraID=h.FatoraID AND c.DocumentType=h.DocumentType AND c.RawLineID=h.IDNumber) " &
                "ORDER BY h.IDNumber",
                "@invoice", invoice, "@sheet", sheet, "@item", itemID, "@unit", unitID, "@factor", rawFactor, "@store", rawStore)
            Dim reusedExistingRow = existing.Rows.Count = 1, rawLine As Long
            If reusedExistingRow Then
                rawLine = Convert.ToInt64(N(existing.Rows(0), "IDNumber"))
            Else
                Dim cost = N(component, "CurrentItemCost")
                ' A new raw line starts with Kmia equal to rawBase. Example before rounding: cost
                ' 2, factor 12, rate 4 and base 60 give Sar 24, CurrSar 6, Sum 30 and
                ' InventoryCostTotal 120.
                rawLine = InsertValues(con, tx, "TblFatoraHaraka", New Dictionary(Of String, Object) From {
                    {"FatoraID", invoice}, {"DocumentType", sheet}, {"ItemID", itemID}, {"ItemName", S(component, "CurrentItemName")},
                    {"UnitID", unitID}, {"UnitKmia", rawFactor}, {"FatoraKmia", rawFactual}, {"Kmia", rawBase},
                    {"KmiaShra", 0D}, {"KmiaPay", rawBase}, {"StoreID", rawStore}, {"TreeCostID", N(header, "TreeCostID")},
                    {"CurrID", currency}, {"CurrSarf", documentRate}, {"Sar", UnitCost(cost * rawFactor)}, {"CurrSar", UnitCost(cost * rawFactor / documentRate)},
                    {"Sum", Money(cost * rawBase / documentRate)}, {"ItemCost", cost}, {"CostBeforeExpenses", cost}, {"InventoryCostTotal", Money(cost * rawBase)},
                    {"ExpenseAllocated", 0D}, {"CostAllocationPercent", 0D}, {"IsEntajRow", 0}, {"HideRow", 0},
                    {"MaxUnitKmia", Money(rawBase / MaxFactor(con, tx, itemID))}}, "IDNumber")
            End If
            InsertContribution(con, tx, invoice, sheet, New VelratoManufacturingBatchContribution With {
                .OutputLineID = output.OutputLineID, .RawLineID = rawLine, .RecipeLineID = Convert.ToInt64(N(component, "IDNumber")),
                .RawItemID = itemID, .RawUnitID = unitID, .RawUnitFactor = rawFactor, .RawStoreID = rawStore,
                .RecipeOutputBaseQuantity = recipeOutput, .RecipeRawQuantity = N(component, "EnterKmia"), .PlannedBaseQuantity = rawBase,
                .ActualBaseQuantity = rawBase, .IsManual = False})
            ' On relative documents a reused line grows by rawBase, while a new line already holds
            ' rawBase. Other documents rebuild the line from all of its contributions.
            If relative Then
                If reusedExistingRow Then AdjustJointRawPhysical(con, tx, invoice, sheet, rawLine, rawBase)
            Else
                RebuildRawPhysical(con, tx, invoice, sheet, rawLine)
            End If
        Next
        ' The recipe-loaded mark is set both on the in-memory output and in the table, so the
        ' reloaded document agrees with the caller's object.
        output.RecipeLoaded = True
        Execute(con, tx, "UPDATE dbo.TblManufacturingBatchOutput SET RecipeLoaded=1 WHERE FatoraID=@invoice AND DocumentType=@sheet AND OutputLineID=@line",
        "@invoice", invoice, "@sheet", sheet, "@line", output.OutputLineID)
        If seedExpenses Then SeedOutputExpenseDefaults(con, tx, invoice, sheet, output)
    End Sub

    ''' <summary>
    ''' Links each template expense of the product to this output at most once, so repeated calls
    ''' are idempotent. It reuses an invoice expense that has the same template ID, or else the same
    ''' tree, currency and note; a template match is preferred. Otherwise it inserts one at the
    ''' currency's rate, where a zero or missing rate becomes 1.
    ''' </summary>
    Private Shared Sub SeedOutputExpenseDefaults(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, output As SilaManufacturingBatchOutput)
        Dim expenses = Query(con, tx, "SELECT t.*,ISNULL(NULLIF(c.CurrSarf,0),1) AS DefaultRate FROM dbo.TblTarkebaExpense t WITH(UPDLOCK,HOLDLOCK) LEFT JOIN dbo.TblCurrency c ON c.CurrID=t.CurrID WHERE t.MontajID=@product ORDER BY t.SortOrder,t.TemplateExpenseID", "@product", output.ItemID)
        For Each expense As DataRow In expenses.Rows
            Dim templateID = Convert.ToInt64(N(expense, "TemplateExpenseID"))
            If Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblManufacturingBatchExpenseOrigin WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet AND OutputLineID=@output AND TemplateExpenseID=@template",
            "@invoice", invoice, "@sheet", sheet, "@output", output.OutputLineID, "@template", templateID)) > 0 Then Continue For
            Dim tree = Convert.ToInt64(N(expense, "TreeID")), currency = Convert.ToInt64(N(expense, "CurrID")), note = S(expense, "Note")
            ' The binary collation makes the note match case- and accent-exact. The DATALENGTH
            ' check also tells apart notes that differ only by trailing spaces, which plain =
            ' ignores.
            Dim existing = Query(con, tx,
            "SELECT TOP(1) ExpenseID FROM dbo.TblFatoraExpense WITH(UPDLOCK,HOLDLOCK) " &
            "WHERE FatoraID=@invoice AND DocumentType=@sheet AND (TemplateExpenseID=@template OR (TreeID=@tree AND CurrID=@curr AND ISNULL(Note,N'') COLLATE Latin1_General_100_BIN2=@note COLLATE Latin1_General_100_BIN2 AND DATALENGTH(ISNULL(Note,N''))=DATALENGTH(@note))) " &
            "ORDER BY CASE WHEN TemplateExpenseID=@template THEN 0 ELSE 1 END,ExpenseID",
            "@invoice", invoice, "@sheet", sheet, "@template", templateID, "@tree", tree, "@curr", currency, "@note", note)
            Dim expenseID As Long
            If existing.Rows.Count > 0 Then expenseID = Convert.ToInt64(N(existing.Rows(0), "ExpenseID")) Else expenseID = InsertValues(con, tx, "TblFatoraExpense", New Dictionary(Of String, Object) From {{"FatoraID", invoice}, {"DocumentType", sheet}, {"TreeID", tree}, {"CurrID", currency}, {"CurrSarf", N(expense, "DefaultRate", 1D)}, {"CurrCredit", 0D}, {"Note", note}, {"SortOrder", Convert.ToInt32(N(expense, "SortOrder"))}, {"TemplateExpenseID", templateID}, {"SourceProductID", output.ItemID}}, "ExpenseID")
            InsertValues(con, tx, "TblManufacturingBatchExpenseOrigin", New Dictionary(Of String, Object) From {{"FatoraID", invoice}, {"DocumentType", sheet}, {"OutputLineID", output.OutputLineID}, {"TemplateExpenseID", templateID}, {"ExpenseID", expenseID}, {"SourceProductID", output.ItemID}, {"SourceProductName", output.ItemName}, {"TreeID", tree}, {"CurrID", currency}, {"Note", note}, {"Del", 0}}, "ExpenseOriginID")
        Next
    End Sub

    ''' <summary>
    ''' Derives a raw line's physical quantity purely from its contributions, so it must run after
    ''' contributions have been inserted or deleted.
    ''' </summary>
    Private Shared Sub RebuildRawPhysical(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, rawLine As Long)
        Dim rows = Query(con, tx, "SELECT ActualBaseQuantity FROM dbo.TblManufacturingBatchContribution WHERE FatoraID=@invoice AND DocumentType=@sheet AND RawLineID=@raw", "@invoice", invoice, "@sheet", sheet, "@raw", rawLine)
        If rows.Rows.Count = 0 Then
            ' A raw line with no coverage is deleted, unless it is involved in untracked movement.
            GuardUntrackedMovement(con, tx, invoice, sheet, rawLine)
            Execute(con, tx, "DELETE dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND IDNumber=@raw AND ISNULL(IsEntajRow,0)<>1", "@invoice", invoice, "@sheet", sheet, "@raw", rawLine)
        Else
            ' Example: contributions of 60 and 15 set the raw line's physical quantity to 75.
            WriteRawPhysical(con, tx, invoice, sheet, rawLine, rows.Rows.Cast(Of DataRow)().Sum(Function(part) N(part, "ActualBaseQuantity")))
        End If
    End Sub

End Class
