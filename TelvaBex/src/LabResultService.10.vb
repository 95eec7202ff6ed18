' Approves, revokes and refreshes laboratory result reports, doing all of its database work inside
' SQL Server transactions. Each public entry point opens one connection and one transaction and
' works through the services of one request. It checks that each service matches the anchor
' context, and it commits only after the whole loop finishes, so an exception anywhere rolls back
' the batch. Approval runs in two steps: first it adds line approvals for non-empty values, then
' it adds a report-level approval once every such value has one. Revocation stamps both levels on
' the current report. Snapshot checks compare stored reference and print-note text with what the
' template now produces, and a refresh republishes changed reports and carries their approvals
' forward.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class LabResultService

    ''' <summary>
    ''' Adds one active line approval for each non-deleted value of the report whose trimmed text is
    ''' non-empty, and returns how many rows it inserted. A key of Nothing covers every field. A key
    ''' that already has an unrevoked, undeleted line approval is skipped. Nothing is inserted while
    ''' the report holds an active approval whose Origin is 'Upgrade'. Example: values A='5', B='  '
    ''' and C='7', with A already approved, insert only C and return 1. The UPDLOCK, HOLDLOCK probe
    ''' keeps the checked range locked until the transaction ends, so two concurrent approvers
    ''' cannot both insert the same key.
    ''' </summary>
    Private Shared Function InsertLines(connection As SqlConnection,
                                        tx As SqlTransaction,
                                        reportId As Long,
                                        key As String,
                                        user As Long) As Integer
        Using command = Cmd(connection, tx,
            "INSERT dbo.TblLabResultLineApproval
             (ReportID,ValueID,FieldKey,ApprovedBy,ApprovedAt,
              Origin,SaveUser,SaveDate,SaveTime,Del)
             SELECT v.ReportID,v.IDNumber,v.FieldKey,@user,SYSUTCDATETIME(),
                    N'User',@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0
             FROM dbo.TblLabResultValue v
             WHERE v.ReportID=@report AND ISNULL(v.Del,0)=0
               AND LEN(LTRIM(RTRIM(ISNULL(v.ValueText,N''))))>0
               AND (@key IS NULL OR v.FieldKey=@key)
               AND NOT EXISTS
                   (SELECT 1 FROM dbo.TblLabResultLineApproval l
                    WITH(UPDLOCK,HOLDLOCK)
                    WHERE l.ReportID=v.ReportID AND l.FieldKey=v.FieldKey
                      AND l.RevokedAt IS NULL AND l.Del=0)
               AND NOT EXISTS
                   (SELECT 1 FROM dbo.TblLabResultApproval u
                    WHERE u.ReportID=v.ReportID AND u.Origin=N'Upgrade'
                      AND u.RevokedAt IS NULL AND u.Del=0)")
            Add(command, "@user", SqlDbType.BigInt, user, 0)
            Add(command, "@report", SqlDbType.BigInt, reportId, 0)
            ' Nothing is sent as DBNull so that "@key IS NULL" in the query matches every field.
            Add(command, "@key", SqlDbType.NVarChar, If(key Is Nothing, DBNull.Value, CType(key, Object)), 50)
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Inserts the report-level approval only when no non-empty, non-deleted value lacks an active
    ''' line approval and no active report approval exists yet. It returns True only when that
    ''' insert ran, and in that case it also logs a LabApproved event. The UPDLOCK, HOLDLOCK on the
    ''' approval probe serializes concurrent callers, so only one of them can create the active row.
    ''' A report with no non-empty values passes the first test, so it is approved with zero lines.
    ''' </summary>
    Private Shared Function CompleteIfAllLinesApproved(connection As SqlConnection,
                                                       tx As SqlTransaction,
                                                       actual As MedicalServiceContext,
                                                       reportId As Long,
                                                       user As Long) As Boolean
        Using command = Cmd(connection, tx,
            "IF NOT EXISTS
                (SELECT 1 FROM dbo.TblLabResultValue v
                 WHERE v.ReportID=@report AND ISNULL(v.Del,0)=0
                   AND LEN(LTRIM(RTRIM(ISNULL(v.ValueText,N''))))>0
                   AND NOT EXISTS
                       (SELECT 1 FROM dbo.TblLabResultLineApproval l
                        WHERE l.ReportID=v.ReportID AND l.FieldKey=v.FieldKey
                          AND l.RevokedAt IS NULL AND l.Del=0))
               AND NOT EXISTS
                   (SELECT 1 FROM dbo.TblLabResultApproval WITH(UPDLOCK,HOLDLOCK)
                    WHERE ReportID=@report AND RevokedAt IS NULL AND Del=0)
             INSERT dbo.TblLabResultApproval
                (ReportID,MedicalServiceID,ApprovedBy,ApprovedAt,
                 Origin,SaveUser,SaveDate,SaveTime,Del)
             VALUES(@report,@id,@user,SYSUTCDATETIME(),
                    N'User',@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)")
            Add(command, "@report", SqlDbType.BigInt, reportId, 0)
            Add(command, "@id", SqlDbType.UniqueIdentifier, actual.MedicalServiceID, 0)
            Add(command, "@user", SqlDbType.BigInt, user, 0)
            ' When the IF condition fails nothing is inserted and the count is not 1, so no event
            ' is written.
            If command.ExecuteNonQuery() <> 1 Then Return False
        End Using

        ' The status is logged unchanged (before and after are both actual.Status), and the detail
        ' text carries the report id.
        MedicalServiceExecutionService.EventRow(connection, tx, actual.MedicalServiceID, "LabApproved",
                                                actual.Status, actual.Status,
                                                "Report " & reportId.ToString(CultureInfo.InvariantCulture),
                                                actual.Documentation, actual.LabResult, actual.LabMahlolNo, user, 0)
        Return True
    End Function

    ''' <summary>
    ''' Approves a caller-chosen set of services in one transaction. Empty GUIDs are dropped and
    ''' duplicates are merged before the 200 cap is checked: for example, 210 ids containing 15
    ''' empties and 5 repeats reduce to 190 and pass. Because requireReport is True, a cancelled or
    ''' reportless service throws instead of returning -1, so the result counts only services whose
    ''' report approval was newly created in this call.
    ''' </summary>
    Public Shared Function ApproveServices(anchor As MedicalServiceContext,
                                           serviceIds As IEnumerable(Of Guid),
                                           user As Long) As Integer
        If anchor Is Nothing OrElse anchor.MedicalServiceID = Nothing OrElse serviceIds Is Nothing Then
            Throw New ArgumentException("اختر تحاليل الطلب.")
        End If

        Dim ids = serviceIds.Where(Function(id) id <> Nothing).Distinct().ToList()
        ' Returns 0 before any connection is opened.
        If ids.Count = 0 Then Return 0
        If ids.Count > 200 Then
            Throw New ArgumentException("عدد التحاليل أكبر من المسموح في مصادقة واحدة.")
        End If

        Using connection = OpenReady(anchor.ConnectionString), tx = connection.BeginTransaction()
            Dim total = 0
            For Each id In ids
                total += ApproveInTransaction(connection, tx, anchor, id, user, True)
            Next
            tx.Commit()
            Return total
        End Using
    End Function

    ''' <summary>
    ''' Takes a map from each service to the report id the caller reviewed. Passing that id as
    ''' expectedReportId makes approval fail with DBConcurrencyException if a different report has
    ''' since become current. Dictionary keys are already unique, so the 200 cap applies to the raw
    ''' count.
    ''' </summary>
    Public Shared Function ApproveReviewed(anchor As MedicalServiceContext,
                                           reviewed As IDictionary(Of Guid, Long),
                                           user As Long) As Integer
        If anchor Is Nothing OrElse anchor.MedicalServiceID = Nothing OrElse reviewed Is Nothing Then
            Throw New ArgumentException("اختر تحاليل الطلب.")
        End If
        If reviewed.Count = 0 Then Return 0
        If reviewed.Count > 200 Then
            Throw New ArgumentException("عدد التحاليل أكبر من المسموح في مصادقة واحدة.")
        End If

        Using connection = OpenReady(anchor.ConnectionString), tx = connection.BeginTransaction()
            Dim total = 0
            For Each pair In reviewed
                ' Throwing here mid-loop skips Commit, so approvals already made earlier in the
                ' loop roll back as well.
                If pair.Key = Nothing OrElse pair.Value <= 0 Then Throw New ArgumentException("تحليل بلا نتيجة محفوظة في الشاشة.")
                total += ApproveInTransaction(connection, tx, anchor, pair.Key, user, True, pair.Value)
            Next
            tx.Commit()
            Return total
        End Using
    End Function

    ''' <summary>
    ''' Approves every service of the anchor's request, using the service list read before the
    ''' transaction opens. Because requireReport is False, a cancelled service or one with no
    ''' current report returns -1 and is counted as skipped instead of aborting the batch. Example:
    ''' four services, one cancelled, one without a report, one that completes and one already
    ''' approved, give (1, 2).
    ''' </summary>
    Public Shared Function ApproveRequest(anchor As MedicalServiceContext, user As Long) As Tuple(Of Integer, Integer)
        Dim services = ReadRequestServices(anchor, user)
        Using connection = OpenReady(anchor.ConnectionString), tx = connection.BeginTransaction()
            Dim approved = 0
            Dim skipped = 0
            For Each service In services
                Dim result = ApproveInTransaction(connection, tx, anchor, service.MedicalServiceID, user, False)
                If result < 0 Then
                    skipped += 1
                Else
                    approved += result
                End If
            Next
            tx.Commit()
            Return Tuple.Create(approved, skipped)
        End Using
    End Function

    ''' <summary>
    ''' Handles one service. It returns 1 when a report approval was created, 0 when none was
    ''' created (lines may still have been added), and -1 only when requireReport is False and the
    ''' service is cancelled or has no current report. The steps run in order: check that the
    ''' service belongs to the anchor's request, validate the lab context, authorize the "Approve"
    ''' action, lock the current report, approve the lines, then try to complete the report.
    ''' </summary>
    Private Shared Function ApproveInTransaction(connection As SqlConnection,
                                                  tx As SqlTransaction,
                                                  anchor As MedicalServiceContext,
                                                  serviceId As Guid,
                                                  user As Long,
                                                  requireReport As Boolean,
                                                  Optional expectedReportId As Long = 0) As Integer
        Dim service = MedicalServiceExecutionService.ReadContext(connection, tx, serviceId)
        ' A mismatch in FatoraID, DocumentType, SickNo or EiadaNo always throws, even when
        ' skipping is allowed, so one batch cannot span requests.
        If service.FatoraID <> anchor.FatoraID OrElse
           service.DocumentType <> anchor.DocumentType OrElse
           service.SickNo <> anchor.SickNo OrElse
           service.EiadaNo <> anchor.EiadaNo Then
            Throw New InvalidOperationException("التحليل ليس من الطلب نفسه.")
        End If
        If service.Status = "Cancelled" Then
            If requireReport Then Throw New InvalidOperationException("«" & service.ItemName & "» ملغى؛ لا يُصادق عليه.")
            Return -1
        End If

        Dim actual = MedicalServiceExecutionService.ValidateLabContext(connection, tx, service, user, True)
        MedicalServiceExecutionService.Authorize(connection, tx, user, actual.EiadaNo,
                                                 "Approve", actual.SourceEncounterID, actual.SickNo, False)
        Dim reportId As Long
        ' UPDLOCK, HOLDLOCK keeps the Current report row locked until commit, so the lines are
        ' approved on a report that cannot be swapped out by a concurrent writer mid-transaction.
        Using command = Cmd(connection, tx,
            "SELECT IDNumber FROM dbo.TblLabResultReport WITH(UPDLOCK,HOLDLOCK)
             WHERE MedicalServiceID=@id AND ReportStatus=N'Current'")
            Add(command, "@id", SqlDbType.UniqueIdentifier, actual.MedicalServiceID, 0)
            Dim id = command.ExecuteScalar()
            ' A missing row or a NULL value becomes 0, which the next check treats as having no
            ' report.
            reportId = If(id Is Nothing OrElse Convert.IsDBNull(id), 0, Convert.ToInt64(id, CultureInfo.InvariantCulture))
        End Using
        If reportId <= 0 Then
            If requireReport Then Throw New InvalidOperationException("«" & actual.ItemName & "» بلا نتيجة محفوظة؛ احفظ النتيجة ثم صادق.")
            Return -1
        End If
        ' The default expectedReportId of 0 turns this check off.
        If expectedReportId > 0 AndAlso reportId <> expectedReportId Then
            Throw New DBConcurrencyException("«" & actual.ItemName &
                "» حُفظت له نسخة أحدث من جهاز آخر؛ أعد فتح الطلب وراجعها ثم صادق.")
        End If

        ' Passing Nothing as the key approves every eligible line. The event is logged only when
        ' at least one row was inserted, with detail such as "Report 42: 3 lines".
        Dim linesApproved = InsertLines(connection, tx, reportId, Nothing, user)
        If linesApproved > 0 Then
            MedicalServiceExecutionService.EventRow(connection, tx, actual.MedicalServiceID, "LabLineApproved",
                                                    actual.Status, actual.Status,
                                                    "Report " & reportId.ToString(CultureInfo.InvariantCulture) & ": " &
                                                        linesApproved.ToString(CultureInfo.InvariantCulture) & " lines",
                                                    actual.Documentation, actual.LabResult, actual.LabMahlolNo, user, 0)
        End If

        Return If(CompleteIfAllLinesApproved(connection, tx, actual, reportId, user), 1, 0)
    End Function

    ''' <summary>
    ''' Revokes the active approvals of one service. If nothing active was found, it throws before
    ''' Commit, so no partial work is kept.
    ''' </summary>
    Public Shared Sub RevokeApproval(context As MedicalServiceContext, reason As String, user As Long)
        If context Is Nothing OrElse context.MedicalServiceID = Nothing Then
            Throw New ArgumentException("اختر التحليل.")
        End If
        Dim text As String = CleanRevokeReason(reason)

        Using connection = OpenReady(context.ConnectionString), tx = connection.BeginTransaction()
            If Not RevokeInTransaction(connection, tx, context.MedicalServiceID, text, user) Then
                Throw New InvalidOperationException("لا توجد مصادقة نشطة لهذا التحليل.")
            End If
            tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' A null or blank reason becomes DefaultRevokeText. Text longer than 300 characters is cut to
    ''' 300 to fit the 300-character reason parameter in RevokeInTransaction, so a 350-character
    ''' reason is stored as its first 300 characters.
    ''' </summary>
    Private Shared Function CleanRevokeReason(reason As String) As String
        Dim text As String = (If(reason, "")).Trim()
        If text.Length = 0 Then Return DefaultRevokeText
        If text.Length > 300 Then text = text.Substring(0, 300)
        Return text
    End Function

    ''' <summary>
    ''' Unlike the revoke reason this text is not length-capped; a null or blank reason becomes
    ''' DefaultCorrectionText.
    ''' </summary>
    Friend Shared Function CleanCorrectionReason(reason As String) As String
        Dim text As String = (If(reason, "")).Trim()
        Return If(text.Length = 0, DefaultCorrectionText, text)
    End Function

    ''' <summary>
    ''' Cancelled services are skipped without being read. The return value is the number of
    ''' services where at least one approval row was revoked. If that total is zero, the method
    ''' throws and the transaction rolls back.
    ''' </summary>
    Public Shared Function RevokeRequest(anchor As MedicalServiceContext,
                                         reason As String,
                                         user As Long) As Integer
        If anchor Is Nothing OrElse anchor.MedicalServiceID = Nothing Then
            Throw New ArgumentException("اختر طلب المختبر.")
        End If
        Dim text As String = CleanRevokeReason(reason)

        Dim services = ReadRequestServices(anchor, user)
        Using connection = OpenReady(anchor.ConnectionString), tx = connection.BeginTransaction()
            Dim total = 0
            For Each service In services
                If service.Status <> "Cancelled" AndAlso
                   RevokeInTransaction(connection, tx, service.MedicalServiceID, text, user) Then
                    total += 1
                End If
            Next
            If total = 0 Then
                Throw New InvalidOperationException("لا توجد مصادقة نشطة في هذا الطلب.")
            End If
            tx.Commit()
            Return total
        End Using
    End Function

    ''' <summary>
    ''' Revokes the active report approval and all active line approvals of the service's current
    ''' report. The rows count sums both updates, so revoking 0 report rows and 3 line rows still
    ''' returns True. The first update holds UPDLOCK, HOLDLOCK on the current report row until the
    ''' transaction ends.
    ''' </summary>
    Private Shared Function RevokeInTransaction(connection As SqlConnection,
                                                  tx As SqlTransaction,
                                                  serviceId As Guid,
                                                  text As String,
                                                  user As Long) As Boolean
        Dim service = MedicalServiceExecutionService.ReadContext(connection, tx, serviceId)
        Dim actual = MedicalServiceExecutionService.ValidateLabContext(connection, tx, service, user, True)
        MedicalServiceExecutionService.Authorize(connection, tx, user, actual.EiadaNo,
                                                 "Approve", actual.SourceEncounterID, actual.SickNo, False)

        Dim rows As Integer
        Using command = Cmd(connection, tx,
            "UPDATE a SET RevokedBy=@user,RevokedAt=SYSUTCDATETIME(),
             RevokeReason=@reason,EditUser=@user,
             EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE())
             FROM dbo.TblLabResultApproval a
             JOIN dbo.TblLabResultReport r WITH(UPDLOCK,HOLDLOCK) ON r.IDNumber=a.ReportID
             WHERE r.MedicalServiceID=@id AND r.ReportStatus=N'Current'
               AND a.RevokedAt IS NULL AND a.Del=0")
            Add(command, "@user", SqlDbType.BigInt, user, 0)
            ' The 300-character size matches the cap that CleanRevokeReason applies.
            Add(command, "@reason", SqlDbType.NVarChar, text, 300)
            Add(command, "@id", SqlDbType.UniqueIdentifier, actual.MedicalServiceID, 0)
            rows = command.ExecuteNonQuery()
        End Using

        Using command = Cmd(connection, tx,
            "UPDATE l SET RevokedBy=@user,RevokedAt=SYSUTCDATETIME(),
             RevokeReason=@reason,EditUser=@user,
             EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE())
             FROM dbo.TblLabResultLineApproval l
             JOIN dbo.TblLabResultReport r ON r.IDNumber=l.ReportID
             WHERE r.MedicalServiceID=@id AND r.ReportStatus=N'Current'
               AND l.RevokedAt IS NULL AND l.Del=0")
            Add(command, "@user", SqlDbType.BigInt, user, 0)
            Add(command, "@reason", SqlDbType.NVarChar, text, 300)
            Add(command, "@id", SqlDbType.UniqueIdentifier, actual.MedicalServiceID, 0)
            rows += command.ExecuteNonQuery()
        End Using

        ' When nothing active existed, the method writes no event and the caller decides whether
        ' to throw.
        If rows = 0 Then Return False
        MedicalServiceExecutionService.EventRow(connection, tx, actual.MedicalServiceID, "LabApprovalRevoked",
                                                actual.Status, actual.Status, text, actual.Documentation,
                                                actual.LabResult, actual.LabMahlolNo, user, 0)
        Return True
    End Function

    ''' <summary>
    ''' Runs without a transaction, passing Nothing as tx, and returns the ids of non-cancelled
    ''' services whose current report is out of date. Services with no current report are passed
    ''' over. An InvalidOperationException during the comparison is swallowed, so that service is
    ''' left out of the list and the scan continues.
    ''' </summary>
    Public Shared Function ReadSnapshotChanges(anchor As MedicalServiceContext,
                                               user As Long) As List(Of Guid)
        Dim changed As New List(Of Guid)()
        Dim services = ReadRequestServices(anchor, user)
        Using connection = OpenReady(anchor.ConnectionString)
            For Each service In services
                If service.Status = "Cancelled" Then Continue For
                Dim current = FindCurrent(connection, Nothing, service.MedicalServiceID)
                If current Is Nothing Then Continue For
                Dim actual = MedicalServiceExecutionService.ReadContext(connection, Nothing, service.MedicalServiceID)
                Try
                    If SnapshotChanged(connection, Nothing, actual, current) Then
                        changed.Add(service.MedicalServiceID)
                    End If
                Catch ex As InvalidOperationException
                End Try
            Next
        End Using
        Return changed
    End Function

    ''' <summary>
    ''' Passes Nothing as the patient row, so the full overload loads patient details only if it
    ''' gets past the template checks.
    ''' </summary>
    Private Shared Function SnapshotChanged(connection As SqlConnection,
                                            tx As SqlTransaction,
                                            actual As MedicalServiceContext,
                                            current As DataRow) As Boolean
        Return SnapshotChanged(connection, tx, actual.SickNo, actual.ItemID, current, Nothing)
    End Function

    ''' <summary>
    ''' Returns True when the current report no longer matches what it would be built from now. That
    ''' is the case if the resolved template differs from the stored TemplateID, if any compared
    ''' value's cleaned reference text differs, or if a stored print note differs. A fallback
    ''' template returns False at once, with nothing compared. The reference is looked up for the
    ''' patient's sex, age in days at TestDate, the report's method and each row's unit.
    ''' </summary>
    Private Shared Function SnapshotChanged(connection As SqlConnection,
                                            tx As SqlTransaction,
                                            sickNo As Long,
                                            itemId As Long,
                                            current As DataRow,
                                            patient As DataRow) As Boolean
        Dim reportId = N(current, "IDNumber")
        Dim template = LabResultTemplates.ResolveTemplateForReport(connection, tx, reportId)
        If template.IsFallback Then Return False
        If N(current, "TemplateID") <> template.IDNumber Then Return True
        If patient Is Nothing Then patient = PatientDetails(connection, tx, sickNo)
        Dim birthDate = If(patient.IsNull("BirthDate"), New Date?(), New Date?(CDate(patient("BirthDate"))))
        Dim testDate = CDate(current("TestDate"))
        Dim ageDays = AgeAt(birthDate, testDate)
        Dim sex = SexCode(S(patient, "Sex"))
        Dim method = S(current, "Method")
        Dim fieldsByKey = template.Fields.ToDictionary(Function(field) field.FieldKey, StringComparer.Ordinal)

        Using command = Cmd(connection, tx,
            "SELECT FieldKey,ISNULL(ExpectedText,N'') ExpectedText,ReferenceIsOverride,
             ISNULL(UnitLabel,N'') UnitLabel,ISNULL(ProfileID,0) ProfileID,
             ISNULL(ValueText,N'') ValueText FROM dbo.TblLabResultValue WHERE ReportID=@report")
            Add(command, "@report", SqlDbType.BigInt, reportId, 0)
            For Each row As DataRow In ReadTable(command).Rows
                ' Rows with blank values, rows with ReferenceIsOverride set, and rows with a
                ' ProfileID above 0 are not compared.
                If S(row, "ValueText").Trim().Length = 0 OrElse
                   CBool(row("ReferenceIsOverride")) OrElse N(row, "ProfileID") > 0 Then
                    Continue For
                End If
                Dim field As LabFieldDefinition = Nothing
                ' Field keys match ordinally, so case counts. Keys missing from the template, or
                ' fields whose IDNumber is not positive, are skipped.
                If Not fieldsByKey.TryGetValue(S(row, "FieldKey"), field) OrElse field.IDNumber <= 0 Then
                    Continue For
                End If
                ' Both sides go through CleanReferenceText, and Nothing maps to "", so a missing
                ' current reference equals an empty stored ExpectedText. The first mismatch ends
                ' the scan with True.
                If Not String.Equals(
                    If(LabResultTemplates.CleanReferenceText(If(ReferenceForUnit(connection, tx, field, sex, ageDays, method,
                                                                                 S(row, "UnitLabel")), "")), ""),
                    If(LabResultTemplates.CleanReferenceText(S(row, "ExpectedText")), ""),
                    StringComparison.Ordinal) Then
                    Return True
                End If
            Next
        End Using
        ' Print notes are compared only when the stored row carries both note columns; otherwise
        ' only the template and reference checks count.
        If current.Table.Columns.Contains("ReportGroupNote") AndAlso current.Table.Columns.Contains("TemplatePrintNote") Then
            Dim notes = ReadCurrentPrintNotes(connection, tx, itemId, template.IDNumber)
            If Not String.Equals(notes.Item1.Trim(), S(current, "ReportGroupNote").Trim(), StringComparison.Ordinal) OrElse
               Not String.Equals(notes.Item2.Trim(), S(current, "TemplatePrintNote").Trim(), StringComparison.Ordinal) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the trimmed group and template print notes. The COL_LENGTH test returns two empty
    ''' strings when either PrintNote column is absent. The real query runs through sp_executesql,
    ''' so it is compiled only when both columns exist; a direct reference to a missing column would
    ''' make the whole batch fail to compile. The group note is taken from TOP(1) of the item's
    ''' mappings to undeleted groups.
    ''' </summary>
    Private Shared Function ReadCurrentPrintNotes(connection As SqlConnection,
                                                  tx As SqlTransaction,
                                                  itemId As Long,
                                                  templateId As Long) As Tuple(Of String, String)
        Using command = Cmd(connection, tx,
            "IF COL_LENGTH(N'dbo.TblLabReportGroup',N'PrintNote') IS NOT NULL
             AND COL_LENGTH(N'dbo.TblLabResultTemplate',N'PrintNote') IS NOT NULL
                EXEC sys.sp_executesql
                    N'SELECT ISNULL((SELECT TOP(1) LTRIM(RTRIM(ISNULL(g.PrintNote,N'''')))
                      FROM dbo.TblLabServiceReportGroup m
                      JOIN dbo.TblLabReportGroup g ON g.IDNumber=m.GroupID AND g.Del=0
                      WHERE m.ItemID=@item),N'''') GroupNote,
                      ISNULL((SELECT LTRIM(RTRIM(ISNULL(t.PrintNote,N'''')))
                      FROM dbo.TblLabResultTemplate t
                      WHERE t.IDNumber=@template),N'''') TemplateNote',
                    N'@item bigint,@template bigint',@item=@item,@template=@template
             ELSE SELECT N'' GroupNote,N'' TemplateNote")
            Add(command, "@item", SqlDbType.BigInt, itemId, 0)
            Add(command, "@template", SqlDbType.BigInt, templateId, 0)
            Dim table = ReadTable(command)
            ' An empty result gives two empty strings rather than an error.
            Return Tuple.Create(If(table.Rows.Count = 0, "", S(table.Rows(0), "GroupNote")),
                                If(table.Rows.Count = 0, "", S(table.Rows(0), "TemplateNote")))
        End Using
    End Function

    ''' <summary>
    ''' Refreshes up to 100 distinct non-empty service ids in one transaction, with stableOnly
    ''' False. Services that are cancelled, have no current report, have a pending draft or are
    ''' unchanged are left alone and not counted.
    ''' </summary>
    Public Shared Function RefreshSnapshots(anchor As MedicalServiceContext,
                                            serviceIds As IEnumerable(Of Guid),
                                            user As Long) As Integer
        If anchor Is Nothing OrElse anchor.MedicalServiceID = Nothing OrElse serviceIds Is Nothing Then
            Throw New ArgumentException("اختر تحاليل الطلب.")
        End If

        Dim ids = serviceIds.Where(Function(id) id <> Nothing).Distinct().ToList()
        If ids.Count = 0 Then Return 0
        If ids.Count > 100 Then
            Throw New ArgumentException("عدد التحاليل أكبر من المسموح في تحديث واحد.")
        End If

        Using connection = OpenReady(anchor.ConnectionString), tx = connection.BeginTransaction()
            Dim refreshed = 0
            For Each id In ids
                If RefreshInTransaction(connection, tx, anchor, id, user, False) Then refreshed += 1
            Next
            tx.Commit()
            Return refreshed
        End Using
    End Function

    ''' <summary>
    ''' Republishes a changed current report: it rebuilds a draft from the current report, publishes
    ''' it as a new report, then carries approvals from the old report id to the new one. A service
    ''' that already has a draft is skipped so the refresh does not publish over it. With stableOnly
    ''' set, the new report is checked again, and any remaining difference throws, rolling back the
    ''' whole batch.
    ''' </summary>
    Private Shared Function RefreshInTransaction(connection As SqlConnection,
                                                  tx As SqlTransaction,
                                                  anchor As MedicalServiceContext,
                                                  serviceId As Guid,
                                                  user As Long,
                                                  stableOnly As Boolean) As Boolean
        Dim service = MedicalServiceExecutionService.ReadContext(connection, tx, serviceId)
        If service.FatoraID <> anchor.FatoraID OrElse
           service.DocumentType <> anchor.DocumentType OrElse
           service.SickNo <> anchor.SickNo OrElse
           service.EiadaNo <> anchor.EiadaNo Then
            Throw New InvalidOperationException("التحليل ليس من الطلب نفسه.")
        End If
        If service.Status = "Cancelled" Then Return False

        Dim actual = MedicalServiceExecutionService.ValidateLabContext(connection, tx, service, user, True)
        Dim current = FindCurrent(connection, tx, actual.MedicalServiceID)
        If current Is Nothing OrElse FindDraft(connection, tx, actual.MedicalServiceID) IsNot Nothing Then Return False
        If Not SnapshotChanged(connection, tx, actual, current) Then Return False

        Dim oldReportId = N(current, "IDNumber")
        Dim newReportId = PublishInTransaction(connection, tx, actual,
                                               DraftFromReport(connection, tx, current), user)
        If stableOnly Then
            Dim currentAfterSave = FindCurrent(connection, tx, actual.MedicalServiceID)
            If currentAfterSave Is Nothing OrElse
               SnapshotChanged(connection, tx, actual, currentAfterSave) Then
                Throw New InvalidOperationException("Laboratory snapshot refresh is not stable for this test.")
            End If
        End If
        ' Item1 is the number of line approvals carried and Item2 says whether the report approval
        ' was carried, giving detail such as "Report 41 -> 57: 6 approved lines, test approved".
        ' The status is logged as Completed on both sides.
        Dim carried = CarryApprovalForward(connection, tx, oldReportId, newReportId, user)
        MedicalServiceExecutionService.EventRow(connection, tx, actual.MedicalServiceID, "LabReferenceSynced",
                                                "Completed", "Completed",
                                                "Report " & oldReportId.ToString(CultureInfo.InvariantCulture) & " -> " &
                                                newReportId.ToString(CultureInfo.InvariantCulture) & ": " &
                                                carried.Item1.ToString(CultureInfo.InvariantCulture) &
                                                " approved lines" & If(carried.Item2, ", test approved", ""),
                                                actual.Documentation, actual.LabResult, actual.LabMahlolNo, user, 0)
        Return True
    End Function

End Class
