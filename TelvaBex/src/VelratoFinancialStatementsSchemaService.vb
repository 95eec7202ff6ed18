' Creates and seeds the SQL Server tables behind financial-statement reporting, and provides read
' and write operations for reporting periods, account-to-line mappings and per-period notes.
' Several loaders and savers call EnsureSchema before their own query, so the DDL, the security
' columns and the seed rows are checked on each such call. The ReadOnly variants, GetPeriod,
' DeletePeriod, ClearAccountMapping and SavePeriodNote skip that step. Every database call
' resolves its connection through ResolveConnectionString, and the DataTable loaders go through
' ExecuteTable; both hand the work to SilaCapturedFinancialRead when it reports IsActive. Write
' methods report failure as returned text, either directly or inside SilaFinancialOperationResult,
' and empty text means success. Loaders that call EnsureSchema throw its message instead.
Imports System.Data.SqlClient

''' <summary>
''' Holds only Shared members. NotInheritable and the private constructor below keep it from being
''' subclassed or instantiated.
''' </summary>
Public NotInheritable Class VelratoFinancialStatementsSchemaService

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Brings the reporting schema up to date in a fixed order: probe for a read-only database, run
    ''' the DDL script, add security columns, seed lines, note templates and suggested mappings,
    ''' refresh the cached user if needed, then prepare the fiscal-year closing schema. Returns an
    ''' empty string on success or when the database is read-only, and a message otherwise.
    ''' </summary>
    Public Shared Function EnsureSchema(Optional ByVal connectionString As String = Nothing) As String
        ' This call sits outside the Try, so anything it throws reaches the caller instead of
        ' being turned into a returned message.
        SilaCapturedFinancialRead.DemandWritesAllowed()
        Try
            Dim cn = ResolveConnectionString(connectionString)
            Dim securityUpdated = False
            ' One connection serves the read-only probe, the DDL and every seeding step, so they
            ' all run in sequence against the same database.
            Using c As New SqlConnection(cn)
                c.Open()
                ' DATABASEPROPERTYEX with Updateability reports READ_ONLY for a read-only
                ' database. In that case nothing is created or seeded and the method returns an
                ' empty string, so callers go on to read whatever tables already exist.
                Using readDb As New SqlCommand("SELECT CONVERT(nvarchar(20),DATABASEPROPERTYEX(DB_NAME(),N'Updateability'))", c)
                    If String.Equals(Convert.ToString(readDb.ExecuteScalar()), "READ_ONLY", StringComparison.OrdinalIgnoreCase) Then
                        Return ""
                    End If
                End Using
                ' The whole SchemaSql script goes in one batch, and its parts are guarded by
                ' existence checks, so a rerun on a prepared database creates nothing new. The
                ' 240-second timeout leaves room for index builds and column additions on large
                ' tables.
                Using cmd As New SqlCommand(SchemaSql(), c)
                    cmd.CommandTimeout = 240
                    cmd.ExecuteNonQuery()
                End Using
                ' True only when at least one TblSecurity column was added during this run. That
                ' flag decides whether the cached user row is reloaded below.
                securityUpdated = EnsureSecurityColumns(c)
                ' Seeding must follow the DDL because it inserts into tables the script creates.
                ' Apart from the caption update in SeedStatementLines, the seeders only insert
                ' rows that are missing, so repeated calls add nothing.
                SeedStatementLines(c)
                SeedNoteTemplates(c)
                SeedSuggestedAccountMappings(c)
            End Using
            ' The cached user row is reloaded only when columns were just added and the caller
            ' used the default connection, so the in-memory permissions pick up the new columns.
            ' When an explicit connection string is given, the cache is left alone.
            If securityUpdated AndAlso String.IsNullOrWhiteSpace(connectionString) Then
                RefreshCurrentUserSecurity(cn)
            End If
            ' The closing schema is prepared last and receives the caller's raw connection string,
            ' not the resolved one. A non-empty message from it becomes this method's result.
            Dim closingMessage = SilaFiscalYearClosingService.EnsureSchema(connectionString)
            If closingMessage <> "" Then Return closingMessage
            Return ""
        Catch ex As Exception
            ' Any failure above, including connection resolution and the seeding commands, becomes
            ' a prefixed message built with FormatSchemaErrorForUser rather than an exception.
            Return "تعذر تجهيز مخطط القوائم المالية." & Environment.NewLine & SilaDatabaseSchemaUpdateService.FormatSchemaErrorForUser(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Picks the profile from the period start date. On or after the cut-over date in the code it
    ''' returns FullIfrs18 or Sme2025; earlier dates give FullIas1 or Sme2015, and fullIfrs selects
    ''' the full-standards pair. For example, with fullIfrs False, a start one day before the
    ''' cut-over yields Sme2015, and the cut-over day itself yields Sme2025 because the test is
    ''' &gt;=. Only the date part is compared.
    ''' </summary>
    Public Shared Function DefaultProfile(ByVal periodStart As Date, Optional ByVal fullIfrs As Boolean = False) As SilaFinancialReportingProfile
        If fullIfrs Then
            Return If(periodStart.Date >= New Date(2027, 1, 1), SilaFinancialReportingProfile.FullIfrs18, SilaFinancialReportingProfile.FullIas1)
        End If
        Return If(periodStart.Date >= New Date(2027, 1, 1), SilaFinancialReportingProfile.Sme2025, SilaFinancialReportingProfile.Sme2015)
    End Function

    ''' <summary>
    ''' Maps each of the four profiles to its display caption. Any other value returns an empty
    ''' string rather than throwing.
    ''' </summary>
    Public Shared Function ProfileCaption(ByVal profile As SilaFinancialReportingProfile) As String
        Select Case profile
            Case SilaFinancialReportingProfile.Sme2015 : Return "IFRS للمنشآت الصغيرة والمتوسطة - إصدار 2015"
            Case SilaFinancialReportingProfile.Sme2025 : Return "IFRS للمنشآت الصغيرة والمتوسطة - إصدار 2025"
            Case SilaFinancialReportingProfile.FullIas1 : Return "المعايير الدولية الكاملة - IAS 1"
            Case SilaFinancialReportingProfile.FullIfrs18 : Return "المعايير الدولية الكاملة - IFRS 18"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns non-deleted periods newest first, ordered by ToDate and then by the higher PeriodID.
    ''' It adds computed PeriodKindName and FrameworkName columns: FrameworkCode 1 to 4 get labels
    ''' and any other code gets an empty name. A schema message is thrown as an exception here,
    ''' unlike the savers, which return it.
    ''' </summary>
    Public Shared Function LoadPeriods(Optional ByVal connectionString As String = Nothing) As DataTable
        Dim ensureMessage = EnsureSchema(connectionString)
        If ensureMessage <> "" Then Throw New Exception(ensureMessage)
        Return ExecuteTable(ResolveConnectionString(connectionString),
                            "SELECT PeriodID, PeriodName, FromDate, ToDate, PeriodKind, FrameworkCode, DisplayScale, IsFirstOperatingPeriod, ComparativePeriodID, SourceDatabaseName, IsImported, TarheelCompleted, TarheelCompletedDate, CASE PeriodKind WHEN 1 THEN N'سنوية' ELSE N'مؤقتة' END AS PeriodKindName, CASE FrameworkCode WHEN 1 THEN N'SME 2015' WHEN 2 THEN N'SME 2025' WHEN 3 THEN N'FULL IAS 1' WHEN 4 THEN N'FULL IFRS 18' ELSE N'' END AS FrameworkName FROM dbo.TblFinancialStatementPeriod WHERE ISNULL(Del,0)<>1 ORDER BY ToDate DESC, PeriodID DESC")
    End Function

    ''' <summary>
    ''' Runs the same query as LoadPeriods without calling EnsureSchema, so it issues no DDL or seed
    ''' writes. On a direct connection it fails if the period table has not been created yet. The
    ''' two SQL strings must change together when columns are added.
    ''' </summary>
    Friend Shared Function LoadPeriodsReadOnly(Optional ByVal connectionString As String = Nothing) As DataTable
        Return ExecuteTable(ResolveConnectionString(connectionString),
                            "SELECT PeriodID, PeriodName, FromDate, ToDate, PeriodKind, FrameworkCode, DisplayScale, IsFirstOperatingPeriod, ComparativePeriodID, SourceDatabaseName, IsImported, TarheelCompleted, TarheelCompletedDate, CASE PeriodKind WHEN 1 THEN N'سنوية' ELSE N'مؤقتة' END AS PeriodKindName, CASE FrameworkCode WHEN 1 THEN N'SME 2015' WHEN 2 THEN N'SME 2025' WHEN 3 THEN N'FULL IAS 1' WHEN 4 THEN N'FULL IFRS 18' ELSE N'' END AS FrameworkName FROM dbo.TblFinancialStatementPeriod WHERE ISNULL(Del,0)<>1 ORDER BY ToDate DESC, PeriodID DESC")
    End Function

    ''' <summary>
    ''' Reads every column of one period. Returns Nothing when the ID is unknown or the row is
    ''' soft-deleted. No schema step runs first.
    ''' </summary>
    Public Shared Function GetPeriod(ByVal periodID As Long, Optional ByVal connectionString As String = Nothing) As DataRow
        Dim table = ExecuteTable(ResolveConnectionString(connectionString),
                                 "SELECT TOP(1) * FROM dbo.TblFinancialStatementPeriod WHERE PeriodID=@PeriodID AND ISNULL(Del,0)<>1",
                                 New SqlParameter("@PeriodID", SqlDbType.BigInt) With {.Value = periodID})
        Return If(table.Rows.Count = 0, Nothing, table.Rows(0))
    End Function

    ''' <summary>
    ''' Inserts a period when periodID is 0 and updates it otherwise, returning the stored ID
    ''' through Ok or a message through Fail. Checks run in a fixed order: date range, name, scale
    ''' default, schema, edit lock, annual overlap, then the write. The first failure stops the
    ''' rest, and nothing is written.
    ''' </summary>
    Public Shared Function SavePeriod(ByVal periodID As Long, ByVal periodName As String, ByVal fromDate As Date, ByVal toDate As Date,
                                      ByVal periodKind As SilaFinancialPeriodKind, ByVal profile As SilaFinancialReportingProfile,
                                      ByVal displayScale As Decimal, ByVal isFirstOperatingPeriod As Boolean,
                                      Optional ByVal comparativePeriodID As Long = 0,
                                      Optional ByVal connectionString As String = Nothing) As SilaFinancialOperationResult
        ' Only the date parts are compared, so a one-day period whose from and to dates are equal
        ' is accepted.
        If fromDate.Date > toDate.Date Then Return SilaFinancialOperationResult.Fail("تاريخ بداية الفترة أكبر من تاريخ النهاية.")
        If String.IsNullOrWhiteSpace(periodName) Then Return SilaFinancialOperationResult.Fail("أدخل اسم الفترة المالية.")
        ' A zero or negative scale is replaced by 1 instead of being rejected: 0 and -1000 both
        ' store 1, while positive values pass through unchanged.
        If displayScale <= 0 Then displayScale = 1D
        Dim schemaMessage = EnsureSchema(connectionString)
        If schemaMessage <> "" Then Return SilaFinancialOperationResult.Fail(schemaMessage)
        Try
            Using c As New SqlConnection(ResolveConnectionString(connectionString))
                c.Open()
                ' Only existing periods are checked for the lock. A period flagged IsImported, or
                ' one that has any issue with StatusCode 2 or 4, is refused with a message before
                ' the overlap check runs.
                If periodID <> 0 Then
                    Using imported As New SqlCommand("SELECT COUNT(1) FROM dbo.TblFinancialStatementPeriod p WHERE p.PeriodID=@PeriodID AND (ISNULL(p.IsImported,0)=1 OR EXISTS(SELECT 1 FROM dbo.TblFinancialStatementIssue i WHERE i.PeriodID=p.PeriodID AND i.StatusCode IN(2,4)))", c)
                        imported.Parameters.Add("@PeriodID", SqlDbType.BigInt).Value = periodID
                        If Convert.ToInt32(imported.ExecuteScalar()) <> 0 Then
                            Return SilaFinancialOperationResult.Fail("الفترة السنوية المعتمدة أو المقارنة المستوردة للقراءة فقط. أنشئ إصداراً جديداً أو استخدم معالج إقفال السنة لإنشاء الفترة التالية.")
                        End If
                    End Using
                End If
                ' Counts other non-deleted periods that overlap the new range, but only when both
                ' the stored and the incoming period have PeriodKind 1; other kinds may overlap
                ' anything. Both ends are inclusive, so an existing period that ends on the day
                ' the new one starts counts as overlapping. PeriodID<>@PeriodID stops an update
                ' from clashing with its own row. For a new period (ID 0) that condition excludes
                ' nothing, because identity values start at 1.
                Dim overlapSql = "SELECT COUNT(1) FROM dbo.TblFinancialStatementPeriod " &
                                 "WHERE ISNULL(Del,0)<>1 AND PeriodKind=1 AND @PeriodKind=1 AND PeriodID<>@PeriodID AND FromDate<=@ToDate AND ToDate>=@FromDate"
                Using check As New SqlCommand(overlapSql, c)
                    check.Parameters.Add("@PeriodID", SqlDbType.BigInt).Value = periodID
                    check.Parameters.Add("@PeriodKind", SqlDbType.Int).Value = CInt(periodKind)
                    check.Parameters.Add("@FromDate", SqlDbType.Date).Value = fromDate.Date
                    check.Parameters.Add("@ToDate", SqlDbType.Date).Value = toDate.Date
                    If CInt(check.ExecuteScalar()) <> 0 Then
                        Return SilaFinancialOperationResult.Fail("توجد فترة مالية سنوية أخرى متداخلة مع هذا النطاق.")
                    End If
                End Using
                ' The insert returns the new identity through SCOPE_IDENTITY. The update returns
                ' the incoming @PeriodID whether or not a row matched, so updating a soft-deleted
                ' period reports Ok with its ID but changes nothing. ComparativePeriodID 0 is
                ' stored as NULL through NULLIF.
                Dim sql = If(periodID = 0,
                             "INSERT INTO dbo.TblFinancialStatementPeriod (PeriodName,FromDate,ToDate,PeriodKind,FrameworkCode,DisplayScale,IsFirstOperatingPeriod,ComparativePeriodID,SaveUser,SaveDate,SaveTime,Del) VALUES(@PeriodName,@FromDate,@ToDate,@PeriodKind,@FrameworkCode,@DisplayScale,@IsFirst,NULLIF(@ComparativePeriodID,0),@UserID,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0); SELECT CAST(SCOPE_IDENTITY() AS bigint);",
                             "UPDATE dbo.TblFinancialStatementPeriod SET PeriodName=@PeriodName,FromDate=@FromDate,ToDate=@ToDate,PeriodKind=@PeriodKind,FrameworkCode=@FrameworkCode,DisplayScale=@DisplayScale,IsFirstOperatingPeriod=@IsFirst,ComparativePeriodID=NULLIF(@ComparativePeriodID,0),EditUser=@UserID,EditDate=CAST(GETDATE() AS date),EditTime=CAST(GETDATE() AS time) WHERE PeriodID=@PeriodID AND ISNULL(Del,0)<>1; SELECT @PeriodID;")
                Using cmd As New SqlCommand(sql, c)
                    cmd.Parameters.Add("@PeriodID", SqlDbType.BigInt).Value = periodID
                    cmd.Parameters.Add("@PeriodName", SqlDbType.NVarChar, 100).Value = periodName.Trim()
                    cmd.Parameters.Add("@FromDate", SqlDbType.Date).Value = fromDate.Date
                    cmd.Parameters.Add("@ToDate", SqlDbType.Date).Value = toDate.Date
                    cmd.Parameters.Add("@PeriodKind", SqlDbType.Int).Value = CInt(periodKind)
                    cmd.Parameters.Add("@FrameworkCode", SqlDbType.Int).Value = CInt(profile)
                    ' Precision 18 and scale 3 match the decimal(18,3) DisplayScale column created
                    ' in SchemaSql.
                    cmd.Parameters.Add("@DisplayScale", SqlDbType.Decimal).Value = displayScale
                    cmd.Parameters("@DisplayScale").Precision = 18
                    cmd.Parameters("@DisplayScale").Scale = 3
                    cmd.Parameters.Add("@IsFirst", SqlDbType.Bit).Value = isFirstOperatingPeriod
                    cmd.Parameters.Add("@ComparativePeriodID", SqlDbType.BigInt).Value = comparativePeriodID
                    ' CurrentUserID yields 0 when no user can be resolved, and that 0 is then
                    ' written as the audit user.
                    cmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = CurrentUserID()
                    ' ExecuteScalar returns the first value of the batch's final SELECT, which is
                    ' the ID described above.
                    Return SilaFinancialOperationResult.Ok(Convert.ToInt64(cmd.ExecuteScalar()), "تم حفظ الفترة المالية.")
                End Using
            End Using
        Catch ex As Exception
            ' Database errors come back as the raw exception text, without the prefix that
            ' EnsureSchema adds.
            Return SilaFinancialOperationResult.Fail(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Soft-deletes a period by setting Del=1 and stamping the delete audit columns; the row stays
    ''' in the table, and the readers above skip it through their Del filters. It refuses when any
    ''' issue of the period has StatusCode 1, 2 or 4, a wider set than the 2 and 4 that lock editing
    ''' in SavePeriod. No schema step runs. An unknown ID changes nothing, an already deleted one
    ''' has its audit columns restamped, and both return an empty string.
    ''' </summary>
    Public Shared Function DeletePeriod(ByVal periodID As Long, Optional ByVal connectionString As String = Nothing) As String
        Try
            Using c As New SqlConnection(ResolveConnectionString(connectionString))
                c.Open()
                Using issueCheck As New SqlCommand("SELECT COUNT(1) FROM dbo.TblFinancialStatementIssue WHERE PeriodID=@PeriodID AND StatusCode IN (1,2,4)", c)
                    issueCheck.Parameters.Add("@PeriodID", SqlDbType.BigInt).Value = periodID
                    If CInt(issueCheck.ExecuteScalar()) <> 0 Then Return "لا يمكن حذف فترة لها إصدار معد أو معتمد."
                End Using
                Using cmd As New SqlCommand("UPDATE dbo.TblFinancialStatementPeriod SET Del=1,DeleteUser=@UserID,DeleteDate=CAST(GETDATE() AS date),DeleteTime=CAST(GETDATE() AS time) WHERE PeriodID=@PeriodID", c)
                    cmd.Parameters.Add("@PeriodID", SqlDbType.BigInt).Value = periodID
                    cmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = CurrentUserID()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns every TblTree account joined to its live mapping, then fills added Effective columns
    ''' with the mapping each account actually uses. An account with none of the five codes set
    ''' takes all codes and the confirmation flag, as one unit, from its nearest ancestor that has
    ''' any. MappingSourceTreeID names that ancestor, or is 0 when none exists. Deleted mappings are
    ''' filtered in the join condition, so their accounts still appear, with NULL codes.
    ''' </summary>
    Public Shared Function LoadAccountSetup(Optional ByVal connectionString As String = Nothing) As DataTable
        Dim ensureMessage = EnsureSchema(connectionString)
        If ensureMessage <> "" Then Throw New Exception(ensureMessage)
        Dim table = ExecuteTable(ResolveConnectionString(connectionString),
                                 "SELECT t.TreeID,ISNULL(t.TreeParentID,0) TreeParentID,ISNULL(t.TreeNum,N'') TreeNum,ISNULL(t.TreeNumDoted,N'') TreeNumDoted,ISNULL(t.TreeName,N'') TreeName,ISNULL(t.TreeType,N'') TreeType,ISNULL(t.TreeLevel,0) TreeLevel," &
                                 "m.PositionCode,m.PerformanceCode,m.OciCode,m.EquityComponentCode,m.NoteCode,ISNULL(m.LineCaption,N'') LineCaption,ISNULL(m.DisplayOrder,0) DisplayOrder,ISNULL(m.IsConfirmed,0) IsConfirmed " &
                                 "FROM dbo.TblTree t LEFT JOIN dbo.TblFinancialStatementAccountMap m ON t.TreeID=m.TreeID AND ISNULL(m.Del,0)<>1 " &
                                 "ORDER BY t.TreeNumDoted,t.TreeNum,t.TreeID")
        table.Columns.Add("EffectivePositionCode", GetType(String))
        table.Columns.Add("EffectivePerformanceCode", GetType(String))
        table.Columns.Add("EffectiveOciCode", GetType(String))
        table.Columns.Add("EffectiveEquityComponentCode", GetType(String))
        table.Columns.Add("EffectiveNoteCode", GetType(String))
        table.Columns.Add("EffectiveConfirmed", GetType(Boolean))
        table.Columns.Add("MappingSourceTreeID", GetType(Long))

        ' Indexes the rows by TreeID for the upward walk. ToDictionary throws if two rows share a
        ' TreeID, which aborts the whole load.
        Dim rowsByTreeID = table.AsEnumerable().ToDictionary(Function(row) Convert.ToInt64(row("TreeID")))
        ' Example: account 1131 has no codes, and its parent 113 has PositionCode
        ' TRADE_RECEIVABLES and NoteCode 05. The walk moves from 1131 to 113, copies those values
        ' into 1131's Effective columns and sets MappingSourceTreeID to 113's TreeID. A row that
        ' is mapped itself resolves on the first step.
        For Each row As DataRow In table.Rows
            Dim cursor As DataRow = row
            Dim visited As New HashSet(Of Long)()
            Dim sourceTreeID As Long = 0
            While cursor IsNot Nothing
                Dim treeID = Convert.ToInt64(cursor("TreeID"))
                ' The visited set ends the walk if parent links form a cycle, leaving the row
                ' unmapped instead of looping forever.
                If Not visited.Add(treeID) Then Exit While
                ' Once any one code is set on a row, all five are taken from that row. Codes are
                ' never merged across ancestors, so a row with only a NoteCode gets empty position
                ' and performance codes even when its parent has them.
                If HasAnyMapping(cursor) Then
                    sourceTreeID = treeID
                    row("EffectivePositionCode") = SafeText(cursor("PositionCode"))
                    row("EffectivePerformanceCode") = SafeText(cursor("PerformanceCode"))
                    row("EffectiveOciCode") = SafeText(cursor("OciCode"))
                    row("EffectiveEquityComponentCode") = SafeText(cursor("EquityComponentCode"))
                    row("EffectiveNoteCode") = SafeText(cursor("NoteCode"))
                    row("EffectiveConfirmed") = SafeBoolean(cursor("IsConfirmed"))
                    Exit While
                End If
                Dim parentID = Convert.ToInt64(cursor("TreeParentID"))
                ' The walk also stops at a root (parent 0) or at a parent ID missing from the
                ' table. The Effective columns then stay DBNull and the source stays 0.
                If parentID = 0 OrElse Not rowsByTreeID.ContainsKey(parentID) Then Exit While
                cursor = rowsByTreeID(parentID)
            End While
            row("MappingSourceTreeID") = sourceTreeID
        Next
        Return table
    End Function

    ''' <summary>
    ''' Upserts the mapping of one account, keyed by TreeID. The existence test ignores Del, so
    ''' saving over a cleared mapping updates that row and sets Del back to 0 instead of inserting a
    ''' second row, which the TreeID primary key would reject anyway. Blank arguments are stored as
    ''' NULL, so saving with every code blank leaves a live row that HasAnyMapping treats as
    ''' unmapped and that LoadAccountSetup resolves from ancestors.
    ''' </summary>
    Public Shared Function SaveAccountMapping(ByVal treeID As Long, ByVal positionCode As String, ByVal performanceCode As String,
                                              ByVal ociCode As String, ByVal equityComponentCode As String, ByVal noteCode As String,
                                              ByVal lineCaption As String, ByVal displayOrder As Integer, ByVal isConfirmed As Boolean,
                                              Optional ByVal connectionString As String = Nothing) As String
        ' TreeID 0 is rejected before the schema step or any other database work.
        If treeID = 0 Then Return "لم يتم تحديد الحساب."
        Dim ensureMessage = EnsureSchema(connectionString)
        If ensureMessage <> "" Then Return ensureMessage
        Try
            Using c As New SqlConnection(ResolveConnectionString(connectionString))
                c.Open()
                Dim sql = "IF EXISTS(SELECT 1 FROM dbo.TblFinancialStatementAccountMap WHERE TreeID=@TreeID) " &
                          "UPDATE dbo.TblFinancialStatementAccountMap SET PositionCode=@PositionCode,PerformanceCode=@PerformanceCode,OciCode=@OciCode,EquityComponentCode=@EquityComponentCode,NoteCode=@NoteCode,LineCaption=@LineCaption,DisplayOrder=@DisplayOrder,IsConfirmed=@IsConfirmed,EditUser=@UserID,EditDate=CAST(GETDATE() AS date),EditTime=CAST(GETDATE() AS time),Del=0 WHERE TreeID=@TreeID " &
                          "ELSE INSERT INTO dbo.TblFinancialStatementAccountMap (TreeID,PositionCode,PerformanceCode,OciCode,EquityComponentCode,NoteCode,LineCaption,DisplayOrder,IsConfirmed,SaveUser,SaveDate,SaveTime,Del) VALUES (@TreeID,@PositionCode,@PerformanceCode,@OciCode,@EquityComponentCode,@NoteCode,@LineCaption,@DisplayOrder,@IsConfirmed,@UserID,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0)"
                Using cmd As New SqlCommand(sql, c)
                    cmd.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
                    AddNullableText(cmd, "@PositionCode", 50, positionCode)
                    AddNullableText(cmd, "@PerformanceCode", 50, performanceCode)
                    AddNullableText(cmd, "@OciCode", 50, ociCode)
                    AddNullableText(cmd, "@EquityComponentCode", 50, equityComponentCode)
                    AddNullableText(cmd, "@NoteCode", 30, noteCode)
                    AddNullableText(cmd, "@LineCaption", 200, lineCaption)
                    cmd.Parameters.Add("@DisplayOrder", SqlDbType.Int).Value = displayOrder
                    cmd.Parameters.Add("@IsConfirmed", SqlDbType.Bit).Value = isConfirmed
                    cmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = CurrentUserID()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Soft-deletes the mapping, so LoadAccountSetup falls back to inheritance for this account.
    ''' SeedSuggestedAccountMappings skips any TreeID that has a row, deleted or not, so a cleared
    ''' suggestion is not seeded again on the next EnsureSchema call. With no row for the TreeID,
    ''' nothing is updated and the result is still an empty string.
    ''' </summary>
    Public Shared Function ClearAccountMapping(ByVal treeID As Long, Optional ByVal connectionString As String = Nothing) As String
        Try
            Using c As New SqlConnection(ResolveConnectionString(connectionString))
                c.Open()
                Using cmd As New SqlCommand("UPDATE dbo.TblFinancialStatementAccountMap SET Del=1,DeleteUser=@UserID,DeleteDate=CAST(GETDATE() AS date),DeleteTime=CAST(GETDATE() AS time) WHERE TreeID=@TreeID", c)
                    cmd.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
                    cmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = CurrentUserID()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Calls EnsureSchema before LoadPeriodNotesCore and throws any schema message it returns.
    ''' </summary>
    Public Shared Function LoadPeriodNotes(ByVal periodID As Long, ByVal profile As SilaFinancialReportingProfile,
                                           Optional ByVal connectionString As String = Nothing) As DataTable
        Dim ensureMessage = EnsureSchema(connectionString)
        If ensureMessage <> "" Then Throw New Exception(ensureMessage)
        Return LoadPeriodNotesCore(periodID, profile, connectionString)
    End Function

    ''' <summary>
    ''' Skips the schema step. An empty or Nothing connection string still works, because
    ''' ResolveConnectionString then falls back to the application connection.
    ''' </summary>
    Friend Shared Function LoadPeriodNotesReadOnly(ByVal periodID As Long, ByVal profile As SilaFinancialReportingProfile,
                                                   ByVal connectionString As String) As DataTable
        Return LoadPeriodNotesCore(periodID, profile, connectionString)
    End Function

    ''' <summary>
    ''' Lists the profile's note templates ordered by DisplayOrder and then NoteCode, each joined to
    ''' the period's own live note. NoteText falls back to DefaultText only when no live period note
    ''' exists or its text is NULL. SavePeriodNote writes an empty string for Nothing, so after a
    ''' note is saved empty the default no longer shows. Period notes whose code has no template for
    ''' this profile never appear.
    ''' </summary>
    Private Shared Function LoadPeriodNotesCore(ByVal periodID As Long, ByVal profile As SilaFinancialReportingProfile,
                                                ByVal connectionString As String) As DataTable
        Return ExecuteTable(ResolveConnectionString(connectionString),
                            "SELECT t.NoteCode,t.NoteTitle,t.DefaultText,ISNULL(t.IsRequired,0) IsRequired,ISNULL(t.IsConditional,0) IsConditional,ISNULL(t.DisplayOrder,0) DisplayOrder," &
                            "ISNULL(n.NoteText,t.DefaultText) NoteText,ISNULL(n.IsCompleted,0) IsCompleted,ISNULL(n.IsNotApplicable,0) IsNotApplicable,ISNULL(n.NotApplicableReason,N'') NotApplicableReason " &
                            "FROM dbo.TblFinancialStatementNoteTemplate t LEFT JOIN dbo.TblFinancialStatementPeriodNote n ON n.PeriodID=@PeriodID AND n.NoteCode=t.NoteCode AND ISNULL(n.Del,0)<>1 " &
                            "WHERE t.ProfileCode=@ProfileCode AND ISNULL(t.Del,0)<>1 ORDER BY t.DisplayOrder,t.NoteCode",
                            New SqlParameter("@PeriodID", SqlDbType.BigInt) With {.Value = periodID},
                            New SqlParameter("@ProfileCode", SqlDbType.Int) With {.Value = CInt(profile)})
    End Function

    ''' <summary>
    ''' Upserts one note of a period, keyed by PeriodID and trimmed NoteCode, and revives a
    ''' soft-deleted row instead of inserting. All checks run before any database work: the period
    ''' must already have an ID, a code must be given, and a reason is required whenever the note is
    ''' marked not applicable. The code is not checked against the templates, and no schema step
    ''' runs.
    ''' </summary>
    Public Shared Function SavePeriodNote(ByVal periodID As Long, ByVal noteCode As String, ByVal noteText As String,
                                          ByVal isCompleted As Boolean, ByVal isNotApplicable As Boolean,
                                          ByVal notApplicableReason As String, Optional ByVal connectionString As String = Nothing) As String
        If periodID = 0 Then Return "احفظ الفترة المالية أولاً."
        If String.IsNullOrWhiteSpace(noteCode) Then Return "لم يتم تحديد الإيضاح."
        If isNotApplicable AndAlso String.IsNullOrWhiteSpace(notApplicableReason) Then Return "أدخل سبب عدم انطباق الإيضاح."
        Try
            Using c As New SqlConnection(ResolveConnectionString(connectionString))
                c.Open()
                Dim sql = "IF EXISTS(SELECT 1 FROM dbo.TblFinancialStatementPeriodNote WHERE PeriodID=@PeriodID AND NoteCode=@NoteCode) " &
                          "UPDATE dbo.TblFinancialStatementPeriodNote SET NoteText=@NoteText,IsCompleted=@IsCompleted,IsNotApplicable=@IsNotApplicable,NotApplicableReason=@Reason,EditUser=@UserID,EditDate=CAST(GETDATE() AS date),EditTime=CAST(GETDATE() AS time),Del=0 WHERE PeriodID=@PeriodID AND NoteCode=@NoteCode " &
                          "ELSE INSERT INTO dbo.TblFinancialStatementPeriodNote (PeriodID,NoteCode,NoteText,IsCompleted,IsNotApplicable,NotApplicableReason,SaveUser,SaveDate,SaveTime,Del) VALUES (@PeriodID,@NoteCode,@NoteText,@IsCompleted,@IsNotApplicable,@Reason,@UserID,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0)"
                Using cmd As New SqlCommand(sql, c)
                    cmd.Parameters.Add("@PeriodID", SqlDbType.BigInt).Value = periodID
                    ' Trimming makes ' 04 ' and '04' address the same row under the unique
                    ' (PeriodID,NoteCode) index.
                    cmd.Parameters.Add("@NoteCode", SqlDbType.NVarChar, 30).Value = noteCode.Trim()
                    ' Size -1 sends nvarchar(max), matching the NoteText column.
                    cmd.Parameters.Add("@NoteText", SqlDbType.NVarChar, -1).Value = If(noteText, "")
                    cmd.Parameters.Add("@IsCompleted", SqlDbType.Bit).Value = isCompleted
                    cmd.Parameters.Add("@IsNotApplicable", SqlDbType.Bit).Value = isNotApplicable
                    ' A reason is stored even when the note is applicable. Nothing becomes an
                    ' empty string rather than NULL.
                    cmd.Parameters.Add("@Reason", SqlDbType.NVarChar, 500).Value = If(notApplicableReason, "")
                    cmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = CurrentUserID()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Reports whether the current user holds one of the listed permission flags. User ID 0 is
    ''' granted every flag. A non-zero value in the cached user row grants at once; otherwise the
    ''' database is asked whether the user's group has BarSecurity=1 or the flag set to 1. Any
    ''' exception, including a missing column, a DBNull cached value or an unavailable connection,
    ''' returns False.
    ''' </summary>
    Public Shared Function HasPermission(ByVal permissionColumn As String, Optional ByVal connectionString As String = Nothing) As Boolean
        If CurrentUserID() = 0 Then Return True
        ' Only names in this list are ever concatenated into the SQL text below. The match ignores
        ' case, and any other name returns False without database work.
        If Not {"AllowPrepareFinancialStatements", "AllowApproveFinancialStatements", "AllowFiscalYearRollover", "AllowSameDatabaseClose", "AllowFiscalYearZeroOnly", "AllowReopenFiscalYear", "AllowPostPriorYearAdjustment"}.Contains(permissionColumn, StringComparer.OrdinalIgnoreCase) Then Return False
        Try
            ' A zero or an absent column in the cached row does not deny the permission. The
            ' database query still runs, because BarSecurity can grant what the cached flag does
            ' not.
            If TelvaBexModule.UserDr IsNot Nothing AndAlso TelvaBexModule.UserDr.Table.Columns.Contains(permissionColumn) Then
                If Convert.ToDecimal(TelvaBexModule.UserDr(permissionColumn)) <> 0 Then Return True
            End If
            Using c As New SqlConnection(ResolveConnectionString(connectionString))
                c.Open()
                Dim sql = "SELECT TOP(1) CASE WHEN ISNULL(s.BarSecurity,0)=1 OR ISNULL(s." & permissionColumn & ",0)=1 THEN 1 ELSE 0 END " &
                          "FROM dbo.TblUser u INNER JOIN dbo.TblSecurity s ON u.GroupNo=s.GroupNo WHERE u.UserNo=@UserID"
                Using cmd As New SqlCommand(sql, c)
                    cmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = CurrentUserID()
                    ' TOP(1) takes one row when several match. When no user row matches,
                    ' ExecuteScalar returns Nothing, Convert.ToInt32 turns that into 0, and the
                    ' answer is False.
                    Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Chooses the connection string for every call in this class. An active captured read session
    ''' decides first. Otherwise a non-blank argument is used after trimming, and a blank or Nothing
    ''' argument falls back to OBJ.SQLconn. Missing or empty fallbacks throw; inside a caller's Try
    ''' that becomes a returned message, and elsewhere it propagates.
    ''' </summary>
    Public Shared Function ResolveConnectionString(ByVal connectionString As String) As String
        If SilaCapturedFinancialRead.IsActive Then
            Return SilaCapturedFinancialRead.ResolveSource(connectionString)
        End If
        Dim cn = (If(connectionString, "")).Trim()
        If cn <> "" Then Return cn
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Throw New Exception("اتصال قاعدة البيانات غير متاح.")
        cn = (If(OBJ.SQLconn.ConnectionString, "")).Trim()
        If cn = "" Then Throw New Exception("نص اتصال قاعدة البيانات فارغ.")
        Return cn
    End Function

    ''' <summary>
    ''' Seeds the statement line layout for each profile code from 1 to 4. The columns of each row
    ''' below are statement code, line code, parent line code, caption, note code, row kind and sort
    ''' order. A line is inserted only when no row with the same profile, statement and line code
    ''' exists, whatever its Del value, so edited or soft-deleted lines stay as they are. Blank
    ''' parent and note codes become NULL.
    ''' </summary>
    Private Shared Sub SeedStatementLines(ByVal connection As SqlConnection)
        ' POSITION details name their header in the parent column, while PERFORMANCE lines have no
        ' parent. Several details share a note: the five equity lines all use 17, the investing
        ' and finance pairs use 24 and 25, and the three OCI details use 28.
        Dim rows As Object(,) = {
            {"POSITION", "CURRENT_ASSETS", "", "الأصول المتداولة", "", "Header", 100},
            {"POSITION", "CASH_EQUIVALENTS", "CURRENT_ASSETS", "النقد وما في حكمه", "04", "Detail", 110},
            {"POSITION", "TRADE_RECEIVABLES", "CURRENT_ASSETS", "الذمم المدينة التجارية", "05", "Detail", 120},
            {"POSITION", "INVENTORY", "CURRENT_ASSETS", "المخزون", "06", "Detail", 130},
            {"POSITION", "OTHER_CURRENT_ASSET", "CURRENT_ASSETS", "أصول متداولة أخرى", "07", "Detail", 140},
            {"POSITION", "CURRENT_ASSETS_TOTAL", "", "إجمالي الأصول المتداولة", "", "Subtotal", 190},
            {"POSITION", "NONCURRENT_ASSETS", "", "الأصول غير المتداولة", "", "Header", 200},
            {"POSITION", "PPE", "NONCURRENT_ASSETS", "الممتلكات والآلات والمعدات", "08", "Detail", 210},
            {"POSITION", "INTANGIBLE_ASSET", "NONCURRENT_ASSETS", "الأصول غير الملموسة", "09", "Detail", 220},
            {"POSITION", "LONG_TERM_INVESTMENT", "NONCURRENT_ASSETS", "الاستثمارات طويلة الأجل", "10", "Detail", 230},
            {"POSITION", "OTHER_NONCURRENT_ASSET", "NONCURRENT_ASSETS", "أصول غير متداولة أخرى", "11", "Detail", 240},
            {"POSITION", "NONCURRENT_ASSETS_TOTAL", "", "إجمالي الأصول غير المتداولة", "", "Subtotal", 290},
            {"POSITION", "ASSETS_TOTAL", "", "إجمالي الأصول", "", "Total", 300},
            {"POSITION", "CURRENT_LIABILITIES", "", "الالتزامات المتداولة", "", "Header", 400},
            {"POSITION", "TRADE_PAYABLES", "CURRENT_LIABILITIES", "الذمم الدائنة التجارية", "12", "Detail", 410},
            {"POSITION", "SHORT_TERM_BORROWING", "CURRENT_LIABILITIES", "قروض والتزامات تمويلية قصيرة الأجل", "13", "Detail", 420},
            {"POSITION", "OTHER_CURRENT_LIABILITY", "CURRENT_LIABILITIES", "التزامات متداولة أخرى", "14", "Detail", 430},
            {"POSITION", "CURRENT_LIABILITIES_TOTAL", "", "إجمالي الالتزامات المتداولة", "", "Subtotal", 490},
            {"POSITION", "NONCURRENT_LIABILITIES", "", "الالتزامات غير المتداولة", "", "Header", 500},
            {"POSITION", "LONG_TERM_BORROWING", "NONCURRENT_LIABILITIES", "قروض والتزامات تمويلية طويلة الأجل", "15", "Detail", 510},
            {"POSITION", "OTHER_NONCURRENT_LIABILITY", "NONCURRENT_LIABILITIES", "التزامات غير متداولة أخرى", "16", "Detail", 520},
            {"POSITION", "NONCURRENT_LIABILITIES_TOTAL", "", "إجمالي الالتزامات غير المتداولة", "", "Subtotal", 590},
            {"POSITION", "LIABILITIES_TOTAL", "", "إجمالي الالتزامات", "", "Total", 600},
            {"POSITION", "EQUITY", "", "حقوق الملكية", "", "Header", 700},
            {"POSITION", "EQUITY_CAPITAL", "EQUITY", "رأس المال", "17", "Detail", 710},
            {"POSITION", "EQUITY_RESERVES", "EQUITY", "الاحتياطيات", "17", "Detail", 720},
            {"POSITION", "EQUITY_RETAINED", "EQUITY", "الأرباح المحتجزة والمرحلة", "17", "Detail", 730},
            {"POSITION", "EQUITY_PARTNERS", "EQUITY", "حسابات الشركاء", "17", "Detail", 740},
            {"POSITION", "EQUITY_OTHER", "EQUITY", "مكونات حقوق ملكية أخرى", "17", "Detail", 750},
            {"POSITION", "EQUITY_TOTAL", "", "إجمالي حقوق الملكية", "", "Total", 790},
            {"POSITION", "LIABILITIES_EQUITY_TOTAL", "", "إجمالي الالتزامات وحقوق الملكية", "", "GrandTotal", 800},
            {"PERFORMANCE", "REVENUE", "", "الإيرادات", "18", "Detail", 100},
            {"PERFORMANCE", "COST_OF_SALES", "", "تكلفة المبيعات", "19", "Detail", 110},
            {"PERFORMANCE", "GROSS_PROFIT", "", "مجمل الربح", "", "Subtotal", 120},
            {"PERFORMANCE", "OTHER_OPERATING_INCOME", "", "إيرادات تشغيلية أخرى", "20", "Detail", 130},
            {"PERFORMANCE", "DISTRIBUTION_EXPENSE", "", "مصروفات البيع والتوزيع", "21", "Detail", 140},
            {"PERFORMANCE", "ADMIN_EXPENSE", "", "المصروفات الإدارية والعمومية", "22", "Detail", 150},
            {"PERFORMANCE", "OTHER_OPERATING_EXPENSE", "", "مصروفات تشغيلية أخرى", "23", "Detail", 160},
            {"PERFORMANCE", "OPERATING_PROFIT", "", "الربح التشغيلي", "", "Subtotal", 190},
            {"PERFORMANCE", "INVESTING_INCOME", "", "إيرادات استثمارية", "24", "Detail", 210},
            {"PERFORMANCE", "INVESTING_EXPENSE", "", "مصروفات استثمارية", "24", "Detail", 220},
            {"PERFORMANCE", "FINANCE_INCOME", "", "إيرادات التمويل", "25", "Detail", 230},
            {"PERFORMANCE", "FINANCE_COST", "", "تكاليف التمويل", "25", "Detail", 240},
            {"PERFORMANCE", "PROFIT_BEFORE_TAX", "", "الربح قبل الضريبة", "", "Subtotal", 260},
            {"PERFORMANCE", "INCOME_TAX", "", "مصروف ضريبة الدخل", "26", "Detail", 270},
            {"PERFORMANCE", "PROFIT_CONTINUING", "", "ربح العمليات المستمرة", "", "Subtotal", 280},
            {"PERFORMANCE", "DISCONTINUED", "", "نتيجة العمليات المتوقفة", "27", "Detail", 290},
            {"PERFORMANCE", "PROFIT", "", "ربح الفترة", "", "Total", 300},
            {"PERFORMANCE", "OCI_REVALUATION", "", "فائض إعادة التقييم ضمن الدخل الشامل الآخر", "28", "Detail", 410},
            {"PERFORMANCE", "OCI_FX", "", "فروق ترجمة العملات ضمن الدخل الشامل الآخر", "28", "Detail", 420},
            {"PERFORMANCE", "OCI_OTHER", "", "بنود دخل شامل آخر", "28", "Detail", 430},
            {"PERFORMANCE", "OCI_TOTAL", "", "إجمالي الدخل الشامل الآخر", "", "Subtotal", 490},
            {"PERFORMANCE", "COMPREHENSIVE_TOTAL", "", "إجمالي الدخل الشامل", "", "GrandTotal", 500}
        }

        ' Each row becomes its own guarded INSERT per profile, so a run issues four commands per
        ' row, all on the connection opened by EnsureSchema.
        For profileCode As Integer = 1 To 4
            For i As Integer = 0 To rows.GetLength(0) - 1
                Dim sql = "IF NOT EXISTS(SELECT 1 FROM dbo.TblFinancialStatementLine WHERE ProfileCode=@ProfileCode AND StatementCode=@StatementCode AND LineCode=@LineCode) " &
                          "INSERT INTO dbo.TblFinancialStatementLine (ProfileCode,StatementCode,LineCode,ParentLineCode,CaptionAr,NoteCode,RowKind,SortOrder,IsVisible,SaveDate,Del) VALUES(@ProfileCode,@StatementCode,@LineCode,@ParentLineCode,@CaptionAr,@NoteCode,@RowKind,@SortOrder,1,CAST(GETDATE() AS date),0)"
                Using cmd As New SqlCommand(sql, connection)
                    cmd.Parameters.Add("@ProfileCode", SqlDbType.Int).Value = profileCode
                    cmd.Parameters.Add("@StatementCode", SqlDbType.VarChar, 30).Value = rows(i, 0).ToString()
                    cmd.Parameters.Add("@LineCode", SqlDbType.VarChar, 50).Value = rows(i, 1).ToString()
                    AddNullableText(cmd, "@ParentLineCode", 50, rows(i, 2).ToString())
                    cmd.Parameters.Add("@CaptionAr", SqlDbType.NVarChar, 200).Value = rows(i, 3).ToString()
                    AddNullableText(cmd, "@NoteCode", 30, rows(i, 4).ToString())
                    cmd.Parameters.Add("@RowKind", SqlDbType.VarChar, 20).Value = rows(i, 5).ToString()
                    cmd.Parameters.Add("@SortOrder", SqlDbType.Int).Value = Convert.ToInt32(rows(i, 6))
                    cmd.ExecuteNonQuery()
                End Using
            Next
        Next
        ' Runs on every call and only for profile code 4. OPERATING_PROFIT is reset to the caption
        ' it was seeded with, and PROFIT_BEFORE_TAX gets a caption different from its seeded one.
        ' Any manual edit to these two captions in profile 4 is therefore overwritten each time
        ' EnsureSchema runs.
        Using normalizeCaptions As New SqlCommand("UPDATE dbo.TblFinancialStatementLine SET CaptionAr=N'الربح التشغيلي' WHERE ProfileCode=4 AND LineCode='OPERATING_PROFIT'; UPDATE dbo.TblFinancialStatementLine SET CaptionAr=N'الربح قبل التمويل وضريبة الدخل' WHERE ProfileCode=4 AND LineCode='PROFIT_BEFORE_TAX';", connection)
            normalizeCaptions.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Seeds note templates for profile codes 1 to 4 from the rows below: code, title, default
    ''' text, required flag, conditional flag and display order. Only codes missing for that profile
    ''' are inserted. Every row is either required or conditional, never both. The codes are the
    ''' same NoteCode values used by the seeded lines and suggested mappings; for example, the
    ''' TRADE_RECEIVABLES line and account number 113 both carry note 05.
    ''' </summary>
    Private Shared Sub SeedNoteTemplates(ByVal connection As SqlConnection)
        Dim notes As Object(,) = {
            {"01", "معلومات المنشأة وأساس الإعداد", "تُعد هذه القوائم على أساس الاستمرارية وبالقيمة الأساسية المسجلة في دفاتر المنشأة.", True, False, 10},
            {"02", "السياسات المحاسبية المهمة", "تُستكمل السياسات المحاسبية المطبقة فعلياً بواسطة مسؤول الحسابات.", True, False, 20},
            {"03", "الأحكام والتقديرات المحاسبية", "تُذكر الأحكام والتقديرات الجوهرية أو يُوضح عدم وجودها.", True, False, 30},
            {"04", "النقد وما في حكمه", "", True, False, 40},
            {"05", "الذمم المدينة", "", False, True, 50},
            {"06", "المخزون", "", False, True, 60},
            {"07", "أصول متداولة أخرى", "", False, True, 70},
            {"08", "الممتلكات والآلات والمعدات", "", False, True, 80},
            {"09", "الأصول غير الملموسة", "", False, True, 90},
            {"10", "الاستثمارات", "", False, True, 100},
            {"11", "أصول غير متداولة أخرى", "", False, True, 110},
            {"12", "الذمم الدائنة", "", False, True, 120},
            {"13", "القروض قصيرة الأجل", "", False, True, 130},
            {"14", "التزامات متداولة أخرى", "", False, True, 140},
            {"15", "القروض طويلة الأجل", "", False, True, 150},
            {"16", "التزامات غير متداولة أخرى", "", False, True, 160},
            {"17", "حقوق الملكية", "", True, False, 170},
            {"18", "الإيرادات", "", True, False, 180},
            {"19", "تكلفة المبيعات", "", False, True, 190},
            {"20", "إيرادات تشغيلية أخرى", "", False, True, 200},
            {"21", "مصروفات البيع والتوزيع", "", False, True, 210},
            {"22", "المصروفات الإدارية والعمومية", "", False, True, 220},
            {"23", "مصروفات تشغيلية أخرى", "", False, True, 230},
            {"24", "الاستثمار", "", False, True, 240},
            {"25", "التمويل", "", False, True, 250},
            {"26", "ضريبة الدخل", "", False, True, 260},
            {"27", "العمليات المتوقفة", "", False, True, 270},
            {"28", "الدخل الشامل الآخر", "", False, True, 280},
            {"29", "الأطراف ذات العلاقة", "", False, True, 290},
            {"30", "الالتزامات المحتملة والتعهدات", "", False, True, 300},
            {"31", "الأحداث اللاحقة لتاريخ التقرير", "", True, False, 310},
            {"32", "اعتماد القوائم المالية", "", True, False, 320},
            {"34", "تصحيح خطأ فترة سابقة وإعادة عرض المقارنة", "يستكمل مسؤول الحسابات طبيعة خطأ الفترة السابقة وقيمة التصحيح وأثره في المقارنة والأرصدة الافتتاحية.", False, True, 340}
        }
        ' Display order is ten times the note number for every row, for example 04 gives 40 and 34
        ' gives 340, so sorting by DisplayOrder follows the code order.
        For profileCode As Integer = 1 To 4
            For i As Integer = 0 To notes.GetLength(0) - 1
                Dim sql = "IF NOT EXISTS(SELECT 1 FROM dbo.TblFinancialStatementNoteTemplate WHERE ProfileCode=@ProfileCode AND NoteCode=@NoteCode) " &
                          "INSERT INTO dbo.TblFinancialStatementNoteTemplate (ProfileCode,NoteCode,NoteTitle,DefaultText,IsRequired,IsConditional,DisplayOrder,SaveDate,Del) VALUES(@ProfileCode,@NoteCode,@NoteTitle,@DefaultText,@IsRequired,@IsConditional,@DisplayOrder,CAST(GETDATE() AS date),0)"
                Using cmd As New SqlCommand(sql, connection)
                    cmd.Parameters.Add("@ProfileCode", SqlDbType.Int).Value = profileCode
                    cmd.Parameters.Add("@NoteCode", SqlDbType.NVarChar, 30).Value = notes(i, 0).ToString()
                    cmd.Parameters.Add("@NoteTitle", SqlDbType.NVarChar, 200).Value = notes(i, 1).ToString()
                    cmd.Parameters.Add("@DefaultText", SqlDbType.NVarChar, -1).Value = notes(i, 2).ToString()
                    cmd.Parameters.Add("@IsRequired", SqlDbType.Bit).Value = Convert.ToBoolean(notes(i, 3))
                    cmd.Parameters.Add("@IsConditional", SqlDbType.Bit).Value = Convert.ToBoolean(notes(i, 4))
                    cmd.Parameters.Add("@DisplayOrder", SqlDbType.Int).Value = Convert.ToInt32(notes(i, 5))
                    cmd.ExecuteNonQuery()
                End Using
            Next
        Next
        ' Note 33 is added only for profile codes 2 and 4. It is a conditional, non-required note
        ' with display order 330, which places it between note 32 (320) and note 34 (340) when
        ' LoadPeriodNotesCore sorts the list.
        For Each profileCode In New Integer() {2, 4}
            Using cmd As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblFinancialStatementNoteTemplate WHERE ProfileCode=@ProfileCode AND NoteCode=N'33') INSERT INTO dbo.TblFinancialStatementNoteTemplate (ProfileCode,NoteCode,NoteTitle,DefaultText,IsRequired,IsConditional,DisplayOrder,SaveDate,Del) VALUES(@ProfileCode,N'33',N'التطبيق المبكر للإطار المحاسبي الجديد',N'اختارت المنشأة التطبيق المبكر للإطار المحاسبي الجديد على هذه القوائم المالية.',0,1,330,CAST(GETDATE() AS date),0)", connection)
                cmd.Parameters.Add("@ProfileCode", SqlDbType.Int).Value = profileCode
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Proposes a first mapping for accounts whose number, with hyphens removed, equals one of the
    ''' codes below. Failing that, the account name is checked for fixed substrings that lead to a
    ''' borrowing, intangible-asset or investment position. Suggestions go in unconfirmed, with the
    ''' account name as caption, and only for accounts with no mapping row at all, so confirmed,
    ''' edited or cleared mappings are never replaced.
    ''' </summary>
    Private Shared Sub SeedSuggestedAccountMappings(ByVal connection As SqlConnection)
        Dim accounts As New DataTable()
        ' Reads on the open EnsureSchema connection; SqlDataAdapter.Fill leaves an already open
        ' connection open for the commands that follow.
        Using adapter As New SqlDataAdapter("SELECT TreeID,ISNULL(TreeNum,N'') TreeNum,ISNULL(TreeName,N'') TreeName FROM dbo.TblTree ORDER BY TreeID", connection)
            adapter.Fill(accounts)
        End Using
        For Each row As DataRow In accounts.Rows
            Dim treeID = Convert.ToInt64(row("TreeID"))
            ' Matching is on the whole number: '1-1-3' becomes '113' and maps to
            ' TRADE_RECEIVABLES, while '1131' matches no case and can only be mapped by the name
            ' checks. Otherwise such an account inherits its parent's mapping in LoadAccountSetup.
            Dim number = SafeText(row("TreeNum")).Replace("-", "")
            Dim name = SafeText(row("TreeName"))
            Dim position As String = Nothing
            Dim performance As String = Nothing
            Dim equity As String = Nothing
            Dim note As String = Nothing
            Select Case number
                Case "11" : position = "OTHER_CURRENT_ASSET"
                Case "111", "112" : position = "CASH_EQUIVALENTS" : note = "04"
                Case "113" : position = "TRADE_RECEIVABLES" : note = "05"
                Case "114" : position = "INVENTORY" : note = "06"
                Case "12" : position = "PPE" : note = "08"
                ' Equity numbers also set an EquityComponentCode. The group codes 11, 22 and 31
                ' receive a line code but no note.
                Case "21" : position = "EQUITY_OTHER" : equity = "OTHER" : note = "17"
                Case "211" : position = "EQUITY_CAPITAL" : equity = "CAPITAL" : note = "17"
                Case "212" : position = "EQUITY_RETAINED" : equity = "RETAINED" : note = "17"
                Case "213" : position = "EQUITY_PARTNERS" : equity = "PARTNERS" : note = "17"
                Case "214" : position = "EQUITY_RESERVES" : equity = "RESERVES" : note = "17"
                Case "22" : position = "OTHER_CURRENT_LIABILITY"
                Case "221" : position = "TRADE_PAYABLES" : note = "12"
                Case "31" : performance = "OTHER_OPERATING_EXPENSE"
                Case "311" : performance = "ADMIN_EXPENSE" : note = "22"
                Case "312" : performance = "DISTRIBUTION_EXPENSE" : note = "21"
                Case "313" : performance = "COST_OF_SALES" : note = "19"
                Case "32" : performance = "COST_OF_SALES" : note = "19"
                Case "41" : performance = "REVENUE" : note = "18"
                Case "42" : performance = "OTHER_OPERATING_INCOME" : note = "20"
                Case "43" : performance = "FINANCE_INCOME" : note = "25"
            End Select
            ' The name checks run only when the number matched nothing, and in this order, so a
            ' name that contains both the loan text and the investment text becomes a borrowing.
            ' The loan branch picks the long-term line when the name also contains the long-term
            ' text and short-term otherwise, with note 15 or 13 to match.
            If position Is Nothing AndAlso performance Is Nothing Then
                If name.Contains("قرض") Then
                    position = If(name.Contains("طويل"), "LONG_TERM_BORROWING", "SHORT_TERM_BORROWING")
                    note = If(position = "LONG_TERM_BORROWING", "15", "13")
                ElseIf name.Contains("أصل غير ملموس") OrElse name.Contains("أصول غير ملموسة") Then
                    position = "INTANGIBLE_ASSET" : note = "09"
                ElseIf name.Contains("استثمار") Then
                    position = "LONG_TERM_INVESTMENT" : note = "10"
                End If
            End If
            ' Accounts with neither a position nor a performance code get no row. Equity and note
            ' codes are never set without one of those two.
            If position Is Nothing AndAlso performance Is Nothing Then Continue For
            ' The existence test uses TreeID without regard to Del, which is why a cleared mapping
            ' is not recreated here. OciCode is left NULL, and DisplayOrder and IsConfirmed are
            ' written as 0 for every suggestion.
            Using cmd As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblFinancialStatementAccountMap WHERE TreeID=@TreeID) INSERT INTO dbo.TblFinancialStatementAccountMap (TreeID,PositionCode,PerformanceCode,EquityComponentCode,NoteCode,LineCaption,DisplayOrder,IsConfirmed,SaveDate,Del) VALUES (@TreeID,@PositionCode,@PerformanceCode,@EquityCode,@NoteCode,@LineCaption,0,0,CAST(GETDATE() AS date),0)", connection)
                cmd.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
                AddNullableText(cmd, "@PositionCode", 50, position)
                AddNullableText(cmd, "@PerformanceCode", 50, performance)
                AddNullableText(cmd, "@EquityCode", 50, equity)
                AddNullableText(cmd, "@NoteCode", 30, note)
                AddNullableText(cmd, "@LineCaption", 200, name)
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Builds one T-SQL batch that creates each table and its indexes only when OBJECT_ID finds the
    ''' table missing. It then adds any columns that COL_LENGTH reports as absent, one statement per
    ''' column.
    ''' </summary>
    Private Shared Function SchemaSql() As String
        ' When such columns are added to existing tables, the NOT NULL ones get a named default
        ' and WITH VALUES so current rows receive the default. The copies from MessageText into
        ' Message and from CurrentAmount into Amount run through EXEC, because a plain statement
        ' naming a column that does not exist fails when the batch is compiled. The closing
        ' guarded CREATE INDEX covers a diagnostic table that is present but lacks that index.
        Return String.Join(Environment.NewLine, {
            "IF OBJECT_ID(N'dbo.TblFinancialStatementPeriod',N'U') IS NULL",
            "BEGIN",
            " CREATE TABLE dbo.TblFinancialStatementPeriod(",
            "  PeriodID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY, PeriodName nvarchar(100) NOT NULL,",
            "  FromDate date NOT NULL, ToDate date NOT NULL, PeriodKind int NOT NULL DEFAULT(1),",
            "  FrameworkCode int NOT NULL DEFAULT(1), DisplayScale decimal(18,3) NOT NULL DEFAULT(1),",
            "  IsFirstOperatingPeriod bit NOT NULL DEFAULT(0), ComparativePeriodID bigint NULL,",
            "  SourceDatabaseName nvarchar(128) NULL, IsImported bit NOT NULL DEFAULT(0),",
            "  TarheelCompleted bit NOT NULL DEFAULT(0), TarheelCompletedDate datetime2(0) NULL,",
            "  SaveUser bigint NULL,SaveDate date NULL,SaveTime time(7) NULL,EditUser bigint NULL,EditDate date NULL,EditTime time(7) NULL,",
            "  DeleteUser bigint NULL,DeleteDate date NULL,DeleteTime time(7) NULL,Del int NOT NULL DEFAULT(0));",
            " CREATE INDEX IX_TblFinancialStatementPeriod_Date ON dbo.TblFinancialStatementPeriod(FromDate,ToDate,Del);",
            "END;",
            "IF OBJECT_ID(N'dbo.TblFinancialStatementAccountMap',N'U') IS NULL",
            "BEGIN",
            " CREATE TABLE dbo.TblFinancialStatementAccountMap(",
            "  TreeID bigint NOT NULL PRIMARY KEY,PositionCode varchar(50) NULL,PerformanceCode varchar(50) NULL,",
            "  OciCode varchar(50) NULL,EquityComponentCode varchar(50) NULL,NoteCode nvarchar(30) NULL,",
            "  LineCaption nvarchar(200) NULL,DisplayOrder int NOT NULL DEFAULT(0),IsConfirmed bit NOT NULL DEFAULT(0),",
            "  SaveUser bigint NULL,SaveDate date NULL,SaveTime time(7) NULL,EditUser bigint NULL,EditDate date NULL,EditTime time(7) NULL,",
            "  DeleteUser bigint NULL,DeleteDate date NULL,DeleteTime time(7) NULL,Del int NOT NULL DEFAULT(0));",
            " CREATE INDEX IX_TblFinancialStatementAccountMap_Codes ON dbo.TblFinancialStatementAccountMap(PositionCode,PerformanceCode,Del);",
            "END;",
            "IF OBJECT_ID(N'dbo.TblCashFlowAccountMap',N'U') IS NULL",
            "BEGIN",
            " CREATE TABLE dbo.TblCashFlowAccountMap(",
            "  TreeID bigint NOT NULL,ActivityCode int NOT NULL CONSTRAINT DF_TblCashFlowAccountMap_ActivityCode DEFAULT(0),LineCaption nvarchar(200) NULL,",
            "  DisplayOrder int NOT NULL CONSTRAINT DF_TblCashFlowAccountMap_DisplayOrder DEFAULT(0),",
            "  SaveUser bigint NULL,SaveDate date NULL,SaveTime time(7) NULL,EditUser bigint NULL,EditDate date NULL,EditTime time(7) NULL,",
            "  DeleteUser bigint NULL,DeleteDate date NULL,DeleteTime time(7) NULL,Del int NOT NULL CONSTRAINT DF_TblCashFlowAccountMap_Del DEFAULT(0),",
            "  CONSTRAINT PK_TblCashFlowAccountMap PRIMARY KEY CLUSTERED(TreeID));",
            " CREATE INDEX IX_TblCashFlowAccountMap_ActivityCode ON dbo.TblCashFlowAccountMap(ActivityCode,Del);",
            "END;",
            "IF OBJECT_ID(N'dbo.TblFinancialStatementLine',N'U') IS NULL",
            "BEGIN",
            " CREATE TABLE dbo.TblFinancialStatementLine(",
            "  IDNumber bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,ProfileCode int NOT NULL,StatementCode varchar(30) NOT NULL,",
            "  LineCode varchar(50) NOT NULL,ParentLineCode varchar(50) NULL,CaptionAr nvarchar(200) NOT NULL,",
            "  NoteCode nvarchar(30) NULL,NormalSide varchar(10) NULL,RowKind varchar(20) NOT NULL DEFAULT('Detail'),",
            "  SortOrder int NOT NULL DEFAULT(0),IsVisible bit NOT NULL DEFAULT(1),",
            "  SaveUser bigint NULL,SaveDate date NULL,SaveTime time(7) NULL,EditUser bigint NULL,EditDate date NULL,EditTime time(7) NULL,",
            "  DeleteUser bigint NULL,DeleteDate date NULL,DeleteTime time(7) NULL,Del int NOT NULL DEFAULT(0));",
            " CREATE UNIQUE INDEX UX_TblFinancialStatementLine_Key ON dbo.TblFinancialStatementLine(ProfileCode,StatementCode,LineCode);",
            "END;",
            "IF OBJECT_ID(N'dbo.TblFinancialStatementNoteTemplate',N'U') IS NULL",
            "BEGIN",
            " CREATE TABLE dbo.TblFinancialStatementNoteTemplate(",
            "  NoteTemplateID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,ProfileCode int NOT NULL,NoteCode nvarchar(30) NOT NULL,",
            "  NoteTitle nvarchar(200) NOT NULL,DefaultText nvarchar(max) NULL,IsRequired bit NOT NULL DEFAULT(0),",
            "  IsConditional bit NOT NULL DEFAULT(0),DisplayOrder int NOT NULL DEFAULT(0),",
            "  SaveUser bigint NULL,SaveDate date NULL,SaveTime time(7) NULL,EditUser bigint NULL,EditDate date NULL,EditTime time(7) NULL,",
            "  DeleteUser bigint NULL,DeleteDate date NULL,DeleteTime time(7) NULL,Del int NOT NULL DEFAULT(0));",
            " CREATE UNIQUE INDEX UX_TblFinancialStatementNoteTemplate_Key ON dbo.TblFinancialStatementNoteTemplate(ProfileCode,NoteCode);",
            "END;",
            "IF OBJECT_ID(N'dbo.TblFinancialStatementPeriodNote',N'U') IS NULL",
            "BEGIN",
            " CREATE TABLE dbo.TblFinancialStatementPeriodNote(",
            "  PeriodNoteID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,PeriodID bigint NOT NULL,NoteCode nvarchar(30) NOT NULL,",
            "  NoteText nvarchar(max) NULL,IsCompleted bit NOT NULL DEFAULT(0),IsNotApplicable bit NOT NULL DEFAULT(0),",
            "  NotApplicableReason nvarchar(500) NULL,",
            "  SaveUser bigint NULL,SaveDate date NULL,SaveTime time(7) NULL,EditUser bigint NULL,EditDate date NULL,EditTime time(7) NULL,",
            "  DeleteUser bigint NULL,DeleteDate date NULL,DeleteTime time(7) NULL,Del int NOT NULL DEFAULT(0));",
            " CREATE UNIQUE INDEX UX_TblFinancialStatementPeriodNote_Key ON dbo.TblFinancialStatementPeriodNote(PeriodID,NoteCode);",
            "END;",
            "IF OBJECT_ID(N'dbo.TblFinancialStatementEquityMovementMap',N'U') IS NULL",
            "BEGIN",
            " CREATE TABLE dbo.TblFinancialStatementEquityMovementMap(",
            "  IDNumber bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,JournalLineID bigint NOT NULL,MovementCode varchar(50) NOT NULL,",
            "  MovementNote nvarchar(300) NULL,SaveUser bigint NULL,SaveDate date NULL,SaveTime time(7) NULL,",
            "  EditUser bigint NULL,EditDate date NULL,EditTime time(7) NULL,DeleteUser bigint NULL,DeleteDate date NULL,DeleteTime time(7) NULL,",
            "  Del int NOT NULL DEFAULT(0));",
            " CREATE UNIQUE INDEX UX_TblFinancialStatementEquityMovementMap_Line ON dbo.TblFinancialStatementEquityMovementMap(JournalLineID);",
            "END;",
            "IF OBJECT_ID(N'dbo.TblFinancialStatementIssue',N'U') IS NULL",
            "BEGIN",
            " CREATE TABLE dbo.TblFinancialStatementIssue(",
            "  IssueID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,PeriodID bigint NOT NULL,VersionNo int NOT NULL,StatusCode int NOT NULL,",
            "  LedgerFingerprint varchar(64) NOT NULL,ProfileCode int NOT NULL,DisplayScale decimal(18,3) NOT NULL DEFAULT(1),",
            "  CurrentFromDate date NOT NULL,CurrentToDate date NOT NULL,ComparativeFromDate date NULL,ComparativeToDate date NULL,",
            "  SourceDatabaseName nvarchar(128) NULL,PreparedUser bigint NULL,PreparedDate datetime2(0) NULL,",
            "  ApprovedUser bigint NULL,ApprovedDate datetime2(0) NULL,SupersededByIssueID bigint NULL,IssueNote nvarchar(500) NULL,",
            "  HasAccountingExceptions bit NOT NULL DEFAULT(0),ExceptionApproved bit NOT NULL DEFAULT(0),",
            "  ExceptionReason nvarchar(1000) NULL,ExceptionUser bigint NULL,ExceptionDate datetime2(0) NULL);",
            " CREATE UNIQUE INDEX UX_TblFinancialStatementIssue_Version ON dbo.TblFinancialStatementIssue(PeriodID,VersionNo);",
            " CREATE INDEX IX_TblFinancialStatementIssue_Status ON dbo.TblFinancialStatementIssue(PeriodID,StatusCode);",
            "END;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssue',N'HasAccountingExceptions') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssue ADD HasAccountingExceptions bit NOT NULL CONSTRAINT DF_TblFinancialStatementIssue_HasExceptions DEFAULT(0) WITH VALUES;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssue',N'ExceptionApproved') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssue ADD ExceptionApproved bit NOT NULL CONSTRAINT DF_TblFinancialStatementIssue_ExceptionApproved DEFAULT(0) WITH VALUES;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssue',N'ExceptionReason') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssue ADD ExceptionReason nvarchar(1000) NULL;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssue',N'ExceptionUser') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssue ADD ExceptionUser bigint NULL;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssue',N'ExceptionDate') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssue ADD ExceptionDate datetime2(0) NULL;",
            "IF OBJECT_ID(N'dbo.TblFinancialStatementIssueLine',N'U') IS NULL",
            "BEGIN",
            " CREATE TABLE dbo.TblFinancialStatementIssueLine(",
            "  IssueLineID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,IssueID bigint NOT NULL,StatementCode varchar(30) NOT NULL,",
            "  PeriodRole varchar(20) NOT NULL,LineCode varchar(50) NOT NULL,ColumnCode varchar(50) NULL,Caption nvarchar(250) NOT NULL,",
            "  NoteCode nvarchar(30) NULL,RowKind varchar(20) NULL,Amount decimal(28,3) NOT NULL DEFAULT(0),",
            "  SortOrder int NOT NULL DEFAULT(0),LineKey nvarchar(300) NULL,MapTreeID bigint NULL);",
            " CREATE INDEX IX_TblFinancialStatementIssueLine_Issue ON dbo.TblFinancialStatementIssueLine(IssueID,StatementCode,PeriodRole,SortOrder);",
            "END;",
            "IF OBJECT_ID(N'dbo.TblFinancialStatementIssueNote',N'U') IS NULL",
            "BEGIN",
            " CREATE TABLE dbo.TblFinancialStatementIssueNote(",
            "  IssueNoteID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,IssueID bigint NOT NULL,NoteCode nvarchar(30) NOT NULL,",
            "  NoteTitle nvarchar(200) NOT NULL,NoteText nvarchar(max) NULL,IsRequired bit NOT NULL DEFAULT(0),",
            "  IsCompleted bit NOT NULL DEFAULT(0),IsNotApplicable bit NOT NULL DEFAULT(0),NotApplicableReason nvarchar(500) NULL,",
            "  CurrentAmount decimal(28,3) NOT NULL DEFAULT(0),ComparativeAmount decimal(28,3) NOT NULL DEFAULT(0),",
            "  DisplayOrder int NOT NULL DEFAULT(0));",
            " CREATE UNIQUE INDEX UX_TblFinancialStatementIssueNote_Key ON dbo.TblFinancialStatementIssueNote(IssueID,NoteCode);",
            "END;",
            "IF OBJECT_ID(N'dbo.TblFinancialStatementIssueDiagnostic',N'U') IS NULL",
            "BEGIN",
            " CREATE TABLE dbo.TblFinancialStatementIssueDiagnostic(",
            "  IssueDiagnosticID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,IssueID bigint NOT NULL,",
            "  Severity varchar(20) NOT NULL,DiagnosticCode varchar(80) NOT NULL,StatementCode varchar(30) NULL,",
            "  Message nvarchar(max) NOT NULL,TreeID bigint NULL,TreeName nvarchar(250) NULL,Amount decimal(28,3) NOT NULL DEFAULT(0),",
            "  QaidID bigint NULL,IDNumber bigint NULL,DiagnosticKind varchar(20) NOT NULL,CanOverride bit NOT NULL DEFAULT(0));",
            " CREATE INDEX IX_TblFinancialStatementIssueDiagnostic_Issue ON dbo.TblFinancialStatementIssueDiagnostic(IssueID,IssueDiagnosticID);",
            "END;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssueDiagnostic',N'Severity') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssueDiagnostic ADD Severity varchar(20) NOT NULL CONSTRAINT DF_TblFSIssueDiagnostic_Severity DEFAULT('Error') WITH VALUES;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssueDiagnostic',N'DiagnosticCode') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssueDiagnostic ADD DiagnosticCode varchar(80) NOT NULL CONSTRAINT DF_TblFSIssueDiagnostic_Code DEFAULT('LEGACY') WITH VALUES;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssueDiagnostic',N'StatementCode') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssueDiagnostic ADD StatementCode varchar(30) NULL;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssueDiagnostic',N'Message') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssueDiagnostic ADD Message nvarchar(max) NOT NULL CONSTRAINT DF_TblFSIssueDiagnostic_Message DEFAULT(N'') WITH VALUES;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssueDiagnostic',N'MessageText') IS NOT NULL",
            " EXEC(N'UPDATE dbo.TblFinancialStatementIssueDiagnostic SET Message=ISNULL(MessageText,N'''') WHERE ISNULL(Message,N'''')=N''''');",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssueDiagnostic',N'Amount') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssueDiagnostic ADD Amount decimal(28,3) NOT NULL CONSTRAINT DF_TblFSIssueDiagnostic_Amount DEFAULT(0) WITH VALUES;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssueDiagnostic',N'CurrentAmount') IS NOT NULL",
            " EXEC(N'UPDATE dbo.TblFinancialStatementIssueDiagnostic SET Amount=ISNULL(CurrentAmount,0) WHERE ISNULL(Amount,0)=0');",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssueDiagnostic',N'QaidID') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssueDiagnostic ADD QaidID bigint NULL;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssueDiagnostic',N'IDNumber') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssueDiagnostic ADD IDNumber bigint NULL;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssueDiagnostic',N'DiagnosticKind') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssueDiagnostic ADD DiagnosticKind varchar(20) NOT NULL CONSTRAINT DF_TblFSIssueDiagnostic_Kind DEFAULT('ACCOUNTING') WITH VALUES;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementIssueDiagnostic',N'CanOverride') IS NULL",
            " ALTER TABLE dbo.TblFinancialStatementIssueDiagnostic ADD CanOverride bit NOT NULL CONSTRAINT DF_TblFSIssueDiagnostic_Override DEFAULT(0) WITH VALUES;",
            "IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblFinancialStatementIssueDiagnostic') AND name=N'IX_TblFinancialStatementIssueDiagnostic_Issue')",
            " CREATE INDEX IX_TblFinancialStatementIssueDiagnostic_Issue ON dbo.TblFinancialStatementIssueDiagnostic(IssueID,IssueDiagnosticID);"})
    End Function

    ''' <summary>
    ''' Adds four TblSecurity columns when they are missing, seeds their first values, and returns
    ''' True if any was added. Each line is written as EnsureSecurityColumn(...) OrElse updated so
    ''' the call always runs; with updated first, OrElse would skip the remaining columns once one
    ''' had been added.
    ''' </summary>
    Private Shared Function EnsureSecurityColumns(ByVal connection As SqlConnection) As Boolean
        Dim updated As Boolean
        ' BarFinancialStatements starts as a copy of BarFinalReport, with NULL treated as 1. That
        ' seed reads BarFinalReport, so the column must already exist.
        updated = EnsureSecurityColumn(connection, "BarFinancialStatements",
                                       "ALTER TABLE dbo.TblSecurity ADD BarFinancialStatements bit NOT NULL CONSTRAINT DF_TblSecurity_BarFinancialStatements DEFAULT(1) WITH VALUES",
                                       "UPDATE dbo.TblSecurity SET BarFinancialStatements=CASE WHEN ISNULL(BarFinalReport,1)=1 THEN 1 ELSE 0 END") OrElse updated
        ' The prepare and approve flags start at 0 for every group. HasPermission still grants
        ' them to groups with BarSecurity=1 and to user ID 0.
        updated = EnsureSecurityColumn(connection, "AllowPrepareFinancialStatements",
                                       "ALTER TABLE dbo.TblSecurity ADD AllowPrepareFinancialStatements bit NOT NULL CONSTRAINT DF_TblSecurity_AllowPrepareFinancialStatements DEFAULT(0) WITH VALUES",
                                       "UPDATE dbo.TblSecurity SET AllowPrepareFinancialStatements=0") OrElse updated
        updated = EnsureSecurityColumn(connection, "AllowApproveFinancialStatements",
                                       "ALTER TABLE dbo.TblSecurity ADD AllowApproveFinancialStatements bit NOT NULL CONSTRAINT DF_TblSecurity_AllowApproveFinancialStatements DEFAULT(0) WITH VALUES",
                                       "UPDATE dbo.TblSecurity SET AllowApproveFinancialStatements=0") OrElse updated
        ' AllowFiscalYearZeroOnly copies AllowSameDatabaseClose when that column exists. The EXEC
        ' delays compiling the reference so the statement does not fail where the column is
        ' absent, and in that case the ELSE branch writes 0.
        updated = EnsureSecurityColumn(connection, "AllowFiscalYearZeroOnly",
                                       "ALTER TABLE dbo.TblSecurity ADD AllowFiscalYearZeroOnly bit NOT NULL CONSTRAINT DF_TblSecurity_AllowFiscalYearZeroOnly DEFAULT(0) WITH VALUES",
                                       "IF COL_LENGTH(N'dbo.TblSecurity',N'AllowSameDatabaseClose') IS NOT NULL EXEC(N'UPDATE dbo.TblSecurity SET AllowFiscalYearZeroOnly=CASE WHEN ISNULL(AllowSameDatabaseClose,0)=1 THEN 1 ELSE 0 END') ELSE UPDATE dbo.TblSecurity SET AllowFiscalYearZeroOnly=0") OrElse updated
        Return updated
    End Function

    ''' <summary>
    ''' Returns False without changes when COL_LENGTH finds the column. Otherwise it runs the ALTER,
    ''' then the seed, and returns True, so the seed runs only on the call that added the column and
    ''' later edits to the values are kept. The two statements are separate commands because a
    ''' column added by ALTER cannot be referenced by a later statement in the same batch.
    ''' </summary>
    Private Shared Function EnsureSecurityColumn(ByVal connection As SqlConnection, ByVal columnName As String,
                                                 ByVal alterSql As String, ByVal seedSql As String) As Boolean
        Using exists As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',@ColumnName) IS NULL THEN 0 ELSE 1 END", connection)
            exists.Parameters.Add("@ColumnName", SqlDbType.NVarChar, 128).Value = columnName
            If Convert.ToInt32(exists.ExecuteScalar()) = 1 Then Return False
        End Using
        Using cmd As New SqlCommand(alterSql, connection)
            cmd.CommandTimeout = 120
            cmd.ExecuteNonQuery()
        End Using
        Using cmd As New SqlCommand(seedSql, connection)
            cmd.CommandTimeout = 120
            cmd.ExecuteNonQuery()
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Reloads the current user's joined TblSecurity and TblUser row into TelvaBexModule.UserDt and
    ''' UserDr, then passes it to SilaLegacyPermissionProjection.Apply, so columns added by
    ''' EnsureSchema become visible to the cached check in HasPermission. It does nothing for user
    ''' ID 0 or when no row matches, and any error is swallowed.
    ''' </summary>
    Friend Shared Sub RefreshCurrentUserSecurity(ByVal connectionString As String)
        Dim userID = CurrentUserID()
        If userID = 0 Then Exit Sub
        Try
            Dim table = ExecuteTable(connectionString, "SELECT * FROM dbo.TblSecurity s INNER JOIN dbo.TblUser u ON s.GroupNo=u.GroupNo WHERE u.UserNo=@UserID", New SqlParameter("@UserID", SqlDbType.BigInt) With {.Value = userID})
            If table.Rows.Count = 0 Then Exit Sub
            TelvaBexModule.UserDt = table
            TelvaBexModule.UserDr = table.Rows(0)
            SilaLegacyPermissionProjection.Apply(TelvaBexModule.UserDr, userID)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Fills a new DataTable from the query, or hands the query to SilaCapturedFinancialRead.Table
    ''' during a captured read session. SqlDataAdapter.Fill opens the closed connection and closes
    ''' it again, so no explicit Open is needed. The SqlParameter objects are attached to this
    ''' command, so each call needs fresh instances; the callers here build them inline.
    ''' </summary>
    Private Shared Function ExecuteTable(ByVal connectionString As String, ByVal sql As String, ByVal ParamArray parameters() As SqlParameter) As DataTable
        If SilaCapturedFinancialRead.IsActive Then
            Return SilaCapturedFinancialRead.Table(connectionString, sql, parameters, False)
        End If
        Dim result As New DataTable()
        Using c As New SqlConnection(connectionString)
            Using cmd As New SqlCommand(sql, c)
                cmd.CommandTimeout = 180
                If parameters IsNot Nothing AndAlso parameters.Length > 0 Then cmd.Parameters.AddRange(parameters)
                Using adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(result)
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Blank or whitespace-only text becomes DBNull, and anything else is trimmed, so '  ' stores
    ''' NULL and ' 04 ' stores '04'. The parameter is always nvarchar of the given size, even for
    ''' varchar columns such as PositionCode.
    ''' </summary>
    Private Shared Sub AddNullableText(ByVal command As SqlCommand, ByVal parameterName As String, ByVal size As Integer, ByVal value As String)
        command.Parameters.Add(parameterName, SqlDbType.NVarChar, size).Value = If(String.IsNullOrWhiteSpace(value), CObj(DBNull.Value), value.Trim())
    End Sub

    ''' <summary>
    ''' Converts TelvaBexModule.User through OBJ.ToDec, and any failure yields 0. The class treats 0
    ''' as no user: HasPermission grants every flag, RefreshCurrentUserSecurity does nothing, and
    ''' audit columns receive 0.
    ''' </summary>
    Private Shared Function CurrentUserID() As Long
        Try
            Return Convert.ToInt64(OBJ.ToDec(TelvaBexModule.User, Nothing))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Turns Nothing and DBNull into an empty string and trims other values, so a code made only of
    ''' spaces counts as unset in HasAnyMapping.
    ''' </summary>
    Private Shared Function SafeText(ByVal value As Object) As String
        Return If(value Is Nothing OrElse value Is DBNull.Value, "", value.ToString().Trim())
    End Function

    ''' <summary>
    ''' Numeric text maps to value &lt;&gt; 0, so '1' is True and '0.00' is False. Otherwise
    ''' Boolean.TryParse decides: a Boolean True read from a bit column prints as 'True' and gives
    ''' True, while text such as 'yes' gives False. Decimal.TryParse uses the current culture.
    ''' </summary>
    Private Shared Function SafeBoolean(ByVal value As Object) As Boolean
        If value Is Nothing OrElse value Is DBNull.Value Then Return False
        Dim number As Decimal
        If Decimal.TryParse(value.ToString(), number) Then Return number <> 0D
        Dim flag As Boolean
        Return Boolean.TryParse(value.ToString(), flag) AndAlso flag
    End Function

    ''' <summary>
    ''' A row is mapped when any of the five code columns holds non-blank text. LineCaption,
    ''' DisplayOrder and IsConfirmed do not count, so a row with only a caption still inherits codes
    ''' from its ancestors.
    ''' </summary>
    Private Shared Function HasAnyMapping(ByVal row As DataRow) As Boolean
        Return SafeText(row("PositionCode")) <> "" OrElse
               SafeText(row("PerformanceCode")) <> "" OrElse
               SafeText(row("OciCode")) <> "" OrElse
               SafeText(row("EquityComponentCode")) <> "" OrElse
               SafeText(row("NoteCode")) <> ""
    End Function

End Class
