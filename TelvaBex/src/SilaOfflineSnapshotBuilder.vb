''' <summary>
''' بناء لقطة التشغيل أوفلاين دفعة واحدة عبر SqlDataReader واحد تتبعه NextResult لكل مجموعة نتائج.
''' ترتيب المجموعات ثابت ويطابق ترتيب بنائها في BuildSql.
''' </summary>
Public NotInheritable Class SilaOfflineSnapshotBuilder
    ''' <summary>
    ''' Private constructor so the class is used only through its shared members; nothing here keeps
    ''' per-instance state.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Capability key for approving count memos. It is not in CapabilityKeys. Build evaluates it on
    ''' its own and adds it only after "inventory.countmemo.create" has been granted.
    ''' </summary>
    Public Const CountApproveKey As String = "inventory.countmemo.approve"

    Private Const BookPredicate As String =
        "s.DocumentType IN(1,2,3,4,5,6,7,8,9,10,11,12,13,15,16,17,18,19,20,24,25) " &
        "AND ISNULL(s.Del,0)=0 {BRANCH}" &
        "AND (@u=0 OR EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet g" &
        " WHERE g.SheetID=s.SheetID AND g.GroupNo IN(SELECT u.GroupNo FROM dbo.TblUser u" &
        " WHERE u.UserNo=@u AND ISNULL(u.GroupNo,0)>0 UNION SELECT r.GroupNo FROM dbo.TblUserSecurityRole r" &
        " WHERE r.UserNo=@u))) " &
        "AND (s.DocumentType NOT IN(7,24) OR @u=0 OR EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet g2" &
        " WHERE g2.SheetID=s.SheetID AND g2.GroupNo=(SELECT TOP(1) u2.GroupNo FROM dbo.TblUser u2" &
        " WHERE u2.UserNo=@u)))"

    ''' <summary>
    ''' Dividing by one written with 28 fractional zeros keeps the value but drops trailing zeros
    ''' from the decimal scale. A decimal(28,8) column read as 12.50000000 is stored as 12.5. Every
    ''' decimal read from the reader passes through here.
    ''' </summary>
    Private Shared Function Norm(ByVal value As Decimal) As Decimal
        Return value / 1.0000000000000000000000000000D
    End Function

    ''' <summary>
    ''' فحص ترخيص «تواريخ الصلاحية» قابل للاستبدال؛ Nothing يعني GlobalVariables.FormAccess.
    ''' </summary>
    Public Shared ExpiryLicenseProbe As Func(Of Boolean)

    ''' <summary>
    ''' Decides the expiry-date licence when the database has no UseItemExpiryDates column. A
    ''' non-null ExpiryLicenseProbe wins. Otherwise the form-access check is used, and any exception
    ''' from it counts as not licensed.
    ''' </summary>
    Private Shared Function ExpiryLicensed() As Boolean
        If ExpiryLicenseProbe IsNot Nothing Then
            Return ExpiryLicenseProbe.Invoke()
        End If
        Try
            Return GlobalVariables.FormAccess("تواريخ الصلاحية", False)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' بناء اللقطة عبر SqlDataReader واحد مع فحص الإلغاء دوريّاً؛
    ''' <paramref name="stats" /> تجمع عدد الاتصالات والأوامر والصفوف والزمن.
    ''' </summary>
    Public Shared Function Build(ByVal connectionString As String, ByVal userNo As Long,
                                 ByVal branchId As Long, ByVal cancel As System.Threading.CancellationToken,
                                 Optional ByVal stats As SilaOfflineSnapshotStats = Nothing) As VelratoOfflineSnapshot
        ' Fails before any database work. A blank connection string, or a user number that
        ' SilaOfflineActor does not recognise, raises the "arguments" error.
        If String.IsNullOrWhiteSpace(connectionString) OrElse Not SilaOfflineActor.IsKnownActor(userNo) Then
            Throw New SilaOfflineSnapshotException("arguments")
        End If
        ' Timing covers permission loading, the batch and the post-processing. The elapsed time is
        ' written to the stats object just before returning.
        Dim clock = Stopwatch.StartNew()
        ' A caller that passes no stats object still gets counters updated on a private instance,
        ' so the increments below need no null checks.
        Dim s = If(stats, New SilaOfflineSnapshotStats())

        cancel.ThrowIfCancellationRequested()
        Dim snapshot As New VelratoOfflineSnapshot()
        snapshot.UserNo = userNo
        snapshot.BranchId = branchId

        ' تحميل بيانات المستخدم وصلاحيّاته؛ وإن تعذّر مخزن الصلاحيّات: لا لقطة (خطأ صريح).
        Dim r = SilaPermissionDiagnostics.LoadLegacyRow(userNo, connectionString)
        ' Permissions are resolved before the SQL is built because the granted keys decide which
        ' optional result sets and columns the batch contains. A missing or unavailable permission
        ' store aborts the build instead of producing a snapshot with no capabilities.
        Dim ledger = SilaPermissionEvaluator.LoadSnapshotForSource(userNo, connectionString)
        If ledger Is Nothing OrElse ledger.StoreUnavailable Then
            Throw New SilaOfflineSnapshotException("PERMISSIONS_UNAVAILABLE")
        End If
        Dim subject = SilaPermissionSubject.ForUser(userNo, r, ledger)
        ' Every catalogue key is evaluated for this user. Only keys whose decision allows
        ' execution go into snapshot.Capabilities, which then drives every flag below.
        For Each capKey In SilaOfflineSnapshotBuilder.CapabilityKeys()
            If SilaPermissionEvaluator.EvaluateFor(subject, capKey, False).ExecuteAllowed Then
                snapshot.Capabilities.Add(capKey)
            End If
        Next
        ' اعتماد الجرد يُقيَّم بقرار مستقلّ، ولا يُضاف إلا لمن يملك إنشاء مذكّرة الجرد.
        If snapshot.Capabilities.Contains("inventory.countmemo.create") AndAlso
           SilaPermissionEvaluator.EvaluateFor(subject, CountApproveKey, True).ExecuteAllowed Then
            snapshot.Capabilities.Add(CountApproveKey)
        End If
        ' Cost visibility needs both price visibility and the profit-report right. A user with the
        ' profit right but not the price right gets CanCost False, so neither price nor cost
        ' columns are requested.
        Dim CanPrice As Boolean = snapshot.Capabilities.Contains("sales.showprice.access")
        Dim CanCost As Boolean = CanPrice AndAlso snapshot.Capabilities.Contains("inventory.profitreport.access")

        cancel.ThrowIfCancellationRequested()
        ' The full ledger set is loaded in two cases: the user can open journals or financial
        ' transactions, or the user can see the whole tree, make payments, or create receipts of
        ' kinds 8 or 12. Otherwise BuildSql emits an empty set of the same shape.
        Dim NeedLedger As Boolean = snapshot.Capabilities.Contains("accounting.journal.access") OrElse
                                    snapshot.Capabilities.Contains("accounting.financialtxn.access")
        If snapshot.Capabilities.Contains("accounting.showalltree.access") OrElse
           snapshot.Capabilities.Contains("receipts.payment.access") OrElse
           snapshot.Capabilities.Contains(SilaPermissionCatalog.ReceiptPermissionKey(8, "create")) OrElse
           snapshot.Capabilities.Contains(SilaPermissionCatalog.ReceiptPermissionKey(12, "create")) Then
            NeedLedger = True
        End If
        Dim CanSeeHidden As Boolean = snapshot.Capabilities.Contains("accounting.hideaccounts.access")

        ' ترخيص الأرقام التسلسليّة يحدّد تحميلها في اللقطة
        snapshot.SerialsLicensed = VelratoOfflineSerials.Licensed()
        ' The flags passed here fix the column layout of the item and unit sets, so the reader
        ' below must branch on the same CanPrice and CanCost values. Price visibility also
        ' switches on last-sale and last-purchase loading. Serials follow the licence, and
        ' category loading follows item access.
        Dim Sql As String = SilaOfflineSnapshotBuilder.BuildSql(branchId > 0, CanPrice, CanCost, NeedLedger,
                                                                snapshot.Capabilities.Contains("inventory.item.access"),
                                                                CanPrice, CanPrice, snapshot.SerialsLicensed,
                                                                CanSeeHidden)
        ' Holds the logo path from the company set until the connection is closed; it stays empty
        ' when there is no company row.
        Dim NotesText As String = String.Empty
        Dim ItemRefs As New Dictionary(Of Integer, SilaSnapItem)()
        Dim UnitsByItem As New Dictionary(Of Integer, List(Of SilaSnapUnit))()
        Dim BarcodesByItem As New Dictionary(Of Integer, List(Of SilaSnapBarcode))()
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            s.ConnectionOpens += 1
            Using cmd As New SqlClient.SqlCommand(Sql, conn)
                ' The batch can return many large sets, so the command gets 300 seconds instead of
                ' the default command timeout.
                cmd.CommandTimeout = 300
                ' Only @u and @b are supplied by the client. @g, @us, @base and the purchase flags
                ' are declared inside the batch from these two.
                cmd.Parameters.Add("@u", SqlDbType.BigInt).Value = userNo
                cmd.Parameters.Add("@b", SqlDbType.BigInt).Value = branchId

                ' BuiltUtc is the client clock just before the batch runs. ServerUtc below comes
                ' from SYSUTCDATETIME in the first set, so consumers can compare the two clocks.
                snapshot.BuiltUtc = DateTime.UtcNow
                s.SqlCommands += 1
                ' قراءة النتائج — CommandBehavior.SingleResult مرفوض لأن الدُفعة
                ' ذات مجموعات متعدّدة (كل SELECT=نتيجة) وأي سلوك غير افتراضي
                ' كان سيُسقط كل شيء ما عدا المجموعة الأولى بصمت.
                Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    ' The first set has one row for a real user, or the synthetic administrator
                    ' row for user 0. Zero rows means the user number has no TblUser row.
                    If Not rd.Read() Then Throw New SilaOfflineSnapshotException("USER_NOT_FOUND")
                    ' SYSUTCDATETIME carries no kind, so the kind is set to UTC explicitly.
                    snapshot.ServerUtc = DateTime.SpecifyKind(rd.GetDateTime(0), DateTimeKind.Utc)
                    ' Column ordinals follow the first SELECT in BuildSql. The price, cost and
                    ' change-price flags come from the evaluated capabilities, not from the row,
                    ' and columns 11 to 13 are read separately below.
                    snapshot.User = New SilaSnapUser() With {
                        .UserNo = rd.GetInt64(1),
                        .Name = rd.GetString(2),
                        .GroupNo = rd.GetInt64(3),
                        .StoreId = rd.GetInt32(4),
                        .CashBoxId = rd.GetInt64(5),
                        .CardBoxId = rd.GetInt64(6),
                        .TreeCostId = rd.GetInt32(7),
                        .IsShiftEmployee = rd.GetInt32(8) <> 0,
                        .UserSarType = rd.GetInt32(9),
                        .MaxDiscountPercent = Norm(rd.GetDecimal(10)),
                        .CanChangePrice = snapshot.Capabilities.Contains("sales.changeprice.access"),
                        .CanSeePrice = CanPrice,
                        .CanSeeCost = CanCost,
                        .ShowSarPay = (rd.GetInt32(14) <> 0)}
                    snapshot.Kitchen.AllowKitchenPrint = (rd.GetInt32(12) <> 0)
                    snapshot.Kitchen.AllowReceiptPrint = (rd.GetInt32(13) <> 0)
                    snapshot.Settings.ScopeViewExists = (rd.GetInt32(11) <> 0)
                    ' NextSet raises RESULT_SETS when the batch yields fewer sets than expected.
                    ' Every step below therefore depends on BuildSql emitting exactly one set per
                    ' read, including the empty placeholder sets.
                    NextSet(rd)
                    ' The settings row is the group-specific TblProgSetting row when one exists,
                    ' else the first global row. No row at all stops the build.
                    If rd.Read() Then
                        With snapshot.Settings
                            .BaseCurrencyId = rd.GetInt32(0)
                            ' This flag counts only the value 1, while the flags tested with <>0
                            ' accept any non-zero value. A stored 2 gives AllowTaqreep False but
                            ' AllowRepeatItem True.
                            .AllowTaqreep = (rd.GetInt32(1) = 1)
                            .AllowRepeatItem = (rd.GetInt32(2) <> 0)
                            .SkipStockCheck = (rd.GetInt32(3) <> 0)
                            ' Column 4 is a count of global settings rows with the skip flag, so
                            ' any such row turns the company-wide skip on.
                            .CompanySkipStockCheck = rd.GetInt32(4) > 0
                            .EnterTreeCost = rd.GetInt32(5) = 1
                            .EnterOrderLink = rd.GetInt32(6) = 1
                            .SystemType = rd.GetInt32(7)
                            .GroupPaperType = rd.GetInt32(8)
                            .HideBalance = rd.GetInt32(9) = 1
                            .HideInvoiceQr = rd.GetInt32(10) = 1
                            .ShowAlbaad = rd.GetInt32(11) = 1
                            .BarcodeEntry = rd.GetInt32(12) = 1
                            .Restaurant = rd.GetInt32(13) = 1
                            .GroupTickets = rd.GetInt32(14) = 1
                        End With
                    Else
                        Throw New SilaOfflineSnapshotException("SETTINGS_MISSING")
                    End If
                    NextSet(rd)
                    ' The company block is optional. With no TblInfo row, the Company object is
                    ' left as the snapshot created it.
                    If rd.Read() Then
                        snapshot.Company = New SilaSnapCompany() With {
                            .Title = rd.GetString(0),
                            .SubTitle = rd.GetString(1),
                            .Address = rd.GetString(2),
                            .Title2 = rd.GetString(3),
                            .SubTitle2 = rd.GetString(4),
                            .Address2 = rd.GetString(5),
                            .Note = rd.GetString(6),
                            .LogoSetting = rd.GetInt32(7)}
                        ' Column 8 is the ImagePath value from TblInfo. It is kept until the
                        ' connection is closed and then read from disk as the logo by TryReadLogo.
                        NotesText = rd.GetString(8)
                    End If
                    NextSet(rd)
                    While rd.Read()
                        ' One book per row of #books, in SheetID order. The 36 ordinals must match
                        ' the column list in BuildSql; column 27 is the branch id, or 0 when the
                        ' batch was built without a branch.
                        snapshot.Books.Add(New SilaSnapBook() With {
                            .SheetId = rd.GetInt64(0),
                            .Name = rd.GetString(1),
                            .Kind = rd.GetInt32(2),
                            .StoreId = rd.GetInt32(3),
                            .CurrencyId = rd.GetInt32(4),
                            .PriceTypeLocked = rd.GetInt32(5),
                            .AddSarNisbaText = rd.GetString(6),
                            .NaqdyAjel = rd.GetInt32(7),
                            .TreeCostId = rd.GetInt32(8),
                            .FatoraTree1 = rd.GetInt64(9),
                            .FatoraTree2 = rd.GetInt64(10),
                            .CustomerRoot = rd.GetInt64(11),
                            .SupplierRoot = rd.GetInt64(12),
                            .ScopedItems = (rd.GetInt32(13) <> 0),
                            .SkipStockCheck = (rd.GetInt32(14) <> 0),
                            .StopsMovement = (rd.GetInt32(15) <> 0),
                            .Hajez = (rd.GetInt32(16) = 1),
                            .Hotel = (rd.GetInt32(17) = 1),
                            .DeviceFix = (rd.GetInt32(18) = 1),
                            .DriverOnly = (rd.GetInt32(19) = 1),
                            .EsalCurrencyId = rd.GetInt32(20),
                            .EsalParentMa = rd.GetInt64(21),
                            .EsalParentMa2 = rd.GetInt64(22),
                            .EsalParentDa = rd.GetInt64(23),
                            .EsalParentDa2 = rd.GetInt64(24),
                            .EsalCostMa = rd.GetInt32(25),
                            .EsalCostDa = rd.GetInt32(26),
                            .BranchId = rd.GetInt64(27),
                            .PaperType = rd.GetInt32(28),
                            .BottomNote = rd.GetString(29),
                            .Signature = rd.GetString(30),
                            .ShowAlbaad = (rd.GetInt32(31) <> 0),
                            .BarcodeEntry = (rd.GetInt32(32) <> 0),
                            .Restaurant = (rd.GetInt32(33) <> 0),
                            .JournalCurrencyId = rd.GetInt32(34),
                            .JournalTreeCostId = rd.GetInt32(35)})
                    End While
                    ' The kitchen is enabled when the settings restaurant flag is set or at least
                    ' one loaded book has its own restaurant flag. For example, settings off and
                    ' one restaurant book gives Enabled True.
                    snapshot.Kitchen.Enabled = snapshot.Settings.Restaurant
                    Dim bk As SilaSnapBook
                    For Each bk In snapshot.Books
                        If bk.Restaurant Then snapshot.Kitchen.Enabled = True
                    Next
                    snapshot.Kitchen.GroupTickets = snapshot.Settings.GroupTickets
                    NextSet(rd)
                    While rd.Read()
                        ' All non-deleted currencies in CurrID order, with the exchange rate
                        ' normalised to drop trailing zeros.
                        snapshot.Currencies.Add(New SilaSnapCurrency() With {
                            .Id = rd.GetInt32(0),
                            .Name = rd.GetString(1),
                            .Rate = Norm(rd.GetDecimal(2))})
                    End While
                    NextSet(rd)
                    While rd.Read()
                        ' Stores come from #stores, which is already limited to the branch (plus
                        ' the user's own store) when a branch was given.
                        snapshot.Stores.Add(New SilaSnapStore() With {
                            .Id = rd.GetInt32(0),
                            .Name = rd.GetString(1)})
                    End While
                    NextSet(rd)
                    ' RowSeq is shared by the item, unit, barcode, stock, account and ledger
                    ' loops. The low eleven bits are zero every 2048 rows, and only then is
                    ' cancellation checked, which keeps the check off the per-row path.
                    Dim RowSeq As Integer = 0
                    While rd.Read()
                        RowSeq += 1
                        If (RowSeq And 2047) = 0 Then cancel.ThrowIfCancellationRequested()
                        Dim it As New SilaSnapItem() With {
                            .Id = rd.GetInt32(0),
                            .Code = rd.GetString(1),
                            .Name = rd.GetString(2),
                            .CategoryId = rd.GetInt32(3),
                            .CurrencyId = rd.GetInt32(4),
                            .ItemType = rd.GetString(5),
                            .HasSerial = (rd.GetInt32(6) <> 0),
                            .HasExpiry = (rd.GetInt32(7) <> 0),
                            .SaleStopped = (rd.GetInt32(8) <> 0),
                            .MovementStopped = (rd.GetInt32(9) <> 0)}
                        ' Columns 10 to 12 exist only when BuildSql was told to add prices and
                        ' cost. Reading them without the same flags would fail with an
                        ' out-of-range ordinal.
                        If CanPrice Then
                            it.SarJ = New Nullable(Of Decimal)(Norm(rd.GetDecimal(10)))
                            it.SarJJ = New Nullable(Of Decimal)(Norm(rd.GetDecimal(11)))
                            If CanCost Then
                                it.Cost = New Nullable(Of Decimal)(Norm(rd.GetDecimal(12)))
                            End If
                        End If
                        ' ItemRefs lets the later printer set update items by id without a scan. A
                        ' repeated id would leave the last row in the map while both rows stay in
                        ' Items.
                        ItemRefs(it.Id) = it
                        snapshot.Items.Add(it)
                    End While
                    ' Item rows are counted here. The adjustment after the category set subtracts
                    ' Items.Count from RowSeq so they are not counted twice.
                    s.RowsRead += RowSeq
                    NextSet(rd)
                    ' Units arrive sorted by item, factor and unit id, and only with positive
                    ' factors. Each item's list therefore grows in ascending factor order and is
                    ' attached to the item after the reader closes.
                    While rd.Read()
                        RowSeq += 1
                        If (RowSeq And 2047) = 0 Then cancel.ThrowIfCancellationRequested()
                        Dim itemId As Integer = rd.GetInt32(0)
                        Dim unitList As List(Of SilaSnapUnit) = Nothing
                        If Not UnitsByItem.TryGetValue(itemId, unitList) Then
                            ' Lists start with capacity 2. Units whose item never appeared in the
                            ' item set are collected but never attached.
                            unitList = New List(Of SilaSnapUnit)(2)
                            UnitsByItem(itemId) = unitList
                        End If
                        Dim un As New SilaSnapUnit() With {
                            .UnitId = rd.GetInt32(1),
                            .Name = rd.GetString(2),
                            .Factor = Norm(rd.GetDecimal(3)),
                            .IsDefault = (rd.GetInt32(4) <> 0)}
                        If CanPrice Then
                            un.UnitPrice = New Nullable(Of Decimal)(Norm(rd.GetDecimal(5)))
                        End If
                        unitList.Add(un)
                    End While
                    ' الباركودات: تُجمع لكل صنف.
                    NextSet(rd)
                    While rd.Read()
                        RowSeq += 1
                        If (RowSeq And 2047) = 0 Then cancel.ThrowIfCancellationRequested()
                        ' Barcode rows put the code in column 0 and the item id in column 1, the
                        ' reverse of the unit set's layout.
                        Dim itemId As Integer = rd.GetInt32(1)
                        Dim barList As List(Of SilaSnapBarcode) = Nothing
                        If Not BarcodesByItem.TryGetValue(itemId, barList) Then
                            barList = New List(Of SilaSnapBarcode)(1)
                            BarcodesByItem(itemId) = barList
                        End If
                        barList.Add(New SilaSnapBarcode() With {
                            .Code = rd.GetString(0),
                            .UnitId = rd.GetInt32(2)})
                    End While
                    NextSet(rd)
                    While rd.Read()
                        RowSeq += 1
                        If (RowSeq And 2047) = 0 Then cancel.ThrowIfCancellationRequested()
                        ' The SQL groups by item and store, so there is one row per key. The
                        ' quantity is the summed StoreMelsavel, and a repeated key would overwrite
                        ' the earlier value.
                        snapshot.Stock(VelratoOfflineSnapshot.StockKey(rd.GetInt32(0), rd.GetInt32(1))) = Norm(rd.GetDecimal(2))
                    End While

                    NextSet(rd)
                    While rd.Read()
                        RowSeq += 1
                        If (RowSeq And 2047) = 0 Then cancel.ThrowIfCancellationRequested()
                        ' Accounts are leaves under the configured roots. Column 8 feeds both
                        ' HasGroup and GroupId, so an account without a customer group gets
                        ' GroupId 0 and HasGroup False. Its GroupPriceType is -1 from the SQL
                        ' default.
                        snapshot.Accounts.Add(New SilaSnapAccount() With {
                            .Id = rd.GetInt64(0),
                            .Number = rd.GetString(1),
                            .Name = rd.GetString(2),
                            .Mobile = rd.GetString(3),
                            .CurrencyId = rd.GetInt32(4),
                            .KindMask = rd.GetInt32(5),
                            .ParentId = rd.GetInt64(6),
                            .Path = rd.GetString(7),
                            .HasGroup = (rd.GetInt64(8) > 0),
                            .GroupId = rd.GetInt64(8),
                            .GroupPriceType = rd.GetInt32(9),
                            .GroupMarkupText = rd.GetString(10),
                            .CreditLimit = Norm(rd.GetDecimal(11)),
                            .Balance = Norm(rd.GetDecimal(12))})
                    End While

                    NextSet(rd)
                    While rd.Read()
                        ' Cash accounts offered by books of types 8 and 9, ordered by book and
                        ' then account. These rows are not added to RowsRead.
                        snapshot.BookCashAccounts.Add(New SilaSnapBookAccount() With {
                            .SheetId = rd.GetInt64(0),
                            .AccountId = rd.GetInt64(1),
                            .Number = rd.GetString(2),
                            .Name = rd.GetString(3),
                            .CurrencyId = rd.GetInt32(4)})
                    End While
                    NextSet(rd)
                    While rd.Read()
                        ' Layout rows whose ReportLayout blob is NULL are skipped. The rest are
                        ' stored as Base64 text of the raw bytes.
                        If Not rd.IsDBNull(2) Then
                            snapshot.Layouts.Add(New SilaSnapLayout() With {
                                .ReportName = rd.GetString(0),
                                .DocumentType = rd.GetInt32(1),
                                .Base64 = System.Convert.ToBase64String(DirectCast(rd.GetValue(2), Byte()))})
                        End If
                    End While
                    NextSet(rd)
                    While rd.Read()
                        ' The placeholder set used when the scope view is absent has typed NULL
                        ' columns, hence the NULL guard. Real rows build a set of item ids per
                        ' book, and the HashSet absorbs duplicates.
                        If Not rd.IsDBNull(0) Then
                            Dim bkId As Long = rd.GetInt64(0)
                            Dim itemSet As HashSet(Of Integer) = Nothing
                            If Not snapshot.BookItems.TryGetValue(bkId, itemSet) Then
                                itemSet = New HashSet(Of Integer)()
                                snapshot.BookItems(bkId) = itemSet
                            End If
                            itemSet.Add(rd.GetInt32(1))
                        End If
                    End While
                    NextSet(rd)
                    ' The printer set has its own counter and is added to RowsRead separately,
                    ' because RowSeq's total is reconciled against Items.Count later.
                    Dim RowSeq2 As Integer = 0
                    While rd.Read()
                        RowSeq2 += 1
                        If (RowSeq2 And 2047) = 0 Then cancel.ThrowIfCancellationRequested()
                        Dim tgtItem As SilaSnapItem = Nothing
                        ' Rows for items not loaded earlier are ignored. CategoryId is replaced by
                        ' column 3, the print-group id from the printer query, and CategoryPath
                        ' takes the group name.
                        If ItemRefs.TryGetValue(rd.GetInt32(0), tgtItem) Then
                            tgtItem.KitchenPrinter = rd.GetString(1)
                            tgtItem.BarPrinter = rd.GetString(2)
                            tgtItem.CategoryId = Fix(rd.GetInt64(3))
                            tgtItem.CategoryPath = rd.GetString(4)
                            tgtItem.DefaultBarcode = rd.GetString(5)
                        End If
                    End While
                    s.RowsRead += RowSeq2
                    NextSet(rd)
                    ' The six digits come in the order quantity, amount, cost, price, rate,
                    ' percent, and a NULL column stays Nothing. When any of the six columns is
                    ' absent, the set is empty and NumberDigits keeps its prior value.
                    If rd.Read() Then
                        Dim nd(5) As Integer?
                        For i As Integer = 0 To 5
                            If Not rd.IsDBNull(i) Then nd(i) = rd.GetInt32(i)
                        Next
                        snapshot.Settings.NumberDigits = nd
                    End If
                    NextSet(rd)
                    ' Ledger rows continue RowSeq. With NeedLedger False the set is empty.
                    While rd.Read()
                        RowSeq += 1
                        If (RowSeq And 2047) = 0 Then cancel.ThrowIfCancellationRequested()
                        snapshot.Ledger.Add(New SilaSnapLedgerAccount() With {
                            .Id = rd.GetInt64(0),
                            .Number = rd.GetString(1),
                            .Name = rd.GetString(2),
                            .CurrencyId = rd.GetInt32(3),
                            .IsMa = (rd.GetInt32(4) <> 0),
                            .IsDa = (rd.GetInt32(5) <> 0)})
                    End While
                    NextSet(rd)
                    While rd.Read()
                        snapshot.Categories.Add(New SilaSnapCategory() With {
                            .Id = rd.GetInt64(0),
                            .Code = rd.GetString(1),
                            .Name = rd.GetString(2),
                            .ParentId = rd.GetInt64(3),
                            .Path = rd.GetString(4)})
                    End While
                    ' At this point RowSeq holds item, unit, barcode, stock, account and ledger
                    ' rows. Subtracting the item count, which was already added, leaves the rest.
                    ' For example, 1000 items and 3000 other rows give RowSeq 4000, and 3000 is
                    ' added here. Category, book and cash-account rows are not counted.
                    s.RowsRead += RowSeq - snapshot.Items.Count
                    NextSet(rd)
                    ' Must run after the accounts are loaded, because ReadLastSales keeps only
                    ' customers present in snapshot.Accounts. LastSalesCarried is set even when
                    ' the set was an empty placeholder.
                    ReadLastSales(rd, snapshot, cancel)
                    snapshot.LastSalesCarried = True
                    NextSet(rd)
                    Dim PurchTypesExact As Boolean = False
                    ' The purchase flag set always has one row. It is either the real
                    ' @lpBook/@lpTypes pair or the literal 0,0 when purchases were not requested.
                    Dim ptRead As Boolean = rd.Read()
                    If ptRead Then
                        PurchTypesExact = (rd.GetInt32(0) = 1)
                        snapshot.PurchaseTypesExact = (rd.GetInt32(1) = 1)
                    End If
                    ' Last purchases are carried only when three things hold: prices are visible,
                    ' a visible purchase book exists, and the five decimal column types match.
                    ' Otherwise the rows are still read and counted, then dropped.
                    snapshot.LastPurchasesCarried = CanPrice AndAlso PurchTypesExact AndAlso snapshot.PurchaseTypesExact
                    NextSet(rd)
                    s.RowsRead += ReadLastPurchases(rd, snapshot, cancel)
                    If Not snapshot.LastPurchasesCarried Then
                        snapshot.LastPurchases.Clear()
                    End If
                    NextSet(rd)
                    ' Items with a NULL cost. The set has rows only when both purchases and cost
                    ' were requested.
                    While rd.Read()
                        snapshot.NullCostItems.Add(rd.GetInt32(0))
                    End While
                    ' حسابات العملات لكل دفتر وطرف (Side=1/2).
                    NextSet(rd)
                    While rd.Read()
                        ' Rows are sorted by book, side and account. Sides 1 and 2 come from the
                        ' four-way union in BuildSql.
                        snapshot.CurrencyAccounts.Add(New SilaSnapSideAccount() With {
                            .SheetId = rd.GetInt64(0),
                            .Side = rd.GetInt32(1),
                            .AccountId = rd.GetInt64(2),
                            .Number = rd.GetString(3),
                            .Name = rd.GetString(4),
                            .CurrencyId = rd.GetInt32(5)})
                    End While
                    NextSet(rd)
                    While rd.Read()
                        ' Book-to-account membership for type 25 books, including each book's root
                        ' account.
                        Dim bkId As Long = rd.GetInt64(0)
                        Dim groupSet As HashSet(Of Long) = Nothing
                        If Not snapshot.BookGroups.TryGetValue(bkId, groupSet) Then
                            groupSet = New HashSet(Of Long)()
                            snapshot.BookGroups(bkId) = groupSet
                        End If
                        groupSet.Add(rd.GetInt64(1))
                    End While
                    NextSet(rd)
                    ' Serial rows are counted in RowsRead. SerialsCarried is set even when the set
                    ' was the empty placeholder.
                    s.RowsRead += ReadSerials(rd, snapshot, cancel)
                    snapshot.SerialsCarried = True
                    NextSet(rd)
                    If rd.Read() Then
                        ' TOP(1) gives at most one open shift, and a NULL open time becomes
                        ' Date.MinValue. ShiftCarried is set either way, so a missing row means no
                        ' open shift.
                        snapshot.OpenShift = New SilaSnapShift() With {
                            .ShiftId = rd.GetInt64(0),
                            .ShiftNo = rd.GetString(1),
                            .OpenLocal = If(rd.IsDBNull(2), Date.MinValue, rd.GetDateTime(2))}
                    End If
                    snapshot.ShiftCarried = True
                    NextSet(rd)
                    If rd.Read() Then
                        ' -1 in column 0 marks that TblProgSetting has no UseItemExpiryDates
                        ' column, so the licence check decides. Otherwise an empty setting means
                        ' off, and any other text is interpreted by SilaExpiryDateSettings.IsOn.
                        If rd.GetInt32(0) = -1 Then
                            snapshot.ExpiryEnabled = ExpiryLicensed()
                        Else
                            Dim expText As String = rd.GetString(1)
                            snapshot.ExpiryEnabled = expText <> "" AndAlso SilaExpiryDateSettings.IsOn(expText)
                        End If
                    End If
                    snapshot.ExpiryCarried = True
                    NextSet(rd)
                    ' Expiry stock has its own counter and cancellation cadence. Each row is
                    ' (item, store, date, quantity), already grouped by day in SQL.
                    Dim ExpRows As Integer = 0
                    While rd.Read()
                        ExpRows += 1
                        If (ExpRows And 2047) = 0 Then cancel.ThrowIfCancellationRequested()
                        snapshot.AddExpiryStock(rd.GetInt32(0), rd.GetInt32(1), rd.GetDateTime(2), Norm(rd.GetDecimal(3)))
                    End While
                    s.RowsRead += ExpRows
                    snapshot.ExpiryStockCarried = True
                End Using
            End Using
        End Using

        ' Unit and barcode arrays are attached after the reader is closed. Items without rows keep
        ' whatever Units and Barcodes they started with.
        For Each kvp In snapshot.Items
            Dim arr As List(Of SilaSnapUnit) = Nothing
            If UnitsByItem.TryGetValue(kvp.Id, arr) Then kvp.Units = arr.ToArray()
            Dim codes As List(Of SilaSnapBarcode) = Nothing
            If BarcodesByItem.TryGetValue(kvp.Id, codes) Then kvp.Barcodes = codes.ToArray()
        Next
        ' The logo file is read outside the connection scope, so disk access does not hold the
        ' connection open. Failures yield an empty string.
        snapshot.Company.LogoBase64 = TryReadLogo(NotesText)

        ' Indexes are built only after every collection is final, including the attached units and
        ' barcodes.
        snapshot.BuildIndexes()
        clock.Stop()
        s.Elapsed = clock.Elapsed
        Return snapshot
    End Function

    ''' <summary>
    ''' Fills LastSales with per-customer buckets under LastSaleCap. Rows must arrive grouped by
    ''' account, which the SQL guarantees by ordering on the account's last activity and then its
    ''' id. A bucket is committed whole or not at all, so a customer never has a partial set of
    ''' prices.
    ''' </summary>
    Private Shared Sub ReadLastSales(ByVal r As SqlClient.SqlDataReader,
                                     ByVal snapshot As VelratoOfflineSnapshot,
                                     ByVal cancel As System.Threading.CancellationToken)
        ' Only accounts already in the snapshot qualify. Sale rows for other accounts are buffered
        ' and then discarded without affecting the cap.
        Dim AccIds As New HashSet(Of Long)()
        For Each a In snapshot.Accounts
            AccIds.Add(a.Id)
        Next
        Dim CurTree As Long = -1
        Dim CustBuf As New List(Of KeyValuePair(Of String, SilaSnapLastSale))()
        Dim TotalPairs As Integer = 0
        Dim SaleRowSeq As Integer = 0
        Dim CustKept As Boolean = False
        ' Commits the buffered bucket of the current account. Once committing would exceed the
        ' cap, CustKept is set, and this bucket and every later one are dropped. Example: 99,990
        ' pairs are committed and a bucket of 15 arrives. The total would be 100,005, above
        ' 100,000, so the bucket is dropped and the rest of the set is only drained.
        Dim FlushBucket As Action = Sub()
                                        If CurTree > 0 AndAlso Not CustKept AndAlso AccIds.Contains(CurTree) Then
                                            If TotalPairs + CustBuf.Count > SilaOfflineSnapshotBuilder.LastSaleCap Then
                                                CustKept = True
                                            Else
                                                snapshot.LastSaleCustomers.Add(CurTree)
                                                For Each kv In CustBuf
                                                    snapshot.LastSales(kv.Key) = kv.Value
                                                Next
                                                TotalPairs += CustBuf.Count
                                            End If
                                        End If
                                        CustBuf.Clear()
                                    End Sub
        While r.Read()
            SaleRowSeq += 1
            If (SaleRowSeq And 2047) = 0 Then cancel.ThrowIfCancellationRequested()
            Dim tId As Long = r.GetInt64(0)
            ' The first row triggers a flush with CurTree -1, which only clears the empty buffer.
            If tId <> CurTree Then
                FlushBucket()
                CurTree = tId
            End If
            If Not CustKept Then
                CustBuf.Add(New KeyValuePair(Of String, SilaSnapLastSale)(VelratoOfflineSnapshot.LastSaleKey(tId, r.GetInt32(1), r.GetInt32(2)),
                                                                          New SilaSnapLastSale() With {
                                                                          .UnitPrice = If(r.IsDBNull(3), New Nullable(Of Decimal)(), New Nullable(Of Decimal)(Norm(r.GetDecimal(3)))),
                                                                          .DocumentDate = If(r.IsDBNull(4), Date.MinValue, r.GetDateTime(4))}))
            End If
        End While
        ' The final flush commits the last account's bucket, which no account change would
        ' otherwise trigger.
        FlushBucket()
        ' When no bucket was dropped, every snapshot account is listed as covered, including
        ' accounts with no sales, so a missing price means none exists. After a drop, only
        ' customers whose buckets were committed are listed.
        If Not CustKept Then
            For Each tId In AccIds
                snapshot.LastSaleCustomers.Add(tId)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses the same bucketing as ReadLastSales, grouped by item instead of account and capped by
    ''' LastPurchaseCap; the capped flag lives on the snapshot. Returns the number of rows read,
    ''' including skipped ones.
    ''' </summary>
    Private Shared Function ReadLastPurchases(ByVal r As SqlClient.SqlDataReader,
                                              ByVal snapshot As VelratoOfflineSnapshot,
                                              ByVal cancel As System.Threading.CancellationToken) As Integer
        Dim CurItem As Integer = -1
        Dim Buf As New List(Of KeyValuePair(Of String, SilaSnapLastPurchase))()
        Dim Total As Integer = 0
        Dim RowSeq As Integer = 0
        Dim Flush As Action = Sub()
                                  If CurItem > 0 AndAlso Not snapshot.LastPurchasesCapped Then
                                      If Total + Buf.Count > SilaOfflineSnapshotBuilder.LastPurchaseCap Then
                                          snapshot.LastPurchasesCapped = True
                                      Else
                                          snapshot.LastPurchaseItems.Add(CurItem)
                                          For Each kv In Buf
                                              snapshot.LastPurchases(kv.Key) = kv.Value
                                          Next
                                          Total += Buf.Count
                                      End If
                                  End If
                                  Buf.Clear()
                              End Sub
        While r.Read()
            RowSeq += 1
            If (RowSeq And 2047) = 0 Then cancel.ThrowIfCancellationRequested()
            Dim iId As Integer = r.GetInt32(0)
            If iId <> CurItem Then
                Flush()
                CurItem = iId
            End If
            ' After the cap is hit, rows are still read so the reader reaches the end of the set
            ' before NextSet.
            If snapshot.LastPurchasesCapped Then Continue While
            Buf.Add(New KeyValuePair(Of String, SilaSnapLastPurchase)(VelratoOfflineSnapshot.LastPurchaseKey(iId, r.GetInt32(1)),
                                                                       New SilaSnapLastPurchase() With {
                                                                       .UnitPrice = If(r.IsDBNull(2), New Nullable(Of Decimal)(), New Nullable(Of Decimal)(Norm(r.GetDecimal(2)))),
                                                                       .DocumentDate = If(r.IsDBNull(3), Date.MinValue, r.GetDateTime(3))}))
        End While
        Flush()
        ' LastPurchaseItems is kept only when the cap cut the list, marking which items are
        ' complete. With no cap, every item is complete and the list is cleared.
        If Not snapshot.LastPurchasesCapped Then
            snapshot.LastPurchaseItems.Clear()
        End If
        Return RowSeq
    End Function

    ''' <summary>
    ''' Groups serial strings per item under a fixed total of 200,000, storing each item's list
    ''' whole or not at all. Rows must be grouped by item.
    ''' </summary>
    Private Shared Function ReadSerials(ByVal r As SqlClient.SqlDataReader,
                                        ByVal snapshot As VelratoOfflineSnapshot,
                                        ByVal cancel As System.Threading.CancellationToken) As Integer
        Dim CurItem As Integer = -1
        Dim Buf As New List(Of String)()
        Dim Total As Integer = 0
        Dim RowSeq As Integer = 0
        Dim Flush As Action = Sub()
                                  ' Empty buffers are ignored, so an item without serials never
                                  ' gets an empty list.
                                  If CurItem > 0 AndAlso Not snapshot.SerialsCapped AndAlso Buf.Count > 0 Then
                                      If Total + Buf.Count > 200000 Then
                                          snapshot.SerialsCapped = True
                                      Else
                                          ' A copy of the buffer is stored because Buf is cleared
                                          ' and reused for the next item.
                                          snapshot.Serials(CurItem) = New List(Of String)(Buf)
                                          snapshot.SerialItems.Add(CurItem)
                                          Total += Buf.Count
                                      End If
                                  End If
                                  Buf.Clear()
                              End Sub
        While r.Read()
            RowSeq += 1
            If (RowSeq And 2047) = 0 Then cancel.ThrowIfCancellationRequested()
            Dim iId As Integer = r.GetInt32(0)
            If iId <> CurItem Then
                Flush()
                CurItem = iId
            End If
            If snapshot.SerialsCapped Then Continue While
            Buf.Add(r.GetString(1))
        End While
        Flush()
        ' As with purchases, SerialItems is kept only when the cap was reached.
        If Not snapshot.SerialsCapped Then
            snapshot.SerialItems.Clear()
        End If
        Return RowSeq
    End Function

    ''' <summary>
    ''' A missing set means the batch and the reader disagree. Raising RESULT_SETS stops the build
    ''' instead of reading the wrong set.
    ''' </summary>
    Private Shared Sub NextSet(ByVal r As SqlClient.SqlDataReader)
        If Not r.NextResult() Then Throw New SilaOfflineSnapshotException("RESULT_SETS")
    End Sub

    ''' <summary>
    ''' Reads the logo at the given path as Base64. An empty string is returned for blank or missing
    ''' paths, empty files, and files over 2,097,152 bytes (2 MiB). The same happens for the I/O,
    ''' access, argument and unsupported-path exceptions caught below.
    ''' </summary>
    Private Shared Function TryReadLogo(ByVal path As String) As String
        Try
            If String.IsNullOrWhiteSpace(path) OrElse Not System.IO.File.Exists(path) Then Return String.Empty
            Dim fi As New System.IO.FileInfo(path)
            If fi.Length = 0 OrElse fi.Length > 2097152L Then Return String.Empty
            Return System.Convert.ToBase64String(System.IO.File.ReadAllBytes(path))
        Catch ex As System.IO.IOException
            Return String.Empty
        Catch ex As System.UnauthorizedAccessException
            Return String.Empty
        Catch ex As ArgumentException
            Return String.Empty
        Catch ex As NotSupportedException
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Capability keys evaluated in Build. A key absent here is never granted in the snapshot,
    ''' except CountApproveKey, which Build adds separately; the order does not affect the result.
    ''' </summary>
    Public Shared Function CapabilityKeys() As String()
        Return New String() {SilaPermissionCatalog.DocumentPermissionKey(1, "access"),
                              SilaPermissionCatalog.DocumentPermissionKey(1, "approve"),
                              SilaPermissionCatalog.DocumentPermissionKey(3, "access"),
                              SilaPermissionCatalog.DocumentPermissionKey(3, "approve"),
                              SilaPermissionCatalog.ReceiptPermissionKey(8, "create"),
                              SilaPermissionCatalog.ReceiptPermissionKey(8, "approve"),
                              "sales.creditinvoice.access",
                              "sales.cashinvoice.access",
                              "sales.changeprice.access",
                              "sales.showprice.access",
                              "sales.skipserial.access",
                              "inventory.profitreport.access",
                              "inventory.changestore.access",
                              "inventory.skipitembalance.access",
                              "inventory.skipmaxbalance.access",
                              "accounting.changecostcenter.access",
                              "accounting.showcostcenters.access",
                              "accounting.showalltree.access",
                              "accounting.hideaccounts.access",
                              "accounting.skipaccountnature.access",
                              "receipts.changecashbox.access",
                              "receipts.changecardcashbox.access",
                              "receipts.currency.rates.access",
                              "workorders.skipinvoices.access",
                              SilaPermissionCatalog.DocumentPermissionKey(2, "access"),
                              SilaPermissionCatalog.DocumentPermissionKey(2, "approve"),
                              SilaPermissionCatalog.DocumentPermissionKey(4, "create"),
                              SilaPermissionCatalog.DocumentPermissionKey(4, "approve"),
                              SilaPermissionCatalog.DocumentPermissionKey(5, "create"),
                              SilaPermissionCatalog.DocumentPermissionKey(5, "approve"),
                              SilaPermissionCatalog.DocumentPermissionKey(6, "create"),
                              SilaPermissionCatalog.DocumentPermissionKey(6, "approve"),
                              SilaPermissionCatalog.DocumentPermissionKey(10, "create"),
                              SilaPermissionCatalog.DocumentPermissionKey(10, "approve"),
                              SilaPermissionCatalog.DocumentPermissionKey(13, "create"),
                              SilaPermissionCatalog.DocumentPermissionKey(13, "approve"),
                              SilaPermissionCatalog.DocumentPermissionKey(15, "create"),
                              SilaPermissionCatalog.DocumentPermissionKey(15, "approve"),
                              SilaPermissionCatalog.DocumentPermissionKey(16, "create"),
                              SilaPermissionCatalog.DocumentPermissionKey(16, "approve"),
                              SilaPermissionCatalog.DocumentPermissionKey(17, "create"),
                              SilaPermissionCatalog.DocumentPermissionKey(17, "approve"),
                              SilaPermissionCatalog.DocumentPermissionKey(18, "create"),
                              SilaPermissionCatalog.DocumentPermissionKey(18, "approve"),
                              SilaPermissionCatalog.ReceiptPermissionKey(9, "create"),
                              SilaPermissionCatalog.ReceiptPermissionKey(9, "approve"),
                              "receipts.payment.access",
                              "sales.supplyorder.access",
                              "purchases.purchaseorder.access",
                              "accounting.journal.access",
                              "accounting.financialtxn.access",
                              "accounting.accounts.access",
                              "inventory.item.access",
                              "sales.customer.access",
                              "purchases.supplier.access",
                              "accountcards.employee.access",
                              "accountcards.expense.access",
                              "accountcards.cashbox.access",
                              "accountcards.bank.access",
                              "accountcards.salesrep.access",
                              "accountcards.otherdebtors.access",
                              "accountcards.othercreditors.access",
                              SilaPermissionCatalog.ReceiptPermissionKey(19, "create"),
                              SilaPermissionCatalog.ReceiptPermissionKey(20, "create"),
                              "accounting.financialtxn.create",
                              "inventory.countmemo.create",
                              "receipts.cashsettlement.create",
                              "receipts.cardsettlement.create",
                              "inventory.count.create",
                              "shifts.open.access",
                              "shifts.close.access",
                              SilaPermissionCatalog.ReceiptPermissionKey(19, "approve"),
                              SilaPermissionCatalog.ReceiptPermissionKey(20, "approve"),
                              "accounting.journal.approve",
                              "accounting.financialtxn.approve",
                              SilaPermissionCatalog.ReceiptPermissionKey(12, "create"),
                              SilaPermissionCatalog.ReceiptPermissionKey(12, "approve")}
    End Function

    ''' <summary>سقف إجمالي أزواج آخر سعر بيع/شراء المحمولة في اللقطة.</summary>
    Public Const LastSaleCap As Integer = 100000
    ''' <summary>
    ''' Used by ReadLastPurchases; the serial limit is a separate literal in ReadSerials.
    ''' </summary>
    Public Const LastPurchaseCap As Integer = 100000

    ''' <summary>الوردية المفتوحة للمستخدم: وردية هو عضو فيها أولاً، ثم وردية مفتوحة أنشأها.</summary>
    Private Const OpenShiftSql As String =
        "SELECT TOP(1) CONVERT(bigint,s.ShiftID),CONVERT(nvarchar(50),ISNULL(NULLIF(s.ShiftNo,N''),CONVERT(nvarchar(50),s.ShiftID))),CONVERT(datetime,ISNULL(s.OpenDate,s.SaveDate))+CONVERT(datetime,ISNULL(s.OpenTime,CONVERT(time,'00:00:00'))) " &
        "FROM dbo.TblUserShift s JOIN (SELECT TOP(1) x.ShiftID FROM (SELECT m.ShiftID,0 Pri,m.MemberID Ord FROM dbo.TblUserShiftMember m JOIN dbo.TblUserShift s2 ON m.ShiftID=s2.ShiftID WHERE m.UserNo=@u AND ISNULL(m.MemberStatus,0)=0 AND ISNULL(s2.ShiftStatus,0)=0 UNION ALL SELECT s3.ShiftID,1,s3.ShiftID FROM dbo.TblUserShift s3 WHERE s3.UserNo=@u AND ISNULL(s3.ShiftStatus,0)=0) x ORDER BY x.Pri,x.Ord DESC) c ON c.ShiftID=s.ShiftID"

    ''' <summary>بناء دُفعة النتائج؛ ترتيب المجموعات يطابق ترتيب قراءتها في Build.
    ''' أعداد المنازل العشرية تأتي من TblProgSetting لا من الدفتر.</summary>
    Friend Shared Function BuildSql(ByVal withBranch As Boolean, ByVal withPrices As Boolean,
                                    ByVal withCost As Boolean,
                                    Optional ByVal withLedger As Boolean = True,
                                    Optional ByVal withCategories As Boolean = True,
                                    Optional ByVal withLastSales As Boolean = False,
                                    Optional ByVal withPurchases As Boolean = False,
                                    Optional ByVal withSerials As Boolean = False,
                                    Optional ByVal withHidden As Boolean = False) As String
        ' صلاحيّة «إظهار الحسابات المخفيّة» = withHidden: بلا صلاحيّة لا تصل الحسابات
        ' المخفيّة للّقطة (عدا خزنتَي المستخدم في مجموعة الحسابات)
        Dim hideT As String = If(withHidden, "", "AND ISNULL(t.HideTree,0)=0 ")
        ' Without the hidden-accounts right, hidden accounts are excluded from the account list,
        ' except the user's two cashbox accounts from TblUser. hideT, used for the ledger and
        ' cash-account sets, has no such exception.
        Dim hideTb As String = If(withHidden, "", "AND (ISNULL(t.HideTree,0)=0 OR " &
            "t.TreeID IN(SELECT own.id FROM dbo.TblUser uo CROSS APPLY(VALUES(uo.KhazenaID),(uo.CardKhazenaID)) own(id) WHERE uo.UserNo=@u)) ")
        ' Books with no branch (NULL or 0) stay visible in every branch.
        Dim bf As String = If(withBranch, "AND ISNULL(s.BranchID,0) IN(0,@b) ", "")
        ' Stores outside the branch still appear when they are the user's own store (@us).
        Dim sf As String = If(withBranch, "AND (ISNULL(st.BranchID,0) IN(0,@b) OR st.StoreID=@us) ", "")
        Dim bkBranch As String = If(withBranch,
                                    "CONVERT(bigint,ISNULL(s.BranchID,0))",
                                    "CONVERT(bigint,0)")
        Dim sql As New System.Text.StringBuilder(8192)
        ' NOCOUNT stops row-count messages from the temp-table inserts. @g and @us default to 0
        ' when the user has no row.
        sql.Append("SET NOCOUNT ON; DECLARE @g bigint=ISNULL((SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@u),0); ")
        sql.Append("DECLARE @us int=ISNULL((SELECT StoreID FROM dbo.TblUser WHERE UserNo=@u),0); ")
        ' User 0 gets a literal row: name Administrator, maximum discount 100, and every print
        ' flag and ShowSarPay set to 1. Its 15 columns match the normal row, so the reader needs
        ' no special case.
        sql.Append("IF @u=0 SELECT SYSUTCDATETIME(),CONVERT(bigint,0),CONVERT(nvarchar(200),N'").Append("Administrator").Append("'),CONVERT(bigint,0),CONVERT(int,0),CONVERT(bigint,0),")
        sql.Append("CONVERT(bigint,0),CONVERT(int,0),CONVERT(int,0),CONVERT(int,0),CONVERT(decimal(9,3),100),CASE WHEN OBJECT_ID(N'dbo.ViewItemEffectiveSheetScope') IS NULL THEN 0 ELSE 1 END,")
        sql.Append("CONVERT(int,1),CONVERT(int,1),CONVERT(int,1) ELSE ")
        sql.Append("SELECT SYSUTCDATETIME(),CONVERT(bigint,u.UserNo),CONVERT(nvarchar(200),ISNULL(u.UserName,N'')),CONVERT(bigint,ISNULL(u.GroupNo,0)),CONVERT(int,ISNULL(u.StoreID,0)),CONVERT(bigint,ISNULL(u.KhazenaID,0)),")
        sql.Append("CONVERT(bigint,ISNULL(u.CardKhazenaID,0)),CONVERT(int,ISNULL(u.TreeCostID,0)),CONVERT(int,ISNULL(u.IsShiftEmployee,0)),CONVERT(int,ISNULL(g.UserSarType,0)),")
        ' The discount text is trimmed and has % removed before conversion. "15%" gives 15.000,
        ' and text that fails to convert gives 0.
        sql.Append("CONVERT(decimal(9,3),ISNULL(TRY_CONVERT(decimal(9,3),LTRIM(RTRIM(REPLACE(CONVERT(nvarchar(50),g.CurrAlkhasmNisba),N'%',N'')))),0)),")
        sql.Append("CASE WHEN OBJECT_ID(N'dbo.ViewItemEffectiveSheetScope') IS NULL THEN 0 ELSE 1 END,")
        ' The LEFT JOIN means a user without a security group still gets a row, with both print
        ' flags defaulting to 1 and ShowSarPay to 0.
        sql.Append("CONVERT(int,ISNULL(g.AllowPrintTalabya,1)),CONVERT(int,ISNULL(g.AllowPrintFatora,1)),CONVERT(int,ISNULL(g.ShowSarPay,0)) ")
        sql.Append("FROM dbo.TblUser u LEFT JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo WHERE u.UserNo=@u; ")
        sql.Append("SELECT TOP(1) CONVERT(int,ISNULL(CurrID,1)),CONVERT(int,ISNULL(AllowTaqreep,0)),CONVERT(int,ISNULL(AlowRepeateItem,0)),CONVERT(int,ISNULL(SkipCheackItemMelsavel,0)),")
        sql.Append("(SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(SkipCheackItemMelsavel,0)<>0),CONVERT(int,ISNULL(EnterTreeCost,0)),CONVERT(int,ISNULL(EnterFatoraGarmetra,0)),")
        sql.Append("CONVERT(int,ISNULL(SystemType,0)),CONVERT(int,ISNULL(PaperType,0)),CONVERT(int,ISNULL(HideTreeMelsavel,0)),CONVERT(int,ISNULL(HideFatoraQR,0)),CONVERT(int,ISNULL(ShowAlbaad,0)),")
        sql.Append("CONVERT(int,ISNULL(ChFatoraBarcode,0)),CONVERT(int,ISNULL(SystemEdit_Resturant,0)),CONVERT(int,ISNULL(GroupTalabyaPrinter,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0) IN(@g,0) ")
        ' The group's own settings row sorts first only when @g is non-zero. With @g 3 and rows
        ' for groups 0 and 3, the group-3 row wins; otherwise the global row with the lowest
        ' IDNumber is used.
        sql.Append("ORDER BY CASE WHEN ISNULL(ProgGroupNo,0)=@g AND @g<>0 THEN 0 ELSE 1 END,IDNumber; ")
        sql.Append("SELECT TOP(1) CONVERT(nvarchar(500),ISNULL(Titel,N'')),CONVERT(nvarchar(500),ISNULL(SubTitel,N'')),CONVERT(nvarchar(500),ISNULL(Adress,N'')),CONVERT(nvarchar(500),ISNULL(Titel_2,N'')),")
        sql.Append("CONVERT(nvarchar(500),ISNULL(SubTitel_2,N'')),CONVERT(nvarchar(500),ISNULL(Adress_2,N'')),CONVERT(nvarchar(2000),ISNULL(Note,N'')),CONVERT(int,ISNULL(LogoSetting,0)),")
        sql.Append("CONVERT(nvarchar(500),ISNULL(ImagePath,N'')) FROM dbo.TblInfo ORDER BY IDNumber; ")
        ' #books is filled here, with the branch clause substituted into the predicate. Many later
        ' sets join it: books, cash accounts, scope, purchases, currency accounts, groups, serials
        ' and expiry. It must therefore be filled before any of them.
        sql.Append("SELECT s.SheetID INTO #books FROM dbo.TblSheet s WHERE ").Append(BookPredicate.Replace("{BRANCH}", bf)).Append("; ")
        sql.Append("SELECT CONVERT(bigint,s.SheetID),CONVERT(nvarchar(500),ISNULL(s.SheetName,N'')),CONVERT(int,s.DocumentType),CONVERT(int,ISNULL(s.FatoraStoreID,0)),CONVERT(int,ISNULL(s.FatoraCurrID,0)),CONVERT(int,ISNULL(s.FatoraSarType,0)),")
        sql.Append("CONVERT(nvarchar(100),ISNULL(s.FatoraAddSarNisba,N'')),CONVERT(int,ISNULL(s.FatoraNaqdyAjel,0)),CONVERT(int,ISNULL(s.FatoraTreeCostID,0)),CONVERT(bigint,ISNULL(s.TreeID_FatoraTree,0)),CONVERT(bigint,ISNULL(s.TreeID_FatoraTree2,0)),")
        sql.Append("CONVERT(bigint,ISNULL(s.TreeID_Customer,0)),CONVERT(bigint,ISNULL(s.TreeID_Supplier,0)),CONVERT(int,ISNULL(s.AllowFatoraItemGroupSheet,0)),CONVERT(int,ISNULL(s.SkipCheackItemMelsavel,0)),CONVERT(int,ISNULL(s.StopFatoraHaraka,0)),")
        sql.Append("CONVERT(int,ISNULL(s.Fatora_Hajez,0)),CONVERT(int,ISNULL(s.Fatora_Hotel,0)),CONVERT(int,ISNULL(s.Fatora_DeviceFix,0)),CONVERT(int,ISNULL(s.ChEsalSarfDriver,0)),CONVERT(int,ISNULL(s.EsalCurrID,0)),")
        sql.Append("CONVERT(bigint,ISNULL(s.EsalTreeID_ma,0)),CONVERT(bigint,ISNULL(s.EsalTreeID_ma2,0)),CONVERT(bigint,ISNULL(s.EsalTreeID_da,0)),CONVERT(bigint,ISNULL(s.EsalTreeID_da2,0)),")
        sql.Append("CONVERT(int,ISNULL(s.EsalTreeCostID_ma,0)),CONVERT(int,ISNULL(s.EsalTreeCostID_da,0)),").Append(bkBranch).Append(",CONVERT(int,ISNULL(s.PaperType,0)),")
        sql.Append("CONVERT(nvarchar(2000),ISNULL(s.FatoraBottomNote,N'')),CONVERT(nvarchar(500),ISNULL(s.DocumentSing,N'')),CONVERT(int,ISNULL(s.ShowAlbaad,0)),CONVERT(int,ISNULL(s.ChFatoraBarcode,0)),CONVERT(int,ISNULL(s.Fatora_Resturant,0)),CONVERT(int,ISNULL(s.QaidCurrID,0)),CONVERT(int,ISNULL(s.QaidTreeCostID,0)) ")
        ' The book columns end with QaidCurrID and QaidTreeCostID, which are read as
        ' JournalCurrencyId and JournalTreeCostId.
        sql.Append("FROM dbo.TblSheet s JOIN #books b ON b.SheetID=s.SheetID ORDER BY s.SheetID; ")
        sql.Append("SELECT CONVERT(int,cu.CurrID),CONVERT(nvarchar(200),ISNULL(cu.CurrName,N'')),CONVERT(decimal(28,8),ISNULL(cu.CurrSarf,0)) FROM dbo.TblCurrency cu WHERE ISNULL(cu.Del,0)=0 ORDER BY cu.CurrID; ")
        ' WHERE 1=1 lets the branch clause be appended as an optional AND.
        sql.Append("SELECT st.StoreID INTO #stores FROM dbo.TblStore st WHERE 1=1 ").Append(sf).Append("; ")
        sql.Append("SELECT CONVERT(int,st.StoreID),CONVERT(nvarchar(200),ISNULL(st.StoreName,N'')) FROM dbo.TblStore st JOIN #stores x ON x.StoreID=st.StoreID ORDER BY st.StoreID; ")
        sql.Append("SELECT CONVERT(int,i.ItemID),CONVERT(nvarchar(100),ISNULL(i.ItemCode,N'')),CONVERT(nvarchar(500),ISNULL(i.ItemName,N'')),CONVERT(int,ISNULL(i.ItemCategoryID,0)),CONVERT(int,ISNULL(i.ItemCurrID,0)),")
        sql.Append("CONVERT(nvarchar(10),LTRIM(RTRIM(ISNULL(i.ItemType,N'')))),CONVERT(int,ISNULL(i.ItemHasSerialNumber,0)),CONVERT(int,ISNULL(i.ItemHasSlahia,0)),CONVERT(int,ISNULL(i.ItemStopPay,0)),CONVERT(int,ISNULL(i.ItemStopHaraka,0))")
        ' Extra columns are appended at the end, so the first ten ordinals are the same in every
        ' variant.
        If withPrices Then sql.Append(",CONVERT(decimal(28,8),ISNULL(i.ItemSarJ,0)),CONVERT(decimal(28,8),ISNULL(i.ItemSarJJ,0))")
        If withCost Then sql.Append(",CONVERT(decimal(28,8),ISNULL(i.ItemCost,0))")
        sql.Append(" FROM dbo.TblItem i WHERE ISNULL(i.Del,0)=0 AND ISNULL(i.HideItem,0)=0 ORDER BY i.ItemID; ")
        ' الوحدات: تُستبعد الوحدات ذات UnitKmia صفر أو سالب
        sql.Append("SELECT CONVERT(int,u.ItemID),CONVERT(int,u.UnitID),CONVERT(nvarchar(200),ISNULL(u.UnitName,N'')),CONVERT(decimal(28,8),u.UnitKmia),CONVERT(int,ISNULL(u.UnitDefult,0))")
        If withPrices Then sql.Append(",CONVERT(decimal(28,8),ISNULL(u.UnitSar,0))")
        ' Non-positive factors are excluded here. Ordering by item and then factor keeps each
        ' item's units contiguous, smallest factor first.
        sql.Append(" FROM dbo.TblUnity u JOIN dbo.TblItem i ON i.ItemID=u.ItemID WHERE ISNULL(i.Del,0)=0 AND ISNULL(i.HideItem,0)=0 AND u.UnitKmia>0 ORDER BY u.ItemID,u.UnitKmia,u.UnitID; ")
        ' باركودات الأصناف الظاهرة
        sql.Append("SELECT CONVERT(nvarchar(200),b.ItemBarcode),CONVERT(int,b.ItemID),CONVERT(int,ISNULL(b.BarcodeUnitID,0)) FROM dbo.TblBarcode b JOIN dbo.TblItem i ON i.ItemID=b.ItemID ")
        sql.Append("WHERE ISNULL(i.Del,0)=0 AND ISNULL(i.HideItem,0)=0 AND b.ItemBarcode IS NOT NULL AND b.ItemBarcode<>N'' ORDER BY b.ItemID,b.ItemBarcode; ")
        ' Stock is limited to #stores and visible items, and summed per item and store.
        sql.Append("SELECT CONVERT(int,q.ItemID),CONVERT(int,q.StoreID),q.Q FROM (SELECT si.ItemID,si.StoreID,CONVERT(decimal(28,8),SUM(si.StoreMelsavel)) Q FROM dbo.TblStoreItem si JOIN #stores x ON x.StoreID=si.StoreID ")
        sql.Append("JOIN dbo.TblItem i ON i.ItemID=si.ItemID AND ISNULL(i.Del,0)=0 AND ISNULL(i.HideItem,0)=0 GROUP BY si.ItemID,si.StoreID) q; ")
        ' roots reads the five root accounts from the first TblTreeStatic row. seed gives each
        ' positive root a bit: 1 customer, 2 supplier, 4 Khazena, 8 bank, 16 card Khazena.
        sql.Append("WITH roots AS(SELECT TOP(1) TreeID_Customer c,TreeID_Supplier s,TreeID_Khazena k,TreeID_Bank b,TreeID_CardKhazena d FROM dbo.TblTreeStatic ORDER BY IDNumber),")
        sql.Append("seed AS(SELECT v.Root,v.Mask FROM roots r CROSS APPLY(VALUES(r.c,1),(r.s,2),(r.k,4),(r.b,8),(r.d,16)) v(Root,Mask) WHERE ISNULL(v.Root,0)>0),")
        ' The recursion carries the root's bit and a comma-delimited path of ids, such as
        ' ",10,25,31,", down through non-deleted children. MAXRECURSION 200 caps the depth.
        sql.Append("tree AS(SELECT t.TreeID,t.TreeParentID,sd.Mask,CONVERT(varchar(2000),',' + CONVERT(varchar(20),t.TreeID) + ',') Path FROM seed sd JOIN dbo.TblTree t ON t.TreeID=sd.Root ")
        sql.Append("UNION ALL SELECT ch.TreeID,ch.TreeParentID,p.Mask,CONVERT(varchar(2000),p.Path + CONVERT(varchar(20),ch.TreeID) + ',') FROM dbo.TblTree ch JOIN tree p ON ch.TreeParentID=p.TreeID WHERE ISNULL(ch.Del,0)=0) ")
        sql.Append("SELECT CONVERT(bigint,t.TreeID),CONVERT(nvarchar(100),ISNULL(t.TreeNum,N'')),CONVERT(nvarchar(500),ISNULL(t.TreeName,N'')),CONVERT(nvarchar(100),ISNULL(t.MobileNo,N'')),CONVERT(int,ISNULL(t.TreeCurrID,0)),x.KindMask,")
        sql.Append("CONVERT(bigint,ISNULL(t.TreeParentID,0)),x.Path,CONVERT(bigint,ISNULL(cg.CustomerGroupID,0)),CONVERT(int,ISNULL(cg.FatoraSarType,-1)),CONVERT(nvarchar(100),ISNULL(cg.FatoraAddSarNisba,N'')),")
        sql.Append("CONVERT(decimal(28,8),ISNULL(cg.CustomerMaxMelsavel,0)),CONVERT(decimal(28,8),ISNULL(t.TreeMelsavel,0)) ")
        ' A node reached from several roots is merged. SUM(DISTINCT Mask) combines the bits, so a
        ' leaf under both the customer and bank roots gets 9, and MIN keeps one path.
        sql.Append("FROM (SELECT TreeID,CONVERT(int,SUM(DISTINCT Mask)) KindMask,MIN(Path) Path FROM tree GROUP BY TreeID) x JOIN dbo.TblTree t ON t.TreeID=x.TreeID ")
        ' When an account belongs to several customer groups, the one with the highest
        ' CustomerGroupID is used.
        sql.Append("OUTER APPLY(SELECT TOP(1) g.CustomerGroupID,g.FatoraSarType,g.FatoraAddSarNisba,g.CustomerMaxMelsavel FROM dbo.TblCustomerGroupTree gt JOIN dbo.TblCustomerGroup g ON gt.CustomerGroupID=g.CustomerGroupID WHERE gt.TreeID=t.TreeID ORDER BY gt.CustomerGroupID DESC) cg ")
        ' Only leaf accounts are returned, meaning accounts with no non-deleted child.
        sql.Append("WHERE ISNULL(t.Del,0)=0 " & hideTb & "AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) ORDER BY t.TreeID OPTION (MAXRECURSION 200); ")
        ' For type 9 books the parents are EsalTreeID_da and _da2; for type 8 they are _ma and
        ' _ma2. NULLIF turns 0 into NULL, so an unset parent matches nothing.
        sql.Append("SELECT CONVERT(bigint,s.SheetID),CONVERT(bigint,t.TreeID),CONVERT(nvarchar(100),ISNULL(t.TreeNum,N'')),CONVERT(nvarchar(500),ISNULL(t.TreeName,N'')),CONVERT(int,ISNULL(t.TreeCurrID,0)) FROM dbo.TblSheet s JOIN #books b ON b.SheetID=s.SheetID AND s.DocumentType IN(8,9) ")
        sql.Append("JOIN dbo.TblTree t ON t.TreeParentID IN(NULLIF(CASE WHEN s.DocumentType=9 THEN s.EsalTreeID_da ELSE s.EsalTreeID_ma END,0),NULLIF(CASE WHEN s.DocumentType=9 THEN s.EsalTreeID_da2 ELSE s.EsalTreeID_ma2 END,0)) WHERE ISNULL(t.Del,0)=0 " & hideT)
        sql.Append("AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) ORDER BY s.SheetID,t.TreeID; ")
        ' Only the three named layouts are loaded, in ReportId order.
        sql.Append("SELECT CONVERT(nvarchar(200),ReportName),CONVERT(int,DocumentType),ReportLayout FROM dbo.TblReports WHERE ReportName IN(N'RptFatora',N'RptFatoraReceipt',N'RptEsal') ORDER BY ReportId; ")
        ' The view is referenced only inside EXEC, so the batch compiles whether or not the view
        ' exists. The ELSE branch returns an empty set of the same shape, which keeps the set
        ' count fixed.
        sql.Append("IF OBJECT_ID(N'dbo.ViewItemEffectiveSheetScope') IS NOT NULL EXEC(N'SELECT CONVERT(bigint,cs.SheetID),CONVERT(int,cs.ItemID) FROM dbo.ViewItemEffectiveSheetScope cs JOIN #books b ON b.SheetID=cs.SheetID JOIN dbo.TblSheet s ON s.SheetID=b.SheetID AND ISNULL(s.AllowFatoraItemGroupSheet,0)<>0') ")
        sql.Append("ELSE SELECT CONVERT(bigint,NULL) SheetID,CONVERT(int,NULL) ItemID WHERE 1=0; ")
        ' طابعة المطبخ/البار ومجموعة الطباعة والباركود الافتراضي لكل صنف؛
        ' القيم العربيّة تُكتب عبر NCHAR
        Dim kpSql As String =
            "SELECT CONVERT(int,i.ItemID)," &
            "CASE WHEN LTRIM(RTRIM(ISNULL(ep.TalabyaPrinter,N'')))" &
            " IN(N'',NCHAR(1576)+NCHAR(1583)+NCHAR(1608)+NCHAR(1606),NCHAR(1604)+NCHAR(1575)+N' '+NCHAR(1578)+NCHAR(1591)+NCHAR(1576)+NCHAR(1593))" &
            " THEN N'' ELSE LTRIM(RTRIM(ep.TalabyaPrinter)) END," &
            "CASE WHEN LTRIM(RTRIM(ISNULL(ep.BarPrinter,N'')))" &
            " IN(N'',NCHAR(1576)+NCHAR(1583)+NCHAR(1608)+NCHAR(1606),NCHAR(1604)+NCHAR(1575)+N' '+NCHAR(1578)+NCHAR(1591)+NCHAR(1576)+NCHAR(1593))" &
            " THEN N'' ELSE LTRIM(RTRIM(ep.BarPrinter)) END," &
            "CONVERT(bigint,ISNULL(pg.GroupID,0)),CONVERT(nvarchar(400),ISNULL(pg.GroupName,N''))," &
            "CONVERT(nvarchar(200),ISNULL(i.DefultItemBarcode,N'')) " &
            "FROM dbo.TblItem i LEFT JOIN dbo.ViewItemEffectivePrinter ep ON ep.ItemID=i.ItemID" &
            " LEFT JOIN dbo.ViewItemEffectivePrintGroup pg ON pg.ItemID=i.ItemID" &
            " WHERE ISNULL(i.Del,0)=0 AND ISNULL(i.HideItem,0)=0 ORDER BY i.ItemID"
        ' Runs only when both views exist. Single quotes in kpSql are doubled because it is
        ' embedded in an N'' literal. Printer names that are blank or equal to either fixed text
        ' built with NCHAR come back as empty.
        sql.Append("IF OBJECT_ID(N'dbo.ViewItemEffectivePrinter',N'V') IS NOT NULL AND OBJECT_ID(N'dbo.ViewItemEffectivePrintGroup',N'V') IS NOT NULL EXEC(N'" & kpSql.Replace("'", "''") & "') ")
        sql.Append("ELSE SELECT CONVERT(int,NULL) ItemID,CONVERT(nvarchar(200),N'') KitchenPrinter,CONVERT(nvarchar(200),N'') BarPrinter,CONVERT(bigint,0) CategoryID,CONVERT(nvarchar(400),N'') CategoryPath,CONVERT(nvarchar(200),N'') DefaultBarcode WHERE 1=0; ")
        ' أعداد المنازل العشرية بالترتيب: كمية، مبلغ، تكلفة، سعر، سعر صرف، نسبة
        sql.Append("IF COL_LENGTH(N'dbo.TblProgSetting',N'DecimalsQuantity') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting',N'DecimalsAmount') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting',N'DecimalsCost') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting',N'DecimalsPrice') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting',N'DecimalsRate') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting',N'DecimalsPercent') IS NOT NULL EXEC(N'SELECT TOP(1) CONVERT(int,DecimalsQuantity),CONVERT(int,DecimalsAmount),CONVERT(int,DecimalsCost),CONVERT(int,DecimalsPrice),CONVERT(int,DecimalsRate),CONVERT(int,DecimalsPercent) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber') ")
        sql.Append("ELSE SELECT CONVERT(int,NULL) D0,CONVERT(int,NULL) D1,CONVERT(int,NULL) D2,CONVERT(int,NULL) D3,CONVERT(int,NULL) D4,CONVERT(int,NULL) D5 WHERE 1=0; ")
        If withLedger Then
            sql.Append("SELECT CONVERT(bigint,t.TreeID),CONVERT(nvarchar(100),ISNULL(t.TreeNum,N'')),CONVERT(nvarchar(500),ISNULL(t.TreeName,N'')),CONVERT(int,ISNULL(t.TreeCurrID,0)),")
            sql.Append("CONVERT(int,ISNULL(t.IsMa,0)),CONVERT(int,ISNULL(t.IsDa,0)) FROM dbo.TblTree t ")
            sql.Append("WHERE ISNULL(t.Del,0)=0 " & hideT & "AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) ORDER BY t.TreeID; ")
        Else
            ' Placeholder sets use WHERE 1=0, so they keep the column layout but return no rows.
            sql.Append("SELECT CONVERT(bigint,0),N'',N'',CONVERT(int,0),CONVERT(int,0),CONVERT(int,0) WHERE 1=0; ")
        End If
        If withCategories Then
            ' Quotes inside EXEC are doubled, so N'''' becomes an empty N'' literal when the inner
            ' statement runs. A category without a path view entry falls back to its own name.
            sql.Append("IF OBJECT_ID(N'dbo.ViewItemCategoryPath') IS NOT NULL EXEC(N'SELECT CONVERT(bigint,k.CategoryID),CONVERT(nvarchar(100),ISNULL(k.CategoryCode,N'''')),CONVERT(nvarchar(500),ISNULL(k.CategoryName,N'''')),CONVERT(bigint,ISNULL(k.ParentCategoryID,0)),CONVERT(nvarchar(1000),ISNULL(p.FullPath,k.CategoryName)) FROM dbo.TblItemCategory k LEFT JOIN dbo.ViewItemCategoryPath p ON p.CategoryID=k.CategoryID WHERE ISNULL(k.Del,0)=0 ORDER BY k.CategoryID') ")
            sql.Append("ELSE SELECT CONVERT(bigint,0),N'',N'',CONVERT(bigint,0),N'' WHERE 1=0; ")
        Else
            sql.Append("SELECT CONVERT(bigint,0),N'',N'',CONVERT(bigint,0),N'' WHERE 1=0; ")
        End If
        ' آخر سعر بيع لكل (حساب، صنف، عملة) من فواتير البيع، مرتّباً بآخر نشاط للحساب.
        If withLastSales Then
            sql.Append("SELECT CONVERT(bigint,x.TreeID),CONVERT(int,x.ItemID),CONVERT(int,x.CurrID),x.P,x.DocumentDate FROM (SELECT b.TreeID,a.ItemID,a.CurrID,")
            ' Computes the price per base unit in the line's currency. It takes CurrSar if
            ' non-zero, else Sar divided by CurrSarf, then divides by UnitKmia; zero divisors are
            ' replaced by 1. Example: CurrSar 0, Sar 300, CurrSarf 3 and UnitKmia 12 give 100/12 ≈
            ' 8.3333.
            sql.Append("CONVERT(decimal(28,12),ISNULL(NULLIF(a.CurrSar,0),a.Sar/ISNULL(NULLIF(a.CurrSarf,0),1))/ISNULL(NULLIF(a.UnitKmia,0),1)) P,b.DocumentDate,")
            ' rn=1 keeps the latest line per account, item and currency, with ties broken by
            ' invoice id and then line id. LastActivity is the account's newest sale date and
            ' drives the output order.
            sql.Append("ROW_NUMBER() OVER(PARTITION BY b.TreeID,a.ItemID,a.CurrID ORDER BY b.DocumentDate DESC,b.FatoraID DESC,a.IDNumber DESC) rn,MAX(b.DocumentDate) OVER(PARTITION BY b.TreeID) LastActivity ")
            sql.Append("FROM dbo.TblFatoraHaraka a JOIN dbo.TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID ")
            ' Only books of DocumentType 1 are read. FatoraType 2, waiting and deleted invoices
            ' are excluded, as are lines without an account, item or currency.
            sql.Append("WHERE s.DocumentType=1 AND (b.FatoraType IS NULL OR b.FatoraType<>2) AND b.DocumentWait<>1 AND b.Del<>1 AND ISNULL(b.TreeID,0)>0 AND a.ItemID>0 AND a.CurrID>0) x ")
            ' Ordering by LastActivity and then TreeID keeps each account's rows contiguous, which
            ' ReadLastSales requires. It also lets the most recently active customers fill the cap
            ' first.
            sql.Append("WHERE x.rn=1 ORDER BY x.LastActivity DESC,x.TreeID,x.ItemID,x.CurrID; ")
        Else
            sql.Append("SELECT CONVERT(bigint,0),CONVERT(int,0),CONVERT(int,0),CONVERT(decimal(28,12),0),CONVERT(date,NULL) WHERE 1=0; ")
        End If
        ' آخر سعر شراء لكل (صنف، عملة)، فقط عند وجود دفاتر شراء ومطابقة أنواع الأعمدة.
        If withPurchases Then
            ' @lpBook is 1 when any visible book has type 2, 4, 6 or 13.
            sql.Append("DECLARE @lpBook int=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblSheet s JOIN #books b ON b.SheetID=s.SheetID WHERE s.DocumentType IN(2,4,6,13)) THEN 1 ELSE 0 END; ")
            ' Counts decimal columns (system_type_id 106) with exactly the precision and scale
            ' listed. All five must match for @lpTypes to be 1.
            sql.Append("DECLARE @lpTypes int=CASE WHEN (SELECT COUNT(*) FROM sys.columns c WHERE c.system_type_id=106 AND (")
            sql.Append("(c.object_id=OBJECT_ID(N'dbo.TblItem') AND c.name=N'ItemCost' AND c.precision=21 AND c.scale=6) OR (c.object_id=OBJECT_ID(N'dbo.TblCurrency') AND c.name=N'CurrSarf' AND c.precision=18 AND c.scale=4) OR ")
            sql.Append("(c.object_id=OBJECT_ID(N'dbo.TblUnity') AND c.name=N'UnitKmia' AND c.precision=18 AND c.scale=3) OR (c.object_id=OBJECT_ID(N'dbo.TblFatoraHaraka') AND c.name=N'CurrSar' AND c.precision=21 AND c.scale=6) OR ")
            sql.Append("(c.object_id=OBJECT_ID(N'dbo.TblFatoraHaraka') AND c.name=N'UnitKmia' AND c.precision=18 AND c.scale=3)))=5 THEN 1 ELSE 0 END; ")
            ' This one-row flag set is what Build reads just before the purchase rows.
            sql.Append("SELECT @lpBook,@lpTypes; ")
            ' Purchase price per unit is CurrSar divided by UnitKmia (0 treated as 1), rounded to
            ' 3 places; 25/6 gives 4.167. rn=1 keeps the latest line per item and currency.
            sql.Append("IF @lpBook=1 AND @lpTypes=1 SELECT CONVERT(int,x.ItemID),CONVERT(int,x.CurrID),CONVERT(decimal(28,8),x.P),x.DocumentDate FROM (SELECT a.ItemID,a.CurrID,ROUND(a.CurrSar/ISNULL(NULLIF(a.UnitKmia,0),1),3) P,b.DocumentDate,")
            sql.Append("ROW_NUMBER() OVER(PARTITION BY a.ItemID,a.CurrID ORDER BY b.DocumentDate DESC,a.IDNumber DESC) rn,MAX(b.DocumentDate) OVER(PARTITION BY a.ItemID) LastActivity ")
            sql.Append("FROM dbo.TblFatoraHaraka a JOIN dbo.TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID ")
            ' Keeps only lines with a purchase quantity and no sale quantity. The book must not
            ' stop movement, and the invoice must not be waiting or deleted.
            sql.Append("WHERE s.DocumentType IN(2,6,14) AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND b.DocumentWait<>1 AND b.Del<>1 AND a.ItemID>0 AND a.CurrID>0) x ")
            ' Ordering by last purchase date and then item keeps each item's rows contiguous for
            ' ReadLastPurchases.
            sql.Append("WHERE x.rn=1 ORDER BY x.LastActivity DESC,x.ItemID,x.CurrID ")
            sql.Append("ELSE SELECT CONVERT(int,0),CONVERT(int,0),CONVERT(decimal(28,8),0),CONVERT(date,NULL) WHERE 1=0; ")
        Else
            ' Emits both the 0,0 flag row and an empty purchase set, so the reader sees the same
            ' two sets either way.
            sql.Append("SELECT 0,0; SELECT CONVERT(int,0),CONVERT(int,0),CONVERT(decimal(28,8),0),CONVERT(date,NULL) WHERE 1=0; ")
        End If
        ' أصناف بلا تكلفة (ItemCost IS NULL)
        If withPurchases AndAlso withCost Then
            sql.Append("SELECT CONVERT(int,i.ItemID) FROM dbo.TblItem i WHERE i.ItemCost IS NULL AND ISNULL(i.Del,0)=0 AND ISNULL(i.HideItem,0)=0; ")
        Else
            sql.Append("SELECT CONVERT(int,0) WHERE 1=0; ")
        End If
        ' حسابات العملات لدفاتر النوعين 19 و20 لكل طرف
        sql.Append("DECLARE @base int=ISNULL((SELECT TOP(1) ISNULL(CurrID,1) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),1); ")
        ' Side 1 of type 19 books lists foreign-currency leaves, meaning a currency is set and
        ' differs from @base. They are taken under EsalTreeID_ma, or across the whole tree when
        ' that parent is 0.
        sql.Append("SELECT CONVERT(bigint,s.SheetID),CONVERT(int,1),CONVERT(bigint,t.TreeID),CONVERT(nvarchar(100),ISNULL(t.TreeNum,N'')),CONVERT(nvarchar(500),ISNULL(t.TreeName,N'')),CONVERT(int,ISNULL(t.TreeCurrID,0)) ")
        sql.Append("FROM dbo.TblSheet s JOIN #books b ON b.SheetID=s.SheetID AND s.DocumentType=19 JOIN dbo.TblTree t ON (ISNULL(s.EsalTreeID_ma,0)=0 OR t.TreeParentID=s.EsalTreeID_ma) ")
        sql.Append("WHERE ISNULL(t.Del,0)=0 AND ISNULL(t.HideTree,0)=0 AND ISNULL(t.TreeCurrID,0)>0 AND t.TreeCurrID<>@base AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) ")
        ' Side 2 of type 19 books lists leaves under EsalTreeID_da with no currency or the base
        ' currency. It has no rows when that parent is unset.
        sql.Append("UNION ALL SELECT CONVERT(bigint,s.SheetID),CONVERT(int,2),CONVERT(bigint,t.TreeID),CONVERT(nvarchar(100),ISNULL(t.TreeNum,N'')),CONVERT(nvarchar(500),ISNULL(t.TreeName,N'')),CONVERT(int,ISNULL(t.TreeCurrID,0)) ")
        sql.Append("FROM dbo.TblSheet s JOIN #books b ON b.SheetID=s.SheetID AND s.DocumentType=19 JOIN dbo.TblTree t ON t.TreeParentID=s.EsalTreeID_da ")
        sql.Append("WHERE ISNULL(s.EsalTreeID_da,0)>0 AND ISNULL(t.Del,0)=0 AND ISNULL(t.HideTree,0)=0 AND ISNULL(t.TreeCurrID,0) IN(0,@base) AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) ")
        ' Type 20 books mirror type 19 with the da and ma parents swapped. Hidden accounts are
        ' excluded in all four branches regardless of withHidden.
        sql.Append("UNION ALL SELECT CONVERT(bigint,s.SheetID),CONVERT(int,1),CONVERT(bigint,t.TreeID),CONVERT(nvarchar(100),ISNULL(t.TreeNum,N'')),CONVERT(nvarchar(500),ISNULL(t.TreeName,N'')),CONVERT(int,ISNULL(t.TreeCurrID,0)) ")
        sql.Append("FROM dbo.TblSheet s JOIN #books b ON b.SheetID=s.SheetID AND s.DocumentType=20 JOIN dbo.TblTree t ON (ISNULL(s.EsalTreeID_da,0)=0 OR t.TreeParentID=s.EsalTreeID_da) ")
        sql.Append("WHERE ISNULL(t.Del,0)=0 AND ISNULL(t.HideTree,0)=0 AND ISNULL(t.TreeCurrID,0)>0 AND t.TreeCurrID<>@base AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) ")
        sql.Append("UNION ALL SELECT CONVERT(bigint,s.SheetID),CONVERT(int,2),CONVERT(bigint,t.TreeID),CONVERT(nvarchar(100),ISNULL(t.TreeNum,N'')),CONVERT(nvarchar(500),ISNULL(t.TreeName,N'')),CONVERT(int,ISNULL(t.TreeCurrID,0)) ")
        sql.Append("FROM dbo.TblSheet s JOIN #books b ON b.SheetID=s.SheetID AND s.DocumentType=20 JOIN dbo.TblTree t ON t.TreeParentID=s.EsalTreeID_ma ")
        sql.Append("WHERE ISNULL(s.EsalTreeID_ma,0)>0 AND ISNULL(t.Del,0)=0 AND ISNULL(t.HideTree,0)=0 AND ISNULL(t.TreeCurrID,0) IN(0,@base) AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) ")
        sql.Append("ORDER BY 1,2,3; ")
        ' شجرة حسابات دفاتر النوع 25 من الجذر إلى كل الأبناء
        sql.Append("WITH g AS(SELECT CONVERT(bigint,s.SheetID) SheetID,CONVERT(bigint,t.TreeID) TreeID FROM dbo.TblSheet s JOIN #books b ON b.SheetID=s.SheetID AND s.DocumentType=25 ")
        sql.Append("JOIN dbo.TblTree t ON t.TreeID=s.EsalTreeID_da WHERE ISNULL(s.EsalTreeID_da,0)>0 UNION ALL SELECT g.SheetID,CONVERT(bigint,ch.TreeID) FROM g JOIN dbo.TblTree ch ON ch.TreeParentID=g.TreeID) ")
        sql.Append("SELECT g.SheetID,g.TreeID FROM g ORDER BY g.SheetID,g.TreeID OPTION(MAXRECURSION 100); ")
        If withSerials Then
            ' Serials are loaded only when TblSerialNumber exists and a visible book has one of
            ' the listed types. The serial query from VelratoOfflineSerials runs through EXEC with
            ' its quotes doubled.
            sql.Append("IF EXISTS(SELECT 1 FROM dbo.TblSheet s JOIN #books b ON b.SheetID=s.SheetID WHERE s.DocumentType IN(1,2,3,4,6,10,15,16)) AND OBJECT_ID(N'dbo.TblSerialNumber',N'U') IS NOT NULL ")
            sql.Append("EXEC(N'").Append(VelratoOfflineSerials.SnapshotSql().Replace("'", "''")).Append("') ")
            sql.Append("ELSE SELECT CONVERT(int,0),CONVERT(nvarchar(400),N'') WHERE 1=0; ")
        Else
            sql.Append("SELECT CONVERT(int,0),CONVERT(nvarchar(400),N'') WHERE 1=0; ")
        End If
        ' الوردية المفتوحة لموظّف الوردية فقط
        sql.Append("IF @u<>0 AND OBJECT_ID(N'dbo.TblUserShift',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblUserShiftMember',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblUserShift',N'ShiftNo') IS NOT NULL ")
        sql.Append("AND EXISTS(SELECT 1 FROM dbo.TblUser WHERE UserNo=@u AND ISNULL(IsShiftEmployee,0)<>0) EXEC sys.sp_executesql N'").Append(OpenShiftSql.Replace("'", "''")).Append("',N'@u bigint',@u=@u ")
        sql.Append("ELSE SELECT CONVERT(bigint,0),CONVERT(nvarchar(50),N''),CONVERT(datetime,NULL) WHERE 1=0; ")
        ' وضع تواريخ الصلاحية من إعدادات النظام؛ -1 عند غياب العمود
        sql.Append("IF COL_LENGTH(N'dbo.TblProgSetting',N'UseItemExpiryDates') IS NULL SELECT CONVERT(int,-1),CONVERT(nvarchar(20),N'') ")
        sql.Append("ELSE EXEC(N'SELECT TOP(1) CONVERT(int,0),ISNULL(CONVERT(nvarchar(20),UseItemExpiryDates),N'''') FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber'); ")
        ' مخزون الصلاحية لكل صنف ومخزن وتاريخ
        sql.Append("IF EXISTS(SELECT 1 FROM dbo.TblSheet s JOIN #books b ON b.SheetID=s.SheetID WHERE s.DocumentType=24) AND OBJECT_ID(N'dbo.TblSlahiaDate',N'U') IS NOT NULL ") _
            .Append("EXEC(N'SELECT CONVERT(int,sd.ItemID),CONVERT(int,sd.StoreID),CONVERT(date,sd.SlahiaDate),CONVERT(decimal(28,8),SUM(ISNULL(sd.SlahiaMelsavel,0))) FROM dbo.TblSlahiaDate sd ") _
            .Append("JOIN #stores x ON x.StoreID=sd.StoreID JOIN dbo.TblItem i ON i.ItemID=sd.ItemID AND ISNULL(i.Del,0)=0 AND ISNULL(i.HideItem,0)=0 AND ISNULL(i.ItemHasSlahia,0)=1 ") _
            .Append("WHERE sd.SlahiaDate IS NOT NULL GROUP BY sd.ItemID,sd.StoreID,CONVERT(date,sd.SlahiaDate) ORDER BY 1,2,3') ") _
            .Append("ELSE SELECT CONVERT(int,0),CONVERT(int,0),CONVERT(date,NULL),CONVERT(decimal(28,8),0) WHERE 1=0; ")
        ' The temp tables are dropped last because the expiry-stock set just above still joins
        ' #stores.
        sql.Append("DROP TABLE #books; DROP TABLE #stores;")
        Return sql.ToString()
    End Function

End Class
