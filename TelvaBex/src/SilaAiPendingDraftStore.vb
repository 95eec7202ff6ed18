' Keeps proposed document batches as rows in dbo.SilaAiPendingDraft. Each row is keyed by a Guid,
' scoped to a chat and a user, expires after 24 hours, and carries a state string such as pending,
' partial, saved, approved, cancelled or replaced. Every database call first checks that the table
' exists. When it does not, Save keeps entries without a web session in a process-wide
' ConcurrentDictionary. TryGet looks in that dictionary before the database, Update writes to the
' database only for drafts not held in memory, and ListPending merges both sources, capped at
' five.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

''' <summary>Durable, session/channel-safe storage for one proposed Arabic-document batch.</summary>
''' <remarks>Rows are user-data, not a cosmetic index; if the table is absent, web pending confirmations fail closed while legacy Telegram callbacks get a time-limited in-process fallback.</remarks>
Friend NotInheritable Class SilaAiPendingDraftStore
    ''' <summary>
    ''' Save sets ExpiresAt to now plus this many hours, and every read drops entries whose
    ''' ExpiresAt is not later than now. A draft saved at 10:00 stops appearing at 10:00 the next
    ''' day.
    ''' </summary>
    Public Const TtlHours As Integer = 24
    ''' <summary>
    ''' Only ResetMemoryForTests removes entries. Expired ones stay in the dictionary and are
    ''' filtered out by the expiry check on each read.
    ''' </summary>
    Private Shared ReadOnly _memory As New ConcurrentDictionary(Of Guid, Entry)

    Private Sub New()
    End Sub

    Friend Shared Sub ResetMemoryForTests()
        _memory.Clear()
    End Sub

    ''' <summary>
    ''' Costs one extra round trip per call. OBJECT_ID with type 'U' is NULL when no user table has
    ''' that name, so the query yields 0.
    ''' </summary>
    Private Shared Function TableReady(c As SqlConnection) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.SilaAiPendingDraft',N'U') IS NULL THEN 0 ELSE 1 END", c)
            Return Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' A replaces value of Nothing is Guid.Empty, so Guid.Empty can never name a draft to replace.
    ''' ExpiresAt is written onto the caller's object before any storage happens.
    ''' </summary>
    Public Shared Sub Save(entry As Entry, Optional replaces As Guid = Nothing)
        entry.ExpiresAt = Date.Now.AddHours(TtlHours)
        Using c As New SqlConnection(SilaSqlExecutor.GetConnectionString)
            c.Open()
            If Not TableReady(c) Then
                ' Keep web pending confirmation fail-closed. Telegram keeps its time-bounded in-process recovery.
                If entry.WebSessionId <> Nothing Then Throw New InvalidOperationException("Sila AI durable draft storage is not installed.")
                _memory(entry.DraftId) = entry
                ' The older draft is marked replaced only if it is in memory, belongs to the same
                ' chat and is still pending. The user number is not compared.
                If replaces <> Nothing AndAlso _memory.ContainsKey(replaces) AndAlso _memory(replaces).ChatId = entry.ChatId AndAlso _memory(replaces).State = "pending" Then _memory(replaces).State = "replaced"
                Return
            End If
            Dim n As Date = Date.Now
            ' The insert and the replace update are sent as one batch. The update touches only a
            ' row with the same chat that is still pending, so naming a draft from another chat,
            ' or one already consumed, changes nothing. SaveUser is the draft's own user number.
            Using cmd As New SqlCommand("INSERT dbo.SilaAiPendingDraft(DraftID,ChatId,UserNo,WebSessionID,State,Summary,BatchJson,DocumentCount,ReplacesDraftID,ExpiresAt,SaveUser,SaveDate,SaveTime) VALUES(@id,@chat,@u,@s,'pending',@sum,@j,@n,@r,@exp,@u,@d,@t); IF @r IS NOT NULL UPDATE dbo.SilaAiPendingDraft SET State='replaced',EditUser=@u,EditDate=@d,EditTime=@t WHERE DraftID=@r AND ChatId=@chat AND State='pending'", c)
                cmd.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = entry.DraftId
                cmd.Parameters.Add("@chat", SqlDbType.BigInt).Value = entry.ChatId
                cmd.Parameters.Add("@u", SqlDbType.BigInt).Value = entry.UserNo
                ' Guid.Empty is stored as NULL, and TryGet reads NULL back as Nothing, which is
                ' Guid.Empty again.
                cmd.Parameters.Add("@s", SqlDbType.UniqueIdentifier).Value = If(entry.WebSessionId = Nothing, DirectCast(DBNull.Value, Object), entry.WebSessionId)
                cmd.Parameters.Add("@sum", SqlDbType.NVarChar, 400).Value = SilaAgentText.Truncate(entry.Summary, 400)
                cmd.Parameters.Add("@j", SqlDbType.NVarChar, -1).Value = entry.Batch.ToString(Newtonsoft.Json.Formatting.None)
                ' DocumentCount is the length of the batch's "documents" array, or 0 when that key
                ' is missing or is not an array.
                cmd.Parameters.Add("@n", SqlDbType.Int).Value = If(TryCast(entry.Batch("documents"), JArray)?.Count, 0)
                cmd.Parameters.Add("@r", SqlDbType.UniqueIdentifier).Value = If(replaces = Nothing, DirectCast(DBNull.Value, Object), replaces)
                cmd.Parameters.Add("@exp", SqlDbType.DateTime2).Value = entry.ExpiresAt
                cmd.Parameters.Add("@d", SqlDbType.Date).Value = n.Date
                cmd.Parameters.Add("@t", SqlDbType.[Time]).Value = n.TimeOfDay
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing when no visible match exists. A draft id found in memory settles the result,
    ''' so if the memory entry fails the checks, the database is not consulted.
    ''' </summary>
    Public Shared Function TryGet(draftId As Guid, chatId As Long, userNo As Long, Optional includeCompleted As Boolean = False) As Entry
        Dim mem As Entry = Nothing
        ' Chat and user must both match. Pending and partial entries are always visible; saved and
        ' approved entries are visible only when includeCompleted is set.
        If _memory.TryGetValue(draftId, mem) Then Return If(mem.ChatId = chatId AndAlso mem.UserNo = userNo AndAlso (mem.State = "pending" OrElse mem.State = "partial" OrElse (includeCompleted AndAlso (mem.State = "saved" OrElse mem.State = "approved"))) AndAlso mem.ExpiresAt > Date.Now, mem, Nothing)
        Using c As New SqlConnection(SilaSqlExecutor.GetConnectionString)
            c.Open()
            If Not TableReady(c) Then Return Nothing
            ' Applies the same rules as the memory check, and also excludes rows whose Del flag is
            ' set.
            Using cmd As New SqlCommand("SELECT TOP(1) DraftID,ChatId,UserNo,WebSessionID,State,Summary,BatchJson,ExpiresAt FROM dbo.SilaAiPendingDraft WHERE DraftID=@id AND ChatId=@chat AND UserNo=@u AND Del=0 AND (State IN('pending','partial') OR (@complete=1 AND State IN('saved','approved'))) AND ExpiresAt>@now", c)
                cmd.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = draftId
                cmd.Parameters.Add("@chat", SqlDbType.BigInt).Value = chatId
                cmd.Parameters.Add("@u", SqlDbType.BigInt).Value = userNo
                cmd.Parameters.Add("@complete", SqlDbType.Bit).Value = includeCompleted
                cmd.Parameters.Add("@now", SqlDbType.DateTime2).Value = Date.Now
                Using r = cmd.ExecuteReader()
                    If Not r.Read() Then Return Nothing
                    Return New Entry With {.DraftId = r.GetGuid(0), .ChatId = r.GetInt64(1), .UserNo = r.GetInt64(2), .WebSessionId = If(r.IsDBNull(3), Nothing, r.GetGuid(3)), .State = r.GetString(4), .Summary = If(r.IsDBNull(5), "", r.GetString(5)), .Batch = JObject.Parse(r.GetString(6)), .ExpiresAt = r.GetDateTime(7)}
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' State is set on the caller's object first. A memory entry returned by TryGet is the
    ''' dictionary's own object, so that assignment is its entire update.
    ''' </summary>
    Public Shared Sub Update(entry As Entry, state As String, outcome As JObject)
        entry.State = state
        If _memory.ContainsKey(entry.DraftId) Then Return
        Dim n As Date = Date.Now
        Using c As New SqlConnection(SilaSqlExecutor.GetConnectionString)
            c.Open()
            If Not TableReady(c) Then Return
            ' The row is located by DraftID alone, with no chat or user filter. BatchJson is
            ' rewritten, so changes to the batch persist. ConsumedAt is stamped only for saved,
            ' approved and cancelled; other states keep the earlier value.
            Using cmd As New SqlCommand("UPDATE dbo.SilaAiPendingDraft SET State=@st,BatchJson=@j,OutcomeJson=@o,ConsumedAt=CASE WHEN @st IN('saved','approved','cancelled') THEN @now ELSE ConsumedAt END,EditUser=UserNo,EditDate=@d,EditTime=@t WHERE DraftID=@id", c)
                cmd.Parameters.Add("@st", SqlDbType.VarChar, 20).Value = state
                cmd.Parameters.Add("@j", SqlDbType.NVarChar, -1).Value = entry.Batch.ToString(Newtonsoft.Json.Formatting.None)
                cmd.Parameters.Add("@o", SqlDbType.NVarChar, -1).Value = If(outcome Is Nothing, DirectCast(DBNull.Value, Object), outcome.ToString(Newtonsoft.Json.Formatting.None))
                cmd.Parameters.Add("@now", SqlDbType.DateTime2).Value = n : cmd.Parameters.Add("@d", SqlDbType.[Date]).Value = n.Date : cmd.Parameters.Add("@t", SqlDbType.[Time]).Value = n.TimeOfDay : cmd.Parameters.Add("@id", SqlDbType.UniqueIdentifier).Value = entry.DraftId
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Friend NotInheritable Class Entry
        Public Property DraftId As Guid
        Public Property ChatId As Long
        Public Property UserNo As Long
        ''' <summary>
        ''' Guid.Empty means the draft has no web session.
        ''' </summary>
        Public Property WebSessionId As Guid
        Public Property State As String = "pending"
        Public Property Summary As String = ""
        Public Property Batch As JObject
        Public Property ExpiresAt As Date
    End Class

    ''' <summary>Browser-safe pending batches in the caller's own chat-safe scope.</summary>
    Public Shared Function ListPending(chatId As Long, userNo As Long, Optional purpose As String = "documents") As List(Of Entry)
        ' The memory part filters on chat, user, pending or partial state and expiry. A batch
        ' without a "purpose" value counts as "documents". These entries come first, in no defined
        ' order.
        Dim l As New List(Of Entry)(_memory.Values.Where(Function(e) e.ChatId = chatId AndAlso e.UserNo = userNo AndAlso (e.State = "pending" OrElse e.State = "partial") AndAlso e.ExpiresAt > Date.Now AndAlso (If(e.Batch.Value(Of String)("purpose"), "documents")) = purpose))
        Try
            Using c As New SqlConnection(SilaSqlExecutor.GetConnectionString)
                c.Open()
                ' When the table is missing, only the memory results are returned, capped at five.
                If Not TableReady(c) Then Return l.Take(5).ToList()
                ' Database rows come back newest first by save date and time, at most five.
                Using cmd As New SqlCommand("SELECT TOP(5) DraftID,State,Summary,ExpiresAt,BatchJson FROM dbo.SilaAiPendingDraft WHERE ChatId=@chat AND UserNo=@u AND ISNULL(JSON_VALUE(BatchJson,'$.purpose'),N'documents')=@purpose AND Del=0 AND State IN('pending','partial') AND ExpiresAt>@now ORDER BY SaveDate DESC,SaveTime DESC", c)
                    cmd.Parameters.Add("@purpose", SqlDbType.NVarChar, 32).Value = purpose
                    cmd.Parameters.Add("@chat", SqlDbType.BigInt).Value = chatId : cmd.Parameters.Add("@u", SqlDbType.BigInt).Value = userNo : cmd.Parameters.Add("@now", SqlDbType.DateTime2).Value = Date.Now
                    Using r As SqlDataReader = cmd.ExecuteReader()
                        While r.Read() : l.Add(New Entry With {.DraftId = r.GetGuid(0), .ChatId = chatId, .UserNo = userNo, .State = r.GetString(1), .Summary = If(r.IsDBNull(2), "", r.GetString(2)), .ExpiresAt = r.GetDateTime(3), .Batch = JObject.Parse(r.GetString(4))}) : End While
                    End Using
                End Using
            End Using
        Catch : End Try
        ' Memory entries stay ahead of database rows. With 3 in memory and 5 in the table, the
        ' result is the 3 memory entries followed by the 2 newest rows.
        Return l.Take(5).ToList()
    End Function
End Class
