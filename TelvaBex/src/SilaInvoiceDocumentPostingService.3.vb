' Rebuilds the component lines of a draft manufacturing document from the product's saved template
' when the output quantity changes, then recomputes the document totals and the single output
' line, all in one serializable transaction. ReloadRecipe locks and checks the header, scales each
' template row, reuses or inserts matching lines, and deletes the leftovers. It then calls
' UpdateReloadedDraftTotals, which writes the header totals and passes the output cost to
' SaveOutput. AssertInvoiceMutationAllowedWithTail takes a posting lock, reads the header, and
' checks that the document is an undeleted draft whose journal link is consistent, all in one
' batch. On the keyed path, the SQL from DraftLineGuardSql reads @guardHasSeeks, which the SQL
' from FreshDraftGateSql sets.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService
    ''' <summary>
    ''' Any exception leaves the Using blocks without Commit, so disposing the transaction rolls
    ''' back every line change. beforeCommit runs inside the open transaction, and expectedSnapshot
    ''' is handed to AssertSnapshot.
    ''' </summary>
    Public Shared Sub ReloadRecipe(connectionString As String, invoice As Long, sheet As Long, product As Long, outputUnit As Long, outputFactor As Decimal, enteredQuantity As Decimal, rawStore As Long, Optional beforeCommit As Action = Nothing, Optional expectedSnapshot As String = Nothing)
        ' A zero factor or quantity would give a zero outputBase, and every component would then
        ' scale to zero.
        If enteredQuantity <= 0D OrElse outputFactor <= 0D Then Throw New ArgumentException("كمية الإنتاج يجب أن تكون موجبة.")
        Using con As New SqlConnection(connectionString)
            con.Open()
            ' Serializable isolation, together with UPDLOCK/HOLDLOCK on the template and line
            ' reads, keeps those rows fixed between reading them and rewriting them.
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Dim header = ReadHeader(con, tx, invoice, sheet, 14)
                ' Only documents whose DocumentWait is 1 may be rebuilt.
                If Number(header, "DocumentWait") <> 1D Then Throw New InvalidOperationException("ألغِ الاعتماد قبل تغيير كمية الإنتاج.")
                AssertSnapshot(con, tx, invoice, sheet, 14, expectedSnapshot)
                ValidateOutputUnit(con, tx, product, outputUnit, outputFactor)
                ' Ordering by IDNumber makes the pairing of template rows with existing lines
                ' repeatable when one item and unit appear more than once.
                Dim template = Query(con, tx, "SELECT r.*,u.UnitKmia ComponentFactor,i.ItemName,i.ItemCost,ISNULL(i.ItemType,0) ItemTypeValue FROM dbo.TblTarkeba r WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblUnity u ON u.UnitID=r.UnitID AND u.ItemID=r.ItemID JOIN dbo.TblItem i ON i.ItemID=r.ItemID WHERE r.MontajID=@product AND ISNULL(i.Del,0)<>1 ORDER BY r.IDNumber", "@product", product)
                If template.Rows.Count = 0 Then Throw New InvalidOperationException("لا يوجد قالب محفوظ لهذا المنتج؛ لم تتغير المذكرة.")
                Dim existing = Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(IsEntajRow,0)<>1", "@invoice", invoice, "@sheet", sheet)
                ' Holds the IDNumber of every line reused or inserted, so no existing line is
                ' matched twice and the unmatched ones can be deleted afterwards.
                Dim touched As New HashSet(Of Long)()
                ' Output quantity in base units, for example 2 entered × factor 12 = 24.
                Dim outputBase = Math.Round(enteredQuantity * outputFactor, 3, MidpointRounding.AwayFromZero)
                Dim rate = Number(header, "CurrSarf")
                If rate <= 0D Then Throw New InvalidOperationException("سعر الصرف غير صحيح.")
                For Each row As DataRow In template.Rows
                    If Number(row, "MontajKmia") <= 0D OrElse Number(row, "ComponentFactor") <= 0D OrElse Number(row, "ItemTypeValue") = 1D Then Throw New InvalidOperationException("بيانات وحدة أو كمية القالب غير صحيحة؛ لم تتغير المذكرة.")
                    ' Scales the template quantity by the ratio of new output to template output.
                    ' For example, EnterKmia 3 for MontajKmia 12 with outputBase 24 gives 6.
                    ' Rounding to three places can turn a very small share into 0, which the next
                    ' line rejects.
                    Dim enteredComponent = Math.Round(Number(row, "EnterKmia") * outputBase / Number(row, "MontajKmia"), 3, MidpointRounding.AwayFromZero)
                    If enteredComponent <= 0D Then Throw New InvalidOperationException("كمية أحد مكونات القالب بعد التحويل تساوي صفرًا.")
                    Dim factor = Number(row, "ComponentFactor")
                    ' Component quantity in base units, for example 6 × factor 2 = 12.
                    Dim totalKmia = Math.Round(enteredComponent * factor, 3, MidpointRounding.AwayFromZero)
                    Dim cost = Number(row, "ItemCost")
                    ' Both prices are divided by the exchange rate. For example, cost 5, factor 2
                    ' and rate 4 give a unit price of 2.5, and cost 5 × 12 / 4 gives a line Sum of
                    ' 15, which UpdateReloadedDraftTotals later adds into the gross.
                    Dim unitPrice = Math.Round(cost * factor / rate, 6, MidpointRounding.AwayFromZero)
                    Dim componentBaseCost = Money(cost * totalKmia / rate)
                    Dim itemID = CLng(row("ItemID"))
                    Dim unitID = CLng(row("UnitID"))
                    ' Invariant formatting keeps the ids free of group separators inside the
                    ' DataTable.Select filter.
                    Dim old = existing.Select("ItemID=" & itemID.ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND UnitID=" & unitID.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    Dim match As DataRow = Nothing
                    For Each candidate As DataRow In old
                        If Not touched.Contains(CLng(candidate("IDNumber"))) Then
                            match = candidate
                            Exit For
                        End If
                    Next
                    ' Component lines get KmiaPay = quantity and KmiaShra = 0, the reverse of the
                    ' output row set further down. A reused line keeps its own StoreID; new lines
                    ' go to rawStore.
                    Dim values As New Dictionary(Of String, Object) From {
                        {"FatoraID", invoice}, {"DocumentType", sheet}, {"ItemID", itemID}, {"ItemName", Convert.ToString(row("ItemName"))}, {"UnitID", unitID}, {"UnitKmia", factor}, {"FatoraKmia", enteredComponent}, {"Kmia", totalKmia}, {"KmiaShra", 0D}, {"KmiaPay", totalKmia}, {"CurrSar", unitPrice}, {"Sar", Math.Round(cost * factor, 6)}, {"Sum", componentBaseCost}, {"ItemCost", cost}, {"CurrID", Number(header, "CurrID")}, {"CurrSarf", rate}, {"StoreID", If(match Is Nothing, rawStore, CLng(match("StoreID")))}, {"TreeCostID", Number(header, "TreeCostID")}, {"HideRow", 0}, {"IsEntajRow", 0},
                        {"ExpenseAllocated", 0D}, {"CostBeforeExpenses", cost}, {"InventoryCostTotal", Money(cost * totalKmia)}
                    }
                    Dim largestFactor = MaxFactor(con, tx, itemID)
                    ' Expresses the quantity in the item's largest unit, for example 12 / 6 = 2.
                    values("MaxUnitKmia") = Math.Round(totalKmia / largestFactor, 3, MidpointRounding.AwayFromZero)
                    Dim id As Long
                    ' No untouched existing line has this item and unit, so a new line is
                    ' inserted. Otherwise the matched line is updated in place, keyed by IDNumber
                    ' and FatoraID.
                    If match Is Nothing Then
                        id = InsertValues(con, tx, "TblFatoraHaraka", values, "IDNumber")
                    Else
                        id = CLng(match("IDNumber"))
                        UpdateValues(con, tx, "TblFatoraHaraka", "IDNumber", id, "FatoraID", invoice, values)
                    End If
                    touched.Add(id)
                Next
                ' Existing component lines with no template counterpart are removed. The DELETE
                ' repeats the invoice, sheet and non-output filters.
                For Each row As DataRow In existing.Rows
                    If Not touched.Contains(CLng(row("IDNumber"))) Then Execute(con, tx, "DELETE dbo.TblFatoraHaraka WHERE IDNumber=@line AND FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(IsEntajRow,0)<>1", "@line", row("IDNumber"), "@invoice", invoice, "@sheet", sheet)
                Next
                ' If no output row exists, this updates nothing, and UpdateReloadedDraftTotals
                ' then throws because it finds zero output rows.
                Execute(con, tx, "UPDATE dbo.TblFatoraHaraka SET FatoraKmia=@quantity,UnitID=@unit,UnitKmia=@factor,Kmia=@base,KmiaShra=@base,KmiaPay=0 WHERE FatoraID=@invoice AND DocumentType=@sheet AND IsEntajRow=1", "@quantity", enteredQuantity, "@unit", outputUnit, "@factor", outputFactor, "@base", outputBase, "@invoice", invoice, "@sheet", sheet)
                ' Runs after all component writes so that its SUM over [Sum] sees the rebuilt
                ' lines.
                UpdateReloadedDraftTotals(con, tx, header, invoice, sheet, product, outputUnit, outputFactor, enteredQuantity)
                beforeCommit?.Invoke()
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Computes gross, discount and net from the current component lines, writes them to the header
    ''' in document and base currency, then prices the output row including manufacturing expenses.
    ''' </summary>
    Private Shared Sub UpdateReloadedDraftTotals(con As SqlConnection, tx As SqlTransaction, header As DataRow, invoice As Long, sheet As Long, product As Long, unit As Long, factor As Decimal, quantity As Decimal)
        Dim output = Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND IsEntajRow=1", "@invoice", invoice, "@sheet", sheet)
        If output.Rows.Count <> 1 Then Throw New InvalidOperationException("حركة المنتج النهائي غير محددة.")
        Dim grossCurrency = Money(Convert.ToDecimal(Scalar(con, tx, "SELECT ISNULL(SUM([Sum]),0) FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(IsEntajRow,0)<>1", "@invoice", invoice, "@sheet", sheet)))
        Dim rate = Number(header, "CurrSarf") : If rate <= 0D Then Throw New InvalidOperationException("سعر صرف المستند غير صالح.")
        Dim discount = Number(header, "CurrFatoraAlkhasm") : Dim percentage As Decimal
        ' An empty or missing percentage leaves percentage at 0. The text is tried in the current
        ' culture first and then in the invariant culture, so both decimal separators are
        ' accepted.
        Dim percentText = Text(header, "CurrAlkhasmNisba").Replace("%", "").Trim()
        If percentText <> "" AndAlso Not Decimal.TryParse(percentText, NumberStyles.Number, CultureInfo.CurrentCulture, percentage) AndAlso Not Decimal.TryParse(percentText, NumberStyles.Number, CultureInfo.InvariantCulture, percentage) Then Throw New InvalidOperationException("نسبة خصم الخامات غير صحيحة.")
        ' A percentage replaces the stored discount amount: gross 200 at 5% gives 10. With no
        ' percentage, the header's fixed CurrFatoraAlkhasm is kept unchanged.
        If percentage <> 0D Then discount = Money(grossCurrency * percentage / 100D)
        Dim netCurrency = Money(grossCurrency - discount) : If netCurrency < 0D Then Throw New InvalidOperationException("الخصم يتجاوز قيمة الخامات بعد تغيير الكمية.")
        ' The base discount is the difference of the two rounded base amounts, so base gross minus
        ' base discount equals base net exactly. For example, 200 and 190 at rate 4 give 800, 760
        ' and 40.
        Execute(con, tx, "UPDATE dbo.TblFatora SET CurrFatoraTotal=@gross,FatoraTotal=@basegross,CurrFatoraAlsafy=@net,FatoraAlsafy=@basenet,CurrFatoraAlkhasm=@discount,FatoraAlkhasm=@basediscount WHERE FatoraID=@invoice AND DocumentType=@sheet", "@gross", grossCurrency, "@basegross", Money(grossCurrency * rate), "@net", netCurrency, "@basenet", Money(netCurrency * rate), "@discount", discount, "@basediscount", Money(grossCurrency * rate) - Money(netCurrency * rate), "@invoice", invoice, "@sheet", sheet)
        Dim workOrderLoading = Number(output.Rows(0), "AltahmelQema")
        ' The expense total is added to a base-currency amount on the next line, and the
        ' work-order loading comes from the existing output row.
        Dim expenses = VelratoInvoiceExpenseService.GetManufacturingExpenseTotals(con, tx, invoice, sheet, workOrderLoading)
        ' For example, net 190 × 4 + expenses 40 = 800 in base currency. That is 200 in document
        ' currency, which over a quantity of 2 gives a unit price of 100.
        Dim result As New VelratoInvoicePostingResult With {.OutputBaseTotal = Money(netCurrency * rate + expenses.Total), .ExpenseBaseTotal = expenses.Total}
        result.OutputCurrencyTotal = Money(result.OutputBaseTotal / rate)
        result.OutputUnitPrice = Math.Round(result.OutputCurrencyTotal / quantity, 6, MidpointRounding.AwayFromZero)
        ' Store and name come from the existing output row, so a rebuild does not move the output
        ' or rename it.
        Dim request As New SilaInvoicePostingRequest With {.FatoraID = invoice, .SheetID = sheet, .FormType = 14, .OutputItemID = product, .OutputUnitID = unit, .OutputUnitFactor = factor, .OutputQuantity = quantity, .OutputStoreID = Convert.ToInt64(Number(output.Rows(0), "StoreID")), .OutputName = Text(output.Rows(0), "ItemName"), .WorkOrderLoading = workOrderLoading}
        SaveOutput(con, tx, request, Convert.ToInt64(Number(header, "CurrID")), rate, Convert.ToInt64(Number(header, "TreeCostID")), result)
    End Sub

    ''' <summary>
    ''' Inserts or updates the document's single output row and returns its IDNumber. HideRow and
    ''' IsEntajRow are set to 1, which keeps this row out of every component query above.
    ''' </summary>
    Private Shared Function SaveOutput(con As SqlConnection, tx As SqlTransaction, request As SilaInvoicePostingRequest, currency As Long, rate As Decimal, center As Long, result As VelratoInvoicePostingResult) As Long
        Dim output = Query(con, tx, "SELECT IDNumber FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet AND IsEntajRow=1", "@invoice", request.FatoraID, "@sheet", request.SheetID)
        ' More than one output row is rejected; none means a new one is inserted.
        If output.Rows.Count > 1 Then Throw New InvalidOperationException("توجد حركات متعددة للمنتج النهائي.")
        Dim baseQuantity = Math.Round(request.OutputQuantity * request.OutputUnitFactor, 3, MidpointRounding.AwayFromZero)
        ' With a base total of 800, expenses of 40 and a base quantity of 24, ItemCost is
        ' 33.333333 and CostBeforeExpenses is 31.666667.
        Dim values As New Dictionary(Of String, Object) From {
            {"FatoraID", request.FatoraID}, {"DocumentType", request.SheetID}, {"TreeCostID", center}, {"ItemID", request.OutputItemID}, {"ItemName", request.OutputName}, {"UnitID", request.OutputUnitID}, {"UnitKmia", request.OutputUnitFactor}, {"FatoraKmia", request.OutputQuantity}, {"MaxUnitKmia", Math.Round(baseQuantity / MaxFactor(con, tx, request.OutputItemID), 3, MidpointRounding.AwayFromZero)}, {"Kmia", baseQuantity}, {"KmiaShra", baseQuantity}, {"KmiaPay", 0D}, {"CurrSar", result.OutputUnitPrice}, {"Sar", Math.Round(result.OutputUnitPrice * rate, 6, MidpointRounding.AwayFromZero)}, {"Sum", result.OutputCurrencyTotal}, {"ItemCost", Math.Round(result.OutputBaseTotal / baseQuantity, 6, MidpointRounding.AwayFromZero)}, {"InventoryCostTotal", result.OutputBaseTotal}, {"CostBeforeExpenses", Math.Round((result.OutputBaseTotal - result.ExpenseBaseTotal) / baseQuantity, 6, MidpointRounding.AwayFromZero)}, {"ExpenseAllocated", result.ExpenseBaseTotal}, {"AltahmelQema", request.WorkOrderLoading}, {"CurrID", currency}, {"CurrSarf", rate}, {"StoreID", request.OutputStoreID}, {"HideRow", 1}, {"IsEntajRow", 1}
        }
        Dim id As Long
        If output.Rows.Count = 0 Then
            id = InsertValues(con, tx, "TblFatoraHaraka", values, "IDNumber")
        Else
            Dim existingID = CLng(output.Rows(0)("IDNumber"))
            UpdateValues(con, tx, "TblFatoraHaraka", "IDNumber", existingID, "FatoraID", request.FatoraID, values)
            id = existingID
        End If
        Return id
    End Function

    ''' <summary>
    ''' Takes the posting lock (exclusive, or read when lockRows is False) before reading, and joins
    ''' TblSheet so the document must belong to a sheet of the requested form type. allowReadOnly
    ''' skips both the deleted check and the journal check.
    ''' </summary>
    Private Shared Function ReadHeader(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, formType As Integer, Optional allowReadOnly As Boolean = False, Optional lockRows As Boolean = True) As DataRow
        If lockRows Then SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx) Else SilaInventoryAtomicOperations.AcquireInvoicePostingReadLock(con, tx)
        Dim table = Query(con, tx, "SELECT f.* FROM dbo.TblFatora f" & SnapshotLockHint(lockRows) & " JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND s.DocumentType=@type", "@invoice", invoice, "@sheet", sheet, "@type", formType)
        If table.Rows.Count <> 1 Then Throw New InvalidOperationException("المستند غير موجود أو لا يخص هذا الدفتر.")
        If Not allowReadOnly AndAlso Number(table.Rows(0), "Del") <> 0D Then Throw New InvalidOperationException("حُذف المستند في جلسة أخرى؛ أعد تحميله. الاسترجاع يتم من أمر الاسترجاع فقط.")
        If Not allowReadOnly Then AssertInvoiceJournalWritable(con, tx, table.Rows(0), invoice, sheet, lockRows)
        Return table.Rows(0)
    End Function

    ''' <summary>
    ''' If the link table does not exist, the check passes. Otherwise any accepted link originating
    ''' from this document blocks the change, and HOLDLOCK keeps that range stable until the
    ''' transaction ends.
    ''' </summary>
    Friend Shared Sub AssertManufacturingSourceRevisionRequired(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long)
        If Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblInventoryEffectiveMovementLink',N'U') IS NULL THEN 0 ELSE 1 END")) <> 0 AndAlso Query(con, tx, "SELECT TOP(1) EffectiveMovementLinkID FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND Accepted=1", "@id", invoice, "@sheet", sheet).Rows.Count <> 0 Then Throw New InvalidOperationException("المصدر له تصحيحات تاريخية محفوظة؛ التعديل وإعادة الاعتماد يحتاجان مراجعة مرتبطة تحفظ مراجع الأصل. لم تتغير المسودة.")
    End Sub

    ''' <summary>
    ''' Uses no tail query and not the fresh-draft gate.
    ''' </summary>
    Friend Shared Sub AssertInvoiceMutationAllowed(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, Optional lockRows As Boolean = True)
        AssertInvoiceMutationAllowedWithTail(con, tx, invoice, sheet, Nothing, Nothing, lockRows, False)
    End Sub

    ''' <summary>
    ''' Sends one batch returning five result sets in this order: form type, header, linked journal
    ''' header, the count of other documents sharing that journal, and the count of mismatched
    ''' journal lines. Results from tailSql follow at index 5 and onward. The transaction must
    ''' belong to con.
    ''' </summary>
    Friend Shared Function AssertInvoiceMutationAllowedWithTail(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, tailSql As String, tailParameters As IEnumerable(Of SqlParameter), Optional lockRows As Boolean = True, Optional freshDraftMutation As Boolean = False) As DataSet
        If con Is Nothing OrElse tx Is Nothing OrElse tx.Connection IsNot con Then Throw New InvalidOperationException("Invoice mutation check requires its open transaction.")
        Dim hint = SnapshotLockHint(lockRows)
        ' The keyed draft gate is used only for a fresh draft mutation that takes locks, when the
        ' transaction is not already marked keyed and keyed locks are available.
        Dim useDraftKeyedGate = freshDraftMutation AndAlso lockRows AndAlso Not SilaPostingLocks.IsKeyed(tx) AndAlso SilaPostingLocks.KeyedAvailable(con, tx)
        ' The prefix is empty when the keyed gate will replace it, or when
        ' SilaPostingLocks.TryEnter/TryEnterRead succeeded. Otherwise the batch itself takes the
        ' global application lock, exclusive or shared, waiting up to 20000 ms and raising error
        ' 51000 on a negative result.
        Dim availability = If(useDraftKeyedGate OrElse (If(lockRows, SilaPostingLocks.TryEnter(con, tx, {New KeyValuePair(Of Long, Long)(sheet, invoice)}, Nothing, Nothing, False), SilaPostingLocks.TryEnterRead(con, tx))), "", "DECLARE @result int; EXEC @result=sys.sp_getapplock @Resource=N'Sila.Invoice.InventoryPosting',@LockMode=N'" & If(lockRows, "Exclusive", "Shared") & "',@LockOwner=N'Transaction',@LockTimeout=20000; IF @result<0 THROW 51000,N'تعذر بدء ترصيد الفاتورة؛ توجد عملية أخرى قيد الحفظ. أعد المحاولة بعد اكتمالها.',1; ")
        If useDraftKeyedGate Then availability = FreshDraftGateSql()
        ' When the document has no journal, the ELSE branch still emits an empty QaidID set and a
        ' 0, so the count of result sets stays at five.
        Dim sql = availability & "DECLARE @type int=(SELECT DocumentType FROM dbo.TblSheet WHERE SheetID=@sheet); SELECT @type AS FormType; SELECT f.* FROM dbo.TblFatora f" & hint & " JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND s.DocumentType=@type; DECLARE @id bigint=0; SELECT @id=CONVERT(bigint,ISNULL(f.QaidID,0)) FROM dbo.TblFatora f" & hint & " JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND s.DocumentType=@type; IF @id>0 BEGIN SELECT * FROM dbo.TblQaidNo" & hint & " WHERE QaidID=@id; SELECT COUNT(*) FROM dbo.TblFatora" & hint & " WHERE QaidID=@id AND (FatoraID<>@invoice OR DocumentType<>@sheet); END ELSE BEGIN SELECT CONVERT(bigint,NULL) AS QaidID WHERE 1=0; SELECT 0; END; " & DraftLineGuardSql(useDraftKeyedGate, "SELECT COUNT(*) FROM dbo.TblQaid" & hint & " WHERE (DocumentID=@invoice AND DocumentType=@sheet AND (@id=0 OR ISNULL(QaidID,0)<>@id)) OR (@id>0 AND QaidID=@id AND (ISNULL(DocumentID,0)<>@invoice OR ISNULL(DocumentType,0)<>@sheet));")
        Dim hasTail = Not String.IsNullOrWhiteSpace(tailSql)
        If hasTail Then sql &= Environment.NewLine & tailSql
        Dim result As New DataSet()
        Using cmd = Command(con, tx, sql, "@sheet", sheet, "@invoice", invoice)
            Using adapter As New SqlDataAdapter(cmd)
                ' Tail parameters share this command, so their names must not repeat @sheet,
                ' @invoice or the @guard parameters.
                If tailParameters IsNot Nothing Then
                    For Each parameter In tailParameters
                        cmd.Parameters.Add(parameter)
                    Next
                End If
                If useDraftKeyedGate Then
                    ' @guardDocKey names this document's own lock resource, and @guardHasSeeks is
                    ' filled by the gate SQL.
                    cmd.Parameters.Add("@guardDocKey", SqlDbType.NVarChar, 255).Value = SilaPostingLocks.DocumentKey(sheet, invoice)
                    cmd.Parameters.Add("@guardHasSeeks", SqlDbType.Bit).Direction = ParameterDirection.Output
                End If
                adapter.Fill(result)
                ' The output value can be read only after Fill. Marking the transaction keyed
                ' makes later calls in the same transaction skip this gate, because
                ' useDraftKeyedGate requires IsKeyed to be false.
                If useDraftKeyedGate AndAlso True.Equals(cmd.Parameters("@guardHasSeeks").Value) Then SilaPostingLocks.MarkKeyed(tx, {New KeyValuePair(Of Long, Long)(sheet, invoice)})
            End Using
        End Using
        ' Without a tail, exactly five result sets are expected; with one, at least five.
        If If(hasTail, result.Tables.Count < 5, result.Tables.Count <> 5) Then Throw New InvalidOperationException("تعذر قراءة حالة المستند.")
        Dim documentType As Object = If(result.Tables(0).Rows.Count = 1, result.Tables(0).Rows(0)(0), Nothing)
        If documentType Is Nothing OrElse documentType Is DBNull.Value Then Throw New InvalidOperationException("دفتر المستند غير موجود؛ أعد تحميله.")
        Dim table = result.Tables(1)
        If table.Rows.Count <> 1 Then Throw New InvalidOperationException("المستند غير موجود أو لا يخص هذا الدفتر.")
        If Number(table.Rows(0), "Del") <> 0D Then Throw New InvalidOperationException("حُذف المستند في جلسة أخرى؛ أعد تحميله. الاسترجاع يتم من أمر الاسترجاع فقط.")
        If Number(table.Rows(0), "DocumentWait") <> 1D Then Throw New InvalidOperationException("المستند مرحّل. علّقه قبل تعديل البنود.")
        ' The journal checks apply only when the header points to a journal.
        If Convert.ToInt64(Number(table.Rows(0), "QaidID")) > 0 Then
            Dim journal = result.Tables(2)
            If journal.Rows.Count <> 1 Then Throw New InvalidOperationException("قيد المستند مفقود؛ راجع ربط القيد قبل التعديل.")
            Dim row = journal.Rows(0)
            If Number(row, "DocumentID") <> invoice OrElse Number(row, "DocumentType") <> sheet OrElse Number(row, "Del") <> 0D Then Throw New InvalidOperationException("القيد مرتبط بمستند آخر أو محذوف؛ راجع ربط القيد قبل التعديل.")
            If Number(row, "QaidDon") <> 0D Then Throw New InvalidOperationException("القيد مقفل؛ لا يمكن تعديل المستند. ألغِ مراجعة القيد من شاشته وفق الصلاحيات ثم أعد فتح الفاتورة.")
            If Convert.ToInt32(result.Tables(3).Rows(0)(0), CultureInfo.InvariantCulture) > 0 Then Throw New InvalidOperationException("القيد مشترك بين أكثر من فاتورة؛ راجع ربط المستندات قبل التعديل.")
        End If
        ' Counts lines for this document posted under another journal, plus lines of this journal
        ' pointing to another document.
        If Convert.ToInt32(result.Tables(4).Rows(0)(0), CultureInfo.InvariantCulture) > 0 Then Throw New InvalidOperationException("سطور القيد لا تطابق هوية الفاتورة؛ راجع ربط القيد قبل التعديل.")
        ' Form type 14 also requires that the document has no accepted historical movement links.
        If Convert.ToInt32(documentType, CultureInfo.InvariantCulture) = 14 Then AssertManufacturingSourceRevisionRequired(con, tx, invoice, sheet)
        Return result
    End Function

    Private Shared Function FreshDraftGateSql() As String
        Return "SET @guardHasSeeks=CASE WHEN (SELECT COUNT(*) FROM sys.indexes i WHERE i.object_id=OBJECT_ID(N'dbo.TblQaid') AND i.type IN(1,2) AND i.is_disabled=0 AND i.is_hypothetical=0 AND i.has_filter=0 AND ((i.name=N'IX_TblQaid_DocType_DocID' AND INDEX_COL(N'dbo.TblQaid',i.index_id,1)=N'DocumentType' AND INDEX_COL(N'dbo.TblQaid',i.index_id,2)=N'DocumentID') OR (i.name=N'IX_TblQaid_QaidID' AND INDEX_COL(N'dbo.TblQaid',i.index_id,1)=N'QaidID')))=2 AND (SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblQaid') AND name IN(N'DocumentType',N'DocumentID',N'QaidID') AND system_type_id=TYPE_ID(N'bigint') AND user_type_id=system_type_id AND is_computed=0)=3 THEN 1 ELSE 0 END; DECLARE @draftGateMode nvarchar(32)=CASE WHEN @guardHasSeeks=1 THEN N'IntentExclusive' ELSE N'Exclusive' END, @gateWait int=CASE WHEN @guardHasSeeks=1 THEN " & (60000).ToString(CultureInfo.InvariantCulture) & " ELSE 20000 END,@gateResult int; EXEC @gateResult=sys.sp_getapplock @Resource=N'Sila.Invoice.InventoryPosting',@LockMode=@draftGateMode,@LockOwner=N'Transaction',@LockTimeout=@gateWait; IF @gateResult<0 THROW 51000,N'تعذر بدء ترصيد الفاتورة؛ توجد عملية أخرى قيد الحفظ. أعد المحاولة بعد اكتمالها.',1; IF @guardHasSeeks=1 AND @invoice>0 AND @sheet>0 BEGIN EXEC @gateResult=sys.sp_getapplock @Resource=@guardDocKey,@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=@gateWait; IF @gateResult<0 THROW 51000,N'تعذر بدء ترصيد الفاتورة؛ توجد عملية أخرى قيد الحفظ. أعد المحاولة بعد اكتمالها.',1; END; "
    End Function

    Private Shared Function DraftLineGuardSql(chooseDraftGate As Boolean, fallback As String) As String
        If Not chooseDraftGate Then Return fallback
        Dim existsSql = "SELECT COUNT(*) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK,FORCESEEK(IX_TblQaid_DocType_DocID(DocumentType,DocumentID))) WHERE DocumentType=@sheet AND DocumentID=@invoice"
        Dim mismatchSql = "SELECT COUNT(*) FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK,FORCESEEK(IX_TblQaid_QaidID(QaidID))) WHERE @id>0 AND QaidID=@id AND (ISNULL(DocumentID,0)<>@invoice OR ISNULL(DocumentType,0)<>@sheet)"
        ' With no journal (@id = 0), any line for this document counts. Otherwise the lines under
        ' another journal are added to the lines of this journal that point elsewhere.
        Dim dynamicSql = "IF @id=0 " & existsSql & "; ELSE SELECT (" & existsSql & " AND ISNULL(QaidID,0)<>@id)+(" & mismatchSql & ");"
        Return "IF @guardHasSeeks=1 EXEC sys.sp_executesql N'" & dynamicSql & "',N'@sheet bigint,@invoice bigint,@id bigint',@sheet,@invoice,@id; ELSE " & fallback
    End Function
End Class
