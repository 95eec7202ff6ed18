' Manages the database side of a fiscal-year rollover: archive databases, the central registry of
' company years, local rollover tables and shared SQL helpers. Registry writes go through
' BuildCentralConnectionString, which is either the online server string or one built from local
' settings. Server-level work (existence checks, read-only switching, backup-path lookup) is
' redirected to master through BuildMasterConnectionString. Archive names pass
' NormalizeDatabaseName and then QuoteIdentifier before they are spliced into DDL, because DDL
' cannot take parameters. Several cleanup and registry updates swallow their own errors, so a
' rollover carries on when they fail.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFiscalYearClosingService

    ''' <summary>
    ''' Undoes an archive registration. Only registry rows whose StateCode is not 1 are deleted, so
    ''' the active database's row (state 1, written by UpdateActiveRegistry) survives even when
    ''' given its name.
    ''' </summary>
    Private Shared Sub RemoveArchiveRegistration(ByVal databaseName As String)
        Try
            Using cn As New SqlConnection(BuildCentralConnectionString())
                cn.Open()
                ' Each statement first checks that its table exists, so a central database without
                ' these tables raises no error. The COMPANY row is removed only while DB_ID(@Name)
                ' is NULL, meaning no database of that name exists on the central server.
                NonQuery(cn, Nothing, "IF OBJECT_ID(N'dbo.TblCompanyFinancialYearRegistry',N'U') IS NOT NULL DELETE FROM dbo.TblCompanyFinancialYearRegistry WHERE DatabaseName=@Name AND StateCode<>1;" & "IF OBJECT_ID(N'dbo.COMPANY',N'U') IS NOT NULL AND DB_ID(@Name) IS NULL " & "DELETE FROM dbo.COMPANY WHERE databasename=@Name;",
                    Parameter("@Name", SqlDbType.NVarChar, databaseName, 128))
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Marks earlier runs for the same period as failed so a new attempt can start. Any errors are
    ''' swallowed.
    ''' </summary>
    Private Shared Sub AbandonUnfinishedRuns(ByVal connectionString As String, ByVal periodID As Long, ByVal periodToDate As Date)
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' Status 8 is written as failed and 7 is left alone as completed; every other
                ' status is overwritten. LastError gets the note appended after " | " and is cut
                ' to 4000 characters. When periodID is 0 or less, rows match only on PeriodToDate;
                ' otherwise they match on either PeriodID or PeriodToDate.
                Using cmd As New SqlCommand("UPDATE dbo.TblFiscalYearRollover SET StatusCode=@Failed,LastError=LEFT(ISNULL(LastError+N' | ',N'')+N'تُركت وبدأت محاولة جديدة',4000) WHERE StatusCode NOT IN(@Failed,@Completed) AND ((@PeriodID>0 AND PeriodID=@PeriodID) OR PeriodToDate=@PeriodToDate)", cn)
                    cmd.Parameters.Add(Parameter("@Failed", SqlDbType.Int, 8, 0))
                    cmd.Parameters.Add(Parameter("@Completed", SqlDbType.Int, 7, 0))
                    cmd.Parameters.Add(Parameter("@PeriodID", SqlDbType.BigInt, periodID, 0))
                    cmd.Parameters.Add(Parameter("@PeriodToDate", SqlDbType.Date, periodToDate, 0))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch
        End Try
    End Sub

#Region "Archive database"
    ''' <summary>
    ''' Guard run before an archive is created, so an existing database with the proposed name is
    ''' never reused or overwritten.
    ''' </summary>
    Private Shared Sub AssertDatabaseDoesNotExist(ByVal connectionString As String, ByVal databaseName As String)
        If DatabaseExists(connectionString, databaseName) Then
            Throw New Exception("قاعدة الأرشيف المقترحة موجودة بالفعل: " & databaseName)
        End If
    End Sub

    ''' <summary>
    ''' Queries sys.databases through master, so the check works whichever catalog the given
    ''' connection string names.
    ''' </summary>
    Private Shared Function DatabaseExists(ByVal connectionString As String, ByVal databaseName As String) As Boolean
        Return ToLong(ExecuteScalarValue(BuildMasterConnectionString(connectionString), "SELECT COUNT(1) FROM sys.databases WHERE name=@Name",
            Parameter("@Name", SqlDbType.NVarChar, databaseName, 128))) <> 0
    End Function

    ''' <summary>
    ''' Records a new archive database in the central registry with StateCode 2, linking it to the
    ''' current active database and to this rollover run.
    ''' </summary>
    Private Shared Sub RegisterArchive(ByVal databaseName As String, ByVal companyName As String, ByVal analysis As VelratoFiscalYearClosingAnalysisResult, ByVal runID As Long)
        Dim centralConnectionString As String = BuildCentralConnectionString()
        ' The active database is the InitialCatalog of the default connection string, not of the
        ' archive.
        Dim activeDatabaseName As String = New SqlConnectionStringBuilder(VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing)).InitialCatalog
        Using cn As New SqlConnection(centralConnectionString)
            cn.Open()
            ' The alias registration and the registry MERGE share one transaction. If either
            ' throws, the transaction is disposed uncommitted and neither change remains.
            Using tx As SqlTransaction = cn.BeginTransaction()
                ' With a blank companyName, the alias name is the database name plus the closing
                ' year. For example "Arch1" with PeriodToDate in 2023 gives "Arch1 - 2023". The
                ' registry DisplayName below falls back to the bare database name instead.
                VelratoCompanyBusinessRegistry.RegisterFiscalAlias(cn, tx, activeDatabaseName, databaseName, If(String.IsNullOrWhiteSpace(companyName), databaseName & " - " & analysis.PeriodToDate.Year.ToString(), companyName.Trim()))
                ' MERGE keyed on DatabaseName, so registering the same archive again updates its
                ' row instead of hitting the UNIQUE constraint. FiscalYear comes from the year of
                ' PeriodToDate.
                NonQuery(cn, tx, "MERGE dbo.TblCompanyFinancialYearRegistry AS target USING(SELECT @DatabaseName DatabaseName) source ON target.DatabaseName=source.DatabaseName WHEN MATCHED THEN UPDATE SET DisplayName=@CompanyName,FiscalYear=@FiscalYear,StateCode=2,RolloverID=@RunID,ActiveDatabaseName=@ActiveDatabase,PeriodFromDate=@FromDate,PeriodToDate=@ToDate WHEN NOT MATCHED THEN INSERT(DatabaseName,DisplayName,FiscalYear,StateCode,RolloverID,ActiveDatabaseName,PeriodFromDate,PeriodToDate,CreatedDate) VALUES(@DatabaseName,@CompanyName,@FiscalYear,2,@RunID,@ActiveDatabase,@FromDate,@ToDate,SYSDATETIME());", Parameter("@DatabaseName", SqlDbType.NVarChar, databaseName, 128), Parameter("@CompanyName", SqlDbType.NVarChar, If(String.IsNullOrWhiteSpace(companyName), databaseName, companyName.Trim()), 250), Parameter("@FiscalYear", SqlDbType.Int, analysis.PeriodToDate.Year, 0), Parameter("@RunID", SqlDbType.BigInt, runID, 0), Parameter("@ActiveDatabase", SqlDbType.NVarChar, activeDatabaseName, 128), Parameter("@FromDate", SqlDbType.Date, analysis.PeriodFromDate, 0), Parameter("@ToDate", SqlDbType.Date, analysis.PeriodToDate, 0))
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Changes only the state of an existing registry row. A missing row or any failure has no
    ''' effect on the caller.
    ''' </summary>
    Private Shared Sub UpdateArchiveRegistryState(ByVal databaseName As String, ByVal stateCode As Integer)
        Try
            Using cn As New SqlConnection(BuildCentralConnectionString())
                cn.Open()
                NonQuery(cn, Nothing, "UPDATE dbo.TblCompanyFinancialYearRegistry SET StateCode=@State WHERE DatabaseName=@DatabaseName",
                    Parameter("@State", SqlDbType.Int, stateCode, 0), Parameter("@DatabaseName", SqlDbType.NVarChar, databaseName, 128))
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Upserts the active database's registry row with StateCode 1 and the new period. FiscalYear
    ''' here comes from fromDate.Year. For a period running April 2024 to March 2025 that is 2024,
    ''' while RegisterArchive would record 2025 for the same span. Errors are swallowed.
    ''' </summary>
    Private Shared Sub UpdateActiveRegistry(ByVal connectionString As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal runID As Long)
        Try
            Dim activeDatabaseName As String = New SqlConnectionStringBuilder(connectionString).InitialCatalog
            Using cn As New SqlConnection(BuildCentralConnectionString())
                cn.Open()
                ' A newly inserted row uses the database name as both DisplayName and
                ' ActiveDatabaseName. A matched row keeps its existing DisplayName.
                NonQuery(cn, Nothing, "MERGE dbo.TblCompanyFinancialYearRegistry AS target USING(SELECT @DatabaseName DatabaseName) source ON target.DatabaseName=source.DatabaseName WHEN MATCHED THEN UPDATE SET FiscalYear=@FiscalYear,StateCode=1,RolloverID=@RunID,ActiveDatabaseName=@DatabaseName,PeriodFromDate=@FromDate,PeriodToDate=@ToDate WHEN NOT MATCHED THEN INSERT(DatabaseName,DisplayName,FiscalYear,StateCode,RolloverID,ActiveDatabaseName,PeriodFromDate,PeriodToDate,CreatedDate) VALUES(@DatabaseName,@DatabaseName,@FiscalYear,1,@RunID,@DatabaseName,@FromDate,@ToDate,SYSDATETIME());",
                    Parameter("@DatabaseName", SqlDbType.NVarChar, activeDatabaseName, 128), Parameter("@FiscalYear", SqlDbType.Int, fromDate.Year, 0), Parameter("@RunID", SqlDbType.BigInt, runID, 0),
                    Parameter("@FromDate", SqlDbType.Date, fromDate, 0), Parameter("@ToDate", SqlDbType.Date, toDate, 0))
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Switches a whole database between read-only and read-write from master. The name is
    ''' validated and bracket-quoted because ALTER DATABASE cannot take it as a parameter.
    ''' </summary>
    Private Shared Sub SetDatabaseUpdateability(ByVal connectionString As String, ByVal databaseName As String, ByVal makeReadOnly As Boolean)
        Using cn As New SqlConnection(BuildMasterConnectionString(connectionString))
            cn.Open()
            ' WITH ROLLBACK IMMEDIATE rolls back and disconnects other sessions in that database,
            ' so the ALTER does not wait on open transactions.
            Dim sql As String = "ALTER DATABASE " & QuoteIdentifier(NormalizeDatabaseName(databaseName)) & If(makeReadOnly, " SET READ_ONLY WITH ROLLBACK IMMEDIATE", " SET READ_WRITE WITH ROLLBACK IMMEDIATE")
            Using cmd As New SqlCommand(sql, cn)
                ' A timeout of 0 lets the ALTER run without a client-side time limit.
                cmd.CommandTimeout = 0
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Pooled connections to the database may have been cut by the rollback, so all pools are
        ' cleared to keep stale connections from being handed out.
        SqlConnection.ClearAllPools()
    End Sub

    ''' <summary>
    ''' Makes sure the central registry table is usable. Online, it only probes the table, and the
    ''' SELECT throws if the table is missing. Offline, it creates or upgrades the table and seeds
    ''' the active database's row.
    ''' </summary>
    Private Shared Sub EnsureCompanyRegistry()
        If SilaCloudRuntime.IsOnline Then
            Using cn As New SqlConnection(BuildCentralConnectionString())
                cn.Open()
                Using cmd As New SqlCommand("SELECT TOP(1) DatabaseName FROM dbo.TblCompanyFinancialYearRegistry", cn)
                    cmd.ExecuteScalar()
                End Using
            End Using
            Return
        End If

        ' The business registry schema is ensured before the financial-year registry is created.
        VelratoCompanyBusinessRegistry.EnsureSchema(BuildCentralConnectionString())
        Using cn As New SqlConnection(BuildCentralConnectionString())
            cn.Open()
            ' Idempotent DDL: the CREATE runs only when the table is missing. ActiveDatabaseName
            ' is added separately for tables that were created without it.
            Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.TblCompanyFinancialYearRegistry',N'U') IS NULL " &
                "CREATE TABLE dbo.TblCompanyFinancialYearRegistry(RegistryID bigint IDENTITY(1,1) PRIMARY KEY," &
                "DatabaseName nvarchar(128) NOT NULL UNIQUE,DisplayName nvarchar(250) NULL,FiscalYear int NULL," &
                "StateCode int NOT NULL DEFAULT(1),RolloverID bigint NULL,ActiveDatabaseName nvarchar(128) NULL," &
                "PeriodFromDate date NULL,PeriodToDate date NULL,CreatedDate datetime2(0) NOT NULL DEFAULT(SYSDATETIME()));" &
                "IF COL_LENGTH(N'dbo.TblCompanyFinancialYearRegistry',N'ActiveDatabaseName') IS NULL " &
                "ALTER TABLE dbo.TblCompanyFinancialYearRegistry ADD ActiveDatabaseName nvarchar(128) NULL;", cn)
                cmd.ExecuteNonQuery()
            End Using
            ' Seeds a state-1 row for the active database from its COMPANY entry, once only. If
            ' the COMPANY table or a matching row is missing, the insert or the error is silently
            ' skipped.
            Try
                Dim activeDatabaseName As String = New SqlConnectionStringBuilder(VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing)).InitialCatalog
                NonQuery(cn, Nothing, "IF NOT EXISTS(SELECT 1 FROM dbo.TblCompanyFinancialYearRegistry WHERE DatabaseName=@DatabaseName) " &
                    "INSERT INTO dbo.TblCompanyFinancialYearRegistry(DatabaseName,DisplayName,StateCode,ActiveDatabaseName,CreatedDate) " &
                    "SELECT @DatabaseName,COMPANY,1,@DatabaseName,SYSDATETIME() " &
                    "FROM dbo.COMPANY WHERE databasename=@DatabaseName",
                    Parameter("@DatabaseName", SqlDbType.NVarChar, activeDatabaseName, 128))
            Catch
            End Try
        End Using
    End Sub
#End Region

#Region "Schema"
    ''' <summary>
    ''' Adds the fiscal-year permission columns to TblSecurity on the given open connection. Returns
    ''' True if at least one of them was missing before this call.
    ''' </summary>
    Private Shared Function EnsureSecurityColumns(ByVal connection As SqlConnection) As Boolean
        ' Order matters: AllowSameDatabaseClose comes before AllowFiscalYearZeroOnly, so it
        ' already exists when the backfill below reads it.
        Dim columnNames() As String = {"AllowFiscalYearRollover", "AllowSameDatabaseClose", "AllowFiscalYearZeroOnly", "AllowReopenFiscalYear", "AllowPostPriorYearAdjustment"}
        Dim addedColumn As Boolean = False
        For Each columnName As String In columnNames
            Dim columnAdded As Boolean = False
            Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',@ColumnName) IS NULL THEN 0 ELSE 1 END", connection)
                cmd.Parameters.Add("@ColumnName", SqlDbType.NVarChar, 128).Value = columnName
                ' Absence is checked before the add, so columnAdded reflects this call and not an
                ' earlier one.
                If Convert.ToInt32(cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 0 Then
                    addedColumn = True
                    columnAdded = True
                End If
            End Using
            ' The ALTER runs as dynamic SQL under the COL_LENGTH guard, so it executes only when
            ' the column is absent. DEFAULT(0) WITH VALUES sets existing rows to 0. The column and
            ' constraint names come straight from the fixed array.
            Using cmd As New SqlCommand("IF COL_LENGTH(N'dbo.TblSecurity',@ColumnName) IS NULL " &
                "EXEC(N'ALTER TABLE dbo.TblSecurity ADD " & QuoteIdentifier(columnName) & " bit NOT NULL " &
                "CONSTRAINT DF_TblSecurity_" & columnName & " DEFAULT(0) WITH VALUES');", connection)
                cmd.Parameters.Add("@ColumnName", SqlDbType.NVarChar, 128).Value = columnName
                cmd.ExecuteNonQuery()
            End Using
            ' A freshly added AllowFiscalYearZeroOnly copies AllowSameDatabaseClose, so users who
            ' already had that permission keep an equal one. The backfill never runs again once
            ' the column exists.
            If columnAdded AndAlso String.Equals(columnName, "AllowFiscalYearZeroOnly", StringComparison.OrdinalIgnoreCase) Then
                Using cmd As New SqlCommand("UPDATE dbo.TblSecurity SET AllowFiscalYearZeroOnly=CASE WHEN ISNULL(AllowSameDatabaseClose,0)=1 THEN 1 ELSE 0 END", connection)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        Next
        Return addedColumn
    End Function

    ''' <summary>
    ''' Builds one idempotent script for the local rollover tables. Each CREATE is guarded by an
    ''' existence check, and the later statements add or relax columns on tables that were created
    ''' without them.
    ''' </summary>
    Private Shared Function LocalSchemaSql() As String
        ' Fresh CREATEs already include the columns the later ALTERs add, so on a new database
        ' those ALTERs find the columns present and do nothing. Named defaults WITH VALUES fill
        ' NOT NULL additions on existing rows.
        Return String.Join(Environment.NewLine, {
            "IF OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NULL",
            "CREATE TABLE dbo.TblFiscalYearRollover(",
            " RolloverID bigint IDENTITY(1,1) PRIMARY KEY,PeriodID bigint NULL,ApprovedIssueID bigint NULL,",
            " ModeCode int NOT NULL,OpeningModeCode int NOT NULL DEFAULT(0),CreateArchiveClosingJournal bit NOT NULL DEFAULT(0),",
            " StatusCode int NOT NULL,ArchiveDatabaseName nvarchar(128) NULL,",
            " PeriodFromDate date NOT NULL,PeriodToDate date NOT NULL,NewPeriodFromDate date NOT NULL,NewPeriodToDate date NOT NULL,",
            " ApprovedFingerprint varchar(64) NULL,ClosingQaidID bigint NULL,OpeningQaidID bigint NULL,NewPeriodID bigint NULL,",
            " BackupPath1 nvarchar(1000) NULL,BackupPath2 nvarchar(1000) NULL,",
            " BackupError1 nvarchar(max) NULL,BackupError2 nvarchar(max) NULL,BackupOverrideUsed bit NOT NULL DEFAULT(0),",
            " OpeningFallbackMessage nvarchar(max) NULL,",
            " HasAccountingOverride bit NOT NULL DEFAULT(0),OverrideReason nvarchar(1000) NULL,",
            " OverrideUser bigint NULL,OverrideDate datetime2(0) NULL,OverrideDetails nvarchar(max) NULL,",
            " LastError nvarchar(max) NULL,CreatedUser bigint NULL,CreatedDate datetime2(0) NOT NULL DEFAULT(SYSDATETIME()),CompletedDate datetime2(0) NULL);",
            "IF OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance',N'U') IS NULL",
            "CREATE TABLE dbo.TblFiscalYearRolloverBalance(",
            " BalanceID bigint IDENTITY(1,1) PRIMARY KEY,RolloverID bigint NOT NULL,TreeID bigint NOT NULL,",
            " TreeCostID bigint NOT NULL DEFAULT(0),CurrID bigint NOT NULL DEFAULT(0),CurrSarf decimal(28,9) NOT NULL DEFAULT(1),",
            " ClosingAmount decimal(28,3) NOT NULL DEFAULT(0),OpeningAmount decimal(28,3) NOT NULL DEFAULT(0),",
            " PositionCode varchar(50) NULL,PerformanceCode varchar(50) NULL,OciCode varchar(50) NULL,EquityComponentCode varchar(50) NULL);",
            "IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance') AND name=N'UX_FiscalRolloverBalance')",
            " CREATE UNIQUE INDEX UX_FiscalRolloverBalance ON dbo.TblFiscalYearRolloverBalance(RolloverID,TreeID,TreeCostID,CurrID,CurrSarf);",
            "IF OBJECT_ID(N'dbo.TblFiscalYearRolloverInventory',N'U') IS NULL",
            "CREATE TABLE dbo.TblFiscalYearRolloverInventory(",
            " InventoryID bigint IDENTITY(1,1) PRIMARY KEY,RolloverID bigint NOT NULL,ItemID bigint NOT NULL,StoreID bigint NOT NULL DEFAULT(0),",
            " Quantity decimal(28,6) NOT NULL DEFAULT(0),UnitCost decimal(28,6) NOT NULL DEFAULT(0),TotalCost decimal(28,3) NOT NULL DEFAULT(0));",
            "IF OBJECT_ID(N'dbo.TblFiscalYearAdjustment',N'U') IS NULL",
            "CREATE TABLE dbo.TblFiscalYearAdjustment(",
            " AdjustmentID bigint IDENTITY(1,1) PRIMARY KEY,RolloverID bigint NOT NULL,ApprovedIssueID bigint NOT NULL,",
            " StatusCode int NOT NULL DEFAULT(1),Reason nvarchar(500) NOT NULL,PostedQaidID bigint NULL,",
            " CreatedUser bigint NULL,CreatedDate datetime2(0) NOT NULL DEFAULT(SYSDATETIME()),ApprovedUser bigint NULL,ApprovedDate datetime2(0) NULL);",
            "IF OBJECT_ID(N'dbo.TblFiscalYearAdjustmentLine',N'U') IS NULL",
            "CREATE TABLE dbo.TblFiscalYearAdjustmentLine(",
            " AdjustmentLineID bigint IDENTITY(1,1) PRIMARY KEY,AdjustmentID bigint NOT NULL,TreeID bigint NOT NULL,",
            " OldAmount decimal(28,3) NOT NULL,CorrectedAmount decimal(28,3) NOT NULL,DifferenceAmount decimal(28,3) NOT NULL);",
            "IF OBJECT_ID(N'dbo.TblFiscalYearDatabaseState',N'U') IS NULL",
            "CREATE TABLE dbo.TblFiscalYearDatabaseState(",
            " StateID int NOT NULL PRIMARY KEY,StateCode int NOT NULL,RolloverID bigint NULL,Reason nvarchar(500) NULL,",
            " ChangedUser bigint NULL,ChangedDate datetime2(0) NOT NULL DEFAULT(SYSDATETIME()));",
            "IF COL_LENGTH(N'dbo.TblQaidNo',N'RolloverID') IS NULL ALTER TABLE dbo.TblQaidNo ADD RolloverID bigint NULL;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'BackupPath1') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD BackupPath1 nvarchar(1000) NULL;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'BackupPath2') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD BackupPath2 nvarchar(1000) NULL;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningModeCode') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD OpeningModeCode int NOT NULL CONSTRAINT DF_TblFiscalYearRollover_OpeningMode DEFAULT(0) WITH VALUES;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'CreateArchiveClosingJournal') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD CreateArchiveClosingJournal bit NOT NULL CONSTRAINT DF_TblFiscalYearRollover_ArchiveClosing DEFAULT(0) WITH VALUES;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'BackupError1') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD BackupError1 nvarchar(max) NULL;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'BackupError2') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD BackupError2 nvarchar(max) NULL;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'BackupOverrideUsed') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD BackupOverrideUsed bit NOT NULL CONSTRAINT DF_TblFiscalYearRollover_BackupOverride DEFAULT(0) WITH VALUES;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningFallbackMessage') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD OpeningFallbackMessage nvarchar(max) NULL;",
            "IF EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblFiscalYearRollover') AND name=N'PeriodID' AND is_nullable=0) ALTER TABLE dbo.TblFiscalYearRollover ALTER COLUMN PeriodID bigint NULL;",
            "IF EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblFiscalYearRollover') AND name=N'ApprovedIssueID' AND is_nullable=0) ALTER TABLE dbo.TblFiscalYearRollover ALTER COLUMN ApprovedIssueID bigint NULL;",
            "IF EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblFiscalYearRollover') AND name=N'ApprovedFingerprint' AND is_nullable=0) ALTER TABLE dbo.TblFiscalYearRollover ALTER COLUMN ApprovedFingerprint varchar(64) NULL;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'HasAccountingOverride') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD HasAccountingOverride bit NOT NULL CONSTRAINT DF_TblFiscalYearRollover_HasOverride DEFAULT(0) WITH VALUES;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OverrideReason') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD OverrideReason nvarchar(1000) NULL;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OverrideUser') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD OverrideUser bigint NULL;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OverrideDate') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD OverrideDate datetime2(0) NULL;",
            "IF COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OverrideDetails') IS NULL ALTER TABLE dbo.TblFiscalYearRollover ADD OverrideDetails nvarchar(max) NULL;",
            "IF COL_LENGTH(N'dbo.TblQaidNo',N'IsQaidLast') IS NULL ALTER TABLE dbo.TblQaidNo ADD IsQaidLast bigint NULL CONSTRAINT DF_TblQaidNo_IsQaidLast DEFAULT(0) WITH VALUES;",
            "IF COL_LENGTH(N'dbo.TblFatora',N'RolloverID') IS NULL ALTER TABLE dbo.TblFatora ADD RolloverID bigint NULL;",
            "IF COL_LENGTH(N'dbo.TblFinancialStatementPeriod',N'FiscalClosingRunID') IS NULL ALTER TABLE dbo.TblFinancialStatementPeriod ADD FiscalClosingRunID bigint NULL;",
            "IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblQaidNo') AND name=N'IX_TblQaidNo_Rollover')",
            " CREATE INDEX IX_TblQaidNo_Rollover ON dbo.TblQaidNo(RolloverID,IsQaidFirst,IsQaidLast);"})
    End Function
