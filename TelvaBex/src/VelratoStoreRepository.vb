' Reads and writes the store integration tables in the velrato_store schema and checks them
' against the accounting tables they point to. It also checks permissions, writes audit rows and
' logs, and queues outbox events. Most instance methods open their own connection through Open,
' call Demand inside a transaction, check referenced rows, write, add an Audit row and commit. The
' shared helpers Cmd, Scalar, Exec and Table run parameterized SQL on whatever connection and
' transaction the caller passes. Shared methods that take a connection and transaction let other
' code work inside its own transaction. All settings are kept in the single Settings row with
' Id=1.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Public NotInheritable Class VelratoStoreRepository
    ''' <summary>
    ''' Passed unchanged to every SqlConnection that Open creates.
    ''' </summary>
    Public ReadOnly ConnectionString As String
    ''' <summary>
    ''' User number used by Demand, DemandSales, Audit and the UpdatedBy columns; a negative value
    ''' means no one is logged in and 0 skips the group permission lookup.
    ''' </summary>
    Public ReadOnly Actor As Long
    ''' <summary>
    ''' Optional callback run before each connection opens and again in Demand, so it can throw to
    ''' stop work; when it is Nothing, no extra check runs.
    ''' </summary>
    Private ReadOnly guard As Action
    ' يُتحقق من وجود مخطط المتجر مرة واحدة لكل خادم وقاعدة بيانات
    Private Shared ReadOnly StoreSchemaPresent As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The guard is stored as given, and Nothing is allowed; the connection string is not checked
    ''' until Open is first called.
    ''' </summary>
    Public Sub New(connectionString As String, actor As Long, Optional contextGuard As Action = Nothing)
        Me.ConnectionString = connectionString
        Me.Actor = actor
        guard = contextGuard
    End Sub

    ''' <summary>
    ''' Every instance method reaches the database through here, so the availability check and the
    ''' guard run before any connection is created; the caller owns the returned open connection and
    ''' must dispose it.
    ''' </summary>
    Public Function Open() As SqlConnection
        VelratoStoreAvailability.RequireAvailable()
        If guard IsNot Nothing Then guard()
        Dim c As New SqlConnection(ConnectionString)
        c.Open()
        Return c
    End Function

    Public Shared Function Cmd(c As SqlConnection, tx As SqlTransaction, sql As String, ParamArray pairs() As Object) As SqlCommand
        Dim out As New SqlCommand(sql, c, tx) With {.CommandTimeout = 60}
        For i As Integer = 0 To pairs.Length - 1 Step 2
            out.Parameters.AddWithValue(CStr(pairs(i)), If(pairs(i + 1), DBNull.Value))
        Next
        Return out
    End Function

    ''' <summary>
    ''' Returns the first column of the first row; callers test the result with IsDBNull, as after
    ''' OBJECT_ID, or compare it with Nothing when there may be no row at all.
    ''' </summary>
    Public Shared Function Scalar(c As SqlConnection, tx As SqlTransaction, sql As String, ParamArray pairs() As Object) As Object
        Using command = Cmd(c, tx, sql, pairs)
            Return command.ExecuteScalar()
        End Using
    End Function

    Public Shared Sub Exec(c As SqlConnection, tx As SqlTransaction, sql As String, ParamArray pairs() As Object)
        Using command = Cmd(c, tx, sql, pairs)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The adapter fills the table from the command and copies all rows into memory, so the result
    ''' can still be read after the connection is closed.
    ''' </summary>
    Public Shared Function Table(c As SqlConnection, tx As SqlTransaction, sql As String, ParamArray pairs() As Object) As DataTable
        Using command = Cmd(c, tx, sql, pairs), da As New SqlDataAdapter(command)
            Dim out As New DataTable()
            da.Fill(out)
            Return out
        End Using
    End Function

    ''' <summary>مفتاح الخادم وقاعدة البيانات لذاكرة وجود مخطط المتجر.</summary>
    Private Shared Function StoreSchemaKey(c As SqlConnection) As String
        ' The server name and database name are joined with "|", so two databases on one server
        ' get separate cache entries.
        Return Convert.ToString(c.DataSource, Globalization.CultureInfo.InvariantCulture) & "|" & Convert.ToString(c.Database, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The schema lookup runs only the first time a key is seen. Example: on a new key where
    ''' OBJECT_ID returns NULL, the method returns False and caches nothing, so the next call looks
    ''' again. Once the table is found the key is cached and only the Settings count runs. If the
    ''' table was dropped later, error 208 (invalid object name) removes the key.
    ''' </summary>
    Public Shared Function Ready(c As SqlConnection) As Boolean
        Dim schemaKey = StoreSchemaKey(c)
        Dim known As Boolean
        ' The HashSet is shared across threads, so each read and write holds its lock; the
        ' database query runs outside the lock.
        SyncLock StoreSchemaPresent
            known = StoreSchemaPresent.Contains(schemaKey)
        End SyncLock
        If Not known Then
            If IsDBNull(Scalar(c, Nothing, "SELECT OBJECT_ID('velrato_store.Settings')")) Then Return False
            SyncLock StoreSchemaPresent
                StoreSchemaPresent.Add(schemaKey)
            End SyncLock
        End If
        Try
            ' True only when the singleton settings row exists; a schema with no row yet counts as
            ' not ready.
            Return Convert.ToInt32(Scalar(c, Nothing, "SELECT COUNT(*) FROM velrato_store.Settings WHERE Id=1")) = 1
        Catch ex As SqlException When ex.Number = 208
            SyncLock StoreSchemaPresent
                StoreSchemaPresent.Remove(schemaKey)
            End SyncLock
            Return False
        End Try
    End Function

    Public Shared Function HasV2(c As SqlConnection, Optional tx As SqlTransaction = Nothing) As Boolean
        ' The newer schema is recognized by two things together: the SqlLoginCreatedUtc column on
        ' Settings and a user table named Log. LogTo, SaveConnection and SetBootstrap branch on
        ' this result.
        Return Convert.ToInt32(Scalar(c, tx, "SELECT CASE WHEN COL_LENGTH(N'velrato_store.Settings',N'SqlLoginCreatedUtc') IS NOT NULL AND OBJECT_ID(N'velrato_store.Log',N'U') IS NOT NULL THEN 1 ELSE 0 END")) = 1
    End Function

    ''' <summary>عقد الواجهات بإصداره الحالي.</summary>
    Public Shared Function ContractCurrent(c As SqlConnection, Optional tx As SqlTransaction = Nothing) As Boolean
        ' Returns 1 only when three conditions all hold. The submit procedure's text must contain
        ' the lowercase RequestID conversion. The connector principal must hold EXECUTE on it,
        ' either granted or granted with grant option. dbo.TblItemCategory must either be absent
        ' or readable by the same principal.
        Return Convert.ToInt32(Scalar(c, tx, "SELECT CASE WHEN OBJECT_DEFINITION(OBJECT_ID(N'velrato_store.v1_submit_order')) LIKE N'%LOWER(CONVERT(nchar(36),@RequestID))%' AND EXISTS(SELECT 1 FROM sys.database_permissions p WHERE p.grantee_principal_id=DATABASE_PRINCIPAL_ID(N'velrato_store_connector') AND p.major_id=OBJECT_ID(N'velrato_store.v1_submit_order') AND p.permission_name='EXECUTE' AND p.state IN('G','W')) AND (OBJECT_ID(N'dbo.TblItemCategory') IS NULL OR EXISTS(SELECT 1 FROM sys.database_permissions p WHERE p.grantee_principal_id=DATABASE_PRINCIPAL_ID(N'velrato_store_connector') AND p.major_id=OBJECT_ID(N'dbo.TblItemCategory') AND p.permission_name='SELECT' AND p.state IN('G','W'))) THEN 1 ELSE 0 END")) = 1
    End Function

    Public Shared Function Column(Of T)(row As DataRow, name As String, fallback As T) As T
        ' Returns the fallback when the row is Nothing, the column is missing or the value is
        ' DBNull; any other value is converted with CType, so a value of the wrong type throws
        ' instead of falling back.
        Return If(row Is Nothing OrElse Not row.Table.Columns.Contains(name) OrElse IsDBNull(row(name)), fallback, CType(row(name), T))
    End Function

    ''' <summary>السماح بجذر محلي يدويًا.</summary>
    Public Shared Function AllowLocalHttp(row As DataRow) As Boolean
        ' Older settings rows without this column read as False, so local HTTP stays off unless
        ' the column exists and is set.
        Return Column(row, "AllowLocalHttp", False)
    End Function

    ''' <summary>
    ''' Returns False instead of throwing when the store is unavailable, when the schema is missing,
    ''' or when any reference fails. The store must exist. The preliminary sheet must be a
    ''' non-deleted type 5 sheet and the sales sheet a non-deleted type 1 sheet. The guest account
    ''' must be a non-deleted TblTree row with no non-deleted children.
    ''' </summary>
    Public Function IsConfigured() As Boolean
        If Not VelratoStoreAvailability.IsAvailable Then Return False
        Using c = Open()
            If Not Ready(c) Then Return False
            Dim sql = "SELECT s.* FROM velrato_store.Settings s WHERE s.Id=1 AND s.BootstrapConfirmed=1 AND " &
             "EXISTS(SELECT 1 FROM dbo.TblStore w WHERE w.StoreID=s.StoreID) AND " &
             "EXISTS(SELECT 1 FROM dbo.TblSheet p WHERE p.SheetID=s.PreliminarySheetID AND p.DocumentType=5 AND ISNULL(p.Del,0)=0) AND " &
             "EXISTS(SELECT 1 FROM dbo.TblSheet f WHERE f.SheetID=s.SalesSheetID AND f.DocumentType=1 AND ISNULL(f.Del,0)=0) AND " &
             "EXISTS(SELECT 1 FROM dbo.TblTree a WHERE a.TreeID=s.GuestAccountID AND ISNULL(a.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree ch WHERE ch.TreeParentID=a.TreeID AND ISNULL(ch.Del,0)=0))"
            ' The query returns one row only when Id=1 passes every EXISTS check, so a zero row
            ' count covers any broken reference.
            Dim configuredRows = Table(c, Nothing, sql)
            ' بند الشحن لا يدخل في شرط الجاهزية؛ الشحن اختياري
            If configuredRows.Rows.Count <> 1 OrElse CType(configuredRows.Rows(0)("ConnectorID"), Guid) = Guid.Empty Then Return False
            ' Endpoint signals a rejected URL with InvalidOperationException, and only that
            ' exception is turned into False; other errors propagate.
            Try
                ' الرابط المحفوظ قد يُرفض الآن؛ عندها لا يُعدّ الإعداد جاهزًا
                VelratoStoreProtocol.Endpoint(CStr(configuredRows.Rows(0)("Endpoint")), AllowLocalHttp(configuredRows.Rows(0)))
                Return True
            Catch ex As InvalidOperationException
                Return False
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Guest and member price policies must be 0 to 3. An ID of 0 or less skips its check and is
    ''' saved as NULL through NullIfZero. Example: store=0 with preliminary=12 checks only sheet 12,
    ''' then writes StoreID=NULL.
    ''' </summary>
    Public Sub SaveBooks(store As Long, preliminary As Long, sales As Long, account As Long, guest As Integer, member As Integer, Optional shippingItem As Long = 0)
        If guest < 0 OrElse guest > 3 OrElse member < 0 OrElse member > 3 Then Throw New ArgumentException("سياسة السعر غير صالحة")
        ' Serializable isolation keeps the checked rows from changing or vanishing before the
        ' UPDATE commits.
        Using c = Open(), tx = c.BeginTransaction(IsolationLevel.Serializable)
            Demand(c, tx, "ChStoreSettings")
            ' The first failing check throws, and disposing the uncommitted transaction rolls
            ' back, so nothing is written.
            If store > 0 AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblStore WHERE StoreID=@id", "@id", store)) <> 1 Then Throw New InvalidOperationException("مخزن المتجر غير موجود")
            If preliminary > 0 AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetID=@id AND DocumentType=5 AND ISNULL(Del,0)=0", "@id", preliminary)) <> 1 Then Throw New InvalidOperationException("دفتر المبدئيات يجب أن يكون دفتر «عرض سعر» غير محذوف")
            If sales > 0 AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetID=@id AND DocumentType=1 AND ISNULL(Del,0)=0", "@id", sales)) <> 1 Then Throw New InvalidOperationException("دفتر المبيعات يجب أن يكون دفتر «فاتورة مبيعات» غير محذوف")
            ' An analytic account is a non-deleted TblTree row that no non-deleted row names as
            ' its TreeParentID.
            If account > 0 AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblTree t WHERE TreeID=@id AND ISNULL(Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree x WHERE x.TreeParentID=t.TreeID AND ISNULL(x.Del,0)=0)", "@id", account)) <> 1 Then Throw New InvalidOperationException("حساب ضيف المتجر يجب أن يكون حسابًا تحليليًا (بلا حسابات فرعية)")
            ' بند الشحن اختياري: صنف خدمة مع وحدة افتراضية صحيحة
            If shippingItem > 0 AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID AND u.UnitDefult=1 AND u.UnitKmia>0 WHERE i.ItemID=@id AND i.ItemType=1 AND ISNULL(i.Del,0)=0", "@id", shippingItem)) <> 1 Then Throw New InvalidOperationException("بند الشحن يجب أن يكون صنف خدمة له وحدة افتراضية صحيحة")
            ' The UPDATE assumes the Id=1 row exists; if it does not, zero rows change and the
            ' audit row is still written.
            Exec(c, tx, "UPDATE velrato_store.Settings SET StoreID=@st,PreliminarySheetID=@p,SalesSheetID=@s,GuestAccountID=@a,GuestPrice=@g,MemberPrice=@m,ShippingItemID=@sh,UpdatedAt=SYSUTCDATETIME() WHERE Id=1", "@st", NullIfZero(store), "@p", NullIfZero(preliminary), "@s", NullIfZero(sales), "@a", NullIfZero(account), "@g", guest, "@m", member, "@sh", NullIfZero(shippingItem))
            Audit(c, tx, "settings_books", "1")
            tx.Commit()
        End Using
    End Sub

    ''' <summary>حفظ الرابط ومعرف الموصل وسياسة الاتصال المحلي في معاملة واحدة؛ الرابط يُقنَّن ويُتحقق منه قبل فتح الاتصال.</summary>
    Public Sub SaveConnection(endpointText As String, key As Guid, allowLocal As Boolean)
        ' The text is normalized first, so the empty check and the stored value both use the
        ' normalized form; an empty result clears the link.
        Dim rooted = VelratoStoreProtocol.NormalizeEndpoint(endpointText)
        ' الصيغة غير المقبولة تُرفض قبل فتح أي اتصال
        If rooted <> "" AndAlso Not VelratoStoreProtocol.LooksLikeStoreHost(rooted) Then Throw New InvalidOperationException("اكتب نطاق المتجر كاملًا، مثل mystore.example؛ يكمل سيلا الباقي وحده.")
        ' Called only for its exception: a rejected URL throws here, before any connection is
        ' opened.
        If rooted <> "" Then VelratoStoreProtocol.Endpoint(rooted, allowLocal)
        If rooted <> "" AndAlso key = Guid.Empty Then Throw New InvalidOperationException("معرف الموصل غير صالح.")
        Using c = Open(), tx = c.BeginTransaction(IsolationLevel.Serializable)
            Demand(c, tx, "ChStoreSettings")
            ' UPDLOCK with HOLDLOCK keeps the row locked until commit, so the comparison below and
            ' the UPDATE see the same values.
            Dim current = Table(c, tx, "SELECT * FROM velrato_store.Settings WITH(UPDLOCK,HOLDLOCK) WHERE Id=1").Rows(0)
            ' تغيير الرابط أو معرف الموصل مع وجود تاريخ مرفوض بلا ترحيل مستقل
            Dim identityChanges = CStr(current("Endpoint")) <> rooted OrElse (key <> Guid.Empty AndAlso CType(current("ConnectorID"), Guid) <> key)
            ' History means any Inbox row or any delivered Outbox row; undelivered Outbox rows do
            ' not block the change.
            If identityChanges AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT (SELECT COUNT(*) FROM velrato_store.Inbox)+(SELECT COUNT(*) FROM velrato_store.Outbox WHERE DeliveredAt IS NOT NULL)")) > 0 Then Throw New InvalidOperationException("يوجد تاريخ طلبات أو إشعارات مع هذا الموصل؛ لا يُغيَّر الرابط أو معرف الموصل إلا بترحيل مستقل يحفظ تاريخ الربط. تغيير مفتاح التوقيع وحده مسموح دائمًا.")
            ' Clears PausedCode on every save. When key is empty, the stored ConnectorID is
            ' written back unchanged.
            Exec(c, tx, "UPDATE velrato_store.Settings SET Endpoint=@url,ConnectorID=@key,PausedCode=NULL,UpdatedAt=SYSUTCDATETIME() WHERE Id=1", "@url", rooted, "@key", If(key = Guid.Empty, CType(current("ConnectorID"), Guid), key))
            ' إعادة الإشعارات الفاشلة أو الموقوفة إلى الانتظار بعد تغيير الهوية
            If identityChanges Then Exec(c, tx, "UPDATE velrato_store.Outbox SET State='pending',NextAttempt=SYSUTCDATETIME() WHERE State IN('failed','paused')")
            ' سياسة الاتصال المحلي تُحفظ ضمن المعاملة نفسها
            If HasV2(c, tx) Then Exec(c, tx, "UPDATE velrato_store.Settings SET AllowLocalHttp=@l WHERE Id=1", "@l", allowLocal)
            ' The audit row shares the transaction, so it is kept only when the whole change
            ' commits.
            Audit(c, tx, "settings_connection", "1")
            tx.Commit()
        End Using
    End Sub

    ''' <summary>تثبيت مطابقة النشر الأولي كفعل إعداد صريح.</summary>
    Public Sub SetBootstrap(confirmed As Boolean, Optional setupMode As Integer = 0)
        ' Uses the default isolation level, unlike the other settings writers, because only flag
        ' columns are changed.
        Using c = Open(), tx = c.BeginTransaction()
            Demand(c, tx, "ChStoreSettings")
            Exec(c, tx, "UPDATE velrato_store.Settings SET BootstrapConfirmed=@b,UpdatedAt=SYSUTCDATETIME() WHERE Id=1", "@b", confirmed)
            ' وضع الإعداد يُسجَّل مع التثبيت
            If setupMode > 0 AndAlso HasV2(c, tx) Then Exec(c, tx, "UPDATE velrato_store.Settings SET SetupMode=@m WHERE Id=1", "@m", setupMode)
            Audit(c, tx, "settings_bootstrap", If(confirmed, "1", "0"))
            tx.Commit()
        End Using
    End Sub

    Public Sub SetEnabled(enabled As Boolean)
        ' Serializable isolation keeps every row that FirstEnableBlocker checks unchanged until
        ' Enabled is committed.
        Using c = Open(), tx = c.BeginTransaction(IsolationLevel.Serializable)
            Demand(c, tx, "ChStoreSettings")
            If enabled Then
                ' Disabling never checks blockers, so a half-configured store can always be
                ' switched off.
                Dim blocker = FirstEnableBlocker(c, tx)
                If blocker IsNot Nothing Then Throw New InvalidOperationException(blocker)
            End If
            ' Enabling clears PausedCode; disabling keeps it, so the pause reason is still there
            ' when the store is turned on again.
            Exec(c, tx, "UPDATE velrato_store.Settings SET Enabled=@e,PausedCode=CASE WHEN @e=1 THEN NULL ELSE PausedCode END,UpdatedAt=SYSUTCDATETIME() WHERE Id=1", "@e", enabled)
            Audit(c, tx, If(enabled, "enabled", "disabled"), "1")
            tx.Commit()
        End Using
    End Sub

    ''' <summary>أول شرط ناقص للتفعيل، وإلا Nothing.</summary>
    Public Shared Function FirstEnableBlocker(c As SqlConnection, tx As SqlTransaction) As String
        ' Reads the row inside the caller's transaction, so it sees settings changed earlier in
        ' that same transaction; the row with Id=1 must exist.
        Dim settingsRow = Table(c, tx, "SELECT * FROM velrato_store.Settings WHERE Id=1").Rows(0)
        ' الشروط تُفحص بترتيب خطوات الإعداد
        If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblStore WHERE StoreID=@id", "@id", Column(Of Long)(settingsRow, "StoreID", 0))) <> 1 Then Return "اختر مخزن المتجر (الخطوة 1)"
        If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetID=@id AND DocumentType=5 AND ISNULL(Del,0)=0", "@id", Column(Of Long)(settingsRow, "PreliminarySheetID", 0))) <> 1 Then Return "اختر دفتر «مبدئيات المتجر» من نوع عرض سعر (الخطوة 1)"
        If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetID=@id AND DocumentType=1 AND ISNULL(Del,0)=0", "@id", Column(Of Long)(settingsRow, "SalesSheetID", 0))) <> 1 Then Return "اختر دفتر المبيعات النهائية (الخطوة 1)"
        If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblTree t WHERE TreeID=@id AND ISNULL(Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree x WHERE x.TreeParentID=t.TreeID AND ISNULL(x.Del,0)=0)", "@id", Column(Of Long)(settingsRow, "GuestAccountID", 0))) <> 1 Then Return "اختر حساب ضيف المتجر التحليلي (الخطوة 1)"
        ' عقد الواجهات قبل الربط
        If Not ContractCurrent(c, tx) Then Return "واجهات المتجر من إصدار أقدم؛ من «المزيد» اختر «تحديث مخطط التكامل» ثم أعد التفعيل"
        ' Connector ID and endpoint are checked together because both come from the single paste
        ' in step 2.
        If CType(settingsRow("ConnectorID"), Guid) = Guid.Empty OrElse CStr(settingsRow("Endpoint")) = "" Then Return "الصق بيانات الربط من صفحة الموصل في المتجر (الخطوة 2)"
        Try
            VelratoStoreProtocol.Endpoint(CStr(settingsRow("Endpoint")), AllowLocalHttp(settingsRow)) ' الرابط المرفوض يعيد رسالة الربط نفسها
        Catch ex As InvalidOperationException
            ' The rejection message from Endpoint is returned with the step added, so the user
            ' sees the exact reason the URL was refused.
            Return ex.Message & " (الخطوة 2)"
        End Try
        ' Return Nothing means every check passed, and SetEnabled goes on only in that case.
        If Not CBool(settingsRow("BootstrapConfirmed")) Then Return "أكد حالة الأصناف المنشورة: متجر جديد أو مطابقة متجر قائم (الخطوة 3)"
        Return Nothing
    End Function

    ''' <summary>
    ''' Zero and negative IDs both mean not chosen. Example: 0 or -5 becomes DBNull, while 7 is
    ''' boxed and saved as 7.
    ''' </summary>
    Private Shared Function NullIfZero(value As Long) As Object
        Return If(value <= 0, DBNull.Value, CType(value, Object))
    End Function

    ''' <summary>
    ''' Uses its own connection with no transaction, so the entry stays even if the caller's work is
    ''' rolled back. Any failure while connecting or writing sends the entry to the daily file, with
    ''' the exception type name added to the message.
    ''' </summary>
    Public Sub Log(level As String, source As String, code As String, message As String, Optional detail As String = Nothing)
        Try
            Using c = Open()
                LogTo(c, Nothing, level, source, code, message, detail, Actor)
            End Using
        Catch ex As Exception
            LogToFile(level, source, code, message & " | " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>كتابة السجل في المعاملة نفسها للأحداث التابعة لفعل الإدارة؛ خارج المعاملة غلاف <see cref="Log"/>.</summary>
    Public Shared Sub LogTo(c As SqlConnection, tx As SqlTransaction, level As String, source As String, code As String, message As String, detail As String, userNo As Long)
        ' Any level outside info, warn and error is saved as info.
        If Not {"info", "warn", "error"}.Contains(level) Then level = "info"
        ' Schemas without the Log table write to the local file instead, so logging never fails
        ' for lack of the table.
        If Not HasV2(c, tx) Then
            LogToFile(level, source, code, message)
            Return
        End If
        ' Each insert also deletes at most 500 entries older than 30 days, so pruning is spread
        ' over many writes. Text fields are clipped to fixed lengths (message 1000, detail 4000)
        ' before they are sent.
        Exec(c, tx, "INSERT velrato_store.Log(Level,Source,Code,Message,Detail,Machine,UserNo) VALUES(@l,@s,@c,@m,@d,@pc,@u); DELETE TOP(500) FROM velrato_store.Log WHERE AtUtc<DATEADD(day,-30,SYSUTCDATETIME());", "@l", level, "@s", Clip(source, 20), "@c", Clip(code, 100), "@m", Clip(message, 1000), "@d", If(detail IsNot Nothing, CType(Clip(detail, 4000), Object), DBNull.Value), "@pc", Clip(Environment.MachineName, 100), "@u", userNo)
    End Sub

    ''' <summary>السجل المحلي في ملف يومي؛ وعند تعذر كتابته يُكتب تحذير تتبع.</summary>
    Public Shared Sub LogToFile(level As String, source As String, code As String, message As String)
        Try
            ' Files go under the user's local application data folder; the folder is created when
            ' missing, and an existing folder is not an error.
            Dim logDir = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "VELRATO", "StoreConnector", "log")
            IO.Directory.CreateDirectory(logDir)
            ' One tab-separated line per entry, starting with the UTC time in round-trip format.
            ' Tabs inside the message are not escaped.
            Dim line = DateTime.UtcNow.ToString("o", Globalization.CultureInfo.InvariantCulture) & vbTab & level & vbTab & source & vbTab & code & vbTab & message
            ' The file name uses the UTC date, so entries after UTC midnight go into the next
            ' day's file.
            IO.File.AppendAllText(IO.Path.Combine(logDir, "store-" & DateTime.UtcNow.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & ".log"), line & Environment.NewLine, Text.Encoding.UTF8)
        Catch notInterested As Exception
            ' Failures go only to the trace output as a type name, so the logger never throws to
            ' its caller.
            Trace.TraceWarning("Store log unavailable: " & notInterested.GetType().Name)
        End Try
    End Sub

    Private Shared Function Clip(value As String, length As Integer) As String
        ' Nothing is treated as an empty string. Example: Clip("abcdef", 4) gives "abcd", and a
        ' value of 4 characters or fewer comes back unchanged.
        value = If(value, "") : Return If(value.Length <= length, value, value.Substring(0, length))
    End Function

    ''' <summary>
    ''' The cheap checks come first: an account of 0 or less, an unconfigured store or a missing
    ''' ChStorePrices right each return False. IsConfigured and Can each open their own connection
    ''' before this one.
    ''' </summary>
    Public Function CanEditAccountPrice(account As Long) As Boolean
        If account <= 0 OrElse Not IsConfigured() OrElse Not Can("ChStorePrices") Then Return False
        Using c = Open()
            Return Convert.ToInt32(Scalar(c, Nothing, "SELECT COUNT(*) FROM dbo.TblTree a WHERE a.TreeID=@id AND ISNULL(a.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree ch WHERE ch.TreeParentID=a.TreeID AND ISNULL(ch.Del,0)=0)", "@id", account)) = 1
        End Using
    End Function

    ''' <summary>Actor&lt;0: غير مسجل الدخول، 0: مالك النظام، &gt;0: يُدقَّق إذن مجموعته.</summary>
    Public Sub Demand(c As SqlConnection, tx As SqlTransaction, permission As String)
        VelratoStoreAvailability.RequireAvailable()
        If guard IsNot Nothing Then guard()
        ' Checked before Actor = 0, so a negative user number is refused before the owner bypass
        ' is reached.
        If Actor < 0 Then Throw New UnauthorizedAccessException("يلزم تسجيل الدخول")
        If Actor = 0 Then Return
        ' The permission name is matched against a fixed list before it is inserted as a bracketed
        ' column name; any other name throws ArgumentException.
        If Not {"ChStoreSettings", "ChStorePublish", "ChStorePrices", "ChStoreImages", "ChStoreOrders", "BarSecurity"}.Contains(permission) Then Throw New ArgumentException()
        ' The join must give exactly one row, so a missing user or a group without the flag both
        ' count as denied.
        If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblUser u JOIN dbo.TblSecurity s ON s.GroupNo=u.GroupNo WHERE u.UserNo=@u AND s.[" & permission & "]=1", "@u", Actor)) <> 1 Then Throw New UnauthorizedAccessException("لا تملك صلاحية هذا الإجراء في المتجر")
    End Sub

    Public Sub Install()
        Using c = Open()
            ' Demand runs before the transaction starts, so it is passed Nothing as its
            ' transaction.
            Demand(c, Nothing, "BarSecurity")
            Using tx = c.BeginTransaction()
                ' The exclusive application lock belongs to the transaction and waits up to 15
                ' seconds. A negative return from sp_getapplock means the lock was not granted,
                ' and the script then fails with error 51110. Commit or rollback releases the
                ' lock.
                Exec(c, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource='VelratoStore:Schema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; IF @r<0 THROW 51110,'STORE_SCHEMA_BUSY',1;")
                Using s = GetType(VelratoStoreRepository).Assembly.GetManifestResourceStream("TelvaBex.VelratoStore.sql")
                    If s Is Nothing Then Throw New InvalidOperationException("ملف تحديث المتجر غير موجود بالحزمة")
                    Using reader As New IO.StreamReader(s, Text.Encoding.UTF8)
                        ' The script is split on lines that contain only GO (any case, trailing
                        ' spaces allowed), because GO is a client batch separator and SQL Server
                        ' does not accept it.
                        For Each part In Text.RegularExpressions.Regex.Split(reader.ReadToEnd(), "^GO\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Multiline)
                            ' Empty parts are skipped, and every batch runs in the same
                            ' transaction, so a failing batch rolls back every batch run before
                            ' it.
                            If part.Trim() <> "" Then Exec(c, tx, part)
                        Next
                    End Using
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    Public Sub Audit(c As SqlConnection, tx As SqlTransaction, action As String, id As String)
        ' The entity ID is stored as text, so callers pass "1" for settings actions and a kind:key
        ' pair or a row count for the others.
        Exec(c, tx, "INSERT velrato_store.Audit(Actor,Action,EntityID) VALUES(@u,@a,@id)", "@u", Actor, "@a", action, "@id", id)
    End Sub

    ''' <summary>يقفل الإدخال عندما تكون قاعدة السنة المالية مقفلة.</summary>
    Public Shared Sub DemandWritable(c As SqlConnection, tx As SqlTransaction)
        ' The lock check runs only when the state table exists, so databases without it are always
        ' writable here.
        If Not IsDBNull(Scalar(c, tx, "SELECT OBJECT_ID('dbo.TblFiscalYearDatabaseState')")) AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblFiscalYearDatabaseState WHERE StateCode=2")) > 0 Then Throw New InvalidOperationException("STORE_FISCAL_DATABASE_LOCKED")
    End Sub

    ''' <summary>الإطار نفسه المعتمد في شاشة المبيعات لحظة التوقيع.</summary>
    Public Sub DemandSales(c As SqlConnection, tx As SqlTransaction, sheet As Integer, shift As Long)
        ' The writability check runs first, so even Actor 0 is blocked by a locked fiscal
        ' database.
        DemandWritable(c, tx)
        If Actor < 0 Then Throw New UnauthorizedAccessException()
        If Actor <> 0 Then
            ' Both BarFatoraPay and ChEditHaraka must be set. A group with no TblGroupAndSheet
            ' rows may use any sheet; otherwise the sheet has to be listed for the group.
            If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblUser u JOIN dbo.TblSecurity s ON s.GroupNo=u.GroupNo WHERE u.UserNo=@u AND s.BarFatoraPay=1 AND s.ChEditHaraka=1 AND (NOT EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet g WHERE g.GroupNo=u.GroupNo) OR EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet g WHERE g.GroupNo=u.GroupNo AND g.SheetID=@s))", "@u", Actor, "@s", sheet)) <> 1 Then Throw New UnauthorizedAccessException("لا تملك صلاحية اعتماد المبيعات في هذا الدفتر")
            ' الوردية المفتوحة ملك صاحبها أو أعضائها؛ الوردية المغلقة لا تقبل حركات جديدة
            If Not IsDBNull(Scalar(c, tx, "SELECT COL_LENGTH('dbo.TblUser','IsShiftEmployee')")) AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT ISNULL(IsShiftEmployee,0) FROM dbo.TblUser WHERE UserNo=@u", "@u", Actor)) <> 0 Then
                ' The shift must have ShiftStatus 0 and belong to the user, or list the user as a
                ' member with MemberStatus 0. A shift of 0 or less fails at once.
                If shift <= 0 OrElse Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblUserShift s WHERE s.ShiftID=@s AND ISNULL(s.ShiftStatus,0)=0 AND (s.UserNo=@u OR EXISTS(SELECT 1 FROM dbo.TblUserShiftMember m WHERE m.ShiftID=s.ShiftID AND m.UserNo=@u AND ISNULL(m.MemberStatus,0)=0))", "@s", shift, "@u", Actor)) <> 1 Then Throw New InvalidOperationException("STORE_OPEN_SHIFT_REQUIRED")
            End If
        End If
    End Sub

    Public Function Read(sql As String, ParamArray pairs() As Object) As DataTable
        ' Opens a fresh connection with no transaction, so the result does not reflect uncommitted
        ' changes from another open transaction of this class.
        Using c = Open() : Return Table(c, Nothing, sql, pairs) : End Using
    End Function

    Public Function Settings() As DataRow
        ' Expects the singleton row; callers get a detached DataRow that is not refreshed
        ' afterwards.
        Return Read("SELECT * FROM velrato_store.Settings WHERE Id=1").Rows(0)
    End Function

    ''' <summary>
    ''' Answers without throwing when access is denied. Only UnauthorizedAccessException becomes
    ''' False; an unknown permission name still throws ArgumentException from Demand.
    ''' </summary>
    Public Function Can(permission As String) As Boolean
        Try
            Using c = Open()
                ' A store without its schema or settings row counts as no permission at all.
                If Not Ready(c) Then Return False
                Demand(c, Nothing, permission)
                Return True
            End Using
        Catch ex As UnauthorizedAccessException
            Return False
        End Try
    End Function

    ''' <summary>استيراد بذر CSV: رأس ثابت وصفوف محدودة بعد التحقق ثم حفظ دفعة واحدة.</summary>
    Public Sub ImportPublication(file As String)
        Dim rows As New List(Of Object())
        Using parser As New FileIO.TextFieldParser(file, Text.Encoding.UTF8)
            parser.TextFieldType = FileIO.FieldType.Delimited : parser.SetDelimiters(",") : parser.HasFieldsEnclosedInQuotes = True
            ' The header must match these five names exactly, in this order and case.
            Dim header = parser.ReadFields()
            If header Is Nothing OrElse Not header.SequenceEqual({"ItemID", "Published", "GuestPrice", "MemberPrice", "Threshold"}) Then Throw New InvalidOperationException("ترويسة CSV المطلوبة: ItemID,Published,GuestPrice,MemberPrice,Threshold")
            While Not parser.EndOfData
                Dim f = parser.ReadFields()
                If f.Length <> 5 Then Throw New InvalidOperationException("صف CSV غير مكتمل")
                ' Numbers are parsed with the invariant culture, so "1.5" works on any machine; a
                ' bad number throws FormatException and stops the import before any database
                ' write.
                Dim itemID = Long.Parse(f(0), Globalization.CultureInfo.InvariantCulture), threshold = Decimal.Parse(f(4), Globalization.CultureInfo.InvariantCulture)
                If Not {"0", "1"}.Contains(f(1)) OrElse threshold < 0 Then Throw New InvalidOperationException("قيم النشر أو الحد غير صالحة")
                ' An empty guest or member field becomes Nothing, which is saved as NULL. The 0 to
                ' 3 range is checked later in SaveProductWithin, inside the transaction.
                Dim guest = If(f(2) <> "", CType(Integer.Parse(f(2), Globalization.CultureInfo.InvariantCulture), Integer?), Nothing), member = If(f(3) <> "", CType(Integer.Parse(f(3), Globalization.CultureInfo.InvariantCulture), Integer?), Nothing)
                ' The limit is checked after each row is added, so the 100001st data row stops the
                ' import.
                rows.Add({itemID, f(1) = "1", guest, member, threshold}) : If rows.Count > 100000 Then Throw New InvalidOperationException("ملف التهيئة كبير جدًا")
            End While
        End Using
        ' Duplicate ItemIDs are rejected while everything is still in memory. Without this check,
        ' the second row for an item would fail later on the version check against a row inserted
        ' earlier in the same transaction.
        If rows.Select(Function(r) CLng(r(0))).Distinct().Count() <> rows.Count Then Throw New InvalidOperationException("يوجد صنف مكرر في ملف التهيئة")

        Using c = Open(), tx = c.BeginTransaction()
            Demand(c, tx, "ChStoreSettings")
            ' Rows are handled in ascending ItemID order, the same order SaveProducts uses.
            For Each r In rows.OrderBy(Function(row) CLng(row(0)))
                If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblItem WHERE ItemID=@i AND ISNULL(Del,0)=0", "@i", r(0))) <> 1 Then Throw New InvalidOperationException("صنف التهيئة غير موجود: " & r(0).ToString())
                ' Reads the current Version under lock and passes it as the expected version. The
                ' concurrency check therefore passes, and the file overwrites whatever the row
                ' held. A missing row gives Nothing, which matches the no-row case.
                Dim existingVersion = Scalar(c, tx, "SELECT Version FROM velrato_store.Product WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@i", "@i", r(0))
                SaveProductWithin(c, tx, CLng(r(0)), CBool(r(1)), CType(r(2), Integer?), CType(r(3), Integer?), CDec(r(4)), If(existingVersion Is Nothing, Nothing, CType(existingVersion, Byte())))
            Next
            ' Records the number of imported rows; every product also gets its own audit row from
            ' SaveProductWithin.
            Audit(c, tx, "publication_import", rows.Count.ToString())
            tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' An older all-in-one save that writes every settings field at once and stores the IDs as
    ''' given, not through NullIfZero.
    ''' </summary>
    Public Sub SaveSettings(enabled As Boolean, endpoint As String, key As Guid, store As Long, preliminary As Long, sales As Long, account As Long, guest As Integer, member As Integer, bootstrap As Boolean, Optional shippingItem As Long = 0)
        If guest < 0 OrElse guest > 3 OrElse member < 0 OrElse member > 3 Then Throw New ArgumentException("سياسة السعر غير صالحة")
        ' The URL is checked with local HTTP always refused, and only when an endpoint is given or
        ' the store is being enabled.
        If endpoint <> "" OrElse enabled Then VelratoStoreProtocol.Endpoint(endpoint, False)
        Using c = Open(), tx = c.BeginTransaction(IsolationLevel.Serializable)
            Demand(c, tx, "ChStoreSettings")
            Dim current = Table(c, tx, "SELECT * FROM velrato_store.Settings WITH(UPDLOCK,HOLDLOCK) WHERE Id=1").Rows(0)
            If CStr(current("Endpoint")) <> endpoint OrElse CType(current("ConnectorID"), Guid) <> key Then
                ' Any Inbox or Outbox row blocks an identity change here, whether delivered or
                ' not.
                If Convert.ToInt32(Scalar(c, tx, "SELECT (SELECT COUNT(*) FROM velrato_store.Inbox)+(SELECT COUNT(*) FROM velrato_store.Outbox)")) > 0 Then Throw New InvalidOperationException("لا يمكن تغيير هوية المتجر بعد وجود طلبات أو أحداث؛ يلزم ترحيل مستقل يحفظ تاريخ الربط")
            End If
            If enabled Then
                If key = Guid.Empty OrElse Not bootstrap Then Throw New InvalidOperationException("أكد مطابقة النشر الأولي وحدد معرف الموصل")
                If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblStore WHERE StoreID=@id", "@id", store)) <> 1 Then Throw New InvalidOperationException("المخزن غير صالح")
                ' Both sheets must match in one query, so the count must be 2. Example: a valid
                ' type 5 sheet with a deleted sales sheet gives 1, and the same ID passed twice
                ' can match at most one type.
                If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblSheet WHERE ISNULL(Del,0)=0 AND ((SheetID=@p AND DocumentType=5) OR (SheetID=@s AND DocumentType=1))", "@p", preliminary, "@s", sales)) <> 2 Then Throw New InvalidOperationException("اختر دفتر مبيعات مبدئية وآخر للمبيعات النهائية غير محذوفين")
                If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblTree t WHERE TreeID=@id AND ISNULL(Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree x WHERE x.TreeParentID=t.TreeID)", "@id", account)) <> 1 Then Throw New InvalidOperationException("اختر حساب عميل تحليلي صالح")
            End If
            ' بند الشحن: صنف خدمة مع وحدة افتراضية (وإلا يتوقف إنشاء المسودات بخطأ متأخر)؛ وبلا بند يعود الشحن اختياريًا
            If shippingItem > 0 AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID AND u.UnitDefult=1 AND u.UnitKmia>0 WHERE i.ItemID=@id AND i.ItemType=1 AND ISNULL(i.Del,0)=0", "@id", shippingItem)) <> 1 Then Throw New InvalidOperationException("بند الشحن يجب أن يكون صنف خدمة له وحدة افتراضية صحيحة")
            Exec(c, tx, "UPDATE velrato_store.Settings SET Enabled=@e,Endpoint=@url,ConnectorID=@key,StoreID=@st,PreliminarySheetID=@p,SalesSheetID=@s,GuestAccountID=@a,GuestPrice=@g,MemberPrice=@m,BootstrapConfirmed=@b,PausedCode=NULL,UpdatedAt=SYSUTCDATETIME() WHERE Id=1", "@e", enabled, "@url", endpoint, "@key", key, "@st", store, "@p", preliminary, "@s", sales, "@a", account, "@g", guest, "@m", member, "@b", bootstrap)
            ' ShippingItemID is written in its own statement, and 0 or less clears it to NULL.
            Exec(c, tx, "UPDATE velrato_store.Settings SET ShippingItemID=@id WHERE Id=1", "@id", If(shippingItem > 0, CType(shippingItem, Object), DBNull.Value))
            Audit(c, tx, "settings", "1")
            tx.Commit()
        End Using
    End Sub

    ''' <summary>تطبيق الإعداد على الدفعة المختارة إما لكلها أو لا شيء.</summary>
    Public Sub SaveProducts(ids As IEnumerable(Of Long), published As Boolean, guest As Integer?, member As Integer?, threshold As Decimal)
        ' The threshold may have at most three decimals. Example: 1.2345 rounds to a different
        ' value and is refused, while 1.25 passes. A Nothing price leaves the policy unset.
        If threshold < 0 OrElse threshold <> Math.Round(threshold, 3) OrElse (guest IsNot Nothing AndAlso (guest < 0 OrElse guest > 3)) OrElse (member IsNot Nothing AndAlso (member < 0 OrElse member > 3)) Then Throw New ArgumentException("القيم غير صالحة")
        Using c = Open(), tx = c.BeginTransaction()
            ' Both rights are required for the whole batch, whatever the values change.
            Demand(c, tx, "ChStorePublish") : Demand(c, tx, "ChStorePrices")
            ' Duplicate IDs are dropped and the rest are handled in ascending order. The first
            ' deleted or missing item throws and rolls back the whole batch.
            For Each itemID In ids.Distinct().OrderBy(Function(x) x)
                If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblItem WHERE ItemID=@id AND ISNULL(Del,0)=0", "@id", itemID)) <> 1 Then Throw New InvalidOperationException("الصنف غير متاح")
                ' The update-or-insert runs under UPDLOCK and SERIALIZABLE, so two sessions cannot
                ' both see zero rows and insert the same item. There is no version check here.
                Exec(c, tx, "UPDATE velrato_store.Product WITH(UPDLOCK,SERIALIZABLE) SET Published=@p,GuestPrice=@g,MemberPrice=@m,Threshold=@t,UpdatedBy=@u,UpdatedAt=SYSUTCDATETIME() WHERE ItemID=@id; IF @@ROWCOUNT=0 INSERT velrato_store.Product(ItemID,Published,GuestPrice,MemberPrice,Threshold,UpdatedBy) VALUES(@id,@p,@g,@m,@t,@u)", "@id", itemID, "@p", published, "@g", If(guest Is Nothing, DBNull.Value, CType(guest.Value, Object)), "@m", If(member Is Nothing, DBNull.Value, CType(member.Value, Object)), "@t", threshold, "@u", Actor)
                Audit(c, tx, "product", itemID.ToString(Globalization.CultureInfo.InvariantCulture))
            Next
            tx.Commit()
        End Using
    End Sub

    ''' <remarks>منع التغيير المفقود: يُقفل الصف ويُقرأ، وتُطلب صلاحية النشر أو الأسعار بحسب ما تغيّر، ثم تُطابق النسخة المتوقعة قبل الحفظ.</remarks>
    Public Sub SaveProductWithin(c As SqlConnection, tx As SqlTransaction, item As Long, published As Boolean, guest As Integer?, member As Integer?, threshold As Decimal, expectedVersion As Byte())
        ' This method has no Open call of its own, so availability is checked here directly. The
        ' caller owns the transaction and must commit it.
        VelratoStoreAvailability.RequireAvailable()
        If threshold < 0 OrElse threshold <> Math.Round(threshold, 3) OrElse (guest IsNot Nothing AndAlso (guest < 0 OrElse guest > 3)) OrElse (member IsNot Nothing AndAlso (member < 0 OrElse member > 3)) Then Throw New InvalidOperationException("إعدادات المتجر غير صالحة؛ الحد حتى ثلاث خانات عشرية")
        ' The row stays locked until the caller's transaction ends, so the version compared below
        ' is the version that gets overwritten.
        Dim current = Table(c, tx, "SELECT * FROM velrato_store.Product WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@id", "@id", item)
        ' A missing row counts as unpublished, threshold 0 and no prices. Saving those same values
        ' for a new item therefore needs neither right.
        Dim oldPublished = current.Rows.Count > 0 AndAlso CBool(current.Rows(0)("Published")), oldThreshold = If(current.Rows.Count > 0, CType(current.Rows(0)("Threshold"), Decimal), 0D)
        Dim oldGuest As Integer? = Nothing, oldMember As Integer? = Nothing
        If current.Rows.Count > 0 Then
            If Not IsDBNull(current.Rows(0)("GuestPrice")) Then oldGuest = CType(current.Rows(0)("GuestPrice"), Integer)
            If Not IsDBNull(current.Rows(0)("MemberPrice")) Then oldMember = CType(current.Rows(0)("MemberPrice"), Integer)
        End If
        ' Example: changing only the guest price from 1 to 2 requires ChStorePrices but not
        ' ChStorePublish.
        If published <> oldPublished OrElse threshold <> oldThreshold Then Demand(c, tx, "ChStorePublish")
        If Not Nullable.Equals(guest, oldGuest) OrElse Not Nullable.Equals(member, oldMember) Then Demand(c, tx, "ChStorePrices")
        ' التغير بين العرض والحفظ يُرفض
        If (current.Rows.Count = 0 AndAlso expectedVersion IsNot Nothing) OrElse (current.Rows.Count > 0 AndAlso (expectedVersion Is Nothing OrElse Not DirectCast(current.Rows(0)("Version"), Byte()).SequenceEqual(expectedVersion))) Then Throw New InvalidOperationException("تغيرت إعدادات المتجر بواسطة مستخدم آخر؛ أعد تحميل الصنف")
        Exec(c, tx, "UPDATE velrato_store.Product SET Published=@p,GuestPrice=@g,MemberPrice=@m,Threshold=@t,UpdatedBy=@u,UpdatedAt=SYSUTCDATETIME() WHERE ItemID=@id; IF @@ROWCOUNT=0 INSERT velrato_store.Product(ItemID,Published,GuestPrice,MemberPrice,Threshold,UpdatedBy) VALUES(@id,@p,@g,@m,@t,@u)", "@id", item, "@p", published, "@g", If(guest Is Nothing, DBNull.Value, CType(guest.Value, Object)), "@m", If(member Is Nothing, DBNull.Value, CType(member.Value, Object)), "@t", threshold, "@u", Actor)
        Audit(c, tx, "product", item.ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

    Public Sub SavePolicy(kind As String, key As String, price As Integer?)
        ' kind must be exactly "account" or "group"; the key must not be blank and is at most 200
        ' characters.
        If Not {"account", "group"}.Contains(kind) OrElse String.IsNullOrWhiteSpace(key) OrElse key.Length > 200 Then Throw New ArgumentException("حدد حسابًا أو مجموعة")
        Using c = Open(), tx = c.BeginTransaction()
            Demand(c, tx, "ChStorePrices")
            ' An account key is compared with TreeID converted to text, so it must be the plain
            ' decimal ID, such as "42".
            Dim ok = If(kind = "group", "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeGroup=@k AND ISNULL(Del,0)=0", "SELECT COUNT(*) FROM dbo.TblTree WHERE CONVERT(nvarchar(30),TreeID)=@k AND ISNULL(Del,0)=0")
            If Convert.ToInt32(Scalar(c, tx, ok, "@k", key)) = 0 Then Throw New InvalidOperationException("الحساب أو المجموعة غير موجودة")
            ' The old policy is deleted first, so passing Nothing as the price removes the policy,
            ' and any price replaces it.
            Exec(c, tx, "DELETE velrato_store.PricePolicy WHERE PolicyKind=@k AND PolicyKey=@id", "@k", kind, "@id", key)
            ' The INSERT lists no columns, so it relies on the table's column order: kind, key,
            ' price, user.
            If price IsNot Nothing Then Exec(c, tx, "INSERT velrato_store.PricePolicy VALUES(@k,@id,@p,@u)", "@k", kind, "@id", key, "@p", price.Value, "@u", Actor)
            Audit(c, tx, "price_policy", kind & ":" & key)
            tx.Commit()
        End Using
    End Sub

    Public Sub MapCustomer(externalID As String, account As Long, enabled As Boolean)
        If String.IsNullOrWhiteSpace(externalID) OrElse externalID.Length > 100 Then Throw New ArgumentException("معرف المستخدم غير صالح")
        Using c = Open(), tx = c.BeginTransaction()
            Demand(c, tx, "ChStoreSettings")
            ' The account must be a non-deleted TblTree row with no child rows.
            If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblTree t WHERE TreeID=@id AND ISNULL(Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree ch WHERE ch.TreeParentID=t.TreeID)", "@id", account)) <> 1 Then Throw New InvalidOperationException("الحساب غير صالح")
            ' Update-or-insert by external user ID under key-range locks. The INSERT gives its
            ' values in table column order.
            Exec(c, tx, "UPDATE velrato_store.Customer WITH(UPDLOCK,SERIALIZABLE) SET TreeID=@a,Enabled=@e,UpdatedBy=@u WHERE ExternalUserID=@id; IF @@ROWCOUNT=0 INSERT velrato_store.Customer VALUES(@id,@a,@e,@u)", "@id", externalID, "@a", account, "@e", enabled, "@u", Actor)
            ' Adds one change row of kind all after the customer mapping is saved.
            Exec(c, tx, "INSERT velrato_store.Change(Kind) VALUES('all')")
            Audit(c, tx, "customer_map", externalID)
            tx.Commit()
        End Using
    End Sub

    Public Sub RetryAndSync(fullSync As Boolean)
        Using c = Open(), tx = c.BeginTransaction()
            Demand(c, tx, "ChStoreSettings")
            ' Clears the pause and sets failed or paused outbox events back to pending. Failed
            ' inbox entries are reset only when no preliminary document was created (PreliminaryID
            ' is NULL).
            Exec(c, tx, "UPDATE velrato_store.Settings SET PausedCode=NULL WHERE Id=1; UPDATE velrato_store.Outbox SET State='pending',NextAttempt=SYSUTCDATETIME() WHERE State IN('failed','paused'); UPDATE velrato_store.Inbox SET State='pending',ErrorCode=NULL WHERE State='failed' AND PreliminaryID IS NULL")
            ' A full sync adds one change row of kind all; a plain retry only resets states.
            If fullSync Then Exec(c, tx, "INSERT velrato_store.Change(Kind) VALUES('all')")
            Audit(c, tx, If(fullSync, "resync", "retry"), "1")
            tx.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Must run inside the caller's transaction so that the revision increase and the outbox row
    ''' commit or roll back together with the change that caused them.
    ''' </summary>
    Public Shared Function Enqueue(c As SqlConnection, tx As SqlTransaction, kind As String, id As String, eventType As String, data As JObject) As Guid
        ' Revisions count per entity kind and ID, starting at 1. Example: the first event for
        ' product "42" gets revision 1, the next gets 2. The range locks stop two sessions from
        ' both inserting.
        Exec(c, tx, "UPDATE velrato_store.Revision WITH(UPDLOCK,SERIALIZABLE) SET Revision=Revision+1 WHERE EntityKind=@k AND EntityID=@id; IF @@ROWCOUNT=0 INSERT velrato_store.Revision VALUES(@k,@id,1)", "@k", kind, "@id", id)
        ' The value is read back inside the same transaction, so it is the revision this call just
        ' set.
        Dim revision = Convert.ToInt64(Scalar(c, tx, "SELECT Revision FROM velrato_store.Revision WHERE EntityKind=@k AND EntityID=@id", "@k", kind, "@id", id))
        ' The event ID is generated here and returned, so the caller can refer to the queued
        ' event.
        Dim eventID = Guid.NewGuid(), body = VelratoStoreProtocol.Envelope(eventID, eventType, revision, data, DateTime.UtcNow)
        ' The revision is stored in its own column and inside the body built by
        ' VelratoStoreProtocol.Envelope.
        Exec(c, tx, "INSERT velrato_store.Outbox(EventID,EntityKind,EntityID,Revision,EventType,Body) VALUES(@e,@k,@id,@r,@t,@b)", "@e", eventID, "@k", kind, "@id", id, "@r", revision, "@t", eventType, "@b", body)
        Return eventID
    End Function
End Class
