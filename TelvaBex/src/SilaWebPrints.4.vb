' Claims queued print jobs from sila_web.PrintJob and turns each into a stored PDF or JSON result,
' then marks the job failed if any step throws. ProcessNextInScope runs housekeeping and claims
' the oldest pending row. It then either hands the job to ProcessKitchen, builds report JSON, or
' calls Render, which loads the user through LoadPrintUser and picks a renderer by the job's Kind.
' Results are written inside a serializable transaction that first demands the financial authority
' captured before rendering is unchanged. Legacy user-history rows are written after the commit.
' The message renderers apply the same before-and-after authority comparison, but they write no
' job row, share link or history.
Imports System.Globalization
Imports System.Data.SqlClient
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebPrints

    ''' <summary>
    ''' Returns False only when no pending job exists. A job that fails still returns True, so a
    ''' polling caller can keep draining the queue until it gets False.
    ''' </summary>
    Private Shared Function ProcessNextInScope(cs As String) As Boolean

        Dim jobId As Guid, job As DataRow
        Using c = New SqlConnection(PrintConnectionString(cs))
            c.Open()
            ' READPAST in the claim query is accepted only under READ COMMITTED or REPEATABLE
            ' READ, so the session level is set explicitly before claiming.
            VelratoStoreRepository.Exec(c, Nothing, "SET TRANSACTION ISOLATION LEVEL READ COMMITTED;")
            ' Housekeeping runs on every call. Jobs stuck in 'processing' for over 5 minutes
            ' become failed with WEB_PRINT_TIMEOUT. PDFs older than 1 hour are cleared, and at
            ' most 500 jobs older than 2 days are deleted per call.
            VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.PrintJob SET State='failed',ErrorCode=N'WEB_PRINT_TIMEOUT',DoneUtc=SYSUTCDATETIME() WHERE State='processing' AND CreatedUtc<DATEADD(minute,-5,SYSUTCDATETIME()); UPDATE sila_web.PrintJob SET Pdf=NULL WHERE Pdf IS NOT NULL AND CreatedUtc<DATEADD(hour,-1,SYSUTCDATETIME()); DELETE TOP(500) FROM sila_web.PrintJob WHERE CreatedUtc<DATEADD(day,-2,SYSUTCDATETIME());")
            ' PrintTicket may not exist, so the UPDATE is wrapped in EXEC and only compiled when
            ' the table is present.
            VelratoStoreRepository.Exec(c, Nothing, "IF OBJECT_ID(N'sila_web.PrintTicket',N'U') IS NOT NULL EXEC(N'UPDATE t SET Pdf=NULL FROM sila_web.PrintTicket t JOIN sila_web.PrintJob j ON j.JobID=t.JobID WHERE t.Pdf IS NOT NULL AND j.CreatedUtc<DATEADD(hour,-1,SYSUTCDATETIME())');")
            ' UPDLOCK with READPAST makes concurrent workers skip rows another worker has locked,
            ' so each pending row is claimed by one worker. OUTPUT returns the claimed row already
            ' set to 'processing'.
            Dim t = VelratoStoreRepository.Table(c, Nothing, ";WITH j AS(SELECT TOP(1) * FROM sila_web.PrintJob WITH(UPDLOCK,READPAST,ROWLOCK) WHERE State='pending' ORDER BY CreatedUtc) UPDATE j SET State='processing' OUTPUT inserted.*;")
            If t.Rows.Count = 0 Then Return False
            job = t.Rows(0)
        End Using
        ' The claim connection is closed before rendering, so the 'processing' state is committed
        ' on its own. If the worker dies, the 5-minute timeout above is what eventually fails the
        ' row.
        jobId = CType(job("JobID"), Guid)
        Dim scope As PrintIdentityScope = Nothing
        Try
            ' jobId is read before this point, so a failure while opening the scope can still mark
            ' the row failed. From here on, cs is the scope's connection string.
            scope = New PrintIdentityScope(cs, Convert.ToInt64(job("UserNo")))
            cs = scope.ConnectionString
            scope.User.SessionID = If(HasValue(job, "SessionID"), CType(job("SessionID"), Guid), Guid.Empty)
            ' The authority hash taken before rendering is compared again inside each final
            ' transaction. Output built while permissions changed is therefore rejected instead of
            ' stored.
            Dim authorityHash = CaptureFinancialAuthority(cs, scope.User)
            Dim statementAuthority As SilaAiArtifactAuthority.Snapshot = Nothing
            ' The statement authority snapshot is taken only for statement and report jobs. For
            ' other kinds it stays Nothing when passed to StampNativeStatementJob and
            ' CopyPdfToShareLink.
            If Txt(job, "Kind") = "statement" OrElse Txt(job, "Kind") = "report" Then statementAuthority = SilaAiArtifactAuthority.Capture(cs, scope.User.Web.UserNo, scope.User.SessionID)
            If Txt(job, "Kind") = "kitchen" Then
                ' Kitchen jobs are completed entirely by ProcessKitchen and skip the authority
                ' check and result write below.
                ProcessKitchen(cs, job, jobId)
                Return True
            End If
            ' JSON report output goes into the Json column. This path writes no PDF, file name,
            ' share link or history.
            If Txt(job, "Kind") = "report" AndAlso Txt(job, "Output") = "json" Then
                Dim ru = LoadPrintUser(cs, Convert.ToInt64(job("UserNo"))), report = OnSta(Function() DocumentJson(cs, ru, job))
                Using d = New SqlConnection(PrintConnectionString(cs))
                    d.Open()
                    BindPrintSession(d, scope.User.SessionID)
                    ' Serializable isolation keeps the authority check and the result write
                    ' consistent. If the check throws, Commit is skipped, disposal rolls back, and
                    ' the catch marks the job failed.
                    Using tx = d.BeginTransaction(IsolationLevel.Serializable)
                        DemandUnchangedFinancialAuthority(d, tx, scope.User, authorityHash)
                        StampNativeStatementJob(d, tx, job, statementAuthority)
                        VelratoStoreRepository.Exec(d, tx, "UPDATE sila_web.PrintJob SET State='done',Json=@j,ErrorCode=NULL,DoneUtc=SYSUTCDATETIME() WHERE JobID=@id", "@j", report, "@id", jobId)
                        tx.Commit()
                    End Using
                End Using
                Return True
            End If
            ' paper starts as "A4" and Render overwrites it ByRef with the paper size chosen by
            ' the renderer.
            Dim paper = "A4", pdf = Render(cs, job, paper)
            Dim fname = FileNameFor(cs, job)
            Using d = New SqlConnection(PrintConnectionString(cs))
                d.Open()
                BindPrintSession(d, scope.User.SessionID)
                Using tx = d.BeginTransaction(IsolationLevel.Serializable)
                    DemandUnchangedFinancialAuthority(d, tx, scope.User, authorityHash)
                    StampNativeStatementJob(d, tx, job, statementAuthority)
                    VelratoStoreRepository.Exec(d, tx, "UPDATE sila_web.PrintJob SET State='done',Pdf=@p,PaperName=@n,ErrorCode=NULL,DoneUtc=SYSUTCDATETIME() WHERE JobID=@id", "@p", pdf, "@n", paper, "@id", jobId)
                    ' The FileName column is optional, so the UPDATE goes through sp_executesql
                    ' and runs only when the column exists. An empty file name skips the update.
                    If fname <> "" Then VelratoStoreRepository.Exec(d, tx, "IF COL_LENGTH('sila_web.PrintJob','FileName') IS NOT NULL EXEC sys.sp_executesql N'UPDATE sila_web.PrintJob SET FileName=@f WHERE JobID=@id',N'@f nvarchar(200),@id uniqueidentifier',@f=@f,@id=@id", "@f", fname, "@id", jobId)
                    ' The share-link copy uses the same transaction, so a rollback also undoes the
                    ' job's 'done' state.
                    CopyPdfToShareLink(d, job, pdf, fname, tx, statementAuthority)
                    tx.Commit()
                End Using
                ' History is written after Commit on the same connection, outside the transaction,
                ' so it is not part of the atomic result write.
                WritePrintHistory(d, job)
            End Using

        Catch ex As Exception
            Dim rej = TryCast(ex, SilaWebRejection)
            VelratoFailureDiagnostics.Capture(ex, "SilaWebPrints.Job", "", Nothing)
            ' Error code precedence is the rejection's own code, then WEB_PERMISSION_DENIED for
            ' UnauthorizedAccessException, then the type name. For example, an
            ' InvalidCastException gives "WEB_PRINT_FAILED_InvalidCastException".
            Dim code = If(rej IsNot Nothing, rej.Code, If(TypeOf ex Is UnauthorizedAccessException, "WEB_PERMISSION_DENIED", "WEB_PRINT_FAILED_" & ex.GetType().Name))
            Using d = New SqlConnection(PrintConnectionString(cs))
                d.Open()
                ' ErrorCode is cut to 150 characters. This write uses cs, which is already the
                ' scope's connection string if the scope was created.
                VelratoStoreRepository.Exec(d, Nothing, "UPDATE sila_web.PrintJob SET State='failed',ErrorCode=@e,DoneUtc=SYSUTCDATETIME() WHERE JobID=@id", "@e", code.Substring(0, Math.Min(150, code.Length)), "@id", jobId)
            End Using
        Finally
            ' Runs on every exit, including the early returns for kitchen and JSON jobs.
            If scope IsNot Nothing Then scope.Dispose()
        End Try
        Return True

    End Function

    Private Shared Sub CopyPdfToShareLink(c As SqlConnection, job As DataRow, pdf As Byte(), fileName As String, Optional tx As SqlTransaction = Nothing, Optional statementAuthority As SilaAiArtifactAuthority.Snapshot = Nothing)

        ' Nothing is copied when the PDF is empty or the job carries no ShareLinkID.
        If pdf Is Nothing OrElse pdf.Length = 0 OrElse Not job.Table.Columns.Contains("ShareLinkID") OrElse IsDBNull(job("ShareLinkID")) Then Return
        If job.Table.Columns.Contains("ShareLineRowNo") AndAlso Not IsDBNull(job("ShareLineRowNo")) Then
            ' This fills a single line of a multi-line share link only if that line has no PDF yet
            ' and the link is not revoked. Quotes are doubled inside the dynamic SQL, so N''''
            ' compares @f with an empty string. An empty file name keeps the stored one.
            VelratoStoreRepository.Exec(c, tx, "IF COL_LENGTH('sila_web.ShareLinkLine','Pdf') IS NOT NULL EXEC sys.sp_executesql N'UPDATE x SET Pdf=@p,FileName=CASE WHEN @f=N'''' THEN x.FileName ELSE @f END FROM sila_web.ShareLinkLine x JOIN sila_web.ShareLink l ON l.ShareLinkID=x.ShareLinkID WHERE x.ShareLinkID=@l AND x.RowNo=@r AND x.Pdf IS NULL AND l.RevokedUtc IS NULL',N'@p varbinary(max),@f nvarchar(200),@l bigint,@r int',@p=@p,@f=@f,@l=@l,@r=@r", "@p", pdf, "@f", If(fileName, ""), "@l", Convert.ToInt64(job("ShareLinkID")), "@r", Convert.ToInt32(job("ShareLineRowNo")))
        ElseIf Not CopyAuthorizedReportShare(c, tx, job, pdf, fileName, statementAuthority) AndAlso Not CopyNativeStatementShare(c, tx, job, pdf, fileName, statementAuthority) Then
            ' Reached only when neither CopyAuthorizedReportShare nor CopyNativeStatementShare
            ' handled the job; the authorized-report copy is tried first. The whole link is filled
            ' once, because a PDF already present is never overwritten.
            VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.ShareLink SET Pdf=@p,FileName=CASE WHEN @f=N'' THEN FileName ELSE @f END WHERE ShareLinkID=@l AND RevokedUtc IS NULL AND Pdf IS NULL", "@p", pdf, "@f", If(fileName, ""), "@l", Convert.ToInt64(job("ShareLinkID")))
        End If

    End Sub

    Private Shared Sub WritePrintHistory(c As SqlConnection, job As DataRow)

        ' Only device_label, invoice and receipt kinds write history; every other kind writes
        ' nothing.
        Dim kind = Txt(job, "Kind")
        Select Case kind
            Case "device_label"
                Call WriteDeviceLabelHistory(c, job)
                Return
            Case "invoice", "receipt"
                ' An invoice with a requested delivery note writes the delivery-note history
                ' instead of the invoice entry.
                If kind = "invoice" AndAlso DeliveryNoteRequested(job) Then
                    Call WriteDeliveryNoteHistory(c, Convert.ToInt64(job("SheetID")), Convert.ToInt64(job("DocumentID")), Convert.ToInt64(job("UserNo")))
                    Return
                End If
                Try
                    Dim sheetID = Convert.ToInt64(job("SheetID")), documentID = Convert.ToInt64(job("DocumentID"))
                    ' A missing sheet gives an empty or null name, which the If(sheetName, "")
                    ' below turns into an empty string in the description.
                    Dim sheetName = Convert.ToString(VelratoStoreRepository.Scalar(c, Nothing, "SELECT SheetName FROM dbo.TblSheet WHERE SheetID=@s", "@s", sheetID), CultureInfo.InvariantCulture)
                    ' Local time is split into separate EventDate and EventTime columns.
                    Dim printedAt = DateTime.Now
                    ' The row is inserted only when the legacy history table exists. Its
                    ' DocumentType column receives the sheet ID.
                    VelratoStoreRepository.Exec(c, Nothing, "IF OBJECT_ID(N'dbo.TblUserHitory',N'U') IS NOT NULL INSERT dbo.TblUserHitory(DocumentType,DocumentID,HarakaType,EventDate,EventTime,HarakaWasf,UserNo,ComputerName) VALUES(@t,@d,@h,@date,@time,@w,@u,N'SilaWeb')",
                     "@t", sheetID, "@d", documentID, "@h", If(kind = "invoice", "طباعة فاتورة", "طباعة إيصال"),
                     "@date", printedAt.Date, "@time", printedAt.TimeOfDay,
                     "@w", "طباعة [ " & If(sheetName, "").Trim & " ] رقم: [ " & documentID.ToString(CultureInfo.InvariantCulture) & " ] من سيلا ويب",
                     "@u", Convert.ToInt64(job("UserNo")))
                Catch ex As SqlException
                    'History is additive; the completed print remains valid if legacy evidence cannot be written.
                End Try
        End Select

    End Sub

    Private Shared Sub WriteDeliveryNoteHistory(c As SqlConnection, sheetId As Long, documentId As Long, userNo As Long)

        Try
            ' A missing sheet writes no history. The sheet's DocumentType selects the
            ' delivery-note title placed in the description.
            Dim t = VelratoStoreRepository.Table(c, Nothing, "SELECT SheetName,DocumentType FROM dbo.TblSheet WHERE SheetID=@s", "@s", sheetId)
            If t.Rows.Count = 0 Then Return
            Dim title = DeliveryNoteTitle(Convert.ToInt64(Num(t.Rows(0), "DocumentType")))
            Dim printedAt = DateTime.Now : VelratoStoreRepository.Exec(c, Nothing, "IF OBJECT_ID(N'dbo.TblUserHitory',N'U') IS NOT NULL INSERT dbo.TblUserHitory(DocumentType,DocumentID,HarakaType,EventDate,EventTime,HarakaWasf,UserNo,ComputerName) VALUES(@t,@d,@h,@date,@time,@w,@u,N'SilaWeb')",
             "@t", sheetId, "@d", documentId, "@h", "طباعة فاتورة", "@date", printedAt.Date, "@time", printedAt.TimeOfDay, "@w", "طباعة " & title & "[ " & Txt(t.Rows(0), "SheetName").Trim & " ] رقم: [ " & documentId.ToString(CultureInfo.InvariantCulture) & " ] من سيلا ويب", "@u", userNo)
        Catch ex As SqlException
        End Try

    End Sub

    Private Shared Sub WriteDeviceLabelHistory(c As SqlConnection, job As DataRow)

        Try
            ' Description fields come from the job's Params JSON, and a missing key becomes an
            ' empty string. A malformed Params value is caught by the JsonException handler below.
            Dim o = JObject.Parse(Txt(job, "Params"))
            Dim x = Function(k As String) If(o(k)?.ToString(), "")
            ' A null DocumentID is recorded as 0.
            Dim sheetID = Convert.ToInt64(job("SheetID")), documentID = If(IsDBNull(job("DocumentID")), 0L, Convert.ToInt64(job("DocumentID")))
            Dim sheetName = Convert.ToString(VelratoStoreRepository.Scalar(c, Nothing, "SELECT SheetName FROM dbo.TblSheet WHERE SheetID=@s", "@s", sheetID), CultureInfo.InvariantCulture)
            Dim printedAt = DateTime.Now, historyDetails = "طباعة بيانات الجهاز  في [ " & If(sheetName, "").Trim & " ] رقم: [ " & documentID.ToString(CultureInfo.InvariantCulture) & " ]  كالتالي: [ " & x("customer_name") & " | " & x("customer_mobile") & " | " & x("fix_type") & " | " & x("fixer_name") & " | " & x("note") & " ] من سيلا ويب"
            ' Commas and apostrophes are stripped from the description before insert.
            VelratoStoreRepository.Exec(c, Nothing, "IF OBJECT_ID(N'dbo.TblUserHitory',N'U') IS NOT NULL INSERT dbo.TblUserHitory(DocumentType,DocumentID,HarakaType,EventDate,EventTime,HarakaWasf,UserNo,ComputerName) VALUES(@t,@d,@h,@date,@time,@w,@u,N'SilaWeb')", "@t", sheetID, "@d", documentID, "@h", "طباعة بيانات جهاز", "@date", printedAt.Date, "@time", printedAt.TimeOfDay, "@w", historyDetails.Replace(",", "").Replace("'", ""), "@u", Convert.ToInt64(job("UserNo")))
        Catch ex As SqlException
        Catch ex As JsonException
        End Try

    End Sub

    Friend Shared Function LoadPrintUser(cs As String, userNo As Long) As PrintUser

        Using c = New SqlConnection(cs)
            c.Open()
            Dim u As New PrintUser With {.Web = SilaWebRequests.LoadUser(c, Nothing, userNo, cs)}
            ' Exactly one user row must be found. The LEFT JOIN still returns a row when the group
            ' has no security entry.
            Dim s = VelratoStoreRepository.Table(c, Nothing, "SELECT g.*,u.UserName AS PrintUserName,ISNULL(u.UserSingPath,N'') AS PrintUserSingPath FROM dbo.TblUser u LEFT JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo WHERE u.UserNo=@u", "@u", userNo)
            If s.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_USER_NOT_ENABLED", "")
            u.Security = s.Rows(0) : u.Name = Txt(u.Security, "PrintUserName").Trim() : u.SignPath = Txt(u.Security, "PrintUserSingPath")
            ' Prefers a settings row for the user's own group over group 0. For example, with
            ' GroupNo 5 and rows for both 5 and 0, the group-5 row sorts first. With GroupNo 0,
            ' only group-0 rows match, ordered by IDNumber.
            Dim p = VelratoStoreRepository.Table(c, Nothing, "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0) IN(@g,0) ORDER BY CASE WHEN ISNULL(ProgGroupNo,0)=@g AND @g<>0 THEN 0 ELSE 1 END,IDNumber", "@g", u.Web.GroupNo)
            If p.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_PRINT_SETTINGS_MISSING", "")
            u.Prog = p.Rows(0)
            ' A company-wide settings row (group 0) must also exist. It is applied before the web
            ' restriction, so the restriction is laid over the company values.
            Dim company = VelratoStoreRepository.Table(c, Nothing, "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
            If company.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_PRINT_SETTINGS_MISSING", "")
            SilaDocumentClassification.ApplyCompanySetting(u.Prog, company.Rows(0))
            SilaWebRequests.ApplyWebRestriction(u.Prog, u.Web)
            ' The system currency comes from the first group-0 row and defaults CurrID to 1 when
            ' null. With no row, SysCurrID and SysCurrName keep their defaults.
            Dim sysCurr = VelratoStoreRepository.Table(c, Nothing, "SELECT TOP(1) ISNULL(ps.CurrID,1) CurrID,ISNULL(cu.CurrName,N'') CurrName FROM dbo.TblProgSetting ps LEFT JOIN dbo.TblCurrency cu ON cu.CurrID=ps.CurrID WHERE ISNULL(ps.ProgGroupNo,0)=0 ORDER BY ps.IDNumber")
            If sysCurr.Rows.Count = 1 Then
                u.SysCurrID = Convert.ToInt64(Num(sysCurr.Rows(0), "CurrID"))
                u.SysCurrName = Txt(sysCurr.Rows(0), "CurrName")
            End If
            Return u
        End Using

    End Function

    Private Shared Function Render(cs As String, job As DataRow, ByRef paper As String) As Byte()

        Dim user = LoadPrintUser(cs, Convert.ToInt64(job("UserNo"))), kind = CStr(job("Kind"))
        user.SessionID = If(HasValue(job, "SessionID"), CType(job("SessionID"), Guid), Guid.Empty)
        ' A ByRef parameter cannot be used inside a lambda in VB, so renderers write to this
        ' local, which is copied back to paper afterwards.
        Dim resolvedPaper = "A4"
        ' Each kind of job goes to its own renderer; an unknown kind is refused.
        Dim pdf = OnSta(Function()
                            Select Case kind
                                Case "invoice" : Return RenderInvoiceJob(cs, user, job, resolvedPaper)
                                Case "receipt" : Return RenderReceipt(cs, user, Convert.ToInt64(job("SheetID")), Convert.ToInt64(job("DocumentID")), resolvedPaper)
                                Case "journal", "financialtxn", "count" : Return RenderAdditionalDocument(cs, user, kind, Convert.ToInt64(job("SheetID")), Convert.ToInt64(job("DocumentID")))
                                Case "statement" : Return RenderStatementJob(cs, user, job)
                                Case "report" : Return RenderReport(cs, user, job)
                                Case "device_label" : Return RenderDeviceLabel(job)
                                Case "sales_summary"
                                    ' sales_summary reads FromDate and ToDate from Params. CDate
                                    ' throws if either value is missing or not a date, and that
                                    ' exception fails the job.
                                    Dim range As New VelratoReportParams(Txt(job, "Params"))
                                    Return RenderSalesSummary(cs, user, CDate(range("FromDate")), CDate(range("ToDate")), user.SessionID)
                                Case Else : Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
                            End Select
                        End Function)
        paper = resolvedPaper
        Return pdf

    End Function

    ''' <summary>Renders an account statement PDF for a customer message without creating a share link, print-job row or print history; the financial authority must stay unchanged while rendering.</summary>
    Friend Shared Function RenderStatementForMessage(cs As String, userNo As Long, accountId As Long, fromDate As Date, toDate As Date, Optional session As Guid = Nothing) As Byte()

        Using identity As New PrintIdentityScope(cs, userNo)
            identity.User.SessionID = session
            ' The hash is captured before rendering and compared afterwards. Any change throws,
            ' and the rendered bytes are discarded.
            Dim authorityHash = CaptureFinancialAuthority(identity.ConnectionString, identity.User),
                result = OnSta(Function() RenderStatement(identity.ConnectionString, identity.User, accountId, fromDate, toDate))
            If CaptureFinancialAuthority(identity.ConnectionString, identity.User) <> authorityHash Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
            Return result
        End Using

    End Function

    ''' <summary>Renders one invoice or receipt document for a customer message, without a share link, print-job row, print ticket or history.</summary>
    Friend Shared Function RenderDocumentForMessage(cs As String, userNo As Long, family As String, sheetId As Long, documentId As Long, Optional session As Guid = Nothing) As Byte()
        ' Passes no callback, so the rendered report is exported unchanged.
        Return RenderDocumentPreviewForMessage(cs, userNo, family, sheetId, documentId, session, Nothing)
    End Function

    ''' <summary>Renders a document PDF for a customer message. The optional callback, allowed only for invoices and receipts, runs on the report before export.</summary>
    Friend Shared Function RenderDocumentPreviewForMessage(cs As String, userNo As Long, family As String, sheetId As Long, documentId As Long, session As Guid, beforeExport As Action(Of DevExpress.XtraReports.UI.XtraReport)) As Byte()
        ' The callback is refused for any family other than invoice or receipt before an identity
        ' scope is opened.
        If beforeExport IsNot Nothing AndAlso family <> "invoice" AndAlso family <> "receipt" Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        Using identity As New PrintIdentityScope(cs, userNo)
            identity.User.SessionID = session
            ' The resolved paper size is not returned here. Families other than invoice and
            ' receipt go to RenderAdditionalDocument.
            Dim paper = "A4",
                authorityHash = CaptureFinancialAuthority(identity.ConnectionString, identity.User),
                result = OnSta(Function() If(family = "invoice", RenderInvoice(identity.ConnectionString, identity.User, sheetId, documentId, paper, False, beforeExport),
                                             If(family = "receipt", RenderReceipt(identity.ConnectionString, identity.User, sheetId, documentId, paper, beforeExport),
                                                RenderAdditionalDocument(identity.ConnectionString, identity.User, family, sheetId, documentId))))
            ' As in the statement path, a change in financial authority during rendering discards
            ' the result with WEB_PERMISSION_DENIED.
            If CaptureFinancialAuthority(identity.ConnectionString, identity.User) <> authorityHash Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
            Return result
        End Using
    End Function

End Class
