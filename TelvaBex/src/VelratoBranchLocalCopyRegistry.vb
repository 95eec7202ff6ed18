''' <summary>
''' النسخة المحلية المرتبطة بقاعدة البيانات، من السجل TblVelratoBranchLocalCopy.
''' </summary>
Public NotInheritable Class VelratoBranchLocalCopyEntry
    ''' <summary>
    ''' Primary key of the registry row. IsUsable rejects zero or negative values, so Register never
    ''' writes such a row.
    ''' </summary>
    Public Property BranchID As Integer
    Public Property ServerName As String = String.Empty
    Public Property DatabaseName As String = String.Empty
    Public Property MachineName As String = String.Empty
    Public Property LoginName As String = String.Empty
    ''' <summary>
    ''' Stored in an nvarchar(128) column. Register only truncates it to 128 characters and, unlike
    ''' the other text fields, does not trim it. IsUsable requires it to be non-empty, but a value
    ''' of only spaces still passes.
    ''' </summary>
    Public Property LoginSecret As String = String.Empty
    ''' <summary>
    ''' Register never sends this value. The server fills it with SYSUTCDATETIME() when the row is
    ''' first inserted, and Rows marks it as UTC when reading it back.
    ''' </summary>
    Public Property RegisteredUtc As DateTime
    Public Property LastRefreshUtc As DateTime?
    Public Property ProgramVersion As String = String.Empty
    ''' <summary>
    ''' Register writes this field only when it is non-blank. None of the read queries select it, so
    ''' entries returned by ReadAll or ReadForBranch always carry an empty MachineKey.
    ''' </summary>
    Public Property MachineKey As String = String.Empty
End Class

