' Defines row classes for a database's branch marker, seed lineage, server link and watermarks,
' plus a shared-only store holding the T-SQL and ADO.NET helpers that read and write them.
' BuildPlaceholderSql writes a marker row with zeroed watermarks and state 'refreshing'. TryRead
' loads the marker back, and ReadWatermarks takes the current highest IDs.
' CountBranchBornDocuments binds the stored watermarks to count documents created past them, and
' SetState flips the state flag. The marker and lineage tables are limited to one row by
' CHECK(Id=1), and every read and update here filters on Id=1.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

''' <summary>The branch marker row (<c>dbo.TblVelratoBranchServer</c>), one row per database.
''' Carries the seed times, watermarks, state (<c>active</c>/<c>refreshing</c>) and the program version.</summary>
Public NotInheritable Class VelratoBranchServerRow

    Public Property BranchID As Long
    Public Property BranchName As String = String.Empty
    Public Property CompanyBusinessId As String = String.Empty
    Public Property SeedBackupFinishedUtc As DateTime
    Public Property SeededUtc As DateTime
    ''' <summary>
    ''' A row built in code starts its watermarks at -1; a row from TryRead carries the stored
    ''' values, and the placeholder stores 0.
    ''' </summary>
    Public Property FatoraWatermark As Long = -1
    Public Property EsalWatermark As Long = -1
    Public Property QaidWatermark As Long = -1
    Public Property FinancialTxnWatermark As Long = -1

    ''' <summary>active or refreshing.</summary>
    Public Property State As String = String.Empty

    Public Property ProgramVersion As String = String.Empty
    ''' <summary>
    ''' Stays Nothing until a refresh time is stored: the placeholder writes NULL and TryRead leaves
    ''' this unset for a NULL column.
    ''' </summary>
    Public Property LastRefreshUtc As DateTime?

    Public ReadOnly Property IsActive As Boolean
        Get
            ' The comparison ignores case, so a stored 'Active' counts; 'refreshing', an empty
            ' string or any other value is not active.
            Return String.Equals(State, VelratoBranchServerStore.StateActive, StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    ''' <summary>One value combining the seed time (<see cref="SeededUtc"/>) and the last refresh time
    ''' (<see cref="LastRefreshUtc"/>, 0 until the first refresh), so it changes on every seed and refresh.</summary>
    Friend ReadOnly Property SeedStamp As String
        Get
            ' Ticks are formatted with the invariant culture, so no group separators appear. For
            ' example, seed ticks 638000000000000000 with no refresh give "638000000000000000|0",
            ' and any later refresh replaces the 0 with its own ticks.
            Return SeededUtc.Ticks.ToString(CultureInfo.InvariantCulture) & "|" & If(LastRefreshUtc.HasValue, LastRefreshUtc.Value.Ticks.ToString(CultureInfo.InvariantCulture), "0")
        End Get
    End Property

End Class

''' <summary>The branch-seed lineage row (<c>dbo.TblVelratoBranchSeedState</c>), one row per database.</summary>
Public NotInheritable Class VelratoBranchSeedState

    ''' <summary>
    ''' Primary key of dbo.TblVelratoBranchSeedLink, per CreateLinkTableSql.
    ''' </summary>
    Public Property SeedId As Guid
    Public Property SeedBackupFile As String = String.Empty
    ''' <summary>
    ''' TryReadState maps a NULL column to an empty string, so empty means no rollback backup is
    ''' recorded.
    ''' </summary>
    Public Property RollbackBackupPath As String = String.Empty
    ''' <summary>
    ''' Nothing when the column is NULL; otherwise marked as UTC by TryReadState.
    ''' </summary>
    Public Property RollbackMadeUtc As DateTime?
    Public Property SeedProgramVersion As String = String.Empty
    Public Property RegistryDatabase As String = String.Empty
    Public Property LoginName As String = String.Empty
    ''' <summary>Empty when not set.</summary>
    Public Property SecondBackupPath As String = String.Empty

End Class

''' <summary>The branch-to-server link (CompanyEngine / CompanyDatabase / CompanyLogin / CompanyPassword).</summary>
Public NotInheritable Class VelratoBranchSeedLink
    ''' <summary>
    ''' TryReadLink maps each NULL link column to an empty string, so these are never Nothing after
    ''' a read.
    ''' </summary>
    Public Property Engine As String = String.Empty
    Public Property Database As String = String.Empty
    Public Property LoginName As String = String.Empty
    Public Property Password As String = String.Empty

    Public ReadOnly Property IsComplete As Boolean
        Get
            ' Engine, database and login must hold at least one non-blank character, while the
            ' password only needs a length above zero and is not trimmed.
            Return Engine.Trim().Length > 0 AndAlso Database.Trim().Length > 0 AndAlso
                   LoginName.Trim().Length > 0 AndAlso Password.Length > 0
        End Get
    End Property
