' Finds the fiscal-year archive databases linked to the current company database, and builds
' report contexts that run against one of them. List and ActiveYear both read a central registry
' table through ReadRegistry, or through a test delegate. They filter its rows by state code and
' database name, and turn any error into an empty list or Nothing. CaptureArchive takes an
' ArchiveYear that List produced, points the parent's connection string at that archive's catalog,
' and re-checks the user and permissions inside that database. It then returns either an archive
' context or a denial context. The Row helpers read registry cells loosely, mapping missing
' columns, database nulls and values that cannot be converted to Nothing or zero.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

Friend NotInheritable Class VelratoReportStudioArchives
    ''' <summary>
    ''' One registry row that passed List's checks: the name matched the pattern, all three period
    ''' values were present, and PeriodFrom is not after PeriodTo.
    ''' </summary>
    Friend NotInheritable Class ArchiveYear
        Public Property DatabaseName As String
        Public Property DisplayName As String
        Public Property FiscalYear As Integer
        Public Property PeriodFrom As DateTime
        Public Property PeriodTo As DateTime
    End Class

    ''' <summary>
    ''' Every field is nullable because ActiveYear copies registry values without checking them.
    ''' </summary>
    Friend NotInheritable Class YearPeriod
        Friend FiscalYear As Integer?
        Friend PeriodFrom As Date?
        Friend PeriodTo As Date?
    End Class

    ''' <summary>
    ''' When set, ReadRegistry returns this delegate's table instead of querying the central
    ''' database, and returns Nothing if the delegate throws.
    ''' </summary>
    Friend Shared TestRegistryOverride As Func(Of DataTable)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Any exception ends processing and returns the list as built so far, which may be partial and
    ''' not yet sorted.
    ''' </summary>
    Friend Shared Function List(ByVal ctx As VelratoReportStudioContext) As List(Of ArchiveYear)
        Dim result As List(Of ArchiveYear) = New List(Of ArchiveYear)()
        Try
            ' Web sessions and invalid captures get an empty list rather than an error.
            If ctx Is Nothing OrElse Not ctx.CaptureValid OrElse ctx.IsWeb Then Return result
            Dim currentDb As String = New SqlConnectionStringBuilder(ctx.Source).InitialCatalog
            If String.IsNullOrWhiteSpace(currentDb) Then Return result
            Dim registry As DataTable = ReadRegistry()
            If registry Is Nothing OrElse registry.Rows.Count = 0 Then Return result
            Dim candidates As List(Of ArchiveYear) = New List(Of ArchiveYear)()
            For Each row As DataRow In registry.Rows
                ' Only StateCode 2 rows whose ActiveDatabaseName equals the current catalog,
                ' ignoring case, count as archives of this company. A missing or unparsable
                ' StateCode reads as 0 and is skipped.
                If RowInt(row, "StateCode") <> 2 OrElse
                   Not String.Equals(RowText(row, "ActiveDatabaseName"), currentDb, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim name As String = RowText(row, "DatabaseName")
                Dim year As Integer? = RowIntOrNull(row, "FiscalYear")
                Dim periodFrom As Date? = RowDateOrNull(row, "PeriodFromDate")
                Dim periodTo As Date? = RowDateOrNull(row, "PeriodToDate")
                ' The pattern allows 1 to 128 letters, digits, underscores or hyphens, so
                ' "Co_2021" passes and "Co 2021" fails on the space. Rows missing the year or
                ' either date, or whose period runs backwards, are dropped.
                If Not String.IsNullOrWhiteSpace(name) AndAlso Regex.IsMatch(name, "^[A-Za-z0-9_\-]{1,128}$") AndAlso
                   year.HasValue AndAlso periodFrom.HasValue AndAlso periodTo.HasValue AndAlso periodFrom.Value <= periodTo.Value Then
                    candidates.Add(New ArchiveYear() With {
                        .DatabaseName = name,
                        .DisplayName = RowText(row, "DisplayName"),
                        .FiscalYear = year.Value,
                        .PeriodFrom = periodFrom.Value,
                        .PeriodTo = periodTo.Value
                    })
                End If
            Next
            If candidates.Count = 0 Then Return result
            ' The existence check runs on a master-catalog connection. DB_ID returns NULL for a
            ' database that does not exist on the server, so registry entries without a real
            ' database are left out.
            Using cn As SqlConnection = New SqlConnection(ServerScope(ctx.Source))
                cn.Open()
                For Each archive As ArchiveYear In candidates
                    If Not IsDBNull(VelratoStoreRepository.Scalar(cn, Nothing, "SELECT DB_ID(@name)", "@name", archive.DatabaseName)) Then
                        result.Add(archive)
                    End If
                Next
            End Using
            result.Sort(Function(a, b) a.FiscalYear.CompareTo(b.FiscalYear))
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the first StateCode 1 row matching the current catalog by either DatabaseName or
    ''' ActiveDatabaseName, so registry row order decides when several rows match. Returns Nothing
    ''' when no row matches, the registry is unavailable, or anything throws.
    ''' </summary>
    Friend Shared Function ActiveYear(ByVal ctx As VelratoReportStudioContext) As YearPeriod
        Try
            If ctx Is Nothing OrElse Not ctx.CaptureValid OrElse ctx.IsWeb Then Return Nothing
            Dim currentDb As String = New SqlConnectionStringBuilder(ctx.Source).InitialCatalog
            If String.IsNullOrWhiteSpace(currentDb) Then Return Nothing
            Dim registry As DataTable = ReadRegistry()
            If registry Is Nothing Then Return Nothing
            For Each row As DataRow In registry.Rows
                If RowInt(row, "StateCode") <> 1 Then Continue For
                If String.Equals(RowText(row, "DatabaseName"), currentDb, StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(RowText(row, "ActiveDatabaseName"), currentDb, StringComparison.OrdinalIgnoreCase) Then
                    Return New YearPeriod() With {
                        .FiscalYear = RowIntOrNull(row, "FiscalYear"),
                        .PeriodFrom = RowDateOrNull(row, "PeriodFromDate"),
                        .PeriodTo = RowDateOrNull(row, "PeriodToDate")
                    }
                End If
            Next
            Return Nothing
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks run in a fixed order: the user exists in the archive, a permission generation is
    ''' found, a matching snapshot loads, then the scoped permission checks run. Each refusal
    ''' returns a denial carrying the fiscal year. Exceptions are logged and return
    ''' DenyArchiveFailed. The archive is read before the Try, so it must not be Nothing.
    ''' </summary>
    Friend Shared Function CaptureArchive(ByVal parent As VelratoReportStudioContext, ByVal archive As ArchiveYear) As VelratoReportStudioContext
        If parent Is Nothing OrElse Not parent.CaptureValid OrElse parent.IsWeb Then
            Return VelratoReportStudioContext.DenyArchiveSession()
        End If
        Dim archiveSource As String = VelratoReportStudioArchives.ArchiveSource(parent.Source, archive.DatabaseName)
        Try
            ' An Actor of 0 or less skips the TblUser lookup and goes straight to the generation
            ' check.
            If parent.Actor > 0 Then
                Using cn As SqlConnection = New SqlConnection(archiveSource)
                    cn.Open()
                    If Convert.ToInt64(VelratoStoreRepository.Scalar(cn, Nothing, "SELECT COUNT(*) FROM dbo.TblUser WHERE UserNo=@user", "@user", parent.Actor), CultureInfo.InvariantCulture) = 0 Then
                        Return VelratoReportStudioContext.DenyArchiveUser(archive.FiscalYear)
                    End If
                End Using
            End If
            Dim generation As String = SilaPermissionEvaluator.GenerationForReader(archiveSource, parent.Actor)
            If generation Is Nothing Then Return VelratoReportStudioContext.DenyArchiveUser(archive.FiscalYear)
            Dim userRow As DataRow = SilaPermissionDiagnostics.LoadLegacyRow(parent.Actor, archiveSource)
            Dim snapshot As SilaPermissionSnapshot = SilaPermissionEvaluator.SnapshotForSource(parent.Actor, archiveSource, generation)
            ' A snapshot for a different user number is treated as a refusal, as is one that
            ' failed to load.
            If snapshot Is Nothing OrElse snapshot.LoadFailed OrElse snapshot.StoreUnavailable OrElse snapshot.UserNo <> parent.Actor Then
                Return VelratoReportStudioContext.DenyArchiveUser(archive.FiscalYear)
            End If
            Dim subject As SilaPermissionSubject = SilaPermissionSubject.ForUser(parent.Actor, userRow, snapshot)
            Dim programSnapshot As DataTable = LoadArchiveProgram(archiveSource, parent)
            Dim currencyAllowed As Boolean = False
            Dim branchScopeAllowed As Boolean = False
            ' The currency and branch checks run inside this scope, after its user, program and
            ' branch fields are set to the archive's values. Their results are copied to locals
            ' because the scope ends before the context is built.
            Using context = SilaExecutionUserContext.BeginIsolatedScope()
                Dim execution As SilaExecutionUserContext = SilaExecutionUserContext.Current
                execution.User = parent.Actor.ToString(CultureInfo.InvariantCulture)
                execution.UserDr = userRow
                ' With no program row from the archive, ProgDt and ProgDr stay as the scope set
                ' them.
                If programSnapshot IsNot Nothing AndAlso programSnapshot.Rows.Count > 0 Then
                    execution.ProgDt = programSnapshot
                    execution.ProgDr = programSnapshot.Rows(0)
                End If
                execution.CurrentBranchID = parent.WorkBranch
                currencyAllowed = VelratoModuleAccessService.ScopeAvailable("Currency")
                branchScopeAllowed = SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ShowAllBranches", False).ExecuteAllowed
            End Using
            Return VelratoReportStudioContext.CreateArchiveContext(parent, archiveSource, generation, currencyAllowed, branchScopeAllowed, programSnapshot, subject, snapshot.NativeSourceBinding, userRow)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.CaptureArchive", "", Nothing)
            Return VelratoReportStudioContext.DenyArchiveFailed()
        End Try
    End Function

    ''' <summary>
    ''' Keeps the server and credentials and replaces only the catalog. For example, "Data
    ''' Source=S;Initial Catalog=Co2023" with "Co2021" becomes the same connection string pointing
    ''' at Co2021.
    ''' </summary>
    Friend Shared Function ArchiveSource(ByVal parentSource As String, ByVal databaseName As String) As String
        Dim builder As SqlConnectionStringBuilder = New SqlConnectionStringBuilder(parentSource)
        builder.InitialCatalog = databaseName
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Targets master so DB_ID can be queried without relying on the company catalog.
    ''' </summary>
    Private Shared Function ServerScope(ByVal source As String) As String
        Dim builder As SqlConnectionStringBuilder = New SqlConnectionStringBuilder(source)
        builder.InitialCatalog = "master"
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Takes the first company-level row, where ProgGroupNo is null or 0, ordered by IDNumber. It
    ''' falls back to the parent's snapshot when there is no row or on any error.
    ''' </summary>
    Private Shared Function LoadArchiveProgram(ByVal source As String, ByVal parent As VelratoReportStudioContext) As DataTable
        Try
            Using cn As SqlConnection = New SqlConnection(source)
                cn.Open()
                Dim table As DataTable = VelratoStoreRepository.Table(cn, Nothing,
                    "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
                If table.Rows.Count = 1 Then Return table
            End Using
        Catch
        End Try
        Return parent.ProgramSnapshot
    End Function

    ''' <summary>
    ''' A missing registry table or a failed query yields Nothing, which both callers treat as
    ''' having no entries.
    ''' </summary>
    Private Shared Function ReadRegistry() As DataTable
        If TestRegistryOverride IsNot Nothing Then
            Try
                Return TestRegistryOverride.Invoke()
            Catch
                Return Nothing
            End Try
        End If
        Try
            Using cn As SqlConnection = New SqlConnection(BuildCentralConnectionString())
                cn.Open()
                ' The OBJECT_ID probe returns 0 instead of raising an invalid-object error when
                ' the central database has no registry table.
                If Convert.ToInt64(VelratoStoreRepository.Scalar(cn, Nothing,
                    "SELECT CASE WHEN OBJECT_ID(N'dbo.TblCompanyFinancialYearRegistry',N'U') IS NULL THEN 0 ELSE 1 END"), CultureInfo.InvariantCulture) <> 1 Then Return Nothing
                Return VelratoStoreRepository.Table(cn, Nothing,
                    "SELECT DatabaseName,DisplayName,FiscalYear,StateCode,ActiveDatabaseName,PeriodFromDate,PeriodToDate FROM dbo.TblCompanyFinancialYearRegistry")
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Online mode uses CnServer unchanged. Otherwise a blank name_sa selects Windows
    ''' authentication, and a non-blank one uses SQL login credentials.
    ''' </summary>
    Private Shared Function BuildCentralConnectionString() As String
        If SilaCloudRuntime.IsOnline Then Return VelratoConnectionSettings.CnServer
        Dim builder As SqlConnectionStringBuilder = New SqlConnectionStringBuilder() With {
            .DataSource = VelratoConnectionSettings.server_name,
            .InitialCatalog = VelratoConnectionSettings.Company_db
        }
        If String.IsNullOrWhiteSpace(VelratoConnectionSettings.name_sa) Then
            builder.IntegratedSecurity = True
        Else
            builder.UserID = VelratoConnectionSettings.name_sa
            builder.Password = VelratoConnectionSettings.pas_sa
            builder.IntegratedSecurity = False
        End If
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Values are trimmed. A missing column or a database null gives Nothing.
    ''' </summary>
    Private Shared Function RowText(ByVal row As DataRow, ByVal name As String) As String
        If Not row.Table.Columns.Contains(name) OrElse row.IsNull(name) Then Return Nothing
        Return Convert.ToString(row(name), CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Defaults to 0, so rows with a missing or bad StateCode match neither the archive state 2 nor
    ''' the active state 1.
    ''' </summary>
    Private Shared Function RowInt(ByVal row As DataRow, ByVal name As String) As Integer
        Return RowIntOrNull(row, name).GetValueOrDefault()
    End Function

    ''' <summary>
    ''' Parses the invariant string form, so 2021 and "2021" give 2021, while 20.5 becomes "20.5",
    ''' fails the integer parse, and gives Nothing.
    ''' </summary>
    Private Shared Function RowIntOrNull(ByVal row As DataRow, ByVal name As String) As Integer?
        If Not row.Table.Columns.Contains(name) OrElse row.IsNull(name) Then Return Nothing
        Dim value As Integer
        If Not Integer.TryParse(Convert.ToString(row(name), CultureInfo.InvariantCulture), NumberStyles.Integer,
                                CultureInfo.InvariantCulture, value) Then Return Nothing
        Return value
    End Function

    ''' <summary>
    ''' The time of day is dropped. Values that cannot be converted give Nothing instead of
    ''' throwing.
    ''' </summary>
    Private Shared Function RowDateOrNull(ByVal row As DataRow, ByVal name As String) As Date?
        If Not row.Table.Columns.Contains(name) OrElse row.IsNull(name) Then Return Nothing
        Try
            Return Convert.ToDateTime(row(name), CultureInfo.InvariantCulture).Date
        Catch
            Return Nothing
        End Try
    End Function
End Class
