' Decides which classification level (Normal, Confidential or TopSecret, stored as 0 to 2) a user
' may read or reclassify, and binds SQL connection strings to a per-user row in
' TblDocumentClassificationSession that records that clearance. SilaDocumentClassification turns
' permission checks into a clearance level and compares levels numerically.
' SilaDocumentClassificationSession computes the clearance and writes it, with a hashed permission
' generation, inside a serializable transaction. It returns a connection string whose Application
' Name is "SilaPrivacy1|" followed by the session GUID, which ReadSessionID, NeedsRefresh and
' Revoke later parse back. SilaDocumentLockMenu separately gives a control a right-to-left context
' menu with one lock item.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class SilaDocumentLockMenu
    Public Const LockCaption As String = "قفل المستند"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Does nothing when any argument is Nothing or when the control already has a menu named
    ''' DocumentLockMenu, so repeated calls never stack menus or handlers. canLock is evaluated
    ''' twice: when the menu opens, which cancels it if locking isn't allowed, and again on click,
    ''' because state can change between those two moments.
    ''' </summary>
    Public Shared Sub Attach(ByVal button As Control, ByVal canLock As System.Func(Of Boolean), ByVal lockAction As System.Action)
        If button Is Nothing OrElse canLock Is Nothing OrElse lockAction Is Nothing Then
        ElseIf button.ContextMenuStrip IsNot Nothing AndAlso button.ContextMenuStrip.Name = "DocumentLockMenu" Then
        Else
            Dim menu = New ContextMenuStrip With {
                .RightToLeft = RightToLeft.Yes,
                .Name = "DocumentLockMenu"}
            Dim item = New ToolStripMenuItem(LockCaption) With {.Name = "DocumentLockMenuItem"}
            AddHandler item.Click, Sub(sender, e)
                                       If canLock() Then lockAction()
                                   End Sub
            menu.Items.Add(item)
            AddHandler menu.Opening, Sub(sender, e) e.Cancel = Not canLock()
            button.ContextMenuStrip = menu
            ' The menu is created here, so it is disposed together with the button it belongs to.
            AddHandler button.Disposed, Sub(sender, e) menu.Dispose()
        End If
    End Sub
End Class