End Class

''' <summary>Watermarks read from the branch database: the highest <c>TblFatora.IDNumber</c>,
''' <c>TblEsal.IDNumber</c>, <c>TblFinancialTxn.IDNumber</c> and <c>TblQaidNo.QaidID</c>;
''' missing or empty tables read 0.</summary>
Public NotInheritable Class VelratoBranchWatermarks
    ''' <summary>
    ''' Each holds the maximum ID of its table, or 0 when the table is missing or empty, because
    ''' WatermarksSql uses ISNULL(MAX(...),0) behind an OBJECT_ID guard.
    ''' </summary>
    Public Property Fatora As Long
    Public Property Esal As Long
    Public Property Qaid As Long
    Public Property FinancialTxn As Long
End Class

''' <summary>Result of a refresh safety assessment.</summary>
Public NotInheritable Class VelratoBranchRefreshSafety
    Public Property Safe As Boolean
    Public Property PendingCount As Long
    Public Property Sentence As String = String.Empty
End Class

''' <summary>Table names, SQL and read/write helpers for the branch marker and lineage tables.</summary>
Public NotInheritable Class VelratoBranchServerStore

    Public Const TableName As String = "dbo.TblVelratoBranchServer"
    Public Const StateTableName As String = "dbo.TblVelratoBranchSeedState"
    ''' <summary>
    ''' IsActive compares against this value while ignoring case.
    ''' </summary>
    Public Const StateActive As String = "active"
    ''' <summary>
    ''' Matches the N'refreshing' literal written by BuildPlaceholderSql.
    ''' </summary>
    Public Const StateRefreshing As String = "refreshing"

    ''' <summary>The marker table's columns.</summary>
    Public Const ContractColumnsSql As String = "BranchID,BranchName,CompanyBusinessId,SeedBackupFinishedUtc,SeededUtc,FatoraWatermark,EsalWatermark,QaidWatermark,FinancialTxnWatermark,State,ProgramVersion,LastRefreshUtc"

    ''' <summary>
    ''' Spliced into the SQL constants below.
    ''' </summary>
    Friend Const CreateTableKw As String = "CREATE TABLE "
    Friend Const AlterTableKw As String = "ALTER TABLE "

    ''' <summary>
    ''' The OBJECT_ID guard makes this a no-op when the table exists. The tinyint Id key with
    ''' CHECK(Id=1) allows one row only. LastRefreshUtc is the only nullable column, and the link
    ''' columns are added later by EnsureLinkColumnsSql.
    ''' </summary>
    Public Const CreateTableSql As String =
        "IF OBJECT_ID(N'dbo.TblVelratoBranchServer',N'U') IS NULL " &
        CreateTableKw & "dbo.TblVelratoBranchServer(" &
        "Id tinyint NOT NULL CONSTRAINT PK_TblVelratoBranchServer PRIMARY KEY CONSTRAINT CK_TblVelratoBranchServer_Id CHECK(Id=1)," &
        "BranchID bigint NOT NULL,BranchName nvarchar(200) NOT NULL,CompanyBusinessId nvarchar(100) NOT NULL," &
        "SeedBackupFinishedUtc datetime2 NOT NULL,SeededUtc datetime2 NOT NULL," &
        "FatoraWatermark bigint NOT NULL,EsalWatermark bigint NOT NULL,QaidWatermark bigint NOT NULL,FinancialTxnWatermark bigint NOT NULL," &
        "State nvarchar(20) NOT NULL,ProgramVersion nvarchar(40) NOT NULL,LastRefreshUtc datetime2 NULL);"

    ''' <summary>Adds the link columns (CompanyEngine / CompanyDatabase / CompanyLogin / CompanyPassword)
    ''' to an existing marker table that lacks them, one column at a time; idempotent.</summary>
    Public Const EnsureLinkColumnsSql As String =
        "IF OBJECT_ID(N'dbo.TblVelratoBranchServer',N'U') IS NOT NULL " &
        "BEGIN " &
        "IF COL_LENGTH(N'dbo.TblVelratoBranchServer',N'CompanyEngine') IS NULL " & AlterTableKw & "dbo.TblVelratoBranchServer ADD CompanyEngine nvarchar(256) NULL; " &
        "IF COL_LENGTH(N'dbo.TblVelratoBranchServer',N'CompanyDatabase') IS NULL " & AlterTableKw & "dbo.TblVelratoBranchServer ADD CompanyDatabase nvarchar(128) NULL; " &
        "IF COL_LENGTH(N'dbo.TblVelratoBranchServer',N'CompanyLogin') IS NULL " & AlterTableKw & "dbo.TblVelratoBranchServer ADD CompanyLogin nvarchar(128) NULL; " &
        "IF COL_LENGTH(N'dbo.TblVelratoBranchServer',N'CompanyPassword') IS NULL " & AlterTableKw & "dbo.TblVelratoBranchServer ADD CompanyPassword nvarchar(128) NULL; " &
        "END;"

    ''' <summary>Idempotent creation of the per-seed server-link table.</summary>
    Public Const CreateLinkTableSql As String =
        "IF OBJECT_ID(N'dbo.TblVelratoBranchSeedLink',N'U') IS NULL " &
        CreateTableKw & "dbo.TblVelratoBranchSeedLink(" &
        "SeedId uniqueidentifier NOT NULL CONSTRAINT PK_TblVelratoBranchSeedLink PRIMARY KEY," &
        "CompanyEngine nvarchar(256) NOT NULL,CompanyDatabase nvarchar(128) NOT NULL," &
        "CompanyLogin nvarchar(128) NOT NULL,CompanyPassword nvarchar(128) NOT NULL);"

    ''' <summary>Idempotent creation of the login secret table, keyed by login name.</summary>
    Public Const CreateSecretTableSql As String =
        "IF OBJECT_ID(N'dbo.TblVelratoBranchLinkSecret',N'U') IS NULL " &
        CreateTableKw & "dbo.TblVelratoBranchLinkSecret(" &
        "LoginName nvarchar(128) NOT NULL CONSTRAINT PK_TblVelratoBranchLinkSecret PRIMARY KEY," &
        "LoginPassword nvarchar(128) NOT NULL,UpdatedUtc datetime2 NOT NULL);"

    ''' <summary>Idempotent creation of the seed-lineage table.</summary>
    Public Const CreateStateTableSql As String =
        "IF OBJECT_ID(N'dbo.TblVelratoBranchSeedState',N'U') IS NULL " &
        CreateTableKw & "dbo.TblVelratoBranchSeedState(" &
        "Id tinyint NOT NULL CONSTRAINT PK_TblVelratoBranchSeedState PRIMARY KEY CONSTRAINT CK_TblVelratoBranchSeedState_Id CHECK(Id=1)," &
        "SeedId uniqueidentifier NOT NULL,SeedBackupFile nvarchar(400) NOT NULL,RollbackBackupPath nvarchar(400) NULL,RollbackMadeUtc datetime2 NULL," &
        "SeedProgramVersion nvarchar(40) NOT NULL,RegistryDatabase nvarchar(128) NOT NULL,LoginName nvarchar(128) NOT NULL,SecondBackupPath nvarchar(400) NULL);"

    ''' <summary>Reads the watermarks.</summary>
    Public Const WatermarksSql As String =
        "DECLARE @f bigint=0,@e bigint=0,@q bigint=0,@t bigint=0; " &
        "IF OBJECT_ID(N'dbo.TblFatora',N'U') IS NOT NULL SELECT @f=ISNULL(MAX(IDNumber),0) FROM dbo.TblFatora; " &
        "IF OBJECT_ID(N'dbo.TblEsal',N'U') IS NOT NULL SELECT @e=ISNULL(MAX(IDNumber),0) FROM dbo.TblEsal; " &
        "IF OBJECT_ID(N'dbo.TblQaidNo',N'U') IS NOT NULL SELECT @q=ISNULL(MAX(QaidID),0) FROM dbo.TblQaidNo; " &
        "IF OBJECT_ID(N'dbo.TblFinancialTxn',N'U') IS NOT NULL SELECT @t=ISNULL(MAX(IDNumber),0) FROM dbo.TblFinancialTxn; " &
        "SELECT @f,@e,@q,@t;"

    ''' <summary>With the watermark parameters @f/@e/@q/@t bound by the caller, counts TblFatora, TblEsal and
    ''' TblFinancialTxn rows above their watermarks plus TblQaidNo rows above the watermark whose QaidID none
    ''' of those rows references.</summary>
    Public Const BranchBornCountSql As String =
        "DECLARE @n bigint=0,@x bigint; " &
        "DECLARE @j TABLE(QaidID bigint NOT NULL); " &
        "IF OBJECT_ID(N'dbo.TblFatora',N'U') IS NOT NULL BEGIN INSERT @j SELECT ISNULL(QaidID,0) FROM dbo.TblFatora WHERE IDNumber>@f; SET @n+=@@ROWCOUNT; END; " &
        "IF OBJECT_ID(N'dbo.TblEsal',N'U') IS NOT NULL BEGIN INSERT @j SELECT ISNULL(QaidID,0) FROM dbo.TblEsal WHERE IDNumber>@e; SET @n+=@@ROWCOUNT; END; " &
        "IF OBJECT_ID(N'dbo.TblFinancialTxn',N'U') IS NOT NULL BEGIN INSERT @j SELECT ISNULL(QaidID,0) FROM dbo.TblFinancialTxn WHERE IDNumber>@t; SET @n+=@@ROWCOUNT; END; " &
        "IF OBJECT_ID(N'dbo.TblQaidNo',N'U') IS NOT NULL BEGIN " &
        "SELECT @x=COUNT_BIG(*) FROM dbo.TblQaidNo h WHERE h.QaidID>@q AND NOT EXISTS(SELECT 1 FROM @j k WHERE k.QaidID=h.QaidID); " &
        "SET @n+=@x; END; SELECT @n;"

    ''' <summary>
    ''' The private constructor blocks instantiation, so the class is used only through its Shared
    ''' members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Builds the SQL that creates the marker table if needed and replaces its row with a placeholder
    ''' from the carry row: watermarks zeroed, state 'refreshing', no last refresh time.</summary>
    Public Shared Function BuildPlaceholderSql(carry As VelratoBranchServerRow) As String
        ' With no carry row, the placeholder gets BranchID 0, empty strings and the server's
        ' current time as SeededUtc.
        Dim id As Long = If(carry Is Nothing, 0, carry.BranchID)
        Dim name As String = If(carry Is Nothing, String.Empty, carry.BranchName)
        Dim company As String = If(carry Is Nothing, String.Empty, carry.CompanyBusinessId)
        Dim version As String = If(carry Is Nothing, String.Empty, carry.ProgramVersion)
        ' Seven fractional digits with style 126 keep the full datetime2 precision of SeededUtc.
        ' The invariant culture keeps locale separators out of the literal.
        Dim seededLiteral As String = If(carry Is Nothing, "SYSUTCDATETIME()",
            "CONVERT(datetime2,'" & carry.SeededUtc.ToString("yyyy-MM-ddTHH:mm:ss.fffffff", CultureInfo.InvariantCulture) & "',126)")
        ' One batch creates the table if missing, deletes any existing row and inserts row 1.
        ' Strings are cut to the column widths 200, 100 and 40 before Literal escapes them, so
        ' doubled quotes do not eat into the cut. SeedBackupFinishedUtc takes the server's current
        ' UTC time, and the four watermarks become 0.
        Return CreateTableSql &
            " DELETE FROM dbo.TblVelratoBranchServer; " &
            "INSERT dbo.TblVelratoBranchServer(Id,BranchID,BranchName,CompanyBusinessId,SeedBackupFinishedUtc,SeededUtc,FatoraWatermark,EsalWatermark,QaidWatermark,FinancialTxnWatermark,State,ProgramVersion,LastRefreshUtc) " &
            "VALUES(1," & id.ToString(CultureInfo.InvariantCulture) & "," & Literal(Cut(name, 200)) & "," & Literal(Cut(company, 100)) & ",SYSUTCDATETIME()," & seededLiteral & ",0,0,0,0,N'refreshing'," & Literal(Cut(version, 40)) & ",NULL);"
    End Function

    ''' <summary>Reads the marker row over an open connection; Nothing when the table or row is absent.</summary>
    Public Shared Function TryRead(connection As SqlConnection, Optional transaction As SqlTransaction = Nothing) As VelratoBranchServerRow
        ' When the table is absent the guarded SELECT never runs, so the reader gets no result
        ' set.
        Using command = New SqlCommand(
            "IF OBJECT_ID(N'dbo.TblVelratoBranchServer',N'U') IS NOT NULL " &
            "SELECT BranchID,BranchName,CompanyBusinessId,SeedBackupFinishedUtc,SeededUtc,FatoraWatermark,EsalWatermark,QaidWatermark,FinancialTxnWatermark,State,ProgramVersion,LastRefreshUtc FROM dbo.TblVelratoBranchServer WHERE Id=1", connection, transaction)
            command.CommandTimeout = 30
            Using reader = command.ExecuteReader()
                ' FieldCount is 0 when the guard skipped the SELECT, and Read is False when no
                ' Id=1 row exists; both return Nothing.
                If reader.FieldCount = 0 OrElse Not reader.Read() Then Return Nothing
                ' Ordinals follow the SELECT list. GetDateTime returns an Unspecified kind, and
                ' SpecifyKind tags it as UTC without shifting the value.
                Dim row = New VelratoBranchServerRow With {
                    .BranchID = reader.GetInt64(0), .BranchName = reader.GetString(1),
                    .CompanyBusinessId = reader.GetString(2),
                    .SeedBackupFinishedUtc = DateTime.SpecifyKind(reader.GetDateTime(3), DateTimeKind.Utc),
                    .SeededUtc = DateTime.SpecifyKind(reader.GetDateTime(4), DateTimeKind.Utc),
                    .FatoraWatermark = reader.GetInt64(5), .EsalWatermark = reader.GetInt64(6),
                    .QaidWatermark = reader.GetInt64(7), .FinancialTxnWatermark = reader.GetInt64(8),
                    .State = reader.GetString(9), .ProgramVersion = reader.GetString(10)}
                ' LastRefreshUtc is the only nullable column in the SELECT, so it alone needs the
                ' IsDBNull check.
                If Not reader.IsDBNull(11) Then row.LastRefreshUtc = DateTime.SpecifyKind(reader.GetDateTime(11), DateTimeKind.Utc)
                Return row
            End Using
        End Using
    End Function

    ''' <summary>Reads the row on a fresh connection; Nothing when absent.</summary>
    Public Shared Function TryRead(connectionString As String) As VelratoBranchServerRow
        ' Opens and disposes its own connection and reads without a transaction.
        Using connection = New SqlConnection(connectionString)
            connection.Open()
            Return TryRead(connection)
        End Using
    End Function

    ''' <summary>Reads the branch-seed lineage row over an open connection; Nothing when the table or row is absent.</summary>
    Public Shared Function TryReadState(connection As SqlConnection, Optional transaction As SqlTransaction = Nothing) As VelratoBranchSeedState
        ' ISNULL turns the two nullable paths into empty strings so GetString does not fail on
        ' NULL. RollbackMadeUtc stays nullable and is checked separately.
        Using command = New SqlCommand(
            "IF OBJECT_ID(N'dbo.TblVelratoBranchSeedState',N'U') IS NOT NULL " &
            "SELECT SeedId,SeedBackupFile,ISNULL(RollbackBackupPath,N''),RollbackMadeUtc,SeedProgramVersion,RegistryDatabase,LoginName,ISNULL(SecondBackupPath,N'') FROM dbo.TblVelratoBranchSeedState WHERE Id=1", connection, transaction)
            command.CommandTimeout = 30
            Using reader = command.ExecuteReader()
                If reader.FieldCount = 0 OrElse Not reader.Read() Then Return Nothing
                Dim state = New VelratoBranchSeedState With {
                    .SeedId = reader.GetGuid(0), .SeedBackupFile = reader.GetString(1),
                    .RollbackBackupPath = reader.GetString(2),
                    .SeedProgramVersion = reader.GetString(4), .RegistryDatabase = reader.GetString(5),
                    .LoginName = reader.GetString(6), .SecondBackupPath = reader.GetString(7)}
                ' Ordinal 3 is RollbackMadeUtc, set only when not NULL.
                If Not reader.IsDBNull(3) Then state.RollbackMadeUtc = DateTime.SpecifyKind(reader.GetDateTime(3), DateTimeKind.Utc)
                Return state
            End Using
        End Using
    End Function

    ''' <summary>Reads the server link from the marker table. Nothing when the table or the CompanyPassword
    ''' column does not exist, the row is absent or the link is incomplete. The read runs through
    ''' sp_executesql so the batch still compiles against a table without the link columns.</summary>
    Public Shared Function TryReadLink(connection As SqlConnection) As VelratoBranchSeedLink
        ' The guard tests the table and the CompanyPassword column. The inner SELECT is a string
        ' run by sp_executesql, so a missing column cannot fail compilation of this outer batch.
        ' Inside that string each N'''' becomes N'' in the inner query.
        Using command = New SqlCommand(
            "IF OBJECT_ID(N'dbo.TblVelratoBranchServer',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblVelratoBranchServer',N'CompanyPassword') IS NOT NULL " &
            "EXEC sys.sp_executesql N'SELECT ISNULL(CompanyEngine,N''''),ISNULL(CompanyDatabase,N''''),ISNULL(CompanyLogin,N''''),ISNULL(CompanyPassword,N'''') FROM dbo.TblVelratoBranchServer WHERE Id=1'", connection)
            command.CommandTimeout = 30
            Using reader = command.ExecuteReader()
                ' The same FieldCount and Read checks as TryRead cover a missing table, a missing
                ' column or no row.
                If reader.FieldCount = 0 OrElse Not reader.Read() Then Return Nothing
                Dim link = New VelratoBranchSeedLink With {
                    .Engine = reader.GetString(0), .Database = reader.GetString(1),
                    .LoginName = reader.GetString(2), .Password = reader.GetString(3)}
                ' An incomplete link also returns Nothing, so callers cannot tell it apart from an
                ' absent row.
                Return If(link.IsComplete, link, Nothing)
            End Using
        End Using
    End Function

    ''' <summary>Reads the watermarks over an open connection.</summary>
    Public Shared Function ReadWatermarks(connection As SqlConnection, Optional transaction As SqlTransaction = Nothing) As VelratoBranchWatermarks
        Using command = New SqlCommand(WatermarksSql, connection, transaction)
            command.CommandTimeout = 120
            Using reader = command.ExecuteReader()
                ' WatermarksSql ends with an unconditional SELECT of four variables, so there is a
                ' row to read even when all four tables are missing, and it reads as zeros.
                reader.Read()
                Return New VelratoBranchWatermarks With {
                    .Fatora = reader.GetInt64(0), .Esal = reader.GetInt64(1),
                    .Qaid = reader.GetInt64(2), .FinancialTxn = reader.GetInt64(3)}
            End Using
        End Using
    End Function

    ''' <summary>Runs <see cref="BranchBornCountSql"/> with the row's watermarks bound and returns the count.</summary>
    Public Shared Function CountBranchBornDocuments(connection As SqlConnection, row As VelratoBranchServerRow) As Long
        ' Checked before the connection is used.
        If row Is Nothing Then Throw New ArgumentNullException(NameOf(row))
        ' For each of TblFatora, TblEsal and TblFinancialTxn that exists, the batch counts the
        ' rows above the watermark through @@ROWCOUNT and stores their QaidID in @j, with NULL
        ' stored as 0. It then adds TblQaidNo rows above @q that no stored QaidID matches, so a
        ' journal row tied to a counted document is not counted twice. Example: f=100, q=200;
        ' Fatora rows 101 and 102 carry QaidID 201 and 202; TblQaidNo has 201, 202 and 203. The
        ' total is 2 + 1 = 3.
        Using command = New SqlCommand(BranchBornCountSql, connection)
            command.CommandTimeout = 300
            ' Binds the @f/@e/@q/@t names that the batch uses without declaring them. With the
            ' placeholder's zero watermarks, every row with an ID above 0 counts.
            command.Parameters.Add("@f", SqlDbType.BigInt).Value = row.FatoraWatermark
            command.Parameters.Add("@e", SqlDbType.BigInt).Value = row.EsalWatermark
            command.Parameters.Add("@q", SqlDbType.BigInt).Value = row.QaidWatermark
            command.Parameters.Add("@t", SqlDbType.BigInt).Value = row.FinancialTxnWatermark
            ' The INSERTs and SETs return no result sets, so the scalar is the final SELECT @n.
            Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>Sets the State flag ('active' / 'refreshing').
    ''' Returns whether the row existed and was updated.</summary>
    Public Shared Function SetState(connection As SqlConnection, state As String) As Boolean
        ' SELECT @@ROWCOUNT gives 1 when row 1 was updated, even if State already held the same
        ' value. It gives 0 when the row or the table is missing.
        Using command = New SqlCommand(
            "IF OBJECT_ID(N'dbo.TblVelratoBranchServer',N'U') IS NOT NULL UPDATE dbo.TblVelratoBranchServer SET State=@s WHERE Id=1; SELECT @@ROWCOUNT;", connection)
            ' The 20-character size matches the State column width.
            command.Parameters.Add("@s", SqlDbType.NVarChar, 20).Value = state
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>Numeric comparison of dot-separated versions ("2.4.3" versus "2.4.10"); every segment contributes
    ''' its leading digits, a segment without them counts 0. Negative when left is older.</summary>
    Public Shared Function CompareVersions(left As String, right As String) As Integer
        Dim leftParts = VersionParts(left)
        Dim rightParts = VersionParts(right)
        ' Runs to the longer list, treating missing segments as 0, so "2.4" equals "2.4.0". For
        ' "2.4.3" against "2.4.10", the third segments compare 3 with 10 and the result is -1.
        For index = 0 To Math.Max(leftParts.Length, rightParts.Length) - 1
            Dim a = If(index < leftParts.Length, leftParts(index), 0L)
            Dim b = If(index < rightParts.Length, rightParts(index), 0L)
            ' Only -1, 0 or 1 is returned.
            If a <> b Then Return If(a < b, -1, 1)
        Next
        Return 0
    End Function

    Private Shared Function VersionParts(text As String) As Long()
        Dim parts = New List(Of Long)()
        ' Nothing becomes an empty string, which splits into one empty segment and yields {0}.
        ' Each segment is trimmed again before its digits are read.
        For Each segment In If(text, String.Empty).Trim().Split("."c)
            Dim digits = New StringBuilder()
            For Each c In segment.Trim()
                ' Reading stops at the first non-digit, so "10-beta" gives 10 and "rc1" gives 0.
                If c < "0"c OrElse c > "9"c Then Exit For
                digits.Append(c)
            Next
            Dim number As Long
            ' More than 18 digits could exceed Long.MaxValue, so such a segment counts as 0 rather
            ' than overflowing. NumberStyles.None rejects signs and spaces, although only 0-9
            ' reach this point.
            If digits.Length = 0 OrElse digits.Length > 18 OrElse Not Long.TryParse(digits.ToString(), NumberStyles.None, CultureInfo.InvariantCulture, number) Then number = 0
            parts.Add(number)
        Next
        Return parts.ToArray()
    End Function

    Friend Shared Function Literal(value As String) As String
        ' Wraps the text in an N'...' Unicode literal and doubles single quotes: "it's" becomes
        ' N'it''s', and Nothing becomes N''.
        Return "N'" & If(value, String.Empty).Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Keeps the first length characters and maps Nothing to an empty string. For example, a
    ''' 201-character name cut to 200 keeps characters 1 to 200.
    ''' </summary>
    Friend Shared Function Cut(value As String, length As Integer) As String
        Dim text = If(value, String.Empty)
        Return If(text.Length <= length, text, text.Substring(0, length))
    End Function

    Friend Shared Function Quote(name As String) As String
        ' Brackets an identifier and doubles any closing bracket, so "a]b" becomes "[a]]b]" and
        ' Nothing becomes "[]".
        Return "[" & If(name, String.Empty).Replace("]", "]]") & "]"
    End Function

End Class
