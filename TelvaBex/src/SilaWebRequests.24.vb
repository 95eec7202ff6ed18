' Handles web requests that set up a branch, save a branch card, update an item card, and read or
' record shift state, all against a caller-supplied SqlConnection and SqlTransaction. Each request
' handler limits the JSON body to known keys, checks permissions and feature switches, then
' validates and resolves the input. It then hands persistence to a service and returns an Outcome
' carrying a result code, result JSON and Arabic history text. Bad input is reported by throwing
' SilaWebRejection with a code and the offending field, and selected service exceptions are mapped
' to such rejections. Edits lock the target row with UPDLOCK and HOLDLOCK and compare a client
' edit stamp, and MarkShiftAction writes on its own connection outside the caller's transaction.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Builds a setup plan for one branch from SilaBranchSetupService.Propose and lets the client
    ''' adjust only the parts that do not exist yet. It then runs the plan inside a shift-user scope
    ''' and reports what was created. An InvalidOperationException from either Propose or Execute
    ''' becomes WEB_BRANCH_SETUP_REFUSED on branch_id, and any other exception propagates unchanged.
    ''' </summary>
    Private Shared Function ExecuteBranchSetup(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome
        ' The second argument is a path prefix: the top level passes "", while the array entries
        ' below pass "books." and "groups.".
        Allow(body, "", "version", "client_time", "branch_id", "cost_center_name", "store_name", "books", "groups")
        DemandBranchSetup(c, tx, user)

        Dim branchId = Id(body, "branch_id", "branch_id", True)
        Dim plan As SilaBranchSetupService.SetupPlan
        Try
            plan = SilaBranchSetupService.Propose(user.ConnectionString, branchId)
        Catch ex As InvalidOperationException
            Throw New SilaWebRejection("WEB_BRANCH_SETUP_REFUSED", "branch_id")
        End Try

        ' A name is applied only when the plan has no existing cost center or store (ID <= 0), so
        ' an existing one is never renamed here and a supplied name is ignored.
        If plan.CostCenterID <= 0 AndAlso Supplied(body, "cost_center_name") Then
            plan.CostCenterName = Text(body, "cost_center_name", ImportMaxColumns, "cost_center_name")
        End If
        If plan.StoreID <= 0 AndAlso Supplied(body, "store_name") Then
            plan.StoreName = Text(body, "store_name", ImportMaxColumns, "store_name")
        End If

        ' If "books" is missing or not an array, TryCast yields Nothing and every proposed book
        ' keeps its defaults. One non-object entry rejects the whole request.
        Dim bookList = TryCast(body("books"), JArray)
        If bookList IsNot Nothing Then
            For Each token In bookList
                Dim item = TryCast(token, JObject)
                If item Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "books")
                Allow(item, "books.", "document_type", "include", "name", "prefix")
                Dim kind = Id(item, "document_type", "books.document_type", True)
                ' Entries are matched by document_type. Unknown types and books the plan marks as
                ' existing are skipped without error, so only books the plan would create can be
                ' changed.
                Dim book = plan.Books.FirstOrDefault(Function(row) row.DocumentType = kind)
                If book Is Nothing OrElse book.Exists Then Continue For
                If Supplied(item, "include") Then book.Include = Bool(item, "include", "books.include")
                If Supplied(item, "name") Then
                    Dim name = Text(item, "name", 190, "books.name")
                    ' An empty name keeps the proposed name, while a supplied prefix is applied
                    ' even when it is empty.
                    If name <> "" Then book.Name = name
                End If
                If Supplied(item, "prefix") Then book.Prefix = Text(item, "prefix", 20, "books.prefix")
            Next
        End If

        Dim groupList = TryCast(body("groups"), JArray)
        If groupList IsNot Nothing Then
            ' Groups follow the same pattern, matched on source_group_no. They have no Exists
            ' test, so any group in the plan can be included, excluded or renamed.
            For Each token In groupList
                Dim item = TryCast(token, JObject)
                If item Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "groups")
                Allow(item, "groups.", "source_group_no", "include", "new_name")
                Dim source = Id(item, "source_group_no", "groups.source_group_no", True)
                Dim group = plan.Groups.FirstOrDefault(Function(row) row.SourceGroupNo = source)
                If group Is Nothing Then Continue For
                If Supplied(item, "include") Then group.Include = Bool(item, "include", "groups.include")
                If Supplied(item, "new_name") Then
                    Dim name = Text(item, "new_name", ImportMaxColumns, "groups.new_name")
                    If name <> "" Then group.NewName = name
                End If
            Next
        End If

        ' Clearing the proposed users means Execute is handed a plan with an empty user list,
        ' whatever Propose suggested.
        plan.Users.Clear()
        Dim result As SilaBranchSetupService.SetupResult
        ' Execute receives the connection string and the acting user number, not c and tx, and the
        ' call runs inside the scope returned by BeginShiftUserScope.
        Using BeginShiftUserScope(c, tx, user.ConnectionString, user)
            Try
                result = SilaBranchSetupService.Execute(user.ConnectionString, plan, user.UserNo)
            Catch ex As InvalidOperationException
                Throw New SilaWebRejection("WEB_BRANCH_SETUP_REFUSED", "branch_id")
            End Try
        End Using

        ' The result JSON lists the IDs and created flags for the cost center and store, plus the
        ' created books, created groups and problems as arrays.
        Dim data = New JObject From {
            {"cost_center_id", result.CostCenterID},
            {"cost_center_created", result.CostCenterCreated},
            {"store_id", result.StoreID},
            {"store_created", result.StoreCreated},
            {"books_created", New JArray(result.BooksCreated)},
            {"groups_created", New JArray(result.GroupsCreated)},
            {"problems", New JArray(result.Problems)}
        }

        ' DocumentID is the requested branch ID and DocumentNo the plan's branch number. The
        ' history counts are formatted with the invariant culture, so they never get
        ' culture-specific digits.
        Return New Outcome With {
            .State = "done",
            .SheetID = 0,
            .DocumentID = branchId,
            .DocumentNo = plan.BranchNo,
            .Posted = True,
            .ResultCode = "branch.setup.done",
            .ResultJson = data.ToString(Formatting.None),
            .HistoryText = "تهيئة الفرع",
            .HistoryWasf = "تهيئة الفرع [ " & plan.BranchName & " ] من سيلا ويب: " &
                result.BooksCreated.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " دفتر، " &
                result.GroupsCreated.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " دور"
        }
    End Function

    ''' <summary>
    ''' Creates a branch when update is False, or edits one when True. The update path additionally
    ''' accepts branch_id and edit_stamp, and starts from the stored row so unsupplied fields keep
    ''' their current values.
    ''' </summary>
    Private Shared Function SaveBranchCard(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, update As Boolean) As Outcome
        Allow(body, "", If(update,
            BranchCardFields.Concat(New String() {"branch_id", "edit_stamp"}).ToArray(),
            BranchCardFields))
        ' Checks run in order: the branches.card.access permission, the branches feature switch,
        ' then the presence of dbo.TblBranch.
        Demand(user, "branches.card.access", "kind")
        If Not user.Dims.BranchesOn Then Throw New SilaWebRejection("WEB_BRANCHES_OFF", "kind")
        If Not ObjectExists(c, tx, "dbo.TblBranch") Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")

        Dim record As New VelratoBranchRecord()
        If update Then
            RequireRecordEdit(c, tx, user, "branch_id")
            record.BranchID = Id(body, "branch_id", "branch_id", True)
            ' UPDLOCK with HOLDLOCK keeps the branch row locked until the caller's transaction
            ' ends. Exactly one non-deleted row must match, otherwise the request fails with
            ' WEB_BRANCH_UNAVAILABLE.
            Dim rows = VelratoStoreRepository.Table(c, tx,
                "SELECT b.* FROM dbo.TblBranch b WITH(UPDLOCK,HOLDLOCK) WHERE b.BranchID=@b AND b.Del=0",
                "@b", record.BranchID)
            If rows.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_BRANCH_UNAVAILABLE", "branch_id")
            Dim row = rows.Rows(0)
            ' Optimistic concurrency: the client's stamp must equal, ignoring case, the one from
            ' v1_core_branch_stamp. An empty stamp is rejected too.
            Dim stamp = Text(body, "edit_stamp", 80, "edit_stamp")
            If stamp = "" OrElse Not String.Equals(stamp, Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
                "SELECT Stamp FROM sila_web.v1_core_branch_stamp(@b)", "@b", record.BranchID),
                Globalization.CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase) Then
                Throw New SilaWebRejection("WEB_RECORD_CHANGED", "edit_stamp")
            End If

            ' Stored values are copied into the record so an update changes only the keys the body
            ' supplies.
            record.BranchNo = TextOf(row, "BranchNo")
            record.BranchName = TextOf(row, "BranchName")
            record.BranchAddress = TextOf(row, "BranchAddress")
            record.BranchPhone = TextOf(row, "BranchPhone")
            record.BranchLogoPath = TextOf(row, "BranchLogoPath")
            record.DefaultStoreID = Convert.ToInt64(NumberOf(row, "DefaultStoreID"))
            record.DefaultTreeCostID = Convert.ToInt64(NumberOf(row, "DefaultTreeCostID"))
            record.DefaultKhazenaTreeID = Convert.ToInt64(NumberOf(row, "DefaultKhazenaTreeID"))
            record.InterBranchTreeID = Convert.ToInt64(NumberOf(row, "InterBranchTreeID"))
            record.IsMainBranch = NumberOf(row, "IsMainBranch") <> 0D
            record.HideBranch = NumberOf(row, "HideBranch") <> 0D
            record.BranchDetails = TextOf(row, "BranchDetails")
        End If

        ' On create the name is always read from the body; on update only when supplied. Either
        ' way an empty result is rejected on the next line.
        If Not update OrElse Supplied(body, "name") Then record.BranchName = Text(body, "name", ImportMaxDocumentRows, "name")
        If record.BranchName = "" Then Throw New SilaWebRejection("WEB_BRANCH_NAME_REQUIRED", "name")
        If Supplied(body, "number") Then record.BranchNo = Text(body, "number", 50, "number")
        If Supplied(body, "address") Then record.BranchAddress = Text(body, "address", 400, "address")
        If Supplied(body, "phone") Then record.BranchPhone = Text(body, "phone", ImportMaxColumns, "phone")
        If Supplied(body, "details") Then record.BranchDetails = Text(body, "details", ImportMaxCellChars, "details")
        If Supplied(body, "hidden") Then record.HideBranch = Bool(body, "hidden", "hidden")
        ' A branch cannot be both main and hidden. IsMainBranch comes from the stored row on
        ' update and is never set from the body.
        If record.IsMainBranch AndAlso record.HideBranch Then Throw New SilaWebRejection("WEB_BRANCH_MAIN_HIDDEN", "hidden")

        ' Each reference accepts zero without any lookup, which clears it. For example,
        ' default_store_id 0 is stored as 0, while 7 must match exactly one TblStore row.
        If Supplied(body, "default_store_id") Then
            record.DefaultStoreID = Id(body, "default_store_id", "default_store_id", False)
            If record.DefaultStoreID > 0 AndAlso
                CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblStore WHERE StoreID=@s", "@s", record.DefaultStoreID) <> 1 Then
                Throw New SilaWebRejection("WEB_STORE_NOT_ALLOWED", "default_store_id")
            End If
        End If

        If Supplied(body, "default_cost_center_id") Then
            record.DefaultTreeCostID = Id(body, "default_cost_center_id", "default_cost_center_id", False)
            ' Cost center and account IDs are converted to Integer before validation, and the cost
            ' center ID is checked as a cost-center card.
            If record.DefaultTreeCostID > 0 Then RequireCostCenterCard(c, tx, CInt(record.DefaultTreeCostID), "default_cost_center_id")
        End If
        If Supplied(body, "default_cashbox_id") Then
            record.DefaultKhazenaTreeID = Id(body, "default_cashbox_id", "default_cashbox_id", False)
            ' The cashbox and inter-branch references must pass RequireLeafAccount, and only a
            ' positive ID is looked up.
            If record.DefaultKhazenaTreeID > 0 Then RequireLeafAccount(c, tx, CInt(record.DefaultKhazenaTreeID), "default_cashbox_id")
        End If
        If Supplied(body, "inter_branch_id") Then
            record.InterBranchTreeID = Id(body, "inter_branch_id", "inter_branch_id", False)
            If record.InterBranchTreeID > 0 Then RequireLeafAccount(c, tx, CInt(record.InterBranchTreeID), "inter_branch_id")
        End If

        ' Names must be unique among non-deleted branches. BranchID<>@i excludes the branch being
        ' edited, and the lock hints hold the scanned range so the check stays valid until commit.
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblBranch WITH(UPDLOCK,HOLDLOCK) WHERE Del=0 AND BranchName=@n AND BranchID<>@i",
            "@n", record.BranchName, "@i", record.BranchID) > 0 Then
            Throw New SilaWebRejection("WEB_BRANCH_NAME_TAKEN", "name")
        End If
        ' The branch number is checked for duplicates only when it is non-empty, so many branches
        ' may have a blank number.
        If record.BranchNo <> "" AndAlso CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblBranch WITH(UPDLOCK,HOLDLOCK) WHERE Del=0 AND BranchNo=@n AND BranchID<>@i",
            "@n", record.BranchNo, "@i", record.BranchID) > 0 Then
            Throw New SilaWebRejection("WEB_BRANCH_NUMBER_TAKEN", "number")
        End If

        Dim result As VelratoBranchSaveResult
        ' ArgumentException from the service is reported against name, and DBConcurrencyException
        ' as WEB_RECORD_CHANGED on branch_id.
        Try
            result = VelratoBranchService.SaveBranchWithin(c, tx, record, user.UserNo, False)
        Catch ex As ArgumentException
            Throw New SilaWebRejection("WEB_BRANCH_INVALID", "name")
        Catch ex As DBConcurrencyException
            Throw New SilaWebRejection("WEB_RECORD_CHANGED", "branch_id")
        End Try

        ' The result JSON has the shape {"ids":{"branch_id":N}}. The history time uses local time
        ' in the current culture.
        Dim document = New JObject(New JProperty("ids", New JObject(New JProperty("branch_id", result.BranchID))))
        Dim branchText = "[ " & result.BranchID.ToString(Globalization.CultureInfo.InvariantCulture) & " - " & record.BranchName & " ]"
        Dim state = New Outcome With {
            .SheetID = 0,
            .DocumentID = result.BranchID,
            .DocumentNo = result.BranchNo,
            .Posted = True,
            .ResultCode = If(update, "updated", "created"),
            .ResultJson = document.ToString(Formatting.None),
            .HistoryText = If(update, "تعديل فرع", "إضافة فرع"),
            .HistoryWasf = (If(update, "تعديل بيانات الفرع ", "إضافة الفرع ")) & branchText &
                "  عند الساعة: " & Date.Now.ToString(Globalization.CultureInfo.CurrentCulture) & " من سيلا ويب"
        }
        Return state
    End Function

    ''' <summary>
    ''' Applies a partial update to a standard item, where only supplied keys change. It can also
    ''' rename the default unit and add barcodes and units. connectionString is used to build the
    ''' standard-item filter for the locking query.
    ''' </summary>
    Private Shared Function UpdateItemCard(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, ByVal connectionString As String) As Outcome
        Allow(body, "", "version", "client_time", "item_id", "edit_stamp", "name", "unit_name", "price1", "price2", "price3", "reorder_level", "sale_stopped", "add_barcodes", "add_units")
        Demand(user, "inventory.item.access", "kind")
        RequireRecordEdit(c, tx, user, "item_id")
        RequireStandardItemCard(ProgRow(c, tx, user))
        Dim itemId = Id(body, "item_id", "item_id", True)
        ' The row is locked and must be neither deleted nor hidden. The appended standard-item
        ' filter can exclude further items, which then also give WEB_ITEM_UNAVAILABLE.
        Dim current = VelratoStoreRepository.Table(c, tx,
            "SELECT i.ItemName,i.ItemFilterGroupID,i.ItemFilterClassificationID FROM dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) WHERE i.ItemID=@i AND ISNULL(i.Del,0)=0 AND ISNULL(i.HideItem,0)=0" & SilaItemMasterQueryHelper.StandardItemFilter(connectionString, "i"),
            "@i", itemId)
        If current.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_ITEM_UNAVAILABLE", "item_id")
        Dim stamp = Text(body, "edit_stamp", 80, "edit_stamp")
        ' Same stamp check as for branches, using v1_core_item_stamp.
        If stamp = "" OrElse Not String.Equals(stamp, Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
            "SELECT Stamp FROM sila_web.v1_core_item_stamp(@i)", "@i", itemId), Globalization.CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase) Then
            Throw New SilaWebRejection("WEB_RECORD_CHANGED", "edit_stamp")
        End If
        Dim row = current.Rows(0)

        ' Maps column names to new values with case-insensitive keys. Only supplied fields are
        ' added, so an empty dictionary means no column change.
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' Starts from the stored name so the history text names the item even when it is not
        ' renamed.
        Dim itemName = Convert.ToString(row("ItemName"), Globalization.CultureInfo.InvariantCulture)
        If body("name") IsNot Nothing Then
            itemName = Text(body, "name", 300, "name")
            If itemName = "" Then Throw New SilaWebRejection("WEB_ITEM_NAME_REQUIRED", "name")
            values("ItemName") = itemName
        End If

        Dim canSeePrice = user.Can("sales.showprice.access")
        Dim sellingPrice As Nullable(Of Decimal) = Nothing
        ' Each price key maps to its column. The price permission is required only when at least
        ' one price key is present.
        For Each mapping In New Tuple(Of String, String)() {
            Tuple.Create("price1", "ItemSar"),
            Tuple.Create("price2", "ItemSarJ"),
            Tuple.Create("price3", "ItemSarJJ")
        }
            If body(mapping.Item1) Is Nothing Then Continue For
            If Not canSeePrice Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", mapping.Item1)
            Dim price = Amount(body, mapping.Item1, mapping.Item1, True)
            values(mapping.Item2) = price
            If mapping.Item1 = "price1" Then sellingPrice = price
        Next

        If body("reorder_level") IsNot Nothing Then
            values("ItemMelsavelLow") = Amount(body, "reorder_level", "reorder_level", True)
        End If
        If body("sale_stopped") IsNot Nothing Then
            ' A boolean sale_stopped is stored as 1 or 0.
            values("ItemStopPay") = If(Bool(body, "sale_stopped", "sale_stopped"), 1, 0)
        End If

        Dim unitName = ""
        If body("unit_name") IsNot Nothing Then
            unitName = Text(body, "unit_name", 50, "unit_name")
            If unitName = "" Then Throw New SilaWebRejection("WEB_ITEM_UNIT_REQUIRED", "unit_name")
        End If

        ' The same barcode set goes to CardBarcodes and CardUnits, so each sees the barcodes the
        ' other has already collected.
        Dim usedBarcodes As New HashSet(Of String)(StringComparer.Ordinal)
        Dim addedBarcodes = CardBarcodes(c, tx, body, "add_barcodes", usedBarcodes)
        ' Unit names are compared trimmed, ignoring case in the current culture. When unit_name is
        ' supplied, the current default unit is skipped so its own name does not count as a clash.
        ' Example: units Box (default) and Piece; unit_name "piece" is rejected, while "Box" is
        ' accepted.
        Dim existing As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
        For Each unitRow As DataRow In VelratoStoreRepository.Table(c, tx,
            "SELECT UnitName,ISNULL(UnitDefult,0) UnitDefult FROM dbo.TblUnity WHERE ItemID=@i", "@i", itemId).Rows
            If unitName <> "" AndAlso Convert.ToInt64(unitRow("UnitDefult")) = 1L Then Continue For
            existing.Add(Convert.ToString(unitRow("UnitName"), Globalization.CultureInfo.InvariantCulture).Trim())
        Next
        If unitName <> "" Then
            If Not existing.Add(unitName) Then Throw New SilaWebRejection("WEB_ITEM_UNIT_INVALID", "unit_name")
        End If
        Dim addedUnits = CardUnits(c, tx, user, body, "add_units",
            usedBarcodes, existing, Nothing)

        ' At least one column change, unit rename, barcode or unit must be supplied.
        If values.Count = 0 AndAlso unitName = "" AndAlso addedBarcodes.Count = 0 AndAlso addedUnits.Count = 0 Then
            Throw New SilaWebRejection("WEB_NOTHING_TO_UPDATE", "")
        End If

        ' Passed as BeforeCommit and invoked by the service with its connection, transaction and
        ' item ID. It saves the barcodes and units collected above.
        Dim afterSave As Action(Of SqlConnection, SqlTransaction, Long) =
            Sub(c2, tx2, id)
                SaveItemBarcodes(c2, tx2, id, addedBarcodes)
                SaveItemUnits(c2, tx2, id, unitName, addedUnits)
            End Sub
        Dim saved = VelratoItemCreationService.UpdateItemWithinTransaction(New VelratoItemUpdateRequest() With {
            .ItemID = itemId,
            .ItemFilterGroupID = If(IsDBNull(row("ItemFilterGroupID")), CType(Nothing, Long?), Convert.ToInt64(row("ItemFilterGroupID"))),
            .ItemFilterClassificationID = If(IsDBNull(row("ItemFilterClassificationID")), CType(Nothing, Long?), Convert.ToInt64(row("ItemFilterClassificationID"))),
            .AllowInactiveFilterDimensions = True,
            .SaveUser = user.UserNo,
            .ItemValues = values,
            .BeforeCommit = afterSave
        }, c, tx)
        If Not saved.Succeeded Then Throw New SilaWebRejection("WEB_ITEM_SAVE_FAILED", "")

        ' The item code is read after saving and used as DocumentNo.
        Return New Outcome With {
            .SheetID = 0,
            .DocumentID = itemId,
            .DocumentNo = Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
                "SELECT ItemCode FROM dbo.TblItem WHERE ItemID=@i", "@i", itemId),
                Globalization.CultureInfo.InvariantCulture),
            .Posted = True,
            .ResultCode = "updated",
            .HistoryText = "تعديل صنف",
            .HistoryWasf = "تعديل بيانات الصنف [ " & itemId.ToString(Globalization.CultureInfo.InvariantCulture) &
                " - " & itemName & " ] من سيلا ويب"
        }
    End Function

    ''' <summary>
    ''' The schema check query must return 0; any other value means the shift tables are not ready.
    ''' </summary>
    Private Shared Sub RequireShiftSchema(c As SqlConnection, tx As SqlTransaction)
        If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, ShiftSchemaCheckSql), Globalization.CultureInfo.InvariantCulture) <> 0 Then Throw New SilaWebRejection("WEB_SHIFT_SCHEMA_NOT_READY", "kind")
    End Sub

    ''' <summary>
    ''' Checks run in order: shift-employee flag, an assigned cashbox (KhazenaID above 0), then the
    ''' permission.
    ''' </summary>
    Private Shared Sub RequireShiftEmployee(user As WebUser, permissionKey As String)
        If Not user.IsShiftEmployee Then Throw New SilaWebRejection("WEB_SHIFT_NOT_EMPLOYEE", "kind")
        If user.KhazenaID <= 0 Then Throw New SilaWebRejection("WEB_SHIFT_CASHBOX_REQUIRED", "kind")
        Demand(user, permissionKey, "kind")
    End Sub

    ''' <summary>
    ''' Active membership in an open shift wins (Pri 0, highest MemberID first), then the user's own
    ''' open shift (highest ShiftID). Returns 0 when there is none. Example: a member of open shift
    ''' 12 who also owns open shift 15 gets 12.
    ''' </summary>
    Private Shared Function CurrentShiftOf(c As SqlConnection, tx As SqlTransaction, userNo As Long) As Long
        Dim value = VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) x.ShiftID FROM(" &
            "SELECT m.ShiftID,0 Pri,m.MemberID Ord FROM dbo.TblUserShiftMember m JOIN dbo.TblUserShift s ON m.ShiftID=s.ShiftID WHERE m.UserNo=@u AND ISNULL(m.MemberStatus,0)=0 AND ISNULL(s.ShiftStatus,0)=0 " &
            "UNION ALL SELECT s.ShiftID,1,s.ShiftID FROM dbo.TblUserShift s WHERE s.UserNo=@u AND ISNULL(s.ShiftStatus,0)=0" &
            ") x ORDER BY x.Pri,x.Ord DESC", "@u", userNo)
        Return If(value Is Nothing OrElse IsDBNull(value), 0L, Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Falls back to the ShiftID as text when ShiftNo is NULL or empty. When no row exists,
    ''' Convert.ToString of Nothing gives an empty string.
    ''' </summary>
    Private Shared Function ShiftNoOf(c As SqlConnection, tx As SqlTransaction, shiftId As Long) As String
        Return Convert.ToString(VelratoStoreRepository.Scalar(c, tx,
            "SELECT ISNULL(NULLIF(ShiftNo,N''),CONVERT(nvarchar(50),ShiftID)) FROM dbo.TblUserShift WHERE ShiftID=@s", "@s", shiftId),
            Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Open means a row exists with ShiftStatus 0 or NULL.
    ''' </summary>
    Private Shared Function ShiftIsOpen(c As SqlConnection, tx As SqlTransaction, shiftId As Long) As Boolean
        Return Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
            "SELECT COUNT(*) FROM dbo.TblUserShift WHERE ShiftID=@s AND ISNULL(ShiftStatus,0)=0",
            "@s", shiftId), Globalization.CultureInfo.InvariantCulture) = 1
    End Function

    ''' <summary>
    ''' Returns 0 when CardKhazenaID is NULL; a missing user also gives 0, because Convert.ToInt32
    ''' of Nothing is 0.
    ''' </summary>
    Private Shared Function UserCardBox(c As SqlConnection, tx As SqlTransaction, user As WebUser) As Integer
        Return Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
            "SELECT ISNULL(CardKhazenaID,0) FROM dbo.TblUser WHERE UserNo=@u", "@u", user.UserNo), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Uses its own connection with no transaction, so the row stays even if the caller's
    ''' transaction rolls back. IF NOT EXISTS stops a repeated RequestID from adding a second row.
    ''' BaseShiftID records the highest ShiftID at that moment, or 0 when the table is empty.
    ''' </summary>
    Private Shared Sub MarkShiftAction(ByVal connectionString As String, ByVal requestId As Guid, ByVal userNo As Long, ByVal kind As String, ByVal shiftId As Long)
        Using c As New SqlConnection(connectionString)
            c.Open()
            VelratoStoreRepository.Exec(c, Nothing,
                "IF NOT EXISTS(SELECT 1 FROM sila_web.ShiftAction WHERE RequestID=@r) INSERT sila_web.ShiftAction(RequestID,UserNo,Kind,ShiftID,BaseShiftID) " &
                "SELECT @r,@u,@k,@s,ISNULL(MAX(ShiftID),0) FROM dbo.TblUserShift",
                "@r", requestId, "@u", userNo, "@k", kind, "@s", shiftId)
        End Using
    End Sub

    ''' <summary>
    ''' Runs inside the caller's transaction, so the done state, final ShiftID and UTC time commit
    ''' or roll back with the shift work. A RequestID with no row changes nothing.
    ''' </summary>
    Private Shared Sub FinishShiftAction(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal requestId As Guid, ByVal shiftId As Long)
        VelratoStoreRepository.Exec(c, tx,
            "UPDATE sila_web.ShiftAction SET State='done',ShiftID=@s,DoneUtc=SYSUTCDATETIME() WHERE RequestID=@r",
            "@s", shiftId, "@r", requestId)
    End Sub

End Class
