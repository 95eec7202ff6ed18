' Keeps the expense lines of purchase, purchase-return and manufacturing invoices (form types 2, 4
' and 14) and of per-product templates, turns their total into per-line inventory costs, and posts
' the matching journal rows. Header validates and locks the invoice. ReadLines and SaveRows move
' lines in and out using RowVersion checks. PreviewAllocation, and PreviewPurchaseAllocation in
' front of it, split a base-currency total in thousandths, and ApplyInvoiceCosts writes the result
' back. The journal methods insert TblQaid rows and TblFatoraCostSource records, which
' AvailableSource, WorkOrderSources and BuildSavedManufacturingExpenseJournal later read.
' Connection-string overloads open their own connection, and the writing ones commit a
' Serializable transaction; con/tx overloads run inside the caller's transaction.
Imports System.Data.SqlClient

''' <summary>
''' Static-only service: NotInheritable with a private constructor, so every member is Shared and
''' all state lives in the database or in the DataTables passed between methods.
''' </summary>
Public NotInheritable Class VelratoInvoiceExpenseService
    ''' <summary>
    ''' Column name that PreviewAllocation reads as a row's fixed expense amount in ByPercentage
    ''' mode; SaveAllocationInputs fills the TblFatoraHaraka column of the same name, so a caller
    ''' that loads that column can pass it straight into a preview.
    ''' </summary>
    Public Const SourceColumnManualExpenseAllocation As String = "ManualExpenseAllocation"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Money rounding used for every base and currency amount: three decimals, midpoints away from
    ''' zero, so 2.0005 becomes 2.001 and -2.0005 becomes -2.001. The thousandth-segment allocation
    ''' loops rely on totals already being at this scale so their segment counts are whole numbers.
    ''' </summary>
    Private Shared Function Amount(value As Decimal) As Decimal
        Return Decimal.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Rounding for unit costs and allocation percentages, at six decimals with midpoints away from
    ''' zero, e.g. 33.3333335 becomes 33.333334.
    ''' </summary>
    Private Shared Function UnitCost(value As Decimal) As Decimal
        Return Decimal.Round(value, 6, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Converts a scalar or cell to Decimal, mapping Nothing and DBNull to 0. It uses the invariant
    ''' culture so a string such as "1.5" parses the same under any thread culture; a non-numeric
    ''' value throws from Convert.
    ''' </summary>
    Private Shared Function Number(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0D
        End If
        Return Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Reads a decimal cell and returns fallback only when the column is absent or the cell is
    ''' DBNull; a stored 0 comes back as 0, not as the fallback. This lets one routine read tables
    ''' from different queries, such as template rows that lack CurrCredit.
    ''' </summary>
    Private Shared Function N(row As DataRow, column As String, Optional fallback As Decimal = 0D) As Decimal
        If Not row.Table.Columns.Contains(column) OrElse row(column) Is DBNull.Value Then
            Return fallback
        End If
        Return Number(row(column))
    End Function

    ''' <summary>
    ''' Binds a decimal parameter with precision 28 and an explicit scale: 3 for money, 4 for
    ''' exchange rates and 6 for unit costs and percentages, matching how each value is rounded
    ''' before binding.
    ''' </summary>
    Private Shared Sub AddDecimal(cmd As SqlCommand, name As String, value As Decimal, Optional scale As Byte = 3)
        Dim parameter = cmd.Parameters.Add(name, SqlDbType.Decimal)
        parameter.Precision = 28
        parameter.Scale = scale
        parameter.Value = value
    End Sub

    Private Shared Sub AddInvoice(cmd As SqlCommand, invoice As Long, sheet As Long)
        cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
        cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
    End Sub

    Private Shared Function Query(con As SqlConnection, tx As SqlTransaction, sql As String, invoice As Long, sheet As Long, Optional currentInvoice As Long = 0, Optional currentSheet As Long = 0) As DataTable
        Dim table As New DataTable()
        Using cmd As New SqlCommand(sql, con, tx)
            AddInvoice(cmd, invoice, sheet)
            cmd.Parameters.Add("@currentinvoice", SqlDbType.BigInt).Value = currentInvoice
            cmd.Parameters.Add("@currentsheet", SqlDbType.BigInt).Value = currentSheet
            Using adapter As New SqlDataAdapter(cmd)
                adapter.Fill(table)
            End Using
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Loads the invoice header with UPDLOCK and HOLDLOCK, so inside a Serializable transaction the
    ''' row stays locked until commit and concurrent expense edits on the same invoice queue behind
    ''' it. The joined TblSheet.DocumentType comes back as FormType, and every public entry point
    ''' calls this before touching lines or journals.
    ''' </summary>
    Private Shared Function Header(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, Optional requireDraft As Boolean = False, Optional allowDeletedReadOnly As Boolean = False) As DataRow
        Dim table = Query(con, tx, "SELECT f.*,s.DocumentType AS FormType FROM dbo.TblFatora f WITH (UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet", invoice, sheet)
        ' Deleted rows pass only for read-only callers. With Del = 1, allowDeletedReadOnly = True
        ' and requireDraft = False the row is returned, which is how LoadAllocationMode works.
        ' With requireDraft = True it throws even if deletion is allowed, and a missing or
        ' duplicated key always throws.
        If table.Rows.Count <> 1 OrElse (N(table.Rows(0), "Del") = 1D AndAlso (Not allowDeletedReadOnly OrElse requireDraft)) Then
            Throw New InvalidOperationException("الفاتورة غير موجودة أو محذوفة.")
        End If
        Dim row = table.Rows(0)
        If N(row, "FormType") <> 2D AndAlso N(row, "FormType") <> 4D AndAlso N(row, "FormType") <> 14D Then
            Throw New InvalidOperationException("مصاريف الفاتورة متاحة للمشتريات ومردوداتها والتصنيع فقط.")
        End If
        ' Edits require DocumentWait = 1; a null or absent value falls back to 1 and counts as
        ' draft.
        If requireDraft AndAlso N(row, "DocumentWait", 1D) <> 1D Then
            Throw New InvalidOperationException("ألغ اعتماد المستند قبل تعديل مصاريفه.")
        End If
        Return row
    End Function

    ''' <summary>
    ''' Shared reader for both storage tables: invoice lines come from TblFatoraExpense keyed by
    ''' ExpenseID and filtered by FatoraID and DocumentType, and template lines come from
    ''' TblTarkebaExpense keyed by TemplateExpenseID and filtered by MontajID only. Results are
    ''' ordered by SortOrder and then key, the order SaveRows later compares against.
    ''' </summary>
    Private Shared Function ReadLines(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, template As Boolean) As List(Of VelratoInvoiceExpenseLine)
        Dim table = If(template, "TblTarkebaExpense", "TblFatoraExpense")
        Dim key = If(template, "TemplateExpenseID", "ExpenseID")
        Dim hasTreeCurrency As Boolean
        Dim hasEnhancedTree As Boolean
        ' Probes the schema on every call, inside the same transaction: whether TblTree has
        ' TreeNum and whether ViewTree exists with TreeID_3. The two flags only pick display
        ' expressions below, so the same code runs against either schema.
        Using scan As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblTree',N'TreeNum') IS NOT NULL THEN 1 ELSE 0 END,CASE WHEN OBJECT_ID(N'dbo.ViewTree') IS NOT NULL AND COL_LENGTH(N'dbo.ViewTree',N'TreeID_3') IS NOT NULL THEN 1 ELSE 0 END", con, tx)
            Using dr = scan.ExecuteReader()
                dr.Read() : hasTreeCurrency = dr.GetInt32(0) = 1 : hasEnhancedTree = dr.GetInt32(1) = 1
            End Using
        End Using
        ' With TreeNum present, the account and parent names are shown as number-dash-name;
        ' otherwise only the name is shown.
        Dim treeName = If(hasTreeCurrency, "t.TreeNum+N'-'+t.TreeName", "t.TreeName")
        Dim parentName = If(hasTreeCurrency, "p.TreeNum+N'-'+p.TreeName", "p.TreeName")
        ' The parent account comes from ViewTree.TreeID_3 when that view column exists, else from
        ' TblTree.TreeParentID.
        Dim parentID = If(hasEnhancedTree, "(SELECT TOP(1) v.TreeID_3 FROM dbo.ViewTree v WHERE v.TreeID=t.TreeID)", "t.TreeParentID")
        ' SQL text is concatenated only from the fixed fragments chosen above, and values stay
        ' parameters. In the mapping, CurrSarf falls back to the currency's stored rate and then 1
        ' when the row has no rate, and CurrCredit to 0. Template rows use their own key as
        ' TemplateExpenseID and the product as SourceProductID, while an invoice line with
        ' TemplateExpenseID of 0 or null gets Nothing.
        Return Query(con, tx, "SELECT e.*," & treeName & " AS TreeName," & parentName & " AS TreeParentName,c.CurrName,c.CurrSarf AS DefaultCurrSarf FROM dbo." & table & " e LEFT JOIN dbo.TblTree t ON t.TreeID=e.TreeID LEFT JOIN dbo.TblTree p ON p.TreeID=" & parentID & " LEFT JOIN dbo.TblCurrency c ON c.CurrID=e.CurrID " & If(template, "WHERE e.MontajID=@invoice ", "WHERE e.FatoraID=@invoice AND e.DocumentType=@sheet ") & "ORDER BY e.SortOrder,e." & key, invoice, sheet).
            Rows.Cast(Of DataRow)().Select(Function(r) New VelratoInvoiceExpenseLine With {
                .ExpenseID = Convert.ToInt64(N(r, key)), .FatoraID = invoice, .DocumentType = sheet,
                .TreeID = Convert.ToInt64(N(r, "TreeID")), .TreeName = Convert.ToString(r("TreeName")),
                .TreeParentName = Convert.ToString(r("TreeParentName")), .CurrID = Convert.ToInt64(N(r, "CurrID")),
                .CurrName = Convert.ToString(r("CurrName")), .CurrSarf = N(r, "CurrSarf", N(r, "DefaultCurrSarf", 1D)),
                .CurrCredit = N(r, "CurrCredit"), .Note = Convert.ToString(r("Note")),
                .SortOrder = Convert.ToInt32(N(r, "SortOrder")),
                .TemplateExpenseID = If(template, CType(Convert.ToInt64(N(r, key)), Long?), If(N(r, "TemplateExpenseID") > 0D, CType(Convert.ToInt64(N(r, "TemplateExpenseID")), Long?), Nothing)),
                .SourceProductID = If(template, invoice, Convert.ToInt64(N(r, "SourceProductID"))),
                .RowVersion = DirectCast(r("RowVersion"), Byte())}).ToList()
    End Function

    ''' <summary>
    ''' Reads invoice lines on a fresh connection without a transaction. Header is not called, so
    ''' the invoice is neither validated nor locked.
    ''' </summary>
    Public Shared Function LoadLines(connectionString As String, invoice As Long, sheet As Long) As List(Of VelratoInvoiceExpenseLine)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return LoadLines(con, Nothing, invoice, sheet)
        End Using
    End Function

    ''' <summary>
    ''' Same read inside the caller's transaction; SaveRows relies on this path so its concurrency
    ''' snapshot sees the locked state.
    ''' </summary>
    Public Shared Function LoadLines(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As List(Of VelratoInvoiceExpenseLine)
        Return ReadLines(con, tx, invoice, sheet, False)
    End Function

    ''' <summary>
    ''' Reads a product's template; the product id travels through the invoice slot with sheet 0.
    ''' </summary>
    Public Shared Function LoadTemplate(connectionString As String, product As Long) As List(Of VelratoInvoiceExpenseLine)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return ReadLines(con, Nothing, product, 0, True)
        End Using
    End Function

    ''' <summary>
    ''' Base-currency total of a set of lines, with each CurrCredit × CurrSarf rounded to three
    ''' decimals before summing so the total equals the sum of the per-line journal amounts. For
    ''' example, two lines of 1.0005 at rate 1 give 1.001 + 1.001 = 2.002, not 2.001. An empty set
    ''' gives 0.
    ''' </summary>
    Public Shared Function SumExpenseLines(lines As IEnumerable(Of VelratoInvoiceExpenseLine)) As Decimal
        Return lines.Sum(Function(line) Amount(line.CurrCredit * line.CurrSarf))
    End Function

    ''' <summary>
    ''' Negative amounts are always rejected. Zero-amount invoice lines return early and skip the
    ''' account and currency checks, which lets placeholder rows such as those from
    ''' CopyTemplateDefaults be saved. Template lines are always checked, because they carry no
    ''' amount.
    ''' </summary>
    Private Shared Sub ValidateLine(con As SqlConnection, tx As SqlTransaction, line As VelratoInvoiceExpenseLine, template As Boolean)
        If line.CurrCredit < 0D Then
            Throw New InvalidOperationException("قيمة المصروف لا يمكن أن تكون سالبة.")
        End If
        If Not template AndAlso line.CurrCredit = 0D Then
            Return
        End If
        If line.TreeID <= 0 OrElse line.CurrID <= 0 OrElse line.CurrSarf <= 0D Then
            Throw New InvalidOperationException("حدد حساباً تفصيلياً وعملة وسعر صرف صحيحاً لكل مصروف موجب.")
        End If
        ' The credit account must exist, not be deleted, and have no non-deleted children, i.e. be
        ' a leaf account; COUNT must come back exactly 1.
        Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@tree AND ISNULL(t.Del,0)<>1 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree child WHERE child.TreeParentID=t.TreeID AND ISNULL(child.Del,0)<>1)", con, tx)
            cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = line.TreeID
            If Number(cmd.ExecuteScalar()) <> 1D Then
                Throw New InvalidOperationException("الحساب الدائن غير موجود أو ليس حساباً تفصيلياً.")
            End If
        End Using
        ' The currency must exist, not be deleted and have a positive stored rate, independent of
        ' the rate typed on the line.
        Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.TblCurrency WHERE CurrID=@curr AND ISNULL(CurrSarf,0)>0 AND ISNULL(Del,0)<>1", con, tx)
            cmd.Parameters.Add("@curr", SqlDbType.BigInt).Value = line.CurrID
            If Number(cmd.ExecuteScalar()) <> 1D Then
                Throw New InvalidOperationException("عملة المصروف غير موجودة أو لا تملك سعر صرف صحيحاً.")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Optimistic concurrency check. Every database row must appear in the caller's snapshot
    ''' (expectedRows, or the lines being saved when expectedRows is Nothing) with an identical
    ''' RowVersion, and the counts must match. For example, with rows {1,2} in the database, saving
    ''' lines {1} without expectedRows gives 1 against 2 and throws, so removing a row requires
    ''' passing the originally loaded rows as expectedRows.
    ''' </summary>
    Private Shared Sub AssertSnapshot(existing As List(Of VelratoInvoiceExpenseLine), lines As List(Of VelratoInvoiceExpenseLine), expectedRows As IEnumerable(Of VelratoInvoiceExpenseLine))
        Dim snapshotRows = If(expectedRows, lines)
        ' Only saved rows (ExpenseID > 0) count. Duplicate IDs inside expectedRows make
        ' ToDictionary throw; duplicates in lines are already rejected by SaveRows.
        Dim savedByID = snapshotRows.Where(Function(l) l.ExpenseID > 0).ToDictionary(Function(l) l.ExpenseID)
        If existing.Count <> savedByID.Count Then
            Throw New DBConcurrencyException("تغيرت مصاريف المستند بواسطة مستخدم آخر. أعد فتح المستند قبل حفظها.")
        End If
        For Each saved In existing
            Dim expected As VelratoInvoiceExpenseLine = Nothing
            ' A snapshot row without a RowVersion is treated as changed, as is any database row
            ' missing from the snapshot.
            If Not savedByID.TryGetValue(saved.ExpenseID, expected) OrElse expected.RowVersion Is Nothing OrElse Not saved.RowVersion.SequenceEqual(expected.RowVersion) Then
                Throw New DBConcurrencyException("تغير سطر مصروف بواسطة مستخدم آخر. أعد فتح المستند قبل حفظه.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Connection-string entry: it calls SilaBranchMode.RequireCompanionWrite before connecting,
    ''' then runs the save in its own Serializable transaction. An exception leaves the transaction
    ''' uncommitted, so the Using block disposes it and no partial change is kept.
    ''' </summary>
    Public Shared Sub SaveLines(connectionString As String, invoice As Long, sheet As Long, lines As IEnumerable(Of VelratoInvoiceExpenseLine), Optional mode As SilaInvoiceExpenseAllocationMode? = Nothing, Optional expectedRows As IEnumerable(Of VelratoInvoiceExpenseLine) = Nothing)
        SilaBranchMode.RequireCompanionWrite(SilaBranchHeader.Invoice, invoice, sheet)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                SaveLines(con, tx, invoice, sheet, lines, mode, expectedRows)
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Overload that leaves the allocation mode untouched while still passing a snapshot.
    ''' </summary>
    Public Shared Sub SaveLines(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, lines As IEnumerable(Of VelratoInvoiceExpenseLine), expectedRows As IEnumerable(Of VelratoInvoiceExpenseLine))
        SaveLines(con, tx, invoice, sheet, lines, Nothing, expectedRows)
    End Sub

    ''' <summary>
    ''' Order matters. Header first locks the invoice and demands draft state, then lines are
    ''' synchronised, and the mode is written only when supplied, all in the caller's transaction.
    ''' </summary>
    Public Shared Sub SaveLines(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, lines As IEnumerable(Of VelratoInvoiceExpenseLine), Optional mode As SilaInvoiceExpenseAllocationMode? = Nothing, Optional expectedRows As IEnumerable(Of VelratoInvoiceExpenseLine) = Nothing)
        Header(con, tx, invoice, sheet, True)
        SaveRows(con, tx, invoice, sheet, lines, expectedRows, False)
        If mode.HasValue Then
            SaveAllocationMode(con, tx, invoice, sheet, mode.Value)
        End If
    End Sub

    ''' <summary>
    ''' Template save: the product id must be positive, and its non-deleted TblItem row is locked
    ''' with UPDLOCK and HOLDLOCK for the transaction. There is no draft rule for templates, and
    ''' sheet is passed as 0 throughout.
    ''' </summary>
    Public Shared Sub SaveTemplate(connectionString As String, product As Long, lines As IEnumerable(Of VelratoInvoiceExpenseLine), Optional expectedRows As IEnumerable(Of VelratoInvoiceExpenseLine) = Nothing)
        If product <= 0 Then
            Throw New ArgumentException("اختر المنتج أولاً.")
        End If
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.TblItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@product AND ISNULL(Del,0)<>1", con, tx)
                    cmd.Parameters.Add("@product", SqlDbType.BigInt).Value = product
                    If Number(cmd.ExecuteScalar()) <> 1D Then
                        Throw New InvalidOperationException("منتج القالب غير موجود.")
                    End If
                End Using
                SaveRows(con, tx, product, 0, lines, expectedRows, True)
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Synchronises stored rows with the given list. It rejects duplicates, checks the snapshot,
    ''' validates every line before any write so a bad line aborts before deletes run, then deletes
    ''' rows missing from the list and updates or inserts the rest. A line with ExpenseID &gt; 0 is
    ''' an update, and 0 or below is an insert.
    ''' </summary>
    Private Shared Sub SaveRows(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, input As IEnumerable(Of VelratoInvoiceExpenseLine), expectedRows As IEnumerable(Of VelratoInvoiceExpenseLine), template As Boolean)
        Dim lines = input.ToList()
        ' Only positive IDs are checked, so any number of new lines may share ExpenseID 0.
        If lines.Where(Function(l) l.ExpenseID > 0).GroupBy(Function(l) l.ExpenseID).Any(Function(g) g.Count() > 1) Then
            Throw New ArgumentException("سطر المصروف مكرر.")
        End If
        Dim existing = ReadLines(con, tx, invoice, sheet, template)
        AssertSnapshot(existing, lines, expectedRows)
        For Each line In lines
            ValidateLine(con, tx, line, template)
        Next
        Dim storageTable = If(template, "TblTarkebaExpense", "TblFatoraExpense")
        Dim idColumn = If(template, "TemplateExpenseID", "ExpenseID")
        Dim parentWhere = If(template, "MontajID=@invoice", "FatoraID=@invoice AND DocumentType=@sheet")
        ' Rows read from the database whose ID matches no incoming line are deleted. The DELETE
        ' also matches RowVersion, so a row changed since ReadLines affects 0 rows and raises
        ' DBConcurrencyException.
        For Each saved In existing.Where(Function(nl) lines.All(Function(l) l.ExpenseID <> nl.ExpenseID))
            Using cmd As New SqlCommand("DELETE FROM dbo." & storageTable & " WHERE " & parentWhere & " AND " & idColumn & "=@id AND RowVersion=@version", con, tx)
                AddInvoice(cmd, invoice, sheet)
                cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = saved.ExpenseID
                cmd.Parameters.Add("@version", SqlDbType.Timestamp).Value = saved.RowVersion
                If cmd.ExecuteNonQuery() <> 1 Then
                    Throw New DBConcurrencyException("تغير سطر المصروف قبل حذفه.")
                End If
            End Using
        Next
        For Each line In lines
            ' Template rows store only account, currency, note and sort order; rate, amount,
            ' template link and product are written only for invoice lines, although every
            ' parameter is bound either way.
            Dim insertColumns = If(template, "MontajID,TreeID,CurrID,Note,SortOrder", "FatoraID,DocumentType,TreeID,CurrID,CurrSarf,CurrCredit,Note,SortOrder,TemplateExpenseID,SourceProductID")
            Dim insertValues = If(template, "@invoice,@tree,@curr,@note,@sort", "@invoice,@sheet,@tree,@curr,@rate,@credit,@note,@sort,@template,@product")
            Dim updateSet = "TreeID=@tree,CurrID=@curr,Note=@note,SortOrder=@sort" & If(template, "", ",CurrSarf=@rate,CurrCredit=@credit,TemplateExpenseID=@template,SourceProductID=@product")
            ' One batch per line: the UPDATE (keyed by parent, id and RowVersion) or INSERT sends
            ' its key and new RowVersion into a table variable, and the final SELECT returns it.
            ' An INSERT always yields a row, while a stale RowVersion makes the UPDATE match
            ' nothing, and the empty result becomes DBConcurrencyException below.
            Dim sql = "DECLARE @written TABLE(KeyValue bigint, RowVersion binary(8)); " & If(line.ExpenseID > 0, "UPDATE dbo." & storageTable & " SET " & updateSet & " OUTPUT inserted." & idColumn & ",inserted.RowVersion INTO @written WHERE " & parentWhere & " AND " & idColumn & "=@id AND RowVersion=@version", "INSERT dbo." & storageTable & "(" & insertColumns & ") OUTPUT inserted." & idColumn & ",inserted.RowVersion INTO @written VALUES(" & insertValues & ")") & "; SELECT KeyValue, RowVersion FROM @written;"
            Using cmd As New SqlCommand(sql, con, tx)
                AddInvoice(cmd, invoice, sheet)
                cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = line.TreeID
                cmd.Parameters.Add("@curr", SqlDbType.BigInt).Value = line.CurrID
                cmd.Parameters.Add("@note", SqlDbType.NVarChar, -1).Value = If(line.Note, "")
                cmd.Parameters.Add("@sort", SqlDbType.Int).Value = line.SortOrder
                AddDecimal(cmd, "@rate", line.CurrSarf, 4)
                ' The amount is stored already rounded to three decimals, the same rounding
                ' SumExpenseLines and the journals apply to amounts.
                AddDecimal(cmd, "@credit", Amount(line.CurrCredit), 3)
                cmd.Parameters.Add("@template", SqlDbType.BigInt).Value = If(line.TemplateExpenseID.HasValue, CType(line.TemplateExpenseID.Value, Object), DBNull.Value)
                cmd.Parameters.Add("@product", SqlDbType.BigInt).Value = line.SourceProductID
                cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = line.ExpenseID
                ' New lines have no version; this fallback only gives the parameter a value, and
                ' the INSERT branch never reads @version.
                cmd.Parameters.Add("@version", SqlDbType.Timestamp).Value = If(line.RowVersion, New Byte(7) {})
                Using dr = cmd.ExecuteReader()
                    If Not dr.Read() Then Throw New DBConcurrencyException("تغير سطر المصروف قبل حفظه.")
                End Using
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Runs the template copy in its own Serializable transaction and commits it.
    ''' </summary>
    Public Shared Sub CopyTemplateDefaults(connectionString As String, invoice As Long, sheet As Long, product As Long)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                CopyTemplateDefaults(con, tx, invoice, sheet, product)
                tx.Commit()
            End Using
        End Using
    End Sub

    Public Shared Sub CopyTemplateDefaults(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, product As Long)
        ' Only manufacturing invoices (FormType 14) receive template defaults; others return
        ' quietly after Header has still demanded a locked draft.
        If N(Header(con, tx, invoice, sheet, True), "FormType") <> 14D Then Return
        ' Adds one zero-amount line per template row of the product not yet present on the
        ' invoice, matched by TemplateExpenseID, so running it twice adds nothing the second time.
        ' The rate comes from the currency, with 0 or null mapped to 1, and SourceProductID
        ' records the template's MontajID. The locked NOT EXISTS keeps two concurrent copies from
        ' both inserting.
        Using cmd As New SqlCommand("INSERT dbo.TblFatoraExpense(FatoraID,DocumentType,TreeID,CurrID,CurrSarf,CurrCredit,Note,SortOrder,TemplateExpenseID,SourceProductID) SELECT @invoice,@sheet,t.TreeID,t.CurrID,ISNULL(NULLIF(c.CurrSarf,0),1),0,t.Note,t.SortOrder,t.TemplateExpenseID,t.MontajID FROM dbo.TblTarkebaExpense t LEFT JOIN dbo.TblCurrency c ON c.CurrID=t.CurrID WHERE t.MontajID=@product AND NOT EXISTS(SELECT 1 FROM dbo.TblFatoraExpense e WITH(UPDLOCK,HOLDLOCK) WHERE e.FatoraID=@invoice AND e.DocumentType=@sheet AND e.TemplateExpenseID=t.TemplateExpenseID)", con, tx)
            AddInvoice(cmd, invoice, sheet)
            cmd.Parameters.Add("@product", SqlDbType.BigInt).Value = product
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Reads the stored mode without a transaction, allowing deleted invoices. A null
    ''' ExpenseAllocationMode reads as 0 and is cast to the enum without an IsDefined check.
    ''' </summary>
    Public Shared Function LoadAllocationMode(connectionString As String, invoice As Long, sheet As Long) As SilaInvoiceExpenseAllocationMode
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return CType(Convert.ToInt32(N(Header(con, Nothing, invoice, sheet, False, True), "ExpenseAllocationMode")), SilaInvoiceExpenseAllocationMode)
        End Using
    End Function

    ''' <summary>
    ''' Connection-string entry that runs RequireCompanionWrite and then the update in its own
    ''' Serializable transaction.
    ''' </summary>
    Public Shared Sub SaveAllocationMode(connectionString As String, invoice As Long, sheet As Long, mode As SilaInvoiceExpenseAllocationMode)
        SilaBranchMode.RequireCompanionWrite(SilaBranchHeader.Invoice, invoice, sheet)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                SaveAllocationMode(con, tx, invoice, sheet, mode)
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Header runs before the enum check, so a non-draft invoice fails first. IsDefined rejects
    ''' integers cast to the enum that match no named member, and the value is stored as its
    ''' integer.
    ''' </summary>
    Public Shared Sub SaveAllocationMode(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, mode As SilaInvoiceExpenseAllocationMode)
        Header(con, tx, invoice, sheet, True)
        If Not [Enum].IsDefined(GetType(SilaInvoiceExpenseAllocationMode), mode) Then
            Throw New ArgumentOutOfRangeException(NameOf(mode))
        End If
        Using cmd As New SqlCommand("UPDATE dbo.TblFatora SET ExpenseAllocationMode=@mode WHERE FatoraID=@invoice AND DocumentType=@sheet", con, tx)
            AddInvoice(cmd, invoice, sheet)
            cmd.Parameters.Add("@mode", SqlDbType.Int).Value = CInt(mode)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Connection-string entry for percentage-only input, in its own Serializable transaction.
    ''' </summary>
    Public Shared Sub SaveAllocationPercentages(connectionString As String, invoice As Long, sheet As Long, percentages As IDictionary(Of Long, Decimal))
        SilaBranchMode.RequireCompanionWrite(SilaBranchHeader.Invoice, invoice, sheet)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                SaveAllocationPercentages(con, tx, invoice, sheet, percentages)
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Each percentage becomes an input with no ManualAmount, so this path also writes NULL to
    ''' ManualExpenseAllocation and clears any fixed amount on those lines. Lines not in the
    ''' dictionary are left as they are.
    ''' </summary>
    Public Shared Sub SaveAllocationPercentages(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, percentages As IDictionary(Of Long, Decimal))
        If percentages Is Nothing Then
            Throw New ArgumentNullException(NameOf(percentages))
        End If
        SaveAllocationInputs(con, tx, invoice, sheet, percentages.ToDictionary(Function(pair) pair.Key, Function(pair) New VelratoInvoiceExpenseAllocationInput With {.Percent = pair.Value}))
    End Sub

    ''' <summary>
    ''' Connection-string entry for percentage and fixed-amount input, in its own Serializable
    ''' transaction.
    ''' </summary>
    Public Shared Sub SaveAllocationInputs(connectionString As String, invoice As Long, sheet As Long, inputs As IDictionary(Of Long, VelratoInvoiceExpenseAllocationInput))
        SilaBranchMode.RequireCompanionWrite(SilaBranchHeader.Invoice, invoice, sheet)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                SaveAllocationInputs(con, tx, invoice, sheet, inputs)
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Updates TblFatoraHaraka lines whose IDNumber is the dictionary key and which belong to this
    ''' invoice. Each pair is validated just before its own update, so earlier lines may already be
    ''' written when a later one throws; only the surrounding transaction undoes them. A key that
    ''' matches no line of this invoice raises DBConcurrencyException.
    ''' </summary>
    Public Shared Sub SaveAllocationInputs(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, inputs As IDictionary(Of Long, VelratoInvoiceExpenseAllocationInput))
        If inputs Is Nothing Then
            Throw New ArgumentNullException(NameOf(inputs))
        End If
        Header(con, tx, invoice, sheet, True)
        For Each pair In inputs
            Dim input = pair.Value
            If input Is Nothing Then
                Throw New ArgumentException("بيانات توزيع سطر الفاتورة غير مكتملة.", NameOf(inputs))
            End If
            ' Percent 0 through 100 inclusive is stored rounded to six decimals; a fixed amount
            ' must be zero or more and is stored at three decimals.
            If input.Percent < 0D OrElse input.Percent > 100D Then
                Throw New ArgumentOutOfRangeException(NameOf(inputs), "نسبة توزيع التكلفة يجب أن تكون بين صفر و100.")
            End If
            If input.ManualAmount.HasValue AndAlso input.ManualAmount.Value < 0D Then
                Throw New ArgumentOutOfRangeException(NameOf(inputs), "مبلغ المصاريف المحمل لا يمكن أن يكون سالباً.")
            End If
            Using cmd As New SqlCommand("UPDATE dbo.TblFatoraHaraka SET CostAllocationPercent=@percent,ManualExpenseAllocation=@manual WHERE IDNumber=@line AND FatoraID=@invoice AND DocumentType=@sheet", con, tx)
                AddInvoice(cmd, invoice, sheet)
                cmd.Parameters.Add("@line", SqlDbType.BigInt).Value = pair.Key
                AddDecimal(cmd, "@percent", UnitCost(input.Percent), 6)
                ' The parameter is first added with a typed value so its precision and scale are
                ' set, then swapped for DBNull when no fixed amount was given.
                AddDecimal(cmd, "@manual", If(input.ManualAmount.HasValue, Amount(input.ManualAmount.Value), 0D), 3)
                If Not input.ManualAmount.HasValue Then
                    cmd.Parameters("@manual").Value = DBNull.Value
                End If
                If cmd.ExecuteNonQuery() <> 1 Then
                    Throw New DBConcurrencyException("تغير سطر الفاتورة قبل حفظ توزيع المصاريف.")
                End If
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Reads legacy sources on a fresh connection with no transaction.
    ''' </summary>
    Public Shared Function LoadLegacySources(connectionString As String, invoice As Long, sheet As Long) As DataTable
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return LoadLegacySources(con, Nothing, invoice, sheet)
        End Using
    End Function

    ''' <summary>
    ''' Common shape for legacy and work-order sources, which the journal methods consume directly.
    ''' Rows.Add calls pass values by position, so the order SourceKind, SourceDocumentType,
    ''' SourceDocumentID, SourceQaidID, SourceLineID, SourceTreeID, SourceTreeCostID, EsalID,
    ''' BaseAmount, IsPosted, Note must stay as it is.
    ''' </summary>
    Private Shared Function SourceTable() As DataTable
        Dim table As New DataTable()
        table.Columns.Add("SourceKind", GetType(String))
        For Each name In {"SourceDocumentType", "SourceDocumentID", "SourceQaidID", "SourceLineID", "SourceTreeID", "SourceTreeCostID", "EsalID"}
            table.Columns.Add(name, GetType(Long))
        Next
        table.Columns.Add("BaseAmount", GetType(Decimal))
        table.Columns.Add("IsPosted", GetType(Boolean))
        table.Columns.Add("Note", GetType(String))
        Return table
    End Function

    ''' <summary>
    ''' Remaining value of one journal line: actual (ma - da, rounded) minus what non-draft,
    ''' non-deleted invoices other than this one have already recorded against it as kind R or H.
    ''' Excluding the current invoice lets it be re-posted without counting its own earlier records.
    ''' For example, actual 100 with 30 and 45 used elsewhere returns 25, while 120 used throws.
    ''' </summary>
    Private Shared Function AvailableSource(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, line As Long, actual As Decimal) As Decimal
        Dim used As Decimal
        Using cmd As New SqlCommand("SELECT ISNULL(SUM(s.BaseAmount),0) FROM dbo.TblFatoraCostSource s WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblFatora f ON f.FatoraID=s.FatoraID AND f.DocumentType=s.DocumentType WHERE s.SourceKind IN(N'R',N'H') AND s.SourceLineID=@line AND ISNULL(s.Del,0)<>1 AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND NOT(s.FatoraID=@invoice AND s.DocumentType=@sheet)", con, tx)
            AddInvoice(cmd, invoice, sheet)
            cmd.Parameters.Add("@line", SqlDbType.BigInt).Value = line
            used = Number(cmd.ExecuteScalar())
        End Using
        If used > actual Then
            Throw New InvalidOperationException("استهلاك مصدر المصروف أكبر من قيمته المثبتة؛ يلزم مراجعة المصدر.")
        End If
        Return Amount(actual - used)
    End Function

    ''' <summary>
    ''' Collects expense sources already recorded as TblEsal rows pointing at this invoice. Each
    ''' non-deleted row yields either one unposted row carrying its own EsalAlQema, or posted rows
    ''' for the still-available part of each matching debit line of its linked journal.
    ''' </summary>
    Public Shared Function LoadLegacySources(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As DataTable
        Dim table = SourceTable()
        Dim sourceLines As New HashSet(Of Long)()
        For Each row As DataRow In Query(con, tx, "SELECT * FROM dbo.TblEsal WITH(UPDLOCK,HOLDLOCK) WHERE FatoraMasrofID=@invoice AND FatoraType=@sheet AND ISNULL(Del,0)<>1 ORDER BY IDNumber", invoice, sheet).Rows
            Dim qaidId As Long = Convert.ToInt64(N(row, "QaidID"))
            ' The Esal row's QaidID is bound through the @invoice slot with sheet 0. Only
            ' non-deleted, non-draft lines with ma greater than da, under a non-deleted, non-draft
            ' TblQaidNo header, qualify.
            Dim sourceQaid = Query(con, tx, "SELECT q.* FROM dbo.TblQaid q WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE q.QaidID=@invoice AND ISNULL(q.Del,0)<>1 AND ISNULL(q.DocumentWait,1)<>1 AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,1)<>1 AND ISNULL(q.ma,0)>ISNULL(q.da,0) ORDER BY q.IDNumber", qaidId, 0)
            Dim treeID As Long = Convert.ToInt64(N(row, "TreeID_ma"))
            ' A TreeID_ma of 0 accepts debit lines on any account; otherwise only lines on that
            ' account are taken.
            Dim debitRows = sourceQaid.Rows.Cast(Of DataRow)().Where(Function(r) treeID = 0 OrElse N(r, "TreeID") = treeID).ToList()
            ' Unposted branch for a draft Esal row or one without qualifying debit lines. A
            ' non-draft row with a positive EsalAlQema here throws, so only drafts or zero-value
            ' rows reach the IsPosted = False record. That record has SourceLineID 0 and takes the
            ' cost center from TreeCostID_ma, falling back to TreeCostID.
            If Not (N(row, "DocumentWait", 1) <> 1 AndAlso debitRows.Count > 0) Then
                If N(row, "DocumentWait", 1) <> 1 AndAlso N(row, "EsalAlQema") > 0D Then
                    Throw New InvalidOperationException("سند مصروف معتمد دون جانب مدين مثبت وصالح؛ راجع السند قبل اعتماد الفاتورة.")
                End If
                table.Rows.Add("R", CLng(N(row, "DocumentType")), CLng(N(row, "IDNumber")), qaidId, 0L, treeID, CLng(N(row, "TreeCostID_ma", N(row, "TreeCostID"))), CLng(N(row, "EsalID")), N(row, "EsalAlQema"), False, Convert.ToString(row("EsalNote")))
            Else
                ' Without an account filter, debit lines on more than one account cannot be tied
                ' to a single source, so the method throws.
                If treeID = 0 AndAlso debitRows.Select(Function(r) N(r, "TreeID")).Distinct().Count() > 1 Then Throw New InvalidOperationException("مصدر مصروف قديم يضم أكثر من حساب مدين دون تحديد حسابه الأصلي؛ راجع السند رقم " & N(row, "EsalID").ToString(Globalization.CultureInfo.InvariantCulture) & ".")
                For Each selected In debitRows
                    ' sourceLines spans all Esal rows of the invoice, so two Esal rows resolving
                    ' to the same journal line throw instead of counting it twice.
                    If Not sourceLines.Add(Convert.ToInt64(N(selected, "IDNumber"))) Then
                        Throw New InvalidOperationException("توجد سندات مصروف تشترك في الجانب المدين نفسه من القيد؛ راجع ربطها قبل الاعتماد.")
                    End If
                    ' Each debit line contributes only what other invoices have not yet consumed;
                    ' a line with nothing left adds no row.
                    Dim available = AvailableSource(con, tx, invoice, sheet, CLng(N(selected, "IDNumber")), Amount(N(selected, "ma") - N(selected, "da")))
                    If available > 0D Then
                        table.Rows.Add("R", CLng(N(row, "DocumentType")), CLng(N(row, "IDNumber")), qaidId, CLng(N(selected, "IDNumber")), CLng(N(selected, "TreeID")), CLng(N(selected, "TreeCostID")), CLng(N(row, "EsalID")), available, True, Convert.ToString(row("EsalNote")))
                    End If
                Next
            End If
        Next
        Return table
    End Function
    ''' <summary>
    ''' Total of the posted legacy rows only, since unposted drafts carry no journal line yet.
    ''' </summary>
    Public Shared Function SumPostedLegacyExpenses(connectionString As String, invoice As Long, sheet As Long) As Decimal
        Return LoadLegacySources(connectionString, invoice, sheet).Rows.Cast(Of DataRow)().Where(Function(r) CBool(r("IsPosted"))).Sum(Function(r) N(r, "BaseAmount"))
    End Function

    ''' <summary>
    ''' Same sum inside the caller's transaction.
    ''' </summary>
    Public Shared Function SumPostedLegacyExpenses(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As Decimal
        Return LoadLegacySources(con, tx, invoice, sheet).Rows.Cast(Of DataRow)().Where(Function(r) CBool(r("IsPosted"))).Sum(Function(r) N(r, "BaseAmount"))
    End Function

    ''' <summary>
    ''' Picks kind-H sources from journal lines tagged with the work order to cover a requested base
    ''' amount, or, with allAvailable, everything still available. A request of 0 without
    ''' allAvailable returns an empty table before the work order is checked, so invoices with no
    ''' work order can call it with 0.
    ''' </summary>
    Private Shared Function WorkOrderSources(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, workOrder As Long, requested As Decimal, Optional allAvailable As Boolean = False) As DataTable
        Dim table = SourceTable()
        If requested < 0D Then Throw New ArgumentOutOfRangeException(NameOf(requested), "تحميل أمر العمل لا يمكن أن يكون سالباً.")
        If requested <= 0D AndAlso Not allAvailable Then Return table
        If workOrder <= 0 Then Throw New InvalidOperationException("تحميل أمر العمل يتطلب أمر عمل صحيحاً.")
        ' Any non-deleted, non-draft invoice of sheet type 16 on this work order that has no
        ' kind-H source record stops the load.
        If Query(con, tx, "SELECT f.FatoraID FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.GarmetraAmalID=@invoice AND s.DocumentType=16 AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND NOT EXISTS(SELECT 1 FROM dbo.TblFatoraCostSource c WHERE c.FatoraID=f.FatoraID AND c.DocumentType=f.DocumentType AND c.SourceKind=N'H' AND ISNULL(c.Del,0)<>1)", workOrder, 0).Rows.Count > 0 Then
            Throw New InvalidOperationException("أمر العمل له مستند استلام أو إقفال معتمد سابق دون مرجع استهلاك؛ راجع التحميل السابق قبل إعادة استخدام تكلفته.")
        End If
        ' Candidate lines: non-deleted, non-draft, net-debit lines of the work order under a valid
        ' TblQaidNo header, locked and in IDNumber order, which is also the order they are
        ' consumed in.
        Dim orderRows = Query(con, tx, "SELECT q.* FROM dbo.TblQaid q WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE q.GarmetraAmalID=@invoice AND ISNULL(q.Del,0)<>1 AND ISNULL(q.DocumentWait,1)<>1 AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,1)<>1 AND ISNULL(q.ma,0)>ISNULL(q.da,0) ORDER BY q.IDNumber", workOrder, 0)
        Dim remaining = Amount(requested)
        Dim legacyTable = LoadLegacySources(con, tx, invoice, sheet)
        Dim posted = legacyTable.Rows.Cast(Of DataRow)().Where(Function(r) CBool(r("IsPosted"))).Select(Function(r) Convert.ToInt64(N(r, "SourceLineID"))).ToHashSet()
        ' Net value of the work order: ma - da over all its valid lines, credits included, leaving
        ' out journals that belong to non-deleted, non-draft invoices of sheet types 14 or 16.
        Dim used = Query(con, tx, "SELECT ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) AS NetAmount FROM dbo.TblQaid q WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE q.GarmetraAmalID=@invoice AND ISNULL(q.Del,0)<>1 AND ISNULL(q.DocumentWait,1)<>1 AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,1)<>1 AND NOT EXISTS(SELECT 1 FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.QaidID=q.QaidID AND s.DocumentType IN(14,16) AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1)", workOrder, 0)
        ' R and H consumption by other invoices on the work order's lines; @currentinvoice and
        ' @currentsheet exclude this invoice's own earlier records.
        Dim consumed = Query(con, tx, "SELECT ISNULL(SUM(c.BaseAmount),0) AS UsedAmount FROM dbo.TblFatoraCostSource c WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblQaid q ON q.IDNumber=c.SourceLineID JOIN dbo.TblFatora f ON f.FatoraID=c.FatoraID AND f.DocumentType=c.DocumentType WHERE q.GarmetraAmalID=@invoice AND c.SourceKind IN(N'R',N'H') AND ISNULL(c.Del,0)<>1 AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND NOT(c.FatoraID=@currentinvoice AND c.DocumentType=@currentsheet)", workOrder, 0, invoice, sheet)
        Dim currentOrderLines = orderRows.Rows.Cast(Of DataRow)().Select(Function(r) Convert.ToInt64(N(r, "IDNumber"))).ToHashSet()
        ' Part of the work order's lines that this invoice already claims through posted legacy
        ' sources, subtracted so it is not counted twice.
        Dim postedThroughOrder = legacyTable.Rows.Cast(Of DataRow)().Where(Function(r) CBool(r("IsPosted")) AndAlso currentOrderLines.Contains(Convert.ToInt64(N(r, "SourceLineID")))).Sum(Function(r) N(r, "BaseAmount"))
        ' Worked case: net 1,000, consumed elsewhere 300, posted through legacy 200 gives
        ' available 500. A request of 600 then throws, and allAvailable replaces remaining with
        ' 500.
        Dim available = Math.Max(0D, Amount(N(used.Rows(0), "NetAmount") - N(consumed.Rows(0), "UsedAmount") - postedThroughOrder))
        If allAvailable Then remaining = available
        If requested > available Then Throw New InvalidOperationException("تحميل أمر العمل يتجاوز صافي التكلفة المعتمدة المتاحة بعد التسويات والتحميل السابق.")
        For Each selected As DataRow In orderRows.Rows
            ' Lines posted by this invoice's own journal are never used as its sources.
            If N(selected, "DocumentID") <> invoice OrElse N(selected, "DocumentType") <> sheet Then
                Dim selectedLineID = Convert.ToInt64(N(selected, "IDNumber"))
                ' Lines already taken as legacy sources are skipped, as are lines whose journal
                ' belongs to a non-deleted, non-draft invoice of sheet type 14 or 16.
                If posted.Contains(selectedLineID) Then Continue For
                Dim invoiceCount = Query(con, tx, "SELECT f.FatoraID FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.QaidID=@invoice AND s.DocumentType IN(14,16) AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1", Convert.ToInt64(N(selected, "QaidID")), 0).Rows.Count
                If invoiceCount > 0 Then Continue For
                Dim sourceAvailable = AvailableSource(con, tx, invoice, sheet, selectedLineID, Amount(N(selected, "ma") - N(selected, "da")))
                ' Greedy fill in IDNumber order. With 500 remaining and lines having 200 and 400
                ' available, the first gives 200 and the second 300, and the loop stops at zero.
                Dim apply = Math.Min(remaining, sourceAvailable)
                If apply > 0D Then
                    ' H rows store the work order as SourceDocumentID, EsalID 0 and IsPosted True.
                    table.Rows.Add("H", CLng(N(selected, "DocumentType")), workOrder, CLng(N(selected, "QaidID")),
                        selectedLineID, CLng(N(selected, "TreeID")), CLng(N(selected, "TreeCostID")), 0L,
                        apply, True, Convert.ToString(selected("Note")))
                    remaining -= apply
                End If
                If remaining = 0D Then Exit For
            End If
        Next
        ' Throws when the per-line availabilities cannot cover the amount that passed the
        ' aggregate check.
        If remaining > 0D Then Throw New InvalidOperationException("تحميل أمر العمل يتجاوز التكلفة المعتمدة المتاحة بعد خصم التحميل السابق.")
        Return table
    End Function

    ''' <summary>
    ''' Opens a Serializable transaction even though it only reads, so the locks taken by
    ''' WorkOrderSources last until the commit. A non-positive work order returns 0 without
    ''' connecting.
    ''' </summary>
    Public Shared Function GetAvailableWorkOrderExpense(connectionString As String, invoice As Long, sheet As Long, workOrder As Long) As Decimal
        If workOrder <= 0 Then Return 0D
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Dim available = GetAvailableWorkOrderExpense(con, tx, invoice, sheet, workOrder)
                tx.Commit()
                Return available
            End Using
        End Using
    End Function

    ''' <summary>
    ''' requested 0 with allAvailable makes WorkOrderSources take every available line, so the sum
    ''' is the full loadable amount.
    ''' </summary>
    Public Shared Function GetAvailableWorkOrderExpense(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, workOrder As Long) As Decimal
        If workOrder <= 0 Then Return 0D
        Return WorkOrderSources(con, tx, invoice, sheet, workOrder, 0D, True).Rows.Cast(Of DataRow)().Sum(Function(row) N(row, "BaseAmount"))
    End Function

    ''' <summary>
    ''' Gathers the three manufacturing expense parts: expense lines, posted legacy sources, and
    ''' work-order sources sized to workOrderAmount, with the work order read from the header. The
    ''' default of 0 yields no work-order part.
    ''' </summary>
    Public Shared Function GetManufacturingExpenseTotals(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, Optional workOrderAmount As Decimal = 0D) As VelratoManufacturingExpenseTotals
        Dim row = Header(con, tx, invoice, sheet)
        Dim sources = WorkOrderSources(con, tx, invoice, sheet, Convert.ToInt64(N(row, "GarmetraAmalID")), workOrderAmount)
        Return New VelratoManufacturingExpenseTotals With {
            .NewExpenses = SumExpenseLines(LoadLines(con, tx, invoice, sheet)),
            .LegacyExpenses = SumPostedLegacyExpenses(con, tx, invoice, sheet),
            .WorkOrderExpenses = sources.Rows.Cast(Of DataRow)().Sum(Function(r) N(r, "BaseAmount"))}
    End Function

    ''' <summary>
    ''' The caller's work order must still match the header. The amount to load is the AltahmelQema
    ''' total of lines with KmiaShra &gt; 0 and KmiaPay = 0, the same line filter ApplyInvoiceCosts
    ''' uses for form 14, and WorkOrderSources must cover it exactly or throw.
    ''' </summary>
    Public Shared Function GetManufacturingLoadedAmount(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, workOrderID As Long) As Decimal
        Dim row = Header(con, tx, invoice, sheet)
        If workOrderID <> Convert.ToInt64(N(row, "GarmetraAmalID")) Then
            Throw New InvalidOperationException("تغير أمر العمل المرتبط بالمستند.")
        End If
        Dim loaded = Query(con, tx, "SELECT ISNULL(SUM(AltahmelQema),0) AS LoadedAmount FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(KmiaShra,0)>0 AND ISNULL(KmiaPay,0)=0", invoice, sheet)
        Return GetManufacturingExpenseTotals(con, tx, invoice, sheet, N(loaded.Rows(0), "LoadedAmount")).Total
    End Function

    ''' <summary>
    ''' Loads the invoice's inventory lines with their ItemType and the header rate, locked; for
    ''' form 14 only lines with KmiaShra &gt; 0 and KmiaPay = 0 are included. It previews the split
    ''' of expenseAmount, then writes the four cost columns back for every returned line. Each
    ''' update must hit exactly one row or DBConcurrencyException rolls back with the caller's
    ''' transaction.
    ''' </summary>
    Public Shared Function ApplyInvoiceCosts(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, expenseAmount As Decimal, mode As SilaInvoiceExpenseAllocationMode, costAsLastPurchase As Boolean, Optional requireComplete As Boolean = True) As DataTable
        Dim headerRow = Header(con, tx, invoice, sheet)
        Dim formType = Convert.ToInt32(N(headerRow, "FormType"))
        Dim lines = Query(con, tx, "SELECT h.*,ISNULL(i.ItemType,0) AS ItemType,f.CurrSarf AS InvoiceCurrSarf FROM dbo.TblFatoraHaraka h WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblItem i ON i.ItemID=h.ItemID JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet " & If(formType = 14, "AND ISNULL(h.KmiaShra,0)>0 AND ISNULL(h.KmiaPay,0)=0 ", "") & "ORDER BY h.IDNumber", invoice, sheet)
        If Not lines.Columns.Contains("CurrSarf") Then lines.Columns.Add("CurrSarf", GetType(Decimal))
        If formType = 14 Then
            lines.Columns.Add("AllocationBaseCost", GetType(Decimal))
        End If
        lines.Columns.Add("AllocationBaseTotal", GetType(Decimal))
        For Each line In lines.Rows.Cast(Of DataRow)()
            ' A line with no positive rate of its own takes the header CurrSarf, or 1 when that is
            ' null.
            If N(line, "CurrSarf") <= 0D Then line("CurrSarf") = N(line, "InvoiceCurrSarf", 1D)
            If formType = 14 Then
                ' Manufacturing base is taken from CostBeforeExpenses, falling back to ItemCost
                ' when it is null, and the base total subtracts the expense already allocated. For
                ' example, InventoryCostTotal 1,050 with ExpenseAllocated 50 gives 1,000, so
                ' running again does not stack the earlier expense.
                line("AllocationBaseCost") = N(line, "CostBeforeExpenses", N(line, "ItemCost"))
                line("AllocationBaseTotal") = N(line, "InventoryCostTotal", N(line, "AllocationBaseCost") * N(line, "Kmia")) - N(line, "ExpenseAllocated")
            End If
        Next
        ' Purchases and returns first spread the header FatoraTotal over stocked lines;
        ' manufacturing goes straight to the general split.
        Dim result = If(formType = 2 OrElse formType = 4, PreviewPurchaseAllocation(lines, N(headerRow, "FatoraTotal"), N(headerRow, "CurrSarf"), expenseAmount, mode, requireComplete), PreviewAllocation(lines, expenseAmount, mode, requireComplete))
        ' Every returned row is written, including ineligible ones, which the preview resets to
        ' base cost with zero expense.
        For Each line In result.Rows.Cast(Of DataRow)()
            Using cmd As New SqlCommand("UPDATE dbo.TblFatoraHaraka SET CostBeforeExpenses=@before,ExpenseAllocated=@expense,InventoryCostTotal=@total,ItemCost=@cost WHERE IDNumber=@line AND FatoraID=@invoice AND DocumentType=@sheet", con, tx)
                AddInvoice(cmd, invoice, sheet)
                cmd.Parameters.Add("@line", SqlDbType.BigInt).Value = Convert.ToInt64(N(line, "IDNumber"))
                AddDecimal(cmd, "@before", N(line, "CostBeforeExpenses"), 6)
                AddDecimal(cmd, "@expense", N(line, "ExpenseAllocated"), 3)
                AddDecimal(cmd, "@total", N(line, "InventoryCostTotal"), 3)
                AddDecimal(cmd, "@cost", N(line, "ItemCost"), 6)
                If cmd.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("تغير سطر المخزون أثناء توزيع المصاريف.")
            End Using
        Next
        Return result
    End Function


    ''' <summary>
    ''' Pure preview that does no database work and changes only a copy. It fills missing line rates
    ''' with the invoice rate, builds AllocationBaseTotal and AllocationWeight from the header
    ''' total, then hands over to PreviewAllocation. There, AllocationBaseTotal becomes each row's
    ''' base and AllocationWeight its weight in value modes.
    ''' </summary>
    Public Shared Function PreviewPurchaseAllocation(lines As DataTable, totalBaseItems As Decimal, invoiceRate As Decimal, totalBaseExpense As Decimal, mode As SilaInvoiceExpenseAllocationMode, requireComplete As Boolean) As DataTable
        If lines Is Nothing Then Throw New ArgumentNullException(NameOf(lines))
        If totalBaseItems < 0D OrElse invoiceRate <= 0D Then Throw New InvalidOperationException("إجمالي المشتريات الأساسي أو صرفها غير صحيح.")

        Dim dt = lines.Copy()
        If Not dt.Columns.Contains("CurrSarf") Then dt.Columns.Add("CurrSarf", GetType(Decimal))
        For Each line In dt.Rows.Cast(Of DataRow)()
            If N(line, "CurrSarf") <= 0D Then line("CurrSarf") = invoiceRate
        Next
        If Not dt.Columns.Contains("AllocationBaseTotal") Then dt.Columns.Add("AllocationBaseTotal", GetType(Decimal))
        If Not dt.Columns.Contains("AllocationWeight") Then dt.Columns.Add("AllocationWeight", GetType(Decimal))

        NormalizePurchaseBaseTotals(dt, totalBaseItems, invoiceRate)
        Return PreviewAllocation(dt, totalBaseExpense, mode, requireComplete)
    End Function
    ''' <summary>
    ''' Spreads the purchase's goods value (gross minus services) over stocked lines in proportion
    ''' to each line's own base, so the line bases add up exactly to the header total in
    ''' thousandths. Services (ItemType 1) count their Sum × invoiceRate, and other lines with Kmia
    ''' of 0 or below keep 0.
    ''' </summary>
    Private Shared Sub NormalizePurchaseBaseTotals(lines As DataTable, gross As Decimal, invoiceRate As Decimal)
        Dim serviceTotal As Decimal
        Dim eligibleRowsBase As Decimal
        Dim eligibleRows As New List(Of DataRow)()
        Dim rowBases As New Dictionary(Of DataRow, Decimal)()
        For Each item In lines.Rows.Cast(Of DataRow)()
            item("AllocationBaseTotal") = 0D
            item("AllocationWeight") = 0D
            If N(item, "ItemType", N(item, "ExpenseItemType")) = 1D Then
                serviceTotal += N(item, "Sum") * invoiceRate
            ElseIf N(item, "Kmia") > 0D Then
                Dim quantity = N(item, "Kmia"), itemUnit = N(item, "UnitKmia", 1D), currencyRate = N(item, "CurrSarf")
                If itemUnit <= 0D OrElse currencyRate <= 0D Then Throw New InvalidOperationException("وحدة سطر المشتريات أو صرفه غير صحيح.")
                ' Line base is CurrSar × rate × Kmia ÷ UnitKmia when CurrSar is present; otherwise
                ' it is Sar × Kmia ÷ UnitKmia with no rate applied.
                Dim rowBase = If(lines.Columns.Contains("CurrSar") AndAlso Not item.IsNull("CurrSar"), (N(item, "CurrSar") * currencyRate * quantity) / itemUnit, (N(item, "Sar") * quantity) / itemUnit)
                If rowBase < 0D Then Throw New InvalidOperationException("تكلفة أساس سطر المشتريات لا يمكن أن تكون سالبة.")
                eligibleRows.Add(item) : rowBases(item) = rowBase
                item("AllocationWeight") = rowBase
                eligibleRowsBase += rowBase
            End If
        Next

        ' Goods total is the rounded gross minus the rounded service total. If no stocked line has
        ' value, the gross must be all services or the method throws.
        Dim goodsTotal = Amount(gross - Amount(serviceTotal))
        If goodsTotal < 0D Then Throw New InvalidOperationException("قيمة الخدمات تتجاوز إجمالي المشتريات الأساسي.")
        If eligibleRowsBase <= 0D Then
            If goodsTotal <> 0D Then Throw New InvalidOperationException("لا توجد سطور مخزنية بقيمة صحيحة تطابق إجمالي المشتريات.")
            Return
        End If

        ' Largest-remainder split in thousandths. Goods 100.000 over three equal bases gives
        ' 100,000 segments, 33,333.33 each. Flooring leaves 1 segment, which goes to the largest
        ' remainder, ties broken by lower IDNumber, giving 33.334, 33.333 and 33.333.
        Dim totalSegments = goodsTotal * 1000D
        Dim allocatedSegments = 0D
        Dim remainders As New Dictionary(Of DataRow, Decimal)()
        For Each row In eligibleRows
            Dim exactSegments = totalSegments * rowBases(row) / eligibleRowsBase
            Dim wholeSegments = Decimal.Floor(exactSegments)
            row("AllocationBaseTotal") = wholeSegments / 1000D
            remainders(row) = exactSegments - wholeSegments
            allocatedSegments += wholeSegments
        Next

        ' Each floor drops less than one segment, so the leftover is always below the number of
        ' eligible rows and the index stays in range.
        Dim remainingSegments = CInt(totalSegments - allocatedSegments)
        Dim ordered = eligibleRows.OrderByDescending(Function(line) remainders(line)).ThenBy(Function(line) N(line, "IDNumber")).ToList()
        For index = 0 To remainingSegments - 1
            ordered(index)("AllocationBaseTotal") = N(ordered(index), "AllocationBaseTotal") + 0.001D
        Next
    End Sub
    ''' <summary>
    ''' Refreshes the cost of every distinct item on the invoice in ItemID order, stopping at the
    ''' first failure and raising its message.
    ''' </summary>
    Public Shared Sub RefreshInvoiceItemCosts(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, costAsLastPurchase As Boolean)
        Dim items = Query(con, tx, "SELECT DISTINCT ItemID FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY ItemID", invoice, sheet)
        For Each row As DataRow In items.Rows
            Dim refresh = SilaItemCostService.RefreshItem(con, tx, Convert.ToInt64(N(row, "ItemID")), costAsLastPurchase)
            If Not refresh.Success Then Throw New InvalidOperationException(refresh.ErrorMessage)
        Next
    End Sub

    ''' <summary>
    ''' Inventory account of a store. A missing store or a null or non-positive StoreTreeID reads as
    ''' 0 or less and throws.
    ''' </summary>
    Private Shared Function StoreTree(con As SqlConnection, tx As SqlTransaction, store As Long) As Long
        Using cmd As New SqlCommand("SELECT StoreTreeID FROM dbo.TblStore WHERE StoreID=@store", con, tx)
            cmd.Parameters.Add("@store", SqlDbType.BigInt).Value = store
            Dim tree = Convert.ToInt64(Number(cmd.ExecuteScalar()))
            If tree <= 0 Then Throw New InvalidOperationException("مخزن حركة التكلفة لا يملك حساباً مخزنياً صحيحاً.")
            Return tree
        End Using
    End Function

    ''' <summary>
    ''' Inserts one non-draft TblQaid line under the given QaidID, with base debit in ma and credit
    ''' in da, and currency amounts in Currma and Currda. Currency amounts default to base ÷ rate. A
    ''' nominal value overrides this so the exact foreign amount is kept, e.g. 10.001 at rate 0.3
    ''' posts base 3.000 while 3.000 ÷ 0.3 would give 10.000.
    ''' </summary>
    Private Shared Sub JournalRow(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, qaid As Long, tree As Long, center As Long, currency As Long, rate As Decimal, debit As Decimal, credit As Decimal, note As String, Optional nominalCurrencyCredit As Decimal? = Nothing, Optional nominalCurrencyDebit As Decimal? = Nothing)
        If rate <= 0D Then Throw New InvalidOperationException("سعر صرف سطر القيد غير صحيح.")
        Dim debitCurrency As Decimal = If(nominalCurrencyDebit.HasValue, Amount(nominalCurrencyDebit.Value), Amount(debit / rate))
        Dim creditCurrency As Decimal = If(nominalCurrencyCredit.HasValue, Amount(nominalCurrencyCredit.Value), Amount(credit / rate))
        ' A line whose four amounts are all zero is not written.
        If debit = 0D AndAlso credit = 0D AndAlso debitCurrency = 0D AndAlso creditCurrency = 0D Then Return
        Using cmd As New SqlCommand("INSERT dbo.TblQaid(QaidID,DocumentType,DocumentID,TreeID,TreeCostID,CurrID,CurrSarf,ma,da,Currma,Currda,DocumentWait,Del,Note) VALUES(@qaid,@sheet,@invoice,@tree,@center,@curr,@rate,@debit,@credit,@currdebit,@currcredit,0,0,@note)", con, tx)
            AddInvoice(cmd, invoice, sheet)
            cmd.Parameters.Add("@qaid", SqlDbType.BigInt).Value = qaid
            cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = tree
            cmd.Parameters.Add("@center", SqlDbType.BigInt).Value = center
            cmd.Parameters.Add("@curr", SqlDbType.BigInt).Value = currency
            AddDecimal(cmd, "@rate", rate, 4)
            AddDecimal(cmd, "@debit", Amount(debit), 3)
            AddDecimal(cmd, "@credit", Amount(credit), 3)
            AddDecimal(cmd, "@currdebit", debitCurrency, 3)
            AddDecimal(cmd, "@currcredit", creditCurrency, 3)
            cmd.Parameters.Add("@note", SqlDbType.NVarChar, -1).Value = If(note, "")
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Records one consumed source for this invoice. These rows are what AvailableSource and
    ''' WorkOrderSources subtract for kinds R and H, and what BuildSavedManufacturingExpenseJournal
    ''' reads back.
    ''' </summary>
    Private Shared Sub RememberSource(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, kind As String, sourceSheet As Long, sourceDocument As Long, sourceQaid As Long, sourceLine As Long, tree As Long, center As Long, baseAmount As Decimal)
        Using cmd As New SqlCommand("INSERT dbo.TblFatoraCostSource(FatoraID,DocumentType,SourceKind,SourceDocumentType,SourceDocumentID,SourceQaidID,SourceLineID,SourceTreeID,SourceTreeCostID,BaseAmount,Del) VALUES(@invoice,@sheet,@kind,@sourcesheet,@document,@sourceqaid,@line,@tree,@center,@amount,0)", con, tx)
            AddInvoice(cmd, invoice, sheet)
            cmd.Parameters.Add("@kind", SqlDbType.NVarChar, 20).Value = kind
            cmd.Parameters.Add("@sourcesheet", SqlDbType.BigInt).Value = sourceSheet
            cmd.Parameters.Add("@document", SqlDbType.BigInt).Value = sourceDocument
            cmd.Parameters.Add("@sourceqaid", SqlDbType.BigInt).Value = sourceQaid
            cmd.Parameters.Add("@line", SqlDbType.BigInt).Value = sourceLine
            cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = tree
            cmd.Parameters.Add("@center", SqlDbType.BigInt).Value = center
            AddDecimal(cmd, "@amount", Amount(baseAmount), 3)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Posts the expense side of a purchase, purchase return or manufacturing journal under qaid.
    ''' It checks the form type, gathers lines and sources before wiping this invoice's old
    ''' cost-source rows, then writes the inventory-side rows, one credit per expense line and one
    ''' per moved source, and re-records every source. Purchases need ApplyInvoiceCosts to have run
    ''' first, because store totals come from ExpenseAllocated.
    ''' </summary>
    Public Shared Sub AppendExpenseJournal(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, qaid As Long, formType As Long, outputStore As Long, costCenter As Long, baseCurrency As Long, Optional workOrderAmount As Decimal = 0D)
        Dim headerRow = Header(con, tx, invoice, sheet)
        If N(headerRow, "FormType") <> formType Then Throw New InvalidOperationException("نوع مستند المصروف لا يطابق دفتره.")
        Dim lines = LoadLines(con, tx, invoice, sheet)
        Dim legacySources = LoadLegacySources(con, tx, invoice, sheet)
        Dim orderSources = WorkOrderSources(con, tx, invoice, sheet, Convert.ToInt64(N(headerRow, "GarmetraAmalID")), workOrderAmount)
        For Each line In lines
            ValidateLine(con, tx, line, False)
        Next
        Using cmd As New SqlCommand("DELETE dbo.TblFatoraCostSource WHERE FatoraID=@invoice AND DocumentType=@sheet", con, tx)
            AddInvoice(cmd, invoice, sheet)
            cmd.ExecuteNonQuery()
        End Using
        ' Only manufacturing uses an output store account; for purchases it stays 0.
        Dim outputTree = If(formType = 14L, StoreTree(con, tx, outputStore), 0L)
        Dim newTotal = SumExpenseLines(lines)
        Dim sourceRows = legacySources.Rows.Cast(Of DataRow)().Where(Function(r) CBool(r("IsPosted"))).Concat(orderSources.Rows.Cast(Of DataRow)()).ToList()
        Dim sourceTotal = newTotal + sourceRows.Sum(Function(r) N(r, "BaseAmount"))
        ' Purchase returns (form 4) reverse every sign: inventory is credited and expense accounts
        ' are debited.
        Dim credit = formType = 4L
        If formType = 2L OrElse credit Then
            ' Each store's inventory account gets the ExpenseAllocated sum of its lines, and those
            ' sums must equal the expense lines plus sources. For example, stores A 60 and B 40
            ' against a source total of 100 post two rows.
            Dim stores = Query(con, tx, "SELECT h.StoreID,SUM(h.ExpenseAllocated) AS BaseAmount FROM dbo.TblFatoraHaraka h WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet GROUP BY h.StoreID ORDER BY h.StoreID", invoice, sheet)
            If Amount(stores.Rows.Cast(Of DataRow)().Sum(Function(r) N(r, "BaseAmount"))) <> sourceTotal Then Throw New InvalidOperationException("المصاريف المحملة على الأصناف لا تطابق مصادر المصروفات.")
            For Each row In stores.Rows.Cast(Of DataRow)()
                JournalRow(con, tx, invoice, sheet, qaid, StoreTree(con, tx, Convert.ToInt64(N(row, "StoreID"))), costCenter, baseCurrency, 1D, If(credit, 0D, N(row, "BaseAmount")), If(credit, N(row, "BaseAmount"), 0D), If(credit, "عكس تحميل مصاريف مردود المشتريات على المخزون", "تحميل مصاريف الفاتورة على المخزون"))
            Next
        ElseIf sourceTotal > 0D Then
            Dim manufacturingOutput = newTotal + sourceRows.Where(Function(r) CLng(N(r, "SourceTreeID")) <> outputTree OrElse CLng(N(r, "SourceTreeCostID")) <> costCenter).Sum(Function(r) N(r, "BaseAmount"))
            JournalRow(con, tx, invoice, sheet, qaid, outputTree, costCenter, baseCurrency, 1D, manufacturingOutput, 0D, "تحميل مصاريف التصنيع على مخزن الناتج")
        End If
        For Each line In lines
            ' Zero-amount placeholder lines post nothing and leave no source record.
            If line.CurrCredit <= 0D Then Continue For
            ' The base amount uses the line's stored rate, and the exact CurrCredit is passed as
            ' the nominal currency value. For returns it lands in the debit slot through the
            ' skipped optional argument.
            Dim baseDebit = Amount(line.CurrCredit * line.CurrSarf)
            If credit Then
                JournalRow(con, tx, invoice, sheet, qaid, line.TreeID, costCenter, line.CurrID, line.CurrSarf, baseDebit, 0D, line.Note, , line.CurrCredit)
            Else
                JournalRow(con, tx, invoice, sheet, qaid, line.TreeID, costCenter, line.CurrID, line.CurrSarf, 0D, baseDebit, line.Note, line.CurrCredit)
            End If
            RememberSource(con, tx, invoice, sheet, "L", sheet, invoice, qaid, line.ExpenseID, line.TreeID, costCenter, baseDebit)
        Next
        For Each source In sourceRows
            Dim sourceTree = Convert.ToInt64(N(source, "SourceTreeID")), sourceCenter = Convert.ToInt64(N(source, "SourceTreeCostID")), baseAmount = N(source, "BaseAmount")
            ' Moved sources credit their original account and center, or debit it on returns.
            ' Manufacturing sources already on the output account and center get no row, mirroring
            ' the exclusion in the output debit above.
            If formType = 2L OrElse credit OrElse sourceTree <> outputTree OrElse sourceCenter <> costCenter Then JournalRow(con, tx, invoice, sheet, qaid, sourceTree, sourceCenter, baseCurrency, 1D, If(credit, baseAmount, 0D), If(credit, 0D, baseAmount), "نقل تكلفة مصروف مثبت سابقاً: " & Convert.ToString(source("Note")))
            RememberSource(con, tx, invoice, sheet, Convert.ToString(source("SourceKind")), Convert.ToInt64(N(source, "SourceDocumentType")), Convert.ToInt64(N(source, "SourceDocumentID")), Convert.ToInt64(N(source, "SourceQaidID")), Convert.ToInt64(N(source, "SourceLineID")), sourceTree, sourceCenter, baseAmount)
        Next
    End Sub

    ''' <summary>
    ''' Core pure split working on a copy. Each row gets a base unit cost and base total, reset
    ''' outputs and a percentage, and eligible rows get a weight for the chosen mode: Kmia for
    ''' ByBaseQuantity, percent or fixed amount for ByPercentage, and value for any other mode. The
    ''' total is then split in thousandths, and unit cost is set to (base + expense) ÷ Kmia.
    ''' </summary>
    Public Shared Function PreviewAllocation(lines As DataTable, totalBaseExpense As Decimal, mode As SilaInvoiceExpenseAllocationMode, requireComplete As Boolean) As DataTable
        If lines Is Nothing Then
            Throw New ArgumentNullException(NameOf(lines))
        End If
        If totalBaseExpense < 0D Then
            Throw New ArgumentOutOfRangeException(NameOf(totalBaseExpense))
        End If
        If Not [Enum].IsDefined(GetType(SilaInvoiceExpenseAllocationMode), mode) Then
            Throw New ArgumentOutOfRangeException(NameOf(mode))
        End If

        ' Rounding first keeps total × 1000 a whole number of segments.
        totalBaseExpense = Amount(totalBaseExpense)

        Dim dt As DataTable = lines.Copy()
        ' Result columns are added when missing, each plain column with a suffixed twin that is
        ' later given the same value.
        For Each name As String In {"CostBeforeExpenses", "CostBeforeExpenses6", "ExpenseAllocated", "ExpenseAllocated3", "ItemCost", "ItemCost6", "InventoryCostTotal", "CostAllocationPercent", "CostAllocationPercent6"}
            If Not dt.Columns.Contains(name) Then dt.Columns.Add(name, GetType(Decimal))
        Next

        Dim eligible As New List(Of DataRow)()
        Dim weights As New Dictionary(Of DataRow, Decimal)()
        Dim manualAmounts As New Dictionary(Of DataRow, Decimal)()
        Dim rowBases As New Dictionary(Of DataRow, Decimal)()
        Dim totalWeight As Decimal

        For Each line As DataRow In dt.Rows
            ' Deleted rows are skipped because reading their fields would throw.
            If line.RowState = DataRowState.Deleted Then
                Continue For
            End If

            Dim weight As Decimal = N(line, "Kmia")
            If weight < 0D Then
                Throw New InvalidOperationException("كمية المصروفات لا يمكن أن تكون سالبة.")
            End If

            Dim unitRatio As Decimal = N(line, "UnitKmia", 1D)
            Dim currencyRate As Decimal = N(line, "CurrSarf", 1D)
            Dim baseUnitCost As Decimal
            ' Base unit cost comes from AllocationBaseCost (the manufacturing path), else from
            ' CurrSar with the line rate and unit ratio, else from Sar at rate 1. The columns are
            ' checked on the input table, not the copy.
            If lines.Columns.Contains("AllocationBaseCost") Then
                baseUnitCost = N(line, "AllocationBaseCost")
            ElseIf lines.Columns.Contains("CurrSar") AndAlso line("CurrSar") IsNot DBNull.Value Then
                baseUnitCost = SilaItemCostService.ConvertToBaseUnitCost(N(line, "CurrSar"), currencyRate, unitRatio)
            Else
                baseUnitCost = SilaItemCostService.ConvertToBaseUnitCost(N(line, "Sar"), 1D, unitRatio)
            End If
            If baseUnitCost < 0D Then
                Throw New InvalidOperationException("تكلفة الأساس لا يمكن أن تكون سالبة.")
            End If

            Dim itemType As Decimal = N(line, "ItemType", N(line, "ExpenseItemType"))
            ' Services keep a zero base cost and are never eligible for expense.
            If itemType = 1D Then
                baseUnitCost = 0D
            End If

            line("CostBeforeExpenses") = UnitCost(baseUnitCost)
            line("CostBeforeExpenses6") = UnitCost(baseUnitCost)
            line("ExpenseAllocated") = 0D
            line("ExpenseAllocated3") = 0D
            line("ItemCost") = UnitCost(baseUnitCost)
            line("ItemCost6") = UnitCost(baseUnitCost)
            ' Row base is AllocationBaseTotal when that column exists, else base unit cost × Kmia,
            ' rounded. When a total was supplied, the unit costs are re-derived from it, e.g.
            ' 100.000 over Kmia 3 gives 33.333333.
            Dim sourceInventoryTotal As Decimal = Amount(If(lines.Columns.Contains("AllocationBaseTotal"), N(line, "AllocationBaseTotal"), baseUnitCost * weight))
            rowBases(line) = sourceInventoryTotal
            line("InventoryCostTotal") = sourceInventoryTotal

            If lines.Columns.Contains("AllocationBaseTotal") AndAlso weight > 0D Then
                Dim baseUnitFromTotal As Decimal = UnitCost(sourceInventoryTotal / weight)
                line("CostBeforeExpenses") = baseUnitFromTotal
                line("CostBeforeExpenses6") = baseUnitFromTotal
                line("ItemCost") = baseUnitFromTotal
                line("ItemCost6") = baseUnitFromTotal
            End If

            ' The six-decimal percentage column is preferred when present; the value must lie
            ' within 0 to 100 after rounding.
            Dim percentage As Decimal = UnitCost(If(lines.Columns.Contains("CostAllocationPercent6"), N(line, "CostAllocationPercent6"), N(line, "CostAllocationPercent")))
            If percentage < 0D OrElse percentage > 100D Then
                Throw New InvalidOperationException("نسبة التوزيع يجب أن تكون بين صفر و100.")
            End If
            ' A fixed amount counts only in ByPercentage mode with the column present and
            ' non-null. It must be zero or more, needs a positive total, cannot exceed the total,
            ' and is shown back as a percentage, e.g. 25 of 80 gives 31.25.
            Dim hasManualValue As Boolean = mode = SilaInvoiceExpenseAllocationMode.ByPercentage AndAlso dt.Columns.Contains(SourceColumnManualExpenseAllocation) AndAlso Not line.IsNull(SourceColumnManualExpenseAllocation)
            Dim manualValue As Decimal
            If hasManualValue Then
                manualValue = N(line, SourceColumnManualExpenseAllocation)
                If manualValue < 0D Then
                    Throw New InvalidOperationException("مبلغ المصاريف المحمل لا يمكن أن يكون سالباً.")
                End If
                If totalBaseExpense = 0D AndAlso manualValue <> 0D Then
                    Throw New InvalidOperationException("لا يمكن تحميل مبلغ يدوي دون وجود مصاريف للفاتورة.")
                End If
                manualValue = Amount(manualValue)
                If manualValue > totalBaseExpense Then
                    Throw New InvalidOperationException("مبلغ المصاريف المحمل لهذا البند يتجاوز إجمالي مصاريف الفاتورة.")
                End If
                percentage = If(totalBaseExpense > 0D, UnitCost((manualValue / totalBaseExpense) * 100D), 0D)
            End If
            line("CostAllocationPercent") = percentage
            line("CostAllocationPercent6") = percentage

            ' Rows with Kmia of 0 or below, or services, are ineligible. In ByPercentage mode
            ' giving them a positive percent or amount throws, while other modes skip them
            ' silently with zero expense.
            If weight <= 0D OrElse itemType = 1D Then
                If mode = SilaInvoiceExpenseAllocationMode.ByPercentage AndAlso (percentage > 0D OrElse (hasManualValue AndAlso manualValue > 0D)) Then
                    Throw New InvalidOperationException("لا تُحمّل المصاريف على الخدمات أو الكمية الصفرية.")
                End If
                Continue For
            End If

            eligible.Add(line)
            If hasManualValue Then
                manualAmounts(line) = manualValue
            End If

            ' Weights must not be negative; the value-mode weight comes from AllocationWeight when
            ' purchase normalisation supplied it, else from the row base total.
            Dim weightValue As Decimal = Nothing
            Select Case mode
                Case SilaInvoiceExpenseAllocationMode.ByBaseQuantity
                    weightValue = weight
                Case SilaInvoiceExpenseAllocationMode.ByPercentage
                    weightValue = percentage
                Case Else
                    weightValue = If(lines.Columns.Contains("AllocationWeight"), N(line, "AllocationWeight"), sourceInventoryTotal)
            End Select
            If weightValue < 0D Then
                Throw New InvalidOperationException("وزن توزيع التكلفة لا يمكن أن يكون سالباً.")
            End If
            weights(line) = weightValue
            totalWeight += weightValue
        Next

        ' With no expense the rows come back at base cost after all the checks above have run.
        If totalBaseExpense = 0D Then
            Return dt
        End If

        If mode = SilaInvoiceExpenseAllocationMode.ByPercentage Then
            AllocateManualInputs(eligible, weights, manualAmounts, totalBaseExpense, requireComplete)
        Else
            ' Without any positive weight, a complete run throws; a preview returns the rows
            ' unallocated.
            If totalWeight <= 0D Then
                If requireComplete Then
                    Throw New InvalidOperationException("لا توجد قيمة أو كمية مخزنية موجبة لتوزيع المصاريف؛ اختر طريقة توزيع مناسبة.")
                End If
                Return dt
            End If

            Dim allocationWeights As New Dictionary(Of DataRow, Decimal)(weights)
            ' Same largest-remainder scheme as the purchase base split. For 10.000 over weights 1
            ' and 2, the exact shares are 3,333.33 and 6,666.67 segments. The floors sum to 9,999,
            ' and the last segment goes to the larger remainder, giving 3.333 and 6.667.
            Dim totalSegments = totalBaseExpense * 1000D
            Dim allocatedSegments As Decimal
            For Each line In eligible
                Dim exactSegments As Decimal = (totalSegments * weights(line)) / totalWeight
                Dim wholeSegments As Decimal = Decimal.Floor(exactSegments)
                line("ExpenseAllocated") = wholeSegments / 1000D
                allocationWeights(line) = exactSegments - wholeSegments
                allocatedSegments += wholeSegments
            Next

            Dim remainingSegments As Integer = CInt(totalSegments - allocatedSegments)
            Dim ordered = eligible _
                .OrderByDescending(Function(line) allocationWeights(line)) _
                .ThenBy(Function(row) N(row, "IDNumber")).ToList()
            For index As Integer = 0 To remainingSegments - 1
                Dim line = ordered(index)
                line("ExpenseAllocated") = N(line, "ExpenseAllocated") + 0.001D
            Next
        End If

        ' Kmia is positive for every eligible row, so the division is defined. For example, base
        ' 100, expense 3.333 and Kmia 4 give total 103.333 and unit cost 25.83325.
        For Each line As DataRow In eligible
            Dim itemInputQuantity As Decimal = N(line, "Kmia")
            Dim sourceTotal As Decimal = rowBases(line) + N(line, "ExpenseAllocated")
            line("InventoryCostTotal") = sourceTotal
            line("ItemCost") = UnitCost(sourceTotal / itemInputQuantity)
            line("ItemCost6") = line("ItemCost")
            line("ExpenseAllocated3") = line("ExpenseAllocated")
        Next

        Return dt
    End Function
    ''' <summary>
    ''' ByPercentage split. Rows with a fixed amount take it exactly, and the remaining eligible
    ''' rows share the total by their percent. manualAllocation holds the eligible rows without a
    ''' fixed amount, and manualPercent is their percent sum.
    ''' </summary>
    Private Shared Sub AllocateManualInputs(eligible As List(Of DataRow), percentages As IDictionary(Of DataRow, Decimal), manualAmounts As IDictionary(Of DataRow, Decimal), totalBaseExpense As Decimal, requireComplete As Boolean)
        Dim manualAllocation = eligible.Where(Function(row) Not manualAmounts.ContainsKey(row)).ToList()
        Dim manualPercent = manualAllocation.Sum(Function(row) percentages(row))
        Dim manualTotal = manualAmounts.Values.Sum()
        ' Amount implied by the inputs: fixed amounts plus each percent row's share of the total.
        ' For total 200 with one fixed 50 and rows at 50% and 25%, it is 50 + 100 + 50 = 200.
        Dim translatedPercentTotal = Amount(manualTotal + manualAllocation.Sum(Function(row) (totalBaseExpense * percentages(row)) / 100D))
        ' Complete runs check that percents add to exactly 100 when no positive fixed amount
        ' exists, and that the implied amount equals the total, with separate messages for over
        ' and under. Previews skip all three checks.
        If requireComplete AndAlso Not manualAmounts.Values.Any(Function(value) value > 0D) AndAlso manualPercent <> 100D Then
            Throw New InvalidOperationException("إجمالي نسبة توزيع التكلفة يجب أن يساوي 100.000000% قبل الاعتماد.")
        End If
        If requireComplete AndAlso translatedPercentTotal > totalBaseExpense Then
            Throw New InvalidOperationException("إجمالي توزيع المصاريف يتجاوز إجمالي مصاريف الفاتورة؛ عدّل المبالغ أو النسب.")
        End If
        If requireComplete AndAlso translatedPercentTotal <> totalBaseExpense Then
            Throw New InvalidOperationException("إجمالي المبالغ والنسب المحملة يجب أن يساوي إجمالي مصاريف الفاتورة قبل الاعتماد.")
        End If

        For Each pair In manualAmounts
            pair.Key("ExpenseAllocated") = pair.Value
        Next
        ' Segments left for percent rows: total minus fixed amounts on complete runs, or implied
        ' total minus fixed amounts in previews.
        Dim totalSegments = (If(requireComplete, totalBaseExpense, translatedPercentTotal) - manualTotal) * 1000D
        Dim allocatedSegments As Decimal
        Dim remainders As New Dictionary(Of DataRow, Decimal)()
        For Each line In manualAllocation
            ' Worked case: total 0.010 at 50%, 25% and 25% gives exact 5, 2.5 and 2.5 segments,
            ' floored to 5, 2 and 2. The single leftover goes to the tied 0.5 remainder with the
            ' lower IDNumber, giving 0.005, 0.003 and 0.002.
            Dim exactSegments = (totalBaseExpense * 1000D * percentages(line)) / 100D
            Dim wholeSegments = Decimal.Floor(exactSegments)
            line("ExpenseAllocated") = wholeSegments / 1000D
            remainders(line) = exactSegments - wholeSegments
            allocatedSegments += wholeSegments
        Next

        Dim ordered = eligible.Where(Function(row) Not manualAmounts.ContainsKey(row) AndAlso percentages(row) > 0D).OrderByDescending(Function(row) remainders(row)).ThenBy(Function(row) N(row, "IDNumber")).ToList()
        Dim remainingSegments = totalSegments - allocatedSegments
        ' Top-ups go only to percent rows with a positive share. A negative leftover, or more
        ' leftover than such rows, throws.
        If remainingSegments < 0D OrElse remainingSegments > ordered.Count Then
            Throw New InvalidOperationException("تعذر مطابقة توزيع المصاريف؛ عدّل المبالغ أو النسب قبل الاعتماد.")
        End If
        For index = 0 To CInt(remainingSegments) - 1
            ordered(index)("ExpenseAllocated") = N(ordered(index), "ExpenseAllocated") + 0.001D
        Next
    End Sub

    ''' <summary>
    ''' Batch form of the manufacturing journal for several outputs. After validation, the output
    ''' allocations must add up to the lines plus sources. Old cost-source rows are wiped, then each
    ''' expense line and then each source is split over the outputs' unfilled allocation, debiting
    ''' each output's store account and crediting the source. The last check ensures every output's
    ''' allocation was used up exactly.
    ''' </summary>
    Public Shared Sub AppendManufacturingBatchExpenseJournal(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, qaid As Long, outputs As IEnumerable(Of SilaManufacturingBatchOutput), baseCurrency As Long, Optional workOrderAmount As Decimal = 0D)
        Dim headerRow = Header(con, tx, invoice, sheet)
        If N(headerRow, "FormType") <> 14D Then Throw New InvalidOperationException("دفتر المصاريف ليس تصنيعًا.")
        ' Outputs are ordered by OutputLineID so index positions, and thus remainder tie-breaks,
        ' are stable between this method and the rebuild.
        Dim orderedOutputs = outputs.OrderBy(Function(o) o.OutputLineID).ToList()
        Dim lines = LoadLines(con, tx, invoice, sheet)
        For Each line In lines
            ValidateLine(con, tx, line, False)
        Next
        Dim legacySources = LoadLegacySources(con, tx, invoice, sheet)
        Dim orderSources = WorkOrderSources(con, tx, invoice, sheet, Convert.ToInt64(N(headerRow, "GarmetraAmalID")), workOrderAmount)
        Dim sourceRows = legacySources.Rows.Cast(Of DataRow)().Where(Function(r) CBool(r("IsPosted"))).Concat(orderSources.Rows.Cast(Of DataRow)()).ToList()
        Dim newExpenses = SumExpenseLines(lines)
        Dim totalExpenses = newExpenses + sourceRows.Sum(Function(r) N(r, "BaseAmount"))
        Dim allocatedOutputs = orderedOutputs.Sum(Function(o) o.ExpenseAllocated)
        If Amount(allocatedOutputs) <> Amount(totalExpenses) Then Throw New InvalidOperationException("تحميل مصاريف المنتجات لا يطابق مصادره.")

        Using cmd As New SqlCommand("DELETE dbo.TblFatoraCostSource WHERE FatoraID=@invoice AND DocumentType=@sheet", con, tx)
            AddInvoice(cmd, invoice, sheet)
            cmd.ExecuteNonQuery()
        End Using

        ' Unfilled allocation per output, shrunk in place by each SplitExpenseSource call, so the
        ' order lines and sources are processed in decides the shares.
        Dim remainingOutputs = orderedOutputs.Select(Function(o) Amount(o.ExpenseAllocated)).ToArray()

        ' Lines are taken in ExpenseID order; zero-amount lines post nothing.
        For Each line In lines.Where(Function(l) l.CurrCredit > 0D).OrderBy(Function(l) l.ExpenseID)
            Dim baseAmount = Amount(line.CurrCredit * line.CurrSarf) ' Use stored rate.
            ' Every output share gets its own debit followed at once by a role 6 leg, which must
            ' come right after its journal row because the leg binds to the newest line.
            Dim sourceShares = SplitExpenseSource(baseAmount, remainingOutputs)
            For outputIndex = 0 To orderedOutputs.Count - 1
                If sourceShares(outputIndex) <= 0D Then Continue For
                JournalRow(con, tx, invoice, sheet, qaid, StoreTree(con, tx, orderedOutputs(outputIndex).StoreID), orderedOutputs(outputIndex).CostCenterID, baseCurrency, 1D, sourceShares(outputIndex), 0D, "تحميل مصاريف التصنيع على المنتج " & orderedOutputs(outputIndex).ItemName)
                RememberExpenseLeg(con, tx, invoice, sheet, qaid, 6, orderedOutputs(outputIndex).OutputLineID, "L", line.ExpenseID)
            Next
            ' The line is credited once for its full base amount in its own currency at the
            ' header's cost center, with the exact CurrCredit kept, then recorded as a role 7 leg
            ' and an L source.
            JournalRow(con, tx, invoice, sheet, qaid, line.TreeID, Convert.ToInt64(N(headerRow, "TreeCostID")), line.CurrID, line.CurrSarf, 0D, baseAmount, line.Note, line.CurrCredit)
            RememberExpenseLeg(con, tx, invoice, sheet, qaid, 7, 0, "L", line.ExpenseID)
            RememberSource(con, tx, invoice, sheet, "L", sheet, invoice, qaid, line.ExpenseID, line.TreeID, Convert.ToInt64(N(headerRow, "TreeCostID")), baseAmount)
        Next

        ' Sources follow the lines, ordered by kind and then line id. Shares for outputs on a
        ' different account or center are debited and credited back to the source, while
        ' same-account shares still consume allocation with no row. For example, 90 split 60/30
        ' where only the first output differs posts a 60 debit and a 60 credit.
        For Each sourceRow In sourceRows.OrderBy(Function(r) Convert.ToString(r("SourceKind"))).ThenBy(Function(r) N(r, "SourceLineID"))
            Dim sourceTree = Convert.ToInt64(N(sourceRow, "SourceTreeID")), sourceCenter = Convert.ToInt64(N(sourceRow, "SourceTreeCostID")), sourceAmount = N(sourceRow, "BaseAmount")
            Dim sourceShares = SplitExpenseSource(sourceAmount, remainingOutputs)
            Dim movedToProduct As Decimal = 0D
            For outputIndex = 0 To orderedOutputs.Count - 1
                Dim productTree = StoreTree(con, tx, orderedOutputs(outputIndex).StoreID)
                If sourceShares(outputIndex) > 0D Then
                    If productTree <> sourceTree OrElse orderedOutputs(outputIndex).CostCenterID <> sourceCenter Then
                        JournalRow(con, tx, invoice, sheet, qaid, productTree, orderedOutputs(outputIndex).CostCenterID, baseCurrency, 1D, sourceShares(outputIndex), 0D, "نقل مصروف مثبت إلى المنتج " & orderedOutputs(outputIndex).ItemName)
                        RememberExpenseLeg(con, tx, invoice, sheet, qaid, 6, orderedOutputs(outputIndex).OutputLineID, Convert.ToString(sourceRow("SourceKind")), Convert.ToInt64(N(sourceRow, "SourceLineID")))
                        movedToProduct += sourceShares(outputIndex)
                    End If
                End If
            Next
            ' Only the moved part is credited back, as one row and one role 7 leg, while the
            ' source record keeps the full amount.
            If movedToProduct > 0D Then
                JournalRow(con, tx, invoice, sheet, qaid, sourceTree, sourceCenter, baseCurrency, 1D, 0D, movedToProduct, "نقل تكلفة مصروف مثبت سابقًا: " & Convert.ToString(sourceRow("Note")))
                RememberExpenseLeg(con, tx, invoice, sheet, qaid, 7, 0, Convert.ToString(sourceRow("SourceKind")), Convert.ToInt64(N(sourceRow, "SourceLineID")))
            End If
            RememberSource(con, tx, invoice, sheet, Convert.ToString(sourceRow("SourceKind")), Convert.ToInt64(N(sourceRow, "SourceDocumentType")), Convert.ToInt64(N(sourceRow, "SourceDocumentID")), Convert.ToInt64(N(sourceRow, "SourceQaidID")), Convert.ToInt64(N(sourceRow, "SourceLineID")), sourceTree, sourceCenter, sourceAmount)
        Next

        ' Any unfilled allocation left after all sources means the shares did not match the
        ' outputs.
        If remainingOutputs.Any(Function(value) value <> 0D) Then Throw New InvalidOperationException("باقي توزيع مصادر المصاريف لا يساوي صفرًا.")
    End Sub

    Private Shared Sub RememberExpenseLeg(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, qaid As Long, role As Integer, output As Long, kind As String, source As Long)
        ' Written only when the leg table exists. It links the newest TblQaid line of this qaid
        ' and document, MAX(IDNumber), to a role, output and source, and stores a null output when
        ' 0 is passed. Callers therefore invoke it right after the JournalRow it describes.
        Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.TblInvoiceJournalCostLeg',N'U') IS NOT NULL INSERT dbo.TblInvoiceJournalCostLeg(JournalLineID,QaidID,FatoraID,DocumentType,Role,OutputLineID,SourceKind,SourceLineID) SELECT MAX(IDNumber),@qaid,@invoice,@sheet,@role,NULLIF(@output,0),@kind,@source FROM dbo.TblQaid WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet", con, tx)
            AddInvoice(cmd, invoice, sheet)
            cmd.Parameters.AddWithValue("@qaid", qaid)
            cmd.Parameters.AddWithValue("@role", role)
            cmd.Parameters.AddWithValue("@output", output)
            cmd.Parameters.AddWithValue("@kind", kind)
            cmd.Parameters.AddWithValue("@source", source)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Rebuilds, without writing, the journal rows that the saved cost sources imply for the given
    ''' outputs, and checks each source is still valid. L sources come first, then by kind and line,
    ''' which follows the processing order of AppendManufacturingBatchExpenseJournal, so the shares
    ''' are computed in the same sequence.
    ''' </summary>
    Public Shared Function BuildSavedManufacturingExpenseJournal(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, outputs As IEnumerable(Of SilaManufacturingBatchOutput), baseCurrency As Long) As List(Of SilaManufacturingExpenseJournalRow)
        Dim orderedOutputs = outputs.OrderBy(Function(o) o.OutputLineID).ToList()
        Dim legs As New List(Of SilaManufacturingExpenseJournalRow)()
        Dim allSources As New DataTable()
        Dim remainingOutputs() As Decimal
        Using cmd As New SqlCommand("SELECT * FROM dbo.TblFatoraCostSource WHERE FatoraID=@invoice AND DocumentType=@sheet AND Del=0 ORDER BY CASE WHEN SourceKind='L' THEN 0 ELSE 1 END,SourceKind,SourceLineID", con, tx)
            Using adapter As New SqlDataAdapter(cmd)
                AddInvoice(cmd, invoice, sheet)
                adapter.Fill(allSources)
            End Using
        End Using
        ' Saved sources must add up to the outputs' allocations before any splitting starts.
        Dim totalExpenses = Amount(allSources.Rows.Cast(Of DataRow)().Sum(Function(row) N(row, "BaseAmount")))
        If totalExpenses <> Amount(orderedOutputs.Sum(Function(row) row.ExpenseAllocated)) Then
            Throw New InvalidOperationException("مصادر مصاريف التصنيع المحفوظة لا تطابق تكلفة النواتج.")
        End If
        remainingOutputs = orderedOutputs.Select(Function(row) Amount(row.ExpenseAllocated)).ToArray()

        For Each sourceRow As DataRow In allSources.Rows
            Dim sourceKind = Convert.ToString(sourceRow("SourceKind"))
            Dim sourceLine = Convert.ToInt64(N(sourceRow, "SourceLineID"))
            Dim totalAmount = N(sourceRow, "BaseAmount")
            Dim sourceTree = Convert.ToInt64(N(sourceRow, "SourceTreeID"))
            Dim sourceCenter = Convert.ToInt64(N(sourceRow, "SourceTreeCostID"))
            Dim shares = SplitExpenseSource(totalAmount, remainingOutputs)
            Dim movedToProduct As Decimal = 0D
            For outputIndex = 0 To orderedOutputs.Count - 1
                Dim productTree = StoreTree(con, tx, orderedOutputs(outputIndex).StoreID)
                ' L sources always debit the products; other sources debit only outputs on a
                ' different account or center, as in the posting method.
                If shares(outputIndex) > 0D AndAlso (sourceKind = "L" OrElse productTree <> sourceTree OrElse orderedOutputs(outputIndex).CostCenterID <> sourceCenter) Then
                    legs.Add(New SilaManufacturingExpenseJournalRow With {.Role = 6, .OutputLineID = orderedOutputs(outputIndex).OutputLineID, .SourceKind = sourceKind, .SourceLineID = sourceLine, .TreeID = productTree, .CenterID = orderedOutputs(outputIndex).CostCenterID, .CurrencyID = baseCurrency, .Debit = shares(outputIndex)})
                    movedToProduct += shares(outputIndex)
                End If
            Next
            If sourceKind = "L" Then
                ' Reloads the invoice lines for each L source and requires the saved line to still
                ' exist with the same base amount and account.
                Dim line = LoadLines(con, tx, invoice, sheet).SingleOrDefault(Function(row) row.ExpenseID = sourceLine)
                If line Is Nothing OrElse Amount(line.CurrCredit * line.CurrSarf) <> totalAmount OrElse line.TreeID <> sourceTree Then
                    Throw New InvalidOperationException("تغير بند مصروف محفوظ؛ أعد اعتماد مذكرة مصدره أولًا.")
                End If
                ' The line's credit is rebuilt in its own currency with the stored rate and exact
                ' currency amount.
                legs.Add(New SilaManufacturingExpenseJournalRow With {.Role = 7, .SourceKind = sourceKind, .SourceLineID = sourceLine, .TreeID = sourceTree, .CenterID = sourceCenter, .CurrencyID = line.CurrID, .ExchangeRate = line.CurrSarf, .Credit = totalAmount, .CurrencyCredit = line.CurrCredit})
            Else
                ' Non-L sources must still point to one non-deleted, non-draft journal line with
                ' the same document, account and center, and its ma must be at least the saved
                ' amount.
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE q.IDNumber=@line AND q.QaidID=@qaid AND q.DocumentID=@document AND q.DocumentType=@sourcesheet AND q.TreeID=@tree AND ISNULL(q.TreeCostID,0)=@center AND q.Del=0 AND q.DocumentWait=0 AND n.Del=0 AND n.DocumentWait=0 AND q.ma>=@total", con, tx)
                    cmd.Parameters.AddWithValue("@line", sourceLine)
                    cmd.Parameters.AddWithValue("@qaid", Convert.ToInt64(N(sourceRow, "SourceQaidID")))
                    cmd.Parameters.AddWithValue("@document", Convert.ToInt64(N(sourceRow, "SourceDocumentID")))
                    cmd.Parameters.AddWithValue("@sourcesheet", Convert.ToInt64(N(sourceRow, "SourceDocumentType")))
                    cmd.Parameters.AddWithValue("@tree", sourceTree)
                    cmd.Parameters.AddWithValue("@center", sourceCenter)
                    cmd.Parameters.AddWithValue("@total", totalAmount)
                    If Convert.ToInt32(cmd.ExecuteScalar()) <> 1 Then Throw New InvalidOperationException("مصدر مصروف سابق تغير أو لم يعد معتمدًا.")
                End Using
                ' As in posting, only the part moved to products is credited back.
                If movedToProduct > 0D Then
                    legs.Add(New SilaManufacturingExpenseJournalRow With {.Role = 7, .SourceKind = sourceKind, .SourceLineID = sourceLine, .TreeID = sourceTree, .CenterID = sourceCenter, .CurrencyID = baseCurrency, .Credit = movedToProduct})
                End If
            End If
        Next

        ' The split must use up every output's allocation exactly.
        If remainingOutputs.Any(Function(value) value <> 0D) Then
            Throw New InvalidOperationException("لم تكتمل مطابقة مصادر مصاريف التصنيع.")
        End If
        Return legs
    End Function

    ''' <summary>
    ''' Splits one source over the outputs in proportion to their unfilled allocation, then reduces
    ''' that allocation in place. Shares are floored to thousandths and capped by capacity, then
    ''' topped up by 0.001 toward the largest fractions, ties to the lower index, wherever capacity
    ''' allows.
    ''' </summary>
    Private Shared Function SplitExpenseSource(sourceAmount As Decimal, remaining() As Decimal) As Decimal()
        Dim result(remaining.Length - 1) As Decimal
        Dim totalRemaining = remaining.Sum()
        ' A source larger than all remaining capacity throws. A zero source returns zeros before
        ' any division and leaves remaining untouched.
        If Amount(sourceAmount) > Amount(totalRemaining) Then
            Throw New InvalidOperationException("مصدر المصروف يتجاوز التحميل المتبقي.")
        End If
        If sourceAmount = 0D Then Return result

        Dim fractions As New List(Of KeyValuePair(Of Integer, Decimal))()
        For index = 0 To remaining.Length - 1
            ' Worked case: source 10 against remaining 20 and 10 gives exact 6.6667 and 3.3333,
            ' floored to 6.666 and 3.333. The missing 0.001 goes to the first output, giving 6.667
            ' and 3.333, and leaves 13.333 and 6.667.
            Dim exactAmount = (sourceAmount * remaining(index)) / totalRemaining
            result(index) = Math.Min(remaining(index), Decimal.Floor(exactAmount * 1000D) / 1000D)
            fractions.Add(New KeyValuePair(Of Integer, Decimal)(index, exactAmount - result(index)))
        Next
        Dim difference = Amount(sourceAmount - result.Sum())
        For Each fraction In fractions.OrderByDescending(Function(pair) pair.Value).ThenBy(Function(pair) pair.Key)
            If difference <= 0D Then Exit For
            If remaining(fraction.Key) - result(fraction.Key) >= 0.001D Then
                result(fraction.Key) += 0.001D
                difference -= 0.001D
            End If
        Next
        ' Any difference that the capacities cannot absorb throws instead of leaving the split
        ' short.
        If difference <> 0D Then Throw New InvalidOperationException("تعذرت تسوية كسور توزيع مصدر المصروف.")
        For index = 0 To remaining.Length - 1
            remaining(index) = Amount(remaining(index) - result(index))
        Next
        Return result
    End Function
End Class
