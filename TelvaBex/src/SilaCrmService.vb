' Implements the data service behind customer relations: parties, contacts, deals, activities,
' cases, lookups and custom fields, plus access rights, audit history, WhatsApp send checks,
' document links, attachments, field visits, routes and collection views. Public instance methods
' open their own connection through OpenConnection, which runs the session and license guards
' first. They then resolve the caller's rights with Access and narrow queries with the SQL
' predicates built by Scope, Visibility, PartyScope or RelationshipScope. Most writes run in a
' transaction, call EnsureWritable, check row versions for optimistic concurrency and record an
' event row through Audit before committing. Two shared per-database caches remember whether the
' task and visit schema columns exist, so callers can fall back when an older database lacks them.
Imports System.Data.SqlClient

Public NotInheritable Class SilaCrmService
    ''' <summary>
    ''' Connection string used for every connection this instance opens, including the ones handed
    ''' to the archive stores.
    ''' </summary>
    Private ReadOnly cs As String
    ''' <summary>
    ''' User number that access checks, owner defaults and audit rows are attributed to; the value 0
    ''' is handled throughout as the built-in account with full rights.
    ''' </summary>
    Private ReadOnly actor As Long
    ''' <summary>
    ''' Optional callback run at the start of every OpenConnection; it can only signal failure by
    ''' throwing.
    ''' </summary>
    Private ReadOnly sessionGuard As Action
    ''' <summary>
    ''' Optional extra condition on seeing amounts: Access ANDs it with the stored CanAmounts flag,
    ''' and ActivateForCompany uses it to seed CanAmounts for a newly created manager row.
    ''' </summary>
    Private ReadOnly amountsGuard As Func(Of Boolean)
    ''' <summary>
    ''' Optional callback that LinkDocument calls with the document type and id before any database
    ''' check on the document.
    ''' </summary>
    Private ReadOnly documentGuard As Action(Of Integer, Long)
    ''' <summary>
    ''' Optional license check; when it returns False, OpenConnection throws before a connection is
    ''' opened, so no instance method that needs a connection can proceed.
    ''' </summary>
    Private ReadOnly licenseGuard As Func(Of Boolean)
    ''' <summary>
    ''' Optional company-level setup right; Install, ActivateForCompany and EnsureReadyForUse use it
    ''' to let a non-zero actor bootstrap the module.
    ''' </summary>
    Private ReadOnly setupGuard As Func(Of Boolean)
    ''' <summary>
    ''' Optional callback that Save invokes with a party's TreeID when a positive account is set on
    ''' a new party or changed on an existing one.
    ''' </summary>
    Private ReadOnly accountGuard As Action(Of Long)

    ''' <summary>
    ''' Whitelist of writable columns per record kind. Its keys are also the only kinds Columns
    ''' accepts, and because table names are built as "TblCrm" &amp; kind, that check keeps the
    ''' concatenated SQL limited to these seven tables. Ordinal comparison makes kinds
    ''' case-sensitive, so "party" is rejected.
    ''' </summary>
    Private Shared ReadOnly Editable As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"Party", "Name,PartyType,City,Area,Phone,SourceId,Tags,Notes,TreeID,OwnerUser,TeamId,Archived,CreditDays"},
        {"Contact", "PartyId,Name,ContactRole,Phone,WhatsApp,Consent,Evidence,Preferred,Archived"},
        {"Deal", "PartyId,Name,Description,IsQualified,StageId,TagId,Status,SourceId,Priority,ExpectedValue,CurrencyId,ExpectedDate,ResumeDate,Reason,Agreement,OwnerUser,TeamId,Archived"},
        {"Activity", "PartyId,DealId,CaseId,Name,ActivityTypeId,DueDate,Priority,Status,Result,Notes,ChangeReason,OwnerUser,TeamId,Archived"},
        {"Case", "PartyId,Name,CategoryId,Description,Priority,Status,DueDate,Solution,CustomerAcknowledgment,ClosureReason,OwnerUser,TeamId,Archived"},
        {"Lookup", "Kind,Name,SortOrder,Body,ColorKey,Archived"},
        {"Field", "EntityKind,Name,FieldType,Choices,Archived"}
    }

    ''' <summary>
    ''' Lock and cache for TasksSchemaCached; each entry holds the time of the check and its result.
    ''' </summary>
    Private Shared ReadOnly tasksSchemaGate As New Object
    Private Shared ReadOnly tasksSchemaCache As New Dictionary(Of String, KeyValuePair(Of Date, Boolean))
    ''' <summary>
    ''' Same lock-and-cache pairing, used by VisitsSchemaCached.
    ''' </summary>
    Private Shared ReadOnly visitsSchemaGate As New Object
    Private Shared ReadOnly visitsSchemaCache As New Dictionary(Of String, KeyValuePair(Of Date, Boolean))

    Public Sub New(connectionString As String, userNo As Long, Optional validateSession As Action = Nothing, Optional canViewAmounts As Func(Of Boolean) = Nothing, Optional validateDocument As Action(Of Integer, Long) = Nothing, Optional hasLicense As Func(Of Boolean) = Nothing, Optional canManageSetup As Func(Of Boolean) = Nothing, Optional validateAccount As Action(Of Long) = Nothing)
        ' A negative user number is rejected outright; 0 is allowed and later treated by
        ' ReadAccess as the all-rights account.
        If userNo < 0 Then Throw New UnauthorizedAccessException
        cs = connectionString
        actor = userNo
        sessionGuard = validateSession
        amountsGuard = canViewAmounts
        documentGuard = validateDocument
        licenseGuard = hasLicense
        setupGuard = canManageSetup
        accountGuard = validateAccount
    End Sub

    ''' <summary>
    ''' Returns a kind's editable column names and throws for an unknown kind; several methods call
    ''' it only for that check before building SQL from kind. Example: Columns("Lookup") gives six
    ''' names, Kind through Archived.
    ''' </summary>
    Public Shared Function Columns(kind As String) As String()
        If Not Editable.ContainsKey(kind) Then Throw New ArgumentException("نوع سجل CRM غير صالح")
        Return Editable(kind).Split(","c)
    End Function

    Private Function OpenConnection() As SqlConnection
        ' The session guard runs before the license check. The caller owns the returned open
        ' connection and must dispose it.
        If sessionGuard IsNot Nothing Then sessionGuard()
        If licenseGuard IsNot Nothing AndAlso Not licenseGuard() Then
            Throw New UnauthorizedAccessException("ترخيص علاقات العملاء غير متاح. راجع مسؤول تراخيص المنشأة ثم حدّث الترخيص في سيلا.")
        End If
        Dim connection As New SqlConnection(cs)
        connection.Open()
        Return connection
    End Function

    Friend Shared Function Cmd(c As SqlConnection, t As SqlTransaction, sql As String, ParamArray args() As Object) As SqlCommand
        Dim command As New SqlCommand(sql, c, t) With {.CommandTimeout = 30}
        For index = 0 To args.Length - 1 Step 2
            command.Parameters.AddWithValue(CStr(args(index)), If(args(index + 1), DBNull.Value))
        Next
        Return command
    End Function

    ''' <summary>
    ''' Fills a new DataTable from the query; the command and adapter are disposed on return, while
    ''' the connection stays open for the caller.
    ''' </summary>
    Friend Shared Function Table(c As SqlConnection, t As SqlTransaction, sql As String, ParamArray args() As Object) As DataTable
        Using command = Cmd(c, t, sql, args), adapter As New SqlDataAdapter(command)
            Dim result As New DataTable
            adapter.Fill(result)
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query returns no rows.
    ''' </summary>
    Friend Shared Function Scalar(c As SqlConnection, t As SqlTransaction, sql As String, ParamArray args() As Object) As Object
        Using command = Cmd(c, t, sql, args)
            Return command.ExecuteScalar()
        End Using
    End Function

    Friend Shared Sub Execute(c As SqlConnection, t As SqlTransaction, sql As String, ParamArray args() As Object)
        Using command = Cmd(c, t, sql, args)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' True only when exactly one table named TblCrmSettings exists in the current database; that
    ''' table serves as the marker that the schema is present.
    ''' </summary>
    Public Function Installed() As Boolean
        Using c = OpenConnection()
            Return Convert.ToInt32(Scalar(c, Nothing, "SELECT COUNT(*) FROM sys.tables WHERE name='TblCrmSettings'")) = 1
        End Using
    End Function

    Public Sub Install()
        ' User 0 may always install; any other user needs setupGuard to exist and to return True.
        If actor <> 0 AndAlso (setupGuard Is Nothing OrElse Not setupGuard()) Then
            Throw New UnauthorizedAccessException("تهيئة CRM تحتاج مسؤول صلاحيات المنشأة")
        End If
        Using c = OpenConnection()
            ' Refuses a read-only or archived-year database before running the script.
            SilaCrmService.EnsureWritable(c, Nothing)
            Dim sql As String
            ' The upgrade script is an embedded resource of this assembly and runs as a single
            ' batch with a 120-second timeout instead of the usual 30.
            Using resource = GetType(SilaCrmService).Assembly.GetManifestResourceStream("SilaCrm.sql")
                If resource Is Nothing Then Throw New InvalidOperationException("ملف ترقية CRM غير موجود")
                Using reader As New IO.StreamReader(resource, System.Text.Encoding.UTF8)
                    sql = reader.ReadToEnd()
                End Using
            End Using
            Using command = Cmd(c, Nothing, sql)
                command.CommandTimeout = 120
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub ActivateForCompany()
        ' Decided once, before Install is called, because Install repeats the same rights test on
        ' its own.
        Dim setupAllowed As Boolean = actor = 0 OrElse (setupGuard IsNot Nothing AndAlso setupGuard())
        If Not Installed() Then
            If Not setupAllowed Then
                Throw New UnauthorizedAccessException("اطلب من مسؤول صلاحيات المنشأة تفعيل علاقات العملاء لأول مرة")
            End If
            Install()
        End If

        ' Serializable isolation keeps the access-row check and its upsert from interleaving with
        ' another activation.
        Using c = OpenConnection(), tx = c.BeginTransaction(IsolationLevel.Serializable)
            SilaCrmService.EnsureWritable(c, tx)
            Dim currentAccess = SilaCrmService.ReadAccess(c, tx, actor)
            ' Without setup rights, only an already enabled CRM manager may activate.
            If Not setupAllowed Then
                If Not currentAccess.Enabled OrElse Not currentAccess.IsManager Then
                    Throw New UnauthorizedAccessException("التفعيل لمسؤول المنشأة أو مدير علاقات العملاء")
                End If
            End If
            ' A setup-authorized non-zero user who is not yet an enabled manager is promoted. The
            ' user must exist in TblUser, and a new access row goes to the lowest-ID active Team
            ' lookup. An existing row keeps its team and CanAmounts and only gains the Manager
            ' role, Enabled, CanAssign and CanArchive. CanExport and CanSend are not granted
            ' either way.
            If setupAllowed AndAlso actor <> 0 Then
                If Not currentAccess.Enabled OrElse Not currentAccess.IsManager Then
                    If Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblUser WHERE UserNo=@u", "@u", actor)) <> 1 Then
                        Throw New UnauthorizedAccessException("مستخدم سيلا غير متاح")
                    End If
                    ' MIN over no rows gives NULL, and Convert.ToInt64 of DBNull throws, so this
                    ' path needs at least one active Team lookup.
                    Dim defaultTeam = Convert.ToInt64(Scalar(c, tx, "SELECT MIN(ID) FROM dbo.TblCrmLookup WHERE Kind='Team' AND Archived=0"))
                    Execute(c, tx, "IF EXISTS(SELECT 1 FROM dbo.TblCrmAccess WHERE UserNo=@u) UPDATE dbo.TblCrmAccess SET RoleCode='Manager',Enabled=1,CanAssign=1,CanArchive=1 WHERE UserNo=@u ELSE INSERT dbo.TblCrmAccess(UserNo,TeamId,RoleCode,Enabled,CanAssign,CanArchive,CanAmounts) VALUES(@u,@team,'Manager',1,1,1,@amounts)", "@u", actor, "@team", defaultTeam, "@amounts", amountsGuard IsNot Nothing AndAlso amountsGuard())
                    Audit(c, tx, Nothing, "Access", actor, "تهيئة مسؤول علاقات العملاء", "بصلاحية إدارة المستخدمين الأصلية في سيلا؛ الإرسال والتصدير لا يمنحان تلقائيًا")
                End If
            End If
            ' The settings table holds a single row with ID 1.
            Execute(c, tx, "UPDATE dbo.TblCrmSettings SET Enabled=1 WHERE ID=1")
            Audit(c, tx, Nothing, "Settings", 1, "تفعيل علاقات العملاء", "تفعيل بواسطة مسؤول المنشأة")
            tx.Commit()
        End Using
    End Sub

    Public Sub EnsureReadyForUse()
        ' A schema whose Version is below 2 is upgraded by rerunning Install, which applies its
        ' own setup-rights check.
        If Installed() Then
            Using c = OpenConnection()
                If Convert.ToInt32(Scalar(c, Nothing, "SELECT Version FROM dbo.TblCrmSettings WHERE ID=1")) < 2 Then Install()
            End Using
        End If
        ' Checked again because the step above only runs on an installed schema; a missing schema
        ' goes through full activation instead.
        If Not Installed() Then
            ActivateForCompany()
            Return
        End If
        ' GetAccess throws UnauthorizedAccessException when the caller has no enabled access row.
        ' Users with setup rights are then activated as managers, and everyone else gets the
        ' exception rethrown.
        Try
            GetAccess()
        Catch ex As UnauthorizedAccessException
            If actor <> 0 AndAlso (setupGuard Is Nothing OrElse Not setupGuard()) Then Throw
            ActivateForCompany()
        End Try
    End Sub

    ''' <summary>
    ''' Pre-write check shared by the write paths: the database must report READ_WRITE
    ''' updateability, and if the fiscal-year state table exists its highest StateCode must be 1.
    ''' ISNULL(MAX(StateCode),1) makes an empty state table count as writable.
    ''' </summary>
    Friend Shared Sub EnsureWritable(c As SqlConnection, t As SqlTransaction)
        If CStr(Scalar(c, t, "SELECT CONVERT(nvarchar(30),DATABASEPROPERTYEX(DB_NAME(),'Updateability'))")) <> "READ_WRITE" Then
            Throw New InvalidOperationException("قاعدة البيانات للقراءة فقط")
        End If
        Dim archiveGuardExists = Convert.ToInt32(Scalar(c, t, "SELECT COUNT(*) FROM sys.tables WHERE name='TblFiscalYearDatabaseState'"))
        If archiveGuardExists > 0 AndAlso Convert.ToInt32(Scalar(c, t, "SELECT ISNULL(MAX(StateCode),1) FROM dbo.TblFiscalYearDatabaseState")) <> 1 Then
            Throw New InvalidOperationException("CRM داخل أرشيف السنة للقراءة فقط")
        End If
    End Sub

    ''' <summary>
    ''' Reads the actor's rights and throws unless they are enabled. CanAmounts is further narrowed
    ''' by amountsGuard, so a stored grant alone does not expose amounts. Example: stored CanAmounts
    ''' True with amountsGuard returning False gives False.
    ''' </summary>
    Private Function Access(c As SqlConnection, t As SqlTransaction, Optional allowDisabled As Boolean = False) As SilaCrmAccess
        Dim result As SilaCrmAccess = ReadAccess(c, t, actor)
        If Not result.Enabled Then Throw New UnauthorizedAccessException("لا تملك صلاحية علاقات العملاء")
        If amountsGuard IsNot Nothing Then result.CanAmounts = result.CanAmounts AndAlso amountsGuard()
        Return result
    End Function

    ''' <summary>
    ''' User 0 gets a synthetic Manager with every flag set, without reading the database. Otherwise
    ''' the access row is joined to TblUser, so a user missing from TblUser reads as having no row.
    ''' In that case only UserNo is set and every other member keeps its default.
    ''' </summary>
    Friend Shared Function ReadAccess(c As SqlConnection, t As SqlTransaction, userNo As Long) As SilaCrmAccess
        If userNo = 0 Then Return New SilaCrmAccess With {.UserNo = 0, .Enabled = True, .RoleCode = "Manager", .CanAmounts = True, .CanExport = True, .CanSend = True, .CanAssign = True, .CanArchive = True}
        Dim row = Table(c, t, "SELECT a.* FROM dbo.TblCrmAccess a JOIN dbo.TblUser u ON u.UserNo=a.UserNo WHERE a.UserNo=@u", "@u", userNo)
        Dim result As New SilaCrmAccess With {.UserNo = userNo}
        If row.Rows.Count = 0 Then Return result
        With row.Rows(0)
            result.Enabled = CBool(.Item("Enabled"))
            result.TeamId = CLng(.Item("TeamId"))
            result.RoleCode = CStr(.Item("RoleCode"))
            result.CanAmounts = CBool(.Item("CanAmounts"))
            result.CanExport = CBool(.Item("CanExport"))
            result.CanSend = CBool(.Item("CanSend"))
            result.CanArchive = CBool(.Item("CanArchive"))
            result.CanAssign = CBool(.Item("CanAssign"))
        End With
        Return result
    End Function

    ''' <summary>
    ''' Throws for a disabled or unknown user, which is how EnsureReadyForUse detects that the
    ''' caller still needs activation.
    ''' </summary>
    Public Function GetAccess() As SilaCrmAccess
        Using c = OpenConnection()
            Return Access(c, Nothing, True)
        End Using
    End Function

    ''' <summary>
    ''' Returns True or throws; a disabled user surfaces as UnauthorizedAccessException, never as
    ''' False.
    ''' </summary>
    Public Function IsEnabled() As Boolean
        Using c = OpenConnection()
            Access(c, Nothing, True)
            Return True
        End Using
    End Function

    Public Sub SetEnabled(value As Boolean)
        ' Only enabling is accepted; passing False throws before any database work.
        If Not value Then Throw New InvalidOperationException("علاقات العملاء متاحة دائمًا مع الترخيص؛ تدار صلاحيات الموظفين بصورة مستقلة")
        Using c = OpenConnection(), t = c.BeginTransaction(IsolationLevel.Serializable)
            ' Requires an enabled manager, checked before the writability check.
            Dim activeManager = Access(c, t, True).IsManager
            If Not activeManager Then Throw New UnauthorizedAccessException
            SilaCrmService.EnsureWritable(c, t)
            Execute(c, t, "UPDATE dbo.TblCrmSettings SET Enabled=@e WHERE ID=1", "@e", value)
            Audit(c, t, Nothing, "Settings", 1, "تفعيل الوحدة", value.ToString())
            t.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Builds the row filter for owned records. Managers see all rows; others see the rows they
    ''' own, and a Leader also sees the team's rows. Example: a Leader with UserNo 7 and TeamId 3
    ''' gets "(r.OwnerUser=7 OR r.TeamId=3)". Both numbers are Long values formatted with the
    ''' invariant culture, so they are inserted as plain integers.
    ''' </summary>
    Private Shared Function Scope(a As SilaCrmAccess, aliasName As String) As String
        If a.IsManager Then Return "1=1"
        Dim result As String = aliasName & ".OwnerUser=" & a.UserNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
        If a.RoleCode = "Leader" Then result &= " OR " & aliasName & ".TeamId=" & a.TeamId.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Return "(" & result & ")"
    End Function

    ''' <summary>
    ''' Maps a kind to its WHERE predicate on alias r. Lookups and fields are visible to anyone with
    ''' access, and a contact is visible when its party passes PartyScope.
    ''' </summary>
    Private Shared Function Visibility(kind As String, a As SilaCrmAccess) As String
        If kind = "Lookup" OrElse kind = "Field" Then Return "1=1"
        If kind = "Contact" Then Return "EXISTS(SELECT 1 FROM dbo.TblCrmParty p WHERE p.ID=r.PartyId AND " & PartyScope(a, "p") & ")"
        ' A customer relationship is shared by everyone with access to any record that belongs to it.
        If kind = "Party" Then Return PartyScope(a, "r") ' Visibility follows any owned item within the same customer.
        Return Scope(a, "r") ' Other records are visible to their owner, team leader, or manager.
    End Function

    ''' <summary>
    ''' For a non-manager, a party is visible if it passes Scope itself or if any deal, case or
    ''' activity under it passes Scope on that child's own owner and team. For a manager, every
    ''' branch reduces to 1=1.
    ''' </summary>
    Private Shared Function PartyScope(a As SilaCrmAccess, aliasName As String) As String ' A customer is visible through ownership of the profile or related records.
        Return "(" & Scope(a, aliasName) & " OR EXISTS(SELECT 1 FROM dbo.TblCrmDeal d WHERE d.PartyId=" & aliasName & ".ID AND " & Scope(a, "d") & ") OR EXISTS(SELECT 1 FROM dbo.TblCrmCase s WHERE s.PartyId=" & aliasName & ".ID AND " & Scope(a, "s") & ") OR EXISTS(SELECT 1 FROM dbo.TblCrmActivity x WHERE x.PartyId=" & aliasName & ".ID AND " & Scope(a, "x") & "))"
    End Function

    ''' <summary>
    ''' Lists up to 1000 rows of a kind, newest ID first, within the caller's visibility. Archived
    ''' rows are excluded unless requested. partyId filters parties by ID and child kinds by
    ''' PartyId, and is ignored for lookups and fields. An empty search matches everything;
    ''' otherwise Name must contain it. For deals, ExpectedValue is removed when the caller may not
    ''' see amounts.
    ''' </summary>
    Public Function List(kind As String, Optional partyId As Long = 0, Optional includeArchived As Boolean = False, Optional search As String = "") As DataTable
        Columns(kind)
        Using c = OpenConnection()
            Dim a = Access(c, Nothing, kind = "Lookup" OrElse kind = "Field")
            ' Concatenating kind is limited to the seven tables because Columns above has already
            ' rejected anything outside the Editable keys.
            Dim result = "SELECT TOP(1000) r.* FROM dbo.TblCrm" & kind & " r WHERE " & Visibility(kind, a)
            If Not includeArchived Then result &= " AND r.Archived=0"
            If partyId > 0 Then result &= If(kind = "Party", " AND r.ID=@p", If(kind = "Lookup" OrElse kind = "Field", "", " AND r.PartyId=@p"))
            ' The @s=N'' test lets one statement serve both searched and unsearched lists.
            result &= " AND (@s=N'' OR r.Name LIKE @like) ORDER BY r.ID DESC"
            Dim rows = Table(c, Nothing, result, "@p", partyId, "@s", search, "@like", "%" & search & "%")
            If kind = "Deal" AndAlso Not a.CanAmounts Then rows.Columns.Remove("ExpectedValue")
            Return rows
        End Using
    End Function

    ''' <summary>
    ''' Reads one row by ID under the same visibility rule as List. A missing row and a row outside
    ''' the caller's scope raise the same UnauthorizedAccessException, so the two cases cannot be
    ''' told apart. Many write and detail methods call this first as their access check.
    ''' </summary>
    Private Function ReadWithin(c As SqlConnection, t As SqlTransaction, kind As String, id As Long, a As SilaCrmAccess) As DataRow
        Columns(kind)
        Dim rows = Table(c, t, "SELECT r.* FROM dbo.TblCrm" & kind & " r WHERE r.ID=@id AND " & Visibility(kind, a), "@id", id)
        If rows.Rows.Count <> 1 Then Throw New UnauthorizedAccessException("السجل غير متاح أو خارج صلاحيتك")
        Return rows.Rows(0)
    End Function

    Public Function Read(kind As String, id As Long) As DataRow
        Using c = OpenConnection()
            Dim a = Access(c, Nothing, False)
            Dim result = ReadWithin(c, Nothing, kind, id, a)
            ' The column is removed from the row's table, so the returned DataRow no longer
            ' carries the amount.
            If kind = "Deal" AndAlso Not a.CanAmounts Then result.Table.Columns.Remove("ExpectedValue")
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Inserts (id = 0) or updates one record of a kind and returns its ID. In order: rights and
    ''' writability, then concurrency and ownership on the current row, the field whitelist and
    ''' merge, common rules, assignment rules, the party link, lookup references and kind-specific
    ''' rules. The generated INSERT or UPDATE, custom field values and one audit event follow, all
    ''' in one serializable transaction.
    ''' </summary>
    Public Function Save(kind As String, id As Long, expectedVersion As Byte(), values As IDictionary(Of String, Object), Optional customValues As IDictionary(Of Long, String) = Nothing) As Long
        Dim editableFields = Columns(kind)
        Using c = OpenConnection(), tx = c.BeginTransaction(IsolationLevel.Serializable)
            ' Lookups and fields additionally require a manager, which is checked right after the
            ' writability check.
            Dim a = Access(c, tx, kind = "Lookup" OrElse kind = "Field")
            SilaCrmService.EnsureWritable(c, tx)
            If kind = "Lookup" OrElse kind = "Field" Then If Not a.IsManager Then Throw New UnauthorizedAccessException("الإعدادات للمدير")
            Dim current As DataRow = Nothing
            If id > 0 Then
                current = ReadWithin(c, tx, kind, id, a)
                ' First concurrency check: the client must send the RowVersion it read, and
                ' Nothing is rejected for updates. The UPDATE below repeats the check in SQL to
                ' catch changes made after this read.
                If expectedVersion Is Nothing OrElse Not DirectCast(current("RowVersion"), Byte()).SequenceEqual(expectedVersion) Then Throw New DBConcurrencyException("عدّل موظف آخر السجل؛ حدّثه قبل الحفظ")
                ' Owner-bearing kinds can be edited only by their owner, a Leader of the record's
                ' team, or a manager. Contacts, lookups and fields skip this check and rely on
                ' visibility alone.
                If kind <> "Contact" AndAlso kind <> "Lookup" AndAlso kind <> "Field" AndAlso Not a.IsManager AndAlso CLng(current("OwnerUser")) <> actor Then
                    If a.RoleCode <> "Leader" OrElse CLng(current("TeamId")) <> a.TeamId Then Throw New UnauthorizedAccessException("تعديل بطاقة العميل لمسؤولها أو مدير الفريق")
                End If
            End If
            Dim v As New Dictionary(Of String, Object)(StringComparer.Ordinal)
            For Each key In values.Keys
                ' Any key outside the kind's whitelist aborts the save, and null values are stored
                ' as DBNull.
                If Not editableFields.Contains(key) Then Throw New ArgumentException("حقل غير قابل للتعديل: " & key)
                v(key) = If(values(key), DBNull.Value)
            Next
            If current IsNot Nothing Then ' Omitted fields keep their current values, which prevents stale clients from erasing newer data.
                For Each key In editableFields
                    If Not v.ContainsKey(key) AndAlso current.Table.Columns.Contains(key) Then v(key) = current(key)
                Next
            End If
            ' Every kind needs a Name: a value that is empty or blank after trimming fails, and so
            ' does one longer than 200 characters, counted before trimming.
            If SilaCrmRules.Text(v, "Name").Trim.Length = 0 Then Throw New ArgumentException("الاسم أو الموضوع مطلوب")
            If SilaCrmRules.Text(v, "Name").Length > 200 Then Throw New ArgumentException("الاسم طويل")
            ' Without CanArchive, a user can neither archive a record nor save any change to a
            ' record that is already archived.
            If Not a.CanArchive Then
                If SilaCrmRules.Flag(v, "Archived") OrElse (current IsNot Nothing AndAlso CBool(current("Archived"))) Then Throw New UnauthorizedAccessException("لا تملك صلاحية الأرشفة أو استعادة المؤرشف")
            End If
            ' Applies to the five kinds with OwnerUser. A missing owner or team defaults to the
            ' actor and the actor's team. Departing from those defaults on insert, or from the
            ' stored values on update, needs CanAssign or a manager. Example: an Employee in team
            ' 3 creating a deal owned by user 9 needs CanAssign, user 9 must be enabled in team 3,
            ' and a team other than 3 needs a manager.
            If editableFields.Contains("OwnerUser") Then
                If Not v.ContainsKey("OwnerUser") Then v("OwnerUser") = actor
                If Not v.ContainsKey("TeamId") Then v("TeamId") = a.TeamId
                Dim assigneeId = SilaCrmRules.Number(v, "OwnerUser")
                Dim assignedTeam = SilaCrmRules.Number(v, "TeamId")
                If (current Is Nothing AndAlso (assigneeId <> actor OrElse assignedTeam <> a.TeamId)) OrElse (current IsNot Nothing AndAlso (assigneeId <> CLng(current("OwnerUser")) OrElse assignedTeam <> CLng(current("TeamId")))) Then
                    If Not a.CanAssign AndAlso Not a.IsManager Then Throw New UnauthorizedAccessException("لا تملك صلاحية إعادة الإسناد")
                End If
                Dim assignee = ReadAccess(c, tx, assigneeId)
                ' User 0 reads as enabled through ReadAccess and is exempt from the team match.
                If Not assignee.Enabled OrElse (assigneeId <> 0 AndAlso assignee.TeamId <> assignedTeam) Then Throw New ArgumentException("المسؤول غير مفعل أو لا يتبع الفريق المحدد")
                If Not a.IsManager AndAlso assignedTeam <> a.TeamId Then Throw New UnauthorizedAccessException("الإسناد خارج الفريق غير مسموح")
            End If
            Dim partyId As Long? = Nothing
            ' Every kind with PartyId must point at a visible, non-archived party, and an existing
            ' record may not move to another party.
            If editableFields.Contains("PartyId") Then
                partyId = SilaCrmRules.Number(v, "PartyId")
                If CBool(ReadWithin(c, tx, "Party", partyId.Value, a)("Archived")) Then Throw New InvalidOperationException("العميل مؤرشف")
                If current IsNot Nothing AndAlso CLng(current("PartyId")) <> partyId.Value Then Throw New InvalidOperationException("لا يمكن نقل تاريخ السجل إلى عميل آخر")
            End If
            ' Each entry pairs a column with the lookup Kind it must reference; for example,
            ' StageId must name a TblCrmLookup row of Kind Stage. Only positive values are
            ' checked.
            For Each typeCheck In {"StageId:Stage", "TagId:DealTag", "SourceId:Source", "ActivityTypeId:Activity", "CategoryId:Category"}
                Dim part = typeCheck.Split(":"c)
                If SilaCrmRules.Number(v, part(0)) > 0 AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblCrmLookup WHERE ID=@id AND Kind=@kind", "@id", SilaCrmRules.Number(v, part(0)), "@kind", part(1))) <> 1 Then Throw New ArgumentException("تصنيف غير صحيح")
            Next
            ' For contacts, the WhatsApp number is normalized before validation. Changing it while
            ' consent is Requested or Consented requires new evidence. EvidenceUtc is restamped on
            ' insert and whenever Consent or Evidence changes.
            If kind = "Contact" Then
                Dim phoneForStorage = SilaCrmRules.Text(v, "WhatsApp")
                If phoneForStorage <> "" Then v("WhatsApp") = VelratoWhatsAppE164.Normalize(phoneForStorage)
                SilaCrmRules.ValidateContact(v)
                If current IsNot Nothing AndAlso Convert.ToString(current("WhatsApp")) <> SilaCrmRules.Text(v, "WhatsApp") AndAlso {"Requested", "Consented"}.Contains(SilaCrmRules.Text(v, "Consent")) AndAlso Convert.ToString(current("Evidence")) = SilaCrmRules.Text(v, "Evidence") Then Throw New ArgumentException("تغير رقم واتساب؛ وثّق إذن التواصل للرقم الجديد أو اجعل الحالة غير موثقة")
                If current Is Nothing OrElse SilaCrmRules.Text(v, "Consent") <> CStr(current("Consent")) OrElse SilaCrmRules.Text(v, "Evidence") <> Convert.ToString(current("Evidence")) Then v("EvidenceUtc") = DateTime.UtcNow
            ElseIf kind = "Deal" Then
                ' Only the raw input is tested here, so a caller without amount rights cannot send
                ' ExpectedValue or CurrencyId, while the stored values merged in earlier pass
                ' through unchanged.
                If Not a.CanAmounts Then If values.ContainsKey("ExpectedValue") OrElse values.ContainsKey("CurrencyId") Then Throw New UnauthorizedAccessException("لا تملك صلاحية المبالغ")
                SilaCrmRules.ValidateDeal(v)
                If SilaCrmRules.Number(v, "CurrencyId") > 0 AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblCurrency WHERE CurrID=@id AND ISNULL(Del,0)<>1", "@id", SilaCrmRules.Number(v, "CurrencyId"))) <> 1 Then Throw New ArgumentException("العملة غير متاحة في سيلا")
                ' QualifiedUtc is stamped only on the first move to qualified, and the next line
                ' forbids unqualifying, so the stamp the Win report and Dashboard measure from is
                ' not lost.
                If SilaCrmRules.Flag(v, "IsQualified") Then If current Is Nothing OrElse Not CBool(current("IsQualified")) Then v("QualifiedUtc") = DateTime.UtcNow
                If current IsNot Nothing AndAlso CBool(current("IsQualified")) AndAlso Not SilaCrmRules.Flag(v, "IsQualified") Then Throw New ArgumentException("الفرصة المؤهلة تحتفظ بتاريخ تأهيلها")
                ' ClosedUtc is reset whenever Status changes: set to now for Won or Lost, and to
                ' NULL otherwise. Reopening a Won or Lost deal into any other status requires a
                ' Reason.
                Dim closedStatus = {"Won", "Lost"}.Contains(SilaCrmRules.Text(v, "Status"))
                If current Is Nothing OrElse SilaCrmRules.Text(v, "Status") <> CStr(current("Status")) Then
                    v("ClosedUtc") = If(closedStatus, CType(DateTime.UtcNow, Object), DBNull.Value)
                    If current IsNot Nothing AndAlso {"Won", "Lost"}.Contains(CStr(current("Status"))) AndAlso Not closedStatus AndAlso SilaCrmRules.Text(v, "Reason").Trim = "" Then Throw New ArgumentException("سبب إعادة فتح الفرصة مطلوب")
                End If
            ElseIf kind = "Activity" Then
                ' Priority exists only in the newer task schema; without it the key is dropped so
                ' that the generated SQL does not name a missing column.
                If TasksSchemaCached(c, tx) Then
                    If SilaCrmRules.Text(v, "Priority") = "" Then v("Priority") = "Normal"
                Else
                    v.Remove("Priority")
                End If
                SilaCrmRules.ValidateActivity(v)
                ' A linked deal or case must be visible and must belong to the activity's party.
                ' partyId is already set here because PartyId is in the Activity whitelist.
                For Each parent In {"Deal", "Case"}
                    Dim parentId = SilaCrmRules.Number(v, parent & "Id")
                    If parentId > 0 AndAlso CLng(ReadWithin(c, tx, parent, parentId, a)("PartyId")) <> partyId.Value Then Throw New ArgumentException("المتابعة تخص عميلًا مختلفًا")
                Next
                ' Moving the due date of an existing activity requires a ChangeReason.
                If current IsNot Nothing AndAlso CDate(current("DueDate")) <> CDate(v("DueDate")) AndAlso SilaCrmRules.Text(v, "ChangeReason").Trim = "" Then Throw New ArgumentException("سبب تغيير الموعد مطلوب")
                ' CompletedUtc is stamped when a new activity starts in a status other than Open
                ' or an Open one leaves Open, and it is cleared whenever the status is Open.
                ' Moving between two non-Open statuses keeps the earlier stamp.
                If SilaCrmRules.Text(v, "Status") <> "Open" AndAlso (current Is Nothing OrElse CStr(current("Status")) = "Open") Then v("CompletedUtc") = DateTime.UtcNow
                If SilaCrmRules.Text(v, "Status") = "Open" Then v("CompletedUtc") = DBNull.Value
            ElseIf kind = "Case" Then
                SilaCrmRules.ValidateCase(v)
                ' Moving a Solved or Closed case back to another status requires a ClosureReason
                ' and increments ReopenCount.
                If current IsNot Nothing AndAlso {"Solved", "Closed"}.Contains(CStr(current("Status"))) AndAlso Not {"Solved", "Closed"}.Contains(SilaCrmRules.Text(v, "Status")) Then
                    If SilaCrmRules.Text(v, "ClosureReason").Trim = "" Then Throw New ArgumentException("سبب إعادة الفتح مطلوب")
                    v("ReopenCount") = CInt(current("ReopenCount")) + 1
                End If
            ElseIf kind = "Party" Then
                ' CreditDays that is null, DBNull or blank becomes DBNull; otherwise it must
                ' convert to an integer from 0 to 365. Example: "30" is stored as 30, while "400"
                ' fails.
                If v.ContainsKey("CreditDays") Then
                    If v("CreditDays") Is Nothing OrElse IsDBNull(v("CreditDays")) OrElse Convert.ToString(v("CreditDays"), Globalization.CultureInfo.InvariantCulture).Trim = "" Then
                        v("CreditDays") = DBNull.Value
                    Else
                        Dim days = Convert.ToInt32(v("CreditDays"), Globalization.CultureInfo.InvariantCulture)
                        If days < 0 OrElse days > 365 Then Throw New ArgumentException("أيام الائتمان بين 0 و365")
                        v("CreditDays") = days
                    End If
                End If
                ' The column is dropped entirely when the visit schema is missing, since
                ' CreditDays is one of the columns that check looks for.
                If Not VisitsSchemaCached(c, tx) Then v.Remove("CreditDays")
                Dim treeId = SilaCrmRules.Number(v, "TreeID")
                ' accountGuard runs only when TreeID is positive and either the party is new or
                ' the value differs from the stored one, with a NULL stored TreeID counting as 0.
                If treeId > 0 AndAlso accountGuard IsNot Nothing AndAlso (current Is Nothing OrElse SilaCrmRules.Number(v, "TreeID") <> If(IsDBNull(current("TreeID")), 0, CLng(current("TreeID")))) Then accountGuard.Invoke(treeId)
                If SilaCrmRules.Text(v, "Phone") <> "" Then v("Phone") = VelratoWhatsAppE164.Normalize(SilaCrmRules.Text(v, "Phone"))
                ' A positive TreeID must exist in TblTree and must not be marked deleted.
                If SilaCrmRules.Number(v, "TreeID") > 0 AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeID=@id AND ISNULL(Del,0)<>1", "@id", SilaCrmRules.Number(v, "TreeID"))) <> 1 Then Throw New ArgumentException("الحساب المالي غير متاح")
            ElseIf kind = "Field" Then
                SilaCrmRules.ValidateField(v)
                ' A field's FieldType and EntityKind cannot change after creation.
                If current IsNot Nothing AndAlso (CStr(current("FieldType")) <> SilaCrmRules.Text(v, "FieldType") OrElse CStr(current("EntityKind")) <> SilaCrmRules.Text(v, "EntityKind")) Then Throw New ArgumentException("نوع الحقل وسياقه ثابتان؛ أضف حقلًا بديلًا")
            End If
            If kind = "Lookup" Then
                ' A blank ColorKey defaults to Primary; any other value must be one of the six
                ' fixed keys.
                If SilaCrmRules.Text(v, "ColorKey") = "" Then v("ColorKey") = "Primary"
                If Not {"Primary", "Info", "Success", "Warning", "Danger", "Neutral"}.Contains(SilaCrmRules.Text(v, "ColorKey")) Then Throw New ArgumentException("اختر لونًا من ألوان سيلا")
                ' A Stage lookup can be archived only when no unarchived Open or Deferred deal
                ' sits in it.
                If id > 0 AndAlso SilaCrmRules.Text(v, "Kind") = "Stage" AndAlso SilaCrmRules.Flag(v, "Archived") AndAlso Convert.ToInt32(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblCrmDeal WHERE StageId=@id AND Archived=0 AND Status IN('Open','Deferred')", "@id", id)) > 0 Then Throw New InvalidOperationException("انقل الفرص المفتوحة والمؤجلة قبل أرشفة المرحلة")
            End If
            If kind = "Lookup" AndAlso current IsNot Nothing AndAlso CStr(current("Kind")) <> SilaCrmRules.Text(v, "Kind") Then Throw New ArgumentException("نوع التصنيف ثابت")
            ' Owner-bearing kinds get UpdatedUtc, which Dashboard sorts deals by and TeamBoard
            ' reports as the last activity time.
            If editableFields.Contains("OwnerUser") Then v("UpdatedUtc") = DateTime.UtcNow
            Dim names = v.Keys.ToArray
            ' Column names come only from validated whitelist keys and fixed stamp names, each
            ' bracketed and paired with a matching @ parameter. The UPDATE repeats the RowVersion
            ' match; if another transaction changed the row, OUTPUT returns no row and
            ' ExecuteScalar yields Nothing.
            Dim sql = If(id = 0, "INSERT dbo.TblCrm" & kind & "(" & String.Join(",", names.Select(Function(n) "[" & n & "]")) & ") OUTPUT INSERTED.ID VALUES(" & String.Join(",", names.Select(Function(n) "@" & n)) & ")", "UPDATE dbo.TblCrm" & kind & " SET " & String.Join(",", names.Select(Function(n) "[" & n & "]=@" & n)) & " OUTPUT INSERTED.ID WHERE ID=@id AND RowVersion=@rv")
            Using command = Cmd(c, tx, sql)
                For Each key In names
                    command.Parameters.AddWithValue("@" & key, v(key))
                Next
                ' The RowVersion parameter is typed as Timestamp so that it compares as the binary
                ' row version.
                If id > 0 Then command.Parameters.AddWithValue("@id", id) : command.Parameters.Add("@rv", SqlDbType.Timestamp).Value = expectedVersion
                Dim result = command.ExecuteScalar()
                If result Is Nothing Then Throw New DBConcurrencyException("تعذر الحفظ؛ حدّث السجل")
                id = CLng(result)
            End Using
            ' A party's own events carry its new ID as their PartyId.
            If kind = "Party" Then partyId = id
            ' Assignment stamping runs after the write so that a new activity already has its ID.
            If kind = "Activity" AndAlso TasksSchemaCached(c, tx) Then StampAssignment(c, tx, id, partyId, v, current)
            If customValues IsNot Nothing Then SaveFieldsWithin(c, tx, kind, id, customValues)
            Dim changes As New List(Of String)
            ' Each changed column is listed as "Name: old → new", with an empty old side on
            ' insert. Timeline relies on this per-line format to mask ExpectedValue lines.
            For Each key In names
                If current Is Nothing OrElse Not Object.Equals(current(key), v(key)) Then changes.Add(key & ": " & If(current Is Nothing, "", Convert.ToString(current(key), Globalization.CultureInfo.InvariantCulture)) & " → " & Convert.ToString(v(key), Globalization.CultureInfo.InvariantCulture))
            Next
            Audit(c, tx, partyId, kind, id, If(current Is Nothing, "إضافة", "تعديل"), String.Join(Environment.NewLine, changes))
            tx.Commit()
            Return id
        End Using
    End Function

    ''' <summary>
    ''' Writes one TblCrmEvent row attributed to the actor, storing NULL when there is no party.
    ''' Because it runs in the caller's transaction, the event rolls back together with the change.
    ''' </summary>
    Private Sub Audit(c As SqlConnection, t As SqlTransaction, party As Long?, kind As String, id As Long, action As String, details As String)
        Execute(c, t, "INSERT dbo.TblCrmEvent(PartyId,EntityKind,EntityId,Action,Details,UserNo) VALUES(@p,@k,@id,@a,@d,@u)", "@p", If(party.HasValue, CType(party.Value, Object), DBNull.Value), "@k", kind, "@id", id, "@a", action, "@d", details, "@u", actor)
    End Sub

    ''' <summary>
    ''' Finds up to 20 visible, unarchived parties whose name contains the given name, or whose
    ''' phone or any contact's WhatsApp equals the phone. The phone is normalized when possible, and
    ''' a number that fails normalization is compared as typed. An empty name or phone disables that
    ''' half of the test.
    ''' </summary>
    Public Function DuplicateCandidates(name As String, phone As String) As DataTable
        Using c = OpenConnection()
            Dim a = Access(c, Nothing, False)
            Dim normalizedPhone = phone
            Try
                normalizedPhone = VelratoWhatsAppE164.Normalize(phone)
            Catch e As ArgumentException
            End Try
            Return Table(c, Nothing, "SELECT DISTINCT TOP(20) r.ID,r.Name,r.Phone FROM dbo.TblCrmParty r LEFT JOIN dbo.TblCrmContact x ON x.PartyId=r.ID WHERE r.Archived=0 AND " & Visibility("Party", a) & " AND ((@name<>N'' AND r.Name LIKE @like) OR (@phone<>N'' AND (r.Phone=@phone OR x.WhatsApp=@phone)))", "@name", name.Trim, "@like", "%" & name.Trim & "%", "@phone", normalizedPhone)
        End Using
    End Function

    Public Function Users() As DataTable
        Using c = OpenConnection()
            Dim a = Access(c, Nothing, True)
            ' Managers get every access row; others get their own and, for a Leader, their team's
            ' rows.
            Return Table(c, Nothing, "SELECT a.*,u.UserName FROM dbo.TblCrmAccess a JOIN dbo.TblUser u ON u.UserNo=a.UserNo WHERE " & If(a.IsManager, "1=1", "a.UserNo=@u OR (a.TeamId=@t AND @leader=1)"), "@u", actor, "@t", a.TeamId, "@leader", a.RoleCode = "Leader")
        End Using
    End Function

    ''' <summary>
    ''' Creates or updates one user's access row; only managers may do this, and never for user 0.
    ''' An update needs the RowVersion read earlier: with Nothing, RowVersion=NULL matches no row,
    ''' and a mismatch affects no row either, so both end in DBConcurrencyException.
    ''' </summary>
    Public Sub SaveUser(userNo As Long, expectedVersion As Byte(), data As SilaCrmAccess)
        Using c = OpenConnection(), t = c.BeginTransaction(IsolationLevel.Serializable)
            Dim activeManager = Access(c, t, True).IsManager
            If Not activeManager Then Throw New UnauthorizedAccessException
            SilaCrmService.EnsureWritable(c, t)
            If userNo <= 0 OrElse Not {"Employee", "Leader", "Manager"}.Contains(data.RoleCode) Then Throw New ArgumentException("مستخدم أو دور غير صحيح؛ مستخدم سيلا 0 لا يعدل")
            If Convert.ToInt32(Scalar(c, t, "SELECT COUNT(*) FROM dbo.TblUser WHERE UserNo=@u", "@u", userNo)) <> 1 Then Throw New ArgumentException("اختر مستخدمًا موجودًا في سيلا")
            Dim exists = Convert.ToInt32(Scalar(c, t, "SELECT COUNT(*) FROM dbo.TblCrmAccess WHERE UserNo=@u", "@u", userNo)) > 0
            Dim sql = If(exists, "UPDATE dbo.TblCrmAccess SET TeamId=@t,RoleCode=@r,CanAmounts=@a,CanExport=@x,CanSend=@s,CanArchive=@h,CanAssign=@g,Enabled=@e WHERE UserNo=@u AND RowVersion=@rv", "INSERT dbo.TblCrmAccess(UserNo,TeamId,RoleCode,CanAmounts,CanExport,CanSend,CanArchive,CanAssign,Enabled) VALUES(@u,@t,@r,@a,@x,@s,@h,@g,@e)")
            Using command = Cmd(c, t, sql, "@u", userNo, "@t", data.TeamId, "@r", data.RoleCode, "@a", data.CanAmounts, "@x", data.CanExport, "@s", data.CanSend, "@h", data.CanArchive, "@g", data.CanAssign, "@e", data.Enabled)
                command.Parameters.Add("@rv", SqlDbType.Timestamp).Value = If(expectedVersion Is Nothing, CType(DBNull.Value, Object), expectedVersion)
                If command.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException
            End Using
            Audit(c, t, Nothing, "Access", userNo, "تعديل صلاحيات", data.RoleCode & "; فريق=" & data.TeamId & "; إرسال=" & data.CanSend & "; مبالغ=" & data.CanAmounts & "; تصدير=" & data.CanExport & "; أرشفة=" & data.CanArchive & "; إسناد=" & data.CanAssign & "; مفعل=" & data.Enabled)
            t.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Manager-only list of every user except 0, for choosing who gets access.
    ''' </summary>
    Public Function UserCandidates() As DataTable
        Using c = OpenConnection()
            Dim activeManager = Access(c, Nothing, True).IsManager
            If Not activeManager Then Throw New UnauthorizedAccessException
            Return Table(c, Nothing, "SELECT UserNo AS ID,UserName AS Name FROM dbo.TblUser WHERE UserNo<>0 ORDER BY UserName")
        End Using
    End Function

    ''' <summary>
    ''' Returns the active custom field definitions of a kind, each with this record's value when
    ''' one exists. With id 0, the record access check is skipped.
    ''' </summary>
    Public Function Fields(kind As String, id As Long) As DataTable
        Using c = OpenConnection()
            Dim a = Access(c, Nothing)
            If id > 0 Then ReadWithin(c, Nothing, kind, id, a)
            Return Table(c, Nothing, "SELECT f.*,v.Value FROM dbo.TblCrmField f LEFT JOIN dbo.TblCrmFieldValue v ON v.FieldId=f.ID AND v.EntityId=@id WHERE f.EntityKind=@k AND f.Archived=0 ORDER BY f.ID", "@id", id, "@k", kind)
        End Using
    End Function

    ''' <summary>
    ''' Each entry maps a field ID to its text value. The field must be active and belong to this
    ''' kind, and the value must pass validation for the field's type and choices. It is then
    ''' upserted, UPDATE first and INSERT when no row was affected, and each value gets its own
    ''' audit event.
    ''' </summary>
    Private Sub SaveFieldsWithin(c As SqlConnection, t As SqlTransaction, kind As String, id As Long, values As IDictionary(Of Long, String))
        For Each entry In values
            Dim definition = Table(c, t, "SELECT * FROM dbo.TblCrmField WHERE ID=@id AND EntityKind=@k AND Archived=0", "@id", entry.Key, "@k", kind)
            If definition.Rows.Count <> 1 Then Throw New ArgumentException("الحقل الإضافي غير متاح")
            SilaCrmRules.ValidateValue(CStr(definition.Rows(0)("FieldType")), Convert.ToString(definition.Rows(0)("Choices")), entry.Value)
            Execute(c, t, "UPDATE dbo.TblCrmFieldValue SET Value=@v WHERE FieldId=@f AND EntityId=@id; IF @@ROWCOUNT=0 INSERT dbo.TblCrmFieldValue(FieldId,EntityId,Value) VALUES(@f,@id,@v)", "@v", entry.Value, "@f", entry.Key, "@id", id)
            Audit(c, t, If(kind = "Party", CType(id, Long?), Nothing), kind, id, "حقل إضافي", CStr(definition.Rows(0)("Name")) & "=" & entry.Value)
        Next
    End Sub

    ''' <summary>
    ''' Friend wrappers let other code in the assembly reuse the guarded connection, the actor's
    ''' rights and the visibility predicate without exposing them publicly.
    ''' </summary>
    Friend Function OpenForCustomerFile() As SqlConnection
        Return OpenConnection()
    End Function

    Friend Function AccessForCustomerFile(c As SqlConnection) As SilaCrmAccess
        Return Access(c, Nothing, False)
    End Function

    Friend Shared Function VisibilityWhereForCustomerFile(kind As String, userAccess As SilaCrmAccess) As String
        Return Visibility(kind, userAccess)
    End Function

    Private Shared Function RelationshipScope(a As SilaCrmAccess, aliasName As String,
                                              Optional partyFile As Boolean = False) As String
        Dim checks As New List(Of String)
        For Each kind In {"Party", "Contact", "Deal", "Activity", "Case"}
            Dim partyExpression = If(kind = "Party", "r.ID", "r.PartyId")
            checks.Add("(" & aliasName & ".EntityKind='" & kind & "' AND " &
                       aliasName & ".EntityId IN(SELECT r.ID FROM dbo.TblCrm" & kind & " r WHERE " &
                       Visibility(kind, a) &
                       If(partyFile, " AND " & partyExpression & "=@id", "") & "))")
        Next
        Return "(" & String.Join(" OR ", checks) & ")"
    End Function

    ''' <summary>
    ''' Returns a record's history, newest first. For a party, it gathers the events of the party
    ''' and of all its visible contacts, deals, activities and cases; for other kinds, only that
    ''' record's events. User 0 without a TblUser row gets a fixed label, and other unknown users
    ''' are shown by number.
    ''' </summary>
    Public Function Timeline(kind As String, id As Long) As DataTable
        Using c = OpenConnection()
            Dim a = Access(c, Nothing, False)
            ReadWithin(c, Nothing, kind, id, a)
            Dim result = Table(c, Nothing,
                "SELECT e.OccurredUtc,e.EntityKind,e.EntityId,e.Action,e.Details,e.UserNo,COALESCE(u.UserName,CASE WHEN e.UserNo=0 THEN N'مدير النظام' ELSE CONVERT(nvarchar(20),e.UserNo) END) AS UserName FROM dbo.TblCrmEvent e LEFT JOIN dbo.TblUser u ON u.UserNo=e.UserNo WHERE " &
                If(kind = "Party", RelationshipScope(a, "e", True),
                   "e.EntityKind=@k AND e.EntityId=@id") & " ORDER BY e.ID DESC", "@k", kind, "@id", id)
            If Not a.CanAmounts Then ' Old history may contain amounts recorded before this access preference.
                For Each entry As DataRow In result.Rows
                    ' The pattern is multiline, so only lines that begin with "ExpectedValue:" are
                    ' masked, matching the per-line format Save writes.
                    entry("Details") = System.Text.RegularExpressions.Regex.Replace(CStr(entry("Details")), "(?m)^ExpectedValue:.*$", "المبلغ: محجوب")
                Next
            End If
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Records a manual interaction note as an audit event on a visible record and its party. A
    ''' Party is its own party, while other kinds read their PartyId column.
    ''' </summary>
    Public Sub LogInteraction(kind As String, id As Long, summary As String)
        If String.IsNullOrWhiteSpace(summary) Then Throw New ArgumentException("ملخص التواصل مطلوب")
        Using c = OpenConnection(), t = c.BeginTransaction
            Dim a = Access(c, t, False)
            Dim current = ReadWithin(c, t, kind, id, a)
            EnsureWritable(c, t)
            Audit(c, t, If(kind = "Party", id, CLng(current("PartyId"))), kind, id, "تواصل مسجل يدويًا بواسطة الموظف", summary)
            t.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Message history joined with outbox status; returns an empty table when this database has no
    ''' outbox table. Party scope works as in Timeline.
    ''' </summary>
    Public Function Messages(kind As String, id As Long) As DataTable
        Using c = OpenConnection()
            Dim a = Access(c, Nothing, False)
            ReadWithin(c, Nothing, kind, id, a)
            If Convert.ToInt32(Scalar(c, Nothing, "SELECT COUNT(*) FROM sys.tables WHERE name='TblWhatsAppOutbox'")) = 0 Then Return New DataTable
            Return Table(c, Nothing, "SELECT m.CreatedUtc,m.Recipient,o.MessageText,o.JobStatus,o.UserMessage,o.DiagnosticCode,o.ProviderMessageId,m.RequestId FROM dbo.TblCrmMessage m LEFT JOIN dbo.TblWhatsAppOutbox o ON o.RequestId=m.RequestId WHERE " & If(kind = "Party", RelationshipScope(a, "m", True), "m.EntityKind=@k AND m.EntityId=@id") & " ORDER BY m.CreatedUtc DESC", "@k", kind, "@id", id)
        End Using
    End Function

    ''' <summary>
    ''' Runs one named report within the caller's Scope. Period reports use the half-open range from
    ''' fromUtc inclusive to toUtc exclusive.
    ''' </summary>
    Public Function Report(name As String, fromUtc As Date, toUtc As Date) As DataTable
        If toUtc <= fromUtc Then Throw New ArgumentException("الفترة غير صحيحة")
        Using c = OpenConnection()
            Dim a = Access(c, Nothing, False)
            Dim sql As String
            Select Case name
                Case "Due"
                    ' Due labels open activities by comparing DueDate with today's and tomorrow's
                    ' local midnight, both converted to UTC.
                    sql = "SELECT r.ID,r.PartyId,r.Name,r.DueDate,r.OwnerUser,CASE WHEN r.DueDate<@today THEN N'متأخر' WHEN r.DueDate<@tomorrow THEN N'اليوم' ELSE N'قادم' END AS Timing FROM dbo.TblCrmActivity r WHERE r.Archived=0 AND r.Status='Open' AND " & Scope(a, "r") & " ORDER BY r.DueDate"
                Case "NoNext"
                    ' Lists open or deferred deals that have no open, unarchived activity linked
                    ' to them.
                    sql = "SELECT r.ID,r.PartyId,r.Name,r.OwnerUser,r.Status,r.ResumeDate FROM dbo.TblCrmDeal r WHERE r.Archived=0 AND r.Status IN('Open','Deferred') AND " & Scope(a, "r") & " AND NOT EXISTS(SELECT 1 FROM dbo.TblCrmActivity x WHERE x.DealId=r.ID AND x.Status='Open' AND x.Archived=0) ORDER BY r.ID DESC"
                Case "Pipeline"
                    ' Groups by stage, owner and currency; the sum column is added only with
                    ' amount rights, so the result's columns differ by user.
                    sql = "SELECT s.Name AS Stage,r.OwnerUser,r.CurrencyId,COUNT(*) AS DealCount" & If(a.CanAmounts, ",SUM(r.ExpectedValue) AS ExpectedValue", "") & " FROM dbo.TblCrmDeal r JOIN dbo.TblCrmLookup s ON s.ID=r.StageId WHERE r.Archived=0 AND r.Status IN('Open','Deferred') AND " & Scope(a, "r") & " GROUP BY s.Name,r.OwnerUser,r.CurrencyId"
                Case "Win"
                    ' NULLIF prevents division by zero when nothing closed in the period.
                    ' AverageDays skips deals never qualified, because DATEDIFF with a NULL gives
                    ' NULL and AVG ignores NULLs. Example: 4 closed and 3 won gives WinPercent
                    ' 75.00.
                    sql = "SELECT COUNT(*) AS ClosedCount,SUM(CASE WHEN r.Status='Won' THEN 1 ELSE 0 END) AS WonCount,CAST(100.0*SUM(CASE WHEN r.Status='Won' THEN 1 ELSE 0 END)/NULLIF(COUNT(*),0) AS decimal(10,2)) AS WinPercent,AVG(CAST(DATEDIFF(day,r.QualifiedUtc,r.ClosedUtc) AS decimal(18,2))) AS AverageDays FROM dbo.TblCrmDeal r WHERE r.Archived=0 AND r.Status IN('Won','Lost') AND r.ClosedUtc>=@f AND r.ClosedUtc<@t AND " & Scope(a, "r")
                Case "Sources"
                    sql = "SELECT ISNULL(s.Name,N'غير محدد') AS Source,COUNT(*) AS InquiryCount,SUM(CASE WHEN r.IsQualified=1 THEN 1 ELSE 0 END) AS QualifiedCount,SUM(CASE WHEN r.Status='Won' THEN 1 ELSE 0 END) AS WonCount FROM dbo.TblCrmDeal r LEFT JOIN dbo.TblCrmLookup s ON s.ID=r.SourceId WHERE r.Archived=0 AND r.CreatedUtc>=@f AND r.CreatedUtc<@t AND " & Scope(a, "r") & " GROUP BY s.Name"
                Case "Service"
                    sql = "SELECT r.Status,COUNT(*) AS CaseCount,SUM(CASE WHEN r.DueDate<SYSUTCDATETIME() AND r.Status NOT IN('Solved','Closed') THEN 1 ELSE 0 END) AS Overdue,SUM(r.ReopenCount) AS Reopened FROM dbo.TblCrmCase r WHERE r.Archived=0 AND " & Scope(a, "r") & " GROUP BY r.Status"
                Case "Messages"
                    If Convert.ToInt32(Scalar(c, Nothing, "SELECT COUNT(*) FROM sys.tables WHERE name='TblWhatsAppOutbox'")) = 0 Then Return New DataTable
                    ' Lists messages whose outbox job has one of two fixed status codes within the
                    ' period, visible through RelationshipScope without a party filter.
                    sql = "SELECT m.CreatedUtc,m.EntityKind,m.EntityId,o.JobStatus,o.DiagnosticCode,o.UserMessage FROM dbo.TblCrmMessage m JOIN dbo.TblWhatsAppOutbox o ON o.RequestId=m.RequestId WHERE o.JobStatus IN(5,6) AND m.CreatedUtc>=@f AND m.CreatedUtc<@t AND " & RelationshipScope(a, "m", False) & " ORDER BY m.CreatedUtc DESC"
                Case Else
                    Throw New ArgumentException("تقرير غير معروف")
            End Select
            ' Every report binds the same parameter set, including names its SQL does not
            ' reference.
            Return Table(c, Nothing, sql, "@f", fromUtc, "@t", toUtc, "@today", DateTime.Today.ToUniversalTime(), "@tomorrow", DateTime.Today.AddDays(1).ToUniversalTime(), "@u", actor, "@manager", a.IsManager)
        End Using
    End Function

    ''' <summary>
    ''' Throws unless the caller has CanExport; ExportArchiveFile calls it first.
    ''' </summary>
    Public Sub DemandExport()
        Using c = OpenConnection()
            If Not Access(c, Nothing, False).CanExport Then Throw New UnauthorizedAccessException("لا تملك صلاحية التصدير")
        End Using
    End Sub

    Public Function Documents(kind As String, id As Long) As DataTable
        Using c = OpenConnection()
            Dim a = Access(c, Nothing, False)
            ReadWithin(c, Nothing, kind, id, a)
            ' Linked documents, newest first; party scope works as in Timeline.
            Return Table(c, Nothing, "SELECT d.* FROM dbo.TblCrmDocument d WHERE " & If(kind = "Party", RelationshipScope(a, "d", True), "d.EntityKind=@k AND d.EntityId=@id") & " ORDER BY d.ID DESC", "@k", kind, "@id", id)
        End Using
    End Function

    ''' <summary>
    ''' Links a saved document to a record. The document must exist, must not be deleted and must
    ''' carry the same TreeID as the record's party, so a party without an account cannot link
    ''' documents. Linking the same document twice commits without change or audit.
    ''' </summary>
    Public Sub LinkDocument(kind As String, id As Long, documentType As Integer, documentId As Long, caption As String)
        If documentId <= 0 OrElse documentType <= 0 OrElse String.IsNullOrWhiteSpace(caption) Then Throw New ArgumentException("حدد مستندًا محفوظًا")
        Using c = OpenConnection(), t = c.BeginTransaction(IsolationLevel.Serializable)
            If documentGuard IsNot Nothing Then documentGuard(documentType, documentId)
            Dim a = Access(c, t, False)
            Dim current = ReadWithin(c, t, kind, id, a)
            EnsureWritable(c, t)
            Dim effectivePartyId As Long = If(kind = "Party", id, CLng(current("PartyId")))
            Dim party = ReadWithin(c, t, "Party", effectivePartyId, a)
            Dim owner = Table(c, t, "SELECT TreeID FROM dbo.TblFatora WHERE FatoraID=@id AND DocumentType=@type AND ISNULL(Del,0)<>1", "@id", documentId, "@type", documentType)
            If owner.Rows.Count <> 1 OrElse IsDBNull(party("TreeID")) OrElse CLng(owner.Rows(0)("TreeID")) <> CLng(party("TreeID")) Then Throw New ArgumentException("المستند غير متاح أو لا يخص حساب العميل")
            ' The duplicate key is entity, current database name, document type and document id.
            ' The INSERT repeats this test inside the same serializable transaction.
            If Convert.ToInt32(Scalar(c, t, "SELECT COUNT(*) FROM dbo.TblCrmDocument WHERE EntityKind=@k AND EntityId=@id AND DatabaseName=DB_NAME() AND DocumentType=@type AND DocumentId=@doc", "@k", kind, "@id", id, "@type", documentType, "@doc", documentId)) > 0 Then t.Commit() : Return
            ' PeriodLabel is the current year of the database server's clock.
            Execute(c, t, "IF NOT EXISTS(SELECT 1 FROM dbo.TblCrmDocument WHERE EntityKind=@k AND EntityId=@id AND DatabaseName=DB_NAME() AND DocumentType=@type AND DocumentId=@doc) INSERT dbo.TblCrmDocument(PartyId,EntityKind,EntityId,DatabaseName,DocumentType,DocumentId,Caption,PeriodLabel) VALUES(@p,@k,@id,DB_NAME(),@type,@doc,@caption,CONVERT(nvarchar(100),YEAR(GETDATE())))", "@p", effectivePartyId, "@k", kind, "@id", id, "@type", documentType, "@doc", documentId, "@caption", caption)
            Audit(c, t, CType(effectivePartyId, Long?), kind, id, "ربط مستند", caption & " / " & documentType & " / " & documentId)
            t.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Hook for WhatsApp enqueue requests: only SourceKind values starting with "CRM." are checked,
    ''' and all others pass through untouched. SourceId must be "entityId:contactId"; for example,
    ''' "CRM.Deal" with "12:34" gives kind Deal, entity 12 and contact 34. The request is checked as
    ''' the requesting user, recorded in TblCrmMessage and audited in the caller's transaction.
    ''' </summary>
    Public Shared Sub GuardWhatsAppEnqueue(c As SqlConnection, t As SqlTransaction, request As SilaWhatsAppEnqueueRequest)
        If (request.SourceKind IsNot Nothing) AndAlso (request.SourceKind.StartsWith("CRM.", StringComparison.Ordinal)) Then
            If Not request.UserId.HasValue Then Throw New UnauthorizedAccessException
            Dim parts = If(request.SourceId, "").Split(":"c)
            Dim entityId As Long, contactId As Long
            If parts.Length <> 2 OrElse Not Long.TryParse(parts(0), entityId) OrElse Not Long.TryParse(parts(1), contactId) Then Throw New ArgumentException("مرجع رسالة CRM غير صحيح")
            Dim kind = request.SourceKind.Substring(4)
            ' The second instance is built without any guards and is only used through
            ' CheckMessage and Audit, which work on the caller's connection and transaction.
            Dim service As New SilaCrmService(c.ConnectionString, request.UserId.Value)
            Dim partyId = service.CheckMessage(c, t, kind, entityId, contactId, request.RecipientE164)
            If Not SilaCrmService.CustomerOnlyAllowed(c, partyId, t) Then Throw New UnauthorizedAccessException("الإرسال من علاقات العملاء للعملاء فقط.")
            If String.IsNullOrWhiteSpace(request.Text) AndAlso request.Attachment Is Nothing Then Throw New ArgumentException("الرسالة فارغة")
            If SilaCrmRules.HasUnresolvedTokens(request.Text) Then Throw New ArgumentException("أكمل بيانات القالب قبل الإرسال")
            Execute(c, t, "INSERT dbo.TblCrmMessage(RequestId,PartyId,EntityKind,EntityId,ContactId,Recipient,UserNo) VALUES(@r,@p,@k,@id,@contact,@phone,@u)", "@r", request.RequestId, "@p", partyId, "@k", kind, "@id", entityId, "@contact", contactId, "@phone", VelratoWhatsAppE164.Normalize(request.RecipientE164), "@u", request.UserId.Value)
            service.Audit(c, t, partyId, kind, entityId, "إضافة رسالة إلى طابور واتساب", request.RequestId.ToString)
        End If
    End Sub

    ' Customer-only policy for WhatsApp messages sent from customer relations.
    Friend Shared Function CustomerOnlyAllowed(c As SqlConnection, partyId As Long,
                                               Optional t As SqlTransaction = Nothing) As Boolean
        ' A party with no account is judged by its linked card: no card or a missing card allows
        ' sending; otherwise a customer account, or the absence of a supplier account, allows it.
        Dim party = Table(c, t, "SELECT TreeID, PartyID FROM dbo.TblCrmParty WHERE ID=@id", "@id", partyId)
        If party.Rows.Count <> 1 Then Return False
        Dim row0 = party.Rows(0)
        Dim accountId = If(IsDBNull(row0("TreeID")), 0L, CLng(row0("TreeID")))
        Dim customerRoot As Long
        If accountId <= 0 Then
            If IsDBNull(row0("PartyID")) Then Return True
            Dim crmCard = Table(c, t, "SELECT ISNULL(CustomerTreeID,0) AS CustomerTreeID,ISNULL(SupplierTreeID,0) AS SupplierTreeID FROM dbo.TblParty WHERE PartyID=@card AND ISNULL(Del,0)<>1", "@card", CLng(row0("PartyID")))
            If crmCard.Rows.Count = 0 Then Return True
            Return CLng(crmCard.Rows(0)("CustomerTreeID")) > 0 OrElse Not CLng(crmCard.Rows(0)("SupplierTreeID")) > 0
        End If
        ' With an account, a customer root is read from TreeDr's TreeID_Customer column when that
        ' column is present and not null. Without a TreeParentID column only an exact match with
        ' the root counts; otherwise the ancestor chain is searched.
        customerRoot = 0
        If TreeDr IsNot Nothing AndAlso TreeDr.Table IsNot Nothing AndAlso TreeDr.Table.Columns.Contains("TreeID_Customer") AndAlso Not IsDBNull(TreeDr("TreeID_Customer")) Then customerRoot = CLng(OBJ.ToDec(TreeDr("TreeID_Customer"), Nothing))
        If customerRoot > 0 Then
            Dim parentAvailable = SilaAccountCardMembership.IsAvailable(c, t)
            If IsDBNull(Scalar(c, t, "SELECT COL_LENGTH('dbo.TblTree','TreeParentID')")) Then
                If accountId = customerRoot Then Return True
            Else
                Dim parentExpression = SilaAccountCardMembership.ParentExpression(parentAvailable, "a")
                ' The recursive CTE starts at the account and follows the parent expression
                ' upward; reaching the root means the account sits under it. MAXRECURSION 100
                ' makes a chain deeper than that raise an SQL error rather than recurse without
                ' end.
                If Convert.ToInt32(Scalar(c, t, ";WITH parents AS(SELECT a.TreeID," & parentExpression & " AS ParentID FROM dbo.TblTree a WHERE a.TreeID=@tree UNION ALL SELECT a.TreeID," & parentExpression & " FROM dbo.TblTree a JOIN parents p ON p.ParentID=a.TreeID) SELECT CASE WHEN EXISTS(SELECT 1 FROM parents WHERE TreeID=@root) THEN 1 ELSE 0 END OPTION(MAXRECURSION 100)", "@tree", accountId, "@root", customerRoot)) = 1 Then Return True
            End If
        End If
        ' As a fallback, a card with a customer account allows sending; otherwise it is allowed
        ' only when no customer root is configured.
        If Not IsDBNull(row0("PartyID")) Then
            Dim owner = Scalar(c, t, "SELECT CustomerTreeID FROM dbo.TblParty WHERE PartyID=@card AND ISNULL(Del,0)<>1", "@card", CLng(row0("PartyID")))
            If owner IsNot Nothing AndAlso Not IsDBNull(owner) AndAlso CLng(owner) > 0 Then Return True
        End If
        Return customerRoot <= 0
    End Function

    ''' <summary>
    ''' Validates one CRM send and returns the party ID. The caller needs CanSend and, unless user
    ''' 0, a security group with the WhatsApp permission. The source record, its party and the
    ''' contact must be visible and unarchived, and the contact must belong to that party, be
    ''' Requested or Consented with evidence, and have a normalized WhatsApp equal to the normalized
    ''' recipient.
    ''' </summary>
    Private Function CheckMessage(c As SqlConnection, t As SqlTransaction, kind As String, id As Long, contactId As Long, recipient As String) As Long
        If Not {"Party", "Deal", "Activity", "Case"}.Contains(kind) Then Throw New ArgumentException("مصدر CRM غير صحيح")
        Dim a = Access(c, t, False)
        If Not a.CanSend Then Throw New UnauthorizedAccessException("لا تملك صلاحية إرسال CRM")
        If actor <> 0 AndAlso Convert.ToInt32(Scalar(c, t, "SELECT COUNT(*) FROM dbo.TblUser u JOIN dbo.TblSecurity s ON s.GroupNo=u.GroupNo WHERE u.UserNo=@u AND ISNULL(s.BarWhatsApp,0)<>0", "@u", actor)) <> 1 Then Throw New UnauthorizedAccessException("سحبت صلاحية واتساب من المستخدم")
        EnsureWritable(c, t)
        Dim r = ReadWithin(c, t, kind, id, a)
        If CBool(r("Archived")) Then Throw New InvalidOperationException("المصدر مؤرشف")
        Dim partyId As Long = If(kind = "Party", id, CLng(r("PartyId")))
        If CBool(ReadWithin(c, t, "Party", partyId, a)("Archived")) Then Throw New InvalidOperationException("العميل مؤرشف")
        Dim contact = ReadWithin(c, t, "Contact", contactId, a)
        If CLng(contact("PartyId")) <> partyId OrElse CBool(contact("Archived")) OrElse Not {"Requested", "Consented"}.Contains(CStr(contact("Consent"))) OrElse String.IsNullOrWhiteSpace(Convert.ToString(contact("Evidence"))) Then Throw New UnauthorizedAccessException("جهة الاتصال غير متاحة أو أوقفت التواصل أو لم يوثق طلبها")
        If VelratoWhatsAppE164.Normalize(Convert.ToString(contact("WhatsApp"))) <> VelratoWhatsAppE164.Normalize(recipient) Then Throw New InvalidOperationException("تغير رقم جهة الاتصال؛ راجع المستلم")
        Return partyId
    End Function

    ''' <summary>
    ''' Reruns CheckMessage at dispatch time as the user who queued the message, so any change since
    ''' queuing to rights, consent or the number blocks the send. A missing message row gives False,
    ''' and any exception from the checks is also turned into False.
    ''' </summary>
    Public Shared Function AllowWhatsAppDispatch(c As SqlConnection, requestId As Guid) As Boolean
        Try
            Dim row = Table(c, Nothing, "SELECT * FROM dbo.TblCrmMessage WHERE RequestId=@r", "@r", requestId)
            If row.Rows.Count <> 1 Then Return False
            Dim m = row.Rows(0)
            Dim service As New SilaCrmService(c.ConnectionString, CLng(m("UserNo")))
            service.CheckMessage(c, Nothing, CStr(m("EntityKind")), CLng(m("EntityId")), CLng(m("ContactId")), CStr(m("Recipient")))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Loads the deal board summaries, stages and open deals for the current filters.
    Public Function Dashboard(fromUtc As Date, toUtc As Date, search As String, owner As Long, source As Long, noNextOnly As Boolean, Optional tag As Long = 0) As DataSet
        ' The period affects only won, lost and closing-time figures; open deals are counted
        ' regardless of dates.
        If toUtc <= fromUtc Then Throw New ArgumentException("الفترة غير صحيحة")
        Using c = OpenConnection()
            Dim userAccess = Access(c, Nothing, False)
            Dim noNextSql = "NOT EXISTS(SELECT 1 FROM dbo.TblCrmActivity x WHERE x.DealId=r.ID AND x.Archived=0 AND x.Status='Open')"
            ' Every query shares this scope and one args array. owner below 0 means all owners,
            ' source 0 and tag 0 mean any, and an empty search means no text filter; otherwise
            ' search matches the deal name or the party name by CHARINDEX.
            Dim boardScope = "r.Archived=0 AND " & Scope(userAccess, "r") & " AND (@owner<0 OR r.OwnerUser=@owner) AND (@source=0 OR r.SourceId=@source) AND (@search=N'' OR CHARINDEX(@search,r.Name)>0 OR EXISTS(SELECT 1 FROM dbo.TblCrmParty p WHERE p.ID=r.PartyId AND CHARINDEX(@search,p.Name)>0))" & If(noNextOnly, " AND r.Status IN('Open','Deferred') AND " & noNextSql, "")
            boardScope &= " AND (@tag=0 OR r.TagId=@tag)" ' The optional tag narrows the deal navigation.
            Dim args = New Object() {"@owner", owner, "@source", source, "@tag", tag, "@search", If(search, "").Trim, "@f", fromUtc, "@t", toUtc}
            Dim result As New DataSet
            Dim add = Sub(name As String, sql As String)
                          Dim t = Table(c, Nothing, sql, args)
                          t.TableName = name
                          result.Tables.Add(t)
                      End Sub
            ' WonCount and LostCount apply the period to ClosedUtc, while TotalCount, OpenCount
            ' and DeferredCount cover the whole filtered board.
            add("Summary", "SELECT COUNT(*) AS TotalCount,COALESCE(SUM(CASE WHEN r.Status='Open' THEN 1 ELSE 0 END),0) AS OpenCount,COALESCE(SUM(CASE WHEN r.Status='Deferred' THEN 1 ELSE 0 END),0) AS DeferredCount,COALESCE(SUM(CASE WHEN r.Status='Won' AND r.ClosedUtc>=@f AND r.ClosedUtc<@t THEN 1 ELSE 0 END),0) AS WonCount,COALESCE(SUM(CASE WHEN r.Status='Lost' AND r.ClosedUtc>=@f AND r.ClosedUtc<@t THEN 1 ELSE 0 END),0) AS LostCount,AVG(CASE WHEN r.Status IN('Won','Lost') AND r.ClosedUtc>=@f AND r.ClosedUtc<@t THEN CONVERT(decimal(18,2),DATEDIFF(day,r.QualifiedUtc,r.ClosedUtc)) END) AS AverageDays FROM dbo.TblCrmDeal r WHERE " & boardScope)
            add("NoNext", "SELECT COUNT(*) AS TotalCount FROM dbo.TblCrmDeal r WHERE " & boardScope & " AND r.Status IN('Open','Deferred') AND " & noNextSql)
            ' The deal filters sit in the LEFT JOIN so that empty stages still appear with a count
            ' of 0; HAVING keeps archived stages only while they still hold matching deals.
            add("Stages", "SELECT s.ID,s.Name,s.SortOrder,s.Archived,s.ColorKey,s.RowVersion,COUNT(r.ID) AS DealCount FROM dbo.TblCrmLookup s LEFT JOIN dbo.TblCrmDeal r ON r.StageId=s.ID AND r.Status IN('Open','Deferred') AND " & boardScope & " WHERE s.Kind='Stage' GROUP BY s.ID,s.Name,s.SortOrder,s.Archived,s.ColorKey,s.RowVersion HAVING s.Archived=0 OR COUNT(r.ID)>0 ORDER BY s.SortOrder,s.ID")
            ' At most 200 open or deferred deals, most recently updated first, where NextDue is
            ' the earliest due date among open activities. Amount and currency columns are added
            ' only with amount rights.
            add("Deals", "SELECT TOP(200) r.ID,r.PartyId,r.Name,p.Name AS CustomerName,r.StageId,r.Status,r.Priority,r.TagId,tag.Name AS TagName,tag.ColorKey AS TagColor,r.OwnerUser,CASE WHEN r.OwnerUser=0 THEN N'مسؤول سيلا' ELSE COALESCE(u.UserName,N'مستخدم') END AS OwnerName,r.RowVersion,r.ExpectedDate,(SELECT MIN(x.DueDate) FROM dbo.TblCrmActivity x WHERE x.DealId=r.ID AND x.Archived=0 AND x.Status='Open') AS NextDue" & If(userAccess.CanAmounts, ",r.ExpectedValue,r.CurrencyId,curr.CurrName", "") & " FROM dbo.TblCrmDeal r JOIN dbo.TblCrmParty p ON p.ID=r.PartyId LEFT JOIN dbo.TblCrmLookup tag ON tag.ID=r.TagId LEFT JOIN dbo.TblUser u ON u.UserNo=r.OwnerUser LEFT JOIN dbo.TblCurrency curr ON curr.CurrID=r.CurrencyId WHERE " & boardScope & " AND r.Status IN('Open','Deferred') ORDER BY r.UpdatedUtc DESC,r.ID DESC")
            add("Sources", "SELECT COALESCE(s.Name,N'غير محدد') AS Source,COUNT(*) AS DealCount,SUM(CASE WHEN r.Status='Won' AND r.ClosedUtc>=@f AND r.ClosedUtc<@t THEN 1 ELSE 0 END) AS WonCount FROM dbo.TblCrmDeal r LEFT JOIN dbo.TblCrmLookup s ON s.ID=r.SourceId WHERE " & boardScope & " GROUP BY s.Name ORDER BY DealCount DESC")
            add("Owners", "SELECT CASE WHEN r.OwnerUser=0 THEN N'مسؤول سيلا' ELSE COALESCE(u.UserName,N'مستخدم') END AS OwnerName,COUNT(*) AS DealCount,SUM(CASE WHEN r.Status IN('Open','Deferred') THEN 1 ELSE 0 END) AS OpenCount FROM dbo.TblCrmDeal r LEFT JOIN dbo.TblUser u ON u.UserNo=r.OwnerUser WHERE " & boardScope & " GROUP BY r.OwnerUser,u.UserName ORDER BY DealCount DESC")
            ' The Values table is added only for users who may see amounts, so callers must check
            ' that it exists.
            If userAccess.CanAmounts Then add("Values", "SELECT curr.CurrName,COUNT(*) AS DealCount,SUM(r.ExpectedValue) AS ExpectedValue FROM dbo.TblCrmDeal r LEFT JOIN dbo.TblCurrency curr ON curr.CurrID=r.CurrencyId WHERE " & boardScope & " AND r.Status IN('Open','Deferred') AND r.ExpectedValue IS NOT NULL GROUP BY curr.CurrName,r.CurrencyId")
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Moves a deal to another stage by dragging. Only Open deals move this way. Save merges all
    ''' other columns from the stored row and repeats the version check, so the version passed must
    ''' be the one the board read.
    ''' </summary>
    Public Sub MoveOpportunity(id As Long, version As Byte(), stageId As Long)
        If CStr(Read("Deal", id)("Status")) <> "Open" Then Throw New InvalidOperationException("النقل بالسحب للفرص المفتوحة. افتح البطاقة لتوثيق الرجوع من التأجيل أو إعادة فتح فرصة مغلقة.")
        Save("Deal", id, version, New Dictionary(Of String, Object) From {{"StageId", stageId}})
    End Sub

    ''' <summary>
    ''' Rewrites the SortOrder of every active stage from the order of the given rows. Example: rows
    ''' in order 5, 2, 9 give SortOrder 10, 20 and 30 to IDs 5, 2 and 9.
    ''' </summary>
    Public Sub ReorderStages(stages As DataTable)
        Using c = OpenConnection(), t = c.BeginTransaction(IsolationLevel.Serializable)
            Dim a = Access(c, t, False)
            EnsureWritable(c, t)
            If Not a.IsManager Then Throw New UnauthorizedAccessException("ترتيب المراحل للمدير")
            Dim current = Table(c, t, "SELECT ID,RowVersion FROM dbo.TblCrmLookup WHERE Kind='Stage' AND Archived=0")
            ' Both the row count and the distinct-ID count must equal the number of active stages,
            ' so a duplicate ID lowers the distinct count and fails the call.
            If stages.Rows.Count <> current.Rows.Count OrElse stages.AsEnumerable.Select(Function(r) CLng(r("ID"))).Distinct.Count <> current.Rows.Count Then Throw New DBConcurrencyException("تغيرت المراحل؛ حدّث اللوحة")
            For index = 0 To stages.Rows.Count - 1
                Dim row = stages.Rows(index)
                Dim found = current.Select("ID=" & CStr(CLng(row("ID"))))
                ' Each supplied row must carry the stage's current RowVersion; one stale row
                ' aborts the whole reorder.
                If found.Length <> 1 OrElse Not DirectCast(found(0)("RowVersion"), Byte()).SequenceEqual(DirectCast(row("RowVersion"), Byte())) Then Throw New DBConcurrencyException("عدّل مستخدم آخر المراحل؛ حدّث اللوحة")
                Execute(c, t, "UPDATE dbo.TblCrmLookup SET SortOrder=@sort WHERE ID=@id", "@sort", (index + 1) * 10, "@id", row("ID"))
            Next
            ' Logged once under entity 0, with the new ID order as the details.
            Audit(c, t, Nothing, "Lookup", 0, "ترتيب المراحل", String.Join(",", stages.AsEnumerable.Select(Function(r) CStr(r("ID")))))
            t.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the actor's own named preferences of kind Filter or Board.
    ''' </summary>
    Public Function Preferences(kind As String) As DataTable
        If Not {"Filter", "Board"}.Contains(kind) Then Throw New ArgumentException("نوع التفضيل غير صحيح")
        Using c = OpenConnection()
            Access(c, Nothing, False) ' Filters and preferences belong to the signed-in worker only.
            Return Table(c, Nothing, "SELECT Name,Value,RowVersion FROM dbo.TblCrmPreference WHERE UserNo=@u AND Kind=@kind ORDER BY Name", "@u", actor, "@kind", kind)
        End Using
    End Function

    Public Sub SavePreference(kind As String, name As String, value As String, version As Byte())
        If Not {"Filter", "Board"}.Contains(kind) OrElse String.IsNullOrWhiteSpace(name) OrElse name.Length > 100 OrElse value.Length > 16000 Then Throw New ArgumentException("بيانات التفضيل غير صحيحة")
        Using c = OpenConnection(), t = c.BeginTransaction(IsolationLevel.Serializable)
            Access(c, t, False)
            EnsureWritable(c, t)
            ' Creates a preference when no row exists and the version is Nothing; updates it only
            ' when the supplied RowVersion equals the stored one. A non-null version for a missing
            ' row, or a mismatch, raises DBConcurrencyException.
            Dim rows = Table(c, t, "SELECT RowVersion FROM dbo.TblCrmPreference WHERE UserNo=@u AND Kind=@k AND Name=@n", "@u", actor, "@k", kind, "@n", name)
            If rows.Rows.Count = 0 Then
                If version IsNot Nothing Then Throw New DBConcurrencyException("التفضيل لم يعد متاحًا؛ حدّث القائمة")
                Execute(c, t, "INSERT dbo.TblCrmPreference(UserNo,Kind,Name,Value) VALUES(@u,@k,@n,@v)", "@u", actor, "@k", kind, "@n", name, "@v", value)
            ElseIf version Is Nothing OrElse Not DirectCast(rows.Rows(0)("RowVersion"), Byte()).SequenceEqual(version) Then
                Throw New DBConcurrencyException("تغير التفضيل من جلسة أخرى؛ حدّث القائمة")
            Else
                Execute(c, t, "UPDATE dbo.TblCrmPreference SET Value=@v WHERE UserNo=@u AND Kind=@k AND Name=@n", "@u", actor, "@k", kind, "@n", name, "@v", value)
            End If
            t.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Deletes only the actor's Filter preferences, and only while the RowVersion still matches;
    ''' zero affected rows raises DBConcurrencyException.
    ''' </summary>
    Public Sub DeletePreference(name As String, version As Byte())
        Using c = OpenConnection(), t = c.BeginTransaction(IsolationLevel.Serializable)
            Access(c, t, False)
            EnsureWritable(c, t)
            Using command = Cmd(c, t, "DELETE dbo.TblCrmPreference WHERE UserNo=@u AND Kind='Filter' AND Name=@n AND RowVersion=@v", "@u", actor, "@n", name, "@v", version)
                If command.ExecuteNonQuery <> 1 Then Throw New DBConcurrencyException("تغير الفلتر؛ حدّث القائمة")
            End Using
            t.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Lists the attachment entries of a visible record, with SavedAt converted to UTC. The store
    ''' is addressed by the record ID and an archive type derived from the kind.
    ''' </summary>
    Public Function ArchiveFiles(kind As String, id As Long) As DataTable
        Dim a As SilaCrmAccess
        Using c = OpenConnection()
            a = Access(c, Nothing, False)
            ReadWithin(c, Nothing, kind, id, a)
        End Using ' The connection is released before the archive store is listed.
        Dim result As New DataTable
        result.Columns.Add("ID", GetType(Long)) : result.Columns.Add("FileName") : result.Columns.Add("SavedAt", GetType(Date))
        Dim store As New SilaArchiveStore(cs, id, SilaCrmDesktop.ArchiveType(kind), actor)
        For Each entry In store.List
            result.Rows.Add(entry.IDNumber, entry.FileName, entry.SavedAt.ToUniversalTime)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Adds a file of at most 20 MB (20 × 1024 × 1024 = 20,971,520 bytes) to a visible, unarchived
    ''' record through a staging copy. The audit row is written without a transaction, after the
    ''' store insert has completed.
    ''' </summary>
    Public Sub AddArchiveFile(kind As String, id As Long, path As String)
        Using c = OpenConnection()
            Dim a = Access(c, Nothing, False)
            Dim current = ReadWithin(c, Nothing, kind, id, a)
            EnsureWritable(c, Nothing)
            If CBool(current("Archived")) Then Throw New InvalidOperationException("السجل مؤرشف")
            Dim info As New IO.FileInfo(path)
            If Not info.Exists OrElse info.Length > 20 * 1024 * 1024 Then Throw New ArgumentException("المرفق يتجاوز 20 ميغابايت أو غير متاح")
            Using staging As New SilaArchiveStaging
                Dim entry = staging.Capture(path, "CRM — داخلي")
                Dim store As New SilaArchiveStore(cs, id, SilaCrmDesktop.ArchiveType(kind), actor)
                Dim fileId = store.Insert(entry)
                Audit(c, Nothing, If(kind = "Party", id, CLng(current("PartyId"))), kind, id, "إضافة مرفق داخلي", entry.FileName & "; مرجع=" & fileId)
            End Using
        End Using
    End Sub

    Public Sub ExportArchiveFile(kind As String, id As Long, fileId As Long, owner As IWin32Window)
        ' Export needs CanExport and a visible record. The entry is read from the store to a
        ' staging path and then copied over the chosen target, with overwrite confirmation left to
        ' the dialog. Cancelling writes nothing.
        DemandExport()
        Dim store As SilaArchiveStore
        Dim entry As SilaArchiveEntry
        Using c = OpenConnection()
            ReadWithin(c, Nothing, kind, id, Access(c, Nothing, False))
        End Using ' The connection is not held open across the dialog.
        store = New SilaArchiveStore(cs, id, SilaCrmDesktop.ArchiveType(kind), actor)
        ' SingleOrDefault throws if two entries share the same file ID.
        entry = store.List.SingleOrDefault(Function(x) x.IDNumber = fileId)
        If entry Is Nothing Then Throw New InvalidOperationException("المرفق غير متاح")
        Using dialog As New SaveFileDialog() With {.FileName = IO.Path.GetFileName(entry.FileName), .OverwritePrompt = True}
            If dialog.ShowDialog(owner) <> DialogResult.OK Then Exit Sub
            Using staging As New SilaArchiveStaging
                Dim file = staging.NewPath(entry.FileName)
                store.ReadToFile(entry, file)
                IO.File.Copy(file, dialog.FileName, True)
            End Using
        End Using
    End Sub

    Friend ReadOnly Property ActorUserNo As Long
        Get
            Return actor
        End Get
    End Property

    ''' <summary>
    ''' Called from Save for activities after the write. Giving an activity to another user records
    ''' AssignedBy and AssignedUtc and clears AcknowledgedUtc, but only on insert or an owner
    ''' change. When the actor saves an activity they now own that was assigned and not yet
    ''' acknowledged, AcknowledgedUtc is stamped.
    ''' </summary>
    Friend Sub StampAssignment(c As SqlConnection, t As SqlTransaction, id As Long, party As Long?, v As IDictionary(Of String, Object), previous As DataRow)
        Dim assignee = SilaCrmRules.Number(v, "OwnerUser")
        If assignee <> actor Then ' Delegation records its author and timestamp; taking one's own task acknowledges it.
            If previous Is Nothing OrElse assignee <> CLng(previous("OwnerUser")) Then
                Execute(c, t, "UPDATE dbo.TblCrmActivity SET AssignedBy=@by,AssignedUtc=SYSUTCDATETIME(),AcknowledgedUtc=NULL WHERE ID=@id", "@by", actor, "@id", id)
                Audit(c, t, party, "Activity", id, "تكليف", "المسؤول=" & assignee.ToString(Globalization.CultureInfo.InvariantCulture))
            End If
        ElseIf previous IsNot Nothing AndAlso Not IsDBNull(previous("AssignedBy")) AndAlso IsDBNull(previous("AcknowledgedUtc")) Then
            Execute(c, t, "UPDATE dbo.TblCrmActivity SET AcknowledgedUtc=SYSUTCDATETIME() WHERE ID=@id AND AssignedBy IS NOT NULL AND AcknowledgedUtc IS NULL", "@id", id)
            Audit(c, t, party, "Activity", id, "استلام التكليف", "")
        End If
    End Sub

    ''' <summary>
    ''' Reports whether the task columns and StaleDealDays exist. Only a True answer is cached, for
    ''' ten minutes, so a False answer is queried again on each call and an upgrade shows up
    ''' immediately. When the catalog cannot be read from the connection string, nothing is cached.
    ''' </summary>
    Friend Shared Function TasksSchemaCached(c As SqlConnection, Optional t As SqlTransaction = Nothing) As Boolean
        ' The cache is keyed by database so one database's schema answer cannot satisfy another on the same server.
        Dim database As String = ""
        Try
            database = New SqlConnectionStringBuilder(c.ConnectionString).InitialCatalog
        Catch
        End Try
        If database <> "" Then
            SyncLock tasksSchemaGate
                Dim cached As KeyValuePair(Of Date, Boolean)
                If tasksSchemaCache.TryGetValue(database, cached) AndAlso DateTime.UtcNow - cached.Key < TimeSpan.FromMinutes(10) Then Return cached.Value
            End SyncLock
        End If
        ' COL_LENGTH returns NULL for a missing column and OBJECT_ID returns NULL for a missing
        ' table, so any missing piece gives 0.
        Dim value = Convert.ToInt32(Scalar(c, t, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblCrmActivity',N'U') IS NULL OR COL_LENGTH(N'dbo.TblCrmActivity',N'AssignedBy') IS NULL OR COL_LENGTH(N'dbo.TblCrmActivity',N'Priority') IS NULL OR COL_LENGTH(N'dbo.TblCrmActivity',N'AcknowledgedUtc') IS NULL OR COL_LENGTH(N'dbo.TblCrmSettings',N'StaleDealDays') IS NULL THEN 0 ELSE 1 END"), Globalization.CultureInfo.InvariantCulture) = 1
        If database <> "" Then
            If value Then
                SyncLock tasksSchemaGate
                    tasksSchemaCache(database) = New KeyValuePair(Of Date, Boolean)(DateTime.UtcNow, value)
                End SyncLock
            End If
        End If
        Return value
    End Function

    ''' <summary>
    ''' Creates one Open activity per distinct positive party ID, up to 50, all owned by ownerUser
    ''' and placed in that user's team. Example: {5, 5, 0, 7} gives targets 5 and 7. All targets are
    ''' read first, so an invisible party fails the call before anything is saved.
    ''' </summary>
    Public Function AssignActivities(crmPartyIds As IList(Of Long), ownerUser As Long, activityTypeId As Long, dueUtc As Date, priority As String, name As String, notes As String,
                                     Optional dealId As Long = 0, Optional caseId As Long = 0) As List(Of Long)
        If String.IsNullOrWhiteSpace(name) Then Throw New ArgumentException("الموضوع مطلوب")
        Dim targets = If(crmPartyIds Is Nothing, New List(Of Long), crmPartyIds.Where(Function(x) x > 0).Distinct.ToList)
        If targets.Count = 0 Then Throw New ArgumentException("اختر عميلًا واحدًا على الأقل")
        If targets.Count > 50 Then Throw New ArgumentException("التكليف يغطي حتى 50 عميلًا في المرة الواحدة؛ قسّم القائمة")
        Dim names As New Dictionary(Of Long, String)
        Dim teamId As Long
        Using c = OpenConnection()
            Dim userAccess = Me.Access(c, Nothing, False)
            If Not userAccess.IsManager AndAlso Not userAccess.CanAssign Then Throw New UnauthorizedAccessException("لا تملك صلاحية إعادة الإسناد")
            ' The team comes from the assignee's access row, which satisfies Save's rule that the
            ' owner belongs to the assigned team.
            Dim assignee = ReadAccess(c, Nothing, ownerUser)
            If Not assignee.Enabled Then Throw New ArgumentException("المسؤول غير مفعل أو لا يتبع الفريق المحدد")
            teamId = assignee.TeamId
            ' Each customer is verified before saving so a single inaccessible target fails the batch clearly.
            For Each targetId In targets
                names(targetId) = CStr(ReadWithin(c, Nothing, "Party", targetId, userAccess)("Name"))
            Next
        End Using
        Dim ids As New List(Of Long)
        ' Each Save commits in its own transaction, so if one target fails, the activities already
        ' created stay saved and the error names the failing customer.
        For Each targetId In targets
            Try
                Dim values As New Dictionary(Of String, Object) From {{"PartyId", targetId}, {"Name", name}, {"ActivityTypeId", activityTypeId}, {"DueDate", dueUtc}, {"Status", "Open"}, {"Priority", priority}, {"OwnerUser", ownerUser}, {"TeamId", teamId}}
                If Not String.IsNullOrEmpty(notes) Then values("Notes") = notes
                If dealId > 0 Then values("DealId") = dealId
                If caseId > 0 Then values("CaseId") = caseId
                ids.Add(Save("Activity", 0, Nothing, values))
            Catch ex As Exception
                Throw New ArgumentException("تعذر تكليف العميل «" & names(targetId) & "»: " & ex.Message, ex)
            End Try
        Next
        Return ids
    End Function

    ''' <summary>
    ''' Lists activities the actor assigned that are still visible to the actor, or an empty table
    ''' when the task schema is missing. With includeDone False, only Open activities are returned.
    ''' </summary>
    Public Function AssignedByMe(Optional includeDone As Boolean = False) As DataTable
        Using c = OpenConnection()
            Dim a = Access(c, Nothing, False)
            If Not TasksSchemaCached(c) Then Return New DataTable
            Return Table(c, Nothing, "SELECT r.ID,r.PartyId,p.Name AS PartyName,p.PartyID AS CardPartyId,r.Name,lk.Name AS ActivityTypeName,r.DueDate,r.Priority,r.Status,CASE WHEN r.OwnerUser=0 THEN N'مسؤول سيلا' ELSE COALESCE(u.UserName,N'مستخدم') END AS OwnerName,CASE WHEN r.AcknowledgedUtc IS NULL THEN 0 ELSE 1 END AS Acknowledged,r.RowVersion FROM dbo.TblCrmActivity r JOIN dbo.TblCrmParty p ON p.ID=r.PartyId LEFT JOIN dbo.TblCrmLookup lk ON lk.ID=r.ActivityTypeId LEFT JOIN dbo.TblUser u ON u.UserNo=r.OwnerUser WHERE r.Archived=0 AND r.AssignedBy=@u AND (@done=1 OR r.Status='Open') AND " & Visibility("Activity", a) & " ORDER BY r.DueDate,r.ID", "@u", actor, "@done", includeDone)
        End Using
    End Function

    ''' <summary>
    ''' Returns defaults with Available False when the task schema is missing; otherwise reads the
    ''' four values from the settings row.
    ''' </summary>
    Public Function GeneralSettings() As VelratoCrmGeneralSettings
        Dim result As New VelratoCrmGeneralSettings
        Using c = OpenConnection()
            If Not TasksSchemaCached(c) Then Return result
            result.Available = True
            Dim row = Table(c, Nothing, "SELECT TOP(1) StaleDealDays,VisitProofEnabled,VisitMatchMeters,DefaultCreditDays FROM dbo.TblCrmSettings WHERE ID=1")
            If row.Rows.Count = 1 Then
                result.StaleDealDays = CInt(row.Rows(0)("StaleDealDays"))
                result.VisitProofEnabled = CBool(row.Rows(0)("VisitProofEnabled"))
                result.VisitMatchMeters = CInt(row.Rows(0)("VisitMatchMeters"))
                result.DefaultCreditDays = CInt(row.Rows(0)("DefaultCreditDays"))
            End If
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Manager-only; the accepted ranges are 0 to 90 stale days, 50 to 5000 metres of match
    ''' distance and 0 to 365 credit days.
    ''' </summary>
    Public Sub SaveGeneralSettings(staleDays As Integer, visitProof As Boolean, matchMeters As Integer, creditDays As Integer)
        Using c = OpenConnection(), t = c.BeginTransaction(IsolationLevel.Serializable)
            If Not TasksSchemaCached(c, t) Then Throw New InvalidOperationException("حدّث قاعدة البيانات لتفعيل هذه الإعدادات")
            Dim userAccess = Me.Access(c, t, True)
            If Not userAccess.IsManager Then Throw New UnauthorizedAccessException("إعدادات علاقات العملاء لمدير الفريق")
            EnsureWritable(c, t)
            If staleDays < 0 OrElse staleDays > 90 Then Throw New ArgumentException("أيام تنبيه الفرص بين 0 و90")
            If matchMeters < 50 OrElse matchMeters > 5000 Then Throw New ArgumentException("مسافة المطابقة بين 50 و5000 متر")
            If creditDays < 0 OrElse creditDays > 365 Then Throw New ArgumentException("أيام الائتمان بين 0 و365")
            Execute(c, t, "UPDATE dbo.TblCrmSettings SET StaleDealDays=@s,VisitProofEnabled=@v,VisitMatchMeters=@m,DefaultCreditDays=@c WHERE ID=1", "@s", staleDays, "@v", visitProof, "@m", matchMeters, "@c", creditDays)
            Audit(c, t, Nothing, "Settings", 1, "إعدادات عامة", "أيام بلا خطوة=" & staleDays.ToString(Globalization.CultureInfo.InvariantCulture) & "; إثبات الزيارة=" & If(visitProof, "نعم", "لا") & "; مسافة=" & matchMeters.ToString(Globalization.CultureInfo.InvariantCulture) & "; أيام الائتمان=" & creditDays.ToString(Globalization.CultureInfo.InvariantCulture))
            t.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Follows the same caching pattern as TasksSchemaCached for the visit table and the party
    ''' location, credit and promised-pay columns; only True answers are cached, for ten minutes.
    ''' </summary>
    Friend Shared Function VisitsSchemaCached(c As SqlConnection, Optional t As SqlTransaction = Nothing) As Boolean
        Dim database As String = ""
        Try
            database = New SqlConnectionStringBuilder(c.ConnectionString).InitialCatalog
        Catch
        End Try
        If database <> "" Then
            SyncLock visitsSchemaGate
                Dim cached As KeyValuePair(Of Date, Boolean)
                If visitsSchemaCache.TryGetValue(database, cached) AndAlso DateTime.UtcNow - cached.Key < TimeSpan.FromMinutes(10) Then Return cached.Value
            End SyncLock
        End If
        Dim value = Convert.ToInt32(Scalar(c, t, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblCrmVisit',N'U') IS NULL OR COL_LENGTH(N'dbo.TblCrmParty',N'Lat') IS NULL OR COL_LENGTH(N'dbo.TblCrmParty',N'Lng') IS NULL OR COL_LENGTH(N'dbo.TblCrmParty',N'CreditDays') IS NULL OR COL_LENGTH(N'dbo.TblCrmParty',N'PromisedPayDate') IS NULL THEN 0 ELSE 1 END"), Globalization.CultureInfo.InvariantCulture) = 1
        If database <> "" Then
            If value Then
                SyncLock visitsSchemaGate
                    visitsSchemaCache(database) = New KeyValuePair(Of Date, Boolean)(DateTime.UtcNow, value)
                End SyncLock
            End If
        End If
        Return value
    End Function

    Public Function VisitsAvailable() As Boolean
        Using c = OpenConnection()
            Return VisitsSchemaCached(c)
        End Using
    End Function

    ''' <summary>
    ''' Records arrival for an open activity's visit and returns the visit ID. Coordinates must be
    ''' both present or both absent, and absent means the device denied location. It requires visit
    ''' proof to be enabled, the actor to own the activity, lead its team or be a manager, and no
    ''' earlier check-in for that activity.
    ''' </summary>
    Public Function CheckIn(activityId As Long, lat As Decimal?, lng As Decimal?, accuracyMeters As Integer?, capturedUtc As Date, source As String) As Long
        If lat.HasValue Xor lng.HasValue Then Throw New ArgumentException("الإحداثيات ناقصة؛ اكتب خط العرض وخط الطول معًا")
        If lat.HasValue AndAlso (Math.Abs(lat.Value) > 90 OrElse Math.Abs(lng.Value) > 180) Then Throw New ArgumentException("خط العرض بين -90 و90 وخط الطول بين -180 و180")
        Using c = OpenConnection()
            Using t = c.BeginTransaction(IsolationLevel.Serializable)
                Dim userAccess = Me.Access(c, t, False)
                EnsureWritable(c, t)
                ' The visit proof setting is checked before reading the customer.
                If Convert.ToInt32(Scalar(c, t, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblCrmSettings',N'VisitProofEnabled') IS NULL THEN 0 ELSE ISNULL((SELECT CONVERT(int,VisitProofEnabled) FROM dbo.TblCrmSettings WHERE ID=1),0) END"), Globalization.CultureInfo.InvariantCulture) = 0 Then Throw New InvalidOperationException("إثبات الزيارة غير مفعّل في الإعدادات")
                Dim activity = ReadWithin(c, t, "Activity", activityId, userAccess)
                If CStr(activity("Status")) <> "Open" Then Throw New InvalidOperationException("الوصول يخص متابعة مفتوحة؛ هذه مكتملة أو ملغاة")
                DemandVisitActor(userAccess, activity)
                If Not VisitsSchemaCached(c, t) Then Throw New InvalidOperationException("إثبات الزيارة غير مفعّل في الإعدادات")
                If Convert.ToInt32(Scalar(c, t, "SELECT COUNT(*) FROM dbo.TblCrmVisit WHERE ActivityId=@id", "@id", activityId), Globalization.CultureInfo.InvariantCulture) > 0 Then Throw New InvalidOperationException("سُجّل الوصول لهذه الزيارة من قبل")
                Dim serverUtc = DateTime.UtcNow
                Dim arrivalUtc = serverUtc
                Dim arrivalNote As String = Nothing
                Dim device = DateTime.SpecifyKind(capturedUtc, DateTimeKind.Utc)
                ' The stored arrival time is the server clock; when the device time differs by
                ' more than 10 minutes, the device time is kept as a note. Example: device 09:00
                ' and server 09:12 give a 12-minute gap and a note.
                If Math.Abs((serverUtc - device).TotalMinutes) > 10 Then arrivalUtc = serverUtc : arrivalNote = "وقت جهاز المندوب عند الوصول: " & device.ToString("yyyy/MM/dd HH:mm", Globalization.CultureInfo.InvariantCulture)
                Dim party = ReadWithin(c, t, "Party", CLng(activity("PartyId")), userAccess)
                Dim hasLocation = Not IsDBNull(party("Lat")) AndAlso Not IsDBNull(party("Lng"))
                ' A party without coordinates adopts the first check-in position if its accuracy
                ' is 100 m or better; the UPDATE's Lat IS NULL guard avoids overwriting a location
                ' set in the meantime.
                Dim adoptFirst = Not hasLocation AndAlso lat.HasValue AndAlso lng.HasValue AndAlso accuracyMeters.HasValue AndAlso accuracyMeters.Value <= 100
                Dim visitId = Convert.ToInt64(Scalar(c, t, "INSERT dbo.TblCrmVisit(ActivityId,PartyId,UserNo,CheckInUtc,CheckInLat,CheckInLng,CheckInAccuracy,CheckInDenied,Source,Notes) OUTPUT INSERTED.ID VALUES(@a,@p,@u,@t1,@la,@lo,@ac,@den,@src,@n)",
                    "@a", activityId, "@p", CLng(activity("PartyId")), "@u", actor, "@t1", arrivalUtc,
                    "@la", If(lat.HasValue, CType(lat.Value, Object), DBNull.Value), "@lo", If(lng.HasValue, CType(lng.Value, Object), DBNull.Value),
                    "@ac", If(accuracyMeters.HasValue, CType(accuracyMeters.Value, Object), DBNull.Value),
                    "@den", Not lat.HasValue, "@src", TrimSource(source), "@n", If(arrivalNote IsNot Nothing, CType(arrivalNote, Object), DBNull.Value)), Globalization.CultureInfo.InvariantCulture)
                If adoptFirst Then
                    Execute(c, t, "UPDATE dbo.TblCrmParty SET Lat=@la,Lng=@lo,LocationUtc=SYSUTCDATETIME(),LocationSource='first-visit' WHERE ID=@id AND Lat IS NULL",
                        "@la", lat.Value, "@lo", lng.Value, "@id", CLng(activity("PartyId")))
                ElseIf hasLocation AndAlso lat.HasValue AndAlso lng.HasValue Then
                    ' With a known party location, the distance is computed in SQL as a geography
                    ' distance in metres on SRID 4326 and converted to int.
                    Execute(c, t, "UPDATE v SET v.DistanceMeters=CONVERT(int,geography::Point(v.CheckInLat,v.CheckInLng,4326).STDistance(geography::Point(p.Lat,p.Lng,4326))) FROM dbo.TblCrmVisit v JOIN dbo.TblCrmParty p ON p.ID=v.PartyId WHERE v.ID=@id", "@id", visitId)
                End If
                ' The distance is read back for the audit text; it stays NULL when the party
                ' location was just adopted or no coordinates were sent.
                Dim match = Scalar(c, t, "SELECT DistanceMeters FROM dbo.TblCrmVisit WHERE ID=@id", "@id", visitId)
                Dim detail = "الدقة: " & If(accuracyMeters.HasValue, accuracyMeters.Value.ToString("n0", Globalization.CultureInfo.InvariantCulture) & " م", "غير متاحة")
                If Not lat.HasValue Then
                    detail &= " • الموقع مرفوض من الجهاز"
                ElseIf match IsNot Nothing AndAlso Not IsDBNull(match) Then
                    detail &= " • المسافة عن موقع العميل: " & Convert.ToInt32(match).ToString("n0", Globalization.CultureInfo.InvariantCulture) & " م"
                End If
                Audit(c, t, CLng(activity("PartyId")), "Visit", visitId, "وصول", detail)
                t.Commit()
                Return visitId
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Closes the most recent visit of an activity with the departure time and position. Only that
    ''' latest visit is considered, and it must not already have a checkout.
    ''' </summary>
    Public Sub CheckOut(activityId As Long, lat As Decimal?, lng As Decimal?, accuracyMeters As Integer?, capturedUtc As Date, source As String)
        If lat.HasValue Xor lng.HasValue Then Throw New ArgumentException("الإحداثيات ناقصة؛ اكتب خط العرض وخط الطول معًا")
        If lat.HasValue AndAlso (Math.Abs(lat.Value) > 90 OrElse Math.Abs(lng.Value) > 180) Then Throw New ArgumentException("خط العرض بين -90 و90 وخط الطول بين -180 و180")
        Using c = OpenConnection()
            Using t = c.BeginTransaction(IsolationLevel.Serializable)
                Dim userAccess = Me.Access(c, t, False)
                EnsureWritable(c, t)
                Dim activity = ReadWithin(c, t, "Activity", activityId, userAccess)
                DemandVisitActor(userAccess, activity)
                If Not VisitsSchemaCached(c, t) Then Throw New InvalidOperationException("لم يُسجَّل وصول لهذه الزيارة")
                Dim pending = Table(c, t, "SELECT TOP(1) ID,CheckOutUtc FROM dbo.TblCrmVisit WHERE ActivityId=@id ORDER BY ID DESC", "@id", activityId)
                If pending.Rows.Count = 0 Then Throw New InvalidOperationException("لم يُسجَّل وصول لهذه الزيارة")
                If Not IsDBNull(pending.Rows(0)("CheckOutUtc")) Then Throw New InvalidOperationException("سُجّل الانصراف لهذه الزيارة من قبل")
                Dim serverUtc = DateTime.UtcNow
                Dim departureUtc = serverUtc
                Dim departureNote As String = Nothing
                Dim device = DateTime.SpecifyKind(capturedUtc, DateTimeKind.Utc)
                If Math.Abs((serverUtc - device).TotalMinutes) > 10 Then departureUtc = serverUtc : departureNote = "وقت جهاز المندوب عند الانصراف: " & device.ToString("yyyy/MM/dd HH:mm", Globalization.CultureInfo.InvariantCulture)
                Dim visitId = Convert.ToInt64(pending.Rows(0)("ID"), Globalization.CultureInfo.InvariantCulture)
                ' A clock-skew note is appended to existing Notes after a CRLF or stored alone;
                ' with no note, Notes is left unchanged. Source is overwritten with the checkout
                ' source.
                Execute(c, t, "UPDATE dbo.TblCrmVisit SET CheckOutUtc=@t1,CheckOutLat=@la,CheckOutLng=@lo,CheckOutAccuracy=@ac,Source=@src,Notes=CASE WHEN @n IS NULL THEN Notes WHEN Notes IS NULL THEN @n ELSE Notes+CHAR(13)+CHAR(10)+@n END WHERE ID=@id",
                    "@t1", departureUtc, "@la", If(lat.HasValue, CType(lat.Value, Object), DBNull.Value),
                    "@lo", If(lng.HasValue, CType(lng.Value, Object), DBNull.Value), "@ac", If(accuracyMeters.HasValue, CType(accuracyMeters.Value, Object), DBNull.Value),
                    "@src", TrimSource(source), "@n", If(departureNote IsNot Nothing, CType(departureNote, Object), DBNull.Value), "@id", visitId)
                Audit(c, t, CLng(activity("PartyId")), "Visit", visitId, "انصراف", "")
                t.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Sets a location manually; allowed for the party's owner, a Leader of its team, or a manager,
    ''' and only once the visit schema exists.
    ''' </summary>
    Public Sub SetPartyLocation(crmPartyId As Long, lat As Decimal, lng As Decimal)
        If lat < -90 OrElse lat > 90 Then Throw New ArgumentException("خط العرض بين -90 و90")
        If lng < -180 OrElse lng > 180 Then Throw New ArgumentException("خط الطول بين -180 و180")
        Using c = OpenConnection(), t = c.BeginTransaction(IsolationLevel.Serializable)
            Dim userAccess = Me.Access(c, t, False)
            EnsureWritable(c, t)
            Dim party = ReadWithin(c, t, "Party", crmPartyId, userAccess)
            If Not userAccess.IsManager AndAlso CLng(party("OwnerUser")) <> actor AndAlso (userAccess.RoleCode <> "Leader" OrElse CLng(party("TeamId")) <> userAccess.TeamId) Then Throw New UnauthorizedAccessException("تحديد الموقع لمسؤول العميل أو مدير فريقه")
            If Not VisitsSchemaCached(c, t) Then Throw New InvalidOperationException("حدّث قاعدة البيانات لتفعيل موقع العميل")
            Execute(c, t, "UPDATE dbo.TblCrmParty SET Lat=@la,Lng=@lo,LocationUtc=SYSUTCDATETIME(),LocationSource='manual' WHERE ID=@id", "@la", lat, "@lo", lng, "@id", crmPartyId)
            Audit(c, t, CType(crmPartyId, Long?), "Party", crmPartyId, "تحديد الموقع", lat.ToString("0.######", Globalization.CultureInfo.InvariantCulture) & ", " & lng.ToString("0.######", Globalization.CultureInfo.InvariantCulture))
            t.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Parses coordinates from text: first a pair after @, q= or ll= anywhere, as map links carry
    ''' them, otherwise the whole text as "lat, lng". Example: "q=12.5,-8.25" and "12.5, -8.25" both
    ''' give (12.5, -8.25), while "95, 10" parses but fails the range check and returns Nothing.
    ''' </summary>
    Public Shared Function ParseLocation(text As String) As Tuple(Of Decimal, Decimal)
        If String.IsNullOrWhiteSpace(text) Then Return Nothing
        Dim clean = text.Trim() ' Accepts common map link coordinate forms and a plain "lat, lng" pair.
        Dim match = System.Text.RegularExpressions.Regex.Match(clean, "(?:@|q=|ll=)(-?\d{1,3}(?:\.\d+)?)\s*,\s*(-?\d{1,3}(?:\.\d+)?)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If Not match.Success Then match = System.Text.RegularExpressions.Regex.Match(clean, "^(-?\d{1,3}(?:\.\d+)?)\s*,\s*(-?\d{1,3}(?:\.\d+)?)$")
        If Not match.Success Then Return Nothing
        Dim la As Decimal, lo As Decimal
        If Not Decimal.TryParse(match.Groups(1).Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, la) OrElse
           Not Decimal.TryParse(match.Groups(2).Value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, lo) Then Return Nothing
        If la < -90 OrElse la > 90 OrElse lo < -180 OrElse lo > 180 Then Return Nothing
        Return Tuple.Create(la, lo)
    End Function

    ''' <summary>
    ''' Lists one user's visits for a local calendar day, from local midnight converted to UTC
    ''' through the following 24 hours. The caller must be a manager, the user themself, or a Leader
    ''' of that user's team.
    ''' </summary>
    Public Function Route(userNo As Long, dayLocal As Date) As DataTable ' A local calendar day defines one field day.
        Using c = OpenConnection()
            Dim userAccess = Me.Access(c, Nothing, False)
            If Not RouteUserAllowed(c, Nothing, userAccess, userNo) Then Throw New UnauthorizedAccessException("خط سير هذا المندوب خارج صلاحيتك")
            If Not VisitsSchemaCached(c) Then Return New DataTable
            Dim match = 200 ' The stored threshold is read only when the column exists.
            Dim config = Table(c, Nothing, "SELECT TOP(1) VisitMatchMeters FROM dbo.TblCrmSettings WHERE ID=1 AND COL_LENGTH(N'dbo.TblCrmSettings',N'VisitMatchMeters') IS NOT NULL")
            If config.Rows.Count = 1 AndAlso Not IsDBNull(config.Rows(0)("VisitMatchMeters")) Then match = CInt(config.Rows(0)("VisitMatchMeters"))
            Dim fromLocal = dayLocal.Date
            Dim fromUtc = fromLocal.ToUniversalTime, toUtc = fromUtc.AddDays(1)
            ' With a threshold of 200, a distance of 150 reads as a match, 1500 shows as far with
            ' 1.5 km, a NULL distance shows a dash, and a denied location has its own label. The
            ' check-in and check-out columns come back in UTC under Local names and are converted
            ' in the loop below.
            Dim dt = Table(c, Nothing, "SELECT v.ID,v.ActivityId,v.PartyId,v.PartyId AS CrmPartyId,v.CheckInUtc AS CheckInLocal,v.CheckOutUtc AS CheckOutLocal,CASE WHEN v.CheckOutUtc IS NULL THEN NULL ELSE DATEDIFF(minute,v.CheckInUtc,v.CheckOutUtc) END AS Minutes,p.Name AS PartyName,r.Name AS ActivityName,v.DistanceMeters,CASE WHEN v.CheckInDenied=1 THEN N'بلا موقع' WHEN v.DistanceMeters IS NULL THEN N'—' WHEN v.DistanceMeters<=@match THEN N'مطابق' ELSE N'بعيد '+CONVERT(nvarchar(20),CONVERT(decimal(10,1),v.DistanceMeters/1000.0))+N' كم' END AS MatchText,CASE WHEN v.PhotoFileID IS NULL THEN 0 ELSE 1 END AS HasPhoto,v.CheckInLat AS Lat,v.CheckInLng AS Lng FROM dbo.TblCrmVisit v JOIN dbo.TblCrmParty p ON p.ID=v.PartyId JOIN dbo.TblCrmActivity r ON r.ID=v.ActivityId WHERE v.UserNo=@u AND v.CheckInUtc>=@from AND v.CheckInUtc<@to ORDER BY v.CheckInUtc",
                "@u", userNo, "@from", fromUtc, "@to", toUtc, "@match", match)
            For Each visit As DataRow In dt.Rows
                ' Stored times are UTC, so they are marked as such before being converted to the
                ' machine's local time.
                visit("CheckInLocal") = DateTime.SpecifyKind(CDate(visit("CheckInLocal")), DateTimeKind.Utc).ToLocalTime()
                If IsDBNull(visit("CheckOutLocal")) Then visit("CheckOutLocal") = DBNull.Value _
                Else visit("CheckOutLocal") = DateTime.SpecifyKind(CDate(visit("CheckOutLocal")), DateTimeKind.Utc).ToLocalTime()
            Next
            Return dt
        End Using
    End Function

    Public Function RouteUsers() As DataTable ' Representatives are chosen from real users, never from guessed numbers.
        Using c = OpenConnection()
            ' Uses the same scope as Users: everyone for a manager, otherwise the actor and, for a
            ' Leader, the team.
            Dim userAccess = Me.Access(c, Nothing, True)
            Return Table(c, Nothing, "SELECT x.UserNo AS ID,u.UserName AS Name FROM dbo.TblCrmAccess x JOIN dbo.TblUser u ON u.UserNo=x.UserNo WHERE " &
                If(userAccess.IsManager, "1=1", "x.UserNo=@u OR (x.TeamId=@t AND @leader=1)") & " ORDER BY u.UserName",
                "@u", actor, "@t", userAccess.TeamId, "@leader", userAccess.RoleCode = "Leader")
        End Using
    End Function

    ' Today's workload per user within the caller's scope.
    Public Function TeamBoard() As DataTable
        Using c = OpenConnection()
            Dim userAccess = Me.Access(c, Nothing, False)
            ' Managers see all enabled users, Leaders see themselves and their team, and everyone
            ' else sees only themselves.
            Dim operationScope = If(userAccess.IsManager, "1=1",
                If(userAccess.RoleCode = "Leader", "(x.UserNo=@u OR x.TeamId=@t)", "x.UserNo=@u"))
            ' Today is local midnight expressed in UTC. The due, done and visit counts use the
            ' following 24 hours, and Overdue counts open activities due before that midnight.
            Dim today = DateTime.Today.ToUniversalTime()
            ' Older databases may not have the visit table yet.
            Dim visitCount = If(VisitsSchemaCached(c), "OUTER APPLY(SELECT COUNT(*) AS VisitsToday FROM dbo.TblCrmVisit v WHERE v.UserNo=x.UserNo AND v.CheckInUtc>=@f AND v.CheckInUtc<@to) vis", "OUTER APPLY(SELECT 0 AS VisitsToday) vis")
            ' Each metric is a separate OUTER APPLY per user, so users without activities still
            ' appear with zero counts. OpenCollections counts open activities whose type lookup
            ' has the same fixed name that Collections and CreateCollectionFollowUp use.
            Return Table(c, Nothing, "SELECT x.UserNo,u.UserName AS OwnerName," &
                "ISNULL(due.DueToday,0) AS DueToday,ISNULL(done.DoneToday,0) AS DoneToday," &
                "ISNULL(late.Overdue,0) AS Overdue,ISNULL(vis.VisitsToday,0) AS VisitsToday," &
                "ISNULL(col.OpenCollections,0) AS OpenCollections,act.LastActivityUtc " &
                "FROM dbo.TblCrmAccess x JOIN dbo.TblUser u ON u.UserNo=x.UserNo " &
                "OUTER APPLY(SELECT COUNT(*) AS DueToday FROM dbo.TblCrmActivity r WHERE r.OwnerUser=x.UserNo AND r.Archived=0 AND r.Status='Open' AND r.DueDate>=@f AND r.DueDate<@to) due " &
                "OUTER APPLY(SELECT COUNT(*) AS DoneToday FROM dbo.TblCrmActivity r WHERE r.OwnerUser=x.UserNo AND r.Archived=0 AND r.Status='Done' AND r.CompletedUtc>=@f AND r.CompletedUtc<@to) done " &
                "OUTER APPLY(SELECT COUNT(*) AS Overdue FROM dbo.TblCrmActivity r WHERE r.OwnerUser=x.UserNo AND r.Archived=0 AND r.Status='Open' AND r.DueDate<@f) late " &
                visitCount & " " &
                "OUTER APPLY(SELECT COUNT(*) AS OpenCollections FROM dbo.TblCrmActivity r JOIN dbo.TblCrmLookup lk ON lk.ID=r.ActivityTypeId WHERE r.OwnerUser=x.UserNo AND r.Archived=0 AND r.Status='Open' AND lk.Kind='Activity' AND lk.Name=N'تحصيل') col " &
                "OUTER APPLY(SELECT MAX(r.UpdatedUtc) AS LastActivityUtc FROM dbo.TblCrmActivity r WHERE r.OwnerUser=x.UserNo AND r.Archived=0) act " &
                "WHERE x.Enabled=1 AND " & operationScope & " ORDER BY u.UserName",
                "@u", actor, "@t", userAccess.TeamId, "@f", today, "@to", today.AddDays(1))
        End Using
    End Function

    Private Sub DemandVisitActor(a As SilaCrmAccess, r As DataRow)
        ' Same rule as Save's ownership check: a manager, the owner, or a Leader of the record's
        ' team.
        If Not a.IsManager AndAlso CLng(r("OwnerUser")) <> actor AndAlso (a.RoleCode <> "Leader" OrElse CLng(r("TeamId")) <> a.TeamId) Then Throw New UnauthorizedAccessException("الزيارة تخص مسؤول المتابعة أو مدير فريقها")
    End Sub

    Private Function RouteUserAllowed(c As SqlConnection, t As SqlTransaction, a As SilaCrmAccess, userNo As Long) As Boolean ' Leaders may inspect only users assigned to their team.
        If a.IsManager OrElse userNo = actor Then Return True
        If a.RoleCode = "Leader" Then Return Convert.ToInt32(Scalar(c, t, "SELECT COUNT(*) FROM dbo.TblCrmAccess WHERE UserNo=@u AND TeamId=@t", "@u", userNo, "@t", a.TeamId), Globalization.CultureInfo.InvariantCulture) = 1
        Return False
    End Function

    ''' <summary>
    ''' Defaults to "desktop" for null or blank input and cuts the value to 10 characters. Example:
    ''' " mobile-app-x1 " trims to 13 characters and is stored as "mobile-app".
    ''' </summary>
    Private Shared Function TrimSource(source As String) As String
        If source Is Nothing Then Return "desktop"
        Dim value = source.Trim()
        If value.Length = 0 Then Return "desktop"
        Return If(value.Length <= 10, value, value.Substring(0, 10))
    End Function

    ''' <summary>
    ''' Receivables list for visible parties; it needs amount rights and the visit schema, and
    ''' returns an empty table otherwise. A costCentreId of 0 includes all cost centres.
    ''' </summary>
    Public Function Collections(Optional costCentreId As Long = 0) As DataTable
        Using c = OpenConnection()
            Dim a = Me.Access(c, Nothing, False)
            If Not a.CanAmounts Then Return New DataTable
            If Not VisitsSchemaCached(c) Then Return New DataTable
            ' acc takes visible unarchived parties with an account, preferring the party's TreeID
            ' and falling back to the card's customer account. owed sums the balance column per
            ' currency and keeps positive totals only. due takes CreditDays from the party or the
            ' settings default and adds them to the last non-deleted, non-waiting invoice date.
            ' Example: invoice day D, 30 days, today D+45 gives DueDate D+30 and DaysLate 15.
            Dim rows = Table(c, Nothing,
                "DECLARE @today date=@todayLocal;" &
                ";WITH acc AS(" &
                "SELECT r.ID AS CrmPartyId,r.PartyID AS CardPartyId,r.Name AS PartyName,r.OwnerUser," &
                "r.CreditDays,r.PromisedPayDate,ISNULL(r.TreeID,p.CustomerTreeID) AS TreeID " &
                "FROM dbo.TblCrmParty r LEFT JOIN dbo.TblParty p ON p.PartyID=r.PartyID " &
                "WHERE r.Archived=0 AND " & Visibility("Party", a) & " AND ISNULL(r.TreeID,p.CustomerTreeID) IS NOT NULL)," &
                "owed AS(SELECT acc.CrmPartyId,acc.CardPartyId,acc.PartyName,acc.OwnerUser,acc.CreditDays," &
                "acc.PromisedPayDate,acc.TreeID,br.CurrID,SUM(br.TreeCurrMelsavel) AS Balance " &
                "FROM acc JOIN dbo.TblTreeMelsavel br ON br.TreeID=acc.TreeID " &
                "WHERE (@cost=0 OR br.TreeCostID=@cost) " &
                "GROUP BY acc.CrmPartyId,acc.CardPartyId,acc.PartyName,acc.OwnerUser,acc.CreditDays,acc.PromisedPayDate,acc.TreeID,br.CurrID HAVING SUM(br.TreeCurrMelsavel)>0)," &
                "due AS(SELECT o.*,ISNULL(COALESCE(o.CreditDays,st.DefaultCreditDays),0) AS CreditDaysFinal," &
                "CONVERT(date,inv.LastInvoiceDate) AS LastInvoiceDate," &
                "CASE WHEN ISNULL(COALESCE(o.CreditDays,st.DefaultCreditDays),0)=0 OR inv.LastInvoiceDate IS NULL THEN NULL " &
                "ELSE CONVERT(date,DATEADD(day,ISNULL(COALESCE(o.CreditDays,st.DefaultCreditDays),0),inv.LastInvoiceDate)) END AS DueDate " &
                "FROM owed o CROSS JOIN(SELECT CASE WHEN COL_LENGTH(N'dbo.TblCrmSettings',N'DefaultCreditDays') IS NULL THEN 0 ELSE ISNULL((SELECT TOP(1) DefaultCreditDays FROM dbo.TblCrmSettings WHERE ID=1),0) END AS DefaultCreditDays) st " &
                "OUTER APPLY(SELECT MAX(f.DocumentDate) AS LastInvoiceDate FROM dbo.TblFatora f JOIN dbo.TblSheet sh ON sh.SheetID=f.DocumentType " &
                "WHERE f.TreeID=o.TreeID AND sh.DocumentType=1 AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1) inv) " &
                "SELECT TOP(1000) d.CrmPartyId,d.CardPartyId,d.PartyName," &
                "CASE WHEN d.OwnerUser=0 THEN N'مسؤول سيلا' ELSE COALESCE(u.UserName,N'مستخدم') END AS OwnerName," &
                "c.CurrName,d.Balance,d.LastInvoiceDate,d.CreditDaysFinal AS CreditDays,d.DueDate," &
                "CASE WHEN d.DueDate IS NULL THEN NULL WHEN DATEDIFF(day,d.DueDate,@today)>0 THEN DATEDIFF(day,d.DueDate,@today) ELSE NULL END AS DaysLate," &
                "d.PromisedPayDate,oa.Name AS OpenCollectionName,oa.DueDate AS OpenCollectionDueUtc,t.TreeName,d.TreeID AS TreeId " &
                "FROM due d LEFT JOIN dbo.TblUser u ON u.UserNo=d.OwnerUser LEFT JOIN dbo.TblCurrency c ON c.CurrID=d.CurrID " &
                "LEFT JOIN dbo.TblTree t ON t.TreeID=d.TreeID " &
                "OUTER APPLY(SELECT TOP(1) r2.Name,r2.DueDate FROM dbo.TblCrmActivity r2 JOIN dbo.TblCrmLookup lk ON lk.ID=r2.ActivityTypeId " &
                "WHERE r2.PartyId=d.CrmPartyId AND r2.Archived=0 AND r2.Status='Open' AND lk.Kind='Activity' AND lk.Name=N'تحصيل' " &
                "ORDER BY r2.DueDate DESC,r2.ID DESC) oa " &
                "ORDER BY DaysLate DESC,d.Balance DESC",
                "@todayLocal", DateTime.Today, "@cost", costCentreId)
            ' Adds a display column combining the open collection activity's name with its due
            ' time converted to local time, or a dash when there is no such activity.
            rows.Columns.Add("OpenCollectionActivity", GetType(String))
            For Each row As DataRow In rows.Rows
                If IsDBNull(row("OpenCollectionName")) OrElse IsDBNull(row("OpenCollectionDueUtc")) Then
                    row("OpenCollectionActivity") = If(IsDBNull(row("OpenCollectionName")), "—", CStr(row("OpenCollectionName")))
                Else
                    Dim dueLocal = DateTime.SpecifyKind(CDate(row("OpenCollectionDueUtc")), DateTimeKind.Utc).ToLocalTime()
                    row("OpenCollectionActivity") = CStr(row("OpenCollectionName")) & " — " & dueLocal.ToString("yyyy/MM/dd HH:mm", Globalization.CultureInfo.InvariantCulture)
                End If
            Next
            Return rows
        End Using
    End Function

    ''' <summary>
    ''' Creates a collection activity for a visible party, owned by the party's owner and team, due
    ''' at 09:00 local on the promised date converted to UTC. Save runs on its own connection and
    ''' commits first. The promised date is then written in a separate transaction, only when the
    ''' visit schema exists, so a failure there leaves the activity saved.
    ''' </summary>
    Public Function CreateCollectionFollowUp(crmPartyId As Long, promisedLocal As Date, note As String) As Long
        Dim result As Long
        Using c = OpenConnection()
            Dim a = Me.Access(c, Nothing, False)
            Dim r = ReadWithin(c, Nothing, "Party", crmPartyId, a)
            ' Needs the Activity lookup with the fixed collection name; Scalar returns Nothing
            ' when no such row exists.
            Dim typeId = Scalar(c, Nothing, "SELECT ID FROM dbo.TblCrmLookup WHERE Kind='Activity' AND Name=N'تحصيل'")
            If typeId Is Nothing OrElse IsDBNull(typeId) Then Throw New InvalidOperationException("نوع متابعة «تحصيل» غير متوفر؛ حدّث قاعدة البيانات")
            Dim owner = CLng(r("OwnerUser")) ' Collection follow-ups go to the card owner.
            Dim values As New Dictionary(Of String, Object) From {{"PartyId", crmPartyId},
                {"Name", "تحصيل: " & CStr(r("Name"))},
                {"ActivityTypeId", CLng(typeId)},
                {"DueDate", promisedLocal.Date.AddHours(9).ToUniversalTime()},
                {"Status", "Open"}, {"Priority", "Normal"},
                {"OwnerUser", owner}, {"TeamId", CLng(r("TeamId"))}}
            If Not String.IsNullOrEmpty(note) Then values("Notes") = note.Trim()
            result = Save("Activity", 0, Nothing, values)
            Using t = c.BeginTransaction(IsolationLevel.Serializable) ' The promised date is stored only when the database supports it.
                If VisitsSchemaCached(c, t) Then
                    EnsureWritable(c, t)
                    Execute(c, t, "UPDATE dbo.TblCrmParty SET PromisedPayDate=@d WHERE ID=@id", "@d", promisedLocal.Date, "@id", crmPartyId)
                    Audit(c, t, CType(crmPartyId, Long?), "Party", crmPartyId, "وعد سداد", promisedLocal.Date.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture))
                End If
                t.Commit()
            End Using
        End Using
        Return result
    End Function

End Class
