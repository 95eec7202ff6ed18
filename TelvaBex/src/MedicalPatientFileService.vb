' Reads pages for the patient-file tabs from SQL Server: visits, admissions, invoice rows, lab
' results and scanned attachments, plus a clinical activity journal, each returned as a DataTable
' of at most 200 rows in descending ID order. The Read* wrappers call ReadPage and then ReadCore.
' ReadCore maps common output columns to each kind's source columns and records the required
' columns. It then opens a connection with a connect timeout capped at 15 seconds, checks those
' columns through EnsureSchema, and runs one parameterized SELECT. Column lists from sys.columns
' are cached in a shared, lock-guarded dictionary, and HasColumn uses the same cache to replace
' optional columns with typed NULLs. Attachment preview and invoice type lookup check records
' through the TblKhedma, TblQaid and TblSheet chain.
Imports System.Data.SqlClient
Imports System.Globalization

' Read-only service for server-side pagination of the patient file tabs.
Public NotInheritable Class MedicalPatientFileService
    Public Const PageSize As Integer = 200
    ''' <summary>
    ''' Used only to convert the preview COUNT(*) result.
    ''' </summary>
    Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture
    Private Shared ReadOnly TableColumnsLock As New Object()
    ''' <summary>
    ''' Keys are the connection string, a '|' and the table name, compared case-insensitively.
    ''' Values are case-insensitive column-name sets, and only non-empty lists are ever stored.
    ''' </summary>
    Private Shared ReadOnly TableColumnsCache As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Assigned from outside this class. While it is Nothing, CanViewPatientActivity denies every
    ''' user, so ReadActivityAuthorized throws until a check is assigned.
    ''' </summary>
    Public Shared Property ActivityViewPermissionCheck As Func(Of Long, Boolean)

    ''' <summary>
    ''' All members are Shared; the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Server-side gate for viewing a patient's medical activity.</summary>
    Public Shared Function CanViewPatientActivity(userNo As Long) As Boolean
        ' Only negative user numbers are denied here; 0 still reaches the delegate for its
        ' decision.
        If userNo < 0 Then Return False
        Dim check = ActivityViewPermissionCheck
        If check Is Nothing Then Return False
        ' Any exception thrown by the delegate counts as no permission and never reaches the
        ' caller.
        Try
            Return check(userNo)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The wrappers differ only in the kind they pass to ReadPage. Visits and Admissions leave
    ''' invoiceDocumentType at 0, and their DocumentType column is a typed NULL regardless.
    ''' </summary>
    Public Shared Function ReadVisits(cs As String, sickNo As Long, filter As MedicalPatientFileFilter, Optional beforeId As Long = 0) As DataTable
        Return ReadPage(cs, sickNo, MedicalPatientFileKind.Visits, filter, beforeId)
    End Function

    Public Shared Function ReadAdmissions(cs As String, sickNo As Long, filter As MedicalPatientFileFilter, Optional beforeId As Long = 0) As DataTable
        Return ReadPage(cs, sickNo, MedicalPatientFileKind.Admissions, filter, beforeId)
    End Function

    Public Shared Function ReadInvoices(cs As String, sickNo As Long, filter As MedicalPatientFileFilter, Optional beforeId As Long = 0, Optional invoiceDocumentType As Long = 0) As DataTable
        Return ReadPage(cs, sickNo, MedicalPatientFileKind.Invoices, filter, beforeId, invoiceDocumentType)
    End Function

    ''' <summary>
    ''' Results treat invoiceDocumentType as Invoices do: it is projected into the output, not used
    ''' as a filter.
    ''' </summary>
    Public Shared Function ReadResults(cs As String, sickNo As Long, filter As MedicalPatientFileFilter, Optional beforeId As Long = 0, Optional invoiceDocumentType As Long = 0) As DataTable
        Return ReadPage(cs, sickNo, MedicalPatientFileKind.Results, filter, beforeId, invoiceDocumentType)
    End Function

    ''' <summary>
    ''' Unlike ReadInvoices and ReadResults, the optional invoiceDocumentType comes before beforeId
    ''' here, so positional callers must follow this order. A non-zero type keeps only attachments
    ''' of that DocumentType. With 0, each attachment's type is instead checked against the archive
    ''' chain inside the query.
    ''' </summary>
    Public Shared Function ReadAttachments(cs As String, sickNo As Long, filter As MedicalPatientFileFilter, Optional invoiceDocumentType As Long = 0, Optional beforeId As Long = 0) As DataTable
        Return ReadPage(cs, sickNo, MedicalPatientFileKind.Attachments, filter, beforeId, invoiceDocumentType)
    End Function

    ''' <summary>
    ''' Returns the single archive document type recorded for this patient's invoice. It returns 0
    ''' when either ID is not positive, when no verified record exists, or when the records disagree
    ''' on the type.
    ''' </summary>
    Public Shared Function ResolveInvoiceDocumentType(cs As String, sickNo As Long, fatoraId As Long) As Long
        If sickNo <= 0 OrElse fatoraId <= 0 Then Return 0
        If String.IsNullOrWhiteSpace(cs) Then Throw New InvalidOperationException("Database connection is unavailable.")
        Dim requirements As New Dictionary(Of String, String())(StringComparer.Ordinal)
        requirements.Add("TblKhedma", {"QaidID", "FatoraID", "SickNo", "Del"})
        ' Registers the TblQaid and TblSheet columns that VerifiedInvoiceTypeSql reads.
        ArchiveRequirements(requirements)
        Dim builder As New SqlConnectionStringBuilder(cs)
        ' Caps the connect timeout at 15 seconds: 30 becomes 15, 5 stays 5, and 0 (no limit) also
        ' becomes 15. The same clamp precedes every connection in this class.
        If builder.ConnectTimeout = 0 OrElse builder.ConnectTimeout > 15 Then builder.ConnectTimeout = 15
        Using connection As New SqlConnection(builder.ConnectionString)
            connection.Open()
            EnsureSchema(connection, requirements)
            ' The lookup aggregates with a HAVING clause and no GROUP BY, so it returns one row or
            ' none. No row makes ExecuteScalar return Nothing, which maps to 0 below.
            Using command As New SqlCommand(VerifiedInvoiceTypeSql("@SickNo", "@FatoraID"), connection)
                command.CommandTimeout = 15
                command.Parameters.Add("@SickNo", SqlDbType.BigInt).Value = sickNo
                command.Parameters.Add("@FatoraID", SqlDbType.BigInt).Value = fatoraId
                Dim value = command.ExecuteScalar()
                Return If(value Is Nothing OrElse Convert.IsDBNull(value), 0L, Convert.ToInt64(value))
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Returns String.Empty for a non-positive number. Convert.ToString also yields an empty string
    ''' when no undeleted clinic matches or the name is NULL.
    ''' </summary>
    Public Shared Function ReadClinicName(cs As String, eiadaNo As Long) As String
        If eiadaNo <= 0 Then Return String.Empty
        If String.IsNullOrWhiteSpace(cs) Then Throw New InvalidOperationException("Database connection is unavailable.")
        Dim requirements As New Dictionary(Of String, String())(StringComparer.Ordinal)
        requirements.Add("TblEiada", {"EiadaNo", "EiadaName", "Del"})
        Dim builder As New SqlConnectionStringBuilder(cs)
        If builder.ConnectTimeout = 0 OrElse builder.ConnectTimeout > 15 Then builder.ConnectTimeout = 15
        Using connection As New SqlConnection(builder.ConnectionString)
            connection.Open()
            EnsureSchema(connection, requirements)
            Using command As New SqlCommand("SELECT EiadaName FROM dbo.TblEiada WHERE EiadaNo=@EiadaNo AND ISNULL(Del,0)<>1", connection)
                command.CommandTimeout = 15
                command.Parameters.Add("@EiadaNo", SqlDbType.BigInt).Value = eiadaNo
                Return Convert.ToString(command.ExecuteScalar(), CultureInfo.CurrentCulture)
            End Using
        End Using
    End Function
    Public Shared Function ReadOpenAdmissions(cs As String, Optional eiadaNo As Long = 0, Optional searchText As String = "", Optional beforeId As Long = 0) As DataTable
        Dim filter As New MedicalPatientFileFilter With {.EiadaNo = eiadaNo, .SearchText = searchText}
        Return ReadCore(cs, 0L, MedicalPatientFileKind.Admissions, filter, beforeId, 0L, True)
    End Function

    ''' <summary>Patient clinical activity journal; newest first, page limited.</summary>
    Friend Shared Function ReadActivity(cs As String, sickNo As Long, Optional beforeId As Long = 0) As DataTable
        ' Arguments are checked before any connection is opened.
        If sickNo <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(sickNo))
        If beforeId < 0 Then Throw New ArgumentOutOfRangeException(NameOf(beforeId))
        If String.IsNullOrWhiteSpace(cs) Then Throw New InvalidOperationException("Database connection is unavailable.")
        Dim requirements As New Dictionary(Of String, String())(StringComparer.Ordinal)
        ' Only the columns the query cannot do without are required here. SickNo, ActingDocNo,
        ' Section, ActionKind and DetailText are probed below and become typed NULLs when absent.
        requirements.Add("TblDoctorEncounterAudit", {"IDNumber", "EncounterID", "EventType", "EventText", "EventDate", "EventTime", "UserNo", "SaveDate", "SaveTime", "Del"})
        requirements.Add("TblDoctorEncounter", {"IDNumber", "SickNo", "Del"})
        Dim builder As New SqlConnectionStringBuilder(cs)
        If builder.ConnectTimeout = 0 OrElse builder.ConnectTimeout > 15 Then builder.ConnectTimeout = 15
        Using connection As New SqlConnection(builder.ConnectionString)
            connection.Open()
            EnsureSchema(connection, requirements)
            Dim hasSick = HasColumn(connection, "TblDoctorEncounterAudit", "SickNo")
            Dim hasDoc = HasColumn(connection, "TblDoctorEncounterAudit", "ActingDocNo")
            Dim hasSec = HasColumn(connection, "TblDoctorEncounterAudit", "Section")
            Dim hasAction = HasColumn(connection, "TblDoctorEncounterAudit", "ActionKind")
            Dim hasDetail = HasColumn(connection, "TblDoctorEncounterAudit", "DetailText")
            Dim sickExpression = If(hasSick, "a.SickNo", "CAST(NULL AS bigint)")
            Dim docExpression = If(hasDoc, "a.ActingDocNo", "CAST(NULL AS bigint)")
            Dim sectionExpression = If(hasSec, "a.Section", "CAST(NULL AS nvarchar(200))")
            Dim actionExpression = If(hasAction, "a.ActionKind", "CAST(NULL AS nvarchar(50))")
            Dim detailExpression = If(hasDetail, "a.DetailText", "CAST(NULL AS nvarchar(max))")
            ' Without a SickNo column on the audit table, entries are found only through the
            ' patient's encounters. With that column, entries tagged directly with the patient are
            ' included too, even when their encounter is not one of the patient's.
            Dim sickCondition = If(hasSick, "a.SickNo=@SickNo OR a.EncounterID IN (SELECT e.IDNumber FROM dbo.TblDoctorEncounter e WHERE e.SickNo=@SickNo)", "a.EncounterID IN (SELECT e.IDNumber FROM dbo.TblDoctorEncounter e WHERE e.SickNo=@SickNo)")
            ' Returns the 200 highest IDNumber values below @BeforeId, where 0 means the first
            ' page. For example, if a page ends at IDNumber 301, calling again with beforeId 301
            ' returns entries from 300 down. EventText is cut to 400 characters, and ActingUser
            ' falls back to the UserNo text when no TblUser row matches. Without an ActingDocNo
            ' column, the doctor join compares against NULL, so ActingDoctor is NULL.
            Dim sql = "SELECT TOP (200) a.IDNumber, a.EventDate AS [Date], TRY_CONVERT(time,a.EventTime) AS [Time], a.EventType, LEFT(a.EventText,400) AS EventText, " &
                sickExpression & " AS SickNo, a.EncounterID, a.UserNo, COALESCE(u.UserName, CONVERT(nvarchar(30),a.UserNo)) AS ActingUser, " &
                docExpression & " AS ActingDocNo, d.DocName AS ActingDoctor, " & sectionExpression & " AS Section, " & actionExpression & " AS ActionKind, " & detailExpression & " AS DetailText FROM dbo.TblDoctorEncounterAudit a " &
                "LEFT JOIN dbo.TblUser u ON u.UserNo=a.UserNo LEFT JOIN dbo.TblDoctor d ON d.DocNo=" & If(hasDoc, "a.ActingDocNo", "CAST(NULL AS bigint)") & " AND ISNULL(d.Del,0)<>1 WHERE ISNULL(a.Del,0)<>1 AND (" & sickCondition & ") AND (@BeforeId=0 OR a.IDNumber<@BeforeId) ORDER BY a.IDNumber DESC"
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = 15
                command.Parameters.Add("@SickNo", SqlDbType.BigInt).Value = sickNo
                command.Parameters.Add("@BeforeId", SqlDbType.BigInt).Value = beforeId
                Dim table As New DataTable("PatientClinicalActivity")
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(table)
                End Using
                Return table
            End Using
        End Using
    End Function

    ''' <summary>Reads the medical-activity journal after checking the user's permission.</summary>
    Public Shared Function ReadActivityAuthorized(cs As String, sickNo As Long, userNo As Long, Optional beforeId As Long = 0) As DataTable
        ' The permission check runs before ReadActivity validates anything. An unauthorized user
        ' therefore gets UnauthorizedAccessException even when the other arguments are invalid.
        If Not CanViewPatientActivity(userNo) Then Throw New UnauthorizedAccessException("لا تملك صلاحية عرض النشاط الطبي للحالة. الصلاحية مقصورة على الأطباء المفعّل لديهم النموذج الطبي.")
        Return ReadActivity(cs, sickNo, beforeId)
    End Function

    ''' <summary>Verifies an attachment against its authoritative invoice row before preview.</summary>
    Public Shared Function ResolveAttachmentPreview(cs As String, sickNo As Long, scannerId As Long, documentId As Long, fatoraId As Long) As Long
        ' The checks run in a fixed order: all IDs positive, then a verified archive type for the
        ' invoice, then documentId equal to fatoraId, then exactly one matching scanner row. The
        ' first failure throws, and the verified type is returned only when every check passes.
        If sickNo <= 0 OrElse scannerId <= 0 OrElse documentId <= 0 OrElse fatoraId <= 0 Then Throw New InvalidOperationException("بيانات المرفق غير مكتملة؛ لا يمكن فتح المعاينة.")
        ' Opens its own connection. A result of 0 means no single verified type, which the next
        ' line rejects.
        Dim documentType = ResolveInvoiceDocumentType(cs, sickNo, fatoraId)
        If documentType <= 0 Then Throw New InvalidOperationException("نوع مستند الأرشيف غير موثق لفاتورة هذه الحالة؛ تعذر التحقق من المرفق. لن تُفتح معاينة.")
        If documentId <> fatoraId Then Throw New InvalidOperationException("مرفق الأرشيف مرتبط بسجل آخر غير فاتورة هذه الحالة؛ رُفضت المعاينة.")
        If String.IsNullOrWhiteSpace(cs) Then Throw New InvalidOperationException("Database connection is unavailable.")
        Dim requirements As New Dictionary(Of String, String())(StringComparer.Ordinal)
        requirements.Add("TblScanner", {"IDNumber", "DocumentID", "DocumentType", "Del"})
        Dim builder As New SqlConnectionStringBuilder(cs)
        If builder.ConnectTimeout = 0 OrElse builder.ConnectTimeout > 15 Then builder.ConnectTimeout = 15
        Using connection As New SqlConnection(builder.ConnectionString)
            connection.Open()
            EnsureSchema(connection, requirements)
            ' COUNT(*) must be exactly 1. No matching row, or several undeleted rows with this
            ' IDNumber, invoice and type, both reject the preview.
            Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblScanner WHERE IDNumber=@id AND DocumentID=@doc AND DocumentType=@type AND ISNULL(Del,0)=0", connection)
                command.CommandTimeout = 15
                command.Parameters.Add("@id", SqlDbType.BigInt).Value = scannerId
                ' The invoice ID is bound here rather than documentId; the two are already known
                ' to be equal.
                command.Parameters.Add("@doc", SqlDbType.BigInt).Value = fatoraId
                command.Parameters.Add("@type", SqlDbType.BigInt).Value = documentType
                If Convert.ToInt64(command.ExecuteScalar(), Invariant) <> 1 Then Throw New InvalidOperationException("سجل المرفق غير موجود أو لا يطابق نوع المستند الموثق وبيانات فاتورة هذه الحالة؛ رُفضت المعاينة.")
            End Using
        End Using
        Return documentType
    End Function

    ''' <summary>Reads one page for the supplied patient after validating every column and
    ''' alias contract expected by the UI grids.</summary>
    Public Shared Function ReadPage(cs As String, sickNo As Long, kind As MedicalPatientFileKind, filter As MedicalPatientFileFilter, Optional beforeId As Long = 0, Optional invoiceDocumentType As Long = 0) As DataTable
        ' Only ReadPage requires a positive patient number. ReadCore accepts 0 because
        ' ReadOpenAdmissions relies on it.
        If sickNo <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(sickNo))
        Return ReadCore(cs, sickNo, kind, filter, beforeId, invoiceDocumentType, False)
    End Function

    Private Shared Function ReadCore(cs As String, sickNo As Long, kind As MedicalPatientFileKind, filter As MedicalPatientFileFilter, beforeId As Long, invoiceDocumentType As Long, openOnly As Boolean) As DataTable
        If String.IsNullOrWhiteSpace(cs) Then Throw New InvalidOperationException("Database connection is unavailable.")
        ' A missing filter means no clinic, date or search restriction.
        If filter Is Nothing Then filter = New MedicalPatientFileFilter()
        If beforeId < 0 OrElse filter.EiadaNo < 0 OrElse invoiceDocumentType < 0 Then Throw New ArgumentOutOfRangeException("IDs must not be negative.")
        ' Only the date parts are compared, so a From and To on the same day with different times
        ' pass.
        If filter.FromDate.HasValue AndAlso filter.ToDate.HasValue AndAlso filter.FromDate.Value.Date > filter.ToDate.Value.Date Then Throw New ArgumentException("From date must not follow To date.")

        ' Columns this page relies on are schema-validated before the query runs.
        Dim requirements As New Dictionary(Of String, String())(StringComparer.Ordinal)
        ' The clinic and doctor joins are shared by every kind, so their columns are always
        ' required.
        requirements.Add("TblEiada", {"EiadaNo", "EiadaName", "EiadaTypeNo", "Del"})
        requirements.Add("TblDoctor", {"DocNo", "DocName", "Del"})
        ' These variables hold SQL expressions, not values. Each kind maps the common output
        ' columns to its own sources, and columns a kind lacks stay as typed NULL casts, so every
        ' page has the same leading columns and types.
        Dim idColumn As String, dateColumn As String, titleColumn As String, statusColumn As String, sickColumn As String, eiadaColumn As String, doctorColumn As String
        Dim typeColumn As String = "c.EiadaTypeNo", fatoraColumn As String = "CAST(NULL AS bigint)", enterColumn As String = "CAST(NULL AS bigint)"
        Dim encounterColumn As String = "CAST(NULL AS bigint)", versionColumn As String = "CAST(NULL AS bigint)", rowVersionColumn As String = "CAST(NULL AS binary(8))", documentTypeColumn As String = "CAST(NULL AS bigint)"
        Dim table As String, fromSql As String, extraColumns As String = String.Empty
        Dim openColumn As String = String.Empty
        ' The kind chooses the source, the column expressions and the extra requirements;
        ' EnsureSchema later checks them all in one pass.
        Select Case kind
            Case MedicalPatientFileKind.Visits
                requirements.Add("TblDoctorEncounter", {"IDNumber", "EncounterDate", "EncounterType", "SickNo", "EiadaNo", "EiadaTypeNo", "DocNo", "FatoraID", "Status", "VersionNo", "RowVersion", "Del"})
                ' Visits come straight from encounters, and the encounter ID also serves as
                ' EncounterID.
                idColumn = "s.IDNumber" : dateColumn = "s.EncounterDate" : titleColumn = "s.EncounterType" : statusColumn = "s.Status" : sickColumn = "s.SickNo" : eiadaColumn = "s.EiadaNo" : doctorColumn = "s.DocNo" : typeColumn = "s.EiadaTypeNo" : fatoraColumn = "s.FatoraID" : encounterColumn = "s.IDNumber" : versionColumn = "s.VersionNo" : rowVersionColumn = "s.RowVersion" : table = "TblDoctorEncounter" : fromSql = "dbo.TblDoctorEncounter s"
            Case MedicalPatientFileKind.Admissions
                requirements.Add("TblEwa", {"EnterNo", "EnterDate", "SickNo", "EiadaNo", "EiadaTypeNo", "DocNo", "ItemID", "RoomNo", "BedNo", "FileExit", "Del"})
                requirements.Add("TblSick", {"SickNo", "SickName", "Del"})
                requirements.Add("TblItem", {"ItemID", "ItemName", "Del"})
                ' The INNER JOIN drops admissions whose patient row is missing or deleted, and the
                ' room item name becomes the title. Patient, RoomNo, BedNo and FileExit are extra
                ' columns returned only for this kind.
                idColumn = "s.EnterNo" : dateColumn = "s.EnterDate" : titleColumn = "room.ItemName" : statusColumn = "CONVERT(nvarchar(50),s.FileExit)" : sickColumn = "s.SickNo" : eiadaColumn = "s.EiadaNo" : doctorColumn = "s.DocNo" : enterColumn = "s.EnterNo" : typeColumn = "s.EiadaTypeNo" : table = "TblEwa" : fromSql = "dbo.TblEwa s INNER JOIN dbo.TblSick patient ON patient.SickNo=s.SickNo AND ISNULL(patient.Del,0)<>1 LEFT JOIN dbo.TblItem room ON room.ItemID=s.ItemID AND ISNULL(room.Del,0)<>1" : extraColumns = ", LEFT(patient.SickName,200) AS Patient, s.RoomNo, s.BedNo, s.FileExit"
                ' Only the open-admissions listing filters on FileExit; a single patient's
                ' ReadAdmissions includes closed admissions.
                If openOnly Then openColumn = " AND ISNULL(s.FileExit,0)<>1"
            Case MedicalPatientFileKind.Invoices
                InvoiceRequirements(requirements)
                ' Invoice rows show EsalDon converted to text as Status and also return it raw.
                idColumn = "s.IDNumber" : dateColumn = "s.SaveDate" : titleColumn = "s.VisitType" : statusColumn = "CONVERT(nvarchar(50),s.EsalDon)" : sickColumn = "s.SickNo" : eiadaColumn = "s.EiadaNo" : doctorColumn = "s.DocNo" : fatoraColumn = "s.FatoraID" : enterColumn = "s.EnterNo" : documentTypeColumn = "NULLIF(@DocumentType,0)" : table = "TblKhedma" : fromSql = "dbo.TblKhedma s" : extraColumns = ", s.EsalDon"
            Case MedicalPatientFileKind.Results
                InvoiceRequirements(requirements)
                requirements.Add("TblFatoraHaraka", {"IDNumber", "FatoraID", "ItemName", "LabResult", "HospitalInfo", "HideRow", "EiadaNo", "EiadaTypeNo", "DocNo"})
                ' Each result row takes patient, date and admission number from the newest
                ' undeleted invoice row with the same FatoraID and patient. The CROSS APPLY drops
                ' rows with no such invoice. Here openColumn holds the result filter rather than
                ' an open-only flag: HospitalInfo must equal fat_khedma, the row must not be
                ' hidden, and LabResult must be non-blank after trimming.
                idColumn = "s.IDNumber" : dateColumn = "k.SaveDate" : titleColumn = "s.ItemName" : statusColumn = "CAST(NULL AS nvarchar(50))" : sickColumn = "k.SickNo" : eiadaColumn = "s.EiadaNo" : doctorColumn = "s.DocNo" : typeColumn = "s.EiadaTypeNo" : fatoraColumn = "s.FatoraID" : enterColumn = "k.EnterNo" : documentTypeColumn = "NULLIF(@DocumentType,0)" : table = "TblFatoraHaraka" : fromSql = "dbo.TblFatoraHaraka s CROSS APPLY (SELECT TOP (1) k0.SickNo,k0.SaveDate,k0.EnterNo FROM dbo.TblKhedma k0 WHERE k0.FatoraID=s.FatoraID AND k0.SickNo=@SickNo AND ISNULL(k0.Del,0)<>1 ORDER BY k0.IDNumber DESC) k" : openColumn = " AND s.HospitalInfo=N'fat_khedma' AND (s.HideRow=0 OR s.HideRow IS NULL) AND NULLIF(LTRIM(RTRIM(s.LabResult)),N'') IS NOT NULL"
            Case MedicalPatientFileKind.Attachments
                InvoiceRequirements(requirements)
                ' Attachments link to invoices through DocumentID = FatoraID. Patient, clinic,
                ' doctor and admission all come from the matched invoice row.
                requirements.Add("TblScanner", {"IDNumber", "DocumentID", "DocumentType", "FileName", "FileType", "ScanType", "SaveDate", "Del"})
                idColumn = "s.IDNumber" : dateColumn = "s.SaveDate" : titleColumn = "s.FileName" : statusColumn = "CAST(NULL AS nvarchar(50))" : sickColumn = "k.SickNo" : eiadaColumn = "k.EiadaNo" : doctorColumn = "k.DocNo" : fatoraColumn = "k.FatoraID" : enterColumn = "k.EnterNo" : documentTypeColumn = "s.DocumentType" : table = "TblScanner"
                Dim attachmentDocumentTypeFilter = "s.DocumentType=@DocumentType"
                ' With no type supplied, each attachment's own DocumentType must equal its
                ' invoice's single verified archive type and have a matching undeleted
                ' TblQaid/TblSheet record. With a type supplied, only that type is kept.
                If invoiceDocumentType = 0 Then
                    ' Assigning through the indexer replaces the entry InvoiceRequirements added
                    ' and adds QaidID to it; calling Add a second time would throw for the
                    ' duplicate key.
                    requirements("TblKhedma") = {"IDNumber", "QaidID", "FatoraID", "SaveDate", "VisitType", "EsalDon", "SickNo", "EiadaNo", "DocNo", "EnterNo", "Del"}
                    ArchiveRequirements(requirements)
                    ' VerifiedInvoiceTypeSql ends with a HAVING clause, so the appended AND
                    ' MIN(...) extends that HAVING condition, correlated to the outer invoice row
                    ' k0.
                    attachmentDocumentTypeFilter = "EXISTS (" & VerifiedInvoiceTypeSql("k0.SickNo", "k0.FatoraID") & " AND MIN(q.DocumentType)=s.DocumentType) AND " &
                        "EXISTS (SELECT 1 FROM dbo.TblQaid q INNER JOIN dbo.TblSheet sheet ON sheet.SheetID=q.DocumentType AND sheet.DocumentType=22 AND ISNULL(sheet.Del,0)<>1 WHERE q.QaidID=k0.QaidID AND q.DocumentID=k0.FatoraID AND q.SickNo=k0.SickNo AND q.DocumentType=s.DocumentType AND k0.QaidID>0 AND ISNULL(q.Del,0)<>1)"
                End If
                ' TOP (1) with IDNumber descending picks the newest qualifying invoice row. Each
                ' attachment therefore yields at most one output row, even when several invoice
                ' rows share its FatoraID.
                fromSql = "dbo.TblScanner s CROSS APPLY (SELECT TOP (1) k0.SickNo,k0.EiadaNo,k0.DocNo,k0.FatoraID,k0.EnterNo FROM dbo.TblKhedma k0 WHERE k0.FatoraID=s.DocumentID AND " & attachmentDocumentTypeFilter & " AND k0.SickNo=@SickNo AND ISNULL(k0.Del,0)<>1 ORDER BY k0.IDNumber DESC) k" : extraColumns = ", s.DocumentID, LEFT(s.FileType,100) AS FileType, LEFT(s.ScanType,100) AS ScanType"
            Case Else
                ' Unknown kinds fail before any connection is opened.
                Throw New ArgumentOutOfRangeException(NameOf(kind))
        End Select

        Dim connectionBuilder As New SqlConnectionStringBuilder(cs)
        If connectionBuilder.ConnectTimeout = 0 OrElse connectionBuilder.ConnectTimeout > 15 Then connectionBuilder.ConnectTimeout = 15
        Using connection As New SqlConnection(connectionBuilder.ConnectionString)
            connection.Open()
            ' The schema is checked before optional columns are probed or the query is built. A
            ' missing required column therefore raises NotSupportedException rather than a SQL
            ' error.
            EnsureSchema(connection, requirements)
            Dim delColumn = "ISNULL(s.Del,0)<>1"

            ' The time column is optional: Admissions use EnterTime, Visits EncounterTime, the others SaveTime;
            ' Results take it from the latest invoice row.
            Dim timeColumn = "CAST(NULL AS time)"
            Dim timeName = If(kind = MedicalPatientFileKind.Admissions, "EnterTime", If(kind = MedicalPatientFileKind.Visits, "EncounterTime", "SaveTime"))
            ' The column name is spliced into the SQL in brackets. TRY_CONVERT turns values that
            ' cannot be read as a time into NULL instead of failing the query.
            If kind <> MedicalPatientFileKind.Results AndAlso HasColumn(connection, table, timeName) Then timeColumn = "TRY_CONVERT(time,s.[" & timeName & "])"
            ' Results read the time from the same newest invoice row the CROSS APPLY selects,
            ' using a subquery with the same criteria and ordering.
            If kind = MedicalPatientFileKind.Results AndAlso HasColumn(connection, "TblKhedma", "SaveTime") Then timeColumn = "(SELECT TOP(1) TRY_CONVERT(time,k1.SaveTime) FROM dbo.TblKhedma k1 WHERE k1.FatoraID=s.FatoraID AND k1.SickNo=@SickNo AND ISNULL(k1.Del,0)<>1 ORDER BY k1.IDNumber DESC)"

            ' MedicalServiceID is exported only when present.
            Dim medicalServiceColumn = "CAST(NULL AS uniqueidentifier)"
            If kind = MedicalPatientFileKind.Results OrElse kind = MedicalPatientFileKind.Attachments Then
                If HasColumn(connection, table, "MedicalServiceID") Then medicalServiceColumn = "s.MedicalServiceID"
            End If
            ' The execution join is added only when every column it or the widened filter uses
            ' exists. Otherwise Results keep a NULL status and the LabResult-only filter set in
            ' the Select Case.
            If kind = MedicalPatientFileKind.Results AndAlso medicalServiceColumn = "s.MedicalServiceID" _
               AndAlso HasColumn(connection, "TblMedicalServiceExecution", "Documentation") AndAlso HasColumn(connection, "TblMedicalServiceExecution", "Status") _
               AndAlso HasColumn(connection, "TblFatoraHaraka", "DocumentType") AndAlso HasColumn(connection, "TblMedicalServiceExecution", "MedicalServiceID") _
               AndAlso HasColumn(connection, "TblMedicalServiceExecution", "SickNo") AndAlso HasColumn(connection, "TblMedicalServiceExecution", "FatoraID") _
               AndAlso HasColumn(connection, "TblMedicalServiceExecution", "DocumentType") AndAlso HasColumn(connection, "TblMedicalServiceExecution", "LabResult") Then
                fromSql &= " LEFT JOIN dbo.TblMedicalServiceExecution execution ON execution.MedicalServiceID=s.MedicalServiceID AND execution.SickNo=@SickNo AND execution.FatoraID=s.FatoraID AND execution.DocumentType=s.DocumentType"
                statusColumn = "execution.Status"
                ' Replaces the Results filter, so a row also qualifies when its execution record
                ' has non-blank documentation or a non-blank lab result.
                openColumn = " AND s.HospitalInfo=N'fat_khedma' AND (s.HideRow=0 OR s.HideRow IS NULL) AND (NULLIF(LTRIM(RTRIM(s.LabResult)),N'') IS NOT NULL OR NULLIF(LTRIM(RTRIM(execution.Documentation)),N'') IS NOT NULL OR NULLIF(LTRIM(RTRIM(execution.LabResult)),N'') IS NOT NULL)"
            End If

            ' TblFatoraHaraka's Del is not among the required columns, so when it is absent the
            ' deletion condition becomes always true.
            If kind = MedicalPatientFileKind.Results AndAlso Not HasColumn(connection, "TblFatoraHaraka", "Del") Then delColumn = "1=1"

            ' Open means the admission/case is still active. The flag is optional, but must not be invented.
            If kind = MedicalPatientFileKind.Admissions AndAlso openOnly AndAlso HasColumn(connection, "TblEwa", "ExitDate") Then openColumn &= " AND s.ExitDate IS NULL"

            ' The output column order and aliases are the same for every kind, followed by the
            ' kind's extraColumns, and SourceType is the table name as a literal. Search matches
            ' title, clinic and doctor names with LIKE and the ID as exact text. Admissions also
            ' search patient name, room and bed. openColumn is appended last, and ordering by ID
            ' descending supports beforeId paging.
            Dim sql = "SELECT TOP (200) " & idColumn & " AS IDNumber, " & dateColumn & " AS [Date], LEFT(" & titleColumn & ",200) AS Title, " &
                "LEFT(c.EiadaName,200) AS Clinic, LEFT(d.DocName,200) AS Doctor, " & statusColumn & " AS Status, " & documentTypeColumn & " AS DocumentType, " & fatoraColumn & " AS FatoraID, " & enterColumn & " AS EnterNo, " &
                encounterColumn & " AS EncounterID, N'" & table & "' AS SourceType, " & timeColumn & " AS [Time], " & medicalServiceColumn & " AS MedicalServiceID, " & sickColumn & " AS SickNo, " & eiadaColumn & " AS EiadaNo, " & doctorColumn & " AS DocNo, " & typeColumn & " AS EiadaTypeNo, " & versionColumn & " AS VersionNo, " & rowVersionColumn & " AS RowVersion" & extraColumns & " FROM " & fromSql & " " &
                "LEFT JOIN dbo.TblEiada c ON c.EiadaNo=" & eiadaColumn & " AND ISNULL(c.Del,0)<>1 LEFT JOIN dbo.TblDoctor d ON d.DocNo=" & doctorColumn & " AND ISNULL(d.Del,0)<>1 " &
                "WHERE " & delColumn & " AND (@AllPatients=1 OR " & sickColumn & "=@SickNo) AND (@EiadaNo=0 OR " & eiadaColumn & "=@EiadaNo) " &
                "AND (@BeforeId=0 OR " & idColumn & "<@BeforeId) AND (@FromDate IS NULL OR " & dateColumn & ">=@FromDate) AND (@ToDate IS NULL OR " & dateColumn & "<=@ToDate) " &
                "AND (@Search=N'' OR " & titleColumn & " LIKE @Pattern ESCAPE N'~' OR c.EiadaName LIKE @Pattern ESCAPE N'~' OR d.DocName LIKE @Pattern ESCAPE N'~' OR CONVERT(nvarchar(30)," & idColumn & ")=@Search" &
                If(kind = MedicalPatientFileKind.Admissions, " OR patient.SickName LIKE @Pattern ESCAPE N'~' OR s.RoomNo LIKE @Pattern ESCAPE N'~' OR s.BedNo LIKE @Pattern ESCAPE N'~'", String.Empty) & ")" & openColumn & " ORDER BY " & idColumn & " DESC"
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = 15
                command.Parameters.Add("@SickNo", SqlDbType.BigInt).Value = sickNo
                ' True only for ReadOpenAdmissions; @SickNo is then 0 and ignored.
                command.Parameters.Add("@AllPatients", SqlDbType.Bit).Value = openOnly
                command.Parameters.Add("@EiadaNo", SqlDbType.BigInt).Value = filter.EiadaNo
                command.Parameters.Add("@BeforeId", SqlDbType.BigInt).Value = beforeId
                ' Zero means no type. The projections wrap it in NULLIF, and the attachment filter
                ' references it only when it is non-zero.
                command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = invoiceDocumentType
                ' Dates are sent as SQL date values without time; DBNull disables that bound.
                command.Parameters.Add("@FromDate", SqlDbType.Date).Value = If(filter.FromDate.HasValue, CObj(filter.FromDate.Value.Date), DBNull.Value)
                command.Parameters.Add("@ToDate", SqlDbType.Date).Value = If(filter.ToDate.HasValue, CObj(filter.ToDate.Value.Date), DBNull.Value)
                Dim search = (If(filter.SearchText, String.Empty)).Trim()
                ' The length check applies to the trimmed text. An empty search leaves @Search as
                ' N'', which turns off the whole search clause.
                If search.Length > PageSize Then Throw New ArgumentException("Search text is limited to 200 characters.")
                command.Parameters.Add("@Search", SqlDbType.NVarChar, PageSize).Value = search
                ' Escapes LIKE wildcards with ~ so the text matches literally: '50%_a' becomes
                ' '%50~%~_a%'. The size of 402 covers the worst case of 200 characters each
                ' escaped to two, plus the two surrounding % signs.
                command.Parameters.Add("@Pattern", SqlDbType.NVarChar, (PageSize * 2) + 2).Value = "%" & search.Replace("~", "~~").Replace("%", "~%").Replace("_", "~_").Replace("[", "~[") & "%"
                ' The table is named after the kind, for example 'Visits'.
                Dim result As New DataTable(kind.ToString())
                Using adapter As New SqlDataAdapter(command) : adapter.Fill(result) : End Using
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Registers the invoice table columns used by Invoices, Results and Attachments. It uses Add,
    ''' so it can run only once per requirements dictionary.
    ''' </summary>
    Private Shared Sub InvoiceRequirements(requirements As Dictionary(Of String, String()))
        requirements.Add("TblKhedma", {"IDNumber", "FatoraID", "SaveDate", "VisitType", "EsalDon", "SickNo", "EiadaNo", "DocNo", "EnterNo", "Del"})
    End Sub

    ''' <summary>
    ''' Uses Add, so callers must not have registered TblQaid or TblSheet already.
    ''' </summary>
    Private Shared Sub ArchiveRequirements(requirements As Dictionary(Of String, String()))
        ' Qaid/Sheet chain used to verify invoice document types from the archive.
        requirements.Add("TblQaid", {"QaidID", "DocumentID", "DocumentType", "SickNo", "Del"})
        requirements.Add("TblSheet", {"SheetID", "DocumentType", "Del"})
    End Sub

    ''' <summary>
    ''' The invoice row must have positive FatoraID and QaidID, and its TblQaid record must match on
    ''' QaidID, invoice and patient. The referenced sheet must also have DocumentType 22. HAVING
    ''' COUNT(DISTINCT ...)=1 returns a row only when all matching records agree: types {7,7} give
    ''' 7, while {7,9} or none give no row. Both arguments are spliced in as SQL text, either a
    ''' parameter name or a correlated column.
    ''' </summary>
    Private Shared Function VerifiedInvoiceTypeSql(patientExpression As String, invoiceExpression As String) As String
        Return "SELECT MIN(q.DocumentType) AS DocumentType FROM dbo.TblKhedma bill INNER JOIN dbo.TblQaid q ON q.QaidID=bill.QaidID AND q.DocumentID=bill.FatoraID AND q.SickNo=bill.SickNo AND ISNULL(q.Del,0)<>1 INNER JOIN dbo.TblSheet sheet ON sheet.SheetID=q.DocumentType AND sheet.DocumentType=22 AND ISNULL(sheet.Del,0)<>1 WHERE bill.SickNo=" & patientExpression & " AND bill.FatoraID=" & invoiceExpression & " AND bill.FatoraID>0 AND bill.QaidID>0 AND q.DocumentType>0 AND ISNULL(bill.Del,0)<>1 HAVING COUNT(DISTINCT q.DocumentType)=1"
    End Function

    Private Shared Function TableColumns(connection As SqlConnection, tableName As String) As HashSet(Of String)
        ' The connection string is part of the key, so different servers or databases get separate
        ' entries.
        Dim key = (If(connection.ConnectionString, String.Empty)).Trim() & "|" & tableName
        SyncLock TableColumnsLock
            Dim cached As HashSet(Of String) = Nothing
            ' The lock guards only the dictionary, and the sys.columns query runs outside it. Two
            ' threads may both query the same table, and the later write replaces an equal set.
            If TableColumnsCache.TryGetValue(key, cached) Then Return cached
        End SyncLock

        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using command As New SqlCommand("SELECT c.name FROM sys.columns c WHERE c.object_id=OBJECT_ID(@TableName,N'U')", connection)
            command.CommandTimeout = 15
            ' OBJECT_ID with N'U' finds only user tables in dbo. A missing table, a view or a
            ' table the login cannot see gives an empty set.
            command.Parameters.Add("@TableName", SqlDbType.NVarChar, 260).Value = "dbo." & tableName
            Using reader = command.ExecuteReader()
                While reader.Read() : result.Add(reader.GetString(0)) : End While
            End Using
        End Using
        ' Empty results are not cached, so a table absent now is queried again on the next call.
        If result.Count > 0 Then
            SyncLock TableColumnsLock
                TableColumnsCache(key) = result
            End SyncLock
        End If
        Return result
    End Function
    ''' <summary>
    ''' Shares the cache with EnsureSchema, so probing optional columns after the schema check
    ''' usually needs no extra query.
    ''' </summary>
    Private Shared Function HasColumn(connection As SqlConnection, tableName As String, columnName As String) As Boolean
        Return TableColumns(connection, tableName).Contains(columnName)
    End Function
    ''' <summary>
    ''' Throws on the first missing column it meets, naming the table and column. A missing table
    ''' fails on its first required column, because its column set is empty.
    ''' </summary>
    Private Shared Sub EnsureSchema(connection As SqlConnection, requirements As Dictionary(Of String, String()))
        For Each item In requirements
            Dim columns = TableColumns(connection, item.Key)
            For Each required In item.Value
                If Not columns.Contains(required) Then Throw New NotSupportedException("Listing unavailable: dbo." & item.Key & "." & required & " is missing or inaccessible.")
            Next
        Next
    End Sub

End Class
