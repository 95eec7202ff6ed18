''' <summary>
''' Keeps process-wide, in-memory chat state in three shared dictionaries guarded by one lock:
''' pending plan sessions keyed by session id, a rolling per-chat transcript, and per-chat pick
''' counts. A plan is stored by SavePendingPlan. After that it can be read, have its expiry
''' extended, or be taken exactly once. Each lookup first purges expired entries, and a lookup
''' deletes a session whose chat does not match or whose time has run out. Transcript lines carry a
''' speaker prefix and are trimmed to a bounded tail. Recorded picks become a small capped ranking
''' bonus.
''' </summary>
Public NotInheritable Class SilaAiSessionStore

    ''' <summary>
    ''' The private constructor means the type is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' This is the single lock for all three dictionaries, and every dictionary access below takes
    ''' it, so operations on different chats also wait on each other.
    ''' </summary>
    Private Shared ReadOnly _syncRoot As New Object()
    ''' <summary>
    ''' Session ids compare case-insensitively, so "ABC" and "abc" address the same plan. Lookups
    ''' trim the id they are given, but SavePendingPlan stores SessionId exactly as it is.
    ''' </summary>
    Private Shared ReadOnly _pendingById As New Dictionary(Of String, SilaPendingPlanSession)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Each chat's transcript is kept oldest line first; RememberLine caps its length.
    ''' </summary>
    Private Shared ReadOnly _historyByChat As New Dictionary(Of Long, List(Of String))
    ''' <summary>
    ''' Outer keys are chat ids; inner keys come from BuildPickKey and compare case-insensitively.
    ''' </summary>
    Private Shared ReadOnly _picksByChat As New Dictionary(Of Long, Dictionary(Of String, PickHistoryEntry))(LongComparer.Instance)

    ''' <summary>
    ''' The "U: " and "A: " prefixes let the joined context tell the speakers apart; RememberLine
    ''' ignores chat ids of zero or less.
    ''' </summary>
    Public Shared Sub RememberUserMessage(chatId As Long, text As String, Optional maxEntries As Integer = 10)
        RememberLine(chatId, "U: " & text, maxEntries)
    End Sub

    Public Shared Sub RememberAssistantMessage(chatId As Long, text As String, Optional maxEntries As Integer = 10)
        RememberLine(chatId, "A: " & text, maxEntries)
    End Sub

    ''' <summary>
    ''' Returns "" for a chat with no history; otherwise it returns the stored lines in insertion
    ''' order joined by CRLF, so "U: hi" then "A: hello" come out as two lines.
    ''' </summary>
    Public Shared Function GetConversationContext(chatId As Long) As String
        SyncLock _syncRoot
            If Not _historyByChat.ContainsKey(chatId) Then
                Return ""
            End If

            Return String.Join(vbCrLf, _historyByChat(chatId).ToArray())
        End SyncLock
    End Function

    ''' <summary>
    ''' A Nothing session or a blank id is dropped without error. A stored session with the same id,
    ''' matched case-insensitively, is replaced.
    ''' </summary>
    Public Shared Sub SavePendingPlan(session As SilaPendingPlanSession)
        If session Is Nothing OrElse String.IsNullOrWhiteSpace(session.SessionId) Then
            Return
        End If

        SyncLock _syncRoot
            _pendingById(session.SessionId) = session
        End SyncLock
    End Sub

    ''' <summary>
    ''' This lookup does not consume the plan, which stays stored on success. A chatId of zero or
    ''' less skips the ownership check. A chat mismatch or expiry deletes the stored session, so a
    ''' later call with the same id reports not_found.
    ''' </summary>
    Public Shared Function TryGetPendingPlan(sessionId As String, chatId As Long,
                                             ByRef session As SilaPendingPlanSession,
                                             Optional ByRef failureReason As String = "") As Boolean
        session = Nothing
        failureReason = ""

        Dim normalizedSessionId As String = (If(sessionId, "")).Trim()
        If normalizedSessionId = "" Then
            failureReason = "invalid_session_id"
            Return False
        End If

        ' Because expired entries are purged first, most expired sessions report not_found. The
        ' expiry check further down only catches a session that expires between the purge and the
        ' read.
        CleanupExpired()

        SyncLock _syncRoot
            If Not _pendingById.ContainsKey(normalizedSessionId) Then
                failureReason = "not_found"
                Return False
            End If

            session = _pendingById(normalizedSessionId)
        End SyncLock

        ' A key stored with a Nothing value is reported as not_found.
        If session Is Nothing Then
            failureReason = "not_found"
            Return False
        End If

        If chatId > 0 AndAlso session.ChatId <> chatId Then
            RemovePendingPlan(normalizedSessionId)
            failureReason = "chat_mismatch"
            session = Nothing
            Return False
        End If

        If session.ExpiresAt < Date.Now Then
            RemovePendingPlan(normalizedSessionId)
            failureReason = "expired"
            session = Nothing
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Among this chat's unexpired sessions it returns the one with the greatest CreatedAt. Only a
    ''' strictly later CreatedAt replaces the current pick, so on a tie the first one met in
    ''' enumeration order wins. The chosen session is left in the store.
    ''' </summary>
    Public Shared Function TryGetLatestPendingPlanByChat(chatId As Long,
                                                         ByRef session As SilaPendingPlanSession,
                                                         Optional ByRef failureReason As String = "") As Boolean
        session = Nothing
        failureReason = ""

        If chatId <= 0 Then
            failureReason = "invalid_chat_id"
            Return False
        End If

        CleanupExpired()

        Dim foundSession As SilaPendingPlanSession = Nothing

        SyncLock _syncRoot
            For Each i As KeyValuePair(Of String, SilaPendingPlanSession) In _pendingById
                Dim s As SilaPendingPlanSession = i.Value
                If s Is Nothing Then
                    Continue For
                End If

                If s.ChatId <> chatId Then
                    Continue For
                End If

                If s.ExpiresAt < Date.Now Then
                    Continue For
                End If

                If foundSession Is Nothing Then
                    foundSession = s
                ElseIf s.CreatedAt > foundSession.CreatedAt Then
                    foundSession = s
                End If
            Next
        End SyncLock

        If foundSession Is Nothing Then
            failureReason = "not_found"
            Return False
        End If

        session = foundSession
        Return True
    End Function

    ''' <summary>
    ''' The id is trimmed and matched case-insensitively; an unknown id changes nothing.
    ''' </summary>
    Public Shared Sub RemovePendingPlan(sessionId As String)
        Dim normalizedSessionId As String = (If(sessionId, "")).Trim()
        If normalizedSessionId = "" Then
            Return
        End If

        SyncLock _syncRoot
            _pendingById.Remove(normalizedSessionId)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Deletes every pending session of the chat, expired or not, and returns how many were
    ''' removed. A chat id of zero or less removes nothing and returns 0.
    ''' </summary>
    Public Shared Function RemovePendingPlansByChat(chatId As Long, Optional logContext As SilaAiLogContext = Nothing) As Integer
        If chatId <= 0 Then
            Return 0
        End If

        Dim removedSessions As New List(Of SilaPendingPlanSession)
        Dim removedCount As Integer = 0

        SyncLock _syncRoot
            ' Keys are collected first and removed after the loop, because a Dictionary throws if
            ' it is modified while being enumerated.
            Dim removeKeys As New List(Of String)
            For Each i As KeyValuePair(Of String, SilaPendingPlanSession) In _pendingById
                Dim s As SilaPendingPlanSession = i.Value
                If s Is Nothing Then
                    Continue For
                End If

                If s.ChatId <> chatId Then
                    Continue For
                End If

                removeKeys.Add(i.Key)
                removedSessions.Add(s)
            Next

            For Each k As String In removeKeys
                If _pendingById.Remove(k) Then
                    removedCount += 1
                End If
            Next
        End SyncLock

        If logContext IsNot Nothing Then
            For Each s As SilaPendingPlanSession In removedSessions
                If s Is Nothing Then
                    Continue For
                End If
            Next
        End If

        Return removedCount
    End Function

    ''' <summary>
    ''' The whole check-and-remove runs under one hold of the lock, so only one caller can take a
    ''' given plan. On success the session is removed and returned. Once the key is found, each
    ''' failure path also removes the entry.
    ''' </summary>
    Public Shared Function TryConsumePendingPlan(sessionId As String, chatId As Long,
                                                 ByRef session As SilaPendingPlanSession,
                                                 Optional ByRef failureReason As String = "") As Boolean
        session = Nothing
        failureReason = ""

        Dim normalizedSessionId As String = (If(sessionId, "")).Trim()
        If normalizedSessionId = "" Then
            failureReason = "invalid_session_id"
            Return False
        End If

        CleanupExpired()

        SyncLock _syncRoot
            If Not _pendingById.ContainsKey(normalizedSessionId) Then
                failureReason = "not_found"
                Return False
            End If

            Dim s As SilaPendingPlanSession = _pendingById(normalizedSessionId)
            If s Is Nothing Then
                _pendingById.Remove(normalizedSessionId)
                failureReason = "not_found"
                Return False
            End If

            If chatId > 0 AndAlso s.ChatId <> chatId Then
                _pendingById.Remove(normalizedSessionId)
                failureReason = "chat_mismatch"
                Return False
            End If

            If s.ExpiresAt < Date.Now Then
                _pendingById.Remove(normalizedSessionId)
                failureReason = "expired"
                Return False
            End If

            _pendingById.Remove(normalizedSessionId)
            session = s
        End SyncLock

        Return True
    End Function

    ''' <summary>
    ''' Sets the expiry to now plus ttlMinutes, or 15 minutes when ttlMinutes is zero or less; for
    ''' example, a call with 0 at 10:00 sets 10:15. It neither purges nor checks expiry, so a
    ''' session past its ExpiresAt that is still stored gets a fresh expiry.
    ''' </summary>
    Public Shared Function TouchPendingPlan(sessionId As String, Optional ttlMinutes As Integer = 0) As Boolean
        Dim normalizedSessionId As String = (If(sessionId, "")).Trim()
        If normalizedSessionId = "" Then
            Return False
        End If

        SyncLock _syncRoot
            If Not _pendingById.ContainsKey(normalizedSessionId) Then
                Return False
            End If

            Dim s As SilaPendingPlanSession = _pendingById(normalizedSessionId)
            If s Is Nothing Then
                _pendingById.Remove(normalizedSessionId)
                Return False
            End If

            Dim ttl As Integer = If(ttlMinutes > 0, ttlMinutes, 15)
            s.ExpiresAt = Date.Now.AddMinutes(ttl)
            _pendingById(normalizedSessionId) = s
        End SyncLock

        Return True
    End Function

    ''' <summary>
    ''' Removes entries whose value is Nothing or whose ExpiresAt has passed, and returns the count.
    ''' The three Try lookups call it before reading.
    ''' </summary>
    Public Shared Function CleanupExpired(Optional logContext As SilaAiLogContext = Nothing) As Integer
        Dim removed As Integer = 0
        Dim removedSessions As New List(Of SilaPendingPlanSession)

        SyncLock _syncRoot
            Dim removeKeys As New List(Of String)
            For Each i As KeyValuePair(Of String, SilaPendingPlanSession) In _pendingById
                If i.Value Is Nothing OrElse i.Value.ExpiresAt < Date.Now Then
                    removeKeys.Add(i.Key)
                    If i.Value IsNot Nothing Then
                        removedSessions.Add(i.Value)
                    End If
                End If
            Next

            For Each k As String In removeKeys
                If _pendingById.Remove(k) Then
                    removed += 1
                End If
            Next
        End SyncLock

        If logContext IsNot Nothing Then
            For Each s As SilaPendingPlanSession In removedSessions
                If s Is Nothing Then
                    Continue For
                End If
            Next
        End If

        Return removed
    End Function

    ''' <summary>
    ''' Non-positive chat or entity ids are ignored. The first pick creates an entry with zero hits.
    ''' Every call then adds one hit, overwrites the label (Nothing becomes "") and stamps the
    ''' current time.
    ''' </summary>
    Public Shared Sub RegisterUserPick(chatId As Long, entityType As String, entityId As Integer, label As String)
        If chatId <= 0 OrElse entityId <= 0 Then
            Return
        End If

        Dim key As String = BuildPickKey(entityType, entityId)

        SyncLock _syncRoot
            If Not _picksByChat.ContainsKey(chatId) Then
                _picksByChat(chatId) = New Dictionary(Of String, PickHistoryEntry)(StringComparer.OrdinalIgnoreCase)
            End If

            If Not _picksByChat(chatId).ContainsKey(key) Then
                _picksByChat(chatId)(key) = New PickHistoryEntry() With {.Label = If(label, ""), .Hits = 0, .LastPickedAt = Date.MinValue}
            End If

            _picksByChat(chatId)(key).Hits += 1
            _picksByChat(chatId)(key).Label = If(label, "")
            _picksByChat(chatId)(key).LastPickedAt = Date.Now
        End SyncLock
    End Sub

    ''' <summary>
    ''' The score is 0.05 per hit, plus 0.1 if the last pick was within 7 days, capped at 0.3. For
    ''' example, 3 hits picked yesterday give 0.15 + 0.1 = 0.25, while 5 recent hits give 0.35,
    ''' which is capped to 0.3. Unknown chats and entries score 0.
    ''' </summary>
    Public Shared Function GetPickScore(chatId As Long, entityType As String, entityId As Integer) As Decimal
        If chatId <= 0 OrElse entityId <= 0 Then
            Return 0D
        End If

        Dim key As String = BuildPickKey(entityType, entityId)

        SyncLock _syncRoot
            If Not _picksByChat.ContainsKey(chatId) Then
                Return 0D
            End If

            If Not _picksByChat(chatId).ContainsKey(key) Then
                Return 0D
            End If

            Dim entry As PickHistoryEntry = _picksByChat(chatId)(key)
            If entry Is Nothing Then
                Return 0D
            End If

            Dim recencyBoost As Decimal = 0D
            ' Date.MinValue is only the initial stamp of a new entry, and RegisterUserPick
            ' overwrites it in the same call.
            If entry.LastPickedAt > Date.MinValue Then
                Dim days As Double = (Date.Now - entry.LastPickedAt).TotalDays
                If days <= 7 Then
                    recencyBoost = 0.1D
                End If
            End If

            Dim score As Decimal = (CDec(entry.Hits) * 0.05D) + recencyBoost
            Return Math.Min(0.3D, score)
        End SyncLock
    End Function

    ''' <summary>
    ''' Appends the line, then drops the oldest lines until the count is within Math.Max(2,
    ''' maxEntries). At least the last two lines therefore survive even when maxEntries is 0 or
    ''' negative. With maxEntries 10, an 11th line pushes out the first.
    ''' </summary>
    Private Shared Sub RememberLine(chatId As Long, line As String, maxEntries As Integer)
        If chatId <= 0 Then
            Return
        End If

        SyncLock _syncRoot
            If Not _historyByChat.ContainsKey(chatId) Then
                _historyByChat(chatId) = New List(Of String)()
            End If

            _historyByChat(chatId).Add(If(line, ""))

            While _historyByChat(chatId).Count > Math.Max(2, maxEntries)
                _historyByChat(chatId).RemoveAt(0)
            End While
        End SyncLock
    End Sub

    ''' <summary>
    ''' The type is trimmed and lowercased, so " Item " and "item" share a key; ("Customer", 42)
    ''' gives "customer|42".
    ''' </summary>
    Private Shared Function BuildPickKey(entityType As String, entityId As Integer) As String
        Return (If(entityType, "")).Trim().ToLowerInvariant() & "|" & entityId.ToString()
    End Function

    ''' <summary>
    ''' These are mutable counters, changed in place under _syncRoot by RegisterUserPick and read by
    ''' GetPickScore.
    ''' </summary>
    Private Class PickHistoryEntry
        Public Property Label As String
        Public Property Hits As Integer
        Public Property LastPickedAt As DateTime
    End Class

    ''' <summary>
    ''' Compares Long keys by plain value equality and hashes them with Long.GetHashCode.
    ''' </summary>
    Private NotInheritable Class LongComparer
        Implements IEqualityComparer(Of Long)

        Public Shared ReadOnly Instance As New LongComparer()

        Public Overloads Function Equals(x As Long, y As Long) As Boolean Implements IEqualityComparer(Of Long).Equals
            Return x = y
        End Function

        Public Overloads Function GetHashCode(obj As Long) As Integer Implements IEqualityComparer(Of Long).GetHashCode
            Return obj.GetHashCode()
        End Function
    End Class
End Class
