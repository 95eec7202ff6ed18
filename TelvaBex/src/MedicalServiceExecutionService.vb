' Guards and records the execution of medical services on invoices that have already been
' published: loading a service, reading worklists, saving documentation, changing status, and
' managing attachments and audio recordings. Every public operation opens its own connection
' through OpenConnection, which first checks schema readiness. Write paths then follow a fixed
' order inside one transaction: ValidateContext locks the invoice, re-reads the row, checks
' ownership, the publishing gate, permissions and the row version. The operation then writes its
' change through UpdateExecution and appends an EventRow. FinishContext commits and copies the new
' row version back into the caller's context so the next call can proceed without a reload.
' Permission and lab-clinic decisions come from the shared PermissionCheck and LabClinicCheck
' delegates, which the host must assign before use.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO

''' <summary>
''' Approved application boundary for post-publication Medical Service execution.
''' The service deliberately has no dependency on UI grids, form globals, object
''' graph navigation, or provider SQL outside its bounded contexts.
''' </summary>
Public NotInheritable Class MedicalServiceExecutionService
    ''' <summary>
    ''' Loads the whole execution row plus patient, clinic and doctor names through TOP(1)
    ''' subqueries. When a lookup row is missing, the name comes back NULL and Str turns it into an
    ''' empty string. ReadContext relies on e.* including RowVersion, Quantity and RequestedDate.
    ''' </summary>
    Private Const ContextSql As String =
        "SELECT e.*,(SELECT TOP(1) SickName FROM dbo.TblSick WHERE SickNo=e.SickNo) SickName,(SELECT TOP(1) EiadaName FROM dbo.TblEiada WHERE EiadaNo=e.EiadaNo) EiadaName,(SELECT TOP(1) DocName FROM dbo.TblDoctor WHERE DocNo=e.DocNo) DocName FROM dbo.TblMedicalServiceExecution e WHERE e.MedicalServiceID=@id"
    ''' <summary>
    ''' The class holds only shared members, so instances are never created.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Called with (action, user, clinic). Authorize reads it once per call; while it is Nothing,
    ''' every nonzero user fails authorization.
    ''' </summary>
    Public Shared Property PermissionCheck As Func(Of String, Long, Long, Boolean)
    ''' <summary>
    ''' Given a clinic number, decides MedicalServiceContext.IsLab. While it is Nothing, every
    ''' context is non-lab, so ValidateLabContext always throws and the lab-cancellation guard in
    ''' ChangeStatus never runs.
    ''' </summary>
    Public Shared Property LabClinicCheck As Func(Of Long, Boolean)
    ''' <summary>
    ''' Returns a new MedicalInvoiceSaveScope built directly from the five arguments; this method
    ''' itself does no validation or database work.
    ''' </summary>
    Public Shared Function AcquireInvoiceSave(
        connectionString As String,
        bill As Long,
        documentType As Long,
        sick As Long,
        user As Long) As MedicalInvoiceSaveScope
        Return New MedicalInvoiceSaveScope(connectionString, bill, documentType, sick, user)
    End Function
#Region "Database mechanics"
    ''' <summary>
    ''' Opens the connection and immediately runs the cached schema readiness check. If either step
    ''' fails, the connection is disposed before the exception is rethrown, so callers receive
    ''' either a ready, open connection or an exception.
    ''' </summary>
    Friend Shared Function OpenConnection(cs As String) As SqlConnection
        Dim connection = New SqlConnection(cs)
        Try
            connection.Open()
            EnsureReady(connection)
            Return connection
        Catch
            connection.Dispose()
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Every command gets a fixed 30-second timeout. tx may be Nothing, as in ReadOrders, which
    ''' runs outside a transaction.
    ''' </summary>
    Friend Shared Function CreateCommand(
        connection As SqlConnection,
        tx As SqlTransaction,
        sql As String) As SqlCommand
        Return New SqlCommand(sql, connection, tx) With {.CommandTimeout = 30}
    End Function
    ''' <summary>
    ''' A size of 0 adds the parameter without an explicit size; callers pass -1 for NVarChar(max)
    ''' and VarBinary(max). A Nothing value is sent as DBNull.
    ''' </summary>
    Friend Shared Sub Add(
        command As SqlCommand,
        name As String,
        kind As SqlDbType,
        value As Object,
        Optional size As Integer = 0)

        Dim parameter = If(size = 0, command.Parameters.Add(name, kind),
                           command.Parameters.Add(name, kind, size))
        parameter.Value = If(value, DBNull.Value)
        ' All decimals use precision 28, scale 9, so the exact h.Kmia=@quantity match in
        ' ValidateContext compares, for example, 2.5 as 2.500000000 whatever scale the .NET value
        ' carried.
        If kind = SqlDbType.Decimal Then
            parameter.Precision = 28
            parameter.Scale = 9
        End If
    End Sub
    ''' <summary>
    ''' Fills a DataTable named "Lines". The connection is already open, so the adapter leaves it
    ''' open for the following commands in the same transaction.
    ''' </summary>
    Friend Shared Function Table(command As SqlCommand) As DataTable
        Dim result As New DataTable("Lines")
        Using adapter As New SqlDataAdapter(command)
            adapter.Fill(result)
        End Using
        Return result
    End Function
    ''' <summary>
    ''' A NULL column reads as 0. Missing ids therefore compare as 0 in the ownership checks and SQL
    ''' filters.
    ''' </summary>
    Friend Shared Function Number(row As DataRow, key As String) As Long
        Return If(row.IsNull(key), 0L,
                  Convert.ToInt64(row(key), CultureInfo.InvariantCulture))
    End Function
    ''' <summary>
    ''' A NULL column reads as an empty string, so text checks like ProtectedLine never see Nothing.
    ''' </summary>
    Friend Shared Function Str(row As DataRow, key As String) As String
        Return If(row.IsNull(key), "",
                  Convert.ToString(row(key), CultureInfo.InvariantCulture))
    End Function
    Friend Shared Sub Key(command As SqlCommand, bill As Long, documentType As Long)
        Add(command, "@bill", SqlDbType.BigInt, bill)
        Add(command, "@type", SqlDbType.BigInt, documentType)
    End Sub
    ''' <summary>
    ''' Serializes work per invoice with sp_getapplock on a resource named from the bill number; for
    ''' example, bill 42 locks "Sila:MedicalInvoice:42". This covers every service row on that
    ''' invoice. With owner "Transaction", the lock is released on commit or rollback, and a
    ''' transaction must already be open. Shared mode lets LoadContext readers coexist, while the
    ''' default Exclusive mode makes writers wait up to 10,000 ms.
    ''' </summary>
    Friend Shared Sub LockInvoice(
        connection As SqlConnection,
        tx As SqlTransaction,
        bill As Long,
        owner As String,
        Optional lockMode As String = "Exclusive")
        Using command = CreateCommand(connection, tx,
            "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@resource,@LockMode=@mode,@LockOwner=@owner,@LockTimeout=10000; SELECT @r;")
            Add(command, "@resource", SqlDbType.NVarChar,
                "Sila:MedicalInvoice:" & bill.ToString(CultureInfo.InvariantCulture), 255)
            Add(command, "@mode", SqlDbType.NVarChar, lockMode, 32)
            Add(command, "@owner", SqlDbType.VarChar, owner, 32)
            ' sp_getapplock returns a negative code on timeout, deadlock or error. Each of these
            ' becomes a retryable DBConcurrencyException.
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) < 0 Then
                Throw New DBConcurrencyException("The service invoice is busy. Retry after the other operation finishes.")
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Decides whether a user may perform an action in a clinic. A negative user is rejected, and
    ''' user 0 skips every check. Otherwise the user row must exist and PermissionCheck must
    ''' approve. Users with no linked doctor, and the InvoiceSave action, stop there, as does a Read
    ''' for a referral list. In every other case, the linked doctor must be an undeleted member of
    ''' the clinic. For Read only, being the doctor on the service's source encounter for the same
    ''' patient is also enough.
    ''' </summary>
    Friend Shared Sub Authorize(
        connection As SqlConnection,
        tx As SqlTransaction,
        user As Long,
        clinic As Long,
        action As String,
        Optional encounter As Long = 0,
        Optional sick As Long = 0,
        Optional referralList As Boolean = False)
        If user < 0 Then Throw New UnauthorizedAccessException("Invalid medical service user.")
        If user = 0 Then Return
        Dim assignedDoctor As Long
        ' ISNULL turns a NULL DocNo into 0, which keeps "user exists without a doctor" distinct
        ' from "no such user". In the latter case ExecuteScalar returns Nothing.
        Using command = CreateCommand(connection, tx, "SELECT ISNULL(DocNo,0) FROM dbo.TblUser WHERE UserNo=@user")
            Add(command, "@user", SqlDbType.BigInt, user)
            Dim loaded = command.ExecuteScalar()
            If loaded Is Nothing Then Throw New UnauthorizedAccessException("Medical service user was not found.")
            assignedDoctor = Convert.ToInt64(loaded, CultureInfo.InvariantCulture)
        End Using
        ' The delegate is read into a local once, so the Nothing test and the call use the same
        ' instance.
        Dim check = PermissionCheck
        If check Is Nothing OrElse Not check(action, user, clinic) Then _
            Throw New UnauthorizedAccessException("Medical service permission denied: " & action & ".")
        ' A user with no linked doctor is authorized on the permission check alone. InvoiceSave
        ' never requires clinic membership.
        If assignedDoctor <= 0 OrElse action = "InvoiceSave" Then Return
        If action = "Read" AndAlso referralList Then Return
        Using command = CreateCommand(connection, tx,
            "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblDocEiada m JOIN dbo.TblDoctor d ON d.DocNo=m.DocNo JOIN dbo.TblEiada c ON c.EiadaNo=m.EiadaNo WHERE m.DocNo=@doctor AND m.EiadaNo=@clinic AND ISNULL(m.Del,0)=0 AND ISNULL(d.Del,0)=0 AND ISNULL(c.Del,0)=0) OR (@read=1 AND EXISTS(SELECT 1 FROM dbo.TblDoctorEncounter e WHERE e.IDNumber=@encounter AND e.SickNo=@sick AND e.DocNo=@doctor AND ISNULL(e.Del,0)=0)) THEN 1 ELSE 0 END")
            Add(command, "@doctor", SqlDbType.BigInt, assignedDoctor)
            Add(command, "@clinic", SqlDbType.BigInt, clinic)
            ' The encounter fallback applies only to Read. A doctor who wrote the source encounter
            ' but is not a member of the clinic can view the service, but an action such as
            ' "Document" is refused.
            Add(command, "@read", SqlDbType.Bit, action = "Read")
            Add(command, "@encounter", SqlDbType.BigInt, encounter)
            Add(command, "@sick", SqlDbType.BigInt, sick)
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then _
                Throw New UnauthorizedAccessException("The linked doctor is not authorized for this service department.")
        End Using
    End Sub
    ''' <summary>
    ''' Uses the cached inspection result. If the schema is not ready, throws
    ''' MedicalSchemaNotReadyException carrying the readiness details so callers can report what is
    ''' missing.
    ''' </summary>
    Private Shared Sub EnsureReady(connection As SqlConnection)
        Dim readiness = MedicalSchemaReadinessService.InspectServiceExecutionCached(connection)
        If Not readiness.IsReady Then Throw New MedicalSchemaNotReadyException(readiness)
    End Sub
#End Region
    ''' <summary>
    ''' Loads the invoice header from TblKhedma. If there is none and the TblLabExternalRequest
    ''' table exists, it falls back to a non-deleted external lab request with the same id, read
    ''' under UPDLOCK and HOLDLOCK so the row stays locked until the transaction ends. RequestedDate
    ''' adds SaveTime's seconds to SaveDate; for example, 08:30:15 adds 30,615 seconds, and a NULL
    ''' time counts as midnight. Returns Nothing only for a missing header when allowMissing is set.
    ''' Otherwise exactly one row must exist, belong to the patient, and be undeleted unless
    ''' allowDeleted is set.
    ''' </summary>
    Friend Shared Function Header(
        connection As SqlConnection,
        tx As SqlTransaction,
        bill As Long,
        sick As Long,
        allowMissing As Boolean,
        Optional allowDeleted As Boolean = False) As DataRow

        Dim rows As DataTable
        Using command = CreateCommand(connection, tx,
            "SELECT SickNo,ISNULL(SourceEncounterID,0) SourceEncounterID,DATEADD(second,DATEDIFF(second,CAST('00:00' AS time),ISNULL(SaveTime,CAST('00:00' AS time))),CAST(SaveDate AS datetime2)) RequestedDate,ISNULL(Del,0) Del FROM dbo.TblKhedma WHERE FatoraID=@bill")
            Add(command, "@bill", SqlDbType.BigInt, bill)
            rows = Table(command)
            If rows.Rows.Count = 0 Then
                ' The object check keeps the fallback query from failing on databases that lack
                ' the external request table.
                Using exists = CreateCommand(connection, tx,
                    "SELECT CASE WHEN OBJECT_ID(N'dbo.TblLabExternalRequest',N'U') IS NULL THEN 0 ELSE 1 END")
                    If Convert.ToInt32(exists.ExecuteScalar(), CultureInfo.InvariantCulture) = 1 Then
                        Using lab = CreateCommand(connection, tx,
                            "SELECT SickNo,0 SourceEncounterID,DATEADD(second,DATEDIFF(second,CAST('00:00' AS time),ISNULL(SaveTime,CAST('00:00' AS time))),CAST(SaveDate AS datetime2)) RequestedDate,ISNULL(Del,0) Del FROM dbo.TblLabExternalRequest WITH(UPDLOCK,HOLDLOCK) WHERE RequestID=@bill AND ISNULL(Del,0)=0")
                            Add(lab, "@bill", SqlDbType.BigInt, bill)
                            rows = Table(lab)
                        End Using
                    End If
                End Using
            End If
        End Using
        If rows.Rows.Count = 0 AndAlso allowMissing Then Return Nothing
        ' Two header rows, a different patient, or a deleted header all produce the same error, so
        ' the caller cannot tell which condition failed.
        If rows.Rows.Count <> 1 OrElse Number(rows.Rows(0), "SickNo") <> sick _
            OrElse (Number(rows.Rows(0), "Del") <> 0 AndAlso Not allowDeleted) Then
            Throw New InvalidOperationException(
                "The service invoice does not belong to this patient or is unavailable.")
        End If
        Return rows.Rows(0)
    End Function
    ''' <summary>
    ''' Returns an invoice's service lines as one shape of table. Document type 900001 reads
    ''' execution rows directly and leaves out cancelled ones. Other types read visible fat_khedma
    ''' invoice lines and left join the execution row, so a line not yet executed shows Pending with
    ''' empty documentation. Both queries keep only ItemType 1, alias their columns identically
    ''' (Kmia as Quantity), and compute HasAttachments from undeleted scanner rows.
    ''' </summary>
    Friend Shared Function ReadLines(
        connection As SqlConnection,
        tx As SqlTransaction,
        bill As Long,
        documentType As Long) As DataTable

        If documentType = 900001L Then
            Using command = CreateCommand(connection, tx,
                "SELECT e.IDNumber,e.MedicalServiceID,e.ItemID,e.ItemName,ISNULL(e.EiadaNo,0) EiadaNo,ISNULL(e.EiadaTypeNo,0) EiadaTypeNo,ISNULL(e.DocNo,0) DocNo,ISNULL(e.Quantity,0) Quantity,ISNULL(e.LabResult,N'') LabResult,ISNULL(e.LabMahlolNo,0) LabMahlolNo,ISNULL(e.Status,N'Pending') Status,ISNULL(e.Documentation,N'') Documentation,CAST(CASE WHEN EXISTS(SELECT 1 FROM dbo.TblScanner s WHERE s.MedicalServiceID=e.MedicalServiceID AND ISNULL(s.Del,0)=0) THEN 1 ELSE 0 END AS bit) HasAttachments FROM dbo.TblMedicalServiceExecution e JOIN dbo.TblItem i ON i.ItemID=e.ItemID WHERE e.FatoraID=@bill AND e.DocumentType=@type AND i.ItemType=1 AND e.Status<>N'Cancelled' ORDER BY e.IDNumber")
                Key(command, bill, documentType)
                Return Table(command)
            End Using
        End If
        Using command = CreateCommand(connection, tx,
            "SELECT h.IDNumber,h.MedicalServiceID,h.ItemID,h.ItemName,ISNULL(h.EiadaNo,0) EiadaNo,ISNULL(h.EiadaTypeNo,0) EiadaTypeNo,ISNULL(h.DocNo,0) DocNo,ISNULL(h.Kmia,0) Quantity,ISNULL(h.LabResult,N'') LabResult,ISNULL(h.LabMahlolNo,0) LabMahlolNo,ISNULL(e.Status,N'Pending') Status,ISNULL(e.Documentation,N'') Documentation,CAST(CASE WHEN EXISTS(SELECT 1 FROM dbo.TblScanner s WHERE s.MedicalServiceID=h.MedicalServiceID AND ISNULL(s.Del,0)=0) THEN 1 ELSE 0 END AS bit) HasAttachments FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID LEFT JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=h.MedicalServiceID WHERE h.FatoraID=@bill AND h.DocumentType=@type AND h.HospitalInfo=N'fat_khedma' AND ISNULL(h.HideRow,0)=0 AND i.ItemType=1 ORDER BY h.IDNumber")
            Key(command, bill, documentType)
            Return Table(command)
        End Using
    End Function
    ''' <summary>
    ''' A line is protected once it leaves Pending or holds any trimmed documentation, lab result,
    ''' lab solution number or attachment. For example, a Pending line with documentation "   " is
    ''' unprotected, but one with LabMahlolNo 5 is protected. CBool is safe here because both
    ''' ReadLines queries produce HasAttachments through a CASE that is never NULL.
    ''' </summary>
    Friend Shared Function ProtectedLine(row As DataRow) As Boolean
        Return Str(row, "Status") <> "Pending" OrElse Str(row, "Documentation").Trim.Length > 0 _
            OrElse Str(row, "LabResult").Trim.Length > 0 OrElse Number(row, "LabMahlolNo") > 0 _
            OrElse CBool(row("HasAttachments"))
    End Function
    ''' <summary>
    ''' Execution is allowed only when an invoice state row exists and its IsPublishing flag is
    ''' false. A missing row blocks just like an invoice still being published.
    ''' </summary>
    Friend Shared Sub CheckGate(
        connection As SqlConnection,
        tx As SqlTransaction,
        bill As Long,
        documentType As Long)
        Using command = CreateCommand(connection, tx,
            "SELECT IsPublishing FROM dbo.TblMedicalServiceInvoiceState WHERE FatoraID=@bill AND DocumentType=@type")
            Key(command, bill, documentType)
            Dim state = command.ExecuteScalar()
            If state Is Nothing OrElse Convert.ToBoolean(state, CultureInfo.InvariantCulture) Then _
                Throw New InvalidOperationException("Service execution is blocked until this invoice is successfully saved and published.")
        End Using
    End Sub
    ''' <summary>
    ''' Requires exactly one execution row and maps it into a fresh MedicalServiceContext. Quantity,
    ''' RowVersion and RequestedDate are converted without NULL handling, so those columns must hold
    ''' values. The connection string taken from the open connection is overwritten by callers that
    ''' pass the context on.
    ''' </summary>
    Friend Shared Function ReadContext(
        connection As SqlConnection,
        tx As SqlTransaction,
        id As Guid) As MedicalServiceContext

        Using command = CreateCommand(connection, tx, ContextSql)
            Add(command, "@id", SqlDbType.UniqueIdentifier, id)
            Dim rows = Table(command)
            If rows.Rows.Count <> 1 Then Throw New InvalidOperationException("The saved medical service was not found.")
            Dim row = rows.Rows(0)
            Dim result As New MedicalServiceContext With {
                .ConnectionString = connection.ConnectionString,
                .MedicalServiceID = id,
                .IDNumber = Number(row, "IDNumber"),
                .FatoraID = Number(row, "FatoraID"),
                .DocumentType = Number(row, "DocumentType"),
                .SickNo = Number(row, "SickNo"),
                .SourceEncounterID = Number(row, "SourceEncounterID"),
                .ItemID = Number(row, "ItemID"),
                .ItemName = Str(row, "ItemName"),
                .EiadaNo = Number(row, "EiadaNo"),
                .EiadaTypeNo = Number(row, "EiadaTypeNo"),
                .DocNo = Number(row, "DocNo"),
                .Quantity = Convert.ToDecimal(row("Quantity"), CultureInfo.InvariantCulture),
                .Status = Str(row, "Status"),
                .Documentation = Str(row, "Documentation"),
                .LabResult = Str(row, "LabResult"),
                .LabMahlolNo = Number(row, "LabMahlolNo"),
                .RowVersion = CType(row("RowVersion"), Byte()),
                .RequestedDate = CDate(row("RequestedDate")),
                .SickName = Str(row, "SickName"),
                .EiadaName = Str(row, "EiadaName"),
                .DocName = Str(row, "DocName")
            }
            ' IsLab is computed on the client from the delegate and not read from the database, so
            ' it reflects the current delegate each time a context is read.
            Dim labClinic = LabClinicCheck
            result.IsLab = labClinic IsNot Nothing AndAlso labClinic(result.EiadaNo)
            Return result
        End Using
    End Function
#Region "Public bounded-context operations"
    ''' <summary>
    ''' Reads once to learn the invoice, takes a Shared lock on it, then reads again so the result
    ''' reflects the row as it stands under the lock. It then applies the publishing gate and Read
    ''' authorization, including the source-encounter fallback. Committing releases the lock.
    ''' </summary>
    Public Shared Function LoadContext(
        connectionString As String,
        serviceId As Guid,
        user As Long) As MedicalServiceContext

        Using connection = OpenConnection(connectionString)
            Using tx = connection.BeginTransaction()
                Dim result = ReadContext(connection, tx, serviceId)
                LockInvoice(connection, tx, result.FatoraID, "Transaction", "Shared")
                result = ReadContext(connection, tx, serviceId)
                CheckGate(connection, tx, result.FatoraID, result.DocumentType)
                Authorize(connection, tx, user, result.EiadaNo, "Read", result.SourceEncounterID, result.SickNo)
                tx.Commit()
                ' SqlConnection.ConnectionString can drop the password once opened, so the
                ' caller's original string is restored. Every later operation reopens connections
                ' from this value through ContextConnection.
                result.ConnectionString = connectionString
                Return result
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Lists services requested for one saved patient from the requesting clinic's side
    ''' (requested=True): rows are matched through the source encounter's clinic, not the performing
    ''' clinic.
    ''' </summary>
    Public Shared Function ReadPatientOrders(
        connectionString As String,
        requestingClinic As Long,
        user As Long,
        sick As Long,
        Optional status As String = "Pending",
        Optional fromDate As Date? = Nothing,
        Optional toDate As Date? = Nothing,
        Optional search As String = "",
        Optional beforeId As Long = 0) As DataTable

        If sick <= 0 Then Throw New ArgumentException("Select a saved patient before reading requested services.")
        Return ReadOrders(connectionString, requestingClinic, user, sick, status, fromDate, toDate, search, beforeId, True)
    End Function
    ''' <summary>
    ''' Lists the performing clinic's worklist (requested=False). A sick value of 0 covers all
    ''' patients.
    ''' </summary>
    Public Shared Function ReadInbox(
        connectionString As String,
        clinic As Long,
        user As Long,
        Optional sick As Long = 0,
        Optional status As String = "Pending",
        Optional fromDate As Date? = Nothing,
        Optional toDate As Date? = Nothing,
        Optional search As String = "",
        Optional beforeId As Long = 0) As DataTable

        Return ReadOrders(connectionString, clinic, user, sick, status, fromDate, toDate, search, beforeId, False)
    End Function
    ''' <summary>
    ''' Validates filters, then authorizes Read with referralList set, so clinic membership is not
    ''' enforced up front. Instead, the query filters each row by the user's doctor. It returns at
    ''' most 200 rows from published invoices only, newest first. For the next page, pass the
    ''' smallest IDNumber of the previous page as beforeId. RequestingDoctorName comes from the
    ''' encounter's doctor, falling back to TblKhedma's DocNo, and is otherwise empty.
    ''' </summary>
    Private Shared Function ReadOrders(
        connectionString As String,
        clinic As Long,
        user As Long,
        sick As Long,
        status As String,
        fromDate As Date?,
        toDate As Date?,
        search As String,
        beforeId As Long,
        requested As Boolean) As DataTable

        ' A single exception covers a non-positive clinic, a negative patient and a negative
        ' cursor.
        If clinic <= 0 OrElse sick < 0 OrElse beforeId < 0 _
            Then Throw New ArgumentException("A valid provider clinic is required.")
        ' The array Contains uses ordinal equality, so "pending" is rejected. "All" turns the
        ' status filter off, and the query treats "Pending" as also including InProgress.
        If Not {"Pending", "InProgress", "Completed", "Cancelled", "All"}.Contains(status) _
            Then Throw New ArgumentException("Unknown service status.")
        ' Only calendar dates are compared. The query uses @from as midnight of its day and
        ' compares @to against the date part of RequestedDate, so the end day is included in full.
        If fromDate.HasValue AndAlso toDate.HasValue _
            AndAlso fromDate.Value.Date > toDate.Value.Date Then
            Throw New ArgumentException("Invalid inbox date interval.")
        End If
        Using connection = OpenConnection(connectionString)
            ' Runs without a transaction and without the invoice lock; the SELECT reads whatever
            ' is committed at that moment.
            Authorize(connection, Nothing, user, clinic, "Read", 0, sick, True)
            Using command = CreateCommand(connection, Nothing,
                "SELECT TOP(200) e.IDNumber,e.MedicalServiceID,e.FatoraID,e.DocumentType,e.SickNo,e.ItemID,e.ItemName,e.EiadaNo,e.DocNo,e.RequestedDate,e.Status,(SELECT TOP(1) SickName FROM dbo.TblSick WHERE SickNo=e.SickNo) SickName,(SELECT TOP(1) EiadaName FROM dbo.TblEiada WHERE EiadaNo=e.EiadaNo) EiadaName,(SELECT TOP(1) DocName FROM dbo.TblDoctor WHERE DocNo=e.DocNo) DocName,ISNULL((SELECT TOP(1) d.DocName FROM dbo.TblDoctor d WHERE d.DocNo=COALESCE((SELECT TOP(1) NULLIF(r.DocNo,0) FROM dbo.TblDoctorEncounter r WHERE r.IDNumber=e.SourceEncounterID AND r.SickNo=e.SickNo AND ISNULL(r.Del,0)=0),(SELECT TOP(1) NULLIF(k.DocNo,0) FROM dbo.TblKhedma k WHERE k.FatoraID=e.FatoraID AND k.SickNo=e.SickNo))),N'') RequestingDoctorName FROM dbo.TblMedicalServiceExecution e JOIN dbo.TblMedicalServiceInvoiceState p ON p.FatoraID=e.FatoraID AND p.DocumentType=e.DocumentType AND p.IsPublishing=0 WHERE ((@requested=0 AND e.EiadaNo=@clinic) OR (@requested=1 AND EXISTS(SELECT 1 FROM dbo.TblDoctorEncounter r WHERE r.IDNumber=e.SourceEncounterID AND r.SickNo=e.SickNo AND r.EiadaNo=@clinic AND ISNULL(r.Del,0)=0 AND (@user=0 OR EXISTS(SELECT 1 FROM dbo.TblUser ru WHERE ru.UserNo=@user AND (ISNULL(ru.DocNo,0)=0 OR ru.DocNo=r.DocNo)))))) AND (@sick=0 OR e.SickNo=@sick) AND (@status=N'All' OR e.Status=@status OR (@status=N'Pending' AND e.Status=N'InProgress')) AND (@from IS NULL OR e.RequestedDate>=@from) AND (@to IS NULL OR CAST(e.RequestedDate AS date)<=@to) AND (@cursor=0 OR e.IDNumber<@cursor) AND (@search=N'' OR CHARINDEX(@search,e.ItemName)>0 OR EXISTS(SELECT 1 FROM dbo.TblSick s WHERE s.SickNo=e.SickNo AND CHARINDEX(@search,s.SickName)>0)) AND (@user=0 OR EXISTS(SELECT 1 FROM dbo.TblUser u WHERE u.UserNo=@user AND (ISNULL(u.DocNo,0)=0 OR EXISTS(SELECT 1 FROM dbo.TblDocEiada m JOIN dbo.TblDoctor d ON d.DocNo=m.DocNo JOIN dbo.TblEiada c ON c.EiadaNo=m.EiadaNo WHERE m.DocNo=u.DocNo AND m.EiadaNo=e.EiadaNo AND ISNULL(m.Del,0)=0 AND ISNULL(d.Del,0)=0 AND ISNULL(c.Del,0)=0) OR EXISTS(SELECT 1 FROM dbo.TblDoctorEncounter r WHERE r.IDNumber=e.SourceEncounterID AND r.SickNo=e.SickNo AND r.DocNo=u.DocNo AND ISNULL(r.Del,0)=0)))) ORDER BY e.IDNumber DESC")
                Add(command, "@clinic", SqlDbType.BigInt, clinic)
                Add(command, "@user", SqlDbType.BigInt, user)
                Add(command, "@requested", SqlDbType.Bit, requested)
                Add(command, "@sick", SqlDbType.BigInt, sick)
                Add(command, "@status", SqlDbType.NVarChar, status, 20)
                Add(command, "@from", SqlDbType.Date, If(fromDate.HasValue, CObj(fromDate.Value.Date), DBNull.Value))
                Add(command, "@to", SqlDbType.Date, If(toDate.HasValue, CObj(toDate.Value.Date), DBNull.Value))
                Add(command, "@cursor", SqlDbType.BigInt, beforeId)
                ' Sent as NVarChar(max). Empty text disables the search, and any other text
                ' matches by substring in the item name or the patient name.
                Add(command, "@search", SqlDbType.NVarChar, If(search, ""), -1)
                Return Table(command)
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Gates archive review actions and reports whether the service is read-only. For "Read" it
    ''' returns IsReadOnly after read validation. On a read-only service only "Comment" is allowed,
    ''' authorized with the clinic's "Document" permission, and the method returns True. On an open
    ''' service the full writable Document validation, including the row-version match, must pass,
    ''' and the method returns False.
    ''' </summary>
    Friend Shared Function AuthorizeArchiveReview(
        connection As SqlConnection,
        tx As SqlTransaction,
        supplied As MedicalServiceContext,
        user As Long,
        action As String) As Boolean

        Dim current = ValidateContext(connection, tx, supplied, user, "Read", False)
        ' A read never fails because the service is closed; the caller gets the closed flag back
        ' instead.
        If action = "Read" Then Return current.IsReadOnly
        If current.IsReadOnly Then
            If action <> "Comment" Then
                Throw New UnauthorizedAccessException("الخدمة مغلقة؛ يسمح بتعقيب جديد فقط بصلاحيته.")
            End If
            Authorize(connection, tx, user, current.EiadaNo, "Document", current.SourceEncounterID, current.SickNo)
            Return True
        End If
        ValidateContext(connection, tx, supplied, user, "Document", True)
        Return False
    End Function
    ''' <summary>
    ''' Performs writable Document validation, optionally allowing correction of a completed lab
    ''' service, then insists the service is a lab service according to LabClinicCheck.
    ''' </summary>
    Friend Shared Function ValidateLabContext(
        connection As SqlConnection,
        tx As SqlTransaction,
        supplied As MedicalServiceContext,
        user As Long,
        allowPublishedCorrection As Boolean) As MedicalServiceContext

        Dim result = ValidateContext(connection, tx, supplied, user, "Document", True, allowPublishedCorrection)
        If Not result.IsLab Then Throw New InvalidOperationException("الخدمة المختارة ليست خدمة مختبر.")
        Return result
    End Function

    ''' <summary>
    ''' Central guard for every context-based operation. It reads to find the invoice, takes the
    ''' Exclusive invoice lock (reads included), re-reads, and rejects the call if invoice, document
    ''' type, patient, clinic, doctor or item differ from the caller's copy. It then applies the
    ''' publishing gate and authorization. For writes it also requires an identical row version, the
    ''' read-only rules, a valid header, and for invoice-backed types exactly one matching invoice
    ''' line.
    ''' </summary>
    Private Shared Function ValidateContext(
        connection As SqlConnection,
        tx As SqlTransaction,
        supplied As MedicalServiceContext,
        user As Long,
        action As String,
        writable As Boolean,
        Optional allowPublishedLabCorrection As Boolean = False,
        Optional allowLabArchive As Boolean = False) As MedicalServiceContext

        Dim current = ReadContext(connection, tx, supplied.MedicalServiceID)
        LockInvoice(connection, tx, current.FatoraID, "Transaction")
        current = ReadContext(connection, tx, supplied.MedicalServiceID)
        If current.FatoraID <> supplied.FatoraID OrElse current.DocumentType <> supplied.DocumentType _
            OrElse current.SickNo <> supplied.SickNo OrElse current.EiadaNo <> supplied.EiadaNo _
            OrElse current.DocNo <> supplied.DocNo OrElse current.ItemID <> supplied.ItemID Then _
            Throw New InvalidOperationException("Medical service context ownership has changed.")
        CheckGate(connection, tx, current.FatoraID, current.DocumentType)
        Authorize(connection, tx, user, current.EiadaNo, action, current.SourceEncounterID, current.SickNo)
        If writable Then
            ' This is the optimistic concurrency check: the caller's RowVersion must equal the
            ' stored one byte for byte, and a context with no version can never write.
            If supplied.RowVersion Is Nothing OrElse Not supplied.RowVersion.SequenceEqual(current.RowVersion) Then _
                Throw New DBConcurrencyException("This service changed. Reload before saving.")
            ' A read-only service stays writable in three cases: cancelling a Completed service;
            ' correcting a Completed lab service when allowPublishedLabCorrection is set; or any
            ' action when allowLabArchive is set and IsArchiveReadOnly is false. For example,
            ' "Document" on a read-only service with neither flag throws.
            If current.IsReadOnly Then
                If action <> "Cancel" OrElse current.Status <> "Completed" Then
                    If Not allowPublishedLabCorrection OrElse current.Status <> "Completed" OrElse Not current.IsLab Then
                        If Not allowLabArchive OrElse current.IsArchiveReadOnly Then
                            Throw New InvalidOperationException("Completed or cancelled service documentation is read-only.")
                        End If
                    End If
                End If
            End If
            ' allowMissing is False, so a write also fails if the invoice header was deleted,
            ' reassigned to another patient, or removed.
            Header(connection, tx, current.FatoraID, current.SickNo, False)
            ' For invoice-backed document types the execution row must still mirror exactly one
            ' visible invoice line by service id, item, clinic, doctor and exact quantity. Any
            ' later invoice edit therefore blocks writes until reconciled.
            If current.DocumentType <> 900001L Then
                Using command = CreateCommand(connection, tx,
                    "SELECT COUNT(*) FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.MedicalServiceID=@id AND h.FatoraID=@bill AND h.DocumentType=@type AND h.HospitalInfo=N'fat_khedma' AND ISNULL(h.HideRow,0)=0 AND i.ItemType=1 AND h.ItemID=@item AND h.EiadaNo=@clinic AND ISNULL(h.DocNo,0)=@doc AND h.Kmia=@quantity")
                    Key(command, current.FatoraID, current.DocumentType)
                    Add(command, "@id", SqlDbType.UniqueIdentifier, current.MedicalServiceID)
                    Add(command, "@item", SqlDbType.BigInt, current.ItemID)
                    Add(command, "@clinic", SqlDbType.BigInt, current.EiadaNo)
                    Add(command, "@doc", SqlDbType.BigInt, current.DocNo)
                    Add(command, "@quantity", SqlDbType.Decimal, current.Quantity)
                    If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then _
                        Throw New InvalidOperationException("The published service no longer matches its saved invoice line. Reconcile the invoice first.")
                End Using
            End If
        End If
        Return current
    End Function
    ''' <summary>
    ''' Rejects a context that was never loaded (no connection string) and opens a new,
    ''' readiness-checked connection for each operation.
    ''' </summary>
    Private Shared Function ContextConnection(context As MedicalServiceContext) As SqlConnection
        If context Is Nothing OrElse String.IsNullOrWhiteSpace(context.ConnectionString) Then _
            Throw New ArgumentException("Load the saved service context before using it.")
        Return OpenConnection(context.ConnectionString)
    End Function
    ''' <summary>
    ''' Appends one audit row per change. CreatedAt is server UTC time. Null texts are stored as
    ''' empty strings, and an attachment id of 0 becomes NULL through NULLIF.
    ''' </summary>
    Friend Shared Sub EventRow(
        connection As SqlConnection,
        tx As SqlTransaction,
        id As Guid,
        eventType As String,
        oldStatus As String,
        newStatus As String,
        reason As String,
        documentation As String,
        labResult As String,
        mahlol As Long,
        user As Long,
        Optional attachmentId As Long = 0)
        Using command = CreateCommand(connection, tx,
            "INSERT dbo.TblMedicalServiceEvent(MedicalServiceID,EventType,OldStatus,NewStatus,Reason,Documentation,LabResult,LabMahlolNo,AttachmentID,CreatedAt,CreatedBy) VALUES(@id,@event,@old,@new,@reason,@documentation,@lab,@mahlol,NULLIF(@attachment,0),SYSUTCDATETIME(),@user)")
            Add(command, "@id", SqlDbType.UniqueIdentifier, id)
            Add(command, "@event", SqlDbType.NVarChar, eventType, 40)
            Add(command, "@old", SqlDbType.NVarChar, oldStatus, 20)
            Add(command, "@new", SqlDbType.NVarChar, newStatus, 20)
            Add(command, "@reason", SqlDbType.NVarChar, If(reason, ""), -1)
            Add(command, "@documentation", SqlDbType.NVarChar, If(documentation, ""), -1)
            Add(command, "@lab", SqlDbType.NVarChar, If(labResult, ""), -1)
            Add(command, "@mahlol", SqlDbType.BigInt, mahlol)
            Add(command, "@attachment", SqlDbType.BigInt, attachmentId)
            Add(command, "@user", SqlDbType.BigInt, user)
            command.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Writes the context's documentation, lab result, solution number and status only if the row
    ''' version still matches, so any concurrent change makes it affect 0 rows and throw. Attachment
    ''' operations call it with unchanged values just to advance RowVersion and UpdatedAt, so every
    ''' attachment change also invalidates older contexts.
    ''' </summary>
    Private Shared Sub UpdateExecution(
        connection As SqlConnection,
        tx As SqlTransaction,
        context As MedicalServiceContext,
        user As Long)
        Using command = CreateCommand(connection, tx,
            "UPDATE dbo.TblMedicalServiceExecution SET Documentation=@text,LabResult=@lab,LabMahlolNo=@mahlol,Status=@status,UpdatedAt=SYSUTCDATETIME(),UpdatedBy=@user WHERE MedicalServiceID=@id AND RowVersion=@version")
            Add(command, "@text", SqlDbType.NVarChar, context.Documentation, -1)
            Add(command, "@lab", SqlDbType.NVarChar, context.LabResult, -1)
            Add(command, "@mahlol", SqlDbType.BigInt, context.LabMahlolNo)
            Add(command, "@status", SqlDbType.NVarChar, context.Status, 20)
            Add(command, "@user", SqlDbType.BigInt, user)
            Add(command, "@id", SqlDbType.UniqueIdentifier, context.MedicalServiceID)
            ' Timestamp parameters are 8 bytes, matching SQL Server rowversion.
            Add(command, "@version", SqlDbType.Timestamp, context.RowVersion, 8)
            If command.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("The medical service was concurrently modified.")
        End Using
    End Sub
    ''' <summary>
    ''' Re-reads the row after the writes to pick up the new RowVersion, then commits. Only after
    ''' the commit succeeds are the version and mutable fields copied into the caller's object, so a
    ''' failed commit leaves that object as it was. The version array is cloned so the two objects
    ''' do not share it.
    ''' </summary>
    Private Shared Function FinishContext(
        connection As SqlConnection,
        tx As SqlTransaction,
        supplied As MedicalServiceContext) As MedicalServiceContext

        Dim current = ReadContext(connection, tx, supplied.MedicalServiceID)
        current.ConnectionString = supplied.ConnectionString
        tx.Commit()
        supplied.RowVersion = CType(current.RowVersion.Clone(), Byte())
        supplied.Status = current.Status
        supplied.Documentation = current.Documentation
        supplied.LabResult = current.LabResult
        supplied.LabMahlolNo = current.LabMahlolNo
        Return current
    End Function
    ''' <summary>
    ''' Replaces documentation, lab result and lab solution number without changing status. Nothing
    ''' becomes an empty string or 0, and a negative solution number is rejected. For invoice-backed
    ''' types the lab values are mirrored onto exactly one invoice line, and the event row records
    ''' the same status as both old and new.
    ''' </summary>
    Public Shared Function SaveDocumentation(
        context As MedicalServiceContext,
        text As String,
        labResult As String,
        labMahlol As Long?,
        user As Long) As MedicalServiceContext

        If labMahlol.HasValue AndAlso labMahlol.Value < 0 Then _
            Throw New ArgumentException("Invalid laboratory solution identifier.")
        Using connection = ContextConnection(context)
            Using tx = connection.BeginTransaction()
                Dim current = ValidateContext(connection, tx, context, user, "Document", True)
                current.Documentation = If(text, "")
                current.LabResult = If(labResult, "")
                current.LabMahlolNo = labMahlol.GetValueOrDefault()
                UpdateExecution(connection, tx, current, user)
                ' The mirror update must touch exactly one row; otherwise the whole transaction,
                ' including the execution update, rolls back.
                If current.DocumentType <> 900001L Then
                    Using command = CreateCommand(connection, tx,
                        "UPDATE dbo.TblFatoraHaraka SET LabResult=@lab,LabMahlolNo=@mahlol WHERE MedicalServiceID=@id AND FatoraID=@bill AND DocumentType=@type AND HospitalInfo=N'fat_khedma' AND ISNULL(HideRow,0)=0")
                        Key(command, current.FatoraID, current.DocumentType)
                        Add(command, "@id", SqlDbType.UniqueIdentifier, current.MedicalServiceID)
                        Add(command, "@lab", SqlDbType.NVarChar, current.LabResult, -1)
                        Add(command, "@mahlol", SqlDbType.BigInt, current.LabMahlolNo)
                        If command.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("The laboratory line was not updated exactly once.")
                    End Using
                End If
                EventRow(connection, tx, current.MedicalServiceID, "DocumentationSaved",
                         current.Status, current.Status, "", current.Documentation,
                         current.LabResult, current.LabMahlolNo, user)
                Return FinishContext(connection, tx, context)
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Moves a service to InProgress, Completed or Cancelled. The target decides the permission
    ''' action: Cancelled needs Cancel, Completed needs Complete, and InProgress needs Document.
    ''' Cancelling requires a reason, and setting the current status again is rejected. A lab
    ''' service with a Current published report cannot be cancelled here. Completion requires
    ''' documentation, a lab result or at least one attachment.
    ''' </summary>
    Public Shared Function ChangeStatus(
        context As MedicalServiceContext,
        status As String,
        reason As String,
        user As Long) As MedicalServiceContext

        If Not {"InProgress", "Completed", "Cancelled"}.Contains(status) _
            Then Throw New ArgumentException("Unsupported medical service transition.")
        If status = "Cancelled" AndAlso String.IsNullOrWhiteSpace(reason) _
            Then Throw New ArgumentException("Cancellation requires a reason.")
        Using connection = ContextConnection(context)
            Using tx = connection.BeginTransaction()
                Dim action As String = If(status = "Cancelled", "Cancel",
                    If(status = "Completed", "Complete", "Document"))
                Dim current = ValidateContext(connection, tx, context, user, action, True)
                If current.Status = status Then Throw New InvalidOperationException("The service already has this status.")
                If status = "Cancelled" AndAlso current.IsLab Then
                    ' Checks sys.tables first, so databases without the report table skip this
                    ' guard instead of failing the query.
                    Using probe = CreateCommand(connection, tx,
                        "SELECT CASE WHEN EXISTS(SELECT 1 FROM sys.tables WHERE object_id=OBJECT_ID(N'dbo.TblLabResultReport')) THEN 1 ELSE 0 END")
                        If Convert.ToInt32(probe.ExecuteScalar(), CultureInfo.InvariantCulture) = 1 Then
                            Using count = CreateCommand(connection, tx,
                                "SELECT COUNT(*) FROM dbo.TblLabResultReport WHERE MedicalServiceID=@id AND ReportStatus=N'Current'")
                                Add(count, "@id", SqlDbType.UniqueIdentifier, current.MedicalServiceID)
                                If Convert.ToInt32(count.ExecuteScalar(), CultureInfo.InvariantCulture) > 0 _
                                    Then Throw New InvalidOperationException("لا يمكن إلغاء تحليل له نتيجة منشورة من شاشة التنفيذ؛ راجع سجل التصحيح أو مسار إلغاء الفاتورة.")
                            End Using
                        End If
                    End Using
                End If
                ' Whitespace-only documentation and lab result count as empty. AttachmentCount is
                ' consulted only when both are empty.
                If status = "Completed" AndAlso String.IsNullOrWhiteSpace(current.Documentation) _
                    AndAlso String.IsNullOrWhiteSpace(current.LabResult) _
                    AndAlso AttachmentCount(connection, tx, current.MedicalServiceID) = 0 _
                    Then Throw New InvalidOperationException("Record documentation or an attachment before explicit completion.")
                Dim old = current.Status
                current.Status = status
                UpdateExecution(connection, tx, current, user)
                EventRow(connection, tx, current.MedicalServiceID, "StatusChanged",
                         old, status, reason, current.Documentation,
                         current.LabResult, current.LabMahlolNo, user)
                Return FinishContext(connection, tx, context)
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Runs read validation under the invoice lock, counts attachments, and commits to release the
    ''' lock.
    ''' </summary>
    Public Shared Function ReadAttachmentCount(context As MedicalServiceContext, user As Long) As Integer
        Using connection = ContextConnection(context)
            Using tx = connection.BeginTransaction()
                Dim current = ValidateContext(connection, tx, context, user, "Read", False)
                Dim result = AttachmentCount(connection, tx, current.MedicalServiceID)
                tx.Commit()
                Return result
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Counts undeleted scanner rows by service id alone, without the invoice filter that
    ''' ReadAttachments applies.
    ''' </summary>
    Private Shared Function AttachmentCount(
        connection As SqlConnection,
        tx As SqlTransaction,
        id As Guid) As Integer

        Using command = CreateCommand(connection, tx,
            "SELECT COUNT(*) FROM dbo.TblScanner WHERE MedicalServiceID=@id AND ISNULL(Del,0)=0")
            Add(command, "@id", SqlDbType.UniqueIdentifier, id)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function
    ''' <summary>
    ''' Returns attachment metadata without FileData, newest first, limited to this service on this
    ''' invoice.
    ''' </summary>
    Public Shared Function ReadAttachments(context As MedicalServiceContext, user As Long) As DataTable
        Using connection = ContextConnection(context)
            Using tx = connection.BeginTransaction()
                Dim current = ValidateContext(connection, tx, context, user, "Read", False)
                Using command = CreateCommand(connection, tx,
                    "SELECT IDNumber,FileName,FileType,FileGroup,SaveDate,SaveTime,SaveUser FROM dbo.TblScanner WHERE MedicalServiceID=@id AND DocumentID=@bill AND DocumentType=@type AND ISNULL(Del,0)=0 ORDER BY IDNumber DESC")
                    Key(command, current.FatoraID, current.DocumentType)
                    Add(command, "@id", SqlDbType.UniqueIdentifier, current.MedicalServiceID)
                    Dim result = Table(command)
                    tx.Commit()
                    Return result
                End Using
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Returns the service's full audit history from EventRow, newest first.
    ''' </summary>
    Public Shared Function ReadEvents(context As MedicalServiceContext, user As Long) As DataTable
        Using connection = ContextConnection(context)
            Using tx = connection.BeginTransaction()
                Dim current = ValidateContext(connection, tx, context, user, "Read", False)
                Using command = CreateCommand(connection, tx,
                    "SELECT IDNumber,EventType,OldStatus,NewStatus,Reason,Documentation,LabResult,LabMahlolNo,AttachmentID,CreatedAt,CreatedBy FROM dbo.TblMedicalServiceEvent WHERE MedicalServiceID=@id ORDER BY IDNumber DESC")
                    Add(command, "@id", SqlDbType.UniqueIdentifier, current.MedicalServiceID)
                    Dim result = Table(command)
                    tx.Commit()
                    Return result
                End Using
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Returns one attachment's bytes only if it belongs to this service and invoice and is not
    ''' deleted. A missing row or NULL data throws.
    ''' </summary>
    Public Shared Function ReadAttachment(context As MedicalServiceContext, attachmentId As Long, user As Long) As Byte()
        Using connection = ContextConnection(context)
            Using tx = connection.BeginTransaction()
                Dim current = ValidateContext(connection, tx, context, user, "Read", False)
                Using command = CreateCommand(connection, tx,
                    "SELECT FileData FROM dbo.TblScanner WHERE IDNumber=@attachment AND MedicalServiceID=@id AND DocumentID=@bill AND DocumentType=@type AND ISNULL(Del,0)=0")
                    Key(command, current.FatoraID, current.DocumentType)
                    Add(command, "@id", SqlDbType.UniqueIdentifier, current.MedicalServiceID)
                    Add(command, "@attachment", SqlDbType.BigInt, attachmentId)
                    Dim bytes = command.ExecuteScalar()
                    If bytes Is Nothing OrElse Convert.IsDBNull(bytes) Then _
                        Throw New InvalidOperationException("The service attachment was not found.")
                    tx.Commit()
                    Return CType(bytes, Byte())
                End Using
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Public entry point that adds an attachment without a receipt callback.
    ''' </summary>
    Public Shared Function AddAttachment(
        context As MedicalServiceContext,
        fileName As String,
        fileType As String,
        fileGroup As String,
        bytes As Byte(),
        user As Long) As Long
        Return AddAttachmentWithReceipt(context, fileName, fileType, fileGroup, bytes, user, Nothing)
    End Function
    ''' <summary>
    ''' Adds one file to the service. The name must be a bare file name of at most 255 characters,
    ''' so "scan.pdf" passes and "a\scan.pdf" fails. The content must be 1 to 52,428,800 bytes.
    ''' Validation uses the Attach action with the lab-archive allowance. The receipt callback gets
    ''' the new id inside the still-open transaction, before the audit rows and commit; if a later
    ''' step throws, that insert is rolled back.
    ''' </summary>
    Friend Shared Function AddAttachmentWithReceipt(
        context As MedicalServiceContext,
        fileName As String,
        fileType As String,
        fileGroup As String,
        bytes As Byte(),
        user As Long,
        receipt As Action(Of Long)) As Long

        If String.IsNullOrWhiteSpace(fileName) OrElse fileName.Length > 255 _
            OrElse Path.GetFileName(fileName) <> fileName _
            Then Throw New ArgumentException("Use an attachment file name, not a path.")
        If bytes Is Nothing OrElse bytes.Length = 0 OrElse bytes.Length > 52428800 _
            Then Throw New ArgumentException("Attachment size must be between 1 byte and 50 MiB.")
        Using connection = ContextConnection(context)
            Using tx = connection.BeginTransaction()
                Dim current = ValidateContext(connection, tx, context, user, "Attach", True, False, True)
                Dim id As Long
                Using command = CreateCommand(connection, tx,
                    "INSERT dbo.TblScanner(MedicalServiceID,DocumentID,DocumentType,FileName,FileType,FileGroup,FileData,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber VALUES(@id,@bill,@type,@name,@filetype,@group,@data,@user,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0)")
                    Key(command, current.FatoraID, current.DocumentType)
                    Add(command, "@id", SqlDbType.UniqueIdentifier, current.MedicalServiceID)
                    Add(command, "@name", SqlDbType.NVarChar, fileName, 255)
                    Add(command, "@filetype", SqlDbType.NVarChar, If(fileType, ""), -1)
                    Add(command, "@group", SqlDbType.NVarChar, If(fileGroup, ""), -1)
                    Add(command, "@data", SqlDbType.VarBinary, bytes, -1)
                    Add(command, "@user", SqlDbType.BigInt, user)
                    id = Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
                    If receipt IsNot Nothing Then receipt(id)
                End Using
                ' Values are unchanged; this update only advances RowVersion so that other holders
                ' of the old context must reload.
                UpdateExecution(connection, tx, current, user)
                EventRow(connection, tx, current.MedicalServiceID,
                         "AttachmentAdded", current.Status, current.Status, fileName,
                         current.Documentation, current.LabResult, current.LabMahlolNo, user, id)
                SilaArchiveReviewStore.RecordEvent(
                    connection, tx, current.FatoraID, current.DocumentType,
                    current.MedicalServiceID, id, user, "إضافة ملف خدمة", fileName, 0)
                ' The returned context is not needed; FinishContext has already refreshed the
                ' caller's object.
                FinishContext(connection, tx, context)
                Return id
            End Using
        End Using
    End Function

    ''' <summary>
    ''' For callers already holding a transaction: read validation, refusal when IsArchiveReadOnly,
    ''' then Attach authorization against the service's clinic.
    ''' </summary>
    Friend Shared Sub AuthorizeAudioRecording(
        connection As SqlConnection,
        tx As SqlTransaction,
        supplied As MedicalServiceContext,
        user As Long)
        Dim current = ValidateContext(connection, tx, supplied, user, "Read", False)
        If current.IsArchiveReadOnly Then Throw New UnauthorizedAccessException("الخدمة مغلقة؛ لا تقبل تسجيلًا جديدًا.")
        Authorize(connection, tx, user, current.EiadaNo, "Attach", current.SourceEncounterID, current.SickNo)
    End Sub

    ''' <summary>
    ''' Stores a recorded audio draft as a service attachment. The draft must target ServiceRecord
    ''' storage for this invoice, document type and service, and both its byte limit and the file on
    ''' disk must be at most 20,971,520 bytes. The access callback runs first inside the
    ''' transaction. If SilaArchiveAudioStore.Receipt reports an existing attachment id above 0,
    ''' that id is committed and returned without a second insert.
    ''' </summary>
    Friend Shared Function AddAudioRecording(
        context As MedicalServiceContext,
        entry As SilaArchiveEntry,
        draft As VelratoAudioDraft,
        access As Action(Of SqlConnection, SqlTransaction)) As Long

        If draft.Storage <> SilaArchiveStorageKind.ServiceRecord OrElse draft.DocumentID <> context.FatoraID _
            OrElse draft.DocumentType <> context.DocumentType OrElse draft.ServiceID <> context.MedicalServiceID _
            OrElse draft.ByteLimit > 20971520L OrElse New FileInfo(draft.AudioPath).Length > 20971520L Then _
                Throw New ArgumentException("التسجيل يتجاوز نطاق أو حجم مرفقات الخدمة.")
        Using connection = ContextConnection(context)
            Using tx = connection.BeginTransaction()
                access(connection, tx)
                Dim current = ValidateContext(connection, tx, context, draft.UserID, "Read", False)
                Dim attachment = SilaArchiveAudioStore.Receipt(connection, tx, draft)
                If attachment > 0 Then
                    tx.Commit()
                    Return attachment
                End If
                ' The full writable check runs only after the receipt lookup, so returning an
                ' existing recording needs only read access, while a new insert needs Attach and a
                ' matching row version.
                current = ValidateContext(connection, tx, context, draft.UserID, "Attach", True, False, True)
                Dim id As Long
                Using stream = File.OpenRead(draft.AudioPath)
                    Using command = CreateCommand(connection, tx,
                        "INSERT dbo.TblScanner(MedicalServiceID,DocumentID,DocumentType,FileName,FileType,FileGroup,FileData,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber VALUES(@id,@bill,@type,@name,N'.m4a',@group,@data,@user,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0)")
                        Key(command, current.FatoraID, current.DocumentType)
                        Add(command, "@id", SqlDbType.UniqueIdentifier, current.MedicalServiceID)
                        Add(command, "@name", SqlDbType.NVarChar, entry.FileName, 255)
                        Add(command, "@group", SqlDbType.NVarChar, entry.FileGroup, -1)
                        ' The open file stream is passed as a VarBinary(max) value, so SqlClient
                        ' sends the file from disk, and the stream must stay open until
                        ' ExecuteScalar returns.
                        Add(command, "@data", SqlDbType.VarBinary, stream, -1)
                        Add(command, "@user", SqlDbType.BigInt, draft.UserID)
                        id = CLng(command.ExecuteScalar())
                    End Using
                End Using
                ' Links the draft to the new attachment id in the same transaction, so the link
                ' and the insert commit or roll back together.
                SilaArchiveAudioStore.Complete(connection, tx, draft, id)
                UpdateExecution(connection, tx, current, draft.UserID)
                EventRow(connection, tx, current.MedicalServiceID, "AttachmentAdded",
                         current.Status, current.Status, entry.FileName, current.Documentation,
                         current.LabResult, current.LabMahlolNo, draft.UserID, id)
                SilaArchiveReviewStore.RecordEvent(connection, tx, current.FatoraID, current.DocumentType,
                                                   current.MedicalServiceID, id, draft.UserID,
                                                   "إضافة تسجيل صوتي", entry.FileName, 0)
                FinishContext(connection, tx, context)
                Return id
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Changes the service's attachment groups. ReadAttachments runs first in its own transaction
    ''' as a read-access check, and its result is discarded. EnsureSchema then runs on the new
    ''' connection before any transaction starts. The change itself runs under Serializable
    ''' isolation after writable Attach validation, then advances the row version and logs an event
    ''' whose reason reads "action: name → replacement".
    ''' </summary>
    Public Shared Sub ChangeArchiveGroup(
        context As MedicalServiceContext,
        user As Long,
        action As String,
        name As String,
        replacement As String,
        selected As IList(Of SilaArchiveEntry))

        ReadAttachments(context, user)
        Using connection = ContextConnection(context)
            VelratoArchiveGroups.EnsureSchema(connection)
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim current = ValidateContext(connection, tx, context, user, "Attach", True, False, True)
                VelratoArchiveGroups.Change(connection, tx, current.FatoraID, current.DocumentType,
                                         current.MedicalServiceID, user, action, name, replacement, selected)
                UpdateExecution(connection, tx, current, user)
                EventRow(connection, tx, current.MedicalServiceID, "AttachmentGroupChanged",
                         current.Status, current.Status, action & ": " & name & " → " & replacement,
                         current.Documentation, current.LabResult, current.LabMahlolNo, user)
                SilaArchiveReviewStore.RecordEvent(connection, tx, current.FatoraID, current.DocumentType,
                                                   current.MedicalServiceID, 0, user,
                                                   "إدارة مجلدات الخدمة", action & ": " & name & " → " & replacement, 0)
                FinishContext(connection, tx, context)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Soft-deletes one attachment with a mandatory reason, stamping user, date and time. The
    ''' update must hit exactly one undeleted row of this service and invoice.
    ''' SilaArchiveCenterSchema.DeleteDerived runs for that attachment id in the same transaction,
    ''' followed by the row-version bump and an AttachmentDeleted event.
    ''' </summary>
    Public Shared Function DeleteAttachment(
        context As MedicalServiceContext,
        attachmentId As Long,
        reason As String,
        user As Long) As MedicalServiceContext

        If String.IsNullOrWhiteSpace(reason) _
            Then Throw New ArgumentException("Attachment deletion requires a reason.")
        Using connection = ContextConnection(context)
            Using tx = connection.BeginTransaction()
                Dim current = ValidateContext(connection, tx, context, user, "DeleteAttachment", True, False, True)
                Using command = CreateCommand(connection, tx,
                    "UPDATE dbo.TblScanner SET Del=1,DeleteUser=@user,DeleteDate=CAST(GETDATE() AS date),DeleteTime=CAST(GETDATE() AS time),DelNote=@reason WHERE IDNumber=@attachment AND MedicalServiceID=@id AND DocumentID=@bill AND DocumentType=@type AND ISNULL(Del,0)=0")
                    Key(command, current.FatoraID, current.DocumentType)
                    Add(command, "@id", SqlDbType.UniqueIdentifier, current.MedicalServiceID)
                    Add(command, "@attachment", SqlDbType.BigInt, attachmentId)
                    Add(command, "@user", SqlDbType.BigInt, user)
                    Add(command, "@reason", SqlDbType.NVarChar, reason, -1)
                    If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("The attachment does not belong to this service or was already deleted.")
                End Using
                SilaArchiveCenterSchema.DeleteDerived(connection, tx, 0,
                    current.FatoraID, current.DocumentType, attachmentId)
                UpdateExecution(connection, tx, current, user)
                EventRow(connection, tx, current.MedicalServiceID, "AttachmentDeleted",
                         current.Status, current.Status, reason, current.Documentation,
                         current.LabResult, current.LabMahlolNo, user, attachmentId)
                Return FinishContext(connection, tx, context)
            End Using
        End Using
    End Function
#End Region
End Class
