' Holds a time-limited claim on one TblFatora row, keyed by FatoraID and DocumentType, for one
' user and machine. StageFirstHeader writes the claim into a DataRow for a key not yet in the
' table, inside the caller's transaction. AcquireOrRenew takes or extends the claim in its own
' serializable transaction, and Renew runs extensions in the background. Each new expiry is staged
' in proposedTicks and promoted to activeTicks by Confirm after commit. Release freezes both and
' passes them to SilaOutageDocuments.Resolve.
Imports System.Data.SqlClient
Imports System.Threading

Friend NotInheritable Class SilaBranchInvoiceLease

    ''' <summary>
    ''' Resolve moves a released row's FatoraBusyUntil back by this many days, and AcquireOrRenew
    ''' adds them back before picking the next expiry, so stamps keep rising.
    ''' </summary>
    Friend Const ReleasedStampDays As Integer = 36525

    Private ReadOnly gate As New Object()
    Private activeTicks, proposedTicks As Long
    ''' <summary>
    ''' Set by Freeze and never cleared, so a released lease cannot be staged or renewed again.
    ''' </summary>
    Private frozen As Boolean
    Private renewing As Integer
    Friend ReadOnly Invoice, Sheet, UserNumber As Long
    Friend ReadOnly Source As String

    Friend Sub New(source As String, invoice As Long, sheet As Long, userNumber As Long)
        Me.Source = source
        Me.Invoice = invoice
        Me.Sheet = sheet
        Me.UserNumber = userNumber
    End Sub

    ''' <summary>
    ''' The snapshot is taken under the same lock that sets frozen, so no renewal can stage a newer
    ''' stamp afterwards.
    ''' </summary>
    Friend Sub Freeze(item As SilaOutageDocument)
        SyncLock gate
            frozen = True
            item.Invoice = Invoice
            item.Sheet = Sheet
            item.UserNumber = UserNumber
            item.LeaseTicks = activeTicks
            item.ProposedTicks = proposedTicks
            item.TrackedLease = True
        End SyncLock
    End Sub

    Private Function Expected() As Long
        SyncLock gate
            If frozen Then Throw New OperationCanceledException()
            Return activeTicks
        End SyncLock
    End Function

    Private Sub Stage(value As Date)
        SyncLock gate
            If frozen Then Throw New OperationCanceledException()
            proposedTicks = value.Ticks
        End SyncLock
    End Sub

    Friend Sub Confirm()
        SyncLock gate
            If frozen OrElse proposedTicks = 0 Then Return
            activeTicks = proposedTicks
            proposedTicks = 0
        End SyncLock
    End Sub

    Friend Sub StageFirstHeader(conn As SqlConnection, tx As SqlTransaction, row As DataRow)
        Using command As SqlCommand = CommandFor(conn, tx)
            ' Yields NULL when the row already exists. The range lock keeps other sessions from
            ' inserting that key until the caller's transaction ends.
            command.CommandText = "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@f AND DocumentType=@s) THEN NULL ELSE DATEADD(minute,@m,GETUTCDATE()) END"
            command.Parameters.Add("@m", SqlDbType.Int).Value = 3
            Dim value As Object = command.ExecuteScalar()
            If value Is Nothing OrElse value Is DBNull.Value Then Throw New DBConcurrencyException("رقم المستند مستخدم بالفعل.")
            Dim stamp As Date = CDate(value)
            Stage(stamp)
            row("FatoraBusyUser") = UserNumber
            row("FatoraBusyHost") = Left(Environment.MachineName, 64)
            row("FatoraBusyUntil") = stamp
        End Using
    End Sub

    Private Function CommandFor(conn As SqlConnection, tx As SqlTransaction) As SqlCommand
        Dim result As New SqlCommand("", conn, tx) With {.CommandTimeout = 5}
        result.Parameters.Add("@f", SqlDbType.BigInt).Value = Invoice
        result.Parameters.Add("@s", SqlDbType.BigInt).Value = Sheet
        result.Parameters.Add("@u", SqlDbType.Int).Value = CInt(UserNumber)
        result.Parameters.Add("@h", SqlDbType.NVarChar, 64).Value = Left(Environment.MachineName, 64)
        Return result
    End Function

    ''' <summary>
    ''' Returns True only after committing a fresh expiry for this user and host. Acquiring accepts
    ''' a row that is free, expired or already held by this user and host, while renewing requires
    ''' the last confirmed stamp. On False the transaction is never committed, so disposal rolls it
    ''' back.
    ''' </summary>
    Friend Function AcquireOrRenew(acquire As Boolean, token As CancellationToken) As Boolean
        Dim expectedTicks As Long = Expected()
        If Not acquire AndAlso expectedTicks = 0 Then Return False
        SilaCompanyLinkState.GuardOperation(token)
        Using conn As New SqlConnection(Source)
            conn.Open()
            Using tx As SqlTransaction = conn.BeginTransaction(IsolationLevel.Serializable), command As SqlCommand = CommandFor(conn, tx)
                command.Parameters.Add("@m", SqlDbType.Int).Value = 3
                command.Parameters.Add("@old", SqlDbType.DateTime).Value = If(expectedTicks = 0, CObj(DBNull.Value), CObj(New Date(expectedTicks)))
                Dim target As String = " WHERE FatoraID=@f AND DocumentType=@s"
                Dim guard As String = If(acquire, " AND (ISNULL(FatoraBusy,0)=0 OR FatoraBusyUntil<GETUTCDATE() OR (FatoraBusyUser=@u AND FatoraBusyHost=@h))", " AND FatoraBusy=1 AND FatoraBusyUser=@u AND FatoraBusyHost=@h AND FatoraBusyUntil=@old")
                command.Parameters.Add("@days", SqlDbType.Int).Value = ReleasedStampDays
                ' The next expiry is the later of now plus 3 minutes and the current stamp plus 10
                ' ms, after a released stamp's days are restored. At 10:00, a stamp of 10:02 gives
                ' 10:03 and a stamp of 10:05 gives 10:05.010, so the result never equals the old
                ' value.
                command.CommandText = "SELECT CASE WHEN stamp>=nextDue THEN DATEADD(millisecond,10,stamp) ELSE nextDue END FROM (SELECT CASE WHEN ISNULL(FatoraBusy,0)=0 AND FatoraBusyUntil<DATEADD(day,1-@days,GETUTCDATE()) THEN DATEADD(day,@days,FatoraBusyUntil) ELSE FatoraBusyUntil END stamp,DATEADD(minute,@m,GETUTCDATE()) nextDue FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK)" & target & guard & ") lease"
                Dim value As Object = command.ExecuteScalar()
                If value Is Nothing OrElse value Is DBNull.Value Then
                    Return False
                End If
                Dim due As Date = CDate(value)
                ' Staged before the update so Release still carries this value if the commit's
                ' outcome is lost.
                Stage(due)
                command.Parameters.Add("@next", SqlDbType.DateTime).Value = due
                command.CommandText = "UPDATE dbo.TblFatora SET FatoraBusy=1,FatoraBusyUser=@u,FatoraBusyHost=@h,FatoraBusyUntil=@next" & target & guard
                SilaCompanyLinkState.GuardOperation(token)
                command.ExecuteNonQuery()
                command.CommandText = "SELECT COUNT_BIG(*) FROM dbo.TblFatora" & target & " AND FatoraBusy=1 AND FatoraBusyUser=@u AND FatoraBusyHost=@h AND FatoraBusyUntil=@next"
                ' Checks that exactly one row now carries the new stamp for this user and host
                ' before committing.
                If CLng(command.ExecuteScalar()) <> 1 Then
                    Return False
                End If
                SilaCompanyLinkState.GuardOperation(token)
                tx.Commit()
                Confirm()
                Return True
            End Using
        End Using
    End Function

    Friend Sub Release()
        Dim item As New SilaOutageDocument()
        Freeze(item)
        If item.LeaseTicks = 0 AndAlso item.ProposedTicks = 0 Then Return
        ' Runs on the thread pool without being awaited. Resolve's result is discarded and
        ' failures are only traced.
        Task.Run(Sub()
                     Try
                         SilaOutageDocuments.Resolve(Source, item)
                     Catch Ex As Exception When Not TypeOf Ex Is OutOfMemoryException
                         Trace.TraceWarning("SILA_BRANCH_LEASE_RELEASE " & Ex.GetType().Name)
                     End Try
                 End Sub)
    End Sub

    Friend Async Sub Renew(token As CancellationToken)
        ' A call made while another renewal is in flight returns at once.
        If Interlocked.CompareExchange(renewing, 1, 0) <> 0 Then Return
        Try
            Await Task.Run(Function() AcquireOrRenew(False, token)).ConfigureAwait(False)
        Catch Ex As Exception When Not TypeOf Ex Is OutOfMemoryException
            Trace.TraceWarning("SILA_BRANCH_LEASE_RENEW " & Ex.GetType().Name)
        Finally
            Interlocked.Exchange(renewing, 0)
        End Try
    End Sub
End Class
