' Computes a user's effective cost-center value and runs financial report reads inside one
' serializable transaction tied to a captured report context. EffectiveCardCost checks the
' caller's transaction and permission snapshot, then reads the user's card cost center and applies
' branch visibility when the branch feature is enabled. SilaCapturedFinancialRead keeps at most
' one active instance per thread. Begin opens a dedicated connection and verifies generations;
' Table, Batch, Scalar and InventoryMovementSource then read through that instance. Any recorded
' failure makes CompleteRead refuse to commit, and Dispose rolls back anything not completed.
Imports System.Data.SqlClient

Friend NotInheritable Class SilaFinancialCostScope
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Requires a serializable transaction on the same connection and a loaded snapshot for this
    ''' user whose source binding equals the one read now. It returns 0 in three cases: user 0 with
    ''' no card row, a card cost of 0, or a card cost that is the default of a visible branch.
    ''' Otherwise it returns the card cost.
    ''' </summary>
    Friend Shared Function EffectiveCardCost(connection As SqlConnection, transaction As SqlTransaction, subject As SilaPermissionSubject, workBranch As Long) As Long
        If connection Is Nothing OrElse transaction Is Nothing OrElse
                (Not ReferenceEquals(transaction.Connection, connection)) OrElse
           transaction.IsolationLevel <> IsolationLevel.Serializable OrElse subject Is Nothing OrElse subject.UserNo < 0 Then Throw New UnauthorizedAccessException("تعذر التقاط نطاق مركز التكلفة.")
        Dim snapshot = subject.Snapshot
        If snapshot Is Nothing OrElse snapshot.LoadFailed OrElse snapshot.StoreUnavailable OrElse
           snapshot.UserNo <> subject.UserNo OrElse String.IsNullOrWhiteSpace(snapshot.NativeSourceBinding) OrElse
           snapshot.NativeSourceBinding <> SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) Then Throw New UnauthorizedAccessException("مصدر صلاحية مركز التكلفة غير مطابق.")
        ' HOLDLOCK keeps the user row range locked until the transaction ends, so the card cost
        ' cannot change before the caller commits.
        Dim userCardRows = VelratoStoreRepository.Table(connection, transaction, "SELECT ISNULL(TreeCostID,0) TreeCostID FROM dbo.TblUser WITH(HOLDLOCK) WHERE UserNo=@u", "@u", subject.UserNo)
        If userCardRows.Rows.Count <> 1 Then
            ' Only user 0 may lack a row. Zero rows for any other user, or more than one row for
            ' anyone, throws.
            If subject.UserNo = 0 AndAlso userCardRows.Rows.Count = 0 Then Return 0 Else Throw New UnauthorizedAccessException("بطاقة المستخدم غير متاحة.")
        End If
        Dim cardCost = Convert.ToInt64(userCardRows.Rows(0)("TreeCostID"), Globalization.CultureInfo.InvariantCulture)
        If cardCost < 0 Then Throw New UnauthorizedAccessException("مركز تكلفة المستخدم غير صالح.")
        ' With the branch feature off or a card cost of 0, no branch checks run and the card cost
        ' is returned unchanged.
        If Not SilaBranchSession.ReadFeatureEnabled(connection, transaction) OrElse cardCost = 0 Then Return cardCost
        If workBranch <= 0 Then Throw New UnauthorizedAccessException("فرع العمل غير محدد.")
        Dim branches = VelratoStoreRepository.Table(connection, transaction, "SELECT BranchID,ISNULL(IsMainBranch,0) IsMainBranch,ISNULL(HideBranch,0) HideBranch,ISNULL(DefaultTreeCostID,0) DefaultTreeCostID FROM dbo.TblBranch WITH(HOLDLOCK) WHERE Del=0")
        Dim mainBranchId As Long = 0, mainBranchCount As Integer = 0
        For Each row As DataRow In branches.Rows
            If Convert.ToBoolean(row("IsMainBranch"), Globalization.CultureInfo.InvariantCulture) Then
                mainBranchId = Convert.ToInt64(row("BranchID"), Globalization.CultureInfo.InvariantCulture)
                mainBranchCount += 1
            End If
        Next
        ' Exactly one non-deleted main branch is required, because its ID stands in for
        ' non-positive allowed branch IDs below.
        If mainBranchCount <> 1 Then Throw New UnauthorizedAccessException("الفرع الرئيسي غير محدد.")
        ' User 0, or a user granted ShowAllBranches, may see every non-hidden branch regardless of
        ' assignment.
        Dim isAdministrator = subject.UserNo = 0 OrElse SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ShowAllBranches", False).ExecuteAllowed
        Dim actorBranches As New HashSet(Of Long)
        ' Allowed IDs of 0 or less map to the main branch. For example, allowed {0, 7} with main
        ' branch 3 gives {3, 7}.
        For Each branchId In VelratoBranchService.AllowedBranchIds(connection, transaction, subject.UserNo) : actorBranches.Add(If(branchId > 0, branchId, mainBranchId)) : Next
        Dim workBranchVisible = False, defaultCostVisible = False
        For Each row As DataRow In branches.Rows
            Dim branchId = Convert.ToInt64(row("BranchID"), Globalization.CultureInfo.InvariantCulture)
            ' Hidden branches are skipped even for administrators, so a hidden work branch always
            ' fails the check below.
            If Convert.ToBoolean(row("HideBranch"), Globalization.CultureInfo.InvariantCulture) OrElse Not (isAdministrator OrElse actorBranches.Contains(branchId)) Then Continue For
            If branchId = workBranch Then workBranchVisible = True
            ' A match on any visible branch counts, not only on the work branch.
            If Convert.ToInt64(row("DefaultTreeCostID"), Globalization.CultureInfo.InvariantCulture) = cardCost Then defaultCostVisible = True
        Next
        If Not workBranchVisible Then Throw New UnauthorizedAccessException("فرع العمل غير مصرح.")
        ' For example, with card cost 12 and visible branch 5 defaulting to 12, the result is 0.
        ' If no visible branch defaults to 12, the result is 12.
        Return If(defaultCostVisible, 0L, cardCost)
    End Function
