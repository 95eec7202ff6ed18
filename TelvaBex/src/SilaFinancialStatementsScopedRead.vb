' Decides which branches of a company's financial statements the current user may read, then
' builds or loads those statements only when the branch figures can be shown to be complete.
' CaptureScope reads the branch and privacy settings, the branch list and the user's branch
' assignments in one batch. It freezes the outcome into a read scope, including a fingerprint of
' what it saw. ReadDraft and ReadDraftReadOnly take that scope, return Denied or Unavailable
' results for denied or failed scopes, and run database checks that refuse a branch read when
' company-wide data cannot be split by branch. Only when every check passes is the package built
' against the captured connection string, and its diagnostics are then scanned for a blocking
' error.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

''' <summary>
''' Holds only Shared members; failures inside the capture and the scoped checks are caught and
''' turned into result objects with a code and reason.
''' </summary>
Friend NotInheritable Class SilaFinancialStatementsScopedRead

    ''' <summary>
    ''' One batch returns up to three result sets: a single row with the Enabled and PrivacyEnabled
    ''' flags, then, only when branches are enabled, the non-deleted branches ordered by ID and the
    ''' acting user's branch IDs. Each setting column is read through sp_executesql only if
    ''' COL_LENGTH finds it, so a database lacking the column keeps the flag at 0 rather than
    ''' failing. The privacy flag is forced back to 0 unless the application-name prefix or one of
    ''' the two session-context keys is present. An unset home branch comes back as 0, and UNION
    ''' drops duplicates with assigned branches.
    ''' </summary>
    Private Const ScopeSnapshotSql As String = "DECLARE @enabled bit=0,@privacy bit=0; IF COL_LENGTH(N'dbo.TblProgSetting',N'UseBranches') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(1) @flag=CONVERT(bit,ISNULL(UseBranches,0)) FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber',N'@flag bit OUTPUT',@enabled OUTPUT; IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(1) @flag=CONVERT(bit,ISNULL(DocumentClassificationEnabled,0)) FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber',N'@flag bit OUTPUT',@privacy OUTPUT; IF @privacy=1 AND NOT (LEFT(APP_NAME(),13)=N'SilaPrivacy1|' OR SESSION_CONTEXT(N'sila_privacy_session') IS NOT NULL OR SESSION_CONTEXT(N'sila_web_session') IS NOT NULL) SET @privacy=0; IF NOT EXISTS(SELECT 1 FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0) THROW 51690,N'تعذر قراءة إعداد الشركة.',1; SELECT @enabled Enabled,@privacy PrivacyEnabled; IF @enabled=1 BEGIN SELECT BranchID,ISNULL(BranchName,N'') BranchName,CONVERT(bit,ISNULL(IsMainBranch,0)) IsMainBranch,CONVERT(bit,ISNULL(HideBranch,0)) HideBranch FROM dbo.TblBranch WITH(HOLDLOCK) WHERE Del=0 ORDER BY BranchID; SELECT ISNULL(BranchID,0) BranchID FROM dbo.TblUser WITH(HOLDLOCK) WHERE UserNo=@actor UNION SELECT ub.BranchID FROM dbo.TblUserBranch ub WITH(HOLDLOCK) JOIN dbo.TblBranch b WITH(HOLDLOCK) ON b.BranchID=ub.BranchID AND b.Del=0 WHERE ub.UserNo=@actor AND ub.Del=0 ORDER BY BranchID; END;"

    Private Const AmountTolerance As Decimal = 0.0005D

    ''' <summary>
    ''' Private constructor so the class, which has only Shared members, cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ' ===================== Capture and authorization =====================

    Friend Shared Function CaptureScope(ByVal connectionString As String,
                                        ByVal selectedBranchID As Long) As SilaFinancialBranchReadScope
        ' A Nothing connection string becomes empty and is trimmed, so the empty check below
        ' covers null, empty and whitespace alike.
        Dim source As String = If(connectionString, "").Trim()
        Try
            If source = "" Then Return FailedScope(source, "تعذر تحديد قاعدة بيانات الشركة للقوائم المالية.")

            Using cn As New SqlConnection(source)
                cn.Open()
                Using data As New DataSet()
                    Dim enabled As Boolean
                    Dim privacyEnabled As Boolean
                    Using cm As New SqlCommand(ScopeSnapshotSql, cn)
                        Using da As New SqlDataAdapter(cm)
                            ' @actor is the only parameter the batch needs; it selects the user
                            ' rows in the third result set.
                            cm.Parameters.Add("@actor", SqlDbType.BigInt).Value =
                                VelratoWorkspaceAuthorizationService.CurrentUserNumber()
                            ' Fill creates one DataTable per result set in order, so Tables(0) is
                            ' the flags row and Tables(1) and Tables(2) exist only when branches
                            ' are enabled.
                            da.Fill(data)
                        End Using
                    End Using

                    ' Anything other than exactly one flags row is treated as an unreadable
                    ' setting rather than defaulting to branches off.
                    If data.Tables.Count = 0 OrElse data.Tables(0).Rows.Count <> 1 Then
                        Return FailedScope(source, "تعذر قراءة إعداد الشركة لتحديد نطاق الفروع.")
                    End If
                    enabled = Convert.ToBoolean(data.Tables(0).Rows(0)("Enabled"), CultureInfo.InvariantCulture)
                    privacyEnabled =
                        Convert.ToBoolean(data.Tables(0).Rows(0)("PrivacyEnabled"), CultureInfo.InvariantCulture)

                    ' With branches off the scope covers the whole company; this returns before
                    ' the table count is checked because the batch sends only one result set in
                    ' that case.
                    If Not enabled Then
                        Return New SilaFinancialBranchReadScope(
                            source, False, True, 0L, New List(Of Long)(), 0L,
                            "القوائم المالية للشركة كلها", False, "", "off")
                    End If
                    ' Privacy is checked before the branch tables, so no branch scope is built
                    ' while document classification is active; the scope carries a reason and the
                    ' fixed "privacy" fingerprint.
                    If privacyEnabled Then
                        Return New SilaFinancialBranchReadScope(
                            source, True, False, 0L, New List(Of Long)(), 0L,
                            "القوائم المالية لفرع", False,
                            "سرية المستندات مفعلة؛ لا يمكن إثبات اكتمال قوائم فرع تحت السرية.",
                            "privacy")
                    End If
                    ' Past this point branches are enabled, so the flags, branch and user result
                    ' sets must all be present.
                    If data.Tables.Count <> 3 Then Return FailedScope(source, "تعذر قراءة فروع الشركة.")
                    Return BuildEnabledScope(source, selectedBranchID, data)
                End Using
            End Using
        Catch ex As Exception
            ' Any exception, including the THROW the batch raises when no company setting row
            ' exists, is logged and turned into a failed scope instead of propagating.
            VelratoFailureDiagnostics.Capture(ex, "FinancialScopedRead.CaptureScope", "", Nothing)
            Return FailedScope(source, "تعذر التقاط نطاق الفروع للقوائم المالية.")
        End Try
    End Function

    ''' <summary>
    ''' Turns the branch and user result sets into the final scope in a fixed order: find the single
    ''' main branch, work out the allowed set, then validate the selection. A selectedBranchID of 0
    ''' means all allowed branches, a positive value means exactly that branch, and a negative value
    ''' is rejected.
    ''' </summary>
    Private Shared Function BuildEnabledScope(ByVal source As String,
                                              ByVal selectedBranchID As Long,
                                              ByVal data As DataSet) As SilaFinancialBranchReadScope
        Dim visibleBranches As New Dictionary(Of Long, String)()
        Dim mainBranches As New List(Of Long)()
        ' The fingerprint records every branch row and user row seen, in query order; for branch 1
        ' "Head" as main and visible plus a user home branch of 0 it reads
        ' "fs|1:Head:True:False|u:0|".
        Dim fingerprint As New StringBuilder()
        fingerprint.Append("fs|")

        For Each branch As DataRow In data.Tables(1).Rows
            Dim branchID As Long = Convert.ToInt64(branch("BranchID"), CultureInfo.InvariantCulture)
            ' Main branches are counted over all non-deleted rows, hidden ones included.
            If Convert.ToBoolean(branch("IsMainBranch"), CultureInfo.InvariantCulture) Then
                mainBranches.Add(branchID)
            End If

            Dim branchName As String = Convert.ToString(branch("BranchName"), CultureInfo.InvariantCulture)
            fingerprint.Append(branchID).Append(":").Append(branchName).Append(":").Append(branch("IsMainBranch")).Append(":").Append(branch("HideBranch")).Append("|")

            ' Hidden branches still go into the fingerprint but are left out of the visible map,
            ' which later bounds both the allowed set and the label lookup.
            If Not Convert.ToBoolean(branch("HideBranch"), CultureInfo.InvariantCulture) Then
                visibleBranches(branchID) = branchName
            End If
        Next

        ' Zero or several main branches leave no single branch to stand in for a user row of 0
        ' below, so the scope stops here with a reason.
        If mainBranches.Count <> 1 Then
            Return New SilaFinancialBranchReadScope(
                source, True, False, 0L, New List(Of Long)(), 0L,
                "القوائم المالية لفرع", False, "تعذر تحديد الفرع الرئيسي للشركة.",
                fingerprint.ToString())
        End If

        Dim mainBranchID As Long = mainBranches(0)
        Dim canSeeAll As Boolean = SilaBranchSession.CanSeeAllBranches()
        Dim allowed As New HashSet(Of Long)()
        ' A user row of 0 means no home branch and is replaced by the main branch ID; the raw
        ' value is what goes into the fingerprint.
        For Each user As DataRow In data.Tables(2).Rows
            Dim branchID As Long = Convert.ToInt64(user("BranchID"), CultureInfo.InvariantCulture)
            fingerprint.Append("u:").Append(branchID).Append("|")
            allowed.Add(If(branchID = 0L, mainBranchID, branchID))
        Next
        ' A user who can see all branches gets every visible branch in place of their own rows,
        ' and everyone is then cut down to visible branches. Example: visible {1,3}, main 1, user
        ' rows {0,2}, not see-all: allowed becomes {1,2}, then {1} after the intersection.
        If canSeeAll Then allowed = New HashSet(Of Long)(visibleBranches.Keys)
        allowed.IntersectWith(visibleBranches.Keys)

        ' An empty set arises, for instance, when every branch assigned to the user is hidden.
        If allowed.Count = 0 Then
            Return New SilaFinancialBranchReadScope(
                source, True, False, mainBranchID, New List(Of Long)(), 0L,
                "القوائم المالية لفرع", True, "لا توجد فروع مسموحة لهذا المستخدم.",
                fingerprint.ToString())
        End If

        If selectedBranchID < 0L Then
            Return New SilaFinancialBranchReadScope(
                source, True, False, mainBranchID, New List(Of Long)(), 0L,
                "القوائم المالية لفرع", True, "اختيار فرع غير صالح.",
                fingerprint.ToString())
        End If

        ' Selecting 0 means the whole company, which only see-all users may request.
        If selectedBranchID = 0L AndAlso Not canSeeAll Then
            Return New SilaFinancialBranchReadScope(
                source, True, False, mainBranchID, New List(Of Long)(), 0L,
                "القوائم المالية لفرع", True, "لا يظهر المستخدم المقيد كل الفروع؛ حدد فرعاً واحداً.",
                fingerprint.ToString())
        End If

        ' Because allowed is a subset of visibleBranches, a selected ID that passes this check
        ' always has a name for the label below.
        If selectedBranchID > 0L AndAlso Not allowed.Contains(selectedBranchID) Then
            Return New SilaFinancialBranchReadScope(
                source, True, False, mainBranchID, New List(Of Long)(), 0L,
                "القوائم المالية لفرع", True, "الفرع المحدد خارج الفروع المسموحة لك.",
                fingerprint.ToString())
        End If

        ' For the all-branches case the IDs are sorted so the list order does not depend on
        ' HashSet enumeration.
        Dim allowedIDs As List(Of Long) =
            If(selectedBranchID <= 0L,
               allowed.OrderBy(Function(id) id).ToList(),
               New List(Of Long) From {selectedBranchID})
        Dim label As String =
            If(selectedBranchID > 0L,
               "القوائم لفرع: " & visibleBranches(selectedBranchID),
               "القوائم للشركة كلها")

        ' The third argument is True only for the all-branches selection, and the fingerprint
        ' travels with the resolved ID list.
        Return New SilaFinancialBranchReadScope(
            source, True, selectedBranchID = 0L, mainBranchID,
            allowedIDs, selectedBranchID, label, False, "", fingerprint.ToString())
    End Function

    ' ===================== Build with fail-closed read =====================

    Friend Shared Function ReadDraft(ByVal request As SilaFinancialStatementRequest,
                                     ByVal scope As SilaFinancialBranchReadScope,
                                     Optional ByVal issueID As Long = 0L) As SilaFinancialScopedReadResult
        ' A missing scope or one that is not branch scoped skips every check and builds the draft
        ' company-wide, or loads the stored issue when issueID is non-zero; these calls sit
        ' outside the Try, so their exceptions reach the caller.
        If scope Is Nothing OrElse Not scope.IsBranchScoped Then
            If issueID <> 0L Then
                Return New SilaFinancialScopedReadResult(
                    SilaFinancialReadState.Complete, "", "", If(scope Is Nothing, "", scope.Label),
                    SilaFinancialStatementsService.LoadApproved(issueID))
            End If
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Complete, "", "", If(scope Is Nothing, "", scope.Label),
                SilaFinancialStatementsService.BuildDraft(request))
        End If
        ' Denial is checked before any other reason, so a denied user gets the Denied state rather
        ' than Unavailable.
        If scope.Denied Then
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Denied, "BRANCH_SCOPE_DENIED",
                scope.UnavailableReason, scope.Label, Nothing)
        End If
        If scope.UnavailableReason <> "" Then
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Unavailable, "BRANCH_SCOPE_UNAVAILABLE",
                scope.UnavailableReason, scope.Label, Nothing)
        End If
        ' Stored issues exist only company-wide, so a branch-scoped request for one is refused
        ' before the request itself is examined.
        If issueID <> 0L Then
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Unavailable, "ISSUE_NOT_BRANCH_SCOPED",
                "الإصدارات المعدة والمعتمدة محفوظة للشركة كلها فقط. اختر «كل الفروع» لعرض الإصدار.",
                scope.Label, Nothing)
        End If
        If request Is Nothing Then
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Unavailable, "REQUEST_REQUIRED",
                "لم يتم تحديد طلب القوائم المالية.", scope.Label, Nothing)
        End If

        Try
            ' Each check below runs against scope.Source, the database the scope was captured
            ' from, and the first one that fires decides the result, so this order sets which code
            ' a caller sees when several conditions hold.
            If SilaFinancialStatementsService.HasImportedComparative(request.PeriodID, scope.Source) Then
                Return New SilaFinancialScopedReadResult(
                    SilaFinancialReadState.Unavailable, "COMPARATIVE_SCOPE_UNAVAILABLE",
                    "أرقام المقارنة مستوردة من قاعدة السنة السابقة للشركة كلها، ولا يمكن توزيعها على فرع. اعرض القوائم للشركة كلها لاستخدام المقارنة المستوردة.",
                    scope.Label, Nothing)
            End If

            If HasUnallocatedLegacyOpening(scope, request.ToDate) Then
                Return New SilaFinancialScopedReadResult(
                    SilaFinancialReadState.Unavailable, "LEGACY_OPENING_UNALLOCATED",
                    "الرصيد الافتتاحي القديم (ترصيد مباشر بلا قيد افتتاحي) لا يحمل فرعاً، فلا يمكن إثبات اكتمال قوائم فرع واحد. اعرض القوائم للشركة كلها.",
                    scope.Label, Nothing)
            End If
            ' The comparative period has its own opening balances, so its start date is checked as
            ' well when present.
            If request.ComparativeFromDate.HasValue AndAlso
               HasUnallocatedLegacyOpening(scope, request.ComparativeFromDate.Value) Then
                Return New SilaFinancialScopedReadResult(
                    SilaFinancialReadState.Unavailable, "LEGACY_OPENING_UNALLOCATED",
                    "الرصيد الافتتاحي القديم للفترة المقارنة (ترصيد مباشر بلا قيد افتتاحي) لا يحمل فرعاً، فلا يمكن إثبات اكتمال قوائم فرع واحد. اعرض القوائم للشركة كلها.",
                    scope.Label, Nothing)
            End If

            ' Only vouchers dated on or before the statement end date are examined.
            If HasCrossBranchJournal(scope, request.ToDate) Then
                Return New SilaFinancialScopedReadResult(
                    SilaFinancialReadState.Unavailable, "CROSS_BRANCH_ALLOCATION_UNAVAILABLE",
                    "يوجد قيد واحد يمتد على أكثر من فرع، فلا يمكن حصر نتيجة هذا الفرع دون سحب مقابل الفرع الآخر. افصل القيد أو اعرض القوائم للشركة كلها.",
                    scope.Label, Nothing)
            End If

            ' The request is cloned with the captured connection string so the build reads the
            ' same database as the scope checks, and the scope itself is handed to BuildDraft.
            Dim package As SilaFinancialStatementPackageResult =
                SilaFinancialStatementsService.BuildDraft(CloneForScope(request, scope.Source), scope)
            Dim buildMessage As String = ""
            ' Even a built package is rejected when its diagnostics contain a blocking error; the
            ' first such diagnostic supplies the code and message.
            Dim buildCode As String = ScopedBuildFailure(package, buildMessage)
            If buildCode <> "" Then
                Return New SilaFinancialScopedReadResult(
                    SilaFinancialReadState.Unavailable, buildCode,
                    "تعذر إثبات اكتمال قوائم هذا الفرع: " &
                    If(buildMessage = "", "خطأ تقني مانع في بناء القوائم.", buildMessage),
                    scope.Label, Nothing)
            End If
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Complete, "", "", scope.Label, package)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FinancialScopedRead.ReadDraft", "", Nothing)
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Unavailable, "SCOPED_READ_FAILED",
                "تعذر قراءة القوائم المالية للفرع: " & ex.Message, scope.Label, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as ReadDraft but with stricter entry rules and the read-only build: a scope is
    ''' required, and denial and unavailable reasons apply even to company-wide scopes.
    ''' diagnosticsOnly lets a failed build come back with its diagnostics. The legacy-opening and
    ''' cross-branch helpers return False for unscoped scopes, so a company-wide read can fail only
    ''' in the build or its diagnostics.
    ''' </summary>
    Friend Shared Function ReadDraftReadOnly(ByVal request As SilaFinancialStatementRequest,
                                             ByVal scope As SilaFinancialBranchReadScope,
                                             Optional ByVal issueID As Long = 0L,
                                             Optional ByVal diagnosticsOnly As Boolean = False) As SilaFinancialScopedReadResult
        If scope Is Nothing Then
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Unavailable, "CAPTURED_SCOPE_REQUIRED",
                "نطاق القوائم المالية غير ملتقط.", "", Nothing)
        End If
        If scope.Denied Then
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Denied, "BRANCH_SCOPE_DENIED",
                scope.UnavailableReason, scope.Label, Nothing)
        End If
        If scope.UnavailableReason <> "" Then
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Unavailable, "BRANCH_SCOPE_UNAVAILABLE",
                scope.UnavailableReason, scope.Label, Nothing)
        End If
        ' Stored issues are served only after the denial and reason checks have passed, and only
        ' for a company-wide scope.
        If issueID <> 0L AndAlso Not scope.IsBranchScoped Then
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Complete, "", "", scope.Label,
                SilaFinancialStatementsService.LoadApproved(issueID))
        End If
        If issueID <> 0L Then
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Unavailable, "ISSUE_NOT_BRANCH_SCOPED",
                "الإصدارات المعدة والمعتمدة محفوظة للشركة كلها فقط. اختر «كل الفروع» لعرض الإصدار.",
                scope.Label, Nothing)
        End If
        If request Is Nothing Then
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Unavailable, "REQUEST_REQUIRED",
                "لم يتم تحديد طلب القوائم المالية.", scope.Label, Nothing)
        End If

        Try
            ' The imported-comparative check applies only to branch-scoped reads; a company-wide
            ' read goes on to the later checks, which also return False for it.
            If scope.IsBranchScoped AndAlso
               SilaFinancialStatementsService.HasImportedComparative(request.PeriodID, scope.Source) Then
                Return New SilaFinancialScopedReadResult(
                    SilaFinancialReadState.Unavailable, "COMPARATIVE_SCOPE_UNAVAILABLE",
                    "أرقام المقارنة مستوردة من قاعدة السنة السابقة للشركة كلها، ولا يمكن توزيعها على فرع. اعرض القوائم للشركة كلها لاستخدام المقارنة المستوردة.",
                    scope.Label, Nothing)
            End If

            If HasUnallocatedLegacyOpening(scope, request.ToDate) Then
                Return New SilaFinancialScopedReadResult(
                    SilaFinancialReadState.Unavailable, "LEGACY_OPENING_UNALLOCATED",
                    "الرصيد الافتتاحي القديم (ترصيد مباشر بلا قيد افتتاحي) لا يحمل فرعاً، فلا يمكن إثبات اكتمال قوائم فرع واحد. اعرض القوائم للشركة كلها.",
                    scope.Label, Nothing)
            End If
            If request.ComparativeFromDate.HasValue AndAlso
               HasUnallocatedLegacyOpening(scope, request.ComparativeFromDate.Value) Then
                Return New SilaFinancialScopedReadResult(
                    SilaFinancialReadState.Unavailable, "LEGACY_OPENING_UNALLOCATED",
                    "الرصيد الافتتاحي القديم للفترة المقارنة (ترصيد مباشر بلا قيد افتتاحي) لا يحمل فرعاً، فلا يمكن إثبات اكتمال قوائم فرع واحد. اعرض القوائم للشركة كلها.",
                    scope.Label, Nothing)
            End If

            If HasCrossBranchJournal(scope, request.ToDate) Then
                Return New SilaFinancialScopedReadResult(
                    SilaFinancialReadState.Unavailable, "CROSS_BRANCH_ALLOCATION_UNAVAILABLE",
                    "يوجد قيد واحد يمتد على أكثر من فرع، فلا يمكن حصر نتيجة هذا الفرع دون سحب مقابل الفرع الآخر. افصل القيد أو اعرض القوائم للشركة كلها.",
                    scope.Label, Nothing)
            End If

            Dim package As SilaFinancialStatementPackageResult =
                SilaFinancialStatementsService.BuildDraftReadOnly(CloneForScope(request, scope.Source), scope)
            Dim buildMessage As String = ""
            Dim buildCode As String = ScopedBuildFailure(package, buildMessage)
            ' In diagnostics-only mode a blocking failure still returns the package, with all five
            ' statement sections cleared so no partial figures leave while the diagnostics remain;
            ' the state is Complete with the failure code attached.
            If buildCode <> "" AndAlso diagnosticsOnly Then
                package.FinancialPosition.Clear()
                package.ProfitLossAndOci.Clear()
                package.ChangesInEquity.Clear()
                package.CashFlows.Clear()
                package.Notes.Clear()
                Return New SilaFinancialScopedReadResult(
                    SilaFinancialReadState.Complete, buildCode,
                    "تشخيص فقط؛ لم تكتمل القوائم المالية: " & buildMessage, scope.Label, package)
            End If
            If buildCode <> "" Then
                Return New SilaFinancialScopedReadResult(
                    SilaFinancialReadState.Unavailable, buildCode,
                    "تعذر إثبات اكتمال القوائم المالية: " &
                    If(buildMessage = "", "خطأ تقني مانع في بناء القوائم.", buildMessage),
                    scope.Label, Nothing)
            End If
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Complete, "", "", scope.Label, package)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FinancialScopedRead.ReadDraftReadOnly", "", Nothing)
            Return New SilaFinancialScopedReadResult(
                SilaFinancialReadState.Unavailable, "SCOPED_READ_FAILED",
                "تعذر قراءة القوائم المالية للفرع: " & ex.Message, scope.Label, Nothing)
        End Try
    End Function

    ' ===================== Helpers =====================

    Private Shared Function CloneForScope(ByVal request As SilaFinancialStatementRequest,
                                          ByVal source As String) As SilaFinancialStatementRequest
        ' Builds a new request with each shown field copied from the original except
        ' ConnectionString, which is replaced by the captured source; MappingConnectionString is
        ' kept as the caller gave it.
        Return New SilaFinancialStatementRequest With {
            .PeriodID = request.PeriodID,
            .PeriodName = request.PeriodName,
            .FromDate = request.FromDate,
            .ToDate = request.ToDate,
            .ComparativeFromDate = request.ComparativeFromDate,
            .ComparativeToDate = request.ComparativeToDate,
            .Profile = request.Profile,
            .DisplayScale = request.DisplayScale,
            .IsFirstOperatingPeriod = request.IsFirstOperatingPeriod,
            .ConnectionString = source,
            .MappingConnectionString = request.MappingConnectionString}
    End Function

    ''' <summary>
    ''' Scans diagnostics in table order and returns the code of the first Error row that cannot be
    ''' overridden, passing its trimmed message back through message, or "" when none exists or
    ''' there is no package. Example: rows Warning, Error with CanOverride True, then Error with
    ''' CanOverride False and a blank code yield "BUILD_FAILED" with the third row's message.
    ''' </summary>
    Private Shared Function ScopedBuildFailure(ByVal package As SilaFinancialStatementPackageResult,
                                               ByRef message As String) As String
        ' message is reset first so a caller never sees text from an earlier call.
        message = ""
        If package Is Nothing OrElse package.Diagnostics Is Nothing Then Return ""
        For Each diagnostic As DataRow In package.Diagnostics.Rows
            ' Severity is compared case-insensitively, so "error" and "ERROR" block as well.
            If String.Equals(Convert.ToString(diagnostic("Severity")), "Error", StringComparison.OrdinalIgnoreCase) AndAlso
               Not Convert.ToBoolean(diagnostic("CanOverride")) Then
                Dim code As String = Convert.ToString(diagnostic("DiagnosticCode")).Trim()
                If code = "" Then code = "BUILD_FAILED"
                message = Convert.ToString(diagnostic("Message")).Trim()
                Return code
            End If
        Next
        Return ""
    End Function

    ' A company-wide (unscoped) opening that was never allocated to a branch
    ' cannot cover a single-branch scope - fail closed, never silently include it.
    Private Shared Function HasUnallocatedLegacyOpening(ByVal scope As SilaFinancialBranchReadScope,
                                                        ByVal toDate As Date) As Boolean
        ' A company-wide scope needs no branch allocation, so no query is run.
        If Not scope.IsBranchScoped Then Return False
        ' The query returns 0 when the rollover tables or the mode column are missing. It returns
        ' 1 only for a rollover with the bound status and mode codes that starts on or before
        ' toDate, has no opening voucher recorded and has at least one non-zero opening balance
        ' line.
        Using command As New SqlCommand(
                "SELECT CASE WHEN OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningModeCode') IS NOT NULL THEN CASE WHEN EXISTS(SELECT 1 FROM dbo.TblFiscalYearRollover r INNER JOIN dbo.TblFiscalYearRolloverBalance b ON b.RolloverID=r.RolloverID WHERE r.StatusCode=@Completed AND r.OpeningModeCode=@Legacy AND r.NewPeriodFromDate<=@ToDate AND ISNULL(r.OpeningQaidID,0)=0 AND ISNULL(b.OpeningAmount,0)<>0) THEN 1 ELSE 0 END ELSE 0 END")
            command.Parameters.Add("@Completed", SqlDbType.Int).Value = 7
            command.Parameters.Add("@Legacy", SqlDbType.Int).Value = 1
            command.Parameters.Add("@ToDate", SqlDbType.Date).Value = toDate.Date
            Return Convert.ToInt32(ExecuteScopeScalar(scope.Source, command), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ' A single voucher that spans two or more branches cannot yield a true
    ' single-branch trial balance.
    Private Shared Function HasCrossBranchJournal(ByVal scope As SilaFinancialBranchReadScope,
                                                  ByVal toDate As Date) As Boolean
        ' A company-wide scope cannot be split by a voucher, so no query is run.
        If Not scope.IsBranchScoped Then Return False
        Dim inParams As List(Of SqlParameter) = Nothing
        Dim outParams As List(Of SqlParameter) = Nothing
        ' Two filters over the same scope get different parameter prefixes because both land in
        ' one command and their names must not clash. Each fragment is appended directly after an
        ' existing condition, so it has to be empty or start with a connective.
        Dim inFilter As String = scope.BuildFilter("q2.BranchID", "@fsIn", inParams)
        Dim outFilter As String = scope.BuildFilter("q1.BranchID", "@fsOut", outParams)
        ' The inner query picks live vouchers dated on or before @ToDate with at least one line
        ' inside the scope. The outer query groups all lines of those vouchers and keeps any where
        ' in-scope lines are fewer than all lines. Example: voucher 10 with lines in branches 1, 1
        ' and 2 under scope {1} gives SUM 2 against COUNT 3, so it counts as mixed and the
        ' function returns True.
        Using command As New SqlCommand(
                "SELECT COUNT(1) FROM (SELECT q1.QaidID FROM dbo.TblQaid q1 INNER JOIN dbo.TblQaidNo n1 ON q1.QaidID=n1.QaidID WHERE ISNULL(q1.Del,0)<>1 AND ISNULL(q1.DocumentWait,0)<>1 AND ISNULL(n1.Del,0)<>1 AND ISNULL(n1.DocumentWait,0)<>1 AND n1.DocumentDate<=@ToDate AND q1.QaidID IN (SELECT q2.QaidID FROM dbo.TblQaid q2 INNER JOIN dbo.TblQaidNo n2 ON q2.QaidID=n2.QaidID WHERE ISNULL(q2.Del,0)<>1 AND ISNULL(q2.DocumentWait,0)<>1 AND ISNULL(n2.Del,0)<>1 AND ISNULL(n2.DocumentWait,0)<>1 AND n2.DocumentDate<=@ToDate" &
                inFilter & ") GROUP BY q1.QaidID HAVING SUM(CASE WHEN 1=1" &
                outFilter & " THEN 1 ELSE 0 END) <> COUNT(*)) mixed")
            command.Parameters.Add("@ToDate", SqlDbType.Date).Value = toDate.Date
            ' BuildFilter may leave a list as Nothing, so each list is added only when present.
            If inParams IsNot Nothing Then
                For Each parameter As SqlParameter In inParams : command.Parameters.Add(parameter) : Next
            End If
            If outParams IsNot Nothing Then
                For Each parameter As SqlParameter In outParams : command.Parameters.Add(parameter) : Next
            End If
            Return Convert.ToInt64(ExecuteScopeScalar(scope.Source, command), CultureInfo.InvariantCulture) > 0L
        End Using
    End Function

    ''' <summary>
    ''' When a captured financial read is active, the command text and parameters go through
    ''' SilaCapturedFinancialRead instead of a new connection; otherwise a connection to source is
    ''' opened just for this scalar and closed on exit.
    ''' </summary>
    Private Shared Function ExecuteScopeScalar(ByVal source As String,
                                               ByVal command As SqlCommand) As Object
        If SilaCapturedFinancialRead.IsActive Then
            Return SilaCapturedFinancialRead.Scalar(source, command.CommandText, command.Parameters.Cast(Of SqlParameter)().ToArray(), False)
        End If
        Using connection As New SqlConnection(source)
            connection.Open()
            command.Connection = connection
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Shared shape for capture failures: main branch ID 0, an empty branch list, the given reason
    ''' and the fixed "failed" fingerprint.
    ''' </summary>
    Private Shared Function FailedScope(ByVal source As String,
                                        ByVal reason As String) As SilaFinancialBranchReadScope
        Return New SilaFinancialBranchReadScope(
            source, True, False, 0L, New List(Of Long)(), 0L,
            "القوائم المالية لفرع", False, reason, "failed")
    End Function
End Class
