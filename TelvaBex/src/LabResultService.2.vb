' Serves the lab side of medical service execution: a paged worklist of lab requests grouped per
' bill, the newest visible request key, resolution of a scanned sample number or a LABREQ bill
' code to one service, and the data printed on specimen labels. Each public method opens its own
' connection through OpenReady. Each runs RequireLab, MedicalServiceExecutionService.Authorize
' and, where a bill is known, CheckGate before it returns request data. ReadSpecimen and
' ToSpecimen turn a TblLabSpecimen row into a LabSpecimenRecord that ReadSpecimenLabel then
' enriches. The worklist and ReadNewestRequestId share the same clinic, publishing and
' user-visibility filter, so both key on the same execution IDNumber.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class LabResultService

#Region "طلبات المختبر الخارجية"

    ''' <summary>
    ''' يرجع قائمة طلبات العمل — طلب واحد لكل فاتورة.
    ''' </summary>
    Public Shared Function ReadRequestWorklist(connectionString As String,
                                               clinic As Long,
                                               user As Long,
                                               status As String,
                                               fromDate As Date?,
                                               toDate As Date?,
                                               search As String,
                                               beforeId As Long) As DataTable
        ' The clinic check runs before any argument validation or database connection.
        RequireLab(clinic)
        ' Status must be one of the seven literals the SQL filter knows. The date check compares
        ' dates only, so from 10:00 and to 08:00 on the same day is accepted.
        If Not {"Pending", "InProgress", "Completed", "All", "Approved", "UnderProcess", "Rejected"}.Contains(status) OrElse
           beforeId < 0 OrElse (fromDate.HasValue AndAlso toDate.HasValue AndAlso fromDate.Value.Date > toDate.Value.Date) Then
            Throw New ArgumentException("مرشح طلبات المختبر غير صحيح.")
        End If
        Using connection = OpenReady(connectionString)
            ' Authorization runs on the open connection before any request row is read.
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinic, "Read", 0L, 0L, True)
            ' Default expression keeps a SourceName column in the result even when the external
            ' request table does not exist.
            Dim sourceNameSelect As String = "N'' SourceName"
            ' Probes for the table first because the main query would fail if it named a table
            ' that is absent.
            Using exists = Cmd(connection, Nothing, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblLabExternalRequest',N'U') IS NULL THEN 0 ELSE 1 END")
                If Convert.ToInt32(exists.ExecuteScalar(), CultureInfo.InvariantCulture) = 1 Then
                    ' Takes the supplier tree name of the first non-deleted external request with
                    ' the same bill and document type, or an empty string.
                    sourceNameSelect = "ISNULL((SELECT TOP(1) t.TreeName FROM dbo.TblLabExternalRequest x JOIN dbo.TblTree t ON t.TreeID=x.SupplierTreeID WHERE x.RequestID=g.FatoraID AND x.DocumentType=g.DocumentType AND ISNULL(x.Del,0)=0),N'') SourceName"
                End If
            End Using
            ' The orders CTE groups non-cancelled executions of this clinic per bill, document
            ' type, patient and clinic, keeping only bills whose invoice state has IsPublishing=0.
            ' IDNumber is the group's largest execution id and serves as row key and paging
            ' cursor. When @user is nonzero, rows are kept if the user has no DocNo, if the user's
            ' doctor is linked to the clinic, or if the doctor owns the source encounter. Derived
            ' Status: 1 of 3 completed gives ProgressText "1 / 3" and InProgress. 0 of 3 with none
            ' in progress gives Pending.
            Using command = Cmd(connection, Nothing,
                "WITH orders AS (SELECT e.FatoraID,e.DocumentType,e.SickNo,e.EiadaNo,MAX(e.IDNumber) IDNumber,COUNT(*) ServiceCount,SUM(CASE WHEN e.Status=N'Completed' THEN 1 ELSE 0 END) CompletedCount,MAX(CASE WHEN e.Status=N'InProgress' THEN 1 ELSE 0 END) HasProgress,MAX(e.RequestedDate) RequestedDate " &
                "FROM dbo.TblMedicalServiceExecution e JOIN dbo.TblMedicalServiceInvoiceState p ON p.FatoraID=e.FatoraID AND p.DocumentType=e.DocumentType AND p.IsPublishing=0 WHERE e.EiadaNo=@clinic AND e.Status<>N'Cancelled' " &
                "AND (@user=0 OR EXISTS(SELECT 1 FROM dbo.TblUser u WHERE u.UserNo=@user AND (ISNULL(u.DocNo,0)=0 OR EXISTS(SELECT 1 FROM dbo.TblDocEiada m JOIN dbo.TblDoctor d ON d.DocNo=m.DocNo JOIN dbo.TblEiada c ON c.EiadaNo=m.EiadaNo WHERE m.DocNo=u.DocNo AND m.EiadaNo=e.EiadaNo AND ISNULL(m.Del,0)=0 AND ISNULL(d.Del,0)=0 AND ISNULL(c.Del,0)=0) OR " &
                "EXISTS(SELECT 1 FROM dbo.TblDoctorEncounter r WHERE r.IDNumber=e.SourceEncounterID AND r.SickNo=e.SickNo AND r.DocNo=u.DocNo AND ISNULL(r.Del,0)=0)))) GROUP BY e.FatoraID,e.DocumentType,e.SickNo,e.EiadaNo) " &
                "SELECT TOP(200) g.IDNumber,a.MedicalServiceID,g.FatoraID,g.DocumentType,g.SickNo,g.EiadaNo,s.SickName,a.ItemName,g.RequestedDate,g.ServiceCount,g.CompletedCount,CONVERT(nvarchar(12),g.CompletedCount)+N' / '+CONVERT(nvarchar(12),g.ServiceCount) ProgressText,CASE WHEN g.CompletedCount=g.ServiceCount THEN N'Completed' WHEN g.CompletedCount>0 OR g.HasProgress=1 THEN N'InProgress' ELSE N'Pending' END Status,ISNULL(doc.DocName,N'') RequestingDoctorName," & sourceNameSelect & ",ISNULL(sample.AccessionText,N'') AccessionText,ISNULL(sample.SampleCode,N'') SampleCode,ISNULL(sample.SpecimenStatus,N'') SpecimenStatus,rej.HasRejectedSample,CASE WHEN rej.HasRejectedSample=1 THEN ISNULL((SELECT TOP(1) rr.RejectionReason FROM dbo.TblLabSpecimen rr WHERE rr.FatoraID=g.FatoraID AND rr.DocumentType=g.DocumentType AND rr.SickNo=g.SickNo AND rr.EiadaNo=g.EiadaNo AND ISNULL(rr.Del,0)=0 AND rr.SpecimenStatus=N'Rejected' ORDER BY rr.IDNumber DESC),N'') ELSE N'' END RejectionReason,ISNULL(STUFF((SELECT N'، '+" & SampleCodeColumn("t") & " FROM dbo.TblLabSpecimen t WHERE t.FatoraID=g.FatoraID AND t.DocumentType=g.DocumentType AND t.SickNo=g.SickNo AND t.EiadaNo=g.EiadaNo AND ISNULL(t.Del,0)=0 AND t.SpecimenStatus<>N'Rejected' ORDER BY t.IDNumber FOR XML PATH(''),TYPE).value('.','nvarchar(max)'),1,2,N''),N'') Tubes,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabResultReport r JOIN dbo.TblMedicalServiceExecution re ON re.MedicalServiceID=r.MedicalServiceID WHERE re.FatoraID=g.FatoraID AND re.DocumentType=g.DocumentType AND re.SickNo=g.SickNo AND re.EiadaNo=g.EiadaNo AND r.ReportStatus=N'Current') THEN N'Current' ELSE N'' END ReportStatus,ap.ApprovedCount,CONVERT(nvarchar(12),ap.ApprovedCount)+N' / '+CONVERT(nvarchar(12),g.ServiceCount) ApprovalText " &
                "FROM orders g JOIN dbo.TblSick s ON s.SickNo=g.SickNo CROSS APPLY (SELECT TOP(1) MedicalServiceID,ItemName FROM dbo.TblMedicalServiceExecution ae WHERE ae.FatoraID=g.FatoraID AND ae.DocumentType=g.DocumentType AND ae.SickNo=g.SickNo AND ae.EiadaNo=g.EiadaNo AND ae.Status<>N'Cancelled' ORDER BY ae.IDNumber DESC) a OUTER APPLY (SELECT TOP(1) ls.AccessionText," & SampleCodeColumn("ls") & " SampleCode,ls.SpecimenStatus,ls.RejectionReason FROM dbo.TblLabSpecimen ls WHERE ls.FatoraID=g.FatoraID AND ls.DocumentType=g.DocumentType AND ls.SickNo=g.SickNo AND ls.EiadaNo=g.EiadaNo AND ISNULL(ls.Del,0)=0 ORDER BY CASE WHEN ls.SpecimenStatus=N'Rejected' THEN 1 ELSE 0 END,ls.IDNumber DESC) sample OUTER APPLY (SELECT TOP(1) d.DocName FROM dbo.TblKhedma k JOIN dbo.TblDoctor d ON d.DocNo=k.DocNo WHERE k.FatoraID=g.FatoraID AND k.SickNo=g.SickNo) doc " &
                "OUTER APPLY (SELECT COUNT(*) ApprovedCount FROM dbo.TblMedicalServiceExecution xe JOIN dbo.TblLabResultReport xr ON xr.MedicalServiceID=xe.MedicalServiceID AND xr.ReportStatus=N'Current' JOIN dbo.TblLabResultApproval xa ON xa.ReportID=xr.IDNumber AND xa.RevokedAt IS NULL AND xa.Del=0 WHERE xe.FatoraID=g.FatoraID AND xe.DocumentType=g.DocumentType AND xe.SickNo=g.SickNo AND xe.EiadaNo=g.EiadaNo AND xe.Status<>N'Cancelled') ap " &
                "OUTER APPLY (SELECT CASE WHEN NOT (g.CompletedCount=g.ServiceCount AND ap.ApprovedCount=g.ServiceCount) AND (ISNULL(sample.SpecimenStatus,N'')=N'Rejected' OR EXISTS(SELECT 1 FROM dbo.TblLabSpecimen rs JOIN dbo.TblLabSpecimenService rl ON rl.SpecimenID=rs.IDNumber AND ISNULL(rl.Del,0)=0 JOIN dbo.TblMedicalServiceExecution rx ON rx.MedicalServiceID=rl.MedicalServiceID AND rx.Status NOT IN (N'Cancelled',N'Completed') WHERE rs.FatoraID=g.FatoraID AND rs.DocumentType=g.DocumentType AND rs.SickNo=g.SickNo AND rs.EiadaNo=g.EiadaNo AND ISNULL(rs.Del,0)=0 AND rs.SpecimenStatus=N'Rejected' AND NOT EXISTS(SELECT 1 FROM dbo.TblLabSpecimenService al JOIN dbo.TblLabSpecimen ts ON ts.IDNumber=al.SpecimenID WHERE al.MedicalServiceID=rl.MedicalServiceID AND ISNULL(al.Del,0)=0 AND ISNULL(ts.Del,0)=0 AND ts.SpecimenStatus<>N'Rejected'))) THEN 1 ELSE 0 END HasRejectedSample) rej " &
                "WHERE (@cursor=0 OR g.IDNumber<@cursor) AND (@from IS NULL OR g.RequestedDate>=@from) AND (@to IS NULL OR CAST(g.RequestedDate AS date)<=@to) AND (@status=N'All' OR (@status=N'UnderProcess' AND rej.HasRejectedSample=0 AND NOT (g.CompletedCount=g.ServiceCount AND ap.ApprovedCount=g.ServiceCount)) OR (@status=N'Rejected' AND rej.HasRejectedSample=1) OR (@status=N'Pending' AND g.CompletedCount<g.ServiceCount) OR (@status=N'InProgress' AND (g.CompletedCount>0 OR g.HasProgress=1) AND g.CompletedCount<g.ServiceCount) OR (@status=N'Completed' AND g.CompletedCount=g.ServiceCount) OR (@status=N'Approved' AND g.CompletedCount=g.ServiceCount AND ap.ApprovedCount=g.ServiceCount)) AND " &
                "(@search=N'' OR CHARINDEX(@search,s.SickName)>0 OR CHARINDEX(@search,CONVERT(nvarchar(30),g.FatoraID))>0 OR CHARINDEX(@search,ISNULL(sample.AccessionText,N''))>0 OR ISNULL(sample.SampleCode,N'')=@search OR EXISTS(SELECT 1 FROM dbo.TblLabSpecimen st WHERE st.FatoraID=g.FatoraID AND st.DocumentType=g.DocumentType AND st.SickNo=g.SickNo AND st.EiadaNo=g.EiadaNo AND ISNULL(st.Del,0)=0 AND " & SampleKeyMatchSql("st", "@search") & ") OR " &
                "EXISTS(SELECT 1 FROM dbo.TblMedicalServiceExecution se WHERE se.FatoraID=g.FatoraID AND se.DocumentType=g.DocumentType AND se.SickNo=g.SickNo AND se.EiadaNo=g.EiadaNo AND CHARINDEX(@search,se.ItemName)>0)) ORDER BY g.IDNumber DESC")
                ' In the query, rej.HasRejectedSample is 1 only while the order is not fully
                ' completed and approved. It also needs either the preferred sample to be
                ' rejected, or a rejected specimen linked to a still-open service that has no
                ' other non-rejected specimen. The preferred sample is a non-rejected one, or the
                ' newest rejected one when no other exists. ApprovedCount counts non-cancelled
                ' services whose current report has an unrevoked, undeleted approval.
                Add(command, "@clinic", SqlDbType.BigInt, clinic, 0)
                Add(command, "@user", SqlDbType.BigInt, user, 0)
                ' Keyset paging: results are the 200 highest keys, newest first. Passing the
                ' smallest IDNumber of the previous page as beforeId returns the next page, and 0
                ' starts from the top.
                Add(command, "@cursor", SqlDbType.BigInt, beforeId, 0)
                ' The from date is bound at midnight and compared with RequestedDate directly, so
                ' it includes the whole first day.
                Add(command, "@from", SqlDbType.[Date], If(fromDate.HasValue, DirectCast(fromDate.Value.Date, Object), DBNull.Value), 0)
                ' The to date is compared with RequestedDate cast to date, so a to date of the 5th
                ' still includes requests at 23:59 on the 5th.
                Add(command, "@to", SqlDbType.[Date], If(toDate.HasValue, DirectCast(toDate.Value.Date, Object), DBNull.Value), 0)
                ' The Pending filter only requires that not all services are completed, so it also
                ' returns rows whose Status column reads InProgress. UnderProcess excludes
                ' rejected-sample and fully approved orders. Approved needs every service
                ' completed and approved.
                Add(command, "@status", SqlDbType.NVarChar, status, 20)
                ' Null becomes empty after trimming, and empty search disables the search clause.
                ' Otherwise it matches part of the patient name, bill number digits, accession
                ' text or item name. It also matches an exact sample code or a specimen key.
                Add(command, "@search", SqlDbType.NVarChar, If(search, "").Trim(), 200)
                ' Called on the same command whose SQL embeds SampleKeyMatchSql with @search, as
                ' in every sample-key lookup in this class.
                AddSampleKey(command, search)
                Return ReadTable(command)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the largest execution IDNumber under the same clinic, publishing and user-visibility
    ''' rules as the worklist's orders CTE, ignoring status, date and search filters. This is the
    ''' same key the worklist sorts and pages on.
    ''' </summary>
    Public Shared Function ReadNewestRequestId(connectionString As String, clinic As Long, user As Long) As Long
        RequireLab(clinic)
        Using connection = OpenReady(connectionString)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinic, "Read", 0L, 0L, True)
            Using command = Cmd(connection, Nothing,
                "SELECT ISNULL(MAX(e.IDNumber),0) " &
                "FROM dbo.TblMedicalServiceExecution e JOIN dbo.TblMedicalServiceInvoiceState p ON p.FatoraID=e.FatoraID AND p.DocumentType=e.DocumentType AND p.IsPublishing=0 WHERE e.EiadaNo=@clinic AND e.Status<>N'Cancelled' " &
                "AND (@user=0 OR EXISTS(SELECT 1 FROM dbo.TblUser u WHERE u.UserNo=@user AND (ISNULL(u.DocNo,0)=0 OR EXISTS(SELECT 1 FROM dbo.TblDocEiada m JOIN dbo.TblDoctor d ON d.DocNo=m.DocNo JOIN dbo.TblEiada c ON c.EiadaNo=m.EiadaNo WHERE m.DocNo=u.DocNo AND m.EiadaNo=e.EiadaNo AND ISNULL(m.Del,0)=0 AND ISNULL(d.Del,0)=0 AND ISNULL(c.Del,0)=0) OR " &
                "EXISTS(SELECT 1 FROM dbo.TblDoctorEncounter r WHERE r.IDNumber=e.SourceEncounterID AND r.SickNo=e.SickNo AND r.DocNo=u.DocNo AND ISNULL(r.Del,0)=0))))")
                Add(command, "@clinic", SqlDbType.BigInt, clinic, 0)
                Add(command, "@user", SqlDbType.BigInt, user, 0)
                ' ISNULL in the query turns "no visible rows" into 0, so the scalar is never
                ' DBNull.
                Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' حل رقم العينة المطبوع (أو رمز LABREQ:النوع:الفاتورة) إلى خدمة طلب المريض.
    ''' يرجع Guid.Empty إن لم يطابق.
    ''' </summary>
    Public Shared Function FindServiceByAccession(connectionString As String, clinic As Long, accession As String, user As Long) As Guid
        RequireLab(clinic)
        ' Blank input returns Guid.Empty without opening a connection.
        If String.IsNullOrWhiteSpace(accession) Then Return Guid.Empty
        Dim lookup = accession.Trim()
        Dim type As Long = 0
        Dim bill As Long = 0
        ' The prefix test ignores case, so "labreq:2:15" is also treated as a bill code.
        Dim byBill = lookup.StartsWith("LABREQ:", StringComparison.OrdinalIgnoreCase)
        If byBill Then
            ' Exactly three parts are required. For "LABREQ:2:1055", type becomes 2 and bill
            ' becomes 1055. NumberStyles.None rejects signs and spaces, so "LABREQ: 2:1055" and
            ' "LABREQ:+2:1055" return Guid.Empty, as do zero values.
            Dim parts = lookup.Split(":"c)
            If parts.Length <> 3 OrElse
               Not Long.TryParse(parts(1), NumberStyles.None, CultureInfo.InvariantCulture, type) OrElse
               Not Long.TryParse(parts(2), NumberStyles.None, CultureInfo.InvariantCulture, bill) OrElse
               type <= 0 OrElse bill <= 0 Then Return Guid.Empty
        End If
        Using connection = OpenReady(connectionString)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinic, "Read", 0L, 0L, False)
            ' رقم العينة قد يطابق أكثر من عينة نشطة؛ عندها يُرفض البحث بدل اختيار إحداها بصمت.
            If Not byBill AndAlso ParseSampleKey(lookup).FatoraID > 0 Then
                ' Counts distinct non-deleted, non-rejected specimens of this clinic that match
                ' the key and are linked to an execution of the same clinic. More than one match
                ' throws below.
                Dim botchedSql As String = "SELECT COUNT(DISTINCT s.IDNumber) " &
                                            "FROM dbo.TblLabSpecimen s JOIN dbo.TblLabSpecimenService link ON link.SpecimenID=s.IDNumber JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=link.MedicalServiceID " &
                                            "WHERE " & SampleKeyMatchSql("s", "@accession") & " AND s.EiadaNo=@clinic " &
                                            "AND e.EiadaNo=@clinic AND ISNULL(s.Del,0)=0 AND ISNULL(link.Del,0)=0 AND s.SpecimenStatus<>N'Rejected'"
                Using botched = Cmd(connection, Nothing, botchedSql)
                    Add(botched, "@accession", SqlDbType.NVarChar, lookup, 50)
                    AddSampleKey(botched, lookup)
                    Add(botched, "@clinic", SqlDbType.BigInt, clinic, 0)
                    If Convert.ToInt32(botched.ExecuteScalar(), CultureInfo.InvariantCulture) > 1 Then
                        Throw New InvalidOperationException("رقم العينة يطابق أكثر من عينة. اختر طلب المريض من قائمة العمل للتحقق.")
                    End If
                End Using
            End If
            ' Bill-code path: picks the oldest non-cancelled execution of that bill and document
            ' type in this clinic, by ascending IDNumber.
            Dim sql As String = "SELECT TOP(1) e.MedicalServiceID,e.FatoraID,e.DocumentType " &
                                "FROM dbo.TblMedicalServiceExecution e " &
                                "WHERE e.FatoraID=@bill AND e.DocumentType=@type AND e.EiadaNo=@clinic " &
                                "AND e.Status<>N'Cancelled' ORDER BY e.IDNumber"
            ' Sample path: the newest matching specimen wins, then its oldest linked execution.
            ' Cancelled executions are not excluded on this path.
            If Not byBill Then
                ' أرقام العينة تُحل بمفتاح العينة، مع استبعاد العينات المرفوضة.
                sql = "SELECT TOP(1) e.MedicalServiceID,e.FatoraID,e.DocumentType " &
                      "FROM dbo.TblLabSpecimen s JOIN dbo.TblLabSpecimenService link ON link.SpecimenID=s.IDNumber " &
                      "JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=link.MedicalServiceID " &
                      "WHERE " & SampleKeyMatchSql("s", "@accession") & " AND s.EiadaNo=@clinic AND e.EiadaNo=@clinic AND ISNULL(s.Del,0)=0 AND ISNULL(link.Del,0)=0 AND s.SpecimenStatus<>N'Rejected' ORDER BY s.IDNumber DESC,e.IDNumber"
            End If
            Using command = Cmd(connection, Nothing, sql)
                ' Only the parameters used by the chosen SQL text are bound. @clinic is used by
                ' both.
                If byBill Then
                    Add(command, "@bill", SqlDbType.BigInt, bill, 0)
                    Add(command, "@type", SqlDbType.BigInt, type, 0)
                Else
                    Add(command, "@accession", SqlDbType.NVarChar, lookup, 50)
                    AddSampleKey(command, lookup)
                End If
                Add(command, "@clinic", SqlDbType.BigInt, clinic, 0)
                Dim rows = ReadTable(command)
                If rows.Rows.Count = 0 Then
                    ' An empty result on the sample path is checked against rejected specimens, so
                    ' a rejected tube gets a specific error instead of a silent "not found". The
                    ' bill path just returns Guid.Empty.
                    If Not byBill AndAlso IsRejectedAccession(connection, clinic, lookup) Then Throw New InvalidOperationException("هذه العينة مرفوضة؛ سجّل عينة جديدة للطلب من قائمة العمل.")
                    Return Guid.Empty
                End If
                ' The gate is checked on the matched bill only after a row is found. Any exception
                ' it raises propagates instead of returning the id.
                MedicalServiceExecutionService.CheckGate(connection, Nothing, N(rows.Rows(0), "FatoraID"), N(rows.Rows(0), "DocumentType"))
                Return DirectCast(rows.Rows(0)("MedicalServiceID"), Guid)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Counts non-deleted rejected specimens in the clinic that match the key, without checking
    ''' service links. Called only when the main lookup found nothing.
    ''' </summary>
    Private Shared Function IsRejectedAccession(connection As SqlConnection, clinic As Long, lookup As String) As Boolean
        Using command = Cmd(connection, Nothing, "SELECT COUNT(*) FROM dbo.TblLabSpecimen s WHERE " & SampleKeyMatchSql("s", "@accession") & " AND s.EiadaNo=@clinic AND ISNULL(s.Del,0)=0 AND s.SpecimenStatus=N'Rejected'")
            Add(command, "@accession", SqlDbType.NVarChar, lookup, 50)
            AddSampleKey(command, lookup)
            Add(command, "@clinic", SqlDbType.BigInt, clinic, 0)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) > 0
        End Using
    End Function
