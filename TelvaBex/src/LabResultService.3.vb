' Reads earlier lab results for a patient and registers lab specimens (tubes) for a request,
' giving each specimen an accession number, a daily number and a per-request tube index. Each
' public method opens its own connection through OpenReady and first resolves service contexts
' through MedicalServiceExecutionService. ReadPreviousResults and ReadPreviousValues authorize a
' read, then pick earlier Current reports of the same item for the same patient. CreateSpecimen
' and EnsureRequestTubes both open one transaction and route new tubes through
' CreateSpecimenInTransaction, which relies on the caller's transaction to hold its
' UPDLOCK/HOLDLOCK row locks until commit. EnsureRequestTubes locks the invoice first, groups
' pending panels by tube type, and then either joins an existing uncollected tube or creates a new
' one.
Imports System.Data.SqlClient

Partial Public NotInheritable Class LabResultService

    ''' <summary>
    ''' Returns a flat table with one row per result value, taken from up to `top` earlier Current
    ''' reports of the same item for the same patient, newest report first. Each row repeats its
    ''' report's ReportID, TestDate and FatoraID, so callers can group rows by report.
    ''' </summary>
    Public Shared Function ReadPreviousResults(context As MedicalServiceContext,
                                               user As Long,
                                               Optional top As Integer = 5) As DataTable

        ' The context must name a saved service. An empty Guid counts as unsaved and raises
        ' ArgumentException before any database work.
        If context Is Nothing OrElse context.MedicalServiceID = Guid.Empty Then _
            Throw New ArgumentException("افتح خدمة محفوظة أولاً.")
        ' The columns are defined up front, so a patient with no history still gets a typed, empty
        ' table rather than Nothing.
        Dim table As New DataTable("PreviousResults")
        table.Columns.Add("ReportID", GetType(Long))
        table.Columns.Add("TestDate", GetType(DateTime))
        table.Columns.Add("FatoraID", GetType(Long))
        table.Columns.Add("FieldLabel", GetType(String))
        table.Columns.Add("ValueText", GetType(String))
        table.Columns.Add("UnitLabel", GetType(String))
        table.Columns.Add("ExpectedText", GetType(String))
        table.Columns.Add("ResultFlag", GetType(String))
        Using connection = OpenReady(context.ConnectionString)
            ' Only the ID is taken from the caller's context. SickNo, ItemID, EiadaNo and
            ' SourceEncounterID come from this fresh database read.
            Dim current = MedicalServiceExecutionService.ReadContext(connection, Nothing, context.MedicalServiceID)
            ' The Read authorization runs before any result data is queried.
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, current.EiadaNo, "Read", current.SourceEncounterID, current.SickNo, False)
            Dim reports As DataTable
            ' Reports from the open service itself are excluded by `<>@current`. Reports that
            ' share a TestDate are ordered by the higher IDNumber first.
            Using command = Cmd(connection, Nothing,
                "SELECT TOP(@top) r.IDNumber AS ReportID,r.TestDate,e.FatoraID " &
                "FROM dbo.TblLabResultReport r " &
                "JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=r.MedicalServiceID " &
                "WHERE r.ReportStatus=N'Current' AND ISNULL(r.Del,0)=0 AND e.SickNo=@sick AND e.ItemID=@item " &
                "AND e.MedicalServiceID<>@current ORDER BY r.TestDate DESC,r.IDNumber DESC")
                ' `top` is clamped to the range 1..20. For example, 0 becomes 1, 50 becomes 20,
                ' and the default 5 stays 5.
                Add(command, "@top", SqlDbType.Int, Math.Max(1, Math.Min(20, top)), 0)
                Add(command, "@sick", SqlDbType.BigInt, current.SickNo, 0)
                Add(command, "@item", SqlDbType.BigInt, current.ItemID, 0)
                Add(command, "@current", SqlDbType.UniqueIdentifier, current.MedicalServiceID, 0)
                reports = ReadTable(command)
            End Using
            ' This issues one value query per report, so at most 20 extra round trips. Values keep
            ' their DisplayOrder, then IDNumber, within each report.
            For Each reportRow As DataRow In reports.Rows
                ' A FieldLabel that is NULL or empty falls back to FieldKey. The other text
                ' columns turn NULL into an empty string.
                Using valueCommand = Cmd(connection, Nothing,
                    "SELECT ISNULL(NULLIF(FieldLabel,N''),FieldKey) FieldLabel,ISNULL(ValueText,N'') ValueText,ISNULL(UnitLabel,N'') UnitLabel,ISNULL(ExpectedText,N'') ExpectedText,ISNULL(ResultFlag,N'') ResultFlag " &
                    "FROM dbo.TblLabResultValue WHERE ReportID=@report AND ISNULL(Del,0)=0 ORDER BY DisplayOrder,IDNumber")
                    Add(valueCommand, "@report", SqlDbType.BigInt, N(reportRow, "ReportID"), 0)
                    For Each valueRow As DataRow In ReadTable(valueCommand).Rows
                        table.Rows.Add(N(reportRow, "ReportID"),
                                          CDate(reportRow("TestDate")),
                                          N(reportRow, "FatoraID"),
                                          S(valueRow, "FieldLabel"),
                                          S(valueRow, "ValueText"),
                                          S(valueRow, "UnitLabel"),
                                          S(valueRow, "ExpectedText"),
                                          S(valueRow, "ResultFlag"))
                    Next
                End Using
            Next
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Returns FieldKey to ValueText for the single most recent qualifying earlier report. It uses
    ''' the same selection rule as ReadPreviousResults, limited to TOP(1).
    ''' </summary>
    Public Shared Function ReadPreviousValues(context As MedicalServiceContext, user As Long) As Dictionary(Of String, String)
        If context Is Nothing OrElse context.MedicalServiceID = Guid.Empty Then _
            Throw New ArgumentException("افتح خدمة محفوظة أولاً.")
        ' The ordinal comparer makes keys match exactly and case-sensitively. A FieldKey that
        ' repeats within a report overwrites the earlier entry through the indexer instead of
        ' throwing.
        Dim values As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Using connection = OpenReady(context.ConnectionString)
            Dim current = MedicalServiceExecutionService.ReadContext(connection, Nothing, context.MedicalServiceID)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, current.EiadaNo, "Read", current.SourceEncounterID, current.SickNo, False)
            Dim previousReport As Long
            Using command = Cmd(connection, Nothing,
                "SELECT TOP(1) r.IDNumber FROM dbo.TblLabResultReport r " &
                "JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=r.MedicalServiceID " &
                "WHERE r.ReportStatus=N'Current' AND ISNULL(r.Del,0)=0 AND e.SickNo=@sick AND e.ItemID=@item " &
                "AND e.MedicalServiceID<>@current ORDER BY r.TestDate DESC,r.IDNumber DESC")
                Add(command, "@sick", SqlDbType.BigInt, current.SickNo, 0)
                Add(command, "@item", SqlDbType.BigInt, current.ItemID, 0)
                Add(command, "@current", SqlDbType.UniqueIdentifier, current.MedicalServiceID, 0)
                Dim value = command.ExecuteScalar()
                ' With no earlier report, the method returns an empty dictionary. The Using blocks
                ' still dispose the command and connection on this early return.
                If value Is Nothing OrElse Convert.IsDBNull(value) Then Return values
                previousReport = Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture)
            End Using
            Using command = Cmd(connection, Nothing, "SELECT FieldKey,ISNULL(ValueText,N'') ValueText FROM dbo.TblLabResultValue WHERE ReportID=@report AND ISNULL(Del,0)=0")
                Add(command, "@report", SqlDbType.BigInt, previousReport, 0)
                For Each row As DataRow In ReadTable(command).Rows
                    values(S(row, "FieldKey")) = S(row, "ValueText")
                Next
            End Using
        End Using
        Return values
    End Function

    ''' <summary>
    ''' Puts the chosen services on one new tube marked Collected. The IDs are de-duplicated first,
    ''' so passing the same Guid twice counts once. The call needs 1 to 100 distinct, non-empty
    ''' Guids.
    ''' </summary>
    Public Shared Function CreateSpecimen(context As MedicalServiceContext, serviceIds As IEnumerable(Of Guid), user As Long) As LabSpecimenRecord
        If context Is Nothing OrElse serviceIds Is Nothing Then Throw New ArgumentException("اختر طلباً محفوظاً وخدماته.")
        Dim ids = serviceIds.Distinct().ToList()
        If ids.Count = 0 OrElse ids.Count > 100 OrElse ids.Any(Function(id) id = Guid.Empty) Then _
            Throw New ArgumentException("اختر خدمات المختبر التابعة للطلب نفسه.")
        Using connection = OpenReady(context.ConnectionString)
            ' Every step runs in one transaction. If anything throws before Commit, disposing the
            ' transaction rolls back the accession number, the counters, the specimen and the
            ' links together.
            Using transaction = connection.BeginTransaction()
                Dim specimen = CreateSpecimenInTransaction(connection, transaction, context, ids, user, True)
                transaction.Commit()
                Return specimen
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Validates every service, then allocates an accession number, a daily number and a tube
    ''' index, inserts the specimen and links each service to it. It must run inside the caller's
    ''' open transaction.
    ''' </summary>
    Private Shared Function CreateSpecimenInTransaction(connection As SqlConnection,
                                                        tx As SqlTransaction,
                                                        context As MedicalServiceContext,
                                                        ids As IList(Of Guid),
                                                        user As Long,
                                                        collected As Boolean,
                                                        Optional tubeTypeId As Long = 0,
                                                        Optional tubeName As String = Nothing) As LabSpecimenRecord
        Dim contexts As New List(Of MedicalServiceContext)
        For Each id In ids
            ' The anchor's own context is reused as is. Every other ID is read inside the same
            ' transaction.
            Dim current = If(id = context.MedicalServiceID, context, MedicalServiceExecutionService.ReadContext(connection, tx, id))
            Dim validated = MedicalServiceExecutionService.ValidateLabContext(connection, tx, current, user, False)
            ' Every service must match the anchor on FatoraID, DocumentType, SickNo and EiadaNo,
            ' and must not be read-only. One mismatch aborts the whole batch before anything is
            ' inserted.
            If validated.FatoraID <> context.FatoraID OrElse validated.DocumentType <> context.DocumentType OrElse
               validated.SickNo <> context.SickNo OrElse validated.EiadaNo <> context.EiadaNo OrElse validated.IsReadOnly Then
                Throw New InvalidOperationException("لا يمكن جمع خدمات من مريض أو طلب أو قسم مختلف في عينة واحدة.")
            End If
            ' UPDLOCK,HOLDLOCK keep the checked rows locked until commit, so a concurrent
            ' registration of the same service waits instead of also seeing zero. Rejected or
            ' deleted specimens are not counted, which lets a service be registered again after
            ' rejection.
            Using command = Cmd(connection, tx,
                "SELECT COUNT(*) FROM dbo.TblLabSpecimenService link WITH(UPDLOCK,HOLDLOCK) " &
                "JOIN dbo.TblLabSpecimen s WITH(UPDLOCK,HOLDLOCK) ON s.IDNumber=link.SpecimenID " &
                "WHERE link.MedicalServiceID=@id AND ISNULL(link.Del,0)=0 AND ISNULL(s.Del,0)=0 AND s.SpecimenStatus<>N'Rejected'")
                Add(command, "@id", SqlDbType.UniqueIdentifier, id, 0)
                If Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) <> 0 Then _
                    Throw New InvalidOperationException("لهذه الخدمة عينة نشطة. ارفض العينة أولاً قبل إعادة تسجيلها.")
            End Using
            contexts.Add(validated)
        Next
        Dim accessionNo As Long
        ' The accession number is the identity value of a new row in a shared numbering table, one
        ' row per specimen across all requests.
        Using command = Cmd(connection, tx, "INSERT dbo.TblLabSpecimenNo(SaveUser) OUTPUT INSERTED.IDNumber VALUES(@user)")
            Add(command, "@user", SqlDbType.BigInt, user, 0)
            accessionNo = Convert.ToInt64(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
        ' The accession text is padded to twelve digits. For example, accession 42 gives
        ' LAB-000000000042.
        Dim accessionText = "LAB-" & accessionNo.ToString("D12", Globalization.CultureInfo.InvariantCulture)
        Dim dailyDate As Date
        Dim dailyNo As Integer
        ' The daily counter keeps one row per server date, with EiadaNo fixed at 0, so all clinics
        ' share it. The first call of a day seeds LastNo from the highest DailyNo already stored
        ' for that date. `SET @no=LastNo=LastNo+1` then increments and captures the value in one
        ' statement. For example, if today's specimens reach 7, the seed is 7 and this specimen
        ' gets 8.
        Using command = Cmd(connection, tx,
            "DECLARE @day date=CONVERT(date,GETDATE()),@no int; " &
            "IF NOT EXISTS(SELECT 1 FROM dbo.TblLabSpecimenDayNo WITH(UPDLOCK,HOLDLOCK) WHERE EiadaNo=0 AND DailyDate=@day) " &
            "INSERT dbo.TblLabSpecimenDayNo(EiadaNo,DailyDate,LastNo,SaveUser,SaveDate,SaveTime,Del) " &
            "VALUES(0,@day,ISNULL((SELECT MAX(s.DailyNo) FROM dbo.TblLabSpecimen s WITH(UPDLOCK,HOLDLOCK) WHERE s.DailyDate=@day),0),@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); " &
            "UPDATE dbo.TblLabSpecimenDayNo WITH(UPDLOCK,HOLDLOCK) SET @no=LastNo=LastNo+1,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE EiadaNo=0 AND DailyDate=@day; " &
            "SELECT @day DailyDate,@no DailyNo")
            Add(command, "@user", SqlDbType.BigInt, user, 0)
            Dim daily = ReadTable(command)
            ' If the UPDATE touched no row, @no stays NULL and the specimen is not created.
            If daily.Rows.Count <> 1 OrElse daily.Rows(0).IsNull("DailyNo") Then Throw New InvalidOperationException("تعذر تخصيص رقم العينة اليومي.")
            dailyDate = CDate(daily.Rows(0)("DailyDate"))
            dailyNo = Convert.ToInt32(daily.Rows(0)("DailyNo"), Globalization.CultureInfo.InvariantCulture)
        End Using
        Dim tubeIndex As Integer
        ' The tube index is per request (FatoraID plus DocumentType) and equals MAX+1. Deleted and
        ' rejected specimens still count, because there is no status or Del filter. The first tube
        ' gets 1, and existing indexes 1 and 2 give 3.
        Using command = Cmd(connection, tx,
            "SELECT ISNULL(MAX(t.TubeIndex),0)+1 FROM dbo.TblLabSpecimen t WITH(UPDLOCK,HOLDLOCK) " &
            "WHERE t.FatoraID=@bill AND t.DocumentType=@type")
            Add(command, "@bill", SqlDbType.BigInt, context.FatoraID, 0)
            Add(command, "@type", SqlDbType.BigInt, context.DocumentType, 0)
            tubeIndex = Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
        Dim specimenId As Long
        Using command = Cmd(connection, tx,
            "INSERT dbo.TblLabSpecimen(AccessionNo,AccessionText,FatoraID,DocumentType,SickNo,EiadaNo,SpecimenStatus,CollectedAt,DailyDate,DailyNo,TubeIndex,TubeTypeID,TubeName,SaveUser,SaveDate,SaveTime,Del) " &
            "OUTPUT INSERTED.IDNumber VALUES(@number,@text,@bill,@type,@sick,@clinic,@status,@collected,@dailyDate,@dailyNo,@tubeIndex,@tubeType,@tubeName,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)")
            Add(command, "@tubeIndex", SqlDbType.Int, tubeIndex, 0)
            Add(command, "@number", SqlDbType.BigInt, accessionNo, 0)
            ' A tubeTypeId of 0, the default, is stored as NULL. A blank tube name is stored as
            ' NULL, and any other name is trimmed.
            Add(command, "@tubeType", SqlDbType.BigInt, If(tubeTypeId > 0, CObj(tubeTypeId), DBNull.Value), 0)
            Add(command, "@tubeName", SqlDbType.NVarChar,
                If(String.IsNullOrWhiteSpace(tubeName), CObj(DBNull.Value), tubeName.Trim()), 150)
            Add(command, "@dailyDate", SqlDbType.Date, dailyDate, 0)
            Add(command, "@dailyNo", SqlDbType.Int, dailyNo, 0)
            Add(command, "@text", SqlDbType.NVarChar, accessionText, 50)
            Add(command, "@bill", SqlDbType.BigInt, context.FatoraID, 0)
            Add(command, "@type", SqlDbType.BigInt, context.DocumentType, 0)
            Add(command, "@sick", SqlDbType.BigInt, context.SickNo, 0)
            Add(command, "@clinic", SqlDbType.BigInt, context.EiadaNo, 0)
            Add(command, "@status", SqlDbType.NVarChar, If(collected, "Collected", "Registered"), 20)
            ' Only collected tubes get CollectedAt, taken from the application's UTC clock.
            ' Otherwise CollectedAt is NULL and the status is Registered.
            Add(command, "@collected", SqlDbType.DateTime2, If(collected, CObj(DateTime.UtcNow), DBNull.Value), 0)
            Add(command, "@user", SqlDbType.BigInt, user, 0)
            specimenId = Convert.ToInt64(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
        ' For each service, the code adds the link row, calls SupersedeOtherTubeValues with a
        ' message naming the tube code built from FatoraID and tubeIndex, and writes a
        ' SpecimenAccessioned event. That event carries the accession text and leaves the status
        ' unchanged.
        For Each current In contexts
            Using command = Cmd(connection, tx,
                "INSERT dbo.TblLabSpecimenService(SpecimenID,MedicalServiceID,SaveUser,SaveDate,SaveTime,Del) " &
                "VALUES(@specimen,@id,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)")
                Add(command, "@specimen", SqlDbType.BigInt, specimenId, 0)
                Add(command, "@id", SqlDbType.UniqueIdentifier, current.MedicalServiceID, 0)
                Add(command, "@user", SqlDbType.BigInt, user, 0)
                command.ExecuteNonQuery()
            End Using
            SupersedeOtherTubeValues(connection, tx, current.MedicalServiceID, specimenId, "سُجّل التحليل على الأنبوب " & RequestTubeCodeOf(context.FatoraID, tubeIndex), user)
            MedicalServiceExecutionService.EventRow(connection, tx, current.MedicalServiceID, "SpecimenAccessioned",
                                                          current.Status, current.Status, accessionText, current.Documentation, current.LabResult,
                                                          current.LabMahlolNo, user, 0L)
        Next
        ' The specimen is re-read inside the transaction, so the record returned reflects the
        ' stored row.
        Return ToSpecimen(ReadSpecimen(connection, tx, specimenId, False))
    End Function

    ' Request-level tube operation: groups the pending panels of a request by their
    ' TYPE of tube; panels that share a TYPE share ONE physical tube, each type gets
    ' ITS OWN tube. Panels that already have an active tube are skipped, so this can
    ' be called safely whenever the pending panel set changes.
    Public Shared Function EnsureRequestTubes(anchor As MedicalServiceContext,
                                                     user As Long,
                                                     collected As Boolean) As List(Of LabSpecimenRecord)
        ' The first returned context supplies the request keys used by every query below. These
        ' contexts are read before this method's connection and transaction exist.
        Dim contexts = ReadRequestServices(anchor, user)
        Dim reference = contexts(0)
        Using connection = OpenReady(anchor.ConnectionString)
            Using tx = connection.BeginTransaction()
                ' The invoice lock is taken first, so the grouping and tube lookups below run
                ' under it.
                MedicalServiceExecutionService.LockInvoice(connection, tx, reference.FatoraID, "Transaction", "Exclusive")
                ' resolve the tube TYPE of every pending, still unaccessioned panel
                Dim groups As New Dictionary(Of Long, List(Of Guid))
                Dim groupNames As New Dictionary(Of Long, String)
                Dim order As New List(Of Long)
                For Each ctx In contexts
                    ' The status is checked on the stored context and again after
                    ' ValidateLabContext, which returns the context that the later checks and
                    ' grouping use.
                    If ctx.IsReadOnly OrElse ctx.Status = "Completed" Then Continue For
                    Dim current = MedicalServiceExecutionService.ValidateLabContext(connection, tx, ctx, user, False)
                    If current.IsReadOnly OrElse current.Status = "Completed" Then Continue For
                    ' A panel already linked to a specimen that is neither rejected nor deleted is
                    ' skipped.
                    Using command = Cmd(connection, tx,
                        "SELECT COUNT(*) FROM dbo.TblLabSpecimenService link JOIN dbo.TblLabSpecimen s ON s.IDNumber=link.SpecimenID " &
                        "WHERE link.MedicalServiceID=@id AND ISNULL(link.Del,0)=0 AND ISNULL(s.Del,0)=0 AND s.SpecimenStatus<>N'Rejected'")
                        Add(command, "@id", SqlDbType.UniqueIdentifier, current.MedicalServiceID, 0)
                        If Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) > 0 _
                            Then Continue For
                    End Using
                    Dim typeName As String = Nothing
                    ' The type ID returned for the panel's item becomes the grouping key. typeName
                    ' is recorded for the group only when that type is first seen.
                    Dim typeId = LabTubeTypeService.TemplateTubeType(connection, tx, current.ItemID, typeName)
                    If Not groups.ContainsKey(typeId) Then
                        groups(typeId) = New List(Of Guid)
                        groupNames(typeId) = typeName
                        order.Add(typeId)
                    End If
                    groups(typeId).Add(current.MedicalServiceID)
                Next
                For Each typeId In order
                    ' if a PENDING tube of this same type already exists, join it with
                    ' the new panels instead of creating a duplicate physical tube
                    Dim existingTube As Long = 0
                    ' The lookup matches the newest specimen of this request that is Registered,
                    ' not collected and not deleted, and whose type matches.
                    ' `ISNULL(TubeTypeID,0)` lets group 0 join a tube stored with a NULL type.
                    Using command = Cmd(connection, tx,
                        "SELECT TOP(1) s.IDNumber FROM dbo.TblLabSpecimen s WITH(UPDLOCK,HOLDLOCK) " &
                        "WHERE s.FatoraID=@bill AND s.DocumentType=@type AND s.SickNo=@sick AND s.EiadaNo=@clinic " &
                        "AND s.SpecimenStatus=N'Registered' AND s.CollectedAt IS NULL AND ISNULL(s.Del,0)=0 " &
                        "AND ISNULL(s.TubeTypeID,0)=@tubeType ORDER BY s.IDNumber DESC")
                        Add(command, "@bill", SqlDbType.BigInt, reference.FatoraID, 0)
                        Add(command, "@type", SqlDbType.BigInt, reference.DocumentType, 0)
                        Add(command, "@sick", SqlDbType.BigInt, reference.SickNo, 0)
                        Add(command, "@clinic", SqlDbType.BigInt, reference.EiadaNo, 0)
                        Add(command, "@tubeType", SqlDbType.BigInt, typeId, 0)
                        Dim value = command.ExecuteScalar()
                        If value IsNot Nothing AndAlso value IsNot DBNull.Value Then _
                            existingTube = Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture)
                    End Using
                    ' When the panels join an existing tube, each one gets a link, a superseding
                    ' call and an event carrying that tube's accession text. No new accession,
                    ' daily number or tube index is consumed.
                    If existingTube > 0 Then
                        Dim existing = ReadSpecimen(connection, tx, existingTube, False)
                        Dim existingCode = SampleCodeOfRow(existing)
                        For Each sid In groups(typeId)
                            Dim ctx = MedicalServiceExecutionService.ReadContext(connection, tx, sid)
                            LinkServiceRow(connection, tx, existingTube, sid, user)
                            SupersedeOtherTubeValues(connection, tx, sid,
                                                     existingTube, "سُجّل التحليل على الأنبوب " & existingCode, user)
                            MedicalServiceExecutionService.EventRow(connection, tx, sid, "SpecimenAccessioned",
                                                          ctx.Status, ctx.Status, S(existing, "AccessionText"),
                                                          ctx.Documentation, ctx.LabResult, ctx.LabMahlolNo, user, 0L)
                        Next
                        Continue For
                    End If
                    ' A new tube goes through the shared path, which re-validates each panel and
                    ' re-checks it under lock. With collected=False the tube is Registered. The
                    ' returned record is discarded because the result list is rebuilt below.
                    CreateSpecimenInTransaction(connection, tx, reference, groups(typeId), user, collected,
                                                typeId, groupNames(typeId))
                Next
                Dim result As New List(Of LabSpecimenRecord)
                ' The result holds every non-rejected, non-deleted specimen of the request, not
                ' only those touched now. Tubes are ordered by their type's DisplayOrder, with
                ' untyped tubes last through the int maximum, then by IDNumber. The read runs
                ' before commit, so it sees this transaction's inserts.
                Using command = Cmd(connection, tx,
                    "SELECT s.* FROM dbo.TblLabSpecimen s LEFT JOIN dbo.TblLabTubeType tt ON tt.IDNumber=s.TubeTypeID " &
                    "WHERE s.FatoraID=@bill AND s.DocumentType=@type AND s.SickNo=@sick " &
                    "AND s.EiadaNo=@clinic AND s.SpecimenStatus<>N'Rejected' AND ISNULL(s.Del,0)=0 " &
                    "ORDER BY ISNULL(tt.DisplayOrder,2147483647),s.IDNumber")
                    Add(command, "@bill", SqlDbType.BigInt, reference.FatoraID, 0)
                    Add(command, "@type", SqlDbType.BigInt, reference.DocumentType, 0)
                    Add(command, "@sick", SqlDbType.BigInt, reference.SickNo, 0)
                    Add(command, "@clinic", SqlDbType.BigInt, reference.EiadaNo, 0)
                    For Each row As DataRow In ReadTable(command).Rows
                        result.Add(ToSpecimen(row))
                    Next
                End Using
                tx.Commit()
                Return result
            End Using
        End Using
    End Function

    ' Samples of the REQUEST, rejected ones last.
    Public Shared Function ReadRequestSpecimens(anchor As MedicalServiceContext, user As Long) As DataTable
        ' The first context again supplies the request keys. This read uses no transaction and no
        ' locks.
        Dim contexts = ReadRequestServices(anchor, user)
        Dim reference = contexts(0)
        Using connection = OpenReady(anchor.ConnectionString)
            ' SampleCodeColumn("s") is spliced into the SELECT text as SampleCode. Tests joins the
            ' names of linked, non-cancelled services in IDNumber order with a two-character
            ' separator, and STUFF strips the leading separator. TestCount counts every
            ' non-deleted link, including cancelled services, so it can exceed the number of
            ' names. HasPublished is 1 when any report on the specimen is not a Draft.
            Using command = Cmd(connection, Nothing,
                "SELECT s.IDNumber,s.AccessionNo,s.AccessionText," & SampleCodeColumn("s") & " SampleCode,s.SpecimenStatus," &
                "s.CollectedAt,s.ReceivedAt,s.RejectedAt,ISNULL(s.RejectionReason,N'') RejectionReason," &
                "ISNULL(s.TubeName,N'') TubeName," &
                "ISNULL(STUFF((SELECT N'، '+e.ItemName FROM dbo.TblLabSpecimenService l JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=l.MedicalServiceID " &
                "WHERE l.SpecimenID=s.IDNumber AND ISNULL(l.Del,0)=0 AND e.Status<>N'Cancelled' ORDER BY e.IDNumber FOR XML PATH(''),TYPE).value('.','nvarchar(max)'),1,2,N''),N'') Tests," &
                "(SELECT COUNT(*) FROM dbo.TblLabSpecimenService l WHERE l.SpecimenID=s.IDNumber AND ISNULL(l.Del,0)=0) TestCount," &
                "CONVERT(bit,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblLabResultReport r WHERE r.SpecimenID=s.IDNumber AND r.ReportStatus<>N'Draft') THEN 1 ELSE 0 END) HasPublished " &
                "FROM dbo.TblLabSpecimen s WHERE s.FatoraID=@bill AND s.DocumentType=@type AND s.SickNo=@sick " &
                "AND s.EiadaNo=@clinic AND ISNULL(s.Del,0)=0 ORDER BY CASE WHEN s.SpecimenStatus=N'Rejected' THEN 1 ELSE 0 END,s.IDNumber")
                Add(command, "@bill", SqlDbType.BigInt, reference.FatoraID, 0)
                Add(command, "@type", SqlDbType.BigInt, reference.DocumentType, 0)
                Add(command, "@sick", SqlDbType.BigInt, reference.SickNo, 0)
                Add(command, "@clinic", SqlDbType.BigInt, reference.EiadaNo, 0)
                Return ReadTable(command)
            End Using
        End Using
    End Function

End Class
