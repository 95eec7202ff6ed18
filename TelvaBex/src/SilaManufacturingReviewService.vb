' Records, lists and opens review assignments for saved manufacturing drafts. Each assignment is
' an occurrence row linked both ways to a reminder row. Each entry point works within one
' transaction: the public methods and AddCenterRows open their own serializable one, while
' RecordWithin, ReadAuthorized and VerifyRecordedWithin use the caller's. AssertSource confirms
' the connection targets the configured company, Header locks and validates the document, and the
' permission evaluator checks the view key, and the approve key where needed. Revision
' fingerprints the draft, and that hash is stored on both rows, so later reads can detect changes;
' checks are repeated after writes and before commit so any drift rolls the work back.
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Data.SqlClient

Public NotInheritable Class SilaManufacturingReviewService
    ''' <summary>
    ''' Written to TblReminder.SourceKind when a reminder is created, used as a filter when
    ''' reminders are read back, and shown as the alert CategoryKey in the alert center.
    ''' </summary>
    Public Const ReminderKind As String = "ManufacturingReview"
    ''' <summary>
    ''' Stored as the reminder ActionType and required by every later read, so a reminder with the
    ''' same kind but another action is never treated as a review task.
    ''' </summary>
    Public Const ReminderAction As String = "mfgreview"

    ''' <summary>
    ''' Private constructor: all members are shared, so no instance is ever created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Runs a parameterised SELECT on the given connection and transaction and buffers all rows
    ''' into a DataTable. args are read as alternating name/value pairs, so callers pass an even
    ''' count; a Nothing value is sent as DBNull.
    ''' </summary>
    Private Shared Function Query(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray args As Object()) As DataTable
        Using cmd As New SqlCommand(sql, con, tx)
            For i = 0 To args.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next

            Using adp As New SqlDataAdapter(cmd)
                Dim table As New DataTable()
                adp.Fill(table)
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Same parameter handling as Query, but for statements whose result set is not needed; it
    ''' enlists in the caller's transaction, so the caller's rollback undoes the write.
    ''' </summary>
    Private Shared Sub Execute(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray args As Object())
        Using cmd As New SqlCommand(sql, con, tx)
            For i = 0 To args.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next

            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Runs an INSERT batch and returns the single id it reports. Only a one-column result set
    ''' whose column is named tag counts; other result sets are drained and ignored. Exactly one
    ''' such row with a positive value is required, otherwise it throws so the caller's transaction
    ''' is not committed. For example, an insert that reports no id, or reports two, leaves sets at
    ''' 0 or 2 and throws.
    ''' </summary>
    Private Shared Function WriteId(con As SqlConnection, tx As SqlTransaction, sql As String, tag As String,
                                    ParamArray args As Object()) As Long
        Using cmd As New SqlCommand(sql, con, tx)
            For i = 0 To args.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next

            Dim value As Long = 0
            Dim sets As Integer = 0

            Using reader = cmd.ExecuteReader()
                ' The reader must be walked through every result set with NextResult, because the
                ' id result comes after the insert's own output in the batch.
                Do
                    If reader.FieldCount = 1 AndAlso reader.GetName(0) = tag Then
                        Do While reader.Read()
                            value = reader.GetInt64(0)
                            sets += 1
                        Loop
                    Else
                        Do While reader.Read()
                        Loop
                    End If
                Loop While reader.NextResult()
            End Using

            If sets <> 1 OrElse value <= 0 Then
                Throw New InvalidOperationException("لم تثبت هوية طلب المراجعة المحفوظ؛ تراجعت العملية.")
            End If

            Return value
        End Using
    End Function

    ''' <summary>
    ''' Reads an integer column as Long, treating DBNull as 0; later checks therefore see a missing
    ''' id or user as 0, which the positive-value guards reject.
    ''' </summary>
    Private Shared Function Number(row As DataRow, field As String) As Long
        Return If(row.IsNull(field), 0L, Convert.ToInt64(row(field), CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Loads the invoice row with HOLDLOCK, together with its sheet's DocumentType, so the row
    ''' stays locked until the transaction ends. The sheet argument must equal the invoice's own
    ''' DocumentType, the joined sheet type must be 14, and Del must be 0. Any other case throws
    ''' UnauthorizedAccessException, which callers such as AddCenterRows treat as the draft being
    ''' unavailable.
    ''' </summary>
    Private Shared Function Header(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As DataRow
        Dim table = Query(con, tx,
            "SELECT f.*,s.DocumentType AS __ReviewType " &
            "FROM dbo.TblFatora f WITH(HOLDLOCK) " &
            "JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=f.DocumentType " &
            "WHERE f.FatoraID=@id AND f.DocumentType=@sheet",
            "@id", invoice, "@sheet", sheet)

        If table.Rows.Count <> 1 OrElse Number(table.Rows(0), "__ReviewType") <> 14L OrElse
           Number(table.Rows(0), "Del") <> 0 Then
            Throw New UnauthorizedAccessException("مذكرة المراجعة غير متاحة في هذه الشركة.")
        End If
        Return table.Rows(0)
    End Function

    ''' <summary>
    ''' Builds the permission context for the document's view key from the header: SaveUser becomes
    ''' the owner, and DocumentType and StoreID scope the check. A null SaveUser reads as 0 and
    ''' passes, but a negative one throws, as does a missing catalog entry.
    ''' </summary>
    Private Shared Function Context(header As DataRow) As VelratoPermissionContext
        Dim definition = SilaPermissionCatalog.Find(SilaPermissionCatalog.DocumentPermissionKey(14, "View"))
        If definition Is Nothing OrElse Number(header, "SaveUser") < 0 Then Throw New UnauthorizedAccessException("تعذر التحقق من صلاحية المصدر.")
        Return New VelratoPermissionContext With {.ResourceKey = definition.ResourceKey, .OwnerUserNo = Number(header, "SaveUser"), .SheetID = Number(header, "DocumentType"), .StoreID = Number(header, "StoreID")}
    End Function

    ''' <summary>
    ''' Opens a separate connection from the resolved company connection string and compares its
    ''' source binding with the binding seen on con/tx. A mismatch means the caller's connection
    ''' points elsewhere, so it throws. Only after the comparison does it take the company read lock
    ''' inside the caller's transaction.
    ''' </summary>
    Private Shared Sub AssertSource(con As SqlConnection, tx As SqlTransaction)
        Dim cs = SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
        Using outer As New SqlConnection(cs)
            outer.Open()
            If SilaPermissionPriorPolicyStore.ReadSourceBinding(outer, Nothing) <> SilaPermissionPriorPolicyStore.ReadSourceBinding(con, tx) Then
                Throw New UnauthorizedAccessException("تغير اتصال الشركة أثناء المراجعة.")
            End If
        End Using
        SilaPermissionPriorPolicyStore.LockCompanyForRead(con, tx)
    End Sub

    ''' <summary>
    ''' Decides whether a given user may be assigned the review. Non-positive numbers are rejected
    ''' at once. The user must join to exactly one security group row; that row feeds
    ''' EvaluateForUser with the document's view key and context, and only ExecuteAllowed matters.
    ''' </summary>
    Private Shared Function RecipientAllowed(con As SqlConnection, tx As SqlTransaction, userNo As Long, header As DataRow) As Boolean
        If userNo <= 0 Then Return False
        Dim user = Query(con, tx,
            "SELECT s.* FROM dbo.TblUser u WITH(HOLDLOCK) JOIN dbo.TblSecurity s WITH(HOLDLOCK) ON s.GroupNo=u.GroupNo WHERE u.UserNo=@user",
            "@user", userNo)
        If user.Rows.Count <> 1 Then Return False

        Return SilaPermissionEvaluator.EvaluateForUser(userNo, user.Rows(0),
                                                       SilaPermissionCatalog.DocumentPermissionKey(14, "View"),
                                                       Context(header), False).ExecuteAllowed
    End Function

    ''' <summary>
    ''' Checks the acting user through Evaluate, which takes no user number here. The view key is
    ''' always required. When needsApprove is True, the approve key must also pass; either failure
    ''' throws UnauthorizedAccessException.
    ''' </summary>
    Private Shared Sub AssertActor(header As DataRow, needsApprove As Boolean)
        Dim ctx = Context(header)
        Dim view = SilaPermissionEvaluator.Evaluate(SilaPermissionCatalog.DocumentPermissionKey(14, "View"), ctx, False)
        If Not view.ExecuteAllowed OrElse (needsApprove AndAlso Not SilaPermissionEvaluator.Evaluate(SilaPermissionCatalog.DocumentPermissionKey(14, "Approve"), ctx, False).ExecuteAllowed) Then
            Throw New UnauthorizedAccessException("صلاحية مراجعة مذكرة التصنيع غير متاحة.")
        End If
    End Sub

    ''' <summary>
    ''' Lists users who could be assigned a review of a saved draft. Columns i and no both carry the
    ''' user number, and name carries UserName. Only drafts with DocumentWait = 1 qualify, and the
    ''' caller must hold both view and approve rights.
    ''' </summary>
    Public Shared Function Recipients(connectionString As String, invoice As Long, sheet As Long) As DataTable
        Dim result As New DataTable()
        result.Columns.Add("i", GetType(Long))
        result.Columns.Add("no", GetType(Long))
        result.Columns.Add("name", GetType(String))

        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                AssertSource(con, tx)
                Dim header = SilaManufacturingReviewService.Header(con, tx, invoice, sheet)
                If Number(header, "DocumentWait") <> 1 Then Throw New InvalidOperationException("اختيار مكلف المراجعة يخص المسودة المحفوظة.")
                AssertActor(header, True)

                ' Each user with UserNo above 0 is tested one by one with RecipientAllowed, in
                ' UserNo order; ineligible users are left out rather than causing an error.
                For Each row As DataRow In Query(con, tx, "SELECT UserNo,UserName FROM dbo.TblUser WITH(HOLDLOCK) WHERE UserNo>0 ORDER BY UserNo").Rows
                    Dim no = Number(row, "UserNo")
                    If RecipientAllowed(con, tx, no, header) Then
                        result.Rows.Add(no, no, Convert.ToString(row("UserName")))
                    End If
                Next

                ' Rights are checked again after the scan, so a change during the loop throws and
                ' the transaction is rolled back instead of returning a stale list.
                AssertActor(header, True)
                tx.Commit()
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Fingerprints the draft as an upper-case hex SHA-256 (64 characters, dashes removed) over
    ''' every row of eight tables for the invoice and sheet. Columns in runtime are skipped, so
    ''' edits, saves, locks, prints and reminder bookkeeping do not change the hash.
    ''' </summary>
    Private Shared Function Revision(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As String
        Dim seed As New StringBuilder()
        Dim runtime As New HashSet(Of String)(New String() {"RowVersion", "EditUser", "EditDate", "EditTime", "SaveDate",
                                                           "SaveTime", "FatoraBusy", "FatoraPrinted", "ReminderDate",
                                                           "ReminderTime", "ReminderLeadMinutes", "ReminderNote",
                                                           "ReminderOpenedUser", "ReminderOpenedDate", "ReminderOpenedTime"},
                                              StringComparer.OrdinalIgnoreCase)
        For Each table In New String() {"TblFatora", "TblFatoraHaraka", "TblFatoraExpense", "TblManufacturingBatch",
                                      "TblManufacturingBatchOutput", "TblManufacturingBatchContribution",
                                      "TblManufacturingBatchExpenseOrigin", "TblManufacturingDemandLink"}
            Dim data = Query(con, tx, "SELECT * FROM dbo.[" & table & "] WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet",
                             "@id", invoice, "@sheet", sheet)
            seed.Append(table).AppendLine()
            Dim rows As New List(Of String)
            For Each row As DataRow In data.Rows
                Dim item As New StringBuilder()
                For Each column As DataColumn In data.Columns
                    If runtime.Contains(column.ColumnName) Then Continue For
                    Dim raw = row(column)
                    ' Each value gets a type prefix: N for null, B for Base64 bytes, D for an ISO
                    ' round-trip date, V for invariant text. It is then written as
                    ' name:length:value; so adjacent values cannot run together. For example, a
                    ' column Qty holding 5 becomes "V5", written as Qty:2:V5;.
                    Dim value = If(raw Is DBNull.Value, "N",
                                   If(TypeOf raw Is Byte(), "B" & Convert.ToBase64String(DirectCast(raw, Byte())),
                                      If(TypeOf raw Is DateTime, "D" & CType(raw, Date).ToString("O", CultureInfo.InvariantCulture),
                                         "V" & Convert.ToString(raw, CultureInfo.InvariantCulture))))
                    item.Append(column.ColumnName).Append(":"c).Append(value.Length).Append(":"c).Append(value).Append(";"c)
                Next
                rows.Add(item.ToString())
            Next
            ' Rows are sorted ordinally before hashing, so the order in which SQL Server returns
            ' them does not change the result.
            For Each line In rows.OrderBy(Function(value) value, StringComparer.Ordinal)
                seed.Append(line).AppendLine()
            Next
        Next

        Using sha = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(seed.ToString()))).Replace("-", "")
        End Using
    End Function

    ''' <summary>
    ''' Creates, or reuses, the review assignment of the current draft to target inside the caller's
    ''' transaction, and does not commit. The transaction must belong to con, the preview must
    ''' require source review, and target must be positive; otherwise it throws before any write.
    ''' </summary>
    Friend Shared Function RecordWithin(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long,
                                        preview As VelratoInventoryValuationPreview, target As Long) As SilaManufacturingReviewSource
        If tx Is Nothing OrElse tx.Connection IsNot con OrElse preview Is Nothing OrElse Not preview.NeedsSourceReview OrElse target <= 0 Then
            Throw New InvalidOperationException("لم يُحدد محاسب مخول للمراجعة؛ بقيت المسودة دون اعتماد أو إرسال.")
        End If

        AssertSource(con, tx)
        Dim header = SilaManufacturingReviewService.Header(con, tx, invoice, sheet)
        If Number(header, "DocumentWait") <> 1 Then Throw New InvalidOperationException("لا تُستبدل حالة مستند معتمد بطلب مراجعة.")
        AssertActor(header, True)
        ' The assignee must be able to view the draft under its own permissions before anything is
        ' stored.
        If Not RecipientAllowed(con, tx, target, header) Then Throw New UnauthorizedAccessException("مكلف المراجعة لا يملك عرض هذه المذكرة ودفترها ونطاقها.")

        Dim revisionKey = Revision(con, tx, invoice, sheet)
        ' Reason codes are reduced to distinct integers and sorted as text, so their order is
        ' stable for comparison. For example, reasons 12, 3 and 3 give "12,3", because "12" sorts
        ' before "3" ordinally.
        Dim reasons = String.Join(",", preview.ReviewIssues.Select(Function(value) CInt(value.Reason).ToString(CultureInfo.InvariantCulture)).Distinct().OrderBy(Function(value) value, StringComparer.Ordinal))
        ' UPDLOCK,HOLDLOCK keeps a parallel call from inserting a second occurrence for the same
        ' revision between this check and the insert.
        Dim existing = Query(con, tx,
            "SELECT * FROM dbo.TblManufacturingReviewOccurrence WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet AND SourceRevision=@rev",
            "@id", invoice, "@sheet", sheet, "@rev", revisionKey)

        Dim occurrence As Long
        Dim reminder As Long
        Dim requester = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        ' One occurrence per draft revision: an existing one is reused only if target and reasons
        ' match. It keeps its original RequestedBy; a different target or reason set throws a
        ' concurrency error.
        If existing.Rows.Count = 1 Then
            If Number(existing.Rows(0), "TargetUserNo") <> target OrElse CStr(existing.Rows(0)("ReasonCodes")) <> reasons Then
                Throw New Data.DBConcurrencyException("هذه النسخة مكلفة بالفعل؛ افتح طلب المراجعة المحفوظ بدلاً من إنشاء تكليف آخر.")
            End If
            occurrence = Number(existing.Rows(0), "OccurrenceID")
            reminder = Number(existing.Rows(0), "ReminderID")
            requester = Number(existing.Rows(0), "RequestedBy")
        Else
            ' The occurrence is inserted first because the reminder stores its id as SourceID; the
            ' reminder id is then written back onto the occurrence, giving the two-way link that
            ' later joins require.
            occurrence = WriteId(con, tx,
                "DECLARE @ids TABLE(ID bigint); " &
                "INSERT dbo.TblManufacturingReviewOccurrence(FatoraID,DocumentType,SourceRevision,ReasonCodes,TargetUserNo,RequestedBy,CreatedAt) " &
                "OUTPUT INSERTED.OccurrenceID INTO @ids VALUES(@id,@sheet,@rev,@codes,@user,@actor,SYSUTCDATETIME()); " &
                "SELECT ID AS __SilaReviewOccurrenceID FROM @ids;",
                "__SilaReviewOccurrenceID",
                "@id", invoice, "@sheet", sheet, "@rev", revisionKey, "@codes", reasons, "@user", target,
                "@actor", VelratoWorkspaceAuthorizationService.CurrentUserNumber())

            ' The reminder fires immediately with LeadMinutes 0 and State 0, and carries the
            ' revision hash in SourceStamp, which ReadAuthorized and VerifyRecordedWithin compare
            ' with the occurrence's SourceRevision.
            reminder = WriteId(con, tx,
                "DECLARE @ids TABLE(ID bigint); " &
                "INSERT dbo.TblReminder(SourceKind,SourceSheetID,SourceID,TargetUserNo,EventAt,LeadMinutes,FireAt,Title,AlertText,ActionType,State,SourceStamp,SaveUser,SaveDate,SaveTime,Del) " &
                "OUTPUT INSERTED.ReminderID INTO @ids VALUES(@kind,@sheet,@occurrence,@user,GETDATE(),0,GETDATE(),@title,@text,@action,0,@rev,@actor,CONVERT(date,GETDATE()),CONVERT(time(0),GETDATE()),0); " &
                "SELECT ID AS __SilaReviewReminderID FROM @ids;",
                "__SilaReviewReminderID",
                "@kind", ReminderKind, "@sheet", sheet, "@occurrence", occurrence, "@user", target,
                "@title", "مذكرة تصنيع تحتاج مراجعة", "@text", "المسودة محفوظة ولم تُعتمد. افتح المصدر لمراجعة بيانات الكلفة أو ربطها التاريخي.",
                "@action", ReminderAction, "@rev", revisionKey, "@actor", VelratoWorkspaceAuthorizationService.CurrentUserNumber())

            Execute(con, tx, "UPDATE dbo.TblManufacturingReviewOccurrence SET ReminderID=@reminder WHERE OccurrenceID=@occurrence",
                    "@reminder", reminder, "@occurrence", occurrence)
        End If

        ' A reused occurrence whose ReminderID is still null reads as 0 here, so an incompletely
        ' linked assignment is refused.
        If reminder <= 0 Then Throw New InvalidOperationException("لم يكتمل ربط طلب المراجعة؛ لم يُرسل تكليف.")
        ' Rights, recipient eligibility and the draft hash are all checked again after the writes;
        ' any change throws so the caller's transaction can roll everything back.
        AssertActor(header, True)
        If Not RecipientAllowed(con, tx, target, header) OrElse Revision(con, tx, invoice, sheet) <> revisionKey Then
            Throw New Data.DBConcurrencyException("تغيرت المسودة أو صلاحية المكلف أثناء حفظ طلب المراجعة.")
        End If

        Return New SilaManufacturingReviewSource With {
            .OccurrenceID = occurrence, .ReminderID = reminder, .FatoraID = invoice,
            .SheetID = sheet, .SourceRevision = revisionKey, .ReasonCodes = reasons,
            .ExpectedTarget = target, .ExpectedRequester = requester}
    End Function

    ''' <summary>
    ''' Returns the review task for reminderId only if userNo is the current user and also the
    ''' assignee. The joined reminder must still match the occurrence on id, sheet, target and
    ''' revision stamp, with the right kind and action and not deleted. A missing or refused task
    ''' gives Nothing, but Header can still throw when the document itself is gone or deleted.
    ''' </summary>
    Friend Shared Function ReadAuthorized(con As SqlConnection, tx As SqlTransaction, reminderId As Long, userNo As Long) As SilaManufacturingReviewSource
        If userNo <= 0 OrElse userNo <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() Then Return Nothing
        AssertSource(con, tx)
        Dim table = Query(con, tx,
            "SELECT o.*,r.State AS __ReminderState " &
            "FROM dbo.TblManufacturingReviewOccurrence o WITH(HOLDLOCK) " &
            "JOIN dbo.TblReminder r WITH(HOLDLOCK) ON r.ReminderID=o.ReminderID AND r.SourceID=o.OccurrenceID " &
            "AND r.SourceSheetID=o.DocumentType AND r.TargetUserNo=o.TargetUserNo " &
            "WHERE r.ReminderID=@id AND r.SourceKind=@kind AND r.ActionType=@action AND r.SourceStamp=o.SourceRevision AND r.Del=0 AND o.TargetUserNo=@user",
            "@id", reminderId, "@kind", ReminderKind, "@action", ReminderAction, "@user", userNo)
        If table.Rows.Count <> 1 Then Return Nothing

        Dim row = table.Rows(0)
        Dim invoice = Number(row, "FatoraID")
        Dim sheet = Number(row, "DocumentType")
        Dim header = SilaManufacturingReviewService.Header(con, tx, invoice, sheet)
        If Not RecipientAllowed(con, tx, userNo, header) Then Return Nothing
        ' RecipientDone and ReadRecorded are derived from whether their timestamps are set, and
        ' DeliveryState is the reminder's State.
        Return New SilaManufacturingReviewSource With {
            .OccurrenceID = Number(row, "OccurrenceID"), .ReminderID = reminderId,
            .FatoraID = invoice, .SheetID = sheet, .RecipientDone = Not row.IsNull("RecipientDoneAt"),
            .ReadRecorded = Not row.IsNull("ReadAt"), .DeliveryState = CInt(row("__ReminderState")),
            .ExpectedTarget = Number(row, "TargetUserNo"), .ExpectedRequester = Number(row, "RequestedBy"),
            .SourceRevision = CStr(row("SourceRevision")), .ReasonCodes = CStr(row("ReasonCodes"))}
    End Function

    ''' <summary>
    ''' Re-reads a recorded assignment inside the caller's transaction and compares it field by
    ''' field with item, throwing DBConcurrencyException on any difference. The comparison covers
    ''' the link, document, target, requester, reasons and stored revision. It also checks that the
    ''' draft is still saved (DocumentWait = 1), that the actor still has view and approve rights,
    ''' that the target may still view it, and that the recomputed hash still equals the recorded
    ''' one.
    ''' </summary>
    Friend Shared Sub VerifyRecordedWithin(con As SqlConnection, tx As SqlTransaction, item As SilaManufacturingReviewSource, actor As Long)
        If actor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() Then Throw New UnauthorizedAccessException("تغير المستخدم قبل تثبيت طلب المراجعة.")
        AssertSource(con, tx)
        Dim table = Query(con, tx,
            "SELECT o.* FROM dbo.TblManufacturingReviewOccurrence o WITH(HOLDLOCK) JOIN dbo.TblReminder r WITH(HOLDLOCK) " &
            "ON r.ReminderID=o.ReminderID AND r.SourceID=o.OccurrenceID AND r.SourceSheetID=o.DocumentType AND r.TargetUserNo=o.TargetUserNo " &
            "WHERE o.OccurrenceID=@id AND o.ReminderID=@reminder AND r.SourceKind=@kind AND r.ActionType=@action AND r.SourceStamp=o.SourceRevision AND r.Del=0",
            "@id", item.OccurrenceID, "@reminder", item.ReminderID, "@kind", ReminderKind, "@action", ReminderAction)
        If table.Rows.Count <> 1 Then Throw New Data.DBConcurrencyException("تغير ربط طلب المراجعة قبل التثبيت.")

        Dim row = table.Rows(0)
        If Number(row, "FatoraID") <> item.FatoraID OrElse Number(row, "DocumentType") <> item.SheetID Then
            Throw New Data.DBConcurrencyException("تغير مصدر طلب المراجعة.")
        End If

        Dim header = SilaManufacturingReviewService.Header(con, tx, item.FatoraID, item.SheetID)
        AssertActor(header, True)
        If Number(header, "DocumentWait") <> 1 OrElse Number(row, "TargetUserNo") <> item.ExpectedTarget OrElse Number(row, "RequestedBy") <> item.ExpectedRequester OrElse
           Not RecipientAllowed(con, tx, Number(row, "TargetUserNo"), header) OrElse CStr(row("ReasonCodes")) <> item.ReasonCodes OrElse
           CStr(row("SourceRevision")) <> item.SourceRevision OrElse item.SourceRevision <> Revision(con, tx, item.FatoraID, item.SheetID) Then
            Throw New Data.DBConcurrencyException("تغيرت المسودة أو صلاحية المكلف قبل تثبيت طلب المراجعة.")
        End If
    End Sub

    ''' <summary>
    ''' Reports whether the current user may open the task. Any exception, including a deleted
    ''' document, yields False rather than propagating.
    ''' </summary>
    Public Shared Function CanReadTask(connectionString As String, reminderId As Long, userNo As Long) As Boolean
        Try
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                    Dim allowed = ReadAuthorized(con, tx, reminderId, userNo) IsNot Nothing
                    tx.Commit()
                    Return allowed
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends one alert row per visible review reminder for the current user. It adds
    ''' ReviewReminderID to alerts if absent; the other columns set below must already exist in
    ''' alerts.
    ''' </summary>
    Friend Shared Sub AddCenterRows(alerts As DataTable, dueLimit As Date)
        If Not alerts.Columns.Contains("ReviewReminderID") Then alerts.Columns.Add("ReviewReminderID", GetType(Long))
        Dim cs = SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)

        Try
            Using con As New SqlConnection(cs)
                con.Open()
                Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                    Dim userNo = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
                    ' At most 300 reminders with State 0, 1 or 3 are read, in due order.
                    ' SnoozeUntil replaces FireAt when set. dueLimit is cut to midnight and one
                    ' day is added, so anything due at any time on the limit day is included; a
                    ' limit at 15:30 becomes a bound at the next midnight.
                    Dim rows = Query(con, tx,
                        "SELECT TOP(300) ReminderID,Title,AlertText,EventAt,FireAt FROM dbo.TblReminder WITH(HOLDLOCK) " &
                        "WHERE SourceKind=@kind AND TargetUserNo=@user AND Del=0 AND State IN(0,1,3) " &
                        "AND ISNULL(SnoozeUntil,FireAt)<DATEADD(day,1,@until) ORDER BY FireAt,ReminderID",
                        "@kind", ReminderKind, "@user", userNo, "@until", dueLimit.Date)
                    For Each row As DataRow In rows.Rows
                        Dim id = Number(row, "ReminderID")
                        Dim authorized As SilaManufacturingReviewSource = Nothing
                        ' Each reminder is authorized separately, so one unavailable draft drops
                        ' only its own row. Other exceptions reach the outer Catch, which ends the
                        ' loop and keeps rows already imported.
                        Try
                            authorized = ReadAuthorized(con, tx, id, userNo)
                        Catch ex As UnauthorizedAccessException
                            ' A deleted or unavailable draft only hides its own reminder.
                        End Try
                        If authorized Is Nothing Then Continue For
                        Dim alert = alerts.NewRow()
                        ' Text columns are pre-filled with "" and numeric columns with 0, so
                        ' columns not set below are not left as DBNull.
                        For Each column As DataColumn In alerts.Columns
                            If column.DataType Is GetType(String) Then alert(column) = ""
                            If column.DataType Is GetType(Integer) OrElse column.DataType Is GetType(Long) OrElse column.DataType Is GetType(Decimal) Then alert(column) = 0
                        Next
                        alert("AlertKind") = "Notification"
                        alert("DomainKey") = "Reminders"
                        alert("CategoryKey") = ReminderKind
                        alert("Severity") = 2
                        alert("Title") = Convert.ToString(row("Title"))
                        alert("AlertText") = Convert.ToString(row("AlertText"))
                        alert("CountValue") = Decimal.One
                        ' Only the date parts of EventAt and FireAt are shown.
                        alert("DocumentDate") = CDate(row("EventAt")).Date
                        alert("DueDate") = CDate(row("FireAt")).Date
                        alert("ActionType") = ReminderAction
                        alert("ActionCaption") = "فتح مذكرة المراجعة"
                        alert("ReviewReminderID") = id
                        TelvaBexAlertCenterService.ImportManufacturingReviewAlert(alerts, alert)
                    Next
                    tx.Commit()
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Opens the current user's review task and marks it read. When complete is True it also marks
    ''' it done and sets the reminder State to 2. Everything happens in one serializable transaction
    ''' and is committed only after the state is confirmed. The returned item reflects the state
    ''' after the update.
    ''' </summary>
    Public Shared Function ReadTask(connectionString As String, reminderId As Long,
                                    Optional complete As Boolean = False) As SilaManufacturingReviewSource
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Dim item = ReadAuthorized(con, tx, reminderId, VelratoWorkspaceAuthorizationService.CurrentUserNumber())
                If item Is Nothing Then Throw New UnauthorizedAccessException("طلب المراجعة غير متاح للمستخدم الحالي.")
                ' The hash is taken before the updates because the changes made here must not
                ' alter the draft; neither touched table is in Revision's list.
                Dim beforeRevision = Revision(con, tx, item.FatoraID, item.SheetID)

                ' COALESCE keeps the first ReadAt and RecipientDoneAt, so repeated calls do not
                ' move the timestamps; RecipientDoneAt is set only when @done is 1.
                Execute(con, tx,
                        "UPDATE dbo.TblManufacturingReviewOccurrence SET ReadAt=COALESCE(ReadAt,SYSUTCDATETIME())," &
                        "RecipientDoneAt=CASE WHEN @done=1 THEN COALESCE(RecipientDoneAt,SYSUTCDATETIME()) ELSE RecipientDoneAt END " &
                        "WHERE OccurrenceID=@occurrence",
                        "@done", complete, "@occurrence", item.OccurrenceID)
                If complete Then Execute(con, tx, "UPDATE dbo.TblReminder SET State=2 WHERE ReminderID=@id AND TargetUserNo=@user",
                                         "@id", reminderId, "@user", VelratoWorkspaceAuthorizationService.CurrentUserNumber())

                ' The task is read back with the same authorization; identity fields must match
                ' the first read exactly, otherwise the work is rolled back.
                Dim confirmed = ReadAuthorized(con, tx, reminderId, VelratoWorkspaceAuthorizationService.CurrentUserNumber())
                If confirmed Is Nothing Then Throw New UnauthorizedAccessException("تغير إذن المراجعة قبل تثبيت الإجراء.")
                If confirmed.OccurrenceID <> item.OccurrenceID OrElse confirmed.ReminderID <> item.ReminderID OrElse
                   confirmed.FatoraID <> item.FatoraID OrElse confirmed.SheetID <> item.SheetID OrElse
                   confirmed.ExpectedTarget <> item.ExpectedTarget OrElse confirmed.ExpectedRequester <> item.ExpectedRequester OrElse
                   confirmed.SourceRevision <> item.SourceRevision OrElse confirmed.ReasonCodes <> item.ReasonCodes Then
                    Throw New Data.DBConcurrencyException("تغيرت هوية طلب المراجعة أثناء الإجراء؛ تراجعت العملية.")
                End If
                ' The updates must be visible in the stored rows: ReadAt always, and for
                ' completion both RecipientDoneAt and State 2; otherwise the transaction is not
                ' committed.
                If Not confirmed.ReadRecorded OrElse (complete AndAlso (Not confirmed.RecipientDone OrElse confirmed.DeliveryState <> 2)) Then
                    Throw New Data.DBConcurrencyException("لم تثبت حالة طلب المراجعة في المخزن؛ تراجعت العملية.")
                End If
                If beforeRevision <> Revision(con, tx, item.FatoraID, item.SheetID) Then
                    Throw New Data.DBConcurrencyException("تغيرت المذكرة أثناء إجراء طلب المراجعة؛ تراجعت العملية.")
                End If

                tx.Commit()
                Return confirmed
            End Using
        End Using
    End Function
End Class
