' Keeps one active session per user in dbo.TblUserActiveSession and records in shared, locked
' fields which session this process holds. Claim first forgets any held session. It then opens a
' transaction that locks the user's row, notes what is being replaced, writes a new session GUID
' and revokes the user's open web sessions before committing; the shared fields are set only after
' the commit. IsStillActive and IsReplaced let a client detect a later claim from elsewhere, and
' both treat missing data as still active. MarkerApplySql and DescribePlace support other queries
' in showing where the replacing session came from.
Imports System.Data.SqlClient

Public NotInheritable Class SilaUserSingleSession

    Public Const SourceDesktop As String = "desktop"
    Public Const SourceWeb As String = "web"

    Public Const ReplacedReason As String = "replaced"

    Public Const MarkerApplySql As String = " OUTER APPLY (SELECT TOP (1) SessionID AS ActiveSessionID, Source AS ActiveSource, ComputerName AS ActiveComputer FROM dbo.TblUserActiveSession WHERE UserNo=@UserNo) AS us"

    Private Shared ReadOnly StateLock As New Object()

    ''' <summary>
    ''' Guid.Empty together with user 0 means no session is held; IsWatching requires both fields to
    ''' be set.
    ''' </summary>
    Private Shared _currentSessionId As Guid = Guid.Empty
    Private Shared _currentUserNo As Long

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property CurrentSessionId As Guid
        Get
            SyncLock StateLock
                Return _currentSessionId
            End SyncLock
        End Get
    End Property

    Public Shared ReadOnly Property CurrentUserNo As Long
        Get
            SyncLock StateLock
                Return _currentUserNo
            End SyncLock
        End Get
    End Property

    Public Shared Function IsWatching(userNo As Long) As Boolean
        SyncLock StateLock
            ' User 0 is never watched, which matches ShouldClaim and Claim never claiming for user
            ' 0.
            Return userNo <> 0 AndAlso _currentUserNo = userNo AndAlso _currentSessionId <> Guid.Empty
        End SyncLock
    End Function

    Public Shared Sub Forget()
        SyncLock StateLock
            _currentSessionId = Guid.Empty
            _currentUserNo = 0
        End SyncLock
    End Sub

    Public Shared Function ShouldClaim(userNo As Long, supportLogin As Boolean) As Boolean
        ' Support logins never claim, so the user's existing session row stays as it is.
        Return userNo <> 0 AndAlso supportLogin = False
    End Function

    ' السجل واحد لكل مستخدم؛ الفكتور لمن سجل آخر.
    Public Shared Function Claim(connectionString As String, userNo As Long, source As String, computer As String) As ClaimResult
        Dim result = New ClaimResult()
        ' Forgetting first means a skipped or failed claim leaves the process holding no session
        ' rather than a stale one.
        Forget()

        If userNo = 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then
            Return result
        End If

        ' Source and computer are trimmed and cut to the parameter sizes used below (10 and 200),
        ' so a 12-character source keeps its first 10 characters. A blank source becomes desktop.
        Dim src = If(String.IsNullOrWhiteSpace(source), SourceDesktop, source.Trim())
        If src.Length > 10 Then src = src.Substring(0, 10)
        Dim pc = If(computer, String.Empty).Trim()
        If pc.Length > 200 Then pc = pc.Substring(0, 200)

        Try
            Using connection = New SqlConnection(connectionString)
                connection.Open()

                Dim sessionsReady As Boolean
                Dim webSessionsReady As Boolean
                Dim reasonReady As Boolean
                ' One round trip probes for the session table, the web session table and its
                ' RevokedReason column, so older schemas still work. Without the session table the
                ' method returns with Claimed False and an empty ErrorText.
                Using existsCommand = New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblUserActiveSession',N'U') IS NULL THEN 0 ELSE 1 END," +
                                                     "CASE WHEN OBJECT_ID(N'sila_web.Session',N'U') IS NULL THEN 0 ELSE 1 END," +
                                                     "CASE WHEN COL_LENGTH(N'sila_web.Session',N'RevokedReason') IS NULL THEN 0 ELSE 1 END", connection)
                    Using reader = existsCommand.ExecuteReader()
                        reader.Read()
                        sessionsReady = reader.GetInt32(0) = 1
                        webSessionsReady = reader.GetInt32(1) = 1
                        reasonReady = reader.GetInt32(2) = 1
                    End Using
                End Using

                If sessionsReady = False Then Return result

                Dim sessionId = Guid.NewGuid()
                Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                    ' UPDLOCK with HOLDLOCK keeps the user's row, or the key range where it would
                    ' be inserted, locked until commit. Two concurrent claims for the same user
                    ' are therefore serialized instead of both inserting.
                    Using readCommand = New SqlCommand("SELECT SessionID, ISNULL(Source,''), ISNULL(ComputerName,N'') FROM dbo.TblUserActiveSession WITH (UPDLOCK, HOLDLOCK) WHERE UserNo=@u", connection, transaction)
                        readCommand.Parameters.Add("@u", SqlDbType.BigInt).Value = userNo
                        Using reader = readCommand.ExecuteReader()
                            If reader.Read() Then
                                result.PreviousSource = reader.GetString(1)
                                result.PreviousComputer = reader.GetString(2)
                                ' Source and computer are compared ignoring case, so claiming
                                ' again from the same desktop computer reports ReplacedOther
                                ' False. ISNULL in the query keeps GetString away from DBNull.
                                result.ReplacedOther = Not String.Equals(result.PreviousSource, src, StringComparison.OrdinalIgnoreCase) OrElse
                                                       Not String.Equals(result.PreviousComputer, pc, StringComparison.OrdinalIgnoreCase)
                            End If
                        End Using
                    End Using

                    ' Updates the row and inserts one only if no row was updated. Del is reset to
                    ' 0, so a deleted row is revived. StartedUtc uses UTC, while the edit and save
                    ' stamps use the server's local date and time.
                    Using saveCommand = New SqlCommand("UPDATE dbo.TblUserActiveSession SET SessionID=@s, Source=@src, ComputerName=@pc, StartedUtc=SYSUTCDATETIME(), EditUser=@u, EditDate=CAST(GETDATE() AS date), EditTime=CAST(GETDATE() AS time(0)), Del=0 WHERE UserNo=@u; IF @@ROWCOUNT=0 INSERT dbo.TblUserActiveSession (UserNo, SessionID, Source, ComputerName, StartedUtc, SaveUser, SaveDate, SaveTime, Del) VALUES (@u, @s, @src, @pc, SYSUTCDATETIME(), @u, CAST(GETDATE() AS date), CAST(GETDATE() AS time(0)), 0);", connection, transaction)
                        saveCommand.Parameters.Add("@u", SqlDbType.BigInt).Value = userNo
                        saveCommand.Parameters.Add("@s", SqlDbType.UniqueIdentifier).Value = sessionId
                        saveCommand.Parameters.Add("@src", SqlDbType.VarChar, 10).Value = src
                        saveCommand.Parameters.Add("@pc", SqlDbType.NVarChar, 200).Value = pc
                        saveCommand.ExecuteNonQuery()
                    End Using

                    ' Web sessions are revoked inside the same transaction, so they stay open if
                    ' saving the new session fails.
                    If webSessionsReady Then
                        result.RevokedWebSessions = RevokeWebSessions(connection, transaction, userNo, reasonReady)
                    End If
                    transaction.Commit()
                End Using

                ' Any revoked web session also counts as replacing another place, even when the
                ' computer is the same.
                If result.RevokedWebSessions > 0 Then result.ReplacedOther = True
                result.Claimed = True
                result.SessionId = sessionId
                ' The shared state is set only after commit, so readers never see a session ID
                ' that was rolled back.
                SyncLock StateLock
                    _currentSessionId = sessionId
                    _currentUserNo = userNo
                End SyncLock
            End Using
        Catch ex As Exception
            Trace.TraceWarning("SILA_SINGLE_SESSION_CLAIM_FAILED " + ex.GetType().Name + ": " + ex.Message)
            ' On failure the partly filled result is replaced by one carrying only the error
            ' message, and the held state is cleared again.
            result = New ClaimResult() With {.ErrorText = ex.Message}
            Forget()
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Revokes without a transaction. The probe returns -1 when there is no web session table
    ''' (nothing is done), 0 to revoke without a reason and 1 to also write the reason 'replaced'.
    ''' </summary>
    Public Shared Function RevokeWebSessions(connectionString As String, userNo As Long) As Integer
        If userNo = 0 Then Return 0
        Using connection = New SqlConnection(connectionString)
            connection.Open()
            Using existsCommand = New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'sila_web.Session',N'U') IS NULL THEN -1 WHEN COL_LENGTH(N'sila_web.Session',N'RevokedReason') IS NULL THEN 0 ELSE 1 END", connection)
                Dim state = Convert.ToInt32(existsCommand.ExecuteScalar())
                If state < 0 Then Return 0
                Return RevokeWebSessions(connection, Nothing, userNo, state = 1)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Only sessions that are still open and not yet expired are stamped, with the user as
    ''' RevokedBy. The return value is the number of rows changed, and transaction may be Nothing.
    ''' </summary>
    Private Shared Function RevokeWebSessions(connection As SqlConnection, transaction As SqlTransaction, userNo As Long, reasonReady As Boolean) As Integer
        Dim sql = "UPDATE sila_web.Session SET RevokedUtc=SYSUTCDATETIME(), RevokedBy=@u" +
                  If(reasonReady, ", RevokedReason='replaced'", "") +
                  " WHERE UserNo=@u AND RevokedUtc IS NULL AND ExpiresUtc>SYSUTCDATETIME();"
        Using command = New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@u", SqlDbType.BigInt).Value = userNo
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ' المراقبة: هل ما زال هذا الجهاز/المتصفح هو صاحب الجلسة؟ عند تعذر القراءة لا نطرد.
    Public Shared Function IsStillActive(connectionString As String, userNo As Long, sessionId As Guid) As Boolean
        ' With no user or no session ID there is nothing to compare, so the session counts as
        ' active.
        If userNo = 0 OrElse sessionId = Guid.Empty Then Return True
        Try
            Using connection = New SqlConnection(connectionString)
                connection.Open()
                ' The IF form returns NULL instead of failing when the table is missing. The
                ' scalar subquery also yields NULL when the user has no row, and either case is
                ' treated as active.
                Using command = New SqlCommand("IF OBJECT_ID(N'dbo.TblUserActiveSession',N'U') IS NULL SELECT CAST(NULL AS uniqueidentifier) ELSE SELECT (SELECT TOP (1) SessionID FROM dbo.TblUserActiveSession WHERE UserNo=@u)", connection)
                    command.Parameters.Add("@u", SqlDbType.BigInt).Value = userNo
                    Dim active = command.ExecuteScalar()
                    If active Is Nothing OrElse IsDBNull(active) Then Return True
                    ' Any other GUID means a later Claim has replaced this session.
                    Return CType(active, Guid) = sessionId
                End Using
            End Using
        Catch ex As Exception
            Trace.TraceWarning("SILA_SINGLE_SESSION_READ_FAILED " + ex.GetType().Name + ": " + ex.Message)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Reads ActiveSessionID from rows joined with MarkerApplySql. Only a non-null Guid different
    ''' from our own counts, so a missing row or an empty own ID never reports a replacement.
    ''' </summary>
    Public Shared Function IsReplaced(activeSessionValue As Object, mySessionId As Guid) As Boolean
        If mySessionId = Guid.Empty Then Return False
        If activeSessionValue Is Nothing OrElse IsDBNull(activeSessionValue) OrElse (TypeOf activeSessionValue Is Guid) = False Then Return False
        Return CType(activeSessionValue, Guid) <> mySessionId
    End Function

    ' اسم المكان لرسالة الفكتور: "سيلا ويب" أو "الجهاز <كمبيوتر>".
    Public Shared Function DescribePlace(source As Object, computer As Object) As String
        ' The web source takes priority over the computer name. Null and DBNull become empty
        ' strings, which fall through to the generic text.
        Dim src = If(source Is Nothing OrElse IsDBNull(source), "", Convert.ToString(source).Trim())
        Dim pc = If(computer Is Nothing OrElse IsDBNull(computer), "", Convert.ToString(computer).Trim())
        If String.Equals(src, SourceWeb, StringComparison.OrdinalIgnoreCase) Then Return "سيلا ويب"
        If pc <> "" Then Return "الجهاز " + pc
        Return "جهاز آخر"
    End Function

    ''' <summary>
    ''' A failed claim returns a fresh instance with only ErrorText set, while a skipped claim
    ''' returns all defaults with an empty ErrorText; callers tell the two apart by ErrorText.
    ''' </summary>
    Public NotInheritable Class ClaimResult
        Public Property Claimed As Boolean
        Public Property SessionId As Guid
        Public Property ReplacedOther As Boolean
        Public Property PreviousSource As String = ""
        Public Property PreviousComputer As String = ""
        Public Property RevokedWebSessions As Integer
        Public Property ErrorText As String = ""
    End Class

End Class
