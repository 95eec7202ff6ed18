' Guards edits to a stored invoice and detects changes made to it by other sessions.
' InvoiceMutationGuardBodySql builds one SQL batch, and ValidateInvoiceMutationGuardTables checks
' its five result sets. AssertInvoiceJournalWritable repeats the journal-link checks as separate
' queries against an already loaded header. CaptureSnapshot reduces the header, lines, serials,
' shares and expense row versions to a SHA-256 fingerprint, and AssertSnapshot recaptures it under
' update locks so that a stale fingerprint fails inside the writing transaction. The remaining
' helpers recompute discount totals and raw-material costs and resolve units and ledger accounts,
' all on the caller's connection and transaction.
Imports System.Collections
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService

#Region "View entry availability"
    Friend Shared Function InvoiceMutationGuardBodySql() As String
        ' Passing True adds UPDLOCK,HOLDLOCK to every table read in the batch, so the checked rows
        ' stay locked until the caller's transaction ends.
        Dim lock = SnapshotLockHint(True)
        Return "DECLARE @type int=(SELECT DocumentType FROM dbo.TblSheet WHERE SheetID=@sheet); " &
               "SELECT @type AS FormType; " &
               "SELECT f.* FROM dbo.TblFatora f" & lock & " JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND s.DocumentType=@type; " &
               "DECLARE @id bigint=0; SELECT @id=CONVERT(bigint,ISNULL(f.QaidID,0)) FROM dbo.TblFatora f" & lock & " JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND s.DocumentType=@type; " &
               "IF @id>0 BEGIN SELECT * FROM dbo.TblQaidNo" & lock & " WHERE QaidID=@id; SELECT COUNT(*) FROM dbo.TblFatora" & lock & " WHERE QaidID=@id AND (FatoraID<>@invoice OR DocumentType<>@sheet); END ELSE BEGIN SELECT CONVERT(bigint,NULL) AS QaidID WHERE 1=0; SELECT 0; END; " &
               "SELECT COUNT(*) FROM dbo.TblQaid" & lock & " WHERE (DocumentID=@invoice AND DocumentType=@sheet AND (@id=0 OR ISNULL(QaidID,0)<>@id)) OR (@id>0 AND QaidID=@id AND (ISNULL(DocumentID,0)<>@invoice OR ISNULL(DocumentType,0)<>@sheet));"
    End Function

    ''' <summary>
    ''' Reads the five sets produced by InvoiceMutationGuardBodySql, starting at index first, and
    ''' throws on the first failed rule. Otherwise it returns the sheet's DocumentType as the form
    ''' type. The rules match AssertInvoiceJournalWritable, plus header existence, Del=0 and
    ''' DocumentWait=1.
    ''' </summary>
    Friend Shared Function ValidateInvoiceMutationGuardTables(results As DataSet, first As Integer, invoice As Long, sheet As Long) As Integer
        If results Is Nothing OrElse results.Tables.Count < first + 5 Then Throw New InvalidOperationException("تعذر قراءة حالة المستند.")
        ' The form value is taken only when exactly one row came back. Zero or several rows leave
        ' it Nothing and fail the next check.
        Dim formTable = results.Tables(first), formValue = If(formTable.Rows.Count = 1, formTable.Rows(0)(0), Nothing)
        If formValue Is Nothing OrElse formValue Is DBNull.Value Then Throw New InvalidOperationException("دفتر المستند غير موجود؛ أعد تحميله.")
        Dim head = results.Tables(first + 1)
        If head.Rows.Count <> 1 Then Throw New InvalidOperationException("المستند غير موجود أو لا يخص هذا الدفتر.")
        If Number(head.Rows(0), "Del") <> 0 Then Throw New InvalidOperationException("حُذف المستند في جلسة أخرى؛ أعد تحميله. الاسترجاع يتم من أمر الاسترجاع فقط.")
        If Number(head.Rows(0), "DocumentWait") <> 1 Then Throw New InvalidOperationException("المستند مرحّل. علّقه قبل تعديل البنود.")
        ' The TblQaidNo and sharing-count sets are inspected only when the header carries a
        ' positive QaidID. With QaidID 0 the batch returned placeholder sets there.
        If CLng(Number(head.Rows(0), "QaidID")) > 0 Then
            Dim qaid = results.Tables(first + 2)
            If qaid.Rows.Count <> 1 Then Throw New InvalidOperationException("قيد المستند مفقود؛ راجع ربط القيد قبل التعديل.")
            Dim row = qaid.Rows(0)
            If Number(row, "DocumentID") <> invoice OrElse Number(row, "DocumentType") <> sheet OrElse Number(row, "Del") <> 0 Then Throw New InvalidOperationException("القيد مرتبط بمستند آخر أو محذوف؛ راجع ربط القيد قبل التعديل.")
            If Number(row, "QaidDon") <> 0 Then Throw New InvalidOperationException("القيد مقفل؛ لا يمكن تعديل المستند. ألغِ مراجعة القيد من شاشته وفق الصلاحيات ثم أعد فتح الفاتورة.")
            If Convert.ToInt32(results.Tables(first + 3).Rows(0)(0), CultureInfo.InvariantCulture) > 0 Then Throw New InvalidOperationException("القيد مشترك بين أكثر من فاتورة؛ راجع ربط المستندات قبل التعديل.")
        End If
        ' This check runs for every header. With QaidID 0, any TblQaid line recorded against this
        ' invoice and sheet counts as a mismatch.
        If Convert.ToInt32(results.Tables(first + 4).Rows(0)(0), CultureInfo.InvariantCulture) > 0 Then Throw New InvalidOperationException("سطور القيد لا تطابق هوية الفاتورة؛ راجع ربط القيد قبل التعديل.")
        Return Convert.ToInt32(formValue, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns an empty string when the invoice may be edited, otherwise the message of the
    ''' innermost exception. The transaction is committed only to release what the check read.
    ''' </summary>
    Public Shared Function ValidateInvoiceMutation(connectionString As String, invoice As Long, sheet As Long) As String
        Try
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using tx = con.BeginTransaction(IsolationLevel.ReadCommitted)
                    AssertInvoiceMutationAllowed(con, tx, invoice, sheet, False)
                    tx.Commit()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return ex.GetBaseException().Message
        End Try
    End Function

    ''' <summary>
    ''' Applies the journal-link rules to a header the caller has already read. The linked TblQaidNo
    ''' row must exist exactly once, point back to this invoice and sheet, not be deleted, and have
    ''' QaidDon 0. No other TblFatora row may share its QaidID.
    ''' </summary>
    Private Shared Sub AssertInvoiceJournalWritable(con As SqlConnection, tx As SqlTransaction, header As DataRow, invoice As Long, sheet As Long, Optional lockRows As Boolean = True)
        Dim qaidId = CLng(Number(header, "QaidID"))
        If qaidId > 0 Then
            Dim q = Query(con, tx, "SELECT * FROM dbo.TblQaidNo" & SnapshotLockHint(lockRows) & " WHERE QaidID=@id", "@id", qaidId)
            If q.Rows.Count <> 1 Then Throw New InvalidOperationException("قيد المستند مفقود؛ راجع ربط القيد قبل التعديل.")
            Dim row = q.Rows(0)
            If Number(row, "DocumentID") <> invoice OrElse Number(row, "DocumentType") <> sheet OrElse Number(row, "Del") <> 0 Then Throw New InvalidOperationException("القيد مرتبط بمستند آخر أو محذوف؛ راجع ربط القيد قبل التعديل.")
            If Number(row, "QaidDon") <> 0 Then Throw New InvalidOperationException("القيد مقفل؛ لا يمكن تعديل المستند. ألغِ مراجعة القيد من شاشته وفق الصلاحيات ثم أعد فتح الفاتورة.")
            If Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblFatora" & SnapshotLockHint(lockRows) & " WHERE QaidID=@id AND (FatoraID<>@invoice OR DocumentType<>@sheet)", "@id", qaidId, "@invoice", invoice, "@sheet", sheet)) > 0 Then Throw New InvalidOperationException("القيد مشترك بين أكثر من فاتورة؛ راجع ربط المستندات قبل التعديل.")
        End If
        ' Counts TblQaid lines that belong to this invoice but carry a different QaidID, plus
        ' lines of the linked QaidID that belong to another document. Example: header QaidID 7,
        ' and one line with QaidID 7 but DocumentID of another invoice gives count 1, which
        ' throws.
        If Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblQaid" & SnapshotLockHint(lockRows) & " WHERE (DocumentID=@invoice AND DocumentType=@sheet AND (@id=0 OR ISNULL(QaidID,0)<>@id)) OR (@id>0 AND QaidID=@id AND (ISNULL(DocumentID,0)<>@invoice OR ISNULL(DocumentType,0)<>@sheet))", "@id", qaidId, "@invoice", invoice, "@sheet", sheet)) > 0 Then Throw New InvalidOperationException("سطور القيد لا تطابق هوية الفاتورة؛ راجع ربط القيد قبل التعديل.")
    End Sub
#End Region

    ''' <summary>
    ''' Display-time capture: it reads without lock hints (lockRows False) and retries transient
    ''' failures through RetryDisplayRead.
    ''' </summary>
    Public Shared Function CaptureSnapshot(connectionString As String, invoice As Long, sheet As Long, formType As Integer) As String
        Return RetryDisplayRead(Of String)(Function()
                                               Using con As New SqlConnection(connectionString)
                                                   con.Open()
                                                   Using tx = con.BeginTransaction(IsolationLevel.ReadCommitted)
                                                       Dim snapshot = CaptureSnapshot(con, tx, invoice, sheet, formType, False)
                                                       tx.Commit()
                                                       Return snapshot
                                                   End Using
                                               End Using
                                           End Function)
    End Function

    ''' <summary>
    ''' Retries read on deadlock (error 1205) or when SilaPostingLocks reports snapshot
    ''' unavailability. It waits 100, 200 and 300 ms after attempts 1 to 3. The fourth failure no
    ''' longer matches a filter and propagates, so read runs at most four times.
    ''' </summary>
    Friend Shared Function RetryDisplayRead(Of T)(read As Func(Of T)) As T
        Dim attempt As Integer = 0
        Do
            attempt += 1
            Try
                Return read()
            Catch ex As SqlException When ex.Number = 1205 AndAlso Not attempt > 3
                Thread.Sleep(100 * attempt)
            Catch ex As SqlException When SilaPostingLocks.IsSnapshotUnavailable(ex) AndAlso Not attempt > 3
                ' Clears the cached availability before retrying, so the next attempt re-evaluates
                ' it rather than reusing the stale state.
                SilaPostingLocks.ForgetAvailability()
                Thread.Sleep(100 * attempt)
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Fingerprints everything an edit depends on. The text is fed in a fixed order and each query
    ''' is ordered by its key, so identical data always hashes identically. Any changed value, added
    ''' or removed row, or new expense RowVersion changes the result. Output is 64 uppercase hex
    ''' characters, because BitConverter's dashes are removed.
    ''' </summary>
    Public Shared Function CaptureSnapshot(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, formType As Integer, Optional lockRows As Boolean = True) As String
        Dim header = ReadHeader(con, tx, invoice, sheet, formType, True, lockRows)
        Dim builder As New StringBuilder()
        ' For form type 14, the manufacturing batch snapshot text is prepended when that service
        ' reports itself available.
        If formType = 14 AndAlso SilaManufacturingBatchService.IsAvailable(con, tx) Then
            builder.Append(SilaManufacturingBatchService.CaptureSnapshot(con, tx, invoice, sheet, lockRows))
        End If
        AppendSnapshotRow(builder, header, {"FatoraID", "DocumentType", "QaidID", "DocumentWait", "Del", "DocumentDate", "CurrID", "CurrSarf", "StoreID", "TreeID", "TreeID_Khazena", "TreeID_Card", "TreeCostID", "GarmetraAmalID", "GarmetraAmalHarakaType", "CurrFatoraTotal", "CurrFatoraAlkhasm", "CurrFatoraAlsafy", "FatoraTotal", "FatoraAlkhasm", "FatoraAlsafy", "CurrFatoraAlmadfo", "CurrFatoraAlmadfoCard", "CurrFatoraAlbaqy", "FatoraAlmadfo", "FatoraAlmadfoCard", "FatoraAlbaqy", "FatoraTotalCost", "FatoraType", "FatoraNote", "CurrAlkhasmNisba", "ExpenseAllocationMode", "FatoraPayShraID"})
        Dim lines = Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka" & SnapshotLockHint(lockRows) & " WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY IDNumber", "@invoice", invoice, "@sheet", sheet)
        Dim expenses As DataTable
        For Each line As DataRow In lines.Rows
            AppendSnapshotRow(builder, line, {"IDNumber", "FatoraID", "DocumentType", "ItemID", "StoreID", "UnitID", "UnitKmia", "FatoraKmia", "Kmia", "KmiaShra", "KmiaPay", "CurrSar", "Sar", "Sum", "CurrID", "CurrSarf", "TreeCostID", "IsEntajRow", "SlahiaDate", "AltahmelQema", "CostAllocationPercent", "ManualExpenseAllocation"})
            ' Form type 14 also hashes every column of each line, so changes outside the fixed
            ' list are detected for that form.
            If formType = 14 Then
                AppendSnapshotRow(builder, line, line.Table.Columns.Cast(Of DataColumn)().Select(Function(column) column.ColumnName))
            End If
            ' Form types 1 and 3 add the cost columns that purchase costing writes.
            If formType = 1 OrElse formType = 3 Then
                AppendSnapshotRow(builder, line, {"ItemCost", "ItemCostSum", "InventoryCostTotal", "CostBeforeExpenses", "ExpenseAllocated"})
            End If
        Next
        If formType = 14 AndAlso KnownTableFound(con, tx, "dbo.TblSerialNumber") Then
            Dim serials = Query(con, tx, "SELECT sn.* FROM dbo.TblSerialNumber sn" & SnapshotLockHint(lockRows) & " JOIN dbo.TblFatoraHaraka h ON h.IDNumber=sn.ItemIDNumber WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet ORDER BY sn.SerialID", "@invoice", invoice, "@sheet", sheet)
            For Each serial As DataRow In serials.Rows
                AppendSnapshotRow(builder, serial, serial.Table.Columns.Cast(Of DataColumn)().Select(Function(column) column.ColumnName))
            Next
        End If
        ' The TblFatoraNisba table is included only when it exists, so the hash works on databases
        ' without it.
        If KnownTableFound(con, tx, "dbo.TblFatoraNisba") Then
            Dim shares = Query(con, tx, "SELECT * FROM dbo.TblFatoraNisba" & SnapshotLockHint(lockRows) & " WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY IDNumber", "@invoice", invoice, "@sheet", sheet)
            For Each share As DataRow In shares.Rows
                AppendSnapshotRow(builder, share, share.Table.Columns.Cast(Of DataColumn)().Select(Function(column) column.ColumnName))
            Next
        End If
        ' Only ExpenseID and RowVersion are hashed for expenses. Any update to an expense row
        ' changes its RowVersion and therefore the fingerprint.
        expenses = Query(con, tx, "SELECT ExpenseID,RowVersion FROM dbo.TblFatoraExpense" & SnapshotLockHint(lockRows) & " WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY ExpenseID", "@invoice", invoice, "@sheet", sheet)
        For Each expense As DataRow In expenses.Rows
            AppendSnapshotRow(builder, expense, {"ExpenseID", "RowVersion"})
        Next
        Using sha = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(builder.ToString()))).Replace("-", "")
        End Using
    End Function

    ''' <summary>
    ''' Returns the hint text that is appended directly after a table name or alias in the queries
    ''' above.
    ''' </summary>
    Friend Shared Function SnapshotLockHint(lockRows As Boolean) As String
        If Not lockRows Then Return ""
        Return " WITH(UPDLOCK,HOLDLOCK)"
    End Function

    ''' <summary>
    ''' Writes a row as "row;" followed by column:length:text; for each listed column that exists.
    ''' The length prefix keeps values containing ":" or ";" from merging with neighbours. Columns
    ''' absent from the table are skipped. Example: a decimal Kmia of 2.50 formats with G29 as "2.5"
    ''' and is written "Kmia:3:2.5;".
    ''' </summary>
    Private Shared Sub AppendSnapshotRow(builder As StringBuilder, row As DataRow, columns As IEnumerable(Of String))
        builder.Append("row;")
        For Each column In columns
            If row.Table.Columns.Contains(column) Then
                Dim text As String
                If row.IsNull(column) Then
                    text = "null"
                ElseIf TypeOf row(column) Is Byte() Then
                    text = Convert.ToBase64String(DirectCast(row(column), Byte()))
                ElseIf TypeOf row(column) Is Date Then
                    ' The round-trip "O" format keeps full date precision and is
                    ' culture-independent, so the same value always gives the same text.
                    text = CDate(row(column)).ToString("O", CultureInfo.InvariantCulture)
                ElseIf TypeOf row(column) Is Decimal Then
                    text = CDec(row(column)).ToString("G29", CultureInfo.InvariantCulture)
                Else
                    text = Convert.ToString(row(column), CultureInfo.InvariantCulture)
                End If
                builder.Append(column).Append(":"c).Append(text.Length.ToString(CultureInfo.InvariantCulture)).Append(":"c).Append(text).Append(";"c)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A Nothing expected value skips the check. Otherwise the recapture uses update locks, so the
    ''' compared rows cannot change again before the caller's transaction ends.
    ''' </summary>
    Private Shared Sub AssertSnapshot(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, formType As Integer, expected As String)
        If expected IsNot Nothing AndAlso Not String.Equals(expected, CaptureSnapshot(con, tx, invoice, sheet, formType, True), StringComparison.Ordinal) Then
            Throw New DBConcurrencyException("تغيرت بيانات المستند أو خاماته أو مصاريفه في جلسة أخرى؛ أعد تحميل المستند قبل التعديل أو الاعتماد.")
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the base-currency discount as total minus net and stores it in both the in-memory
    ''' header (when the column exists) and TblFatora. Example: total 100, net 90 gives
    ''' FatoraAlkhasm 10. The same figures with CurrFatoraAlkhasm 0 throw, because a document
    ''' without a currency discount must have net equal to total.
    ''' </summary>
    Private Shared Sub NormalizeDocumentTotals(con As SqlConnection, tx As SqlTransaction, header As DataRow, invoice As Long, sheet As Long)
        Dim total = Money(Number(header, "FatoraTotal"))
        Dim net = Money(Number(header, "FatoraAlsafy"))
        Dim currencyDiscount = Number(header, "CurrFatoraAlkhasm")
        If total < 0 OrElse net < 0 OrElse net > total OrElse currencyDiscount < 0 Then
            Throw New InvalidOperationException("إجمالي المستند أو صافيه أو الخصم غير صحيح.")
        End If
        Dim discount = total - net
        If currencyDiscount = 0 AndAlso discount <> 0 Then
            Throw New InvalidOperationException("الصافي والإجمالي الأساسيان لا يطابقان فاتورة بلا خصم؛ أعد حساب الإجماليات.")
        End If
        If header.Table.Columns.Contains("FatoraAlkhasm") Then
            header("FatoraAlkhasm") = discount
        End If
        Execute(con, tx, "UPDATE dbo.TblFatora SET FatoraAlkhasm=@discount WHERE FatoraID=@invoice AND DocumentType=@sheet", "@discount", discount, "@invoice", invoice, "@sheet", sheet)
    End Sub

    ''' <summary>
    ''' Re-costs the raw-material lines (IsEntajRow not 1) by spreading netBaseTotal across them by
    ''' value through VelratoInvoiceExpenseService.PreviewAllocation. Each line is written back with
    ''' its allocated inventory total and the per-unit cost derived from it.
    ''' </summary>
    Private Shared Sub NormalizeManufacturingRawCosts(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, netBaseTotal As Decimal, invoiceRate As Decimal)
        ' The constant ItemType column and the three added Allocation columns supply the fields
        ' the allocation preview reads from each line. Only AllocationWeight carries a real value
        ' here.
        Dim lines = Query(con, tx, "SELECT h.*,0 AS ItemType FROM dbo.TblFatoraHaraka h WITH(UPDLOCK,HOLDLOCK) WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.IsEntajRow,0)<>1 ORDER BY h.IDNumber", "@invoice", invoice, "@sheet", sheet)
        lines.Columns.Add("AllocationWeight", GetType(Decimal))
        lines.Columns.Add("AllocationBaseCost", GetType(Decimal))
        lines.Columns.Add("AllocationBaseTotal", GetType(Decimal))
        Dim allocated As DataTable
        Dim factor, rate, quantity, weight As Decimal
        For Each line As DataRow In lines.Rows
            factor = Number(line, "UnitKmia")
            If factor <= 0 Then
                Throw New InvalidOperationException("معامل وحدة حركة الخامات غير صحيح.")
            End If
            ' A missing or non-positive line exchange rate falls back to the invoice rate. The
            ' fallback is applied only to the in-memory row.
            rate = Number(line, "CurrSarf")
            If rate <= 0 Then
                rate = invoiceRate
                line("CurrSarf") = rate
            End If
            quantity = Number(line, "Kmia")
            ' The weight prefers Sum × rate, then CurrSar × rate × Kmia / UnitKmia, then Sar ×
            ' Kmia / UnitKmia. Example: CurrSar 5, rate 2, Kmia 10, UnitKmia 2 gives 5 × 2 × 10 /
            ' 2 = 50.
            weight = If(Not line.IsNull("Sum"), Number(line, "Sum") * rate, If(Not line.IsNull("CurrSar"), Number(line, "CurrSar") * rate * quantity / factor, Number(line, "Sar") * quantity / factor))
            If quantity < 0 OrElse weight < 0 OrElse quantity = 0 AndAlso weight <> 0 Then
                Throw New InvalidOperationException("كمية أو قيمة حركة الخامات غير صحيحة.")
            End If
            line("AllocationWeight") = weight
            line("AllocationBaseCost") = 0D
            line("AllocationBaseTotal") = 0D
        Next
        allocated = VelratoInvoiceExpenseService.PreviewAllocation(lines, Money(netBaseTotal), SilaInvoiceExpenseAllocationMode.ByValue, True)
        For Each row As DataRow In allocated.Rows
            Dim inventoryTotal = Number(row, "ExpenseAllocated3")
            Dim allocatedQuantity = Number(row, "Kmia")
            ' Unit cost is the inventory total divided by quantity, rounded to 6 places away from
            ' zero; zero quantity gives 0. Example: 150 over quantity 4 gives 37.5.
            Dim unitCost = If(allocatedQuantity > 0, Decimal.Round(inventoryTotal / allocatedQuantity, 6, MidpointRounding.AwayFromZero), 0D)
            ' ItemCost and CostBeforeExpenses both take the unit cost, and ExpenseAllocated is
            ' reset to 0. The @@ROWCOUNT check raises error 51000 when the line was not matched
            ' exactly once.
            Execute(con, tx, "UPDATE dbo.TblFatoraHaraka SET InventoryCostTotal=@total,CostBeforeExpenses=@cost,ItemCost=@cost,ExpenseAllocated=0 WHERE IDNumber=@line AND FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(IsEntajRow,0)<>1; IF @@ROWCOUNT<>1 THROW 51000,N'تغيرت حركة الخامات أثناء حساب تكلفتها.',1;", "@total", inventoryTotal, "@cost", unitCost, "@line", row("IDNumber"), "@invoice", invoice, "@sheet", sheet)
        Next
    End Sub

    ''' <summary>
    ''' Throws unless the unit belongs to the item, the item is neither deleted nor stopped
    ''' (ItemStopHaraka), and the stored UnitKmia equals factor exactly.
    ''' </summary>
    Private Shared Sub ValidateOutputUnit(con As SqlConnection, tx As SqlTransaction, item As Long, unit As Long, factor As Decimal)
        Dim units = Query(con, tx, "SELECT u.UnitKmia FROM dbo.TblUnity u JOIN dbo.TblItem i ON i.ItemID=u.ItemID WHERE u.UnitID=@unit AND u.ItemID=@item AND ISNULL(i.Del,0)<>1 AND ISNULL(i.ItemStopHaraka,0)<>1", "@unit", unit, "@item", item)
        If units.Rows.Count <> 1 OrElse Convert.ToDecimal(units.Rows(0)(0)) <> factor Then
            Throw New InvalidOperationException("وحدة المنتج أو معاملها تغير؛ أعد التحميل.")
        End If
    End Sub

    ''' <summary>
    ''' Returns the item's largest positive UnitKmia, or 1 when it has none. Example: units with
    ''' factors 1 and 12 give 12.
    ''' </summary>
    Private Shared Function MaxFactor(con As SqlConnection, tx As SqlTransaction, item As Long) As Decimal
        Dim value = Scalar(con, tx, "SELECT MAX(UnitKmia) FROM dbo.TblUnity WHERE ItemID=@item AND UnitKmia>0", "@item", item)
        If value IsNot Nothing AndAlso value IsNot DBNull.Value Then
            Return Convert.ToDecimal(value)
        End If
        Return 1D
    End Function

    ''' <summary>
    ''' Uses the sheet's own TreeID_AlKhasmAlMoktasab1 when it is nonzero. Otherwise it takes the
    ''' value from the TblTreeStatic row with the highest IDNumber. HOLDLOCK keeps the rows read
    ''' locked for the rest of the transaction. An unknown sheet yields no value and throws.
    ''' </summary>
    Private Shared Function PurchaseDiscountAccount(con As SqlConnection, tx As SqlTransaction, sheet As Long) As Long
        Dim value = Scalar(con, tx, "SELECT COALESCE(NULLIF(s.TreeID_AlKhasmAlMoktasab1,0),(SELECT TOP(1) TreeID_AlKhasmAlMoktasab1 FROM dbo.TblTreeStatic WITH(HOLDLOCK) ORDER BY IDNumber DESC)) FROM dbo.TblSheet s WITH(HOLDLOCK) WHERE s.SheetID=@id", "@id", sheet)
        If value Is Nothing OrElse value Is DBNull.Value OrElse Convert.ToInt64(value) <= 0 Then
            Throw New InvalidOperationException("لم يحدد حساب الخصم المكتسب للمشتريات؛ اختره من إعدادات الدفتر أو الإعدادات العامة للحسابات.")
        End If
        Return Convert.ToInt64(value)
    End Function

    ''' <summary>
    ''' The store's StoreTreeID is accepted only when it joins a TblTree row whose Del is not 1 and
    ''' the ID is positive.
    ''' </summary>
    Private Shared Function StoreAccount(con As SqlConnection, tx As SqlTransaction, store As Long) As Long
        Dim value = Scalar(con, tx, "SELECT s.StoreTreeID FROM dbo.TblStore s JOIN dbo.TblTree t ON t.TreeID=s.StoreTreeID WHERE s.StoreID=@id AND ISNULL(t.Del,0)<>1", "@id", store)
        If value Is Nothing OrElse value Is DBNull.Value OrElse Convert.ToInt64(value) <= 0 Then
            Throw New InvalidOperationException("المخزن غير مرتبط بحساب مالي صالح.")
        End If
        Return Convert.ToInt64(value)
    End Function

End Class
