' Builds a branch database from a company backup (Seed) and later swaps it for a newer company
' backup (Refresh). Both read the backup header with ReadBackupInfo and restore with RunRestore.
' FinishBranchDatabase then writes the branch row, seed state and link data in one transaction and
' opens the database to all users. Refresh first passes CheckRules and restores the incoming file
' beside the live database in InspectIncoming. It then marks the branch refreshing, checks the
' rules again and takes a verified rollback backup before replacing anything; BringBack restores
' that backup on failure. Seed, Refresh and CheckRefresh return failures as SilaBranchSeedResult
' values.
Imports System.Data.SqlClient
Imports ZaldaTor.Core

''' <summary>
''' Builds (seed) and safely updates (refresh) a company copy on the branch backup server.
''' </summary>
Public NotInheritable Class SilaBranchSeedService

    ''' <summary>
    ''' Name of the copy log table; the SQL strings in this class spell dbo.TblSilaBranchSeedLog out
    ''' literally, so a rename has to change them as well.
    ''' </summary>
    Public Const LogTableName As String = "dbo.TblSilaBranchSeedLog"

    ''' <summary>
    ''' Marks the provisional database that is restored beside the live company and verified
    ''' before it is allowed to replace the live database.
    ''' </summary>
    Public Const IncomingSuffix As String = "_SilaBranchIncoming"

    ''' <summary>
    ''' Placed between the cleaned database name and the time stamp in rollback file names.
    ''' RemovePreviousRollback deletes an older file only when its name contains this mark, so files
    ''' made under a different mark are left in place.
    ''' </summary>
    Public Const RollbackMark As String = "_SilaBranchRollback_"

    ''' <summary>
    ''' Used by CopyFileName between the cleaned database name and the branch id.
    ''' </summary>
    Public Const CopyMark As String = "_SilaBranchCopy_"

    Public Const DefaultLoginName As String = "SilaBranch"

    ''' <summary>
    ''' Every link login starts with this prefix. The orphan cleanup in FinishBranchDatabase matches
    ''' users with the literal pattern SilaBranchLink_%, so the two must change together.
    ''' </summary>
    Public Const LinkLoginPrefix As String = "SilaBranchLink_"

    ''' <summary>
    ''' Idempotent because of the IF OBJECT_ID guard. ReadTicket reads SeedId through ProgramVersion
    ''' from this table, and a BranchID of -1 marks a mailbox ticket (see MailboxTicketBranchId).
    ''' </summary>
    Public Const CreateLogTableSql As String =
        "IF OBJECT_ID(N'dbo.TblSilaBranchSeedLog',N'U') IS NULL " &
        "CREATE TABLE dbo.TblSilaBranchSeedLog(" &
            "SeedLogId bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblSilaBranchSeedLog PRIMARY KEY," &
            "SeedId uniqueidentifier NOT NULL,BranchID bigint NOT NULL,BranchName nvarchar(200) NOT NULL," &
            "DatabaseName nvarchar(128) NOT NULL,CompanyName nvarchar(400) NOT NULL,HasIdentityColumns bit NOT NULL," &
            "BusinessId uniqueidentifier NULL,BusinessAssociationId uniqueidentifier NULL," &
            "GroupedRequired bit NOT NULL,AssociatedFromBusinessId uniqueidentifier NULL," &
            "RequestedUtc datetime2 NOT NULL,UtcOffsetMinutes int NOT NULL,BackupFinishedUtc datetime2 NULL,BackupFile nvarchar(400) NULL," &
            "ProgramVersion nvarchar(40) NOT NULL,MadeByUser bigint NOT NULL,MadeByName nvarchar(200) NOT NULL,MachineName nvarchar(200) NOT NULL," &
            "State nvarchar(20) NOT NULL,ReturnedUtc datetime2 NULL);"

    ' Operator sentences: plain reasons only, without technical words, error codes or SQL numbers.

    Public Const PlainBackupText As String = _
        "هذا الملف ليس «نسخة للفرع». اطلبها من الجهاز الرئيسي للشركة بزر «نسخة للفرع»."

    ''' <summary>
    ''' Also used as the message of the InvalidDataException thrown by ReadBackupInfo. Seed and
    ''' Refresh show such a message to the operator unchanged and report it with code NotSilaBackup.
    ''' </summary>
    Public Const NotSilaText As String = _
        "هذا الملف ليس نسخة من شركة في سيلا. اختر ملف «نسخة للفرع»."

    ''' <summary>
    ''' Returned when CompareVersions ranks the restored copy's TblProgSetting version above the
    ''' running program's version, both in FinishBranchDatabase and in InspectIncoming.
    ''' </summary>
    Public Const SchemaNewerText As String = _
        "نسخة الشركة من إصدار أحدث من برنامج هذا الفرع. حدّث برنامج الفرع أولًا ثم حدّث البيانات."

    ''' <summary>
    ''' Returned by InspectIncoming when the incoming backup's finish time, converted to UTC, is
    ''' equal to or earlier than the SeedBackupFinishedUtc stored for the branch.
    ''' </summary>
    Public Const OlderBackupText As String = _
        "هذه النسخة ليست أحدث من بيانات الفرع الحالية. اطلب «نسخة للفرع» جديدة من الشركة."

    Public Const OtherCompanyText As String = _
        "هذه النسخة لشركة أخرى غير شركة هذا الفرع. استعمل النسخة المصنوعة لهذا الفرع."

    ''' <summary>
    ''' Returned when the backup's SoftwareVersionMajor is above the major version of the engine it
    ''' would be restored on.
    ''' </summary>
    Public Const NewerSqlServerText As String = _
        "نسخة الشركة من SQL Server أحدث من الموجود على خادم الفرع. ثبّت على هذا الجهاز إصدارًا مماثلًا أو أحدث ثم أعد التجهيز."

    Public Const NotBranchText As String = _
        "هذه القاعدة ليست قاعدة فرع. التحديث من الشركة يعمل على خادم الفرع فقط."

    ''' <summary>
    ''' Seed returns this when a database of the target name already exists and holds a branch row;
    ''' without such a row it returns NameTakenText instead.
    ''' </summary>
    Public Const AlreadyBranchText As String = _
        "خادم الفرع مجهّز من قبل. استعمل «تحديث من الشركة» لجلب نسخة أحدث."

    Public Const NameTakenText As String = _
        "على هذا الخادم قاعدة بالاسم نفسه وليست قاعدة فرع. انقلها أو غيّر اسمها أولًا ثم أعد التجهيز."

    Public Const RegistryMismatchText As String = _
        "على هذا الخادم شركة مسجلة بالاسم نفسه وبهوية أخرى. راجع دعم سيلا قبل المتابعة."

    Public Const NoDiskSpaceText As String = _
        "المساحة الفارغة على قرص خادم الفرع لا تكفي. وفّر مساحة ثم أعد المحاولة."

    ''' <summary>
    ''' Returned by CheckRules when the login lacks VIEW SERVER STATE, because ReadOpenSessions then
    ''' cannot count sessions.
    ''' </summary>
    Public Const SessionsUnknownText As String = _
        "تعذر التأكد من أن البرنامج مغلق على أجهزة الفرع. ادخل إلى خادم الفرع بحساب مسؤول SQL ثم حدّث."

    Public Const CompanySideOnlyText As String = _
        "هذه قاعدة فرع. «نسخة للفرع» تُصنع من الجهاز الرئيسي للشركة."

    ''' <summary>
    ''' Used by Refresh and CheckRefresh for unexpected failures; Seed uses SeedFailedText below.
    ''' </summary>
    Public Const FailedText As String = _
        "لم يكتمل العمل، وبقيت بيانات الفرع كما كانت. أعد المحاولة."

    Public Const SeedFailedText As String = _
        "لم يكتمل تجهيز خادم الفرع ولم يتغير شيء. أعد المحاولة."

    ''' <summary>
    ''' Applies to Scalar and Table reads only. Exec sets no timeout because restores, backups and
    ''' CHECKDB run as long as the database size requires.
    ''' </summary>
    Private Const ReadTimeoutSeconds As Integer = 60
    ''' <summary>
    ''' Shared by every caller in the process; SqlNumbers overwrites it for each failure it formats,
    ''' so it holds only the most recent one.
    ''' </summary>
    Private Shared _LastFailureText As String = String.Empty

    ''' <summary>
    ''' Test hook: called after the branch is marked as refreshing and before the rules are
    ''' checked again. Never set in production.
    ''' </summary>
    Friend Shared TestPauseAfterRefreshing As Action(Of String)

    ''' <summary>
    ''' Used by Refresh to verify the rollback backup right after it is written and before the live
    ''' database is replaced.
    ''' </summary>
    Public Const VerifySql As String = "RESTORE VERIFYONLY FROM DISK=@p WITH CHECKSUM;"

    ''' <summary>
    ''' Matches the literal -1 that ReadTicket uses to tell a mailbox ticket from a branch ticket.
    ''' </summary>
    Friend Const MailboxTicketBranchId As Long = -1L

    ''' <summary>
    ''' Private, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>One short sentence on why the refresh is still waiting.</summary>
    Public Shared Function PendingSentence(ByVal count As Long) As String
        ' Counts of one or less, including 0 and negatives, get the one-document sentence.
        ' Example: 2 gives the two-document form, 7 the form for three to ten, and 15 the form for
        ' eleven and more. Numbers are written with invariant digits.
        If count <= 1 Then
            Return "بقي مستند واحد لم يصل إلى الشركة. أرسله أولًا ثم حدّث."
        ElseIf count = 2 Then
            Return "بقي مستندان لم يصلا إلى الشركة. أرسلهما أولًا ثم حدّث."
        ElseIf count <= 10 Then
            Return "بقي " & count.ToString(System.Globalization.CultureInfo.InvariantCulture) & " مستندات لم تصل إلى الشركة. أرسلها أولًا ثم حدّث."
        Else
            Return "بقي " & count.ToString(System.Globalization.CultureInfo.InvariantCulture) & " مستندًا لم تصل إلى الشركة. أرسلها أولًا ثم حدّث."
        End If
    End Function

    ''' <summary>Which computers still have the program open.</summary>
    Public Shared Function SessionsSentence(ByVal hosts As IList(Of String), ByVal thisMachine As String) As String
        ' A null list is treated as empty, which leads to the generic other-computer sentence.
        Dim us = If(hosts, New List(Of String)())
        ' Blank host names are dropped and names differing only in case merge. Example: {"PC1",
        ' "pc1", ""} becomes one name, so a single-computer sentence is chosen.
        Dim names = us.Where(Function(h) Not String.IsNullOrWhiteSpace(h)).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
        ' Only when the one remaining host is this machine does the sentence speak of the local
        ' program or its services.
        If names.Count = 1 AndAlso String.Equals(names.ElementAt(0), thisMachine, StringComparison.OrdinalIgnoreCase) Then
            Return "البرنامج أو «خدمات سيلا» ما زال يعمل على هذا الجهاز. أغلقه ثم حدّث."
        ElseIf names.Count = 1 Then
            Return "البرنامج ما زال مفتوحًا على الجهاز «" & names.ElementAt(0) & "». أغلقه ثم حدّث."
        ElseIf names.Count = 0 Then
            ' Reached when sessions were counted but every host name was blank, so no computer can
            ' be named.
            Return "البرنامج ما زال مفتوحًا على جهاز آخر في الفرع. أغلقه على كل الأجهزة ثم حدّث."
        Else
            ' Example: hosts {"A", "B", "C"} give the count 3, followed by the names joined with
            ' an Arabic comma.
            Return "البرنامج ما زال مفتوحًا على " & names.Count.ToString(System.Globalization.CultureInfo.InvariantCulture) & " من أجهزة الفرع (" & String.Join("، ", names) & "). أغلقه عليها ثم حدّث."
        End If
    End Function

    ''' <summary>Answer for a copy that belongs to another branch.</summary>
    Public Shared Function OtherBranchSentence(ByVal branchName As String) As String
        ' A null branch name becomes empty inside the quoted sentence.
        Return "النسخة المحلية على هذا الجهاز للفرع «" & If(branchName, String.Empty) & "». لتجهيزه لفرع آخر افتح «تجهيز العمل دون اتصال»، واختر الفرع، ثم اضغط «جهّز»."
    End Function

    ' ---------- SQL helpers ----------

    Private Shared Function Q(ByVal name As String) As String
        ' Identifier formatting for SQL built by concatenation is delegated to
        ' VelratoBranchServerStore; every database and login name inlined below passes through
        ' here.
        Return VelratoBranchServerStore.Quote(name)
    End Function

    Private Shared Function Lit(ByVal value As String) As String
        ' String literals inlined into SQL text go through VelratoBranchServerStore. This is used
        ' where a parameter cannot be, such as CREATE LOGIN passwords and OBJECT_ID names.
        Return VelratoBranchServerStore.Literal(value)
    End Function

    Friend Shared Function MasterConnection(ByVal connectionString As String) As String
        Dim builder = New SqlConnectionStringBuilder(connectionString)
        builder.InitialCatalog = "master"
        ' Pooling is off on every connection string built here, so closing a connection really
        ' ends its session. No idle pooled session stays on a database that is about to be
        ' replaced or dropped.
        builder.Pooling = False
        Return builder.ConnectionString
    End Function

    Friend Shared Function DatabaseConnection(ByVal connectionString As String, ByVal database As String) As String
        Dim builder = New SqlConnectionStringBuilder(connectionString)
        ' Same builder as MasterConnection, pointed at one database instead of master.
        builder.InitialCatalog = database
        builder.Pooling = False
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Arguments come in name/value pairs: args(0) is a parameter name, args(1) its value, and so
    ''' on, so the array must have an even length. A Nothing value is sent as DBNull.
    ''' </summary>
    Friend Shared Sub Exec(ByVal connection As SqlConnection, ByVal sql As String, ByVal ParamArray args() As Object)
        Using cmd = New SqlCommand(sql, connection)
            ' No timeout, because this runs restores, backups, CHECKDB and KILL batches whose
            ' length depends on the database size.
            cmd.CommandTimeout = 0
            For i = 0 To args.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Friend Shared Function Scalar(ByVal connection As SqlConnection, ByVal sql As String, ByVal ParamArray args() As Object) As Object
        Using cmd = New SqlCommand(sql, connection)
            cmd.CommandTimeout = ReadTimeoutSeconds
            For i = 0 To args.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next
            Dim value = cmd.ExecuteScalar()
            ' DBNull comes back as Nothing, so callers use one Is Nothing test for both "no row"
            ' and "NULL value".
            Return If(value Is DBNull.Value, Nothing, value)
        End Using
    End Function

    Friend Shared Function Table(ByVal connection As SqlConnection, ByVal sql As String, ByVal ParamArray args() As Object) As DataTable
        Using cmd = New SqlCommand(sql, connection)
            cmd.CommandTimeout = ReadTimeoutSeconds
            For i = 0 To args.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next
            ' Invariant locale, so string handling in the loaded table does not depend on the
            ' machine's culture.
            Dim result = New DataTable() With {.Locale = System.Globalization.CultureInfo.InvariantCulture}
            Using reader = cmd.ExecuteReader()
                result.Load(reader)
            End Using
            Return result
        End Using
    End Function

    ''' <summary>
    ''' A refused connection is retried for a while, because SQL Server may briefly refuse
    ''' connections right after a restore has returned control.
    ''' </summary>
    Private Shared Sub OpenWithRetry(ByVal connection As SqlConnection)
        ' Ten attempts half a second apart, about 4.5 seconds of waiting in all. Only SqlException
        ' is retried, and the tenth failure is not caught, so it reaches the caller.
        For attempt = 1 To 10
            Try
                connection.Open()
                Exit Sub
            Catch sqlFailure As SqlException When attempt < 10
                System.Threading.Thread.Sleep(500)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Readable by the interface to show the last technical reason; the value persists across
    ''' operations until SqlNumbers formats the next failure.
    ''' </summary>
    Public Shared Property LastFailureText As String
        Get
            Return _LastFailureText
        End Get
        Set(ByVal value As String)
            _LastFailureText = value
        End Set
    End Property

    ''' <summary>
    ''' Short technical detail of a failure (SQL error numbers); the first line of its message
    ''' is kept in <see cref="LastFailureText"/>.
    ''' </summary>
    Friend Shared Function SqlNumbers(ByVal failure As Exception) As String
        If failure IsNot Nothing Then
            ' Only the first line of the message is kept, cut to 300 characters and prefixed by
            ' the exception type, for example "SqlException: " followed by that line.
            Dim firstLine = (If(failure.Message, String.Empty)).Split(ControlChars.Lf)(0).Trim()
            LastFailureText = failure.GetType().Name & ": " & If(firstLine.Length > 300, firstLine.Substring(0, 300), firstLine)
        End If
        Dim sql = TryCast(failure, SqlException)
        If sql Is Nothing Then
            Return If(failure Is Nothing, "-", failure.GetType().Name)
        End If
        ' Example: a SqlException carrying errors 3013, 3201 and 3201 again gives "SQL 3013,3201".
        ' A non-SQL exception gives its type name, and Nothing gives "-".
        Return "SQL " & String.Join(",", sql.Errors.Cast(Of SqlError).Select(Function(e) e.Number.ToString(System.Globalization.CultureInfo.InvariantCulture)).Distinct())
    End Function

    Private Shared Function IsBusy(ByVal failure As SqlException) As Boolean
        ' Any of these error numbers in the collection counts as the database being busy.
        ' RunRestore retries only on these, and only when it replaces an existing database.
        Return failure.Errors.Cast(Of SqlError).Any(Function(e) e.Number = 3101 _
            OrElse e.Number = 5061 OrElse e.Number = 5064 OrElse e.Number = 924 OrElse e.Number = 1205)
    End Function

    ''' <summary>
    ''' A progress callback must not break the operation, so any exception it throws is swallowed.
    ''' </summary>
    Friend Shared Sub Say(ByVal progress As Action(Of String), ByVal text As String)
        If progress IsNot Nothing Then
            Try
                progress(text)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>WITH-list for a striped backup (Microsoft Docs: one DISK clause per part).</summary>
    Friend Shared Function DiskList(ByVal extras As IList(Of String)) As String
        ' Example: two extra parts give "DISK=@p,DISK=@p1,DISK=@p2", while Nothing or an empty
        ' list gives just "DISK=@p". DeviceArgs supplies the matching values.
        Dim text = "DISK=@p"
        If extras IsNot Nothing Then
            For part = 1 To extras.Count
                text &= ",DISK=@p" & part.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Next
        End If
        Return text
    End Function

    ''' <summary>Parameters matching <see cref="DiskList"/> (additional parts follow @p).</summary>
    Friend Shared Function DeviceArgs(ByVal backupPath As String, ByVal extras As IList(Of String), ByVal ParamArray more() As Object) As Object()
        ' @p always carries the main backup file, and extra parts follow as @p1, @p2 in list
        ' order. Any further pairs passed in more are appended unchanged, in the name/value format
        ' Exec expects.
        Dim values As New List(Of Object) From {"@p", backupPath}
        If extras IsNot Nothing Then
            For part = 0 To extras.Count - 1
                values.Add("@p" & (part + 1).ToString(System.Globalization.CultureInfo.InvariantCulture))
                values.Add(extras(part))
            Next
        End If
        If more IsNot Nothing Then values.AddRange(more)
        Return values.ToArray()
    End Function

    Public Shared Function BuildRestoreBatch(ByVal target As String, ByVal position As Integer, _
            ByVal fileCount As Integer, ByVal hasChecksums As Boolean, _
            ByVal replaceExisting As Boolean, Optional ByVal stripeCount As Integer = 1) As String
        If String.IsNullOrWhiteSpace(target) Then Throw New ArgumentException("target")
        Dim moves As New List(Of String)
        ' Parameter names are @l0/@f0, @l1/@f1 and so on for fileCount files, and RestoreArguments
        ' fills them in the same order. Example: fileCount 2 gives "MOVE @l0 TO @f0,MOVE @l1 TO
        ' @f1".
        For i = 0 To fileCount - 1
            moves.Add("MOVE @l" & i.ToString(System.Globalization.CultureInfo.InvariantCulture) & " TO @f" & i.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        ' One batch. With replaceExisting, the live database is first taken offline, ending its
        ' sessions. It is then restored with one MOVE per file and left in RESTRICTED_USER until
        ' FinishBranchDatabase opens it. Finally @mark runs inside the restored database.
        Return (If(replaceExisting, "ALTER DATABASE " & Q(target) & " SET OFFLINE WITH ROLLBACK IMMEDIATE; ", String.Empty)) &
            "RESTORE DATABASE " & Q(target) & " FROM " & DiskList(StripePlaceholders(stripeCount)) &
            " WITH FILE=" & position.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," &
            String.Join(",", moves) & ",RECOVERY,RESTRICTED_USER" &
            (If(hasChecksums, ",CHECKSUM", String.Empty)) &
            (If(replaceExisting, ",REPLACE", String.Empty)) & "; EXEC " & Q(target) & ".sys.sp_executesql @mark;"
    End Function

    Private Shared Function StripePlaceholders(ByVal stripeCount As Integer) As IList(Of String)
        Dim placeholders As New List(Of String)
        ' A stripeCount of n yields n-1 empty entries, only so that DiskList emits @p1 to @p(n-1);
        ' the real paths come from DeviceArgs. A count of 1 or less yields none.
        For stripe = 2 To stripeCount : placeholders.Add(String.Empty) : Next
        Return placeholders
    End Function

    Public Shared Function BuildBackupSql(ByVal database As String, ByVal compressed As Boolean) As String
        ' COPY_ONLY keeps this backup out of the regular backup chain, INIT overwrites a file at
        ' the same path, and CHECKSUM lets VerifySql check it afterwards.
        Return "BACKUP DATABASE " & Q(database) &
            " TO DISK=@p WITH COPY_ONLY,INIT,CHECKSUM" &
            (If(compressed, ",COMPRESSION", String.Empty)) & ";"
    End Function

    Public Shared Function BuildLoginSql(ByVal loginName As String, ByVal password As String) As String
        ' Creates the login when it is missing and otherwise resets its password; password policy
        ' checks are off in both cases. The password is inlined as a literal because CREATE LOGIN
        ' and ALTER LOGIN do not accept it as a parameter.
        Return "IF SUSER_ID(" & Lit(loginName) & ") IS NULL " &
            "CREATE LOGIN " & Q(loginName) & " WITH PASSWORD=" & Lit(password) &
            ",CHECK_POLICY=OFF,DEFAULT_DATABASE=[master] " &
            "ELSE ALTER LOGIN " & Q(loginName) & " WITH PASSWORD=" & Lit(password) & ",CHECK_POLICY=OFF;"
    End Function

    ''' <summary>
    ''' Creates the database user of a login, or maps an existing user to it again, and makes
    ''' it a member of db_owner.
    ''' </summary>
    Public Shared Function BuildLoginUserSql(ByVal loginName As String) As String
        ' Runs inside the target database. ALTER USER ... WITH LOGIN remaps an existing user to
        ' this server's login, which matters after a restore brings in a user whose SID does not
        ' match the login here.
        Return "IF DATABASE_PRINCIPAL_ID(" & Lit(loginName) & ") IS NULL " &
            "CREATE USER " & Q(loginName) & " FOR LOGIN " & Q(loginName) &
            " ELSE ALTER USER " & Q(loginName) & " WITH LOGIN=" & Q(loginName) & "; " &
            "ALTER ROLE db_owner ADD MEMBER " & Q(loginName) & ";"
    End Function

    Public Shared Function RollbackFileName(ByVal database As String, ByVal stampLocal As Date) As String
        ' Example: database "Shop Co" gives "Shop_Co", then RollbackMark, then the local time as
        ' yyyyMMdd_HHmmss, then ".bak". Including seconds gives two refreshes in the same minute
        ' different names.
        Return SafeName(database) & RollbackMark & stampLocal.ToString("yyyyMMdd_HHmmss", System.Globalization.CultureInfo.InvariantCulture) & ".bak"
    End Function

    Public Shared Function CopyFileName(ByVal database As String, ByVal branchId As Long, ByVal stampLocal As Date) As String
        ' Minute resolution only, unlike RollbackFileName; the branch id in the name separates
        ' copies made for different branches.
        Return SafeName(database) & CopyMark & branchId.ToString(System.Globalization.CultureInfo.InvariantCulture) & "_" & stampLocal.ToString("yyyyMMdd_HHmm", System.Globalization.CultureInfo.InvariantCulture) & ".bak"
    End Function

    Private Shared Function SafeName(ByVal database As String) As String
        ' Every character other than a letter or digit of any script, an underscore or a hyphen
        ' becomes an underscore, and null gives an empty string. Example: "My Db.1" becomes
        ' "My_Db_1".
        Return New String((If(database, String.Empty)).Select(Function(ch) If(Char.IsLetterOrDigit(ch) OrElse ch = "_"c OrElse ch = "-"c, ch, "_"c)).ToArray())
    End Function

    Private Shared Function IsSystemName(ByVal name As String, ByVal registry As String) As Boolean
        ' The comparison ignores case. A null registry name adds an empty entry, which matches
        ' only an empty target, and Seed already refuses that.
        Return {"master", "model", "msdb", "tempdb", If(registry, String.Empty)}.Contains(If(name, String.Empty), StringComparer.OrdinalIgnoreCase)
    End Function

    ' ---------- Backup inspection ----------

    Public Shared Function ReadBackupInfo(ByVal serverConnectionString As String, _
            ByVal backupPath As String, Optional ByVal extras As IList(Of String) = Nothing) As SilaBranchBackupInfo
        ' Opens its own master connection; the private overload does the work on a caller's
        ' connection.
        Using connection = New SqlConnection(MasterConnection(serverConnectionString))
            connection.Open()
            Return ReadBackupInfo(connection, backupPath, extras)
        End Using
    End Function

    Private Shared Function ReadBackupInfo(ByVal connection As SqlConnection, ByVal backupPath As String, Optional ByVal extras As IList(Of String) = Nothing) As SilaBranchBackupInfo
        ' HEADERONLY returns one row for every backup set on the media.
        Dim header = Table(connection, "RESTORE HEADERONLY FROM " & DiskList(extras), DeviceArgs(backupPath, extras))
        Dim full As DataRow = Nothing
        For Each row As DataRow In header.Rows
            ' The last row whose BackupType is 1, a full database backup, wins, so a file with
            ' several such sets uses the later one. A file without such a row is refused as
            ' foreign.
            If Convert.ToInt32(row("BackupType"), System.Globalization.CultureInfo.InvariantCulture) = 1 Then full = row
        Next
        If full Is Nothing Then Throw New System.IO.InvalidDataException(NotSilaText)

        ' ServerMajor is the first part of this engine's ProductVersion, read with PARSENAME.
        ' Callers compare it with the backup's SoftwareVersionMajor.
        Dim info = New SilaBranchBackupInfo() With {
            .DatabaseName = Convert.ToString(full("DatabaseName"), System.Globalization.CultureInfo.InvariantCulture),
            .FinishedLocal = Convert.ToDateTime(full("BackupFinishDate"), System.Globalization.CultureInfo.InvariantCulture),
            .SqlMajor = Convert.ToInt32(full("SoftwareVersionMajor"), System.Globalization.CultureInfo.InvariantCulture),
            .Position = Convert.ToInt32(full("Position"), System.Globalization.CultureInfo.InvariantCulture),
            .HasChecksums = Convert.ToBoolean(full("HasBackupChecksums"), System.Globalization.CultureInfo.InvariantCulture),
            .ServerMajor = Convert.ToInt32(Scalar(connection, "SELECT CONVERT(int,PARSENAME(CONVERT(nvarchar(128),SERVERPROPERTY('ProductVersion')),4))"), System.Globalization.CultureInfo.InvariantCulture)
        }

        ' Compressed and CompressedBackupSize are read only when the header has those columns;
        ' otherwise the plain BackupSize feeds the disk-space estimates.
        If header.Columns.Contains("Compressed") AndAlso Not full.IsNull("Compressed") Then
            info.Compressed = Convert.ToInt32(full("Compressed"), System.Globalization.CultureInfo.InvariantCulture) = 1
        End If
        If header.Columns.Contains("CompressedBackupSize") AndAlso Not full.IsNull("CompressedBackupSize") Then
            info.BackupSizeBytes = Convert.ToInt64(full("CompressedBackupSize"), System.Globalization.CultureInfo.InvariantCulture)
        ElseIf Not full.IsNull("BackupSize") Then
            info.BackupSizeBytes = Convert.ToInt64(full("BackupSize"), System.Globalization.CultureInfo.InvariantCulture)
        End If

        ' Callers make this same comparison first and refuse with NewerSqlServerText; Files stays
        ' empty in that case.
        If info.SqlMajor > info.ServerMajor Then
            ' An older engine refuses a newer backup; the file list is not read.
            Return info
        End If

        ' The file list is read for the chosen backup set only. Each row becomes one MOVE in the
        ' restore batch, in the same order.
        Dim files = Table(connection, "RESTORE FILELISTONLY FROM " & DiskList(extras) & " WITH FILE=" & info.Position.ToString(System.Globalization.CultureInfo.InvariantCulture), DeviceArgs(backupPath, extras))
        For Each file As DataRow In files.Rows
            Dim type = Convert.ToString(file("Type"), System.Globalization.CultureInfo.InvariantCulture)
            ' Only data (D) and log (L) files are accepted. Any other file type, such as full-text
            ' or FILESTREAM, makes the backup count as foreign.
            If type <> "D" AndAlso type <> "L" Then Throw New System.IO.InvalidDataException(NotSilaText)
            info.Files.Add(New SilaBranchBackupFile() With {
                .LogicalName = Convert.ToString(file("LogicalName"), System.Globalization.CultureInfo.InvariantCulture),
                .IsLog = (type = "L"),
                .SizeBytes = Convert.ToInt64(file("Size"), System.Globalization.CultureInfo.InvariantCulture)
            })
        Next
        If info.Files.Count = 0 Then Throw New System.IO.InvalidDataException(NotSilaText)
        Return info
    End Function

    Friend Shared Function FreeDataMegabytes(ByVal connection As SqlConnection) As Long
        Try
            ' xp_fixeddrives lists free megabytes per drive letter, and the row for the drive
            ' letter of the instance default data path is picked. Example: a data path starting
            ' with "d:" matches drive D.
            Dim value = Scalar(connection, _
                "DECLARE @t TABLE(drive nchar(1),mb bigint); INSERT @t EXEC master.dbo.xp_fixeddrives; " & _
                "SELECT mb FROM @t WHERE drive=UPPER(LEFT(CONVERT(nvarchar(4000),SERVERPROPERTY('InstanceDefaultDataPath')),1));")
            ' -1 means unknown: the data path does not start with a listed drive letter, or the
            ' call was refused. Seed and Refresh skip the space check for any negative value.
            If value Is Nothing Then Return -1
            Return Convert.ToInt64(value, System.Globalization.CultureInfo.InvariantCulture)
        Catch sqlFailure As SqlException
            Return -1
        End Try
    End Function

    Friend Shared Function DefaultPath(ByVal connection As SqlConnection, ByVal propertyName As String) As String
        ' propertyName is inlined into the SQL text, and callers pass only fixed SERVERPROPERTY
        ' names. A NULL property becomes an empty string.
        Return Convert.ToString(Scalar(connection, "SELECT CONVERT(nvarchar(4000),SERVERPROPERTY('" & propertyName & "'))"), System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The folder must be visible to SQL Server itself: fine for a local or remote instance because we call BACKUP DATABASE ... TO DISK=path and the instance writes the file.</summary>
    Private Shared Function ResolveRollbackFolder(ByVal connection As SqlConnection, ByVal requested As String) As String
        ' A folder given by the caller is used as it is after trimming. Otherwise the instance
        ' default backup folder is used, then the default data folder. The SQL Server service
        ' resolves this path, not this process.
        If Not String.IsNullOrWhiteSpace(requested) Then Return requested.Trim()
        Dim folder = DefaultPath(connection, "InstanceDefaultBackupPath")
        If String.IsNullOrWhiteSpace(folder) Then folder = DefaultPath(connection, "InstanceDefaultDataPath")
        Return folder
    End Function

    ' ---------- Activity proof ----------

    ''' <summary>
    ''' Open user sessions on a branch database, best effort: without the VIEW SERVER STATE
    ''' permission CanTell stays False instead of reporting a false zero. Sessions of this
    ''' process and of the program's own service processes on this computer are not counted.
    ''' </summary>
    Public Shared Function ReadOpenSessions(ByVal serverConnectionString As String, _
            ByVal database As String, Optional ByVal selfProcessId As Integer = 0) As VelratoBranchSessions
        Using connection = New SqlConnection(MasterConnection(serverConnectionString))
            connection.Open()
            Return ReadOpenSessions(connection, database, selfProcessId)
        End Using
    End Function

    Private Shared Function ReadOpenSessions(ByVal connection As SqlConnection, ByVal database As String, ByVal selfProcessId As Integer) As VelratoBranchSessions
        Dim sessions = New VelratoBranchSessions()
        ' 0 means this process; callers can pass another id to exclude the program process that
        ' asked for the check.
        Dim self = If(selfProcessId = 0, Process.GetCurrentProcess().Id, selfProcessId)

        Dim canView = Convert.ToInt32(Scalar(connection, _
            "SELECT CONVERT(int,ISNULL(HAS_PERMS_BY_NAME(NULL,NULL,'VIEW SERVER STATE'),0))"), _
            System.Globalization.CultureInfo.InvariantCulture)
        ' HAS_PERMS_BY_NAME gives 1 when the permission is held, and NULL is mapped to 0. Without
        ' the permission the result is returned marked unknown, with Count still 0.
        sessions.CanTell = (canView = 1)
        If Not sessions.CanTell Then Return sessions

        Dim serviceIds = LocalServiceProcessIds(self)
        ' The program's service processes on this computer are excluded by host name plus process
        ' id, and an empty list adds no clause. The ids are integers, so they are joined into the
        ' SQL text directly.
        Dim own = If(serviceIds.Count = 0, String.Empty,
            " AND NOT (ISNULL(s.host_name,N'')=@host AND ISNULL(s.host_process_id,-1) IN (" &
            String.Join(",", serviceIds.Select(Function(x) x.ToString(System.Globalization.CultureInfo.InvariantCulture))) & "))")
        ' Counts user sessions on the database, grouped by host. This connection (@@SPID) and this
        ' process's own sessions on this machine are left out, and a NULL host name is grouped as
        ' an empty string.
        Dim rows = Table(connection, _
            "SELECT ISNULL(s.host_name,N'') AS HostName,COUNT(*) AS N " & _
            "FROM sys.dm_exec_sessions s " & _
            "WHERE s.database_id=DB_ID(@d) AND s.is_user_process=1 AND s.session_id<>@@SPID " & _
            "AND NOT (ISNULL(s.host_name,N'')=@host AND ISNULL(s.host_process_id,-1)=@pid)" & own & _
            " GROUP BY ISNULL(s.host_name,N'')", _
            "@d", database, "@host", Environment.MachineName, "@pid", self)
        For Each row As DataRow In rows.Rows
            ' Count is the sum over all hosts. Hosts gets one trimmed entry per host, possibly
            ' empty, which SessionsSentence later filters out.
            sessions.Count += Convert.ToInt32(row("N"), System.Globalization.CultureInfo.InvariantCulture)
            sessions.Hosts.Add(Convert.ToString(row("HostName"), System.Globalization.CultureInfo.InvariantCulture).Trim())
        Next
        Return sessions
    End Function

    ''' <summary>Process ids of the program's own processes that run as a service (session 0) on this computer.</summary>
    Friend Shared Function LocalServiceProcessIds(ByVal selfProcessId As Integer) As List(Of Integer)
        Dim ids As New List(Of Integer)
        ' Both process names of the program are looked up; a lookup failure for one name skips
        ' only that name.
        For Each programName In {"TelvaBex", "TelvaBex.Service"}
            Dim processes As Process() = Nothing
            Try
                processes = Process.GetProcessesByName(programName)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Continue For
            End Try
            For Each candidate In processes
                Try
                    ' Only processes in session 0 (services) other than this one are kept. Each
                    ' Process object is disposed whether or not reading it failed.
                    If candidate.Id <> selfProcessId AndAlso candidate.SessionId = 0 Then
                        ids.Add(candidate.Id)
                    End If
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Finally
                    candidate.Dispose()
                End Try
            Next
        Next
        Return ids
    End Function

    Public Shared Function ReadRefreshSafety(ByVal branchConnectionString As String) As VelratoBranchRefreshSafety
        ' A registered OutboxGate decides, and a Nothing verdict from it counts as unsafe with one
        ' pending document. Without a gate, the branch row is read and branch-born documents are
        ' counted directly.
        Dim gate = SilaBranchServerHooks.OutboxGate
        Dim verdict As VelratoBranchRefreshSafety
        If gate IsNot Nothing Then
            verdict = gate.IsSafeToRefresh(branchConnectionString)
            If verdict Is Nothing Then verdict = New VelratoBranchRefreshSafety() With {.Safe = False, .PendingCount = 1}
        Else
            verdict = New VelratoBranchRefreshSafety()
            Using connection = New SqlConnection(branchConnectionString)
                connection.Open()
                Dim row = VelratoBranchServerStore.TryRead(connection, Nothing)
                ' No branch row means the database is not a branch, and NotBranchText becomes the
                ' sentence; PendingCount stays 0.
                If row Is Nothing Then
                    verdict.Safe = False
                    verdict.Sentence = NotBranchText
                    Return verdict
                End If
                verdict.PendingCount = VelratoBranchServerStore.CountBranchBornDocuments(connection, row)
                verdict.Safe = (verdict.PendingCount = 0)
            End Using
        End If

        If Not verdict.Safe AndAlso String.IsNullOrWhiteSpace(verdict.Sentence) Then
            ' Math.Max makes a zero or negative count still produce the one-document sentence,
            ' since the verdict is unsafe.
            verdict.Sentence = PendingSentence(Math.Max(1L, verdict.PendingCount))
        End If
        Return verdict
    End Function

    ''' <summary>
    ''' Reads the company's name and business identity from the registry database; without a
    ''' single matching row the given name is used.
    ''' </summary>
    Friend Shared Function ReadRegistryIdentity(ByVal master As SqlConnection, _
            ByVal registryDatabase As String, ByVal database As String, ByVal fallbackName As String) As SilaBranchSeedTicket
        ' Starts from the given name and no identity. Each missing piece (registry name, registry
        ' database, COMPANY table) returns this fallback unchanged.
        Dim required = New SilaBranchSeedTicket() With {.DatabaseName = database, .CompanyName = If(fallbackName, String.Empty)}
        If String.IsNullOrWhiteSpace(registryDatabase) Then Return required
        If Scalar(master, "SELECT DB_ID(@r)", "@r", registryDatabase) Is Nothing Then Return required
        ' OBJECT_ID with a three-part name checks for the table inside the registry database from
        ' the master connection.
        If Scalar(master, "SELECT OBJECT_ID(" & Lit(Q(registryDatabase) & ".dbo.COMPANY") & ",N'U')") Is Nothing Then Return required
        Dim companies = Table(master, _
            "SELECT TOP(2) * FROM " & Q(registryDatabase) & ".dbo.COMPANY WHERE databasename=@d", "@d", database)
        ' TOP(2) is enough to tell one match from several. Zero rows and two rows both fall back,
        ' so an ambiguous registry never supplies an identity.
        If companies.Rows.Count <> 1 Then Return required

        Dim row = companies.Rows(0)
        If companies.Columns.Contains("COMPANY") AndAlso Not row.IsNull("COMPANY") Then
            required.CompanyName = Convert.ToString(row("COMPANY"), System.Globalization.CultureInfo.InvariantCulture)
        End If
        ' Identity fields are taken only when all four columns exist. A NULL column leaves the
        ' matching ticket field Nothing, or GroupedRequired at its default.
        required.HasIdentityColumns = companies.Columns.Contains("BusinessId") AndAlso _
            companies.Columns.Contains("BusinessAssociationId") AndAlso _
            companies.Columns.Contains("GroupedRequired") AndAlso _
            companies.Columns.Contains("AssociatedFromBusinessId")
        If required.HasIdentityColumns Then
            If Not row.IsNull("BusinessId") Then required.BusinessId = CType(row("BusinessId"), Guid)
            If Not row.IsNull("BusinessAssociationId") Then required.AssociationId = CType(row("BusinessAssociationId"), Guid)
            If Not row.IsNull("GroupedRequired") Then required.GroupedRequired = Convert.ToBoolean(row("GroupedRequired"), System.Globalization.CultureInfo.InvariantCulture)
            If Not row.IsNull("AssociatedFromBusinessId") Then required.AssociatedFromBusinessId = CType(row("AssociatedFromBusinessId"), Guid)
        End If
        Return required
    End Function

    Friend Shared Function GuidOrNull(ByVal value As Guid?) As Object
        ' A Guid? without a value becomes DBNull.Value; otherwise the Guid itself is boxed for a
        ' name/value pair.
        Return If(value IsNot Nothing, CType(value, Object), DBNull.Value)
    End Function

    ''' <summary>
    ''' Server login name for a branch link: the branch id and a short hash of the company
    ''' database name, so that companies on the same server get different logins.
    ''' </summary>
    Public Shared Function LinkLoginName(ByVal database As String, ByVal branchId As Long) As String
        Using hasher = System.Security.Cryptography.SHA1.Create()
            ' The database name is trimmed and lowercased before hashing, so " Shop " and "shop"
            ' give the same login. Only the first 3 bytes of the SHA-1 digest are used, as six
            ' lowercase hex digits.
            Dim digest = hasher.ComputeHash(System.Text.Encoding.UTF8.GetBytes((If(database, String.Empty)).Trim().ToLowerInvariant()))
            ' Example: branch 7 gives "SilaBranchLink_7_" followed by those six hex digits.
            Return LinkLoginPrefix & branchId.ToString(System.Globalization.CultureInfo.InvariantCulture) & "_" & _
                BitConverter.ToString(digest, 0, 3).Replace("-", String.Empty).ToLowerInvariant()
        End Using
    End Function

    Private Shared Function DigitsOf(ByVal value As Object) As String
        Dim text = Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture)
        ' Keeps the ASCII digits only; Nothing gives an empty string. Example: "1433 " becomes
        ' "1433".
        Return New String(text.Where(Function(ch) ch >= "0"c AndAlso ch <= "9"c).ToArray())
    End Function

    ''' <summary>
    ''' Name for reaching this SQL Server over the network: the physical host name, with the
    ''' TCP port when a fixed one other than 1433 is set, otherwise with the instance name
    ''' of a named instance.
    ''' </summary>
    Friend Shared Function NetworkEngineName(ByVal m As SqlConnection) As String
        ' Reads the physical computer name and the instance name as one row. A blank host falls
        ' back to this process's machine name, and a NULL instance name means the default
        ' instance.
        Dim identity = Table(m, _
            "SELECT CONVERT(nvarchar(128),SERVERPROPERTY('ComputerNamePhysicalNetBIOS'))," & _
            "CONVERT(nvarchar(128),SERVERPROPERTY('InstanceName'))")
        Dim host = Convert.ToString(identity.Rows(0)(0), System.Globalization.CultureInfo.InvariantCulture)
        If String.IsNullOrWhiteSpace(host) Then host = Environment.MachineName
        Dim instance = If(identity.Rows(0).IsNull(1), String.Empty, Convert.ToString(identity.Rows(0)(1), System.Globalization.CultureInfo.InvariantCulture))

        Dim port = String.Empty
        Try
            ' sys.dm_server_registry exposes the instance's network settings. A port is taken only
            ' when TCP is enabled (value 1) and a fixed IPAll port is set. Any SqlException, such
            ' as missing permission, leaves the port empty.
            Dim net = Table(m, _
                "SELECT (SELECT TOP(1) CONVERT(nvarchar(20),value_data) FROM sys.dm_server_registry WHERE registry_key LIKE N'%SuperSocketNetLib\Tcp' AND value_name=N'Enabled')," & _
                "(SELECT TOP(1) CONVERT(nvarchar(20),value_data) FROM sys.dm_server_registry WHERE registry_key LIKE N'%SuperSocketNetLib\Tcp\IPAll' AND value_name=N'TcpPort')")
            If net.Rows.Count = 1 AndAlso Not net.Rows(0).IsNull(0) AndAlso DigitsOf(net.Rows(0)(0)) = "1" AndAlso Not net.Rows(0).IsNull(1) Then
                port = DigitsOf(net.Rows(0)(1))
            End If
        Catch sqlFailure As SqlException
        End Try

        ' Examples: port 1500 gives "HOST,1500", and port 1433 gives "HOST". With no fixed port,
        ' instance SQLEXPRESS gives "HOST\SQLEXPRESS", while the MSSQLSERVER instance or an empty
        ' name gives "HOST".
        If port <> String.Empty AndAlso port <> "1433" Then
            Return host & "," & port
        ElseIf port = "1433" OrElse String.IsNullOrEmpty(instance) OrElse String.Equals(instance, "MSSQLSERVER", StringComparison.OrdinalIgnoreCase) Then
            Return host
        Else
            Return host & "\" & instance
        End If
    End Function

    ''' <summary>
    ''' Creates (or gives a new password to) the server login of a branch link, enables it,
    ''' maps its user in the company database and records the password there.
    ''' </summary>
    Friend Shared Sub ApplyLinkLogin(ByVal m As SqlConnection, ByVal companyConnection As String,
                                     ByVal loginName As String, ByVal password As String)
        ' The login comes first, because the database user created below needs it to exist. ENABLE
        ' undoes an earlier DisableLinkLogin.
        Exec(m, BuildLoginSql(loginName, password) & " ALTER LOGIN " & Q(loginName) & " ENABLE;")
        ' Bulk import rights can only be granted by a sysadmin.
        Try
            ' The grant runs only when the current connection is a sysadmin. Otherwise, or on
            ' SqlException, nothing is granted and only a trace line is written.
            If Convert.ToInt32(Scalar(m, "SELECT CONVERT(int,ISNULL(IS_SRVROLEMEMBER('sysadmin'),0))"),
                        System.Globalization.CultureInfo.InvariantCulture) = 1 Then
                Exec(m, "GRANT ADMINISTER BULK OPERATIONS TO " & Q(loginName) & ";")
            End If
        Catch ex As SqlException
            Trace.WriteLine("SILA_BRANCH_LINK_BULK_GRANT_PENDING " & SqlNumbers(ex))
        End Try
        Using companyDb = New SqlConnection(companyConnection)
            companyDb.Open()
            Exec(companyDb, BuildLoginUserSql(loginName))
            ' Creates the secret table if needed and replaces this login's row by delete and
            ' insert, so each login has at most one stored password. FinishBranchDatabase clears
            ' this table in a branch copy.
            Exec(companyDb, _
                "IF OBJECT_ID(N'dbo.TblSilaBranchLinkSecret',N'U') IS NULL CREATE TABLE dbo.TblSilaBranchLinkSecret(" & _
                "LoginName nvarchar(128) NOT NULL CONSTRAINT PK_TblSilaBranchLinkSecret PRIMARY KEY," & _
                "LoginPassword nvarchar(128) NOT NULL,UpdatedUtc datetime2 NOT NULL); " & _
                "DELETE dbo.TblSilaBranchLinkSecret WHERE LoginName=@l; " & _
                "INSERT dbo.TblSilaBranchLinkSecret(LoginName,LoginPassword,UpdatedUtc) " & _
                "VALUES(@l,@p,SYSUTCDATETIME());", "@l", loginName, "@p", password)
        End Using
    End Sub

    ''' <summary>
    ''' After a branch copy is returned, its link login gets a new random password and is
    ''' disabled; failures are only traced.
    ''' </summary>
    Private Shared Sub DisableLinkLogin(ByVal companyConnectionString As String, ByVal branchId As Long)
        Try
            ' The company database name comes from the connection string's Initial Catalog. It
            ' must be the name LinkLoginName was given when the login was made, or a different
            ' login is looked up.
            Dim database = New SqlConnectionStringBuilder(companyConnectionString).InitialCatalog
            Dim loginName = LinkLoginName(database, branchId)
            Using m = New SqlConnection(MasterConnection(companyConnectionString))
                m.Open()
                ' Only an existing login is touched. It gets a new 24-character random password,
                ' then it is disabled, and its stored secret is replaced with the new password.
                If Scalar(m, "SELECT SUSER_ID(@l)", "@l", loginName) IsNot Nothing Then
                    Dim secret = VelratoBranchServerMachine.NewPassword(24)
                    Exec(m, "ALTER LOGIN " & Q(loginName) & " WITH PASSWORD=" & Lit(secret) & _
                        ",CHECK_POLICY=OFF; ALTER LOGIN " & Q(loginName) & " DISABLE;")
                    Using d = New SqlConnection(DatabaseConnection(companyConnectionString, database))
                        d.Open()
                        Exec(d, _
                            "IF OBJECT_ID(N'dbo.TblSilaBranchLinkSecret',N'U') IS NULL CREATE TABLE dbo.TblSilaBranchLinkSecret(" & _
                            "LoginName nvarchar(128) NOT NULL CONSTRAINT PK_TblSilaBranchLinkSecret PRIMARY KEY," & _
                            "LoginPassword nvarchar(128) NOT NULL,UpdatedUtc datetime2 NOT NULL); " & _
                            "DELETE dbo.TblSilaBranchLinkSecret WHERE LoginName=@l; " & _
                            "INSERT dbo.TblSilaBranchLinkSecret(LoginName,LoginPassword,UpdatedUtc) " & _
                            "VALUES(@l,@p,SYSUTCDATETIME());", "@l", loginName, "@p", secret)
                    End Using
                End If
            End Using
        Catch ex As Exception When TypeOf ex Is SqlException OrElse TypeOf ex Is ArgumentException
            ' ArgumentException is caught too, for example from a connection string that cannot be
            ' parsed; MarkBranchReturned still returns its count.
            Trace.WriteLine("SILA_BRANCH_LINK_DISABLE_PENDING " & SqlNumbers(ex))
        End Try
    End Sub

    Public Shared Function ReadCompanyLink(ByVal branchConnectionString As String) As VelratoBranchSeedLink
        Using connection = New SqlConnection(branchConnectionString)
            connection.Open()
            Return VelratoBranchServerStore.TryReadLink(connection)
        End Using
    End Function

    ''' <summary>What the company has given out to branches; no table means no branch copy has been made yet.</summary>
    Public Shared Function ListBranchCopies(ByVal companyConnectionString As String) As DataTable
        Using connection = New SqlConnection(companyConnectionString)
            connection.Open()
            ' A missing log table gives an empty table with the same column names, so callers can
            ' bind to it without checking.
            If Scalar(connection, "SELECT OBJECT_ID(N'dbo.TblSilaBranchSeedLog',N'U')") Is Nothing Then
                Dim empty = New DataTable()
                For Each column In New String() {"BranchID", "BranchName", "RequestedUtc", "BackupFinishedUtc", _
                                                 "BackupFile", "MadeByName", "MachineName", "State", "ReturnedUtc"}
                    empty.Columns.Add(column)
                Next
                Return empty
            End If
            ' Newest first, at most 200 rows.
            Return Table(connection, _
                "SELECT TOP(200) BranchID,BranchName,RequestedUtc,BackupFinishedUtc,BackupFile,MadeByName,MachineName,State,ReturnedUtc " & _
                "FROM dbo.TblSilaBranchSeedLog ORDER BY SeedLogId DESC")
        End Using
    End Function

    ''' <summary>
    ''' Marks a branch's copies as returned on the company side, returns the branch's book
    ''' loans and disables the branch link login. Returns the number of log rows changed.
    ''' </summary>
    Public Shared Function MarkBranchReturned(ByVal companyConnectionString As String, ByVal branchId As Long) As Integer
        Dim changed As Integer
        Using connection = New SqlConnection(companyConnectionString)
            connection.Open()
            ' No log table means nothing has been given out, so no loan is returned and the link
            ' login is left as it is.
            If Scalar(connection, "SELECT OBJECT_ID(N'dbo.TblSilaBranchSeedLog',N'U')") Is Nothing Then Return 0
            ' Only rows not yet returned are stamped, and @@ROWCOUNT in the same batch reports how
            ' many. Calling again for the same branch changes 0 rows.
            changed = Convert.ToInt32(Scalar(connection,
                "UPDATE dbo.TblSilaBranchSeedLog SET ReturnedUtc=SYSUTCDATETIME() " &
                "WHERE BranchID=@b AND ReturnedUtc IS NULL; SELECT @@ROWCOUNT;", "@b", branchId), System.Globalization.CultureInfo.InvariantCulture)
        End Using
        Dim loans = SilaBranchServerHooks.BookLoan
        ' Book loans are returned only when a row actually changed; the link login is disabled in
        ' either case.
        If changed > 0 AndAlso loans IsNot Nothing Then loans.[Return](companyConnectionString, branchId)
        DisableLinkLogin(companyConnectionString, branchId)
        Return changed
    End Function

    ''' <summary>
    ''' Creates a new folder under local application data that only the current user,
    ''' LocalSystem and the SQL Server service account can reach.
    ''' </summary>
    Friend Shared Function CreateServiceFolder(ByVal master As SqlConnection, ByVal kind As String) As String
        ' Reads the service account of the current engine process. It can come back empty, and
        ' then the folder gets no rule for it.
        Dim serviceIdentity = Convert.ToString(Scalar(master,
            "SELECT service_account FROM sys.dm_server_services WHERE process_id=CONVERT(int,SERVERPROPERTY('ProcessID'))"), System.Globalization.CultureInfo.InvariantCulture)
        Dim base = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", kind)
        IO.Directory.CreateDirectory(base)
        ' A base folder that is a reparse point (a junction or symbolic link) is refused before
        ' anything is written under it.
        If (IO.File.GetAttributes(base) And IO.FileAttributes.ReparsePoint) <> 0 Then Throw New IO.IOException("مجلد تجهيز النسخة غير صالح.")
        ' Each call makes a fresh folder named by a GUID in N format, 32 lowercase hex digits,
        ' which is the form RemoveServiceFolder checks before deleting.
        Dim folder = IO.Path.Combine(base, Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)

        Dim security = New System.Security.AccessControl.DirectorySecurity()
        ' Inheritance from the parent is switched off and inherited rules are not copied, so only
        ' the rules added below apply to the folder and to everything created in it.
        security.SetAccessRuleProtection(True, False)
        Dim inheritance = System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit
        security.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(
            System.Security.Principal.WindowsIdentity.GetCurrent().User,
            System.Security.AccessControl.FileSystemRights.FullControl, inheritance,
            System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow))
        security.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(
            New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.LocalSystemSid, Nothing),
            System.Security.AccessControl.FileSystemRights.FullControl, inheritance,
            System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow))
        If Not String.IsNullOrWhiteSpace(serviceIdentity) Then
            security.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(
                serviceIdentity, System.Security.AccessControl.FileSystemRights.Modify, inheritance,
                System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow))
        End If
        ' The rules are applied to the new folder only, not to the shared base folder.
        IO.Directory.SetAccessControl(folder, security)
        Return folder
    End Function

    Friend Shared Sub RemoveServiceFolder(ByVal folder As String)
        If String.IsNullOrWhiteSpace(folder) Then Return
        Try
            ' Both paths are made absolute before the comparison, so segments such as ".." cannot
            ' move the target out of the base folder.
            Dim base = IO.Path.GetFullPath(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex"))
            Dim fullPath = IO.Path.GetFullPath(folder)
            ' Deletes only a folder under LocalApplicationData\TelvaBex whose own name is 32
            ' lowercase hex digits, the form CreateServiceFolder gives. Any other path is left
            ' alone, and failures are only traced.
            If fullPath.StartsWith(base & IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) _
                    AndAlso System.Text.RegularExpressions.Regex.IsMatch(IO.Path.GetFileName(fullPath), "^[a-f0-9]{32}$") _
                    AndAlso IO.Directory.Exists(fullPath) Then
                IO.Directory.Delete(fullPath, True)
            End If
        Catch ex As Exception
            Trace.WriteLine("SILA_BRANCH_STAGING_CLEANUP_PENDING")
        End Try
    End Sub

    ''' <summary>
    ''' When SQL Server runs on this computer, copies the backup into a folder its service
    ''' account can read; otherwise the file is used where it is.
    ''' </summary>
    Public Shared Function StageBackupForServer(ByVal serverConnectionString As String, _
            ByVal sourceFile As String) As String
        Using connection = New SqlConnection(MasterConnection(serverConnectionString))
            connection.Open()
            ' Staging applies only when the engine's physical computer name equals this machine's
            ' name. A remote engine gets the path unchanged and must be able to read it itself.
            If Not String.Equals(Convert.ToString(Scalar(connection,
                    "SELECT CONVERT(nvarchar(128),SERVERPROPERTY('ComputerNamePhysicalNetBIOS'))"), System.Globalization.CultureInfo.InvariantCulture),
                    Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then
                Return sourceFile
            End If
            Dim staged = IO.Path.Combine(CreateServiceFolder(connection, "BranchSeedStaging"), "backup.bak")
            ' Copied without overwriting into a fresh folder, where the SQL Server service account
            ' has Modify rights through CreateServiceFolder.
            IO.File.Copy(sourceFile, staged, False)
            Return staged
        End Using
    End Function

    Public Shared Sub RemoveStagedBackup(ByVal stagedPath As String, ByVal sourceFile As String)
        ' A staged path equal to the source means no copy was made, so nothing is deleted;
        ' otherwise the whole staging folder is removed.
        If String.IsNullOrWhiteSpace(stagedPath) OrElse String.Equals(stagedPath, sourceFile, StringComparison.OrdinalIgnoreCase) Then Return
        RemoveServiceFolder(IO.Path.GetDirectoryName(stagedPath))
    End Sub

    ''' <summary>Reads the newest branch ticket from the copy log.</summary>
    Friend Shared Function ReadTicket(ByVal db As SqlConnection) As SilaBranchSeedTicket
        Return ReadTicket(db, False)
    End Function

    ''' <summary>
    ''' Reads the newest ticket from the copy log: a branch ticket (BranchID other than -1)
    ''' or, for a mailbox snapshot, the ticket with BranchID -1.
    ''' </summary>
    Friend Shared Function ReadTicket(ByVal db As SqlConnection, ByVal mailbox As Boolean) As SilaBranchSeedTicket
        ' No log table or no matching row returns Nothing, which callers treat as a plain backup.
        If Scalar(db, "SELECT OBJECT_ID(N'dbo.TblSilaBranchSeedLog',N'U')") Is Nothing Then Return Nothing
        Dim rows = Table(db,
            "SELECT TOP(1) SeedId,BranchID,BranchName,DatabaseName,CompanyName,HasIdentityColumns," &
            "BusinessId,BusinessAssociationId,GroupedRequired,AssociatedFromBusinessId," &
            "RequestedUtc,UtcOffsetMinutes,ProgramVersion " &
            "FROM dbo.TblSilaBranchSeedLog WHERE BranchID" & If(mailbox, "=", "<>") & "-1 ORDER BY SeedLogId DESC")
        If rows.Rows.Count = 0 Then Return Nothing
        Dim row = rows.Rows(0)
        Dim ticket = New SilaBranchSeedTicket() With {
            .SeedId = CType(row("SeedId"), Guid),
            .BranchID = Convert.ToInt64(row("BranchID"), System.Globalization.CultureInfo.InvariantCulture),
            .BranchName = Convert.ToString(row("BranchName"), System.Globalization.CultureInfo.InvariantCulture),
            .DatabaseName = Convert.ToString(row("DatabaseName"), System.Globalization.CultureInfo.InvariantCulture),
            .CompanyName = Convert.ToString(row("CompanyName"), System.Globalization.CultureInfo.InvariantCulture),
            .HasIdentityColumns = Convert.ToBoolean(row("HasIdentityColumns"), System.Globalization.CultureInfo.InvariantCulture),
            .GroupedRequired = Convert.ToBoolean(row("GroupedRequired"), System.Globalization.CultureInfo.InvariantCulture),
            .RequestedUtc = Date.SpecifyKind(Convert.ToDateTime(row("RequestedUtc"), System.Globalization.CultureInfo.InvariantCulture), DateTimeKind.Utc),
            .UtcOffsetMinutes = Convert.ToInt32(row("UtcOffsetMinutes"), System.Globalization.CultureInfo.InvariantCulture),
            .ProgramVersion = Convert.ToString(row("ProgramVersion"), System.Globalization.CultureInfo.InvariantCulture)
        }
        ' Nullable ids stay Nothing when their column is NULL.
        If Not row.IsNull("BusinessId") Then ticket.BusinessId = CType(row("BusinessId"), Guid)
        If Not row.IsNull("BusinessAssociationId") Then ticket.AssociationId = CType(row("BusinessAssociationId"), Guid)
        If Not row.IsNull("AssociatedFromBusinessId") Then ticket.AssociatedFromBusinessId = CType(row("AssociatedFromBusinessId"), Guid)
        Return ticket
    End Function

    Private Shared Function BusinessText(ByVal ticket As SilaBranchSeedTicket) As String
        ' Uses Guid D format (hyphens, lowercase), which IncomingIsOtherCompany compares with the
        ' stored CompanyBusinessId ignoring case. A missing ticket or business id gives an empty
        ' string.
        Return If(ticket Is Nothing OrElse ticket.BusinessId Is Nothing, String.Empty, ticket.BusinessId.Value.ToString("D"))
    End Function

    Private Shared Function DatabaseVersion(ByVal db As SqlConnection) As String
        ' Takes the version of the first settings row of group 0 (NULL counts as 0), ordered by
        ' IDNumber; Nothing becomes an empty string.
        Return Convert.ToString(Scalar(db, "SELECT TOP(1) CONVERT(nvarchar(50),VerNumber) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"), System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function IsSilaDatabase(ByVal db As SqlConnection) As Boolean
        ' A database counts as the program's database when both TblUser and TblProgSetting exist.
        Return Convert.ToInt32(Scalar(db,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblUser',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NOT NULL THEN 1 ELSE 0 END"), System.Globalization.CultureInfo.InvariantCulture) = 1
    End Function

    Private Shared Function Refusal(ByVal code As SilaBranchSeedCode, ByVal message As String, Optional ByVal detail As String = "") As SilaBranchSeedResult
        ' Detail defaults to the code's name when no detail is given.
        Return New SilaBranchSeedResult() With {.Ok = False, .Code = code, .Message = message, .Detail = If(detail = "", code.ToString(), detail)}
    End Function

    Private Shared Sub DropDatabase(ByVal m As SqlConnection, ByVal name As String)
        Try
            ' Does nothing when the database does not exist. An online database is first set to
            ' single user, which ends other sessions, and is then dropped. Errors are traced, not
            ' thrown, so callers in Finally and catch blocks are not interrupted.
            Exec(m, "IF DB_ID(" & Lit(name) & ") IS NOT NULL BEGIN " &
                "IF EXISTS(SELECT 1 FROM sys.databases WHERE name=" & Lit(name) & " AND state_desc=N'ONLINE') " &
                "ALTER DATABASE " & Q(name) & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE; " &
                "DROP DATABASE " & Q(name) & "; END")
        Catch ex As SqlException
            Trace.WriteLine("SILA_BRANCH_DROP_PENDING " & SqlNumbers(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Parameters of the restore batch: backup devices, the mark statement and one MOVE
    ''' target per file. An existing database keeps its own files; other files go to the
    ''' instance's default data and log folders under a unique name.
    ''' </summary>
    Private Shared Function RestoreArguments(ByVal m As SqlConnection, ByVal info As SilaBranchBackupInfo, _
            ByVal target As String, ByVal backupPath As String, ByVal mark As String, _
            ByVal existing As Boolean, ByVal extras As IList(Of String)) As Object()
        ' Starts with the device pairs and @mark, then adds an @lN/@fN pair per backup file,
        ' matching the names BuildRestoreBatch uses.
        Dim values = New List(Of Object)(DeviceArgs(backupPath, extras, "@mark", mark))
        Dim dataFiles = New List(Of String)
        Dim logFiles = New List(Of String)
        If existing Then
            ' For an existing database, its current physical files are listed by file_id and split
            ' into data and log lists.
            For Each file As DataRow In Table(m,
                "SELECT type_desc,physical_name FROM sys.master_files WHERE database_id=DB_ID(@d) ORDER BY file_id", _
                "@d", target).Rows
                If Convert.ToString(file("type_desc"), System.Globalization.CultureInfo.InvariantCulture) = "LOG" Then
                    logFiles.Add(Convert.ToString(file("physical_name"), System.Globalization.CultureInfo.InvariantCulture))
                Else
                    dataFiles.Add(Convert.ToString(file("physical_name"), System.Globalization.CultureInfo.InvariantCulture))
                End If
            Next
        End If
        Dim dataDir = DefaultPath(m, "InstanceDefaultDataPath")
        Dim logDir = DefaultPath(m, "InstanceDefaultLogPath")
        ' One 8-character suffix per restore keeps new file names from colliding with files of
        ' other databases.
        Dim unique = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim dataIndex = 0 : Dim logIndex = 0
        For i = 0 To info.Files.Count - 1
            Dim file = info.Files(i)
            Dim destination As String
            ' Backup files are matched to existing files by kind and order. Left-over files, or
            ' all files of a new database, get a new name in the default folder. Example: for
            ' target Shop, with files [data, log, log] and one existing log file, the second log
            ' file (index 2) becomes Shop_<8 hex>_2.ldf.
            If file.IsLog AndAlso logIndex < logFiles.Count Then
                destination = logFiles(logIndex)
            ElseIf Not file.IsLog AndAlso dataIndex < dataFiles.Count Then
                destination = dataFiles(dataIndex)
            Else
                destination = IO.Path.Combine(If(file.IsLog, logDir, dataDir), _
                    SafeName(target) & "_" & unique & "_" & i.ToString(System.Globalization.CultureInfo.InvariantCulture) & If(file.IsLog, ".ldf", ".mdf"))
            End If
            If file.IsLog Then logIndex += 1 Else dataIndex += 1
            values.AddRange(New Object() {"@l" & i.ToString(System.Globalization.CultureInfo.InvariantCulture), file.LogicalName, _
                "@f" & i.ToString(System.Globalization.CultureInfo.InvariantCulture), destination})
        Next
        Return values.ToArray()
    End Function

    ''' <summary>
    ''' Runs the restore; when an existing database is busy, its sessions are ended and the
    ''' restore is tried again, up to three times.
    ''' </summary>
    Private Shared Sub RunRestore(ByVal m As SqlConnection, ByVal info As SilaBranchBackupInfo, _
            ByVal target As String, ByVal backupPath As String, ByVal mark As String, _
            ByVal existing As Boolean, Optional ByVal extras As IList(Of String) = Nothing)
        ' stripeCount counts the main file plus each extra part.
        Dim sql = BuildRestoreBatch(target, info.Position, info.Files.Count, info.HasChecksums, existing, If(extras Is Nothing, 1, extras.Count + 1))
        Dim args = RestoreArguments(m, info, target, backupPath, mark, existing, extras)
        For attempt = 1 To 3
            Try
                Exec(m, sql, args)
                Exit For
            Catch sqlFailure As SqlException When existing AndAlso attempt < 3 AndAlso IsBusy(sqlFailure)
                Try
                    ' Builds and runs one KILL per session on the target except this connection.
                    ' Any failure is ignored, and the restore is tried again after 0.5 s, then 1
                    ' s.
                    Exec(m, "DECLARE @k nvarchar(max)=N''; SELECT @k+=N'KILL '+CONVERT(nvarchar(10),session_id)+N';' FROM sys.dm_exec_sessions WHERE database_id=DB_ID(@d) AND session_id<>@@SPID; EXEC(@k);", "@d", target)
                Catch
                End Try
                System.Threading.Thread.Sleep(500 * attempt)
            End Try
        Next
        ' Clears every pool in this process after the restore, so no pooled connection opened
        ' before it is reused.
        SqlConnection.ClearAllPools()
    End Sub

    ' ---------- Seed ----------

    Public Shared Function Seed(ByVal o As SilaBranchSeedOptions) As SilaBranchSeedResult
        Dim watch = Stopwatch.StartNew()
        Dim databaseCreated As Boolean = False
        Dim target As String = String.Empty
        Try
            ' Checked inside Try, so a null options object becomes a Failed result.
            ' databaseCreated is still False then, so the catch never reads o.
            If o Is Nothing Then Throw New ArgumentNullException("o")
            Using m = New SqlConnection(MasterConnection(o.ServerConnectionString))
                m.Open()

                Say(o.Progress, "يُفحص ملف النسخة…")
                Dim info = ReadBackupInfo(m, o.BackupPath, o.ExtraBackupPaths)
                If info.SqlMajor > info.ServerMajor Then
                    Return Stamp(Refusal(SilaBranchSeedCode.NewerSqlServer, NewerSqlServerText, _
                        "backup=" & info.SqlMajor & " server=" & info.ServerMajor), watch, target)
                End If
                ' An explicit target name wins over the name stored in the backup.
                target = If(String.IsNullOrWhiteSpace(o.TargetDatabase), info.DatabaseName, o.TargetDatabase.Trim())
                ' Blank names, names over 128 characters, system databases and the registry
                ' database are all refused with NotSilaText.
                If String.IsNullOrWhiteSpace(target) OrElse target.Length > 128 OrElse IsSystemName(target, o.RegistryDatabase) Then
                    Return Stamp(Refusal(SilaBranchSeedCode.NotSilaBackup, NotSilaText), watch, target)
                End If

                ' Seed never overwrites: any existing database of that name stops it. A database
                ' that cannot be opened or read counts as NameTaken.
                If Scalar(m, "SELECT DB_ID(@d)", "@d", target) IsNot Nothing Then
                    Dim alreadyBranch As VelratoBranchServerRow = Nothing
                    Try
                        Using db = New SqlConnection(DatabaseConnection(o.ServerConnectionString, target))
                            db.Open()
                            alreadyBranch = VelratoBranchServerStore.TryRead(db, Nothing)
                        End Using
                    Catch sqlFailure As SqlException
                    End Try
                    Return Stamp(If(alreadyBranch IsNot Nothing,
                        Refusal(SilaBranchSeedCode.AlreadyBranch, AlreadyBranchText),
                        Refusal(SilaBranchSeedCode.NameTaken, NameTakenText)), watch, target)
                End If

                Dim freeMegabytes = FreeDataMegabytes(m)
                ' Free space must cover the larger of the restored size and three times the backup
                ' size. Example: a 2 GB backup that restores to 5 GB needs 6 GB. A negative value
                ' (unknown) skips the check.
                If freeMegabytes >= 0 AndAlso freeMegabytes * 1024 * 1024 < Math.Max(info.RestoredBytes, info.BackupSizeBytes * 3) Then
                    Return Stamp(Refusal(SilaBranchSeedCode.NoDiskSpace, NoDiskSpaceText, _
                        "freeMB=" & freeMegabytes), watch, target)
                End If

                Dim verifyWatch = Stopwatch.StartNew()
                ' Verification runs before anything is created, so a damaged file fails here with
                ' nothing to clean up. CHECKSUM is added only when the backup has checksums.
                Exec(m, "RESTORE VERIFYONLY FROM " & DiskList(o.ExtraBackupPaths) & " WITH FILE=" & info.Position.ToString(System.Globalization.CultureInfo.InvariantCulture) & If(info.HasChecksums, ",CHECKSUM", String.Empty), DeviceArgs(o.BackupPath, o.ExtraBackupPaths))
                Dim verifySeconds = verifyWatch.Elapsed.TotalSeconds

                Say(o.Progress, "تُستعاد قاعدة الشركة على خادم الفرع…")
                Dim restoreWatch = Stopwatch.StartNew()
                ' Set before the restore, so a failure part-way through still drops whatever the
                ' restore created.
                databaseCreated = True
                ' existing False means new file names and no REPLACE. The statement from
                ' BuildPlaceholderSql(Nothing) runs inside the restored database as part of the
                ' restore batch.
                RunRestore(m, info, target, o.BackupPath, VelratoBranchServerStore.BuildPlaceholderSql(Nothing), False, o.ExtraBackupPaths)
                Dim restoreSeconds = restoreWatch.Elapsed.TotalSeconds

                Dim result = FinishBranchDatabase(m, o, target, info, Nothing, Nothing, String.Empty)
                ' Both timings are inserted at index 0, so the list reads verify, restore, then
                ' FinishBranchDatabase's marks and checkdb.
                result.Timings.Insert(0, "restore=" & restoreSeconds.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture))
                result.Timings.Insert(0, "verify=" & verifySeconds.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture))
                ' A refusal from FinishBranchDatabase, such as a plain backup or a registry
                ' mismatch, leaves no half-made branch database behind.
                If Not result.Ok Then
                    DropDatabase(m, target)
                    databaseCreated = False
                End If
                Return result
            End Using
        Catch ex As Exception
            ' An InvalidDataException carries an operator sentence from ReadBackupInfo and is
            ' shown as it is, with code NotSilaBackup; every other exception gets SeedFailedText.
            ' SqlNumbers also updates LastFailureText here.
            Dim result = Refusal(SilaBranchSeedCode.Failed, If(TypeOf ex Is System.IO.InvalidDataException, ex.Message, SeedFailedText), _
                "BRANCH_SEED_FAILED " & SqlNumbers(ex))
            If TypeOf ex Is System.IO.InvalidDataException Then result.Code = SilaBranchSeedCode.NotSilaBackup
            If databaseCreated Then
                Try
                    ' A new master connection is opened because the one from the Using block is
                    ' already disposed here; errors during this cleanup are ignored.
                    Using m = New SqlConnection(MasterConnection(o.ServerConnectionString))
                        m.Open()
                        DropDatabase(m, target)
                    End Using
                Catch
                End Try
            End If
            Return Stamp(result, watch, target)
        End Try
    End Function

    Private Shared Function Stamp(ByVal result As SilaBranchSeedResult, ByVal watch As Stopwatch, ByVal database As String) As SilaBranchSeedResult
        ' Every result, success or refusal, gets the elapsed time and the database name.
        result.Seconds = watch.Elapsed.TotalSeconds
        result.Database = database
        Return result
    End Function

    ''' <summary>
    ''' Turns a restored company database into the branch database (used by seed and refresh):
    ''' checks the ticket, version and registry, writes the branch marks, logins and guards,
    ''' sets simple recovery and opens the database for all users.
    ''' </summary>
    Private Shared Function FinishBranchDatabase(ByVal m As SqlConnection, ByVal o As SilaBranchSeedOptions, _
            ByVal target As String, ByVal info As SilaBranchBackupInfo, ByVal previous As VelratoBranchServerRow, _
            ByVal previousState As VelratoBranchSeedState, ByVal rollbackPath As String, _
            Optional ByVal offlineRows As List(Of SilaBranchNumbering.OfflineNumberRow) = Nothing) As SilaBranchSeedResult
        Dim result = New SilaBranchSeedResult() With {.Database = target}
        Dim phase = Stopwatch.StartNew()
        Dim branchConnection = DatabaseConnection(o.ServerConnectionString, target)
        Dim secondBackupPath = String.Empty

        Say(o.Progress, "تُجهَّز قاعدة الفرع…")
        Using db = New SqlConnection(branchConnection)
            ' Retried because the engine may refuse connections just after a restore.
            OpenWithRetry(db)
            If Not IsSilaDatabase(db) Then
                Return Refusal(SilaBranchSeedCode.NotSilaBackup, NotSilaText)
            End If
            ' o.MailboxSnapshot selects which kind of ticket is expected in the copy.
            Dim ticket = ReadTicket(db, o.MailboxSnapshot)
            If ticket Is Nothing Then Return Refusal(SilaBranchSeedCode.PlainBackup, PlainBackupText)
            If o.MailboxSnapshot Then
                ' A mailbox ticket names no branch; the branch comes from the existing branch row or the options.
                Dim branchId = If(previous IsNot Nothing, previous.BranchID, o.MailboxBranchID)
                ' A branch id of zero or below, from either source, is refused as a plain backup.
                If branchId <= 0 Then
                    Return Refusal(SilaBranchSeedCode.PlainBackup, PlainBackupText, "mailbox snapshot without a branch")
                End If
                Dim branchName = Scalar(db, "SELECT TOP(1) BranchName FROM dbo.TblBranch WHERE BranchID=@b", "@b", branchId)
                ticket.BranchID = branchId
                ' A branch missing from TblBranch keeps the previous row's name, or an empty name
                ' on a first seed.
                ticket.BranchName = If(branchName Is Nothing OrElse Information.IsDBNull(branchName),
                    If(previous Is Nothing, String.Empty, previous.BranchName),
                    Convert.ToString(branchName, System.Globalization.CultureInfo.InvariantCulture))
            End If
            Dim companySchema = DatabaseVersion(db)
            ' Refused when the copy's schema is newer than the running program; an empty program
            ' version skips the check.
            If Not String.IsNullOrWhiteSpace(o.ProgramVersion) AndAlso _
                    VelratoBranchServerStore.CompareVersions(companySchema, o.ProgramVersion) > 0 Then
                Return Refusal(SilaBranchSeedCode.SchemaNewer, SchemaNewerText, _
                    "company=" & companySchema & " program=" & o.ProgramVersion)
            End If

            If Not String.IsNullOrWhiteSpace(o.RegistryDatabase) Then
                ' The registry is checked and updated before any branch mark is written.
                Dim mismatch = EnsureRegistryRow(m, o.RegistryDatabase, target, ticket)
                If mismatch <> String.Empty Then
                    Return Refusal(SilaBranchSeedCode.RegistryMismatch, RegistryMismatchText, mismatch)
                End If
            End If

            ' FinishedLocal is the backup finish time in the company's local time, and subtracting
            ' the ticket's offset gives UTC. Example: a finish at 14:30 with offset 180 gives
            ' 11:30 UTC.
            Dim finished = Date.SpecifyKind(info.FinishedLocal.AddMinutes(-ticket.UtcOffsetMinutes), DateTimeKind.Utc)
            Dim row = New VelratoBranchServerRow() With {.BranchID = ticket.BranchID, .BranchName = ticket.BranchName, _
                .CompanyBusinessId = BusinessText(ticket), .SeedBackupFinishedUtc = finished, _
                .State = "refreshing", .ProgramVersion = VelratoBranchServerStore.Cut(companySchema, 40)}
            ' LoginName and SecondBackupPath fall back to the previous seed state when the options
            ' leave them blank, so a refresh keeps them.
            Dim state = New VelratoBranchSeedState() With {.SeedId = ticket.SeedId, _
                .SeedBackupFile = VelratoBranchServerStore.Cut(IO.Path.GetFileName(o.BackupPath), 400), _
                .RollbackBackupPath = If(rollbackPath, String.Empty), .SeedProgramVersion = VelratoBranchServerStore.Cut(o.ProgramVersion, 40), _
                .RegistryDatabase = If(o.RegistryDatabase, String.Empty), _
                .LoginName = If(String.IsNullOrWhiteSpace(o.LoginName), If(previousState Is Nothing, String.Empty, previousState.LoginName), o.LoginName.Trim()), _
                .SecondBackupPath = If(String.IsNullOrWhiteSpace(o.SecondBackupPath) AndAlso previousState IsNot Nothing, previousState.SecondBackupPath, (If(o.SecondBackupPath, String.Empty)).Trim())}
            secondBackupPath = state.SecondBackupPath

            ' Everything up to Commit runs in one transaction. If any step fails, the branch row,
            ' seed state, link columns and merged numbers are all rolled back together.
            Using transaction = db.BeginTransaction()
                ' Watermarks are read inside the same transaction, from the copy that receives the
                ' branch row.
                Dim watermarks = VelratoBranchServerStore.ReadWatermarks(db, transaction)
                row.FatoraWatermark = watermarks.Fatora : row.EsalWatermark = watermarks.Esal
                row.QaidWatermark = watermarks.Qaid : row.FinancialTxnWatermark = watermarks.FinancialTxn
                ' Single-row tables (CHECK Id=1) are rewritten by delete and insert. On refresh
                ' @seeded keeps the original SeededUtc and LastRefreshUtc gets the current time;
                ' on a first seed SeededUtc is now and LastRefreshUtc NULL. RollbackMadeUtc is set
                ' only with a rollback path. Session and device-claim rows are cleared, automatic
                ' backup is turned on, and the settings' backup path becomes the second backup
                ' path, or NULL when that is empty.
                Using machine = New SqlCommand("IF OBJECT_ID(N'dbo.TblSilaBranchGuard',N'U') IS NOT NULL DELETE FROM dbo.TblSilaBranchGuard; " & _
                        "IF OBJECT_ID(N'dbo.TblSilaBranchServer',N'U') IS NULL CREATE TABLE dbo.TblSilaBranchServer(Id tinyint NOT NULL CONSTRAINT PK_TblSilaBranchServer PRIMARY KEY CONSTRAINT CK_TblSilaBranchServer_Id CHECK(Id=1),BranchID bigint NOT NULL,BranchName nvarchar(200) NOT NULL,CompanyBusinessId nvarchar(100) NOT NULL,SeedBackupFinishedUtc datetime2 NOT NULL,SeededUtc datetime2 NOT NULL,FatoraWatermark bigint NOT NULL,EsalWatermark bigint NOT NULL,QaidWatermark bigint NOT NULL,FinancialTxnWatermark bigint NOT NULL,State nvarchar(20) NOT NULL,ProgramVersion nvarchar(40) NOT NULL,LastRefreshUtc datetime2 NULL); " & _
                        "DELETE FROM dbo.TblSilaBranchServer; " & _
                        "INSERT dbo.TblSilaBranchServer(Id,BranchID,BranchName,CompanyBusinessId,SeedBackupFinishedUtc,SeededUtc,FatoraWatermark,EsalWatermark,QaidWatermark,FinancialTxnWatermark,State,ProgramVersion,LastRefreshUtc) " & _
                        "VALUES(1,@b,@bn,@biz,@fin,ISNULL(@seeded,SYSUTCDATETIME()),@f,@e,@q,@t,@state,@ver,CASE WHEN @seeded IS NULL THEN NULL ELSE SYSUTCDATETIME() END); " & _
                        "IF OBJECT_ID(N'dbo.TblSilaBranchSeedState',N'U') IS NULL CREATE TABLE dbo.TblSilaBranchSeedState(Id tinyint NOT NULL CONSTRAINT PK_TblSilaBranchSeedState PRIMARY KEY CONSTRAINT CK_TblSilaBranchSeedState_Id CHECK(Id=1),SeedId uniqueidentifier NOT NULL,SeedBackupFile nvarchar(400) NOT NULL,RollbackBackupPath nvarchar(400) NULL,RollbackMadeUtc datetime2 NULL,SeedProgramVersion nvarchar(40) NOT NULL,RegistryDatabase nvarchar(128) NOT NULL,LoginName nvarchar(128) NOT NULL,SecondBackupPath nvarchar(400) NULL); " & _
                        "DELETE FROM dbo.TblSilaBranchSeedState; " & _
                        "INSERT dbo.TblSilaBranchSeedState(Id,SeedId,SeedBackupFile,RollbackBackupPath,RollbackMadeUtc,SeedProgramVersion,RegistryDatabase,LoginName,SecondBackupPath) " & _
                        "VALUES(1,@seed,@file,NULLIF(@rb,N''),CASE WHEN @rb=N'' THEN NULL ELSE SYSUTCDATETIME() END,@pver,@reg,@login,NULLIF(@second,N'')); " & _
                        "IF OBJECT_ID(N'dbo.TblUserActiveSession',N'U') IS NOT NULL DELETE FROM dbo.TblUserActiveSession; " & _
                        "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NOT NULL DELETE FROM dbo.TblMainDeviceClaim; " & _
                        "IF COL_LENGTH(N'dbo.TblProgSetting',N'StopAutoBackup') IS NOT NULL " & _
                            "EXEC sys.sp_executesql N'UPDATE dbo.TblProgSetting SET StopAutoBackup=0 WHERE ISNULL(ProgGroupNo,0)=0;'; " & _
                        "IF COL_LENGTH(N'dbo.TblProgSetting',N'BackupPath') IS NOT NULL " & _
                            "EXEC sys.sp_executesql N'UPDATE dbo.TblProgSetting SET BackupPath=NULLIF(@p,N'''') WHERE ISNULL(ProgGroupNo,0)=0;',N'@p nvarchar(400)',@p=@second;", db, transaction)
                    ' 300 seconds for this batch, which deletes rows from tables that may be
                    ' large.
                    machine.CommandTimeout = 300
                    machine.Parameters.Add("@b", Data.SqlDbType.BigInt).Value = row.BranchID
                    machine.Parameters.Add("@bn", Data.SqlDbType.NVarChar, 200).Value = VelratoBranchServerStore.Cut(row.BranchName, 200)
                    machine.Parameters.Add("@biz", Data.SqlDbType.NVarChar, 100).Value = row.CompanyBusinessId
                    machine.Parameters.Add("@fin", Data.SqlDbType.DateTime2).Value = row.SeedBackupFinishedUtc
                    machine.Parameters.Add("@seeded", Data.SqlDbType.DateTime2).Value = If(previous Is Nothing, DBNull.Value, CType(previous.SeededUtc, Object))
                    machine.Parameters.Add("@f", Data.SqlDbType.BigInt).Value = row.FatoraWatermark
                    machine.Parameters.Add("@e", Data.SqlDbType.BigInt).Value = row.EsalWatermark
                    machine.Parameters.Add("@q", Data.SqlDbType.BigInt).Value = row.QaidWatermark
                    machine.Parameters.Add("@t", Data.SqlDbType.BigInt).Value = row.FinancialTxnWatermark
                    machine.Parameters.Add("@state", Data.SqlDbType.NVarChar, 20).Value = "refreshing"
                    machine.Parameters.Add("@ver", Data.SqlDbType.NVarChar, 40).Value = row.ProgramVersion
                    machine.Parameters.Add("@seed", Data.SqlDbType.UniqueIdentifier).Value = state.SeedId
                    machine.Parameters.Add("@file", Data.SqlDbType.NVarChar, 400).Value = state.SeedBackupFile
                    machine.Parameters.Add("@rb", Data.SqlDbType.NVarChar, 400).Value = state.RollbackBackupPath
                    machine.Parameters.Add("@pver", Data.SqlDbType.NVarChar, 40).Value = state.SeedProgramVersion
                    machine.Parameters.Add("@reg", Data.SqlDbType.NVarChar, 128).Value = state.RegistryDatabase
                    machine.Parameters.Add("@login", Data.SqlDbType.NVarChar, 128).Value = state.LoginName
                    machine.Parameters.Add("@second", Data.SqlDbType.NVarChar, 400).Value = state.SecondBackupPath
                    machine.ExecuteNonQuery()
                End Using
                ' Columns for the link back to the company's SQL Server (engine, database, login, password).
                Using alter = New SqlCommand("IF OBJECT_ID(N'dbo.TblSilaBranchServer',N'U') IS NOT NULL BEGIN " &
                        "IF COL_LENGTH(N'dbo.TblSilaBranchServer',N'CompanyEngine') IS NULL ALTER TABLE dbo.TblSilaBranchServer ADD CompanyEngine nvarchar(256) NULL; " &
                        "IF COL_LENGTH(N'dbo.TblSilaBranchServer',N'CompanyDatabase') IS NULL ALTER TABLE dbo.TblSilaBranchServer ADD CompanyDatabase nvarchar(128) NULL; " &
                        "IF COL_LENGTH(N'dbo.TblSilaBranchServer',N'CompanyLogin') IS NULL ALTER TABLE dbo.TblSilaBranchServer ADD CompanyLogin nvarchar(128) NULL; " &
                        "IF COL_LENGTH(N'dbo.TblSilaBranchServer',N'CompanyPassword') IS NULL ALTER TABLE dbo.TblSilaBranchServer ADD CompanyPassword nvarchar(128) NULL; " &
                        "END;", db, transaction)
                    alter.CommandTimeout = ReadTimeoutSeconds
                    alter.ExecuteNonQuery()
                End Using
                ' A link that came with the copy moves into the branch row; stored link secrets are cleared.
                Using link = New SqlCommand("IF OBJECT_ID(N'dbo.TblSilaBranchSeedLink',N'U') IS NOT NULL BEGIN " &
                        "UPDATE s SET CompanyEngine=l.CompanyEngine,CompanyDatabase=l.CompanyDatabase,CompanyLogin=l.CompanyLogin,CompanyPassword=l.CompanyPassword " &
                        "FROM dbo.TblSilaBranchServer s INNER JOIN dbo.TblSilaBranchSeedLink l ON l.SeedId=@seed WHERE s.Id=1; " &
                        "DELETE dbo.TblSilaBranchSeedLink; END; " &
                        "IF OBJECT_ID(N'dbo.TblSilaBranchLinkSecret',N'U') IS NOT NULL DELETE dbo.TblSilaBranchLinkSecret;", db, transaction)
                    link.CommandTimeout = ReadTimeoutSeconds
                    ' Only the link row for this ticket's SeedId is copied into the branch row;
                    ' all link rows and all stored link secrets are then deleted in the copy.
                    link.Parameters.Add("@seed", Data.SqlDbType.UniqueIdentifier).Value = state.SeedId
                    link.ExecuteNonQuery()
                End Using
                ' Numbers handed out while the branch worked offline are carried into the new copy.
                SilaBranchNumbering.MergeRows(db, transaction, offlineRows)
                ' Committed only after the offline numbers are merged, so numbers and branch marks
                ' appear together or not at all.
                transaction.Commit()
            End Using
            ' Link users whose login no longer exists on this server are dropped.
            Try
                ' Runs outside the transaction. It drops SQL users named with the link prefix
                ' whose SID has no login on this server, such as users restored from the company
                ' server. Failures are traced and do not stop the finish.
                Exec(db, _
                    "DECLARE @s nvarchar(max)=N''; SELECT @s+=N'DROP USER '+QUOTENAME(d.name)+N';' " &
                    "FROM sys.database_principals d WHERE d.type=N'S' AND d.name LIKE N'SilaBranchLink_%' " &
                    "AND NOT EXISTS(SELECT 1 FROM sys.server_principals p WHERE p.sid=d.sid); " &
                    "IF @s<>N'' EXEC(@s);")
            Catch ex As SqlException
                Trace.WriteLine("SILA_BRANCH_LINK_ORPHAN_PENDING " & SqlNumbers(ex))
            End Try
            Dim guards = SilaBranchServerHooks.Guards
            ' Optional hooks: each runs only when registered, and each gets the branch database's
            ' connection string.
            If guards IsNot Nothing Then guards.EnsureGuards(branchConnection)
            Dim outboxDevice = SilaBranchServerHooks.OutboxDevice
            If outboxDevice IsNot Nothing Then outboxDevice.EnsureOutboxDevice(branchConnection)
            result.Timings.Add("marks=" & phase.Elapsed.TotalSeconds.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture))
            ' The branch login: a new password is set only when one was given; its users are mapped again.
            If Not String.IsNullOrWhiteSpace(state.LoginName) Then
                ' A password is set only when the options name a login and carry a password; a
                ' login carried over from the previous state keeps its password.
                If Not String.IsNullOrEmpty(o.LoginPassword) AndAlso Not String.IsNullOrWhiteSpace(o.LoginName) Then
                    Exec(m, BuildLoginSql(state.LoginName, o.LoginPassword))
                End If
                ' Users are mapped only if the login exists on this server: in the branch database
                ' and, when one is given, in the registry database.
                If Scalar(m, "SELECT SUSER_ID(@l)", "@l", state.LoginName) IsNot Nothing Then
                    Exec(db, BuildLoginUserSql(state.LoginName))
                    If Not String.IsNullOrWhiteSpace(o.RegistryDatabase) Then
                        Using registry = New SqlConnection(DatabaseConnection(o.ServerConnectionString, o.RegistryDatabase))
                            registry.Open()
                            Exec(registry, BuildLoginUserSql(state.LoginName))
                        End Using
                    End If
                End If
            End If
            Dim bookLoan = SilaBranchServerHooks.BookLoan
            If bookLoan IsNot Nothing Then bookLoan.AfterBranchRestore(branchConnection, row.BranchID)
            ' Sets simple recovery and turns off TRUSTWORTHY and cross-database chaining.
            ' Ownership moves to the login with SID 0x01 when that login exists on this server.
            ' The owner statement is dynamic SQL, so single quotes in the bracketed name are
            ' doubled.
            Exec(m, "ALTER DATABASE " & Q(target) & " SET RECOVERY SIMPLE; ALTER DATABASE " & Q(target) & _
                " SET TRUSTWORTHY OFF; ALTER DATABASE " & Q(target) & " SET DB_CHAINING OFF; " & _
                "DECLARE @sa sysname=SUSER_SNAME(0x01),@own nvarchar(600); " & _
                "SET @own=N'ALTER AUTHORIZATION ON DATABASE::" & Q(target).Replace("'", "''") & " TO '+QUOTENAME(@sa); " & _
                "IF @sa IS NOT NULL EXEC(@own);")
            ' CHECKDB errors raise a SqlException that leaves FinishBranchDatabase; Seed then
            ' drops the database, and Refresh restores the rollback backup.
            If Not o.SkipCheckDb Then
                Say(o.Progress, "تُفحص سلامة القاعدة…")
                Dim checkWatch = Stopwatch.StartNew()
                Exec(m, "DBCC CHECKDB(" & Q(target) & ") WITH NO_INFOMSGS,ALL_ERRORMSGS")
                result.Timings.Add("checkdb=" & checkWatch.Elapsed.TotalSeconds.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture))
            End If
            ' The state moves to active only after every step above has succeeded; until then it
            ' stays refreshing.
            VelratoBranchServerStore.SetState(db, "active")
            result.Row = VelratoBranchServerStore.TryRead(db, Nothing)
        End Using
        ' The database opens to all users only after the branch connection is closed; until then
        ' it stays in RESTRICTED_USER, as the restore left it.
        Exec(m, "ALTER DATABASE " & Q(target) & " SET MULTI_USER WITH ROLLBACK IMMEDIATE;")
        SqlConnection.ClearAllPools()
        result.Ok = True
        result.Code = SilaBranchSeedCode.Ok
        ' Reports whether a second backup path is still unset after falling back to the previous
        ' state.
        result.SecondBackupMissing = String.IsNullOrWhiteSpace(secondBackupPath)
        result.RollbackBackupPath = If(rollbackPath, String.Empty)
        ' previous being Nothing means a first seed, which gets the ready message; otherwise the
        ' refresh message is used.
        result.Message = If(previous Is Nothing, "خادم الفرع جاهز. اربط أجهزة الفرع به.", "تم تحديث بيانات الفرع من الشركة.")
        Return result
    End Function

    ''' <summary>
    ''' Makes sure the registry database lists the company with its business identity.
    ''' Returns an empty string, or a code when the registry holds another company.
    ''' </summary>
    Friend Shared Function EnsureRegistryRow(ByVal m As SqlConnection, ByVal registryDatabase As String, ByVal database As String, ByVal ticket As SilaBranchSeedTicket) As String
        ' Only letters A–Z, digits and underscores are accepted, because the name is later placed
        ' inside dynamic SQL strings. Any other name returns a code and changes nothing.
        If Not System.Text.RegularExpressions.Regex.IsMatch(registryDatabase, "\A[A-Za-z0-9_]+\z") Then Return "REGISTRY_NAME_INVALID"
        ' The registry database and its COMPANY table are created when missing, the database with
        ' the Arabic_CI_AS collation.
        Exec(m, "IF DB_ID(" & Lit(registryDatabase) & ") IS NULL CREATE DATABASE " & Q(registryDatabase) & " COLLATE Arabic_CI_AS")
        Dim qualified = Q(registryDatabase)
        Exec(m, "IF OBJECT_ID(" & Lit(qualified & ".dbo.COMPANY") & ",N'U') IS NULL " & _
            "EXEC(N'CREATE TABLE " & qualified & ".[dbo].[COMPANY]([COMPANY] [nvarchar](max) NULL,[databasename] [nvarchar](max) NULL)');")
        ' Identity columns are added only when the company's own registry had them
        ' (ticket.HasIdentityColumns). WITH VALUES gives existing rows 0 in GroupedRequired.
        If ticket.HasIdentityColumns Then
            For Each column In New String() {"BusinessId uniqueidentifier NULL", "BusinessAssociationId uniqueidentifier NULL", _
                                             "GroupedRequired bit NOT NULL DEFAULT(0) WITH VALUES", "AssociatedFromBusinessId uniqueidentifier NULL"}
                ' The column name is the text before the first space of the definition.
                Dim name = column.Substring(0, column.IndexOf(" "c))
                Exec(m, "IF COL_LENGTH(" & Lit(qualified & ".dbo.COMPANY") & "," & Lit(name) & ") IS NULL " &
                    "EXEC(N'ALTER TABLE " & qualified & ".dbo.COMPANY ADD " & column & "');")
            Next
        End If
        Dim registeredRows = Table(m, "SELECT * FROM " & qualified & ".dbo.COMPANY WHERE databasename=@d", "@d", database)
        ' More than one row for the database is refused, and those rows are left unchanged.
        If registeredRows.Rows.Count > 1 Then Return "REGISTRY_ROW_AMBIGUOUS"
        Dim identityAvailable = registeredRows.Columns.Contains("BusinessId") AndAlso _
            registeredRows.Columns.Contains("BusinessAssociationId") AndAlso _
            registeredRows.Columns.Contains("GroupedRequired") AndAlso _
            registeredRows.Columns.Contains("AssociatedFromBusinessId")
        If registeredRows.Rows.Count = 1 Then
            ' A row that has a BusinessId must match the ticket's, and a ticket without a business
            ' id counts as different. A row whose BusinessId is NULL accepts any ticket.
            If identityAvailable AndAlso Not registeredRows.Rows(0).IsNull("BusinessId") Then
                If ticket.BusinessId Is Nothing OrElse CType(registeredRows.Rows(0)("BusinessId"), Guid) <> ticket.BusinessId.Value Then
                    Return "REGISTRY_BUSINESS_DIFFERS"
                End If
            End If
            ' For an existing row, the identity fields are overwritten with the ticket's values,
            ' including NULLs.
            If identityAvailable AndAlso ticket.HasIdentityColumns Then
                Exec(m, "UPDATE " & qualified & ".dbo.COMPANY SET BusinessId=@b,BusinessAssociationId=@a,GroupedRequired=@g,AssociatedFromBusinessId=@p WHERE databasename=@d", _
                    "@b", GuidOrNull(ticket.BusinessId), "@a", GuidOrNull(ticket.AssociationId), "@g", ticket.GroupedRequired, _
                    "@p", GuidOrNull(ticket.AssociatedFromBusinessId), "@d", database)
            End If
        ElseIf identityAvailable AndAlso ticket.HasIdentityColumns Then
            ' No row yet: the insert includes the identity fields when both sides have those
            ' columns, and otherwise only the name and database.
            Exec(m, "INSERT " & qualified & ".dbo.COMPANY(COMPANY,databasename,BusinessId,BusinessAssociationId,GroupedRequired,AssociatedFromBusinessId) VALUES(@n,@d,@b,@a,@g,@p)", _
                "@n", ticket.CompanyName, "@d", database, "@b", GuidOrNull(ticket.BusinessId), "@a", GuidOrNull(ticket.AssociationId), _
                "@g", ticket.GroupedRequired, "@p", GuidOrNull(ticket.AssociatedFromBusinessId))
        Else
            Exec(m, "INSERT " & qualified & ".dbo.COMPANY(COMPANY,databasename) VALUES(@n,@d)", "@n", ticket.CompanyName, "@d", database)
        End If
        ' The financial-year registry gets a row only where its table exists.
        Exec(m, "IF OBJECT_ID(" & Lit(qualified & ".dbo.TblCompanyFinancialYearRegistry") & ",N'U') IS NOT NULL " & _
            "EXEC sys.sp_executesql N'IF NOT EXISTS(SELECT 1 FROM " & qualified.Replace("'", "''") & ".dbo.TblCompanyFinancialYearRegistry WHERE DatabaseName=@d) " & _
            "INSERT " & qualified.Replace("'", "''") & ".dbo.TblCompanyFinancialYearRegistry(DatabaseName,DisplayName,StateCode,ActiveDatabaseName) VALUES(@d,@n,1,@d);',N'@d nvarchar(128),@n nvarchar(400)',@d=@db,@n=@name;", _
            "@db", database, "@name", ticket.CompanyName)
        ' An empty string means accepted; callers treat any other value as a mismatch code.
        Return String.Empty
    End Function

    ''' <summary>Looks for the branch database among the databases on the server.</summary>
    Public Shared Function FindBranchDatabase(ByVal serverConnectionString As String, ByRef database As String, Optional ByVal onlyDatabase As String = "") As VelratoBranchServerRow
        ' database is set only when a branch is found; empty means none was found.
        database = String.Empty
        Using m = New SqlConnection(MasterConnection(serverConnectionString))
            m.Open()
            ' database_id above 4 skips the system databases. Only online, multi-user databases
            ' count, so one left in restricted or single-user mode is not found. A given
            ' onlyDatabase limits the search to that name.
            Dim candidates = Table(m,
                "SELECT name FROM sys.databases WHERE database_id>4 AND state_desc=N'ONLINE' AND user_access_desc=N'MULTI_USER' AND (@only=N'' OR name=@only) ORDER BY name",
                "@only", (If(onlyDatabase, String.Empty)).Trim())
            For Each candidate As DataRow In candidates.Rows
                Dim name = Convert.ToString(candidate(0), System.Globalization.CultureInfo.InvariantCulture)
                ' Provisional incoming copies are never taken for the branch.
                If name.EndsWith(IncomingSuffix, StringComparison.OrdinalIgnoreCase) Then Continue For
                Try
                    ' Checked from master first, so only databases that have the branch table are
                    ' opened.
                    If Scalar(m,
                            "SELECT OBJECT_ID(QUOTENAME(@n)+N'.dbo.TblSilaBranchServer',N'U')",
                            "@n", name) Is Nothing Then Continue For
                    Using db = New SqlConnection(DatabaseConnection(serverConnectionString, name))
                        db.Open()
                        ' The first database in name order with a branch row wins; a SQL error on
                        ' one candidate skips that candidate.
                        Dim row = VelratoBranchServerStore.TryRead(db, Nothing)
                        If row IsNot Nothing Then
                            database = name
                            Return row
                        End If
                    End Using
                Catch sqlFailure As SqlException
                End Try
            Next
        End Using
        Return Nothing
    End Function

    Public Shared Function CheckRefresh(ByVal serverConnectionString As String, _
            ByVal database As String, Optional ByVal selfProcessId As Integer = 0) As SilaBranchSeedResult
        Dim watch = Stopwatch.StartNew()
        Try
            Using m = New SqlConnection(MasterConnection(serverConnectionString))
                m.Open()
                Dim row As VelratoBranchServerRow = Nothing
                ' CheckRules fills row when the database is a branch, and it is returned with the
                ' success result.
                Dim rulesRefusal = CheckRules(m, serverConnectionString, database, selfProcessId, row)
                If rulesRefusal IsNot Nothing Then Return Stamp(rulesRefusal, watch, database)
                Return Stamp(New SilaBranchSeedResult() With {.Ok = True, .Code = SilaBranchSeedCode.Ok, _
                    .Row = row, .Message = "لا شيء معلّق؛ يمكن التحديث من الشركة."}, watch, database)
            End Using
        Catch ex As Exception
            ' Any exception, including a connection failure, becomes a Failed result; this check
            ' changes nothing.
            Return Stamp(Refusal(SilaBranchSeedCode.Failed, FailedText, _
                "BRANCH_CHECK_FAILED " & SqlNumbers(ex)), watch, database)
        End Try
    End Function

    ''' <summary>
    ''' Three conditions, in order: a branch database, no pending documents, no program
    ''' running (this is last so the operator is asked once, not twice).
    ''' </summary>
    Private Shared Function CheckRules(ByVal m As SqlConnection, ByVal serverConnectionString As String, _
            ByVal database As String, ByVal selfProcessId As Integer, ByRef row As VelratoBranchServerRow) As SilaBranchSeedResult
        ' A blank name or a missing database counts as not a branch.
        If String.IsNullOrWhiteSpace(database) OrElse Scalar(m, "SELECT DB_ID(@d)", "@d", database) Is Nothing Then
            Return Refusal(SilaBranchSeedCode.NotBranchDatabase, NotBranchText)
        End If
        Dim branchConnection = DatabaseConnection(serverConnectionString, database)
        Using db = New SqlConnection(branchConnection)
            db.Open()
            ' The branch row is read on its own connection. row stays set for the caller even when
            ' a later rule refuses.
            row = VelratoBranchServerStore.TryRead(db, Nothing)
        End Using
        If row Is Nothing Then Return Refusal(SilaBranchSeedCode.NotBranchDatabase, NotBranchText)

        ' Pending documents are checked before sessions, and the refusal carries the count and row
        ' for the screen.
        Dim safety = ReadRefreshSafety(branchConnection)
        If Not safety.Safe Then
            Dim blocked = Refusal(SilaBranchSeedCode.PendingDocuments, safety.Sentence, "pending=" & safety.PendingCount)
            blocked.PendingCount = safety.PendingCount
            blocked.Row = row
            Return blocked
        End If

        ' Sessions are read on the master connection; this process and the program's local service
        ' processes are not counted.
        Dim sessions = ReadOpenSessions(m, database, selfProcessId)
        If Not sessions.CanTell Then
            Return Refusal(SilaBranchSeedCode.SessionsUnknown, SessionsUnknownText)
        End If
        ' Any counted session blocks, with a sentence naming the hosts.
        If sessions.Count > 0 Then
            Dim blocked = Refusal(SilaBranchSeedCode.SessionsOpen, _
                SessionsSentence(sessions.Hosts, Environment.MachineName), "sessions=" & sessions.Count)
            blocked.OpenHosts.AddRange(sessions.Hosts)
            blocked.Row = row
            Return blocked
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Restores the incoming backup beside the branch database and checks it: a company
    ''' database, a branch ticket, the same company and branch, newer than the current copy and
    ''' not from a newer program version. The provisional database is always dropped again.
    ''' </summary>
    Private Shared Function InspectIncoming(ByVal m As SqlConnection, ByVal o As SilaBranchSeedOptions, ByVal target As String, _
            ByVal info As SilaBranchBackupInfo, ByVal row As VelratoBranchServerRow, ByVal timings As List(Of String)) As SilaBranchSeedResult
        ' The provisional copy is named the target plus IncomingSuffix, a suffix
        ' FindBranchDatabase skips.
        Dim incoming = target & IncomingSuffix
        Dim phase = Stopwatch.StartNew()
        ' A copy left over from an earlier attempt is dropped first, so the restore below creates
        ' a fresh database.
        DropDatabase(m, incoming)
        Try
            Exec(m, "RESTORE VERIFYONLY FROM " & DiskList(o.ExtraBackupPaths) & " WITH FILE=" & info.Position.ToString(System.Globalization.CultureInfo.InvariantCulture) & If(info.HasChecksums, ",CHECKSUM", String.Empty), DeviceArgs(o.BackupPath, o.ExtraBackupPaths))
            ' Restored as a new database with its own new files. The mark is "SELECT 1;", so
            ' nothing is written into the provisional copy.
            RunRestore(m, info, incoming, o.BackupPath, "SELECT 1;", False, o.ExtraBackupPaths)

            Using db = New SqlConnection(DatabaseConnection(o.ServerConnectionString, incoming))
                OpenWithRetry(db)
                If Not IsSilaDatabase(db) Then
                    Return Refusal(SilaBranchSeedCode.NotSilaBackup, NotSilaText)
                End If
                Dim ticket = ReadTicket(db, o.MailboxSnapshot)
                If ticket Is Nothing Then Return Refusal(SilaBranchSeedCode.PlainBackup, PlainBackupText)
                ' The company check comes before the branch check. The branch check is skipped for
                ' mailbox snapshots because their ticket names no branch.
                If IncomingIsOtherCompany(db, DatabaseConnection(o.ServerConnectionString, target), ticket, row) Then
                    Return Refusal(SilaBranchSeedCode.OtherCompany, OtherCompanyText)
                End If
                If Not o.MailboxSnapshot AndAlso ticket.BranchID <> row.BranchID Then
                    Return Refusal(SilaBranchSeedCode.OtherBranch, OtherBranchSentence(row.BranchName))
                End If
                Dim finished = Date.SpecifyKind(info.FinishedLocal.AddMinutes(-ticket.UtcOffsetMinutes), DateTimeKind.Utc)
                ' Equal finish times are refused too, so the same backup cannot be applied twice.
                If finished <= row.SeedBackupFinishedUtc Then
                    Return Refusal(SilaBranchSeedCode.OlderBackup, OlderBackupText)
                End If
                Dim companySchema = DatabaseVersion(db)
                If Not String.IsNullOrWhiteSpace(o.ProgramVersion) AndAlso _
                        VelratoBranchServerStore.CompareVersions(companySchema, o.ProgramVersion) > 0 Then
                    Return Refusal(SilaBranchSeedCode.SchemaNewer, SchemaNewerText, _
                        "company=" & companySchema & " program=" & o.ProgramVersion)
                End If
            End Using
            Return Nothing
        Finally
            ' Pools are cleared before the drop, so no pooled connection keeps the provisional
            ' copy in use. The drop runs whether the checks passed, refused or threw, and the
            ' timing is always recorded.
            SqlConnection.ClearAllPools()
            DropDatabase(m, incoming)
            timings.Add("inspect=" & phase.Elapsed.TotalSeconds.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture))
        End Try
    End Function

    Private Shared Function IncomingIsOtherCompany(ByVal incomingDb As SqlConnection, _
            ByVal existingConnectionString As String, ByVal ticket As SilaBranchSeedTicket, _
            ByVal row As VelratoBranchServerRow) As Boolean
        Dim incomingBusiness As Guid? = Nothing
        Dim existingBusiness As Guid? = Nothing
        ' marksPresent reflects only the existing database's mark; the incoming side counts by
        ' whether its business id was read.
        Dim marksPresent As Boolean
        Try
            SilaBranchBinding.TryReadMark(incomingDb, incomingBusiness)
            Using existing = New SqlConnection(existingConnectionString)
                existing.Open()
                marksPresent = SilaBranchBinding.TryReadMark(existing, existingBusiness)
            End Using
        Catch sqlFailure As SqlException
            ' Unreadable marks: only the business ids below decide.
            marksPresent = False
        End Try
        ' Marks decide only when both sides yield a business id. A verdict of Other refuses the
        ' copy; any other verdict falls through to the ticket comparison.
        If marksPresent AndAlso incomingBusiness IsNot Nothing AndAlso existingBusiness IsNot Nothing Then
            Dim seam = SilaBranchBinding.Check(existingBusiness, incomingBusiness, True)
            Trace.WriteLine("SILA_BRANCH_BINDING stage=refresh verdict=" & seam.ToString())
            If seam = SilaBranchBinding.Verdict.Other Then Return True
        End If
        ' Without a business id on either side the copy is not refused.
        Dim incoming = BusinessText(ticket)
        If String.IsNullOrWhiteSpace(incoming) OrElse String.IsNullOrWhiteSpace(row.CompanyBusinessId) Then Return False
        ' The comparison ignores case, so the same Guid written in upper or lower case counts as
        ' the same company.
        Return Not String.Equals(incoming, row.CompanyBusinessId, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Puts the database back online for all users; first restores the rollback backup when asked.</summary>
    Private Shared Sub BringBack(ByVal m As SqlConnection, ByVal serverConnectionString As String, _
            ByVal target As String, ByVal rollbackPath As String, ByVal restoreRollback As Boolean)
        SqlConnection.ClearAllPools()
        ' The rollback backup is restored only when asked and a path exists, after taking the
        ' database offline to end its sessions. A failed restore is traced, and the code still
        ' tries to bring the database online.
        If restoreRollback AndAlso rollbackPath <> String.Empty Then
            Try
                Exec(m, "USE master; IF EXISTS(SELECT 1 FROM sys.databases WHERE name=" & Lit(target) & _
                    " AND state_desc=N'ONLINE') ALTER DATABASE " & Q(target) & " SET OFFLINE WITH ROLLBACK IMMEDIATE; " & _
                    "RESTORE DATABASE " & Q(target) & " FROM DISK=@p WITH REPLACE,RECOVERY,CHECKSUM;", "@p", rollbackPath)
            Catch ex As SqlException
                Trace.WriteLine("SILA_BRANCH_ROLLBACK_RESTORE_FAILED " & SqlNumbers(ex))
            End Try
        End If
        ' Up to five attempts, 0.3 s apart. Each sets the database online and multi-user as needed
        ' and marks the branch row active. A missing database ends the loop without an error.
        For attempt = 1 To 5
            Try
                Dim state = Table(m, "SELECT state_desc,user_access_desc FROM sys.databases WHERE name=@d", "@d", target)
                If state.Rows.Count = 0 Then Exit For
                If Convert.ToString(state.Rows(0)("state_desc"), System.Globalization.CultureInfo.InvariantCulture) = "OFFLINE" Then
                    Exec(m, "ALTER DATABASE " & Q(target) & " SET ONLINE")
                End If
                If Convert.ToString(state.Rows(0)("user_access_desc"), System.Globalization.CultureInfo.InvariantCulture) <> "MULTI_USER" Then
                    Exec(m, "ALTER DATABASE " & Q(target) & " SET MULTI_USER WITH ROLLBACK IMMEDIATE")
                End If
                Using db = New SqlConnection(DatabaseConnection(serverConnectionString, target))
                    OpenWithRetry(db)
                    VelratoBranchServerStore.SetState(db, "active")
                End Using
                Exit For
            Catch sqlFailure As SqlException
                ' The database may still be coming online; try again shortly.
                Threading.Thread.Sleep(300)
            End Try
        Next
        SqlConnection.ClearAllPools()
    End Sub

    ''' <summary>
    ''' After a successful refresh, deletes the previous rollback backup, directly or through
    ''' SQL Server when this computer cannot see the file.
    ''' </summary>
    Private Shared Sub RemovePreviousRollback(ByVal m As SqlConnection, ByVal previousPath As String, ByVal result As SilaBranchSeedResult)
        ' Nothing is deleted when there is no previous path, when it is the same file as the new
        ' rollback, or when its file name lacks RollbackMark. Only files named by RollbackFileName
        ' are removed.
        If String.IsNullOrWhiteSpace(previousPath) OrElse _
                String.Equals(previousPath, result.RollbackBackupPath, StringComparison.OrdinalIgnoreCase) OrElse _
                IO.Path.GetFileName(previousPath).IndexOf(RollbackMark, StringComparison.OrdinalIgnoreCase) < 0 Then Return
        Dim deleted = False
        Try
            ' A file this computer can see is deleted directly. Otherwise the server is asked
            ' whether the file exists, and a file already gone only sets a note.
            If IO.File.Exists(previousPath) Then
                IO.File.Delete(previousPath)
                deleted = Not IO.File.Exists(previousPath)
            Else
                ' xp_fileexist returns one row whose first column is 1 when the file exists.
                Dim exists = Table(m, "DECLARE @t TABLE(e int,d int,p int); INSERT @t EXEC master.dbo.xp_fileexist @p; SELECT e FROM @t;", "@p", previousPath)
                If exists.Rows.Count = 1 AndAlso Convert.ToInt32(exists.Rows(0)(0), System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                    result.RollbackNote = "نسخة الرجوع السابقة لم تعد موجودة."
                    Return
                End If
            End If
        Catch failure As Exception
        End Try
        ' When the direct delete failed or was not possible, the engine deletes the file with
        ' xp_delete_file, and the result is checked again with xp_fileexist.
        If Not deleted Then
            Try
                Exec(m, "EXEC master.dbo.xp_delete_file 0,@p;", "@p", previousPath)
                Dim exists = Table(m, "DECLARE @t TABLE(e int,d int,p int); INSERT @t EXEC master.dbo.xp_fileexist @p; SELECT e FROM @t;", "@p", previousPath)
                deleted = exists.Rows.Count = 1 AndAlso Convert.ToInt32(exists.Rows(0)(0), System.Globalization.CultureInfo.InvariantCulture) = 0
            Catch sqlFailure As SqlException
            End Try
        End If
        ' A note for the operator is left on the result either way; only a confirmed delete sets
        ' RemovedRollbackPath.
        If deleted Then
            result.RemovedRollbackPath = previousPath
            result.RollbackNote = "حُذفت نسخة الرجوع السابقة لأن هذا التحديث نجح."
        Else
            result.RollbackNote = "بقيت نسخة الرجوع السابقة في مكانها؛ يمكن حذفها يدويًا: " & previousPath
        End If
    End Sub

    Public Shared Function Refresh(ByVal o As SilaBranchSeedOptions) As SilaBranchSeedResult
        Dim watch = Stopwatch.StartNew()
        Dim target As String = String.Empty
        Dim timings = New List(Of String)
        ' refreshing and replaced tell the catch block how far the refresh got. After refreshing,
        ' the database must be brought back; after replaced, the rollback backup must also be
        ' restored.
        Dim refreshing = False
        Dim replaced = False
        Dim rollbackPath = String.Empty
        Try
            If o Is Nothing Then Throw New ArgumentNullException("o")
            Using m = New SqlConnection(MasterConnection(o.ServerConnectionString))
                m.Open()

                Say(o.Progress, "يُفحص ملف النسخة…")
                Dim info = ReadBackupInfo(m, o.BackupPath, o.ExtraBackupPaths)
                If info.SqlMajor > info.ServerMajor Then
                    Return Stamp(Refusal(SilaBranchSeedCode.NewerSqlServer, NewerSqlServerText, _
                        "backup=" & info.SqlMajor & " server=" & info.ServerMajor), watch, target)
                End If
                target = If(String.IsNullOrWhiteSpace(o.TargetDatabase), info.DatabaseName, o.TargetDatabase.Trim())
                Dim branchConnection = DatabaseConnection(o.ServerConnectionString, target)

                Dim row As VelratoBranchServerRow = Nothing
                ' Rules are checked before anything changes, so a refusal returns with the live
                ' database untouched.
                Dim rulesRefusal = CheckRules(m, o.ServerConnectionString, target, o.SelfProcessId, row)
                If rulesRefusal IsNot Nothing Then Return Stamp(rulesRefusal, watch, target)
                Dim previousState As VelratoBranchSeedState
                Using db = New SqlConnection(branchConnection)
                    db.Open()
                    previousState = VelratoBranchServerStore.TryReadState(db, Nothing)
                End Using

                Dim freeMegabytes = FreeDataMegabytes(m)
                ' Refresh needs room for twice the restored size, or three times the backup size
                ' if that is larger. Example: a 2 GB backup that restores to 5 GB needs 10 GB
                ' free.
                If freeMegabytes >= 0 AndAlso freeMegabytes * 1024 * 1024 < Math.Max(info.RestoredBytes * 2, info.BackupSizeBytes * 3) Then
                    Return Stamp(Refusal(SilaBranchSeedCode.NoDiskSpace, NoDiskSpaceText, _
                        "freeMB=" & freeMegabytes), watch, target)
                End If
                Say(o.Progress, "تُفحص نسخة الشركة قبل استعمالها…")
                ' The incoming file is fully restored and checked beside the live database before
                ' the live database is touched.
                Dim badBackup = InspectIncoming(m, o, target, info, row, timings)
                If badBackup IsNot Nothing Then
                    badBackup.Timings.AddRange(timings)
                    Return Stamp(badBackup, watch, target)
                End If

                Using machine = New SqlConnection(branchConnection)
                    machine.Open()
                    ' The refreshing state is written on its own connection, before the rules are
                    ' read a second time.
                    VelratoBranchServerStore.SetState(machine, "refreshing")
                End Using
                refreshing = True
                SqlConnection.ClearAllPools()
                ' Test hook only; never set in production.
                Dim pause = TestPauseAfterRefreshing
                If pause IsNot Nothing Then pause(target)
                ' The rules are checked again after the state change, so a document or session
                ' that appeared since the first check still blocks. On refusal the database
                ' returns to active without a rollback restore.
                Dim freshRefusal = CheckRules(m, o.ServerConnectionString, target, o.SelfProcessId, row)
                If freshRefusal IsNot Nothing Then
                    BringBack(m, o.ServerConnectionString, target, String.Empty, False)
                    freshRefusal.Timings.AddRange(timings)
                    Return Stamp(freshRefusal, watch, target)
                End If

                Say(o.Progress, "تُؤخذ نسخة رجوع من بيانات الفرع الحالية…")
                Dim rollbackWatch = Stopwatch.StartNew()
                ' The rollback file name uses local time. The folder must be reachable by the SQL
                ' Server service, which writes the file.
                rollbackPath = IO.Path.Combine(ResolveRollbackFolder(m, o.RollbackFolder), _
                    RollbackFileName(target, Date.Now))
                Exec(m, BuildBackupSql(target, False), "@p", rollbackPath)
                ' The rollback backup is verified before the live database is replaced. A failed
                ' verify throws, and the catch only brings the database back, because replaced is
                ' still False.
                Exec(m, VerifySql, "@p", rollbackPath)
                timings.Add("rollback=" & rollbackWatch.Elapsed.TotalSeconds.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture))

                ' Offline numbers are read from the live database now, before the restore
                ' overwrites them; FinishBranchDatabase merges them into the new copy.
                Dim offlineRows = SilaBranchNumbering.ReadRows(branchConnection)

                Say(o.Progress, "تُستبدل بيانات الفرع بنسخة الشركة…")
                rollbackWatch.Restart()
                ' Set before the restore, so a failure during or after it restores the rollback
                ' backup in the catch.
                replaced = True
                ' existing True means the live database keeps its file paths and its sessions are
                ' ended. The statement from BuildPlaceholderSql(row) runs inside the restored
                ' copy.
                RunRestore(m, info, target, o.BackupPath, VelratoBranchServerStore.BuildPlaceholderSql(row), True, o.ExtraBackupPaths)
                timings.Add("restore=" & rollbackWatch.Elapsed.TotalSeconds.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture))

                Dim result = FinishBranchDatabase(m, o, target, info, row, previousState, rollbackPath, offlineRows)
                result.Timings.InsertRange(0, timings)
                If Not result.Ok Then
                    ' A refusal after the replacement restores the rollback backup and reports its
                    ' path.
                    BringBack(m, o.ServerConnectionString, target, rollbackPath, True)
                    result.RollbackBackupPath = rollbackPath
                Else
                    ' Only a successful refresh removes the previous rollback file; the new one
                    ' stays.
                    RemovePreviousRollback(m, If(previousState Is Nothing, String.Empty, previousState.RollbackBackupPath), result)
                End If
                Return result
            End Using
        Catch ex As Exception
            Dim result = Refusal(SilaBranchSeedCode.Failed, If(TypeOf ex Is System.IO.InvalidDataException, ex.Message, FailedText), _
                "BRANCH_REFRESH_FAILED " & SqlNumbers(ex))
            If TypeOf ex Is System.IO.InvalidDataException Then result.Code = SilaBranchSeedCode.NotSilaBackup
            ' The rollback path, empty if none was made, is reported so the operator can find the
            ' file.
            result.RollbackBackupPath = rollbackPath
            If refreshing Then
                Try
                    Using m = New SqlConnection(MasterConnection(o.ServerConnectionString))
                        m.Open()
                        ' replaced decides whether the rollback backup is restored. Failures in
                        ' this recovery are ignored, so the Failed result is still returned.
                        BringBack(m, o.ServerConnectionString, target, rollbackPath, replaced)
                    End Using
                Catch
                End Try
            End If
            Return Stamp(result, watch, target)
        End Try
    End Function

End Class
