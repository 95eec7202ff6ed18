' Derives marble waste stock lines for an invoice inside the caller's open transaction and keeps
' one balanced journal in step with them. SynchronizeWithin checks the schema once per server and
' database and reads settings and counts through ReadState. It then either cancels everything or
' rebuilds the waste rows in one SQL batch and hands the per-account cost totals to PostJournal.
' PostJournal reuses or creates the journal header recorded in TblMarbleWastePosting, rewrites its
' TblQaid lines and refreshes each touched account, while CancelJournal soft-deletes them instead.
' A thread-static note passes the last non-fatal reason for skipping the journal to the caller
' through TakeLastNote.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' مزامنة القيد النشط لفرق هدر الرخام مع سطور tbl.FatoraHaraka
''' ذات WasteOfIDNumber ضمن المعاملة المفتوحة للفاتورة. لا تستقبل المعامل هدراً من
''' أي مصدر؛ يعيد قراءة الفاتورة والبنود والإعدادات ويشتق المجموعات من مخزون الفاتورة.
''' </summary>
Public NotInheritable Class SilaMarbleWaste
    ''' <summary>
    ''' Yields 1 only when all five columns and the posting table exist; any missing one gives 0,
    ''' and both public entry points then return without touching data.
    ''' </summary>
    Private Const ReadySql As String = "SELECT CASE WHEN COL_LENGTH(N'dbo.TblItem',N'MarbleWastePercent') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting',N'MarbleWasteExpenseTreeID') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting',N'SystemEdit_Marble') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraHaraka',N'WasteOfIDNumber') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraHaraka',N'WastePercent') IS NOT NULL AND OBJECT_ID(N'dbo.TblMarbleWastePosting',N'U') IS NOT NULL THEN 1 ELSE 0 END"

    ''' <summary>
    ''' Each thread has its own copy, so a note set during a sync is visible only to TakeLastNote on
    ''' that same thread; both entry points clear it first so a stale note from an earlier call is
    ''' not returned.
    ''' </summary>
    <ThreadStatic>
    Private Shared _lastNote As String

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Read-once: the note is cleared as it is returned, so a second call gives Nothing until
    ''' another sync sets a new note.
    ''' </summary>
    Public Shared Function TakeLastNote() As String
        Dim value As String = _lastNote
        _lastNote = Nothing
        Return value
    End Function

    ''' <summary> يسقط ذاكرة مخطط المزامنة بعد تغيير البنية أثناء اختبار أو ترقية تمت عمداً. </summary>
    Public Shared Sub ResetSchemaCache()
        ' With the cache empty, the next SchemaReady call for every server and database key reruns
        ' ReadySql.
        ReadyCache.Clear()
    End Sub

    ''' <summary>
    ''' Snapshot filled by ReadState: the marble setting from the first group-0 settings row, the
    ''' count of existing waste lines, whether a live posting with a journal id exists, and which
    ''' optional TblFatoraHaraka columns are present.
    ''' </summary>
    Private Class WasteState
        Public Enabled As Boolean
        Public WasteRows As Integer
        Public LiveJournal As Boolean
        Public HasCost As Boolean
        Public HasProject As Boolean
        Public HasBranch As Boolean
        Public HasProjectItem As Boolean
    End Class

    ''' <summary>
    ''' Keyed by "DataSource|Database", case-insensitive; DateTime.MaxValue marks a database found
    ''' ready, any other value is the UTC time of the last failed check.
    ''' </summary>
    Private Shared ReadOnly ReadyCache As New ConcurrentDictionary(Of String, DateTime)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' A ready result is cached for the life of the process, a not-ready one for 30 seconds only.
    ''' Example: a failure stored at time T makes calls before T+30s return False with no query, and
    ''' the first call at T+30s or later runs ReadySql again.
    ''' </summary>
    Friend Shared Function SchemaReady(con As SqlConnection, tx As SqlTransaction) As Boolean
        Dim key As String = con.DataSource & "|" & con.Database
        Dim checkedAt As DateTime
        If ReadyCache.TryGetValue(key, checkedAt) Then
            If checkedAt = DateTime.MaxValue Then Return True
            If DateTime.UtcNow - checkedAt < TimeSpan.FromSeconds(30) Then Return False
        End If
        ' Runs inside the caller's transaction, since a command on a connection with an open
        ' transaction must be enlisted in it.
        Dim ready As Boolean = Convert.ToInt32(Scalar(con, tx, ReadySql), CultureInfo.InvariantCulture) = 1
        ReadyCache(key) = If(ready, DateTime.MaxValue, DateTime.UtcNow)
        Return ready
    End Function

    ''' <summary>
    ''' Requires the open connection and its own transaction; the caller commits or rolls back, so
    ''' any exception thrown here undoes every row change made by the sync.
    ''' </summary>
    Public Shared Sub SynchronizeWithin(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, actor As Long)
        RequireTransaction(con, tx)
        _lastNote = Nothing
        If Not SchemaReady(con, tx) Then Return

        Dim state As WasteState = ReadState(con, tx, invoice, sheet)
        ' With the setting off, existing waste lines or a live journal are removed; with neither,
        ' nothing is written at all.
        If Not state.Enabled Then
            If state.WasteRows > 0 OrElse state.LiveJournal Then CancelCore(con, tx, invoice, sheet, actor)
            Return
        End If

        ' Taken before the delete-and-insert of waste rows and the journal rewrite, the same lock
        ' CancelCore takes before its own deletes.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        ' One row per stock account, carrying the summed waste cost, the line count and the
        ' invoice form (0 when the invoice does not qualify).
        Dim groups As DataTable = RebuildRows(con, tx, invoice, sheet, state.HasCost, state.HasProject, state.HasBranch, state.HasProjectItem)
        PostJournal(con, tx, invoice, sheet, actor, groups)
    End Sub

    ''' <summary>
    ''' Removes waste rows and journal whatever the marble setting is, but only when there is
    ''' something to remove.
    ''' </summary>
    Public Shared Sub CancelWithin(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, actor As Long)
        RequireTransaction(con, tx)
        _lastNote = Nothing
        If Not SchemaReady(con, tx) Then Return
        Dim state As WasteState = ReadState(con, tx, invoice, sheet)
        If state.WasteRows <> 0 OrElse state.LiveJournal Then CancelCore(con, tx, invoice, sheet, actor)
    End Sub

    Private Shared Sub CancelCore(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, actor As Long)
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        ' Only derived rows carry WasteOfIDNumber, so the invoice's own lines are left untouched.
        Execute(con, tx, "DELETE dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND WasteOfIDNumber IS NOT NULL",
            "@invoice", invoice, "@sheet", sheet)
        CancelJournal(con, tx, invoice, sheet, actor)
    End Sub

    ''' <summary>
    ''' The SELECT has no outer FROM, so it always returns exactly one row; ISNULL makes Enabled 0
    ''' when no group-0 settings row exists.
    ''' </summary>
    Private Shared Function ReadState(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As WasteState
        Dim row As DataRow = Query(con, tx,
            "SELECT ISNULL((SELECT TOP(1) CASE WHEN ISNULL(SystemEdit_Marble,0)=1 THEN 1 ELSE 0 END FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0) AS Enabled," &
            "(SELECT COUNT(*) FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND WasteOfIDNumber IS NOT NULL) AS WasteRows," &
            "(SELECT COUNT(*) FROM dbo.TblMarbleWastePosting WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(QaidID,0)>0 AND (Posted=1 OR Del=0)) AS LiveJournal," &
            "CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'InventoryCostTotal') IS NULL THEN 0 ELSE 1 END AS HasCost," &
            "CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'ProjectID') IS NULL THEN 0 ELSE 1 END AS HasProject," &
            "CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'BranchID') IS NULL THEN 0 ELSE 1 END AS HasBranch," &
            "CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'ProjectItemID') IS NULL THEN 0 ELSE 1 END AS HasProjectItem",
            "@invoice", invoice, "@sheet", sheet).Rows(0)
        ' LiveJournal counts posting rows with QaidID above 0 that are either posted or not
        ' deleted, the same test CancelJournal uses before touching journal lines.
        Return New WasteState With {
            .Enabled = N(row, "Enabled") = 1D,
            .WasteRows = Convert.ToInt32(N(row, "WasteRows")),
            .LiveJournal = N(row, "LiveJournal") > 0D,
            .HasCost = N(row, "HasCost") = 1D,
            .HasProject = N(row, "HasProject") = 1D,
            .HasBranch = N(row, "HasBranch") = 1D,
            .HasProjectItem = N(row, "HasProjectItem") = 1D}
    End Function

    ''' <summary>
    ''' The columns and selected lists are paired by position, 31 entries each before the optional
    ''' ones; adding to one list without the other shifts every later value into the wrong column.
    ''' </summary>
    Private Shared Function RebuildRows(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long,
                                        hasCost As Boolean, hasProject As Boolean, hasBranch As Boolean, hasProjectItem As Boolean) As DataTable
        ' Each waste row copies identity, unit, currency and store from its source line, has Kmia
        ' 0 and HideRow 1, and points back through WasteOfIDNumber to the source line's IDNumber.
        Dim columns As New List(Of String) From {"FatoraID", "DocumentType", "TreeCostID", "ItemID", "ItemName", "UnitID", "UnitKmia", "FatoraKmia", "MaxUnitKmia",
            "Kmia", "KmiaShra", "KmiaPay", "Sar", "CurrSar", "[Sum]", "ItemAlKhasm", "CurrID", "CurrSarf", "ItemCost", "SlahiaDate",
            "StoreID", "Note", "IsEntajRow", "HideRow", "CysarexBarcodeID", "Aladad", "Alertefa", "Alard", "Altol", "WasteOfIDNumber", "WastePercent"}
        ' The waste quantity goes to KmiaShra when the form is 3 and to KmiaPay when it is 1,
        ' leaving the other at 0.
        Dim selected As New List(Of String) From {"p.FatoraID", "p.DocumentType", "p.TreeCostID", "p.ItemID", "p.ItemName", "p.UnitID", "p.UnitKmia",
            "0", "0", "0", "CASE WHEN @form=3 THEN x.Q ELSE 0 END", "CASE WHEN @form=1 THEN x.Q ELSE 0 END", "0", "0", "0", "0", "p.CurrID", "p.CurrSarf",
            "p.ItemCost", "p.SlahiaDate", "p.StoreID", "@note", "0", "1", "0", "0", "0", "0", "0", "p.IDNumber", "c.Pct"}
        ' Cost is the source cost total, or ItemCost times Kmia when that total is null, scaled by
        ' the percent and rounded to 3 places. Example: ItemCost 20, Kmia 50, Pct 4 gives 1000 × 4
        ' / 100 = 40.000.
        If hasCost Then
            columns.Add("InventoryCostTotal")
            selected.Add("ROUND(COALESCE(p.InventoryCostTotal,ISNULL(p.ItemCost,0)*ISNULL(p.Kmia,0))*c.Pct/100.0,3)")
        End If
        If hasProject Then columns.Add("ProjectID") : selected.Add("p.ProjectID")
        If hasBranch Then columns.Add("BranchID") : selected.Add("p.BranchID")
        If hasProjectItem Then columns.Add("ProjectItemID") : selected.Add("p.ProjectItemID")
        ' Amount per waste row for grouping: the stored cost total when the column exists and is
        ' not null, else ItemCost times the waste quantity. Example without the column: ItemCost
        ' 20 and KmiaPay 2 give 40.
        Dim rowCost As String = If(hasCost, "COALESCE(w.InventoryCostTotal,ISNULL(w.ItemCost,0)*(ISNULL(w.KmiaPay,0)+ISNULL(w.KmiaShra,0)))", "ISNULL(w.ItemCost,0)*(ISNULL(w.KmiaPay,0)+ISNULL(w.KmiaShra,0))")
        ' @form is set only for a saved, non-deleted invoice whose sheet allows lines and has form
        ' 1 or 3; otherwise it stays NULL, old waste rows are still deleted, none are inserted,
        ' and the final SELECT returns no rows. For form 3 with a linked invoice, the percent is
        ' the highest WastePercent on that invoice's waste rows for the same item, else the item's
        ' MarbleWastePercent. Example: Kmia 12.5 at 8% gives Q = 1.000. Grouping uses the line
        ' store's account when positive, else the header store's, else 0.
        Dim sql As String =
            "DECLARE @form int,@linkS bigint,@linkF bigint; " &
            "SELECT @form=s.DocumentType,@linkS=ISNULL(f.FatoraDocumentType,0),@linkF=ISNULL(f.FatoraPayShraID,0) FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND ISNULL(f.DocumentWait,1)=0 AND ISNULL(f.Del,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND s.DocumentType IN(1,3); " &
            "DELETE dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND WasteOfIDNumber IS NOT NULL; " &
            "IF @form IS NOT NULL BEGIN INSERT dbo.TblFatoraHaraka(" & String.Join(",", columns) & ") " &
            "SELECT " & String.Join(",", selected) & " FROM dbo.TblFatoraHaraka p JOIN dbo.TblItem i ON i.ItemID=p.ItemID " &
            "OUTER APPLY(SELECT MAX(w.WastePercent) AS Pct FROM dbo.TblFatoraHaraka w WHERE w.FatoraID=@linkF AND w.DocumentType=@linkS AND w.ItemID=p.ItemID AND w.WasteOfIDNumber IS NOT NULL) o " &
            "CROSS APPLY(SELECT CASE WHEN @form=3 AND @linkF>0 THEN ISNULL(o.Pct,0) ELSE ISNULL(i.MarbleWastePercent,0) END AS Pct) c " &
            "CROSS APPLY(SELECT ROUND(ISNULL(p.Kmia,0)*c.Pct/100.0,3) AS Q) x " &
            "WHERE p.FatoraID=@invoice AND p.DocumentType=@sheet AND ISNULL(p.HideRow,0)=0 AND ISNULL(p.IsEntajRow,0)<>1 AND p.WasteOfIDNumber IS NULL AND ISNULL(i.ItemType,0)<>1 AND ISNULL(p.Kmia,0)>0 AND c.Pct>0 AND x.Q>0; END; " &
            "SELECT CASE WHEN ISNULL(NULLIF(s.StoreTreeID,0),0)>0 THEN s.StoreTreeID ELSE ISNULL(hs.StoreTreeID,0) END AS TreeID," &
            "SUM(" & rowCost & ") AS Amount,COUNT(*) AS Lines,ISNULL(@form,0) AS Form " &
            "FROM dbo.TblFatoraHaraka w JOIN dbo.TblFatora f ON f.FatoraID=w.FatoraID AND f.DocumentType=w.DocumentType " &
            "LEFT JOIN dbo.TblStore s ON s.StoreID=NULLIF(w.StoreID,0) LEFT JOIN dbo.TblStore hs ON hs.StoreID=f.StoreID " &
            "WHERE w.FatoraID=@invoice AND w.DocumentType=@sheet AND w.WasteOfIDNumber IS NOT NULL " &
            "GROUP BY CASE WHEN ISNULL(NULLIF(s.StoreTreeID,0),0)>0 THEN s.StoreTreeID ELSE ISNULL(hs.StoreTreeID,0) END"
        Return Query(con, tx, sql, "@invoice", invoice, "@sheet", sheet, "@note", "هدر")
    End Function

    ''' <summary>
    ''' Writes a journal with one expense line for the full total and one opposite line per stock
    ''' account, or cancels the journal whenever a required setting or account is absent.
    ''' </summary>
    Private Shared Sub PostJournal(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, actor As Long, groups As DataTable)
        Dim total As Decimal = 0D
        For Each group As DataRow In groups.Rows
            total += N(group, "Amount")
        Next
        ' No qualifying waste rows, or a total of zero or less, means no journal; the stock rows
        ' built by RebuildRows stay as they are.
        If groups.Rows.Count = 0 OrElse total <= 0D Then
            CancelJournal(con, tx, invoice, sheet, actor)
            Return
        End If

        ' Every group row carries the same Form value, so the first row suffices.
        Dim form As Integer = Convert.ToInt32(N(groups.Rows(0), "Form"))
        Dim invoiceRow As DataRow = Query(con, tx, "SELECT DocumentNo,DocumentDate,ShiftID,TreeCostID FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet",
            "@invoice", invoice, "@sheet", sheet).Rows(0)
        Dim bookRow As DataRow = Query(con, tx, "SELECT * FROM dbo.TblSheet WHERE SheetID=@sheet",
            "@sheet", sheet).Rows(0)
        Dim settings As DataRow = Query(con, tx, "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber").Rows(0)
        ' A settings table without TreeJardType counts as mode off, which cancels the journal.
        Dim costSalesMode As Boolean = settings.Table.Columns.Contains("TreeJardType") AndAlso
            N(settings, "TreeJardType") = 1D
        ' Any one of the three sheet flags equal to 1 blocks the journal for this invoice's sheet.
        Dim masterBlocksJournal As Boolean = Flag(bookRow, "StopFatoraQaid") OrElse
                                             Flag(bookRow, "StopFatoraCostSale") OrElse
                                             Flag(bookRow, "Fatora_Masrof")
        If Not costSalesMode OrElse masterBlocksJournal Then
            CancelJournal(con, tx, invoice, sheet, actor)
            Return
        End If

        Dim fallback As Boolean = False
        Dim expenseTree As Long = ResolveExpenseAccount(con, tx, settings, bookRow, fallback)
        If expenseTree <= 0 Then
            _lastNote = "حساب مصروف الهدر وحساب تكلفة المبيعات غير محددين؛ سُجّل الهدر في المخزون دون قيد."
            CancelJournal(con, tx, invoice, sheet, actor)
            Return
        End If
        ' A single group whose store resolved to account 0 cancels the whole journal, not just
        ' that group.
        For Each group As DataRow In groups.Rows
            If N(group, "TreeID") <= 0 Then
                _lastNote = "أحد مخازن الفاتورة بلا حساب؛ سُجّل الهدر في المخزون دون قيد."
                CancelJournal(con, tx, invoice, sheet, actor)
                Return
            End If
        Next
        Dim currency As Long = Convert.ToInt64(N(settings, "CurrID"))
        If currency <= 0 Then
            _lastNote = "عملة الشركة الأساسية غير محددة؛ سُجّل الهدر في المخزون دون قيد."
            CancelJournal(con, tx, invoice, sheet, actor)
            Return
        End If

        ' UPDLOCK with HOLDLOCK keeps this row, or the gap where it would go, locked until the
        ' transaction ends, so another transaction running the same read for this invoice waits
        ' here.
        Dim posting As DataTable = Query(con, tx, "SELECT * FROM dbo.TblMarbleWastePosting WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet",
            "@invoice", invoice, "@sheet", sheet)
        Dim current As DataRow = If(posting.Rows.Count = 0, Nothing, posting.Rows(0))
        ' 0 when no posting row exists or its QaidID is null, which selects the create path below.
        Dim qaid As Long = If(current Is Nothing, 0, L(current, "QaidID"))
        Dim affected As New HashSet(Of Long)
        Dim invoiceNumber As String = Convert.ToString(invoiceRow("DocumentNo"), CultureInfo.InvariantCulture)
        Dim paperNote As String = "هدر رخام - فاتورة " & invoiceNumber
        If fallback Then paperNote &= " (حساب مصروف الهدر غير محدد؛ استُعمل حساب تكلفة المبيعات)"

        If fallback Then _lastNote = "حساب مصروف الهدر غير محدد؛ استُعمل حساب تكلفة المبيعات."
        Dim book As Long
        Dim document As Long
        ' Reuse path: the header keeps its book and document number, the accounts on the old lines
        ' are remembered for refreshing, and the old lines are deleted before new ones are added.
        If qaid > 0 Then
            ValidateOwnership(con, tx, current)
            book = L(current, "JournalSheetID") : document = L(current, "JournalDocumentID")
            For Each row As DataRow In Query(con, tx, "SELECT DISTINCT TreeID FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid", "@qaid", qaid).Rows
                affected.Add(L(row, "TreeID"))
            Next
            Execute(con, tx, "DELETE dbo.TblQaid WHERE QaidID=@qaid AND DocumentID=@document AND DocumentType=@book",
                "@qaid", qaid, "@document", document, "@book", book)
        Else
            ' Create path: with no usable journal sheet this returns with only a note, without
            ' calling CancelJournal or writing a posting row.
            Dim bookNo As DataRow = ResolveBook(con, tx, L(settings, "MarbleJournalSheetID"))
            If bookNo Is Nothing Then
                _lastNote = "لا يوجد دفتر قيود لقيد الهدر؛ سُجّل الهدر في المخزون دون قيد."
                Return
            End If
            book = L(bookNo, "SheetID")
            document = AllocateNumber(con, tx, Convert.ToString(bookNo("TblNoName"), CultureInfo.InvariantCulture), actor)
            ' SCOPE_IDENTITY returns the new header's QaidID from this same batch.
            qaid = CLng(Scalar(con, tx,
                "INSERT dbo.TblQaidNo(DocumentType,DocumentID,DocumentDate,DocumentNo,QaidNote,DocumentWait,SaveUser,SaveDate,SaveTime,Del,QaidDon,ShiftID) " &
                "VALUES(@book,@document,@date,@no,@note,0,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0,0,@shift); SELECT CONVERT(bigint,SCOPE_IDENTITY());",
                "@book", book, "@document", document, "@date", invoiceRow("DocumentDate"), "@no", document.ToString(CultureInfo.InvariantCulture),
                "@note", paperNote, "@user", actor, "@shift", L(invoiceRow, "ShiftID")))
        End If
        ' Runs on both paths, so a reused header that was soft-deleted earlier is revived and its
        ' date, note and shift follow the invoice.
        Execute(con, tx, "UPDATE dbo.TblQaidNo SET DocumentDate=@date,DocumentWait=0,Del=0,QaidNote=@note,ShiftID=@shift,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) " &
            "WHERE QaidID=@qaid AND DocumentID=@document AND DocumentType=@book",
            "@date", invoiceRow("DocumentDate"), "@note", paperNote,
            "@shift", L(invoiceRow, "ShiftID"), "@user", actor, "@qaid", qaid, "@document", document, "@book", book)

        Dim center As Long = L(invoiceRow, "TreeCostID")
        Dim lineNote As String = "هدر رخام - فاتورة " & invoiceNumber
        ' For form 1 the expense line is a debit and the stock lines credits; for form 3 the sides
        ' swap.
        Dim sourceForm As Boolean = form = 1
        AddLine(con, tx, qaid, book, document, expenseTree, center, currency, total, sourceForm, lineNote)
        ' Sorting inserts stock lines in ascending account order. Example for form 1: groups
        ' 501→30 and 502→10 give an expense debit of 40 and credits of 30 and 10.
        Dim warehouses As New SortedDictionary(Of Long, Decimal)
        For Each group As DataRow In groups.Rows
            Dim stock As Long = L(group, "TreeID")
            warehouses(stock) = If(warehouses.ContainsKey(stock), warehouses(stock), 0D) + N(group, "Amount")
        Next
        For Each pair As KeyValuePair(Of Long, Decimal) In warehouses
            AddLine(con, tx, qaid, book, document, pair.Key, center, currency, pair.Value, Not sourceForm, lineNote)
        Next
        ' Debits and credits must net to zero; throwing here lets the caller's rollback discard
        ' the half-written journal.
        If Convert.ToDecimal(Scalar(con, tx, "SELECT ISNULL(SUM(ISNULL(ma,0)-ISNULL(da,0)),0) FROM dbo.TblQaid WHERE QaidID=@qaid",
            "@qaid", qaid), CultureInfo.InvariantCulture) <> 0D Then Throw New InvalidOperationException("قيد هدر الرخام غير متوازن.")

        ' The posting row is created once, then the update below records the header ids, expense
        ' account and total on every sync.
        If current Is Nothing Then
            Execute(con, tx, "INSERT dbo.TblMarbleWastePosting(FatoraID,DocumentType,SaveUser,SaveDate,SaveTime,Del) VALUES(@invoice,@sheet,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0)",
                "@invoice", invoice, "@sheet", sheet, "@user", actor)
        End If
        Execute(con, tx, "UPDATE dbo.TblMarbleWastePosting SET QaidID=@qaid,JournalSheetID=@book,JournalDocumentID=@document,ExpenseTreeID=@expense,TotalBase=@total,Posted=1,Del=0," &
            "EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) WHERE FatoraID=@invoice AND DocumentType=@sheet",
            "@qaid", qaid, "@book", book, "@document", document, "@expense", expenseTree, "@total", total,
            "@user", actor, "@invoice", invoice, "@sheet", sheet)
        ' Old accounts, the expense account and all stock accounts are refreshed once each, in
        ' ascending order.
        affected.Add(expenseTree)
        For Each stock As Long In warehouses.Keys
            affected.Add(stock)
        Next
        For Each tree As Long In affected.OrderBy(Function(value) value)
            SilaInventoryAtomicOperations.RefreshAccount(tree, con, tx)
        Next
    End Sub

    ''' <summary>
    ''' Soft-deletes the journal lines and header rather than removing them, and always marks the
    ''' posting row as not posted and deleted.
    ''' </summary>
    Private Shared Sub CancelJournal(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, actor As Long)
        Dim current As DataTable = Query(con, tx, "SELECT * FROM dbo.TblMarbleWastePosting WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet",
            "@invoice", invoice, "@sheet", sheet)
        ' No posting row means no journal was ever recorded, so there is nothing to mark.
        If current.Rows.Count = 0 Then Return
        Dim row As DataRow = current.Rows(0)
        Dim qaid As Long = L(row, "QaidID")
        ' Same liveness test as LiveJournal in ReadState; the accounts are read before the update
        ' so they can be refreshed after it.
        If qaid > 0 AndAlso (N(row, "Posted") = 1D OrElse N(row, "Del") = 0D) Then
            ValidateOwnership(con, tx, row)
            Dim affected As DataTable = Query(con, tx, "SELECT DISTINCT TreeID FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid ORDER BY TreeID", "@qaid", qaid)
            Execute(con, tx, "UPDATE dbo.TblQaid SET Del=1,DocumentWait=1 WHERE QaidID=@qaid AND DocumentType=@book AND DocumentID=@document; " &
                "UPDATE dbo.TblQaidNo SET Del=1,DocumentWait=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time,GETDATE()) " &
                "WHERE QaidID=@qaid AND DocumentType=@book AND DocumentID=@document",
                "@qaid", qaid, "@book", L(row, "JournalSheetID"), "@document", L(row, "JournalDocumentID"), "@user", actor)
            For Each tree As DataRow In affected.Rows
                SilaInventoryAtomicOperations.RefreshAccount(L(tree, "TreeID"), con, tx)
            Next
        End If
        ' Runs even when there was no journal id, so the posting row always ends with Posted=0,
        ' Del=1 and TotalBase=0.
        Execute(con, tx, "UPDATE dbo.TblMarbleWastePosting SET Posted=0,Del=1,TotalBase=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) " &
            "WHERE FatoraID=@invoice AND DocumentType=@sheet", "@user", actor, "@invoice", invoice, "@sheet", sheet)
    End Sub

    ''' <summary>
    ''' Throws before any journal change when the header is missing or duplicated, is tied to
    ''' another book or document, has a nonzero QaidDon, shares the invoice's document type as its
    ''' book, or has lines belonging to another source.
    ''' </summary>
    Private Shared Sub ValidateOwnership(con As SqlConnection, tx As SqlTransaction, posting As DataRow)
        Dim qaid As Long = L(posting, "QaidID")
        Dim header As DataTable = Query(con, tx, "SELECT * FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid", "@qaid", qaid)
        If header.Rows.Count <> 1 OrElse L(header.Rows(0), "DocumentType") <> L(posting, "JournalSheetID") OrElse
           L(header.Rows(0), "DocumentID") <> L(posting, "JournalDocumentID") OrElse N(header.Rows(0), "QaidDon") <> 0D Then
            Throw New InvalidOperationException("قيد هدر الرخام مفقود أو مقفل أو مرتبط بمستند آخر.")
        End If
        If L(posting, "JournalSheetID") = L(posting, "DocumentType") Then Throw New InvalidOperationException("هوية قيد الهدر تتداخل مع قيد الفاتورة.")
        If CInt(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid AND (DocumentType<>@book OR DocumentID<>@document)",
            "@qaid", qaid, "@book", L(posting, "JournalSheetID"), "@document", L(posting, "JournalDocumentID"))) <> 0 Then
            Throw New InvalidOperationException("سطور قيد الهدر لا تطابق مصدره.")
        End If
    End Sub

    ''' <summary>
    ''' Uses the configured waste expense account when it is a live leaf; otherwise sets fellBack
    ''' and tries the sheet's cost-of-sales account, then the static table's; returns 0 when neither
    ''' is a live leaf.
    ''' </summary>
    Private Shared Function ResolveExpenseAccount(con As SqlConnection, tx As SqlTransaction, settings As DataRow, book As DataRow, ByRef fellBack As Boolean) As Long
        Dim configured As Long = L(settings, "MarbleWasteExpenseTreeID")
        If configured > 0 AndAlso IsLiveLeaf(con, tx, configured) Then Return configured
        fellBack = True
        Dim fallback As Long = L(book, "TreeID_CostSale")
        If fallback <= 0 Then
            ' The inner query sits in EXEC so the batch still compiles when TblTreeStatic or its
            ' column is absent; that case yields 0.
            Dim staticRow As DataTable = Query(con, tx,
                "IF OBJECT_ID(N'dbo.TblTreeStatic',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblTreeStatic',N'TreeID_CostSale') IS NOT NULL " &
                "EXEC(N'SELECT TOP(1) ISNULL(TreeID_CostSale,0) AS TreeID FROM dbo.TblTreeStatic') ELSE SELECT CAST(0 AS bigint) AS TreeID")
            If staticRow.Rows.Count > 0 Then fallback = L(staticRow.Rows(0), "TreeID")
        End If
        If fallback > 0 AndAlso IsLiveLeaf(con, tx, fallback) Then
            Return fallback
        End If
        Return 0
    End Function

    ''' <summary>
    ''' True only when the account exists, is not deleted and has no non-deleted children.
    ''' </summary>
    Private Shared Function IsLiveLeaf(con As SqlConnection, tx As SqlTransaction, tree As Long) As Boolean
        Return CInt(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblTree t WITH(HOLDLOCK) WHERE t.TreeID=@tree AND ISNULL(t.Del,0)<>1 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree child WHERE child.TreeParentID=t.TreeID AND ISNULL(child.Del,0)<>1)",
            "@tree", tree)) = 1
    End Function

    ''' <summary>
    ''' Candidates are sheets with DocumentType 11 and a sequence table name; a valid configured
    ''' sheet wins, otherwise TOP(1) yields the lowest SheetID, or Nothing when there is none.
    ''' </summary>
    Private Shared Function ResolveBook(con As SqlConnection, tx As SqlTransaction, configured As Long) As DataRow
        Dim baseSql As String = "SELECT TOP(1) s.SheetID,s.TblNoName FROM dbo.TblSheet s WITH(HOLDLOCK) " &
                                "WHERE s.DocumentType=11 AND ISNULL(s.Del,0)<>1 AND ISNULL(s.TblNoName,N'')<>N'' "
        If configured > 0 Then
            Dim exact As DataTable = Query(con, tx, baseSql & "AND s.SheetID=@book ORDER BY s.SheetID", "@book", configured)
            If exact.Rows.Count = 1 Then Return exact.Rows(0)
        End If
        Dim rows As DataTable = Query(con, tx, baseSql & "ORDER BY s.SheetID")
        Return If(rows.Rows.Count = 1, rows.Rows(0), Nothing)
    End Function

    ''' <summary>
    ''' The table name is spliced into SQL inside brackets, so only letters, digits and underscores
    ''' are accepted, and the table must already exist; the new identity value becomes the document
    ''' number.
    ''' </summary>
    Private Shared Function AllocateNumber(con As SqlConnection, tx As SqlTransaction, tableName As String, actor As Long) As Long
        If String.IsNullOrWhiteSpace(tableName) OrElse tableName.Any(Function(ch) Not Char.IsLetterOrDigit(ch) AndAlso ch <> "_"c) Then
            Throw New InvalidOperationException("جدول تسلسل دفتر القيد غير صالح.")
        End If
        If Scalar(con, tx, "SELECT OBJECT_ID(@table,N'U')", "@table", "dbo." & tableName) Is DBNull.Value Then
            Throw New InvalidOperationException("جدول تسلسل دفتر القيد غير موجود؛ جهز الدفتر من مساره الحالي.")
        End If
        Return CLng(Scalar(con, tx, "INSERT dbo.[" & tableName & "](SaveUser) VALUES(@user); SELECT CONVERT(bigint,SCOPE_IDENTITY());",
            "@user", actor))
    End Function

    ''' <summary>
    ''' Writes the same amount to the currency and base columns with CurrSarf 1, putting it on the
    ''' debit or credit side; zero amounts add no line.
    ''' </summary>
    Private Shared Sub AddLine(con As SqlConnection, tx As SqlTransaction, qaid As Long, book As Long, document As Long, tree As Long,
                               center As Long, currency As Long, amount As Decimal, debit As Boolean, note As String)
        If amount = 0D Then Return
        Execute(con, tx, "INSERT dbo.TblQaid(QaidID,DocumentType,DocumentID,TreeID,TreeCostID,Currma,Currda,ma,da,DocumentWait,Note,CurrID,CurrSarf,Del) " &
            "VALUES(@qaid,@book,@document,@tree,@center,@debit,@credit,@debit,@credit,0,@note,@currency,1,0)",
            "@qaid", qaid, "@book", book, "@document", document, "@tree", tree, "@center", center,
            "@debit", If(debit, amount, 0D), "@credit", If(debit, 0D, amount), "@note", note, "@currency", currency)
    End Sub

    ''' <summary>
    ''' The transaction must belong to this exact connection object and the connection must be open.
    ''' </summary>
    Private Shared Sub RequireTransaction(con As SqlConnection, tx As SqlTransaction)
        If con Is Nothing OrElse tx Is Nothing OrElse tx.Connection IsNot con OrElse con.State <> ConnectionState.Open Then
            Throw New InvalidOperationException("يلزم اتصال ومعاملة المستند المفتوحة نفسها.")
        End If
    End Sub

    ''' <summary>
    ''' Parameters are name/value pairs; a trailing unpaired element is ignored and a Nothing value
    ''' is sent as DBNull.
    ''' </summary>
    Private Shared Function Command(con As SqlConnection, tx As SqlTransaction, sql As String, parameters As Object()) As SqlCommand
        Dim command_ As New SqlCommand(sql, con, tx) With {.CommandTimeout = 120}
        For index As Integer = 0 To parameters.Length - 2 Step 2
            command_.Parameters.AddWithValue(Convert.ToString(parameters(index), CultureInfo.InvariantCulture), If(parameters(index + 1), DBNull.Value))
        Next
        Return command_
    End Function

    ''' <summary>
    ''' For the multi-statement batch in RebuildRows, the DELETE and INSERT return no result set, so
    ''' the grouping SELECT fills the table.
    ''' </summary>
    Private Shared Function Query(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As Object) As DataTable
        Dim result As New DataTable()
        Using cmd As SqlCommand = Command(con, tx, sql, parameters), adapter As New SqlDataAdapter(cmd)
            adapter.Fill(result)
        End Using
        Return result
    End Function

    Private Shared Function Scalar(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As Object) As Object
        Using cmd As SqlCommand = Command(con, tx, sql, parameters)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Sub Execute(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As Object)
        Using cmd As SqlCommand = Command(con, tx, sql, parameters)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' A missing column or a null value reads as 0, so L returns 0 and Flag returns False for it.
    ''' </summary>
    Private Shared Function N(row As DataRow, name As String) As Decimal
        If row.Table.Columns.Contains(name) AndAlso Not row.IsNull(name) Then Return Convert.ToDecimal(row(name), CultureInfo.InvariantCulture)
        Return 0D
    End Function

    Private Shared Function L(row As DataRow, name As String) As Long
        Return Convert.ToInt64(N(row, name))
    End Function

    Private Shared Function Flag(row As DataRow, name As String) As Boolean
        Return N(row, name) = 1D
    End Function
End Class
