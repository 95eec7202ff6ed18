' Guards and persistence steps for saving a manufacturing batch, all run on a caller-supplied
' connection and transaction. The guards lock and check rows before changes: booked demand against
' output quantity, tracked movement lines, the output store permission, and a snapshot of tracked
' raw lines that is compared again after the writes. The persistence steps then write the batch
' header, each output's movement row and TblManufacturingBatchOutput row, optional joint-cost
' columns, and contribution rows that tie raw lines to outputs. The joint-cost steps first check
' that their columns exist, and each of their UPDATEs aborts unless exactly one row matches.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaManufacturingBatchService
    ''' <summary>
    ''' Returns at once for an output with no saved line, since no demand link can point to it yet.
    ''' The sum of non-deleted linked quantities is read under UPDLOCK,HOLDLOCK, so other
    ''' transactions cannot add links before commit. Example: booked 30, BaseQuantity 25 throws;
    ''' BaseQuantity 30 passes.
    ''' </summary>
    Private Shared Sub ValidateDemandCapacity(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, output As SilaManufacturingBatchOutput)
        If output.OutputLineID <= 0 Then Return
        Dim booked As Decimal = Convert.ToDecimal(Scalar(con, tx, "SELECT ISNULL(SUM(Quantity),0) FROM dbo.TblManufacturingDemandLink WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet AND OutputLineID=@line AND Del=0", "@invoice", invoice, "@sheet", sheet, "@line", output.OutputLineID), Globalization.CultureInfo.InvariantCulture)
        If output.BaseQuantity < booked Then Throw New InvalidOperationException("كمية المنتج أقل من المبيعات المحجوزة له؛ حرر ربط المبيعات قبل تقليل الكمية.")
    End Sub
    ''' <summary>
    ''' Builds SQL text that is true only for a line with no barcode id or text, Alhozma empty or
    ''' '0', zero or null Aladad, Altol, Alard and Alertefa, and no TblSerialNumber row. aliasName
    ''' is pasted into the SQL, so callers pass a fixed alias. Callers wrap it in NOT(...) to select
    ''' tracked lines.
    ''' </summary>
    Private Shared Function UntrackedPredicate(aliasName As String) As String
        Return "ISNULL(" & aliasName & ".CysarexBarcodeID,0)=0 AND ISNULL(" & aliasName & ".CysarexBarcode,N'')=N'' AND ISNULL(" & aliasName & ".Alhozma,N'') IN(N'',N'0') AND ISNULL(" & aliasName & ".Aladad,0)=0 AND ISNULL(" & aliasName & ".Altol,0)=0 AND ISNULL(" & aliasName & ".Alard,0)=0 AND ISNULL(" & aliasName & ".Alertefa,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblSerialNumber sn WHERE sn.ItemIDNumber=" & aliasName & ".IDNumber)"
    End Function
    ''' <summary>
    ''' Throws only when the given movement exists in this document and is tracked; a missing
    ''' movement counts zero and passes.
    ''' </summary>
    Private Shared Sub GuardUntrackedMovement(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, movement As Long)
        If Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka h WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND h.IDNumber=@movement AND NOT(" & UntrackedPredicate("h") & ")", "@invoice", invoice, "@sheet", sheet, "@movement", movement)) > 0 Then Throw New InvalidOperationException("السطر مرتبط بأبعاد أو باركود أو أرقام تسلسلية؛ عدّل بيانات تتبعه من مسارها المعتمد قبل تغيير كميته أو إعادة القالب أو حذفه.")
    End Sub
    ''' <summary>
    ''' Keeping a positive store equal to the default or saved one needs no permission, and user
    ''' number 0 passes every case. Otherwise the user row must have a non-null ChangeStore column
    ''' before the evaluator is asked. Example: saved 3, requested 3 gives true; requested 0 never
    ''' takes the first path.
    ''' </summary>
    Public Shared Function CanUseOutputStore(defaultOrSavedStore As Long, requestedStore As Long) As Boolean
        If requestedStore > 0 AndAlso defaultOrSavedStore = requestedStore Then Return True
        If VelratoWorkspaceAuthorizationService.CurrentUserNumber() = 0 Then Return True
        Dim dr = SilaExecutionUserContext.Current.UserDr
        If dr Is Nothing OrElse dr.Table Is Nothing OrElse Not dr.Table.Columns.Contains("ChangeStore") OrElse dr.IsNull("ChangeStore") Then Return False
        Return SilaPermissionEvaluator.CanExecuteLegacyField("ChangeStore", False)
    End Function
    ''' <summary>
    ''' The baseline store is the output's saved store when editing. For a new output it is the
    ''' sheet's FatoraEntajStoreID.
    ''' </summary>
    Private Shared Sub GuardOutputStorePermission(con As SqlConnection, tx As SqlTransaction, sheet As Long, header As DataRow, output As SilaManufacturingBatchOutput, previous As SilaManufacturingBatchOutput)
        Dim defaultOrSaved As Long
        If previous IsNot Nothing Then
            defaultOrSaved = previous.StoreID
        Else
            Dim stored = Scalar(con, tx, "SELECT ISNULL(FatoraEntajStoreID,0) FROM dbo.TblSheet WHERE SheetID=@sheet", "@sheet", sheet)
            defaultOrSaved = If(stored Is Nothing OrElse stored Is DBNull.Value, 0L, Convert.ToInt64(stored))
            ' A missing or non-positive sheet default falls back to the header's StoreID.
            If defaultOrSaved <= 0 Then defaultOrSaved = CLng(N(header, "StoreID", 0D))
        End If
        If Not CanUseOutputStore(defaultOrSaved, output.StoreID) Then Throw New UnauthorizedAccessException("تغيير مخزن المنتج يحتاج صلاحية تغيير المخزن؛ استخدم المخزن الافتراضي للدفتر أو أبقِ مخزن المنتج المحفوظ.")
    End Sub
    ''' <summary>
    ''' Takes a snapshot of tracked raw lines only (IsEntajRow&lt;&gt;1), ordered by IDNumber and
    ''' locked with UPDLOCK,HOLDLOCK so they stay fixed for the transaction.
    ''' GuardTrackedRawMutationIdentity later compares the lines against this snapshot.
    ''' </summary>
    Private Shared Function ReadTrackedRawMutationIdentity(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As DataTable
        Return Query(con, tx, "SELECT h.IDNumber,h.ItemID,h.UnitID,h.UnitKmia,h.FatoraKmia,h.Kmia,h.KmiaShra,h.KmiaPay,h.StoreID,h.SlahiaDate,h.IsEntajRow,h.HideRow FROM dbo.TblFatoraHaraka h WITH(UPDLOCK,HOLDLOCK) WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.IsEntajRow,0)<>1 AND NOT(" & UntrackedPredicate("h") & ") ORDER BY h.IDNumber", "@invoice", invoice, "@sheet", sheet)
    End Function
    ''' <summary>
    ''' Re-reads each snapshot row after the caller's edits and throws if any tracked raw line was
    ''' removed or had an identity column changed. Both queries select the same column list, so the
    ''' column-by-column comparison lines up.
    ''' </summary>
    Private Shared Sub GuardTrackedRawMutationIdentity(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, trackedRaw As DataTable)
        For Each raw As DataRow In trackedRaw.Rows
            Dim current = Query(con, tx, "SELECT IDNumber,ItemID,UnitID,UnitKmia,FatoraKmia,Kmia,KmiaShra,KmiaPay,StoreID,SlahiaDate,IsEntajRow,HideRow FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND IDNumber=@line", "@invoice", invoice, "@sheet", sheet, "@line", Convert.ToInt64(N(raw, "IDNumber", 0D)))
            ' A count other than one means the line was deleted or no longer matches this
            ' document.
            Dim changed As Boolean = current.Rows.Count <> 1
            If Not changed Then
                For Each column As DataColumn In trackedRaw.Columns
                    ' Object.Equals compares the boxed values, so DBNull matches DBNull and any
                    ' changed value flags the line.
                    If Not Object.Equals(raw(column.ColumnName), current.Rows(0)(column.ColumnName)) Then changed = True : Exit For
                Next
            End If
            If changed Then Throw New InvalidOperationException("الخامة مرتبطة بأبعاد أو باركود أو أرقام تسلسلية؛ عدّل بيانات تتبعها من مسارها المعتمد قبل حذفها أو تغيير صنفها أو وحدتها أو كميتها أو مخزنها.")
        Next
    End Sub
    ''' <summary>
    ''' The join requires a TblTree row for the store's account that is not deleted. A missing
    ''' store, a deleted account or a non-positive id all throw rather than return 0.
    ''' </summary>
    Private Shared Function StoreAccount(con As SqlConnection, tx As SqlTransaction, store As Long) As Long
        Dim account = Scalar(con, tx, "SELECT s.StoreTreeID FROM dbo.TblStore s JOIN dbo.TblTree t ON t.TreeID=s.StoreTreeID WHERE s.StoreID=@store AND ISNULL(t.Del,0)<>1", "@store", store)
        If account Is Nothing OrElse account Is DBNull.Value OrElse Convert.ToInt64(account) <= 0 Then Throw New InvalidOperationException("المخزن غير مرتبط بحساب مالي صالح.")
        Return Convert.ToInt64(account)
    End Function

    ''' <summary>
    ''' Overload that opens its own connection and runs the check with no transaction.
    ''' </summary>
    Public Shared Function JointCostSchemaAvailable(connectionString As String) As Boolean
        Using con As New SqlConnection(connectionString) : con.Open() : Return JointCostSchemaAvailable(con, Nothing) : End Using
    End Function

    ''' <summary>
    ''' Prefers the stored UnitSar for this item and unit when it is positive, rounded to six
    ''' decimals. Otherwise it estimates the price from TblTarkeba rows whose MontajID is the item.
    ''' </summary>
    Public Shared Function ReadEstimatedUnitPrice(connectionString As String, itemID As Long, unitID As Long) As Decimal?
        Using con As New SqlConnection(connectionString)
            con.Open()
            Dim stored = Scalar(con, Nothing, "SELECT TOP(1) UnitSar FROM dbo.TblUnity WHERE ItemID=@item AND UnitID=@unit", "@item", itemID, "@unit", unitID)
            If stored IsNot Nothing AndAlso stored IsNot DBNull.Value Then
                Dim storedPrice As Decimal = Decimal.Round(Convert.ToDecimal(stored, Globalization.CultureInfo.InvariantCulture), 6, MidpointRounding.AwayFromZero)
                If storedPrice > 0D Then Return storedPrice
            End If
            ' Each raw row adds EnterKmia × UnitKmia × ItemCost / MontajKmia, and the sum is
            ' scaled by the requested unit's UnitKmia, all in float. Example: 2 × 1 × 5 / 4 = 2.5
            ' per base unit; a unit with UnitKmia 12 gives 30. Rows with zero MontajKmia, deleted
            ' items or stopped items are left out.
            Dim montaj = Scalar(con, Nothing, "SELECT SUM(CAST(r.EnterKmia AS float)*CAST(u.UnitKmia AS float)*CAST(ISNULL(i.ItemCost,0) AS float)/CAST(r.MontajKmia AS float))*(SELECT TOP(1) CAST(o.UnitKmia AS float) FROM dbo.TblUnity o WHERE o.ItemID=@item AND o.UnitID=@unit) FROM dbo.TblTarkeba r JOIN dbo.TblUnity u ON u.UnitID=r.UnitID AND u.ItemID=r.ItemID JOIN dbo.TblItem i ON i.ItemID=r.ItemID WHERE r.MontajID=@item AND ISNULL(r.MontajKmia,0)>0 AND ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemStopHaraka,0)<>1", "@item", itemID, "@unit", unitID)
            ' A null result means no qualifying recipe rows, or no unit row for the requested
            ' unit.
            If montaj Is Nothing OrElse montaj Is DBNull.Value Then Return Nothing
            Dim raw As Double = Convert.ToDouble(montaj, Globalization.CultureInfo.InvariantCulture)
            ' Rejects non-finite, non-positive and very large results before CDec, keeping the
            ' conversion within Decimal's range.
            If Double.IsNaN(raw) OrElse Double.IsInfinity(raw) OrElse raw <= 0R OrElse raw > 1000000000000000.0R Then Return Nothing
            Return Decimal.Round(CDec(raw), 6, MidpointRounding.AwayFromZero)
        End Using
    End Function

    ''' <summary>
    ''' Returns true only when all three joint-cost columns exist. Callers then either skip
    ''' joint-cost writes or refuse when such data is present.
    ''' </summary>
    Public Shared Function JointCostSchemaAvailable(con As SqlConnection, tx As SqlTransaction) As Boolean
        Return Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblManufacturingBatch',N'RelativeValueAllocation') IS NOT NULL AND COL_LENGTH(N'dbo.TblManufacturingBatchOutput',N'EstimatedUnitPrice') IS NOT NULL AND COL_LENGTH(N'dbo.TblManufacturingBatchOutput',N'SharedMaterialCost') IS NOT NULL THEN 1 ELSE 0 END")) = 1
    End Function

    ''' <summary>
    ''' False when the columns are absent, when the document has no batch row, or when the flag is
    ''' null.
    ''' </summary>
    Public Shared Function IsRelativeDocument(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As Boolean
        If Not JointCostSchemaAvailable(con, tx) Then Return False
        Dim value = Scalar(con, tx, "SELECT RelativeValueAllocation FROM dbo.TblManufacturingBatch WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", invoice, "@sheet", sheet)
        Return value IsNot Nothing AndAlso value IsNot DBNull.Value AndAlso Convert.ToBoolean(value)
    End Function

    ''' <summary>
    ''' Needs at least one output, each with a non-negative price, and a positive total of Quantity
    ''' × price. Example: outputs 10×0 and 5×2 total 10, so the result is true; all-zero prices give
    ''' false.
    ''' </summary>
    Public Shared Function JointPricesComplete(outputs As IEnumerable(Of SilaManufacturingBatchOutput)) As Boolean
        Dim rows = outputs.ToList()
        If rows.Count = 0 OrElse rows.Any(Function(output) Not output.EstimatedUnitPrice.HasValue OrElse output.EstimatedUnitPrice.Value < 0D) Then Return False
        Return rows.Sum(Function(output) output.Quantity * output.EstimatedUnitPrice.Value) > 0D
    End Function

    ''' <summary>
    ''' All outputs must share one allocation mode; an empty list counts as non-relative. Without
    ''' the schema, non-relative mode returns quietly and relative mode throws.
    ''' </summary>
    Private Shared Sub PersistJointCostMode(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, outputs As IList(Of SilaManufacturingBatchOutput))
        Dim relative As Boolean = outputs.Any(Function(output) output.UseRelativeValueAllocation)
        If relative AndAlso outputs.Any(Function(output) Not output.UseRelativeValueAllocation) Then Throw New InvalidOperationException("اختر أسلوب توزيع واحدًا لكل منتجات المذكرة.")
        If Not JointCostSchemaAvailable(con, tx) Then
            If relative Then Throw New InvalidOperationException("أعد تسجيل الدخول لإتاحة توزيع تكلفة التصنيع بالقيمة النسبية.")
            Return
        End If
        ' The one-row check aborts the transaction with 51071 if the batch header is missing, so
        ' EnsureMetadata must have run first.
        Execute(con, tx, "UPDATE dbo.TblManufacturingBatch SET RelativeValueAllocation=@relative WHERE FatoraID=@invoice AND DocumentType=@sheet; IF @@ROWCOUNT<>1 THROW 51071,N'تغيرت مذكرة التصنيع قبل حفظ أسلوب التوزيع.',1;", "@relative", relative, "@invoice", invoice, "@sheet", sheet)
    End Sub

    Private Shared Sub PersistJointOutput(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, output As SilaManufacturingBatchOutput)
        If Not JointCostSchemaAvailable(con, tx) Then
            ' Without the schema, saving is allowed only when there is no relative mode and no
            ' shared cost to store.
            If output.UseRelativeValueAllocation OrElse output.SharedMaterialCost <> 0D Then Throw New InvalidOperationException("أعد تسجيل الدخول لإكمال تحديث بيانات تكلفة التصنيع.")
            Return
        End If
        ' Prices must have at most six decimals: 1.2345678 rounds to 1.234568, which differs, so
        ' it throws.
        If output.EstimatedUnitPrice.HasValue AndAlso (output.EstimatedUnitPrice.Value < 0D OrElse Decimal.Round(output.EstimatedUnitPrice.Value, 6, MidpointRounding.AwayFromZero) <> output.EstimatedUnitPrice.Value) Then Throw New InvalidOperationException("أدخل سعرًا تقديريًا غير سالب بحد أقصى ست خانات عشرية.")
        ' SharedMaterialCost is stored only in relative mode and is zeroed otherwise. The one-row
        ' check depends on PersistOutput having just written this output row.
        Execute(con, tx, "UPDATE dbo.TblManufacturingBatchOutput SET EstimatedUnitPrice=@price,SharedMaterialCost=@shared WHERE OutputLineID=@line AND FatoraID=@invoice AND DocumentType=@sheet; IF @@ROWCOUNT<>1 THROW 51071,N'تغير منتج المذكرة قبل حفظ التكلفة.',1;", "@price", If(output.EstimatedUnitPrice.HasValue, CObj(output.EstimatedUnitPrice.Value), DBNull.Value), "@shared", If(output.UseRelativeValueAllocation, output.SharedMaterialCost, 0D), "@line", output.OutputLineID, "@invoice", invoice, "@sheet", sheet)
    End Sub

    ''' <summary>
    ''' Validates the mode, then upserts the header under UPDLOCK,HOLDLOCK so two callers cannot
    ''' both insert it. Version is set to 1 only on insert. The TblFatora row is also stamped with
    ''' batch version 1 and the mode. A null anchor is stored as DBNull.
    ''' </summary>
    Private Shared Sub EnsureMetadata(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, mode As SilaInvoiceExpenseAllocationMode, anchor As Long?)
        If Not [Enum].IsDefined(GetType(SilaInvoiceExpenseAllocationMode), mode) Then Throw New ArgumentOutOfRangeException(NameOf(mode))
        Execute(con, tx, "IF NOT EXISTS(SELECT 1 FROM dbo.TblManufacturingBatch WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet) INSERT dbo.TblManufacturingBatch(FatoraID,DocumentType,Version,AllocationMode,AnchorMovementID) VALUES(@invoice,@sheet,1,@mode,@anchor); ELSE UPDATE dbo.TblManufacturingBatch SET AllocationMode=@mode,AnchorMovementID=@anchor WHERE FatoraID=@invoice AND DocumentType=@sheet; UPDATE dbo.TblFatora SET ManufacturingBatchVersion=1,ExpenseAllocationMode=@mode WHERE FatoraID=@invoice AND DocumentType=@sheet;", "@invoice", invoice, "@sheet", sheet, "@mode", CInt(mode), "@anchor", If(anchor.HasValue, CObj(anchor.Value), DBNull.Value))
    End Sub

    ''' <summary>
    ''' Writes the output as a hidden production movement (HideRow=1, IsEntajRow=1) with Kmia and
    ''' KmiaShra both set to BaseQuantity and KmiaPay 0. Quantity, BaseQuantity and rate are
    ''' divisors here, so a zero makes the Decimal division throw. Example: total 1200, rate 4,
    ''' Quantity 10 gives Sar 120, CurrSar 30 and Sum 300 before UnitCost and Money are applied.
    ''' </summary>
    Private Shared Sub PersistOutput(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, output As SilaManufacturingBatchOutput, currency As Long, rate As Decimal)
        Dim row As New Dictionary(Of String, Object) From {
            {"FatoraID", invoice}, {"DocumentType", sheet}, {"ItemID", output.ItemID}, {"ItemName", output.ItemName}, {"UnitID", output.UnitID}, {"UnitKmia", output.UnitFactor}, {"FatoraKmia", output.Quantity}, {"Kmia", output.BaseQuantity}, {"KmiaShra", output.BaseQuantity}, {"KmiaPay", 0D}, {"StoreID", output.StoreID}, {"TreeCostID", output.CostCenterID}, {"CurrID", currency}, {"CurrSarf", rate},
            {"SlahiaDate", If(output.SlahiaDate.HasValue, CObj(output.SlahiaDate.Value.Date), DBNull.Value)}, {"CurrSar", UnitCost(output.InventoryCostTotal / rate / output.Quantity)}, {"Sar", UnitCost(output.InventoryCostTotal / output.Quantity)}, {"Sum", Money(output.InventoryCostTotal / rate)}, {"ItemCost", output.UnitCost},
            {"InventoryCostTotal", output.InventoryCostTotal}, {"CostBeforeExpenses", UnitCost(output.MaterialCost / output.BaseQuantity)}, {"ExpenseAllocated", output.ExpenseAllocated}, {"CostAllocationPercent", output.OverheadPercent},
            {"ManualExpenseAllocation", If(output.ManualOverheadAmount.HasValue, CObj(Money(output.ManualOverheadAmount.Value)), DBNull.Value)}, {"MaxUnitKmia", Money(output.BaseQuantity / MaxFactor(con, tx, output.ItemID))}, {"HideRow", 1}, {"IsEntajRow", 1}
        }
        ' A new output gets the inserted IDNumber written back onto the object, and the following
        ' steps use that id.
        If output.OutputLineID = 0 Then output.OutputLineID = InsertValues(con, tx, "TblFatoraHaraka", row, "IDNumber") Else UpdateMovement(con, tx, invoice, sheet, output.OutputLineID, row, True)
        ' Throws if this line id already belongs to another batch. Otherwise it inserts the row or
        ' updates it in place, resetting Del to 0 so a removed output comes back.
        Execute(con, tx, "IF EXISTS(SELECT 1 FROM dbo.TblManufacturingBatchOutput WHERE OutputLineID=@line AND (FatoraID<>@invoice OR DocumentType<>@sheet)) THROW 51071,N'هوية المنتج تخص مذكرة أخرى.',1; IF NOT EXISTS(SELECT 1 FROM dbo.TblManufacturingBatchOutput WHERE OutputLineID=@line) INSERT dbo.TblManufacturingBatchOutput(OutputLineID,FatoraID,DocumentType,SortOrder,OverheadPercent,ManualOverheadAmount,RecipeLoaded,DirectMaterialCost,Del) VALUES(@line,@invoice,@sheet,@sort,@percent,@manual,@recipe,@cost,0); ELSE UPDATE dbo.TblManufacturingBatchOutput SET SortOrder=@sort,OverheadPercent=@percent,ManualOverheadAmount=@manual,RecipeLoaded=@recipe,DirectMaterialCost=@cost,Del=0 WHERE OutputLineID=@line AND FatoraID=@invoice AND DocumentType=@sheet;", "@line", output.OutputLineID, "@invoice", invoice, "@sheet", sheet, "@sort", output.SortOrder, "@percent", output.OverheadPercent, "@manual", If(output.ManualOverheadAmount.HasValue, CObj(Money(output.ManualOverheadAmount.Value)), DBNull.Value), "@recipe", output.RecipeLoaded, "@cost", output.DirectMaterialCost)
        ' Joint-cost fields are written last because their UPDATE needs the row created above.
        PersistJointOutput(con, tx, invoice, sheet, output)
    End Sub

    ''' <summary>
    ''' Adds a bare output row (RecipeLoaded 0, cost 0) only where none exists and leaves existing
    ''' rows untouched. For a single-output, non-relative document, each raw line without a
    ''' contribution gets a manual one for its full Kmia, both planned and actual. With several
    ''' outputs, no raw line is assigned here.
    ''' </summary>
    Private Shared Sub EnsureLegacyContributions(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, outputs As List(Of SilaManufacturingBatchOutput))
        For Each output In outputs
            Execute(con, tx, "IF NOT EXISTS(SELECT 1 FROM dbo.TblManufacturingBatchOutput WHERE OutputLineID=@line) INSERT dbo.TblManufacturingBatchOutput(OutputLineID,FatoraID,DocumentType,SortOrder,OverheadPercent,ManualOverheadAmount,RecipeLoaded,DirectMaterialCost) VALUES(@line,@invoice,@sheet,@sort,@percent,@manual,0,0)",
                    "@line", output.OutputLineID, "@invoice", invoice, "@sheet", sheet, "@sort", output.SortOrder, "@percent", output.OverheadPercent,
                    "@manual", If(output.ManualOverheadAmount.HasValue, CObj(output.ManualOverheadAmount.Value), DBNull.Value))
        Next
        If outputs.Count = 1 AndAlso Not IsRelativeDocument(con, tx, invoice, sheet) Then
            For Each raw As DataRow In ReadRaw(con, tx, invoice, sheet).Rows
                Dim rawID As Long = CLng(N(raw, "IDNumber", 0D))
                If Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblManufacturingBatchContribution WHERE FatoraID=@invoice AND DocumentType=@sheet AND RawLineID=@raw", "@invoice", invoice, "@sheet", sheet, "@raw", rawID)) = 0 Then
                    InsertContribution(con, tx, invoice, sheet, New VelratoManufacturingBatchContribution With {.OutputLineID = outputs(0).OutputLineID, .RawLineID = rawID, .RawItemID = CLng(N(raw, "ItemID", 0D)), .RawUnitID = CLng(N(raw, "UnitID", 0D)), .RawUnitFactor = N(raw, "UnitKmia", 1D), .RawStoreID = CLng(N(raw, "StoreID", 0D)), .SlahiaDate = D(raw, "SlahiaDate"), .PlannedBaseQuantity = N(raw, "Kmia", 0D), .ActualBaseQuantity = N(raw, "Kmia", 0D), .IsManual = True})
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' RowVersion is cast straight to Byte(), so the row must carry a non-null RowVersion.
    ''' </summary>
    Private Shared Function ReadContribution(row As DataRow) As VelratoManufacturingBatchContribution
        Return New VelratoManufacturingBatchContribution With {.ContributionID = CLng(N(row, "ContributionID", 0D)), .OutputLineID = CLng(N(row, "OutputLineID", 0D)), .RawLineID = CLng(N(row, "RawLineID", 0D)), .RecipeLineID = NL(row, "RecipeLineID"), .RawItemID = CLng(N(row, "RawItemID", 0D)), .RawUnitID = CLng(N(row, "RawUnitID", 0D)), .RawUnitFactor = N(row, "RawUnitFactor", 0D), .RawStoreID = CLng(N(row, "RawStoreID", 0D)), .SlahiaDate = D(row, "SlahiaDate"), .RecipeOutputBaseQuantity = N(row, "RecipeOutputBaseQuantity", 0D), .RecipeRawQuantity = N(row, "RecipeRawQuantity", 0D), .PlannedBaseQuantity = N(row, "PlannedBaseQuantity", 0D), .ActualBaseQuantity = N(row, "ActualBaseQuantity", 0D), .ActualCost = N(row, "ActualCost", 0D), .IsManual = N(row, "IsManual", 0D) <> 0D, .RowVersion = DirectCast(row("RowVersion"), Byte())}
    End Function
    ''' <summary>
    ''' The RowVersion array is cloned, so changing the copy's bytes leaves the source unchanged.
    ''' </summary>
    Private Shared Function CloneContribution(source As VelratoManufacturingBatchContribution) As VelratoManufacturingBatchContribution
        Return New VelratoManufacturingBatchContribution With {.ContributionID = source.ContributionID, .OutputLineID = source.OutputLineID, .RawLineID = source.RawLineID, .RecipeLineID = source.RecipeLineID, .RawItemID = source.RawItemID, .RawUnitID = source.RawUnitID, .RawUnitFactor = source.RawUnitFactor, .RawStoreID = source.RawStoreID, .SlahiaDate = source.SlahiaDate, .RecipeOutputBaseQuantity = source.RecipeOutputBaseQuantity, .RecipeRawQuantity = source.RecipeRawQuantity, .PlannedBaseQuantity = source.PlannedBaseQuantity, .ActualBaseQuantity = source.ActualBaseQuantity, .ActualCost = source.ActualCost, .IsManual = source.IsManual, .RowVersion = If(source.RowVersion Is Nothing, Nothing, DirectCast(source.RowVersion.Clone(), Byte()))}
    End Function
    ''' <summary>
    ''' Adds the document keys to the mapped values, inserts the row and writes the new
    ''' ContributionID back into part.
    ''' </summary>
    Private Shared Sub InsertContribution(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, part As VelratoManufacturingBatchContribution)
        Dim row = ContributionValues(part) : row("FatoraID") = invoice : row("DocumentType") = sheet : part.ContributionID = InsertValues(con, tx, "TblManufacturingBatchContribution", row, "ContributionID")
    End Sub
    ''' <summary>
    ''' ContributionID, the document keys and RowVersion are left out; insert callers add the keys.
    ''' Null optional values become DBNull, and SlahiaDate keeps only its date part.
    ''' </summary>
    Private Shared Function ContributionValues(part As VelratoManufacturingBatchContribution) As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object) From {{"OutputLineID", part.OutputLineID}, {"RawLineID", part.RawLineID}, {"RecipeLineID", If(part.RecipeLineID.HasValue, CObj(part.RecipeLineID.Value), DBNull.Value)}, {"RawItemID", part.RawItemID}, {"RawUnitID", part.RawUnitID}, {"RawUnitFactor", part.RawUnitFactor}, {"RawStoreID", part.RawStoreID}, {"SlahiaDate", If(part.SlahiaDate.HasValue, CObj(part.SlahiaDate.Value.Date), DBNull.Value)}, {"RecipeOutputBaseQuantity", part.RecipeOutputBaseQuantity}, {"RecipeRawQuantity", part.RecipeRawQuantity}, {"PlannedBaseQuantity", part.PlannedBaseQuantity}, {"ActualBaseQuantity", part.ActualBaseQuantity}, {"ActualCost", part.ActualCost}, {"IsManual", part.IsManual}}
    End Function
End Class
