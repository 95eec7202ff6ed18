' Builds a new company database from SQL scripts embedded in the assembly. Each script is first
' checked against an embedded manifest: the manifest's application version must equal the
' assembly's file version, and the script's SHA-256 must match its manifest entry. CreateSchema
' runs schema.sql only on a database with no user tables beyond two allowed ones, SeedModules runs
' seeds.sql and adds default rows, and RemoveFailedCreation drops the database. Each script runs
' split at GO lines inside one transaction, so a failing batch leaves nothing committed.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Public NotInheritable Class SilaCompanyTemplate
    ''' <summary>
    ''' The private constructor keeps outside code from creating instances; every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Resource names carry the TelvaBex.CompanyTemplate. prefix, so the embedded files must keep
    ''' that path; a missing one throws.
    ''' </summary>
    Private Shared Function ResourceText(ByVal name As String) As String
        Using stream = GetType(SilaCompanyTemplate).Assembly.GetManifestResourceStream("TelvaBex.CompanyTemplate." & name)
            If stream Is Nothing Then Throw New InvalidOperationException("قالب إنشاء الشركة غير موجود. أعد تثبيت حزمة البرنامج.")
            Using reader As New StreamReader(stream, Encoding.UTF8)
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function
    Private Shared Function VerifiedSql(ByVal name As String) As String
        Dim manifest = JObject.Parse(ResourceText("manifest.json"))
        ' FileVersion is read from the assembly file on disk, so a manifest from any other build
        ' version fails here even when every hash matches.
        Dim version = FileVersionInfo.GetVersionInfo(GetType(SilaCompanyTemplate).Assembly.Location).FileVersion
        If CStr(manifest("applicationVersion")) <> version Then Throw New InvalidOperationException("إصدار قالب الشركة لا يطابق البرنامج.")
        Dim text = ResourceText(name)
        Using sha As SHA256 = SHA256.Create()
            ' The hash is uppercase hex with the dashes removed, 64 characters for SHA-256's 32
            ' bytes; the comparison ignores case, so a lowercase manifest entry also matches,
            ' while a missing entry reads as Nothing and fails.
            Dim hash = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "")
            If Not [String].Equals(hash, CStr(manifest(name)), StringComparison.OrdinalIgnoreCase) Then Throw New InvalidOperationException("تعذر التحقق من سلامة قالب الشركة.")
        End Using
        Return text
    End Function
    Private Shared Sub ExecuteBatches(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal sql As String)
        ' Splits on lines holding only GO, in any case, optionally followed by a -- comment; for
        ' example "A", "GO -- end", "B" gives batches A and B. GO inside other text does not
        ' split.
        For Each batch In System.Text.RegularExpressions.Regex.Split(sql, "^\s*GO\s*(?:--[^\r\n]*)?$", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Pieces around leading, trailing or doubled GO lines are blank and are skipped rather
            ' than sent.
            If String.IsNullOrWhiteSpace(batch) Then Continue For
            ' Every batch runs in the caller's transaction; an exception stops the loop, and the
            ' uncommitted transaction rolls back when its Using block disposes it.
            Using command = New SqlCommand(batch, connection, transaction) With {.CommandTimeout = 600}
                command.ExecuteNonQuery()
            End Using
        Next
    End Sub
    Public Shared Sub CreateSchema(ByVal connectionString As String)
        ' Verification runs before any connection opens, so a bad template never reaches the
        ' database.
        Dim schema = VerifiedSql("schema.sql")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction()
                ' Counts user tables other than COMPANY and TblCompanyFinancialYearRegistry; a
                ' database holding only those two counts 0 and proceeds, and one with any other
                ' table stops here.
                Using command = New SqlCommand("SELECT COUNT(*) FROM sys.tables WHERE is_ms_shipped=0 AND name NOT IN ('COMPANY','TblCompanyFinancialYearRegistry')", connection, transaction)
                    If Convert.ToInt32(command.ExecuteScalar()) <> 0 Then Throw New InvalidOperationException("إنشاء القالب يتطلب قاعدة جديدة فارغة؛ لم تُعدّل القاعدة الموجودة.")
                End Using
                ExecuteBatches(connection, transaction, schema)
                transaction.Commit()
            End Using
        End Using
    End Sub
    Public Shared Sub SeedModules(ByVal connectionString As String, ByVal userName As String, ByVal password As String)
        Dim seeds = VerifiedSql("seeds.sql")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction()
                ExecuteBatches(connection, transaction, seeds)
                ' Each insert is guarded by IF NOT EXISTS, so a table that already has rows, from
                ' seeds.sql or earlier, gets no default user, Settings or WorkerLease row.
                Using command = New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblUser) INSERT dbo.TblUser(UserName,UserPassword,GroupNo,EndSession,SkinName,PaletteName,KhazenaID,StoreID) VALUES(@user,@password,1,0,N'WXI',N'Clearness',0,1); IF NOT EXISTS(SELECT 1 FROM sila_store.Settings) INSERT sila_store.Settings(Id) VALUES(1); IF NOT EXISTS(SELECT 1 FROM sila_store.WorkerLease) INSERT sila_store.WorkerLease(Id) VALUES(1);", connection, transaction)
                    ' Trim on a Nothing userName or password throws NullReferenceException before
                    ' the defaults are inserted, and the already-run seeds roll back with the
                    ' transaction.
                    command.Parameters.AddWithValue("@user", userName.Trim())
                    command.Parameters.AddWithValue("@password", password.Trim())
                    command.ExecuteNonQuery()
                End Using
                transaction.Commit()
            End Using
        End Using
    End Sub

    Friend Shared Sub RemoveFailedCreation(ByVal connectionString As String, ByVal createdDatabase As String)
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        ' Refuses unless the connection string's catalog names the same database, ignoring case,
        ' and it is not a system database; a Nothing name fails the first test and throws.
        If Not [String].Equals(builder.InitialCatalog, createdDatabase, StringComparison.OrdinalIgnoreCase) OrElse {"master", "model", "msdb", "tempdb"}.Contains(createdDatabase.ToLowerInvariant()) Then Throw New InvalidOperationException("Invalid new-company cleanup target")
        ' The drop runs from master because SQL Server cannot drop the database a connection is
        ' currently using.
        builder.InitialCatalog = "master"
        ' Idle pooled connections from the earlier steps would keep the database in use.
        Using pooled As New SqlConnection(connectionString)
            ' Pools are keyed by connection string, so the original string, not the master one, is
            ' the pool cleared.
            SqlConnection.ClearPool(pooled)
        End Using
        Using connection As New SqlConnection(builder.ConnectionString)
            connection.Open()
            ' Closing brackets are doubled so the name stays one quoted identifier; for example
            ' a]b becomes [a]]b].
            Using command = New SqlCommand("DROP DATABASE [" & createdDatabase.Replace("]", "]]") & "]", connection) With {.CommandTimeout = 15}
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
