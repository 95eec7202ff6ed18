' Reads, checks and saves operating-room bookings held in dbo.TblOperationSchedule, and each
' public data method first passes Demand against the shared PermissionCheck delegate. Reads go
' through ReadRangeWithin, which joins room, patient and surgeon names and adds an Arabic status
' caption to each row. Save validates the booking and then works inside one serializable
' transaction. There it locks the referenced rows and any overlapping bookings, enforces status
' transitions, and stores the booking with its acknowledged overlaps. It then writes a clinical
' audit entry and commits. GetConflicts runs the same overlap query outside any transaction, so a
' caller can show overlaps before asking the user to acknowledge them.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Carries one booking into GetConflicts and Save. IDNumber 0 means a new row, and Status starts as
''' PLANNED, one of the four codes StatusCaption accepts.
''' </summary>
Public NotInheritable Class OperationScheduleBooking
    Public Property IDNumber As Long
    Public Property ScheduleDate As Date
    Public Property TimeFrom As TimeSpan
    Public Property TimeTo As TimeSpan
    Public Property RoomItemID As Long
    Public Property SickNo As Long
    Public Property ProcedureName As String = ""
    Public Property SurgeonDocNo As Long
    Public Property TeamText As String = ""
    Public Property Status As String = "PLANNED"
End Class

