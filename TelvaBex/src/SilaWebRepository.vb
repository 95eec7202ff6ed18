' Manages the SQL Server side of the web feature. Most public operations open their own connection
' through Open, which checks availability first. Admin writes follow one pattern: start a
' transaction, call DemandAdmin, check that the sila_web schema exists, apply the change, write an
' Audit row, then commit. Installation reads an embedded SQL script, splits it on GO lines and
' runs every batch in one transaction under an exclusive application lock. It then stores the
' script's SHA-256 hash as an extended property on the sila_web schema. Settings live in one row
' with Id=1. Optional columns are probed with COL_LENGTH before use, so an older schema fails with
' a message instead of a SQL error.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaWebRepository
    ''' <summary>اسم مصدر السكريبت المضمَّن كمورد داخل التجميع.</summary>
    Public Const SchemaResourceName As String = "TelvaBex.SilaWeb.sql"

    ''' <summary>
    ''' Open uses this for every call, and no connection is kept between calls.
    ''' </summary>
    Public ReadOnly ConnectionString As String
    ''' <summary>
    ''' Recorded as UpdatedBy and as Audit.Actor. In DemandAdmin a negative value means not logged
    ''' in, zero skips the group permission query, and a positive value must match a user whose
    ''' group has a nonzero BarSecurity.
    ''' </summary>
    Public ReadOnly Actor As Long
    ''' <summary>
    ''' InstallCore writes this extended property on the sila_web schema and InstalledContractHash
    ''' reads it back.
    ''' </summary>
    Public Const ContractMarkerName As String = "SilaWebContractSha256"

    Public Sub New(connectionString As String, actor As Long)
        Me.ConnectionString = connectionString
        Me.Actor = actor
    End Sub

    ''' <summary>
    ''' Availability is checked before the connection is created, so callers get the availability
    ''' exception rather than a connection error. The caller owns the returned open connection and
    ''' must dispose it.
    ''' </summary>
    Public Function Open() As SqlConnection
        SilaWebAvailability.RequireAvailable()
        Dim c As New SqlConnection(ConnectionString)
        c.Open()
        Return c
    End Function

    ''' <summary>
    ''' OBJECT_ID returns NULL when sila_web.Request does not exist, so the existence of that one
    ''' table stands for an installed schema. Pass tx when the connection has an active transaction,
    ''' because SqlClient refuses commands on it that are not enlisted.
    ''' </summary>
    Public Shared Function Ready(c As SqlConnection, Optional tx As SqlTransaction = Nothing) As Boolean
        Return Not IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID('sila_web.Request')"))
    End Function

    ''' <summary>
    ''' Availability is checked again here because callers may pass a connection they opened
    ''' themselves. The count must be exactly 1. For example, Actor=-1 throws the login error,
    ''' Actor=0 passes without a query, and Actor=5 in a group with BarSecurity=0 counts 0 and
    ''' throws.
    ''' </summary>
    Public Sub DemandAdmin(c As SqlConnection, tx As SqlTransaction)
        SilaWebAvailability.RequireAvailable()
        If Actor < 0 Then Throw New UnauthorizedAccessException("يلزم تسجيل الدخول")
        If Actor <> 0 AndAlso Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblUser u JOIN dbo.TblSecurity s ON s.GroupNo=u.GroupNo WHERE u.UserNo=@u AND ISNULL(s.BarSecurity,0)<>0", "@u", Actor)) <> 1 Then
            Throw New UnauthorizedAccessException("لا تملك صلاحية إدارة سيلا ويب")
        End If
    End Sub

    ''' <summary>
    ''' Only UnauthorizedAccessException becomes False. Availability and connection failures still
    ''' propagate to the caller.
    ''' </summary>
    Public Function CanAdminister() As Boolean
        Try
            Using c = Open()
                DemandAdmin(c, Nothing)
                Return True
            End Using
        Catch ex As UnauthorizedAccessException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A stream of Nothing means no resource is embedded under SchemaResourceName. The branch-scope
    ''' contract stamp is appended as a SQL comment line, so a change in that stamp changes
    ''' ScriptHash even when the embedded file is unchanged.
    ''' </summary>
    Public Shared Function SchemaScript() As String
        Using stream As Stream = GetType(SilaWebRepository).Assembly.GetManifestResourceStream(SchemaResourceName)
            If stream Is Nothing Then Throw New InvalidOperationException("ملف تحديث سيلا ويب غير موجود بالحزمة")
            Using reader As New StreamReader(stream, Encoding.UTF8)
                Return reader.ReadToEnd() & vbCrLf & "-- F08 branch contracts " & SilaWebBranchScopeSchema.ContractStamp()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Multiline makes ^ and $ match at each line break, so GO must stand alone on its line; case
    ''' is ignored and trailing whitespace is allowed. Whitespace-only pieces are dropped, so a
    ''' leading GO or two GO lines in a row produce no empty batches.
    ''' </summary>
    Public Shared Function SplitBatches(script As String) As List(Of String)
        Dim raw = Regex.Split(script, "^GO\s*$", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
        Return raw.Where(Function(b) b.Trim() <> "").ToList()
    End Function

    ''' <summary>
    ''' A null script hashes as the empty string. The result is the SHA-256 of the UTF-8 bytes as 64
    ''' uppercase hex characters with the dashes removed.
    ''' </summary>
    Public Shared Function ScriptHash(script As String) As String
        Using hash = SHA256.Create()
            Return BitConverter.ToString(hash.ComputeHash(Encoding.UTF8.GetBytes(If(script, "")))).Replace("-", "")
        End Using
    End Function

    ''' <summary>
    ''' Returns "" when the schema is not installed. class=3 selects schema-level extended
    ''' properties. A missing property also yields "", because Convert.ToString turns both Nothing
    ''' and DBNull into an empty string.
    ''' </summary>
    Public Function InstalledContractHash() As String
        Using c = Open()
            If Not Ready(c) Then Return ""
            Return Convert.ToString(VelratoStoreRepository.Scalar(c, Nothing, "SELECT CONVERT(nvarchar(128),value) FROM sys.extended_properties WHERE class=3 AND major_id=SCHEMA_ID(N'sila_web') AND name=@n", "@n", ContractMarkerName))
        End Using
    End Function

    ''' <summary>
    ''' The admin check runs before the prerequisite column checks. A script passed in replaces the
    ''' embedded one, and its hash becomes the stored marker.
    ''' </summary>
    Public Sub Install(Optional script As String = Nothing)
        Using c = Open()
            DemandAdmin(c, Nothing)
            InstallCore(c, If(script, SchemaScript()), "install")
        End Using
    End Sub

    ''' <summary>تحديث العقد الثابت داخل إصدار البرنامج نفسه، بدون أسئلة للمستخدم.</summary>
    Public Function ApplyContractUpdate() As Boolean
        ' The script is read before connecting, so a missing resource fails first. There is no
        ' DemandAdmin here; only Ready gates it. A database without the schema returns False
        ' unchanged, so a first install has to go through Install.
        Dim script = SchemaScript()
        Using c = Open()
            If Not Ready(c) Then Return False
            InstallCore(c, script, "auto_install")
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Prerequisite columns are checked first, outside any transaction. COL_LENGTH returns NULL
    ''' when either the table or the column is missing, so each failure throws before anything is
    ''' changed.
    ''' </summary>
    Private Sub InstallCore(c As SqlConnection, script As String, action As String)
        If IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT COL_LENGTH(N'dbo.TblSecurity',N'BarSilaAi')")) Then
            Throw New InvalidOperationException("حدّث قاعدة البيانات من برنامج سيلا أولًا (عمود صلاحية سيلا AI غير موجود)، ثم اضغط «تشغيل سيلا ويب» مرة أخرى.")
        End If
        ' Each entry is "table|column", split on the pipe, with dbo. prefixed to the table name.
        For Each col As String In New String() {"TblSecurity|ShowMarbleTechnicianWages", "TblProgSetting|SystemEdit_Marble"}
            Dim parts = col.Split("|"c)
            If IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT COL_LENGTH(@t,@c)", "@t", "dbo." & parts(0), "@c", parts(1))) Then
                Throw New InvalidOperationException("حدّث قاعدة البيانات من برنامج سيلا أولًا (أعمدة تحديث الرخام غير موجودة)، ثم اضغط «تشغيل سيلا ويب» مرة أخرى.")
            End If
        Next
        For Each col As String In New String() {"TblFinancialTxn|FinancialTxnID", "TblSecurity|BarFinancialTxn", "TblSecurity|AllowFinancialTxnApprove"}
            Dim parts = col.Split("|"c)
            If IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT COL_LENGTH(@t,@c)", "@t", "dbo." & parts(0), "@c", parts(1))) Then
                Throw New InvalidOperationException("حدّث قاعدة البيانات من برنامج سيلا أولًا (جدول «سند مالي» وصلاحيته غير موجودة)، ثم اضغط «تشغيل سيلا ويب» مرة أخرى.")
            End If
        Next
        ' داخل معاملة واحدة بـ applock حصري: التحديث الجزئي لا يترك قاعدة نصف محدّثة، وترقيتان متوازيتان تنتظران بدل التصادم.
        Using tx = c.BeginTransaction()
            ' With LockOwner='Transaction' the lock is released at commit or rollback. A negative
            ' return code (timeout after 15000 ms, deadlock and so on) is raised as an error, so
            ' the Using block disposes tx without Commit and the work rolls back.
            VelratoStoreRepository.Exec(c, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource='SilaWeb:Schema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @r<0 THROW 51419,'WEB_SCHEMA_BUSY',1;")
            ' Every batch shares the transaction. If any batch throws, all earlier DDL in this run
            ' is rolled back as well.
            For Each batch In SplitBatches(script)
                VelratoStoreRepository.Exec(c, tx, batch)
            Next
            ' These follow-up schema steps run after the batches, inside the same transaction and
            ' lock, so they can see the objects the batches just created.
            SilaDocumentClassificationSchema.ReapplyAfterWebUpgrade(c, tx)
            SilaWebBranchScopeSchema.ApplyAfterWebUpgrade(c, tx)
            ' The hash covers the whole script including the appended stamp. The marker is
            ' committed only if every batch and follow-up step succeeded.
            Dim hash = ScriptHash(script)
            ' Updates the property if it exists and adds it otherwise, because
            ' sp_addextendedproperty fails when the property already exists.
            VelratoStoreRepository.Exec(c, tx, "IF EXISTS(SELECT 1 FROM sys.extended_properties WHERE class=3 AND major_id=SCHEMA_ID(N'sila_web') AND name=@n) EXEC sys.sp_updateextendedproperty @name=@n,@value=@v,@level0type=N'SCHEMA',@level0name=N'sila_web' ELSE EXEC sys.sp_addextendedproperty @name=@n,@value=@v,@level0type=N'SCHEMA',@level0name=N'sila_web';",
                "@n", ContractMarkerName, "@v", hash)
            ' The action is "install" or "auto_install", and the entity ID is the first 12 hex
            ' characters of the hash.
            Audit(c, tx, action, hash.Substring(0, 12))
            tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Runs in a Serializable transaction. If Enabled is already true it returns without writing or
    ''' auditing, and the uncommitted transaction is simply disposed.
    ''' </summary>
    Public Sub EnableWeb()
        Using c = Open(), tx = c.BeginTransaction(IsolationLevel.Serializable)
            DemandAdmin(c, tx)
            If Not Ready(c, tx) Then Throw New InvalidOperationException("اضغط «تشغيل سيلا ويب» أولًا ليجهّز سيلا قاعدة البيانات.")
            If Convert.ToBoolean(VelratoStoreRepository.Scalar(c, tx, "SELECT Enabled FROM sila_web.Settings WHERE Id=1")) Then Return
            VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Settings SET Enabled=1,UpdatedBy=@u,UpdatedAt=SYSUTCDATETIME() WHERE Id=1", "@u", Actor)
            Audit(c, tx, "enable", "1")
            tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Runs on the caller's connection and transaction, so the audit row commits or rolls back
    ''' together with the change it records. A null id is stored as an empty string.
    ''' </summary>
    Public Sub Audit(c As SqlConnection, tx As SqlTransaction, action As String, id As String)
        VelratoStoreRepository.Exec(c, tx, "INSERT sila_web.Audit(Actor,Action,EntityID) VALUES(@u,@a,@id)", "@u", Actor, "@a", action, "@id", If(id, ""))
    End Sub

    ''' <summary>
    ''' Uses a fresh connection with no transaction. pairs is forwarded to Table in the same
    ''' alternating name, value form used by the other calls.
    ''' </summary>
    Public Function Read(sql As String, ParamArray pairs() As Object) As DataTable
        Using c = Open()
            Return VelratoStoreRepository.Table(c, Nothing, sql, pairs)
        End Using
    End Function

    ''' <summary>
    ''' IsAvailable is checked first, so this returns False instead of the exception Open would
    ''' throw.
    ''' </summary>
    Public Function IsInstalled() As Boolean
        If Not SilaWebAvailability.IsAvailable Then Return False
        Using c = Open()
            Return Ready(c)
        End Using
    End Function

    ''' <summary>
    ''' Rows(0) throws when there is no Id=1 row.
    ''' </summary>
    Public Function Settings() As DataRow
        Return Read("SELECT * FROM sila_web.Settings WHERE Id=1").Rows(0)
    End Function

    ''' <summary>
    ''' The range 1 to 30 is checked before connecting. Every save clears PausedCode and writes an
    ''' enable or disable audit row, even when Enabled does not change, unlike EnableWeb.
    ''' </summary>
    Public Sub SaveSettings(enabled As Boolean, pollSeconds As Integer)
        If pollSeconds < 1 OrElse pollSeconds > 30 Then Throw New ArgumentException("فترة فحص الطلبات بين 1 و30 ثانية")
        Using c = Open(), tx = c.BeginTransaction(IsolationLevel.Serializable)
            DemandAdmin(c, tx)
            If Not Ready(c, tx) Then Throw New InvalidOperationException("اضغط «تشغيل سيلا ويب» أولًا ليجهّز سيلا قاعدة البيانات.")
            VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Settings SET Enabled=@e,WorkerPollSeconds=@p,PausedCode=NULL,UpdatedBy=@u,UpdatedAt=SYSUTCDATETIME() WHERE Id=1", "@e", enabled, "@p", pollSeconds, "@u", Actor)
            Audit(c, tx, If(enabled, "enable", "disable"), "1")
            tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' AndAlso skips the column probe when the schema is missing.
    ''' </summary>
    Public Function HasPublicPrice() As Boolean
        Using c = Open()
            Return Ready(c) AndAlso Not IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT COL_LENGTH('sila_web.Settings','PublicPriceEnabled')"))
        End Using
    End Function

    ''' <summary>
    ''' Requires the PublicPriceEnabled column. The old value is read inside the transaction before
    ''' the update, so a second audit row appears only on a change. For example, False to True
    ''' writes the enable/disable row plus "public_price_on".
    ''' </summary>
    Public Sub SaveSettings(enabled As Boolean, pollSeconds As Integer, publicPrice As Boolean)
        If pollSeconds < 1 OrElse pollSeconds > 30 Then Throw New ArgumentException("فترة فحص الطلبات بين 1 و30 ثانية")
        Using c = Open(), tx = c.BeginTransaction(IsolationLevel.Serializable)
            DemandAdmin(c, tx)
            If Not Ready(c, tx) Then Throw New InvalidOperationException("اضغط «تشغيل سيلا ويب» أولًا ليجهّز سيلا قاعدة البيانات.")
            If IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT COL_LENGTH('sila_web.Settings','PublicPriceEnabled')")) Then
                Throw New InvalidOperationException("اضغط «تشغيل سيلا ويب» ليحدّث سيلا قاعدة البيانات ويظهر كاشف الأسعار.")
            End If
            Dim wasPrice = Convert.ToBoolean(VelratoStoreRepository.Scalar(c, tx, "SELECT PublicPriceEnabled FROM sila_web.Settings WHERE Id=1"))
            VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Settings SET Enabled=@e,WorkerPollSeconds=@p,PublicPriceEnabled=@pp,PausedCode=NULL,UpdatedBy=@u,UpdatedAt=SYSUTCDATETIME() WHERE Id=1", "@e", enabled, "@p", pollSeconds, "@pp", publicPrice, "@u", Actor)
            Audit(c, tx, If(enabled, "enable", "disable"), "1")
            If wasPrice <> publicPrice Then Audit(c, tx, If(publicPrice, "public_price_on", "public_price_off"), "1")
            tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Leaves Enabled and PausedCode untouched. The toggle and the day count are audited
    ''' separately. For example, days 7 to 14 with the toggle unchanged writes a single
    ''' "share_links_days" row with entity "14".
    ''' </summary>
    Public Sub SaveShareLinks(enabled As Boolean, days As Integer)
        If days < 1 OrElse days > 30 Then Throw New ArgumentException("مدة صلاحية الرابط بين 1 و30 يومًا")
        Using c = Open(), tx = c.BeginTransaction(IsolationLevel.Serializable)
            DemandAdmin(c, tx)
            If Not Ready(c, tx) Then Throw New InvalidOperationException("اضغط «تشغيل سيلا ويب» أولًا ليجهّز سيلا قاعدة البيانات.")
            If IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT COL_LENGTH('sila_web.Settings','ShareLinksEnabled')")) Then
                Throw New InvalidOperationException("اضغط «تشغيل سيلا ويب» ليحدّث سيلا قاعدة البيانات وتظهر الروابط العامة.")
            End If
            ' Both old values are read under the Serializable transaction before the update, so
            ' the comparisons below reflect the row this call replaces.
            Dim wasShare = Convert.ToBoolean(VelratoStoreRepository.Scalar(c, tx, "SELECT ShareLinksEnabled FROM sila_web.Settings WHERE Id=1"))
            Dim oldDays = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT ShareLinkDays FROM sila_web.Settings WHERE Id=1"))
            VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Settings SET ShareLinksEnabled=@s,ShareLinkDays=@d,UpdatedBy=@u,UpdatedAt=SYSUTCDATETIME() WHERE Id=1", "@s", enabled, "@d", days, "@u", Actor)
            If wasShare <> enabled Then Audit(c, tx, If(enabled, "share_links_on", "share_links_off"), "1")
            If oldDays <> days Then Audit(c, tx, "share_links_days", days.ToString(Globalization.CultureInfo.InvariantCulture))
            tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Same pattern as HasPublicPrice: the schema is checked first, then the optional column.
    ''' </summary>
    Public Function HasDictation() As Boolean
        Using c = Open()
            Return Ready(c) AndAlso Not IsDBNull(VelratoStoreRepository.Scalar(c, Nothing, "SELECT COL_LENGTH('sila_web.Settings','DictationEngine')"))
        End Using
    End Function

    ''' <summary>«» = تلقائي؛ 'cloud' | 'local'.</summary>
    Public Sub SaveDictationEngine(engine As String)
        ' Null becomes "" and the value is trimmed and lowercased, so " Cloud " is accepted as
        ' "cloud".
        engine = If(engine, "").Trim().ToLowerInvariant()
        If engine <> "" AndAlso engine <> "cloud" AndAlso engine <> "local" Then Throw New ArgumentException("محرك الإملاء: تلقائي أو سحابة سيلا أو هذا الجهاز")
        Using c = Open(), tx = c.BeginTransaction(IsolationLevel.Serializable)
            DemandAdmin(c, tx)
            If Not Ready(c, tx) Then Throw New InvalidOperationException("اضغط «تشغيل سيلا ويب» أولًا ليجهّز سيلا قاعدة البيانات.")
            If IsDBNull(VelratoStoreRepository.Scalar(c, tx, "SELECT COL_LENGTH('sila_web.Settings','DictationEngine')")) Then
                Throw New InvalidOperationException("اضغط «تشغيل سيلا ويب» ليحدّث سيلا قاعدة البيانات ويظهر محرك الإملاء.")
            End If
            ' ISNULL maps a stored NULL to "", which is how automatic mode is held. An unchanged
            ' value returns with no write and no audit.
            Dim old = Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(DictationEngine,'') FROM sila_web.Settings WHERE Id=1"), Globalization.CultureInfo.InvariantCulture)
            If String.Equals(old, engine, StringComparison.Ordinal) Then Return
            ' NULLIF stores "" back as NULL. The audit records automatic mode as "auto".
            VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Settings SET DictationEngine=NULLIF(@e,''),UpdatedBy=@u,UpdatedAt=SYSUTCDATETIME() WHERE Id=1", "@e", engine, "@u", Actor)
            Audit(c, tx, "dictation_engine", If(engine = "", "auto", engine))
            tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Seat columns are probed on a short-lived connection. The query then uses either the real
    ''' seat expressions or constant zero bits, so the result always has the same column set.
    ''' </summary>
    Public Function Users() As DataTable
        Dim seats As Boolean
        Using c = Open() : seats = VelratoWebSeats.HasSeatColumns(c, Nothing) : End Using
        ' An overflow flag is set for an enabled user whose overflow column is set, or for a
        ' disabled user with a seat_none_* audit row in the last 7 days, matched on the user
        ' number as text. LEFT JOIN shows users without an access row as false. ShortPassword
        ' counts an empty password too.
        Return Read("SELECT u.UserNo,u.UserName,u.GroupNo,CONVERT(bit,ISNULL(a.WebEnabled,0)) WebEnabled," &
            If(seats, "CONVERT(bit,ISNULL(a.AiEnabled,0)) AiEnabled,CONVERT(bit,CASE WHEN a.WebEnabled=1 AND a.WebSeatOverflow=1 THEN 1 WHEN ISNULL(a.WebEnabled,0)=0 AND EXISTS(SELECT 1 FROM sila_web.Audit x WHERE x.Action=N'seat_none_web' AND x.EntityID=CONVERT(nvarchar(20),u.UserNo) AND x.AtUtc>DATEADD(day,-7,SYSUTCDATETIME())) THEN 1 ELSE 0 END) WebOverflow,CONVERT(bit,CASE WHEN a.AiEnabled=1 AND a.AiSeatOverflow=1 THEN 1 WHEN ISNULL(a.AiEnabled,0)=0 AND EXISTS(SELECT 1 FROM sila_web.Audit x WHERE x.Action=N'seat_none_ai' AND x.EntityID=CONVERT(nvarchar(20),u.UserNo) AND x.AtUtc>DATEADD(day,-7,SYSUTCDATETIME())) THEN 1 ELSE 0 END) AiOverflow,CONVERT(bit,CASE WHEN a.WebEnabled=1 AND a.WebSeatUtc IS NOT NULL THEN 1 ELSE 0 END) WebSeat,CONVERT(bit,CASE WHEN a.AiEnabled=1 AND a.AiSeatUtc IS NOT NULL THEN 1 ELSE 0 END) AiSeat,",
            "CONVERT(bit,0) AiEnabled,CONVERT(bit,0) WebOverflow,CONVERT(bit,0) AiOverflow,CONVERT(bit,0) WebSeat,CONVERT(bit,0) AiSeat,") &
            "CONVERT(bit,CASE WHEN ISNULL(g.BarSilaAi,0)<>0 THEN 1 ELSE 0 END) GroupAi," &
            "CONVERT(bit,CASE WHEN ISNULL(u.UserPassword,N'')=N'' THEN 1 ELSE 0 END) EmptyPassword," &
            "CONVERT(bit,CASE WHEN LEN(ISNULL(u.UserPassword,N''))<6 THEN 1 ELSE 0 END) ShortPassword " &
            "FROM dbo.TblUser u LEFT JOIN sila_web.UserAccess a ON a.UserNo=u.UserNo LEFT JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo ORDER BY u.UserNo")
    End Function

    ''' <summary>
    ''' Numbers of zero or below are rejected before connecting. UPDLOCK with SERIALIZABLE holds the
    ''' key range, so two concurrent calls cannot both take the INSERT branch for the same user.
    ''' </summary>
    Public Sub SetUserAccess(userNo As Long, enabled As Boolean)
        If userNo <= 0 Then Throw New ArgumentException("اختر مستخدمًا حقيقيًا؛ المسؤول الافتراضي لا يدخل من الويب")
        Using c = Open(), tx = c.BeginTransaction()
            DemandAdmin(c, tx)
            If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblUser WHERE UserNo=@u", "@u", userNo)) <> 1 Then Throw New InvalidOperationException("المستخدم غير موجود")
            VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.UserAccess WITH(UPDLOCK,SERIALIZABLE) SET WebEnabled=@e,UpdatedBy=@a,UpdatedAt=SYSUTCDATETIME() WHERE UserNo=@u; IF @@ROWCOUNT=0 INSERT sila_web.UserAccess(UserNo,WebEnabled,UpdatedBy) VALUES(@u,@e,@a);", "@u", userNo, "@e", enabled, "@a", Actor)
            ' Disabling revokes all of the user's open sessions in the same transaction.
            If Not enabled Then VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Session SET RevokedUtc=SYSUTCDATETIME(),RevokedBy=@a WHERE UserNo=@u AND RevokedUtc IS NULL", "@u", userNo, "@a", Actor)
            ' إقفال الويب يُقفل سيلا AI معه ويُفرغ حجز مقاعده
            If Not enabled AndAlso VelratoWebSeats.HasSeatColumns(c, tx) Then
                VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.UserAccess SET AiEnabled=0,WebSeatUtc=NULL,AiSeatUtc=NULL,WebSeatOverflow=0,AiSeatOverflow=0 WHERE UserNo=@u", "@u", userNo)
            End If
            ' The entity ID is the user number formatted with the invariant culture.
            Audit(c, tx, If(enabled, "user_enable", "user_disable"), userNo.ToString(Globalization.CultureInfo.InvariantCulture))
            tx.Commit()
        End Using
    End Sub

    ''' <summary>تفعيل سيلا AI لمستخدم: فقط لمستخدم مفعّل الويب.</summary>
    Public Sub SetUserAiAccess(userNo As Long, enabled As Boolean)
        If userNo <= 0 Then Throw New ArgumentException("اختر مستخدمًا حقيقيًا؛ المسؤول الافتراضي لا يدخل من الويب")
        Using c = Open(), tx = c.BeginTransaction()
            DemandAdmin(c, tx)
            ' AI access needs the seat columns, whether enabling or disabling.
            If Not VelratoWebSeats.HasSeatColumns(c, tx) Then Throw New InvalidOperationException("اضغط «تشغيل سيلا ويب» أولًا ليظهر خيار سيلا AI للمستخدمين.")
            ' Enabling requires a WebEnabled=1 row. UPDLOCK with HOLDLOCK keeps that row locked
            ' until commit, so a concurrent web disable waits. Disabling skips this check; a user
            ' with no access row updates nothing but is still audited.
            If enabled AndAlso Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM sila_web.UserAccess WITH(UPDLOCK,HOLDLOCK) WHERE UserNo=@u AND WebEnabled=1", "@u", userNo)) <> 1 Then Throw New InvalidOperationException("فعّل «سيلا ويب» للمستخدم أولًا؛ سيلا AI يعمل من داخل سيلا ويب.")
            ' The CASE has no ELSE, so AiSeatUtc is kept when enabling and becomes NULL when
            ' disabling. The overflow flag is reset either way.
            VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.UserAccess SET AiEnabled=@e,AiSeatUtc=CASE WHEN @e=1 THEN AiSeatUtc END,AiSeatOverflow=0,UpdatedBy=@a,UpdatedAt=SYSUTCDATETIME() WHERE UserNo=@u", "@u", userNo, "@e", enabled, "@a", Actor)
            Audit(c, tx, If(enabled, "user_ai_enable", "user_ai_disable"), userNo.ToString(Globalization.CultureInfo.InvariantCulture))
            tx.Commit()
        End Using
    End Sub

    ''' <summary>تعليم المقعد «في الداخل الآن» لمستخدم مفعّل، ليُحتسب المقعد من الاستخدام الفعلي.</summary>
    Public Sub MarkUserSeat(userNo As Long, kind As String)
        ' There is no admin check and no transaction, and nothing happens without the seat
        ' columns. Only the exact, case-sensitive "Bot" marks the AI seat; any other kind marks
        ' the web seat. Users whose matching access is off are not touched.
        Using c = Open()
            If Not VelratoWebSeats.HasSeatColumns(c, Nothing) Then Return
            VelratoStoreRepository.Exec(c, Nothing, If(kind = "Bot", "UPDATE sila_web.UserAccess SET AiSeatUtc=SYSUTCDATETIME(),AiSeatOverflow=0 WHERE UserNo=@u AND AiEnabled=1", "UPDATE sila_web.UserAccess SET WebSeatUtc=SYSUTCDATETIME(),WebSeatOverflow=0 WHERE UserNo=@u AND WebEnabled=1"), "@u", userNo)
        End Using
    End Sub

    ''' <summary>
    ''' Needs exactly one enabled row for the user. No Ready check is made, so a missing schema
    ''' surfaces as a SQL error.
    ''' </summary>
    Public Function IsUserWebEnabled(userNo As Long) As Boolean
        Using c = Open()
            Return Convert.ToInt32(VelratoStoreRepository.Scalar(c, Nothing, "SELECT COUNT(*) FROM sila_web.UserAccess WHERE UserNo=@u AND WebEnabled=1", "@u", userNo)) = 1
        End Using
    End Function

    ''' <summary>لقطة المقاعد الأخيرة: حدّ الباقة وإشغالها. يعود Nothing إن لم تكن أعمدة المقاعد موجودة.</summary>
    Public Function SeatSummary() As DataRow
        ' Returns Nothing when the seat columns are missing, and also when the Id=1 row count is
        ' not exactly one.
        Using c = Open()
            If Not VelratoWebSeats.HasSeatColumns(c, Nothing) Then Return Nothing
            Dim t = VelratoStoreRepository.Table(c, Nothing, "SELECT SeatsRoute,SeatsWebTotal,SeatsWebFree,SeatsAiTotal,SeatsAiFree,SeatsOverflow,SeatsCheckedUtc FROM sila_web.Settings WHERE Id=1")
            Return If(t.Rows.Count = 1, t.Rows(0), Nothing)
        End Using
    End Function

    ''' <summary>أسماء شاغلي مقاعد النوع المطلوب: «Bot» مقعد سيلا AI، غيره مقعد سيلا ويب. قائمة فارغة إن لم تكن أعمدة المقاعد موجودة.</summary>
    Public Function SeatHolderNames(kind As String) As List(Of String)
        ' Only enabled users holding a seat timestamp are listed. Names are trimmed and ordered by
        ' user number.
        Dim names As New List(Of String)
        Using c = Open()
            If Not VelratoWebSeats.HasSeatColumns(c, Nothing) Then Return names
            Dim sql = If(kind = "Bot", "SELECT u.UserName FROM sila_web.UserAccess a JOIN dbo.TblUser u ON u.UserNo=a.UserNo WHERE a.AiEnabled=1 AND a.AiSeatUtc IS NOT NULL ORDER BY a.UserNo",
                                       "SELECT u.UserName FROM sila_web.UserAccess a JOIN dbo.TblUser u ON u.UserNo=a.UserNo WHERE a.WebEnabled=1 AND a.WebSeatUtc IS NOT NULL ORDER BY a.UserNo")
            For Each r As DataRow In VelratoStoreRepository.Table(c, Nothing, sql).Rows
                names.Add(Convert.ToString(r(0)).Trim())
            Next
        End Using
        Return names
    End Function

    ''' <summary>
    ''' Pending counts both pending and processing requests. FailedToday covers the last 24 hours by
    ''' ReceivedUtc, not the calendar day. OpenSessions counts sessions that are neither revoked nor
    ''' expired. Rows(0) throws without the settings row.
    ''' </summary>
    Public Function Status() As DataRow
        Return Read("SELECT s.Enabled,s.PausedCode,s.LastWorkerUtc,(SELECT COUNT(*) FROM sila_web.Request WHERE State IN('pending','processing')) Pending,(SELECT COUNT(*) FROM sila_web.Request WHERE State='failed' AND ReceivedUtc>DATEADD(day,-1,SYSUTCDATETIME())) FailedToday,(SELECT COUNT(*) FROM sila_web.Request WHERE State='awaiting_approval') AwaitingApproval,(SELECT COUNT(*) FROM sila_web.UserAccess WHERE WebEnabled=1) EnabledUsers,(SELECT COUNT(*) FROM sila_web.Session WHERE RevokedUtc IS NULL AND ExpiresUtc>SYSUTCDATETIME()) OpenSessions FROM sila_web.Settings s WHERE s.Id=1").Rows(0)
    End Function
End Class
