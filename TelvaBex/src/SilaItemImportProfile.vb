''' <summary>
''' Drives the items sheet import: its column layout, per-row and batch validation, a database pass
''' that matches rows to existing items and previews the categories, groups and classifications that
''' would be created, and a transactional save. ResolveLookups has to run before Save, because it
''' fills row ResolvedIds such as ExistingItemID, CategoryID and CategoryAnchorID, and it builds the
''' preview whose NewValues keys Save compares with a fresh lookup taken inside its own transaction.
''' Save works through the rows under one transaction with a savepoint per row, so a failing row is
''' undone alone while the others carry on. New rows go through EnsureCategory and BuildRequest, and
''' update rows go through UpdateExistingItem. Category keys ("C|"), group keys ("G|") and
''' classification keys ("K|") share the one preview key space.
''' </summary>
Public NotInheritable Class SilaItemImportProfile
    Inherits SilaImportProfile

    ''' <summary>
    ''' Each definition gives the field name, the header label, the value type, a required flag
    ''' (True only for ItemName) and alternative headers accepted when matching sheet columns.
    ''' IgnoredColumn entries are recognised but not imported. Their position matters, because
    ''' BuildColumns inserts the extra item-data columns just before the first ignored entry.
    ''' </summary>
    Private Shared ReadOnly BaseColumnList As IList(Of VelratoImportColumnDefinition) = New List(Of VelratoImportColumnDefinition) From {
        New VelratoImportColumnDefinition("ItemName", "اسم الصنف", SilaImportColumnType.Text, True, {"اسم المادة", "اسم المنتج", "الصنف", "Item Name"}) With {.Width = 220},
        New VelratoImportColumnDefinition("ItemCode", "كود الصنف", SilaImportColumnType.Text, False, {"رمز الصنف", "Item Code"}),
        New VelratoImportColumnDefinition("ItemBarcode", "الباركود", SilaImportColumnType.Text, False, {"رقم الباركود", "باركود", "Barcode", "DefultItemBarcode"}),
        New VelratoImportColumnDefinition("CategoryPath", "الفئة", SilaImportColumnType.Text, False, {"مسار الفئة", "المسار الكامل للفئة", "اسم الفئة", "Category", "Category Path", "Category Name", "CategoryName"}) With {.Width = 200},
        New VelratoImportColumnDefinition("CategoryCode", "كود الفئة", SilaImportColumnType.Text, False, {"رمز الفئة", "Category Code"}),
        New VelratoImportColumnDefinition("GroupName", "المجموعة", SilaImportColumnType.Text, False, {"اسم المجموعة", "ItemFilterGroup", "ItemGroup", "Group"}),
        New VelratoImportColumnDefinition("ClassificationName", "التصنيف", SilaImportColumnType.Text, False, {"اسم التصنيف", "ItemFilterClassification", "ItemAltasnef", "Classification"}),
        New VelratoImportColumnDefinition("UnitName", "الوحدة", SilaImportColumnType.Text, False, {"اسم الوحدة", "الوحدة الافتراضية", "DefultUnity", "Unit"}),
        New VelratoImportColumnDefinition("ItemCost", "سعر التكلفة", SilaImportColumnType.Decimal, False, {"التكلفة", "Cost"}),
        New VelratoImportColumnDefinition("ItemSar", "السعر الأول", SilaImportColumnType.Decimal, False, {"سعر البيع", "السعر", "Price"}),
        New VelratoImportColumnDefinition("ItemSarJ", "السعر الثاني", SilaImportColumnType.Decimal, False, {"سعر الجملة"}),
        New VelratoImportColumnDefinition("ItemMelsavelLow", "حد الطلب", SilaImportColumnType.Decimal, False, {"الحد الأدنى"}),
        New VelratoImportColumnDefinition("ItemAlwasf", "الوصف", SilaImportColumnType.Text, False, {"Description"}),
        New VelratoImportColumnDefinition("ItemPartNumber", "رقم القطعة", SilaImportColumnType.Text, False, {"Part Number"}),
        New VelratoImportColumnDefinition("ItemModel", "الموديل", SilaImportColumnType.Text, False, {"Model"}),
        New VelratoImportColumnDefinition("ItemSecondName", "الاسم التجاري", SilaImportColumnType.Text, False, {"الاسم الثاني"}),
        New VelratoImportColumnDefinition("ItemStoreName", "مكان التخزين", SilaImportColumnType.Text, False, {"الرف"}),
        New VelratoImportColumnDefinition("ItemNote", "بيانات إضافية", SilaImportColumnType.Text, False, {"ملاحظات", "Note"}),
        New VelratoImportColumnDefinition("ItemID", "رقم الصنف", SilaImportColumnType.Integer, False, {"ItemID"}) With {.Width = 90},
        VelratoImportColumnDefinition.IgnoredColumn("GroupCode", {"كود المجموعة"}),
        VelratoImportColumnDefinition.IgnoredColumn("ClassificationCode", {"كود التصنيف"}),
        VelratoImportColumnDefinition.IgnoredColumn("ItemMelsavel", {"الرصيد"}),
        VelratoImportColumnDefinition.IgnoredColumn("ItemErrorNote", {"أخطاء البيانات"})}

    ''' <summary>
    ''' Shared field initializers run in declaration order, so BaseColumnList is already filled when
    ''' BuildColumns runs here. If this field were moved above BaseColumnList, BuildColumns would
    ''' read Nothing.
    ''' </summary>
    Private Shared ReadOnly ColumnList As IList(Of VelratoImportColumnDefinition) = BuildColumns()

    ' كل أعمدة بيانات الصنف الممكنة تظهر ضمن قالب الأصناف (بعد أعمدة الهوية والفئة)
    Private Shared Function BuildColumns() As IList(Of VelratoImportColumnDefinition)
        ' Works on a copy so the shared base list itself keeps its original contents.
        Dim Result As New List(Of VelratoImportColumnDefinition)(BaseColumnList)
        ' The base field names are handed to ItemDataColumns together with the group label, so the
        ' added columns are built knowing which fields the base list already defines.
        Dim ExistingNames As List(Of String) = BaseColumnList.Select(Function(c) c.FieldName).ToList
        ' أعمدة البيانات الجديدة تُدرج قبل الأعمدة المتجاهلة
        Dim BeforeIgnored As Integer = Result.FindIndex(Function(Column) Column.Ignored)
        Dim DataColumns As List(Of VelratoImportColumnDefinition) = SilaImportNewItemSupport.ItemDataColumns("بيانات الصنف الكاملة", ExistingNames)
        ' FindIndex returns -1 when no column is ignored, and the new columns are then appended at
        ' the end. With the current base list the first ignored entry (GroupCode) sits at index
        ' 19, so the data columns land right after ItemID and ahead of the four ignored columns.
        Result.InsertRange(If(BeforeIgnored < 0, Result.Count, BeforeIgnored), DataColumns)
        Return Result
    End Function

    Public Overrides ReadOnly Property Key As String
        Get
            Return "Items"
        End Get
    End Property

    Public Overrides ReadOnly Property Title As String
        Get
            Return "الأصناف"
        End Get
    End Property

    Public Overrides ReadOnly Property Columns As IList(Of VelratoImportColumnDefinition)
        Get
            Return ColumnList
        End Get
    End Property

    Public Overrides ReadOnly Property OffersBackup As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Pairs with MarkExistingItems, which calls MarkSkipped on rows that match an item already in
    ''' the database.
    ''' </summary>
    Public Overrides ReadOnly Property SkipsExistingRows As Boolean
        Get
            Return True
        End Get
    End Property

    ' القالب يتضمن رقم الصنف؛ الصف المنطبق عليه يُعرض تجاوزاً من شاشة التحقق،
    ' ويُحفظ تعديله (UpdateExistingItem) حين اختيار «تعديل الموجود».
    Public Overrides ReadOnly Property SupportsUpdatingExisting As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Runs the base profile checks first, then adds this profile's length and sign limits. Each
    ''' failing rule adds an error against its own field instead of stopping, so one row can collect
    ''' several errors.
    ''' </summary>
    Public Overrides Sub ValidateRow(row As SilaImportRow, context As VelratoImportHostContext)
        MyBase.ValidateRow(row, context)
        If row.GetText("ItemName").Length > 200 Then row.AddError("ItemName", "اسم الصنف لا يتجاوز 200 حرف.")
        If row.GetText("ItemCode").Length > 50 Then row.AddError("ItemCode", "كود الصنف يجب ألا يتجاوز 50 حرفاً.")
        For Each FieldName As String In {"ItemCost", "ItemSar", "ItemSarJ", "ItemMelsavelLow"}
            ' A blank cell reads as the default zero and passes. Only an explicit negative value
            ' fails, for example -1.5 in ItemSarJ.
            If row.GetDecimal(FieldName, Decimal.Zero) < Decimal.Zero Then row.AddError(FieldName, "القيمة لا تكون سالبة.")
        Next

        ' الباركود يتطلب وحدة مسجلة (حقل تسجيل الباركود) — لا باركود دون وحدة.
        If row.GetText("ItemBarcode") <> "" AndAlso EffectiveUnit(row, context) = "" Then row.AddError("UnitName", "لا يمكن حفظ الباركود دون وحدة.")

        ' The 200-character limits on group and classification names are applied before the
        ' database lookups, so an overlong name is reported even when it matches nothing.
        If row.GetText("GroupName").Length > 200 Then row.AddError("GroupName", "اسم المجموعة لا يتجاوز 200 حرف.")
        If row.GetText("ClassificationName").Length > 200 Then row.AddError("ClassificationName", "اسم التصنيف لا يتجاوز 200 حرف.")

        ' قواعد بيانات الصنف الكاملة (تطابق شاشة الإدخال)
        SilaImportNewItemSupport.ValidateItemData(row, context, EffectiveUnit(row, context))
    End Sub

    ''' <summary>
    ''' Flags repeated rows within the sheet itself, with no database involved. The name, the main
    ''' barcode and the code are each keyed through TextKey. MarkDuplicateBarcodes then also looks
    ''' at every barcode a row carries, main and extra together.
    ''' </summary>
    Public Overrides Sub ValidateBatch(rows As IList(Of SilaImportRow), context As VelratoImportHostContext)
        SilaImportBatchRules.MarkDuplicates(rows, "ItemName", SilaImportBatchRules.TextKey("ItemName"), "اسم الصنف", True)
        SilaImportBatchRules.MarkDuplicates(rows, "ItemBarcode", SilaImportBatchRules.TextKey("ItemBarcode"), "الباركود", False)
        SilaImportBatchRules.MarkDuplicates(rows, "ItemCode", SilaImportBatchRules.TextKey("ItemCode"), "كود الصنف", False)
        ' التكرار بين الصفوف نفسها (كل الباركودات التابعة داخل الصف، رئيسي + إضافية)
        SilaImportNewItemSupport.MarkDuplicateBarcodes(rows)
    End Sub

    ''' <summary>
    ''' The order inside the connection matters. MarkExistingItems runs first, so rows it marks
    ''' Skipped drop out of LiveRows and get no category or dimension preview and no code-series
    ''' check. AddCategoryPreview must run before the code check, because RowSeriesAllowsManual
    ''' reads the CategoryID or CategoryAnchorID it stores. The returned preview is what Save later
    ''' receives as request.Preview.
    ''' </summary>
    Public Overrides Function ResolveLookups(rows As IList(Of SilaImportRow), context As VelratoImportHostContext) As SilaImportLookupPreview
        Dim Preview As New SilaImportLookupPreview
        Using Connection As New SqlClient.SqlConnection(context.ConnectionString)
            Connection.Open()
            MarkExistingItems(rows, Connection, context.ConnectionString)

            ' Skipped rows are left out of every later step here, including the database checks
            ' for names, barcodes and codes.
            Dim LiveRows As List(Of SilaImportRow) = rows.Where(Function(r) r.Status <> SilaImportRowStatus.Skipped).ToList

            ' The hierarchy snapshot is loaded without a transaction, so it only reflects the
            ' moment of validation. Save reloads it inside its transaction and compares.
            Dim Resolver As New SilaItemCategoryPathResolver(VelratoItemCategoryHierarchyService.Load(Connection, Nothing))
            AddCategoryPreview(LiveRows, Resolver, Preview)
            AddDimensionPreview(LiveRows, Connection, Nothing, Preview)

            ' كود الصنف (الفئة) يُـولَّد تلقائياً حسب «تسلسل الأرقام» لكل فئة، لا يُعبّأ يدوياً
            ' إلا عندما يسمح التسلسل بذلك — وإلا فيُرفض السطر ويترك الكود فارغاً ليولَّد.
            For Each R As SilaImportRow In LiveRows
                ' Only rows that carry a manual code are checked. A blank code is left for the
                ' series to generate.
                If R.GetText("ItemCode") <> "" AndAlso Not RowSeriesAllowsManual(R, Connection, Nothing) Then
                    R.AddError("ItemCode", "تسلسل الأرقام لفئة هذا الصنف لا يسمح بكود يدوي؛ اترك الكود فارغاً ليولد تلقائياً.")
                End If
            Next

            ' التحقق مع قاعدة البيانات: التكرار الحرفي (بالاسم/الباركود/الكود) + التشابه بالمرادفات
            SilaImportNewItemSupport.ValidateItemDataAgainstDatabase(LiveRows, Connection, True)
        End Using
        Return Preview
    End Function

    ''' <summary>
    ''' Tells the host that rows with errors may still be accepted by the user. This profile itself
    ''' only saves rows that are Valid, Warning or update rows.
    ''' </summary>
    Public Overrides ReadOnly Property AllowsAcceptingErrors As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function SaveAsync(request As SilaImportSaveRequest) As Task(Of SilaImportSaveResult)
        ' Runs the synchronous Save on a thread-pool thread. Cancellation and progress travel
        ' inside the request and are checked in the save loop.
        Return Task.Run(Function() Save(request))
    End Function

    Private Function Save(request As SilaImportSaveRequest) As SilaImportSaveResult
        ' A non-null result means the user has not yet confirmed the preview. It is returned as-is
        ' and nothing is opened or written.
        Dim NeedsConfirmation As SilaImportSaveResult = SilaImportProfile.RequirePreviewConfirmation(request)
        If NeedsConfirmation IsNot Nothing Then Return NeedsConfirmation
        Dim Context As VelratoImportHostContext = request.Context
        ' فئات/أبعاد يجب أن تبقى كما عُرضت (لا تنشأ صامتاً عند الحفظ)
        Dim PreviewedKeys As New HashSet(Of String)(request.Preview.NewValues.Select(Function(V) V.Key), StringComparer.Ordinal)
        ' المحفوظ: السليم + ما به تحذيرات + أسطر التعديل (تحتاج خيار المستخدم)
        Dim ToSave As List(Of SilaImportRow) = request.Rows.Where(Function(R) R.Status = SilaImportRowStatus.Valid OrElse R.Status = SilaImportRowStatus.Warning OrElse IsUpdateRow(R)).ToList
        ' أسطر الأصناف الجديدة (غير التعديل) — فئاتها وأبعادها تُفحص داخل المعاملة
        Dim NewRows As List(Of SilaImportRow) = ToSave.Where(Function(R) Not IsUpdateRow(R)).ToList
        ' Result collects the per-row outcomes. It is returned directly only on success, and the
        ' all-failed and exception paths copy or rebuild it.
        Dim Result As New SilaImportSaveResult
        Using Connection As New SqlClient.SqlConnection(Context.ConnectionString)
            Connection.Open()
            ' All rows share a single ReadCommitted transaction. Per-row isolation comes from the
            ' savepoints taken further down, not from separate transactions.
            Using Transaction As SqlClient.SqlTransaction = Connection.BeginTransaction(IsolationLevel.ReadCommitted)
                ' Declared outside the Try so the outer Catch can name the row that was being
                ' processed when an unexpected exception escaped.
                Dim Current As SilaImportRow = Nothing
                Try
                    ' تحقق داخل المعاملة: إن تغيّرت الفئات/الأبعاد منذ التحقق، يُعاد التحقق لا أن تُنشأ صامتاً
                    Dim TxLookups As New SilaImportLookupPreview
                    ' The hierarchy is reloaded inside the transaction, so categories and paths
                    ' are resolved against the state that will actually be written.
                    Dim TxHier As VelratoItemCategoryHierarchySnapshot = VelratoItemCategoryHierarchyService.Load(Connection, Transaction)
                    ' Only new rows are re-previewed, because update rows never create categories
                    ' or dimensions. This call also re-adds warnings or errors and resets
                    ' ResolvedIds on those row objects.
                    AddCategoryPreview(NewRows, New SilaItemCategoryPathResolver(TxHier), TxLookups)
                    AddDimensionPreview(NewRows, Connection, Transaction, TxLookups)
                    ' Any key produced now that was not in the confirmed preview means something
                    ' new would be created silently, so the whole save is rolled back. Example:
                    ' the preview listed nothing for path A\B because B existed, and B has since
                    ' been deleted. Now "C|" for A\B appears and the save fails. A previewed key
                    ' that has disappeared is not checked.
                    For Each CreatedValue As SilaImportNewValue In TxLookups.NewValues
                        If Not PreviewedKeys.Contains(CreatedValue.Key) Then
                            Transaction.Rollback()
                            Return SilaImportSaveResult.Fail("تغيرت الفئات أو المجموعات منذ التحقق. أعد التحقق ثم احفظ.")
                        End If
                    Next
                    ' تحليل الفئات لكل صف (ينشئ المسار الناقص)
                    Dim Resolver As New SilaItemCategoryPathResolver(TxHier)
                    ' Shared across rows, so two rows with the same missing path create the
                    ' category once. The second row reuses the ID stored under the same
                    ' CategoryKey.
                    Dim CreatedCategories As New Dictionary(Of String, Long)(StringComparer.Ordinal)
                    ' Currencies are loaded only when some row carries a currency name. Otherwise
                    ' Nothing is passed on, and UpdateExistingItem reads the dictionary only for
                    ' rows that have that value.
                    Dim TxCurrencies As Dictionary(Of String, Long) = If(ToSave.Any(Function(R) R.HasValue("ItemCurrName")), SilaImportNewItemSupport.LoadCurrencies(Connection, Transaction), Nothing)
                    Dim CreatedCount As Integer = 0, CreatedItems As Integer = 0, UpdatedItems As Integer = 0, FailedRows As Integer = 0
                    For Index As Integer = 0 To ToSave.Count - 1
                        Current = ToSave(Index)
                        ' The OperationCanceledException thrown here is not caught per row. The
                        ' outer Catch handles it, so cancelling rolls back every row saved so far.
                        request.Cancellation.ThrowIfCancellationRequested()
                        request.Progress?.Report("حفظ الصنف " & (Index + 1).ToString(Globalization.CultureInfo.InvariantCulture) & " من " & ToSave.Count.ToString(Globalization.CultureInfo.InvariantCulture))
                        ' Snapshot of the created-category map and counter before this row.
                        ' Rolling back to the savepoint undoes this row's category inserts in the
                        ' database, so the in-memory map must be put back to match.
                        Dim BeforeRow As New Dictionary(Of String, Long)(CreatedCategories, StringComparer.Ordinal)
                        Dim CreatedBeforeRow As Integer = CreatedCount
                        ' The same savepoint name is reused for each row. SQL Server rolls back to
                        ' the most recent savepoint with a given name, which is the one taken for
                        ' the current row.
                        Transaction.Save("SilaImportItem")
                        Dim StepError As String = ""
                        Dim Saved As VelratoItemCreationResult = Nothing
                        Dim UpdatedNote As String = ""
                        Dim IsUpdateItem As Boolean = IsUpdateRow(Current)
                        ' Only SqlException and InvalidOperationException count as a row failure.
                        ' Any other exception type reaches the outer Catch and fails the whole
                        ' batch.
                        Try
                            If IsUpdateItem Then
                                UpdatedNote = UpdateExistingItem(Current, Context, Connection, Transaction, Resolver, TxHier, TxCurrencies)
                            Else
                                Dim CategoryID As Long = EnsureCategory(Current, Resolver, TxHier, CreatedCategories, Connection, Transaction, Context.SaveUser, CreatedCount)
                                Saved = VelratoItemCreationService.CreateItemWithinTransaction(BuildRequest(Current, CategoryID, Context, TxCurrencies), Connection, Transaction)
                                ' A creation result that reports failure without throwing is
                                ' handled like a thrown error: the row is rolled back and reported
                                ' as failed.
                                If Not Saved.IsSuccess Then StepError = Saved.UserMessage
                            End If
                        Catch SqlEx As SqlClient.SqlException
                            StepError = SqlEx.Message
                        Catch InvalidEx As InvalidOperationException
                            StepError = InvalidEx.Message
                        End Try
                        If StepError <> "" Then
                            ' فشل سطر: تراجع جزئي لنقطة ما قبله، وتجاوز السطر دون إفشال المجموعة
                            Transaction.Rollback("SilaImportItem")
                            CreatedCategories.Clear()
                            For Each Pair As KeyValuePair(Of String, Long) In BeforeRow
                                CreatedCategories.Add(Pair.Key, Pair.Value)
                            Next
                            CreatedCount = CreatedBeforeRow
                            FailedRows += 1
                            Result.RowResults.Add(New SilaImportRowResult With {.ClientKey = Current.ClientKey, .Status = SilaImportRowStatus.Failed, .Message = "لم يحفظ: " & StepError})
                        ElseIf IsUpdateItem Then
                            UpdatedItems += 1
                            ' Update rows report the existing item's ID, which comes from
                            ' ExistingItemID set by MarkExistingItems. Any notes from
                            ' UpdateExistingItem about unchanged parts are appended to the
                            ' message.
                            Result.RowResults.Add(New SilaImportRowResult With {.ClientKey = Current.ClientKey, .Status = SilaImportRowStatus.Saved, .EntityID = Current.GetResolvedId("ExistingItemID"), .Message = "تم تعديل الصنف رقم " & Current.GetResolvedId("ExistingItemID").ToString(Globalization.CultureInfo.InvariantCulture) & UpdatedNote})
                        Else
                            CreatedItems += 1
                            Result.RowResults.Add(New SilaImportRowResult With {.ClientKey = Current.ClientKey, .Status = SilaImportRowStatus.Saved, .EntityID = Saved.ItemID, .Message = "تم الحفظ برقم " & Saved.ItemID.ToString(Globalization.CultureInfo.InvariantCulture) & If(Saved.ItemCode <> "", " وكود " & Saved.ItemCode, "")})
                        End If
                    Next
                    ' Checked once more after the loop so a late cancellation still stops the
                    ' commit.
                    request.Cancellation.ThrowIfCancellationRequested()
                    ' When every row failed or the list was empty, nothing is committed and the
                    ' failure result carries each row's own message.
                    If CreatedItems + UpdatedItems = 0 Then
                        ' لم يحفظ شيء — لا ترتكب معاملة فارغة
                        Transaction.Rollback()
                        Dim Empty As SilaImportSaveResult = SilaImportSaveResult.Fail("لم يُحفظ أي صنف؛ السبب في «ملاحظات التحقق» لكل سطر.")
                        Empty.RowResults.AddRange(Result.RowResults)
                        Return Empty
                    End If
                    ' Commits only when at least one item was created or updated. Failed rows were
                    ' already rolled back to their savepoints.
                    Transaction.Commit()
                    Result.Succeeded = True
                    Result.SavedCount = CreatedItems + UpdatedItems
                    Result.UpdatedCount = UpdatedItems
                    ' Reports the number of new values in the confirmed preview, not a count taken
                    ' during the save.
                    Result.CreatedValueCount = request.Preview.NewValues.Count
                    ' The detailed breakdown appears only when there were updates or skipped rows.
                    ' Example: 5 new, 0 updated, 0 skipped gives the short form with just the
                    ' count 5.
                    Dim Detail As String = If(UpdatedItems > 0 OrElse request.SkippedCount > 0,
                        "أصناف جديدة: " & CreatedItems.ToString(Globalization.CultureInfo.InvariantCulture) & "، وأصناف عُدّلت: " & UpdatedItems.ToString(Globalization.CultureInfo.InvariantCulture) & "، وأصناف تُخطيت: " & request.SkippedCount.ToString(Globalization.CultureInfo.InvariantCulture) & ".",
                        "تم حفظ " & CreatedItems.ToString(Globalization.CultureInfo.InvariantCulture) & " صنف.")
                    Result.Message = Detail & If(FailedRows > 0, Environment.NewLine & "لم يحفظ " & FailedRows.ToString(Globalization.CultureInfo.InvariantCulture) & " سطر؛ السبب في «ملاحظات التحقق».", "")
                    Return Result
                Catch Ex As Exception
                    Try
                        ' Connection is Nothing once the transaction has been committed or rolled
                        ' back, and that guard avoids a second rollback. The empty inner Catch
                        ' keeps the original exception's message as the one that is returned.
                        If Transaction.Connection IsNot Nothing Then Transaction.Rollback()
                    Catch
                    End Try
                    Dim From As String = If(Current Is Nothing, "", "صف " & Current.RowNo.ToString(Globalization.CultureInfo.InvariantCulture) & ": ")
                    Return FailRow(Current, From & Ex.Message)
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Builds a whole-batch failure. A row result is attached only when the failing row is known.
    ''' </summary>
    Private Shared Function FailRow(row As SilaImportRow, message As String) As SilaImportSaveResult
        Dim Result As SilaImportSaveResult = SilaImportSaveResult.Fail(message & " — لم يحفظ أي شيء.")
        If row IsNot Nothing Then Result.RowResults.Add(New SilaImportRowResult With {.ClientKey = row.ClientKey, .Status = SilaImportRowStatus.Failed, .Message = message})
        Return Result
    End Function

    ' سطر تعديل على صنف موجود: خيار من شاشة التحقق يربطه بصنف + قيم جديدة
    Private Shared Function IsUpdateRow(row As SilaImportRow) As Boolean
        ' An update row needs both the user's choice (UpdateExisting set to 1) and the matched
        ' item ID that MarkExistingItems stores. Either one alone leaves the row treated as new.
        Return row.GetResolvedId("UpdateExisting") = 1 AndAlso row.GetResolvedId("ExistingItemID") > 0
    End Function

    ''' <summary>
    ''' A missing column and a NULL value both come back as an empty string, so callers can treat
    ''' "not stored" and "not present" alike.
    ''' </summary>
    Private Shared Function StoredText(stored As DataRow, column As String) As String
        Return If(stored.Table.Columns.Contains(column) AndAlso Not stored.IsNull(column), Convert.ToString(stored(column), Globalization.CultureInfo.InvariantCulture), "")
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing column or NULL, which lets callers tell "no value" apart from
    ''' 0.
    ''' </summary>
    Private Shared Function StoredLong(stored As DataRow, column As String) As Long?
        Return If(stored.Table.Columns.Contains(column) AndAlso Not stored.IsNull(column), CType(Convert.ToInt64(stored(column), Globalization.CultureInfo.InvariantCulture), Long?), Nothing)
    End Function

    ' تعديل صنف موجود من صف استيراد: لا يُعدَّل إلا ما يحمله الصف من قيم.
    ' يعيد ملاحظات ما لم يتغير ليعرضها الملخص.
    Private Shared Function UpdateExistingItem(row As SilaImportRow, context As VelratoImportHostContext,
                                               connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                               resolver As SilaItemCategoryPathResolver, hierarchy As VelratoItemCategoryHierarchySnapshot,
                                               currencies As Dictionary(Of String, Long)) As String
        ' Works only with existing data. It never creates categories, groups, classifications or
        ' units. Anything it cannot apply is recorded in Notes and the rest of the update goes
        ' ahead. Hard failures are thrown as InvalidOperationException so Save rolls back just
        ' this row.
        Dim ExistingID As Long = row.GetResolvedId("ExistingItemID")
        Dim Notes As New List(Of String)
        ' قراءة السجل المخزن بقفل داخل المعاملة
        Dim Stored As New DataTable
        ' UPDLOCK with HOLDLOCK keeps the item row locked until the transaction ends, so no other
        ' writer can change it between this read and the update below. Items with Del = 1 are
        ' treated as absent.
        Using Cmd As New SqlClient.SqlCommand("SELECT * FROM dbo.TblItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@ID AND ISNULL(Del,0)<>1", connection, transaction)
            Cmd.Parameters.Add("@ID", SqlDbType.BigInt).Value = ExistingID
            Using Reader As SqlClient.SqlDataReader = Cmd.ExecuteReader()
                Stored.Load(Reader)
            End Using
        End Using
        ' Zero rows means the item was deleted after validation. The exception turns into a
        ' per-row failure in Save.
        If Stored.Rows.Count <> 1 Then Throw New InvalidOperationException("الصنف رقم " & ExistingID.ToString(Globalization.CultureInfo.InvariantCulture) & " لم يعد موجودًا.")
        Dim Stored1 As DataRow = Stored.Rows(0)

        ' قيم بنفس أسماء أعمدة شاشة الصنف:
        Dim Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' Only cells the row actually carries go into Values. Any column missing from Values keeps
        ' its stored value.
        If row.HasValue("ItemName") Then Values("ItemName") = row.GetText("ItemName")
        For Each FieldName In {"ItemAlwasf", "ItemPartNumber", "ItemModel", "ItemSecondName", "ItemStoreName", "ItemNote"}
            If row.HasValue(FieldName) Then Values(FieldName) = row.GetText(FieldName)
        Next
        For Each FieldName In {"ItemSar", "ItemSarJ", "ItemSarJJ", "ItemMelsavelLow"}
            ' Negative prices are clamped to zero, so -5 is written as 0.
            If row.HasValue(FieldName) Then Values(FieldName) = Math.Max(Decimal.Zero, row.GetDecimal(FieldName, Decimal.Zero))
        Next
        ' التكلفة لا تُعدّل من الاستيراد:
        If row.HasValue("ItemCost") Then Notes.Add("التكلفة لم تتغير")
        Dim ItemTypeValue As Integer = 0
        ' ItemType text that TryItemType cannot parse leaves the stored type unchanged, and no
        ' note is added.
        If row.HasValue("ItemType") AndAlso SilaImportNewItemSupport.TryItemType(row.GetText("ItemType"), ItemTypeValue) Then Values("ItemType") = ItemTypeValue
        For Each FieldName In {"ItemHasSlahia", "ItemHasSerialNumber", "HideItem", "ItemStopPay"}
            Dim Flag As Boolean? = row.GetBoolean(FieldName)
            ' Flags are stored as 1 or 0. A Nothing result from GetBoolean leaves the column
            ' untouched.
            If Flag IsNot Nothing Then Values(FieldName) = If(Flag.Value, 1, 0)
        Next
        Dim MadeYear As Date? = row.GetDate("ItemMadeYear")
        If MadeYear IsNot Nothing Then Values("ItemMadeYear") = MadeYear.Value
        If row.HasValue("ItemCurrName") Then
            Dim CurrencyID As Long = SilaImportNewItemSupport.ResolveCurrency(currencies, row.GetText("ItemCurrName"))
            ' A currency name that resolves to no ID leaves the stored currency unchanged.
            ' currencies is never Nothing here, because Save loads it whenever any row has
            ' ItemCurrName.
            If CurrencyID > 0 Then Values("ItemCurrID") = CurrencyID
        End If

        ' الفئة تتغير إن ذُكرت وكانت موجودة ومفعّلة، وإلا تبقى كما هي.
        Dim CategoryID As Long = If(StoredLong(Stored1, "ItemCategoryID"), 0)
        ' A category change is tried only when a code or a path is given. Otherwise CategoryID
        ' keeps the stored value, which the full-name rebuild below still uses.
        If row.HasValue("CategoryPath") OrElse row.HasValue("CategoryCode") Then
            Dim Resolution As SilaCategoryPathResolution = resolver.Resolve(row.GetText("CategoryCode"), row.GetText("CategoryPath"))
            If Resolution.ErrorMessage <> "" Then
                Notes.Add("الفئة لم تتغير: " & Resolution.ErrorMessage)
            ElseIf Resolution.NeedsCreation OrElse Resolution.CategoryID <= 0 Then
                Notes.Add("الفئة غير موجودة فلم تتغير")
            ElseIf Not hierarchy.GetCategory(Resolution.CategoryID).IsActive Then
                Notes.Add("الفئة موقوفة فلم تتغير")
            Else
                CategoryID = Resolution.CategoryID
                Values("ItemCategoryID") = CategoryID
            End If
        End If
        ' Both IDs start from the stored values and are always passed to the update request. A row
        ' without group or classification cells therefore sends the current IDs back unchanged.
        Dim GroupID As Long? = StoredLong(Stored1, "ItemFilterGroupID")
        Dim ClassificationID As Long? = StoredLong(Stored1, "ItemFilterClassificationID")
        If row.HasValue("GroupName") OrElse row.HasValue("ClassificationName") Then
            ' Both lists are reloaded inside the transaction for each update row that names a
            ' group or a classification.
            Dim Groups As List(Of DimensionName) = LoadDimensionNames(connection, transaction, "SELECT FilterGroupID,NULL,GroupName,IsActive,Del FROM dbo.TblItemFilterGroup")
            Dim Classifications As List(Of DimensionName) = LoadDimensionNames(connection, transaction, "SELECT FilterClassificationID,FilterGroupID,ClassificationName,IsActive,Del FROM dbo.TblItemFilterClassification")
            If row.HasValue("GroupName") Then
                Dim GroupText As String = row.GetText("GroupName")
                ' Unlike AddDimensionPreview, a match here must be active and not deleted. A case
                ' or spacing difference from the stored name is accepted through SameName instead
                ' of being rejected.
                Dim GroupHit As DimensionName = Groups.FirstOrDefault(Function(G) SameName(G.Name, GroupText) AndAlso G.Active AndAlso Not G.Deleted)
                If GroupHit Is Nothing Then
                    Notes.Add("المجموعة غير موجودة فلم تتغير")
                ElseIf Not GroupID.HasValue OrElse GroupID.Value <> GroupHit.ID Then
                    GroupID = GroupHit.ID
                    ClassificationID = Nothing
                End If
            End If
            If row.HasValue("ClassificationName") Then
                ' GroupID already reflects a group change made just above, so the classification
                ' is searched within the new group.
                If Not GroupID.HasValue Then
                    Notes.Add("التصنيف لم يتغير: الصنف بلا مجموعة")
                Else
                    Dim ClassificationText As String = row.GetText("ClassificationName")
                    Dim Hit As DimensionName = Classifications.FirstOrDefault(Function(C) C.ParentID = GroupID.Value AndAlso SameName(C.Name, ClassificationText) AndAlso C.Active AndAlso Not C.Deleted)
                    If Hit Is Nothing Then
                        Notes.Add("التصنيف غير موجود في المجموعة فلم يتغير")
                    Else
                        ClassificationID = Hit.ID
                    End If
                End If
            End If
        End If
        ' الاسم الكامل يعاد بناؤه من مكوناته (نفس صيغة الإدخال)
        If Stored.Columns.Contains("ItemFullName") Then
            ' Rebuilds the full name from the category's full path, the item name and the six text
            ' fields. Each part takes the row's new value when present and the stored one
            ' otherwise.
            Dim NameParts As New List(Of String)
            NameParts.Add(If(CategoryID > 0, hierarchy.GetFullPath(CategoryID), ""))
            NameParts.Add(If(Values.ContainsKey("ItemName"), Convert.ToString(Values("ItemName"), Globalization.CultureInfo.InvariantCulture), StoredText(Stored1, "ItemName")))
            For Each FieldName In {"ItemAlwasf", "ItemPartNumber", "ItemModel", "ItemSecondName", "ItemStoreName", "ItemNote"}
                NameParts.Add(If(Values.ContainsKey(FieldName), Convert.ToString(Values(FieldName), Globalization.CultureInfo.InvariantCulture), StoredText(Stored1, FieldName)))
            Next
            ' Empty parts leave repeated spaces that the regex collapses. Example: a path "Tools",
            ' name "Hammer" and six empty fields give "Tools Hammer".
            Values("ItemFullName") = System.Text.RegularExpressions.Regex.Replace(String.Join(" ", NameParts.ToArray), "\s+", " ").Trim
        End If

        ' The item columns and the group and classification IDs are written in one service call,
        ' inside the same transaction.
        Dim UpdateResult As VelratoItemUpdateResult = VelratoItemCreationService.UpdateItemWithinTransaction(New VelratoItemUpdateRequest With {.ItemID = ExistingID, .SaveUser = context.SaveUser, .ItemFilterGroupID = GroupID, .ItemFilterClassificationID = ClassificationID, .ItemValues = Values}, connection, transaction)
        ' A failed update is thrown so Save rolls back this row. When the service gives no
        ' message, the generic text is used.
        If Not UpdateResult.Succeeded Then Throw New InvalidOperationException(If(UpdateResult.UserMessage, "تعذر تعديل الصنف."))

        ' الباركود والوحدات: الوحدة الرئيسية هي الوحدة الافتراضية.
        Dim Units As New List(Of Tuple(Of Long, String, Boolean))
        ' The default unit is listed first and the rest follow in ID order. Names are cleaned so
        ' they compare the same way as the row's cleaned text.
        Using Cmd As New SqlClient.SqlCommand("SELECT UnitID,ISNULL(UnitName,N''),ISNULL(UnitDefult,0) FROM dbo.TblUnity WHERE ItemID=@ID ORDER BY UnitDefult DESC,UnitID", connection, transaction)
            Cmd.Parameters.Add("@ID", SqlDbType.BigInt).Value = ExistingID
            Using Reader As SqlClient.SqlDataReader = Cmd.ExecuteReader()
                While Reader.Read()
                    Units.Add(Tuple.Create(Convert.ToInt64(Reader.GetValue(0), Globalization.CultureInfo.InvariantCulture), SilaImportTextNormalizer.Clean(Convert.ToString(Reader.GetValue(1), Globalization.CultureInfo.InvariantCulture)), Convert.ToInt64(Reader.GetValue(2), Globalization.CultureInfo.InvariantCulture) = 1L))
                End While
            End Using
        End Using
        ' The first unit flagged default. It is Nothing when the item has no default unit, and
        ' then no barcode or first price can be placed.
        Dim MainUnit As Tuple(Of Long, String, Boolean) = Units.FirstOrDefault(Function(U) U.Item3)
        ' السعر الأول والباركود الرئيسي والباركودات الإضافية تُضاف على الوحدة الافتراضية.
        Dim BarcodeTargets As New List(Of Tuple(Of String, Long, Boolean))
        If MainUnit IsNot Nothing Then
            ' The default unit's name is never changed from an import. A different name only
            ' produces a note.
            If row.HasValue("UnitName") AndAlso Not String.Equals(row.GetText("UnitName"), MainUnit.Item2, StringComparison.CurrentCultureIgnoreCase) Then Notes.Add("الوحدة لم تتغير")
            ' The first price is written both to the item's ItemSar (through Values) and to the
            ' default unit's UnitSar.
            If row.HasValue("ItemSar") Then SetUnitPrice(connection, transaction, MainUnit.Item1, row.GetDecimal("ItemSar", Decimal.Zero))
            If row.HasValue("ItemBarcode") Then BarcodeTargets.Add(Tuple.Create(row.GetText("ItemBarcode"), MainUnit.Item1, True))
            ' Every extra barcode goes on the default unit as a non-main barcode. Only the main
            ' ItemBarcode carries the True flag.
            For Each Extra As String In VelratoImportValueParser.SplitMultiValues(row.GetText("ExtraBarcodes"))
                BarcodeTargets.Add(Tuple.Create(Extra, MainUnit.Item1, False))
            Next
        ElseIf row.HasValue("ItemBarcode") OrElse row.HasValue("ExtraBarcodes") Then
            Notes.Add("الباركود لم يُضف: الصنف بلا وحدة")
        End If
        ' الوحدتان الثانية والثالثة: سعرهما وباركودهما إن وُجدت الوحدة للصنف
        For Each Prep As String In {"2", "3"}
            ' Builds the field names Unit2Name and Unit3Name, and the matching Sar and Barcode
            ' fields. A row without a name for that level is skipped.
            Dim PrepName As String = row.GetText("Unit" & Prep & "Name")
            If PrepName = "" Then Continue For
            ' Only non-default units match, so a name equal to the default unit's name is reported
            ' as not found here.
            Dim PrepUnit As Tuple(Of Long, String, Boolean) = Units.FirstOrDefault(Function(U) Not U.Item3 AndAlso String.Equals(U.Item2, PrepName, StringComparison.CurrentCultureIgnoreCase))
            If PrepUnit Is Nothing Then
                Notes.Add("الوحدة «" & PrepName & "» غير موجودة للصنف فلم تُضف")
            Else
                If row.HasValue("Unit" & Prep & "Sar") Then SetUnitPrice(connection, transaction, PrepUnit.Item1, row.GetDecimal("Unit" & Prep & "Sar", Decimal.Zero))
                If row.HasValue("Unit" & Prep & "Barcode") Then BarcodeTargets.Add(Tuple.Create(row.GetText("Unit" & Prep & "Barcode"), PrepUnit.Item1, False))
            End If
        Next
        ' Checks each target barcode under a lock. Owned by another item, it throws and the row is
        ' rolled back. Already owned by this item, nothing is written. Free, it is inserted.
        ' Example: barcode X held by item 7 while updating item 9 fails the row, and if item 9
        ' already holds X it is left as it is.
        For Each Target As Tuple(Of String, Long, Boolean) In BarcodeTargets
            Dim Owner As Object
            ' HOLDLOCK holds the lookup range until commit, so another transaction cannot insert
            ' the same barcode between this check and the INSERT.
            Using Cmd As New SqlClient.SqlCommand("SELECT TOP(1) ItemID FROM dbo.TblBarcode WITH (UPDLOCK,HOLDLOCK) WHERE ItemBarcode=@B", connection, transaction)
                Cmd.Parameters.Add("@B", SqlDbType.NVarChar, 4000).Value = Target.Item1
                Owner = Cmd.ExecuteScalar()
            End Using
            If Owner IsNot Nothing AndAlso Owner IsNot DBNull.Value Then
                Dim OwnerID As Long = Convert.ToInt64(Owner, Globalization.CultureInfo.InvariantCulture)
                If OwnerID <> ExistingID Then Throw New InvalidOperationException("رقم الباركود [" & Target.Item1 & "] موجود مسبقاً للصنف رقم: [ " & OwnerID.ToString(Globalization.CultureInfo.InvariantCulture) & " ]")
            Else
                Using Cmd As New SqlClient.SqlCommand("INSERT INTO dbo.TblBarcode(ItemID,BarcodeUnitID,ItemBarcode) VALUES(@I,@U,@B)", connection, transaction)
                    Cmd.Parameters.Add("@I", SqlDbType.BigInt).Value = ExistingID
                    Cmd.Parameters.Add("@U", SqlDbType.BigInt).Value = Target.Item2
                    Cmd.Parameters.Add("@B", SqlDbType.NVarChar, 4000).Value = Target.Item1
                    Cmd.ExecuteNonQuery()
                End Using
                ' The item's default barcode is set only from the main barcode, and only when the
                ' stored value was empty at the start of this update, so an existing default is
                ' never replaced.
                If Target.Item3 AndAlso StoredText(Stored1, "DefultItemBarcode") = "" Then
                    Using Cmd As New SqlClient.SqlCommand("UPDATE dbo.TblItem SET DefultItemBarcode=@B WHERE ItemID=@I", connection, transaction)
                        Cmd.Parameters.Add("@B", SqlDbType.NVarChar, -1).Value = Target.Item1
                        Cmd.Parameters.Add("@I", SqlDbType.BigInt).Value = ExistingID
                        Cmd.ExecuteNonQuery()
                    End Using
                End If
            End If
        Next
        ' Returns an empty string when every requested change was applied. Otherwise it returns
        ' the notes joined behind a dash, for Save to append to the row's message.
        Return If(Notes.Count > 0, " — " & String.Join("، ", Notes.ToArray), "")
    End Function

    ' تعديل سعر بيع الوحدة
    Private Shared Sub SetUnitPrice(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, unitID As Long, price As Decimal)
        ' Negative prices become zero and values are rounded to 3 decimals to fit the declared
        ' scale. Decimal.Round rounds halves to even, so 12.34567 becomes 12.346 and 1.0005
        ' becomes 1.000.
        Using Cmd As New SqlClient.SqlCommand("UPDATE dbo.TblUnity SET UnitSar=@P WHERE UnitID=@U", connection, transaction)
            With Cmd.Parameters.Add("@P", SqlDbType.Decimal)
                .Precision = 28 : .Scale = 3
                .Value = Decimal.Round(Math.Max(Decimal.Zero, price), 3)
            End With
            Cmd.Parameters.Add("@U", SqlDbType.BigInt).Value = unitID
            Cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The row's own unit wins. Only when it is blank is the host's default unit name used, cleaned
    ''' the same way. With no context, a blank unit stays blank.
    ''' </summary>
    Friend Shared Function EffectiveUnit(row As SilaImportRow, context As VelratoImportHostContext) As String
        Dim Result As String = row.GetText("UnitName")
        If Result = "" AndAlso context IsNot Nothing Then Result = SilaImportTextNormalizer.Clean(context.DefaultUnitName)
        Return Result
    End Function

    ''' <summary>
    ''' Blank numeric cells become zero and blank text cells become empty strings. ItemType and
    ''' ItemStopHaraka start at 0 in the additional values.
    ''' </summary>
    Private Shared Function BuildRequest(row As SilaImportRow, categoryID As Long, context As VelratoImportHostContext, currencies As Dictionary(Of String, Long)) As VelratoItemCreationRequest
        ' A new item always starts with ItemMelsavel zero. The balance column in the sheet is listed
        ' as ignored.
        Dim Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"DefultItemBarcode", row.GetText("ItemBarcode")},
            {"ItemType", 0},
            {"ItemMelsavel", Decimal.Zero},
            {"ItemCost", row.GetDecimal("ItemCost", Decimal.Zero)},
            {"ItemSar", row.GetDecimal("ItemSar", Decimal.Zero)},
            {"ItemSarJ", row.GetDecimal("ItemSarJ", Decimal.Zero)},
            {"ItemAlwasf", row.GetText("ItemAlwasf")},
            {"ItemPartNumber", row.GetText("ItemPartNumber")},
            {"ItemModel", row.GetText("ItemModel")},
            {"ItemSecondName", row.GetText("ItemSecondName")},
            {"ItemStoreName", row.GetText("ItemStoreName")},
            {"ItemMelsavelLow", row.GetDecimal("ItemMelsavelLow", Decimal.Zero)},
            {"ItemNote", row.GetText("ItemNote")},
            {"ItemStopHaraka", 0}}
        ' A zero category ID is sent as Nothing, and group and classification are passed by name.
        ' The barcode and the first price also go to the request's own unit fields.
        Dim Request As New VelratoItemCreationRequest With {
            .ItemName = row.GetText("ItemName"),
            .ItemCode = row.GetText("ItemCode"),
            .ItemCategoryID = If(categoryID > 0, CType(categoryID, Long?), Nothing),
            .ItemFilterGroupName = row.GetText("GroupName"),
            .ItemFilterClassificationName = row.GetText("ClassificationName"),
            .UnitName = EffectiveUnit(row, context),
            .Barcode = row.GetText("ItemBarcode"),
            .UnitSalePrice = row.GetDecimal("ItemSar", Decimal.Zero),
            .SaveUser = context.SaveUser,
            .AdditionalItemValues = Values}
        ' بقية بيانات الصنف الكاملة تُطبّق على طلب الإنشاء
        SilaImportNewItemSupport.ApplyItemData(Request, row, context, currencies)
        ' ApplyItemData has already added the remaining item-data fields, currency among them, to
        ' the request that is returned.
        Return Request
    End Function

    ' يحلّل فئة الصف، وعند نقص مسارها ينشئ الفئات الناقصة داخل المعاملة؛
    ' الفئات المنشأة تُحفظ في created لتُستعمل في الصفوف التالية.
    Friend Shared Function EnsureCategory(row As SilaImportRow, resolver As SilaItemCategoryPathResolver,
                                          hierarchy As VelratoItemCategoryHierarchySnapshot, created As Dictionary(Of String, Long),
                                          connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                          saveUser As Long, ByRef createdCount As Integer) As Long
        ' A resolution error is thrown as InvalidOperationException, which Save treats as a
        ' failure of this row only.
        Dim Resolution As SilaCategoryPathResolution = resolver.Resolve(row.GetText("CategoryCode"), row.GetText("CategoryPath"))
        If Resolution.ErrorMessage <> "" Then Throw New InvalidOperationException(Resolution.ErrorMessage)
        Dim ParentID As Long
        If Not Resolution.NeedsCreation Then
            ParentID = Resolution.CategoryID
        Else
            ParentID = Resolution.AnchorCategoryID
            ' Missing segments are always the tail of the path. Example: Segments A, B, C, D with
            ' C and D missing give FirstMissing 2. Step 0 keys on A\B\C and step 1 on A\B\C\D.
            ' ParentID starts at B's ID (the anchor), becomes C's new ID, and D's new ID is
            ' returned.
            Dim FirstMissing As Integer = Resolution.Segments.Count - Resolution.MissingSegments.Count
            For Index As Integer = 0 To Resolution.MissingSegments.Count - 1
                Dim CreationKey As String = CategoryKey(Resolution.Segments.Take(FirstMissing + Index + 1))
                Dim CategoryID As Long
                ' A segment created by an earlier row in this save is reused through the shared
                ' map, not created again.
                If Not created.TryGetValue(CreationKey, CategoryID) Then
                    ' الأب هو الفئة الموجودة أو آخر فئة أُنشئت في المسار.
                    Dim CategoryData As New VelratoItemCategoryLookup With {.CategoryID = 0, .CategoryName = Resolution.MissingSegments(Index),
                                                                         .ParentCategoryID = If(ParentID > 0, CType(ParentID, Long?), Nothing),
                                                                         .SortOrder = NextSortOrder(connection, transaction, ParentID), .IsActive = True}
                    ' SortOrder puts the new category after its existing siblings. With no anchor
                    ' the parent is Nothing, which makes a root category.
                    Dim Result As VelratoItemMasterSaveResult = VelratoItemMasterDataService.SaveCategoryWithinTransaction(CategoryData, connection, transaction, saveUser)
                    If Not Result.IsSuccess Then Throw New InvalidOperationException("تعذر إنشاء الفئة «" & Resolution.MissingSegments(Index) & "»: " & Result.Message)
                    CategoryID = Result.EntityID
                    created.Add(CreationKey, CategoryID)
                    ' Passed ByRef so Save can restore the counter when a row is rolled back.
                    createdCount += 1
                End If
                ParentID = CategoryID
            Next
        End If
        Return ParentID
    End Function

    ''' <summary>
    ''' Returns the next sort position among non-deleted siblings, with a parentID of zero or less
    ''' meaning root (NULL parent). Example: siblings with orders 1, 2 and 5 give 6, and no siblings
    ''' give 1.
    ''' </summary>
    Private Shared Function NextSortOrder(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, parentID As Long) As Integer
        Using Cmd As New SqlClient.SqlCommand("SELECT ISNULL(MAX(SortOrder),0)+1 FROM dbo.TblItemCategory WHERE Del=0 AND ((ParentCategoryID=@ParentID) OR (ParentCategoryID IS NULL AND @ParentID IS NULL))", connection, transaction)
            Cmd.Parameters.Add("@ParentID", SqlDbType.BigInt).Value = If(parentID > 0, CType(parentID, Object), DBNull.Value)
            Return Convert.ToInt32(Cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    ' مفتاح الفئة الجديدة يبدأ بـ "C|" كي لا يتصادم بمفاتيح المجموعات (G|) والتصنيفات (K|)
    Friend Shared Function CategoryKey(segments As IEnumerable(Of String)) As String
        ' The same key form is used by AddCategoryPreview and EnsureCategory, so the preview keys
        ' and the keys recomputed in Save can be compared directly.
        Return "C|" & SilaImportTextNormalizer.KeyOf(SilaImportTextNormalizer.JoinStoragePath(segments))
    End Function

    ''' <summary>
    ''' Seeds the map from values already in the preview, so a new path shared by several rows, or
    ''' one already previewed, becomes one entry listing all its row numbers.
    ''' </summary>
    Friend Shared Sub AddCategoryPreview(rows As IList(Of SilaImportRow), resolver As SilaItemCategoryPathResolver, preview As SilaImportLookupPreview)
        Dim ByKey As New Dictionary(Of String, SilaImportNewValue)(StringComparer.Ordinal)
        For Each Existing As SilaImportNewValue In preview.NewValues : ByKey(Existing.Key) = Existing : Next
        For Each Row As SilaImportRow In rows
            ' Rows with neither a code nor a path are left without a category and get no resolved
            ' IDs.
            If Row.GetText("CategoryPath") = "" AndAlso Row.GetText("CategoryCode") = "" Then Continue For
            Dim Resolution As SilaCategoryPathResolution = resolver.Resolve(Row.GetText("CategoryCode"), Row.GetText("CategoryPath"))
            If Resolution.ErrorMessage <> "" Then
                ' The error is attached to the code field when a code was given, otherwise to the
                ' path field.
                Row.AddError(If(Row.GetText("CategoryCode") <> "", "CategoryCode", "CategoryPath"), Resolution.ErrorMessage)
            ElseIf Not Resolution.NeedsCreation Then
                Row.ResolvedIds("CategoryID") = Resolution.CategoryID
            Else
                ' The anchor is the deepest existing ancestor. RowSeriesAllowsManual falls back to
                ' it for paths that do not exist yet.
                Row.ResolvedIds("CategoryAnchorID") = Resolution.AnchorCategoryID
                Dim FirstMissing As Integer = Resolution.Segments.Count - Resolution.MissingSegments.Count
                Dim PreviousKey As String = ""
                For Index As Integer = 0 To Resolution.MissingSegments.Count - 1
                    Dim PathSegments As List(Of String) = Resolution.Segments.Take(FirstMissing + Index + 1).ToList
                    Dim CreationKey As String = CategoryKey(PathSegments)
                    Dim Preview_Value As SilaImportNewValue = Nothing
                    If Not ByKey.TryGetValue(CreationKey, Preview_Value) Then
                        ' Entries are chained by ParentKey with Depth equal to the step. The first
                        ' missing segment shows the whole path and deeper ones only their own
                        ' name. Example: missing C and D under A\B show as "A\B\C" at depth 0 and
                        ' "D" at depth 1. Only the first step carries the similarity hint.
                        Preview_Value = New SilaImportNewValue With {.Kind = SilaImportNewValueKind.Category, .Key = CreationKey,
                                                                     .ParentKey = PreviousKey, .Depth = Index,
                                                                     .DisplayText = If(Index = 0, SilaImportTextNormalizer.JoinDisplayPath(PathSegments), Resolution.MissingSegments(Index)),
                                                                     .SimilarHint = If(Index = 0, Resolution.SimilarHint, "")}
                        ByKey.Add(CreationKey, Preview_Value) : preview.NewValues.Add(Preview_Value)
                    End If
                    ' A row number is listed at most once per value, even when the same row
                    ' reaches it twice.
                    If Not Preview_Value.RowNumbers.Contains(Row.RowNo) Then Preview_Value.RowNumbers.Add(Row.RowNo)
                    PreviousKey = CreationKey
                Next
                ' New paths are warnings, not errors, so such rows stay saveable once the user
                ' confirms the preview.
                Row.AddWarning("CategoryPath", "فئة جديدة ستُنشأ: " & SilaImportTextNormalizer.JoinDisplayPath(Resolution.MissingSegments))
                If Resolution.SimilarHint <> "" Then Row.AddWarning("", Resolution.SimilarHint)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Names are matched case-insensitively after cleaning, and inactive or deleted entries are
    ''' included so they can be reported. An active match must also be spelled exactly as stored.
    ''' Example: stored "Tools" and a sheet value "tools" gives an error asking for the stored
    ''' spelling.
    ''' </summary>
    Private Shared Sub AddDimensionPreview(rows As IList(Of SilaImportRow), connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, preview As SilaImportLookupPreview)
        Dim Groups As List(Of DimensionName) = LoadDimensionNames(connection, transaction, "SELECT FilterGroupID,NULL,GroupName,IsActive,Del FROM dbo.TblItemFilterGroup")
        Dim Classifications As List(Of DimensionName) = LoadDimensionNames(connection, transaction, "SELECT FilterClassificationID,FilterGroupID,ClassificationName,IsActive,Del FROM dbo.TblItemFilterClassification")
        Dim BySignature As New Dictionary(Of String, SilaImportNewValue)(StringComparer.Ordinal)
        For Each Row As SilaImportRow In rows
            Dim GroupName As String = Row.GetText("GroupName"), GroupID As Long = 0, ClassificationName As String = Row.GetText("ClassificationName")
            Dim GroupWillBeCreated As Boolean = False
            If GroupName <> "" Then
                Dim GroupHit As DimensionName = Groups.FirstOrDefault(Function(G) SameName(G.Name, GroupName))
                If GroupHit IsNot Nothing Then
                    If GroupHit.Deleted Then Row.AddError("GroupName", "المجموعة محذوفة.")
                    If Not GroupHit.Deleted AndAlso Not GroupHit.Active Then Row.AddError("GroupName", "المجموعة موقوفة.")
                    If Not GroupHit.Deleted AndAlso GroupHit.Active AndAlso Not String.Equals(GroupHit.Name, GroupName, StringComparison.Ordinal) Then
                        Row.AddError("GroupName", "اكتب اسم المجموعة كما هو مسجل: " & GroupHit.Name)
                    End If
                    ' The matched ID is kept even when an error was added, so the classification
                    ' lookup below still searches under that group.
                    GroupID = GroupHit.ID
                Else
                    GroupWillBeCreated = True
                    AddDimension(preview, BySignature, SilaImportNewValueKind.ItemGroup, "G|" & SilaImportTextNormalizer.KeyOf(GroupName), "", GroupName, Similar(Groups.Select(Function(G) G.Name), GroupName), Row)
                    Row.AddWarning("GroupName", "مجموعة جديدة ستُنشأ.")
                End If
            End If
            If ClassificationName <> "" Then
                ' The key includes the group's key, so the same classification name under two
                ' groups gives two distinct entries.
                Dim ClassificationKey As String = "K|" & SilaImportTextNormalizer.KeyOf(GroupName) & "|" & SilaImportTextNormalizer.KeyOf(ClassificationName)
                ' Under a group that will be created, the classification must be new as well. It
                ' is linked through ParentKey, and Continue skips the lookup.
                If GroupWillBeCreated Then
                    AddDimension(preview, BySignature, SilaImportNewValueKind.ItemClassification, ClassificationKey, "G|" & SilaImportTextNormalizer.KeyOf(GroupName), ClassificationName, "", Row)
                    Row.AddWarning("ClassificationName", "تصنيف جديد سيُنشأ.")
                    Continue For
                End If
                ' With no group name, GroupID stays 0. That matches classifications whose
                ' FilterGroupID is NULL, because LoadDimensionNames maps a NULL parent to 0.
                Dim Hit As DimensionName = Classifications.FirstOrDefault(Function(C) C.ParentID = GroupID AndAlso SameName(C.Name, ClassificationName))
                If Hit IsNot Nothing Then
                    If Hit.Deleted Then Row.AddError("ClassificationName", "التصنيف محذوف.")
                    If Not Hit.Deleted AndAlso Not Hit.Active Then Row.AddError("ClassificationName", "التصنيف موقوف.")
                    If Not Hit.Deleted AndAlso Hit.Active AndAlso Not String.Equals(Hit.Name, ClassificationName, StringComparison.Ordinal) Then
                        Row.AddError("ClassificationName", "اكتب اسم التصنيف كما هو مسجل: " & Hit.Name)
                    End If
                Else
                    ' The parent group already exists, so ParentKey is empty and the display text
                    ' shows "Group \ Classification" when a group was named.
                    AddDimension(preview, BySignature, SilaImportNewValueKind.ItemClassification, ClassificationKey,
                                 "", If(GroupName = "", ClassificationName, GroupName & " \ " & ClassificationName),
                                 Similar(Classifications.Where(Function(C) C.ParentID = GroupID).Select(Function(C) C.Name), ClassificationName), Row)
                    Row.AddWarning("ClassificationName", "تصنيف جديد سيُنشأ.")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The first call for a key fixes its display text and hint. Later calls only add their row
    ''' numbers.
    ''' </summary>
    Private Shared Sub AddDimension(preview As SilaImportLookupPreview, byKey As Dictionary(Of String, SilaImportNewValue), kind As SilaImportNewValueKind, key As String, parentKey As String, display As String, similar As String, row As SilaImportRow)
        Dim Preview_Value As SilaImportNewValue = Nothing
        If Not byKey.TryGetValue(key, Preview_Value) Then
            Preview_Value = New SilaImportNewValue With {.Kind = kind, .Key = key, .ParentKey = parentKey, .DisplayText = display, .SimilarHint = similar}
            byKey.Add(key, Preview_Value)
            preview.NewValues.Add(Preview_Value)
        End If
        If Not Preview_Value.RowNumbers.Contains(row.RowNo) Then Preview_Value.RowNumbers.Add(row.RowNo)
    End Sub

    ''' <summary>
    ''' Returns a hint for the first existing name whose SimilarityKey equals the target's, or an
    ''' empty string when none matches.
    ''' </summary>
    Private Shared Function Similar(existingNames As IEnumerable(Of String), name As String) As String
        Dim TargetKey As String = SilaImportTextNormalizer.SimilarityKey(name)
        For Each Existing As String In existingNames
            If SilaImportTextNormalizer.SimilarityKey(Existing) = TargetKey Then Return "قيمة مشابهة موجودة: " & Existing
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Case-insensitive comparison under the current culture, made after cleaning both sides.
    ''' </summary>
    Private Shared Function SameName(left As String, right As String) As Boolean
        Return String.Equals(SilaImportTextNormalizer.Clean(left), SilaImportTextNormalizer.Clean(right), StringComparison.CurrentCultureIgnoreCase)
    End Function

    ''' <summary>
    ''' The query must return columns in this order: ID, parent ID, name, active flag, deleted flag.
    ''' A NULL parent becomes 0, a NULL active flag counts as inactive, and a NULL Del counts as not
    ''' deleted.
    ''' </summary>
    Private Shared Function LoadDimensionNames(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, sql As String) As List(Of DimensionName)
        Dim Result As New List(Of DimensionName)()
        Using Cmd As New SqlClient.SqlCommand(sql, connection, transaction)
            Using Reader As SqlClient.SqlDataReader = Cmd.ExecuteReader()
                While Reader.Read()
                    Result.Add(New DimensionName With {.ID = Convert.ToInt64(Reader.GetValue(0), Globalization.CultureInfo.InvariantCulture),
                                                       .ParentID = If(Reader.IsDBNull(1), 0L, Convert.ToInt64(Reader.GetValue(1), Globalization.CultureInfo.InvariantCulture)),
                                                       .Name = Convert.ToString(Reader.GetValue(2), Globalization.CultureInfo.InvariantCulture),
                                                       .Active = Not Reader.IsDBNull(3) AndAlso Convert.ToBoolean(Reader.GetValue(3), Globalization.CultureInfo.InvariantCulture),
                                                       .Deleted = Not Reader.IsDBNull(4) AndAlso Convert.ToInt64(Reader.GetValue(4), Globalization.CultureInfo.InvariantCulture) <> 0L})
                End While
            End Using
        End Using
        Return Result
    End Function

    ''' <summary>
    ''' Each kind of lookup is a single batched query over all rows. Rows that already have errors
    ''' are not matched. The match order is ItemID, then code, then barcode, then name, and the
    ''' first hit wins.
    ''' </summary>
    Private Shared Sub MarkExistingItems(rows As IList(Of SilaImportRow), connection As SqlClient.SqlConnection, connectionString As String)
        Dim Lookup As New SilaImportItemLookup(connection, connectionString)
        Dim ByName As Dictionary(Of String, List(Of Long)) = Lookup.ByNames(rows.Select(Function(r) r.GetText("ItemName")))
        Dim ByBarcodeMap As Dictionary(Of String, List(Of Long)) = Lookup.ByBarcodes(rows.Select(Function(r) r.GetText("ItemBarcode")), False)
        Dim ByCodeMap As Dictionary(Of String, List(Of Long)) = Lookup.ByCodes(rows.Select(Function(r) r.GetText("ItemCode")))
        ' Only positive IDs are checked, so a blank or zero ItemID cell never matches.
        Dim ExistingIDs As HashSet(Of Long) = Lookup.ExistingIds(rows.Select(Function(r) r.GetLong("ItemID")).Where(Function(id) id > 0))
        For Each Row As SilaImportRow In rows
            If Row.HasErrors Then Continue For
            Dim MatchID As Long = 0, MatchBy As String = ""
            If Row.GetLong("ItemID") > 0 AndAlso ExistingIDs.Contains(Row.GetLong("ItemID")) Then
                MatchID = Row.GetLong("ItemID") : MatchBy = "رقم الصنف"
            ElseIf FirstId(ByCodeMap, Row.GetText("ItemCode"), MatchID) Then
                MatchBy = "كود الصنف"
            ElseIf FirstId(ByBarcodeMap, Row.GetText("ItemBarcode"), MatchID) Then
                MatchBy = "الباركود"
            ElseIf FirstId(ByName, Row.GetText("ItemName"), MatchID) Then
                MatchBy = "اسم الصنف"
            End If
            ' A name-only match on a row the user accepted becomes a warning, and the row is
            ' created as a new item.
            If MatchID > 0 AndAlso MatchBy = "اسم الصنف" AndAlso Row.Accepted Then
                ' المطابقة بالاسم وحده لا تعني أنه الصنف نفسه: صنفان مختلفان قد يحملان الاسم عينه.
                ' إن اختار المستخدم تجاوز التخطي فهو يريد إنشاء هذا السطر صنفاً جديداً.
                Row.AddWarning("ItemName", "يوجد صنف بالاسم نفسه (رقم " & MatchID.ToString(Globalization.CultureInfo.InvariantCulture) & ")؛ سيُنشأ صنف جديد بطلبك.")
            ElseIf MatchID > 0 Then
                ' وُجد صنف مطابقٌ → يعامل معاملة التخطي، مع ترك خيار تعديل الموجود
                Row.MarkSkipped("موجود مسبقاً (" & MatchBy & "، رقم " & MatchID.ToString(Globalization.CultureInfo.InvariantCulture) & ") – عند الحفظ تختار تعديله بالبيانات الجديدة أو تخطيه." & If(MatchBy = "اسم الصنف", " اضغط «✓ تجاوز» لإنشاء صنف آخر بالاسم نفسه.", ""))
                ' Only a name match can be overridden. A match by ID, code or barcode stays
                ' skipped, leaving only the choice to update the existing item.
                Row.SkipOverridable = (MatchBy = "اسم الصنف") ' تجاوز التخطي متاح للمطابقة بالاسم فقط
                ' Stored for IsUpdateRow and UpdateExistingItem.
                Row.ResolvedIds("ExistingItemID") = MatchID
            End If
        Next
    End Sub

    ''' <summary>
    ''' Looks up the key after KeyOf normalisation. When several items share the key, the first ID
    ''' in the list is used. A blank key never matches.
    ''' </summary>
    Private Shared Function FirstId(map As Dictionary(Of String, List(Of Long)), key As String, ByRef id As Long) As Boolean
        If key = "" Then Return False
        Dim Ids As List(Of Long) = Nothing
        If map.TryGetValue(SilaImportTextNormalizer.KeyOf(key), Ids) AndAlso Ids.Count > 0 Then
            id = Ids(0) : Return True
        End If
        Return False
    End Function

    ' الكود اليدوي ممكن فقط إن كان تسلسل فئة الصنف (أو التسلسل الافتراضي) يسمح به؛
    ' وإلا فيُولَّد الكود تلقائياً.
    Friend Shared Function RowSeriesAllowsManual(row As SilaImportRow, connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction) As Boolean
        ' For a path still to be created, the series is taken from the anchor category, the
        ' deepest existing ancestor. With no usable series ID, the lowest-numbered active default
        ' series is read.
        Dim CategoryID As Long = row.GetResolvedId("CategoryID")
        If CategoryID <= 0 Then CategoryID = row.GetResolvedId("CategoryAnchorID")
        Dim SeriesID As Long = VelratoItemMasterDataService.ResolveCategorySeriesID(connection, transaction, CategoryID)
        Dim Sql As String = If(SeriesID > 0, "SELECT TOP(1) AllowManual FROM dbo.TblItemCodeSeries WHERE SeriesID=@ID AND IsActive=1 AND Del=0", "SELECT TOP(1) AllowManual FROM dbo.TblItemCodeSeries WHERE IsDefault=1 AND IsActive=1 AND Del=0 ORDER BY SeriesID")
        Using SeriesCommand As New SqlClient.SqlCommand(Sql, connection, transaction)
            SeriesCommand.Parameters.Add("@ID", System.Data.SqlDbType.BigInt).Value = SeriesID
            Dim Raw As Object = SeriesCommand.ExecuteScalar()
            ' No series row, or a NULL flag, means manual codes are not allowed.
            Return Raw IsNot Nothing AndAlso Raw IsNot DBNull.Value AndAlso Convert.ToBoolean(Raw, Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' One group or classification row as read by LoadDimensionNames. ParentID is 0 for groups and
    ''' for classifications with no group.
    ''' </summary>
    Private NotInheritable Class DimensionName
        Public Property ID As Long
        Public Property ParentID As Long
        Public Property Name As String = ""
        Public Property Active As Boolean
        Public Property Deleted As Boolean
    End Class
End Class
