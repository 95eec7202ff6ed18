' Helpers for a fiscal-year rollover that read and write the `TblFiscalYearRollover` run record
' and the single-row database state, and build opening balances. Opening balances come either from
' the posted ledger, routed through the resolved account map into position, retained-earnings and
' equity accounts, or from a stored snapshot for a run. Backups are written and verified through a
' master connection, and the path actually used is returned to the caller. A verified backup can
' then be restored as a clone under a new name. Archive names are picked by reusing, dropping or
' suffixing existing databases. Every method receives a connection string or a caller's connection
' and transaction, and the methods share state only through the database.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO

Partial Public NotInheritable Class SilaFiscalYearClosingService
    ''' <summary>
    ''' Sums `ma` minus `da` per `TreeID` up to `toDate`, then routes each account by its map codes.
    ''' OCI wins over performance, and performance wins over position. Rows with none of the three
    ''' codes are dropped. For example, performance rows of 100 and -30 add 70 to the
    ''' retained-earnings tree, while an OCI row of 50 with component RES adds 50 to RES's equity
    ''' target.
    ''' </summary>
    Private Shared Function LoadConceptualOpeningBalances(connectionString As String, fromDate As Date, toDate As Date) As Dictionary(Of Long, Decimal)
        Dim balances As New Dictionary(Of Long, Decimal)
        ' The LEFT JOIN plus `MAX(ISNULL(...,''))` yields one set of codes per `TreeID`, empty for
        ' unmapped accounts. Documents with `IsQaidLast = 1` count only when dated before
        ' `fromDate`, so such documents inside the range are left out.
        Dim dt = ExecuteTableValue(connectionString, ResolvedAccountMapCte() & " SELECT q.TreeID,SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) Amount," &
            "MAX(ISNULL(r.PositionCode,'')) PositionCode,MAX(ISNULL(r.PerformanceCode,'')) PerformanceCode,MAX(ISNULL(r.OciCode,'')) OciCode," &
            "MAX(ISNULL(r.EquityComponentCode,'')) EquityComponentCode FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
            "LEFT JOIN ResolvedMap r ON r.TreeID=q.TreeID WHERE n.DocumentDate<=@ToDate " & ActiveFilter("q", "n") &
            " AND (ISNULL(n.IsQaidLast,0)<>1 OR n.DocumentDate<@FromDate) GROUP BY q.TreeID",
            Parameter("@FromDate", SqlDbType.Date, fromDate, 0), Parameter("@ToDate", SqlDbType.Date, toDate, 0))
        ' Starts at zero. It collects every performance-coded amount, which is added to the
        ' retained-earnings tree after the loop.
        Dim performance As Decimal
        Dim equityTargets = LoadEquityTargets(connectionString)
        For Each row As DataRow In dt.Rows
            Dim treeID = ToLong(row("TreeID"))
            Dim amount = ToDecimal(row("Amount"))
            If ToText(row("OciCode")) <> "" Then
                Dim equityComponent = ToText(row("EquityComponentCode"))
                ' An OCI account whose equity component has no confirmed equity target stops the
                ' whole load, rather than losing the amount silently.
                If Not equityTargets.ContainsKey(equityComponent) Then
                    Throw New Exception("لا يوجد حساب حقوق ملكية مقابل لمكون OCI: " & equityComponent)
                End If
                Dim equityTarget = equityTargets(equityComponent)
                ' The target key is created on first use, so OCI amounts from several source
                ' accounts accumulate into one equity account.
                If Not balances.ContainsKey(equityTarget) Then balances(equityTarget) = 0D
                balances(equityTarget) += amount
            ElseIf ToText(row("PerformanceCode")) <> "" Then
                performance += amount
            ElseIf ToText(row("PositionCode")) <> "" Then
                If Not balances.ContainsKey(treeID) Then balances(treeID) = 0D
                balances(treeID) += amount
            End If
        Next
        ' When no positive tree id comes back, the accumulated performance total is not added to
        ' any account.
        Dim retainedTree = LoadRetainedEarningsTree(connectionString)
        If retainedTree > 0 Then
            If Not balances.ContainsKey(retainedTree) Then balances(retainedTree) = 0D
            balances(retainedTree) += performance
        End If
        Return balances
    End Function

    ''' <summary>
    ''' Maps each equity component code, compared case-insensitively, to a confirmed equity position
    ''' account that has no performance or OCI code. `ORDER BY TreeID` combined with first-wins
    ''' insertion picks the lowest `TreeID`. For example, if component RES maps to trees 410 and
    ''' 405, 405 is used.
    ''' </summary>
    Private Shared Function LoadEquityTargets(connectionString As String) As Dictionary(Of String, Long)
        Dim targets As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
        Dim dt = ExecuteTableValue(connectionString, ResolvedAccountMapCte() & " SELECT r.TreeID,r.EquityComponentCode " &
            "FROM ResolvedMap r WHERE r.IsConfirmed=1 AND ISNULL(r.EquityComponentCode,'')<>'' " &
            "AND ISNULL(r.PositionCode,'') LIKE 'EQUITY%' AND ISNULL(r.PerformanceCode,'')='' AND ISNULL(r.OciCode,'')='' ORDER BY r.TreeID")
        For Each row As DataRow In dt.Rows
            Dim componentCode = ToText(row("EquityComponentCode"))
            If Not targets.ContainsKey(componentCode) Then targets(componentCode) = ToLong(row("TreeID"))
        Next
        Return targets
    End Function

    ''' <summary>
    ''' Reads the opening amounts saved for a run. `GROUP BY` makes each `TreeID` appear once, so
    ''' plain assignment is enough and nothing needs accumulating.
    ''' </summary>
    Private Shared Function LoadSnapshotOpeningBalances(connectionString As String, runID As Long) As Dictionary(Of Long, Decimal)
        Dim balances As New Dictionary(Of Long, Decimal)
        Dim dt = ExecuteTableValue(connectionString, "SELECT TreeID,SUM(OpeningAmount) Amount FROM dbo.TblFiscalYearRolloverBalance " &
            "WHERE RolloverID=@RunID GROUP BY TreeID", Parameter("@RunID", SqlDbType.BigInt, runID, 0))
        For Each row As DataRow In dt.Rows
            balances(ToLong(row("TreeID"))) = ToDecimal(row("Amount"))
        Next
        Return balances
    End Function

    ''' <summary>
    ''' Returns a pair of empty strings when the tree is missing. NULL number or name columns also
    ''' become empty through `ISNULL`.
    ''' </summary>
    Private Shared Function LoadTreeIdentity(connectionString As String, treeID As Long) As Tuple(Of String, String)
        Dim dt = ExecuteTableValue(connectionString, "SELECT TOP(1) ISNULL(TreeNum,N'') TreeNum,ISNULL(TreeName,N'') TreeName " &
            "FROM dbo.TblTree WHERE TreeID=@TreeID", Parameter("@TreeID", SqlDbType.BigInt, treeID, 0))
        If dt.Rows.Count = 0 Then Return Tuple.Create("", "")
        Return Tuple.Create(ToText(dt.Rows(0)("TreeNum")), ToText(dt.Rows(0)("TreeName")))
    End Function

    ''' <summary>
    ''' Returns `Nothing` when the period is absent or marked deleted, so callers must check before
    ''' reading columns.
    ''' </summary>
    Private Shared Function LoadPeriodDirect(connectionString As String, periodID As Long) As DataRow
        Dim dt = ExecuteTableValue(connectionString, "SELECT TOP(1) * FROM dbo.TblFinancialStatementPeriod WHERE PeriodID=@PeriodID AND ISNULL(Del,0)<>1", Parameter("@PeriodID", SqlDbType.BigInt, periodID, 0))
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Picks the highest `VersionNo` among issues with `StatusCode` 2 for the period, or returns
    ''' `Nothing` when there is none.
    ''' </summary>
    Private Shared Function LoadApprovedIssue(connectionString As String, periodID As Long) As DataRow
        Dim dt = ExecuteTableValue(connectionString, "SELECT TOP(1) IssueID,VersionNo,LedgerFingerprint,HasAccountingExceptions,ExceptionApproved,ExceptionReason " &
            "FROM dbo.TblFinancialStatementIssue WHERE PeriodID=@PeriodID AND StatusCode=2 ORDER BY VersionNo DESC",
            Parameter("@PeriodID", SqlDbType.BigInt, periodID, 0))
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Reads the first settings row. It returns `Nothing` when the table is empty or the value is
    ''' NULL, otherwise the date with its time part removed.
    ''' </summary>
    Private Shared Function LoadYearStartDate(connectionString As String) As Date?
        Dim value = ExecuteScalarValue(connectionString, "SELECT TOP(1) YearStartDate FROM dbo.TblProgSetting")
        If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
        Return Convert.ToDateTime(value).Date
    End Function

    ''' <summary>
    ''' Returns `Nothing` when the run id has no row.
    ''' </summary>
    Private Shared Function LoadRun(connectionString As String, runID As Long) As DataRow
        Dim dt = ExecuteTableValue(connectionString, "SELECT TOP(1) * FROM dbo.TblFiscalYearRollover WHERE RolloverID=@RunID", Parameter("@RunID", SqlDbType.BigInt, runID, 0))
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction. Zero ids are stored as NULL, so passing 0 clears those
    ''' columns. An empty archive name keeps the stored one, while an empty error clears
    ''' `LastError`. `CompletedDate` is stamped only when the status is `Completed` and is otherwise
    ''' kept.
    ''' </summary>
    Private Shared Sub UpdateRun(connection As SqlConnection, transaction As SqlTransaction, runID As Long, status As SilaFiscalYearClosingRunStatus, closingQaidID As Long, openingQaidID As Long, archiveName As String, newPeriodID As Long, errorText As String)
        NonQuery(connection, transaction, "UPDATE dbo.TblFiscalYearRollover SET StatusCode=@Status,ClosingQaidID=NULLIF(@Closing,0),OpeningQaidID=NULLIF(@Opening,0),ArchiveDatabaseName=COALESCE(NULLIF(@Archive,N''),ArchiveDatabaseName),NewPeriodID=NULLIF(@NewPeriodID,0),LastError=NULLIF(@Error,N''),CompletedDate=CASE WHEN @Status=@Completed THEN SYSDATETIME() ELSE CompletedDate END WHERE RolloverID=@RunID",
            Parameter("@Status", SqlDbType.Int, CInt(status), 0), Parameter("@Closing", SqlDbType.BigInt, closingQaidID, 0), Parameter("@Opening", SqlDbType.BigInt, openingQaidID, 0),
            Parameter("@Archive", SqlDbType.NVarChar, If(archiveName, ""), 128), Parameter("@NewPeriodID", SqlDbType.BigInt, newPeriodID, 0), Parameter("@Error", SqlDbType.NVarChar, If(errorText, ""), -1),
            Parameter("@Completed", SqlDbType.Int, CInt(SilaFiscalYearClosingRunStatus.Completed), 0), Parameter("@RunID", SqlDbType.BigInt, runID, 0))
    End Sub

    ''' <summary>
    ''' Uses its own connection with no transaction, so the status is committed at once, independent
    ''' of any transaction the caller has open.
    ''' </summary>
    Private Shared Sub SetRunStatus(connectionString As String, runID As Long, status As SilaFiscalYearClosingRunStatus)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            NonQuery(connection, Nothing, "UPDATE dbo.TblFiscalYearRollover SET StatusCode=@Status WHERE RolloverID=@RunID", Parameter("@Status", SqlDbType.Int, CInt(status), 0), Parameter("@RunID", SqlDbType.BigInt, runID, 0))
        End Using
    End Sub

    Private Shared Sub SaveBackupPaths(connectionString As String, runID As Long, backupPath1 As String, backupPath2 As String)
        ' Empty error texts make `SaveBackupResults` store NULL errors and set
        ' `BackupOverrideUsed` to 0.
        SaveBackupResults(connectionString, runID, backupPath1, backupPath2, "", "")
    End Sub

    Private Shared Sub SaveBackupResults(connectionString As String, runID As Long, backupPath1 As String, backupPath2 As String, backupError1 As String, backupError2 As String)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' `BackupOverrideUsed` becomes 1 when either backup error is non-empty, recording that
            ' the run went on despite a failed backup.
            NonQuery(connection, Nothing, "UPDATE dbo.TblFiscalYearRollover SET BackupPath1=@Path1,BackupPath2=@Path2,BackupError1=NULLIF(@Error1,N''),BackupError2=NULLIF(@Error2,N''),BackupOverrideUsed=CASE WHEN @Error1<>N'' OR @Error2<>N'' THEN 1 ELSE 0 END WHERE RolloverID=@RunID",
                Parameter("@Path1", SqlDbType.NVarChar, backupPath1, 1000), Parameter("@Path2", SqlDbType.NVarChar, backupPath2, 1000), Parameter("@Error1", SqlDbType.NVarChar, If(backupError1, ""), -1), Parameter("@Error2", SqlDbType.NVarChar, If(backupError2, ""), -1), Parameter("@RunID", SqlDbType.BigInt, runID, 0))
        End Using
    End Sub

    ''' <summary>
    ''' Same update as `SetRunStatus`, but enlisted in the caller's transaction, so it rolls back
    ''' with that transaction.
    ''' </summary>
    Private Shared Sub UpdateRunStatus(connection As SqlConnection, transaction As SqlTransaction, runID As Long, status As SilaFiscalYearClosingRunStatus)
        NonQuery(connection, transaction, "UPDATE dbo.TblFiscalYearRollover SET StatusCode=@Status WHERE RolloverID=@RunID",
            Parameter("@Status", SqlDbType.Int, CInt(status), 0), Parameter("@RunID", SqlDbType.BigInt, runID, 0))
    End Sub

    Private Shared Sub TryMarkFailed(connectionString As String, runID As Long, message As String)
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                NonQuery(connection, Nothing, "UPDATE dbo.TblFiscalYearRollover SET StatusCode=@Status,LastError=@Error WHERE RolloverID=@RunID AND StatusCode<>@Completed",
                    Parameter("@Status", SqlDbType.Int, CInt(SilaFiscalYearClosingRunStatus.FailedSafeToRetry), 0), Parameter("@Error", SqlDbType.NVarChar, message, -1),
                    Parameter("@RunID", SqlDbType.BigInt, runID, 0), Parameter("@Completed", SqlDbType.Int, CInt(SilaFiscalYearClosingRunStatus.Completed), 0))
            End Using
        Catch
        End Try
    End Sub

    Private Shared Sub SetDatabaseState(connection As SqlConnection, transaction As SqlTransaction, state As SilaFiscalDatabaseState, runID As Long, reason As String)
        ' `TblFiscalYearDatabaseState` is kept as one row with `StateID` 1. The MERGE updates that
        ' row or creates it on first use, recording the run, the reason and the current user.
        NonQuery(connection, transaction, "MERGE dbo.TblFiscalYearDatabaseState AS target USING(SELECT CAST(1 AS int) StateID) source ON target.StateID=source.StateID " &
            "WHEN MATCHED THEN UPDATE SET StateCode=@State,RolloverID=@RunID,Reason=@Reason,ChangedUser=@UserID,ChangedDate=SYSDATETIME() " &
            "WHEN NOT MATCHED THEN INSERT(StateID,StateCode,RolloverID,Reason,ChangedUser,ChangedDate) VALUES(1,@State,@RunID,@Reason,@UserID,SYSDATETIME());",
            Parameter("@State", SqlDbType.Int, CInt(state), 0), Parameter("@RunID", SqlDbType.BigInt, runID, 0), Parameter("@Reason", SqlDbType.NVarChar, reason, 500), Parameter("@UserID", SqlDbType.BigInt, CurrentUserID(), 0))
    End Sub

    ''' <summary>
    ''' Tries the requested directory first, then the instance default data path. In each directory
    ''' it tries a compressed backup, then an uncompressed one. On the first backup that passes
    ''' verification, `filePath` is replaced with the path actually used. If every attempt fails,
    ''' the last `SqlException` is thrown. Other exception types propagate at once.
    ''' </summary>
    Private Shared Sub BackupAndVerify(connectionString As String, ByRef filePath As String)
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        Dim initialCatalog As String = builder.InitialCatalog
        Using master As New SqlConnection(BuildMasterConnectionString(connectionString))
            master.Open()

            Dim backupDirectories As New List(Of String) From {Path.GetDirectoryName(filePath)}
            Try
                Dim serverDataDirectory As String = ToText(ExecuteScalarOnOpenConnection(master,
                    "SELECT CONVERT(nvarchar(4000),SERVERPROPERTY('InstanceDefaultDataPath'))"))
                ' Trailing backslashes are trimmed and the comparison ignores case, so the same
                ' folder is not tried twice.
                If serverDataDirectory <> "" AndAlso Not backupDirectories.Contains(serverDataDirectory.TrimEnd("\"c), StringComparer.OrdinalIgnoreCase) Then
                    backupDirectories.Add(serverDataDirectory.TrimEnd("\"c))
                End If
            Catch
            End Try

            Dim fileName As String = Path.GetFileName(filePath)
            Dim compressionUnavailable As SqlException = Nothing
            For Each backupDirectory In backupDirectories
                For Each useCompression In {True, False}
                    Dim backupPath As String = Path.Combine(backupDirectory, fileName)
                    ' The path is embedded as a T-SQL literal, so single quotes are doubled to
                    ' keep the statement valid.
                    Dim escapedPath As String = backupPath.Replace("'", "''")
                    Try
                        ' `COPY_ONLY` leaves the server's regular backup sequence untouched, and
                        ' `INIT` overwrites existing backup sets in the file. `CHECKSUM` followed
                        ' by `RESTORE VERIFYONLY` confirms that the file is readable before it
                        ' counts as a success.
                        Using command As New SqlCommand("BACKUP DATABASE " & QuoteIdentifier(initialCatalog) &
                                " TO DISK=N'" & escapedPath & "' WITH COPY_ONLY,INIT," &
                                If(useCompression, "COMPRESSION,", "") & "CHECKSUM; RESTORE VERIFYONLY FROM DISK=N'" & escapedPath & "' WITH CHECKSUM;", master)
                            ' Zero removes the command timeout, since backups of large databases
                            ' can run long.
                            command.CommandTimeout = 0
                            command.ExecuteNonQuery()
                        End Using
                        filePath = backupPath
                        Return
                    Catch ex As SqlException
                        ' Holds the most recent failure, so the exception thrown at the end
                        ' belongs to the last attempt.
                        compressionUnavailable = ex
                        Dim compressionFeatureUnavailable As Boolean = ex.Errors.Cast(Of SqlError)().Any(Function(e) e.Number = 1844)
                        ' Error 1844 on a compressed attempt moves on to the uncompressed attempt
                        ' in the same directory. Any other failure leaves the inner loop for the
                        ' next directory. For example, D1 compressed fails with 1844, then D1
                        ' uncompressed fails with another error, then D2 compressed is tried.
                        If useCompression AndAlso compressionFeatureUnavailable Then Continue For
                        Exit For
                    End Try
                Next
            Next
            If compressionUnavailable IsNot Nothing Then Throw compressionUnavailable
        End Using
    End Sub

    ''' <summary>
    ''' Returns False with the exception message instead of throwing. `path` is reassigned only on
    ''' success, so after a failure it still holds the requested path.
    ''' </summary>
    Private Shared Function TryBackupAndVerify(connectionString As String, ByRef path As String, ByRef errorText As String) As Boolean
        errorText = ""
        Try
            BackupAndVerify(connectionString, path)
            Return True
        Catch ex As Exception
            errorText = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Restores the backup as a new database named `targetDatabase`. Its first data and log files
    ''' are moved to the instance default data and log folders, under file names built from the
    ''' target name, so they do not clash with the source database's files.
    ''' </summary>
    Private Shared Sub CloneDatabaseFromBackup(connectionString As String, backupPath As String, targetDatabase As String)
        Dim master As String = BuildMasterConnectionString(connectionString)
        Using connection As New SqlConnection(master)
            connection.Open()
            Dim files As New DataTable()
            Using command As New SqlCommand("RESTORE FILELISTONLY FROM DISK=@Path", connection)
                command.CommandTimeout = 0
                command.Parameters.Add("@Path", SqlDbType.NVarChar, 4000).Value = backupPath
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(files)
                End Using
            End Using
            ' In `RESTORE FILELISTONLY` output, `Type` D marks a data file and L marks a log file.
            ' Only the first of each is used.
            Dim dataFileRow = files.AsEnumerable().FirstOrDefault(Function(row) ToText(row("Type")) = "D")
            Dim logRow = files.AsEnumerable().FirstOrDefault(Function(row) ToText(row("Type")) = "L")
            If dataFileRow Is Nothing OrElse logRow Is Nothing Then Throw New Exception("تعذر قراءة ملفات النسخة الاحتياطية.")
            Dim dataDirectory As String = ToText(ExecuteScalarOnOpenConnection(connection, "SELECT CONVERT(nvarchar(4000),SERVERPROPERTY('InstanceDefaultDataPath'))"))
            Dim logDirectory As String = ToText(ExecuteScalarOnOpenConnection(connection, "SELECT CONVERT(nvarchar(4000),SERVERPROPERTY('InstanceDefaultLogPath'))"))
            ' Both default paths are needed to build the `MOVE` targets, so the restore is not
            ' attempted without them.
            If dataDirectory = "" OrElse logDirectory = "" Then Throw New Exception("تعذر تحديد مسار ملفات SQL Server.")
            Dim dataFileName As String = Path.Combine(dataDirectory, targetDatabase & ".mdf")
            Dim logFileName As String = Path.Combine(logDirectory, targetDatabase & "_log.ldf")
            Using command As New SqlCommand("RESTORE DATABASE " & QuoteIdentifier(targetDatabase) & " FROM DISK=@Path WITH MOVE @LogicalData TO @DataFile,MOVE @LogicalLog TO @LogFile,RECOVERY,CHECKSUM;", connection)
                command.CommandTimeout = 0
                command.Parameters.Add("@Path", SqlDbType.NVarChar, 4000).Value = backupPath
                command.Parameters.Add("@LogicalData", SqlDbType.NVarChar, 128).Value = ToText(dataFileRow("LogicalName"))
                command.Parameters.Add("@LogicalLog", SqlDbType.NVarChar, 128).Value = ToText(logRow("LogicalName"))
                command.Parameters.Add("@DataFile", SqlDbType.NVarChar, 4000).Value = dataFileName
                command.Parameters.Add("@LogFile", SqlDbType.NVarChar, 4000).Value = logFileName
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Finds the latest non-deleted document date across the three document tables, ignoring dates
    ''' more than one year after the current server date. `MAX` skips the NULLs that empty tables
    ''' produce. Any error yields `Nothing`.
    ''' </summary>
    Private Shared Function LoadLastDocumentDate(connectionString As String) As Date?
        Try
            Dim value = ExecuteScalarValue(connectionString, "SELECT MAX(d) FROM(SELECT MAX(DocumentDate) d FROM dbo.TblFatora WHERE ISNULL(Del,0)<>1 AND DocumentDate<=DATEADD(year,1,GETDATE()) UNION ALL " &
                "SELECT MAX(DocumentDate) FROM dbo.TblQaidNo WHERE ISNULL(Del,0)<>1 AND DocumentDate<=DATEADD(year,1,GETDATE()) UNION ALL " &
                "SELECT MAX(DocumentDate) FROM dbo.TblEsal WHERE ISNULL(Del,0)<>1 AND DocumentDate<=DATEADD(year,1,GETDATE())) x")
            If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
            Return Convert.ToDateTime(value, CultureInfo.InvariantCulture).Date
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the requested name if it is free, or if a leftover from failed runs could be
    ''' dropped. Otherwise it returns the first free name with a suffix from `_2` to `_99`, for
    ''' example `_3` when the base name and `_2` exist. Beyond 99 it falls back to a timestamp
    ''' suffix without checking whether that name is free.
    ''' </summary>
    Private Shared Function FreeArchiveName(connectionString As String, databaseName As String) As String
        If Not DatabaseExists(connectionString, databaseName) Then Return databaseName
        If TryDropLeftoverArchive(connectionString, databaseName) Then Return databaseName
        For index = 2 To 99
            Dim candidate As String = NormalizeDatabaseName(databaseName & "_" & index.ToString(CultureInfo.InvariantCulture))
            If Not DatabaseExists(connectionString, candidate) Then Return candidate
        Next
        Return NormalizeDatabaseName(databaseName & "_" & Date.Now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Drops an existing database only when it is not the current catalog and it is named by at
    ''' least one run that is not completed and by no completed run. Returns True only if the
    ''' database is gone afterwards. Any error returns False, so the caller falls back to a suffixed
    ''' name.
    ''' </summary>
    Private Shared Function TryDropLeftoverArchive(connectionString As String, databaseName As String) As Boolean
        Try
            Dim currentDatabase As String = New SqlConnectionStringBuilder(connectionString).InitialCatalog
            If String.Equals(currentDatabase, databaseName, StringComparison.OrdinalIgnoreCase) Then Return False
            ' When the rollover table does not exist in the current database, the query yields 0,
            ' so nothing is dropped.
            Dim hasOwnFailedRun As Long = ToLong(ExecuteScalarValue(connectionString,
                "IF OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NULL SELECT 0 ELSE " &
                "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblFiscalYearRollover WHERE ArchiveDatabaseName=@Name AND StatusCode<>@Completed) " &
                "AND NOT EXISTS(SELECT 1 FROM dbo.TblFiscalYearRollover WHERE ArchiveDatabaseName=@Name AND StatusCode=@Completed) " &
                "THEN 1 ELSE 0 END",
                Parameter("@Name", SqlDbType.NVarChar, databaseName, 128), Parameter("@Completed", SqlDbType.Int, CInt(SilaFiscalYearClosingRunStatus.Completed), 0)))
            If hasOwnFailedRun <> 1 Then Return False

            Using connection As New SqlConnection(BuildMasterConnectionString(connectionString))
                connection.Open()
                Dim quotedName As String = QuoteIdentifier(NormalizeDatabaseName(databaseName))
                ' `SINGLE_USER WITH ROLLBACK IMMEDIATE` disconnects other sessions so that `DROP
                ' DATABASE` can proceed. The `DB_ID` check skips the statements when the database
                ' is already gone.
                Using command As New SqlCommand("IF DB_ID(@Name) IS NOT NULL BEGIN " &
                    "ALTER DATABASE " & quotedName & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE;" &
                    "DROP DATABASE " & quotedName & "; END", connection)
                    command.CommandTimeout = 0
                    command.Parameters.Add(Parameter("@Name", SqlDbType.NVarChar, databaseName, 128))
                    command.ExecuteNonQuery()
                End Using
            End Using
            ' Pooled connections to the dropped database are discarded, so later opens from the
            ' pool do not reuse connections to a database that no longer exists.
            SqlConnection.ClearAllPools()
            RemoveArchiveRegistration(databaseName)
            Return Not DatabaseExists(connectionString, databaseName)
        Catch
            Return False
        End Try
    End Function
End Class