Public NotInheritable Class SilaDocumentClassification

    Public Const ConfidentialPermission As String = "documents.confidential.access"
    Public Const TopSecretPermission As String = "documents.topsecret.access"
    Public Const ProtocolVersion As Integer = 1
    Public Const DeploymentReady As Boolean = True
    ''' <summary>
    ''' True for a connection whose application name starts with the 13-character prefix that Create
    ''' writes, or for a connection with either session-context key set.
    ''' </summary>
    Public Const BoundConnectionSql As String = "(LEFT(APP_NAME(),13)=N'SilaPrivacy1|' OR SESSION_CONTEXT(N'sila_privacy_session') IS NOT NULL OR SESSION_CONTEXT(N'sila_web_session') IS NOT NULL)"
    ''' <summary>
    ''' Yields 1 only when the setting column exists, a company-level row (ProgGroupNo null or 0)
    ''' has classification enabled, and the connection is bound as in BoundConnectionSql. The inner
    ''' query runs through sp_executesql so the batch still compiles on databases that lack the
    ''' column.
    ''' </summary>
    Public Const RestrictedConnectionScalarSql As String = "IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 AND DocumentClassificationEnabled=1) AND (LEFT(APP_NAME(),13)=N''SilaPrivacy1|'' OR SESSION_CONTEXT(N''sila_privacy_session'') IS NOT NULL OR SESSION_CONTEXT(N''sila_web_session'') IS NOT NULL) THEN 1 ELSE 0 END'"

    Public Shared Function LabelEnabled() As Boolean
        Return True
    End Function

    Public Shared Function IsRestrictedSession() As Boolean
        Return VelratoDocumentClassificationRuntime.IsBound
    End Function

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Nothing and DBNull mean Normal. Any other value must read invariantly as an integer from 0
    ''' to 2. For example, "1" gives Confidential, while "3" or "1.5" throws
    ''' InvalidOperationException.
    ''' </summary>
    Public Shared Function Parse(ByVal value As Object) As SilaDocumentClassificationLevel
        If value Is Nothing OrElse value Is DBNull.Value Then Return SilaDocumentClassificationLevel.Normal
        Dim numeric As Integer
        If Not Integer.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, numeric) OrElse numeric < 0 OrElse numeric > 2 Then
            Throw New InvalidOperationException("تصنيف المستند غير صالح. أعد تحميله.")
        End If
        Return CType(CByte(numeric), SilaDocumentClassificationLevel)
    End Function

    Public Shared Function Caption(ByVal level As SilaDocumentClassificationLevel) As String
        Select Case level
            Case SilaDocumentClassificationLevel.Normal
                Return "عادي"
            Case SilaDocumentClassificationLevel.Confidential
                Return "سري"
            Case SilaDocumentClassificationLevel.TopSecret
                Return "سري للغاية"
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(level))
        End Select
    End Function

    ''' <summary>
    ''' Returns the highest granted level, checking TopSecret first. A user holding only the
    ''' confidential permission gets Confidential, and a user with neither permission gets Normal.
    ''' </summary>
    Public Shared Function Clearance(ByVal canExecute As Func(Of String, Boolean)) As SilaDocumentClassificationLevel
        If canExecute Is Nothing Then Throw New ArgumentNullException(NameOf(canExecute))
        If canExecute(TopSecretPermission) Then Return SilaDocumentClassificationLevel.TopSecret
        If canExecute(ConfidentialPermission) Then Return SilaDocumentClassificationLevel.Confidential
        Return SilaDocumentClassificationLevel.Normal
    End Function

    Public Shared Function CurrentClearance() As SilaDocumentClassificationLevel
        Return Clearance(Function(key) SilaPermissionEvaluator.Evaluate(key, Nothing, False).ExecuteAllowed)
    End Function

    ''' <summary>
    ''' The Parse calls only validate: an undefined enum value such as 5 throws, and their results
    ''' are discarded. Reading then needs the per-document allowance and level &lt;= clearance. For
    ''' example, Confidential (1) under a TopSecret (2) clearance is readable, but TopSecret under a
    ''' Confidential clearance is not.
    ''' </summary>
    Public Shared Function CanRead(ByVal level As SilaDocumentClassificationLevel, ByVal clearanceLevel As SilaDocumentClassificationLevel, ByVal documentAllowed As Boolean) As Boolean
        Parse(CInt(level))
        Parse(CInt(clearanceLevel))
        Return documentAllowed AndAlso level <= clearanceLevel
    End Function

    ''' <summary>
    ''' The clearance must cover both the current and the requested level. So a Confidential user
    ''' can neither raise a document to TopSecret nor change one already TopSecret, even when it is
    ''' pending, unlocked and editable.
    ''' </summary>
    Public Shared Function CanClassify(ByVal oldLevel As SilaDocumentClassificationLevel, ByVal newLevel As SilaDocumentClassificationLevel, ByVal clearanceLevel As SilaDocumentClassificationLevel, ByVal pending As Boolean, ByVal locked As Boolean, ByVal documentEditAllowed As Boolean) As Boolean
        Return pending AndAlso Not locked AndAlso documentEditAllowed AndAlso
               CanRead(oldLevel, clearanceLevel, True) AndAlso CanRead(newLevel, clearanceLevel, True)
    End Function

    ''' <summary>
    ''' Copies the company's flag into the selected row only when that row has the column; a missing
    ''' company row writes False.
    ''' </summary>
    Public Shared Sub ApplyCompanySetting(ByVal selected As DataRow, ByVal company As DataRow)
        If selected IsNot Nothing AndAlso selected.Table.Columns.Contains("DocumentClassificationEnabled") Then _
            selected("DocumentClassificationEnabled") = IsEnabled(company)
    End Sub

    ''' <summary>
    ''' False when the row is Nothing, lacks the column, or holds DBNull.
    ''' </summary>
    Public Shared Function IsEnabled(ByVal settings As DataRow) As Boolean
        Return settings IsNot Nothing AndAlso settings.Table.Columns.Contains("DocumentClassificationEnabled") AndAlso
               Not settings.IsNull("DocumentClassificationEnabled") AndAlso
               Convert.ToBoolean(settings("DocumentClassificationEnabled"), CultureInfo.InvariantCulture)
    End Function
End Class

Friend NotInheritable Class SilaDocumentClassificationSession

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Rejects a negative user number or a blank source, and requires that source matches the
    ''' active company connection. It reads the permission generation before computing clearance.
    ''' Afterwards it rechecks company, user and generation, so a change during the computation
    ''' raises DBConcurrencyException instead of binding a clearance built on stale state.
    ''' </summary>
    Friend Shared Function BindCurrent(ByVal source As String) As String
        Dim userNumber = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If userNumber < 0 OrElse String.IsNullOrWhiteSpace(source) Then _
            Throw New UnauthorizedAccessException("تعذر تحديد جلسة المستخدم.")
        If Not IsCurrentCompany(source) Then Throw (New UnauthorizedAccessException("تغيرت الشركة أثناء تجهيز الصلاحيات."))
        Dim generation = SilaPermissionEvaluator.GenerationForReader(source, userNumber)
        SilaPermissionEvaluator.Invalidate()
        Dim root = SilaDocumentClassification.CurrentClearance()
        If Not IsCurrentCompany(source) OrElse userNumber <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse generation <> SilaPermissionEvaluator.GenerationForReader(source, userNumber) Then
            Throw New DBConcurrencyException("تغيرت الصلاحيات أثناء تجهيز المستندات. أعد تسجيل الدخول.")
        End If
        Return Create(source, userNumber, root, generation)
    End Function

    ''' <summary>
    ''' Stricter than BindBackground: actor 0 is refused here, whereas BindBackground rejects only
    ''' negative actors.
    ''' </summary>
    Friend Shared Function BindWorker(ByVal source As String, ByVal actor As Long, ByVal clearance As SilaDocumentClassificationLevel, ByVal generation As String) As String
        If actor <= 0 Then Throw New UnauthorizedAccessException("تعذر تحديد مستخدم الطلب.")
        Return BindBackground(source, actor, clearance, generation)
    End Function

    ''' <summary>
    ''' Renaming the application to SilaWorkerPrivacy means ReadSessionID finds no session id, so
    ''' Create always issues a fresh GUID. Create's current-user check is also turned off, because
    ''' the actor here is passed in rather than taken from the signed-in user.
    ''' </summary>
    Friend Shared Function BindBackground(ByVal source As String, ByVal actor As Long, ByVal clearance As SilaDocumentClassificationLevel, ByVal generation As String) As String
        If actor < 0 Then Throw New UnauthorizedAccessException("تعذر تحديد مستخدم الطلب.")
        Dim builder = New SqlConnectionStringBuilder(source) With {.ApplicationName = "SilaWorkerPrivacy"}
        Dim bound = Create(builder.ConnectionString, actor, clearance, generation, False)
        ' The bound string's application name carries the new session id, which ReadSessionID
        ' extracts for @id. The update shortens the row's 12-hour expiry to 5 minutes.
        Using connection = New SqlConnection(bound), command = New SqlCommand("UPDATE dbo.TblDocumentClassificationSession SET ExpiresUtc=DATEADD(minute,5,SYSUTCDATETIME()) WHERE SessionID=@id", connection)
            connection.Open()
            command.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = ReadSessionID(bound)
            command.ExecuteNonQuery()
        End Using
        Return bound
    End Function

    ''' <summary>
    ''' Compares connection strings with Application Name removed from both, since bound strings
    ''' differ from the active one only there. Returns False when there is no active connection
    ''' object.
    ''' </summary>
    Private Shared Function IsCurrentCompany(ByVal source As String) As Boolean
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return False
        Dim current = New SqlConnectionStringBuilder(source)
        Dim active = New SqlConnectionStringBuilder(OBJ.SQLconn.ConnectionString)
        current.Remove("Application Name")
        active.Remove("Application Name")
        Return current.EquivalentTo(active)
    End Function

    ''' <summary>
    ''' Reuses the session id already embedded in source, otherwise generates a new GUID. Inside a
    ''' serializable transaction it locks the company for reading and requires that the caller's
    ''' generation still equals the actor's current native generation.
    ''' </summary>
    Private Shared Function Create(ByVal source As String, ByVal actor As Long, ByVal clearance As SilaDocumentClassificationLevel, ByVal generation As String, Optional ByVal requireCurrentActor As Boolean = True) As String
        Dim sessionId = ReadSessionID(source)
        If sessionId = Guid.Empty Then sessionId = Guid.NewGuid()
        Using connection = New SqlConnection(source)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                If generation <> SilaPermissionPriorPolicyStore.CurrentNativeGeneration(source, actor) Then _
                    Throw New DBConcurrencyException("تغيرت صلاحيات المستندات.")
                ' The batch fails if the filter function is missing, and purges expired sessions.
                ' It refuses a session GUID owned by another user. It then renews the caller's own
                ' row (Del=0, 12-hour expiry) or inserts one when no row was updated.
                Using command = New SqlCommand("IF OBJECT_ID(N'dbo.fnSilaDocumentClassificationAllowed',N'IF') IS NULL THROW 51000,N'لم يكتمل تحديث حماية المستندات.',1; DELETE dbo.TblDocumentClassificationSession WHERE ExpiresUtc<SYSUTCDATETIME(); IF EXISTS(SELECT 1 FROM dbo.TblDocumentClassificationSession WHERE SessionID=@session AND UserNo<>@user) THROW 51000,N'تغير مستخدم جلسة المستندات.',1; UPDATE dbo.TblDocumentClassificationSession SET MaxLevel=@level,PermissionGeneration=@generation,ExpiresUtc=DATEADD(hour,12,SYSUTCDATETIME()),Del=0 WHERE SessionID=@session AND UserNo=@user; IF @@ROWCOUNT=0 INSERT dbo.TblDocumentClassificationSession(SessionID,UserNo,MaxLevel,PermissionGeneration,ExpiresUtc,SaveUser,SaveDate,SaveTime) VALUES(@session,@user,@level,@generation,DATEADD(hour,12,SYSUTCDATETIME()),@user,GETDATE(),CONVERT(nvarchar(8),GETDATE(),108));", connection, transaction)
                    command.Parameters.Add("@session", SqlDbType.UniqueIdentifier).Value = sessionId
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = actor
                    command.Parameters.Add("@level", SqlDbType.TinyInt).Value = CByte(clearance)
                    ' Stores the SHA-256 of the UTF-8 generation as 64 uppercase hex characters
                    ' without dashes, not the generation text itself.
                    Using sha = Security.Cryptography.SHA256.Create()
                        command.Parameters.Add("@generation", SqlDbType.NVarChar, 256).Value = BitConverter.ToString(sha.ComputeHash(Text.Encoding.UTF8.GetBytes(generation))).Replace("-", "")
                    End Using
                    command.ExecuteNonQuery()
                End Using
                ' Checked last, before commit, so a user or company switch during the write leaves
                ' the transaction uncommitted when it is disposed.
                If requireCurrentActor AndAlso (actor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse Not IsCurrentCompany(source)) Then _
                    Throw New DBConcurrencyException("تغيرت جلسة المستخدم أثناء تجهيز المستندات.")
                transaction.Commit()
            End Using
        End Using
        ' The result differs from source only in the application name: the prefix plus the GUID in
        ' hyphenated "D" form.
        Dim builder = New SqlConnectionStringBuilder(source) With {.ApplicationName = "SilaPrivacy1|" & sessionId.ToString("D", CultureInfo.InvariantCulture)}
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Returns Guid.Empty when the prefix is absent or the remainder isn't a GUID; Create treats
    ''' Empty as "issue a new id".
    ''' </summary>
    Private Shared Function ReadSessionID(ByVal source As String) As Guid
        Dim builder = New SqlConnectionStringBuilder(source)
        Dim id As Guid
        If builder.ApplicationName.StartsWith("SilaPrivacy1|", StringComparison.Ordinal) AndAlso
           Guid.TryParse(builder.ApplicationName.Substring("SilaPrivacy1|".Length), id) Then Return id
        Return Guid.Empty
    End Function

    ''' <summary>
    ''' Also true unless exactly one row matches the current user, is not deleted, is not marked
    ''' INVALID, and expires more than 10 minutes from now. So a 12-hour session asks for refresh
    ''' once under 10 minutes remain, and a 5-minute worker row always does.
    ''' </summary>
    Friend Shared Function NeedsRefresh(ByVal source As String) As Boolean
        Dim id = ReadSessionID(source)
        If id = Guid.Empty OrElse Not IsCurrentCompany(source) Then Return True
        Using connection = New SqlConnection(source),
              command = New SqlCommand("SELECT COUNT(*) FROM dbo.TblDocumentClassificationSession WHERE SessionID=@id AND UserNo=@user AND Del=0 AND PermissionGeneration<>N'INVALID' AND ExpiresUtc>DATEADD(minute,10,SYSUTCDATETIME());", connection)
            connection.Open()
            command.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = id
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1
        End Using
    End Function

    ''' <summary>
    ''' Parses the session id the same way as ReadSessionID and deletes that row. Unbound strings
    ''' are left alone, with no database call.
    ''' </summary>
    Friend Shared Sub Revoke(ByVal source As String)
        Dim builder = New SqlConnectionStringBuilder(source)
        Dim id As Guid
        If builder.ApplicationName.StartsWith("SilaPrivacy1|", StringComparison.Ordinal) AndAlso
           Guid.TryParse(builder.ApplicationName.Substring("SilaPrivacy1|".Length), id) Then
            Using connection = New SqlConnection(source),
                  command = New SqlCommand("DELETE dbo.TblDocumentClassificationSession WHERE SessionID=@id", connection)
                connection.Open()
                command.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = id
                command.ExecuteNonQuery()
            End Using
        End If
    End Sub
End Class
