' Prepares company users for offline sign-in in one time-budgeted pass. It reads every user in a
' single SQL batch and splits them into excluded and allowed users. It then removes local
' verifiers and snapshot files for users who are no longer allowed, builds a password verifier and
' then a snapshot for each remaining user in priority order, and finally refreshes the user-0
' snapshot. Progress is kept in a protected JSON state file with a round counter, so a pass
' stopped by budget, saving or cancellation resumes on the next call. The readiness helpers read
' only that state and the snapshot folder.
Imports Newtonsoft.Json.Linq

''' <summary>
''' تجهيز المستخدمين دورياً للدخول دون اتصال. يقرأ TblUser بطلب واحد صفاً إلى صف، ويستبعد من في
''' sila_web.DesktopOfflineUser، ويحدد فرع كل مستخدم حين يُعطى فرع الجهاز (@b &gt; 0).
''' </summary>
Public NotInheritable Class SilaOfflineUsers

    Public Const DefaultBudgetSeconds As Integer = 20
    ''' <summary>
    ''' Store-relative name passed to ReadProtected and WriteProtected; the file holds the
    ''' serialized PrepareState.
    ''' </summary>
    Public Const StateFileName As String = "login/prepare.vrf"
    ' مهلة طلب قصيرة تسمح بإعادة tick آمنة.
    Private Const UsersTimeoutSeconds As Integer = 30

    ''' <summary>عدد أوامر SQL المنفذة منذ بدء العملية؛ تشخيص عددي بلا أسرار.</summary>
    Public Shared SqlCommands As Integer

    Private Const UsersSql As String =
        "SET NOCOUNT ON;" &
        "SELECT CONVERT(bigint,0) UserNo INTO #x WHERE 1=0;" &
        "SELECT CONVERT(bigint,0) UserNo,CONVERT(bit,0) InBranch,CONVERT(bigint,0) Branch INTO #b WHERE 1=0;" &
        "IF OBJECT_ID(N'sila_web.DesktopOfflineUser',N'U') IS NOT NULL " &
        "EXEC(N'INSERT #x(UserNo) SELECT UserNo FROM sila_web.DesktopOfflineUser WHERE Excluded=1');" &
        "IF @b>0 AND OBJECT_ID(N'dbo.TblUserBranch',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblBranch',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblUser',N'BranchID') IS NOT NULL " &
        "EXEC sys.sp_executesql N'DECLARE @main bigint=(SELECT TOP(1) BranchID FROM dbo.TblBranch WHERE ISNULL(Del,0)=0 AND ISNULL(IsMainBranch,0)=1 ORDER BY BranchID);" &
        "INSERT #b(UserNo,InBranch,Branch) " &
        "SELECT q.UserNo,q.InBranch,CASE WHEN q.InBranch=1 THEN @b WHEN q.Home>0 THEN q.Home WHEN q.Ticked>0 THEN q.Ticked ELSE ISNULL(@main,@b) END " &
        "FROM (SELECT u.UserNo,CONVERT(bigint,ISNULL(u.BranchID,0)) Home," &
        "CONVERT(bigint,ISNULL((SELECT MIN(tb.BranchID) FROM dbo.TblUserBranch tu JOIN dbo.TblBranch tb ON tb.BranchID=tu.BranchID AND ISNULL(tb.Del,0)=0 WHERE tu.UserNo=u.UserNo AND tu.Del=0),0)) Ticked," &
        "CONVERT(bit,CASE WHEN ISNULL(u.BranchID,0)=@b OR (ISNULL(u.BranchID,0)=0 AND @main=@b AND NOT EXISTS(SELECT 1 FROM dbo.TblUserBranch tu2 JOIN dbo.TblBranch tb2 ON tb2.BranchID=tu2.BranchID AND ISNULL(tb2.Del,0)=0 WHERE tu2.UserNo=u.UserNo AND tu2.Del=0)) OR EXISTS(SELECT 1 FROM dbo.TblUserBranch ub JOIN dbo.TblBranch br ON br.BranchID=ub.BranchID AND ISNULL(br.Del,0)=0 WHERE ub.UserNo=u.UserNo AND ub.Del=0 AND ub.BranchID=@b) THEN 1 ELSE 0 END) InBranch " &
        "FROM dbo.TblUser u WHERE u.UserNo>0) q',N'@b bigint',@b=@b;" &
        "SELECT CONVERT(bigint,u.UserNo),CONVERT(nvarchar(200),ISNULL(u.UserName,N'')),u.UserPassword," &
        "CONVERT(bit,CASE WHEN x.UserNo IS NULL THEN 0 ELSE 1 END),CONVERT(bit,ISNULL(b.InBranch,0)),CONVERT(bigint,ISNULL(b.Branch,@b)) " &
        "FROM dbo.TblUser u LEFT JOIN #x x ON x.UserNo=u.UserNo LEFT JOIN #b b ON b.UserNo=u.UserNo " &
        "WHERE u.UserNo>0 ORDER BY u.UserNo;" &
        "DROP TABLE #x;DROP TABLE #b;"

    ''' <summary>
    ''' No BOM and throwOnInvalidBytes=True, so invalid bytes in the state file raise an exception,
    ''' which ReadState turns into a fresh state.
    ''' </summary>
    Private Shared ReadOnly StrictUtf8 As New System.Text.UTF8Encoding(False, True)
    ''' <summary>
    ''' GetFiles' "u*.snap" pattern also matches names such as "ux.snap"; this rule keeps only "u"
    ''' plus 1–19 digits. A 19-digit value above Long.MaxValue is still rejected later by TryParse.
    ''' </summary>
    Private Shared ReadOnly SnapshotFileRule As New System.Text.RegularExpressions.Regex(
        "^u([0-9]{1,19})\.snap$", System.Text.RegularExpressions.RegexOptions.CultureInvariant)

    ' مصنّع اللقطة؛ قابل للاستبدال.
    Friend Shared BuildSnapshot As System.Func(Of String, Long, Long, Threading.CancellationToken, VelratoOfflineSnapshot) =
        Function(cs, userNo, branchId, token) SilaOfflineSnapshotBuilder.Build(cs, userNo, branchId, token, Nothing)

    ''' <summary>
    ''' All members are Shared; the private constructor prevents instances.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>مستخدم الشركة كما يعود من TblUser.</summary>
    Friend NotInheritable Class CompanyUser
        Public UserNo As Long
        Public Name As String = String.Empty
        ''' <summary>
        ''' Held only until the verifier step; Prepare sets it to Nothing after use and again in its
        ''' Finally block.
        ''' </summary>
        Public Password As String
        ''' <summary>
        ''' True when the user number was found in the exclusion table; such users are dropped from
        ''' the allowed list.
        ''' </summary>
        Public Excluded As Boolean
        Public InBranch As Boolean
        ''' <summary>
        ''' Clamped to zero or above; this branch is passed to the snapshot builder for this user.
        ''' </summary>
        Public Branch As Long
    End Class

    ''' <summary>الحالة الدورية لمستخدم: متى فحصنا تجهيزه، وآخر لقطة بنجاح أو فشل.</summary>
    Friend NotInheritable Class UserState
        ''' <summary>رقم دور آخر فحص للتجهيز: صفر يعني لم يُفحَص قط.</summary>
        Public CheckedRound As Long
        ''' <summary>رقم الدور عند آخر لقطة مكتوبة بنجاح: صفر يعني لا لقطة بعد.</summary>
        Public SnapRound As Long
        ''' <summary>وقت آخر لقطة بنجاح بتوقيت UTC.</summary>
        Public SnapUtc As Date
        ''' <summary>نسخة تنسيق آخر لقطة: صفر يعني لا لقطة بعد.</summary>
        Public SnapVersion As Integer
        ''' <summary>رقم الدور الذي فشل فيه صنع اللقطة: يُعاد المحاولة في أدوار لاحقة.</summary>
        Public SnapFailedRound As Long
        ''' <summary>حجم آخر لقطة بنجاح بالبايتات، للقياس فقط.</summary>
        Public Bytes As Long
        ''' <summary>زمن آخر لقطة بنجاح بالملي ثانية، للقياس فقط.</summary>
        Public Milliseconds As Long
    End Class

    ''' <summary>حالة التجهيز الدوري كلها المحفوظة في login/prepare.vrf.</summary>
    Friend NotInheritable Class PrepareState
        ''' <summary>رقم الدور المفتوح.</summary>
        Public Round As Long
        ''' <summary>يكتمل الدور حين ينتهي التجهيز دون توقف.</summary>
        Public RoundComplete As Boolean
        ''' <summary>
        ''' True only when the file was read and carried version 1; Readiness reports nothing while
        ''' it is False.
        ''' </summary>
        Public Known As Boolean
        ''' <summary>
        ''' Sorted user numbers of non-excluded users, rebuilt on every Prepare.
        ''' </summary>
        Public Allowed As New List(Of Long)
        ''' <summary>
        ''' Rebuilt from the latest user read on every Prepare; IsExcluded checks it.
        ''' </summary>
        Public Excluded As New HashSet(Of Long)
        ''' <summary>
        ''' Per-user progress, pruned on each Prepare to users who are still allowed.
        ''' </summary>
        Public Users As New Dictionary(Of Long, UserState)
        ''' <summary>رقم الدور الذي عولجت فيه لقطة المدير العام.</summary>
        Public AdminRound As Long
    End Class

    ''' <summary>يقرأ مستخدمي الشركة كلهم سطراً إلى سطر.</summary>
    Friend Shared Function ReadCompanyUsers(connectionString As String, pcBranchId As Long) As List(Of CompanyUser)
        Dim list As New List(Of CompanyUser)
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlClient.SqlCommand(UsersSql, cn) With {.CommandTimeout = UsersTimeoutSeconds}
                ' A negative branch becomes 0. That skips the whole branch block, so every row
                ' comes back with InBranch 0 and Branch 0.
                cmd.Parameters.Add("@b", SqlDbType.BigInt).Value = Math.Max(0L, pcBranchId)
                ' Interlocked keeps the shared counter increment atomic when calls overlap.
                Threading.Interlocked.Increment(SqlCommands)
                ' The batch's only rowset is the final SELECT; the earlier SELECT INTO, INSERT and
                ' EXEC statements produce none.
                Using reader = cmd.ExecuteReader()
                    Do While reader.Read()
                        ' Ordinals follow the final SELECT's column order. The password column is
                        ' read as an object and converted with invariant culture, and NULL becomes
                        ' an empty string.
                        list.Add(New CompanyUser With {
                            .UserNo = reader.GetInt64(0),
                            .Name = reader.GetString(1),
                            .Password = If(reader.IsDBNull(2), String.Empty, Convert.ToString(reader.GetValue(2), Globalization.CultureInfo.InvariantCulture)),
                            .Excluded = reader.GetBoolean(3),
                            .InBranch = reader.GetBoolean(4),
                            .Branch = Math.Max(0L, reader.GetInt64(5))})
                    Loop
                End Using
            End Using
        End Using
        Return list
    End Function

    Private Shared Function Utc(text As String) As Date
        Return SilaOfflineLogin.ParseUtc(text)
    End Function

    Private Shared Function UtcText(value As Date) As String
        ' Date.MinValue, meaning no snapshot, is written as an empty string.
        Return If(value <> Date.MinValue, SilaOfflineLogin.FormatUtc(value), String.Empty)
    End Function

    ''' <summary>يقرأ prepare.vrf؛ أي تلف أو اختلاف نسخة يسقط إلى حالة خالية تعيد تجهيز كل شيء.</summary>
    Friend Shared Function ReadState(store As VelratoOfflineStore) As PrepareState
        Dim state As New PrepareState
        ' A missing store yields an empty state with Known still False.
        If store Is Nothing Then Return state
        Try
            Dim bytes = store.ReadProtected(StateFileName)
            If bytes Is Nothing Then Return state
            Dim root = VelratoOfflinePolicyFile.ParseObject(StrictUtf8.GetString(bytes))
            ' Any version other than 1 discards the file's contents and starts over.
            If root.Value(Of Long)("v") <> 1 Then Return New PrepareState
            state.Known = True
            state.Round = root.Value(Of Long)("round")
            ' Stored as the number 0 or 1; only 1 counts as complete.
            state.RoundComplete = root.Value(Of Long)("round_complete") = 1
            state.AdminRound = root.Value(Of Long)("admin_round")
            ' A missing or non-array "allowed" value is treated as empty.
            For Each item In If(TryCast(root("allowed"), JArray), New JArray)
                state.Allowed.Add(item.Value(Of Long)())
            Next
            For Each item In If(TryCast(root("excluded"), JArray), New JArray)
                state.Excluded.Add(item.Value(Of Long)())
            Next
            Dim users = TryCast(root("users"), JObject)
            If users IsNot Nothing Then
                For Each prop In users.Properties()
                    Dim userNo As Long
                    ' NumberStyles.None rejects signs, spaces and separators. Non-numeric keys and
                    ' keys ≤0 are skipped rather than failing the read.
                    If Long.TryParse(prop.Name, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, userNo) AndAlso userNo > 0 Then
                        ' Entries whose value is not a JSON object are ignored.
                        Dim item = TryCast(prop.Value, JObject)
                        If item IsNot Nothing Then
                            state.Users(userNo) = New UserState With {
                                .CheckedRound = item.Value(Of Long)("checked_round"),
                                .SnapRound = item.Value(Of Long)("snap_round"),
                                .SnapUtc = Utc(item.Value(Of String)("snap_utc")),
                                .SnapVersion = CInt(item.Value(Of Long)("snap_v")),
                                .SnapFailedRound = item.Value(Of Long)("snap_failed_round"),
                                .Bytes = item.Value(Of Long)("bytes"),
                                .Milliseconds = item.Value(Of Long)("ms")}
                        End If
                    End If
                Next
            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Any read or parse failure apart from out-of-memory gives Round 0. Prepare then opens
            ' round 1, so every user is checked again.
            Return New PrepareState
        End Try
        Return state
    End Function

    ''' <summary>يكتب prepare.vrf كاملاً.</summary>
    Friend Shared Sub WriteState(store As VelratoOfflineStore, state As PrepareState)
        Dim root As New JObject
        root("v") = New JValue(1L)
        root("round") = New JValue(state.Round)
        root("round_complete") = New JValue(If(state.RoundComplete, 1L, 0L))
        ' Omitted while zero.
        If state.AdminRound > 0 Then root("admin_round") = New JValue(state.AdminRound)
        root("allowed") = New JArray(state.Allowed.Select(Function(n) CObj(n)).ToArray)
        ' Sets and user entries are written in ascending order, so the same state always produces
        ' the same bytes.
        root("excluded") = New JArray(state.Excluded.OrderBy(Function(n) n).Select(Function(n) CObj(n)).ToArray)
        Dim users As New JObject
        For Each item In state.Users.OrderBy(Function(p) p.Key)
            Dim node As New JObject
            node("checked_round") = New JValue(item.Value.CheckedRound)
            node("snap_round") = New JValue(item.Value.SnapRound)
            node("snap_utc") = New JValue(UtcText(item.Value.SnapUtc))
            node("snap_v") = New JValue(CLng(item.Value.SnapVersion))
            node("snap_failed_round") = New JValue(item.Value.SnapFailedRound)
            node("bytes") = New JValue(item.Value.Bytes)
            node("ms") = New JValue(item.Value.Milliseconds)
            ' Keys are invariant decimal text, matching the NumberStyles.None parse in ReadState.
            users(item.Key.ToString(Globalization.CultureInfo.InvariantCulture)) = node
        Next
        root("users") = users
        ' GetBytes emits no BOM, so the strict decoder in ReadState reads the text back unchanged.
        store.WriteProtected(StateFileName, System.Text.Encoding.UTF8.GetBytes(root.ToString(Newtonsoft.Json.Formatting.None)))
    End Sub

    Private Shared Function StateOf(state As PrepareState, userNo As Long) As UserState
        Dim item As UserState = Nothing
        ' Get-or-create: a new entry is added to the dictionary, so the next WriteState persists
        ' it.
        If Not state.Users.TryGetValue(userNo, item) Then
            item = New UserState
            state.Users(userNo) = item
        End If
        Return item
    End Function

    Private Shared Function SnapshotPath(store As VelratoOfflineStore, userNo As Long) As String
        ' Forward slashes in the store-relative name become backslashes before it is joined to the
        ' store folder.
        Return System.IO.Path.Combine(store.Folder, VelratoOfflineSnapshot.FileName(userNo).Replace("/"c, "\"c))
    End Function

    ''' <summary>يعدّد كل لقطات snapshot/u*.snap بالأرقام، من دون فحص قاعدة البيانات.</summary>
    Friend Shared Function ListSnapshotUsers(store As VelratoOfflineStore) As List(Of Long)
        Dim users As New List(Of Long)
        Dim dir = System.IO.Path.Combine(store.Folder, "snapshot")
        ' A missing snapshot folder means no snapshots rather than an error.
        If Not System.IO.Directory.Exists(dir) Then Return users
        For Each path In System.IO.Directory.GetFiles(dir, "u*.snap")
            Dim match = SnapshotFileRule.Match(System.IO.Path.GetFileName(path))
            Dim userNo As Long
            ' The userNo > 0 test drops "u0.snap", so user 0 is never listed and never deleted by
            ' Prepare's cleanup.
            If match.Success AndAlso Long.TryParse(match.Groups(1).Value, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, userNo) AndAlso userNo > 0 Then
                users.Add(userNo)
            End If
        Next
        ' Ascending order, independent of the order the file system returns.
        users.Sort()
        Return users
    End Function

    ''' <summary>اللقطة الفعلية جاهزة بالشكل الحالي، أو فشلت في هذا الدور وتؤجل إلى الدور الجديد.</summary>
    Private Shared Function SnapshotCurrent(store As VelratoOfflineStore, st As UserState, round As Long, userNo As Long) As Boolean
        ' A failure in this round counts as current, so the build is not retried until the round
        ' changes: with SnapFailedRound=4 it is skipped in round 4 and tried again in round 5.
        If st.SnapFailedRound = round Then Return True
        ' All three checks must pass: a success in this round, format 12, and the file still on
        ' disk. A snapshot deleted mid-round is therefore rebuilt.
        Return st.SnapRound = round AndAlso st.SnapVersion = 12 AndAlso
               System.IO.File.Exists(SnapshotPath(store, userNo))
    End Function

    Private Shared Function Truncate(value As Date) As Date
        ' Drops sub-second ticks and keeps Kind, e.g. 10:00:00.750 becomes 10:00:00.000.
        Return value.AddTicks(-(value.Ticks Mod TimeSpan.TicksPerSecond))
    End Function

    ''' <summary>ترتيب ثابت: المدخل أولاً، ثم فرع الجهاز، ثم الباقون بتسلسل رقم المستخدم.</summary>
    Friend Shared Function OrderUsers(store As VelratoOfflineStore, users As IEnumerable(Of CompanyUser), signedInUserNo As Long, pcBranchId As Long) As List(Of CompanyUser)
        ' Rank 0 goes to the signed-in user or anyone SignedInOnlineHere reports, rank 1 to users
        ' in the device branch (only when a branch is given), rank 2 to the rest, with ties broken
        ' by UserNo. For example, signed-in 9, branch users 4 and 7, and user 2 give the order 9,
        ' 4, 7, 2.
        Return users.OrderBy(Function(u) If(u.UserNo = signedInUserNo OrElse SilaOfflineLogin.SignedInOnlineHere(store, u.UserNo), 0, If(pcBranchId > 0 AndAlso u.InBranch, 1, 2))).ThenBy(Function(u) u.UserNo).ToList
    End Function

    ''' <summary>
    ''' No-op tracer used when options.Trace is Nothing.
    ''' </summary>
    Private Shared Sub NoTrace(text As String)
    End Sub

    ''' <summary>إعداد دوري واحد ضمن ميزانية زمنية. كلمات المرور تُمحى في `finally`.</summary>
    Public Shared Function Prepare(connectionString As String,
                            store As VelratoOfflineStore,
                            options As SilaOfflineUserPrepareOptions,
                            token As Threading.CancellationToken) As SilaOfflineUserPrepareResult
        Dim result As New SilaOfflineUserPrepareResult
        Dim clock = Stopwatch.StartNew()
        ' Returns before the Try, without touching the database or the state file.
        If store Is Nothing OrElse Not store.IsProvisioned OrElse String.IsNullOrWhiteSpace(connectionString) Then
            result.Result = "not_provisioned"
            Return result
        End If
        If options Is Nothing Then options = New SilaOfflineUserPrepareOptions()
        Dim tr As Action(Of String) = If(options.Trace, New Action(Of String)(AddressOf NoTrace))
        Dim readUsers As List(Of CompanyUser) = Nothing
        Try
            token.ThrowIfCancellationRequested()
            ' Cancellation is checked before and after the query, so a cancelled call leaves the
            ' stored state unchanged.
            readUsers = ReadCompanyUsers(connectionString, options.PcBranchId)
            token.ThrowIfCancellationRequested()

            Dim state = ReadState(store)
            Dim now = Truncate(Date.UtcNow)
            ' MinValue means no snapshot was made at sign-in; any other value is converted to UTC
            ' and truncated, like the stored times.
            Dim signedInSnapshotUtc = If(options.SignedInSnapshotUtc <> Date.MinValue,
                Truncate(options.SignedInSnapshotUtc.ToUniversalTime()), Date.MinValue)
            ' A new round opens only when none exists yet or the last one finished: round 3
            ' complete becomes 4, while round 3 incomplete stays 3, so users already checked in it
            ' are skipped.
            If state.Round <= 0 OrElse state.RoundComplete Then
                state.Round += 1
                state.RoundComplete = False
            End If
            ' قائمة المسموحين تُبنى من جديد في كل تجهيز: المستبعدون يُسقَطون وتُمحى كلمات مرورهم.
            Dim current As New Dictionary(Of Long, CompanyUser)
            ' Exclusions come only from this read, and an excluded user's password is dropped at
            ' once.
            state.Excluded.Clear()
            For Each user As CompanyUser In readUsers
                If user.Excluded Then
                    state.Excluded.Add(user.UserNo)
                    user.Password = Nothing
                Else
                    current(user.UserNo) = user
                End If
            Next
            state.Allowed = current.Keys.OrderBy(Function(n) n).ToList()
            result.Users = current.Count

            ' المدخل الحالي: اللقطة المُنشأة عند الدخول تكفيه.
            If options.SignedInUserNo > 0 AndAlso signedInSnapshotUtc <> Date.MinValue AndAlso current.ContainsKey(options.SignedInUserNo) Then
                Dim entrant = StateOf(state, options.SignedInUserNo)
                entrant.SnapUtc = signedInSnapshotUtc
                entrant.SnapRound = state.Round
                entrant.SnapVersion = 12
                Try
                    entrant.Bytes = New System.IO.FileInfo(SnapshotPath(store, options.SignedInUserNo)).Length
                Catch ex As System.IO.IOException
                Catch ex As UnauthorizedAccessException
                End Try
            End If

            For Each userNo As Long In SilaOfflineLogin.ListUserNumbers(store)
                ' A removal is counted only when RemoveUser returns True.
                If Not current.ContainsKey(userNo) AndAlso SilaOfflineLogin.RemoveUser(store, userNo) Then
                    result.Removed += 1
                    tr("removed:" & userNo.ToString(Globalization.CultureInfo.InvariantCulture))
                End If
            Next
            ' لقطات من ليسوا ضمن المسموحين تُحذف الآن.
            For Each snapshotUserNo In ListSnapshotUsers(store)
                If Not current.ContainsKey(snapshotUserNo) Then
                    ' Only positive user numbers are listed, so the user-0 snapshot survives this
                    ' cleanup.
                    System.IO.File.Delete(SnapshotPath(store, snapshotUserNo))
                    result.SnapshotsRemoved += 1
                End If
            Next
            ' ToList copies the keys, because removing entries while enumerating the dictionary
            ' would throw.
            For Each userNo As Long In state.Users.Keys.ToList()
                If Not current.ContainsKey(userNo) Then state.Users.Remove(userNo)
            Next
            ' Saves the pruned lists before the slow per-user work, so they persist even if the
            ' pass stops early.
            WriteState(store, state)

            Dim ordered = OrderUsers(store, current.Values, options.SignedInUserNo, options.PcBranchId)
            Dim stopped = False
            ' Counts verifier checks and snapshot attempts. Each budget test needs built > 0, so
            ' every call does at least one unit of work even when the user query alone used up the
            ' budget.
            Dim built = 0

            ' كل مستخدم يُفحص مرة واحدة في كل دور.
            For Each user As CompanyUser In ordered
                token.ThrowIfCancellationRequested()
                Dim st = StateOf(state, user.UserNo)

                ' فُحص في هذا الدور وله تحقق محفوظ أو لا كلمة مرور له: لا نعود إليه.
                If st.CheckedRound = state.Round Then
                    If String.IsNullOrEmpty(user.Password) OrElse SilaOfflineLogin.HasUser(store, user.UserNo) Then
                        user.Password = Nothing
                        Continue For
                    End If
                End If

                ' Tested after the skip, so users already done never trigger a stop.
                If built > 0 AndAlso clock.Elapsed >= options.Budget Then
                    stopped = True
                    result.Result = "budget"
                    tr("stop:budget")
                    Exit For
                End If

                Dim outcome As String
                ' Finally clears the password even when PrepareVerifier throws.
                Try
                    outcome = SilaOfflineLogin.PrepareVerifier(store, user.UserNo, user.Name, user.Password, now)
                Finally
                    user.Password = Nothing
                End Try
                ' المستخدم يُعلَّم مُفحوصاً مهما كانت النتيجة: لا يُعاد إليه في الدور نفسه.
                st.CheckedRound = state.Round
                built += 1
                Select Case outcome
                    Case "created" : result.VerifiersCreated += 1
                    Case "replaced" : result.VerifiersReplaced += 1
                    Case "kept" : result.VerifiersKept += 1
                    ' Any outcome string other than these three is counted as empty.
                    Case Else : result.VerifiersEmpty += 1
                End Select
                tr("verifier:" & user.UserNo.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & outcome)
            Next

            ' لا كلمة مرور بعد هذه المرحلة.
            For Each user As CompanyUser In readUsers
                user.Password = Nothing
            Next
            ' Persists the CheckedRound marks before the snapshot phase starts.
            WriteState(store, state)

            ' اللقطات: فقط لمن له تحقق محفوظ.
            If Not stopped Then
                For Each user As CompanyUser In ordered
                    If SilaOfflineLogin.HasUser(store, user.UserNo) Then
                        Dim st = StateOf(state, user.UserNo)
                        If SnapshotCurrent(store, st, state.Round, user.UserNo) Then
                            result.SnapshotsSkipped += 1
                            Continue For
                        End If
                        token.ThrowIfCancellationRequested()
                        If built > 0 AndAlso clock.Elapsed >= options.Budget Then
                            stopped = True
                            result.Result = "budget"
                            tr("stop:budget")
                            Exit For
                        End If
                        ' When the host reports it is saving, the pass stops; RoundComplete stays
                        ' False, so the next call resumes the same round.
                        If options.IsSaving IsNot Nothing AndAlso options.IsSaving.Invoke() Then
                            stopped = True
                            result.Result = "saving"
                            tr("stop:saving")
                            Exit For
                        End If

                        tr("snapshot:" & user.UserNo.ToString(Globalization.CultureInfo.InvariantCulture))
                        built += 1
                        Dim writer = Stopwatch.StartNew()
                        Try
                            Threading.Interlocked.Increment(SqlCommands)
                            ' Uses the branch resolved for this user by the SQL batch.
                            Dim data = BuildSnapshot.Invoke(connectionString, user.UserNo, user.Branch, token).ToBytes()
                            store.WriteProtected(VelratoOfflineSnapshot.FileName(user.UserNo), data)
                            writer.Stop()
                            st.SnapUtc = Truncate(Date.UtcNow)
                            st.SnapRound = state.Round
                            st.SnapVersion = 12
                            st.SnapFailedRound = 0
                            ' Size is taken from the file just written, not from the byte array.
                            st.Bytes = New System.IO.FileInfo(SnapshotPath(store, user.UserNo)).Length
                            st.Milliseconds = writer.ElapsedMilliseconds
                            result.SnapshotsBuilt += 1
                            result.Measures.Add(New SilaOfflineUserMeasure With {
                                .UserNo = user.UserNo, .Seconds = writer.Elapsed.TotalSeconds, .Bytes = st.Bytes})
                        Catch ex As SilaOfflineSnapshotException
                            st.SnapFailedRound = state.Round
                            result.SnapshotsFailed += 1
                            tr("snapshot_failed:" & user.UserNo.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & ex.Code)
                        End Try
                        ' Saved after every attempt, so progress survives a later cancellation or
                        ' exception.
                        WriteState(store, state)
                    End If
                Next
            End If

            ' The user-0 snapshot is handled once per round, and only when HasSnapshot already
            ' reports one for user 0.
            If Not stopped AndAlso state.AdminRound <> state.Round AndAlso HasSnapshot(store, 0) Then
                ' An administrator who signed in with a fresh snapshot marks the round handled
                ' without a rebuild.
                If SilaOfflineActor.IsSilaAdministrator(options.SignedInUserNo) AndAlso signedInSnapshotUtc <> Date.MinValue Then
                    ' المدير دخل في هذه الفترة فلقطته حديثة: لا حاجة لإعادة بنائها.
                    state.AdminRound = state.Round
                ElseIf built > 0 AndAlso clock.Elapsed >= options.Budget Then
                    stopped = True
                    result.Result = "budget"
                    tr("stop:budget")
                ElseIf options.IsSaving IsNot Nothing AndAlso options.IsSaving.Invoke() Then
                    stopped = True
                    result.Result = "saving"
                    tr("stop:saving")
                Else
                    token.ThrowIfCancellationRequested()
                    tr("snapshot:0")
                    built += 1
                    Dim writer = Stopwatch.StartNew()
                    Try
                        Threading.Interlocked.Increment(SqlCommands)
                        ' Built with the device branch rather than a per-user branch.
                        Dim snapshot = BuildSnapshot.Invoke(connectionString, 0, options.PcBranchId, token)
                        store.WriteProtected(VelratoOfflineSnapshot.FileName(0), snapshot.ToBytes)
                        writer.Stop()
                        result.AdministratorSnapshot = True
                        result.Measures.Add(New SilaOfflineUserMeasure With {
                            .UserNo = 0, .Seconds = writer.Elapsed.TotalSeconds,
                            .Bytes = New System.IO.FileInfo(SnapshotPath(store, 0)).Length})
                    Catch ex As SilaOfflineSnapshotException
                        tr("snapshot_failed:0:" & ex.Code)
                    End Try
                    ' Set even after a failure, so a failed user-0 build waits for the next round.
                    state.AdminRound = state.Round
                End If
            End If

            ' Exceptions skip this line, so a cancelled pass leaves the round open as last
            ' written.
            state.RoundComplete = Not stopped
            WriteState(store, state)
            result.RoundComplete = state.RoundComplete
        Finally
            ' Runs on every exit path, so no password stays in memory after the call.
            If readUsers IsNot Nothing Then
                For Each user As CompanyUser In readUsers
                    user.Password = Nothing
                Next
            End If
            clock.Stop()
            result.Elapsed = clock.Elapsed
        End Try
        Return result
    End Function

    ''' <summary>مستخدم مستبعد في آخر حالة تجهيز محفوظة.</summary>
    Public Shared Function IsExcluded(store As VelratoOfflineStore, userNo As Long) As Boolean
        If store Is Nothing OrElse userNo <= 0 Then Return False
        ' Reads and parses the whole state file on every call; a null store or a user number ≤0
        ' gives False.
        Return ReadState(store).Excluded.Contains(userNo)
    End Function

    ''' <summary>هل توجد لقطة المستخدم الآن؟ محلي بحت - لا استعلام قاعدة بيانات.</summary>
    Public Shared Function HasSnapshot(store As VelratoOfflineStore, userNo As Long) As Boolean
        ' Only known actors are checked, and file-system errors count as no snapshot.
        If store Is Nothing OrElse Not SilaOfflineActor.IsKnownActor(userNo) Then Return False
        Try
            Return System.IO.File.Exists(SnapshotPath(store, userNo))
        Catch ex As System.IO.IOException
            Return False
        Catch ex As UnauthorizedAccessException
            Return False
        Catch ex As ArgumentException
            Return False
        End Try
    End Function

    ''' <summary>وقت آخر كتابة لملف اللقطة بتوقيت UTC. Date.MinValue = لا لقطة أو تعذّرت قراءة وقتها.</summary>
    Public Shared Function SnapshotWrittenUtc(store As VelratoOfflineStore, userNo As Long) As Date
        If Not HasSnapshot(store, userNo) Then Return Date.MinValue
        Try
            ' Uses the file system's write time, not the SnapUtc stored in the state.
            Return System.IO.File.GetLastWriteTimeUtc(SnapshotPath(store, userNo))
        Catch ex As System.IO.IOException
            Return Date.MinValue
        Catch ex As UnauthorizedAccessException
            Return Date.MinValue
        Catch ex As ArgumentException
            Return Date.MinValue
        End Try
    End Function

    ''' <summary>
    ''' موجز الاستعداد: عدد المسموحين، ومن له منهم تحقق محفوظ ولقطة بالشكل الحالي.
    ''' </summary>
    Public Shared Function Readiness(store As VelratoOfflineStore) As SilaOfflineReadiness
        Dim result As New SilaOfflineReadiness
        If store Is Nothing OrElse Not store.IsProvisioned Then Return result
        Dim state = ReadState(store)
        ' An unreadable or missing state gives Known False with zero counts.
        If Not state.Known Then Return result
        result.Known = True
        result.Total = state.Allowed.Count
        For Each userNo As Long In state.Allowed
            Dim st As UserState = Nothing
            ' A user counts as prepared only with a stored verifier, a successful snapshot from
            ' any round in format 12, and the file present; stored state and disk must agree.
            If SilaOfflineLogin.HasUser(store, userNo) AndAlso state.Users.TryGetValue(userNo, st) AndAlso
               st.SnapRound > 0 AndAlso st.SnapVersion = 12 AndAlso
               HasSnapshot(store, userNo) Then
                result.Prepared += 1
            End If
        Next
        Return result
    End Function

    Public Shared Function ReadinessText(readiness As SilaOfflineReadiness) As String
        ' Unknown readiness shows a dash; otherwise the text is "Prepared من Total", e.g. "3 من
        ' 5".
        If readiness Is Nothing OrElse Not readiness.Known Then Return "—"
        Return readiness.Prepared.ToString(Globalization.CultureInfo.InvariantCulture) & " من " &
               readiness.Total.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
