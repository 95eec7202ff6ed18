' Manages laboratory specimens (tubes) and the ordered tests linked to them: it lists a request's
' tests with their current tube, whether a result exists and the expected tube type; links tests
' to a tube and unlinks them; moves a tube through Collected, Received or Rejected; and checks
' result drafts against a template. Each changing method works inside one transaction in a fixed
' order: read the specimen, lock its invoice, read it again, compare, run the gate, authorization
' and lab checks, write, supersede pending device values, write event rows, then re-read the
' record before commit. Any exception before Commit discards every write of that call.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class LabResultService

    ''' <summary>
    ''' Builds one row per service from ReadRequestServices on a single open connection, running one
    ''' three-query batch per test, so round trips grow with the number of tests.
    ''' </summary>
    Public Shared Function ReadRequestTubeTests(anchor As MedicalServiceContext, user As Long) As DataTable
        Dim tests = ReadRequestServices(anchor, user)
        Dim result As New DataTable("LabRequestTubeTests")
        ' Selected starts False on every row; nothing in this method sets it.
        result.Columns.Add("Selected", GetType(Boolean)).DefaultValue = False
        result.Columns.Add("MedicalServiceID", GetType(Guid))
        result.Columns.Add("TestName", GetType(String))
        result.Columns.Add("Status", GetType(String))
        result.Columns.Add("SpecimenID", GetType(Long))
        result.Columns.Add("SampleCode", GetType(String))
        result.Columns.Add("SpecimenStatus", GetType(String))
        result.Columns.Add("HasResult", GetType(Boolean))
        result.Columns.Add("TubeName", GetType(String)).DefaultValue = ""
        Using connection = OpenReady(anchor.ConnectionString)
            For Each test In tests
                ' The batch yields three result sets that the reader below consumes strictly in
                ' order: the newest (highest IDNumber) live, non-rejected specimen linked to the
                ' service; the count of Current or Draft reports; and the mapped tube name, with
                ' the colour appended after a dash only when ColorName is not blank.
                Using command = Cmd(connection, Nothing,
                    "SELECT TOP(1) s.IDNumber," & SampleCodeColumn("s") & " SampleCode,s.SpecimenStatus " &
                    "FROM dbo.TblLabSpecimenService link " &
                    "JOIN dbo.TblLabSpecimen s ON s.IDNumber=link.SpecimenID " &
                    "WHERE link.MedicalServiceID=@id AND ISNULL(link.Del,0)=0 AND ISNULL(s.Del,0)=0 AND s.SpecimenStatus<>N'Rejected' " &
                    "ORDER BY s.IDNumber DESC; " &
                    "SELECT COUNT(*) FROM dbo.TblLabResultReport WHERE MedicalServiceID=@id AND ReportStatus IN (N'Current',N'Draft'); " &
                    "SELECT CASE WHEN ISNULL(tt.ColorName,N'')=N'' THEN tt.TubeName ELSE tt.TubeName+N' — '+tt.ColorName END " &
                    "FROM dbo.TblLabServiceTemplateMap m " &
                    "JOIN dbo.TblLabResultTemplate t ON t.IDNumber=m.TemplateID " &
                    "JOIN dbo.TblLabTubeType tt ON tt.IDNumber=t.TubeTypeID AND tt.Del=0 " &
                    "WHERE m.ItemID=@item AND m.Del=0")
                    Add(command, "@id", SqlDbType.UniqueIdentifier, test.MedicalServiceID, 0)
                    ' @item is used only by the third query, which finds the tube type through the
                    ' template mapped to the item.
                    Add(command, "@item", SqlDbType.BigInt, test.ItemID, 0)
                    Dim row = result.NewRow
                    row("MedicalServiceID") = test.MedicalServiceID
                    row("TestName") = test.ItemName
                    row("Status") = test.Status
                    ' Defaults are written before reading, so a test with no live tube shows 0 and
                    ' empty strings instead of DBNull.
                    row("SpecimenID") = 0L
                    row("SampleCode") = ""
                    row("SpecimenStatus") = ""
                    Using reader = command.ExecuteReader()
                        If reader.Read Then
                            row("SpecimenID") = reader.GetInt64(0)
                            row("SampleCode") = Convert.ToString(reader(1), CultureInfo.InvariantCulture)
                            row("SpecimenStatus") = Convert.ToString(reader(2), CultureInfo.InvariantCulture)
                        End If
                        ' NextResult is called even when the first set was empty, or the count
                        ' would be read from the wrong set.
                        reader.NextResult()
                        ' False when the count row is missing or zero; for example, one Draft
                        ' report gives a count of 1 and HasResult True.
                        row("HasResult") = reader.Read AndAlso Convert.ToInt32(reader(0), CultureInfo.InvariantCulture) > 0
                        reader.NextResult()
                        ' Only the first mapped tube name is kept; the query has no ORDER BY, so
                        ' when several templates map to the item which one wins is not fixed. With
                        ' no mapping, the column's "" default stays.
                        If reader.Read Then row("TubeName") = Convert.ToString(reader(0), CultureInfo.InvariantCulture)
                    End Using
                    result.Rows.Add(row)
                End Using
            Next
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Links every requested service to one specimen in a single transaction and returns the
    ''' specimen as read just before commit; one failing service rolls back the links already made
    ''' for the others.
    ''' </summary>
    Public Shared Function LinkServicesToSpecimen(anchor As MedicalServiceContext, specimenId As Long, serviceIds As IEnumerable(Of Guid), user As Long) As LabSpecimenRecord
        If anchor Is Nothing OrElse serviceIds Is Nothing OrElse specimenId <= 0 Then Throw New ArgumentException("اختر الأنبوب والتحاليل.")
        ' Empty GUIDs and duplicates are dropped first; for example {A, A, Empty} becomes {A}, a
        ' count of 1.
        Dim ids = serviceIds.Where(Function(id) id <> Guid.Empty).Distinct.ToList
        ' After filtering, between 1 and 100 distinct services are accepted; both zero and 101
        ' throw.
        If ids.Count = 0 OrElse ids.Count > 100 Then Throw New ArgumentException("اختر تحليلًا واحدًا على الأقل.")
        Using connection = OpenReady(anchor.ConnectionString)
            Using transaction = connection.BeginTransaction
                ' The first read only finds which invoice to lock; the second read after the lock
                ' is the one used for checks.
                Dim before = ReadSpecimen(connection, transaction, specimenId, False)
                MedicalServiceExecutionService.LockInvoice(connection, transaction, N(before, "FatoraID"), "Transaction", "Exclusive")
                Dim row = ReadSpecimen(connection, transaction, specimenId, True)
                ' If the invoice or document type changed between the two reads, the lock taken
                ' guards the wrong invoice, so the call aborts with a concurrency error rather
                ' than proceed.
                If N(before, "FatoraID") <> N(row, "FatoraID") OrElse N(before, "DocumentType") <> N(row, "DocumentType") Then Throw New DBConcurrencyException("تغير ارتباط العينة بالفاتورة؛ أعد فتح القائمة.")
                MedicalServiceExecutionService.CheckGate(connection, transaction, N(row, "FatoraID"), N(row, "DocumentType"))
                MedicalServiceExecutionService.Authorize(connection, transaction, user, N(row, "EiadaNo"), "Document", 0L, 0L, False)
                RequireLab(N(row, "EiadaNo"))
                ' Nothing may be added to a rejected tube.
                If S(row, "SpecimenStatus") = "Rejected" Then Throw New InvalidOperationException("الأنبوب مرفوض؛ اختر أنبوبًا آخر أو أنشئ أنبوبًا جديدًا.")
                ' Computed once and reused in the error text, the supersede reason and nowhere
                ' else.
                Dim sampleCode = SampleCodeOfRow(row)
                For Each serviceId In ids
                    Dim service = MedicalServiceExecutionService.ValidateLabContext(connection, transaction, MedicalServiceExecutionService.ReadContext(connection, transaction, serviceId), user, False)
                    ' Each service must match the specimen on FatoraID, DocumentType, SickNo and
                    ' EiadaNo and must not be read-only; one mismatch aborts the whole batch.
                    If service.FatoraID <> N(row, "FatoraID") OrElse service.DocumentType <> N(row, "DocumentType") OrElse service.SickNo <> N(row, "SickNo") OrElse service.EiadaNo <> N(row, "EiadaNo") OrElse service.IsReadOnly Then Throw New InvalidOperationException("لا يمكن جمع خدمات من مريض أو طلب أو قسم مختلف في عينة واحدة.")
                    ' UPDLOCK with HOLDLOCK keeps the found link, or the absence of one, locked
                    ' until commit, so a concurrent call cannot link the same service to another
                    ' tube between this check and the insert.
                    Using existing = Cmd(connection, transaction, "SELECT TOP(1) s.IDNumber," & SampleCodeColumn("s") & " SampleCode FROM dbo.TblLabSpecimenService link WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblLabSpecimen s WITH(UPDLOCK,HOLDLOCK) ON s.IDNumber=link.SpecimenID WHERE link.MedicalServiceID=@id AND ISNULL(link.Del,0)=0 AND ISNULL(s.Del,0)=0 AND s.SpecimenStatus<>N'Rejected'")
                        Add(existing, "@id", SqlDbType.UniqueIdentifier, serviceId, 0)
                        Dim other = ReadTable(existing)
                        If other.Rows.Count > 0 Then
                            ' A service already on this specimen is skipped: no new link, no
                            ' supersede and no event, so repeating a call with the same ids adds
                            ' nothing for them.
                            If N(other.Rows(0), "IDNumber") = specimenId Then Continue For
                            ' A service on a different live tube must be unlinked from it first;
                            ' the exception rolls back everything done so far.
                            Throw New InvalidOperationException("تحليل " & service.ItemName & " على الأنبوب " & S(other.Rows(0), "SampleCode") & "؛ أخرجه منه أولًا ثم أضفه إلى الأنبوب " & sampleCode & ".")
                        End If
                    End Using
                    LinkServiceRow(connection, transaction, specimenId, serviceId, user)
                    ' After the link, pending device values recorded for this service under any
                    ' other specimen are retired with a reason naming the new tube.
                    SupersedeOtherTubeValues(connection, transaction, serviceId, specimenId, "نُقل التحليل إلى الأنبوب " & sampleCode, user)
                    ' The event keeps the service's status unchanged in both status slots; only
                    ' the specimen link is recorded.
                    MedicalServiceExecutionService.EventRow(connection, transaction, serviceId, "SpecimenAccessioned", service.Status, service.Status, S(row, "AccessionText"), service.Documentation, service.LabResult, service.LabMahlolNo, user, 0L)
                Next
                ' Read inside the transaction, so the returned record includes this call's writes.
                Dim result = ToSpecimen(ReadSpecimen(connection, transaction, specimenId, False))
                transaction.Commit()
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Soft-deletes one service-to-specimen link after the same invoice lock and checks used for
    ''' linking, refusing when any report exists for that pair.
    ''' </summary>
    Public Shared Sub UnlinkServiceFromSpecimen(anchor As MedicalServiceContext, specimenId As Long, serviceId As Guid, reason As String, user As Long)
        If anchor Is Nothing OrElse specimenId <= 0 OrElse serviceId = Guid.Empty Then Throw New ArgumentException("اختر الأنبوب والتحليل.")
        ' The trimmed reason goes into both the device supersede reason and the event text.
        If String.IsNullOrWhiteSpace(reason) Then Throw New ArgumentException("اذكر سبب إخراج التحليل من الأنبوب.")
        Using connection = OpenReady(anchor.ConnectionString)
            Using transaction = connection.BeginTransaction
                Dim before = ReadSpecimen(connection, transaction, specimenId, False)
                MedicalServiceExecutionService.LockInvoice(connection, transaction, N(before, "FatoraID"), "Transaction", "Exclusive")
                Dim row = ReadSpecimen(connection, transaction, specimenId, True)
                If N(before, "FatoraID") <> N(row, "FatoraID") OrElse N(before, "DocumentType") <> N(row, "DocumentType") Then Throw New DBConcurrencyException("تغير ارتباط العينة بالفاتورة؛ أعد فتح القائمة.")
                MedicalServiceExecutionService.CheckGate(connection, transaction, N(row, "FatoraID"), N(row, "DocumentType"))
                MedicalServiceExecutionService.Authorize(connection, transaction, user, N(row, "EiadaNo"), "Document", 0L, 0L, False)
                RequireLab(N(row, "EiadaNo"))
                Dim service = MedicalServiceExecutionService.ValidateLabContext(connection, transaction, MedicalServiceExecutionService.ReadContext(connection, transaction, serviceId), user, False)
                ' Unlike linking, a read-only service is not refused here; only the four ownership
                ' values are compared.
                If service.FatoraID <> N(row, "FatoraID") OrElse service.DocumentType <> N(row, "DocumentType") OrElse service.SickNo <> N(row, "SickNo") OrElse service.EiadaNo <> N(row, "EiadaNo") Then Throw New InvalidOperationException("التحليل لا يتبع طلب هذا الأنبوب.")
                ' Counts reports of every status for this service on this specimen, so even a
                ' superseded report blocks the unlink; the read query above counts only Current
                ' and Draft.
                Using result = Cmd(connection, transaction, "SELECT COUNT(*) FROM dbo.TblLabResultReport WITH(UPDLOCK,HOLDLOCK) WHERE MedicalServiceID=@service AND SpecimenID=@specimen")
                    Add(result, "@service", SqlDbType.UniqueIdentifier, serviceId, 0)
                    Add(result, "@specimen", SqlDbType.BigInt, specimenId, 0)
                    If Convert.ToInt32(result.ExecuteScalar, CultureInfo.InvariantCulture) > 0 Then Throw New InvalidOperationException("للتحليل نتيجة أو مسودة على هذا الأنبوب؛ لا يُخرج منه.")
                End Using
                ' The link is marked deleted with user, date and time rather than removed, and
                ' only a live row (Del null or 0) can match.
                Using remove = Cmd(connection, transaction, "UPDATE dbo.TblLabSpecimenService SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE()) WHERE SpecimenID=@specimen AND MedicalServiceID=@service AND ISNULL(Del,0)=0")
                    Add(remove, "@user", SqlDbType.BigInt, user, 0)
                    Add(remove, "@specimen", SqlDbType.BigInt, specimenId, 0)
                    Add(remove, "@service", SqlDbType.UniqueIdentifier, serviceId, 0)
                    ' Exactly one live link must change; zero means the service was not on this
                    ' tube, and the exception rolls the transaction back.
                    If remove.ExecuteNonQuery <> 1 Then Throw New InvalidOperationException("التحليل غير مربوط بهذا الأنبوب.")
                End Using
                ' Only this service's pending device values on this specimen are superseded; other
                ' services on the tube keep theirs.
                SupersedeDeviceValues(connection, transaction, specimenId, serviceId, "أُخرج التحليل من الأنبوب: " & reason.Trim, user)
                ' Event detail joins the accession text and the reason with " | ".
                MedicalServiceExecutionService.EventRow(connection, transaction, serviceId, "SpecimenUnlinked", service.Status, service.Status, S(row, "AccessionText") & " | " & reason.Trim, service.Documentation, service.LabResult, service.LabMahlolNo, user, 0L)
                transaction.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Marks pending device results of a specimen as Superseded. The UPDATE runs through
    ''' sp_executesql only when the table exists, so on a database without TblLabDeviceResult the
    ''' call changes nothing and does not fail.
    ''' </summary>
    Private Shared Sub SupersedeDeviceValues(connection As SqlConnection, tx As SqlTransaction, specimenId As Long, serviceId As Guid?, reason As String, user As Long)
        Using command = Cmd(connection, tx, "IF OBJECT_ID(N'dbo.TblLabDeviceResult',N'U') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblLabDeviceResult SET Status=N''Superseded'',StatusReason=@reason,ResolvedBy=@user,ResolvedAt=SYSUTCDATETIME() WHERE SpecimenID=@specimen AND Status=N''Pending'' AND (@service IS NULL OR MedicalServiceID=@service)',N'@reason nvarchar(300),@user bigint,@specimen bigint,@service uniqueidentifier',@reason=@reason,@user=@user,@specimen=@specimen,@service=@service")
            ' The reason is cut to the 300 characters the parameter allows and Nothing becomes
            ' empty; a 350-character reason keeps its first 300.
            Add(command, "@reason", SqlDbType.NVarChar, If(reason, "").Substring(0, Math.Min(300, If(reason, "").Length)), 300)
            Add(command, "@user", SqlDbType.BigInt, user, 0)
            Add(command, "@specimen", SqlDbType.BigInt, specimenId, 0)
            ' Passing Nothing sends DBNull, which makes the SQL filter @service IS NULL true, so
            ' every pending row of the specimen is superseded, as rejection needs.
            Add(command, "@service", SqlDbType.UniqueIdentifier, If(serviceId.HasValue, DirectCast(serviceId.Value, Object), DBNull.Value), 0)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The mirror of SupersedeDeviceValues: same service, every specimen except the given one,
    ''' Pending rows only, again skipped when the table is missing.
    ''' </summary>
    Private Shared Sub SupersedeOtherTubeValues(connection As SqlConnection, tx As SqlTransaction, serviceId As Guid, specimenId As Long, reason As String, user As Long)
        Using command = Cmd(connection, tx, "IF OBJECT_ID(N'dbo.TblLabDeviceResult',N'U') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblLabDeviceResult SET Status=N''Superseded'',StatusReason=@reason,ResolvedBy=@user,ResolvedAt=SYSUTCDATETIME() WHERE MedicalServiceID=@service AND SpecimenID<>@specimen AND Status=N''Pending''',N'@reason nvarchar(300),@user bigint,@specimen bigint,@service uniqueidentifier',@reason=@reason,@user=@user,@specimen=@specimen,@service=@service")
            Add(command, "@reason", SqlDbType.NVarChar, If(reason, "").Substring(0, Math.Min(300, If(reason, "").Length)), 300)
            Add(command, "@user", SqlDbType.BigInt, user, 0)
            Add(command, "@specimen", SqlDbType.BigInt, specimenId, 0)
            Add(command, "@service", SqlDbType.UniqueIdentifier, serviceId, 0)
            command.ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function SetSpecimenCollected(connectionString As String, specimenId As Long, user As Long) As LabSpecimenRecord
        ' Collected and Received pass an empty reason, which the UPDATE's NULLIF stores as NULL.
        Return ChangeSpecimen(connectionString, specimenId, "Collected", "", user)
    End Function

    Public Shared Function SetSpecimenReceived(connectionString As String, specimenId As Long, user As Long) As LabSpecimenRecord
        Return ChangeSpecimen(connectionString, specimenId, "Received", "", user)
    End Function

    Public Shared Function RejectSpecimen(connectionString As String, specimenId As Long, reason As String, user As Long) As LabSpecimenRecord
        ' A rejection needs a non-blank reason; it is trimmed before use.
        If String.IsNullOrWhiteSpace(reason) Then Throw New ArgumentException("اذكر سبب رفض العينة.")
        Return ChangeSpecimen(connectionString, specimenId, "Rejected", reason.Trim, user)
    End Function

    ''' <summary>
    ''' Applies one status change with its timestamps, then writes one event per live-linked
    ''' service, all inside the same invoice lock sequence as linking.
    ''' </summary>
    Private Shared Function ChangeSpecimen(connectionString As String, specimenId As Long, status As String, reason As String, user As Long) As LabSpecimenRecord
        If specimenId <= 0 Then Throw New ArgumentOutOfRangeException("specimenId")
        Using connection = OpenReady(connectionString)
            Using transaction = connection.BeginTransaction
                Dim before = ReadSpecimen(connection, transaction, specimenId, False)
                MedicalServiceExecutionService.LockInvoice(connection, transaction, N(before, "FatoraID"), "Transaction", "Exclusive")
                Dim row = ReadSpecimen(connection, transaction, specimenId, True)
                If N(before, "FatoraID") <> N(row, "FatoraID") OrElse N(before, "DocumentType") <> N(row, "DocumentType") Then Throw New DBConcurrencyException("تغير ارتباط العينة بالفاتورة؛ أعد فتح القائمة.")
                MedicalServiceExecutionService.CheckGate(connection, transaction, N(row, "FatoraID"), N(row, "DocumentType"))
                MedicalServiceExecutionService.Authorize(connection, transaction, user, N(row, "EiadaNo"), "Document", 0L, 0L, False)
                RequireLab(N(row, "EiadaNo"))
                ' Allowed moves: Collected only from Registered; Received from any status but
                ' Received or Rejected, so Registered may jump straight to Received; Rejected from
                ' any status but Rejected. A rejected tube can never change.
                If S(row, "SpecimenStatus") = "Rejected" OrElse
                    (status = "Received" AndAlso S(row, "SpecimenStatus") = "Received") OrElse
                    (status = "Collected" AndAlso S(row, "SpecimenStatus") <> "Registered") Then Throw New InvalidOperationException("حالة العينة لا تسمح بهذا الإجراء.")
                If status = "Rejected" Then
                    ' Rejection is refused when any non-draft report points at the specimen;
                    ' drafts alone do not block it.
                    Using reports = Cmd(connection, transaction, "SELECT COUNT(*) FROM dbo.TblLabResultReport WITH(UPDLOCK,HOLDLOCK) WHERE SpecimenID=@specimen AND ReportStatus<>N'Draft'")
                        Add(reports, "@specimen", SqlDbType.BigInt, specimenId, 0)
                        If Convert.ToInt32(reports.ExecuteScalar, CultureInfo.InvariantCulture) > 0 Then Throw New InvalidOperationException("العينة مرتبطة بنتيجة منشورة؛ صحح النتيجة وفق سجل المراجعات ولا ترفض العينة.")
                    End Using
                End If
                ' Each status stamps only its own time, except that Received also fills
                ' CollectedAt when it is still NULL, so a Registered tube received directly gets
                ' both times. RejectionReason is overwritten on every change, becoming NULL for
                ' non-rejections.
                Using command = Cmd(connection, transaction, "UPDATE dbo.TblLabSpecimen SET SpecimenStatus=@status,CollectedAt=CASE WHEN @status=N'Collected' OR (@status=N'Received' AND CollectedAt IS NULL) THEN SYSUTCDATETIME() ELSE CollectedAt END,ReceivedAt=CASE WHEN @status=N'Received' THEN SYSUTCDATETIME() ELSE ReceivedAt END,RejectedAt=CASE WHEN @status=N'Rejected' THEN SYSUTCDATETIME() ELSE RejectedAt END,RejectionReason=NULLIF(@reason,N''),EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE IDNumber=@id")
                    Add(command, "@status", SqlDbType.NVarChar, status, 20)
                    Add(command, "@reason", SqlDbType.NVarChar, reason, 500)
                    Add(command, "@user", SqlDbType.BigInt, user, 0)
                    Add(command, "@id", SqlDbType.BigInt, specimenId, 0)
                    ' Not exactly one row means the specimen vanished during the change, and the
                    ' transaction rolls back.
                    If command.ExecuteNonQuery <> 1 Then Throw New DBConcurrencyException("تغيرت العينة أثناء الحفظ.")
                End Using
                ' Rejection retires pending device values for every service on the tube, hence no
                ' service filter.
                If status = "Rejected" Then SupersedeDeviceValues(connection, transaction, specimenId, Nothing, "رُفض الأنبوب: " & reason, user)
                ' Only live links are read, so services unlinked earlier get no event for this
                ' change.
                Using services = Cmd(connection, transaction, "SELECT e.MedicalServiceID,e.Status,e.Documentation,e.LabResult,e.LabMahlolNo FROM dbo.TblLabSpecimenService link JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=link.MedicalServiceID WHERE link.SpecimenID=@id AND ISNULL(link.Del,0)=0")
                    Add(services, "@id", SqlDbType.BigInt, specimenId, 0)
                    For Each current As DataRow In ReadTable(services).Rows
                        ' The event name follows the status, and the detail is the reason for a
                        ' rejection or the accession text otherwise.
                        MedicalServiceExecutionService.EventRow(connection, transaction, DirectCast(current("MedicalServiceID"), Guid), If(status = "Received", "SpecimenReceived", If(status = "Collected", "SpecimenCollected", "SpecimenRejected")), S(current, "Status"), S(current, "Status"), If(status = "Rejected", reason, S(row, "AccessionText")), S(current, "Documentation"), S(current, "LabResult"), N(current, "LabMahlolNo"), user, 0L)
                    Next
                End Using
                Dim result = ToSpecimen(ReadSpecimen(connection, transaction, specimenId, False))
                transaction.Commit()
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Confirms a specimen belongs to the given service context: the four ownership values must
    ''' match, the tube must not be rejected, and exactly one live link must join it to the
    ''' context's service.
    ''' </summary>
    Private Shared Function VerifySpecimen(connection As SqlConnection, tx As SqlTransaction, context As MedicalServiceContext, specimenId As Long) As LabSpecimenRecord
        Dim row = ReadSpecimen(connection, tx, specimenId, True)
        If N(row, "FatoraID") <> context.FatoraID OrElse N(row, "DocumentType") <> context.DocumentType OrElse N(row, "SickNo") <> context.SickNo OrElse N(row, "EiadaNo") <> context.EiadaNo OrElse S(row, "SpecimenStatus") = "Rejected" Then Throw New InvalidOperationException("العينة لا تتبع طلب المختبر الحالي أو مرفوضة.")
        Using check = Cmd(connection, tx, "SELECT COUNT(*) FROM dbo.TblLabSpecimenService WHERE SpecimenID=@specimen AND MedicalServiceID=@service AND ISNULL(Del,0)=0")
            Add(check, "@specimen", SqlDbType.BigInt, specimenId, 0)
            Add(check, "@service", SqlDbType.UniqueIdentifier, context.MedicalServiceID, 0)
            ' The test is "not equal to 1", so two live links for the same pair fail just like
            ' none.
            If Convert.ToInt32(check.ExecuteScalar, CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("العينة غير مرتبطة بهذا التحليل.")
        End Using
        Return ToSpecimen(row)
    End Function
    ''' <summary>
    ''' Checks a result draft against its template; publishing adds the required-value and
    ''' numeric-unit rules that saving a draft skips.
    ''' </summary>
    Private Shared Sub ValidateEntry(template As LabTemplateDefinition, draft As LabResultDraft, publishing As Boolean)
        ' TestDate equal to Nothing means the default Date, so an unset date is refused.
        If draft Is Nothing OrElse draft.SpecimenID <= 0 OrElse draft.TestDate = Nothing Then Throw New ArgumentException("حدد العينة وتاريخ التحليل قبل الحفظ.")
        ' Keys compare ordinally and case-sensitively, so "Hb" and "HB" are different fields.
        Dim fields = New HashSet(Of String)(template.Fields.Select(Function(field) field.FieldKey), StringComparer.Ordinal)
        ' Every key in Values, Units, References, Profiles and ReagentLots must name a field of
        ' the current template.
        If draft.Values.Keys.Any(Function(key) Not fields.Contains(key)) Then Throw New ArgumentException("النتيجة تحتوي حقلاً لا يتبع قالب التحليل الحالي.")
        If draft.Units.Keys.Any(Function(key) Not fields.Contains(key)) Then Throw New ArgumentException("الوحدة لا تتبع قالب التحليل الحالي.")
        If draft.References.Keys.Any(Function(key) Not fields.Contains(key)) Then Throw New ArgumentException("المرجع لا يتبع قالب التحليل الحالي.")
        If draft.Profiles.Keys.Any(Function(key) Not fields.Contains(key)) OrElse draft.ReagentLots.Keys.Any(Function(key) Not fields.Contains(key)) Then Throw New ArgumentException("طريقة القياس أو الكاشف لا يتبعان قالب التحليل الحالي.")
        For Each field In template.Fields
            ' Unit length is checked for every field, even one left without a value.
            If EffectiveUnit(field, draft).Length > 50 Then Throw New ArgumentException("وحدة " & field.FieldLabel & " طويلة جداً.")
            Dim text As String = Nothing
            draft.Values.TryGetValue(field.FieldKey, text)
            ' Required fields may stay blank in a draft; only publishing enforces them.
            If publishing AndAlso field.IsRequired AndAlso String.IsNullOrWhiteSpace(text) Then Throw New ArgumentException("أدخل قيمة " & field.FieldLabel & " قبل نشر النتيجة.")
            If Not String.IsNullOrWhiteSpace(text) Then
                If field.FieldKind = "Numeric" Then
                    Dim number As Decimal
                    Dim comparison As String = Nothing
                    ' Numeric text may carry a comparison prefix, so "<0.100" passes while "abc"
                    ' does not.
                    If Not TryParseMeasuredValue(text, number, comparison) Then Throw New ArgumentException("قيمة " & field.FieldLabel & " يجب أن تكون رقماً أو حداً مثل <0.100.")
                    ' When publishing, a numeric value needs a non-blank effective unit, whether
                    ' from the draft or the template.
                    If publishing AndAlso String.IsNullOrWhiteSpace(EffectiveUnit(field, draft)) Then Throw New ArgumentException("اختر وحدة " & field.FieldLabel & " أو حدد 1 إذا كانت النتيجة بلا وحدة.")
                ElseIf field.FieldKind = "DateText" Then
                    Dim date_ As Date
                    ' The current culture is tried first, then the invariant culture, so either
                    ' date format passes.
                    If Not Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, date_) AndAlso Not Date.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, date_) Then Throw New ArgumentException("قيمة " & field.FieldLabel & " يجب أن تكون تاريخاً صالحاً.")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Splits an optional leading comparison symbol from a decimal; comparison is always set, empty
    ''' when there is no symbol.
    ''' </summary>
    Public Shared Function TryParseMeasuredValue(value As String, ByRef number As Decimal, ByRef comparison As String) As Boolean
        comparison = String.Empty
        If String.IsNullOrWhiteSpace(value) Then Return False
        Dim text = value.Trim
        ' Two-character symbols are tried before one-character ones, so "<=5" gives comparison
        ' "<=" and number 5 instead of matching "<" and failing on "=5".
        For Each symbol In New String() {"<=", ">=", "<", ">", "≤", "≥"}
            If text.StartsWith(symbol, StringComparison.Ordinal) Then
                comparison = symbol
                text = text.Substring(symbol.Length).Trim
                Exit For
            End If
        Next
        ' A bare symbol such as "<" leaves nothing to parse and fails.
        If text.Length = 0 Then Return False
        ' The current culture is tried before the invariant one; for example "< 0.100" trims to
        ' "0.100" with comparison "<" and parses as 0.100 where the current culture does not read
        ' the dot as a decimal point.
        Return Decimal.TryParse(text, NumberStyles.Number, CultureInfo.CurrentCulture, number) OrElse Decimal.TryParse(text, NumberStyles.Number, CultureInfo.InvariantCulture, number)
    End Function

    ''' <summary>
    ''' A unit entry in the draft wins even when blank: a present key holding Nothing gives "", not
    ''' the template unit; only a missing key falls back to UnitLabel.
    ''' </summary>
    Private Shared Function EffectiveUnit(field As LabFieldDefinition, draft As LabResultDraft) As String
        Dim unit As String = Nothing
        If Not draft.Units.TryGetValue(field.FieldKey, unit) Then Return field.UnitLabel
        Return If(unit, "").Trim
    End Function

    Private Shared Function ReferenceForUnit(connection As SqlConnection, tx As SqlTransaction, field As LabFieldDefinition, sex As String, age As Integer?, method As String, unit As String) As String
        ' A unit equal to DefaultUnitLabel, compared ordinally, is passed as Nothing; any other
        ' unit is passed through as given.
        Return LabResultTemplates.ExpectedText(connection, tx, field, sex, age, method, If(String.Equals(unit, field.DefaultUnitLabel, StringComparison.Ordinal), Nothing, unit))
    End Function

    ''' <summary>
    ''' Returns 0 when the key is absent, the same value as a key stored with 0.
    ''' </summary>
    Private Shared Function SelectedId(values As IDictionary(Of String, Long), key As String) As Long
        Dim result As Long
        If Not values.TryGetValue(key, result) Then Return 0
        Return result
    End Function

End Class
