' Applies shift open and close requests captured offline on a desktop device to the shift tables
' inside the caller's SQL transaction, deciding for each whether to post it or park it as awaiting
' approval. Open and close both validate the offline envelope, stamp it on the request row and run
' a document review. They then either build a waiting outcome through DesktopShiftWaiting, or call
' the regular ShiftOpen/ShiftClose and rewrite the recorded times to the captured moment.
' DesktopShiftResult composes the JSON and result code of the outcomes built here, and
' ShiftActionShift lets a retried request skip guards tied to an action already recorded for it.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ' رموز فشل المكتبي (يفسّرها العمل بلغتها) + ملاحظة السند عند المزامنة.

    ' حقول كل أمر من أوامر الوردية بدقة.

    ' رموز تطلب الاعتماد لا الفشل (إقفال المكتبي).

    ' الرموز الناعمة فقط هي التي تمرّر عند الإقفال القسري؛ الصحة تبقى مانعة.

    ' أصناف تحركت في المخزن بعد لحظة الالتقاط ولم تصل حركتها إلى هذا الجهاز.
    Private Shared Function CountMovedItems(
            c As SqlConnection, tx As SqlTransaction,
            lines As JArray, storeId As Integer,
            offline As OfflineCapture) As List(Of String)

        ' Returned empty when no usable item id is found, so callers get a list rather than
        ' Nothing.
        Dim moved As New List(Of String)
        Dim itemIds As New HashSet(Of Long)
        For Each token As JToken In lines
            Dim line As JObject = TryCast(token, JObject)
            Dim itemId As Long
            ' Only object entries whose item_id parses with NumberStyles.None (digits only, no
            ' sign, spaces or separators) to a positive value are kept; the HashSet folds repeated
            ' lines of the same item into one id.
            If line IsNot Nothing AndAlso line("item_id") IsNot Nothing AndAlso
                Long.TryParse(CStr(line("item_id")),
                              NumberStyles.None, CultureInfo.InvariantCulture,
                              itemId) AndAlso itemId > 0 Then
                itemIds.Add(itemId)
            End If
        Next
        ' No ids means nothing can have moved, and returning here also avoids building an empty
        ' IN() list, which SQL Server rejects as a syntax error.
        If itemIds.Count = 0 Then Return moved

        ' CapturedUtc is forced to UTC before conversion so an Unspecified kind is not misread;
        ' SaveDate and SaveTime are compared as local date and time, hence the split into day and
        ' clock.
        Dim capturedLocal As Date =
            Date.SpecifyKind(offline.CapturedUtc,
                             DateTimeKind.Utc).ToLocalTime()
        Dim capturedDay As Date = capturedLocal.Date
        Dim capturedClock As TimeSpan = capturedLocal.TimeOfDay
        ' LIKE pattern matching any OfflineRef that ends with a dash and this device's name, e.g.
        ' ref 1234-07 for device 07, so the device's own invoices are not reported as foreign
        ' movement.
        Dim deviceSql As String = "%-" & offline.Device
        ' The exclusion is appended only when TblFatora has an OfflineRef column; otherwise the
        ' filter is dropped and @own is passed but not referenced.
        Dim deviceGuard As String =
            If(CountOf(c, tx,
                       "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatora',N'OfflineRef') IS NULL THEN 0 ELSE 1 END") = 1,
               " AND ISNULL(f.OfflineRef,N'') NOT LIKE @own", "")
        ' حركات ما بعد لحظة الالتقاط، دون فواتير هذا الجهاز ذاته.
        Dim t As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT TOP(" & (20).ToString(CultureInfo.InvariantCulture) &
            ") MIN(ISNULL(i.ItemName,N'')) ItemName " &
            "FROM dbo.TblFatoraHaraka h " &
            "JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType " &
            "JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType " &
            "JOIN dbo.TblItem i ON i.ItemID=h.ItemID " &
            "WHERE h.StoreID=@s AND h.ItemID IN(" &
            String.Join(",", itemIds.Select(Function(x) x.ToString(CultureInfo.InvariantCulture))) &
            ") AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1 " &
            "AND ISNULL(s.StopFatoraHaraka,0)<>1 " &
            "AND ISNULL(s.DocumentType,0) NOT IN(5,17,13,18,24) " &
            "AND (TRY_CONVERT(date,f.SaveDate)>@d OR " &
            "(TRY_CONVERT(date,f.SaveDate)=@d AND " &
            "ISNULL(TRY_CONVERT(time,f.SaveTime),CONVERT(time,'23:59:59'))>@t))" &
            deviceGuard &
            " GROUP BY h.ItemID ORDER BY MIN(ISNULL(i.ItemName,N''))",
            "@s", storeId, "@d", capturedDay, "@t", capturedClock, "@own", deviceSql)
        ' Each row is one item, grouped by ItemID, capped at 20 and ordered by name. A movement
        ' counts when its invoice date is after the capture day, or the same day with a later
        ' time, and a missing SaveTime reads as 23:59:59. With capture at 10:15, an invoice saved
        ' that day at 11:00 or with no time counts, while one at 09:00 does not; waiting, deleted,
        ' stopped and listed sheet types are skipped.
        For Each r As DataRow In t.Rows
            moved.Add(Convert.ToString(r("ItemName"), CultureInfo.InvariantCulture).Trim())
        Next
        Return moved
    End Function

    ' وقت الوردية لا يتجاوز الآن؛ وإن اختير تاريخ آخر أخذنا ذلك اليوم بتوقيت الالتقاط.
    Private Shared Function DesktopShiftMoment(
            review As DesktopReview, offline As OfflineCapture) As Date

        ' The captured instant is rebuilt in local time at whole-second precision, dropping
        ' milliseconds so it compares cleanly with the second-truncated now below.
        Dim captured As Date =
            Date.SpecifyKind(offline.CapturedUtc,
                             DateTimeKind.Utc).ToLocalTime()
        Dim result As New Date(captured.Year,
                               captured.Month,
                               captured.Day,
                               captured.Hour,
                               captured.Minute,
                               captured.Second,
                               DateTimeKind.Local)
        ' An effective date from the review only changes the day; the captured clock time is kept.
        ' A capture at 14:30:05 with an effective date two days earlier yields that earlier day at
        ' 14:30:05, while a same-day effective date leaves the result unchanged.
        If review IsNot Nothing AndAlso review.EffectiveDate.HasValue Then
            captured = review.EffectiveDate.Value
            If captured.Date <> result.Date Then
                captured = review.EffectiveDate.Value
                result = captured.Date.Add(result.TimeOfDay)
            End If
        End If
        ' Now is truncated to seconds the same way; if the result lies in the future, e.g.
        ' effective day today but 14:30:05 not yet reached, the current second is returned
        ' instead.
        Dim now As Date = Date.Now
        now = New Date(now.Year, now.Month, now.Day,
                       now.Hour, now.Minute, now.Second,
                       DateTimeKind.Local)
        If result > now Then Return now
        Return result
    End Function

    ''' <summary>
    ''' Builds a new object holding only the listed properties, deep-cloned so later edits to the
    ''' copy (such as setting shift_id) leave the request body unchanged; names absent from the body
    ''' are skipped, while a property present with a JSON null is copied as null.
    ''' </summary>
    Private Shared Function CopyFields(body As JObject,
                                       names As String()) As JObject
        Dim out As New JObject()
        For Each name As String In names
            If body(name) IsNot Nothing Then out.Add(name, body(name).DeepClone())
        Next
        Return out
    End Function

    Private Shared Sub DesktopShiftResult(outcome As Outcome,
                                          offline As OfflineCapture,
                                          reasons As List(Of SilaWebRejection),
                                          review As DesktopReview)
        ' The response merges the offline envelope and the review JSON at the top level;
        ' JObject.Add throws on a duplicate name, so their keys must stay distinct from each other
        ' and from review.
        Dim result As JObject = OfflineJson(offline)
        For Each prop As JProperty In DesktopReviewJson(review).Properties()
            result.Add(prop.Name, prop.Value)
        Next
        ' Each reason becomes a code/field pair in the order given, which is why callers insert
        ' the headline reason at index 0.
        Dim review2 As New JArray()
        For Each reason As SilaWebRejection In reasons
            review2.Add(New JObject(
                New JProperty("code", reason.Code),
                New JProperty("field", reason.Field)))
        Next
        result.Add("review", review2)
        ' The first reason's code becomes the result code; with no reasons the outcome is tagged
        ' offline.
        outcome.ResultCode = If(reasons.Count > 0, reasons(0).Code, "offline")
        outcome.ResultJson = result.ToString(Formatting.None)
    End Sub

    Private Shared Function DesktopShiftWaiting(
            c As SqlConnection, tx As SqlTransaction,
            offline As OfflineCapture, shiftId As Long,
            reasons As List(Of SilaWebRejection),
            review As DesktopReview) As Outcome

        ' Waiting outcomes are unposted and flagged as having no side effects; a negative shift id
        ' is clamped to 0, and only a positive id gets a shift number lookup, otherwise DocumentNo
        ' stays empty.
        Dim outcome As New Outcome With {
            .State = "awaiting_approval", .SheetID = 0, .DocumentID = Math.Max(0, shiftId),
            .Posted = False, .NoSideEffects = True}
        outcome.DocumentNo = If(shiftId > 0, ShiftNoOf(c, tx, shiftId), "")
        DesktopShiftResult(outcome, offline, reasons, review)
        Return outcome
    End Function

    Private Shared Function ShiftActionShift(
            c As SqlConnection, tx As SqlTransaction,
            requestId As Guid, kind As String) As Long

        ' Yields -1 both when the ShiftAction table does not exist and when no row matches this
        ' request and kind, so callers read a negative value as not yet acted on; a matching row
        ' with a null ShiftID gives 0.
        Dim value As Object = VelratoStoreRepository.Scalar(c, tx,
            "IF OBJECT_ID(N'sila_web.ShiftAction',N'U') IS NULL " &
            "SELECT CONVERT(bigint,-1) ELSE " &
            "SELECT ISNULL((SELECT TOP(1) ISNULL(ShiftID,0) " &
            "FROM sila_web.ShiftAction WHERE RequestID=@r AND Kind=@k),-1)",
            "@r", requestId, "@k", kind)
        ' A null or DBNull scalar is given the same -1 meaning.
        If value Is Nothing OrElse IsDBNull(value) Then Return -1
        Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Amount3Text(value As Decimal) As String
        ' Decimal.Round uses banker's rounding by default, so 1.2345 shows as 1.234 and 1.2355 as
        ' 1.236; the format keeps three decimals and a dot separator.
        Return Decimal.Round(value, 3).ToString("0.000", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function DesktopShiftOpen(
            c As SqlConnection, tx As SqlTransaction, row As DataRow,
            user As WebUser, body As JObject,
            connectionString As String) As Outcome

        ' Unknown body fields are rejected first; the offline envelope is mandatory and is stamped
        ' on the request row before any review or shift check runs.
        Allow(body, "", ShiftOpenDesktopFields)
        Dim offline As OfflineCapture = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        StampOffline(c, tx, row, offline)
        Dim review As DesktopReview = ReviewDesktopDocument(c, tx, row, body)
        Dim shiftMoment As Date = BranchShiftMoment(body, review, offline)

        ' الحارس يفحص فشل الفتح أولاً: السند الجديد من الوردية التي افتُتحت
        ' يسبق ظهورها في نوافذ قاعدة الجهاز.
        Dim requestId As Guid = CType(row("RequestID"), Guid)
        Dim reasons As New List(Of SilaWebRejection)
        If review IsNot Nothing Then reasons.AddRange(review.Reasons)
        ' A negative result means this request has no recorded open action, so permission, schema
        ' and the already-open check run; when one is recorded, those checks are skipped and the
        ' open proceeds directly.
        If ShiftActionShift(c, tx, requestId, "open") < 0 Then
            RequireShiftEmployee(user, "shifts.open.access")
            RequireShiftSchema(c, tx)
            Dim guardShift As Long = CurrentShiftOf(c, tx, user.UserNo)
            ' The user already holds an open shift, so instead of failing, the request waits for
            ' approval against that shift, with a reason text giving the opening cash and, when
            ' opening_bank is present and not null, the opening bank amount.
            If guardShift > 0 Then
                Dim reason As String =
                    "افتتاح الخزينة: " & Amount3Text(
                        Amount(body, "opening_cash", "opening_cash", False))
                If body("opening_bank") IsNot Nothing AndAlso
                    body("opening_bank").Type <> JTokenType.Null Then
                    reason &= " — افتتاح المصرف: " & Amount3Text(
                        Amount(body, "opening_bank", "opening_bank", False))
                End If
                ' يظل الافتتاح المكرر بانتظار الاعتماد حتى لو سبقه فشل فرعي.
                reasons.Insert(0, New SilaWebRejection(
                    DesktopShiftAlreadyOpenCode, reason))
                Return DesktopShiftWaiting(c, tx, offline, guardShift, reasons, review)
            End If
        End If

        ' الخادم يحسب رقم الوردية ويكتب حدث الفتح كوردية العمل.
        Dim result As Outcome = ShiftOpen(c, tx, row, user,
            CopyFields(body, {"version", "opening_cash", "opening_bank", "note"}),
            connectionString)
        ' Only version, the opening amounts and note were forwarded to ShiftOpen. Its DocumentID
        ' is the new shift id, and the retiming update keys on it, touching the shift only while
        ' its status is still 0 and the member row only while membership is still 0, so a shift
        ' closed in between keeps its server times.
        Dim shiftId As Long = result.DocumentID
        ' تصحيح وقت الفتح إلى لحظة الالتقاط ما دامت الوردية مفتوحة.
        VelratoStoreRepository.Exec(c, tx,
            "UPDATE dbo.TblUserShift SET OpenDate=@d,OpenTime=@t " &
            "WHERE ShiftID=@s AND ISNULL(ShiftStatus,0)=0;" &
            "UPDATE dbo.TblUserShiftMember SET JoinDate=@d,JoinTime=@t " &
            "WHERE ShiftID=@s AND UserNo=@u AND ISNULL(MemberStatus,0)=0",
            "@d", shiftMoment.Date, "@t", shiftMoment.TimeOfDay,
            "@s", shiftId, "@u", user.UserNo)
        ' DesktopShiftCarryNo receives the reason list after the shift exists; whatever reasons
        ' remain are reported in the review array and the first one sets ResultCode, while the
        ' open itself stays posted.
        DesktopShiftCarryNo(c, tx, body, shiftId, reasons)
        result.HistoryText = "فتح وردية من العمل دون اتصال"
        DesktopShiftResult(result, offline, reasons, review)
        Return result
    End Function

    Private Shared Function DesktopShiftClose(
            c As SqlConnection, tx As SqlTransaction, row As DataRow,
            user As WebUser, body As JObject,
            connectionString As String,
            Optional acceptRemarks As Boolean = False) As Outcome

        ' إقفال الفرع يُعالَج بمساره الخاص.
        If IsBranchShiftClose(body) Then
            ' Branch closes leave before field whitelisting, so ShiftCloseDesktopFields does not
            ' apply to them.
            Return DesktopShiftCloseBranch(c, tx, row, user, body,
                                           connectionString, acceptRemarks)
        End If
        Allow(body, "", ShiftCloseDesktopFields)
        ' صلاحية إقفال الوردية مطلوبة.
        Demand(user, "shifts.close.access", "kind")
        Dim offline As OfflineCapture = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        StampOffline(c, tx, row, offline)
        Dim review As DesktopReview = ReviewDesktopDocument(c, tx, row, body)
        ' Unlike opening, which uses BranchShiftMoment, the close time comes from
        ' DesktopShiftMoment: the captured second, optionally moved to the review's effective day,
        ' never later than now.
        Dim shiftMoment As Date = DesktopShiftMoment(review, offline)
        RequireShiftSchema(c, tx)
        Dim requestId As Guid = CType(row("RequestID"), Guid)
        Dim accounts As JArray = TryCast(body("accounts"), JArray)
        ' Between 1 and 50 account counts are required; a missing or non-array value is rejected
        ' the same way as an empty one.
        If accounts Is Nothing OrElse accounts.Count < 1 OrElse accounts.Count > 50 Then
            Throw New SilaWebRejection("WEB_SHIFT_COUNT_REQUIRED", "accounts")
        End If

        ' أرقام الجرود معروضة في الاعتماد للمدير— لا الأرصدة الظاهرة للمحاسب—.
        Dim headings As New List(Of String)()
        For Each item As JToken In accounts
            Dim account As JObject = TryCast(item, JObject)
            If account Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "accounts")
            ' Any type other than bank, including a missing one, is labelled as the cash box;
            ' counted is read as a required amount.
            Dim type As String = If(account("type") Is Nothing, "", CStr(account("type")))
            headings.Add(If(type = "bank", "المصرف", "الخزينة") & ": " &
                         Amount3Text(Amount(account, "counted", "accounts.counted", True)))
        Next
        ' This summary of counted amounts is placed first in every waiting reason list of the
        ' close path, so it supplies the result code whenever the close waits.
        Dim countedSummary As New SilaWebRejection(
            DesktopShiftCountedCode, String.Join(" — ", headings))

        ' حارس المركز: إن أقفل هذا الطلب ورديته من قبل نتابع بها، وإلا نحدد
        ' الوردية المستهدفة ونجمع أسباب الانتظار قبل الإقفال.
        Dim reasons As New List(Of SilaWebRejection)()
        Dim closeTarget As Long = 0
        Dim batchForced As Boolean = False
        ' When this request already closed a shift that is no longer open, that shift is reused
        ' and every waiting check is skipped, so a retry is not held on a shift it already closed.
        Dim guardedShift As Long = ShiftActionShift(c, tx, requestId, "close")
        If guardedShift > 0 AndAlso Not ShiftIsOpen(c, tx, guardedShift) Then
            closeTarget = guardedShift
        Else
            Dim waitShift As Long = 0
            Dim openSeq As Long = 0
            closeTarget = DesktopCloseTarget(c, tx, row, user, body,
                                             reasons, waitShift, openSeq)
            ' Close facts are checked only when the target resolved with no reasons; review
            ' reasons are added either way.
            If reasons.Count = 0 Then
                DesktopCloseFacts(c, tx, row, closeTarget,
                                  offline, shiftMoment, openSeq, reasons)
            End If
            If review IsNot Nothing Then reasons.AddRange(review.Reasons)
            ' In batch mode soft codes are dropped; batchForced is captured before removal and
            ' later stops the close time from being rewritten.
            If acceptRemarks Then
                ' في الدفعة تمرّ الرموز الناعمة، ويُحفظ إن كانت المستندات متأخرة.
                batchForced = reasons.Any(
                    Function(r) r.Code = DesktopShiftLateDocsCode)
                reasons.RemoveAll(Function(r) Array.IndexOf(
                    ShiftCloseSoftCodes, r.Code) >= 0)
            End If
            If reasons.Count > 0 Then
                reasons.Insert(0, countedSummary)
                ' The waiting outcome points at the resolved target or, when none was resolved
                ' (0), at waitShift, which DesktopCloseTarget set to the user's current or pending
                ' shift.
                Return DesktopShiftWaiting(c, tx, offline,
                                           If(closeTarget > 0, closeTarget, waitShift),
                                           reasons, review)
            End If
        End If
        Dim closeBody As JObject = CopyFields(body, {"version", "accounts", "note"})
        ' The copy is pinned to the resolved shift and confirm_pending is forced off, whatever the
        ' client sent.
        closeBody("shift_id") = closeTarget
        closeBody("confirm_pending") = False
        Dim closeResult As Outcome = Nothing
        Dim noteSupplied As Boolean = False
        ' The loop retries at most once: in batch mode a first note-required rejection fills in
        ' the batch note and tries again, and a second one no longer matches that filter. Wait
        ' codes become a waiting outcome with only the counted summary and that code; any other
        ' rejection propagates to the caller.
        Do
            Try
                closeResult = ShiftClose(c, tx, row, user, closeBody,
                                         connectionString)
                Exit Do
            Catch ex As SilaWebRejection When acceptRemarks AndAlso
                    Not noteSupplied AndAlso
                    ex.Code = "WEB_SHIFT_NOTE_REQUIRED"
                ' ملاحظة السند تغني عن ملاحظة الإقفال منفردة.
                noteSupplied = True
                closeBody("note") = BatchShiftCloseNote
            Catch ex As SilaWebRejection When Array.IndexOf(
                    ShiftCloseWaitCodes, ex.Code) >= 0
                Dim reviewWaitReasons As New List(Of SilaWebRejection) From {
                    countedSummary, New SilaWebRejection(ex.Code, ex.Field)}
                Return DesktopShiftWaiting(c, tx, offline, closeTarget, reviewWaitReasons, review)
            End Try
        Loop
        ' عند تأخر المستندات يبقى وقت الإقفال كما سجله الخادم.
        If batchForced Then
            closeResult.HistoryText = "إقفال وردية من العمل دون اتصال"
            DesktopShiftResult(closeResult, offline,
                               New List(Of SilaWebRejection)(), review)
            Return closeResult
        End If
        ' وقت أعضاء الوردية وسند تصفيتهم = توقيت الإقفال الحقيقي.
        VelratoStoreRepository.Exec(c, tx,
            "UPDATE m SET LeaveDate=@d,LeaveTime=@t FROM dbo.TblUserShiftMember m " &
            "JOIN dbo.TblUserShift s ON s.ShiftID=m.ShiftID " &
            "WHERE m.ShiftID=@s AND ISNULL(m.MemberStatus,0)=1 " &
            "AND ISNULL(s.ShiftStatus,0)<>0 AND m.LeaveDate=s.CloseDate " &
            "AND ABS(DATEDIFF(second,m.LeaveTime,s.CloseTime))<=2;" &
            "UPDATE n SET DocumentDate=@d " &
            "FROM dbo.TblQaidNo n WHERE n.QaidID IN(" &
            "SELECT SettlementQaidID FROM dbo.TblUserShiftAccountClose " &
            "WHERE ShiftID=@s AND ISNULL(SettlementQaidID,0)<>0 " &
            "UNION SELECT CashSettlementQaidID FROM dbo.TblUserShift " &
            "WHERE ShiftID=@s AND ISNULL(CashSettlementQaidID,0)<>0 " &
            "UNION SELECT BankSettlementQaidID FROM dbo.TblUserShift " &
            "WHERE ShiftID=@s AND ISNULL(BankSettlementQaidID,0)<>0);" &
            "UPDATE dbo.TblUserShift " &
            "SET CloseDate=@d,CloseTime=@t WHERE ShiftID=@s AND ISNULL(ShiftStatus,0)<>0",
            "@d", shiftMoment.Date, "@t", shiftMoment.TimeOfDay, "@s", closeTarget)
        closeResult.HistoryText = "إقفال وردية من العمل دون اتصال"
        DesktopShiftResult(closeResult, offline,
                           New List(Of SilaWebRejection)(), review)
        Return closeResult
    End Function

    ' الهدف الحقيقي، أو الانتظار إن فتحت الوردية نفسها تحت اسم مؤقت.
    Private Shared Function DesktopCloseTarget(
            c As SqlConnection, tx As SqlTransaction, row As DataRow,
            user As WebUser, body As JObject, reasons As List(Of SilaWebRejection),
            ByRef waitShift As Long, ByRef openSeq As Long) As Long

        ' waitShift starts as the user's current shift and openSeq at 0; both are ByRef outputs
        ' the caller uses when the close waits or its facts are checked.
        Dim current As Long = CurrentShiftOf(c, tx, user.UserNo)
        waitShift = current
        openSeq = 0
        Dim openedId As Long = 0
        ' With open_ref, the shift was opened offline. The ref must be digits, a dash and a two-
        ' or three-digit suffix equal to this request's device, e.g. 1234-07 for device 07,
        ' otherwise the envelope is rejected.
        If body("open_ref") IsNot Nothing AndAlso body("open_ref").Type <> JTokenType.Null Then
            Dim device As String = Convert.ToString(row("OfflineDevice"),
                                                    CultureInfo.InvariantCulture)
            Dim openRef As String = Text(body, "open_ref", 40, "open_ref")
            If Not Regex.IsMatch(openRef, "^[0-9]{1,30}-[0-9]{2,3}$") OrElse
                    Not openRef.EndsWith("-" & device, StringComparison.Ordinal) Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "open_ref")
            End If
            ' Looks up that device's shift.open request for the ref, preferring a done one and
            ' otherwise taking the newest awaiting one.
            Dim openWait As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT TOP(1) State,ISNULL(DocumentID,0) DocumentID,ISNULL(Seq,0) Seq " &
                "FROM sila_web.Request WHERE Origin='desktop' AND OfflineDevice=@d " &
                "AND OfflineRef=@r AND Kind='shift.open' " &
                "AND State IN('done','awaiting_approval') " &
                "ORDER BY CASE WHEN State='done' THEN 0 ELSE 1 END,ReceivedUtc DESC",
                "@d", device, "@r", openRef)
            ' A done open gives the real shift id and its Seq. Anything else makes the close wait
            ' with a not-opened reason and target 0, pointing waitShift at the awaiting open's
            ' shift when it has one.
            If openWait.Rows.Count = 1 AndAlso
                    Convert.ToString(openWait.Rows(0)("State"), CultureInfo.InvariantCulture) = "done" Then
                openedId = Convert.ToInt64(openWait.Rows(0)("DocumentID"), CultureInfo.InvariantCulture)
                openSeq = Convert.ToInt64(openWait.Rows(0)("Seq"), CultureInfo.InvariantCulture)
            Else
                If openWait.Rows.Count = 1 AndAlso
                        Convert.ToInt64(openWait.Rows(0)("DocumentID"),
                                        CultureInfo.InvariantCulture) > 0 Then
                    waitShift = Convert.ToInt64(openWait.Rows(0)("DocumentID"),
                                                CultureInfo.InvariantCulture)
                End If
                reasons.Add(New SilaWebRejection(DesktopShiftNotOpenedCode, "open_ref"))
                Return 0
            End If
        Else
            ' Without open_ref, a positive shift_id is required.
            openedId = Id(body, "shift_id", "shift_id", True)
            If openedId <= 0 Then
                Throw New SilaWebRejection("WEB_ID_REQUIRED", "shift_id")
            End If
        End If
        ' A target that differs from the user's current shift is still returned, but it adds a
        ' not-current reason and waitShift then names the target.
        If openedId <> current Then
            waitShift = openedId
            reasons.Add(New SilaWebRejection(DesktopShiftNotCurrentCode, "shift_id"))
        End If
        Return openedId
    End Function

End Class
