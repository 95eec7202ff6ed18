' Builds and tracks outgoing document messages, and resolves the branch, project and budget
' dimensions that posted documents carry. For a message, the document's account is loaded and the
' text is composed from a typed caption or a default plus an optional HTTPS share link. The
' printed PDF is rendered and hashed into an outbox attachment, and the outcome is decorated with
' history text that WriteUserHistory later stores. SyncMessagingStatus periodically copies
' WhatsApp readiness and the dispatcher's terminal job states back into the message table.
' Dimension handling starts from the session context of LoadDimensionContext, then ResolveBranch
' and ResolveProject, and ends with the budget checks that require an explicit acknowledgement.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Security.Cryptography
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ' --- Desktop-owned communications are tracked from the mobile side ---
    '
    ' A WhatsApp message initiated from Sila Web is executed by the real-time
    ' dispatcher on the company's live desktop, so its queued state cannot imply
    ' success. Its terminal result is synchronised back from the dispatcher's
    ' outbox in SQL Server.

    Private Shared Function LoadDocumentAccount(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                                ByVal account As Integer) As MessageAccount
        ' The ISNULL wrappers make every text column come back as an empty string rather than
        ' DBNull.
        Dim t = VelratoStoreRepository.Table(c, tx,
            "SELECT TreeID,ISNULL(TreeNum,N'') TreeNum,ISNULL(TreeName,N'') TreeName," &
            "ISNULL(MobileNo,N'') MobileNo,ISNULL(ContCode,N'') ContCode " &
            "FROM dbo.TblTree WHERE TreeID=@a", "@a", account)
        ' Anything but exactly one row rejects, whether the account is missing or the match is
        ' ambiguous, and the field is reported against document_id.
        If t.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "document_id")
        Dim r = t.Rows(0)
        Return New MessageAccount() With {
            .TreeID = account, .TreeNum = TextOf(r, "TreeNum"), .TreeName = TextOf(r, "TreeName"),
            .MobileNo = TextOf(r, "MobileNo"), .CountryCode = TextOf(r, "ContCode")}
    End Function

    '   (caption + saved print share link)
    Private Shared Function DocumentMessageText(ByVal doc As MessageDocument, ByVal typed As String,
                                                ByVal shareUrl As String) As String
        ' A null or whitespace-only caption counts as no caption and falls back to the default
        ' message.
        Dim m = (If(typed, "")).Trim()
        If m = "" Then
            ' The default text uses the document number when there is one, otherwise the numeric
            ' document id.
            m = SilaWhatsAppReportSendWorkflow.BuildDefaultMessage(
                doc.SheetName, If(doc.DocumentNo <> "", doc.DocumentNo,
                doc.DocumentID.ToString(CultureInfo.InvariantCulture)))
        End If
        ' The link is appended on a new line only if the caption does not already contain it
        ' exactly, so the URL is never duplicated.
        If shareUrl <> "" AndAlso m.IndexOf(shareUrl, StringComparison.Ordinal) < 0 Then m &= vbLf & shareUrl
        ' The 2000-character limit is checked after the link is appended, so a typed caption under
        ' the limit can still be rejected once the URL is added.
        If m.Length > 2000 Then Throw New SilaWebRejection("WEB_TEXT_INVALID", "message")
        Return m
    End Function

    Private Shared Function ShareUrlOf(ByVal body As JObject) As String
        ' Text caps the raw value at 300 characters. An empty result means no link, not an error.
        Dim url = Text(body, "share_url", 300, "share_url")
        If url = "" Then Return ""
        Dim probe As Uri = Nothing
        If url.StartsWith("https://", StringComparison.Ordinal) AndAlso
           Not url.Any(Function(ch) Char.IsWhiteSpace(ch) OrElse Char.IsControl(ch)) AndAlso
           Uri.TryCreate(url, UriKind.Absolute, probe) AndAlso probe.Scheme = Uri.UriSchemeHttps Then
            Return url
        End If
        Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "share_url")
    End Function

    ''' <summary>
    ''' Opens its own connection with no transaction, so the update is not tied to the caller's
    ''' transaction.
    ''' </summary>
    Private Shared Sub MarkMessageDocument(ByVal connectionString As String, ByVal requestId As Guid,
                                           ByVal doc As MessageDocument)
        Using c = New SqlConnection(connectionString)
            c.Open()
            ' The UPDATE sits inside sp_executesql because a statement naming a missing column
            ' fails to compile. Guarding it with COL_LENGTH lets schemas without SheetID skip it
            ' silently.
            VelratoStoreRepository.Exec(c, Nothing,
                "IF COL_LENGTH('sila_web.MessageAction','SheetID') IS NOT NULL " &
                "EXEC sys.sp_executesql N'UPDATE sila_web.MessageAction SET SheetID=@s,DocumentID=@d WHERE RequestID=@r'," &
                "N'@s bigint,@d bigint,@r uniqueidentifier',@s=@s,@d=@d,@r=@r",
                "@s", CLng(doc.SheetID), "@d", CLng(doc.DocumentID), "@r", requestId)
        End Using
    End Sub

    Private Shared Function DocumentAttachment(
            ByVal connectionString As String, ByVal user As WebUser, ByVal family As String,
            ByVal doc As MessageDocument) As SilaWhatsAppOutboxAttachment
        ' Renders the document's print for the current user and session, and the attachment is
        ' declared as a PDF.
        Dim bytes = SilaWebPrints.RenderDocumentForMessage(
            connectionString, user.UserNo, family, doc.SheetID, doc.DocumentID, user.Dims.SessionID)
        ' Null or zero-length output rejects the request instead of queuing an empty attachment.
        If bytes Is Nothing OrElse bytes.Length = 0 Then Throw New SilaWebRejection("WEB_PRINT_FAILED", "document_id")
        Dim hash As String
        Using sha = SHA256.Create()
            ' Produces the lowercase hex SHA-256 of the rendered bytes, 64 characters for the
            ' 32-byte digest.
            hash = String.Concat(sha.ComputeHash(bytes).Select(Function(b) b.ToString("x2", CultureInfo.InvariantCulture)))
        End Using
        Dim docNo = If(doc.DocumentNo <> "", doc.DocumentNo, doc.DocumentID.ToString(CultureInfo.InvariantCulture))
        ' SizeBytes and ActualSizeBytes both hold the byte count. The bytes travel in
        ' TemporaryBytes alongside their hash.
        Return New SilaWhatsAppOutboxAttachment() With {
            .AttachmentKind = "Document",
            .SafeFileName = SafeAttachmentName(doc.SheetName & "-" & docNo),
            .MimeType = "application/pdf", .SizeBytes = bytes.Length, .ActualSizeBytes = CLng(bytes.Length),
            .Sha256 = hash, .TemporaryBytes = bytes}
    End Function

    Private Shared Function DocumentOutcome(ByVal outcome As Outcome, ByVal doc As MessageDocument,
                                            ByVal recipient As String) As Outcome
        ' Falls back to the numeric document id when the document has no number, matching
        ' DocumentMessageText.
        Dim docNo = If(doc.DocumentNo <> "", doc.DocumentNo, doc.DocumentID.ToString(CultureInfo.InvariantCulture))
        outcome.SheetID = doc.SheetID
        outcome.DocumentID = doc.DocumentID
        outcome.DocumentNo = doc.DocumentNo
        ' HistoryDocumentID is set so WriteUserHistory records this document rather than falling
        ' back.
        outcome.HistoryDocumentID = doc.DocumentID
        outcome.HistoryText = "إرسال " & doc.SheetName & " (واتساب)"
        ' The description names the sheet, document number and recipient. It gains an
        ' "unconfirmed" suffix or an "in the WhatsApp queue" suffix depending on ResultCode, and
        ' nothing for other codes.
        outcome.HistoryWasf = "إرسال " & doc.SheetName & " رقم " & docNo & " إلى " & recipient &
            " من سيلا ويب" &
            If(outcome.ResultCode = "unconfirmed", " (غير مؤكد)",
            If(outcome.ResultCode = "queued", " (في قائمة واتساب)", ""))
        Return outcome
    End Function

    Friend Shared Sub SyncMessagingStatus(
            ByVal connectionString As String, Optional ByVal force As Boolean = False)
        ' Throttles to one run every five minutes unless forced. The timestamp is stamped before
        ' the work, so a run that returns early still counts.
        If Not force AndAlso (DateTime.UtcNow - lastMessagingSyncUtc).TotalMinutes < 5 Then Return
        lastMessagingSyncUtc = DateTime.UtcNow
        Try
            ' The caller's context is captured before the company service scope replaces Current,
            ' so its ProgDr and ProgDt can be copied into the new scope.
            Dim ctx = SilaExecutionUserContext.Current
            Using SilaExecutionUserContext.BeginCompanyServiceScope()
                SilaExecutionUserContext.Current.ProgDr = ctx.ProgDr
                SilaExecutionUserContext.Current.ProgDt = ctx.ProgDt
                Using c = New SqlConnection(connectionString)
                    c.Open()
                    ' With no status table there is nothing to update, and the throttle stays in
                    ' force.
                    If Not ObjectExists(c, Nothing, "sila_web.MessagingStatus") Then Return

                    ' The reason escalates step by step: not licensed, then not configured once
                    ' licensed, then null once the dispatcher is ready.
                    Dim waReady = False
                    Dim waReason As String = "WA_NOT_LICENSED"
                    Dim licensed = False
                    Try
                        ' A failing entitlement check is treated as unlicensed rather than
                        ' aborting the sync.
                        licensed = WhatsAppEntitled()
                    Catch
                        licensed = False
                    End Try
                    If licensed Then
                        waReason = "WA_NOT_CONFIGURED"
                        If ObjectExists(c, Nothing, "dbo.TblWhatsAppDeviceConfig") Then
                            Try
                                ' Any exception from the desktop-company requirement or the
                                ' dispatcher probe simply leaves WhatsApp not ready.
                                RequireDesktopCompany(connectionString)
                                waReady = WhatsAppDispatcherReady(c, Nothing, DeviceFingerprintOrEmpty())
                            Catch ex As Exception
                                waReady = False
                            End Try
                        End If
                        If waReady Then waReason = Nothing
                    End If
                    ' Writes the single status row (Id=1). A null reason is stored as DBNull when
                    ' WhatsApp is ready.
                    VelratoStoreRepository.Exec(c, Nothing,
                        "UPDATE sila_web.MessagingStatus SET WhatsAppReady=@r,WhatsAppReason=@w," &
                        "CheckedUtc=SYSUTCDATETIME() WHERE Id=1",
                        "@r", waReady, "@w", If(waReason IsNot Nothing, CType(waReason, Object), DBNull.Value))

                    If ObjectExists(c, Nothing, "dbo.TblWhatsAppOutbox") Then
                        ' Only queued WhatsApp actions from the last 14 days are reconciled.
                        ' Outbox status 4 becomes sent and statuses 5 and 7 become failed, and
                        ' other statuses stay queued for a later run. Failure codes are cut to 150
                        ' characters, text to 300, and DoneUtc falls back to the current time.
                        VelratoStoreRepository.Exec(c, Nothing,
                            "UPDATE m SET State=CASE WHEN o.JobStatus=4 THEN 'sent' ELSE 'failed' END," &
                            "ErrorCode=CASE WHEN o.JobStatus=4 THEN NULL ELSE LEFT(ISNULL(o.DiagnosticCode,N'WA_FAILED'),150) END," &
                            "ErrorText=CASE WHEN o.JobStatus=4 THEN NULL ELSE LEFT(o.UserMessage,300) END," &
                            "DoneUtc=ISNULL(o.CompletedAtUtc,SYSUTCDATETIME()) " &
                            "FROM sila_web.MessageAction m JOIN dbo.TblWhatsAppOutbox o ON o.OutboxId=m.OutboxId " &
                            "WHERE m.Channel='whatsapp' AND m.State='queued' AND o.JobStatus IN(4,5,7) AND m.CreatedUtc>DATEADD(day,-14,SYSUTCDATETIME())")
                    End If
                    ' Purges at most 500 actions older than a year per run, which keeps each sync
                    ' bounded. A large backlog drains over several runs.
                    VelratoStoreRepository.Exec(c, Nothing,
                        "DELETE TOP(500) FROM sila_web.MessageAction WHERE CreatedUtc<DATEADD(day,-365,SYSUTCDATETIME())")
                End Using
            End Using
        Catch ex As Exception
            ' Resetting to one minute past MinValue makes the elapsed-time check pass on the next
            ' call, so a failed sync retries immediately.
            lastMessagingSyncUtc = DateTime.MinValue.AddMinutes(1)
        End Try
    End Sub

    Private Shared Sub WriteUserHistory(
            ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal userNo As Long,
            ByVal outcome As Outcome, ByVal kind As String)
        ' OBJECT_ID yields DBNull when the history table does not exist, in which case nothing is
        ' recorded.
        If IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID('dbo.TblUserHitory')")) Then Return
        Dim at = DateTime.Now
        ' Prefers the outcome's own history text. Otherwise it builds a label from the kind and
        ' whether the document was posted.
        Dim action = If(outcome.HistoryText <> "", outcome.HistoryText, HistoryLabel(kind, outcome.Posted))
        Dim docNo = If(outcome.DocumentNo <> "", outcome.DocumentNo, "#" & outcome.DocumentID.ToString(CultureInfo.InvariantCulture))
        ' Date and time go into separate columns from one local timestamp, and the computer name
        ' is fixed.
        VelratoStoreRepository.Exec(c, tx,
            "INSERT dbo.TblUserHitory(DocumentType,DocumentID,HarakaType,EventDate,EventTime,HarakaWasf," &
            "UserNo,ComputerName) VALUES(@t,@d,@h,@date,@time,@w,@u,N'SilaWeb')",
            "@t", outcome.SheetID,
            "@d", If(outcome.HistoryDocumentID >= 0, outcome.HistoryDocumentID, outcome.DocumentID),
            "@h", action,
            "@date", at.Date, "@time", at.TimeOfDay,
            "@w", If(outcome.HistoryWasf <> "", outcome.HistoryWasf, kind & " " & docNo),
            "@u", userNo)
    End Sub

    Private Shared Function LoadDimensionContext(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                                 ByVal row As DataRow) As WebDimensionContext
        Dim d As New WebDimensionContext()
        ' Without a SessionID column or value, an empty context is returned with no branch or
        ' project settings.
        If row Is Nothing OrElse Not row.Table.Columns.Contains("SessionID") OrElse
           IsDBNull(row("SessionID")) Then
            Return d
        End If
        d.SessionID = CType(row("SessionID"), Guid)
        ' If the context function is absent, only the SessionID is filled in.
        If Not ObjectExists(c, tx, "sila_web.v1_core_dimension_context") Then Return d
        Dim src = "sila_web.v1_core_dimension_context(@s)", desktopAdmin = False
        ' Desktop rows whose user is an administrator read from a separate context function and
        ' are given every branch. If that function is missing, the request is rejected rather than
        ' downgraded.
        If IsDesktopRow(row) AndAlso row.Table.Columns.Contains("UserNo") AndAlso
           SilaOfflineActor.IsSilaAdministrator(Convert.ToInt64(row("UserNo"), CultureInfo.InvariantCulture)) Then
            If Not ObjectExists(c, tx, "sila_web.v1_desktop_admin_dimension_context") Then
                Throw New SilaWebRejection("WEB_DESKTOP_USER_INVALID", "")
            End If
            src = "sila_web.v1_desktop_admin_dimension_context(@s)" : desktopAdmin = True
        End If
        Dim t = VelratoStoreRepository.Table(c, tx,
            "SELECT BranchesOn,CurrentBranchID,ISNULL(CurrentBranchName,N'') CurrentBranchName," &
            "MainBranchID,ProjectsOn,ProjectRequired FROM " & src, "@s", d.SessionID)
        ' Anything but one context row leaves the defaults apart from SessionID.
        If t.Rows.Count <> 1 Then Return d
        Dim r = t.Rows(0)
        d.BranchesOn = Convert.ToBoolean(r("BranchesOn"), CultureInfo.InvariantCulture)
        d.CurrentBranchID = Convert.ToInt64(r("CurrentBranchID"), CultureInfo.InvariantCulture)
        d.CurrentBranchName = Convert.ToString(r("CurrentBranchName"), CultureInfo.InvariantCulture)
        d.MainBranchID = Convert.ToInt64(r("MainBranchID"), CultureInfo.InvariantCulture)
        d.ProjectsOn = Convert.ToBoolean(r("ProjectsOn"), CultureInfo.InvariantCulture)
        d.ProjectRequired = Convert.ToBoolean(r("ProjectRequired"), CultureInfo.InvariantCulture)
        If desktopAdmin Then
            d.WorkAll = True
        Else
            ' Work branches are loaded only when branches are on and a current branch is set. A
            ' single AllBranches row sets WorkAll, and the other rows add individual branch ids.
            If d.BranchesOn AndAlso d.CurrentBranchID > 0 AndAlso
               ObjectExists(c, tx, "sila_web.v1_core_work_branches") Then
                For Each b As DataRow In VelratoStoreRepository.Table(c, tx,
                    "SELECT BranchID,AllBranches FROM sila_web.v1_core_work_branches(@s)", "@s", d.SessionID).Rows
                    If Convert.ToBoolean(b("AllBranches"), CultureInfo.InvariantCulture) Then
                        d.WorkAll = True
                    Else
                        d.WorkBranchIds.Add(Convert.ToInt64(b("BranchID"), CultureInfo.InvariantCulture))
                    End If
                Next
            End If
        End If
        Return d
    End Function

    Private Shared Function BookBranchFilter(ByVal user As WebUser) As String
        Dim d = user.Dims
        ' With no current branch, or with access to all branches, no filter is added.
        If d.CurrentBranchID <= 0 OrElse d.WorkAll Then Return ""
        Dim ids = d.WorkBranchIds.Where(Function(id) id > 0).Distinct().ToList()
        ' Example: WorkBranchIds {5,5,0,7} become the ids 5 and 7, giving "AND
        ' ISNULL(s.BranchID,0) IN(0,@b,5,7) ". The ids are longs formatted invariantly, so they
        ' can be inlined.
        If ids.Count = 0 Then Return "AND ISNULL(s.BranchID,0) IN(0,@b) "
        Return "AND ISNULL(s.BranchID,0) IN(0,@b," & String.Join(",", ids.Select(
            Function(id) id.ToString(CultureInfo.InvariantCulture))) & ") "
    End Function

    ''' <summary>
    ''' An explicit JSON null counts as absent, the same as a missing property.
    ''' </summary>
    Private Shared Function Present(ByVal obj As JObject, ByVal name As String) As Boolean
        Dim t = obj(name)
        Return t IsNot Nothing AndAlso t.Type <> JTokenType.Null
    End Function

    Private Shared Function OptionalBool(ByVal j As JObject, ByVal name As String,
                                         ByVal field As String) As Boolean
        ' Missing or null is false. Any other non-boolean token, such as the string "true",
        ' rejects the envelope.
        Dim v = j(name)
        If v Is Nothing OrElse v.Type = JTokenType.Null Then Return False
        If v.Type <> JTokenType.Boolean Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", field)
        Return v.Value(Of Boolean)()
    End Function

    Private Shared Function PairKey(ByVal project As Long, ByVal item As Long) As String
        ' Example: project 10 and item 4 give "10:4", the form ResolveProject looks up in
        ' knownPairs.
        Return project.ToString(CultureInfo.InvariantCulture) & ":" & item.ToString(CultureInfo.InvariantCulture)
    End Function

    '          Document header columns are nullable, so the columns can hold a
    '        DBNull, which must collapse to the system's "none" id of zero.
    Private Shared Function DocDimsOf(ByVal header As DataRow) As DocDims
        Return New DocDims() With {
            .BranchID = Convert.ToInt64(NumberOf(header, "BranchID")),
            .ProjectID = Convert.ToInt64(NumberOf(header, "ProjectID")),
            .ProjectItemID = Convert.ToInt64(NumberOf(header, "ProjectItemID"))}
    End Function

    Private Shared Function ResolveDimensions(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                              ByVal user As WebUser, ByVal body As JObject,
                                              ByVal path As String, ByVal original As DocDims) As DocDims
        ' Branch is resolved before project. Only branch resolution is passed the original
        ' dimensions here, and project resolution gets no known pairs.
        Dim d As New DocDims() With {.BudgetAck = OptionalBool(body, "budget_ack", path & "budget_ack")}
        ResolveBranch(c, tx, user, body, path, original, d)
        ResolveProject(c, tx, user, body, path, original, d, Nothing)
        Return d
    End Function

    ''' <summary>
    ''' Chooses the document's branch. An edit starts from the original branch. A new document
    ''' starts from the sheet's branch, or else the last book branch, if that is allowed and differs
    ''' from the current branch, and otherwise from the current branch. A different requested branch
    ''' needs the change-branch right and an active, visible branch.
    ''' </summary>
    Private Shared Sub ResolveBranch(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                     ByVal user As WebUser, ByVal obj As JObject, ByVal path As String,
                                     ByVal original As DocDims, ByVal d As DocDims)
        Dim ctx = user.Dims
        Dim bOn = ctx.BranchesOn AndAlso ctx.CurrentBranchID > 0
        Dim sheetBranch As Long = 0
        If original Is Nothing AndAlso bOn Then
            sheetBranch = If(Present(obj, "sheet_id"),
                             SheetBranchOf(c, tx, Id(obj, "sheet_id", path & "sheet_id", False)),
                             ctx.LastBookBranchID)
            ' A sheet branch that is unset, equal to the current branch or not allowed is dropped.
            If sheetBranch <= 0 OrElse sheetBranch = ctx.CurrentBranchID OrElse
               Not ctx.BookAllowed(sheetBranch) Then sheetBranch = 0
        End If
        Dim cur = If(original IsNot Nothing, original.BranchID,
                      If(bOn, If(sheetBranch > 0, sheetBranch, ctx.CurrentBranchID), 0L))
        Dim req = If(Present(obj, "branch_id"), Id(obj, "branch_id", path & "branch_id", False), 0L)
        ' No request, the same branch, or the main branch when no branch is set keeps the current
        ' value without any rights check.
        If req <= 0 OrElse req = cur OrElse (cur <= 0 AndAlso req = ctx.MainBranchID AndAlso ctx.MainBranchID > 0) Then
            d.BranchID = cur : Return
        End If
        ' Example: current branch 2 and sheet branch 5. A request for 2 from a user without the
        ' change right quietly keeps 5.
        If sheetBranch > 0 AndAlso req = ctx.CurrentBranchID AndAlso
           Not user.Can("branches.changebranch.access") Then d.BranchID = cur : Return
        If Not bOn Then Throw New SilaWebRejection("WEB_BRANCHES_OFF", path & "branch_id")
        ' If the desktop waits for the branch right, the current branch is kept instead of
        ' rejecting.
        If Not user.Can("branches.changebranch.access") AndAlso DesktopWaits(DesktopBranchRightCode, path & "branch_id") Then
            d.BranchID = cur : Return
        End If
        If Not user.Can("branches.changebranch.access") Then Throw New SilaWebRejection("WEB_BRANCH_CHANGED", path & "branch_id")
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblBranch WHERE BranchID=@b AND Del=0 AND ISNULL(HideBranch,0)=0", "@b", req) <> 1 Then
            Throw New SilaWebRejection("WEB_BRANCH_NOT_ALLOWED", path & "branch_id")
        End If
        d.BranchID = req
    End Sub

    Private Shared Function SheetBranchOf(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                          ByVal sheetId As Long) As Long
        ' A non-positive id, a missing sheet or a null branch all read as branch 0.
        If sheetId <= 0 Then Return 0
        Dim v = VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(BranchID,0) FROM dbo.TblSheet WHERE SheetID=@s", "@s", sheetId)
        If v Is Nothing OrElse IsDBNull(v) Then Return 0
        Return Convert.ToInt64(v, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Chooses the project and item. A value left out of the request keeps the original, but a
    ''' changed project resets the item. For example, original 10/4 with a request for project 11
    ''' gives 11/0. An unchanged pair and pairs in knownPairs skip every check.
    ''' </summary>
    Private Shared Sub ResolveProject(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                      ByVal user As WebUser, ByVal obj As JObject, ByVal path As String,
                                      ByVal original As DocDims, ByVal d As DocDims,
                                      ByVal knownPairs As HashSet(Of String))
        Dim cProject = If(original Is Nothing, 0L, original.ProjectID)
        Dim cItem = If(original Is Nothing, 0L, original.ProjectItemID)
        Dim rProject = If(Present(obj, "project_id"), Id(obj, "project_id", path & "project_id", False), cProject)
        Dim rItem = If(Present(obj, "project_item_id"), Id(obj, "project_item_id", path & "project_item_id", False),
                       If(rProject = cProject, cItem, 0L))
        ' An item cannot be named without a project.
        If rItem > 0 AndAlso rProject <= 0 Then Throw New SilaWebRejection("WEB_PROJECT_ITEM_UNAVAILABLE", path & "project_item_id")
        d.ProjectID = rProject
        d.ProjectItemID = If(rProject > 0, rItem, 0L)
        If rProject = cProject AndAlso d.ProjectItemID = cItem Then Return
        If knownPairs IsNot Nothing AndAlso knownPairs.Contains(PairKey(rProject, d.ProjectItemID)) Then Return
        ' Any real change requires projects to be on.
        If Not user.Dims.ProjectsOn Then Throw New SilaWebRejection("WEB_PROJECTS_OFF", path & "project_id")
        If Not user.Can("projects.changeproject.access") AndAlso DesktopWaits(DesktopProjectRightCode, path & "project_id") Then
            ' Without the change-project right, when DesktopWaits returns true the project and
            ' item are kept at the original values.
            d.ProjectID = cProject : d.ProjectItemID = cItem : Return
        End If
        Demand(user, "projects.changeproject.access", path & "project_id")
        ' The project must exist, not be deleted, have a ProjectState other than 4, be visible
        ' unless the user may see hidden projects, and be unassigned or on the current branch when
        ' branches are on.
        If rProject > 0 AndAlso CountOf(c, tx,
             "SELECT COUNT(*) FROM dbo.TblProject p WHERE p.ProjectID=@p AND p.Del=0 " &
             "AND p.ProjectState<>4 AND (@h=1 OR ISNULL(p.HideProject,0)=0) " &
             "AND (@b=0 OR ISNULL(p.BranchID,0) IN(0,@b))",
             "@p", rProject, "@h", If(user.Can("projects.showhidden.access"), 1, 0),
             "@b", If(user.Dims.BranchesOn AndAlso user.Dims.CurrentBranchID > 0, user.Dims.CurrentBranchID, 0L)) <> 1 Then _
            Throw New SilaWebRejection("WEB_PROJECT_UNAVAILABLE", path & "project_id")
        ' The item must belong to the chosen project, not be deleted and not be hidden.
        If d.ProjectItemID > 0 AndAlso CountOf(c, tx,
             "SELECT COUNT(*) FROM dbo.TblProjectItem WHERE ProjectItemID=@i AND ProjectID=@p AND Del=0 AND ISNULL(HideItem,0)=0",
             "@i", d.ProjectItemID, "@p", rProject) <> 1 Then _
            Throw New SilaWebRejection("WEB_PROJECT_ITEM_UNAVAILABLE", path & "project_item_id")
    End Sub

    Private Shared Sub DemandRequiredProject(ByVal user As WebUser, ByVal d As DocDims,
                                             ByVal field As String, ParamArray accounts() As Integer)
        ' Applies only when projects are required and none is set. Any positive account that
        ' classifies as profit and loss then rejects.
        If Not user.Dims.ProjectRequired OrElse d.ProjectID > 0 Then Return
        For Each account In accounts
            If account > 0 AndAlso VelratoAccountClassifier.IsProfitAndLoss(
                   SilaAccountClassService.ResolveClassFor(user.ConnectionString, account)) Then
                Throw New SilaWebRejection("WEB_PROJECT_REQUIRED", field)
            End If
        Next
    End Sub

    Private Shared Function BudgetAlert(ByVal user As WebUser, ByVal d As DocDims, ByVal field As String,
                                        ByVal debitAccount As Long, ByVal creditAccount As Long,
                                        ByVal amount As Decimal, ByVal replaced As Decimal) As VelratoProjectBudgetAlert
        ' No item or a non-positive amount means there is nothing to check.
        If d.ProjectItemID <= 0 OrElse amount <= 0D Then Return Nothing
        Return CheckAlert(user, d, field,
            SilaProjectItemService.EvaluateThresholdCrossing(
                user.ConnectionString, d.ProjectItemID, debitAccount, creditAccount, amount, replaced))
    End Function

    Private Shared Function CheckAlert(ByVal user As WebUser, ByVal d As DocDims, ByVal field As String,
                                       ByVal alert As VelratoProjectBudgetAlert) As VelratoProjectBudgetAlert
        ' A blocking alert needs the skip-budget right. Any alert needing attention also needs
        ' budget_ack, and the alert is returned so the caller can record it.
        If alert Is Nothing OrElse Not alert.NeedsAttention Then Return Nothing
        If alert.Block AndAlso Not user.Can("projects.skipbudget.access") Then _
            Throw New SilaWebRejection("WEB_PROJECT_BUDGET_BLOCKED", field)
        If Not d.BudgetAck Then Throw New SilaWebRejection("WEB_PROJECT_BUDGET_CONFIRM", field)
        Return alert
    End Function

    Private Shared Sub MarkBudgetAlerts(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                        ByVal alerts As IEnumerable(Of VelratoProjectBudgetAlert))
        ' Nulls and non-positive thresholds are skipped. The WHERE clause only raises
        ' LastAlertThreshold, so a lower threshold never overwrites a higher one.
        For Each a In alerts
            If a IsNot Nothing AndAlso a.Threshold > 0 Then VelratoStoreRepository.Exec(c, tx,
               "UPDATE dbo.TblProjectItem SET LastAlertThreshold=@t " &
               "WHERE ProjectItemID=@id AND LastAlertThreshold<@t",
               "@t", a.Threshold, "@id", a.ProjectItemID)
        Next
    End Sub

    Private Shared Sub DemandInvoiceBudget(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                           ByVal user As WebUser, ByVal d As DocDims,
                                           ByVal cost As Decimal, ByVal sheetId As Integer,
                                           ByVal documentId As Integer, ByVal field As String)
        If d.ProjectItemID <= 0 Then Return
        ' When editing, only the increase is checked. For example, a new cost of 1200 against 1000
        ' already stored evaluates 200, while 900 gives -100 and returns.
        If documentId > 0 Then _
            cost -= SilaProjectItemService.PersistedInvoiceCost(
                user.ConnectionString, documentId, sheetId, d.ProjectItemID)
        If cost <= 0D Then Return
        ' The single checked alert is recorded in the same transaction, and a null result is
        ' ignored by MarkBudgetAlerts.
        MarkBudgetAlerts(c, tx,
            {CheckAlert(user, d, field,
                SilaProjectItemService.EvaluateInvoiceCost(user.ConnectionString, d.ProjectItemID, cost))})
    End Sub

End Class