Public NotInheritable Class OperationScheduleService

    ''' <summary>
    ''' Must be assigned before any data call, because Demand denies everything while it is Nothing.
    ''' It receives the action ("Read" or "Edit") and the user number and returns whether access is
    ''' granted.
    ''' </summary>
    Public Shared Property PermissionCheck As Func(Of String, Long, Boolean)
    Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Denies access when userNo is negative, the delegate is unset, the delegate returns False or
    ''' the delegate throws. A throwing check is swallowed and turned into the same
    ''' UnauthorizedAccessException as a refusal, so callers only ever see that exception type.
    ''' </summary>
    Private Shared Sub Demand(action As String, userNo As Long)
        Dim check = PermissionCheck
        If userNo < 0 OrElse check Is Nothing Then _
            Throw New UnauthorizedAccessException("لا تملك صلاحية جدول العمليات.")
        Try
            If check(action, userNo) Then Exit Sub
        Catch
        End Try
        Throw New UnauthorizedAccessException("لا تملك صلاحية " & If(action = "Edit", "تعديل", "عرض") & " جدول العمليات.")
    End Sub

    ''' <summary>
    ''' Fails with NotSupportedException unless the schedule table and its OverlapAckUser column
    ''' both exist. It runs on the caller's transaction when one is given, because a command on a
    ''' connection with an open transaction must enlist in it.
    ''' </summary>
    Private Shared Sub RequireSchema(connection As SqlConnection, Optional transaction As SqlTransaction = Nothing)
        Using c As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblOperationSchedule',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblOperationSchedule',N'OverlapAckUser') IS NOT NULL THEN 1 ELSE 0 END", connection, transaction)
            If Convert.ToInt32(c.ExecuteScalar(), Invariant) <> 1 Then _
                Throw New NotSupportedException("جدول العمليات غير جاهز. شغّل تحديث قاعدة بيانات المستشفى أولًا.")
        End Using
    End Sub

    ''' <summary>
    ''' Trims and upper-cases the code first, so " planned" maps like "PLANNED", and a null becomes
    ''' "" through the concatenation and is rejected. Unknown codes throw, which lets
    ''' ValidateBooking use this method as the status check.
    ''' </summary>
    Public Shared Function StatusCaption(status As String) As String
        Select Case (status & "").Trim().ToUpperInvariant()
            Case "PLANNED" : Return "مجدولة"
            Case "IN_PROGRESS" : Return "جارٍ التنفيذ"
            Case "DONE" : Return "مكتملة"
            Case "CANCELLED" : Return "ملغاة"
            Case Else : Throw New ArgumentException("حالة عملية غير معروفة.")
        End Select
    End Function

    ''' <summary>
    ''' Limits a read to a span of at most 31 days between the two dates, with the time of day
    ''' ignored. For example, 1 Jan to 1 Feb gives 31 and is accepted, while 1 Jan to 2 Feb gives 32
    ''' and throws. A reversed range also throws.
    ''' </summary>
    Public Shared Function ReadRange(cs As String, dateFrom As Date, dateTo As Date, userNo As Long, Optional surgeonDocNo As Long = 0) As DataTable
        Demand("Read", userNo)
        If dateTo.Date < dateFrom.Date OrElse (dateTo.Date - dateFrom.Date).TotalDays > 31 Then _
            Throw New ArgumentException("حدد فترة لا تتجاوز 31 يومًا.")
        Using c As New SqlConnection(cs)
            c.Open()
            Dim table = ReadRangeWithin(c, Nothing, dateFrom, dateTo, surgeonDocNo, 0)
            ' Permission is checked again after the query, so a grant revoked while the read ran
            ' still ends in UnauthorizedAccessException and no table is returned.
            Demand("Read", userNo)
            Return table
        End Using
    End Function

    ''' <summary>
    ''' surgeonDocNo 0 reads all surgeons and bookingId 0 reads all bookings. Any other value
    ''' narrows the SQL to that surgeon or that single booking. Soft-deleted rows (Del = 1) are
    ''' always excluded, and the LEFT JOINs keep a booking even when its room, patient or doctor row
    ''' is missing.
    ''' </summary>
    Friend Shared Function ReadRangeWithin(connection As SqlConnection, transaction As SqlTransaction,
                                           dateFrom As Date, dateTo As Date, surgeonDocNo As Long,
                                           bookingId As Long) As DataTable
        ' A supplied transaction must belong to the same connection, otherwise SqlCommand would
        ' fail later with a less clear error.
        If connection Is Nothing OrElse (transaction IsNot Nothing AndAlso transaction.Connection IsNot connection) OrElse
           bookingId < 0 Then _
            Throw New ArgumentException("Operation read context required.")
        RequireSchema(connection, transaction)
        Using c As New SqlCommand("SELECT s.IDNumber,s.ScheduleDate,s.TimeFrom,s.TimeTo,s.RoomItemID,r.ItemName AS RoomName,s.SickNo,p.SickName,s.ProcedureName,s.SurgeonDocNo,d.DocName AS SurgeonName,s.TeamText,s.Status,s.OverlapAck,s.OverlapDetail,s.AlamalyaNo,s.SaveUser,s.EditUser FROM dbo.TblOperationSchedule s LEFT JOIN dbo.TblItem r ON r.ItemID=s.RoomItemID LEFT JOIN dbo.TblSick p ON p.SickNo=s.SickNo LEFT JOIN dbo.TblDoctor d ON d.DocNo=s.SurgeonDocNo WHERE s.ScheduleDate BETWEEN @from AND @to AND (@doctor=0 OR s.SurgeonDocNo=@doctor) AND ISNULL(s.Del,0)<>1 AND (@booking=0 OR s.IDNumber=@booking) ORDER BY s.ScheduleDate,s.TimeFrom,r.ItemName,s.IDNumber", connection, transaction)
            c.CommandTimeout = 30
            c.Parameters.Add("@from", SqlDbType.Date).Value = dateFrom.Date
            c.Parameters.Add("@to", SqlDbType.Date).Value = dateTo.Date
            c.Parameters.Add("@doctor", SqlDbType.BigInt).Value = surgeonDocNo
            c.Parameters.Add("@booking", SqlDbType.BigInt).Value = bookingId
            Dim table As New DataTable("OperationSchedule")
            Using adapter As New SqlDataAdapter(c)
                adapter.Fill(table)
            End Using
            ' StatusCaption throws on an unrecognised stored status, so a single such row makes
            ' the whole read fail instead of returning a blank caption.
            table.Columns.Add("StatusArabic", GetType(String))
            For Each row As DataRow In table.Rows
                row("StatusArabic") = StatusCaption(Convert.ToString(row("Status"), Invariant))
            Next
            Return table
        End Using
    End Function

    ''' <summary>
    ''' Lists the items flagged IsRoom that are not soft-deleted. These are the only RoomItemID
    ''' values Save accepts.
    ''' </summary>
    Public Shared Function ReadRooms(cs As String, userNo As Long) As DataTable
        Demand("Read", userNo)
        Using c As New SqlConnection(cs)
            c.Open()
            Using q As New SqlCommand("SELECT ItemID,ItemName FROM dbo.TblItem WHERE IsRoom=1 AND ISNULL(Del,0)<>1 ORDER BY ItemName,ItemID", c)
                Dim table As New DataTable("Rooms")
                Using a As New SqlDataAdapter(q)
                    a.Fill(table)
                End Using
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Preview of the overlaps Save would report for the same booking, run after the same Edit
    ''' permission and validation checks. Without a transaction, its locks last only for the
    ''' statement.
    ''' </summary>
    Public Shared Function GetConflicts(cs As String, booking As OperationScheduleBooking,
                                        userNo As Long) As DataTable
        Demand("Edit", userNo)
        ValidateBooking(booking)
        Using c As New SqlConnection(cs)
            c.Open()
            RequireSchema(c)
            Return ReadConflicts(c, Nothing, booking)
        End Using
    End Function

    ''' <summary>
    ''' Finds non-deleted, non-cancelled bookings on the same date that share the room or the
    ''' surgeon and whose times overlap. The booking itself is excluded by id, which matches nothing
    ''' for a new booking with id 0. RoomConflict and DoctorConflict show which resource clashed,
    ''' and both can be 1.
    ''' </summary>
    Private Shared Function ReadConflicts(connection As SqlConnection, transaction As SqlTransaction,
                                          booking As OperationScheduleBooking) As DataTable
        ' The overlap test treats times as half-open intervals. A 09:00–10:00 booking and a
        ' 10:00–11:00 booking do not clash, while 09:00–10:30 and 10:00–11:00 do. Under Save's
        ' serializable transaction, UPDLOCK and HOLDLOCK keep the scanned range locked until
        ' commit, so a concurrent save cannot slip in an overlapping row.
        Using q As New SqlCommand("SELECT IDNumber,TimeFrom,TimeTo,RoomItemID,SurgeonDocNo,SickNo,ProcedureName,CASE WHEN RoomItemID=@room THEN 1 ELSE 0 END AS RoomConflict,CASE WHEN SurgeonDocNo=@doctor THEN 1 ELSE 0 END AS DoctorConflict FROM dbo.TblOperationSchedule WITH (UPDLOCK,HOLDLOCK) WHERE ScheduleDate=@date AND IDNumber<>@id AND ISNULL(Del,0)<>1 AND Status<>N'CANCELLED' AND TimeFrom<@to AND TimeTo>@from AND (RoomItemID=@room OR SurgeonDocNo=@doctor) ORDER BY TimeFrom,IDNumber", connection, transaction)
            q.CommandTimeout = 20
            q.Parameters.Add("@date", SqlDbType.Date).Value = booking.ScheduleDate.Date
            q.Parameters.Add("@id", SqlDbType.BigInt).Value = booking.IDNumber
            q.Parameters.Add("@room", SqlDbType.BigInt).Value = booking.RoomItemID
            q.Parameters.Add("@doctor", SqlDbType.BigInt).Value = booking.SurgeonDocNo
            q.Parameters.Add("@from", SqlDbType.Time).Value = booking.TimeFrom
            q.Parameters.Add("@to", SqlDbType.Time).Value = booking.TimeTo
            Dim table As New DataTable("Conflicts")
            Using a As New SqlDataAdapter(q)
                a.Fill(table)
            End Using
            Return table
        End Using
    End Function

    ''' <summary>
    ''' Returns the booking id, either the new identity or the existing IDNumber. Any exception
    ''' before Commit disposes the transaction uncommitted, which rolls back everything written in
    ''' this call, including the audit entry. Overlaps are only stored when acknowledgeOverlaps is
    ''' True; otherwise the save throws.
    ''' </summary>
    Public Shared Function Save(cs As String, booking As OperationScheduleBooking,
                                userNo As Long, actingDocNo As Long,
                                acknowledgeOverlaps As Boolean) As Long
        Demand("Edit", userNo)
        ValidateBooking(booking)
        Dim nowValue = Date.Now
        Using c As New SqlConnection(cs)
            c.Open()
            RequireSchema(c)
            ' Serializable isolation makes the range locks taken by Exists and ReadConflicts hold
            ' until commit, keeping the existence and overlap checks true at the moment of
            ' writing.
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                ' Patient, room and surgeon must each exist and not be soft-deleted. The room must
                ' also be flagged IsRoom, and each matched row stays locked for the rest of the
                ' transaction.
                If Not Exists(c, tx, "TblSick", "SickNo", booking.SickNo, "AND ISNULL(Del,0)<>1") Then _
                    Throw New InvalidOperationException("ملف المريض غير موجود.")
                If Not Exists(c, tx, "TblItem", "ItemID", booking.RoomItemID, "AND IsRoom=1 AND ISNULL(Del,0)<>1") Then _
                    Throw New InvalidOperationException("غرفة العمليات غير موجودة في تعريف الغرف.")
                If Not Exists(c, tx, "TblDoctor", "DocNo", booking.SurgeonDocNo, "AND ISNULL(Del,0)<>1") Then _
                    Throw New InvalidOperationException("الطبيب الجراح غير موجود.")
                Dim previousStatus = ""
                ' Allowed transitions from the stored status: DONE and CANCELLED are final, and
                ' PLANNED cannot jump straight to DONE without passing through IN_PROGRESS. A
                ' missing or soft-deleted row reads back as "" and is rejected.
                If booking.IDNumber > 0 Then
                    Using q As New SqlCommand("SELECT Status FROM dbo.TblOperationSchedule WITH (UPDLOCK,HOLDLOCK) WHERE IDNumber=@id AND ISNULL(Del,0)<>1", c, tx)
                        q.Parameters.Add("@id", SqlDbType.BigInt).Value = booking.IDNumber
                        previousStatus = Convert.ToString(q.ExecuteScalar(), Invariant)
                        If previousStatus = "" Then _
                            Throw New InvalidOperationException("الحجز غير موجود أو حُذف.")
                    End Using
                    If previousStatus = "DONE" AndAlso booking.Status <> "DONE" Then _
                        Throw New InvalidOperationException("العملية المكتملة لا تعود إلى حالة سابقة.")
                    If previousStatus = "CANCELLED" AndAlso booking.Status <> "CANCELLED" Then _
                        Throw New InvalidOperationException("الحجز الملغى لا يُعاد تنشيطه؛ أنشئ حجزًا جديدًا.")
                    If previousStatus = "PLANNED" AndAlso booking.Status = "DONE" Then _
                        Throw New InvalidOperationException("ابدأ العملية قبل تسجيلها مكتملة.")
                End If
                ' Cancelling skips the overlap query entirely, so a cancellation never needs
                ' acknowledgement and stores OverlapAck 0 with an empty detail.
                Dim conflicts = If(booking.Status = "CANCELLED", New DataTable("Conflicts"),
                                   ReadConflicts(c, tx, booking))
                If conflicts.Rows.Count > 0 AndAlso Not acknowledgeOverlaps Then _
                    Throw New InvalidOperationException("يوجد تعارض في الغرفة أو الجراح. راجع التعارضات ثم وافق صراحةً أو ألغِ الحفظ.")
                Dim details As New List(Of String)
                ' Each clash becomes text such as "#12 غرفة/جراح 09:00–10:30" for a room and
                ' surgeon clash. A surgeon-only clash gives "#12 /جراح 09:00–10:30". Entries are
                ' joined with "; ".
                For Each row As DataRow In conflicts.Rows
                    details.Add("#" & Convert.ToInt64(row("IDNumber"), Invariant).ToString(Invariant) & " " &
                                If(Convert.ToInt32(row("RoomConflict"), Invariant) = 1, "غرفة", "") &
                                If(Convert.ToInt32(row("DoctorConflict"), Invariant) = 1, "/جراح", "") & " " &
                                CType(row("TimeFrom"), TimeSpan).ToString("hh\:mm", Invariant) & "–" &
                                CType(row("TimeTo"), TimeSpan).ToString("hh\:mm", Invariant))
                Next
                Dim detail = String.Join("; ", details)
                Dim bookingId = booking.IDNumber
                ' OUTPUT INSERTED.IDNumber returns the new identity in the same statement, so no
                ' second query is needed. @user, @today and @clock fill the Save* columns here.
                If bookingId = 0 Then
                    Using q As New SqlCommand("INSERT dbo.TblOperationSchedule(ScheduleDate,TimeFrom,TimeTo,RoomItemID,SickNo,ProcedureName,SurgeonDocNo,TeamText,Status,OverlapAck,OverlapAckUser,OverlapAckDate,OverlapAckTime,OverlapDetail,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber VALUES(@date,@from,@to,@room,@sick,@procedure,@doctor,@team,@status,@ack,@ackUser,@ackDate,@ackTime,@detail,@user,@today,@clock,0)", c, tx)
                        AddParameters(q, booking, userNo, nowValue, conflicts.Rows.Count > 0, detail)
                        bookingId = Convert.ToInt64(q.ExecuteScalar(), Invariant)
                    End Using
                Else
                    ' On update the same @user, @today and @clock parameters fill the Edit*
                    ' columns. Anything other than exactly one affected row aborts the
                    ' transaction.
                    Using q As New SqlCommand("UPDATE dbo.TblOperationSchedule SET ScheduleDate=@date,TimeFrom=@from,TimeTo=@to,RoomItemID=@room,SickNo=@sick,ProcedureName=@procedure,SurgeonDocNo=@doctor,TeamText=@team,Status=@status,OverlapAck=@ack,OverlapAckUser=@ackUser,OverlapAckDate=@ackDate,OverlapAckTime=@ackTime,OverlapDetail=@detail,EditUser=@user,EditDate=@today,EditTime=@clock WHERE IDNumber=@id AND ISNULL(Del,0)<>1", c, tx)
                        AddParameters(q, booking, userNo, nowValue, conflicts.Rows.Count > 0, detail)
                        q.Parameters.Add("@id", SqlDbType.BigInt).Value = bookingId
                        If q.ExecuteNonQuery() <> 1 Then _
                            Throw New InvalidOperationException("تعذر تحديث الحجز.")
                    End Using
                End If
                ' booking.IDNumber still holds the caller's value here, so 0 correctly selects ADD
                ' even though bookingId already holds the new id. The audit text records the room,
                ' surgeon, times and any acknowledged clashes, and it is written in the same
                ' transaction as the booking.
                ClinicalRecordRevisionService.WriteClinicalAudit(
                    c, tx, 0, booking.SickNo, "OperationSchedule",
                    If(booking.IDNumber = 0, "ADD", "EDIT"),
                    If(booking.IDNumber = 0, "ADD", "EDIT"),
                    "جدول العمليات #" & bookingId.ToString(Invariant) & " — " & StatusCaption(booking.Status),
                    "غرفة=" & booking.RoomItemID.ToString(Invariant) & "; جراح=" &
                    booking.SurgeonDocNo.ToString(Invariant) & "; وقت=" &
                    booking.TimeFrom.ToString("hh\:mm", Invariant) & "–" &
                    booking.TimeTo.ToString("hh\:mm", Invariant) &
                    If(detail = "", "", "; أقرّ التعارض: " & detail),
                    userNo, actingDocNo)
                tx.Commit()
                Return bookingId
            End Using
        End Using
    End Function

    Private Shared Sub AddParameters(command As SqlCommand, booking As OperationScheduleBooking,
                                     userNo As Long, nowValue As Date, hasConflict As Boolean,
                                     detail As String)
        command.Parameters.Add("@date", SqlDbType.Date).Value = booking.ScheduleDate.Date
        command.Parameters.Add("@from", SqlDbType.Time).Value = booking.TimeFrom
        command.Parameters.Add("@to", SqlDbType.Time).Value = booking.TimeTo
        command.Parameters.Add("@room", SqlDbType.BigInt).Value = booking.RoomItemID
        command.Parameters.Add("@sick", SqlDbType.BigInt).Value = booking.SickNo
        command.Parameters.Add("@procedure", SqlDbType.NVarChar, 500).Value = booking.ProcedureName.Trim()
        command.Parameters.Add("@doctor", SqlDbType.BigInt).Value = booking.SurgeonDocNo
        command.Parameters.Add("@team", SqlDbType.NVarChar, -1).Value = If(booking.TeamText, "")
        command.Parameters.Add("@status", SqlDbType.NVarChar, 50).Value = booking.Status
        ' The acknowledgement user, date and time are set only when clashes exist and are NULL
        ' otherwise. Because an update overwrites them, a later clash-free save clears an earlier
        ' acknowledgement.
        command.Parameters.Add("@ack", SqlDbType.Int).Value = If(hasConflict, 1, 0)
        command.Parameters.Add("@ackUser", SqlDbType.BigInt).Value = If(hasConflict, CType(userNo, Object), DBNull.Value)
        command.Parameters.Add("@ackDate", SqlDbType.Date).Value = If(hasConflict, CType(nowValue.Date, Object), DBNull.Value)
        command.Parameters.Add("@ackTime", SqlDbType.Time).Value = If(hasConflict, CType(nowValue.TimeOfDay, Object), DBNull.Value)
        command.Parameters.Add("@detail", SqlDbType.NVarChar, -1).Value = detail
        command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
        command.Parameters.Add("@today", SqlDbType.Date).Value = nowValue.Date
        command.Parameters.Add("@clock", SqlDbType.Time).Value = nowValue.TimeOfDay
    End Sub

    ''' <summary>
    ''' Reports whether a matching row exists and locks it until the transaction ends.
    ''' </summary>
    Private Shared Function Exists(connection As SqlConnection, transaction As SqlTransaction,
                                   tableName As String, keyName As String, id As Long,
                                   extra As String) As Boolean
        ' The table name, key name and extra filter are spliced into the SQL text, and only the id
        ' is parameterised. Each caller in this class passes literals for the spliced parts.
        Using c As New SqlCommand("SELECT TOP(1) 1 FROM dbo." & tableName & " WITH (UPDLOCK,HOLDLOCK) WHERE " & keyName & "=@id " & extra, connection, transaction)
            c.Parameters.Add("@id", SqlDbType.BigInt).Value = id
            Return c.ExecuteScalar() IsNot Nothing
        End Using
    End Function

    ''' <summary>
    ''' Throws on the first rule broken, before any database work. It is called by both GetConflicts
    ''' and Save.
    ''' </summary>
    Private Shared Sub ValidateBooking(booking As OperationScheduleBooking)
        If booking Is Nothing Then Throw New ArgumentNullException(NameOf(booking))
        ' Nothing for a Date is the default 01/01/0001, meaning no date was chosen.
        If booking.ScheduleDate = Nothing Then Throw New ArgumentException("حدد تاريخ العملية.")
        ' Both times must fall within one day, with the end strictly after the start, so a booking
        ' cannot cross midnight. For example, 23:00–01:00 is rejected.
        If booking.TimeFrom < TimeSpan.Zero OrElse booking.TimeTo > TimeSpan.FromDays(1) OrElse
           booking.TimeTo <= booking.TimeFrom Then _
            Throw New ArgumentException("وقت النهاية يجب أن يكون بعد وقت البداية في اليوم نفسه.")
        If booking.RoomItemID <= 0 OrElse booking.SickNo <= 0 OrElse booking.SurgeonDocNo <= 0 Then _
            Throw New ArgumentException("حدد المريض والغرفة والجراح.")
        If String.IsNullOrWhiteSpace(booking.ProcedureName) OrElse booking.ProcedureName.Trim().Length > 500 Then _
            Throw New ArgumentException("أدخل اسم الإجراء بحد أقصى 500 حرف.")
        ' Called only for its exception on an unknown status; the returned caption is discarded.
        StatusCaption(booking.Status)
    End Sub

End Class
