' Works with lab result reports that are refreshed from their current template and patient data.
' SyncRequestSnapshots picks the lab services in one request whose current report is out of date
' through ReadSyncCandidates, then refreshes each inside a single transaction, using a savepoint
' per service. CarryApprovalForward moves approvals from a replaced report onto its successor
' inside the caller's transaction. DraftFromReport rebuilds an editable draft from a stored
' report. ReadApprovalStates reports the approval, pending, line-count and revocation state of
' every service in the request.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class LabResultService

    ''' <summary>
    ''' Returns (line approvals inserted, whether a report approval was inserted) and must run
    ''' inside the caller's transaction. Line approvals go first because the report-level insert
    ''' checks for lines still missing one. The UPDLOCK,HOLDLOCK existence checks hold their locks
    ''' until the transaction ends, so a concurrent carry cannot add a second active approval.
    ''' Example: the old report approved A and B; the new one has A filled, B blank and C filled
    ''' without approval. Only A is carried, and the report approval is skipped unless its Origin is
    ''' 'Upgrade'.
    ''' </summary>
    Private Shared Function CarryApprovalForward(
        connection As SqlConnection,
        tx As SqlTransaction,
        previousReportId As Long,
        reportId As Long,
        user As Long) As Tuple(Of Integer, Boolean)
        Dim linesCarried As Integer
        ' Copies an active line approval only for fields that still have a non-blank value in the
        ' new report and no active line approval there yet.
        Using command = Cmd(connection, tx, "INSERT dbo.TblLabResultLineApproval(ReportID,ValueID,FieldKey,ApprovedBy,ApprovedAt,Origin,SaveUser,SaveDate,SaveTime,Del) " &
                "SELECT v.ReportID,v.IDNumber,v.FieldKey,l.ApprovedBy,l.ApprovedAt,l.Origin,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0 " &
                "FROM dbo.TblLabResultLineApproval l JOIN dbo.TblLabResultValue v ON v.ReportID=@report AND v.FieldKey=l.FieldKey AND ISNULL(v.Del,0)=0 AND LEN(LTRIM(RTRIM(ISNULL(v.ValueText,N''))))>0 " &
                "WHERE l.ReportID=@previous AND l.RevokedAt IS NULL AND l.Del=0 " &
                "AND NOT EXISTS(SELECT 1 FROM dbo.TblLabResultLineApproval x WITH(UPDLOCK,HOLDLOCK) WHERE x.ReportID=v.ReportID AND x.FieldKey=v.FieldKey AND x.RevokedAt IS NULL AND x.Del=0)")
            Add(command, "@report", SqlDbType.BigInt, reportId, 0)
            Add(command, "@previous", SqlDbType.BigInt, previousReportId, 0)
            Add(command, "@user", SqlDbType.BigInt, user, 0)
            linesCarried = command.ExecuteNonQuery()
        End Using
        ' Takes the newest active report approval (highest IDNumber) only if the new report has
        ' none. It must also be an 'Upgrade' approval or leave no non-blank value without an
        ' active line approval.
        Using command = Cmd(connection, tx, "INSERT dbo.TblLabResultApproval(ReportID,MedicalServiceID,ApprovedBy,ApprovedAt,Origin,Note,SaveUser,SaveDate,SaveTime,Del) " &
                "SELECT TOP(1) @report,a.MedicalServiceID,a.ApprovedBy,a.ApprovedAt,a.Origin,a.Note,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0 FROM dbo.TblLabResultApproval a " &
                "WHERE a.ReportID=@previous AND a.RevokedAt IS NULL AND a.Del=0 " &
                "AND NOT EXISTS(SELECT 1 FROM dbo.TblLabResultApproval x WITH(UPDLOCK,HOLDLOCK) WHERE x.ReportID=@report AND x.RevokedAt IS NULL AND x.Del=0) " &
                "AND (a.Origin=N'Upgrade' OR NOT EXISTS(SELECT 1 FROM dbo.TblLabResultValue v WHERE v.ReportID=@report AND ISNULL(v.Del,0)=0 AND LEN(LTRIM(RTRIM(ISNULL(v.ValueText,N''))))>0 " &
                "AND NOT EXISTS(SELECT 1 FROM dbo.TblLabResultLineApproval l WHERE l.ReportID=v.ReportID AND l.FieldKey=v.FieldKey AND l.RevokedAt IS NULL AND l.Del=0))) ORDER BY a.IDNumber DESC")
            Add(command, "@report", SqlDbType.BigInt, reportId, 0)
            Add(command, "@previous", SqlDbType.BigInt, previousReportId, 0)
            Add(command, "@user", SqlDbType.BigInt, user, 0)
            Return Tuple.Create(linesCarried, command.ExecuteNonQuery() = 1)
        End Using
    End Function

    ''' <summary>
    ''' Returns the number of services refreshed; 0 covers both "nothing to do" and every failure
    ''' this method catches.
    ''' </summary>
    Public Shared Function SyncRequestSnapshots(anchor As MedicalServiceContext, user As Long) As Integer
        If anchor Is Nothing OrElse anchor.MedicalServiceID = Guid.Empty OrElse
            String.IsNullOrWhiteSpace(anchor.ConnectionString) Then Return 0
        Dim checker = MedicalServiceExecutionService.PermissionCheck
        ' User 0 skips the permission check; any other user needs both the Document and Complete
        ' permissions for the anchor's clinic.
        If user <> 0 AndAlso (checker Is Nothing OrElse
            Not checker("Document", user, anchor.EiadaNo) OrElse
            Not checker("Complete", user, anchor.EiadaNo)) Then Return 0
        Try
            Using connection = OpenReady(anchor.ConnectionString)
                ' Candidates are read before the transaction starts, so they are selected without
                ' holding its locks.
                Dim candidates = ReadSyncCandidates(connection, anchor)
                If candidates.Count = 0 Then Return 0
                Using tx = connection.BeginTransaction()
                    Dim updated = 0
                    For Each medicalServiceId In candidates
                        ' A savepoint before each service lets a failed refresh be undone alone
                        ' while the others are kept and committed.
                        tx.Save("LabSync")
                        Try
                            If RefreshInTransaction(connection, tx, anchor, medicalServiceId, user, True) Then updated += 1
                        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse
                            TypeOf ex Is ArgumentException OrElse TypeOf ex Is DBConcurrencyException
                            ' Other exception types leave the loop; disposing the uncommitted
                            ' transaction then discards all refreshes made so far.
                            tx.Rollback("LabSync")
                        End Try
                    Next
                    tx.Commit()
                    Return updated
                End Using
            End Using
        Catch ex As UnauthorizedAccessException
            Return 0
        Catch ex As DBConcurrencyException
            Return 0
        Catch ex As MedicalSchemaNotReadyException
            Return 0
        Catch ex As SqlException When ex.Number = 2601 OrElse ex.Number = 2627 OrElse ex.Number = 1205
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty list when the stored context no longer matches the anchor. The anchor may
    ''' be stale: not a lab service, or a different bill, document type, patient or clinic.
    ''' </summary>
    Private Shared Function ReadSyncCandidates(
        connection As SqlConnection,
        anchor As MedicalServiceContext) As List(Of Guid)
        Dim candidates As New List(Of Guid)
        Dim current = MedicalServiceExecutionService.ReadContext(connection, Nothing, anchor.MedicalServiceID)
        If Not current.IsLab OrElse current.FatoraID <> anchor.FatoraID OrElse
            current.DocumentType <> anchor.DocumentType OrElse current.SickNo <> anchor.SickNo OrElse
            current.EiadaNo <> anchor.EiadaNo Then Return candidates

        Dim rows As DataTable
        ' Lists non-cancelled executions on the same bill, document type, patient and clinic that
        ' have a Current report and no Draft. SyncMappedTemplateID is the newest active mapped
        ' template with at least one live field, or 0 if there is none.
        Using command = Cmd(connection, Nothing, "SELECT r.*,e.ItemID SyncItemID," &
            "ISNULL((SELECT TOP(1) t.IDNumber FROM dbo.TblLabServiceTemplateMap m " &
            "JOIN dbo.TblLabResultTemplate t ON t.IDNumber=m.TemplateID " &
            "WHERE m.ItemID=e.ItemID AND m.Del=0 AND ISNULL(t.Del,0)=0 AND t.IsActive=1 " &
            "AND EXISTS(SELECT 1 FROM dbo.TblLabResultTemplateField f WHERE f.TemplateID=t.IDNumber AND ISNULL(f.Del,0)=0) " &
            "ORDER BY t.IDNumber DESC),0) SyncMappedTemplateID " &
            "FROM dbo.TblMedicalServiceExecution e " &
            "JOIN dbo.TblLabResultReport r ON r.MedicalServiceID=e.MedicalServiceID AND r.ReportStatus=N'Current' " &
            "WHERE e.FatoraID=@bill AND e.DocumentType=@type AND e.SickNo=@patient AND e.EiadaNo=@clinic " &
            "AND e.Status<>N'Cancelled' AND NOT EXISTS(SELECT 1 FROM dbo.TblLabResultReport d " &
            "WHERE d.MedicalServiceID=e.MedicalServiceID AND d.ReportStatus=N'Draft') ORDER BY e.IDNumber")
            Add(command, "@bill", SqlDbType.BigInt, current.FatoraID, 0)
            Add(command, "@type", SqlDbType.BigInt, current.DocumentType, 0)
            Add(command, "@patient", SqlDbType.BigInt, current.SickNo, 0)
            Add(command, "@clinic", SqlDbType.BigInt, current.EiadaNo, 0)
            rows = ReadTable(command)
        End Using

        Dim patientRow As DataRow = Nothing

        For Each row As DataRow In rows.Rows
            Dim medicalServiceId = DirectCast(row("MedicalServiceID"), Guid)
            Dim snapshotTemplateId = N(row, "TemplateID")
            Dim mappedTemplateId = N(row, "SyncMappedTemplateID")
            ' A report with no template and nothing mapped has nothing to compare against.
            If mappedTemplateId = 0 AndAlso snapshotTemplateId = 0 Then Continue For
            ' A different mapped template always needs a refresh, including a report that had
            ' none. Example: snapshot 12 and mapped 15 is a candidate. Snapshot 12 with mapped 12
            ' or 0 falls through to the content comparison.
            If mappedTemplateId > 0 AndAlso snapshotTemplateId <> mappedTemplateId Then
                candidates.Add(medicalServiceId)
                Continue For
            End If

            Try
                ' Patient details are loaded once, on first need, and reused for every later row
                ' of the same patient.
                If patientRow Is Nothing Then patientRow = PatientDetails(connection, Nothing, current.SickNo)
                ' An InvalidOperationException from this comparison only drops this row; the
                ' remaining services are still checked.
                If SnapshotChanged(connection, Nothing, current.SickNo, N(row, "SyncItemID"), row, patientRow) Then candidates.Add(medicalServiceId)
            Catch ex As InvalidOperationException
            End Try
        Next
        Return candidates
    End Function

    Private Shared Function DraftFromReport(
        connection As SqlConnection,
        tx As SqlTransaction,
        current As DataRow) As LabResultDraft
        ' The draft takes the specimen, date, method and narrative from the report row and always
        ' uses RefreshReason as its correction reason.
        Dim draft As New LabResultDraft With {
            .SpecimenID = N(current, "SpecimenID"),
            .TestDate = CDate(current("TestDate")),
            .Method = S(current, "Method"),
            .NarrativeResult = S(current, "NarrativeResult"),
            .CorrectionReason = RefreshReason}
        Dim template = LabResultTemplates.ResolveTemplateForReport(connection, tx, N(current, "IDNumber"))
        ' Ordinal comparison makes FieldKey matching case-sensitive.
        Dim fieldKeys = New HashSet(Of String)(template.Fields.[Select](Function(field) field.FieldKey), StringComparer.Ordinal)
        ' ISNULL turns missing text into '' and missing profile or reagent lot ids into 0 before
        ' they reach the draft.
        Using command = Cmd(connection, tx, "SELECT FieldKey,ISNULL(ValueText,N'') ValueText,ISNULL(ExpectedText,N'') ExpectedText,ReferenceIsOverride,ISNULL(UnitLabel,N'') UnitLabel,ISNULL(ProfileID,0) ProfileID,ISNULL(ReagentLotID,0) ReagentLotID FROM dbo.TblLabResultValue WHERE ReportID=@report ORDER BY DisplayOrder,IDNumber")
            Add(command, "@report", SqlDbType.BigInt, N(current, "IDNumber"), 0)
            For Each row As DataRow In ReadTable(command).Rows
                ' Values whose FieldKey is not in the report's resolved template are dropped, so
                ' the draft only holds fields that the template defines.
                If Not fieldKeys.Contains(S(row, "FieldKey")) Then Continue For
                draft.Values(S(row, "FieldKey")) = S(row, "ValueText")
                draft.Units(S(row, "FieldKey")) = S(row, "UnitLabel")
                draft.Profiles(S(row, "FieldKey")) = N(row, "ProfileID")
                draft.ReagentLots(S(row, "FieldKey")) = N(row, "ReagentLotID")
                ReadReferenceOverride(row, draft)
            Next
        End Using
        Return draft
    End Function

    ''' <summary>
    ''' Returns one entry per service that has an execution row, keyed by MedicalServiceID. Services
    ''' without a current report get ReportID 0 and are not approved.
    ''' </summary>
    Public Shared Function ReadApprovalStates(
        anchor As MedicalServiceContext,
        user As Long) As Dictionary(Of Guid, LabApprovalInfo)
        Dim services = ReadRequestServices(anchor, user)
        Dim result As New Dictionary(Of Guid, LabApprovalInfo)
        If services.Count = 0 Then Return result
        Using connection = OpenReady(anchor.ConnectionString),
                command = Cmd(connection, Nothing, "")
            Dim tokens As New List(Of String)
            ' Each service id becomes its own parameter (@s0, @s1, ...), so the IN list stays
            ' parameterised whatever the count.
            For serviceIndex = 0 To services.Count - 1
                Dim token = "@s" & serviceIndex.ToString(CultureInfo.InvariantCulture)
                tokens.Add(token)
                Add(command, token, SqlDbType.UniqueIdentifier, services(serviceIndex).MedicalServiceID, 0)
            Next
            ' ActiveApprovalSql and LineCountsSql are formatted with the alias "r" so they refer
            ' to the current report joined below.
            command.CommandText = "SELECT e.MedicalServiceID,ISNULL(r.IDNumber,0) ReportID," &
                "CASE WHEN ap.IDNumber IS NULL THEN 0 ELSE 1 END Approved,ISNULL(ap.IDNumber,0) ApprovalID,ap.ApprovedAt," &
                "ISNULL(ap.Origin,N'') Origin,ISNULL(u.UserName,N'') ApprovedByName," &
                "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabResultReport d " &
                "WHERE d.MedicalServiceID=e.MedicalServiceID AND d.ReportStatus=N'Draft') " &
                "OR EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult p WHERE p.MedicalServiceID=e.MedicalServiceID AND p.Status=N'Pending') " &
                "THEN 1 ELSE 0 END HasPending," &
                String.Format(CultureInfo.InvariantCulture, LineCountsSql, "r") & "," &
                "ISNULL(rv.RevokeReason,N'') RevokeReason,rv.RevokedAt,ISNULL(rvu.UserName,N'') RevokedByName " &
                "FROM dbo.TblMedicalServiceExecution e " &
                "LEFT JOIN dbo.TblLabResultReport r ON r.MedicalServiceID=e.MedicalServiceID AND r.ReportStatus=N'Current' " &
                "OUTER APPLY (" & String.Format(CultureInfo.InvariantCulture, ActiveApprovalSql, "r") & ") ap " &
                "LEFT JOIN dbo.TblUser u ON u.UserNo=ap.ApprovedBy " &
                "OUTER APPLY (SELECT TOP(1) x.RevokeReason,x.RevokedAt,x.RevokedBy " &
                "FROM (SELECT a.RevokeReason,a.RevokedAt,a.RevokedBy FROM dbo.TblLabResultApproval a WHERE a.ReportID=r.IDNumber AND a.RevokedAt IS NOT NULL AND a.Del=0 " &
                "UNION ALL SELECT l.RevokeReason,l.RevokedAt,l.RevokedBy FROM dbo.TblLabResultLineApproval l WHERE l.ReportID=r.IDNumber AND l.RevokedAt IS NOT NULL AND l.Del=0) x " &
                "ORDER BY x.RevokedAt DESC) rv " &
                "LEFT JOIN dbo.TblUser rvu ON rvu.UserNo=rv.RevokedBy " &
                "WHERE e.MedicalServiceID IN (" & String.Join(",", tokens) & ")"
            For Each row As DataRow In ReadTable(command).Rows
                Dim value As New LabApprovalInfo With {
                    .MedicalServiceID = DirectCast(row("MedicalServiceID"), Guid),
                    .ReportID = N(row, "ReportID"),
                    .Approved = N(row, "Approved") = 1,
                    .ApprovalID = N(row, "ApprovalID"),
                    .ApprovedByName = S(row, "ApprovedByName")}
                ' Stored times are treated as UTC and converted to local time for display; a NULL
                ' stays Nothing.
                value.ApprovedAt = If(row.IsNull("ApprovedAt"), CType(Nothing, DateTime?),
                    DateTime.SpecifyKind(CDate(row("ApprovedAt")), DateTimeKind.Utc).ToLocalTime())
                value.FromUpgrade = S(row, "Origin") = "Upgrade"
                value.HasPending = N(row, "HasPending") = 1
                value.LineCount = CInt(N(row, "LineCount"))
                value.ApprovedLineCount = CInt(N(row, "ApprovedLineCount"))
                value.RevokeReason = S(row, "RevokeReason")
                value.RevokedByName = S(row, "RevokedByName")
                value.RevokedAt = If(row.IsNull("RevokedAt"), CType(Nothing, DateTime?),
                    DateTime.SpecifyKind(CDate(row("RevokedAt")), DateTimeKind.Utc).ToLocalTime())
                result(value.MedicalServiceID) = value
            Next
        End Using
        Return result
    End Function
End Class
