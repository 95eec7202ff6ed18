Imports System.Collections.Concurrent
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Persists the user's fold/unfold (collapsed/expanded) state for the
''' invoice side panels. The state is kept in a local settings blob and,
''' per connection string + user + book sheet, in the user screen option
''' storage of the database, with a runtime cache in front of it.
''' </summary>
Public NotInheritable Class VelratoInvoiceSidePanelPreferences
    ' Public so the invoice screens can tell fold options apart from other
    ' screen options sharing the same storage.
    Public Const FoldScreenKey As String = "FrmFatora"
    ''' <summary>
    ''' The database option key is this prefix plus the sheet number in invariant form, so sheet
    ''' 12 is stored as "SideFold.12". The warm-up parses the same suffix back, so both sides
    ''' must change together.
    ''' </summary>
    Private Const FoldOptionPrefix As String = "SideFold."

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds the local-settings key for a (connection, user, sheet) tuple.
    ''' </summary>
    Public Shared Function CreateKey(connectionString As String, userID As Long, sheet As Long) As String
        ' Key building is delegated to the expense panel preferences, so both panels build
        ' their keys the same way.
        Return SilaInvoiceExpensePanelPreferences.CreateKey(connectionString, userID, sheet)
    End Function

    ''' <summary>
    ''' The local-settings key for a panel's tip state of a connection and
    ''' user. The prefix keeps it apart from the fold-state entries in the
    ''' local store.
    ''' </summary>
    Public Shared Function CreateTipKey(connectionString As String, userID As Long) As String
        ' The sheet is fixed at 0, so one tip state covers every sheet of a connection and
        ' user.
        Return "tip|" & CreateKey(connectionString, userID, 0)
    End Function

    ''' <summary>
    ''' Reads the saved fold flag for <paramref name="key"/>. A key that
    ''' was never stored yet reads as <c>False</c> (expanded).
    ''' </summary>
    Public Shared Function Read(key As String) As Boolean
        ' A blank key reads as expanded without touching the settings.
        If String.IsNullOrWhiteSpace(key) Then Return False
        Dim folded As Boolean
        ' The whole blob is parsed on every call. A stored False and a missing key both read
        ' as False.
        Return Deserialize(My.Settings.InvoiceSidePanelFolded).TryGetValue(key, folded) AndAlso folded
    End Function

    ''' <summary>
    ''' Variant of <see cref="Read"/> that additionally reports whether a
    ''' value was actually stored under <paramref name="key"/>.
    ''' </summary>
    Public Shared Function TryRead(key As String, ByRef folded As Boolean) As Boolean
        ' Reset first so every failure path leaves the flag False.
        folded = False
        If String.IsNullOrWhiteSpace(key) Then Return False
        ' Returns True for a stored False too, which tells an explicit expanded state apart
        ' from one never stored.
        Return Deserialize(My.Settings.InvoiceSidePanelFolded).TryGetValue(key, folded)
    End Function

    ''' <summary>
    ''' Writes the fold flag for <paramref name="key"/> as one
    ''' read-modify update of the settings.
    ''' </summary>
    Public Shared Sub Write(key As String, folded As Boolean)
        ' Unlike Read, which answers False for a blank key, a write with a blank key is
        ' refused.
        If String.IsNullOrWhiteSpace(key) Then
            Throw New ArgumentException("A side panel preference key is required.", NameOf(key))
        End If

        SilaSettingsStore.UpdateSettings(Sub()
                                             ' The blob is read inside the update and the whole
                                             ' dictionary is serialized back, so entries for
                                             ' other keys are kept.
                                             Dim values = Deserialize(My.Settings.InvoiceSidePanelFolded)
                                             values(key) = folded
                                             My.Settings.InvoiceSidePanelFolded = Serialize(values)
                                         End Sub)
    End Sub

    ''' <summary>
    ''' Lenient parse. Blank input, a JSON null or malformed JSON yields an empty dictionary.
    ''' Entries with blank names or non-boolean values are dropped, so {"a":true,"b":"x"} gives
    ''' only a=True. Keys compare case-sensitively.
    ''' </summary>
    Public Shared Function Deserialize(json As String) As Dictionary(Of String, Boolean)
        Dim values As New Dictionary(Of String, Boolean)(StringComparer.Ordinal)
        If String.IsNullOrWhiteSpace(json) Then Return values

        Try
            Dim root = JsonConvert.DeserializeObject(Of JObject)(json)
            If root Is Nothing Then Return values

            For Each item In root.Properties()
                If Not String.IsNullOrWhiteSpace(item.Name) AndAlso item.Value.Type = JTokenType.Boolean Then
                    values(item.Name) = CBool(item.Value)
                End If
            Next
        Catch ex As JsonException
        End Try

        Return values
    End Function

    ''' <summary>
    ''' Keys are sorted ordinally so equal content always gives the same string, e.g.
    ''' {"b":false,"a":true} becomes {"a":true,"b":false}. Blank keys are dropped, and Nothing
    ''' becomes "{}".
    ''' </summary>
    Public Shared Function Serialize(values As IDictionary(Of String, Boolean)) As String
        Dim sorted As New SortedDictionary(Of String, Boolean)(StringComparer.Ordinal)
        If values IsNot Nothing Then
            For Each item In values
                If Not String.IsNullOrWhiteSpace(item.Key) Then sorted(item.Key) = item.Value
            Next
        End If

        Return JsonConvert.SerializeObject(sorted, Formatting.None)
    End Function

#Region "Database-backed preferences"

    ' Runtime cache of the database-stored fold state keyed by
    ' connection string + user + sheet. It is filled by the warm-up and by
    ' every write.
    Private Shared ReadOnly DbValues As New ConcurrentDictionary(Of String, Boolean)(StringComparer.Ordinal)

    ' Serializes the background saves so they reach the database in order.
    Private Shared ReadOnly SaveLock As New Object()

    ' One warm-up per connection string + user per process life.
    Private Shared ReadOnly DbWarmed As New ConcurrentDictionary(Of String, Boolean)(StringComparer.Ordinal)

    Private Shared Function DbKey(connectionString As String, userNo As Long, sheet As Long) As String
        ' For example "cs|7|12" for user 7 and sheet 12.
        Return connectionString & "|" & userNo.ToString(CultureInfo.InvariantCulture) & "|" &
               sheet.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Prefetches the database-stored fold state for a connection string
    ''' and user, once per process. The load runs on a pool thread and the
    ''' flag is cleared on error so a transient failure retries on the next
    ''' call.
    ''' </summary>
    Public Shared Sub WarmFromDatabase(connectionString As String, userNo As Long)
        If String.IsNullOrWhiteSpace(connectionString) Then Return
        ' The warm key has no sheet, because one load brings in every sheet of the user.
        Dim warmKey = connectionString & "|" & userNo.ToString(CultureInfo.InvariantCulture)
        ' Only the first caller starts a load. The flag is set before the load finishes, so
        ' reads in the meantime fall back to the local blob.
        If DbWarmed.TryAdd(warmKey, True) Then
            Threading.Tasks.Task.Run(Sub()
                                         Try
                                             Dim options = VelratoUserScreenOptionService.Load(connectionString, userNo, FoldScreenKey)
                                             ' A Nothing result keeps the flag, so no retry
                                             ' follows for this connection and user.
                                             If options Is Nothing Then Return
                                             For Each [option] In options
                                                 Dim sheet As Long
                                                 ' Option keys without the prefix or without an
                                                 ' integer suffix are skipped, e.g. "SideFold.abc".
                                                 If [option].Key.StartsWith(FoldOptionPrefix, StringComparison.Ordinal) AndAlso
                                                    Long.TryParse([option].Key.Substring(FoldOptionPrefix.Length),
                                                                  NumberStyles.Integer, CultureInfo.InvariantCulture, sheet) Then
                                                     ' TryAdd keeps a value that WriteFold cached while
                                                     ' the load was running, instead of replacing it with
                                                     ' the older database value. Only "1" reads as
                                                     ' folded.
                                                     DbValues.TryAdd(DbKey(connectionString, userNo, sheet), [option].Value = "1")
                                                 End If
                                             Next
                                         Catch
                                             ' Clearing the flag lets the next read start a new
                                             ' load. Entries already added stay cached.
                                             DbWarmed.TryRemove(warmKey, Nothing)
                                         End Try
                                     End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Reads the database-stored fold state for a user + book sheet from
    ''' the runtime cache. When it is not cached yet the warm-up is started
    ''' and the local blob answers instead.
    ''' </summary>
    Public Shared Function ReadFold(connectionString As String, userNo As Long, sheet As Long, localKey As String) As Boolean
        Dim folded As Boolean
        If DbValues.TryGetValue(DbKey(connectionString, userNo, sheet), folded) Then Return folded
        ' The load is asynchronous, so its result can only answer a later call. This call is
        ' answered from the local blob.
        WarmFromDatabase(connectionString, userNo)
        Return Read(localKey)
    End Function

    ''' <summary>
    ''' Variant of <see cref="ReadFold"/> that additionally reports whether
    ''' a value was actually found for the sheet.
    ''' </summary>
    Public Shared Function TryReadFold(connectionString As String, userNo As Long, sheet As Long,
                                       localKey As String, ByRef folded As Boolean) As Boolean
        ' Same order as ReadFold: the cache first, then the warm-up plus the local blob.
        If DbValues.TryGetValue(DbKey(connectionString, userNo, sheet), folded) Then Return True
        WarmFromDatabase(connectionString, userNo)
        Return TryRead(localKey, folded)
    End Function

    ''' <summary>
    ''' Writes the fold state for a user + book sheet: refreshes the
    ''' runtime cache, persists to the database in the background, then
    ''' updates the local blob.
    ''' </summary>
    Public Shared Sub WriteFold(connectionString As String, userNo As Long, sheet As Long, localKey As String, folded As Boolean)
        ' The cache is updated synchronously first, so a read right after this sees the new
        ' value before the database save completes.
        Dim cacheKey = DbKey(connectionString, userNo, sheet)
        DbValues(cacheKey) = folded

        ' The save runs on a pool thread and its errors are dropped. The cache and the local
        ' blob still hold the value.
        Threading.Tasks.Task.Run(Sub()
                                     Try
                                         SyncLock SaveLock
                                             ' The latest cached value is saved, so the last save to run
                                             ' always writes the newest state.
                                             Dim current As Boolean
                                             If Not DbValues.TryGetValue(cacheKey, current) Then current = folded
                                             VelratoUserScreenOptionService.Save(connectionString, userNo, FoldScreenKey,
                                                                              FoldOptionPrefix & sheet.ToString(CultureInfo.InvariantCulture),
                                                                              If(current, "1", "0"))
                                         End SyncLock
                                     Catch
                                         ' Ignore database failures.
                                     End Try
                                 End Sub)

        ' Write throws for a blank localKey. By then the cache and the background save have
        ' already taken the new value.
        Write(localKey, folded)
    End Sub

    ''' <summary>
    ''' Tests hook: forgets every database-stored entry and warm-up flag so
    ''' a subsequent read has to start fresh.
    ''' </summary>
    Friend Shared Sub ResetDatabaseCacheForTests()
        DbValues.Clear()
        DbWarmed.Clear()
    End Sub

#End Region

End Class

''' <summary>
''' Persists the invoice window's size choice in user settings as one
''' small JSON document: "pos" and "other" carry a width, a height and the
''' maximized flag, and "posBooks" lists the keys of the books whose
''' stored choice is the POS size.
''' </summary>
Friend NotInheritable Class VelratoInvoiceWindowPreferences

    Private Const SlotPos As String = "pos"
    Private Const SlotOther As String = "other"
    Private Const BooksName As String = "posBooks"
    ''' <summary>
    ''' TryRead rejects any stored side outside 300 to 30000, e.g. w = 200 gives no choice.
    ''' </summary>
    Private Const MinSide As Integer = 300
    Private Const MaxSide As Integer = 30000

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Parses the whole preference document; nothing when it is not valid
    ''' JSON or not an object.
    ''' </summary>
    Private Shared Function Parse(json As String) As JObject
        If String.IsNullOrWhiteSpace(json) Then Return Nothing
        Try
            ' Returns Nothing for malformed JSON or a non-object root such as an array.
            Return TryCast(JsonConvert.DeserializeObject(Of JToken)(json), JObject)
        Catch ex As JsonException
            Return Nothing
        End Try
    End Function

    Private Shared Function SlotName(pos As Boolean) As String
        If pos Then Return SlotPos
        Return SlotOther
    End Function

    ''' <summary>
    ''' Reads the stored size slot for pos or the other shell.
    ''' </summary>
    Friend Shared Function TryRead(json As String, pos As Boolean, ByRef choice As SilaInvoiceWindowChoice) As Boolean
        choice = Nothing
        Dim root = Parse(json)
        If root Is Nothing Then Return False
        Dim sub_ = TryCast(root(SlotName(pos)), JObject)
        If sub_ Is Nothing Then Return False
        Try
            Dim w = sub_.Value(Of Integer?)("w")
            Dim h = sub_.Value(Of Integer?)("h")
            If Not w.HasValue OrElse Not h.HasValue Then Return False
            If w.Value < MinSide OrElse h.Value < MinSide OrElse
               w.Value > MaxSide OrElse h.Value > MaxSide Then Return False
            choice.Width = w.Value
            choice.Height = h.Value
            ' A missing "max" counts as not maximized.
            choice.Maximized = sub_.Value(Of Boolean?)("max").GetValueOrDefault()
            Return True
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is JsonException
            ' A failed conversion of "max" comes after Width and Height are set, so the partly
            ' filled choice is cleared.
            choice = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The document with the given slot replaced by <paramref name="choice"/>.
    ''' </summary>
    Friend Shared Function WithChoice(json As String, pos As Boolean, choice As SilaInvoiceWindowChoice) As String
        ' An unreadable document is replaced by a new object. Otherwise the other slot and
        ' "posBooks" are kept. Sizes are not checked here; TryRead applies the limits later.
        Dim root = If(Parse(json), New JObject())
        root(SlotName(pos)) = New JObject(
            New JProperty("w", choice.Width),
            New JProperty("h", choice.Height),
            New JProperty("max", choice.Maximized))
        Return root.ToString(Formatting.None)
    End Function

    ''' <summary>
    ''' Whether <paramref name="bookKey"/> holds the stored POS choice.
    ''' </summary>
    Friend Shared Function IsPosBook(json As String, bookKey As String) As Boolean
        If String.IsNullOrEmpty(bookKey) Then Return False
        ' A missing document or a "posBooks" that is not an array means not a POS book.
        Dim books = TryCast(Parse(json)?(BooksName), JArray)
        If books Is Nothing Then Return False
        For Each entry In books
            If entry.Type = JTokenType.String AndAlso String.Equals(entry.ToString(), bookKey, StringComparison.Ordinal) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The document with <paramref name="bookKey"/> listed as a POS book
    ''' (<paramref name="pos"/>) or removed from the list. When the stored
    ''' choice already is <paramref name="pos"/> the document is returned
    ''' unchanged.
    ''' </summary>
    Friend Shared Function WithBook(json As String, bookKey As String, pos As Boolean) As String
        ' When the book already has the wanted state, the input is returned as given, even if
        ' it is unreadable or Nothing.
        If String.IsNullOrEmpty(bookKey) OrElse IsPosBook(json, bookKey) = pos Then Return json
        Dim root = If(Parse(json), New JObject())
        Dim books = TryCast(root(BooksName), JArray)
        ' A "posBooks" that is not an array is replaced by an empty one.
        If books Is Nothing Then books = New JArray()
        ' Walks backwards so RemoveAt does not skip entries. Every duplicate of the key is
        ' removed.
        For index = books.Count - 1 To 0 Step -1
            If books(index).Type = JTokenType.String AndAlso String.Equals(books(index).ToString(), bookKey, StringComparison.Ordinal) Then
                books.RemoveAt(index)
            End If
        Next
        ' After the removal the key is listed exactly once.
        If pos Then books.Add(New JValue(bookKey))
        root(BooksName) = books
        Return root.ToString(Formatting.None)
    End Function

    ''' <summary>
    ''' Resolves the startup bounds from the design size and the stored
    ''' size, clamped to the work area; <paramref name="maximized"/>
    ''' carries the stored flag.
    ''' </summary>
    Friend Shared Function Resolve(design As System.Drawing.Size, work As System.Drawing.Rectangle,
                                   saved As Boolean, choice As SilaInvoiceWindowChoice,
                                   ByRef maximized As Boolean) As System.Drawing.Rectangle
        ' The stored maximized flag counts only when a stored size is used.
        maximized = saved AndAlso choice.Maximized
        If saved Then
            Return VelratoFormPlacement.ClampedBounds(New System.Drawing.Size(choice.Width, choice.Height), design, work)
        End If
        Return VelratoFormPlacement.NormalBounds(design, work)
    End Function

    ''' <summary>
    ''' Reads the whole preference document from the current user
    ''' settings.
    ''' </summary>
    Friend Shared Function ReadStored() As String
        Return My.Settings.InvoiceWindowBounds
    End Function

    ''' <summary>
    ''' Replaces the preference document in one settings update.
    ''' </summary>
    Friend Shared Sub WriteStored(json As String)
        SilaSettingsStore.UpdateSettings(Sub() My.Settings.InvoiceWindowBounds = json)
    End Sub

    ''' <summary>
    ''' Read-modify-write of the stored preference document in one
    ''' settings update.
    ''' </summary>
    Friend Shared Sub UpdateStored(transform As System.Func(Of String, String))
        ' The transform receives the current stored document, which may be empty or Nothing.
        SilaSettingsStore.UpdateSettings(Sub() My.Settings.InvoiceWindowBounds = transform(My.Settings.InvoiceWindowBounds))
    End Sub

End Class