End Class

Friend NotInheritable Class SilaCapturedFinancialRead
    Implements IDisposable
    ''' <summary>
    ''' Thread-static, so each thread has its own active read. The shared accessors all operate on
    ''' this field.
    ''' </summary>
    <ThreadStatic> Private Shared active As SilaCapturedFinancialRead
    Private ReadOnly context As VelratoReportStudioContext, connection As SqlConnection, transaction As SqlTransaction, threadID As Integer
    ''' <summary>
    ''' failed is set by any failing read or rejected write so the read cannot complete later.
    ''' complete is set only after a commit.
    ''' </summary>
    Private failed As Exception, disposed As Boolean, complete As Boolean

    Private Sub New(ByVal captured As VelratoReportStudioContext)
        ' A second Begin on the same thread is rejected while one is active.
        If active IsNot Nothing Then Throw New InvalidOperationException("A financial read is already active.")
        SilaReportStudioService.DemandCurrentAuthority(captured)
        context = captured : threadID = Threading.Thread.CurrentThread.ManagedThreadId
        ' Pooling is off, so the session context set below belongs to a physical connection that
        ' closes on Dispose.
        Dim builder As New SqlConnectionStringBuilder(context.Source) With {.Pooling = False}
        connection = New SqlClient.SqlConnection(builder.ConnectionString)
        Try
            connection.Open()
            ' Serializable isolation holds range locks until commit, so every read in the session
            ' sees the same data.
            transaction = connection.BeginTransaction(IsolationLevel.Serializable)
            If context.IsWeb Then VelratoStoreRepository.Exec(connection, transaction, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@session", "@session", context.WebSessionID)
            ' The comparisons below run after this lock, inside the same transaction, against the
            ' generations captured in the context.
            SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
            If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(connection, transaction, context.Actor) <> context.Generation OrElse SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> context.SourceBinding Then
                Throw New UnauthorizedAccessException("تغيرت صلاحيات الشركة قبل قراءة القوائم.")
            End If
            If SilaAiArtifactAuthority.ReadPrivacyWithin(connection, transaction) <> context.PrivacyGeneration Then Throw New UnauthorizedAccessException("تغيرت صلاحيات البيانات قبل القراءة.")
            ' active is assigned only after every check passes. On any failure the catch disposes
            ' the transaction and connection and rethrows, leaving no active read.
            active = Me
        Catch
            If transaction IsNot Nothing Then transaction.Dispose()
            connection.Dispose()
            Throw
        End Try
    End Sub

    Friend Shared Function Begin(ByVal context As VelratoReportStudioContext) As SilaCapturedFinancialRead
        Return New SilaCapturedFinancialRead(context)
    End Function

    ''' <summary>
    ''' Matching requires the same context object by reference, a read that is neither disposed nor
    ''' completed, and the creating thread.
    ''' </summary>
    Friend Shared Function IsForContext(ByVal context As VelratoReportStudioContext) As Boolean
        Return active IsNot Nothing AndAlso ReferenceEquals(active.context, context) AndAlso
               (Not active.disposed) AndAlso (Not active.complete) AndAlso active.threadID = Threading.Thread.CurrentThread.ManagedThreadId
    End Function

    Friend Shared ReadOnly Property IsActive As Boolean
        Get
            Return active IsNot Nothing
        End Get
    End Property

    Friend Shared Function InventoryMovementSource(context As VelratoReportStudioContext) As String
        If Not IsForContext(context) Then Throw New InvalidOperationException("A matching captured inventory read is required.")
        Try
            Return SilaInventoryEffectiveMovementProjection.ReadSource(active.connection, active.transaction)
        Catch ex As Exception
            active.failed = ex : Throw
        End Try
    End Function

    ''' <summary>
    ''' Without an active read the requested source passes through. Otherwise it must name the
    ''' captured company, and the captured source string is returned. A blank request also yields
    ''' the captured source.
    ''' </summary>
    Friend Shared Function ResolveSource(ByVal requested As String) As String
        If active Is Nothing Then Return requested
        active.CheckSource(requested)
        Return active.context.Source
    End Function

    ''' <summary>
    ''' A blank source is accepted. A different company is stored in failed before throwing, so the
    ''' read stays unusable even if the caller catches the exception.
    ''' </summary>
    Private Sub CheckSource(ByVal source As String)
        If disposed OrElse Threading.Thread.CurrentThread.ManagedThreadId <> threadID Then Throw New InvalidOperationException("Financial read thread changed.")
        If Not String.IsNullOrWhiteSpace(source) AndAlso
           Not VelratoReportStudioContext.SameCompany(source, context.Source) Then
            failed = New UnauthorizedAccessException("التقرير حاول قراءة شركة غير الشركة الملتقطة.")
            Throw failed
        End If
    End Sub

    ''' <summary>
    ''' With accountingAggregate set, a classified cost read scope is held for the fill. Using with
    ''' Nothing simply skips disposal. Every exception is recorded in failed before rethrow.
    ''' </summary>
    Friend Shared Function Table(ByVal source As String, ByVal sql As String, ByVal parameters() As SqlParameter, Optional ByVal accountingAggregate As Boolean = False) As DataTable
        If active Is Nothing Then Throw New InvalidOperationException("Captured financial read is required.")
        active.CheckSource(source)
        Try
            Using command = active.Command(sql, parameters)
                Using scope = If(accountingAggregate, SilaClassifiedCostReadScope.Enter(active.connection, active.transaction, False),
                                 Nothing), adapter As New SqlDataAdapter(command)
                    Dim result As New DataTable
                    adapter.Fill(result)
                    Return result
                End Using
            End Using
        Catch ex As Exception
            active.failed = ex : Throw
        End Try
    End Function
    ''' <summary>
    ''' Fills every result set of the batch into one DataSet. Unlike Table and Scalar, no aggregate
    ''' scope is available here.
    ''' </summary>
    Friend Shared Function Batch(ByVal source As String, ByVal sql As String, ByVal parameters() As SqlParameter) As DataSet
        If active Is Nothing Then Throw New InvalidOperationException("Captured financial read is required.")
        active.CheckSource(source)
        Try
            Using command = active.Command(sql, parameters)
                Using adapter As New SqlDataAdapter(command)
                    Dim result As New DataSet
                    DirectCast(adapter, System.Data.Common.DbDataAdapter).Fill(result)
                    Return result
                End Using
            End Using
        Catch ex As Exception
            active.failed = ex : Throw
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as Table but returns the first column of the first row.
    ''' </summary>
    Friend Shared Function Scalar(ByVal source As String, ByVal sql As String, ByVal parameters() As SqlParameter, Optional ByVal accountingAggregate As Boolean = False) As Object
        If active Is Nothing Then Throw New InvalidOperationException("Captured financial read is required.")
        active.CheckSource(source)
        Try
            Using command = active.Command(sql, parameters), scope = If(accountingAggregate, SilaClassifiedCostReadScope.Enter(active.connection, active.transaction, False), Nothing)
                Return command.ExecuteScalar()
            End Using
        Catch ex As Exception
            active.failed = ex : Throw
        End Try
    End Function

    ''' <summary>
    ''' Parameters are cloned because a SqlParameter can belong to only one command's collection, so
    ''' callers can reuse their arrays. Nothing entries are skipped. The timeout is 240 seconds.
    ''' </summary>
    Private Function Command(ByVal sql As String, ByVal parameters() As SqlParameter) As SqlCommand
        Command = New SqlCommand(sql, connection, transaction) With {.CommandTimeout = 240}
        If parameters IsNot Nothing Then
            For Each parameter In parameters
                If parameter IsNot Nothing Then Command.Parameters.Add(DirectCast(DirectCast(parameter, ICloneable).Clone(), SqlParameter))
            Next
        End If
    End Function

    ''' <summary>
    ''' Any write attempt on a thread with an active read fails and also marks that read failed, so
    ''' it can never be committed.
    ''' </summary>
    Friend Shared Sub DemandWritesAllowed()
        If active IsNot Nothing Then active.failed = New InvalidOperationException("لا يمكن إعداد أو تعديل البيانات أثناء قراءة القوائم المالية.") : Throw active.failed
    End Sub

    ''' <summary>
    ''' The checks run in order: thread and disposal, recorded failure, then double completion.
    ''' After the commit, active is cleared and authority is checked again, so a throw from that
    ''' last check reaches the caller after the data is committed.
    ''' </summary>
    Friend Sub CompleteRead()
        CheckSource(context.Source)
        If failed IsNot Nothing Then Throw New InvalidOperationException("تعذر إثبات اكتمال البيانات؛ لم يتم إصدار أرقام جزئية.", failed)
        If complete Then Throw New InvalidOperationException("Financial read already completed.")
        transaction.Commit() : complete = True : active = Nothing
        SilaReportStudioService.DemandCurrentAuthority(context)
    End Sub

    ''' <summary>
    ''' Repeated calls do nothing. The thread check comes before disposed is set, so a wrong-thread
    ''' call leaves the instance usable by its owner.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If disposed Then Return
        If Threading.Thread.CurrentThread.ManagedThreadId <> threadID Then Throw New InvalidOperationException("Financial read thread changed.")
        disposed = True : If ReferenceEquals(active, Me) Then active = Nothing
        Try
            ' Only an uncompleted read is rolled back. Finally disposes the transaction and
            ' connection even if the rollback throws.
            If Not complete Then transaction.Rollback()
        Finally
            transaction.Dispose() : connection.Dispose()
        End Try
    End Sub
End Class
