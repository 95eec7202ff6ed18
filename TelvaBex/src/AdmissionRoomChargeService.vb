' Reads and updates inpatient admission records, room beds and room-charge invoice links in SQL
' Server, and computes billable stay units. Every public method opens its own connection from the
' given connection string and closes it before returning, so calls share no connection or
' transaction. Shared state is limited to a process-wide cache of column-existence answers.
' Optional columns such as RoomInvoiceID or RoomCareType are probed first and replaced by constant
' zero columns when absent, so readers always find the same column names. Write methods return an
' empty string on success and a user-facing message otherwise, so callers test for an empty
' result.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class AdmissionRoomChargeService
    ''' <summary>
    ''' Care-type codes compared against the RoomCareType value read from the room item; only
    ''' RoomCareBedHourly changes how units are counted, and the others only change the display
    ''' name.
    ''' </summary>
    Public Const RoomCareOrdinary As Integer = 0
    Public Const RoomCareBedHourly As Integer = 1
    Public Const RoomCareVip As Integer = 2
    Public Const RoomCareIcuChildren As Integer = 3
    Public Const RoomCareIcuAdults As Integer = 4
    ''' <summary>
    ''' Guards ColumnAnswerCache, which is shared by all threads and keyed per connection string.
    ''' </summary>
    Private Shared ReadOnly ColumnAnswerLock As New Object()
    Private Shared ReadOnly ColumnAnswerCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Counts started 24-hour periods between admission and exit, with a floor of one. For example,
    ''' 25 hours gives 1.04 days, which rounds up to 2. Zero elapsed time still gives 1. Fractional
    ''' days always round up, never down. Throws when exit precedes entry.
    ''' </summary>
    Public Shared Function ComputeDays(enterAt As Date, exitAt As Date, Optional cutoff As TimeSpan? = Nothing) As Integer
        If exitAt < enterAt Then Throw New ArgumentException("وقت/تاريخ الخروج أقل من الدخول")
        Return Math.Max(1, CInt(Math.Ceiling((exitAt - enterAt).TotalDays)))
    End Function

    ''' <summary>
    ''' Returns billable units for the care type: started hours for hourly beds (90 minutes gives 2)
    ''' and days from ComputeDays for everything else. Both paths return at least 1.
    ''' </summary>
    Public Shared Function ComputeUnits(enterAt As Date, exitAt As Date, careType As Integer) As Integer
        If exitAt < enterAt Then Throw New ArgumentException("وقت/تاريخ الخروج أقل من الدخول")
        If careType = RoomCareBedHourly Then
            Return Math.Max(1, CInt(Math.Ceiling((exitAt - enterAt).TotalHours)))
        End If
        Return ComputeDays(enterAt, exitAt)
    End Function

    ''' <summary>
    ''' Any code outside the named constants, including RoomCareOrdinary, falls to the ordinary-room
    ''' label, so unknown database values still display.
    ''' </summary>
    Public Shared Function CareTypeName(careType As Integer) As String
        Select Case careType
            Case RoomCareBedHourly : Return "سرير بالساعة"
            Case RoomCareVip : Return "VIP باليوم"
            Case RoomCareIcuChildren : Return "عناية أطفال باليوم"
            Case RoomCareIcuAdults : Return "عناية كبار باليوم"
            Case Else : Return "غرفة عادية باليوم"
        End Select
    End Function

    ''' <summary>
    ''' Gives the unit label matching ComputeUnits: hour for hourly beds, day otherwise.
    ''' </summary>
    Public Shared Function CareUnitName(careType As Integer) As String
        Return If(careType = RoomCareBedHourly, "الساعة", "اليوم")
    End Function

    ''' <summary>
    ''' Loads one non-deleted admission with patient, department, doctor and room details. Returns
    ''' Nothing for a non-positive number or when no row matches. The room price comes from the room
    ''' item's ItemSar, not from the admission row.
    ''' </summary>
    Public Shared Function ReadAdmission(connectionString As String, enterNo As Long) As AdmissionInfo
        If enterNo <= 0 Then Return Nothing
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' When the invoice-link columns do not exist, constants are selected under the same
            ' aliases, so the reader lookups below never fail on a missing column.
            Dim invoiceSource As String = If(HasColumnCached(cn, "TblEwa", "RoomInvoiceID"),
                "ISNULL(a.RoomInvoiceID,0) AS RoomInvoiceID,ISNULL(a.RoomInvoiceDocumentType,0) AS RoomInvoiceDocumentType,ISNULL(a.RoomInvoiceDays,0) AS RoomInvoiceDays",
                "CAST(0 AS bigint) AS RoomInvoiceID,CAST(0 AS bigint) AS RoomInvoiceDocumentType,0 AS RoomInvoiceDays")
            ' RoomCareType lives on the room item (alias r) while RoomChargeUnit lives on the
            ' admission (alias a); each is checked independently and defaults to 0.
            Dim careSource As String = (If(HasColumnCached(cn, "TblItem", "RoomCareType"), "ISNULL(r.RoomCareType,0) AS RoomCareType", "0 AS RoomCareType"))
            careSource += "," & (If(HasColumnCached(cn, "TblEwa", "RoomChargeUnit"), "ISNULL(a.RoomChargeUnit,0) AS RoomChargeUnit", "0 AS RoomChargeUnit"))
            Dim sql As String =
                "SELECT a.EnterNo,a.SickNo,ISNULL(s.SickName,N'') AS SickName,ISNULL(s.SickBarcode,N'') AS SickBarcode," _
                & "ISNULL(s.TreeID,0) AS TreeID,ISNULL(a.EiadaTypeNo,0) AS EiadaTypeNo,ISNULL(t.EiadaTypeName,N'') AS EiadaTypeName," _
                & "ISNULL(a.EiadaNo,0) AS EiadaNo,ISNULL(c.EiadaName,N'') AS EiadaName,ISNULL(a.DocNo,0) AS DocNo,ISNULL(d.DocName,N'') AS DocName," _
                & "ISNULL(a.ItemID,0) AS RoomItemID,ISNULL(r.ItemName,N'') AS RoomName,ISNULL(a.RoomNo,N'') AS RoomNo," _
                & "ISNULL(a.BedNo,N'') AS BedNo,ISNULL(r.ItemSar,0) AS RoomPrice,a.EnterDate,a.EnterTime,a.ExitDate,a.ExitTime,ISNULL(a.FileExit,0) AS FileExit," _
                & careSource & "," & invoiceSource & " " _
                & "FROM dbo.TblEwa a " _
                & "LEFT JOIN dbo.TblSick s ON s.SickNo=a.SickNo " _
                & "LEFT JOIN dbo.TblEiada c ON c.EiadaNo=a.EiadaNo " _
                & "LEFT JOIN dbo.TblEiadaType t ON t.EiadaTypeNo=a.EiadaTypeNo " _
                & "LEFT JOIN dbo.TblDoctor d ON d.DocNo=a.DocNo " _
                & "LEFT JOIN dbo.TblItem r ON r.ItemID=a.ItemID " _
                & "WHERE a.EnterNo=@enter AND ISNULL(a.Del,0)<>1"
            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.Add("@enter", SqlDbType.BigInt).Value = enterNo
                Using rd = cmd.ExecuteReader()
                    ' A missing or deleted admission yields Nothing rather than an exception,
                    ' because the WHERE clause excludes Del=1 rows.
                    If Not rd.Read() Then Return Nothing
                    Return New AdmissionInfo With {
                        .EnterNo = ToLong(rd("EnterNo")),
                        .SickNo = ToLong(rd("SickNo")),
                        .SickName = ToText(rd("SickName")),
                        .SickBarcode = ToText(rd("SickBarcode")),
                        .TreeID = ToLong(rd("TreeID")),
                        .EiadaTypeNo = ToLong(rd("EiadaTypeNo")),
                        .EiadaTypeName = ToText(rd("EiadaTypeName")),
                        .EiadaNo = ToLong(rd("EiadaNo")),
                        .EiadaName = ToText(rd("EiadaName")),
                        .DocNo = ToLong(rd("DocNo")),
                        .DocName = ToText(rd("DocName")),
                        .RoomItemID = ToLong(rd("RoomItemID")),
                        .RoomName = ToText(rd("RoomName")),
                        .RoomNo = ToText(rd("RoomNo")),
                        .BedNo = ToText(rd("BedNo")),
                        .RoomPrice = Convert.ToDecimal(rd("RoomPrice"), CultureInfo.InvariantCulture),
                        .EnterAt = Combine(rd("EnterDate"), rd("EnterTime")),
                        .ExitAt = Combine(rd("ExitDate"), rd("ExitTime")),
                        .IsClosed = ToLong(rd("FileExit")) = 1,
                        .RoomCareType = CInt(ToLong(rd("RoomCareType"))),
                        .RoomChargeUnit = CInt(ToLong(rd("RoomChargeUnit"))),
                        .RoomInvoiceID = ToLong(rd("RoomInvoiceID")),
                        .RoomInvoiceDocumentType = ToLong(rd("RoomInvoiceDocumentType")),
                        .RoomInvoiceDays = CInt(ToLong(rd("RoomInvoiceDays")))}
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Finds the latest non-deleted service invoice for an admission's room charge. The search runs
    ''' in two stages: a direct link through TblKhedma.RoomChargeEnterNo when that column exists,
    ''' and otherwise, or when that finds nothing, a legacy match of the admission number plus an
    ''' invoice line for the room item. IsLegacyManual records which stage matched. Returns Nothing
    ''' when neither stage finds a row.
    ''' </summary>
    Public Shared Function FindRoomInvoice(connectionString As String, enterNo As Long, roomItemId As Long) As AdmissionRoomInvoiceLink
        If enterNo <= 0 Then Return Nothing
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            If HasColumnCached(cn, "TblKhedma", "RoomChargeEnterNo") Then
                ' Days is the sum of quantities on visible service lines for the room item. When
                ' roomItemId is 0, NULLIF makes the subquery use the admission's current ItemID
                ' instead. DocumentType comes from any service line of that invoice, and 0 when
                ' none exists.
                Using cmd As New SqlCommand(
                    "SELECT TOP(1) k.FatoraID," _
                    & "ISNULL((SELECT TOP(1) h.DocumentType FROM dbo.TblFatoraHaraka h WHERE h.FatoraID=k.FatoraID AND h.HospitalInfo=N'fat_khedma'),0) AS DocumentType," _
                    & "ISNULL((SELECT SUM(ISNULL(h.Kmia,0)) FROM dbo.TblFatoraHaraka h WHERE h.FatoraID=k.FatoraID AND h.HospitalInfo=N'fat_khedma' AND ISNULL(h.HideRow,0)=0 AND h.ItemID=ISNULL(NULLIF(@room,0),(SELECT TOP(1) a.ItemID FROM dbo.TblEwa a WHERE a.EnterNo=@enter))),0) AS Days " _
                    & "FROM dbo.TblKhedma k WHERE k.RoomChargeEnterNo=@enter AND ISNULL(k.Del,0)<>1 ORDER BY k.FatoraID DESC", cn)
                    cmd.Parameters.Add("@enter", SqlDbType.BigInt).Value = enterNo
                    cmd.Parameters.Add("@room", SqlDbType.BigInt).Value = roomItemId
                    Using rd = cmd.ExecuteReader()
                        If rd.Read() Then
                            Return New AdmissionRoomInvoiceLink With {
                                .FatoraID = ToLong(rd("FatoraID")),
                                .DocumentType = ToLong(rd("DocumentType")),
                                .Days = Convert.ToDecimal(rd("Days"), CultureInfo.InvariantCulture),
                                .IsLegacyManual = False}
                        End If
                    End Using
                End Using
            End If
            ' The legacy match needs a concrete room item, because it joins on h.ItemID=@room with
            ' no fallback.
            If roomItemId <= 0 Then Return Nothing
            ' Here Days is the quantity of the single newest matching line, not a sum, so multiple
            ' room lines on one invoice are not added up.
            Using cmd As New SqlCommand(
                "SELECT TOP(1) k.FatoraID,h.DocumentType,ISNULL(h.Kmia,0) AS Days " _
                & "FROM dbo.TblKhedma k JOIN dbo.TblFatoraHaraka h ON h.FatoraID=k.FatoraID " _
                & "AND h.HospitalInfo=N'fat_khedma' AND ISNULL(h.HideRow,0)=0 " _
                & "WHERE k.EnterNo=@enter AND ISNULL(k.Del,0)<>1 AND h.ItemID=@room ORDER BY k.FatoraID DESC", cn)
                cmd.Parameters.Add("@enter", SqlDbType.BigInt).Value = enterNo
                cmd.Parameters.Add("@room", SqlDbType.BigInt).Value = roomItemId
                Using rd = cmd.ExecuteReader()
                    If rd.Read() Then
                        Return New AdmissionRoomInvoiceLink With {
                            .FatoraID = ToLong(rd("FatoraID")),
                            .DocumentType = ToLong(rd("DocumentType")),
                            .Days = Convert.ToDecimal(rd("Days"), CultureInfo.InvariantCulture),
                            .IsLegacyManual = True}
                    End If
                End Using
            End Using
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Records the room invoice on the admission. Does nothing when the database lacks the link
    ''' columns. The WHERE clause only fills an empty link or rewrites the same invoice, so an
    ''' admission already linked to a different invoice is left unchanged and no error is raised.
    ''' HasColumn is used uncached here, so the check is always fresh.
    ''' </summary>
    Public Shared Sub LinkRoomInvoice(connectionString As String, enterNo As Long, fatoraId As Long, documentType As Long, days As Integer, userNo As Long)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            If Not HasColumn(cn, "TblEwa", "RoomInvoiceID") Then Return
            Using cmd As New SqlCommand(
                "UPDATE dbo.TblEwa SET RoomInvoiceID=@fatora,RoomInvoiceDocumentType=@type,RoomInvoiceDays=@days," _
                & "EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) " _
                & "WHERE EnterNo=@enter AND (RoomInvoiceID IS NULL OR RoomInvoiceID=@fatora)", cn)
                cmd.Parameters.Add("@fatora", SqlDbType.BigInt).Value = fatoraId
                cmd.Parameters.Add("@type", SqlDbType.BigInt).Value = documentType
                cmd.Parameters.Add("@days", SqlDbType.Int).Value = days
                cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                cmd.Parameters.Add("@enter", SqlDbType.BigInt).Value = enterNo
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Detaches every admission pointing at the given invoice by setting all three link columns to
    ''' NULL, which lets LinkRoomInvoice attach a new invoice afterwards. Non-positive ids are
    ''' ignored.
    ''' </summary>
    Public Shared Sub ClearRoomInvoiceLink(connectionString As String, fatoraId As Long)
        If fatoraId <= 0 Then Return
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            If Not HasColumn(cn, "TblEwa", "RoomInvoiceID") Then Return
            Using cmd As New SqlCommand("UPDATE dbo.TblEwa SET RoomInvoiceID=NULL,RoomInvoiceDocumentType=NULL,RoomInvoiceDays=NULL WHERE RoomInvoiceID=@fatora", cn)
                cmd.Parameters.Add("@fatora", SqlDbType.BigInt).Value = fatoraId
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the services attached to a room, each with its current item price and per-day
    ''' quantity, ordered by IDNumber.
    ''' </summary>
    Public Shared Function ReadAttachedServices(connectionString As String, roomItemId As Long) As DataTable
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' When TblRoomAttachedService does not exist, the first branch returns zero rows with
            ' the same column names and types, so callers can bind the result without checking the
            ' schema.
            Dim sql As String = "IF OBJECT_ID(N'dbo.TblRoomAttachedService',N'U') IS NULL SELECT CAST(0 AS bigint) AS IDNumber,CAST(0 AS bigint) AS ServiceItemID,N'' AS ServiceItemName,CAST(0 AS decimal(18,3)) AS ItemSar,CAST(0 AS decimal(18,3)) AS QtyPerDay WHERE 1=0 ELSE SELECT s.IDNumber,s.ServiceItemID,ISNULL(i.ItemName,N'') AS ServiceItemName,ISNULL(i.ItemSar,0) AS ItemSar,s.QtyPerDay FROM dbo.TblRoomAttachedService s LEFT JOIN dbo.TblItem i ON i.ItemID=s.ServiceItemID WHERE ISNULL(s.Del,0)=0 AND s.RoomItemID=@room ORDER BY s.IDNumber"
            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.Add("@room", SqlDbType.BigInt).Value = roomItemId
                Dim table As New DataTable()
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(table)
                    Return table
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Marks an admission as discharged at exitAt. Validation reads the admission first through
    ''' ReadAdmission, which uses a separate connection. When allowClosed is True, an already closed
    ''' file can have its exit time rewritten.
    ''' </summary>
    Public Shared Function Discharge(connectionString As String, enterNo As Long, exitAt As Date, userNo As Long, allowClosed As Boolean) As String
        Dim info = ReadAdmission(connectionString, enterNo)
        If info Is Nothing Then Return "ملف الدخول غير موجود أو محذوف."
        If info.IsClosed AndAlso Not allowClosed Then Return "تم إثبات خروج هذا الملف من قبل."
        ' The order check is skipped when the admission has no entry date.
        If info.EnterAt.HasValue AndAlso exitAt < info.EnterAt.Value Then Return "وقت/تاريخ الخروج أقل من الدخول."
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand(
                "UPDATE dbo.TblEwa SET ExitDate=@date,ExitTime=@time,FileExit=1," _
                & "EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) " _
                & "WHERE EnterNo=@enter AND ISNULL(Del,0)<>1" & If(allowClosed, "", " AND ISNULL(FileExit,0)<>1"), cn)
                ' The date and time are stored separately to match the ExitDate and ExitTime
                ' columns that Combine later merges.
                cmd.Parameters.Add("@date", SqlDbType.Date).Value = exitAt.Date
                cmd.Parameters.Add("@time", SqlDbType.Time).Value = exitAt.TimeOfDay
                cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                cmd.Parameters.Add("@enter", SqlDbType.BigInt).Value = enterNo
                If cmd.ExecuteNonQuery() <> 1 Then Return "تعذر إثبات الخروج؛ ربما أُغلق الملف من نافذة أخرى. حدّث القائمة."
            End Using
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Picks the service sheet of DocumentType 22, restricted to sheets assigned to the user's
    ''' group unless userNo is 0. Returns the id only when exactly one sheet qualifies, and 0 when
    ''' there are none or several, leaving the choice to the caller.
    ''' </summary>
    Public Shared Function ResolveServiceBook(connectionString As String, userNo As Long) As Long
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim sql As String = "SELECT SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=22" & If(userNo = 0, "", " AND SheetID IN (SELECT SheetID FROM dbo.TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user))")
            Using cmd As New SqlCommand(sql, cn)
                ' Always added even when the SQL text has no @user reference; unused parameters
                ' are accepted by SqlCommand.
                cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                Dim ids As New List(Of Long)()
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        ids.Add(ToLong(rd(0)))
                    End While
                End Using
                Return If(ids.Count = 1, ids(0), 0L)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Lists open, non-deleted admissions for one department (0 means all departments) filtered by
    ''' free text, with stay length, medication counts and invoice link. It feeds a ward overview
    ''' ordered by department, room, bed and admission.
    ''' </summary>
    Public Shared Function ReadOpenAdmissions(connectionString As String, eiadaNo As Long, searchText As String, overdueMinutes As Integer, dueWindowMinutes As Integer) As DataTable
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim withMedicationSchedule As Boolean = HasColumnCached(cn, "TblMedicalMedicationSchedule", "Status")
            Dim hasRoomInvoice As Boolean = HasColumnCached(cn, "TblEwa", "RoomInvoiceID")
            ' DueNow counts Due doses scheduled no later than window minutes ahead and no more
            ' than overdue minutes in the past. Overdue counts those older than that. For example,
            ' with overdue 30 and window 60, a 10:00 dose is DueNow from 09:00 to 10:30 and
            ' Overdue after 10:30. Without the schedule table both columns are constant 0.
            Dim medicationCounts As String =
                If(withMedicationSchedule,
                "(SELECT COUNT(*) FROM dbo.TblMedicalMedicationSchedule m WHERE m.EnterNo=a.EnterNo AND m.Del=0 AND m.Status=N'Due' AND CAST(m.ScheduledDate AS datetime)+CAST(m.ScheduledTime AS datetime)<=DATEADD(minute,@window,GETDATE()) AND DATEADD(minute,@overdue,CAST(m.ScheduledDate AS datetime)+CAST(m.ScheduledTime AS datetime))>=GETDATE()) AS DueNow," &
                "(SELECT COUNT(*) FROM dbo.TblMedicalMedicationSchedule m WHERE m.EnterNo=a.EnterNo AND m.Del=0 AND m.Status=N'Due' AND DATEADD(minute,@overdue,CAST(m.ScheduledDate AS datetime)+CAST(m.ScheduledTime AS datetime))<GETDATE()) AS Overdue",
                "0 AS DueNow,0 AS Overdue")
            Dim roomInvoiceSource As String = If(hasRoomInvoice, "ISNULL(a.RoomInvoiceID,0) AS RoomInvoiceID", "CAST(0 AS bigint) AS RoomInvoiceID")
            Dim sql As String =
                "SELECT a.EnterNo,a.SickNo,ISNULL(s.SickBarcode,N'') AS SickBarcode,ISNULL(s.SickName,N'') AS SickName," _
                & "ISNULL(a.EiadaNo,0) AS EiadaNo,ISNULL(c.EiadaName,N'') AS EiadaName,ISNULL(a.DocNo,0) AS DocNo," _
                & "ISNULL(d.DocName,N'') AS DocName,ISNULL(a.ItemID,0) AS RoomItemID,ISNULL(r.ItemName,N'') AS RoomName," _
                & "ISNULL(a.RoomNo,N'') AS RoomNo,ISNULL(a.BedNo,N'') AS BedNo," _
                & "CAST(a.EnterDate AS datetime)+CAST(ISNULL(a.EnterTime,CAST('00:00' AS time)) AS datetime) AS EnterAt," _
                & "CASE WHEN a.EnterDate IS NULL THEN 0 ELSE CEILING(DATEDIFF(minute,CAST(a.EnterDate AS datetime)+CAST(ISNULL(a.EnterTime,CAST('00:00' AS time)) AS datetime),GETDATE())/1440.0) END AS StayDays," _
                & medicationCounts & "," & roomInvoiceSource & " " _
                & "FROM dbo.TblEwa a " _
                & "LEFT JOIN dbo.TblSick s ON s.SickNo=a.SickNo " _
                & "LEFT JOIN dbo.TblEiada c ON c.EiadaNo=a.EiadaNo " _
                & "LEFT JOIN dbo.TblDoctor d ON d.DocNo=a.DocNo " _
                & "LEFT JOIN dbo.TblItem r ON r.ItemID=a.ItemID " _
                & "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.FileExit,0)<>1 " _
                & "AND (@eiada=0 OR a.EiadaNo=@eiada) " _
                & "AND (@search=N'' OR s.SickName LIKE N'%'+@search+N'%' OR s.SickBarcode LIKE N'%'+@search+N'%' " _
                & "OR CONVERT(nvarchar(30),a.SickNo)=@search OR a.BedNo LIKE N'%'+@search+N'%' " _
                & "OR a.RoomNo LIKE N'%'+@search+N'%' OR r.ItemName LIKE N'%'+@search+N'%') " _
                & "ORDER BY c.EiadaName,r.ItemName,a.BedNo,a.EnterNo"
            Using cmd As New SqlCommand(sql, cn)
                cmd.CommandTimeout = 30
                cmd.Parameters.Add("@eiada", SqlDbType.BigInt).Value = eiadaNo
                ' Null search text is treated as empty and surrounding spaces are trimmed before
                ' matching.
                cmd.Parameters.Add("@search", SqlDbType.NVarChar, 100).Value = (If(searchText, "")).Trim()
                cmd.Parameters.Add("@overdue", SqlDbType.Int).Value = overdueMinutes
                cmd.Parameters.Add("@window", SqlDbType.Int).Value = dueWindowMinutes
                Dim table As New DataTable()
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(table)
                    ' Clears ReadOnly on every filled column so callers can update cells, such as
                    ' refreshed counts, in place.
                    For Each column As DataColumn In table.Columns
                        column.ReadOnly = False
                    Next
                    Return table
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' With sickNo greater than 0, lists every non-deleted admission of that patient, open or
    ''' closed. Otherwise it lists all open admissions. Rows are ordered newest first, and a display
    ''' column for the invoice link is added.
    ''' </summary>
    Public Shared Function ReadAdmissionRegister(connectionString As String, sickNo As Long) As DataTable
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim invoiceSource As String = If(HasColumnCached(cn, "TblEwa", "RoomInvoiceID"), "ISNULL(a.RoomInvoiceID,0)", "CAST(0 AS bigint)")
            Dim enterAtSource As String = "CAST(a.EnterDate AS datetime)+CAST(ISNULL(a.EnterTime,CAST('00:00' AS time)) AS datetime)"
            ' Closed files with an exit date end at their recorded exit, and everything else is
            ' measured up to the current server time.
            Dim exitAtSource As String = "CASE WHEN ISNULL(a.FileExit,0)=1 AND a.ExitDate IS NOT NULL THEN CAST(a.ExitDate AS datetime)+CAST(ISNULL(a.ExitTime,CAST('00:00' AS time)) AS datetime) ELSE GETDATE() END"
            ' Same round-up day count as ReadOpenAdmissions but with a minimum of 1, matching
            ' ComputeDays; a 10-minute stay shows 1.
            Dim stayDaysSource As String = "CASE WHEN a.EnterDate IS NULL THEN 0 ELSE CASE WHEN CEILING(DATEDIFF(minute," & enterAtSource & "," & exitAtSource & ")/1440.0)<1 THEN 1 ELSE CEILING(DATEDIFF(minute," & enterAtSource & "," & exitAtSource & ")/1440.0) END END"
            Dim sql As String =
                "SELECT a.EnterNo,a.SickNo,ISNULL(s.SickName,N'') AS SickName,ISNULL(a.EiadaNo,0) AS EiadaNo,ISNULL(c.EiadaName,N'') AS EiadaName," _
                & "ISNULL(d.DocName,N'') AS DocName,ISNULL(r.ItemName,N'') AS RoomName,ISNULL(a.BedNo,N'') AS BedNo,a.EnterDate,a.ExitDate,ISNULL(a.Note,N'') AS Note," _
                & stayDaysSource & " AS StayDays,CASE WHEN ISNULL(a.FileExit,0)=1 THEN N'خرج' ELSE N'مقيم' END AS StateText," & invoiceSource & " AS RoomInvoiceID " _
                & "FROM dbo.TblEwa a LEFT JOIN dbo.TblSick s ON s.SickNo=a.SickNo LEFT JOIN dbo.TblEiada c ON c.EiadaNo=a.EiadaNo " _
                & "LEFT JOIN dbo.TblDoctor d ON d.DocNo=a.DocNo LEFT JOIN dbo.TblItem r ON r.ItemID=a.ItemID " _
                & "WHERE ISNULL(a.Del,0)<>1 AND " & If(sickNo > 0, "a.SickNo=@sick", "ISNULL(a.FileExit,0)<>1") & " " _
                & "ORDER BY a.EnterNo DESC"
            Using cmd As New SqlCommand(sql, cn)
                cmd.CommandTimeout = 30
                cmd.Parameters.Add("@sick", SqlDbType.BigInt).Value = sickNo
                Dim table As New DataTable()
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(table)
                End Using
                ' InvoiceText is added after Fill and computed in memory from RoomInvoiceID, which
                ' is 0 when unlinked or when the column is missing.
                table.Columns.Add("InvoiceText", GetType(String))
                For Each row As DataRow In table.Rows
                    Dim invoiceNo As Long = ToLong(row("RoomInvoiceID"))
                    row("InvoiceText") = If(invoiceNo > 0, "رقم " & invoiceNo.ToString(CultureInfo.InvariantCulture), "—")
                Next
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns open-admission counts per department, preceded by an all-departments row. Its
    ''' EiadaNo of 0 is the value ReadOpenAdmissions treats as "all departments". SortKey keeps that
    ''' row first before ordering by name.
    ''' </summary>
    Public Shared Function ReadDepartmentCounts(connectionString As String) As DataTable
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim sql As String =
                "SELECT CAST(0 AS bigint) AS EiadaNo,N'كل الأقسام' AS EiadaName," _
                & "(SELECT COUNT(*) FROM dbo.TblEwa a WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.FileExit,0)<>1) AS Patients,0 AS SortKey " _
                & "UNION ALL SELECT c.EiadaNo,ISNULL(c.EiadaName,N''),COUNT(a.EnterNo),1 " _
                & "FROM dbo.TblEwa a JOIN dbo.TblEiada c ON c.EiadaNo=a.EiadaNo " _
                & "WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.FileExit,0)<>1 GROUP BY c.EiadaNo,c.EiadaName ORDER BY SortKey,EiadaName"
            Using cmd As New SqlCommand(sql, cn), da As New SqlDataAdapter(cmd)
                Dim table As New DataTable()
                da.Fill(table)
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Lists non-deleted room items with capacity, price and current occupancy. Occupied counts
    ''' open admissions on the room. Patients is a multi-line "bed : name" text, one line per open
    ''' admission, joined with CR/LF.
    ''' </summary>
    Public Shared Function ReadRooms(connectionString As String) As DataTable
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim sql As String =
                "SELECT y.ItemID,ISNULL(y.ItemName,N'') AS RoomName,ISNULL(y.RoomNo,N'') AS RoomNo," _
                & "ISNULL(y.RoomFloor,N'') AS RoomFloor,ISNULL(y.RoomCount,0) AS Beds,ISNULL(y.ItemSar,0) AS RoomPrice," _
                & "(SELECT COUNT(*) FROM dbo.TblEwa a WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.FileExit,0)<>1 AND a.ItemID=y.ItemID) AS Occupied," _
                & "ISNULL((SELECT STRING_AGG(ISNULL(a.BedNo,N'') + N' : ' + ISNULL(s.SickName,N''), NCHAR(13)+NCHAR(10)) FROM dbo.TblEwa a JOIN dbo.TblSick s ON s.SickNo=a.SickNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.FileExit,0)<>1 AND a.ItemID=y.ItemID),N'') AS Patients " _
                & "FROM dbo.TblItem y WHERE y.IsRoom=1 AND ISNULL(y.Del,0)<>1 ORDER BY y.RoomFloor,y.RoomNo,y.ItemName"
            Using cmd As New SqlCommand(sql, cn), da As New SqlDataAdapter(cmd)
                Dim table As New DataTable()
                da.Fill(table)
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Builds the free bed names for a room by generating one name per unit of RoomCount and
    ''' removing names held by other open admissions. Passing the current admission as exceptEnterNo
    ''' keeps its own bed in the list. A missing room or a capacity of 0 or less gives an empty
    ''' list.
    ''' </summary>
    Public Shared Function ReadFreeBeds(connectionString As String, roomItemId As Long, exceptEnterNo As Long) As List(Of String)
        Dim beds As New List(Of String)()
        If roomItemId <= 0 Then Return beds
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim capacity As Integer
            Using cmd As New SqlCommand("SELECT ISNULL(RoomCount,0) FROM dbo.TblItem WHERE ItemID=@room", cn)
                cmd.Parameters.Add("@room", SqlDbType.BigInt).Value = roomItemId
                ' ExecuteScalar returns Nothing when the room row does not exist, and ToLong turns
                ' that into a capacity of 0.
                capacity = CInt(ToLong(cmd.ExecuteScalar()))
            End Using
            Dim used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Using cmd As New SqlCommand("SELECT ISNULL(BedNo,N'') FROM dbo.TblEwa WHERE ISNULL(Del,0)<>1 AND ISNULL(FileExit,0)<>1 AND ItemID=@room AND EnterNo<>@except", cn)
                cmd.Parameters.Add("@room", SqlDbType.BigInt).Value = roomItemId
                cmd.Parameters.Add("@except", SqlDbType.BigInt).Value = exceptEnterNo
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        ' Occupied names are trimmed and compared case-insensitively. A bed stored
                        ' under any name other than the generated pattern never hides a generated
                        ' bed.
                        used.Add(rd.GetString(0).Trim())
                    End While
                End Using
            End Using
            For index = 1 To Math.Max(0, capacity)
                ' Names follow a fixed prefix plus a 1-based index, so bed 3 of a 4-bed room is
                ' the prefix followed by "3"; stored BedNo values must use this exact form to be
                ' recognised as taken.
                Dim bedName As String = "سرير - " & index.ToString(CultureInfo.InvariantCulture)
                If Not used.Contains(bedName) Then beds.Add(bedName)
            Next
        End Using
        Return beds
    End Function

    ''' <summary>
    ''' Checks without locking whether another open admission holds the bed. The answer can be stale
    ''' by the time of a write, which is why MoveBed repeats the check inside its own transaction.
    ''' Non-positive rooms and blank bed names report not taken.
    ''' </summary>
    Public Shared Function IsBedTaken(connectionString As String, roomItemId As Long, bedNo As String, exceptEnterNo As Long) As Boolean
        If roomItemId <= 0 OrElse String.IsNullOrWhiteSpace(bedNo) Then Return False
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.TblEwa WHERE ISNULL(Del,0)<>1 AND ISNULL(FileExit,0)<>1 AND ItemID=@room AND LTRIM(RTRIM(ISNULL(BedNo,N'')))=@bed AND EnterNo<>@except", cn)
                cmd.Parameters.Add("@room", SqlDbType.BigInt).Value = roomItemId
                cmd.Parameters.Add("@bed", SqlDbType.NVarChar, 50).Value = bedNo.Trim()
                cmd.Parameters.Add("@except", SqlDbType.BigInt).Value = exceptEnterNo
                Return Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) > 0
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Moves an open admission to a room and bed. Returns an empty string on success, or a message
    ''' when input is missing, the bed is held by another open admission, or the admission is
    ''' closed, deleted or absent. The occupancy check and the update run in one serializable
    ''' transaction.
    ''' </summary>
    Public Shared Function MoveBed(connectionString As String, enterNo As Long, roomItemId As Long, roomNo As String, bedNo As String, userNo As Long) As String
        If roomItemId <= 0 OrElse String.IsNullOrWhiteSpace(bedNo) Then Return "اختر الغرفة والسرير."
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tran = cn.BeginTransaction(IsolationLevel.Serializable)
                ' UPDLOCK with HOLDLOCK keeps the checked key range locked until commit, so two
                ' concurrent moves into the same bed cannot both see it as free. The second waits
                ' and then finds the first one's row.
                Using checkCmd As New SqlCommand("SELECT COUNT(*) FROM dbo.TblEwa WITH (UPDLOCK,HOLDLOCK) WHERE ISNULL(Del,0)<>1 AND ISNULL(FileExit,0)<>1 AND ItemID=@room AND LTRIM(RTRIM(ISNULL(BedNo,N'')))=@bed AND EnterNo<>@enter", cn, tran)
                    checkCmd.Parameters.Add("@room", SqlDbType.BigInt).Value = roomItemId
                    checkCmd.Parameters.Add("@bed", SqlDbType.NVarChar, 50).Value = bedNo.Trim()
                    checkCmd.Parameters.Add("@enter", SqlDbType.BigInt).Value = enterNo
                    If Convert.ToInt32(checkCmd.ExecuteScalar(), CultureInfo.InvariantCulture) > 0 Then
                        tran.Rollback()
                        Return "السرير مشغول بمريض آخر."
                    End If
                End Using
                ' Repeats the open and not-deleted conditions, so moving a closed file affects
                ' zero rows and the transaction is rolled back.
                Using moveCmd As New SqlCommand(
                    "UPDATE dbo.TblEwa SET ItemID=@room,RoomNo=@roomNo,BedNo=@bed,EditUser=@user," _
                    & "EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) " _
                    & "WHERE EnterNo=@enter AND ISNULL(Del,0)<>1 AND ISNULL(FileExit,0)<>1", cn, tran)
                    moveCmd.Parameters.Add("@room", SqlDbType.BigInt).Value = roomItemId
                    ' RoomNo is stored as given (null becomes empty), while the bed name is
                    ' trimmed to match how occupancy checks compare it.
                    moveCmd.Parameters.Add("@roomNo", SqlDbType.NVarChar, 50).Value = If(roomNo, "")
                    moveCmd.Parameters.Add("@bed", SqlDbType.NVarChar, 50).Value = bedNo.Trim()
                    moveCmd.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                    moveCmd.Parameters.Add("@enter", SqlDbType.BigInt).Value = enterNo
                    If moveCmd.ExecuteNonQuery() <> 1 Then
                        tran.Rollback()
                        Return "ملف الدخول مغلق أو غير موجود."
                    End If
                End Using
                tran.Commit()
            End Using
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Tests whether a column exists in the dbo schema. COL_LENGTH returns NULL when either the
    ''' table or the column is missing, so both cases answer False.
    ''' </summary>
    Friend Shared Function HasColumn(connection As SqlConnection, tableName As String, columnName As String) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(@table,@column) IS NULL THEN 0 ELSE 1 END", connection)
            cmd.Parameters.Add("@table", SqlDbType.NVarChar, 256).Value = "dbo." & tableName
            cmd.Parameters.Add("@column", SqlDbType.NVarChar, 128).Value = columnName
            Return Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Memoises HasColumn per connection string, table and column. Only True answers are stored, so
    ''' a column missing now is checked again on the next call and is picked up once it is added
    ''' without restarting. The lock is not held during the database query, so two threads may both
    ''' query, and both can only store True.
    ''' </summary>
    Friend Shared Function HasColumnCached(connection As SqlConnection, tableName As String, columnName As String) As Boolean
        Dim cacheKey As String = (If(connection.ConnectionString, String.Empty)).Trim() & "|" & tableName & "." & columnName
        SyncLock ColumnAnswerLock
            Dim cachedAnswer As Boolean
            If ColumnAnswerCache.TryGetValue(cacheKey, cachedAnswer) Then Return cachedAnswer
        End SyncLock
        Dim answer As Boolean = HasColumn(connection, tableName, columnName)
        If answer Then
            SyncLock ColumnAnswerLock
                ColumnAnswerCache(cacheKey) = True
            End SyncLock
        End If
        Return answer
    End Function

    ''' <summary>
    ''' Converts a database value to Long through its invariant text form: null and DBNull give 0,
    ''' decimals are truncated ("12.9" gives 12, "-3.7" gives -3), and non-numeric text gives 0.
    ''' NumberStyles.Any also accepts thousands separators, exponents and currency symbols. A number
    ''' outside the Long range makes CLng throw.
    ''' </summary>
    Friend Shared Function ToLong(value As Object) As Long
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Dim number As Decimal
        If Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, number) Then
            Return CLng(Math.Truncate(number))
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Null and DBNull become an empty string, and other values are formatted in the current
    ''' culture and trimmed.
    ''' </summary>
    Friend Shared Function ToText(value As Object) As String
        Return If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value, CultureInfo.CurrentCulture).Trim())
    End Function

    ''' <summary>
    ''' Merges a date column with a separate time column. Only the date part of dateValue is kept. A
    ''' TimeSpan time is added directly, and any other value is parsed as text, with unparsable or
    ''' null times leaving midnight. A null date gives Nothing even when a time is present.
    ''' </summary>
    Private Shared Function Combine(dateValue As Object, timeValue As Object) As Date?
        If dateValue Is Nothing OrElse IsDBNull(dateValue) Then Return Nothing
        Dim value As Date = Convert.ToDateTime(dateValue, CultureInfo.InvariantCulture).Date
        If timeValue IsNot Nothing AndAlso Not IsDBNull(timeValue) Then
            If TypeOf timeValue Is TimeSpan Then
                value = value.Add(CType(timeValue, TimeSpan))
            Else
                Dim span As TimeSpan
                If TimeSpan.TryParse(Convert.ToString(timeValue, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, span) Then value = value.Add(span)
            End If
        End If
        Return value
    End Function
End Class
