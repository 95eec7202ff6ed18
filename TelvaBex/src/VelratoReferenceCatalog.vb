' Manages a reference copy database on SQL Server: it creates the empty database through master,
' adds the bookkeeping schemas and tables, reads back the single Catalog row, opens guarded engine
' sessions and drops the database. Initialize works through OpenEngineSession and stores a random
' guard key in velrato_ref.Meta. Later sessions read that key back through ReadGuardKey and
' install it as CONTEXT_INFO. DropReference depends on the Marker and DbName rows that Initialize
' writes, so a database that was never initialized is refused. The public entry points report
' failures through result objects, while OpenEngineSession and ReadGuardKey let exceptions
' propagate.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions

''' <summary>
''' Creation and engine entry points for a reference database. The reference database owns the
''' velrato_ref schema, the velrato_ref_stg staging schema, the Meta and Catalog tables and the
''' TableState registry. This class brings a reference into existence, reads its recorded
''' state, opens the engine's connection under the session guard and drops the reference.
''' </summary>
Public NotInheritable Class VelratoReferenceCatalog

    ''' <summary>
    ''' Initialize writes this under K = N'Marker', and DropReference compares it ordinally.
    ''' Changing the text would make every existing reference fail the drop check.
    ''' </summary>
    Public Const MarkerValue As String = "VELRATO-REFERENCE-COPY-V1"
    Public Const BookkeepingSchema As String = "velrato_ref"
    Public Const StagingSchema As String = "velrato_ref_stg"
    Public Const EngineVersion As Integer = 1

    ''' <summary>
    ''' The first character must be a letter, digit or underscore, followed by up to 100 letters,
    ''' digits, underscores, dots or hyphens, for at most 101 characters. For example, "Ref-A.1"
    ''' matches, while ".x" and "a b" do not.
    ''' </summary>
    Private Shared ReadOnly NameRx As New Regex("^[A-Za-z0-9_][A-Za-z0-9_.\-]{0,100}$",
                                                RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Collation names are pasted into CREATE DATABASE unquoted, so only letters, digits and
    ''' underscores are accepted, with 1 to 100 characters.
    ''' </summary>
    Private Shared ReadOnly CollationRx As New Regex("^[A-Za-z0-9_]{1,100}$",
                                                     RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Every member is Shared, and the private constructor stops anyone from creating an instance.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Create the empty database — with its data and log files in <paramref name="dataFolder"/>
    ''' when a folder is chosen, or in the engine default folder when it is not. The default
    ''' location is deliberately left available because the server may restrict where databases
    ''' can live. The operation runs through the master database of the given server connection,
    ''' never through the target connection string.
    ''' </summary>
    Public Shared Function CreateDatabase(serverConnectionString As String, databaseName As String,
                                          collation As String, Optional dataFolder As String = Nothing) As VelratoReferenceOperationResult
        Dim r As New VelratoReferenceOperationResult()
        Try
            Dim folder As String = Nothing
            ' Only Nothing selects the server's default location. An empty or blank string is
            ' still passed to NormalizeDataFolder and is refused there.
            If dataFolder IsNot Nothing Then
                folder = NormalizeDataFolder(dataFolder)
                If folder Is Nothing Then
                    r.Status = VelratoReferenceStatus.Failed : r.Message = "Invalid data folder." : Return r
                End If
            End If
            If Not NameRx.IsMatch(If(databaseName, String.Empty)) Then
                r.Status = VelratoReferenceStatus.Failed : r.Message = "Invalid database name." : Return r
            End If
            ' A null or empty collation falls back to SQL_Latin1_General_CP1_CI_AS before
            ' validation.
            If String.IsNullOrEmpty(collation) Then collation = "SQL_Latin1_General_CP1_CI_AS"
            If Not CollationRx.IsMatch(collation) Then
                r.Status = VelratoReferenceStatus.Failed : r.Message = "Invalid collation name." : Return r
            End If

            ' The target database does not exist yet, so InitialCatalog is forced to master
            ' whatever the caller supplied.
            Dim csb As New SqlConnectionStringBuilder(serverConnectionString)
            csb.InitialCatalog = "master"
            Using db = VelratoReferenceDb.Open(csb.ConnectionString, "VelratoReferenceCopy",
                                            Threading.CancellationToken.None, 300, Nothing, False)
                ' Existence is judged by whether DB_ID's scalar comes back as Nothing. An existing
                ' name stops here before any DDL runs.
                If db.Scalar("SELECT DB_ID(" & VelratoReferenceSql.Lit(databaseName) & ")") IsNot Nothing Then
                    r.Status = VelratoReferenceStatus.Failed : r.Message = "The database already exists." : Return r
                End If
                If folder Is Nothing Then
                    db.NonQuery("CREATE DATABASE " & VelratoReferenceSql.Q(databaseName) & " COLLATE " & collation)
                Else
                    ' The folder is created from this process before CREATE DATABASE refers to it.
                    Directory.CreateDirectory(folder)
                    ' With folder "D:\Data" and name "Ref1", this gives "D:\Data\Ref1.mdf" and
                    ' "D:\Data\Ref1_log.ldf". Logical file names get the suffixes _data and _log.
                    Dim mdf As String = folder & "\" & databaseName & ".mdf"
                    Dim ldf As String = folder & "\" & databaseName & "_log.ldf"
                    db.NonQuery("CREATE DATABASE " & VelratoReferenceSql.Q(databaseName) & " ON PRIMARY " &
                                "(NAME = " & VelratoReferenceSql.Lit(databaseName & "_data") & ", " &
                                "FILENAME = " & VelratoReferenceSql.Lit(mdf) & ", SIZE = 8MB, FILEGROWTH = 8MB) " &
                                "LOG ON " &
                                "(NAME = " & VelratoReferenceSql.Lit(databaseName & "_log") & ", " &
                                "FILENAME = " & VelratoReferenceSql.Lit(ldf) & ", SIZE = 8MB, FILEGROWTH = 8MB) " &
                                "COLLATE " & collation)
                End If
                ' Switching to SIMPLE recovery is best effort. If it fails, the already created
                ' database stays and the result is left as it was.
                Try
                    db.NonQuery("ALTER DATABASE " & VelratoReferenceSql.Q(databaseName) & " SET RECOVERY SIMPLE")
                Catch
                End Try
            End Using
        Catch ex As Exception
            ' Any exception becomes TargetUnreachable, using only the first line of the error.
            ' This covers a malformed connection string, a failed directory creation and a failed
            ' CREATE.
            r.Status = VelratoReferenceStatus.TargetUnreachable : r.Message = VelratoReferenceSql.FirstLine(ex.Message)
        End Try
        Return r
    End Function

    ''' <summary>
    ''' Validate a data folder chosen by the operator. It must name an absolute drive
    ''' root + path, carry no SQL composition characters, be canonical under full-path
    ''' resolution (so a relative, UNC or "..", forward-slash or doubled-separator form is
    ''' refused) and sit deep enough not to BE a drive root. Returns the canonical folder to
    ''' compose, or Nothing when it cannot be trusted to be embedded in the FILENAME literal.
    ''' </summary>
    Friend Shared Function NormalizeDataFolder(folder As String) As String
        ' Blank input or input longer than 200 characters is refused before any pattern work.
        If String.IsNullOrWhiteSpace(folder) OrElse folder.Length > 200 Then Return Nothing
        ' The path must begin with a drive letter, a colon and a backslash, and contain no control
        ' characters, quotes, angle brackets, pipe, wildcards, percent or square brackets.
        ' "D:\Data" passes, while "\\srv\share" and "Data" fail.
        If Not Regex.IsMatch(folder, "^[A-Za-z]:\\[^\x00-\x1F""'<>|*?%\[\]]*$", RegexOptions.CultureInvariant) Then
            Return Nothing
        End If
        ' Trailing separators are removed so that "D:\Data\" and "D:\Data" both give "D:\Data",
        ' and CreateDatabase adds its own backslash.
        Dim trimmed As String = folder.TrimEnd("\"c)
        Try
            ' The path must already be in its full, canonical form. For example, "D:\a\..\b"
            ' resolves to "D:\b", "D:\a/b" to "D:\a\b" and "D:\\x" to "D:\x". Each differs from
            ' its input and is refused.
            If Not String.Equals(Path.GetFullPath(trimmed), trimmed, StringComparison.OrdinalIgnoreCase) Then
                Return Nothing
            End If
        Catch ex As Exception
            ' If GetFullPath throws, for example on an invalid or overlong path, the folder is
            ' refused rather than the error being propagated.
            Return Nothing
        End Try
        ' "D:\" trims to "D:", whose length of 2 is below 4, so a bare drive root is refused.
        ' Names ending in a space or a dot are refused as well.
        If trimmed.Length < 4 OrElse trimmed.EndsWith(" ", StringComparison.Ordinal) _
           OrElse trimmed.EndsWith(".", StringComparison.Ordinal) Then Return Nothing
        Return trimmed
    End Function

    ''' <summary>
    ''' Prepare the bookkeeping of an existing database so it can host a reference: create the
    ''' two schemas, the Meta and Catalog tables, the TableState registry and the guard key.
    ''' Objects that already exist under these names are left untouched.
    ''' </summary>
    Public Shared Function Initialize(targetConnectionString As String, expectedName As String) As VelratoReferenceOperationResult
        Dim r As New VelratoReferenceOperationResult()
        Try
            ' On a fresh database Meta does not exist yet, so no CONTEXT_INFO is set. When
            ' Initialize runs again, the stored key is installed first.
            Using db = OpenEngineSession(targetConnectionString, "VelratoReferenceCopy", Threading.CancellationToken.None, 300)
                Dim actual As String = Convert.ToString(db.Scalar("SELECT DB_NAME()"), CultureInfo.InvariantCulture)
                ' DB_NAME() comes from the server, so a connection string whose catalog resolves
                ' elsewhere is caught before any DDL runs.
                If Not String.Equals(actual, expectedName, StringComparison.OrdinalIgnoreCase) Then
                    r.Status = VelratoReferenceStatus.NotAReference
                    r.Message = "The connection does not point at the expected database."
                    Return r
                End If

                ' Schemas: create only when absent.
                db.NonQuery("IF SCHEMA_ID(N'velrato_ref') IS NULL EXEC(N'CREATE SCHEMA velrato_ref'); " &
                            "IF SCHEMA_ID(N'velrato_ref_stg') IS NULL EXEC(N'CREATE SCHEMA velrato_ref_stg');")

                ' Meta is a key/value store holding the identity rows Marker, DbName, CreatedUtc
                ' and GuardKey.
                db.NonQuery("IF OBJECT_ID(N'velrato_ref.Meta') IS NULL " &
                            "CREATE TABLE velrato_ref.Meta(K nvarchar(100) NOT NULL PRIMARY KEY, V nvarchar(max) NULL);")

                ' The CHECK (Id = 1) primary key allows only one row. Read and the seeding insert
                ' below both address that single row.
                db.NonQuery("IF OBJECT_ID(N'velrato_ref.Catalog') IS NULL " &
                            "CREATE TABLE velrato_ref.Catalog(" &
                            "Id int NOT NULL PRIMARY KEY CHECK (Id = 1), " &
                            "SourceServer nvarchar(256) NULL, SourceDatabase nvarchar(256) NULL, " &
                            "CompanyName nvarchar(400) NULL, " &
                            "AsOfUtc datetime2(3) NULL, AsOfRule nvarchar(40) NULL, " &
                            "ConsistencyMode nvarchar(40) NULL, IsConsistent bit NOT NULL DEFAULT 0, " &
                            "SchemaFingerprint nvarchar(64) NULL, QuickSignature nvarchar(1000) NULL, " &
                            "PolicyHash nvarchar(64) NULL, " &
                            "TablesCopied int NOT NULL DEFAULT 0, TablesSkipped int NOT NULL DEFAULT 0, " &
                            "TablesFailed int NOT NULL DEFAULT 0, AttachmentsEnabled bit NOT NULL DEFAULT 0, " &
                            "LastRefreshStartedUtc datetime2(3) NULL, LastRefreshEndedUtc datetime2(3) NULL, " &
                            "LastVerifiedUtc datetime2(3) NULL, LastError nvarchar(max) NULL, " &
                            "IsUsable bit NOT NULL DEFAULT 0, " &
                            "CreatedUtc datetime2(3) NOT NULL DEFAULT SYSUTCDATETIME(), " &
                            "EngineVersion int NOT NULL DEFAULT 1);")

                ' TableState holds one row per source table, keyed by schema and table name.
                db.NonQuery("IF OBJECT_ID(N'velrato_ref.TableState') IS NULL " &
                            "CREATE TABLE velrato_ref.TableState(" &
                            "SchemaName sysname NOT NULL, TableName sysname NOT NULL, " &
                            "Ordinal int NOT NULL DEFAULT 0, Included bit NOT NULL DEFAULT 0, " &
                            "SkipReason nvarchar(400) NULL, PlanHash nvarchar(64) NULL, " &
                            "StageDdl nvarchar(max) NULL, CopyColumns nvarchar(max) NULL, " &
                            "FpGroups nvarchar(max) NULL, MaxExpr nvarchar(1000) NULL, " &
                            "OrderBy nvarchar(2000) NULL, InsertColumns nvarchar(max) NULL, " &
                            "InsertSelect nvarchar(max) NULL, HasIdentity bit NOT NULL DEFAULT 0, " &
                            "IsLate bit NOT NULL DEFAULT 0, ExcludedInfo nvarchar(max) NULL, " &
                            "LiveFp nvarchar(2000) NULL, LiveStampUtc datetime2(3) NULL, " &
                            "StagedFp nvarchar(2000) NULL, StagedStampUtc datetime2(3) NULL, " &
                            "RowsCopied bigint NOT NULL DEFAULT 0, " &
                            "LastCopiedUtc datetime2(3) NULL, LastError nvarchar(max) NULL, " &
                            "CONSTRAINT PK_velrato_ref_TableState PRIMARY KEY (SchemaName, TableName));")

                ' Identity: database name and a per-reference guard key, stored in velrato_ref.Meta.
                Dim kb(23) As Byte
                ' 24 random bytes become 48 hex characters, which is what ReadGuardKey demands and
                ' well within CONTEXT_INFO's 128-byte limit.
                Using rng = RandomNumberGenerator.Create()
                    rng.GetBytes(kb)
                End Using
                ' Plain identity stamps, written only when absent.
                Dim ps() As SqlParameter = {
                    New SqlParameter("@db", SqlDbType.NVarChar, 256) With {.Value = actual},
                    New SqlParameter("@key", SqlDbType.NVarChar, 100) With {.Value = VelratoReferenceSql.ToHex(kb)},
                    New SqlParameter("@marker", SqlDbType.NVarChar, 100) With {.Value = MarkerValue}}
                ' Every insert is guarded by IF NOT EXISTS, so a repeated Initialize keeps the
                ' original Marker, DbName, CreatedUtc and GuardKey. The freshly generated key
                ' above is discarded when a key already exists. Style 126 stores CreatedUtc as ISO
                ' 8601 text. Seeding Catalog row 1 lets Read find a row right after
                ' initialization.
                db.NonQuery("IF NOT EXISTS (SELECT 1 FROM velrato_ref.Meta WHERE K = N'Marker') " &
                            "INSERT velrato_ref.Meta(K, V) VALUES (N'Marker', @marker); " &
                            "IF NOT EXISTS (SELECT 1 FROM velrato_ref.Meta WHERE K = N'DbName') " &
                            "INSERT velrato_ref.Meta(K, V) VALUES (N'DbName', @db); " &
                            "IF NOT EXISTS (SELECT 1 FROM velrato_ref.Meta WHERE K = N'CreatedUtc') " &
                            "INSERT velrato_ref.Meta(K, V) VALUES (N'CreatedUtc', CONVERT(nvarchar(40), SYSUTCDATETIME(), 126)); " &
                            "IF NOT EXISTS (SELECT 1 FROM velrato_ref.Meta WHERE K = N'GuardKey') " &
                            "INSERT velrato_ref.Meta(K, V) VALUES (N'GuardKey', @key); " &
                            "IF NOT EXISTS (SELECT 1 FROM velrato_ref.Catalog WHERE Id = 1) " &
                            "INSERT velrato_ref.Catalog(Id) VALUES (1);",
                            0, ps)
            End Using
        Catch ex As Exception
            ' As in CreateDatabase, any failure is reported as TargetUnreachable with the first
            ' message line.
            r.Status = VelratoReferenceStatus.TargetUnreachable : r.Message = VelratoReferenceSql.FirstLine(ex.Message)
        End Try
        Return r
    End Function

    ''' <summary>Read the engine state recorded inside the reference (velrato_ref.Catalog).</summary>
    Public Shared Function Read(targetConnectionString As String) As VelratoReferenceInfo
        Dim info As New VelratoReferenceInfo()
        Try
            Using db = VelratoReferenceDb.Open(targetConnectionString, "VelratoReferenceCopy", Threading.CancellationToken.None, 60, Nothing, False)
                ' A database without the Catalog table is returned as the fresh info object, with
                ' no further reads.
                If db.Scalar("SELECT OBJECT_ID(N'velrato_ref.Catalog')") Is Nothing Then Return info
                ' SingleRow matches the single-row rule enforced by the Catalog CHECK constraint.
                Using rdr = db.OpenReader(
                    "SELECT SourceServer, SourceDatabase, CompanyName, AsOfUtc, AsOfRule, ConsistencyMode, " &
                    "IsConsistent, SchemaFingerprint, QuickSignature, PolicyHash, TablesCopied, TablesSkipped, " &
                    "TablesFailed, AttachmentsEnabled, LastRefreshStartedUtc, LastRefreshEndedUtc, LastVerifiedUtc, " &
                    "LastError, IsUsable, CreatedUtc FROM velrato_ref.Catalog WHERE Id = 1",
                    60, CommandBehavior.SingleRow)
                    Dim r = rdr.Reader
                    ' If row 1 is missing, Exists is not set here and the other fields keep their
                    ' initial values.
                    If r.Read() Then
                        info.Exists = True
                        info.SourceServer = Txt(r, 0)
                        info.SourceDatabase = Txt(r, 1)
                        info.CompanyName = Txt(r, 2)
                        info.AsOfUtc = Dt(r, 3)
                        info.AsOfRule = Txt(r, 4)
                        info.ConsistencyMode = Txt(r, 5)
                        info.IsConsistent = Not r.IsDBNull(6) AndAlso r.GetBoolean(6)
                        info.SchemaFingerprint = Txt(r, 7)
                        info.QuickSignature = Txt(r, 8)
                        info.PolicyHash = Txt(r, 9)
                        ' These counters and the bit flags at ordinals 13 and 18 are NOT NULL in
                        ' the table Initialize creates, so they are read without a DBNull test.
                        info.TablesCopied = r.GetInt32(10)
                        info.TablesSkipped = r.GetInt32(11)
                        info.TablesFailed = r.GetInt32(12)
                        info.AttachmentsEnabled = r.GetBoolean(13)
                        info.LastRefreshStartedUtc = Dt(r, 14)
                        info.LastRefreshEndedUtc = Dt(r, 15)
                        info.LastVerifiedUtc = Dt(r, 16)
                        info.LastError = Txt(r, 17)
                        info.IsUsable = r.GetBoolean(18)
                        info.CreatedUtc = Dt(r, 19)
                    End If
                End Using
            End Using
        Catch
            ' Any error, whether connecting, reading or converting, is folded into Exists = False
            ' and the exception is discarded.
            info.Exists = False
        End Try
        Return info
    End Function

    ''' <summary>
    ''' NULL maps to an empty string, so callers of Read cannot tell a NULL column from an empty
    ''' one.
    ''' </summary>
    Private Shared Function Txt(r As SqlDataReader, i As Integer) As String
        If r.IsDBNull(i) Then Return String.Empty
        Return Convert.ToString(r.GetValue(i), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' datetime2 values arrive with Kind Unspecified. SpecifyKind labels them as UTC without
    ''' shifting the clock value, which matches the SYSUTCDATETIME source.
    ''' </summary>
    Private Shared Function Dt(r As SqlDataReader, i As Integer) As Date?
        If r.IsDBNull(i) Then Return Nothing
        Return DateTime.SpecifyKind(r.GetDateTime(i), DateTimeKind.Utc)
    End Function

    ''' <summary>
    ''' Open the engine's connection: a reference session with the stored guard material
    ''' installed as context information, so the rowset guards may pass their owner door. The
    ''' returned connection is open, reusable, and guarded for the whole engine SESSION; the
    ''' CONTEXT_INFO teardown belongs to the release paths and to disposal.
    ''' </summary>
    Friend Shared Function OpenEngineSession(targetConnectionString As String, applicationName As String,
                                             token As Threading.CancellationToken, timeoutSeconds As Integer) As VelratoReferenceDb
        ' If this method returns normally, the caller owns the returned connection and must
        ' dispose it.
        Dim db = VelratoReferenceDb.Open(targetConnectionString, applicationName, token, timeoutSeconds, Nothing, False)
        Try
            Dim guard As String = ReadGuardKey(db)
            ' The guard is at most 48 checked hex characters, so concatenating it into the SET
            ' statement yields a plain binary literal. An empty guard leaves CONTEXT_INFO
            ' untouched.
            If Not String.IsNullOrEmpty(guard) Then db.NonQuery("SET CONTEXT_INFO 0x" & guard)
            Return db
        Catch
            ' If reading the key or setting CONTEXT_INFO fails, the connection is disposed before
            ' the exception is rethrown, so it does not leak.
            db.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>The stored guard material as hex, or an empty string.</summary>
    Friend Shared Function ReadGuardKey(db As VelratoReferenceDb) As String
        ' When Meta is absent, as on a not-yet-initialized database, the result is empty rather
        ' than an error.
        If db.Scalar("SELECT OBJECT_ID(N'velrato_ref.Meta')") Is Nothing Then Return String.Empty
        Dim v = db.Scalar("SELECT V FROM velrato_ref.Meta WHERE K = N'GuardKey'")
        If v Is Nothing Then Return String.Empty
        Dim hex As String = Convert.ToString(v, CultureInfo.InvariantCulture)
        ' Only exactly 48 lowercase hex digits (24 bytes) are accepted. Uppercase, other lengths
        ' or other characters all yield an empty string, and the session then runs without
        ' CONTEXT_INFO.
        If Not Regex.IsMatch(hex, "^[0-9a-f]{48}$") Then Return String.Empty
        Return hex
    End Function

    ''' <summary>
    ''' Drop the whole reference database — the only way to remove the bookkeeping it carries.
    ''' It is irrevocable and is refused outright unless the identity proof holds.
    ''' </summary>
    Public Shared Function DropReference(targetConnectionString As String, expectedName As String) As VelratoReferenceOperationResult
        Dim r As New VelratoReferenceOperationResult()
        Dim dbName As String = Nothing
        Dim masterConnectionString As String = Nothing
        Try
            Dim csb As New SqlConnectionStringBuilder(targetConnectionString)
            Dim catalog As String = csb.InitialCatalog
            ' The first checks use the connection string alone. The catalog it names must be
            ' non-blank and match expectedName, ignoring case, before any connection is opened.
            If String.IsNullOrWhiteSpace(expectedName) OrElse String.IsNullOrWhiteSpace(catalog) _
               OrElse Not String.Equals(catalog, expectedName, StringComparison.OrdinalIgnoreCase) Then
                r.Status = VelratoReferenceStatus.NotAReference
                r.Message = "Refused: the connection does not name the expected database." : Return r
            End If
            ' System database names are refused outright, whatever markers they might contain.
            Select Case catalog.ToLowerInvariant()
                Case "master", "model", "msdb", "tempdb", "distribution"
                    r.Status = VelratoReferenceStatus.NotAReference : r.Message = "Refused: system database." : Return r
            End Select
            Using db = VelratoReferenceDb.Open(targetConnectionString, "VelratoReferenceCopy",
                                            Threading.CancellationToken.None, 60, Nothing, False)
                ' Without Meta there is no marker to check, so the database is refused rather than
                ' dropped.
                If db.Scalar("SELECT OBJECT_ID(N'velrato_ref.Meta')") Is Nothing Then
                    r.Status = VelratoReferenceStatus.NotAReference
                    r.Message = "Refused: the database has no reference marker." : Return r
                End If
                ' Convert.ToString turns a missing row (Nothing) into an empty string, which then
                ' fails the ordinal marker comparison.
                Dim marker As String = Convert.ToString(db.Scalar("SELECT V FROM velrato_ref.Meta WHERE K = N'Marker'"), CultureInfo.InvariantCulture)
                Dim metaDb As String = Convert.ToString(db.Scalar("SELECT V FROM velrato_ref.Meta WHERE K = N'DbName'"), CultureInfo.InvariantCulture)
                Dim serverDb As String = Convert.ToString(db.Scalar("SELECT DB_NAME()"), CultureInfo.InvariantCulture)
                ' SERVERPROPERTY('MachineName') is compared with the local computer name, so only
                ' an instance running on this computer can be dropped.
                Dim machine As String = Convert.ToString(db.Scalar("SELECT CAST(SERVERPROPERTY('MachineName') AS nvarchar(128))"), CultureInfo.InvariantCulture)
                If Not String.Equals(marker, MarkerValue, StringComparison.Ordinal) Then
                    r.Status = VelratoReferenceStatus.NotAReference
                    r.Message = "Refused: the marker is missing or foreign." : Return r
                End If
                ' Both the stored DbName and the live DB_NAME() must equal expectedName, ignoring
                ' case.
                If Not String.Equals(metaDb, expectedName, StringComparison.OrdinalIgnoreCase) _
                   OrElse Not String.Equals(serverDb, expectedName, StringComparison.OrdinalIgnoreCase) Then
                    r.Status = VelratoReferenceStatus.NotAReference
                    r.Message = "Refused: the database name differs from the marker." : Return r
                End If
                If Not String.Equals(machine, Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then
                    r.Status = VelratoReferenceStatus.NotAReference
                    r.Message = "Refused: the instance is not on this computer." : Return r
                End If
                ' The name actually dropped is the one the server reported, not the text from the
                ' connection string.
                dbName = serverDb
            End Using
            ' A database cannot be dropped while the connection is using it, so phase two
            ' reconnects through master.
            csb.InitialCatalog = "master"
            masterConnectionString = csb.ConnectionString
        Catch ex As Exception
            ' Any exception during verification is a refusal. Nothing has been changed at this
            ' point.
            r.Status = VelratoReferenceStatus.Failed : r.Message = "Refused: " & VelratoReferenceSql.FirstLine(ex.Message) : Return r
        End Try

        Try
            Using mdb = VelratoReferenceDb.Open(masterConnectionString, "VelratoReferenceCopy",
                                             Threading.CancellationToken.None, 300, Nothing, False)
                ' SINGLE_USER WITH ROLLBACK IMMEDIATE disconnects other sessions and rolls back
                ' their work, so DROP DATABASE is not blocked by open connections.
                mdb.NonQuery("ALTER DATABASE " & VelratoReferenceSql.Q(dbName) &
                             " SET SINGLE_USER WITH ROLLBACK IMMEDIATE")
                mdb.NonQuery("DROP DATABASE " & VelratoReferenceSql.Q(dbName))
            End Using
        Catch ex As Exception
            ' If the drop phase fails, the result carries only the first line of the error. The
            ' database may still be in single-user mode if only the DROP failed.
            r.Status = VelratoReferenceStatus.Failed
            r.Message = VelratoReferenceSql.FirstLine(ex.Message)
        End Try
        Return r
    End Function

End Class

''' <summary>Result of guard installation.</summary>
Public NotInheritable Class VelratoReferenceGuardResult
    ''' <summary>
    ''' Status starts as Ok and Message as empty, so a result that nobody changes reports success.
    ''' </summary>
    Public Property Status As VelratoReferenceStatus = VelratoReferenceStatus.Ok
    Public Property Message As String = String.Empty
    Public Property TablesGuarded As Integer
    Public Property TablesAllowListed As Integer
    Public Property TriggersCreated As Integer
    Public Property TriggersReplaced As Integer
    Public Property TriggersRemoved As Integer
    Public Property DdlTriggerPresent As Boolean
    ''' <summary>
    ''' Notes cannot be replaced; callers append to the list that is created with the object.
    ''' </summary>
    Public ReadOnly Property Notes As New List(Of String)
End Class

''' <summary>Result of guard verification.</summary>
Public NotInheritable Class VelratoReferenceGuardVerifyResult
    ''' <summary>
    ''' Status defaults to Ok, but Passed is a Boolean that starts False. A verification has to set
    ''' Passed explicitly to report success.
    ''' </summary>
    Public Property Status As VelratoReferenceStatus = VelratoReferenceStatus.Ok
    Public Property Message As String = String.Empty
    Public Property Passed As Boolean
    Public Property GuardedTables As Integer
    Public Property WritesRefused As Integer
    Public Property AllowListedTables As Integer
    Public Property AllowListedAccepted As Integer
    Public Property InsertProbesSkipped As Integer
    Public Property DdlRefused As Boolean
    ''' <summary>
    ''' Failures is a read-only reference to a list created with the object, and entries are added
    ''' to it.
    ''' </summary>
    Public ReadOnly Property Failures As New List(Of String)
End Class
