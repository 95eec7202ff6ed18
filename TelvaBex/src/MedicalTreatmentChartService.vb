' Builds and maintains a per-dose medication chart for inpatient prescriptions, and lets staff
' record what happened to each dose. Generate runs inside a transaction supplied by the caller. It
' locks the prescription header, reads line plans through ReadLinePlans and expands each one into
' dose times with BuildSchedule. It then reconciles those times against existing schedule rows by
' voiding and inserting rows, bumps ChartVersion and logs through EventRow. The Mark, Resume and
' Undo entry points each open their own connection and transaction and pass through ChangeStatus,
' which moves a dose only from an allowed previous status and writes one event row;
' LoadStationDoses and LoadPatientChart are read-only queries.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class MedicalTreatmentChartService

    ''' <summary>
    ''' Status values stored in the schedule Status column. VB comparisons against them are ordinal,
    ''' and the SQL text repeats the same literals (N'Due', N'Given' and so on), so renaming a value
    ''' means editing those strings as well.
    ''' </summary>
    Public Const StatusDue As String = "Due"
    Public Const StatusGiven As String = "Given"
    Public Const StatusSkipped As String = "Skipped"
    Public Const StatusHeld As String = "Held"
    Public Const StatusCancelled As String = "Cancelled"

    ''' <summary>
    ''' These reasons are written into SkipReason of voided rows and into the Voided event reason.
    ''' They tell a regeneration void apart from a void caused by the line leaving the prescription.
    ''' </summary>
    Private Const RegenerationReason As String = "أعيد توليد الجدول من وصفة معدلة"
    Private Const RemovedLineReason As String = "حُذف الدواء من الوصفة"

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>أوقات افتراضية حسب عدد مرات اليوم.</summary>
    Public Shared Function DefaultTimesFor(timesPerDay As Integer) As List(Of TimeSpan)
        ' Slots are fixed for one to four doses a day. Above four, the day is split evenly
        ' starting at 06:00 and wrapping past midnight. Example for 5: spacing = floor(1440/5) =
        ' 288 minutes, giving minute offsets 360, 648, 936, 1224 and 1512 mod 1440 = 72, which
        ' sort to 01:12, 06:00, 10:48, 15:36 and 20:24. Zero or negative input returns an empty
        ' list.
        Dim result As New List(Of TimeSpan)
        Select Case timesPerDay
            Case 1
                result.Add(New TimeSpan(9, 0, 0))
            Case 2
                result.AddRange({New TimeSpan(9, 0, 0), New TimeSpan(21, 0, 0)})
            Case 3
                result.AddRange({New TimeSpan(9, 0, 0), New TimeSpan(15, 0, 0), New TimeSpan(21, 0, 0)})
            Case 4
                result.AddRange({New TimeSpan(0, 0, 0), New TimeSpan(6, 0, 0), New TimeSpan(12, 0, 0), New TimeSpan(18, 0, 0)})
            Case Is > 4
                Dim spacing As Integer = CInt(Math.Floor(1440R / timesPerDay))
                For index As Integer = 0 To timesPerDay - 1
                    result.Add(TimeSpan.FromMinutes((360 + index * spacing) Mod 1440))
                Next
        End Select
        ' Sorting matters because BuildSchedule walks the slots in list order within each day and
        ' stops adding once the dose limit is reached.
        result.Sort()
        Return result
    End Function

    ''' <summary>تحويل نص أوقات مثل "09:00, 15:00" إلى قائمة أوقات.</summary>
    Public Shared Function ParseTimes(text As String) As List(Of TimeSpan)
        ' Null or blank text yields an empty list. BuildSchedule treats that as a count mismatch
        ' and substitutes the default slots whenever TimesPerDay is positive.
        Dim result As New List(Of TimeSpan)
        If String.IsNullOrWhiteSpace(text) Then Return result
        ' Commas, semicolons and spaces all separate entries. Each entry must read h:mm or hh:mm;
        ' anything else is silently dropped. Example: "15:00, 9:00;09:00" gives 09:00 and 15:00,
        ' because the second 09:00 is a duplicate.
        Dim parts = text.Split({","c, ";"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
        For Each part In parts
            Dim parsed As TimeSpan
            If TimeSpan.TryParseExact(part.Trim(), {"hh\:mm", "h\:mm"}, CultureInfo.InvariantCulture, parsed) AndAlso
               parsed.TotalHours < 24 AndAlso Not result.Contains(parsed) Then
                result.Add(parsed)
            End If
        Next
        result.Sort()
        Return result
    End Function

    ''' <summary>بناء قائمة جرعات الخط حسب المدة الصريحة، دون الوصول إلى قاعدة البيانات.</summary>
    Public Shared Function BuildSchedule(line As MedicalPrescriptionLinePlan,
                                         now As DateTime) As List(Of DateTime)
        ' Returns minute-precision doses in chronological order, capped at TimesPerDay ×
        ' DurationDays. As-needed lines get no doses, and stat lines get exactly one dose at the
        ' anchor.
        Dim result As New List(Of DateTime)
        If line Is Nothing OrElse line.IsAsNeeded Then Return result
        ' A line without an explicit start is anchored to the caller's now, so each later
        ' regeneration of such a line recomputes its times from the new now.
        Dim anchor As DateTime = If(line.StartAt, now)
        If line.IsStat Then
            result.Add(TrimSeconds(anchor))
            Return result
        End If
        If line.TimesPerDay <= 0 OrElse line.DurationDays <= 0 Then Return result
        Dim times = ParseTimes(line.DefaultTimes)
        ' Configured times are used only when their count equals TimesPerDay; otherwise the
        ' default slots for that count replace them.
        If times.Count <> line.TimesPerDay Then times = DefaultTimesFor(line.TimesPerDay)
        If times.Count = 0 Then Return result
        ' The number of doses is fixed, not the calendar span. Slots before the anchor minute on
        ' the first day are skipped and made up at the end. Example: two a day for three days,
        ' starting at 14:30 with slots 09:00 and 21:00, yields 21:00 on day one, both slots on
        ' days two and three, and 09:00 on day four: six doses in all.
        Dim limit As Integer = line.TimesPerDay * line.DurationDays
        Dim day = anchor.Date
        ' The loop walks at most 4000 days as a hard stop; it normally ends through the limit
        ' check below.
        For guard = 0 To 3999
            For Each doseTime In times
                Dim dose = day.Add(doseTime)
                If dose >= TrimSeconds(anchor) AndAlso result.Count < limit Then result.Add(dose)
            Next
            day = day.AddDays(1)
            If result.Count >= limit Then Exit For
        Next
        Return result
    End Function

    ''' <summary>
    ''' Drops seconds and smaller ticks, so anchors and now compare on whole minutes against the
    ''' minute-precision dose times.
    ''' </summary>
    Private Shared Function TrimSeconds(value As DateTime) As DateTime
        Return New DateTime(value.Year, value.Month, value.Day, value.Hour, value.Minute, 0)
    End Function

    ''' <summary>قراءة بنود الوصفة التي لها جدول علاجي: وقت الجرعة من الفرقة ومدة العلاج من الفترة الزمنية.</summary>
    Friend Shared Function ReadLinePlans(connection As SqlConnection,
                                         transaction As SqlTransaction,
                                         prescriptionId As Long) As List(Of MedicalPrescriptionLinePlan)
        ' Returns one plan per live prescription line that has a LineKey, in IDNumber order.
        ' Per-line PresTimesPerDay and PresDurationDays take precedence over the values looked up
        ' from the frequency and duration tables. A value missing everywhere becomes 0, which
        ' makes BuildSchedule produce no doses.
        Dim result As New List(Of MedicalPrescriptionLinePlan)
        ' The frequency lookup matches by code or by trimmed text, and the ORDER BY makes a code
        ' match win. The duration lookup matches on trimmed text only. OUTER APPLY keeps lines
        ' that match neither table.
        Using command As New SqlCommand(
            "SELECT v.PresLineKey,ISNULL(v.PresItemID,0) AS ItemID,ISNULL(v.MedicationName,N'') AS MedicationName," &
            "ISNULL(v.Dose,N'') AS Dose,ISNULL(v.Route,N'') AS Route,ISNULL(v.Frquency,N'') AS Frquency," &
            "ISNULL(v.PresTimesPerDay,ISNULL(f.TimesPerDay,0)) AS TimesPerDay," &
            "ISNULL(v.PresDurationDays,ISNULL(d.DurationDays,0)) AS DurationDays," &
            "ISNULL(f.DefaultTimes,N'') AS DefaultTimes,ISNULL(CONVERT(int,f.IsAsNeeded),0) AS IsAsNeeded,ISNULL(CONVERT(int,f.IsStat),0) AS IsStat,v.PresStartDate,v.PresStartTime " &
            "FROM dbo.TblPresVisit v " &
            "OUTER APPLY (SELECT TOP(1) * FROM dbo.TblPresFrquency x WHERE ISNULL(x.Del,0)=0 AND (x.FrequencyCode=v.PresFrequencyCode OR LTRIM(RTRIM(CONVERT(nvarchar(100),x.Frquency)))=LTRIM(RTRIM(CONVERT(nvarchar(100),v.Frquency)))) ORDER BY CASE WHEN x.FrequencyCode=v.PresFrequencyCode THEN 0 ELSE 1 END) f " &
            "OUTER APPLY (SELECT TOP(1) * FROM dbo.TblPresDuration y WHERE ISNULL(y.Del,0)=0 AND LTRIM(RTRIM(CONVERT(nvarchar(100),y.Duration)))=LTRIM(RTRIM(CONVERT(nvarchar(100),v.Duration)))) d " &
            "WHERE v.PrescriptionID=@pres AND v.PresLineKey IS NOT NULL AND ISNULL(v.Del,0)=0 " &
            "ORDER BY v.IDNumber", connection, transaction)
            command.Parameters.Add("@pres", SqlDbType.BigInt).Value = prescriptionId
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim plan As New MedicalPrescriptionLinePlan With {
                        .LineKey = reader.GetGuid(0),
                        .ItemID = AdmissionRoomChargeService.ToLong(reader("ItemID")),
                        .MedicationName = AdmissionRoomChargeService.ToText(reader("MedicationName")),
                        .Dose = AdmissionRoomChargeService.ToText(reader("Dose")),
                        .Route = AdmissionRoomChargeService.ToText(reader("Route")),
                        .FrequencyText = AdmissionRoomChargeService.ToText(reader("Frquency")),
                        .TimesPerDay = CInt(AdmissionRoomChargeService.ToLong(reader("TimesPerDay"))),
                        .DurationDays = CInt(AdmissionRoomChargeService.ToLong(reader("DurationDays"))),
                        .DefaultTimes = AdmissionRoomChargeService.ToText(reader("DefaultTimes")),
                        .IsAsNeeded = AdmissionRoomChargeService.ToLong(reader("IsAsNeeded")) = 1,
                        .IsStat = AdmissionRoomChargeService.ToLong(reader("IsStat")) = 1
                    }
                    ' A start date without a time anchors at midnight of that date. With no start
                    ' date, StartAt stays unset and BuildSchedule falls back to now.
                    If Not IsDBNull(reader("PresStartDate")) Then
                        Dim startAt = CType(Convert.ToDateTime(reader("PresStartDate"), CultureInfo.InvariantCulture).Date, DateTime)
                        If Not IsDBNull(reader("PresStartTime")) Then startAt = startAt.Add(DirectCast(reader("PresStartTime"), TimeSpan))
                        plan.StartAt = startAt
                    End If
                    result.Add(plan)
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>يولّد أو يعيد توليد جدول العلاج Due-only لرأس وصفة معين بشكل Idempotent.</summary>
    Friend Shared Function Generate(connection As SqlConnection,
                                    transaction As SqlTransaction,
                                    prescriptionId As Long,
                                    userNo As Long,
                                    now As DateTime) As MedicalChartGenerationResult
        ' Must run inside the caller's transaction. The UPDLOCK, HOLDLOCK reads below keep the
        ' header and schedule rows locked until that transaction ends, so a second generation for
        ' the same prescription waits at the header read.
        Dim result As New MedicalChartGenerationResult()
        Dim row As DataRow
        Using command As New SqlCommand(
            "SELECT PrescriptionID,SickNo,ISNULL(EnterNo,0) AS EnterNo,ISNULL(EncounterID,0) AS EncounterID,ChartVersion " &
            "FROM dbo.TblMedicalPrescription WITH (UPDLOCK,HOLDLOCK) " &
            "WHERE PrescriptionID=@pres AND Del=0", connection, transaction)
            command.Parameters.Add("@pres", SqlDbType.BigInt).Value = prescriptionId
            Using adapter As New SqlDataAdapter(command)
                Using prescriptionTable As New DataTable()
                    adapter.Fill(prescriptionTable)
                    ' A missing or deleted header raises an error rather than returning an empty
                    ' result.
                    If prescriptionTable.Rows.Count = 0 Then Throw New InvalidOperationException("رأس الوصفة غير موجود.")
                    row = prescriptionTable.Rows(0)
                End Using
            End Using
        End Using
        Dim sickNo = AdmissionRoomChargeService.ToLong(row("SickNo"))
        Dim enterNo = AdmissionRoomChargeService.ToLong(row("EnterNo"))
        Dim encounterId = AdmissionRoomChargeService.ToLong(row("EncounterID"))
        Dim expectedVersion = CInt(AdmissionRoomChargeService.ToLong(row("ChartVersion")))
        Dim trimmedNow = TrimSeconds(now)
        ' Only admissions (EnterNo > 0) get a chart. For any other prescription the result returns
        ' with IsInpatient false, and nothing further is read or written.
        result.IsInpatient = enterNo > 0
        If Not result.IsInpatient Then Return result

        Dim plans = ReadLinePlans(connection, transaction, prescriptionId)

        ' All live schedule rows of the prescription, in every status, are loaded once and then
        ' split per line in memory.
        Dim history As New DataTable()
        Using command As New SqlCommand(
            "SELECT IDNumber,LineKey,ScheduledDate,ScheduledTime,Status,ISNULL(Dose,N'') AS Dose,ISNULL(Route,N'') AS Route,ISNULL(MedicationName,N'') AS MedicationName " &
            "FROM dbo.TblMedicalMedicationSchedule WITH (UPDLOCK,HOLDLOCK) " &
            "WHERE PrescriptionID=@pres AND Del=0", connection, transaction)
            command.Parameters.Add("@pres", SqlDbType.BigInt).Value = prescriptionId
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(history)
            End Using
        End Using

        ' First pass: Due rows whose LineKey no longer belongs to any current plan are voided with
        ' the removed-line reason. Rows in other statuses remain as recorded history.
        Dim activeLineKeys As New HashSet(Of Guid)(plans.Select(Function(p) p.LineKey))
        For Each activeRow As DataRow In history.Rows
            Dim lineKey = DirectCast(activeRow("LineKey"), Guid)
            If activeLineKeys.Contains(lineKey) OrElse
               Not String.Equals(Convert.ToString(activeRow("Status"), CultureInfo.InvariantCulture), StatusDue, StringComparison.Ordinal) Then
                Continue For
            End If
            VoidDose(connection, transaction, AdmissionRoomChargeService.ToLong(activeRow("IDNumber")), prescriptionId, userNo, RemovedLineReason)
            result.Voided += 1
        Next

        For Each plan In plans
            Dim dosesOfPlan = BuildSchedule(plan, now)

            ' Lines that should have doses but produce none, for example because of a missing
            ' frequency or duration, are reported by medication name so the caller can warn.
            If dosesOfPlan.Count = 0 AndAlso Not plan.IsAsNeeded Then result.Unscheduled.Add(plan.MedicationName)

            Dim existingRows = history.AsEnumerable().Where(Function(r) DirectCast(r("LineKey"), Guid) = plan.LineKey).ToList()
            ' A line with no rows yet is pristine, and all its generated doses are inserted,
            ' including ones already in the past. A line being regenerated only gains doses from
            ' now on.
            Dim pristine = existingRows.Count = 0
            Dim presentDoses As New HashSet(Of DateTime)
            ' Each existing row is classified. Non-Due rows are left untouched and block
            ' reinsertion at their time. Past Due rows are kept. A future Due row is kept only if
            ' its time is still in the new schedule and its dose, route and medication name are
            ' unchanged after trimming. Every other Due row is voided so a fresh row can take its
            ' place.
            For Each existingRow In existingRows
                Dim doseAt = Convert.ToDateTime(existingRow("ScheduledDate"), CultureInfo.InvariantCulture).Date.Add(DirectCast(existingRow("ScheduledTime"), TimeSpan))
                Dim existingStatus = Convert.ToString(existingRow("Status"), CultureInfo.InvariantCulture)
                Dim sameLine As Boolean = String.Equals(Convert.ToString(existingRow("Dose"), CultureInfo.InvariantCulture).Trim(), plan.Dose.Trim(), StringComparison.Ordinal) AndAlso
                                          String.Equals(Convert.ToString(existingRow("Route"), CultureInfo.InvariantCulture).Trim(), plan.Route.Trim(), StringComparison.Ordinal) AndAlso
                                          String.Equals(Convert.ToString(existingRow("MedicationName"), CultureInfo.InvariantCulture).Trim(), plan.MedicationName.Trim(), StringComparison.Ordinal)

                ' Non-Due rows are not added to Kept, so Kept counts only Due rows left in place.
                If Not String.Equals(existingStatus, StatusDue, StringComparison.Ordinal) Then
                    presentDoses.Add(doseAt) : Continue For
                End If
                If doseAt < trimmedNow Then
                    presentDoses.Add(doseAt) : result.Kept += 1 : Continue For
                End If
                ' Example: changing the dose text from 500 mg to 1 g voids every future Due row of
                ' the line and reinserts rows at the same times with the new text. Past Due rows
                ' keep the old text.
                If dosesOfPlan.Contains(doseAt) AndAlso sameLine Then
                    presentDoses.Add(doseAt) : result.Kept += 1 : Continue For
                End If

                VoidDose(connection, transaction, AdmissionRoomChargeService.ToLong(existingRow("IDNumber")), prescriptionId, userNo, RegenerationReason)
                result.Voided += 1
            Next

            ' presentDoses prevents a second row at a time already held by a given, skipped, held,
            ' cancelled or kept dose.
            For Each dose In dosesOfPlan
                If presentDoses.Contains(dose) Then Continue For
                If pristine OrElse dose >= trimmedNow Then
                    InsertDose(connection, transaction, prescriptionId, plan, sickNo, enterNo, encounterId, dose, userNo)
                    result.Inserted += 1
                End If
            Next
        Next

        ' A rerun over unchanged data inserts and voids nothing, so the version and the audit
        ' trail stay untouched; this is what makes repeated calls harmless.
        If result.Inserted > 0 OrElse result.Voided > 0 Then
            Using command As New SqlCommand(
                "UPDATE dbo.TblMedicalPrescription SET ChartVersion=ChartVersion+1,ChartGeneratedAt=SYSDATETIME()," &
                "EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) " &
                "WHERE PrescriptionID=@pres AND ChartVersion=@version", connection, transaction)
                command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                command.Parameters.Add("@pres", SqlDbType.BigInt).Value = prescriptionId
                command.Parameters.Add("@version", SqlDbType.Int).Value = expectedVersion
                ' The version check is optimistic. If ChartVersion no longer equals the value read
                ' earlier, the update touches no row and a DBConcurrencyException is thrown,
                ' leaving rollback to the caller.
                If command.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("تغير جدول العلاج من نافذة أخرى؛ أعد فتح الوصفة.")
            End Using
            ' The chart-level event uses schedule id 0, which is stored as NULL. It is named
            ' Generated only when the version read was 0.
            EventRow(connection, transaction, 0, prescriptionId, If(expectedVersion = 0, "Generated", "Regenerated"), Nothing, Nothing,
                     String.Format(CultureInfo.InvariantCulture, "inserted={0}; voided={1}; kept={2}", result.Inserted, result.Voided, result.Kept), userNo)
        End If

        Return result
    End Function

    Private Shared Sub InsertDose(connection As SqlConnection, transaction As SqlTransaction, prescriptionId As Long,
                                  plan As MedicalPrescriptionLinePlan, sickNo As Long, enterNo As Long,
                                  encounterId As Long, at As DateTime, userNo As Long)
        ' Zero EnterNo, EncounterID and ItemID are stored as NULL through NULLIF. New rows always
        ' start as Due and not deleted.
        Using command As New SqlCommand(
            "INSERT dbo.TblMedicalMedicationSchedule(PrescriptionID,LineKey,SickNo,EnterNo,EncounterID,ItemID," &
            "MedicationName,Dose,Route,ScheduledDate,ScheduledTime,Status,SaveUser,SaveDate,SaveTime,Del) " &
            "VALUES(@pres,@line,@sick,NULLIF(@enter,0),NULLIF(@encounter,0),NULLIF(@item,0),@name,@dose,@route," &
            "@date,@time,N'Due',@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, transaction)
            command.Parameters.Add("@pres", SqlDbType.BigInt).Value = prescriptionId
            command.Parameters.Add("@line", SqlDbType.UniqueIdentifier).Value = plan.LineKey
            command.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
            command.Parameters.Add("@enter", SqlDbType.BigInt).Value = enterNo
            command.Parameters.Add("@encounter", SqlDbType.BigInt).Value = encounterId
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = plan.ItemID
            ' Texts are trimmed and cut to the declared parameter sizes of 400 and 200 characters.
            command.Parameters.Add("@name", SqlDbType.NVarChar, 400).Value = Left400(plan.MedicationName)
            command.Parameters.Add("@dose", SqlDbType.NVarChar, 200).Value = Left200(plan.Dose)
            command.Parameters.Add("@route", SqlDbType.NVarChar, 200).Value = Left200(plan.Route)
            ' Date and time are stored in separate columns; Generate and both loaders recombine
            ' them.
            command.Parameters.Add("@date", SqlDbType.Date).Value = at.Date
            command.Parameters.Add("@time", SqlDbType.Time).Value = at.TimeOfDay
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            command.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub VoidDose(connection As SqlConnection, transaction As SqlTransaction,
                                scheduleId As Long, prescriptionId As Long, userNo As Long, reason As String)
        ' Voiding is a soft delete that reuses SkipReason to hold the void reason. The Status and
        ' Del conditions make it a no-op for a dose that has already left Due or been deleted.
        Using command As New SqlCommand(
            "UPDATE dbo.TblMedicalMedicationSchedule SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE())," &
            "DeleteTime=CONVERT(time(7),GETDATE()),SkipReason=@reason " &
            "WHERE IDNumber=@id AND Status=N'Due' AND Del=0", connection, transaction)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            command.Parameters.Add("@reason", SqlDbType.NVarChar, 500).Value = reason
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = scheduleId
            ' The Voided event is written only when exactly one row changed, so a no-op leaves no
            ' audit row.
            If command.ExecuteNonQuery() = 1 Then EventRow(connection, transaction, scheduleId, prescriptionId, "Voided", StatusDue, Nothing, reason, userNo)
        End Using
    End Sub

    ''' <summary>
    ''' Appends one audit row. A scheduleId of 0 becomes NULL for chart-level events, and Nothing
    ''' strings become NULL. The reason is nvarchar(max), so the combined reasons built by
    ''' ChangeStatus fit.
    ''' </summary>
    Friend Shared Sub EventRow(connection As SqlConnection, transaction As SqlTransaction, scheduleId As Long,
                               prescriptionId As Long, eventType As String,
                               oldStatus As String, newStatus As String, reason As String, userNo As Long)
        Using command As New SqlCommand(
            "INSERT dbo.TblMedicalMedicationEvent(ScheduleID,PrescriptionID,EventType,OldStatus,NewStatus,Reason,CreatedAt,CreatedBy) " &
            "VALUES(NULLIF(@schedule,0),@pres,@type,@old,@new,@reason,SYSDATETIME(),@user)", connection, transaction)
            command.Parameters.Add("@schedule", SqlDbType.BigInt).Value = scheduleId
            command.Parameters.Add("@pres", SqlDbType.BigInt).Value = prescriptionId
            command.Parameters.Add("@type", SqlDbType.NVarChar, 40).Value = eventType
            command.Parameters.Add("@old", SqlDbType.NVarChar, 20).Value =
                If(oldStatus Is Nothing, DirectCast(DBNull.Value, Object), oldStatus)
            command.Parameters.Add("@new", SqlDbType.NVarChar, 20).Value =
                If(newStatus Is Nothing, DirectCast(DBNull.Value, Object), newStatus)
            command.Parameters.Add("@reason", SqlDbType.NVarChar, -1).Value =
                If(reason Is Nothing, DirectCast(DBNull.Value, Object), reason)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Records a dose as given at givenAt; the dose must currently be Due. Like every entry point
    ''' below, it returns an empty string on success or a user-facing message otherwise.
    ''' </summary>
    Public Shared Function MarkGiven(connectionString As String, scheduleId As Long, userNo As Long, givenAt As DateTime, note As String) As String
        Return ChangeStatus(connectionString, scheduleId, userNo, StatusGiven, givenAt, note, Nothing, Nothing, Nothing)
    End Function

    Public Shared Function MarkSkipped(connectionString As String, scheduleId As Long, userNo As Long, reason As String) As String
        ' Skip, hold, cancel and undo all require a non-blank reason. The check returns a message
        ' instead of throwing, and the recorded time is the local clock.
        If String.IsNullOrWhiteSpace(reason) Then Return "اكتب سبب التخطي."
        Return ChangeStatus(connectionString, scheduleId, userNo, StatusSkipped, DateTime.Now, Nothing, reason, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Only Due doses can be held; ResumeDose and ResumeDoseWithReason are the way back to Due.
    ''' </summary>
    Public Shared Function MarkHeld(connectionString As String, scheduleId As Long, userNo As Long, reason As String) As String
        If String.IsNullOrWhiteSpace(reason) Then Return "اكتب سبب الإيقاف."
        Return ChangeStatus(connectionString, scheduleId, userNo, StatusHeld, DateTime.Now, Nothing, reason, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Cancelling is allowed from Due or Held and logs a Cancelled event.
    ''' </summary>
    Public Shared Function MarkCancelled(connectionString As String, scheduleId As Long, userNo As Long, reason As String) As String
        If String.IsNullOrWhiteSpace(reason) Then Return "اكتب سبب الإلغاء."
        Return ChangeStatus(connectionString, scheduleId, userNo, StatusCancelled, DateTime.Now, Nothing, reason, {StatusDue, StatusHeld}, StatusCancelled)
    End Function

    Public Shared Function ResumeDose(connectionString As String, scheduleId As Long, userNo As Long) As String
        ' Resumes with the fixed resume text and no user reason.
        Return ResumeDoseWithReason(connectionString, scheduleId, userNo, Nothing)
    End Function

    Public Shared Function ResumeDoseWithReason(connectionString As String, scheduleId As Long, userNo As Long, reason As String) As String
        ' Only Held doses can be resumed, and the event is logged as Resumed. A user reason is cut
        ' to 200 characters and appended after the fixed resume text.
        Dim resumeReason As String = "استئناف الجرعة الموقوفة"
        If Not String.IsNullOrWhiteSpace(reason) Then resumeReason = resumeReason & " : " & Left200(reason)
        Return ChangeStatus(connectionString, scheduleId, userNo, StatusDue, DateTime.Now, Nothing, resumeReason, {StatusHeld}, "Resumed")
    End Function

    ''' <summary>
    ''' Returns a given, skipped or cancelled dose to Due and logs Reverted. Held doses are not
    ''' accepted here.
    ''' </summary>
    Public Shared Function Undo(connectionString As String, scheduleId As Long, userNo As Long, reason As String) As String
        If String.IsNullOrWhiteSpace(reason) Then Return "اكتب سبب التراجع."
        Return ChangeStatus(connectionString, scheduleId, userNo, StatusDue, DateTime.Now, Nothing, reason, {StatusGiven, StatusSkipped, StatusCancelled}, "Reverted")
    End Function

    Private Shared Function ChangeStatus(connectionString As String, scheduleId As Long, userNo As Long, newStatus As String,
                                         at As DateTime, note As String, reason As String,
                                         Optional allowedFrom As String() = Nothing,
                                         Optional eventType As String = Nothing) As String
        ' Rejected changes return a message, while database errors propagate as exceptions.
        ' Without allowedFrom, only Due is accepted as the starting status; without eventType, the
        ' event is named after newStatus.
        If scheduleId <= 0 Then Return "اختر الجرعة أولًا."
        If allowedFrom Is Nothing Then allowedFrom = {StatusDue}
        Dim toDue As Boolean = String.Equals(newStatus, StatusDue, StringComparison.Ordinal)
        ' Each status change uses its own connection and transaction, committed only after both
        ' the update and the event row succeed.
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction()
                Dim prescriptionId As Long
                Dim oldStatus As String = ""
                Dim previousInfo As String = ""
                Dim eventReason As String
                ' The row is read under UPDLOCK, HOLDLOCK, so a competing change on the same dose
                ' waits until this transaction ends. The previous giver, given time and skip
                ' reason are captured for the audit text when the change goes back to Due.
                Using command As New SqlCommand(
                    "SELECT s.Status,ISNULL(u.UserName,N'') AS GivenBy," &
                    "CASE WHEN s.GivenDate IS NULL THEN N'' ELSE CONVERT(nvarchar(16),CAST(s.GivenDate AS datetime)+CAST(ISNULL(s.GivenTime,CAST('00:00' AS time)) AS datetime),120) END AS GivenAt," &
                    "ISNULL(s.SkipReason,N'') AS SkipReason " &
                    "FROM dbo.TblMedicalMedicationSchedule s WITH (UPDLOCK,HOLDLOCK) " &
                    "LEFT JOIN dbo.TblUser u ON u.UserNo=s.GivenUser " &
                    "WHERE s.IDNumber=@id AND s.Del=0", connection, transaction)
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = scheduleId
                    Using reader = command.ExecuteReader()
                        If reader.Read() Then
                            oldStatus = Convert.ToString(reader("Status"), CultureInfo.InvariantCulture)
                            ' previousInfo takes the form "GivenBy GivenAt | SkipReason". GivenAt
                            ' is a 16-character style-120 timestamp, and the separator appears
                            ' only when a skip reason exists.
                            previousInfo = (Convert.ToString(reader("GivenBy"), CultureInfo.InvariantCulture) & " " &
                                            Convert.ToString(reader("GivenAt"), CultureInfo.InvariantCulture)).Trim() &
                                           If(Convert.ToString(reader("SkipReason"), CultureInfo.InvariantCulture) <> "",
                                              " | " & Convert.ToString(reader("SkipReason"), CultureInfo.InvariantCulture), "")
                        End If
                    End Using
                End Using

                ' An empty oldStatus means the row is missing or deleted. Both that case and a
                ' disallowed status are reported as a concurrent change after an explicit
                ' rollback.
                If oldStatus = "" OrElse Not allowedFrom.Contains(oldStatus, StringComparer.Ordinal) Then
                    transaction.Rollback()
                    Return "سبق تغيير حالة هذه الجرعة من مستخدم آخر؛ حدّث القائمة."
                End If

                ' Moving to Due clears GivenUser, GivenDate, GivenTime and SkipReason. Any other
                ' status stamps the acting user and at, truncated to the minute. Note is
                ' overwritten only when a non-blank note is passed.
                Using command As New SqlCommand(
                    "UPDATE dbo.TblMedicalMedicationSchedule SET Status=@status,GivenUser=@givenUser,GivenDate=@date,GivenTime=@time," &
                    "Note=ISNULL(@note,Note),SkipReason=@reason,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) " &
                    "OUTPUT INSERTED.PrescriptionID " &
                    "WHERE IDNumber=@id AND Status=@old AND Del=0", connection, transaction)
                    command.Parameters.Add("@status", SqlDbType.NVarChar, 20).Value = newStatus
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                    command.Parameters.Add("@givenUser", SqlDbType.BigInt).Value =
                        If(toDue, DBNull.Value, DirectCast(userNo, Object))
                    command.Parameters.Add("@date", SqlDbType.Date).Value =
                        If(toDue, DBNull.Value, DirectCast(at.Date, Object))
                    command.Parameters.Add("@time", SqlDbType.Time).Value =
                        If(toDue, DBNull.Value, DirectCast(New TimeSpan(at.Hour, at.Minute, 0), Object))
                    command.Parameters.Add("@note", SqlDbType.NVarChar, 1000).Value =
                        If(Not String.IsNullOrWhiteSpace(note), DirectCast(note.Trim(), Object), DBNull.Value)
                    command.Parameters.Add("@reason", SqlDbType.NVarChar, 500).Value =
                        If(Not toDue AndAlso Not String.IsNullOrWhiteSpace(reason), DirectCast(reason.Trim(), Object), DBNull.Value)
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = scheduleId
                    command.Parameters.Add("@old", SqlDbType.NVarChar, 20).Value = oldStatus
                    prescriptionId = AdmissionRoomChargeService.ToLong(command.ExecuteScalar())
                End Using

                ' A non-positive prescriptionId is taken to mean that no row was updated.
                If prescriptionId <= 0 Then
                    transaction.Rollback()
                    Return "سبق تسجيل هذه الجرعة من مستخدم آخر؛ حدّث القائمة."
                End If

                ' The event reason falls back to the note when no reason is given. When a change
                ' returns a dose to Due, the old status and previousInfo are appended in brackets,
                ' so the audit keeps what was undone.
                eventReason = If(reason, note)
                If toDue AndAlso previousInfo <> "" Then
                    eventReason = eventReason & " [كانت " & oldStatus & ": " & previousInfo & "]"
                End If
                EventRow(connection, transaction, scheduleId, prescriptionId, If(eventType, newStatus), oldStatus, newStatus, eventReason, userNo)
                transaction.Commit()
            End Using
        End Using
        Return ""
    End Function

    Public Shared Function LoadStationDoses(connectionString As String, eiadaNo As Long, enterNo As Long,
                                            mode As Integer, overdueMinutes As Integer, windowMinutes As Integer) As DataTable
        ' mode selects the view. Mode 0 shows Due doses from overdueMinutes in the past up to
        ' windowMinutes ahead, mode 1 shows Due doses more than overdueMinutes late, mode 2 shows
        ' every status scheduled today, and any other value adds no filter. Example with overdue
        ' 60 and window 30 at 10:00: mode 0 shows Due doses scheduled from 09:00 to 10:30, and
        ' mode 1 shows those before 09:00.
        Dim filter As String
        Select Case mode
            Case 0
                filter = " AND s.Status=N'Due' AND x.At<=DATEADD(minute,@window,GETDATE()) AND DATEADD(minute,@overdue,x.At)>=GETDATE()"
            Case 1
                filter = " AND s.Status=N'Due' AND DATEADD(minute,@overdue,x.At)<GETDATE()"
            Case 2
                filter = " AND s.ScheduledDate=CONVERT(date,GETDATE())"
            Case Else
                filter = ""
        End Select
        ' Only doses of admissions that are neither deleted nor exited appear, and an eiadaNo or
        ' enterNo of 0 removes that restriction. StatusText labels a Due dose overdue or due using
        ' the same threshold as IsOverdue. StartAt is a window function evaluated after the WHERE,
        ' so it is the earliest dose of the line among the returned rows.
        Dim sql As String =
            "SELECT s.IDNumber,s.PrescriptionID,s.SickNo,ISNULL(k.SickName,N'') AS SickName,ISNULL(k.SickBarcode,N'') AS SickBarcode," &
            "s.EnterNo,ISNULL(e.EiadaNo,0) AS EiadaNo,ISNULL(c.EiadaName,N'') AS EiadaName,ISNULL(e.RoomNo,N'') AS RoomNo," &
            "ISNULL(e.BedNo,N'') AS BedNo,ISNULL(r.ItemName,N'') AS RoomName,ISNULL(s.MedicationName,N'') AS MedicationName," &
            "ISNULL(s.Dose,N'') AS Dose,ISNULL(s.Route,N'') AS Route,s.ScheduledDate,x.At AS ScheduledAt,s.Status," &
            "CASE s.Status WHEN N'Given' THEN N'أُعطيت' WHEN N'Skipped' THEN N'تخطي' WHEN N'Held' THEN N'موقوفة' WHEN N'Cancelled' THEN N'ملغاة' " &
            "ELSE CASE WHEN DATEADD(minute,@overdue,x.At)<GETDATE() THEN N'متأخرة' ELSE N'مستحقة' END END AS StatusText," &
            "CASE WHEN s.Status=N'Due' AND DATEADD(minute,@overdue,x.At)<GETDATE() THEN 1 ELSE 0 END AS IsOverdue," &
            "ISNULL(u.UserName,N'') AS GivenBy," &
            "CASE WHEN s.GivenDate IS NULL THEN NULL ELSE CAST(s.GivenDate AS datetime)+CAST(ISNULL(s.GivenTime,CAST('00:00' AS time)) AS datetime) END AS GivenAt," &
            "ISNULL(s.SkipReason,N'') AS SkipReason,ISNULL(s.Note,N'') AS Note," &
            "MIN(x.At) OVER (PARTITION BY s.PrescriptionID,s.LineKey) AS StartAt " &
            "FROM dbo.TblMedicalMedicationSchedule s " &
            "CROSS APPLY (SELECT CAST(s.ScheduledDate AS datetime)+CAST(s.ScheduledTime AS datetime) AS At) x " &
            "JOIN dbo.TblEwa e ON e.EnterNo=s.EnterNo AND ISNULL(e.Del,0)<>1 AND ISNULL(e.FileExit,0)<>1 " &
            "LEFT JOIN dbo.TblSick k ON k.SickNo=s.SickNo " &
            "LEFT JOIN dbo.TblEiada c ON c.EiadaNo=e.EiadaNo " &
            "LEFT JOIN dbo.TblItem r ON r.ItemID=e.ItemID " &
            "LEFT JOIN dbo.TblUser u ON u.UserNo=s.GivenUser " &
            "WHERE s.Del=0 AND (@eiada=0 OR e.EiadaNo=@eiada) AND (@enter=0 OR s.EnterNo=@enter)" & filter &
            " ORDER BY x.At,c.EiadaName,e.BedNo"
        Using connection As New SqlConnection(connectionString)
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = 30
                command.Parameters.Add("@eiada", SqlDbType.BigInt).Value = eiadaNo
                command.Parameters.Add("@enter", SqlDbType.BigInt).Value = enterNo
                command.Parameters.Add("@overdue", SqlDbType.Int).Value = overdueMinutes
                command.Parameters.Add("@window", SqlDbType.Int).Value = windowMinutes
                Using adapter As New SqlDataAdapter(command)
                    Dim table As New DataTable()
                    adapter.Fill(table)
                    Return table
                End Using
            End Using
        End Using
    End Function

    Public Shared Function LoadPatientChart(connectionString As String, enterNo As Long, fromDate As DateTime,
                                            toDate As DateTime, overdueMinutes As Integer) As DataTable
        ' Returns all live doses of one admission whose ScheduledDate lies between fromDate and
        ' toDate inclusive; the Date parameters drop any time of day. StatusText, IsOverdue and
        ' StartAt follow LoadStationDoses, with StartAt again limited to the rows in range.
        Dim sql As String =
            "SELECT s.IDNumber,s.PrescriptionID,s.ScheduledDate,CAST(s.ScheduledDate AS datetime)+CAST(s.ScheduledTime AS datetime) AS ScheduledAt," &
            "ISNULL(s.MedicationName,N'') AS MedicationName,ISNULL(s.Dose,N'') AS Dose,ISNULL(s.Route,N'') AS Route,s.Status," &
            "CASE s.Status WHEN N'Given' THEN N'أُعطيت' WHEN N'Skipped' THEN N'تخطي' WHEN N'Held' THEN N'موقوفة' WHEN N'Cancelled' THEN N'ملغاة' " &
            "ELSE CASE WHEN DATEADD(minute,@overdue,CAST(s.ScheduledDate AS datetime)+CAST(s.ScheduledTime AS datetime))<GETDATE() THEN N'متأخرة' ELSE N'مستحقة' END END AS StatusText," &
            "CASE WHEN s.Status=N'Due' AND DATEADD(minute,@overdue,CAST(s.ScheduledDate AS datetime)+CAST(s.ScheduledTime AS datetime))<GETDATE() THEN 1 ELSE 0 END AS IsOverdue," &
            "ISNULL(u.UserName,N'') AS GivenBy," &
            "CASE WHEN s.GivenDate IS NULL THEN NULL ELSE CAST(s.GivenDate AS datetime)+CAST(ISNULL(s.GivenTime,CAST('00:00' AS time)) AS datetime) END AS GivenAt," &
            "ISNULL(s.SkipReason,N'') AS SkipReason,ISNULL(s.Note,N'') AS Note," &
            "MIN(CAST(s.ScheduledDate AS datetime)+CAST(s.ScheduledTime AS datetime)) OVER (PARTITION BY s.PrescriptionID,s.LineKey) AS StartAt " &
            "FROM dbo.TblMedicalMedicationSchedule s " &
            "LEFT JOIN dbo.TblUser u ON u.UserNo=s.GivenUser " &
            "WHERE s.Del=0 AND s.EnterNo=@enter AND s.ScheduledDate BETWEEN @from AND @to " &
            "ORDER BY s.ScheduledDate,s.ScheduledTime,s.MedicationName"
        Using connection As New SqlConnection(connectionString)
            Using command As New SqlCommand(sql, connection)
                command.Parameters.Add("@enter", SqlDbType.BigInt).Value = enterNo
                command.Parameters.Add("@from", SqlDbType.Date).Value = fromDate
                command.Parameters.Add("@to", SqlDbType.Date).Value = toDate
                command.Parameters.Add("@overdue", SqlDbType.Int).Value = overdueMinutes
                Using adapter As New SqlDataAdapter(command)
                    Dim table As New DataTable()
                    adapter.Fill(table)
                    Return table
                End Using
            End Using
        End Using
    End Function

    Private Shared Function Left400(value As String) As String
        Dim text = If(value, "").Trim()
        Return If(text.Length <= 400, text, text.Substring(0, 400))
    End Function

    ''' <summary>
    ''' Same rule with a 200-character cap. It is used for dose, route and the user part of a resume
    ''' reason.
    ''' </summary>
    Private Shared Function Left200(value As String) As String
        Dim text = If(value, "").Trim()
        Return If(text.Length <= 200, text, text.Substring(0, 200))
    End Function

End Class