#End Region

    ''' <summary>
    ''' Returns a SQL fragment starting with " AND ", so it can be appended to an existing WHERE
    ''' clause. It excludes rows whose line or header is flagged Del or DocumentWait, and NULL flags
    ''' count as 0. ActiveFilter("d","h") yields conditions on d.Del, d.DocumentWait, h.Del and
    ''' h.DocumentWait. The aliases are concatenated unescaped.
    ''' </summary>
    Private Shared Function ActiveFilter(ByVal lineAlias As String, ByVal headerAlias As String) As String
        Return " AND ISNULL(" & lineAlias & ".Del,0)<>1 AND ISNULL(" & lineAlias & ".DocumentWait,0)<>1" &
               " AND ISNULL(" & headerAlias & ".Del,0)<>1 AND ISNULL(" & headerAlias & ".DocumentWait,0)<>1 "
    End Function
    ''' <summary>
    ''' Rejects a null request before resolving its connection string through the shared schema
    ''' service.
    ''' </summary>
    Private Shared Function ResolveConnection(ByVal request As SilaFiscalYearClosingRequest) As String
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString(request.ConnectionString)
    End Function
    ''' <summary>
    ''' Points a base connection string at a validated database name. Read-only intent sets
    ''' ApplicationIntent=ReadOnly for read-only work on that database.
    ''' </summary>
    Private Shared Function BuildDatabaseConnectionString(ByVal baseConnection As String, ByVal databaseName As String, ByVal useReadOnlyIntent As Boolean) As String
        Dim builder As New SqlConnectionStringBuilder(baseConnection) With {.InitialCatalog = NormalizeDatabaseName(databaseName)}
        If useReadOnlyIntent Then builder.ApplicationIntent = ApplicationIntent.ReadOnly
        Return builder.ConnectionString
    End Function
    ''' <summary>
    ''' Server-wide queries and ALTER DATABASE run from master, so they do not depend on, or hold
    ''' open, the target database.
    ''' </summary>
    Private Shared Function BuildMasterConnectionString(ByVal connectionString As String) As String
        Dim builder As New SqlConnectionStringBuilder(connectionString) With {.InitialCatalog = "master"}
        Return builder.ConnectionString
    End Function
    ''' <summary>
    ''' Online, the configured server string is returned unchanged. Offline, it is built from the
    ''' local server and company-database settings.
    ''' </summary>
    Private Shared Function BuildCentralConnectionString() As String
        If SilaCloudRuntime.IsOnline Then Return VelratoConnectionSettings.CnServer

        Dim builder As New SqlConnectionStringBuilder With {
            .DataSource = VelratoConnectionSettings.server_name,
            .InitialCatalog = VelratoConnectionSettings.Company_db
        }
        ' A blank login name selects Windows integrated security. Otherwise SQL authentication
        ' uses the stored login and password.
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
    ''' Builds a unique .bak path named prefix + databaseName + "_" + a timestamp to milliseconds.
    ''' The invariant culture keeps the digits culture-independent.
    ''' </summary>
    Private Shared Function BuildBackupPath(ByVal connectionString As String, ByVal prefix As String, ByVal databaseName As String) As String
        Dim root As String = ""
        Try
            Using cn As New SqlConnection(BuildMasterConnectionString(connectionString))
                cn.Open()
                ' The path comes from the SQL Server instance, so it lies on the server's machine.
                ' Any failure leaves root empty.
                root = ToText(ExecuteScalarOnOpenConnection(cn,
                    "SELECT CONVERT(nvarchar(4000),SERVERPROPERTY('InstanceDefaultBackupPath'))"))
            End Using
        Catch
        End Try
        ' Fallback is a DATA folder under the application's startup path on the client machine,
        ' created if it does not exist.
        If root = "" Then
            root = IO.Path.Combine(Application.StartupPath, "DATA")
            If Not IO.Directory.Exists(root) Then IO.Directory.CreateDirectory(root)
        End If
        Return IO.Path.Combine(root, prefix & databaseName & "_" & DateTime.Now.ToString("yyyyMMdd_HHmmss_fff", Globalization.CultureInfo.InvariantCulture) & ".bak")
    End Function
    ''' <summary>
    ''' Trims the name and accepts 1 to 128 characters, the limit of a SQL Server identifier. Null
    ''' becomes "" and is rejected. Characters other than letters, digits, underscore and hyphen
    ''' throw.
    ''' </summary>
    Private Shared Function NormalizeDatabaseName(ByVal value As String) As String
        Dim cleanValue As String = (If(value, "")).Trim()
        If cleanValue = "" OrElse cleanValue.Length > 128 Then Throw New Exception("اسم قاعدة الأرشيف غير صحيح.")
        For Each character As Char In cleanValue
            ' Char.IsLetterOrDigit accepts Unicode letters and digits, so non-Latin names such as
            ' Arabic ones pass. Spaces, dots and brackets fail.
            If Not Char.IsLetterOrDigit(character) AndAlso character <> "_"c AndAlso character <> "-"c Then
                Throw New Exception("اسم قاعدة الأرشيف يقبل الحروف والأرقام والشرطة فقط.")
            End If
        Next
        Return cleanValue
    End Function
    ''' <summary>
    ''' Wraps a name in brackets and doubles any "]", so "a]b" becomes "[a]]b]" and cannot close the
    ''' identifier early.
    ''' </summary>
    Private Shared Function QuoteIdentifier(ByVal value As String) As String
        Return "[" & value.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Matches by name in sys.tables of the current database, in any schema. This overload passes
    ''' the transaction because commands on a connection with an open transaction must enlist in it.
    ''' </summary>
    Private Shared Function TableExists(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal tableName As String) As Boolean
        Return ToLong(Scalar(connection, transaction, "SELECT COUNT(1) FROM sys.tables WHERE name=@Name", Parameter("@Name", SqlDbType.NVarChar, tableName, 128))) <> 0
    End Function
    ''' <summary>
    ''' Same check as above, but opening its own connection to the given database.
    ''' </summary>
    Private Shared Function TableExists(ByVal connectionString As String, ByVal tableName As String) As Boolean
        Return ToLong(ExecuteScalarValue(connectionString, "SELECT COUNT(1) FROM sys.tables WHERE name=@Name", Parameter("@Name", SqlDbType.NVarChar, tableName, 128))) <> 0
    End Function


    ''' <summary>
    ''' Runs parameterless SQL on a connection the caller already opened, using the command's
    ''' default timeout rather than Scalar's 240 seconds.
    ''' </summary>
    Private Shared Function ExecuteScalarOnOpenConnection(ByVal connection As SqlConnection, ByVal sql As String) As Object
        Using cmd As New SqlCommand(sql, connection)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Opens a short-lived connection, runs Scalar without a transaction and closes the connection
    ''' when the value is returned.
    ''' </summary>
    Private Shared Function ExecuteScalarValue(ByVal connectionString As String, ByVal sql As String, ByVal ParamArray parameters() As SqlParameter) As Object
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Return Scalar(cn, Nothing, sql, parameters)
        End Using
    End Function
    ''' <summary>
    ''' Same pattern as ExecuteScalarValue but returns a DataTable. The table is filled before the
    ''' connection closes, so it stays readable afterwards.
    ''' </summary>
    Private Shared Function ExecuteTableValue(ByVal connectionString As String, ByVal sql As String, ByVal ParamArray parameters() As SqlParameter) As DataTable
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Return Table(cn, Nothing, sql, parameters)
        End Using
    End Function
    ''' <summary>
    ''' Shared scalar executor with a 240-second timeout. The transaction may be Nothing when the
    ''' connection has none open.
    ''' </summary>
    Private Shared Function Scalar(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal sql As String, ByVal ParamArray parameters() As SqlParameter) As Object
        Using cmd As New SqlCommand(sql, connection, transaction)
            cmd.CommandTimeout = 240
            ' An empty ParamArray adds nothing. The check also covers callers that pass Nothing
            ' explicitly.
            If parameters IsNot Nothing Then cmd.Parameters.AddRange(parameters)
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Class
