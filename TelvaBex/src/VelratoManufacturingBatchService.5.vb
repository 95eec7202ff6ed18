' Edits the outputs and raw-material contributions of one manufacturing batch document, identified
' by an invoice ID and sheet type, through a connection and transaction supplied by the caller.
' Most public methods follow one path: Load the document, ReadHeader where header defaults are
' needed, run EnsureMetadata and EnsureLegacyContributions, validate, write rows, and finish with
' RefreshDraftCosts in the document's allocation mode so draft costs match the new state. State is
' shared only through database rows keyed by FatoraID and DocumentType, so all calls in one
' operation must use the same tx. Failures are raised as exceptions, and no method here commits or
' rolls back.
Option Strict On

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq

Partial Public NotInheritable Class SilaManufacturingBatchService

    ''' <summary>
    ''' Adds a new output line and requires a non-null output whose OutputLineID is still zero. The
    ''' caller's object is copied, so the defaults and cleared costs set below never touch it;
    ''' RefreshDraftCosts computes the real costs at the end.
    ''' </summary>
    Public Shared Sub AddOutput(con As SqlConnection, tx As SqlTransaction, invoiceID As Long, sheetType As Long, output As SilaManufacturingBatchOutput, Optional storeID As Long = 0, Optional loadRecipe As Boolean = False)
                           If output Is Nothing OrElse output.OutputLineID <> 0 Then Throw New InvalidOperationException("هوية المنتج الجديد يجب أن تكون غير محفوظة.")
                           Dim document = Load(con, tx, invoiceID, sheetType, True)
                           Dim header = ReadHeader(con, tx, invoiceID, sheetType, True, True)
                           EnsureMetadata(con, tx, invoiceID, sheetType, document.AllocationMode, document.AnchorMovementID)
                           EnsureLegacyContributions(con, tx, invoiceID, sheetType, document.Outputs)
                           Dim copy = output.Copy()
                           ' The new line takes the document's relative-value setting only when
                           ' outputs already exist, so all lines agree. The first output keeps its
                           ' own setting, which PersistJointCostMode then records.
                           If document.Outputs.Count > 0 Then copy.UseRelativeValueAllocation = document.UseRelativeValueAllocation
                           PersistJointCostMode(con, tx, invoiceID, sheetType, New List(Of SilaManufacturingBatchOutput) From {copy})
                           ValidateOutput(con, tx, copy)
                           ' Nothing is passed as the stored version because a new line has none.
                           GuardOutputStorePermission(con, tx, sheetType, header, copy, Nothing)
                           If copy.CostCenterID = 0 Then copy.CostCenterID = Convert.ToInt64(N(header, "TreeCostID", 0D))
                           ' Places the line after the current last one. With sort orders 0 and 3
                           ' the new output gets 4, and an empty document starts at 0.
                           copy.SortOrder = If(document.Outputs.Count = 0, 0, document.Outputs.Max(Function(item) item.SortOrder) + 1)
                           ' Cost fields are derived rather than entered, so they are cleared
                           ' before the first save.
                           copy.InventoryCostTotal = 0D : copy.DirectMaterialCost = 0D : copy.ExpenseAllocated = 0D : copy.UnitCost = 0D
                           PersistOutput(con, tx, invoiceID, sheetType, copy, Convert.ToInt64(N(header, "CurrID", 0D)), N(header, "CurrSarf", 0D))
                           ' A non-positive storeID falls back to the header store.
                           ' LoadRecipeIntoDraft uses that store when loadRecipe is set.
                           If storeID <= 0 Then storeID = Convert.ToInt64(N(header, "StoreID", 0D))
                           If loadRecipe Then LoadRecipeIntoDraft(con, tx, invoiceID, sheetType, copy, storeID, header, True, False)
                           RefreshDraftCosts(con, tx, invoiceID, sheetType, document.AllocationMode)
    End Sub

    ''' <summary>
    ''' Updates an existing output. Unlike AddOutput, all validation runs before EnsureMetadata
    ''' writes anything, including the demand-capacity check and the untracked-movement guard.
    ''' </summary>
    Public Shared Sub UpdateOutput(con As SqlConnection, tx As SqlTransaction, invoiceID As Long, sheetType As Long, output As SilaManufacturingBatchOutput, Optional storeID As Long = 0, Optional incremental As Boolean = False)
                           Dim document = Load(con, tx, invoiceID, sheetType, True)
                           Dim header = ReadHeader(con, tx, invoiceID, sheetType, True, True)
                           ' Existence is checked against the loaded document, so an OutputLineID
                           ' from another document is rejected here.
                           If output Is Nothing OrElse Not document.Outputs.Any(Function(value) value.OutputLineID = output.OutputLineID) Then Throw New InvalidOperationException("المنتج غير موجود في المذكرة.")
                           Dim copy = output.Copy()
                           ValidateOutput(con, tx, copy)
                           ' The permission guard receives both the edited copy and the stored
                           ' version of the same line.
                           GuardOutputStorePermission(con, tx, sheetType, header, copy, document.Outputs.First(Function(value) value.OutputLineID = copy.OutputLineID))
                           ValidateDemandCapacity(con, tx, invoiceID, sheetType, copy)
                           GuardUntrackedMovement(con, tx, invoiceID, sheetType, copy.OutputLineID)
                           EnsureMetadata(con, tx, invoiceID, sheetType, document.AllocationMode, document.AnchorMovementID)
                           EnsureLegacyContributions(con, tx, invoiceID, sheetType, document.Outputs)
                           If copy.CostCenterID = 0 Then copy.CostCenterID = Convert.ToInt64(N(header, "TreeCostID", 0D))
                           PersistOutput(con, tx, invoiceID, sheetType, copy, Convert.ToInt64(N(header, "CurrID", 0D)), N(header, "CurrSarf", 0D))
                           If storeID <= 0 Then storeID = Convert.ToInt64(N(header, "StoreID", 0D))
                           ' The recipe is not reloaded. Instead, the existing recipe
                           ' contributions are rescaled for the edited output, and incremental is
                           ' passed through unchanged.
                           RescaleRecipeContributions(con, tx, invoiceID, sheetType, copy, storeID, header, incremental)
                           RefreshDraftCosts(con, tx, invoiceID, sheetType, document.AllocationMode)
    End Sub

    ''' <summary>
    ''' Removes one output after confirming that it belongs to the document.
    ''' </summary>
    Public Shared Sub DeleteOutput(con As SqlConnection, tx As SqlTransaction, invoiceID As Long, sheetType As Long, outputLineID As Long)
                           Dim document = Load(con, tx, invoiceID, sheetType, True)
                           If Not document.Outputs.Any(Function(output) output.OutputLineID = outputLineID) Then Throw New InvalidOperationException("المنتج غير موجود في المذكرة.")
                           EnsureMetadata(con, tx, invoiceID, sheetType, document.AllocationMode, document.AnchorMovementID)
                           EnsureLegacyContributions(con, tx, invoiceID, sheetType, document.Outputs)
                           DeleteOutputCore(con, tx, invoiceID, sheetType, outputLineID)
                           ' The document was loaded before the deletion, so Count > 1 means at
                           ' least one output remains. Deleting the last output skips the cost
                           ' refresh.
                           If document.Outputs.Count > 1 Then RefreshDraftCosts(con, tx, invoiceID, sheetType, document.AllocationMode)
    End Sub

    ''' <summary>
    ''' Replaces the document's whole contribution set with the submitted list. Matching IDs are
    ''' updated, zero IDs are inserted, and stored rows missing from the list are deleted.
    ''' </summary>
    Public Shared Sub SaveContributions(con As SqlConnection, tx As SqlTransaction, invoiceID As Long, sheetType As Long, contributions As IEnumerable(Of VelratoManufacturingBatchContribution))
                           Dim document = Load(con, tx, invoiceID, sheetType, True)
                           EnsureMetadata(con, tx, invoiceID, sheetType, document.AllocationMode, document.AnchorMovementID)
                           EnsureLegacyContributions(con, tx, invoiceID, sheetType, document.Outputs)
                           ' Clones the input so the flags and costs set below do not alter the
                           ' caller's objects.
                           Dim copy = contributions.Select(Function(part) CloneContribution(part)).ToList()
                           Dim raw = ReadRaw(con, tx, invoiceID, sheetType)
                           ValidateContributionIdentity(document.Outputs, raw, copy)
                           Dim existing = Query(con, tx, "SELECT * FROM dbo.TblManufacturingBatchContribution WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", invoiceID, "@sheet", sheetType)
                           Dim existingIds = New HashSet(Of Long)(existing.Rows.Cast(Of DataRow)().Select(Function(row) Convert.ToInt64(N(row, "ContributionID", 0D))))
                           ' Proceeds only if every positive ContributionID already belongs to
                           ' this document and none repeats. For IDs 5, 5 and 0, the distinct
                           ' count is 1 against 2 positive IDs, so the DBConcurrencyException
                           ' below is raised. Zero IDs are left out of both counts.
                           If Not copy.Any(Function(part) part.ContributionID > 0 AndAlso Not existingIds.Contains(part.ContributionID)) AndAlso copy.Where(Function(part) part.ContributionID > 0).Select(Function(part) part.ContributionID).Distinct().Count() = Enumerable.Count(copy, Function(part) part.ContributionID > 0) Then
                               Dim actual = New HashSet(Of Long)()
                               For Each part In copy
                                   Dim row = existing.Rows.Cast(Of DataRow)().FirstOrDefault(Function(value) Convert.ToInt64(N(value, "ContributionID", 0D)) = part.ContributionID)
                                   ' A part keeps its stored IsManual flag only when both its
                                   ' quantity and its output line are unchanged. Any edit, or no
                                   ' matching stored row, marks it manual.
                                   If row IsNot Nothing AndAlso N(row, "ActualBaseQuantity", 0D) = part.ActualBaseQuantity AndAlso Convert.ToInt64(N(row, "OutputLineID", 0D)) = part.OutputLineID Then
                                       part.IsManual = N(row, "IsManual", 0D) <> 0D
                                   Else
                                       part.IsManual = True
                                   End If
                                   ' ActualCost is zeroed because RefreshDraftCosts recalculates
                                   ' it.
                                   part.ActualCost = 0D
                                   If part.ContributionID = 0 Then InsertContribution(con, tx, invoiceID, sheetType, part) Else UpdateContribution(con, tx, invoiceID, sheetType, part)
                                   actual.Add(part.ContributionID)
                               Next
                               ' Stored rows whose IDs were not collected into actual are deleted.
                               For Each contributionID In existingIds.Where(Function(value) Not actual.Contains(value))
                                   Execute(con, tx, "DELETE dbo.TblManufacturingBatchContribution WHERE ContributionID=@id AND FatoraID=@invoice AND DocumentType=@sheet", "@id", contributionID, "@invoice", invoiceID, "@sheet", sheetType)
                               Next
                               ' Relative documents only check that the allocations on each raw
                               ' line stay within its Kmia; for example, 6 and 5 against a Kmia of
                               ' 10 throws. This check runs after the writes, while they are still
                               ' pending in tx.
                               If IsRelativeDocument(con, tx, invoiceID, sheetType) Then
                                   For Each rawRow As DataRow In ReadRaw(con, tx, invoiceID, sheetType).Rows
                                       Dim rawLineID = Convert.ToInt64(N(rawRow, "IDNumber", 0D))
                                       If copy.Where(Function(part) part.RawLineID = rawLineID).Sum(Function(part) part.ActualBaseQuantity) > N(rawRow, "Kmia", 0D) Then Throw New InvalidOperationException("تخصيص الخام يتجاوز كميته؛ عدّل كمية الخام أولاً.")
                                   Next
                               Else
                                   ' Every raw line referenced before or after the save has its
                                   ' physical data rebuilt. This includes a line that lost all of
                                   ' its contributions.
                                   For Each rawLineID In existing.Rows.Cast(Of DataRow)().Select(Function(row) Convert.ToInt64(N(row, "RawLineID", 0D))).Concat(copy.Select(Function(part) part.RawLineID)).Distinct()
                                       RebuildRawPhysical(con, tx, invoiceID, sheetType, rawLineID)
                                   Next
                                   ' Runs PreviewCosts over freshly read raw rows with zero
                                   ' expense and ByValue allocation. Its result is not used here.
                                   PreviewCosts(document.Outputs, ReadRaw(con, tx, invoiceID, sheetType), copy, 0D, SilaInvoiceExpenseAllocationMode.ByValue, True)
                               End If
                           Else
                               Throw New DBConcurrencyException("هوية أحد تخصيصات الخام لا تخص المذكرة أو مكررة.")
                           End If
                           RefreshDraftCosts(con, tx, invoiceID, sheetType, document.AllocationMode)
    End Sub

    ''' <summary>
    ''' Adds one manual contribution of baseQuantity from a raw line to an output.
    ''' </summary>
    Public Shared Sub AddRawContribution(con As SqlConnection, tx As SqlTransaction, invoiceID As Long, sheetType As Long, outputLineID As Long, rawLineID As Long, baseQuantity As Decimal)
                           Dim document = Load(con, tx, invoiceID, sheetType, True)
                           If Not document.Outputs.Any(Function(output) output.OutputLineID = outputLineID) Then Throw New InvalidOperationException("المنتج غير موجود في المذكرة.")
                           EnsureMetadata(con, tx, invoiceID, sheetType, document.AllocationMode, document.AnchorMovementID)
                           EnsureLegacyContributions(con, tx, invoiceID, sheetType, document.Outputs)
                           Dim raw = ReadRaw(con, tx, invoiceID, sheetType).Select("IDNumber=" & rawLineID.ToString(Globalization.CultureInfo.InvariantCulture))
                           ' Requires exactly one raw row with that IDNumber and a positive
                           ' quantity that Money rounding leaves unchanged. A quantity with more
                           ' decimals than Money keeps is rejected.
                           If raw.Length <> 1 OrElse baseQuantity <= 0D OrElse Money(baseQuantity) <> baseQuantity Then Throw New InvalidOperationException("هوية أو كمية تخصيص الخام غير صالحة.")
                           Dim row = raw(0)
                           ' The stored total plus the new quantity must stay within the raw
                           ' line's Kmia. With a Kmia of 10 and 7 already allocated, adding 4
                           ' gives 11 and throws.
                           If CDec(Scalar(con, tx, "SELECT ISNULL(SUM(ActualBaseQuantity),0) FROM dbo.TblManufacturingBatchContribution WHERE FatoraID=@invoice AND DocumentType=@sheet AND RawLineID=@raw", "@invoice", invoiceID, "@sheet", sheetType, "@raw", rawLineID)) + baseQuantity > N(row, "Kmia", 0D) Then Throw New InvalidOperationException("تخصيص الخام يتجاوز كميته؛ عدّل تخصيصات المنتجات معاً.")
                           ' Planned and actual quantities start equal. Item, unit, unit factor
                           ' (default 1), store and SlahiaDate are copied from the raw row.
                           InsertContribution(con, tx, invoiceID, sheetType, New VelratoManufacturingBatchContribution With {.OutputLineID = outputLineID, .RawLineID = rawLineID, .RawItemID = Convert.ToInt64(N(row, "ItemID", 0D)), .RawUnitID = Convert.ToInt64(N(row, "UnitID", 0D)), .RawUnitFactor = N(row, "UnitKmia", 1D), .RawStoreID = Convert.ToInt64(N(row, "StoreID", 0D)), .SlahiaDate = D(row, "SlahiaDate"), .PlannedBaseQuantity = baseQuantity, .ActualBaseQuantity = baseQuantity, .IsManual = True})
                           RefreshDraftCosts(con, tx, invoiceID, sheetType, document.AllocationMode)
    End Sub

    ''' <summary>
    ''' Resyncs first, then loads the document only to read its allocation mode for the refresh. No
    ''' metadata or legacy step runs here.
    ''' </summary>
    Public Shared Sub ResyncRawContributionsAndCosts(con As SqlConnection, tx As SqlTransaction, invoiceID As Long, sheetType As Long, rawLineID As Long)
                           ResyncRawContributions(con, tx, invoiceID, sheetType, rawLineID)
                           Dim document = Load(con, tx, invoiceID, sheetType, True)
                           RefreshDraftCosts(con, tx, invoiceID, sheetType, document.AllocationMode)
    End Sub

    ''' <summary>
    ''' Runs a caller mutation on raw inputs inside the same connection and transaction. A snapshot
    ''' from ReadTrackedRawMutationIdentity is taken before the mutation and checked by
    ''' GuardTrackedRawMutationIdentity after it, before contributions are resynced and costs
    ''' refreshed.
    ''' </summary>
    Public Shared Sub MutateTrackedRawInputs(con As SqlConnection, tx As SqlTransaction, invoiceID As Long, sheetType As Long, rawLineID As Long, mutate As Action(Of SqlConnection, SqlTransaction))
                           Dim document = Load(con, tx, invoiceID, sheetType, True)
                           EnsureMetadata(con, tx, invoiceID, sheetType, document.AllocationMode, document.AnchorMovementID)
                           EnsureLegacyContributions(con, tx, invoiceID, sheetType, document.Outputs)
                           Dim guard = ReadTrackedRawMutationIdentity(con, tx, invoiceID, sheetType)
                           mutate(con, tx)
                           GuardTrackedRawMutationIdentity(con, tx, invoiceID, sheetType, guard)
                           ResyncRawContributions(con, tx, invoiceID, sheetType, rawLineID)
                           RefreshDraftCosts(con, tx, invoiceID, sheetType, document.AllocationMode)
    End Sub

    ''' <summary>
    ''' Runs each SQL text in the given order, with no parameters.
    ''' </summary>
    Private Shared Sub ExecuteStatements(con As SqlConnection, tx As SqlTransaction, ParamArray statements() As String)
                           For Each statement In statements : Execute(con, tx, statement) : Next
    End Sub

    ''' <summary>
    ''' Inserts one row into TblFatoraHaraka from the column-to-value dictionary, passing IDNumber
    ''' as the column name that InsertValues receives.
    ''' </summary>
    Private Shared Sub InsertMovementValues(con As SqlConnection, tx As SqlTransaction, values As Dictionary(Of String, Object))
                           InsertValues(con, tx, "TblFatoraHaraka", values, "IDNumber")
    End Sub

End Class
