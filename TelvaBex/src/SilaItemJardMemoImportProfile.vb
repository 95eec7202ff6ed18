' Validates Excel rows for an inventory count memo, resolves them against the database, and writes
' them as memo lines to the currently open draft session. ValidateRow runs per-row checks on the
' cell values. ResolveLookups then opens one connection and splits error-free rows into existing
' items and new-item candidates. It checks existing items for service type, store membership,
' sheet category, unit, expiry, duplicates and earlier counts, adding errors or warnings. Save
' requires preview confirmation and a session, creates new item cards first, then hands all lines
' to SilaItemJardMemoService.SaveLinesBatch. The helper queries bind item ids through
' AddIdParameters in chunks of 400.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading.Tasks

''' <summary>
''' ملف Excel لمذكرة الجرد. لا يوجد عمود رصيد في الجرد، أما كمية الجرد فهي الفعلية التي
''' يدخلها العميل.
''' </summary>
Public NotInheritable Class SilaItemJardMemoImportProfile
    Inherits SilaImportProfile

    ''' <summary>
    ''' ValidateRow, ResolveLookups and Save read these field names through row.GetText, GetDecimal,
    ''' GetDate and HasValue, so renaming a field here breaks those reads. PhysicalQty is the only
    ''' column built with True as its fourth argument, and the only one with SummarySum.
    ''' </summary>
    Private Shared ReadOnly BaseColumnList As IList(Of VelratoImportColumnDefinition) =
        New List(Of VelratoImportColumnDefinition) From {
            New VelratoImportColumnDefinition("ItemCode", "كود الصنف", SilaImportColumnType.Text,
                False, "رمز الصنف", "Item Code"),
            New VelratoImportColumnDefinition("ItemID", "رقم الصنف", SilaImportColumnType.Integer,
                False, "ItemID") With {.Width = 90},
            New VelratoImportColumnDefinition("ItemBarcode", "الباركود", SilaImportColumnType.Text,
                False, "رقم الباركود", "باركود", "Barcode"),
            New VelratoImportColumnDefinition("ItemName", "اسم الصنف", SilaImportColumnType.Text,
                False, "اسم المادة", "الصنف", "Item Name") With {.Width = 220, .FirstLineOnly = True},
            New VelratoImportColumnDefinition("UnitName", "الوحدة", SilaImportColumnType.Text,
                False, "اسم الوحدة", "DefultUnity"),
            New VelratoImportColumnDefinition("PhysicalQty", "الجرد", SilaImportColumnType.Decimal,
                True, "الكمية الفعلية", "كمية الجرد", "الكمية", "ItemJardKmia", "PhysicalKmia") _
                With {.SummarySum = True},
            New VelratoImportColumnDefinition("SlahiaDate", "تاريخ الصلاحية", SilaImportColumnType.Date,
                False, "الصلاحية", "Expiry"),
            New VelratoImportColumnDefinition("ItemCost", "سعر التكلفة", SilaImportColumnType.Decimal,
                False, "التكلفة", "Cost"),
            New VelratoImportColumnDefinition("Note", "ملاحظات", SilaImportColumnType.Text,
                False, "ملاحظة"),
            New VelratoImportColumnDefinition("CategoryPath", "الفئة", SilaImportColumnType.Text,
                False, "مسار الفئة", "المسار الكامل للفئة", "اسم الفئة", "Category", "Category Path", "Category Name", "CategoryName") _
                With {.Width = 180}
        }

    ''' <summary>
    ''' Shared field initializers run in declaration order, so BaseColumnList must stay declared
    ''' above this line, or BuildColumns would copy Nothing.
    ''' </summary>
    Private Shared ReadOnly ColumnList As IList(Of VelratoImportColumnDefinition) = BuildColumns()

    ''' <summary>
    ''' The final list is the base columns, then the item-data columns from
    ''' SilaImportNewItemSupport, then an ignored balance column. The base field names are passed to
    ''' ItemDataColumns. The ignored column lets a sheet carry a balance column without its values
    ''' being used, matching the class summary.
    ''' </summary>
    Private Shared Function BuildColumns() As IList(Of VelratoImportColumnDefinition)
        Dim result As New List(Of VelratoImportColumnDefinition)(BaseColumnList)
        result.AddRange(SilaImportNewItemSupport.ItemDataColumns("بيانات الصنف",
                                           BaseColumnList.Select(Function(column) column.FieldName)))
        result.Add(VelratoImportColumnDefinition.IgnoredColumn("ItemMelsavel", "الرصيد"))
        Return result
    End Function

    Public Overrides ReadOnly Property Key As String
        Get
            Return "ItemJardMemo"
        End Get
    End Property

    Public Overrides ReadOnly Property Title As String
        Get
            Return "مذكرة الجرد"
        End Get
    End Property

    Public Overrides ReadOnly Property Columns As IList(Of VelratoImportColumnDefinition)
        Get
            Return ColumnList
        End Get
    End Property

    ''' <summary>
    ''' Blank cells pass the sign checks because HasValue guards each one. GetDecimal's default of 0
    ''' only applies to values that are present but unreadable.
    ''' </summary>
    Public Overrides Sub ValidateRow(row As SilaImportRow, context As VelratoImportHostContext)
        MyBase.ValidateRow(row, context)

        If row.HasValue("PhysicalQty") AndAlso row.GetDecimal("PhysicalQty", 0D) < 0 Then
            row.AddError("PhysicalQty", "كمية الجرد الفعلية لا يمكن أن تكون سالبة.")
        End If

        If row.HasValue("ItemCost") AndAlso row.GetDecimal("ItemCost", 0D) < 0 Then
            row.AddError("ItemCost", "تكلفة الصنف لا يمكن أن تكون سالبة.")
        End If

        ' A row must name its item in at least one of four ways; the error is attached to the
        ' ItemName cell whichever way was missing.
        If Not row.HasValue("ItemCode") AndAlso Not row.HasValue("ItemID") AndAlso
           Not row.HasValue("ItemBarcode") AndAlso Not row.HasValue("ItemName") Then
            row.AddError("ItemName", "حدد الصنف بالكود أو الرقم أو الباركود أو الاسم.")
        End If
    End Sub

    Public Overrides Function ResolveLookups(rows As IList(Of SilaImportRow),
                                             context As VelratoImportHostContext) As SilaImportLookupPreview

        Dim preview As New SilaImportLookupPreview()

        Using connection As New SqlConnection(context.ConnectionString)
            connection.Open()

            Dim itemLookup As New SilaImportItemLookup(connection, context.ConnectionString)
            ' Rows that already failed ValidateRow get no lookups at all, so they never become
            ' new-item candidates or receive ItemID.
            Dim candidates = rows.Where(Function(r) Not r.HasErrors).ToList()
            ' Each index is built once for all candidates in bulk rather than querying per row;
            ' ResolveRow then combines them for each row.
            Dim codeIndex = itemLookup.ByCodes(candidates.Select(Function(r) r.GetText("ItemCode")))
            Dim idItems = itemLookup.ExistingIds(candidates.Select(Function(r) r.GetLong("ItemID")).
                                                    Where(Function(id) id > 0))
            Dim barcodeIndex = itemLookup.ByBarcodes(candidates.Select(Function(r) r.GetText("ItemBarcode")), True)
            Dim nameIndex = itemLookup.ByNames(candidates.Select(Function(r) r.GetText("ItemName")))
            Dim newItemCandidates As New List(Of SilaImportRow)()
            For Each row In candidates
                ' A positive id means an existing item was matched. A row with no match and no
                ' error is queued as a possible new card, while a row that ResolveRow marked with
                ' an error is dropped here.
                Dim itemId = SilaImportItemLookup.ResolveRow(row, codeIndex, idItems, barcodeIndex, nameIndex, False, Nothing)
                If itemId > 0 Then
                    row.ResolvedIds("ItemID") = itemId
                ElseIf Not row.HasErrors Then
                    newItemCandidates.Add(row)
                End If
            Next

            ' The same NewItemPolicy is built again in Save, so preview and save apply identical
            ' settings for the same context.
            SilaImportNewItemSupport.AddNewItemPreview(newItemCandidates, connection, context, preview,
                                                       NewItemPolicy(connection, context))

            ' Only rows the preview accepted as new cards get the zero-cost warning. A blank cost
            ' reads as 0 here, so a missing cost warns too.
            For Each row In newItemCandidates.Where(Function(r) r.GetResolvedId("NewItem") = 1L AndAlso Not r.HasErrors)
                If row.GetDecimal("ItemCost", 0D) = 0D Then
                    row.AddWarning("ItemCost",
                        "تكلفة الصنف صفر، لذلك ستكون قيمة أي فرق جرد لهذا السطر صفراً.")
                End If
            Next

            ' Distinct ids mean an item repeated on several rows (for example with different
            ' expiries) is loaded and queried once.
            Dim existingItems = candidates.Where(Function(r) r.GetResolvedId("ItemID") > 0).ToList()
            Dim itemIds = existingItems.Select(Function(r) r.GetResolvedId("ItemID")).
                             Distinct().ToList()
            Dim itemInfo = itemLookup.LoadItems(itemIds)
            Dim unitsByItem = itemLookup.LoadUnits(itemIds)
            ' Store membership, service flags and earlier counts are all fetched as sets before
            ' the loop, so the loop itself runs only the category check per row.
            Dim storeItems = ItemsInStore(connection, context.StoreID, itemIds)
            Dim servicesList = ServiceItems(connection, itemIds)
            Dim alreadyCounted = CountedItems(connection, context.SessionID, itemIds)
            ' The key is the item plus expiry (see below), and the value is the row number of the
            ' first row that used that key.
            Dim seenRows As New Dictionary(Of String, Integer)(StringComparer.Ordinal)

            For Each row In existingItems
                Dim itemId = row.GetResolvedId("ItemID")
                Dim info As SilaImportItemInfo = Nothing
                itemInfo.TryGetValue(itemId, info)

                ' The service, store and category checks each end the row with Continue For. A row
                ' therefore reports only the first of these failures, and skips the unit, expiry,
                ' duplicate and cost checks.
                If servicesList.Contains(itemId) Then
                    row.AddError("ItemName", "الخدمات لا تدخل في الجرد.")
                    Continue For
                End If

                If Not storeItems.Contains(itemId) Then
                    row.AddError("ItemName", "الصنف غير معرف في مخزن المذكرة.")
                    Continue For
                End If

                ' تحقق قبل الحفظ أن فئة الصنف مسموحة في الوضع الحالي (مسموحة / غير مسموحة).
                If Not VelratoItemCategorySheetService.IsItemAllowed(connection, Nothing, context.DocumentType_Sheet, itemId) Then
                    row.AddError("ItemName", "الصنف غير مسموح ضمن فئات أصناف دفتر مذكرة الجرد الحالي.")
                    Continue For
                End If

                Dim itemUnits As List(Of SilaImportUnitInfo) = Nothing
                unitsByItem.TryGetValue(itemId, itemUnits)
                ' When no unit resolves, UnitID is simply not set on the row; no error is raised
                ' here.
                Dim unit = SilaImportItemLookup.ResolveUnit(row, itemUnits)
                If unit IsNot Nothing Then row.ResolvedIds("UnitID") = unit.UnitID

                ' For an existing item the item-data columns are ignored, and this warning tells
                ' the user so instead of failing the row.
                If SilaImportNewItemSupport.HasItemData(row, ColumnList) Then
                    row.AddWarning("", "الصنف موجود؛ " &
                        "أعمدة «بيانات الصنف» لا تُستعمل ولا تعدّل بطاقته.")
                End If

                Dim slahia = row.GetDate("SlahiaDate")
                ' Expiry is demanded only when the item card tracks it and the counted quantity is
                ' nonzero, so a zero count may omit the date. If info is Nothing the check is
                ' skipped.
                If info IsNot Nothing AndAlso info.HasSlahia AndAlso slahia Is Nothing AndAlso
                   row.GetDecimal("PhysicalQty", 0D) <> 0D Then
                    row.AddError("SlahiaDate", "الصنف مربوط بالصلاحية؛ يجب تحديد تاريخ الصلاحية.")
                End If

                ' Example: item 57 with no expiry gives "57|", and with an expiry gives "57|"
                ' followed by its yyyyMMdd digits. CountedItems builds the same format, so the two
                ' must stay identical.
                Dim rowKey = itemId.ToString(CultureInfo.InvariantCulture) & "|" &
                             If(slahia Is Nothing, "", slahia.Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
                Dim previousRow As Integer
                ' Only the later duplicate is flagged, naming the first row's number. The same
                ' item with a different expiry is a different key and is allowed.
                If seenRows.TryGetValue(rowKey, previousRow) Then
                    row.AddError("ItemName", "الصنف مكرر بنفس الصلاحية مع السطر " & previousRow.ToString(CultureInfo.InvariantCulture) & ".")
                Else
                    seenRows.Add(rowKey, row.RowNo)
                End If

                If alreadyCounted.Contains(rowKey) Then
                    row.AddWarning("", "الصنف مجرود في المذكرة؛ سيتم تحديث سطره بالكمية الجديدة.")
                End If

                ' The file's cost wins when present, otherwise the card's cost, otherwise 0. For
                ' example, a blank cell with a card cost of 12.5 gives 12.5 and no warning, while
                ' an explicit 0 in the file warns even if the card has a cost.
                Dim itemCost = If(row.HasValue("ItemCost"), row.GetDecimal("ItemCost", 0D),
                                  If(info Is Nothing, 0D, info.ItemCost))
                If itemCost = 0D Then
                    row.AddWarning("ItemCost",
                        "تكلفة الصنف صفر، لذلك ستكون قيمة أي فرق جرد لهذا السطر صفراً.")
                End If
            Next
        End Using

        Return preview
    End Function

    ''' <summary>
    ''' Combines context permissions, the sheet filter flag and fixed settings for this memo type:
    ''' no repeated item, repeats distinguished by expiry, services rejected.
    ''' </summary>
    Private Shared Function NewItemPolicy(connection As SqlConnection,
                                          context As VelratoImportHostContext) As SilaImportNewItemPolicy
        Return New SilaImportNewItemPolicy() With {
            .CanCreateItems = context.CanCreateItems,
            .SheetScopeFiltered = SheetFiltered(connection, context.DocumentType_Sheet),
            .SheetID = context.DocumentType_Sheet,
            .FormType = 24L,
            .CostField = "ItemCost",
            .QuantityField = "PhysicalQty",
            .AllowRepeatItem = False,
            .RepeatByExpiry = True,
            .RejectServices = True,
            .ExpiryRule = 2,
            .StoreIDForZeroRow = context.StoreID
        }
    End Function

    ''' <summary>
    ''' A sheet id of zero or less means no filter and skips the query. Otherwise the sheet counts
    ''' as filtered when its AllowFatoraItemGroupSheet is 1, with NULL treated as 0.
    ''' </summary>
    Private Shared Function SheetFiltered(connection As SqlConnection, sheetID As Long) As Boolean
        If sheetID <= 0 Then Return False
        Using command As New SqlCommand(
            "SELECT COUNT(*) FROM dbo.TblSheet " &
            "WHERE SheetID=@Sheet AND ISNULL(AllowFatoraItemGroupSheet,0)=1", connection)
            command.Parameters.Add("@Sheet", SqlDbType.BigInt).Value = sheetID
            Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture) > 0L
        End Using
    End Function

    Public Overrides Function SaveAsync(request As SilaImportSaveRequest) As Task(Of SilaImportSaveResult)
        ' Save runs on a thread-pool thread and opens its own connections, so it shares no
        ' connection with ResolveLookups.
        Return Task.Run(Function() Save(request))
    End Function

    ' ⚠️ لا يُستدعى هذا الدخول المباشر إلا بعد المرور بشاشة «معاينة صفّيّة» قابلة للتنقّل
    ' (انظر SilaImportProfile.RequirePreviewConfirmation). لا تنسخ هذا
    ' النمط إلى شاشة استيراد جديدة.
    Private Function Save(request As SilaImportSaveRequest) As SilaImportSaveResult
        ' A non-Nothing result means the preview was not confirmed, and it is returned unchanged
        ' before anything is written.
        Dim confirmation = RequirePreviewConfirmation(request)
        If confirmation IsNot Nothing Then Return confirmation

        ' Every line is saved into this session id, so there must be an open draft.
        If request.Context.SessionID <= 0 Then
            Return SilaImportSaveResult.Fail("افتح أو أنشئ مسودة جرد أولاً.")
        End If

        ' Rows with error status are left out of this save without a message; only valid and
        ' warning rows become lines.
        Dim allRowsToSave = request.Rows.
                            Where(Function(r) r.Status = SilaImportRowStatus.Valid OrElse
                                               r.Status = SilaImportRowStatus.Warning).
                            ToList()

        ' إنشاء البطاقات الجديدة قبل حفظ المذكرة.
        Dim newItemRows = allRowsToSave.
                          Where(Function(r) r.GetResolvedId("NewItem") = 1L).
                          ToList()
        Dim newItemsSaved = 0
        ' Cards are created before the lines are built, so each line takes whatever ItemID its row
        ' holds after creation.
        If newItemRows.Count > 0 Then
            If Not request.Context.CanCreateItems Then
                Return SilaImportSaveResult.Fail("لا تملك صلاحية إنشاء بطاقة صنف.")
            End If
            Dim policy As SilaImportNewItemPolicy
            ' A short-lived connection is used only to compute the policy and is closed before
            ' CreateNewItems runs.
            Using policyConnection As New SqlConnection(request.Context.ConnectionString)
                policyConnection.Open()
                policy = NewItemPolicy(policyConnection, request.Context)
            End Using
            Dim newItemResult = SilaImportNewItemSupport.CreateNewItems(
                newItemRows, request, policy, False)
            ' If card creation fails, Save returns before any memo line is written.
            If Not newItemResult.Succeeded Then Return newItemResult
            newItemsSaved = newItemResult.SavedCount
        End If

        Dim newItemsPrefix = If(newItemsSaved > 0,
                                "أُنشئ " & newItemsSaved.ToString(CultureInfo.InvariantCulture) & " صنف جديد. ", "")

        ' Expiry is passed as yyyy-MM-dd text, or an empty string when absent. ItemCost stays
        ' Nothing for a blank cell, so it remains distinct from an explicit zero.
        Dim lines As New List(Of SilaItemJardMemoImportLine)()
        For Each row In allRowsToSave
            lines.Add(New SilaItemJardMemoImportLine() With {
                .RowNumber = row.RowNo,
                .ItemID = row.GetResolvedId("ItemID"),
                .UnitID = row.GetResolvedId("UnitID"),
                .PhysicalQty = row.GetDecimal("PhysicalQty", 0D),
                .SlahiaDateText = If(row.GetDate("SlahiaDate") Is Nothing,
                    "", row.GetDate("SlahiaDate").Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)),
                .ItemCost = If(row.HasValue("ItemCost"),
                               CType(row.GetDecimal("ItemCost", 0D), Decimal?), Nothing),
                .Note = row.GetText("Note")
            })
        Next

        ' Cancellation is checked only at this point. Any cards created above are kept, and the
        ' message says so.
        If request.Cancellation.IsCancellationRequested Then
            ' أُوقفت العملية: لا تُكتب أي سطور جرد على الإطلاق.
            Return SilaImportSaveResult.Fail(
                newItemsPrefix & If(newItemsSaved > 0, "بطاقاتها محفوظة. ", "") &
                "أُوقف الحفظ بطلبك — لم يحفظ أي سطر في المذكرة.")
        End If

        ' SaveLinesBatch حفظ «ذري»: إذا فشل أي سطر لا تُحفظ أي سطور أصلاً.
        Try
            SilaItemJardMemoService.SaveLinesBatch(request.Context.SessionID, lines, "Excel",
                                                   request.Progress)
        Catch ex As Exception
            ' Because the batch save is all-or-nothing, the failure message states that no line
            ' was saved, while still reporting any cards already created.
            Return SilaImportSaveResult.Fail(
                newItemsPrefix & If(newItemsSaved > 0, "بطاقاتها محفوظة. ", "") &
                ex.Message & " — لم يحفظ أي سطر في المذكرة.")
        End Try

        ' SavedCount is every row passed to the batch; CreatedValueCount is only the new cards.
        Dim result = New SilaImportSaveResult() With {
            .Succeeded = True,
            .SavedCount = allRowsToSave.Count,
            .CreatedValueCount = newItemsSaved,
            .Message = newItemsPrefix & "تمت إضافة " & allRowsToSave.Count.ToString(CultureInfo.InvariantCulture) & " سطر إلى مذكرة الجرد."
        }
        ' Each submitted row is reported as Saved, keyed by its ClientKey, with its item id as the
        ' entity.
        For Each row In allRowsToSave
            result.RowResults.Add(New SilaImportRowResult() With {
                .ClientKey = row.ClientKey,
                .Status = SilaImportRowStatus.Saved,
                .EntityID = row.GetResolvedId("ItemID")
            })
        Next
        Return result
    End Function
    ''' <summary>
    ''' Returns the subset of ids that have a TblStoreItem row for the memo's store.
    ''' </summary>
    Private Shared Function ItemsInStore(connection As SqlConnection,
                                         storeID As Long,
                                         itemIds As IList(Of Long)) As HashSet(Of Long)

        Return QueryIds(connection,
                        "SELECT DISTINCT ItemID " &
                        "FROM dbo.TblStoreItem " &
                        "WHERE StoreID=@Owner AND ItemID IN ({0})",
                        storeID,
                        itemIds)
    End Function

    Private Shared Function ServiceItems(connection As SqlConnection,
                                         itemIds As IList(Of Long)) As HashSet(Of Long)

        Return QueryIds(connection,
                        "SELECT ItemID " &
                        "FROM dbo.TblItem " &
                        "WHERE ISNULL(ItemType,0)=1 " &
                        "AND @Owner=@Owner " &
                        "AND ItemID IN ({0})",
                        0L,
                        itemIds)
    End Function

    ''' <summary>
    ''' Returns item|expiry keys already in the session, excluding lines with Del = 1 (NULL counts
    ''' as not deleted). A missing session or no ids returns an empty set without a query.
    ''' </summary>
    Private Shared Function CountedItems(connection As SqlConnection,
                                         sessionID As Long,
                                         itemIds As IList(Of Long)) As HashSet(Of String)

        Dim result As New HashSet(Of String)(StringComparer.Ordinal)
        If sessionID <= 0 OrElse itemIds.Count = 0 Then Return result

        ' Ids are sent 400 at a time, keeping each command well under SQL Server's 2100-parameter
        ' limit. For example, 950 ids run at index 0, 400 and 800 as chunks of 400, 400 and 150.
        For index = 0 To itemIds.Count - 1 Step 400
            Using command As New SqlCommand()
                command.Connection = connection
                command.Parameters.Add("@Owner", SqlDbType.BigInt).Value = sessionID
                command.CommandText =
                    "SELECT ItemID,SlahiaDate FROM dbo.TblItemJardMemoLine " &
                    "WHERE SessionID=@Owner AND ISNULL(Del,0)<>1 AND ItemID IN (" &
                    AddIdParameters(command, itemIds.Skip(index).Take(400)) & ")"
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        ' A NULL expiry becomes an empty suffix, producing the same "57|" form
                        ' that ResolveLookups builds for rows without a date.
                        Dim expiry = If(reader.IsDBNull(1), "",
                                        Convert.ToDateTime(reader.GetValue(1),
                                        CultureInfo.InvariantCulture).ToString("yyyyMMdd",
                                        CultureInfo.InvariantCulture))
                        result.Add(Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture).
                                   ToString(CultureInfo.InvariantCulture) & "|" & expiry)
                    End While
                End Using
            End Using
        Next

        Return result
    End Function

    Private Shared Function QueryIds(connection As SqlConnection,
                                     sqlTemplate As String,
                                     owner As Long,
                                     itemIds As IList(Of Long)) As HashSet(Of Long)

        Dim result As New HashSet(Of Long)()

        For index = 0 To itemIds.Count - 1 Step 400
            Using command As New SqlCommand()
                command.Connection = connection
                command.Parameters.Add("@Owner", SqlDbType.BigInt).Value = owner
                command.CommandText =
                    String.Format(CultureInfo.InvariantCulture,
                                  sqlTemplate,
                                  AddIdParameters(command,
                                                  itemIds.Skip(index).Take(400)))

                Using reader = command.ExecuteReader()
                    While reader.Read()
                        result.Add(Convert.ToInt64(reader.GetValue(0),
                                                  CultureInfo.InvariantCulture))
                    End While
                End Using
            End Using
        Next

        Return result
    End Function
    Private Shared Function AddIdParameters(command As SqlCommand,
                                            ids As IEnumerable(Of Long)) As String
        Dim names As New List(Of String)()
        For Each id In ids
            Dim name = "@i" & names.Count.ToString(CultureInfo.InvariantCulture)
            command.Parameters.Add(name, SqlDbType.BigInt).Value = id
            names.Add(name)
        Next
        Return String.Join(",", names.ToArray())
    End Function


End Class