#End Region


    Private Shared Function ReadSpecimen(connection As SqlConnection, tx As SqlTransaction, specimenId As Long, Optional forUpdate As Boolean = False) As DataRow
        ' With forUpdate, UPDLOCK and HOLDLOCK keep an update lock on the row until the supplied
        ' transaction ends, so concurrent readers that also lock for update wait. Without a
        ' transaction, the lock lasts only for the statement.
        Dim lock = If(forUpdate, " WITH(UPDLOCK,HOLDLOCK)", "")
        Using command = Cmd(connection, tx, "SELECT * FROM dbo.TblLabSpecimen" & lock & " WHERE IDNumber=@id AND ISNULL(Del,0)=0")
            Add(command, "@id", SqlDbType.BigInt, specimenId, 0)
            Dim rows = ReadTable(command)
            ' Deleted specimens count as missing, and anything other than exactly one row throws.
            If rows.Rows.Count <> 1 Then Throw New InvalidOperationException("العينة غير موجودة أو حُذفت.")
            Return rows.Rows(0)
        End Using
    End Function

    ''' <summary>
    ''' DailyDate, DailyNo, TubeIndex, TubeTypeID and TubeName are checked with Columns.Contains, so
    ''' rows from narrower queries default them to null, 0 or an empty string. CollectedAt,
    ''' ReceivedAt and RejectedAt have no such check and must be present in the row.
    ''' </summary>
    Private Shared Function ToSpecimen(row As DataRow) As LabSpecimenRecord
        Return New LabSpecimenRecord With {
            .IDNumber = N(row, "IDNumber"), .AccessionNo = N(row, "AccessionNo"), .AccessionText = S(row, "AccessionText"),
            .DailyDate = If(Not row.Table.Columns.Contains("DailyDate") OrElse row.IsNull("DailyDate"), CType(Nothing, Date?), CDate(row("DailyDate"))),
            .DailyNo = If(row.Table.Columns.Contains("DailyNo") AndAlso Not row.IsNull("DailyNo"), Convert.ToInt32(row("DailyNo"), CultureInfo.InvariantCulture), 0),
            .TubeIndex = If(row.Table.Columns.Contains("TubeIndex") AndAlso Not row.IsNull("TubeIndex"), Convert.ToInt32(row("TubeIndex"), CultureInfo.InvariantCulture), 0),
            .FatoraID = N(row, "FatoraID"), .DocumentType = N(row, "DocumentType"), .SickNo = N(row, "SickNo"),
            .EiadaNo = N(row, "EiadaNo"), .SpecimenStatus = S(row, "SpecimenStatus"),
            .CollectedAt = If(Not row.IsNull("CollectedAt"), CDate(row("CollectedAt")), CType(Nothing, Date?)),
            .ReceivedAt = If(Not row.IsNull("ReceivedAt"), CDate(row("ReceivedAt")), CType(Nothing, Date?)),
            .RejectedAt = If(Not row.IsNull("RejectedAt"), CDate(row("RejectedAt")), CType(Nothing, Date?)),
            .RejectionReason = S(row, "RejectionReason"), .TubeTypeID = If(row.Table.Columns.Contains("TubeTypeID"), N(row, "TubeTypeID"), 0L), .TubeName = If(row.Table.Columns.Contains("TubeName"), S(row, "TubeName"), "")
        }
    End Function

    Public Shared Function ReadSpecimenLabel(connectionString As String, specimenId As Long, user As Long) As LabSpecimenRecord
        If specimenId <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(specimenId))
        Using connection = OpenReady(connectionString)
            Dim row = ReadSpecimen(connection, Nothing, specimenId, False)
            ' Rejected specimens are refused before the gate or authorization run.
            If S(row, "SpecimenStatus") = "Rejected" Then Throw New InvalidOperationException("العينة مرفوضة ولا يمكن طباعة ملصق نشط لها.")
            MedicalServiceExecutionService.CheckGate(connection, Nothing, N(row, "FatoraID"), N(row, "DocumentType"))
            ' Authorization uses the specimen's own clinic and patient rather than values supplied
            ' by the caller, and RequireLab then checks that clinic.
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, N(row, "EiadaNo"), "Read", 0L, N(row, "SickNo"), False)
            RequireLab(N(row, "EiadaNo"))
            Dim result = ToSpecimen(row)
            ' The clinic is joined by parameter, not through the patient row. A deleted patient or
            ' a missing clinic yields zero rows and throws.
            Using command = Cmd(connection, Nothing, "SELECT s.SickName,c.EiadaName FROM dbo.TblSick s JOIN dbo.TblEiada c ON c.EiadaNo=@clinic WHERE s.SickNo=@sick AND ISNULL(s.Del,0)=0")
                Add(command, "@clinic", SqlDbType.BigInt, result.EiadaNo, 0)
                Add(command, "@sick", SqlDbType.BigInt, result.SickNo, 0)
                Dim labels = ReadTable(command)
                If labels.Rows.Count <> 1 Then Throw New InvalidOperationException("تعذر التحقق من هوية المريض والقسم.")
                result.SickName = S(labels.Rows(0), "SickName")
                result.EiadaName = S(labels.Rows(0), "EiadaName")
            End Using
            ' Joins non-cancelled test names with an Arabic comma and a space, ordered by
            ' LabServiceOrderService.SortExpression and then IDNumber. STUFF removes the leading
            ' two-character separator, and ISNULL gives an empty string when nothing is linked.
            Using command = Cmd(connection, Nothing, "SELECT ISNULL(STUFF((SELECT N'، '+e.ItemName FROM dbo.TblLabSpecimenService l JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=l.MedicalServiceID WHERE l.SpecimenID=@specimen AND ISNULL(l.Del,0)=0 AND e.Status<>N'Cancelled' ORDER BY " & LabServiceOrderService.SortExpression("e.ItemID") & ",e.IDNumber FOR XML PATH(''),TYPE).value('.','nvarchar(max)'),1,2,N''),N'')")
                Add(command, "@specimen", SqlDbType.BigInt, specimenId, 0)
                Dim tests = Convert.ToString(command.ExecuteScalar(), CultureInfo.CurrentCulture)
                ' Keeps the label text at most 40 characters. A 52-character list becomes its
                ' first 37 characters plus "...", which is 40, while a 40-character list is left
                ' whole.
                result.TestNames = If(tests.Length > 40, tests.Substring(0, 37) + "...", tests)
            End Using
            result.InstrumentName = ReadTubeInstrument(connection, specimenId, result.EiadaNo)
            Return result
        End Using
    End Function

    Friend Shared Function ReadTubeInstrument(connection As SqlConnection, specimenId As Long, clinic As Long) As String
        ' The SELECT runs through sp_executesql only when both device tables exist, so the batch
        ' compiles without them. Active instruments reached through the specimen's services,
        ' template fields and device code maps are ranked by same-clinic first, then most mapped
        ' fields, then name. An instrument in this clinic with 1 match beats another clinic's
        ' instrument with 5.
        Using command = Cmd(connection, Nothing, "IF OBJECT_ID(N'dbo.TblLabDeviceCodeMap',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblLabInstrument',N'U') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(1) i.InstrumentName FROM dbo.TblLabSpecimenService l JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=l.MedicalServiceID AND e.Status<>N''Cancelled'' JOIN dbo.TblLabServiceTemplateMap m ON m.ItemID=e.ItemID AND ISNULL(m.Del,0)=0 JOIN dbo.TblLabResultTemplateField f ON f.TemplateID=m.TemplateID AND ISNULL(f.Del,0)=0 JOIN dbo.TblLabDeviceCodeMap c ON c.TemplateFieldID=f.IDNumber AND ISNULL(c.Del,0)=0 AND c.IsActive=1 JOIN dbo.TblLabInstrument i ON i.IDNumber=c.InstrumentID AND ISNULL(i.Del,0)=0 AND i.IsActive=1 WHERE l.SpecimenID=@specimen AND ISNULL(l.Del,0)=0 GROUP BY i.IDNumber,i.InstrumentName,i.EiadaNo ORDER BY CASE WHEN i.EiadaNo=@clinic THEN 0 ELSE 1 END,COUNT(*) DESC,i.InstrumentName',N'@specimen bigint,@clinic bigint',@specimen=@specimen,@clinic=@clinic")
            Add(command, "@specimen", SqlDbType.BigInt, specimenId, 0)
            Add(command, "@clinic", SqlDbType.BigInt, clinic, 0)
            Dim rows = ReadTable(command)
            ' Returns an empty string when no instrument row comes back, and otherwise the trimmed
            ' name.
            Return If(rows.Rows.Count = 0, "", S(rows.Rows(0), "InstrumentName").Trim())
        End Using
    End Function

    Public Shared Function ReadSpecimens(context As MedicalServiceContext, user As Long) As DataTable
        ' A service that has not been saved has no MedicalServiceID, so it is refused before
        ' connecting.
        If context Is Nothing OrElse context.MedicalServiceID = Guid.Empty Then Throw New ArgumentException("افتح خدمة محفوظة أولاً.")
        Using connection = OpenReady(context.ConnectionString)
            ' The stored row, not the caller's context, drives the gate and authorization.
            Dim stored = MedicalServiceExecutionService.ReadContext(connection, Nothing, context.MedicalServiceID)
            MedicalServiceExecutionService.CheckGate(connection, Nothing, stored.FatoraID, stored.DocumentType)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, stored.EiadaNo, "Read", stored.SourceEncounterID, stored.SickNo, False)
            ' Afterwards the caller's patient and clinic must equal the stored ones. A mismatch
            ' throws instead of listing another request's specimens.
            If stored.SickNo <> context.SickNo OrElse stored.EiadaNo <> context.EiadaNo Then Throw New UnauthorizedAccessException("هوية طلب المختبر تغيرت.")
            ' Unlike the label path, rejected specimens are included, newest first, with their
            ' rejection time and reason.
            Using command = Cmd(connection, Nothing, "SELECT s.IDNumber,s.AccessionNo,s.AccessionText," & SampleCodeColumn("s") & " SampleCode,s.SpecimenStatus,s.CollectedAt,s.ReceivedAt,s.RejectedAt,s.RejectionReason " &
                "FROM dbo.TblLabSpecimenService link JOIN dbo.TblLabSpecimen s ON s.IDNumber=link.SpecimenID WHERE link.MedicalServiceID=@id AND ISNULL(link.Del,0)=0 AND ISNULL(s.Del,0)=0 ORDER BY s.IDNumber DESC")
                Add(command, "@id", SqlDbType.UniqueIdentifier, stored.MedicalServiceID, 0)
                Return ReadTable(command)
            End Using
        End Using
    End Function

End Class
