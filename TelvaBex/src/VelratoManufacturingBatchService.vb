' Rebuilds the raw-material contributions of one manufacturing batch output from the output item's
' saved recipe, inside the caller's connection and transaction. Recipe rows are matched to
' existing contributions by recipe line ID. Matched ones are rescaled and, if needed, moved to a
' compatible raw line, and unmatched ones are inserted. Every raw line touched then has its
' physical quantity reconciled. Raw lines are found or created in TblFatoraHaraka by
' FindOrCreateCompatibleRawLine. The public Draft functions each wrap one mutation in a lambda and
' hand it to RunDraft together with the caller's expected snapshot string.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaManufacturingBatchService

    ''' <summary>
    ''' Rescales one output's contributions to its recipe for the output's current BaseQuantity.
    ''' Recipe-backed contributions get Actual reset to Planned. Manual contributions are kept
    ''' unless replaceManual is True. Must run inside tx, because the recipe and raw-line locks last
    ''' until that transaction ends.
    ''' </summary>
    Private Shared Sub RescaleRecipeContributions(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        output As SilaManufacturingBatchOutput,
        rawStore As Long,
        header As DataRow,
        Optional replaceManual As Boolean = False)

        ' The store is checked before any reads, so a missing raw store fails before anything is
        ' locked or changed.
        If rawStore <= 0 Then Throw New InvalidOperationException("اختر مخزن صرف الخامات.")
        StoreAccount(con, tx, rawStore)

        ' Reads the recipe of output.ItemID with each component's unit factor and current name,
        ' cost and type, skipping deleted or stopped items. UPDLOCK,HOLDLOCK keeps these rows
        ' fixed for the rest of the transaction.
        Dim recipeTable = Query(con, tx,
            "SELECT r.*,u.UnitKmia RawFactor,i.ItemName CurrentItemName,i.ItemCost CurrentItemCost,i.ItemType CurrentItemType " &
            "FROM dbo.TblTarkeba r WITH(UPDLOCK,HOLDLOCK) " &
            "JOIN dbo.TblUnity u ON u.UnitID=r.UnitID AND u.ItemID=r.ItemID " &
            "JOIN dbo.TblItem i ON i.ItemID=r.ItemID " &
            "WHERE r.MontajID=@item AND ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemStopHaraka,0)<>1 ORDER BY r.IDNumber", "@item", output.ItemID)
        If recipeTable.Rows.Count = 0 Then Throw New InvalidOperationException("لا يوجد قالب محفوظ للمنتج: " & output.ItemName)

        ' The header's currency ID and rate must both be positive. The rate later divides the unit
        ' cost of any newly created raw line.
        Dim currencyRate = N(header, "CurrSarf", 0D)
        Dim currency = CLng(N(header, "CurrID", 0D))
        If currencyRate <= 0D OrElse currency <= 0 Then Throw New InvalidOperationException("عملة المذكرة أو صرفها غير صالح.")
        ' Chooses how raw lines are reconciled at the end: by applying a delta for joint
        ' documents, or by a full rebuild otherwise.
        Dim jointDocument = IsRelativeDocument(con, tx, invoice, sheet)

        ' Keyed by recipe IDNumber, so duplicate IDNumbers would make ToDictionary throw. Matched
        ' entries are removed below, and whatever remains becomes new contributions.
        Dim recipeRows = recipeTable.Rows.Cast(Of DataRow)().ToDictionary(Function(r) CLng(N(r, "IDNumber", 0D)), Function(r) r)
        Dim oldContributions = Query(con, tx,
            "SELECT * FROM dbo.TblManufacturingBatchContribution WHERE FatoraID=@invoice AND DocumentType=@sheet AND OutputLineID=@line ORDER BY ContributionID",
            "@invoice", invoice, "@sheet", sheet, "@line", output.OutputLineID).Rows.Cast(Of DataRow)().Select(Function(value) ReadContribution(value)).ToList()
        Dim oldRawQuantity As New Dictionary(Of Long, Decimal)()
        For Each oldContribution In oldContributions
            If Not oldRawQuantity.ContainsKey(oldContribution.RawLineID) Then oldRawQuantity(oldContribution.RawLineID) = 0D
            oldRawQuantity(oldContribution.RawLineID) += oldContribution.ActualBaseQuantity
        Next
        Dim affectedRaw As New HashSet(Of Long)()

        ' Only recipe-backed contributions are handled here. One whose recipe line is gone is
        ' deleted, and its raw line is still reconciled. A second contribution on the same recipe
        ' line also lands here, because the first one removed that key.
        For Each contribution In oldContributions.Where(Function(p) p.RecipeLineID.HasValue).ToList()
            Dim component As DataRow = Nothing
            If Not recipeRows.TryGetValue(contribution.RecipeLineID.Value, component) Then
                Execute(con, tx,
                    "DELETE dbo.TblManufacturingBatchContribution WHERE ContributionID=@id AND FatoraID=@invoice AND DocumentType=@sheet",
                    "@id", contribution.ContributionID, "@invoice", invoice, "@sheet", sheet)
                affectedRaw.Add(contribution.RawLineID)
                Continue For
            End If

            Dim rawItem = CLng(N(component, "ItemID", 0D))
            Dim rawUnit = CLng(N(component, "UnitID", 0D))
            Dim rawFactor = N(component, "RawFactor", 0D)
            Dim outputKmia = N(component, "MontajKmia", 0D)
            ' Scales the recipe quantity to the output. For example, EnterKmia 2 per MontajKmia 4
            ' with BaseQuantity 10 gives Money(20/4)=5. With RawFactor 12, planned becomes 60 base
            ' units.
            Dim recipeQuantity = If(outputKmia > 0D, Money((N(component, "EnterKmia", 0D) * output.BaseQuantity) / outputKmia), 0D)
            Dim plannedQuantity = Money(recipeQuantity * rawFactor)
            ' Rejects the whole rescale if any component has a non-positive quantity or factor, a
            ' negative cost, or item type 1.
            If outputKmia <= 0D OrElse rawFactor <= 0D OrElse N(component, "CurrentItemType", 0D) = 1D OrElse N(component, "EnterKmia", 0D) <= 0D OrElse N(component, "CurrentItemCost", 0D) < 0D OrElse recipeQuantity <= 0D OrElse plannedQuantity <= 0D Then
                Throw New InvalidOperationException("وحدة أو كمية أو تكلفة أحد مكونات القالب غير صالحة.")
            End If
            Dim rawMutation = contribution.RawLineID

            ' If the raw identity changed or the contribution carries an expiry date, it moves to
            ' another compatible line. Its current line is passed as the excluded line, and that
            ' old line is marked affected so its quantity drops.
            If contribution.RawItemID <> rawItem OrElse contribution.RawUnitID <> rawUnit OrElse contribution.RawUnitFactor <> rawFactor OrElse contribution.RawStoreID <> rawStore OrElse contribution.SlahiaDate IsNot Nothing Then
                ' Reuse a target line compatible with every identity field of the raw row (including expiry date).
                rawMutation = FindOrCreateCompatibleRawLine(con, tx, invoice, sheet, component, rawItem, rawUnit, rawFactor, rawStore, header, currency, currencyRate, rawMutation)
                affectedRaw.Add(contribution.RawLineID)
            End If
            contribution.RawItemID = rawItem
            contribution.RawUnitID = rawUnit
            contribution.RawUnitFactor = rawFactor
            contribution.RawStoreID = rawStore
            ' Cleared because compatible raw lines are selected only with SlahiaDate IS NULL.
            contribution.SlahiaDate = Nothing
            contribution.RecipeOutputBaseQuantity = outputKmia
            contribution.RecipeRawQuantity = N(component, "EnterKmia", 0D)
            contribution.PlannedBaseQuantity = plannedQuantity
            ' Any previously edited actual quantity on a recipe-backed contribution is overwritten
            ' by the planned value.
            contribution.ActualBaseQuantity = plannedQuantity
            contribution.RawLineID = rawMutation
            UpdateContribution(con, tx, invoice, sheet, contribution)
            affectedRaw.Add(rawMutation)
            ' Prevents the leftover loop below from inserting a second contribution for this
            ' recipe line.
            recipeRows.Remove(contribution.RecipeLineID.Value)
        Next

        ' Manual contributions have no recipe line. They are removed only on request, and their
        ' raw lines are still reconciled.
        If replaceManual Then
            For Each contribution In oldContributions.Where(Function(p) Not p.RecipeLineID.HasValue).ToList()
                Execute(con, tx,
                    "DELETE dbo.TblManufacturingBatchContribution WHERE ContributionID=@id AND FatoraID=@invoice AND DocumentType=@sheet",
                    "@id", contribution.ContributionID, "@invoice", invoice, "@sheet", sheet)
                affectedRaw.Add(contribution.RawLineID)
            Next
        End If

        ' Recipe rows with no existing contribution get a new non-manual one on a compatible raw
        ' line. No line is excluded here, since 0 is passed as the excluded ID.
        For Each component In recipeRows.Values.ToList()
            Dim rawItem = CLng(N(component, "ItemID", 0D))
            Dim rawUnit = CLng(N(component, "UnitID", 0D))
            Dim rawFactor = N(component, "RawFactor", 0D)
            Dim outputKmia = N(component, "MontajKmia", 0D)
            Dim recipeQuantity = If(outputKmia > 0D, Money((N(component, "EnterKmia", 0D) * output.BaseQuantity) / outputKmia), 0D)
            Dim plannedQuantity = Money(recipeQuantity * rawFactor)
            If outputKmia <= 0D OrElse rawFactor <= 0D OrElse N(component, "CurrentItemType", 0D) = 1D OrElse N(component, "EnterKmia", 0D) <= 0D OrElse N(component, "CurrentItemCost", 0D) < 0D OrElse recipeQuantity <= 0D OrElse plannedQuantity <= 0D Then
                Throw New InvalidOperationException("وحدة أو كمية أو تكلفة أحد مكونات القالب غير صالحة.")
            End If

            Dim rawLine = FindOrCreateCompatibleRawLine(con, tx, invoice, sheet, component, rawItem, rawUnit, rawFactor, rawStore, header, currency, currencyRate, 0L)
            InsertContribution(con, tx, invoice, sheet, New VelratoManufacturingBatchContribution With {
                .OutputLineID = output.OutputLineID,
                .RawLineID = rawLine,
                .RecipeLineID = CLng(N(component, "IDNumber", 0D)),
                .RawItemID = rawItem,
                .RawUnitID = rawUnit,
                .RawUnitFactor = rawFactor,
                .RawStoreID = rawStore,
                .RecipeOutputBaseQuantity = outputKmia,
                .RecipeRawQuantity = N(component, "EnterKmia", 0D),
                .PlannedBaseQuantity = plannedQuantity,
                .ActualBaseQuantity = plannedQuantity,
                .IsManual = False
            })
            affectedRaw.Add(rawLine)
        Next

        ' Totals are read back from the table after all deletes, updates and inserts, so they
        ' reflect the final state per raw line.
        Dim targetRawQuantity As New Dictionary(Of Long, Decimal)()
        For Each row As DataRow In Query(con, tx,
            "SELECT RawLineID,SUM(ActualBaseQuantity) Quantity FROM dbo.TblManufacturingBatchContribution " &
            "WHERE FatoraID=@invoice AND DocumentType=@sheet AND OutputLineID=@line GROUP BY RawLineID",
            "@invoice", invoice, "@sheet", sheet, "@line", output.OutputLineID).Rows
            targetRawQuantity(CLng(N(row, "RawLineID", 0D))) = N(row, "Quantity", 0D)
        Next
        ' Joint documents adjust by target minus old. For example, old 5 and target 60 adjust by
        ' +55. A raw line left with no contributions has target 0, which gives a negative delta.
        For Each rawLine In affectedRaw
            If jointDocument Then
                Dim targetQuantity = If(targetRawQuantity.ContainsKey(rawLine), targetRawQuantity(rawLine), 0D)
                Dim oldQuantity = If(oldRawQuantity.ContainsKey(rawLine), oldRawQuantity(rawLine), 0D)
                AdjustJointRawPhysical(con, tx, invoice, sheet, rawLine, Money(targetQuantity - oldQuantity))
            Else
                RebuildRawPhysical(con, tx, invoice, sheet, rawLine)
            End If
        Next
        ' Sets the flag both on the in-memory output and in the stored row.
        output.RecipeLoaded = True
        Execute(con, tx,
            "UPDATE dbo.TblManufacturingBatchOutput SET RecipeLoaded=1 WHERE FatoraID=@invoice AND DocumentType=@sheet AND OutputLineID=@line",
            "@invoice", invoice, "@sheet", sheet, "@line", output.OutputLineID)
    End Sub

    ''' <summary>
    ''' Returns the first row in the document that is not a production row and has the same item,
    ''' unit, factor and store, no expiry date, and satisfies UntrackedPredicate. The row given as
    ''' exceptLine is skipped. If none exists, inserts a zero-quantity row and returns its new
    ''' IDNumber.
    ''' </summary>
    Private Shared Function FindOrCreateCompatibleRawLine(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        component As DataRow,
        rawItem As Long,
        rawUnit As Long,
        rawFactor As Decimal,
        rawStore As Long,
        header As DataRow,
        currency As Long,
        rate As Decimal,
        exceptLine As Long) As Long

        Dim target = Query(con, tx,
            "SELECT TOP(1) h.IDNumber FROM dbo.TblFatoraHaraka h WITH(UPDLOCK,HOLDLOCK) " &
            "WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.IsEntajRow,0)<>1 " &
            "AND h.ItemID=@item AND h.UnitID=@unit AND h.UnitKmia=@factor AND h.StoreID=@store " &
            "AND h.SlahiaDate IS NULL AND " & UntrackedPredicate("h") & " AND h.IDNumber<>@except ORDER BY h.IDNumber",
            "@invoice", invoice, "@sheet", sheet, "@item", rawItem, "@unit", rawUnit,
            "@factor", rawFactor, "@store", rawStore, "@except", exceptLine)
        ' TOP(1) limits the result to zero or one row, so any other count means no match.
        If target.Rows.Count = 1 Then Return CLng(N(target.Rows(0), "IDNumber", 0D))

        ' Unit price is cost times factor. For example, cost 2.5 with factor 12 gives Sar 30, and
        ' at rate 3.75 CurrSar is 8. RescaleRecipeContributions verifies the rate is positive
        ' before calling.
        Dim componentCost = N(component, "CurrentItemCost", 0D)
        Return InsertValues(con, tx, "TblFatoraHaraka", New Dictionary(Of String, Object) From {
            {"FatoraID", invoice}, {"DocumentType", sheet}, {"ItemID", rawItem},
            {"ItemName", S(component, "CurrentItemName", "")}, {"UnitID", rawUnit}, {"UnitKmia", rawFactor},
            {"FatoraKmia", 0D}, {"Kmia", 0D}, {"KmiaShra", 0D}, {"KmiaPay", 0D}, {"StoreID", rawStore},
            {"TreeCostID", N(header, "TreeCostID", 0D)}, {"CurrID", currency}, {"CurrSarf", rate},
            {"Sar", UnitCost(componentCost * rawFactor)}, {"CurrSar", UnitCost((componentCost * rawFactor) / rate)},
            {"Sum", 0D}, {"ItemCost", componentCost}, {"CostBeforeExpenses", componentCost},
            {"InventoryCostTotal", 0D}, {"ExpenseAllocated", 0D}, {"CostAllocationPercent", 0D},
            {"IsEntajRow", 0}, {"HideRow", 0}, {"MaxUnitKmia", 0D}
        }, "IDNumber")
    End Function

    ''' <summary>
    ''' Each Draft wrapper forwards its arguments into a lambda run by RunDraft and returns the
    ''' document RunDraft produces.
    ''' </summary>
    Public Shared Function DeleteOutputDraft(connectionString As String,
        invoice As Long, sheet As Long, outputLineID As Long,
        expectedSnapshot As String) As VelratoManufacturingBatchDocument
        Return RunDraft(connectionString, invoice, sheet, expectedSnapshot,
            Sub(connection, transaction) DeleteOutput(connection, transaction, invoice, sheet, outputLineID))
    End Function

    Public Shared Function SaveContributionsDraft(connectionString As String,
        invoice As Long, sheet As Long, contributions As IEnumerable(Of VelratoManufacturingBatchContribution),
        expectedSnapshot As String) As VelratoManufacturingBatchDocument
        Return RunDraft(connectionString, invoice, sheet, expectedSnapshot,
            Sub(connection, transaction) SaveContributions(connection, transaction, invoice, sheet, contributions))
    End Function

    Public Shared Function AddManualContributionDraft(connectionString As String,
        invoice As Long, sheet As Long, outputLineID As Long, rawLineID As Long,
        actualBaseQuantity As Decimal, expectedSnapshot As String) As VelratoManufacturingBatchDocument
        Return RunDraft(connectionString, invoice, sheet, expectedSnapshot,
            Sub(connection, transaction) AddRawContribution(connection, transaction, invoice, sheet,
                outputLineID, rawLineID, actualBaseQuantity))
    End Function

    ''' <summary>
    ''' Delegates to ResyncRawContributions with the given assigned output line.
    ''' </summary>
    Public Shared Function ReconcileRawRowsDraft(connectionString As String,
        invoice As Long, sheet As Long, assignedOutputLineID As Long,
        expectedSnapshot As String) As VelratoManufacturingBatchDocument
        Return RunDraft(connectionString, invoice, sheet, expectedSnapshot,
            Sub(connection, transaction) ResyncRawContributions(connection, transaction, invoice, sheet, assignedOutputLineID))
    End Function

    Public Shared Function ExecuteRawMutationDraft(connectionString As String,
        invoice As Long, sheet As Long,
        mutation As Action(Of SqlConnection, SqlTransaction),
        assignedOutputLineID As Long, expectedSnapshot As String) As VelratoManufacturingBatchDocument
        ' Rejects a null mutation before RunDraft is entered.
        If mutation Is Nothing Then Throw New ArgumentNullException(NameOf(mutation))
        Return RunDraft(connectionString, invoice, sheet, expectedSnapshot,
            Sub(connection, transaction) mutation(connection, transaction))
    End Function

    Public Shared Function ExecuteRawDraft(connectionString As String,
        invoice As Long, sheet As Long, statements As IEnumerable(Of String),
        assignedOutputLineID As Long, expectedSnapshot As String) As VelratoManufacturingBatchDocument
        If statements Is Nothing Then Throw New ArgumentNullException(NameOf(statements))
        ' Materialized once, so the blank-statement check and the execution walk the same
        ' sequence. A blank statement fails before any statement runs.
        Dim ordered = statements.ToArray()
        If ordered.Any(Function(sql) String.IsNullOrWhiteSpace(sql)) Then _
            Throw New ArgumentException("أمر تعديل خامة فارغ.")
        Return ExecuteRawMutationDraft(connectionString, invoice, sheet,
            Sub(connection, transaction)
                ' Statements run in the given order within the single draft transaction.
                For Each statement In ordered
                    Execute(connection, transaction, statement)
                Next
            End Sub, assignedOutputLineID, expectedSnapshot)
    End Function

    Public Shared Function InsertRawDraft(connectionString As String,
        invoice As Long, sheet As Long, values As IDictionary(Of String, Object),
        assignedOutputLineID As Long, expectedSnapshot As String) As VelratoManufacturingBatchDocument
        If values Is Nothing Then Throw New ArgumentNullException(NameOf(values))
        ' Copies into a case-insensitive dictionary so the caller's dictionary is left untouched,
        ' and any casing of IDNumber is removed. The fields set next override whatever the caller
        ' supplied.
        Dim source As New Dictionary(Of String, Object)(values, StringComparer.OrdinalIgnoreCase)
        source.Remove("IDNumber")
        source("FatoraID") = invoice
        source("DocumentType") = sheet
        source("IsEntajRow") = 0
        source("HideRow") = 0
        source("KmiaShra") = 0D
        ' Missing, Nothing or DBNull allocation values default to zero. A value the caller
        ' supplied is kept.
        If Not source.ContainsKey("CostAllocationPercent") OrElse
           source("CostAllocationPercent") Is Nothing OrElse
           source("CostAllocationPercent") Is DBNull.Value Then _
            source("CostAllocationPercent") = 0D
        If Not source.ContainsKey("ExpenseAllocated") OrElse
           source("ExpenseAllocated") Is Nothing OrElse
           source("ExpenseAllocated") Is DBNull.Value Then _
            source("ExpenseAllocated") = 0D
        Return ExecuteRawMutationDraft(connectionString, invoice, sheet,
            Sub(connection, transaction)
                InsertValues(connection, transaction, "TblFatoraHaraka", source, "IDNumber")
            End Sub, assignedOutputLineID, expectedSnapshot)
    End Function

End Class