''' <summary>
''' سجل النسخة المحلية في قاعدة البيانات (الفروع + آخر سحب/نسخ).
''' </summary>
Public NotInheritable Class VelratoBranchLocalCopyRegistry
    Public Const TableName As String = "dbo.TblVelratoBranchLocalCopy"

    Private Const CreateTableKw As String = "CREATE TABLE "
    ''' <summary>
    ''' The OBJECT_ID guard makes the statement safe to run on every call. A freshly created table
    ''' already has the MachineKey and reconcile columns, so the ALTER statements below only matter
    ''' for tables created before those columns existed.
    ''' </summary>
    Public Const CreateTableSql As String = "IF OBJECT_ID(N'dbo.TblVelratoBranchLocalCopy',N'U') IS NULL CREATE TABLE dbo.TblVelratoBranchLocalCopy(BranchID int NOT NULL CONSTRAINT PK_TblVelratoBranchLocalCopy PRIMARY KEY,ServerName nvarchar(256) NOT NULL,DatabaseName nvarchar(128) NOT NULL,MachineName nvarchar(128) NOT NULL,LoginName nvarchar(128) NOT NULL,LoginSecret nvarchar(128) NOT NULL,RegisteredUtc datetime2(0) NOT NULL CONSTRAINT DF_TblVelratoBranchLocalCopy_Registered DEFAULT(SYSUTCDATETIME()),LastRefreshUtc datetime2(0) NULL,ProgramVersion nvarchar(40) NULL,MachineKey nvarchar(128) NULL,ReconcileUtc datetime2(0) NULL,ReconcileDiff int NULL,ReconcileText nvarchar(1000) NULL);"
    ''' <summary>
    ''' COL_LENGTH returns NULL when the column is absent, so the column is added once and the
    ''' statement does nothing afterwards.
    ''' </summary>
    Public Const EnsureMachineKeySql As String = "IF OBJECT_ID(N'dbo.TblVelratoBranchLocalCopy',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblVelratoBranchLocalCopy',N'MachineKey') IS NULL ALTER TABLE dbo.TblVelratoBranchLocalCopy ADD MachineKey nvarchar(128) NULL;"
    ''' <summary>
    ''' Only ReconcileUtc is probed, and all three reconcile columns are added together in one
    ''' ALTER.
    ''' </summary>
    Public Const EnsureReconcileSql As String = "IF OBJECT_ID(N'dbo.TblVelratoBranchLocalCopy',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblVelratoBranchLocalCopy',N'ReconcileUtc') IS NULL ALTER TABLE dbo.TblVelratoBranchLocalCopy ADD ReconcileUtc datetime2(0) NULL, ReconcileDiff int NULL, ReconcileText nvarchar(1000) NULL;"
    Private Const SelectColumns As String = "BranchID,ServerName,DatabaseName,MachineName,LoginName,LoginSecret,RegisteredUtc,LastRefreshUtc,ProgramVersion"

    ''' <summary>
    ''' When the reconcile columns are missing, this returns an empty result set with the same four
    ''' columns. The real SELECT sits inside sp_executesql so it is compiled only when those columns
    ''' exist; written directly, the batch would fail on the unknown column names.
    ''' </summary>
    Public Const ReadReconcileSql As String = "IF COL_LENGTH(N'dbo.TblVelratoBranchLocalCopy',N'ReconcileUtc') IS NULL SELECT CONVERT(int,0) BranchID,CONVERT(datetime2(0),NULL) ReconcileUtc,CONVERT(int,0) ReconcileDiff,CONVERT(nvarchar(1000),N'') ReconcileText WHERE 1=0 ELSE EXEC sys.sp_executesql N'SELECT BranchID,ReconcileUtc,ReconcileDiff,CONVERT(nvarchar(1000),ReconcileText) ReconcileText FROM dbo.TblVelratoBranchLocalCopy WHERE ReconcileUtc IS NOT NULL';"

    ''' <summary>
    ''' When the table is missing, this yields a one-column empty result set. Rows treats a result
    ''' with at most one field as "no data" and returns an empty list.
    ''' </summary>
    Public Const ReadAllSql As String = "IF OBJECT_ID(N'dbo.TblVelratoBranchLocalCopy',N'U') IS NULL SELECT CONVERT(int,0) BranchID WHERE 1=0 ELSE EXEC sys.sp_executesql N'SELECT BranchID,ServerName,DatabaseName,MachineName,LoginName,LoginSecret,RegisteredUtc,LastRefreshUtc,ProgramVersion FROM dbo.TblVelratoBranchLocalCopy ORDER BY BranchID';"
    Private Const ReadOneSql As String = "IF OBJECT_ID(N'dbo.TblVelratoBranchLocalCopy',N'U') IS NULL SELECT CONVERT(int,0) BranchID WHERE 1=0 ELSE EXEC sys.sp_executesql N'SELECT BranchID,ServerName,DatabaseName,MachineName,LoginName,LoginSecret,RegisteredUtc,LastRefreshUtc,ProgramVersion FROM dbo.TblVelratoBranchLocalCopy WHERE BranchID=@b',N'@b int',@b=@branch;"

    Private Const RegisterSql As String = "UPDATE dbo.TblVelratoBranchLocalCopy WITH(UPDLOCK,HOLDLOCK) SET ServerName=@s,DatabaseName=@d,MachineName=@m,LoginName=@l,LoginSecret=@x,LastRefreshUtc=ISNULL(@r,LastRefreshUtc),ProgramVersion=@v WHERE BranchID=@b; IF @@ROWCOUNT=0 INSERT dbo.TblVelratoBranchLocalCopy(BranchID,ServerName,DatabaseName,MachineName,LoginName,LoginSecret,RegisteredUtc,LastRefreshUtc,ProgramVersion) VALUES(@b,@s,@d,@m,@l,@x,SYSUTCDATETIME(),@r,@v);"

    ''' <summary>
    ''' The class holds only shared members, so it is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' MachineName, ProgramVersion and MachineKey are optional. Only the branch id, server,
    ''' database, login and secret decide whether an entry can be registered.
    ''' </summary>
    Public Shared Function IsUsable(entry As VelratoBranchLocalCopyEntry) As Boolean
        Return entry IsNot Nothing AndAlso entry.BranchID > 0 AndAlso
               Not String.IsNullOrWhiteSpace(entry.ServerName) AndAlso
               Not String.IsNullOrWhiteSpace(entry.DatabaseName) AndAlso
               Not String.IsNullOrWhiteSpace(entry.LoginName) AndAlso
               Not String.IsNullOrEmpty(entry.LoginSecret)
    End Function

    ''' <summary>
    ''' The table is created and the reconcile columns are added, but MachineKey is not ensured
    ''' here; Register runs that step itself.
    ''' </summary>
    Public Shared Sub EnsureTable(companyCs As String)
        Using connection As New SqlClient.SqlConnection(companyCs)
            connection.Open()
            Using create As New SqlClient.SqlCommand(CreateTableSql, connection) With {.CommandTimeout = 30}
                create.ExecuteNonQuery()
            End Using
            Using ensureReconcile As New SqlClient.SqlCommand(EnsureReconcileSql, connection) With {.CommandTimeout = 30}
                ensureReconcile.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Shared Sub Register(companyCs As String, entry As VelratoBranchLocalCopyEntry)
        ' Validation happens before any connection is opened, and it also guarantees LoginSecret
        ' is not Nothing for the Length check below.
        If Not IsUsable(entry) Then Throw New ArgumentException("بيانات النسخة المحلية ناقصة.")

        Using connection As New SqlClient.SqlConnection(companyCs)
            ' The three schema statements run outside the transaction, so they stay applied even
            ' if the upsert later rolls back.
            connection.Open()
            Using create As New SqlClient.SqlCommand(CreateTableSql, connection) With {.CommandTimeout = 30}
                create.ExecuteNonQuery()
            End Using
            Using ensureKey As New SqlClient.SqlCommand(EnsureMachineKeySql, connection) With {.CommandTimeout = 30}
                ensureKey.ExecuteNonQuery()
            End Using
            Using ensureReconcile As New SqlClient.SqlCommand(EnsureReconcileSql, connection) With {.CommandTimeout = 30}
                ensureReconcile.ExecuteNonQuery()
            End Using
            ' If any command throws before Commit, disposing the transaction rolls back both the
            ' upsert and the MachineKey update.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Using command As New SqlClient.SqlCommand(RegisterSql, connection, transaction) With {.CommandTimeout = 30}
                    command.Parameters.Add("@b", SqlDbType.Int).Value = entry.BranchID
                    command.Parameters.Add("@s", SqlDbType.NVarChar, 256).Value = Cut(entry.ServerName, 256)
                    command.Parameters.Add("@d", SqlDbType.NVarChar, 128).Value = Cut(entry.DatabaseName, 128)
                    command.Parameters.Add("@m", SqlDbType.NVarChar, 128).Value = Cut(entry.MachineName, 128)
                    command.Parameters.Add("@l", SqlDbType.NVarChar, 128).Value = Cut(entry.LoginName, 128)
                    ' The secret is copied as given, including surrounding spaces. Only its length
                    ' is capped; for example, 130 characters become the first 128.
                    command.Parameters.Add("@x", SqlDbType.NVarChar, 128).Value = If(entry.LoginSecret.Length <= 128, entry.LoginSecret, entry.LoginSecret.Substring(0, 128))
                    ' The value is boxed to Object so both branches of If share a type with
                    ' DBNull.Value. DBNull makes the SQL keep the stored LastRefreshUtc.
                    command.Parameters.Add("@r", SqlDbType.DateTime2).Value = If(entry.LastRefreshUtc.HasValue, CType(entry.LastRefreshUtc.Value, Object), DBNull.Value)
                    command.Parameters.Add("@v", SqlDbType.NVarChar, 40).Value = Cut(entry.ProgramVersion, 40)
                    command.ExecuteNonQuery()
                End Using
                ' A blank key leaves any previously stored MachineKey unchanged. The update uses
                ' the same transaction, so it commits together with the upsert.
                If Not String.IsNullOrWhiteSpace(entry.MachineKey) Then
                    Using key As New SqlClient.SqlCommand("UPDATE dbo.TblVelratoBranchLocalCopy SET MachineKey=@k WHERE BranchID=@b;", connection, transaction) With {.CommandTimeout = 30}
                        key.Parameters.Add("@b", SqlDbType.Int).Value = entry.BranchID
                        key.Parameters.Add("@k", SqlDbType.NVarChar, 128).Value = Cut(entry.MachineKey, 128)
                        key.ExecuteNonQuery()
                    End Using
                End If
                transaction.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing both when the table does not exist and when the branch has no row.
    ''' </summary>
    Public Shared Function ReadForBranch(companyCs As String, branchId As Integer) As VelratoBranchLocalCopyEntry
        Using connection As New SqlClient.SqlConnection(companyCs)
            connection.Open()
            Using command As New SqlClient.SqlCommand(ReadOneSql, connection) With {.CommandTimeout = 15}
                command.Parameters.Add("@branch", SqlDbType.Int).Value = branchId
                Using reader = command.ExecuteReader()
                    Dim found = Rows(reader)
                    Return If(found.Count = 0, Nothing, found(0))
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Entries come back ordered by BranchID. An absent table gives an empty list rather than an
    ''' error.
    ''' </summary>
    Public Shared Function ReadAll(companyCs As String) As List(Of VelratoBranchLocalCopyEntry)
        Using connection As New SqlClient.SqlConnection(companyCs)
            connection.Open()
            Using command As New SqlClient.SqlCommand(ReadAllSql, connection) With {.CommandTimeout = 15}
                Using reader = command.ExecuteReader()
                    Return Rows(reader)
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The method never creates a row. If the table or the branch row is missing, the UPDATE
    ''' touches nothing. A blank version keeps the stored one: "  " is trimmed by Cut to "", NULLIF
    ''' turns that into NULL, and ISNULL falls back to ProgramVersion.
    ''' </summary>
    Public Shared Sub NoteRefreshed(companyCs As String, branchId As Integer, whenUtc As DateTime, programVersion As String)
        Using connection As New SqlClient.SqlConnection(companyCs)
            connection.Open()
            ' Inside the dynamic SQL text, N'''' unescapes to the empty literal N'', which NULLIF
            ' compares against.
            Using command As New SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.TblVelratoBranchLocalCopy',N'U') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo.TblVelratoBranchLocalCopy SET LastRefreshUtc=@r,ProgramVersion=ISNULL(NULLIF(@v,N''''),ProgramVersion) WHERE BranchID=@b',N'@b int,@r datetime2,@v nvarchar(40)',@b=@branch,@r=@when,@v=@ver;", connection) With {.CommandTimeout = 15}
                command.Parameters.Add("@branch", SqlDbType.Int).Value = branchId
                command.Parameters.Add("@when", SqlDbType.DateTime2).Value = whenUtc
                command.Parameters.Add("@ver", SqlDbType.NVarChar, 40).Value = Cut(programVersion, 40)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Writes the latest reconciliation summary onto the Admin's registry row
    ''' for a branch. Only an existing entry row is updated; an arbitrary branch
    ''' id does not create a fake registration.
    ''' </summary>
    Public Shared Sub NoteReconcile(companyCs As String, branchId As Integer, whenUtc As DateTime, differences As Integer, text As String)
        Using connection As New SqlClient.SqlConnection(companyCs)
            connection.Open()

            ' The existence check runs first, so an unknown branch or a missing table returns
            ' before any ALTER is attempted.
            Using existing As New SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.TblVelratoBranchLocalCopy',N'U') IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.TblVelratoBranchLocalCopy WHERE BranchID=@branch) SELECT 1 ELSE SELECT 0", connection) With {.CommandTimeout = 15}
                existing.Parameters.Add("@branch", SqlDbType.Int).Value = branchId
                If Convert.ToInt32(existing.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 0 Then Return
            End Using

            ' The UPDATE below names the reconcile columns directly, so on an older table it would
            ' fail to compile unless those columns are added first.
            Using upgrade As New SqlClient.SqlCommand(EnsureReconcileSql, connection) With {.CommandTimeout = 30}
                upgrade.ExecuteNonQuery()
            End Using

            Using command As New SqlClient.SqlCommand("UPDATE dbo.TblVelratoBranchLocalCopy SET ReconcileUtc=@r,ReconcileDiff=@d,ReconcileText=@t WHERE BranchID=@branch;", connection) With {.CommandTimeout = 15}
                command.Parameters.Add("@branch", SqlDbType.Int).Value = branchId
                command.Parameters.Add("@r", SqlDbType.DateTime2).Value = whenUtc
                ' Negative counts are stored as zero; for example, -3 becomes 0.
                command.Parameters.Add("@d", SqlDbType.Int).Value = Math.Max(0, differences)
                ' Nothing becomes an empty string. The text is trimmed, then cut to the column's
                ' 1000 characters.
                command.Parameters.Add("@t", SqlDbType.NVarChar, 1000).Value = Cut(text, 1000)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the number of rows deleted. That is 0 when the table or the row is missing and at
    ''' most 1 otherwise, because BranchID is the primary key.
    ''' </summary>
    Public Shared Function Unregister(companyCs As String, branchId As Integer) As Integer
        Using connection As New SqlClient.SqlConnection(companyCs)
            connection.Open()
            ' SELECT @@ROWCOUNT comes immediately after the DELETE, so it reports that statement's
            ' count.
            Using command As New SqlClient.SqlCommand("IF OBJECT_ID(N'dbo.TblVelratoBranchLocalCopy',N'U') IS NULL SELECT 0 ELSE BEGIN DELETE dbo.TblVelratoBranchLocalCopy WHERE BranchID=@branch; SELECT @@ROWCOUNT; END", connection) With {.CommandTimeout = 15}
                command.Parameters.Add("@branch", SqlDbType.Int).Value = branchId
                Return Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Column ordinals follow the SELECT order used by ReadAllSql and ReadOneSql. MachineKey is not
    ''' among them, so it is never filled here.
    ''' </summary>
    Private Shared Function Rows(reader As SqlClient.SqlDataReader) As List(Of VelratoBranchLocalCopyEntry)
        Dim result As New List(Of VelratoBranchLocalCopyEntry)
        ' Guards against the placeholder result sets, which carry only a BranchID column and no
        ' rows.
        If reader.FieldCount <= 1 Then Return result
        While reader.Read()
            result.Add(New VelratoBranchLocalCopyEntry With {
                .BranchID = reader.GetInt32(0),
                .ServerName = reader.GetString(1),
                .DatabaseName = reader.GetString(2),
                .MachineName = reader.GetString(3),
                .LoginName = reader.GetString(4),
                .LoginSecret = reader.GetString(5),
                .RegisteredUtc = DateTime.SpecifyKind(reader.GetDateTime(6), DateTimeKind.Utc),
                .LastRefreshUtc = If(reader.IsDBNull(7), CType(Nothing, DateTime?), DateTime.SpecifyKind(reader.GetDateTime(7), DateTimeKind.Utc)),
                .ProgramVersion = If(reader.IsDBNull(8), String.Empty, reader.GetString(8))
            })
        End While
        Return result
    End Function

    ''' <summary>
    ''' Nothing is treated as empty, and the value is trimmed before truncating. For example, "
    ''' abcd  " with length 3 becomes "abc".
    ''' </summary>
    Private Shared Function Cut(value As String, length As Integer) As String
        Dim normalized = If(value, String.Empty).Trim()
        Return If(normalized.Length <= length, normalized, normalized.Substring(0, length))
    End Function
End Class

Public NotInheritable Class VelratoBranchPcLinkResult
    Public Property Status As String = "none"
    Public Property BranchID As Integer
    Public Property Line As String = String.Empty
End Class
