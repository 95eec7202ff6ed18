' Changes an invoice's currency inside a caller's transaction, keeps cut-wage data for marble
' groups, and probes whether the database has the cut-wage and cut-unit columns. The currency
' change locks and re-reads the invoice and checks it against the values the caller saw. It then
' rewrites every invoice line in one XML-driven update, copies the new line prices into the marble
' operations, bumps the group versions and finally updates the header. Schema probes share two
' static caches keyed by server and database, and the cut-wage load and save paths pick their
' column lists from those probes.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaMarbleFactoryService

    ''' <summary>
    ''' The caller must pass an open transaction, because every read below takes UPDLOCK/HOLDLOCK
    ''' and holds it until commit. expectedOldCurrency and expectedOldRate are the values the caller
    ''' last saw; they are checked against the stored row here and again in the final header UPDATE.
    ''' Each line price is converted as price * oldRate / newRate. For example, with an old rate of
    ''' 3.75, a new rate of 1 and a price of 10, the new price is 37.5 and the base price is 37.5 *
    ''' 1 = 37.5.
    ''' </summary>
    Public Sub ChangeInvoiceCurrency(con As SqlConnection, tx As SqlTransaction,
                                     invoice As Long, sheet As Long,
                                     expectedOldCurrency As Long, expectedOldRate As Decimal,
                                     newCurrency As Long, newRate As Decimal)
        RequireTransaction(con, tx) : AssertContext()
        If invoice <= 0 OrElse sheet <= 0 OrElse expectedOldCurrency <= 0 OrElse newCurrency <= 0 Then
            Throw New ArgumentException("حدد الفاتورة وعملتها السابقة والجديدة.")
        End If
        ValidateMarbleCurrencyRate(expectedOldRate) : ValidateMarbleCurrencyRate(newRate)
        ' The lock is taken before the invoice is read, so the checks below run against state that
        ' cannot be posted meanwhile.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        Dim invoiceRow = ReadInvoice(con, tx, invoice, sheet, True) : RequireDocumentPermission(invoiceRow, "Edit")
        ' Only an invoice with DocumentWait = 1 may change currency; an approved invoice must be
        ' unapproved first.
        If N(invoiceRow, "DocumentWait") <> 1D Then Throw New InvalidOperationException("ألغ اعتماد الفاتورة أولًا قبل تغيير عملتها.")
        If N(invoiceRow, "HasMarbleDetails") <> 1D Then Throw New InvalidOperationException("الفاتورة لا تحتوي تفاصيل رخام محفوظة.")
        ' Exact equality on both currency and rate; any difference means another session changed
        ' the invoice, and the caller must reload it.
        If L(invoiceRow, "CurrID") <> expectedOldCurrency OrElse N(invoiceRow, "CurrSarf") <> expectedOldRate Then
            Throw New DBConcurrencyException("تغيرت عملة الفاتورة أو سعر صرفها؛ أعد تحميل الفاتورة.")
        End If
        ' HOLDLOCK keeps the chosen currency row from being deleted or flagged before commit; the
        ' count must be exactly one.
        If CInt(Scalar(con, tx,
                       "SELECT COUNT(*) FROM dbo.TblCurrency WITH(HOLDLOCK) WHERE CurrID=@currency AND ISNULL(Del,0)<>1",
                       "@currency", newCurrency)) <> 1 Then
            Throw New InvalidOperationException("العملة المختارة غير متاحة.")
        End If
        ' A posted, non-deleted accrual blocks the change until the unapproval has finished
        ' removing it.
        If CInt(Scalar(con, tx,
                       "SELECT COUNT(*) FROM dbo.TblMarbleAccrual WITH(UPDLOCK,HOLDLOCK) " &
                       "WHERE FatoraID=@invoice AND DocumentType=@sheet AND Posted=1 AND Del=0",
                       "@invoice", invoice, "@sheet", sheet)) <> 0 Then
            Throw New InvalidOperationException("انتظر اكتمال إلغاء اعتماد الفاتورة قبل تغيير العملة.")
        End If
        ' Joining on a live group and an existing invoice line drops any operation whose group is
        ' deleted or whose line is gone, which the count check below detects.
        Dim operations = Query(con, tx,
                               "SELECT o.*,h.FatoraKmia AS ActualQuantity,h.CurrSar AS ActualPrice," &
                               "h.[Sum] AS ActualSum,h.ItemID AS ActualItemID,h.ItemCost AS ActualItemCost " &
                               "FROM dbo.TblMarbleOperation o WITH(UPDLOCK,HOLDLOCK) " &
                               "JOIN dbo.TblMarbleGroup g WITH(UPDLOCK,HOLDLOCK) ON g.GroupID=o.GroupID " &
                               "AND g.FatoraID=o.FatoraID AND g.DocumentType=o.DocumentType AND g.Del=0 " &
                               "JOIN dbo.TblFatoraHaraka h WITH(UPDLOCK,HOLDLOCK) ON h.IDNumber=o.InvoiceLineID " &
                               "AND h.FatoraID=o.FatoraID AND h.DocumentType=o.DocumentType " &
                               "WHERE o.FatoraID=@invoice AND o.DocumentType=@sheet AND o.Del=0 " &
                               "ORDER BY o.InvoiceLineID", "@invoice", invoice, "@sheet", sheet)
        ' The joined count must equal the raw count of live operations, so an operation pointing
        ' to a deleted group or a missing line aborts the whole change.
        If operations.Rows.Count <> CInt(Scalar(con, tx,
                                                "SELECT COUNT(*) FROM dbo.TblMarbleOperation WITH(UPDLOCK,HOLDLOCK) " &
                                                "WHERE FatoraID=@invoice AND DocumentType=@sheet AND Del=0",
                                                "@invoice", invoice, "@sheet", sheet)) Then
            Throw New DBConcurrencyException("تغير ربط مصنعيات الفاتورة؛ أعد تحميلها.")
        End If
        ' Collects the invoice lines that back a marble operation, so that only those converted
        ' prices go through the service selling-price check.
        Dim serviceLineIDs As New HashSet(Of Long)
        For Each row As DataRow In operations.Rows
            ValidatePersistedOperation(row)
            serviceLineIDs.Add(L(row, "InvoiceLineID"))
        Next
        ' Every line of the invoice is converted, not only the service lines.
        Dim lines = Query(con, tx,
                          "SELECT IDNumber,FatoraKmia,CurrSar FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) " &
                          "WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY IDNumber",
                          "@invoice", invoice, "@sheet", sheet)
        ' Numbers are written with the invariant culture so the XML always uses '.' as the decimal
        ' point, which the SQL value() casts to decimal require.
        Dim xml As New StringBuilder("<lines>")
        For Each row As DataRow In lines.Rows
            Dim price = N(row, "CurrSar")
            ' When the currency stays the same, prices are kept as they are; only the stored rate
            ' and the base price, recomputed with newRate, change.
            If newCurrency <> expectedOldCurrency Then
                price = Money3(price * expectedOldRate / newRate)
            End If
            If serviceLineIDs.Contains(L(row, "IDNumber")) Then
                ValidateServiceSellingPrice(price)
            End If
            Dim total = Money3(N(row, "FatoraKmia") * price)
            ' Rounded to six places to match the decimal(21,6) Sar column.
            Dim basePrice = Decimal.Round(price * newRate, 6, MidpointRounding.AwayFromZero)
            ' decimal(21,6) and decimal(18,3) each hold at most 15 integer digits, so any value of
            ' 10^15 or more is rejected here instead of failing the cast in SQL.
            If Math.Abs(price) >= 1000000000000000D OrElse Math.Abs(total) >= 1000000000000000D OrElse
               Math.Abs(basePrice) >= 1000000000000000D Then
                Throw New OverflowException("قيمة أحد أسطر الفاتورة تتجاوز الحد المسموح بعد تحويل العملة.")
            End If
            xml.Append("<line id=""").Append(L(row, "IDNumber").ToString(CultureInfo.InvariantCulture)).Append(""" price=""").Append(price.ToString(CultureInfo.InvariantCulture))
            xml.Append(""" amount=""").Append(total.ToString(CultureInfo.InvariantCulture)).Append(""" basePrice=""").Append(basePrice.ToString(CultureInfo.InvariantCulture))
            ' The null flags keep NULL price or amount as NULL after the update instead of writing
            ' the computed number; the amount is NULL when either the price or the quantity was
            ' NULL.
            xml.Append(""" priceNull=""").Append(If(row.IsNull("CurrSar"), "1", "0")).Append(""" amountNull=""").Append(If(row.IsNull("CurrSar") OrElse row.IsNull("FatoraKmia"), "1", "0")).Append("""/>")
        Next
        xml.Append("</lines>")
        ' A single set-based UPDATE joins the XML nodes to the lines by id and also clears
        ' ItemAledafat. @@ROWCOUNT must equal the number of lines read, otherwise the transaction
        ' is abandoned by throwing.
        If CInt(Scalar(con, tx,
                       "DECLARE @x xml=CONVERT(xml,@payload); " &
                       "UPDATE h SET CurrID=@currency,CurrSarf=@rate, " &
                       "CurrSar=CASE WHEN n.x.value('(@priceNull)[1]','int')=1 THEN NULL ELSE n.x.value('(@price)[1]','decimal(21,6)') END, " &
                       "[Sum]=CASE WHEN n.x.value('(@amountNull)[1]','int')=1 THEN NULL ELSE n.x.value('(@amount)[1]','decimal(18,3)') END, " &
                       "Sar=CASE WHEN n.x.value('(@priceNull)[1]','int')=1 THEN NULL ELSE n.x.value('(@basePrice)[1]','decimal(21,6)') END," &
                       "ItemAledafat=NULL " &
                       "FROM dbo.TblFatoraHaraka h JOIN @x.nodes('/lines/line') n(x) ON h.IDNumber=n.x.value('(@id)[1]','bigint') " &
                       "WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet; SELECT @@ROWCOUNT;",
                       "@payload", xml.ToString(), "@currency", newCurrency, "@rate", newRate,
                       "@invoice", invoice, "@sheet", sheet)) <> lines.Rows.Count Then
            Throw New DBConcurrencyException("تغيرت أسطر الفاتورة أثناء تحويل العملة.")
        End If
        ' Must run after the line update, because SellingPrice is copied from the already
        ' converted h.CurrSar. The updated count must match the operations validated above.
        If CInt(Scalar(con, tx,
                       "UPDATE o SET SellingPrice=h.CurrSar,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) " &
                       "FROM dbo.TblMarbleOperation o JOIN dbo.TblFatoraHaraka h ON h.IDNumber=o.InvoiceLineID " &
                       "AND h.FatoraID=o.FatoraID AND h.DocumentType=o.DocumentType " &
                       "WHERE o.FatoraID=@invoice AND o.DocumentType=@sheet AND o.Del=0; SELECT @@ROWCOUNT;",
                       "@user", _actorID, "@invoice", invoice, "@sheet", sheet)) <> operations.Rows.Count Then
            Throw New DBConcurrencyException("تغيرت مصنعيات الفاتورة أثناء تحويل العملة.")
        End If
        ' Increments Version on each live group of the invoice, so the stored group version
        ' changes along with its prices. The affected row count is not checked.
        Execute(con, tx,
                "UPDATE dbo.TblMarbleGroup SET Version=Version+1,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) " &
                "WHERE FatoraID=@invoice AND DocumentType=@sheet AND Del=0",
                "@user", _actorID, "@invoice", invoice, "@sheet", sheet)
        ' The header is written last. Its WHERE clause repeats the unapproved and old
        ' currency/rate conditions, giving a second optimistic check inside the write itself, and
        ' exactly one row must match.
        If CInt(Scalar(con, tx,
                       "UPDATE dbo.TblFatora SET CurrID=@currency,CurrSarf=@rate,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) " &
                       "WHERE FatoraID=@invoice AND DocumentType=@sheet AND DocumentWait=1 AND ISNULL(Del,0)<>1 " &
                       "AND CurrID=@oldCurrency AND CurrSarf=@oldRate; SELECT @@ROWCOUNT;",
                       "@currency", newCurrency, "@rate", newRate, "@user", _actorID,
                       "@invoice", invoice, "@sheet", sheet, "@oldCurrency", expectedOldCurrency,
                       "@oldRate", expectedOldRate)) <> 1 Then
            Throw New DBConcurrencyException("تغيرت الفاتورة أثناء تحويل العملة.")
        End If
        AssertContext()
    End Sub
    ''' <summary>
    ''' Accepts rates above zero, below 10^14 and with at most four decimals. For example, 3.75
    ''' passes, while 3.75005 rounds to 3.7501, differs from itself and throws.
    ''' </summary>
    Private Shared Sub ValidateMarbleCurrencyRate(value As Decimal)
        If value <= 0 OrElse value >= 100000000000000D OrElse Decimal.Round(value, 4, MidpointRounding.AwayFromZero) <> value Then
            Throw New ArgumentOutOfRangeException(NameOf(value), "سعر الصرف يجب أن يكون موجبًا وبحد أقصى أربع منازل عشرية.")
        End If
    End Sub

    ''' <summary>
    ''' A positive result is cached as DateTime.MaxValue and is trusted until
    ''' ResetCutWageSchemaCache. A negative result stores the probe time and is re-queried after 30
    ''' seconds. For example, a false result at time t is returned from the cache at t+20s and
    ''' probed again at t+31s.
    ''' </summary>
    Friend Shared Function CutWageSchemaReady(con As SqlConnection, tx As SqlTransaction) As Boolean
        ' The key holds only server and database, so different connection strings to the same
        ' database share one cache entry.
        Dim key = con.DataSource & "|" & con.Database
        Dim cachedAt As DateTime
        If CutReadyCache.TryGetValue(key, cachedAt) Then
            If cachedAt = DateTime.MaxValue Then Return True
            If DateTime.UtcNow - cachedAt < TimeSpan.FromSeconds(30) Then Return False
        End If
        ' Only a scalar result of exactly 1 counts as ready; any other number is cached as not
        ' ready.
        Dim ready = Convert.ToInt32(Scalar(con, tx, CutReadySql),
                                    CultureInfo.InvariantCulture) = 1
        CutReadyCache(key) = If(ready, DateTime.MaxValue, DateTime.UtcNow)
        Return ready
    End Function

    ''' <summary>
    ''' Clears both probe caches so the next call of either probe queries the database again, for
    ''' example after the schema has been upgraded.
    ''' </summary>
    Public Shared Sub ResetCutWageSchemaCache()
        CutReadyCache.Clear()
        CutUnitReadyCache.Clear()
    End Sub

    ''' <summary>
    ''' Same caching rules as CutWageSchemaReady, but with its own cache and the CutUnitReadySql
    ''' probe.
    ''' </summary>
    Friend Shared Function CutUnitSchemaReady(con As SqlConnection, tx As SqlTransaction) As Boolean
        Dim key = con.DataSource & "|" & con.Database
        Dim cachedAt As DateTime
        If CutUnitReadyCache.TryGetValue(key, cachedAt) Then
            If cachedAt = DateTime.MaxValue Then Return True
            If DateTime.UtcNow - cachedAt < TimeSpan.FromSeconds(30) Then Return False
        End If
        Dim ready = Convert.ToInt32(Scalar(con, tx, CutUnitReadySql),
                                    CultureInfo.InvariantCulture) = 1
        CutUnitReadyCache(key) = If(ready, DateTime.MaxValue, DateTime.UtcNow)
        Return ready
    End Function

    ''' <summary>
    ''' Opens a short-lived connection with no transaction; a blank connection string returns false
    ''' without connecting and leaves the cache untouched.
    ''' </summary>
    Public Shared Function CutWageSchemaReady(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return CutWageSchemaReady(con, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Uses the service's own connection and shares the same static cache as the overloads above.
    ''' </summary>
    Public Function CutWageSchemaReady() As Boolean
        Using con = OpenConnection()
            Return CutWageSchemaReady(con, Nothing)
        End Using
    End Function

    Public Shared Function CutUnitSchemaReady(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return CutUnitSchemaReady(con, Nothing)
        End Using
    End Function

    Public Function CutUnitSchemaReady() As Boolean
        Using con = OpenConnection()
            Return CutUnitSchemaReady(con, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Returns an empty list for a non-positive item, when the cut-wage schema is missing, or when
    ''' the SystemEdit_Marble setting of the first TblProgSetting row with group 0 is missing, NULL
    ''' or false.
    ''' </summary>
    Public Function LoadCutWageOptions(materialItemID As Long) As List(Of VelratoMarbleCutWageOption)
        Dim result As New List(Of VelratoMarbleCutWageOption)
        If materialItemID <= 0 Then Return result
        Using con = OpenConnection()
            If Not CutWageSchemaReady(con, Nothing) Then Return result
            Dim tracking = Scalar(con, Nothing,
                                  "SELECT TOP(1) SystemEdit_Marble FROM dbo.TblProgSetting " &
                                  "WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
            If tracking Is Nothing OrElse tracking Is DBNull.Value OrElse Not Convert.ToBoolean(tracking, CultureInfo.InvariantCulture) Then Return result
            For Each row As DataRow In ReadCutRules(con, Nothing, materialItemID).Rows
                Dim kind As SilaMarbleRateKind
                Dim rate As Decimal
                ' Rules whose stored value does not parse, or that parse to a rate of zero or
                ' less, are skipped and never offered.
                If VelratoMarbleMath.ParseRate(T(row, "ItemNisbaQema"), kind, rate) AndAlso rate > 0D Then
                    result.Add(New VelratoMarbleCutWageOption With {
                        .ItemNisbaID = L(row, "IDNumber"),
                        .TechnicianTreeID = L(row, "TreeID"),
                        .TechnicianName = T(row, "TreeName"),
                        .WageKind = kind,
                        .WageRate = rate,
                        .WageUnit = UnitColumn(row, "CutUnit"),
                        .DefaultEdges = EdgesColumn(row, "CutEdges")})
                End If
            Next
            AssertContext()
        End Using
        Return result
    End Function

    ''' <summary>
    ''' A missing column or NULL defaults to SquareMeter, so rows read before the unit columns exist
    ''' still give a unit. The stored number is cast to the enum without a range check.
    ''' </summary>
    Private Shared Function UnitColumn(row As DataRow, column As String) As SilaMarbleUnit
        If Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return SilaMarbleUnit.SquareMeter
        Return CType(Convert.ToInt32(N(row, column)), SilaMarbleUnit)
    End Function

    ''' <summary>
    ''' A missing column or NULL defaults to None; otherwise the stored number is cast directly to
    ''' the edges enum.
    ''' </summary>
    Private Shared Function EdgesColumn(row As DataRow, column As String) As SilaMarbleEdges
        If Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return SilaMarbleEdges.None
        Return CType(Convert.ToInt32(N(row, column)), SilaMarbleEdges)
    End Function

    ''' <summary>
    ''' When the unit columns are absent, typed NULL columns are selected instead, so callers can
    ''' always read CutUnit and CutEdges. Only rules with NisbaKind 1 are returned, and only on live
    ''' accounts that have no live child accounts. They are ordered by IDNumber, so the first match
    ''' in a loop is the lowest id.
    ''' </summary>
    Private Shared Function ReadCutRules(con As SqlConnection, tx As SqlTransaction, itemID As Long) As DataTable
        Dim selector = If(CutUnitSchemaReady(con, tx),
                          ",n.CutUnit,n.CutEdges",
                          ",CAST(NULL AS tinyint) AS CutUnit,CAST(NULL AS tinyint) AS CutEdges")
        Return Query(con, tx,
                     "SELECT n.IDNumber,n.TreeID,t.TreeName,n.ItemNisbaQema" & selector & " " &
                     "FROM dbo.TblItemNisba n JOIN dbo.TblTree t ON t.TreeID=n.TreeID " &
                     "WHERE n.ItemID=@item AND n.NisbaKind=1 AND ISNULL(t.Del,0)<>1 " &
                     "AND NOT EXISTS(SELECT 1 FROM dbo.TblTree child " &
                     "WHERE child.TreeParentID=t.TreeID AND ISNULL(child.Del,0)<>1) " &
                     "ORDER BY n.IDNumber", "@item", itemID)
    End Function

    ''' <summary>
    ''' A Nothing category leaves the stored value untouched, as does a missing schema. A category
    ''' that is empty after trimming is stored as NULL, and one over 40 characters throws.
    ''' </summary>
    Private Sub SaveServiceCategory(con As SqlConnection, tx As SqlTransaction,
                                    definition As VelratoMarbleServiceDefinition)
        If definition.Category Is Nothing OrElse Not CutWageSchemaReady(con, tx) Then Return
        Dim category = definition.Category.Trim()
        If category.Length > 40 Then
            Throw New ArgumentException("التصنيف أطول من " & 40.ToString(CultureInfo.InvariantCulture) & " حرفًا.")
        End If
        Execute(con, tx, "UPDATE dbo.TblMarbleService SET Category=@category WHERE ServiceItemID=@item",
                "@category", If(category.Length = 0, DBNull.Value, CType(category, Object)),
                "@item", definition.ServiceItemID)
    End Sub

    ''' <summary>
    ''' Assumes operations rows line up by index with group.Operations. Each operation's category
    ''' comes from its stored Category or, when that is absent, from its service name.
    ''' </summary>
    Private Sub LoadCutWageInto(con As SqlConnection, group As VelratoMarbleGroupDraft, operations As DataTable)
        Dim hasCut = False
        For i = 0 To group.Operations.Count - 1
            Dim category = SilaMarbleCategories.Effective(If(operations.Columns.Contains("Category") AndAlso Not operations.Rows(i).IsNull("Category"),
                                      T(operations.Rows(i), "Category"), ""), group.Operations(i).ServiceName)
            group.Operations(i).Category = category
            If SilaMarbleCategories.IsCut(category) Then hasCut = True
        Next
        ' ORDER BY Del puts a live row (Del = 0) before a deleted one, so TOP(1) prefers the live
        ' wage.
        Dim rows = Query(con, Nothing, "SELECT TOP(1) * FROM dbo.TblMarbleCutWage WHERE GroupID=@group ORDER BY Del",
                         "@group", group.GroupID)
        ' A live row is always loaded; a soft-deleted row is revived into the draft only when the
        ' group still has a cut operation.
        If rows.Rows.Count = 1 AndAlso (N(rows.Rows(0), "Del") = 0D OrElse hasCut) Then
            group.CutWage = New VelratoMarbleCutWageDraft With {
                .ItemNisbaID = If(rows.Rows(0).IsNull("ItemNisbaID"), CType(Nothing, Long?), L(rows.Rows(0), "ItemNisbaID")),
                .TechnicianTreeID = L(rows.Rows(0), "TechnicianTreeID"),
                .TechnicianName = T(rows.Rows(0), "TechnicianName"),
                .WageKind = CType(Convert.ToInt32(N(rows.Rows(0), "WageKind")), SilaMarbleRateKind),
                .WageRate = N(rows.Rows(0), "WageRate"),
                .IsManualCut = hasCut}
            ' The unit, edges and manual quantity are read only when those columns exist;
            ' otherwise the draft keeps its defaults.
            If CutUnitSchemaReady(con, Nothing) Then
                group.CutWage.WageUnit = UnitColumn(rows.Rows(0), "WageUnit")
                group.CutWage.Edges = EdgesColumn(rows.Rows(0), "Edges")
                group.CutWage.ManualQuantity = If(rows.Rows(0).IsNull("ManualQuantity"),
                                                  CType(Nothing, Decimal?),
                                                  N(rows.Rows(0), "ManualQuantity"))
            End If
        ElseIf hasCut Then
            ' A cut operation with no stored wage still gets an empty draft marked manual, so the
            ' cut state is not lost.
            group.CutWage = New VelratoMarbleCutWageDraft With {.IsManualCut = True}
        End If
    End Sub

    ''' <summary>
    ''' A missing service row or a NULL Category passes an empty string, letting Effective fall back
    ''' on the operation's service name.
    ''' </summary>
    Private Shared Function ResolveOperationCategory(con As SqlConnection, tx As SqlTransaction,
                                                     operation As VelratoMarbleOperationDraft) As String
        Dim value = Scalar(con, tx, "SELECT Category FROM dbo.TblMarbleService WHERE ServiceItemID=@item",
                           "@item", operation.ServiceItemID)
        Return SilaMarbleCategories.Effective(If(value Is Nothing OrElse value Is DBNull.Value, "", Convert.ToString(value, CultureInfo.InvariantCulture)),
                                              operation.ServiceName)
    End Function

    ''' <summary>
    ''' Soft-deletes the live wage when there is no material line, no draft, no technician, a rate
    ''' of zero or less, or when manualCut is set. Otherwise it matches the draft to a rule and
    ''' upserts the row.
    ''' </summary>
    Private Sub SaveCutWage(con As SqlConnection, tx As SqlTransaction,
                            group As VelratoMarbleGroupDraft, manualCut As Boolean)
        Dim cut = group.CutWage
        If Not group.MaterialLineID.HasValue OrElse cut Is Nothing OrElse cut.TechnicianTreeID <= 0 OrElse
           cut.WageRate <= 0D OrElse manualCut Then
            Execute(con, tx, "UPDATE dbo.TblMarbleCutWage SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time,GETDATE()) WHERE GroupID=@group AND Del=0",
                    "@user", _actorID, "@group", group.GroupID)
            Return
        End If
        ValidateRate(cut.WageKind, cut.WageRate)
        ValidateAccount(con, tx, cut.TechnicianTreeID)
        Dim materialItem = L(ReadInvoiceLine(con, tx, group.FatoraID, group.SheetID, group.MaterialLineID.Value), "ItemID")
        Dim rows = Query(con, tx, "SELECT * FROM dbo.TblMarbleCutWage WITH(UPDLOCK,HOLDLOCK) WHERE GroupID=@group", "@group", group.GroupID)
        Dim selectedRule = If(cut.ItemNisbaID, 0L)
        ' If the stored live row already has the same technician, kind, rate and unit, the draft
        ' is kept as is. Its stored rule id is reused when the draft names none.
        If rows.Rows.Count = 1 AndAlso N(rows.Rows(0), "Del") = 0D AndAlso
           L(rows.Rows(0), "TechnicianTreeID") = cut.TechnicianTreeID AndAlso
           Convert.ToInt32(N(rows.Rows(0), "WageKind")) = CInt(cut.WageKind) AndAlso
           N(rows.Rows(0), "WageRate") = cut.WageRate AndAlso
           UnitColumn(rows.Rows(0), "WageUnit") = cut.WageUnit Then
            If selectedRule <= 0 AndAlso Not rows.Rows(0).IsNull("ItemNisbaID") Then selectedRule = L(rows.Rows(0), "ItemNisbaID")
        Else
            Dim exactRule = False
            ' Looks for a rule that matches the draft exactly. When the draft names a rule id,
            ' only that rule is accepted, and other matching rules are skipped.
            For Each candidate As DataRow In ReadCutRules(con, tx, materialItem).Rows
                Dim kind As SilaMarbleRateKind
                Dim rate As Decimal
                If L(candidate, "TreeID") = cut.TechnicianTreeID AndAlso
                   VelratoMarbleMath.ParseRate(T(candidate, "ItemNisbaQema"), kind, rate) AndAlso
                   kind = cut.WageKind AndAlso rate = cut.WageRate AndAlso
                   UnitColumn(candidate, "CutUnit") = cut.WageUnit Then
                    If selectedRule <= 0 OrElse selectedRule = L(candidate, "IDNumber") Then
                        selectedRule = L(candidate, "IDNumber") : exactRule = True : Exit For
                    End If
                End If
            Next
            ' Without an exact match, the first parseable rule of the same technician with a
            ' positive rate replaces the draft's kind, rate and unit.
            If Not exactRule Then
                Dim fallback As DataRow = Nothing : Dim fallbackKind As SilaMarbleRateKind : Dim fallbackRate As Decimal
                For Each candidate As DataRow In ReadCutRules(con, tx, materialItem).Rows
                    Dim kind As SilaMarbleRateKind
                    Dim rate As Decimal
                    If L(candidate, "TreeID") = cut.TechnicianTreeID AndAlso
                       VelratoMarbleMath.ParseRate(T(candidate, "ItemNisbaQema"), kind, rate) AndAlso rate > 0D Then
                        fallback = candidate : fallbackKind = kind : fallbackRate = rate : Exit For
                    End If
                Next
                ' With no usable rule for the technician, the method returns without writing,
                ' leaving any existing wage row as it was.
                If fallback Is Nothing Then Return
                cut.WageKind = fallbackKind : cut.WageRate = fallbackRate
                cut.WageUnit = UnitColumn(fallback, "CutUnit")
                selectedRule = L(fallback, "IDNumber")
            End If
        End If
        ' The technician name is re-read from TblTree, so the stored name follows the account
        ' rather than the draft.
        Dim worker = Convert.ToString(Scalar(con, tx, "SELECT TreeName FROM dbo.TblTree WHERE TreeID=@tree",
                                             "@tree", cut.TechnicianTreeID), CultureInfo.InvariantCulture)
        Dim hasUnit = CutUnitSchemaReady(con, tx)
        ' The estimate is passed to Quantity3 before being stored as WageQuantity.
        Dim qty = Quantity3(CutEstimateQuantity(cut, group, hasUnit))
        ' The unit, edges and manual columns enter the SQL only when they exist; their parameters
        ' are always passed but are not referenced otherwise.
        Dim update = If(hasUnit, "WageUnit=@unit,Edges=@edges,ManualQuantity=@manual,", "")
        Dim insertColumns = If(hasUnit, "WageUnit,Edges,ManualQuantity,", "")
        Dim insertValues = If(hasUnit, "@unit,@edges,@manual,", "")
        ' An upsert keyed on GroupID. The UPDATE branch revives a soft-deleted row by clearing its
        ' delete columns, and UPDLOCK/HOLDLOCK on the EXISTS check serializes concurrent saves for
        ' the same group.
        Execute(con, tx,
                "IF EXISTS(SELECT 1 FROM dbo.TblMarbleCutWage WITH(UPDLOCK,HOLDLOCK) WHERE GroupID=@group) " &
                "UPDATE dbo.TblMarbleCutWage SET FatoraID=@invoice,DocumentType=@sheet,MaterialLineID=@material,ItemNisbaID=@rule," &
                "TechnicianTreeID=@worker,TechnicianName=@workerName,WageKind=@kind,WageRate=@rate,WageQuantity=@qty," &
                update & "Del=0,DeleteUser=NULL,DeleteDate=NULL,DeleteTime=NULL,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) " &
                "WHERE GroupID=@group; ELSE INSERT dbo.TblMarbleCutWage(GroupID,FatoraID,DocumentType,MaterialLineID,ItemNisbaID," &
                "TechnicianTreeID,TechnicianName,WageKind,WageRate,WageQuantity," & insertColumns & "SaveUser,SaveDate,SaveTime,Del) " &
                "VALUES(@group,@invoice,@sheet,@material,@rule,@worker,@workerName,@kind,@rate,@qty," & insertValues & "@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0)",
                "@group", group.GroupID, "@invoice", group.FatoraID, "@sheet", group.SheetID,
                "@material", group.MaterialLineID.Value, "@rule", If(selectedRule > 0, CType(selectedRule, Object), DBNull.Value),
                "@worker", cut.TechnicianTreeID, "@workerName", worker, "@kind", CInt(cut.WageKind),
                "@rate", cut.WageRate, "@qty", qty, "@unit", CInt(cut.WageUnit),
                "@edges", CInt(cut.Edges),
                "@manual", If(cut.ManualQuantity.HasValue, CType(cut.ManualQuantity.Value, Object), DBNull.Value),
                "@user", _actorID)
        ' Writes the stored name and the resolved rule id back into the draft, so the caller sees
        ' what was saved.
        cut.TechnicianName = worker
        cut.ItemNisbaID = If(selectedRule > 0, CType(selectedRule, Long?), Nothing)
    End Sub

    ''' <summary>
    ''' Soft-deletes every live wage of the invoice that uses the given line as its material line;
    ''' the row count is not checked.
    ''' </summary>
    Private Sub SoftDeleteCutOfLine(con As SqlConnection, tx As SqlTransaction,
                                    invoice As Long, sheet As Long, lineID As Long)
        Execute(con, tx, "UPDATE dbo.TblMarbleCutWage SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time,GETDATE()) " &
                "WHERE FatoraID=@invoice AND DocumentType=@sheet AND MaterialLineID=@line AND Del=0",
                "@user", _actorID, "@invoice", invoice, "@sheet", sheet, "@line", lineID)
    End Sub

End Class
