' Reads published lab result reports and records or withdraws approval of their individual value
' lines. ReadRevisions and ReadReport first resolve the stored medical service execution, then
' pass its gate check and a "Read" authorization before returning data; draft reports are never
' returned. ReadReport builds a LabResultRecord from one joined report query and a second
' value-line query, then ApplyLineApproval folds line approvals into the report-level approval
' fields. ApproveLines and RevokeLine each open a transaction and call LockApprovalTarget before
' any write, so every change applies to the report that is current at that moment. Each then
' commits only after its approval rows and event rows are written.
Option Strict On
Option Explicit On
Imports System.Data.SqlClient, System.Globalization

Partial Public NotInheritable Class LabResultService

    ''' <summary>
    ''' Returns the non-draft revisions of one service, newest first. Identity comes from the stored
    ''' execution row, not from the values the caller supplied.
    ''' </summary>
    Public Shared Function ReadRevisions(context As MedicalServiceContext, user As Long) As DataTable
        If context Is Nothing Then
            Throw New ArgumentNullException(NameOf(context))
        End If

        Using connection = OpenReady(context.ConnectionString)
            ' The gate check and Authorize use the stored FatoraID, EiadaNo, SickNo and encounter.
            ' A caller therefore cannot get past them by passing other values in context.
            Dim actual = MedicalServiceExecutionService.ReadContext(connection, Nothing, context.MedicalServiceID)
            MedicalServiceExecutionService.CheckGate(connection, Nothing, actual.FatoraID, actual.DocumentType)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, actual.EiadaNo, "Read", actual.SourceEncounterID, actual.SickNo, False)
            ' Authorization alone is not enough: the caller's SickNo and EiadaNo must also equal
            ' the stored ones. A mismatch throws even when the user is allowed to read the stored
            ' clinic.
            If actual.SickNo <> context.SickNo OrElse actual.EiadaNo <> context.EiadaNo Then
                Throw New UnauthorizedAccessException("هوية النتيجة لا تطابق الطلب.")
            End If

            ' The LEFT JOIN keeps revisions whose EnteredBy has no matching user; those get an
            ' empty name instead of being dropped. The descending RevisionNo puts the latest
            ' revision in the first row.
            Using command = Cmd(connection, Nothing,
                "SELECT r.IDNumber,r.RevisionNo,r.ReportStatus,r.TestDate,r.PublishedAt,r.EnteredBy,ISNULL(u.UserName,N'') EnteredByName,r.CorrectionReason " &
                "FROM dbo.TblLabResultReport r LEFT JOIN dbo.TblUser u ON u.UserNo=r.EnteredBy " &
                "WHERE r.MedicalServiceID=@service AND r.ReportStatus<>N'Draft' ORDER BY r.RevisionNo DESC")
                Add(command, "@service", SqlDbType.UniqueIdentifier, actual.MedicalServiceID, 0)
                Return ReadTable(command)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Loads one non-draft report by id. No caller context is given here, so the gate and
    ''' authorization run on the values read from the report's own row.
    ''' </summary>
    Public Shared Function ReadReport(connectionString As String, reportId As Long, user As Long) As LabResultRecord
        ' Ids of zero or below are rejected before any connection is opened.
        If reportId <= 0 Then
            Throw New ArgumentOutOfRangeException(NameOf(reportId))
        End If

        Using connection = OpenReady(connectionString)
            Dim row As DataRow
            ' ActiveApprovalSql is formatted with "r" as its report alias and joined through OUTER
            ' APPLY. When it yields no row, the ap columns are null, so Approved becomes 0 and the
            ' approver names become empty.
            Using command = Cmd(connection, Nothing,
                "SELECT r.*,e.SickNo,e.FatoraID,e.DocumentType,e.EiadaNo,e.SourceEncounterID,e.ItemName,e.DocNo,e.RequestedDate,ISNULL(s.SickName,N'') SickName,s.BirthDate,ISNULL(s.Sex,N'') Sex," &
                "ISNULL(c.EiadaName,N'') EiadaName,ISNULL(d.DocName,N'') DoctorName,ISNULL(u.UserName,N'') EnteredByName,ISNULL(" & SampleCodeColumn("sp") & ",N'') SampleCode," &
                "CASE WHEN ap.IDNumber IS NULL THEN 0 ELSE 1 END Approved,ap.ApprovedAt,ISNULL(ap.Origin,N'') ApprovalOrigin,ISNULL(au.UserName,N'') ApprovedByName " &
                "FROM dbo.TblLabResultReport r JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=r.MedicalServiceID " &
                "JOIN dbo.TblSick s ON s.SickNo=e.SickNo LEFT JOIN dbo.TblEiada c ON c.EiadaNo=e.EiadaNo LEFT JOIN dbo.TblDoctor d ON d.DocNo=e.DocNo " &
                "LEFT JOIN dbo.TblUser u ON u.UserNo=r.EnteredBy LEFT JOIN dbo.TblLabSpecimen sp ON sp.IDNumber=r.SpecimenID " &
                "OUTER APPLY (" & String.Format(CultureInfo.InvariantCulture, ActiveApprovalSql, "r") & ") ap LEFT JOIN dbo.TblUser au ON au.UserNo=ap.ApprovedBy " &
                "WHERE r.IDNumber=@report AND r.ReportStatus<>N'Draft'")
                Add(command, "@report", SqlDbType.BigInt, reportId, 0)
                Dim table = ReadTable(command)
                ' Any count other than one, including a draft or missing id, throws before any
                ' field is read.
                If table.Rows.Count <> 1 Then
                    Throw New InvalidOperationException("النتيجة المنشورة غير موجودة.")
                End If

                row = table.Rows(0)
            End Using

            ' These checks run after the query but before the result is built, so an unauthorized
            ' user gets an exception and no partial record.
            MedicalServiceExecutionService.CheckGate(connection, Nothing, N(row, "FatoraID"), N(row, "DocumentType"))
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, N(row, "EiadaNo"), "Read", N(row, "SourceEncounterID"), N(row, "SickNo"), False)

            Dim result As New LabResultRecord With {
                .IDNumber = reportId,
                .MedicalServiceID = CType(row("MedicalServiceID"), Guid),
                .SpecimenID = N(row, "SpecimenID"),
                .TemplateID = N(row, "TemplateID"),
                .RevisionNo = Convert.ToInt32(row("RevisionNo"), CultureInfo.InvariantCulture)}
            ' CorrectedFromID stays null when the column is null, which separates a first revision
            ' from a correction.
            result.CorrectedFromID = If(row.IsNull("CorrectedFromID"), CType(Nothing, System.Nullable(Of Long)), New System.Nullable(Of Long)(N(row, "CorrectedFromID")))
            result.CorrectionReason = S(row, "CorrectionReason")
            result.ReportStatus = S(row, "ReportStatus")
            result.AccessionText = S(row, "AccessionText")
            result.SampleCode = S(row, "SampleCode")
            ' An approval row counts only while the revision is Current. A revision with any other
            ' status reads as unapproved even if its approval row is still active.
            result.IsApproved = N(row, "Approved") = 1L AndAlso S(row, "ReportStatus") = "Current"
            result.ApprovedByName = S(row, "ApprovedByName")
            result.ApprovalFromUpgrade = S(row, "ApprovalOrigin") = "Upgrade"
            ' ApprovedAt is stored in UTC and marked as such before ToLocalTime. For example,
            ' 10:00 stored shows as 12:00 on a machine at UTC+2. TestDate and PublishedAt are
            ' taken as stored, with no conversion.
            result.ApprovedAt = If(row.IsNull("ApprovedAt"), CType(Nothing, System.Nullable(Of DateTime)), New System.Nullable(Of DateTime)(DateTime.SpecifyKind(CDate(row("ApprovedAt")), DateTimeKind.Utc).ToLocalTime()))
            result.TestDate = CDate(row("TestDate"))
            result.Method = S(row, "Method")
            result.EnteredBy = N(row, "EnteredBy")
            result.EnteredByName = S(row, "EnteredByName")
            result.PublishedAt = If(row.IsNull("PublishedAt"), CType(Nothing, System.Nullable(Of DateTime)), New System.Nullable(Of DateTime)(CDate(row("PublishedAt"))))
            result.NarrativeResult = S(row, "NarrativeResult")
            result.SickNo = N(row, "SickNo")
            result.SickName = S(row, "SickName")
            result.BirthDate = If(row.IsNull("BirthDate"), CType(Nothing, System.Nullable(Of DateTime)), New System.Nullable(Of DateTime)(CDate(row("BirthDate"))))
            result.Sex = S(row, "Sex")
            ' The saved TestNameSnapshot wins over the execution's current ItemName, so the report
            ' keeps the test name it was saved with.
            result.ItemName = If(row.IsNull("TestNameSnapshot"), S(row, "ItemName"), S(row, "TestNameSnapshot"))
            result.ReportGroupName = S(row, "ReportGroupName")
            ' r.* may lack these two columns, so Columns.Contains is checked first and an absent
            ' column becomes an empty string rather than an exception.
            result.ReportGroupNote = If(row.Table.Columns.Contains("ReportGroupNote"), S(row, "ReportGroupNote"), "")
            result.TemplatePrintNote = If(row.Table.Columns.Contains("TemplatePrintNote"), S(row, "TemplatePrintNote"), "")
            result.RequestedAt = If(row.IsNull("RequestedDate"), CType(Nothing, System.Nullable(Of DateTime)), New System.Nullable(Of DateTime)(DateTime.SpecifyKind(CDate(row("RequestedDate")), DateTimeKind.Utc).ToLocalTime()))
            ' A null group order becomes Integer.MaxValue, so in an ascending sort by group order
            ' these reports come after every grouped one.
            result.ReportGroupOrder = If(row.IsNull("ReportGroupOrder"), Integer.MaxValue, Convert.ToInt32(row("ReportGroupOrder"), CultureInfo.InvariantCulture))
            result.DoctorName = S(row, "DoctorName")
            result.EiadaName = S(row, "EiadaName")
            result.FatoraID = N(row, "FatoraID")
            result.DocumentType = N(row, "DocumentType")

            ' Deleted lines are skipped. DisplayOrder ties are broken by IDNumber so the order is
            ' stable. LineApprovalSql is given the report alias and v.FieldKey, so each line looks
            ' up its own approval.
            Using valuesCmd = Cmd(connection, Nothing,
                "SELECT v.IDNumber,v.FieldKey,v.FieldLabel,v.FieldKind,v.IsRequired,ISNULL(v.ConfigOptions,N'') ConfigOptions,ISNULL(v.GroupName,N'') GroupName,ISNULL(v.UnitLabel,N'') UnitLabel," &
                "ISNULL(v.ValueText,N'') ValueText,ISNULL(v.ExpectedText,N'') ExpectedText,v.ReferenceIsOverride,v.DisplayOrder,ISNULL(v.ProfileID,0) ProfileID," &
                "ISNULL(v.ReagentLotID,0) ReagentLotID,ISNULL(v.InstrumentName,N'') InstrumentName,ISNULL(v.MethodName,N'') MethodName,ISNULL(v.ReagentLotName,N'') ReagentLotName,ISNULL(v.ResultFlag,N'') ResultFlag," &
                "CASE WHEN la.ApprovedAt IS NULL THEN 0 ELSE 1 END LineApproved,la.ApprovedAt LineApprovedAt,ISNULL(la.Origin,N'') LineOrigin,ISNULL(lu.UserName,N'') LineApprovedBy " &
                "FROM dbo.TblLabResultValue v JOIN dbo.TblLabResultReport r ON r.IDNumber=v.ReportID " &
                "OUTER APPLY (" & String.Format(CultureInfo.InvariantCulture, LineApprovalSql, "r", "v.FieldKey") & ") la LEFT JOIN dbo.TblUser lu ON lu.UserNo=la.ApprovedBy " &
                "WHERE v.ReportID=@report AND ISNULL(v.Del,0)=0 ORDER BY v.DisplayOrder,v.IDNumber")
                Add(valuesCmd, "@report", SqlDbType.BigInt, reportId, 0)
                For Each valueRow As DataRow In ReadTable(valuesCmd).Rows
                    ' A line counts as approved only when an approval row exists, the report is
                    ' Current and ValueText is not blank after trimming. A cleared value therefore
                    ' never shows as approved.
                    result.Values.Add(New LabResultValueRecord With {
                        .IDNumber = N(valueRow, "IDNumber"),
                        .IsApproved = (N(valueRow, "LineApproved") = 1L AndAlso result.ReportStatus = "Current" AndAlso S(valueRow, "ValueText").Trim().Length > 0),
                        .ApprovedByName = S(valueRow, "LineApprovedBy"),
                        .ApprovalFromUpgrade = S(valueRow, "LineOrigin") = "Upgrade",
                        .ApprovedAt = If(valueRow.IsNull("LineApprovedAt"), CType(Nothing, System.Nullable(Of DateTime)), New System.Nullable(Of DateTime)(DateTime.SpecifyKind(CDate(valueRow("LineApprovedAt")), DateTimeKind.Utc).ToLocalTime())),
                        .FieldKey = S(valueRow, "FieldKey"),
                        .FieldLabel = S(valueRow, "FieldLabel"),
                        .FieldKind = S(valueRow, "FieldKind"),
                        .IsRequired = CBool(valueRow("IsRequired")),
                        .ConfigOptions = S(valueRow, "ConfigOptions"),
                        .GroupName = S(valueRow, "GroupName"),
                        .UnitLabel = S(valueRow, "UnitLabel"),
                        .ValueText = S(valueRow, "ValueText"),
                        .ExpectedText = S(valueRow, "ExpectedText"),
                        .ReferenceIsOverride = CBool(valueRow("ReferenceIsOverride")),
                        .ProfileID = N(valueRow, "ProfileID"),
                        .ReagentLotID = N(valueRow, "ReagentLotID"),
                        .InstrumentName = S(valueRow, "InstrumentName"),
                        .MethodName = S(valueRow, "MethodName"),
                        .ReagentLotName = S(valueRow, "ReagentLotName"),
                        .ResultFlag = S(valueRow, "ResultFlag"),
                        .DisplayOrder = Convert.ToInt32(valueRow("DisplayOrder"), CultureInfo.InvariantCulture)})
                Next
            End Using
            ' This must run after every line is added, because it counts the lines and replaces
            ' the report-level IsApproved set above.
            ApplyLineApproval(result)
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Combines report and line approvals. For example, 3 filled lines with 1 approved and no
    ''' report approval give LineCount 3, ApprovedLineCount 1, IsFullyApproved False and IsApproved
    ''' True.
    ''' </summary>
    Private Shared Sub ApplyLineApproval(record As LabResultRecord)
        Dim filled = record.Values.Where(Function(value) Not String.IsNullOrWhiteSpace(value.ValueText)).ToList()
        Dim approvedLines = filled.Where(Function(value) value.IsApproved).ToList()
        Dim notesApproved = record.IsApproved
        record.LineCount = filled.Count
        record.ApprovedLineCount = approvedLines.Count
        record.IsFullyApproved = notesApproved
        record.NotesApproved = notesApproved
        record.IsApproved = notesApproved OrElse approvedLines.Count > 0
        ' When the report approval came from an upgrade, its name and time are kept. Otherwise,
        ' names and times from the approved lines take precedence.
        If approvedLines.Count > 0 AndAlso Not record.ApprovalFromUpgrade Then
            ' Upgrade-origin lines and blank names are skipped. Names are trimmed, de-duplicated
            ' ignoring case under the current culture and joined with ", ". If no name is left,
            ' the report-level name stays as it was.
            Dim names = approvedLines.Where(Function(value) Not value.ApprovalFromUpgrade AndAlso Not String.IsNullOrWhiteSpace(value.ApprovedByName)).Select(Function(value) value.ApprovedByName.Trim()).Distinct(StringComparer.CurrentCultureIgnoreCase).ToList()
            If names.Count > 0 Then
                record.ApprovedByName = String.Join(", ", names)
            End If
            ' DefaultIfEmpty yields DateTime.MinValue when no approved line has a time, and the
            ' next check rejects that value. A line time replaces the report time only when it is
            ' later.
            Dim latest = approvedLines.Where(Function(value) value.ApprovedAt.HasValue).Select(Function(value) value.ApprovedAt.Value).DefaultIfEmpty().Max()
            If latest > DateTime.MinValue AndAlso (Not record.ApprovedAt.HasValue OrElse latest > record.ApprovedAt.Value) Then
                record.ApprovedAt = latest
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the number of rows InsertLines reports for all keys. Blank and repeated keys are
    ''' dropped first. With no key left, it returns 0 without opening a connection.
    ''' </summary>
    Public Shared Function ApproveLines(anchor As MedicalServiceContext, reportId As Long, fieldKeys As IEnumerable(Of String), user As Long) As Integer
        If anchor Is Nothing OrElse anchor.MedicalServiceID = Guid.Empty OrElse reportId <= 0 OrElse fieldKeys Is Nothing Then
            Throw New ArgumentException("اختر سطر النتيجة.")
        End If
        ' Keys are compared ordinally, so keys that differ only in letter case count as separate
        ' lines.
        Dim keys = fieldKeys.Where(Function(key) Not String.IsNullOrWhiteSpace(key)).Distinct(StringComparer.Ordinal).ToList()
        If keys.Count = 0 Then Return 0
        Using connection = OpenReady(anchor.ConnectionString)
            Using tx = connection.BeginTransaction()
                ' The target is locked and checked before any line is read or written, so the
                ' whole loop works on a confirmed current report.
                Dim context = LockApprovalTarget(connection, tx, anchor, reportId, user)
                Dim inserted = 0
                For Each key In keys
                    Dim label As String = Nothing
                    ' Reads the label and whether the line has a non-blank, non-deleted value. A
                    ' missing or empty key throws before Commit, so disposing the transaction
                    ' rolls back any lines already inserted in this call.
                    Using command = Cmd(connection, tx, "SELECT TOP(1) v.FieldLabel,CASE WHEN ISNULL(v.Del,0)=0 AND LEN(LTRIM(RTRIM(ISNULL(v.ValueText,N''))))>0 THEN 1 ELSE 0 END Filled FROM dbo.TblLabResultValue v WHERE v.ReportID=@report AND v.FieldKey=@key")
                        Add(command, "@report", SqlDbType.BigInt, reportId, 0)
                        Add(command, "@key", SqlDbType.NVarChar, key, 50)
                        Dim table = ReadTable(command)
                        If table.Rows.Count = 0 Then Throw New InvalidOperationException("السطر غير موجود في النتيجة المحفوظة.")
                        label = S(table.Rows(0), "FieldLabel")
                        If N(table.Rows(0), "Filled") = 0 Then Throw New InvalidOperationException("السطر «" & label & "» فارغ؛ لا يُصادق عليه.")
                    End Using
                    inserted += InsertLines(connection, tx, reportId, key, user)
                Next
                ' The event row is written only when something was inserted, and it lists every
                ' requested key, not just the inserted ones.
                If inserted > 0 Then
                    MedicalServiceExecutionService.EventRow(connection, tx, context.MedicalServiceID, "LabLineApproved", context.Status, context.Status, "Report " & reportId.ToString(CultureInfo.InvariantCulture) & ": " & String.Join(",", keys), context.Documentation, context.LabResult, context.LabMahlolNo, user, 0)
                End If
                ' Runs even when nothing was inserted, still inside the transaction.
                CompleteIfAllLinesApproved(connection, tx, context, reportId, user)
                tx.Commit()
                Return inserted
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Withdraws the active approval of one line and, in the same transaction, any active
    ''' report-level approval.
    ''' </summary>
    Public Shared Sub RevokeLine(anchor As MedicalServiceContext, reportId As Long, fieldKey As String, reason As String, user As Long)
        If anchor Is Nothing OrElse reportId <= 0 OrElse String.IsNullOrWhiteSpace(fieldKey) Then
            Throw New ArgumentException("اختر سطر النتيجة.")
        End If
        Dim cleanReason = CleanRevokeReason(reason)
        Using connection = OpenReady(anchor.ConnectionString)
            Using tx = connection.BeginTransaction()
                Dim context = LockApprovalTarget(connection, tx, anchor, reportId, user)
                Dim label = ""
                Using command = Cmd(connection, tx, "SELECT TOP(1) FieldLabel FROM dbo.TblLabResultValue WHERE ReportID=@report AND FieldKey=@key")
                    Add(command, "@report", SqlDbType.BigInt, reportId, 0)
                    Add(command, "@key", SqlDbType.NVarChar, fieldKey, 50)
                    ' When the key has no row, ExecuteScalar returns Nothing and the label becomes
                    ' an empty string; the label is used only in the report-level reason text.
                    label = Convert.ToString(command.ExecuteScalar(), CultureInfo.CurrentCulture)
                End Using
                ' Before revoking, each filled, non-deleted line that has no active line approval
                ' gets a line approval copied from the active Upgrade report approval, keeping its
                ' approver and time. The report approval is then revoked below, so only the chosen
                ' line loses its approval. UPDLOCK and HOLDLOCK keep other sessions from inserting
                ' a line approval between the check and this insert.
                Using command = Cmd(connection, tx, "INSERT dbo.TblLabResultLineApproval(ReportID,ValueID,FieldKey,ApprovedBy,ApprovedAt,Origin,SaveUser,SaveDate,SaveTime,Del) SELECT v.ReportID,v.IDNumber,v.FieldKey,u.ApprovedBy,u.ApprovedAt,N'Upgrade',@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0 FROM dbo.TblLabResultValue v JOIN dbo.TblLabResultApproval u ON u.ReportID=v.ReportID AND u.Origin=N'Upgrade' AND u.RevokedAt IS NULL AND u.Del=0 WHERE v.ReportID=@report AND ISNULL(v.Del,0)=0 AND LEN(LTRIM(RTRIM(ISNULL(v.ValueText,N''))))>0 AND NOT EXISTS(SELECT 1 FROM dbo.TblLabResultLineApproval l WITH(UPDLOCK,HOLDLOCK) WHERE l.ReportID=v.ReportID AND l.FieldKey=v.FieldKey AND l.RevokedAt IS NULL AND l.Del=0)")
                    Add(command, "@report", SqlDbType.BigInt, reportId, 0)
                    Add(command, "@user", SqlDbType.BigInt, user, 0)
                    command.ExecuteNonQuery()
                End Using
                ' Zero updated rows means the line had no active approval. The exception also
                ' rolls back the copied rows from the previous step.
                Using command = Cmd(connection, tx, "UPDATE dbo.TblLabResultLineApproval SET RevokedBy=@user,RevokedAt=SYSUTCDATETIME(),RevokeReason=@reason,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE ReportID=@report AND FieldKey=@key AND RevokedAt IS NULL AND Del=0")
                    Add(command, "@user", SqlDbType.BigInt, user, 0)
                    Add(command, "@reason", SqlDbType.NVarChar, Left300(cleanReason), 300)
                    Add(command, "@report", SqlDbType.BigInt, reportId, 0)
                    Add(command, "@key", SqlDbType.NVarChar, fieldKey, 50)
                    If command.ExecuteNonQuery() = 0 Then Throw New InvalidOperationException("لا توجد مصادقة نشطة لهذا السطر.")
                End Using
                ' The report-level reason names the line label and is cut to the 300 characters
                ' allowed by the parameter.
                Dim legacyReason = Left300("سطر " & label & ": " & cleanReason)
                ' Revokes any active report-level approval. The LabApprovalRevoked event is
                ' written only when a row was actually changed.
                Using command = Cmd(connection, tx, "UPDATE dbo.TblLabResultApproval SET RevokedBy=@user,RevokedAt=SYSUTCDATETIME(),RevokeReason=@reason,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE ReportID=@report AND RevokedAt IS NULL AND Del=0")
                    Add(command, "@user", SqlDbType.BigInt, user, 0)
                    Add(command, "@reason", SqlDbType.NVarChar, legacyReason, 300)
                    Add(command, "@report", SqlDbType.BigInt, reportId, 0)
                    If command.ExecuteNonQuery() > 0 Then
                        MedicalServiceExecutionService.EventRow(connection, tx, context.MedicalServiceID, "LabApprovalRevoked", context.Status, context.Status, legacyReason, context.Documentation, context.LabResult, context.LabMahlolNo, user, 0)
                    End If
                End Using
                MedicalServiceExecutionService.EventRow(connection, tx, context.MedicalServiceID, "LabLineApprovalRevoked", context.Status, context.Status, fieldKey & ": " & cleanReason, context.Documentation, context.LabResult, context.LabMahlolNo, user, 0)
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Keeps at most the first 300 characters; a 350-character reason keeps characters 1 to 300.
    ''' The text must not be Nothing, since its Length is read.
    ''' </summary>
    Private Shared Function Left300(text As String) As String
        Return If(text.Length <= 300, text, text.Substring(0, 300))
    End Function

    ''' <summary>
    ''' Confirms the report belongs to the anchor's request, checks approval rights and locks the
    ''' current-report row until the caller's transaction ends. It returns the validated context
    ''' used for event rows.
    ''' </summary>
    Private Shared Function LockApprovalTarget(connection As SqlConnection, tx As SqlTransaction, anchor As MedicalServiceContext, reportId As Long, user As Long) As MedicalServiceContext
        Dim serviceId As Guid
        Using command = Cmd(connection, tx, "SELECT MedicalServiceID FROM dbo.TblLabResultReport WHERE IDNumber=@report")
            Add(command, "@report", SqlDbType.BigInt, reportId, 0)
            Dim value = command.ExecuteScalar()
            ' A report id with no row stops here, before any context is read.
            If value Is Nothing OrElse IsDBNull(value) Then Throw New InvalidOperationException("النتيجة المحفوظة غير موجودة.")
            serviceId = CType(value, Guid)
        End Using
        Dim preview = MedicalServiceExecutionService.ReadContext(connection, tx, serviceId)
        ' All four identity values must match the anchor, so lines cannot be approved through one
        ' request for a report of another.
        If preview.FatoraID <> anchor.FatoraID OrElse preview.DocumentType <> anchor.DocumentType OrElse
           preview.SickNo <> anchor.SickNo OrElse preview.EiadaNo <> anchor.EiadaNo Then
            Throw New InvalidOperationException("التحليل ليس من الطلب نفسه.")
        End If
        If preview.Status = "Cancelled" Then Throw New InvalidOperationException("«" & preview.ItemName & "» ملغى؛ لا يُصادق عليه.")
        ' ValidateLabContext is given the preview and True; the context it returns is the one used
        ' for authorization and for the rest of the transaction.
        Dim context = MedicalServiceExecutionService.ValidateLabContext(connection, tx, preview, user, True)
        MedicalServiceExecutionService.Authorize(connection, tx, user, context.EiadaNo, "Approve", context.SourceEncounterID, context.SickNo, False)
        ' UPDLOCK with HOLDLOCK keeps this lock until commit, so competing approvals and saves of
        ' a new revision wait. If no Current revision exists, the id becomes 0, which never equals
        ' the positive reportId, and the call fails with a concurrency error.
        Using command = Cmd(connection, tx, "SELECT IDNumber FROM dbo.TblLabResultReport WITH(UPDLOCK,HOLDLOCK) WHERE MedicalServiceID=@id AND ReportStatus=N'Current'")
            Add(command, "@id", SqlDbType.UniqueIdentifier, context.MedicalServiceID, 0)
            Dim value = command.ExecuteScalar()
            Dim currentReportId = If(value Is Nothing OrElse IsDBNull(value), 0L, Convert.ToInt64(value, CultureInfo.InvariantCulture))
            If currentReportId <> reportId Then Throw New DBConcurrencyException("«" & context.ItemName & "» حُفظت له نسخة أحدث من جهاز آخر؛ أعد فتح الطلب وراجعها ثم صادق.")
        End Using
        Return context
    End Function

End Class
