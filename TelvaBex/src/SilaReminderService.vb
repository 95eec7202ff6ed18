' Keeps per-user reminders in TblReminder and moves them through their states. SyncFromSources
' turns each document's ReminderDate into reminder rows. LoadDue and SecondsUntilNext drive
' polling, and Claim hands a due row to a single caller. Snooze, MarkRead, Dismiss and
' ReadOperationTarget act on an item the user is looking at. Items are built by LoadItems and
' ToItem, which stamp each one with a context key and a hash token of its identifying fields; the
' actions reload the row for the current user and compare that token first, so an item that was
' changed or re-raised after it was shown is ignored. Calls that touch the database open and close
' their own connection.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Personal reminders kept in TblReminder (State 0 new, 1 delivered, 2 done, 3 snoozed until
''' SnoozeUntil; RecipientReadAt and RecipientDoneAt record the recipient's own acts): raised from
''' the documents' ReminderDate, delivered to one computer of the recipient, opened, snoozed and done.
''' A reminder is only acted on in the company and by the user it was read for (its ContextKey),
''' and only while it still is the occurrence that was shown (its OccurrenceToken).
''' </summary>
Public NotInheritable Class SilaReminderService
    ''' <summary>
    ''' Every item query selects these columns, and ToItem reads them by name. RecipientReadAt is
    ''' left out because that column may be missing; LoadItems reads it with a separate query.
    ''' </summary>
    Private Const ItemColumns As String = "ReminderID,SourceKind,SourceSheetID,SourceID,TargetUserNo,EventAt,FireAt,Title,AlertText,ActionType,State,SourceStamp,SnoozeUntil"

    ''' <summary>Documents whose ReminderDate raises a reminder: table, id column, sheet column, kind, action.</summary>
    Private Shared ReadOnly Sources As String()() = {
        New String() {"TblFatora", "FatoraID", "DocumentType", "DocumentInvoice", "invoice"},
        New String() {"TblEsal", "EsalID", "DocumentType", "DocumentReceipt", "receipt"},
        New String() {"TblQaidNo", "QaidID", "DocumentType", "DocumentJournal", "journal"},
        New String() {"TblGarmetraAmal", "GarmetraAmalID", "", "DocumentWorkOrder", "workorder"}}

    ''' <summary>
    ''' Only shared members exist, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' COL_LENGTH is NULL for a missing column, so this is 1 only when both SnoozeUntil and
    ''' RecipientDoneAt exist. The transaction lets a caller run the check inside its own
    ''' transaction.
    ''' </summary>
    Public Shared Function SchemaReady(connection As SqlConnection, Optional transaction As SqlTransaction = Nothing) As Boolean
        Return Flag(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblReminder',N'SnoozeUntil') IS NOT NULL AND COL_LENGTH(N'dbo.TblReminder',N'RecipientDoneAt') IS NOT NULL THEN 1 ELSE 0 END")
    End Function

    ''' <summary>Whether the recipient's own read mark can be kept.</summary>
    Public Shared Function PersonalStateReady(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        ' The read mark needs the whole reminder schema plus RecipientReadAt; either check failing
        ' gives False, and MarkRead and MarkReadForSource then do nothing.
        Return SchemaReady(connection, transaction) AndAlso
               Flag(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblReminder',N'RecipientReadAt') IS NOT NULL THEN 1 ELSE 0 END")
    End Function

    ''' <summary>The company's reminder settings (TblProgSetting, company row).</summary>
    Public Shared Function LoadSettings(connectionString As String) As VelratoReminderSettingsSnapshot
        ' When the schema or the company row is missing, the snapshot is returned with its own
        ' default values.
        Dim settings As New VelratoReminderSettingsSnapshot()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            settings.SchemaReady = SchemaReady(connection)
            If Not settings.SchemaReady Then Return settings
            ' The company row is the one with ProgGroupNo 0 or NULL; if several match, the lowest
            ' IDNumber wins.
            Dim row = ReadTable(connection, Nothing, "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber").Rows.Cast(Of DataRow)().FirstOrDefault()
            If row Is Nothing Then Return settings
            ' Each column is read only if it exists and is not NULL. A negative lead is raised to
            ' 0, and the flags count as on for any non-zero value.
            If Has(row, "ReminderDefaultLeadMinutes") Then settings.DefaultLeadMinutes = Math.Max(0, Convert.ToInt32(row("ReminderDefaultLeadMinutes"), CultureInfo.InvariantCulture))
            If Has(row, "CalendarReminders") Then settings.CalendarReminders = Convert.ToDecimal(row("CalendarReminders"), CultureInfo.InvariantCulture) <> 0D
            If Has(row, "ReminderSound") Then settings.Sound = Convert.ToDecimal(row("ReminderSound"), CultureInfo.InvariantCulture) <> 0D
            If Has(row, "ReminderNotifyAllUsers") Then settings.NotifyAllUsers = Convert.ToDecimal(row("ReminderNotifyAllUsers"), CultureInfo.InvariantCulture) <> 0D
        End Using
        Return settings
    End Function

    ''' <summary>
    ''' Raises a reminder for every document whose ReminderDate the recipient has not been reminded of
    ''' yet: its saver, or every user when the company says so. Returns how many were raised.
    ''' </summary>
    Public Shared Function SyncFromSources(connectionString As String, userNo As Long, settings As VelratoReminderSettingsSnapshot) As Integer
        ' Passing Nothing loads the settings here, so each call then rereads the company row.
        If settings Is Nothing Then settings = LoadSettings(connectionString)
        If Not settings.SchemaReady OrElse Not settings.CalendarReminders Then Return 0
        Dim created = 0
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' The table and column names joined into the SQL below come from the Sources array,
            ' while the per-call values go in as parameters.
            For Each source In Sources
                Dim table = source(0), idColumn = source(1), sheetColumn = source(2)
                ' A table without a ReminderDate column is skipped instead of failing the whole
                ' sync.
                If Not Flag(connection, Nothing, "SELECT CASE WHEN COL_LENGTH(N'dbo." & table & "',N'ReminderDate') IS NOT NULL THEN 1 ELSE 0 END") Then Continue For
                Dim hasDel = Flag(connection, Nothing, "SELECT CASE WHEN COL_LENGTH(N'dbo." & table & "',N'Del') IS NOT NULL THEN 1 ELSE 0 END")
                ' Without a saver the document has no recipient of its own.
                If Not settings.NotifyAllUsers AndAlso Not Flag(connection, Nothing, "SELECT CASE WHEN COL_LENGTH(N'dbo." & table & "',N'SaveUser') IS NOT NULL THEN 1 ELSE 0 END") Then Continue For
                ' The cross join gives one row per document and recipient: every TblUser row, or
                ' just the calling user when reminders go only to the saver.
                Dim recipients = If(settings.NotifyAllUsers, "(SELECT UserNo FROM dbo.TblUser)", "(SELECT @user UserNo)")
                ' EventAt is the ReminderDate, and FireAt is that minus the lead. With a lead of
                ' 30, a ReminderDate at midnight fires at 23:30 the day before. SourceStamp is the
                ' date as yyyy-mm-dd (style 23). Only dates from today on are raised. The NOT
                ' EXISTS check matches kind, document id, recipient and stamp, so moving a
                ' document's ReminderDate raises a fresh reminder and leaves the earlier one in
                ' place. A document with no sheet column gets SourceSheetID 0.
                Dim sql = "INSERT dbo.TblReminder(SourceKind,SourceSheetID,SourceID,TargetUserNo,EventAt,LeadMinutes,FireAt,Title,AlertText,ActionType,State,SourceStamp,SaveUser,SaveDate,SaveTime,Del) " &
                          "SELECT @kind," & If(sheetColumn = "", "0", "d." & sheetColumn) & ",d." & idColumn & ",u.UserNo,CONVERT(datetime,d.ReminderDate),@lead," &
                          "DATEADD(minute,-@lead,CONVERT(datetime,d.ReminderDate)),@title,N'',@action,0,CONVERT(nvarchar(10),d.ReminderDate,23),@user,CONVERT(date,GETDATE()),CONVERT(time(0),GETDATE()),0 " &
                          "FROM dbo." & table & " d CROSS JOIN " & recipients & " u " &
                          "WHERE d.ReminderDate IS NOT NULL AND d.ReminderDate>=CONVERT(date,GETDATE()) " & If(hasDel, "AND ISNULL(d.Del,0)<>1 ", "") &
                          If(settings.NotifyAllUsers, "", "AND ISNULL(d.SaveUser,0)=@user ") &
                          "AND NOT EXISTS(SELECT 1 FROM dbo.TblReminder r WHERE r.SourceKind=@kind AND r.SourceID=d." & idColumn & " AND r.TargetUserNo=u.UserNo " &
                          "AND r.SourceStamp=CONVERT(nvarchar(10),d.ReminderDate,23) AND r.Del=0)"
                Using command As New SqlCommand(sql, connection)
                    command.Parameters.Add("@kind", SqlDbType.NVarChar, 40).Value = source(3)
                    command.Parameters.Add("@action", SqlDbType.NVarChar, 40).Value = source(4)
                    command.Parameters.Add("@lead", SqlDbType.Int).Value = settings.DefaultLeadMinutes
                    command.Parameters.Add("@title", SqlDbType.NVarChar, 200).Value = "تذكير مستند"
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                    ' ExecuteNonQuery returns the inserted row count, so the total is the number
                    ' of reminders raised across all tables.
                    created += command.ExecuteNonQuery()
                End Using
            Next
        End Using
        Return created
    End Function

    ''' <summary>
    ''' Maps an action back to its document kind, trimmed and ignoring case. For example, " Invoice"
    ''' gives DocumentInvoice, while Nothing or an unknown action gives an empty string.
    ''' </summary>
    Public Shared Function KindForAction(actionType As String) As String
        Dim action = If(actionType, String.Empty).Trim()
        Dim source = Sources.FirstOrDefault(Function(item) String.Equals(item(4), action, StringComparison.OrdinalIgnoreCase))
        Return If(source Is Nothing, String.Empty, source(3))
    End Function

    ''' <summary>Reminders of the user due within the given seconds (new, or snoozed past their time).</summary>
    Public Shared Function LoadDue(connectionString As String, userNo As Long, withinSeconds As Integer) As List(Of VelratoReminderItem)
        ' The window is measured on the server clock. New rows are due by FireAt and snoozed rows
        ' by SnoozeUntil. Delivered (1) and done (2) rows never come back here.
        Return LoadItems(connectionString, "SELECT " & ItemColumns & " FROM dbo.TblReminder WHERE Del=0 AND TargetUserNo=@user AND " &
                         "((State=0 AND FireAt<=DATEADD(second,@within,GETDATE())) OR (State=3 AND SnoozeUntil<=DATEADD(second,@within,GETDATE()))) ORDER BY FireAt,ReminderID",
                         userNo, "@within", withinSeconds)
    End Function

    ''' <summary>
    ''' Only the date part of the limit counts, so everything firing on that day is included. At
    ''' most 300 rows are returned, and done reminders are left out.
    ''' </summary>
    Public Shared Function LoadPendingForCenter(connectionString As String, userNo As Long, dueLimit As Date) As List(Of VelratoReminderItem)
        Return LoadItems(connectionString, "SELECT TOP(300) " & ItemColumns & " FROM dbo.TblReminder WHERE Del=0 AND TargetUserNo=@user AND State IN(0,1,3) AND " &
                         "CONVERT(date,FireAt)<=@limit ORDER BY FireAt,ReminderID", userNo, "@limit", dueLimit.Date)
    End Function

    ''' <summary>Seconds until the user's next reminder falls due; 300 when none is waiting.</summary>
    Public Shared Function SecondsUntilNext(connectionString As String, userNo As Long) As Integer
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' For a snoozed row the snooze end replaces FireAt. MIN ignores NULL differences, and
            ' the query yields NULL when no row is waiting.
            Using command As New SqlCommand("SELECT MIN(DATEDIFF(second,GETDATE(),CASE WHEN State=3 THEN SnoozeUntil ELSE FireAt END)) FROM dbo.TblReminder " &
                                            "WHERE Del=0 AND TargetUserNo=@user AND State IN(0,3)", connection)
                command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                Dim value = command.ExecuteScalar()
                If value Is Nothing OrElse IsDBNull(value) Then Return 300
                ' The wait is kept between 5 and 300 seconds: an overdue row (negative seconds)
                ' gives 5, and one due in 900 seconds gives 300.
                Return Math.Min(300, Math.Max(5, Convert.ToInt32(value, CultureInfo.InvariantCulture)))
            End Using
        End Using
    End Function

    ''' <summary>Takes a due reminder for this computer; only one computer of the user wins it.</summary>
    Public Shared Function Claim(connectionString As String, item As VelratoReminderItem, computer As String) As Boolean
        ' The UPDATE succeeds only while the row is still new, or snoozed and already due. Once
        ' one caller sets State 1, any other caller's UPDATE matches no row and gets False. The
        ' recipient is checked against the current user, not against the item's own TargetUserNo.
        If item Is Nothing OrElse item.ReminderID <= 0 Then Return False
        Return Execute(connectionString, "UPDATE dbo.TblReminder SET State=1 WHERE ReminderID=@id AND TargetUserNo=@user AND Del=0 AND " &
                       "(State=0 OR (State=3 AND SnoozeUntil<=GETDATE()))", item.ReminderID) = 1
    End Function

    Public Shared Function ReadPersonalItem(connectionString As String, reminderID As Long) As VelratoReminderItem
        ' Checks against the current user. Deleted rows, other users' rows, and a missing schema
        ' all end in the exception.
        Dim items = LoadItems(connectionString, "SELECT " & ItemColumns & " FROM dbo.TblReminder WHERE ReminderID=@id AND TargetUserNo=@user AND Del=0",
                              CurrentUser(), "@id", reminderID)
        If items.Count = 0 Then Throw New UnauthorizedAccessException("التذكير غير متاح للمستخدم الحالي.")
        Return items(0)
    End Function

    ''' <summary>
    ''' Same lookup as ReadPersonalItem but for a given user. It gives False instead of throwing,
    ''' including when the schema is missing.
    ''' </summary>
    Public Shared Function CanReadPersonal(connectionString As String, reminderID As Long, userNo As Long) As Boolean
        Return LoadItems(connectionString, "SELECT " & ItemColumns & " FROM dbo.TblReminder WHERE ReminderID=@id AND TargetUserNo=@user AND Del=0",
                         userNo, "@id", reminderID).Count = 1
    End Function

    ''' <summary>The company database and user a reminder was read in must still be the current ones.</summary>
    Public Shared Function IsCurrentContext(connectionString As String, contextKey As String) As Boolean
        ' A null or empty key never matches. Otherwise the key rebuilt from the connection string
        ' and current user must match exactly, so switching company database, server or user makes
        ' earlier items stale.
        Return Not String.IsNullOrEmpty(contextKey) AndAlso String.Equals(ContextKeyOf(connectionString, CurrentUser()), contextKey, StringComparison.Ordinal)
    End Function

    Public Shared Sub Snooze(connectionString As String, item As VelratoReminderItem, minutes As Integer)
        ' A stale item is ignored silently. Done rows (State 2) are never snoozed, and the minutes
        ' are raised to at least 1.
        If Not IsStillShown(connectionString, item) Then Return
        Execute(connectionString, "UPDATE dbo.TblReminder SET State=3,SnoozeUntil=DATEADD(minute,@minutes,GETDATE()) WHERE ReminderID=@id AND TargetUserNo=@user AND Del=0 AND State<>2",
                item.ReminderID, "@minutes", Math.Max(1, minutes))
    End Sub

    Public Shared Function MarkRead(connectionString As String, item As VelratoReminderItem) As Boolean
        ' Both checks open their own connections before the update runs on a third one.
        If Not IsStillShown(connectionString, item) Then Return False
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            If Not PersonalStateReady(connection, Nothing) Then Return False
        End Using
        ' COALESCE keeps the first read time. A row already read still counts as updated, so this
        ' gives True again.
        Return Execute(connectionString, "UPDATE dbo.TblReminder SET RecipientReadAt=COALESCE(RecipientReadAt,SYSUTCDATETIME()) WHERE ReminderID=@id AND TargetUserNo=@user AND Del=0", item.ReminderID) = 1
    End Function

    ''' <summary>
    ''' Marks every reminder of the current user for that document as read, whatever occurrence it
    ''' is. No token check is made here, and it does nothing when the read column is missing.
    ''' </summary>
    Public Shared Sub MarkReadForSource(connectionString As String, kind As String, sheetID As Long, sourceID As Long)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            If Not PersonalStateReady(connection, Nothing) Then Return
            Using command As New SqlCommand("UPDATE dbo.TblReminder SET RecipientReadAt=COALESCE(RecipientReadAt,SYSUTCDATETIME()) " &
                                            "WHERE SourceKind=@kind AND SourceSheetID=@sheet AND SourceID=@source AND TargetUserNo=@user AND Del=0", connection)
                command.Parameters.Add("@kind", SqlDbType.NVarChar, 40).Value = If(kind, String.Empty)
                command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetID
                command.Parameters.Add("@source", SqlDbType.BigInt).Value = sourceID
                command.Parameters.Add("@user", SqlDbType.BigInt).Value = CurrentUser()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The recipient marks the reminder done; the document itself is not touched.</summary>
    Public Shared Function Dismiss(connectionString As String, item As VelratoReminderItem) As Boolean
        If Not IsStillShown(connectionString, item) Then Return False
        ' No State filter applies, so dismissing an already done reminder still returns True and
        ' keeps the first done time.
        Return Execute(connectionString, "UPDATE dbo.TblReminder SET State=2,RecipientDoneAt=COALESCE(RecipientDoneAt,SYSUTCDATETIME()) WHERE ReminderID=@id AND TargetUserNo=@user AND Del=0", item.ReminderID) = 1
    End Function

    ''' <summary>The operation booking a reminder points at, read under the user's schedule right.</summary>
    Public Shared Function ReadOperationTarget(connectionString As String, item As VelratoReminderItem) As DataTable
        ' Refuses an item whose row changed since it was shown.
        If Not IsStillShown(connectionString, item) Then Throw New UnauthorizedAccessException("تغير التذكير؛ أعد فتحه من المركز.")
        ' Only the schedule for the event's day is read, so a booking moved to another day is not
        ' found and raises the second exception.
        Dim day = item.EventAt.Date
        Dim table = OperationScheduleService.ReadRange(connectionString, day, day, CurrentUser())
        Dim rows = table.Rows.Cast(Of DataRow)().Where(Function(row) Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture) = item.SourceID).ToList()
        If rows.Count <> 1 Then Throw New InvalidOperationException("لم يعد الحجز موجودًا في موعده.")
        ' Clone copies only the table's structure, so the result has the same columns and exactly
        ' the one matching row.
        Dim target = table.Clone()
        target.ImportRow(rows(0))
        Return target
    End Function

#Region "Helpers"

    ''' <summary>
    ''' Reloads the row for the current user and recomputes its token. Any change to id, kind,
    ''' sheet, source, EventAt, FireAt or stamp then fails the match. State and SnoozeUntil are not
    ''' part of the token, so snoozing does not make an item stale. An item carrying an empty token
    ''' is checked only for still existing.
    ''' </summary>
    Private Shared Function IsStillShown(connectionString As String, item As VelratoReminderItem) As Boolean
        If item Is Nothing OrElse item.ReminderID <= 0 Then Return False
        Dim current = LoadItems(connectionString, "SELECT " & ItemColumns & " FROM dbo.TblReminder WHERE ReminderID=@id AND TargetUserNo=@user AND Del=0", CurrentUser(), "@id", item.ReminderID)
        Return current.Count = 1 AndAlso (item.OccurrenceToken = String.Empty OrElse current(0).OccurrenceToken = item.OccurrenceToken)
    End Function

    Private Shared Function LoadItems(connectionString As String, sql As String, userNo As Long, name As String, value As Object) As List(Of VelratoReminderItem)
        Dim result As New List(Of VelratoReminderItem)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' A missing schema gives an empty list rather than an error, and every reader of items
            ' relies on that.
            If Not SchemaReady(connection) Then Return result
            Using command As New SqlCommand(sql, connection)
                command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                ' The one extra parameter has its SQL type inferred from the value.
                command.Parameters.AddWithValue(name, value)
                Dim table As New DataTable()
                ' The reader is loaded and closed before the read-mark query runs, because the
                ' same connection serves both.
                Using reader = command.ExecuteReader()
                    table.Load(reader)
                End Using
                ' Every item gets the same context key, built from this connection string and
                ' user.
                Dim contextKey = ContextKeyOf(connectionString, userNo)
                Dim readColumn = PersonalStateReady(connection, Nothing)
                For Each row As DataRow In table.Rows
                    result.Add(ToItem(row, contextKey))
                Next
                If readColumn AndAlso result.Count > 0 Then
                    ' This fetches the ids of all read reminders of the user in one query and then
                    ' matches them in memory. When the column is missing, ReadRecorded keeps its
                    ' default.
                    Using readCommand As New SqlCommand("SELECT ReminderID FROM dbo.TblReminder WHERE RecipientReadAt IS NOT NULL AND TargetUserNo=@user AND Del=0", connection)
                        readCommand.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                        Dim readIds As New HashSet(Of Long)
                        Using reader = readCommand.ExecuteReader()
                            While reader.Read() : readIds.Add(Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture)) : End While
                        End Using
                        For Each item In result
                            item.ReadRecorded = readIds.Contains(item.ReminderID)
                        Next
                    End Using
                End If
            End Using
        End Using
        Return result
    End Function

    Private Shared Function ToItem(row As DataRow, contextKey As String) As VelratoReminderItem
        ' NULL text columns become empty strings.
        Dim field = Function(column As String) If(IsDBNull(row(column)), String.Empty, Convert.ToString(row(column), CultureInfo.InvariantCulture))
        ' NULL ids become 0 and NULL dates become Date.MinValue. ActionType is lowercased so that
        ' later comparisons can ignore its original case.
        Dim item As New VelratoReminderItem With {
            .ReminderID = Convert.ToInt64(row("ReminderID"), CultureInfo.InvariantCulture),
            .SourceKind = field("SourceKind"),
            .SheetID = If(IsDBNull(row("SourceSheetID")), 0L, Convert.ToInt64(row("SourceSheetID"), CultureInfo.InvariantCulture)),
            .SourceID = If(IsDBNull(row("SourceID")), 0L, Convert.ToInt64(row("SourceID"), CultureInfo.InvariantCulture)),
            .EventAt = If(IsDBNull(row("EventAt")), Date.MinValue, CDate(row("EventAt"))),
            .FireAt = If(IsDBNull(row("FireAt")), Date.MinValue, CDate(row("FireAt"))),
            .Title = field("Title"), .AlertText = field("AlertText"), .ActionType = field("ActionType").ToLowerInvariant(),
            .SourceStamp = field("SourceStamp"), .ContextKey = contextKey}
        ' Overdue uses this machine's clock, while the queries above use the server's GETDATE.
        item.Overdue = item.EventAt < Date.Now
        ' The token names this occurrence: a re-raised or moved reminder gets a new one.
        Dim material = String.Join("|", item.ReminderID.ToString(CultureInfo.InvariantCulture), item.SourceKind, item.SheetID.ToString(CultureInfo.InvariantCulture),
                                   item.SourceID.ToString(CultureInfo.InvariantCulture), item.EventAt.ToString("O", CultureInfo.InvariantCulture),
                                   item.FireAt.ToString("O", CultureInfo.InvariantCulture), item.SourceStamp)
        Using sha = Security.Cryptography.SHA256.Create()
            ' The SHA-256 hash becomes 64 uppercase hex characters once the dashes are dropped.
            ' The first 32 are kept as the token.
            item.OccurrenceToken = BitConverter.ToString(sha.ComputeHash(Text.Encoding.UTF8.GetBytes(material))).Replace("-", String.Empty).Substring(0, 32)
        End Using
        Return item
    End Function

    Private Shared Function ContextKeyOf(connectionString As String, userNo As Long) As String
        ' A null connection string gives an empty builder, whose server and database are empty
        ' strings. Server SRV, database Books and user 7 give "srv|books|7".
        Dim builder As New SqlConnectionStringBuilder(If(connectionString, String.Empty))
        Return builder.DataSource.Trim().ToLowerInvariant() & "|" & builder.InitialCatalog.Trim().ToLowerInvariant() & "|" & userNo.ToString(CultureInfo.InvariantCulture)
    End Function

    Private Shared Function CurrentUser() As Long
        Return VelratoWorkspaceAuthorizationService.CurrentUserNumber()
    End Function

    Private Shared Function Execute(connectionString As String, sql As String, reminderID As Long, Optional name As String = Nothing, Optional value As Object = Nothing) As Integer
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.Parameters.Add("@id", SqlDbType.BigInt).Value = reminderID
                command.Parameters.Add("@user", SqlDbType.BigInt).Value = CurrentUser()
                If name IsNot Nothing Then command.Parameters.AddWithValue(name, value)
                Return command.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Expects a query that returns a single 1 or 0. Only 1 counts as True.
    ''' </summary>
    Private Shared Function Flag(connection As SqlConnection, transaction As SqlTransaction, sql As String) As Boolean
        Using command As New SqlCommand(sql, connection, transaction)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    Private Shared Function ReadTable(connection As SqlConnection, transaction As SqlTransaction, sql As String) As DataTable
        Using command As New SqlCommand(sql, connection, transaction)
            Dim table As New DataTable()
            Using reader = command.ExecuteReader()
                table.Load(reader)
            End Using
            Return table
        End Using
    End Function

    ''' <summary>
    ''' A column that is absent from the row's table, or NULL in this row, counts as not set.
    ''' </summary>
    Private Shared Function Has(row As DataRow, column As String) As Boolean
        Return row.Table.Columns.Contains(column) AndAlso Not IsDBNull(row(column))
    End Function

#End Region

End Class
