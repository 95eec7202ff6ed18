' Validates web requests for reminders, CRM activities, stock counts and account-card lookups, and
' carries them out against the desktop database inside the caller's connection and transaction.
' Most action functions whitelist the JSON body with Allow, check permissions and referenced rows
' with SQL lookups, and only then hand desktop work to a service inside RunAsWebUser. RunAsWebUser
' requires the active desktop connection to point at the token's database and loads the user's
' security and program-setting rows into an isolated execution context. It also turns ordinary
' non-SQL failures into SilaWebRejection codes. Counts follow a fixed order: CountOpen creates a
' session, CountLines saves lines while the session is still Draft, and CountSubmit needs at least
' one line marked JardDone.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' The store must be positive and match exactly one TblStore row. Because OrElse
    ''' short-circuits, a zero or negative store is rejected without querying.
    ''' </summary>
    Private Shared Sub RequireStore(c As SqlConnection, tx As SqlTransaction, store As Integer, field As String)

        If store <= 0 OrElse Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblStore WHERE StoreID=@s", "@s", store)) <> 1 Then Throw New SilaWebRejection("WEB_STORE_NOT_ALLOWED", field)
    End Sub

    ''' <summary>
    ''' Only leaf accounts pass: the account must exist and be neither deleted nor hidden, and it
    ''' must have no non-deleted children. A parent whose children are all deleted therefore counts
    ''' as a leaf.
    ''' </summary>
    Private Shared Sub RequirePostableLeaf(c As SqlConnection, tx As SqlTransaction, account As Integer, field As String)

        If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND ISNULL(t.HideTree,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0)", "@a", account)) <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", field)
    End Sub

    ''' <summary>
    ''' When review is supplied, each shortfall is added to it and checking continues, so one call
    ''' can report several lines. When review is Nothing, the first shortfall is thrown.
    ''' </summary>
    Private Shared Sub RequireStock(c As SqlConnection, tx As SqlTransaction, user As WebUser, sh As DataRow, draft As VelratoInvoiceEntryDraft, store As Integer, Optional review As List(Of SilaWebRejection) = Nothing)

        ' The check is skipped entirely if the sheet sets SkipCheackItemMelsavel, if the user
        ' holds the skip permission, or if any group-0 program-setting row enables the same flag.
        If NumberOf(sh, "SkipCheackItemMelsavel") <> 0D OrElse user.Can("inventory.skipitembalance.access") OrElse Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(SkipCheackItemMelsavel,0)<>0")) > 0 Then Return

        ' A document may touch the same item/store from several lines. Check the
        ' combined movement against locked balance rows instead of line by line.
        For Each g In draft.Items.GroupBy(Function(l) New With {Key .Item = l.ItemId, Key .Store = store})

            ' Items whose ItemType is "1" have no balance to check. CountLines rejects the same
            ' type.
            If Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(ItemType,N'') FROM dbo.TblItem WHERE ItemID=@i", "@i", g.Key.Item)) = "1" Then Continue For
            ' UPDLOCK,HOLDLOCK keep the matching balance rows locked until the transaction ends,
            ' so a concurrent request cannot read the same balance and also pass. When there are
            ' no rows, the sum is 0.
            Dim melsavel = Convert.ToDecimal(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(SUM(StoreMelsavel),0) FROM dbo.TblStoreItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@i AND StoreID=@s", "@i", g.Key.Item, "@s", g.Key.Store))
            ' Example: two lines of item 7 with Kmia 3 and 4 total 7. A balance of 5 then fails,
            ' even though each line alone would pass.
            Dim total = g.Sum(Function(l) l.Kmia)
            If melsavel < total Then

                ' The store part of the group key always equals store, so this finds the first
                ' draft line for the item, and the rejection points at that line's quantity.
                Dim line = draft.Items.FindIndex(Function(l) l.ItemId = g.Key.Item And store = g.Key.Store)
                Dim rejection = New SilaWebRejection("WEB_INSUFFICIENT_STOCK", "lines[" & line.ToString(CultureInfo.InvariantCulture) & "].quantity")
                If review Is Nothing Then Throw rejection
                review.Add(rejection)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Only "snooze" may send minutes. "read" marks the reminder as read, and every other action
    ''' value dismisses it.
    ''' </summary>
    Private Shared Function ReminderAction(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, action As String, connectionString As String) As Outcome

        Allow(body, "", If(action = "snooze", {"version", "client_time", "reminder_id", "minutes"}, {"version", "client_time", "reminder_id"}))
        Dim reminderId = Id(body, "reminder_id", "reminder_id", True), minutes As Integer = 0
        If action = "snooze" Then
            Dim value = Amount(body, "minutes", "minutes", True)
            ' Minutes must be a whole number from 1 to 10080 (7 × 24 × 60). For example, 30.5 and
            ' 0 are both rejected.
            If value < 1D OrElse value > 10080D OrElse value <> Decimal.Truncate(value) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "minutes")
            minutes = CInt(value)
        End If

        ' changed is set inside the lambda. A False result from MarkRead or Dismiss is reported as
        ' WEB_REMINDER_UNAVAILABLE, while a snooze that returns normally always counts as a
        ' change.
        Dim changed = False
        RunAsWebUser(c, tx, user, connectionString,
                    Sub()
                        Dim item = SilaReminderService.ReadPersonalItem(connectionString, reminderId)
                        Select Case action
                            Case "read" : changed = SilaReminderService.MarkRead(connectionString, item)
                            Case "snooze" : SilaReminderService.Snooze(connectionString, item, minutes) : changed = True
                            Case Else : changed = SilaReminderService.Dismiss(connectionString, item)
                        End Select
                    End Sub, "WEB_REMINDER_UNAVAILABLE")
        If Not changed Then Throw New SilaWebRejection("WEB_REMINDER_UNAVAILABLE", "reminder_id")

        Return New Outcome With {.State = "done", .DocumentID = reminderId, .NoSideEffects = True}

    End Function

    ''' <summary>
    ''' "done" requires a non-blank result. "postpone" requires a non-blank reason and a due_utc
    ''' inside the allowed window. The Allow list differs by action, so each action can send only
    ''' its own fields.
    ''' </summary>
    Private Shared Function CrmActivityAction(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, action As String, connectionString As String) As Outcome

        Allow(body, "", If(action = "done", {"version", "client_time", "activity_id", "result"}, {"version", "client_time", "activity_id", "due_utc", "reason"}))
        Dim activityId = Id(body, "activity_id", "activity_id", True)
        Dim result = Text(body, "result", 1000, "result").Trim(), reason = Text(body, "reason", 1000, "reason").Trim()
        If action = "done" AndAlso result = "" Then Throw New SilaWebRejection("WEB_TEXT_INVALID", "result")
        Dim due As Date
        If action = "postpone" Then
            If reason = "" Then Throw New SilaWebRejection("WEB_TEXT_INVALID", "reason")
            ' A time with no offset is taken as UTC, and one with an offset is converted to UTC.
            ' The value must be no earlier than one day before now and no later than two years
            ' ahead.
            If Not Date.TryParse(Text(body, "due_utc", 40, "due_utc"), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, due) OrElse due < Date.UtcNow.AddDays(-1) OrElse due > Date.UtcNow.AddYears(2) Then Throw New SilaWebRejection("WEB_DATE_INVALID", "due_utc")
        End If

        RunAsWebUser(c, tx, user, connectionString,
                    Sub()
                        ' The activity is saved against the version just read, as on the desktop.
                        Dim crm = SilaCrmDesktop.CreateService()
                        ' Any exception from Read or Save other than a SqlException or
                        ' SilaWebRejection becomes WEB_CRM_UNAVAILABLE through RunAsWebUser.
                        Dim version = CType(crm.Read("Activity", activityId)("RowVersion"), Byte())
                        If action = "done" Then
                            crm.Save("Activity", activityId, version, New Dictionary(Of String, Object) From {{"Status", "Done"}, {"Result", result}})
                        Else
                            ' The due time is stored in UTC.
                            crm.Save("Activity", activityId, version, New Dictionary(Of String, Object) From {{"DueDate", due}, {"ChangeReason", reason}})
                        End If
                    End Sub, "WEB_CRM_UNAVAILABLE")
        Return New Outcome With {.State = "done", .DocumentID = activityId, .NoSideEffects = True}

    End Function

    ''' <summary>
    ''' Resolves the sheet (type 24), store and cost center, checks each one, and only then creates
    ''' the count session through the memo service.
    ''' </summary>
    Private Shared Function CountOpen(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, connectionString As String) As Outcome

        Allow(body, "", {"version", "client_time", "sheet_id", "store_id", "note"})
        Demand(user, CountCreateKey, "kind")
        Dim sh = Sheet(c, tx, user, Id(body, "sheet_id", "sheet_id", False), 24)
        Dim sheetId = CInt(sh("SheetID"))
        RequirePrimaryGroupSheet(c, tx, user, sheetId)
        ' A store fixed on the sheet wins, otherwise the user's store is used. Example: sheet
        ' store 0, user store 3 and store_id 5 means the request needs the change-store permission
        ' and then uses store 5. If the sheet fixes store 3, store_id 5 is refused outright.
        Dim ownStore = CInt(NumberOf(sh, "FatoraStoreID")), store = If(ownStore > 0, ownStore, user.StoreID)
        Dim requestedStore = Id(body, "store_id", "store_id", False)
        If requestedStore > 0 AndAlso requestedStore <> store Then
            If ownStore > 0 Then Throw New SilaWebRejection("WEB_STORE_NOT_ALLOWED", "store_id")
            Demand(user, "inventory.changestore.access", "store_id")
            store = requestedStore
        End If
        RequireStore(c, tx, store, "store_id")
        Dim cost = CInt(NumberOf(sh, "FatoraTreeCostID"))
        ' The cost center falls back from the sheet to the user. If both are unset and the program
        ' setting has EnterTreeCost = 1, the request is rejected.
        If cost <= 0 Then cost = user.TreeCostID
        Dim security = WebUserProg(c, tx, user)
        If cost <= 0 AndAlso security.Rows.Count > 0 AndAlso NumberOf(security.Rows(0), "EnterTreeCost") = 1D Then Throw New SilaWebRejection("WEB_COST_CENTER_REQUIRED", "sheet_id")
        Dim note = Text(body, "note", 500, "note")
        ' Filled inside the lambda so that the outcome can return the new session number.
        Dim session = 0L
        RunAsWebUser(c, tx, user, connectionString,
                    Sub()
                        ' The sheet, store and cost center go to the memo directly, without
                        ' depending on screen globals.
                        session = SilaItemJardMemoService.CreateSession(sheetId, store, cost, 0, note)
                    End Sub, BatchCountRejectedCode)
        Return New Outcome With {.SheetID = sheetId, .DocumentID = session, .State = "done", .HistoryText = "فتح مذكرة جرد من سيلا ويب", .HistoryDocumentID = 0L}

    End Function

    ''' <summary>
    ''' Every line is validated before anything is saved, and the whole list goes to the service in
    ''' one call. A single bad line therefore rejects the request before SaveLinesBatch runs.
    ''' </summary>
    Private Shared Function CountLines(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, connectionString As String, Optional sourceKind As String = Nothing) As Outcome

        Allow(body, "", {"version", "client_time", "session_id", "lines"})
        Demand(user, CountCreateKey, "kind")
        Dim session = Id(body, "session_id", "session_id", True), row = CountSession(c, tx, user, session)
        Dim arr = TryCast(body("lines"), JArray)
        ' The line count must lie between 1 and the limit from MaxLinesOf(ImportMaxDocumentRows).
        If arr Is Nothing OrElse arr.Count < 1 OrElse arr.Count > MaxLinesOf(ImportMaxDocumentRows) Then Throw New SilaWebRejection("WEB_LINES_REQUIRED", "lines")
        ' ids keeps line_id unique using case-sensitive ordinal comparison. pairs keeps each
        ' item-plus-expiry combination unique. n is the zero-based index used in field paths such
        ' as "lines[2].quantity".
        Dim lines As New List(Of SilaItemJardMemoImportLine), ids As New HashSet(Of String)(StringComparer.Ordinal), pairs As New HashSet(Of String)(StringComparer.Ordinal), n = -1
        For Each tok In arr
            n += 1
            Dim p = "lines[" & n.ToString(CultureInfo.InvariantCulture) & "]."
            Dim o = TryCast(tok, JObject)
            ' A non-object entry rejects the whole "lines" field rather than one indexed line.
            If o Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
            Allow(o, p, {"line_id", "item_id", "unit_id", "quantity", "expiry", "note"})
            Dim lineId = Text(o, "line_id", 40, p & "line_id")
            If lineId = "" OrElse Not ids.Add(lineId) Then Throw New SilaWebRejection("WEB_DUPLICATE_LINE", p & "line_id")
            Dim itemId = Id(o, "item_id", p & "item_id", True)
            Dim unitId = Id(o, "unit_id", p & "unit_id", True)
            Dim physical = Amount(o, "quantity", p & "quantity", True)
            ' The join requires the unit to belong to the item, with a positive UnitKmia and a
            ' non-deleted item. A unit from another item returns no rows and is rejected below.
            Dim item = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(i.ItemType,N'') ItemType,ISNULL(i.ItemHasSlahia,0) HasExpiry FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID WHERE i.ItemID=@i AND u.UnitID=@u AND ISNULL(i.Del,0)=0 AND u.UnitKmia>0", "@i", itemId, "@u", unitId)
            If item.Rows.Count <> 1 OrElse Convert.ToString(item.Rows(0)("ItemType")) = "1" Then Throw New SilaWebRejection("WEB_ITEM_OR_UNIT_UNAVAILABLE", p & "item_id")
            Dim hasExpiry = Convert.ToInt64(item.Rows(0)("HasExpiry")) <> 0

            ' The 10-character limit is exactly the length of a yyyy-MM-dd value.
            Dim expiry = Text(o, "expiry", 10, p & "expiry")
            If expiry <> "" Then
                Dim expiryDate As Date
                ' Slahia must use the same yyyy-MM-dd format the desktop table
                ' shows.
                If Not hasExpiry OrElse Not Date.TryParseExact(expiry, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, expiryDate) Then Throw New SilaWebRejection("WEB_EXPIRY_INVALID", p & "expiry")
            End If

            ' The desktop scanner path adds serialized products as lines with
            ' zero physical quantity. Keep those lines saveable, but reject real
            ' serialized counts that omit their required date.
            If hasExpiry AndAlso expiry = "" AndAlso (Not desktopRequestActive OrElse physical <> 0D) Then Throw New SilaWebRejection("WEB_SERIAL_OR_EXPIRY_REQUIRED", p & "expiry")

            ' The unit is not part of the key. For item 42, two undated lines both produce "42|"
            ' and collide, even in different units, while two different expiry texts for item 42
            ' do not collide.
            Dim key = itemId.ToString(CultureInfo.InvariantCulture) & "|" & expiry
            If Not pairs.Add(key) Then Throw New SilaWebRejection("WEB_DUPLICATE_LINE", p & "item_id")

            ' RowNumber is one-based, while n is zero-based. ItemCost is left as Nothing.
            lines.Add(New SilaItemJardMemoImportLine With {.RowNumber = n + 1, .ItemID = itemId, .UnitID = unitId, .PhysicalQty = physical, .SlahiaDateText = expiry, .ItemCost = Nothing, .Note = Text(o, "note", 300, p & "note")})
        Next
        RunAsWebUser(c, tx, user, connectionString, Sub() SilaItemJardMemoService.SaveLinesBatch(session, lines, sourceKind), BatchCountRejectedCode)
        Return New Outcome With {.SheetID = Convert.ToInt64(row("SheetID")), .DocumentID = session, .State = "done", .HistoryText = "حفظ سطور جرد من سيلا ويب", .HistoryDocumentID = 0L}

    End Function
    ''' <summary>
    ''' No desktop service is called here. Beyond session access, the only requirement is at least
    ''' one non-deleted line with JardDone = 1; then the outcome reports awaiting_approval.
    ''' </summary>
    Private Shared Function CountSubmit(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome

        Allow(body, "", {"version", "client_time", "session_id"})
        Demand(user, CountCreateKey, "kind")
        Dim session = Id(body, "session_id", "session_id", True), row = CountSession(c, tx, user, session)
        If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblItemJardMemoLine WHERE SessionID=@s AND ISNULL(Del,0)<>1 AND ISNULL(JardDone,0)=1", "@s", session)) = 0 Then Throw New SilaWebRejection("WEB_COUNT_EMPTY", "session_id")
        Return New Outcome With {.SheetID = Convert.ToInt64(row("SheetID")), .DocumentID = session, .State = "awaiting_approval", .HistoryText = "إرسال مذكرة جرد للاعتماد من سيلا ويب", .HistoryDocumentID = 0L}

    End Function

    ''' <summary>
    ''' Shared by CountLines and CountSubmit. The session must exist, must not be deleted, and must
    ''' be Draft, compared case-insensitively; a NULL status counts as Draft. Sheet and group access
    ''' are then re-checked for the session's sheet.
    ''' </summary>
    Private Shared Function CountSession(c As SqlConnection, tx As SqlTransaction, user As WebUser, sessionId As Integer) As DataRow

        Dim row = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(SheetID,0) SheetID,ISNULL(StoreID,0) StoreID,ISNULL(SessionStatus,N'Draft') SessionStatus FROM dbo.TblItemJardMemo WHERE JardSessionID=@s AND ISNULL(Del,0)<>1", "@s", sessionId)
        If row.Rows.Count <> 1 OrElse Not String.Equals(CStr(row.Rows(0)("SessionStatus")), "Draft", StringComparison.OrdinalIgnoreCase) Then Throw New SilaWebRejection("WEB_COUNT_SESSION_UNAVAILABLE", "session_id")
        Dim first = row.Rows(0)
        Dim sheetId = Convert.ToInt32(first("SheetID"))
        Sheet(c, tx, user, sheetId, 24)
        RequirePrimaryGroupSheet(c, tx, user, sheetId)
        Dim store = Convert.ToInt32(first("StoreID"))
        ' A user bound to a store needs the change-store permission to reach another store's
        ' session. A user with StoreID 0 passes this check.
        If user.StoreID > 0 AndAlso store <> user.StoreID AndAlso Not user.Can("inventory.changestore.access") Then Throw New SilaWebRejection("WEB_STORE_NOT_ALLOWED", "session_id")
        Return first

    End Function

    Private Shared Sub RequirePrimaryGroupSheet(c As SqlConnection, tx As SqlTransaction, user As WebUser, sheetId As Integer)

        ' Local system administrators may work through the desktop entity
        ' screen. Web tokens remain bound to their normal primary group.
        If desktopRequestActive AndAlso SilaOfflineActor.IsSilaAdministrator(user.UserNo) Then Return
        ' Outside the desktop-administrator case, the sheet must be linked to the user's own
        ' GroupNo in TblGroupAndSheet.
        If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblGroupAndSheet WHERE SheetID=@s AND GroupNo=@g", "@s", sheetId, "@g", user.GroupNo)) = 0 Then Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "sheet_id")

    End Sub

    Private Shared Function WebUserProg(c As SqlConnection, tx As SqlTransaction, user As WebUser) As DataTable

        ' Takes the group's settings row with the lowest IDNumber; NULL ProgGroupNo is treated as
        ' 0. If the group has no row, the first row overall is used, and
        ' InheritCompanyClassification is applied to the chosen row before it is returned.
        Dim prog = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=@g ORDER BY IDNumber", "@g", user.GroupNo)
        If prog.Rows.Count = 0 Then prog = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) * FROM dbo.TblProgSetting ORDER BY IDNumber")
        If prog.Rows.Count > 0 Then InheritCompanyClassification(c, tx, prog.Rows(0), user)
        Return prog

    End Function

    ''' <summary>
    ''' The steps run in a fixed order: database-match check, security row, program settings, and
    ''' then the isolated context in which action runs. failureCode names the rejection used for
    ''' ordinary failures inside action.
    ''' </summary>
    Private Shared Sub RunAsWebUser(c As SqlConnection, tx As SqlTransaction, user As WebUser, connectionString As String, action As Action, Optional failureCode As String = "WEB_COUNT_REJECTED")

        RequireDesktopCompany(connectionString)
        Dim security = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) * FROM dbo.TblSecurity a JOIN dbo.TblUser b ON a.GroupNo=b.GroupNo WHERE b.UserNo=@u", "@u", user.UserNo)
        Dim admin = SilaOfflineActor.IsSilaAdministrator(user.UserNo)
        ' TOP(1) yields 0 or 1 rows, so this rejects users without a security row unless they are
        ' administrators.
        If security.Rows.Count <> 1 AndAlso Not admin Then Throw New SilaWebRejection("WEB_USER_NOT_ENABLED", "")
        Dim prog = WebUserProg(c, tx, user)
        ' Reuse the desktop execution context so the desktop permission rules
        ' apply to web requests.
        Using SilaExecutionUserContext.BeginIsolatedScope()
            With SilaExecutionUserContext.Current
                .UserDt = security
                ' Administrators run with no user row, so no legacy permission projection is
                ' applied to them.
                If admin Then
                    .UserDr = Nothing
                Else
                    .UserDr = security.Rows(0)
                    ' The permission projection is applied to the row that has just been placed in
                    ' the context.
                    SilaLegacyPermissionProjection.Apply(.UserDr, user.UserNo)
                End If
                ' When no settings row exists, ProgDt and ProgDr are not assigned in this scope.
                If prog.Rows.Count > 0 Then
                    .ProgDt = prog : .ProgDr = prog.Rows(0)
                End If
                .User = user.UserNo.ToString(CultureInfo.InvariantCulture)
                .CurrentBranchID = user.Dims.CurrentBranchID
                .CurrentBranchName = user.Dims.CurrentBranchName
                ' SilaWebRejection and SqlException pass through unchanged, keeping their codes
                ' and SQL error numbers.
                Try
                    action()
                Catch ex As SilaWebRejection
                    Throw
                Catch ex As SqlException
                    Throw
                Catch ex As Exception
                    ' Desktop validators use msgbox/Stop on ordinary business
                    ' failures. Keep those as controlled web rejections, but
                    ' preserve SQL deadlocks (1205), timeouts (-2) and lock
                    ' timeouts (1222).
                    Dim sql = TryCast(ex.InnerException, SqlException)
                    ' Only these three numbers on a wrapped SqlException surface as SQL errors;
                    ' any other inner SQL error becomes failureCode.
                    If sql IsNot Nothing AndAlso {1205, -2, 1222}.Contains(sql.Number) Then Throw sql
                    ' The original exception is kept as the inner exception of the rejection.
                    Throw New SilaWebRejection(failureCode, "", ex)
                End Try
            End With
        End Using

    End Sub

    ''' <summary>
    ''' Only the server and database names are compared, trimmed and case-insensitively. Other
    ''' connection settings do not affect the match.
    ''' </summary>
    Private Shared Sub RequireDesktopCompany(connectionString As String)

        ' A web token is bound to one database. The active desktop connection
        ' must match it so the company resolution cannot expose another
        ' database through this runtime.
        Dim current = ""
        ' Any failure while reading the active connection string leaves it empty, which is then
        ' rejected as WEB_COUNT_CONTEXT.
        Try
            If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then current = If(OBJ.SQLconn.ConnectionString, "")
        Catch
            current = ""
        End Try
        If current.Trim() = "" Then Throw New SilaWebRejection("WEB_COUNT_CONTEXT", "")
        ' SqlConnectionStringBuilder throws on a malformed string, and that exception is not
        ' caught here.
        Dim active = New SqlConnectionStringBuilder(current), tokenDb = New SqlConnectionStringBuilder(connectionString)
        If Not String.Equals(active.DataSource.Trim(), tokenDb.DataSource.Trim(), StringComparison.OrdinalIgnoreCase) OrElse Not String.Equals(active.InitialCatalog.Trim(), tokenDb.InitialCatalog.Trim(), StringComparison.OrdinalIgnoreCase) Then Throw New SilaWebRejection("WEB_COUNT_CONTEXT", "")
    End Sub

    Private Shared Function CardKindOf(key As String) As CardKind
        ' Keys are matched exactly with "=". An unknown key is reported on account_kind.
        Dim kind = CardKinds.FirstOrDefault(Function(k) k.Key = key)
        If kind Is Nothing Then Throw New SilaWebRejection("WEB_ACCOUNT_KIND_INVALID", "account_kind")
        Return kind
    End Function

    Private Shared Function CardRoot(c As SqlConnection, tx As SqlTransaction, kind As CardKind) As Integer
        ' The column name comes from the CardKinds entry, not from the request, and only the
        ' TblTreeStatic row with the lowest IDNumber is read.
        Dim o = VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) ISNULL([" & kind.RootColumn & "],0) FROM dbo.TblTreeStatic ORDER BY IDNumber")
        Dim rootId = If(o Is Nothing OrElse IsDBNull(o), 0, Convert.ToInt32(o, CultureInfo.InvariantCulture))
        ' A missing, zero or deleted root makes the kind unusable, which is reported as
        ' WEB_ACCOUNT_ROOT_MISSING.
        If rootId <= 0 OrElse Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeID=@r AND ISNULL(Del,0)<>1", "@r", rootId)) <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_ROOT_MISSING", "account_kind")
        Return rootId
    End Function

    ''' <summary>
    ''' In ledger mode the stored TreeParentID is always used. Otherwise CardParentOverrideID takes
    ''' precedence when the membership view exists.
    ''' </summary>
    Private Shared Function CardParentRows(c As SqlConnection, tx As SqlTransaction, ledger As Boolean) As String
        Dim hasMembership = Not ledger AndAlso CountOf(c, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.ViewAccountCardMembership',N'V') IS NULL THEN 0 ELSE 1 END") = 1
        Return If(hasMembership, "SELECT TreeID,COALESCE(CardParentOverrideID,TreeParentID) AS ParentID,Del FROM dbo.TblTree", "SELECT TreeID,TreeParentID AS ParentID,Del FROM dbo.TblTree")
    End Function

    ''' <summary>
    ''' Walks up from the account through the chosen parent edges and returns each kind whose root
    ''' is an ancestor, in CardKinds order. Example: account 10 under 5 under 1, with a kind rooted
    ''' at 5, returns that kind. For account 5 itself, the kind is returned only when includeRoot is
    ''' set.
    ''' </summary>
    Private Shared Function AccountKinds(c As SqlConnection, tx As SqlTransaction, account As Integer, Optional includeRoot As Boolean = False, Optional ledger As Boolean = False, Optional requireCardLeaf As Boolean = False) As List(Of CardKind)
        ' Builds one VALUES row per kind, pairing its key with that kind's root column from the
        ' settings row.
        Dim values = String.Join(",", CardKinds.Select(Function(k) "('" & k.Key & "',s.[" & k.RootColumn & "])"))
        ' The walk stops at a deleted node and at depth 60. Depth 0 is the account itself, which
        ' matches a root only when @self is 1.
        Dim sql As String = "WITH edges AS (" & CardParentRows(c, tx, ledger) & "), up AS(SELECT TreeID,ParentID,0 Depth FROM edges WHERE TreeID=@a AND ISNULL(Del,0)=0 UNION ALL SELECT p.TreeID,p.ParentID,u.Depth+1 FROM edges p JOIN up u ON p.TreeID=u.ParentID WHERE u.Depth<60 AND ISNULL(p.Del,0)=0) " & "SELECT r.Kind FROM (SELECT TOP(1) * FROM dbo.TblTreeStatic ORDER BY IDNumber) s CROSS APPLY(VALUES" & values & ") r(Kind,Root) WHERE ISNULL(r.Root,0)>0 AND EXISTS(SELECT 1 FROM up WHERE up.TreeID=r.Root AND (Depth>0 OR @self=1))"
        ' With requireCardLeaf, an account that has non-deleted children under the chosen edges
        ' matches no kind.
        If requireCardLeaf Then sql &= " AND NOT EXISTS(SELECT 1 FROM edges WHERE ParentID=@a AND ISNULL(Del,0)=0)"
        Dim keys = VelratoStoreRepository.Table(c, tx, sql, "@a", account, "@self", includeRoot).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Kind"))).ToList()
        Return CardKinds.Where(Function(k) keys.Contains(k.Key)).ToList()
    End Function

End Class
