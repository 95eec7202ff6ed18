' Handles external lab-to-lab requests for a laboratory department (EiadaNo). It reads and saves
' three company-wide settings, loads the department's test catalog with lookup columns, registers
' new requests, and lists requests with progress and approval counts. Register writes everything
' in one serializable transaction: a new SickNo, a patient row, a TblLabExternalRequest row, an
' invoice-state row keyed by the request ID, and one Pending TblMedicalServiceExecution row plus
' an event per test. ReadCases and ReadSourceName later find those rows by RequestID/FatoraID,
' DocumentType, SickNo and EiadaNo. Several methods first probe the schema with COL_LENGTH or
' OBJECT_ID, so an unmigrated database gives defaults, empty text or a clear error instead of a
' SQL failure.
Option Strict On
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Holds only shared members, and the private constructor below blocks instances. Methods that take
''' a user argument throw unless it equals MedicalClinicalSql.UserNo().
''' </summary>
Public NotInheritable Class LabExternalRequestService
    ''' <summary>
    ''' Written as DocumentType on every request, invoice-state and execution row that Register
    ''' creates, and used as a filter when ReadCases and ReadSourceName read them back. This keeps
    ''' these rows apart from other document types stored in the same tables.
    ''' </summary>
    Public Const DocumentType As Long = 900001
    Public Const MaxTests As Integer = 100

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Maps a stored price source to the TblItem price column that ReadTests returns, for example 2
    ''' gives "ItemSarJ". A value of 0, or anything above 2, gives an empty string, meaning no
    ''' column is chosen.
    ''' </summary>
    Public Shared Function PriceColumnName(priceSource As Byte) As String
        Select Case priceSource
            Case 1 : Return "ItemSar"
            Case 2 : Return "ItemSarJ"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns a Settings with False, False and 0 whenever any of the three columns is missing or
    ''' no company-wide row exists. Otherwise it reads the row with the lowest IDNumber among rows
    ''' whose ProgGroupNo is NULL or 0.
    ''' </summary>
    Public Shared Function ReadSettings(cs As String) As Settings
        Dim result As New Settings()
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using guard As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'LabExternalBilling') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'LabExternalPostJournal') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'LabExternalPriceSource') IS NULL THEN 0 ELSE 1 END", cn)
                If Convert.ToInt32(guard.ExecuteScalar(), CultureInfo.InvariantCulture) = 0 Then Return result
            End Using
            ' ISNULL turns NULLs into 0 so GetBoolean and GetByte never meet DBNull. GetByte at
            ' ordinal 2 needs a tinyint value, which is the type SaveSettings writes.
            Using cmd As New SqlCommand("SELECT TOP(1) ISNULL(LabExternalBilling,0),ISNULL(LabExternalPostJournal,0),ISNULL(LabExternalPriceSource,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", cn)
                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        result.Billing = reader.GetBoolean(0)
                        result.PostJournal = reader.GetBoolean(1)
                        result.PriceSource = reader.GetByte(2)
                    End If
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Needs both the current user and laboratory configuration rights before touching the
    ''' database. Unlike ReadSettings, which reads only the first matching row, the UPDATE writes
    ''' every company-wide row (ProgGroupNo NULL or 0). The cached TelvaBexModule.ProgDr row is
    ''' updated only after the database write succeeds.
    ''' </summary>
    Public Shared Sub SaveSettings(cs As String, billing As Boolean, postJournal As Boolean, priceSource As Byte, user As Long)
        If user <> MedicalClinicalSql.UserNo() OrElse Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            Throw New UnauthorizedAccessException("إعدادات Lab to Lab تتطلب صلاحية إعداد المختبر.")
        End If
        ' Byte cannot be negative, so this check limits the value to 0 through 2, the same cases
        ' PriceColumnName handles.
        If priceSource > 2 Then Throw New ArgumentException("مصدر السعر غير صحيح.")
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using guard As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'LabExternalBilling') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'LabExternalPostJournal') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'LabExternalPriceSource') IS NULL THEN 0 ELSE 1 END", cn)
                ' A missing column is an error here, whereas ReadSettings quietly returns defaults
                ' in the same situation.
                If Convert.ToInt32(guard.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("قاعدة البيانات لم تُحدَّث بعد لإعدادات Lab to Lab؛ أعد تشغيل البرنامج بعد التحديث.")
            End Using
            Using cmd As New SqlCommand("UPDATE dbo.TblProgSetting SET LabExternalBilling=@billing,LabExternalPostJournal=@journal,LabExternalPriceSource=@price WHERE ISNULL(ProgGroupNo,0)=0", cn)
                cmd.Parameters.Add("@billing", SqlDbType.Bit).Value = billing
                cmd.Parameters.Add("@journal", SqlDbType.Bit).Value = postJournal
                cmd.Parameters.Add("@price", SqlDbType.TinyInt).Value = priceSource
                ' Zero affected rows means no company-wide settings row exists. No transaction is
                ' open, so nothing has changed when this throws.
                If cmd.ExecuteNonQuery() = 0 Then Throw New InvalidOperationException("لا يوجد صف إعدادات عام للشركة.")
            End Using
        End Using
        ' Each assignment is skipped when the cached table lacks that column, so ProgDr is changed
        ' only for columns it already carries.
        If TelvaBexModule.ProgDr IsNot Nothing Then
            If TelvaBexModule.ProgDr.Table.Columns.Contains("LabExternalBilling") Then TelvaBexModule.ProgDr("LabExternalBilling") = billing
            If TelvaBexModule.ProgDr.Table.Columns.Contains("LabExternalPostJournal") Then TelvaBexModule.ProgDr("LabExternalPostJournal") = postJournal
            If TelvaBexModule.ProgDr.Table.Columns.Contains("LabExternalPriceSource") Then TelvaBexModule.ProgDr("LabExternalPriceSource") = priceSource
        End If
    End Sub

    ''' <summary>
    ''' Returns the department's active lab items (ItemType 1, not deleted) with both price columns.
    ''' ItemSecondName and ItemCode come back as empty strings when those columns are absent, so
    ''' callers always see the same column set. PrepareTestLookup then adds the display and search
    ''' columns.
    ''' </summary>
    Public Shared Function ReadTests(cs As String, eiadaNo As Long, user As Long) As DataTable
        If user <> MedicalClinicalSql.UserNo() Then Throw New UnauthorizedAccessException("تحاليل القسم تتطلب المستخدم الحالي.")
        RequireLab(eiadaNo)
        Using cn As New SqlConnection(cs)
            cn.Open()
            Dim hasSecondName As Boolean
            Dim hasItemCode As Boolean
            ' Probes both optional TblItem columns in one round trip. The flags decide whether the
            ' SELECT below reads the real column or a literal N''.
            Using capability As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblItem',N'ItemSecondName') IS NULL THEN 0 ELSE 1 END,CASE WHEN COL_LENGTH(N'dbo.TblItem',N'ItemCode') IS NULL THEN 0 ELSE 1 END", cn)
                Dim capabilityRow = MedicalServiceExecutionService.Table(capability).Rows(0)
                hasSecondName = Convert.ToInt32(capabilityRow(0), CultureInfo.InvariantCulture) = 1
                hasItemCode = Convert.ToInt32(capabilityRow(1), CultureInfo.InvariantCulture) = 1
            End Using
            ' Ordering uses LabServiceOrderService.SortExpression on ItemID first, then ItemName,
            ' then ItemID again as a final tie-breaker. ItemCode is converted to nvarchar so it
            ' reaches the search builder as text.
            Using cmd As New SqlCommand("SELECT i.ItemID,i.ItemName,ISNULL(i.ExamNo,0) ExamNo,ISNULL(i.ItemSar,0) ItemSar,ISNULL(i.ItemSarJ,0) ItemSarJ," & If(hasSecondName, "ISNULL(i.ItemSecondName,N'')", "N''") & " ItemSecondName," & If(hasItemCode, "ISNULL(CONVERT(nvarchar(100),i.ItemCode),N'')", "N''") & " ItemCode FROM dbo.TblItem i WHERE i.ItemType=1 AND i.EiadaNo=@clinic AND ISNULL(i.Del,0)=0 ORDER BY " & LabServiceOrderService.SortExpression("i.ItemID") & ",i.ItemName,i.ItemID", cn)
                MedicalServiceExecutionService.Add(cmd, "@clinic", SqlDbType.BigInt, eiadaNo, 0)
                Dim tests = MedicalServiceExecutionService.Table(cmd)
                PrepareTestLookup(tests)
                Return tests
            End Using
        End Using
    End Function

    ''' <summary>Builds the visible-name, other-name, and search-text columns for Lab to Lab tests.</summary>
    Friend Shared Sub PrepareTestLookup(tests As DataTable)
        ' A Nothing table is reported as a load failure rather than a NullReferenceException.
        If tests Is Nothing Then Throw New InvalidOperationException("تعذر تحميل قائمة التحاليل؛ أعد فتح الشاشة.")
        ' A column is added only when missing, so running this twice on the same table just
        ' recomputes the values.
        For Each column As String In {"DisplayName", "OtherName", "SearchText"}
            If Not tests.Columns.Contains(column) Then tests.Columns.Add(column, GetType(String))
        Next
        ' The optional columns are read only when present, so any table with at least ItemName can
        ' be prepared.
        Dim hasSecondName = tests.Columns.Contains("ItemSecondName")
        Dim hasItemCode = tests.Columns.Contains("ItemCode")
        Dim hasExamNo = tests.Columns.Contains("ExamNo")
        For Each row As DataRow In tests.Rows
            ' Deleted rows are skipped because reading their current values would throw.
            If row.RowState = DataRowState.Deleted Then Continue For
            Dim itemName = Convert.ToString(row("ItemName"), CultureInfo.CurrentCulture).Trim()
            Dim secondName = If(hasSecondName, Convert.ToString(row("ItemSecondName"), CultureInfo.CurrentCulture).Trim(), "")
            Dim displayName = MedicalServiceDisplayPolicy.ResolveDisplayName(itemName, secondName, "lab", 1, False)
            row("DisplayName") = displayName
            ' OtherName holds whichever name was not chosen for display. For example, with
            ' itemName "CBC", secondName "Blood count" and a resolved display name of "Blood
            ' count", OtherName becomes "CBC". If the display name equals itemName, OtherName
            ' becomes secondName.
            row("OtherName") = If(String.Equals(displayName, itemName, StringComparison.CurrentCulture), secondName, itemName)
            row("SearchText") = MedicalServiceSearchText.Build(itemName, secondName, If(hasItemCode, row("ItemCode"), Nothing), If(hasExamNo, row("ExamNo"), Nothing))
        Next
        ' Marks the computed values as unchanged. This also accepts any other pending edits in the
        ' table, so Added rows become Unchanged.
        tests.AcceptChanges()
    End Sub

    ''' <summary>Reads external Lab requests from the external request table.</summary>
    Public Shared Function ReadCases(cs As String, eiadaNo As Long, supplierTreeId As Long, fromDate As Date?, toDate As Date?, search As String, state As String, user As Long) As DataTable
        ' Validation runs before any connection opens. The user, filter, dates, department and
        ' Document permission are each checked in turn.
        If user <> MedicalClinicalSql.UserNo() Then Throw New UnauthorizedAccessException("حالات Lab to Lab تتطلب المستخدم الحالي.")
        ' A blank state means All. Otherwise the trimmed text must match "All", "InProgress" or
        ' "Approved" exactly, so different casing is rejected.
        Dim normalizedState = If(String.IsNullOrWhiteSpace(state), "All", state.Trim())
        ' A supplierTreeId of 0 means all suppliers, and negative values are rejected.
        If Not {"All", "InProgress", "Approved"}.Contains(normalizedState) OrElse supplierTreeId < 0 Then Throw New ArgumentException("مرشح حالات Lab to Lab غير صحيح.")
        ' Only the date parts are compared, so two times on the same day never count as reversed.
        If fromDate.HasValue AndAlso toDate.HasValue AndAlso fromDate.Value.Date > toDate.Value.Date Then Throw New ArgumentException("راجع المدة المختارة: تاريخ البداية بعد تاريخ النهاية.")
        RequireLab(eiadaNo)
        If Not MedicalServicePermissions.IsAllowed("Document", user, eiadaNo) Then Throw New UnauthorizedAccessException("ليس لديك صلاحية إدخال نتائج هذا القسم.")
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' A missing request table is an error here, while ReadSourceName returns an empty
            ' string in the same case.
            Using guard As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblLabExternalRequest',N'U') IS NULL THEN 0 ELSE 1 END", cn)
                If Convert.ToInt32(guard.ExecuteScalar(), CultureInfo.InvariantCulture) = 0 Then Throw New InvalidOperationException("قاعدة البيانات لم تُحدَّث بعد لحالات Lab to Lab؛ أعد تشغيل البرنامج بعد التحديث.")
            End Using

            MedicalServiceExecutionService.Authorize(cn, Nothing, user, eiadaNo, "Read", 0, 0, True)
            ' Returns at most 500 requests, newest RequestID first. RequestDate adds SaveTime to
            ' SaveDate, using midnight when the time is NULL. g counts non-cancelled executions
            ' and the Completed ones among them. a picks the newest non-cancelled execution by
            ' IDNumber as the anchor, and because it is a CROSS APPLY, a request with no such
            ' execution is dropped. ap counts distinct services that have a Current report with an
            ' approval that is neither revoked nor deleted. CaseState is Approved only when that
            ' count equals TestCount; with 3 tests and 2 approved it is InProgress.
            Using cmd As New SqlCommand("SELECT TOP(500) x.RequestID,x.DocumentType,x.SickNo,x.EiadaNo,x.CaseName,x.SupplierTreeID,ISNULL(t.TreeName,N'') SourceName,DATEADD(second,DATEDIFF(second,CAST('00:00' AS time),ISNULL(x.SaveTime,CAST('00:00' AS time))),CAST(x.SaveDate AS datetime2)) RequestDate,a.MedicalServiceID AnchorServiceID,g.TestCount,g.CompletedCount,ap.ApprovedCount,CONVERT(nvarchar(12),g.CompletedCount)+N' من '+CONVERT(nvarchar(12),g.TestCount) TestsText,CASE WHEN ap.ApprovedCount=g.TestCount THEN N'Approved' ELSE N'InProgress' END CaseState FROM dbo.TblLabExternalRequest x LEFT JOIN dbo.TblTree t ON t.TreeID=x.SupplierTreeID CROSS APPLY (SELECT COUNT(*) TestCount,ISNULL(SUM(CASE WHEN e.Status=N'Completed' THEN 1 ELSE 0 END),0) CompletedCount FROM dbo.TblMedicalServiceExecution e WHERE e.FatoraID=x.RequestID AND e.DocumentType=x.DocumentType AND e.SickNo=x.SickNo AND e.EiadaNo=x.EiadaNo AND e.Status<>N'Cancelled') g CROSS APPLY (SELECT TOP(1) ae.MedicalServiceID FROM dbo.TblMedicalServiceExecution ae WHERE ae.FatoraID=x.RequestID AND ae.DocumentType=x.DocumentType AND ae.SickNo=x.SickNo AND ae.EiadaNo=x.EiadaNo AND ae.Status<>N'Cancelled' ORDER BY ae.IDNumber DESC) a CROSS APPLY (SELECT COUNT(DISTINCT xe.MedicalServiceID) ApprovedCount FROM dbo.TblMedicalServiceExecution xe JOIN dbo.TblLabResultReport xr ON xr.MedicalServiceID=xe.MedicalServiceID AND xr.ReportStatus=N'Current' JOIN dbo.TblLabResultApproval xa ON xa.ReportID=xr.IDNumber AND xa.RevokedAt IS NULL AND xa.Del=0 WHERE xe.FatoraID=x.RequestID AND xe.DocumentType=x.DocumentType AND xe.SickNo=x.SickNo AND xe.EiadaNo=x.EiadaNo AND xe.Status<>N'Cancelled') ap WHERE x.DocumentType=@type AND x.EiadaNo=@clinic AND ISNULL(x.Del,0)=0 AND (@supplier=0 OR x.SupplierTreeID=@supplier) AND (@from IS NULL OR x.SaveDate>=@from) AND (@to IS NULL OR x.SaveDate<=@to) AND (@search=N'' OR CHARINDEX(@search,x.CaseName)>0 OR CHARINDEX(@search,CONVERT(nvarchar(30),x.RequestID))>0) AND (@state=N'All' OR (@state=N'Approved' AND ap.ApprovedCount=g.TestCount) OR (@state=N'InProgress' AND ap.ApprovedCount<g.TestCount)) ORDER BY x.RequestID DESC", cn)
                MedicalServiceExecutionService.Add(cmd, "@type", SqlDbType.BigInt, DocumentType, 0)
                MedicalServiceExecutionService.Add(cmd, "@clinic", SqlDbType.BigInt, eiadaNo, 0)
                MedicalServiceExecutionService.Add(cmd, "@supplier", SqlDbType.BigInt, supplierTreeId, 0)
                ' Both bounds are sent as dates, so the SaveDate filter includes the whole first
                ' and last day.
                MedicalServiceExecutionService.Add(cmd, "@from", SqlDbType.Date, If(fromDate.HasValue, CObj(fromDate.Value.Date), DBNull.Value), 0)
                MedicalServiceExecutionService.Add(cmd, "@to", SqlDbType.Date, If(toDate.HasValue, CObj(toDate.Value.Date), DBNull.Value), 0)
                ' Nothing becomes an empty string, which the query treats as no text filter.
                ' Otherwise the text must appear in CaseName or in the RequestID digits.
                MedicalServiceExecutionService.Add(cmd, "@search", SqlDbType.NVarChar, (If(search, "")).Trim(), 200)
                MedicalServiceExecutionService.Add(cmd, "@state", SqlDbType.NVarChar, normalizedState, 20)
                Return MedicalServiceExecutionService.Table(cmd)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Validates the draft, then writes every row for the request in one transaction and returns
    ''' the new RequestID. That ID is the FatoraID that ReadSourceName and the execution rows use.
    ''' Any exception before Commit disposes the transaction uncommitted, which rolls back every
    ''' insert.
    ''' </summary>
    Public Shared Function Register(cs As String, draft As Draft, user As Long) As Long
        If draft Is Nothing Then Throw New ArgumentException("أدخل بيانات حالة Lab to Lab.")
        If user <> MedicalClinicalSql.UserNo() Then Throw New UnauthorizedAccessException("تسجيل حالات Lab to Lab يتطلب المستخدم الحالي.")
        ' The case name is trimmed and must be 1 to 200 characters, which matches the
        ' nvarchar(200) parameters below.
        Dim name = (If(draft.CaseName, "")).Trim()
        If name.Length = 0 OrElse name.Length > 200 Then Throw New ArgumentException("أدخل اسم الحالة (حتى 200 حرف).")
        If draft.SupplierTreeID <= 0 Then Throw New ArgumentException("اختر المصدر: المختبر أو المستشفى المرسل.")
        If draft.Note.Length > 500 Then Throw New ArgumentException("الملاحظة أطول من 500 حرف.")
        ' Sex is optional and trimmed. An empty value is stored as NULL in both the patient and
        ' the request row.
        Dim sex = (If(draft.Sex, "")).Trim()
        If sex.Length > 10 Then Throw New ArgumentException("الجنس غير صحيح.")
        ' Non-positive IDs are dropped and duplicates collapse, so {5, 5, 0, 7} becomes {5, 7}.
        ' The resulting count is what the limits below and the item check compare against.
        Dim itemIds = draft.ItemIds.Where(Function(id) id > 0).Distinct().ToList()
        If itemIds.Count = 0 Then Throw New ArgumentException("اختر تحليلًا واحدًا على الأقل.")
        If itemIds.Count > MaxTests Then Throw New ArgumentException("الطلب يحتوي أكثر من " & MaxTests.ToString(CultureInfo.CurrentCulture) & " تحليل؛ راجع مسؤول النظام.")
        RequireLab(draft.EiadaNo)
        If Not MedicalServicePermissions.IsAllowed("Document", user, draft.EiadaNo) Then Throw New UnauthorizedAccessException("ليس لديك صلاحية إدخال نتائج هذا القسم.")
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Serializable isolation plus UPDLOCK,HOLDLOCK keep the supplier, item and clinic rows
            ' read here locked until commit, so they cannot change between validation and the
            ' inserts.
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                Using supplierCheck As New SqlCommand("SELECT TreeName FROM dbo.TblTree WITH(UPDLOCK,HOLDLOCK) WHERE TreeID=@tree", cn, tx)
                    MedicalServiceExecutionService.Add(supplierCheck, "@tree", SqlDbType.BigInt, draft.SupplierTreeID, 0)
                    Dim supplierName = supplierCheck.ExecuteScalar()
                    If supplierName Is Nothing OrElse Convert.IsDBNull(supplierName) Then Throw New ArgumentException("حساب المصدر غير موجود؛ اختر المصدر من جديد.")
                End Using
                Dim itemNames As New Dictionary(Of Long, String)()
                ' Builds a parameterized IN list of @item0 to @itemN-1, one per distinct ID.
                ' Because itemIds has no duplicates, a shorter result means some ID is not an
                ' active lab item of this department.
                Using itemCheck As New SqlCommand("SELECT i.ItemID,ISNULL(i.ItemName,N'') FROM dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) WHERE i.ItemType=1 AND i.EiadaNo=@clinic AND ISNULL(i.Del,0)=0 AND i.ItemID IN (" & String.Join(",", itemIds.Select(Function(id, index) "@item" & index.ToString(CultureInfo.InvariantCulture))) & ")", cn, tx)
                    MedicalServiceExecutionService.Add(itemCheck, "@clinic", SqlDbType.BigInt, draft.EiadaNo, 0)
                    For index = 0 To itemIds.Count - 1
                        MedicalServiceExecutionService.Add(itemCheck, "@item" & index.ToString(CultureInfo.InvariantCulture), SqlDbType.BigInt, itemIds(index), 0)
                    Next
                    Using reader = itemCheck.ExecuteReader()
                        While reader.Read()
                            itemNames(reader.GetInt64(0)) = reader.GetString(1)
                        End While
                    End Using
                End Using
                If itemNames.Count <> itemIds.Count Then Throw New ArgumentException("أحد التحاليل المختارة ليس من خدمات هذا القسم؛ أعد اختيارها.")

                Dim hospital As Long
                Dim externalClinic As Long
                ' The hospital account is read only when TblTreeStatic exists, and is 0 otherwise.
                ' Both values fall back to 0 through ISNULL, so the single result row is always
                ' present.
                Using hospitalSelect As New SqlCommand("DECLARE @hospital bigint=0; IF OBJECT_ID(N'dbo.TblTreeStatic',N'U') IS NOT NULL SELECT TOP(1) @hospital=ISNULL(TreeID_HospitalOutsideEiada,0) FROM dbo.TblTreeStatic; SELECT ISNULL(@hospital,0),ISNULL((SELECT TreeID FROM dbo.TblEiada WHERE EiadaNo=@clinic),0)", cn, tx)
                    MedicalServiceExecutionService.Add(hospitalSelect, "@clinic", SqlDbType.BigInt, draft.EiadaNo, 0)
                    Dim row = MedicalServiceExecutionService.Table(hospitalSelect).Rows(0)
                    hospital = Convert.ToInt64(row(0), CultureInfo.InvariantCulture)
                    externalClinic = Convert.ToInt64(row(1), CultureInfo.InvariantCulture)
                End Using
                ' A department without a linked account stops registration, although the account
                ' value itself is not written anywhere below.
                If externalClinic = 0 Then Throw New InvalidOperationException("قسم المختبر بلا حساب مرتبط؛ راجع بطاقة القسم.")

                Dim sickNo As Long
                ' Each registration inserts a new TblSickNo row and takes the generated SickNo
                ' from OUTPUT, so the same person sent twice gets two patient numbers.
                Using generator As New SqlCommand("INSERT dbo.TblSickNo(SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.SickNo VALUES(@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", cn, tx)
                    MedicalServiceExecutionService.Add(generator, "@user", SqlDbType.BigInt, user, 0)
                    sickNo = Convert.ToInt64(generator.ExecuteScalar(), CultureInfo.InvariantCulture)
                End Using
                ' The barcode is the SickNo followed by the birth year. SickNo 1234 born 1990
                ' gives "12341990", and "1234" when no birth date is given.
                Dim barcode = sickNo.ToString(CultureInfo.InvariantCulture) & (If(draft.BirthDate.HasValue, draft.BirthDate.Value.Year.ToString(CultureInfo.InvariantCulture), ""))
                Using patient As New SqlCommand("INSERT dbo.TblSick(SickNo,SickBarcode,SickName,BirthDate,Sex,TreeID,SaveUser,SaveDate,SaveTime,Del) VALUES(@sick,@barcode,@name,@birth,@sex,@tree,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", cn, tx)
                    MedicalServiceExecutionService.Add(patient, "@sick", SqlDbType.BigInt, sickNo, 0)
                    MedicalServiceExecutionService.Add(patient, "@barcode", SqlDbType.NVarChar, barcode, 30)
                    MedicalServiceExecutionService.Add(patient, "@name", SqlDbType.NVarChar, name, 200)
                    MedicalServiceExecutionService.Add(patient, "@birth", SqlDbType.Date, If(draft.BirthDate.HasValue, CObj(draft.BirthDate.Value), DBNull.Value), 0)
                    MedicalServiceExecutionService.Add(patient, "@sex", SqlDbType.NVarChar, If(sex.Length <> 0, CObj(sex), DBNull.Value), 10)
                    ' A hospital value of 0 leaves the patient's TreeID NULL.
                    MedicalServiceExecutionService.Add(patient, "@tree", SqlDbType.BigInt, If(hospital > 0, CObj(hospital), DBNull.Value), 0)
                    MedicalServiceExecutionService.Add(patient, "@user", SqlDbType.BigInt, user, 0)
                    patient.ExecuteNonQuery()
                End Using

                Dim requestId As Long
                ' The request row stores the draft data and the new SickNo, and OUTPUT returns the
                ' generated RequestID used as FatoraID from here on.
                Using request As New SqlCommand("INSERT dbo.TblLabExternalRequest(DocumentType,SupplierTreeID,SickNo,CaseName,Sex,BirthDate,Note,EiadaNo,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.RequestID VALUES(@type,@supplier,@sick,@name,@sex,@birth,@note,@clinic,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", cn, tx)
                    MedicalServiceExecutionService.Add(request, "@type", SqlDbType.BigInt, DocumentType, 0)
                    MedicalServiceExecutionService.Add(request, "@supplier", SqlDbType.BigInt, draft.SupplierTreeID, 0)
                    MedicalServiceExecutionService.Add(request, "@sick", SqlDbType.BigInt, sickNo, 0)
                    MedicalServiceExecutionService.Add(request, "@name", SqlDbType.NVarChar, name, 200)
                    MedicalServiceExecutionService.Add(request, "@sex", SqlDbType.NVarChar, If(sex.Length <> 0, CObj(sex), DBNull.Value), 10)
                    MedicalServiceExecutionService.Add(request, "@birth", SqlDbType.Date, If(draft.BirthDate.HasValue, CObj(draft.BirthDate.Value), DBNull.Value), 0)
                    MedicalServiceExecutionService.Add(request, "@note", SqlDbType.NVarChar, If(draft.Note.Length <> 0, CObj(draft.Note), DBNull.Value), 500)
                    MedicalServiceExecutionService.Add(request, "@clinic", SqlDbType.BigInt, draft.EiadaNo, 0)
                    MedicalServiceExecutionService.Add(request, "@user", SqlDbType.BigInt, user, 0)
                    requestId = Convert.ToInt64(request.ExecuteScalar(), CultureInfo.InvariantCulture)
                End Using

                ' The request ID also serves as the invoice identity.
                Using invoiceState As New SqlCommand("IF EXISTS(SELECT 1 FROM dbo.TblMedicalServiceInvoiceState WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@bill AND DocumentType=@type) THROW 51000,'External request invoice state already exists.',1; INSERT dbo.TblMedicalServiceInvoiceState(FatoraID,DocumentType,SickNo,IsPublishing,AttemptID,UpdatedAt,UpdatedBy) VALUES(@bill,@type,@sick,0,NEWID(),SYSUTCDATETIME(),@user)", cn, tx)
                    ' If a state row already exists for this RequestID and DocumentType, the
                    ' batch's THROW raises a SqlException and the whole registration rolls back.
                    ' Otherwise the row starts with IsPublishing 0 and a fresh AttemptID.
                    MedicalServiceExecutionService.Add(invoiceState, "@bill", SqlDbType.BigInt, requestId, 0)
                    MedicalServiceExecutionService.Add(invoiceState, "@type", SqlDbType.BigInt, DocumentType, 0)
                    MedicalServiceExecutionService.Add(invoiceState, "@sick", SqlDbType.BigInt, sickNo, 0)
                    MedicalServiceExecutionService.Add(invoiceState, "@user", SqlDbType.BigInt, user, 0)
                    invoiceState.ExecuteNonQuery()
                End Using

                ' Each test gets its own GUID MedicalServiceID, with status Pending, Quantity 1,
                ' DocNo 0 and no source encounter. FatoraID, DocumentType, SickNo and EiadaNo are
                ' the four keys ReadCases uses to gather these rows.
                For Each itemId In itemIds
                    Dim serviceId = Guid.NewGuid()
                    Using execution As New SqlCommand("INSERT dbo.TblMedicalServiceExecution(MedicalServiceID,FatoraID,DocumentType,SickNo,SourceEncounterID,ItemID,ItemName,EiadaNo,EiadaTypeNo,DocNo,Quantity,RequestedDate,Status,Documentation,LabResult,LabMahlolNo,CreatedAt,CreatedBy,UpdatedAt,UpdatedBy) VALUES(@id,@bill,@type,@sick,NULL,@item,@name,@clinic,@clinicType,0,1,SYSDATETIME(),N'Pending',@note,N'',0,SYSUTCDATETIME(),@user,SYSUTCDATETIME(),@user)", cn, tx)
                        MedicalServiceExecutionService.Add(execution, "@id", SqlDbType.UniqueIdentifier, serviceId, 0)
                        MedicalServiceExecutionService.Add(execution, "@bill", SqlDbType.BigInt, requestId, 0)
                        MedicalServiceExecutionService.Add(execution, "@type", SqlDbType.BigInt, DocumentType, 0)
                        MedicalServiceExecutionService.Add(execution, "@sick", SqlDbType.BigInt, sickNo, 0)
                        MedicalServiceExecutionService.Add(execution, "@item", SqlDbType.BigInt, itemId, 0)
                        MedicalServiceExecutionService.Add(execution, "@name", SqlDbType.NVarChar, itemNames(itemId), 300)
                        MedicalServiceExecutionService.Add(execution, "@clinic", SqlDbType.BigInt, draft.EiadaNo, 0)
                        ' The clinic type is looked up once per test inside the same transaction,
                        ' and is 0 when the clinic row or its value is missing.
                        MedicalServiceExecutionService.Add(execution, "@clinicType", SqlDbType.BigInt, LabEiadaTypeNo(cn, tx, draft.EiadaNo), 0)
                        ' Size -1 sends the note as nvarchar(max), and an empty note is stored as
                        ' an empty string rather than NULL here.
                        MedicalServiceExecutionService.Add(execution, "@note", SqlDbType.NVarChar, If(draft.Note.Length = 0, "", draft.Note), -1)
                        MedicalServiceExecutionService.Add(execution, "@user", SqlDbType.BigInt, user, 0)
                        execution.ExecuteNonQuery()
                    End Using
                    ' Logs an event for each new service row inside the same transaction, with a
                    ' message naming the request ID, so a rollback removes it too.
                    MedicalServiceExecutionService.EventRow(cn, tx, serviceId, "Published", "", "Pending", "External lab-to-lab request " & requestId.ToString(CultureInfo.InvariantCulture), draft.Note, "", 0, user, 0)
                Next
                ' Commits only after every test row and event is written, so a failure on any test
                ' leaves no partial request.
                tx.Commit()
                Return requestId
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the supplier's TreeName for a request. The result is an empty string for a
    ''' non-positive ID, a missing request table, an unknown or deleted request, or a supplier with
    ''' no TblTree row, because the inner JOIN finds nothing.
    ''' </summary>
    Public Shared Function ReadSourceName(cs As String, fatoraId As Long) As String
        If fatoraId <= 0 Then Return ""
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using guard As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblLabExternalRequest',N'U') IS NULL THEN 0 ELSE 1 END", cn)
                If Convert.ToInt32(guard.ExecuteScalar(), CultureInfo.InvariantCulture) = 0 Then Return ""
            End Using
            Using cmd As New SqlCommand("SELECT TOP(1) ISNULL(t.TreeName,N'') FROM dbo.TblLabExternalRequest x JOIN dbo.TblTree t ON t.TreeID=x.SupplierTreeID WHERE x.RequestID=@bill AND x.DocumentType=@type AND ISNULL(x.Del,0)=0", cn)
                MedicalServiceExecutionService.Add(cmd, "@bill", SqlDbType.BigInt, fatoraId, 0)
                MedicalServiceExecutionService.Add(cmd, "@type", SqlDbType.BigInt, DocumentType, 0)
                Dim value = cmd.ExecuteScalar()
                Return If(value Is Nothing OrElse Convert.IsDBNull(value), "", Convert.ToString(value, CultureInfo.CurrentCulture).Trim())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Throws unless LabClinicCheck accepts the department. When LabClinicCheck is Nothing, every
    ''' department is rejected.
    ''' </summary>
    Private Shared Sub RequireLab(eiadaNo As Long)
        Dim lab = MedicalServiceExecutionService.LabClinicCheck
        If lab Is Nothing OrElse Not lab(eiadaNo) Then Throw New ArgumentException("اختر قسم مختبر معتمدًا.")
    End Sub

    ''' <summary>
    ''' Runs on the caller's connection and transaction, and its UPDLOCK,HOLDLOCK lock on the clinic
    ''' row lasts until that transaction ends. It returns 0 when the clinic row or its type is
    ''' missing.
    ''' </summary>
    Private Shared Function LabEiadaTypeNo(connection As SqlConnection, tx As SqlTransaction, eiadaNo As Long) As Long
        Using clinicType As New SqlCommand("SELECT ISNULL(EiadaTypeNo,0) FROM dbo.TblEiada WITH(UPDLOCK,HOLDLOCK) WHERE EiadaNo=@clinic", connection, tx)
            MedicalServiceExecutionService.Add(clinicType, "@clinic", SqlDbType.BigInt, eiadaNo, 0)
            Dim value = clinicType.ExecuteScalar()
            Return If(value Is Nothing OrElse Convert.IsDBNull(value), 0, Convert.ToInt64(value, CultureInfo.InvariantCulture))
        End Using
    End Function

    ''' <summary>
    ''' Input to Register. Strings default to empty so the Trim and Length checks work on an
    ''' untouched draft, and callers fill the read-only ItemIds list in place rather than replacing
    ''' it.
    ''' </summary>
    Public NotInheritable Class Draft
        Public Property SupplierTreeID As Long
        Public Property CaseName As String = ""
        Public Property Sex As String = ""
        Public Property BirthDate As Date?
        Public Property Note As String = ""
        Public Property EiadaNo As Long
        Public ReadOnly Property ItemIds As List(Of Long) = New List(Of Long)()
    End Class

    ''' <summary>
    ''' Holds the three company-wide settings. The defaults False, False and 0 are what ReadSettings
    ''' returns when the columns or the settings row are absent.
    ''' </summary>
    Public NotInheritable Class Settings
        Public Property Billing As Boolean
        Public Property PostJournal As Boolean
        Public Property PriceSource As Byte
    End Class
End Class
