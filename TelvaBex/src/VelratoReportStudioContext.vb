''' <summary>
''' One immutable authority envelope for a chat report generation. The web path freezes a daemon snapshot; native Windows records source/generation/session values.
''' </summary>
Public NotInheritable Class VelratoReportStudioContext
    ''' <summary>
    ''' Set only by CaptureWeb, after construction; when present it makes IsWeb true, and
    ''' StillValidCore then defers entirely to SilaAiArtifactAuthority.IsCurrent.
    ''' </summary>
    Private mWebAuthority As SilaAiArtifactAuthority.Snapshot
    ''' <summary>
    ''' Privacy value read from Source at construction, or -1 for denied contexts. StillValid
    ''' compares it with a fresh read, while StillValidBeforeLockedDemand skips that comparison on
    ''' the native path.
    ''' </summary>
    Friend ReadOnly PrivacyGeneration As Long
    ''' <summary>
    ''' Set only by CreateArchiveContext; when present, validity needs both the live parent context
    ''' and the archive database's own generation and source binding to still match.
    ''' </summary>
    Private mArchiveParent As VelratoReportStudioContext

    Private Sub New(source As String, actor As Long, generation As String, permissionIdentity As String,
                    sessionKey As String, workBranch As Long, valid As Boolean, reason As String,
                    currencyAccess As Boolean, seeAll As Boolean,
                    programSnapshot As DataTable, subject As SilaPermissionSubject, sourceBinding As String,
                    userRow As DataRow)
        mSource = source
        mActor = actor
        mGeneration = generation
        mPermissionIdentity = permissionIdentity
        mSessionKey = sessionKey
        mWorkBranch = workBranch
        mCaptureValid = valid
        mDeniedReason = reason
        mCurrencyAccess = currencyAccess
        mSeeAllBranches = seeAll
        mProgramSnapshot = programSnapshot
        mSubject = subject
        mSourceBinding = sourceBinding
        mUserRow = userRow
        ' Privacy is read only for valid contexts, so denied contexts, which have no source, get
        ' -1 without a read.
        PrivacyGeneration = If(valid, SilaAiArtifactAuthority.ReadPrivacy(source), -1L)
    End Sub

    ' Archive generation keeps the live chat's actor, permission identity, session, and branch but replaces company source, permission generation,
    ' currency availability, branch flag, and program snapshot with another compatible archived database.
    Friend Shared Function CreateArchiveContext(parent As VelratoReportStudioContext, source As String,
                                                generation As String, currencyAccess As Boolean, seeAll As Boolean,
                                                programSnapshot As DataTable,
                                                subject As SilaPermissionSubject, sourceBinding As String,
                                                userRow As DataRow) As VelratoReportStudioContext
        ' A null parent throws here, unlike the capture methods, which turn their failures into
        ' denied contexts.
        If parent Is Nothing Then Throw New ArgumentNullException(NameOf(parent))
        ' The archive context is always marked valid with no reason; its later validity runs
        ' through mArchiveParent, so it stops being valid as soon as the parent does.
        Return New VelratoReportStudioContext(
            source, parent.Actor, generation, parent.PermissionIdentity, parent.SessionKey,
            parent.WorkBranch, True, Nothing, currencyAccess, seeAll, programSnapshot, subject, sourceBinding,
            userRow) With {.mArchiveParent = parent}
    End Function

    ''' <summary>
    ''' The archive denial helpers only wrap Deny with a fixed Arabic reason; the fiscal year is
    ''' formatted with the invariant culture so its digits do not depend on the thread culture.
    ''' </summary>
    Friend Shared Function DenyArchiveSession() As VelratoReportStudioContext
        Return Deny("أرشيف السنوات متاح لجلسة سطح المكتب الأصلية فقط.")
    End Function

    Friend Shared Function DenyArchiveUser(fiscalYear As Integer) As VelratoReportStudioContext
        Return Deny("المستخدم غير موجود في أرشيف سنة " & fiscalYear.ToString(Globalization.CultureInfo.InvariantCulture))
    End Function

    Friend Shared Function DenyArchiveFailed() As VelratoReportStudioContext
        Return Deny("تعذر تجهيز سياق أرشيف السنة.")
    End Function
    Friend ReadOnly Property OriginalWebAuthority As SilaAiArtifactAuthority.Snapshot
        Get
            Return mWebAuthority
        End Get
    End Property
    Friend ReadOnly Property IsWeb As Boolean
        Get
            Return mWebAuthority IsNot Nothing
        End Get
    End Property
    Friend ReadOnly Property WebSessionID As Guid
        Get
            Return If(mWebAuthority Is Nothing, Guid.Empty, mWebAuthority.SessionId)
        End Get
    End Property

    Public ReadOnly Property Source As String
        Get
            Return mSource
        End Get
    End Property
    Private ReadOnly mSource As String

    Public ReadOnly Property Actor As Long
        Get
            Return mActor
        End Get
    End Property
    Private ReadOnly mActor As Long

    Public ReadOnly Property Generation As String
        Get
            Return mGeneration
        End Get
    End Property
    Private ReadOnly mGeneration As String

    Public ReadOnly Property PermissionIdentity As String
        Get
            Return mPermissionIdentity
        End Get
    End Property
    Private ReadOnly mPermissionIdentity As String

    Public ReadOnly Property SessionKey As String
        Get
            Return mSessionKey
        End Get
    End Property
    Private ReadOnly mSessionKey As String

    Public ReadOnly Property WorkBranch As Long
        Get
            Return mWorkBranch
        End Get
    End Property
    Private ReadOnly mWorkBranch As Long

    Public ReadOnly Property CaptureValid As Boolean
        Get
            Return mCaptureValid
        End Get
    End Property
    Private ReadOnly mCaptureValid As Boolean

    Public ReadOnly Property DeniedReason As String
        Get
            Return mDeniedReason
        End Get
    End Property
    Private ReadOnly mDeniedReason As String

    Public ReadOnly Property CurrencyAccess As Boolean
        Get
            Return mCurrencyAccess
        End Get
    End Property
    Private ReadOnly mCurrencyAccess As Boolean

    Public ReadOnly Property SeeAllBranches As Boolean
        Get
            Return mSeeAllBranches
        End Get
    End Property
    Private ReadOnly mSeeAllBranches As Boolean
    Friend ReadOnly Property Subject As SilaPermissionSubject
        Get
            Return mSubject
        End Get
    End Property
    Private ReadOnly mSubject As SilaPermissionSubject
    Friend ReadOnly Property SourceBinding As String
        Get
            Return mSourceBinding
        End Get
    End Property
    Private ReadOnly mSourceBinding As String
    Friend ReadOnly Property UserRow As DataRow
        Get
            Return mUserRow
        End Get
    End Property
    Private ReadOnly mUserRow As DataRow

    Friend ReadOnly Property ProgramSnapshot As DataTable
        Get
            Return mProgramSnapshot
        End Get
    End Property
    Private ReadOnly mProgramSnapshot As DataTable

    ''' <summary>
    ''' Builds a native context in a fixed order. It reads the user, checks the connection, and
    ''' gathers source, session, identity and branch. It then copies the program row, pins the
    ''' permission generation and snapshot, and evaluates currency and branch access inside an
    ''' isolated scope. Finally it re-reads user, generation and company before returning, and any
    ''' failed step or exception yields a denied context.
    ''' </summary>
    Public Shared Function CaptureNative() As VelratoReportStudioContext
        Try
            Dim current As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            ' These connection checks must precede deriving source from the connection string.
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse OBJ.SQLconn.ConnectionString Is Nothing Then
                Return Deny("لا يوجد اتصال نشط بالشركة.")
            End If
            ' Only negative user numbers are treated as unknown; zero passes this check.
            If current < 0 Then Return Deny("مستخدم غير معروف.")
            Dim source As String = VelratoDocumentClassificationRuntime.DisplaySource(OBJ.SQLconn.ConnectionString)
            Dim session As VelratoSessionContext = VelratoSessionContext.Current
            ' A missing session is recorded as an empty key, the same fallback StillValidCore uses
            ' when comparing.
            Dim sessionKey As String = If(session Is Nothing, String.Empty, session.CacheKey)
            Dim permissionIdentity As String = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
            Dim workBranch As Long = CLng(OBJ.ToDec(CurrentBranchID))
            If ProgDr Is Nothing OrElse ProgDr.Table Is Nothing Then Return Deny("إعدادات الشركة غير جاهزة.")
            ' Clone copies only the schema and ImportRow copies the row's values, giving a one-row
            ' table whose Rows(0) becomes the isolated scope's program row.
            Dim prog As DataTable = ProgDr.Table.Clone()
            prog.ImportRow(ProgDr)
            ' The generation is pinned once and reused for the snapshot, the drift check after
            ' preparation and every later StillValid call.
            Dim generation As String = SilaPermissionEvaluator.GenerationForReader(source, current)
            If generation Is Nothing Then Return Deny("تعذر تثبيت جيل الصلاحيات.")
            Dim userRow As DataRow = SilaPermissionDiagnostics.LoadLegacyRow(current, source)
            Dim authority As SilaPermissionSnapshot = SilaPermissionEvaluator.SnapshotForSource(current, source, generation)
            ' The snapshot must have loaded, have its store available and belong to the same user
            ' number; a snapshot for another user is rejected like a load failure.
            If authority Is Nothing OrElse authority.LoadFailed OrElse
               authority.StoreUnavailable OrElse authority.UserNo <> current Then
                Return Deny("تعذر تثبيت صلاحيات المستخدم.")
            End If
            Dim subject As SilaPermissionSubject = SilaPermissionSubject.ForUser(current, userRow, authority)
            Dim sourceBinding As String = authority.NativeSourceBinding
            Dim currencyAccess As Boolean = False
            Dim seeAll As Boolean = False
            ' Currency and branch flags are read while the isolated scope carries this user,
            ' program row and branch, and are copied to locals before the scope is disposed.
            Using SilaExecutionUserContext.BeginIsolatedScope()
                With SilaExecutionUserContext.Current
                    .User = current.ToString(Globalization.CultureInfo.InvariantCulture)
                    .UserDr = userRow
                    .ProgDt = prog
                    .ProgDr = prog.Rows(0)
                    .CurrentBranchID = workBranch
                End With
                ' Capture final availability decisions to immutable context fields. Same-thread
                ' preparation may rely on the isolated scope above; any later demand uses Subject.
                currencyAccess = VelratoModuleAccessService.ScopeAvailable("Currency")
                seeAll = SilaPermissionEvaluator.
                         EvaluateLegacyPermissionFor(subject, "ShowAllBranches",
                                                    False).ExecuteAllowed
            End Using
            ' The complete preparation envelope must remain on the same actor/session/
            ' permission generation/database. Any drift denies the whole chat request
            ' rather than resuming a partially prepared dictionary.
            If VelratoWorkspaceAuthorizationService.CurrentUserNumber() <> current Then
                Return Deny("تغيّر المستخدم أثناء التحضير.")
            End If
            If SilaPermissionEvaluator.GenerationForReader(source, current) <> generation Then
                Return Deny("تغيّرت الصلاحيات أثناء التحضير.")
            End If
            ' The check goes through SameCompany, so a live connection string that differs only in
            ' Application Name still counts as the same company.
            If Not SameCompany(OBJ.SQLconn.ConnectionString, source) Then
                Return Deny("تغيّرت الشركة أثناء التحضير.")
            End If
            Return New VelratoReportStudioContext(source, current, generation, permissionIdentity, sessionKey,
                                               workBranch, True, Nothing, currencyAccess, seeAll,
                                               prog, subject, sourceBinding, userRow)
        Catch ex As Exception
            ' Exceptions are logged and turned into a denied context, so callers check
            ' CaptureValid and DeniedReason instead of catching.
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.CaptureNative", "", Nothing)
            Return Deny("تعذر تجهيز سياق التقرير.")
        End Try
    End Function

    ''' <summary>
    ''' Builds a web context from a session id. It binds the session on a private connection and
    ''' needs exactly one matching session row for user and branch. It then captures the artifact
    ''' authority, permission snapshot and program row and evaluates currency and branch access.
    ''' Before returning it confirms that the frozen web authority is still current.
    ''' </summary>
    Friend Shared Function CaptureWeb(source As String, sessionId As Guid) As VelratoReportStudioContext
        If sessionId = Guid.Empty Then Return Deny("جلسة الويب غير صالحة.")
        Try
            Dim current As Long, branch As Long
            Using conn As New SqlClient.SqlConnection(source)
                conn.Open()
                ' SQL Server session context belongs to the connection, so the session key is set
                ' on this open connection just before the context query that runs on it.
                VelratoStoreRepository.Exec(
                    conn, Nothing,
                    "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@session",
                    "@session", sessionId)
                Dim context = VelratoStoreRepository.Table(
                    conn, Nothing,
                    "SELECT c.UserNo,ISNULL(s.BranchID,0) BranchID " &
                    "FROM sila_web.v1_ctx() c " &
                    "JOIN sila_web.Session s ON s.SessionID=c.SessionID " &
                    "WHERE c.SessionID=@session",
                    "@session", sessionId)
                ' Zero rows, such as for an ended session, and more than one row both deny;
                ' returning inside Using still closes the connection.
                If context.Rows.Count <> 1 Then Return Deny("انتهت جلسة الويب أو تغيرت صلاحياتها.")
                current = Convert.ToInt64(context.Rows(0)("UserNo"), Globalization.CultureInfo.InvariantCulture)
                ' ISNULL in the query makes a session without a branch yield branch 0.
                branch = Convert.ToInt64(context.Rows(0)("BranchID"), Globalization.CultureInfo.InvariantCulture)
            End Using
            Dim authority As SilaAiArtifactAuthority.Snapshot = SilaAiArtifactAuthority.Capture(source, current, sessionId)
            Dim user As SilaWebPrints.PrintUser = SilaWebPrints.LoadPrintUser(source, current)
            Dim userRow As DataRow = SilaPermissionDiagnostics.LoadLegacyRow(current, source)
            Dim generation As String = SilaPermissionEvaluator.GenerationForReader(source, current)
            Dim permissionAuthority As SilaPermissionSnapshot = SilaPermissionEvaluator.SnapshotForSource(current, source, generation)
            If permissionAuthority Is Nothing OrElse permissionAuthority.LoadFailed OrElse
                permissionAuthority.StoreUnavailable OrElse permissionAuthority.UserNo <> current Then
                Return Deny("تعذر تثبيت صلاحيات المستخدم.")
            End If
            Dim subject As SilaPermissionSubject = SilaPermissionSubject.ForUser(current, userRow, permissionAuthority)
            ' Same Clone plus ImportRow copy as the native path, so the isolated scope and the
            ' stored context share a one-row program table.
            Dim prog As DataTable = user.Prog.Table.Clone()
            prog.ImportRow(user.Prog)
            Dim currencyAccess As Boolean = False
            Using SilaExecutionUserContext.BeginIsolatedScope()
                With SilaExecutionUserContext.Current
                    .User = current.ToString(Globalization.CultureInfo.InvariantCulture)
                    .UserDr = userRow
                    .ProgDt = prog
                    .ProgDr = prog.Rows(0)
                    .CurrentBranchID = branch
                End With
                currencyAccess = VelratoModuleAccessService.ScopeAvailable("Currency")
            End Using
            ' Permission identity is "web:" followed by the session id in hyphenated D format, and
            ' the session key is that D-format id alone; ShowAllBranches is evaluated here against
            ' the captured subject.
            Dim context2 = New VelratoReportStudioContext(
                source, current, generation, "web:" & sessionId.ToString("D"), sessionId.ToString("D"), branch,
                True, Nothing, currencyAccess,
                SilaPermissionEvaluator.
                EvaluateLegacyPermissionFor(subject, "ShowAllBranches",
                                           False).ExecuteAllowed,
                prog, subject, permissionAuthority.NativeSourceBinding, userRow)
            ' The web authority must be attached before the StillValid call below, because only
            ' then does StillValidCore switch to IsCurrent.
            context2.mWebAuthority = authority
            ' A web authority that is no longer current at this point denies the whole request.
            If Not context2.StillValid() Then Return Deny("تغير نطاق الطلب أثناء التحضير.")
            Return context2
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "ReportStudio.CaptureWeb", "", Nothing)
            Return Deny("تعذر تجهيز سياق التقرير من جلسة الويب.")
        End Try
    End Function

    ''' <summary>
    ''' Denied contexts carry actor -1, branch 0, no source and CaptureValid False, so StillValid
    ''' returns False for them at once and PrivacyGeneration is -1.
    ''' </summary>
    Private Shared Function Deny(reason As String) As VelratoReportStudioContext
        Return New VelratoReportStudioContext(Nothing, -1, Nothing, Nothing, Nothing, 0, False, reason, False, False,
                                           Nothing, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Treats two connection strings as the same target when they match apart from Application
    ''' Name; blank or unparsable input gives False. For example, "Server=a;Database=b;Application
    ''' Name=x" and the same string with Application Name=y compare as True.
    ''' </summary>
    Public Shared Function SameCompany(left As String, right As String) As Boolean
        If String.IsNullOrWhiteSpace(left) OrElse String.IsNullOrWhiteSpace(right) Then Return False
        Try
            Dim leftBuilder As New SqlClient.SqlConnectionStringBuilder(left)
            Dim rightBuilder As New SqlClient.SqlConnectionStringBuilder(right)
            leftBuilder.Remove("Application Name")
            rightBuilder.Remove("Application Name")
            ' EquivalentTo compares the remaining keyword and value sets, so key order in the
            ' strings does not matter.
            Return leftBuilder.EquivalentTo(rightBuilder)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Full validity check, including the privacy generation on the native path.
    ''' </summary>
    Public Function StillValid() As Boolean
        Return StillValidCore(True)
    End Function

    ''' <summary>
    ''' Same check as StillValid, except that the native path skips the privacy comparison; web
    ''' contexts still use IsCurrent, and archive contexts still run the parent's full StillValid.
    ''' </summary>
    Friend Function StillValidBeforeLockedDemand() As Boolean
        Return StillValidCore(False)
    End Function

    ''' <summary>
    ''' A denied capture fails first, and a web context defers to its frozen authority. An archive
    ''' context needs both the parent and the archive database to still match. A native context must
    ''' match every captured value, ending with a fresh permission snapshot whose source binding
    ''' equals the captured one.
    ''' </summary>
    Private Function StillValidCore(readPrivacy As Boolean) As Boolean
        If Not CaptureValid Then Return False
        If mWebAuthority IsNot Nothing Then Return SilaAiArtifactAuthority.IsCurrent(mWebAuthority)
        If mArchiveParent IsNot Nothing Then
            Return mArchiveParent.StillValid() AndAlso ArchiveAuthorityCurrent()
        End If
        ' Native checks run inside Try, so any exception, including one from the permission store,
        ' counts as invalid.
        Try
            If VelratoWorkspaceAuthorizationService.CurrentUserNumber() <> Actor Then Return False
            Dim session As VelratoSessionContext = VelratoSessionContext.Current
            If (If(session Is Nothing,
                String.Empty, session.CacheKey)) <> SessionKey Then Return False
            If VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() <> PermissionIdentity Then Return _
                False
            If CLng(OBJ.ToDec(CurrentBranchID)) <> WorkBranch Then Return False
            If SilaPermissionEvaluator.GenerationForReader(Source, Actor) <> Generation Then Return False
            If readPrivacy AndAlso
               SilaAiArtifactAuthority.ReadPrivacy(Source) <> PrivacyGeneration Then Return False
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse
               Not SameCompany(OBJ.SQLconn.ConnectionString, Source) Then Return False
            Dim current As SilaPermissionSnapshot = SilaPermissionEvaluator.SnapshotForSource(Actor, Source, Generation)
            If current Is Nothing OrElse current.UserNo <> Actor Then Return False
            ' This final match ties the fresh snapshot to the same native source binding captured
            ' with the context.
            Return current.NativeSourceBinding = SourceBinding
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takes the company read lock under a serializable transaction, then re-reads the archive
    ''' database's native generation for the actor and its source binding. It returns True only if
    ''' both still equal the captured values, and any connection, lock or read failure gives False.
    ''' </summary>
    Private Function ArchiveAuthorityCurrent() As Boolean
        Try
            Using connection As New SqlClient.SqlConnection(Source)
                connection.Open()
                Using transaction = connection.BeginTransaction(
                IsolationLevel.Serializable)
                    SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                    ' On a mismatch, Return leaves the Using blocks without Commit, so disposing
                    ' the uncommitted transaction rolls it back and releases the lock.
                    If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(
                   connection, transaction, Actor) <> Generation Then Return False
                    If SilaPermissionPriorPolicyStore.ReadSourceBinding(
                   connection, transaction) <> SourceBinding Then Return False
                    transaction.Commit()
                End Using
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Answers whether a legacy permission flag is allowed for this context; blank flags are
    ''' refused, and any exception is logged and treated as not allowed.
    ''' </summary>
    Friend Function ReportAllowed(flag As String) As Boolean
        If String.IsNullOrWhiteSpace(flag) Then Return False
        Try
            ' Web contexts and native contexts prepared after isolation retain this cached
            ' exact subject so archive demand is not affected by fallback timing.
            If Subject IsNot Nothing Then
                Return SilaPermissionEvaluator.
                       EvaluateLegacyPermissionFor(Subject, flag,
                                                    False).ExecuteAllowed
            End If
            ' Reached only when Subject is Nothing, as for denied contexts; the evaluation then
            ' does not use this context's captured user.
            Return SilaPermissionEvaluator.EvaluateLegacyPermission(flag,
                                                                    False).ExecuteAllowed
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(
                ex, "ReportStudio.ReportAllowed", "", Nothing)
            Return False
        End Try
    End Function

End Class
