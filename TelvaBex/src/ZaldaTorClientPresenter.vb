' Turns ticket data from DataTables and DataSets into view models for the client-facing support
' screens: a list of tickets, and one ticket's details with a conversation timeline built as a
' DataTable. BuildTicketDetails expects a fixed table layout in the DataSet: the ticket first,
' then events, sessions, commercial actions and attachments, at indexes 0 to 4. BuildConversation
' adds rows in groups rather than by time, and passes a set of consumed attachment ids from event
' matching to AppendVoiceAttachments so that no voice file appears twice. Every field read goes
' through the null-tolerant helpers at the end, which return empty, zero or Date.MinValue for
' missing columns or DBNull.
Imports System.Data
Imports System.Globalization
Imports ZaldaTor.Core

Public NotInheritable Class ZaldaTorClientPresenter

    ''' <summary>
    ''' The private constructor and the shared members keep the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Maps a conversation item kind to the same icon keys BuildConversation writes into ActorIcon.
    ''' A null item, and any kind not listed (such as VoiceMessage or SystemEvent), falls back to
    ''' "system".
    ''' </summary>
    Public Shared Function ActorVisualKey(item As SupportConversationItem) As String
        If item Is Nothing Then Return "system"
        Select Case item.Kind
            Case SupportConversationKind.ClientMessage : Return "client"
            Case SupportConversationKind.VelratoMessage : Return "velrato"
            Case SupportConversationKind.InternalNote : Return "internal"
            Case Else : Return "system"
        End Select
    End Function

    ''' <summary>
    ''' Builds one list item per row, in source row order. A null table gives an empty list rather
    ''' than an exception. Missing columns give empty text, zero ids and Date.MinValue times, so a
    ''' partial result set still produces items.
    ''' </summary>
    Public Shared Function BuildTicketList(source As DataTable) As IList(Of ZaldaTorTicketListItemViewModel)
        Dim result As New List(Of ZaldaTorTicketListItemViewModel)()
        If source Is Nothing Then Return result
        For Each row As DataRow In source.Rows
            Dim priority As String = TextValue(row, "Priority")
            Dim status As String = TextValue(row, "Status")
            result.Add(New ZaldaTorTicketListItemViewModel() With {
                .TicketId = LongValue(row, "TicketId"),
                .RowVersion = BytesValue(row, "RowVersion"),
                .PublicNumber = TextValue(row, "PublicNumber"),
                .CompanyName = IfEmpty(TextValue(row, "LocalCompanyName"), "الشركة غير محددة"),
                .Subject = TextValue(row, "Subject"),
                .PriorityCode = priority,
                .PriorityText = ZaldaTorCodeMapper.PriorityArabic(priority),
                .StatusCode = status,
                .StatusText = ZaldaTorCodeMapper.StatusArabic(status),
                .CreatedAtUtc = DateValue(row, "CreatedAtUtc"),
                .UpdatedAtUtc = DateValue(row, "UpdatedAtUtc")
            })
        Next
        Return result
    End Function

    ''' <summary>
    ''' Throws ArgumentException when there is no ticket row. Tables 1 to 4 are optional, and
    ''' TableAt returns Nothing for any index beyond the count. Only the first row of table 0 is
    ''' read.
    ''' </summary>
    Public Shared Function BuildTicketDetails(data As DataSet) As ZaldaTorTicketDetailsViewModel
        If data Is Nothing OrElse
           data.Tables.Count = 0 OrElse
           data.Tables(0).Rows.Count = 0 Then
            Throw New ArgumentException("لا توجد بيانات صالحة لطلب الدعم.", "data")
        End If

        Dim ticket As DataRow = data.Tables(0).Rows(0)
        Dim status As String = TextValue(ticket, "Status")
        ' Attachments are filtered once. The same client-visible copy feeds both the voice
        ' matching in the conversation and the Attachments property, so hidden files reach
        ' neither.
        Dim clientAttachments As DataTable = ClientVisibleAttachments(TableAt(data, 4))
        Return New ZaldaTorTicketDetailsViewModel() With {
            .TicketId = LongValue(ticket, "TicketId"),
            .RowVersion = BytesValue(ticket, "RowVersion"),
            .PublicNumber = TextValue(ticket, "PublicNumber"),
            .CompanyName = IfEmpty(TextValue(ticket, "LocalCompanyName"), "الشركة غير محددة"),
            .RequesterName = IfEmpty(TextValue(ticket, "RequesterName"), "العميل"),
            .RequesterContact = TextValue(ticket, "RequesterContact"),
            .Department = TextValue(ticket, "Department"),
            .CategoryText = CategoryArabic(TextValue(ticket, "Category")),
            .Subject = TextValue(ticket, "Subject"),
            .Description = TextValue(ticket, "Description"),
            .StatusCode = status,
            .StatusText = ZaldaTorCodeMapper.StatusArabic(status),
            .PriorityText = ZaldaTorCodeMapper.PriorityArabic(TextValue(ticket, "Priority")),
            .RustDeskId = TextValue(ticket, "RustDeskId"),
            .PendingCommercialActionId = PendingCommercialActionId(TableAt(data, 3)),
            .Conversation = BuildConversation(
                ticket,
                TableAt(data, 1),
                TableAt(data, 2),
                TableAt(data, 3),
                clientAttachments),
            .Attachments = clientAttachments
        }
    End Function

    ''' <summary>
    ''' Rows are appended in a fixed order, not sorted by time: the original request, then shared
    ''' events, support sessions, commercial actions, the resolution summary, and last any shared
    ''' voice attachments that no event claimed. consumedAttachmentIds must be filled by the event
    ''' loop before AppendVoiceAttachments runs, or matched voice files would be listed twice.
    ''' </summary>
    Private Shared Function BuildConversation(
        ticket As DataRow,
        eventsTable As DataTable,
        sessionsTable As DataTable,
        commercialTable As DataTable,
        attachmentsTable As DataTable) As DataTable

        Dim result As DataTable = CreateConversationTable()
        Dim consumedAttachmentIds As New HashSet(Of Long)()
        Dim ticketId As Long = LongValue(ticket, "TicketId")
        ' The original request is always the first row, even when the description and subject are
        ' both empty. Its stable key is "ticket:<id>:original" only when the ticket id is
        ' positive. For ticket 42 this gives "ticket:42:original".
        AddConversationRow(
            result,
            "client",
            IfEmpty(TextValue(ticket, "RequesterName"), "العميل"),
            "الطلب الأصلي",
            IfEmpty(TextValue(ticket, "Description"), TextValue(ticket, "Subject")),
            DateText(ticket, "CreatedAtUtc"),
            SupportConversationKind.ClientMessage.ToString(),
            0,
            If(ticketId > 0, "ticket:" & ticketId.ToString(CultureInfo.InvariantCulture) & ":original", String.Empty),
            "Client")

        If eventsTable IsNot Nothing Then
            For Each row As DataRow In eventsTable.Rows
                Dim message As String = TextValue(row, "SharedText")
                ' Events with no shared text are skipped entirely, so internal-only events never
                ' reach the client timeline.
                If message.Length = 0 Then Continue For

                Dim actorType As String = TextValue(row, "ActorType")
                Dim isClient As Boolean = String.Equals(actorType, "Client", StringComparison.OrdinalIgnoreCase)
                Dim isStaff As Boolean = IsVelratoStaffActorType(actorType)
                ' Actors fall into three groups: "Client", staff ("Manager" or "Technician",
                ' ignoring case), and everything else, which is shown as the system.
                Dim actorIcon As String = If(isClient, "client", If(isStaff, "velrato", "system"))
                Dim actorName As String = If(isClient, IfEmpty(TextValue(row, "ActorName"), "العميل"), If(isStaff, IfEmpty(TextValue(row, "ActorName"), "فريق cylelix"), "النظام"))
                Dim eventType As String = TextValue(row, "EventType")
                Dim eventId As Long = LongValue(row, "TicketEventId")
                Dim isVoiceMessage As Boolean = String.Equals(eventType, SupportConversationKind.VoiceMessage.ToString(), StringComparison.OrdinalIgnoreCase)
                Dim attachmentId As Long = 0
                ' A voice event tries to claim an attachment whose file name equals the event
                ' text. This happens only for client or staff actors. Each claimed id is recorded
                ' so a later event with the same file name picks a different attachment, and the
                ' end-of-timeline pass skips it.
                If isVoiceMessage AndAlso (isClient OrElse isStaff) Then
                    Dim matchingAttachment As DataRow = FindVoiceAttachment(attachmentsTable, message, consumedAttachmentIds)
                    If matchingAttachment IsNot Nothing Then
                        attachmentId = LongValue(matchingAttachment, "AttachmentId")
                        ' Ids of zero or less are not recorded. Such attachments can still be
                        ' shown again by AppendVoiceAttachments.
                        If attachmentId > 0 Then consumedAttachmentIds.Add(attachmentId)
                    End If
                End If

                AddConversationRow(
                    result,
                    actorIcon,
                    actorName,
                    If(isVoiceMessage, "رسالة صوتية", SupportDisplayCatalog.EventType(eventType)),
                    message,
                    DateText(row, "CreatedAtUtc"),
                    If(isClient, If(isVoiceMessage, SupportConversationKind.VoiceMessage.ToString(), SupportConversationKind.ClientMessage.ToString()), If(isStaff, If(isVoiceMessage, SupportConversationKind.VoiceMessage.ToString(), SupportConversationKind.VelratoMessage.ToString()), SupportConversationKind.SystemEvent.ToString())),
                    attachmentId,
                    If(eventId > 0, "event:" & eventId.ToString(CultureInfo.InvariantCulture) & ":shared", String.Empty),
                    If(isClient, "Client", If(isStaff, actorType, "SystemActor")))
            Next
        End If

        If sessionsTable IsNot Nothing Then
            For Each row As DataRow In sessionsTable.Rows
                Dim summary As String = TextValue(row, "Summary")
                ' Sessions without a summary are skipped. The remaining rows use
                ' AddConversationRow's defaults: VelratoMessage kind, Technician actor type, and
                ' an empty stable key, because no attachment id is passed.
                If summary.Length = 0 Then Continue For
                Dim duration As String = TextValue(row, "DurationMinutes")
                AddConversationRow(
                    result,
                    "velrato",
                    IfEmpty(TextValue(row, "TechnicianName"), "فريق cylelix"),
                    If(duration.Length = 0, "جلسة دعم", "جلسة دعم — " & duration & " دقيقة"),
                    summary,
                    DateText(row, "EndedAtUtc"))
            Next
        End If

        If commercialTable IsNot Nothing Then
            For Each row As DataRow In commercialTable.Rows
                Dim description As String = TextValue(row, "Description")
                If description.Length = 0 Then Continue For
                Dim modeText As String = SupportDisplayCatalog.CommercialModeCode(
                    TextValue(row, "Mode"))
                AddConversationRow(
                    result,
                    "velrato",
                    "فريق cylelix",
                    If(modeText = "غير معروف", "قرار مالي", modeText),
                    description,
                    DateText(row, "CreatedAtUtc"))
            Next
        End If

        Dim resolutionSummary As String = TextValue(ticket, "ResolutionSummary")
        ' The resolution row is added only when a summary exists. Its time comes from
        ' ResolvedAtUtc and is empty when that value is null.
        If resolutionSummary.Length > 0 Then
            AddConversationRow(
                result,
                "velrato",
                "فريق cylelix",
                "ملخص الحل",
                resolutionSummary,
                DateText(ticket, "ResolvedAtUtc"))
        End If
        AppendVoiceAttachments(
            result,
            attachmentsTable,
            consumedAttachmentIds,
            IfEmpty(TextValue(ticket, "RequesterName"), "العميل"))
        Return result
    End Function

    ''' <summary>
    ''' Adds a row for each shared voice attachment not already claimed by an event, keeping the
    ''' attachment table's order. Rows whose id is zero or less are never treated as claimed.
    ''' requesterName is the fallback name for client-uploaded files whose row has no ActorName.
    ''' </summary>
    Private Shared Sub AppendVoiceAttachments(
        conversation As DataTable,
        attachments As DataTable,
        matchedAttachmentIds As ISet(Of Long),
        requesterName As String)

        If attachments Is Nothing Then Return
        For Each row As DataRow In attachments.Rows
            If Not String.Equals(
                TextValue(row, "Kind"),
                SupportAttachmentKind.VoiceMessage.ToString(),
                StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            Dim visibility As String = TextValue(row, "Visibility")
            ' A blank Visibility passes as visible. Any other value must equal SharedWithClient,
            ' ignoring case.
            If visibility.Length > 0 Then
                If Not String.Equals(
                    visibility,
                    SupportVisibility.SharedWithClient.ToString(),
                    StringComparison.OrdinalIgnoreCase) Then
                    Continue For
                End If
            End If

            Dim attachmentId As Long = LongValue(row, "AttachmentId")
            If attachmentId > 0 AndAlso
               matchedAttachmentIds IsNot Nothing AndAlso
               matchedAttachmentIds.Contains(attachmentId) Then
                Continue For
            End If

            Dim actorType As String = TextValue(row, "ActorType")
            Dim actorIcon As String = "system"
            ' Non-client, non-staff uploaders keep the "system" icon and a fixed Arabic label.
            Dim actorName As String = "مرفق صوتي مشترك"
            If String.Equals(actorType, "Client", StringComparison.OrdinalIgnoreCase) Then
                actorIcon = "client"
                actorName = IfEmpty(TextValue(row, "ActorName"), requesterName)
            ElseIf IsVelratoStaffActorType(actorType) Then
                actorIcon = "velrato"
                actorName = IfEmpty(TextValue(row, "ActorName"), "فريق cylelix")
            End If

            AddConversationRow(
                conversation,
                actorIcon,
                actorName,
                "رسالة صوتية",
                IfEmpty(TextValue(row, "FileName"), "رسالة صوتية.wav"),
                DateText(row, "CreatedAtUtc"),
                SupportConversationKind.VoiceMessage.ToString(),
                attachmentId,
                If(attachmentId > 0, "attachment:" & attachmentId.ToString(CultureInfo.InvariantCulture), String.Empty),
                If(String.Equals(actorType, "Client", StringComparison.OrdinalIgnoreCase), "Client", If(IsVelratoStaffActorType(actorType), actorType, "SystemActor")))
        Next
    End Sub

    ''' <summary>
    ''' Returns the first voice attachment that is shared or has a blank visibility, is not
    ''' excluded, and whose FileName equals the trimmed fileName, ignoring case. It returns Nothing
    ''' for a null table or a blank name. The comparison is by name only, so two attachments with
    ''' the same name are claimed in table order.
    ''' </summary>
    Private Shared Function FindVoiceAttachment(
        attachments As DataTable,
        fileName As String,
        excludedAttachmentIds As ISet(Of Long)) As DataRow

        If attachments Is Nothing OrElse String.IsNullOrWhiteSpace(fileName) Then Return Nothing
        For Each row As DataRow In attachments.Rows
            If Not String.Equals(TextValue(row, "Kind"), SupportAttachmentKind.VoiceMessage.ToString(), StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim visibility As String = TextValue(row, "Visibility")
            If visibility.Length > 0 AndAlso Not String.Equals(visibility, SupportVisibility.SharedWithClient.ToString(), StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim attachmentId As Long = LongValue(row, "AttachmentId")
            If excludedAttachmentIds IsNot Nothing AndAlso excludedAttachmentIds.Contains(attachmentId) Then Continue For
            If String.Equals(TextValue(row, "FileName"), fileName.Trim(), StringComparison.OrdinalIgnoreCase) Then Return row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The input is trimmed and lower-cased before matching, so " Accounting " still maps. Unknown
    ''' codes return the trimmed original, and blank input returns the Arabic fallback text.
    ''' </summary>
    Private Shared Function CategoryArabic(value As String) As String
        Select Case (If(value, String.Empty)).Trim().ToLowerInvariant()
            Case "general" : Return "عام"
            Case "accounting" : Return "الحسابات"
            Case "inventory" : Return "المخزون"
            Case "activation" : Return "التفعيل"
            Case "technical" : Return "تقني"
            Case Else : Return IfEmpty(value, "غير محدد")
        End Select
    End Function

    ''' <summary>
    ''' The column order here must match the positional values in AddConversationRow's Rows.Add
    ''' call. Adding or reordering a column means changing both places.
    ''' </summary>
    Private Shared Function CreateConversationTable() As DataTable
        Dim table As New DataTable("Conversation")
        table.Columns.Add("ActorIcon", GetType(String))
        table.Columns.Add("ActorName", GetType(String))
        table.Columns.Add("Caption", GetType(String))
        table.Columns.Add("Message", GetType(String))
        table.Columns.Add("DisplayTime", GetType(String))
        table.Columns.Add("ItemKind", GetType(String))
        table.Columns.Add("AttachmentId", GetType(Long))
        table.Columns.Add("ActorType", GetType(String))
        table.Columns.Add("StableKey", GetType(String))
        Return table
    End Function

    ''' <summary>
    ''' Fills in defaults for the optional values. The kind is ClientMessage for the "client" icon
    ''' and VelratoMessage for any other icon. The stable key is "attachment:&lt;id&gt;" when a
    ''' positive id is given, otherwise empty. The caption falls back to a fixed Arabic label when
    ''' blank.
    ''' </summary>
    Private Shared Sub AddConversationRow(
        table As DataTable,
        actorIcon As String,
        actorName As String,
        caption As String,
        message As String,
        displayTime As String,
        Optional itemKind As String = Nothing,
        Optional attachmentId As Long = 0,
        Optional stableKey As String = Nothing,
        Optional actorType As String = Nothing)

        Dim resolvedKind As String = IfEmpty(
            itemKind,
            If(String.Equals(actorIcon, "client", StringComparison.OrdinalIgnoreCase), SupportConversationKind.ClientMessage.ToString(), SupportConversationKind.VelratoMessage.ToString()))
        ' Both "velrato" and "agent" icons default to Technician. Every other non-client icon
        ' becomes SystemActor.
        Dim resolvedActorType As String = IfEmpty(
            actorType,
            If(String.Equals(actorIcon, "client", StringComparison.OrdinalIgnoreCase), "Client", If(String.Equals(actorIcon, "velrato", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(actorIcon, "agent", StringComparison.OrdinalIgnoreCase), "Technician", "SystemActor")))
        Dim resolvedStableKey As String = IfEmpty(
            stableKey,
            If(attachmentId > 0, "attachment:" & attachmentId.ToString(
                CultureInfo.InvariantCulture), String.Empty))
        table.Rows.Add(actorIcon, actorName, IfEmpty(caption, "تحديث الطلب"), message, displayTime, resolvedKind, attachmentId, resolvedActorType, resolvedStableKey)
    End Sub

    ''' <summary>
    ''' Picks the pending QuoteApproval row with the highest VersionNumber and returns its
    ''' CommercialActionId. It returns 0 when the table is missing, lacks the Mode or Status
    ''' columns, or has no match. Because the test is &gt;=, ties go to the later row: versions 2,
    ''' 3, 3 select the third row. A missing version reads as 0.
    ''' </summary>
    Private Shared Function PendingCommercialActionId(table As DataTable) As Long
        If table Is Nothing OrElse Not table.Columns.Contains("Mode") OrElse Not table.Columns.Contains("Status") Then Return 0
        Dim selected As DataRow = Nothing
        Dim selectedVersion As Integer = Integer.MinValue
        For Each row As DataRow In table.Rows
            If String.Equals(TextValue(row, "Mode"), "QuoteApproval", StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals(TextValue(row, "Status"), "Pending", StringComparison.OrdinalIgnoreCase) Then
                Dim version As Integer = IntegerValue(row, "VersionNumber")
                If version >= selectedVersion Then
                    selected = row
                    selectedVersion = version
                End If
            End If
        Next
        If selected Is Nothing Then Return 0
        Return LongValue(selected, "CommercialActionId")
    End Function

    ''' <summary>
    ''' The caller must pass a non-null DataSet. Only an index beyond the table count yields
    ''' Nothing.
    ''' </summary>
    Private Shared Function TableAt(data As DataSet, index As Integer) As DataTable
        If data.Tables.Count <= index Then Return Nothing
        Return data.Tables(index)
    End Function

    ''' <summary>
    ''' Works on a copy, so the caller's attachment table is left unchanged. Here, unlike in the
    ''' voice helpers, a blank Visibility is removed, and only SharedWithClient rows, ignoring case,
    ''' survive. A table without a Visibility column is returned in full, and a null input gives an
    ''' empty table with no columns.
    ''' </summary>
    Private Shared Function ClientVisibleAttachments(table As DataTable) As DataTable
        Dim result As DataTable = CopyTable(table)
        If result.Columns.Count = 0 OrElse Not result.Columns.Contains("Visibility") Then
            Return result
        End If

        ' The loop walks backwards so that RemoveAt does not shift rows that have not been checked
        ' yet.
        For index As Integer = result.Rows.Count - 1 To 0 Step -1
            If Not String.Equals(
                TextValue(result.Rows(index), "Visibility"),
                SupportVisibility.SharedWithClient.ToString(),
                StringComparison.OrdinalIgnoreCase) Then
                result.Rows.RemoveAt(index)
            End If
        Next
        Return result
    End Function

    Private Shared Function IsVelratoStaffActorType(actorType As String) As Boolean
        Return String.Equals(actorType, "Manager", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(actorType, "Technician", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function CopyTable(table As DataTable) As DataTable
        Return If(table Is Nothing, New DataTable(), table.Copy())
    End Function

    ''' <summary>
    ''' Treats whitespace-only text as empty, and trims any value it keeps.
    ''' </summary>
    Private Shared Function IfEmpty(value As String, fallback As String) As String
        Return If(String.IsNullOrWhiteSpace(value), fallback, value.Trim())
    End Function

    Private Shared Function TextValue(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) _
           OrElse row.IsNull(columnName) Then
            Return String.Empty
        End If
        ' Every text read is trimmed, so callers compare values with no leading or trailing
        ' spaces.
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
    End Function

    Private Shared Function LongValue(row As DataRow, columnName As String) As Long
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) _
           OrElse row.IsNull(columnName) Then
            Return 0
        End If
        ' Convert.ToInt64 throws for values that cannot be converted, such as non-numeric text.
        ' Only missing columns and DBNull map to 0.
        Return Convert.ToInt64(row(columnName), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function IntegerValue(row As DataRow, columnName As String) As Integer
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) _
           OrElse row.IsNull(columnName) Then
            Return 0
        End If
        Return Convert.ToInt32(row(columnName), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function DateValue(row As DataRow, columnName As String) As Date
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) _
           OrElse row.IsNull(columnName) Then
            ' Date.MinValue marks a missing date. DateText turns it into an empty string.
            Return Date.MinValue
        End If
        Return Convert.ToDateTime(row(columnName), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function DateText(row As DataRow, columnName As String) As String
        Dim value As Date = DateValue(row, columnName)
        If value = Date.MinValue Then Return String.Empty
        ' Values marked Utc or Unspecified are taken as UTC and converted to local time. Local
        ' values are shown as read.
        If value.Kind <> DateTimeKind.Local Then value = Date.SpecifyKind(value, DateTimeKind.Utc).ToLocalTime()
        ' The fixed invariant format, for example "2024-01-05 14:30", is the same across cultures.
        ' Seconds are dropped.
        Return value.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function BytesValue(row As DataRow, columnName As String) As Byte()
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) _
           OrElse row.IsNull(columnName) Then
            Return New Byte() {}
        End If
        Dim value As Byte() = TryCast(row(columnName), Byte())
        ' Returns a copy of the bytes, so changing the view model's RowVersion cannot alter the
        ' source row. A null or non-byte value gives an empty array.
        Return If(value Is Nothing, New Byte() {}, CType(value.Clone(), Byte()))
    End Function

End Class
