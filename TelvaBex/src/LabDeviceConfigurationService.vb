' Manages how lab analyzers are set up: how each one connects, and which device result code feeds
' which field of a lab result template. Every public method opens its own connection through
' OpenReady, authorizes the caller against the clinic that owns the instrument, and runs plain
' parameterized SQL against the Tbl tables. Reads return DataTables or small plan objects for the
' configuration screens. Writes go either line by line (SaveCodeMap, SaveCodeMaps) or through two
' auto-map flows, one for BC family analyzers and one for BS/CL families. Both auto-map flows
' first build a plan and then apply it in one transaction. After a mapping commits,
' LabDeviceIngestService.ReprocessForCodes is called for the affected codes so that pending device
' results are matched again.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

''' <summary>
''' تهيئة أجهزة المختبر الجديدة: طريقة الاتصال لكل جهاز، وربط أكواده بحقول
''' نتائج القوالب. سطر تعيين واحد يربط: كود واحد في الجهاز = حقل واحد في
''' قالب نتيجة سيلا. أكثر من كود يطلبان حقلًا واحدًا (مثل RBC و#RBC) =
''' سطران، ولكل سطر وحدته ومعامل تحويله. لا شيء يذهب لحقل دون سطر واضح.
''' تستعملها واجهات التهيئة في المختبر (WinForms) والويب. تعتمد فقط على
''' الجداول tbl، ولا يضيف STORED PROCEDURE.
''' </summary>
Public NotInheritable Class LabDeviceConfigurationService

    ''' <summary>
    ''' The two accepted protocol names. With DefaultProtocol this computer listens on a TCP port.
    ''' With ClientProtocol it connects out to the device's IPv4 address. ValidateConnection rejects
    ''' any other value, and a blank protocol falls back to DefaultProtocol.
    ''' </summary>
    Public Const DefaultProtocol As String = "HL7-MLLP"
    Public Const ClientProtocol As String = "HL7-MLLP-CLIENT"
    Public Const DefaultDevicePort As Integer = 5100

    ''' <summary>
    ''' The class holds only Shared members, so the private constructor stops anyone from creating
    ''' an instance.
    ''' </summary>
    Private Sub New()
    End Sub

    ' ===================== الاتصال =====================

    ''' <summary>يتحقق من طريقة الاتصال: الكمبيوتر يستقبل على منفذ TCP، أو
    ''' يتصل هو بالجهاز على عنوانه. يُعاد اسم البروتوكول المعتمد أو يُرمى
    ''' اعتراض واضح.</summary>
    Private Shared Function ValidateConnection(ByVal protocol As String, ByVal port As Integer, ByVal hostMachine As String, ByVal listening As Boolean, ByRef deviceIp As String) As String
        ' A null or whitespace protocol becomes DefaultProtocol before the comparison. The
        ' comparison is ordinal and case-sensitive, so "hl7-mllp" is rejected.
        Dim value As String = If(String.IsNullOrWhiteSpace(protocol), DefaultProtocol, protocol.Trim())
        If value <> DefaultProtocol AndAlso value <> ClientProtocol Then
            Throw New ArgumentException("طريقة الاتصال غير معروفة؛ المدعوم HL7 عبر TCP/MLLP بأحد الاتجاهين.")
        End If

        ' A null device address is treated as empty. The trimmed value is what gets validated and
        ' later written back through the ByRef parameter.
        Dim host As String = If(deviceIp, "").Trim()
        ' These limits match the parameter sizes that SaveConnection writes: 100 characters for
        ' HostMachine and 50 for DeviceIp. Checking here lets an oversized value fail with a clear
        ' message before anything is truncated.
        If If(hostMachine, "").Trim().Length > 100 OrElse host.Length > 50 Then
            Throw New ArgumentException("اسم الكمبيوتر أو عنوان الجهاز أطول من المسموح.")
        End If

        ' The port is only range-checked for a listening setup. A non-listening instrument may
        ' pass 0, which SaveConnection then stores as NULL.
        If listening Then
            If port < 1 OrElse port > 65535 Then Throw New ArgumentException("رقم المنفذ يجب أن يكون بين 1 و65535.")
        End If

        ' A listening setup must name the Windows machine that runs the connection. The wording of
        ' the error depends on whether that machine receives connections or connects out.
        If listening AndAlso String.IsNullOrWhiteSpace(hostMachine) Then
            Throw New ArgumentException(If(value = ClientProtocol, "حدد الكمبيوتر الذي يتصل بالجهاز (اسم الجهاز في ويندوز).", "حدد كمبيوتر الاستقبال (اسم الجهاز في ويندوز)."))
        End If

        If value = ClientProtocol Then
            If listening OrElse host.Length > 0 Then
                Dim address As System.Net.IPAddress = Nothing
                If Not System.Net.IPAddress.TryParse(host, address) OrElse address.AddressFamily <> Net.Sockets.AddressFamily.InterNetwork OrElse host.Split(New Char() {"."c}).Length <> 4 Then
                    Throw New ArgumentException("اكتب عنوان الجهاز كما يظهر في شاشة الجهاز، مثل 192.168.88.211.")
                End If
                ' Replaces the typed text with the parser's canonical form, so the stored address
                ' and the duplicate check in SaveConnection compare the same spelling.
                host = address.ToString()
            End If
        End If

        ' Writing back through ByRef hands the trimmed or normalized address to the caller.
        ' SaveConnection relies on this for both its duplicate query and its UPDATE.
        deviceIp = host
        Return value
    End Function

    ''' <summary>
    ''' Opens a connection and refuses to hand it out unless the laboratory-devices schema reports
    ''' ready. On success the caller owns the connection and must dispose it, which every caller
    ''' does with Using.
    ''' </summary>
    Private Shared Function OpenReady(ByVal connectionString As String) As SqlConnection
        Dim connection As New SqlConnection(connectionString)
        Try
            connection.Open()
            ' The readiness result comes from a cached inspection. A schema that is not ready
            ' surfaces as MedicalSchemaNotReadyException carrying the status, not as a raw SQL
            ' error later on.
            Dim status = MedicalSchemaReadinessService.InspectLaboratoryDevicesCached(connection)
            If Not status.IsReady Then Throw New MedicalSchemaNotReadyException(status)
            Return connection
        Catch
            connection.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Guards every configuration write. The user id passed in must equal
    ''' MedicalClinicalSql.UserNo(), and MedicalSpecialtySettingsService.CanConfigureLaboratory()
    ''' must be true; otherwise UnauthorizedAccessException is thrown before any connection opens.
    ''' </summary>
    Private Shared Sub DemandAdmin(ByVal user As Long)
        If user <> MedicalClinicalSql.UserNo() OrElse Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            Throw New UnauthorizedAccessException("إعداد ربط الأجهزة يتطلب صلاحية «إعداد المختبر» أو «الأقسام والعيادات».")
        End If
    End Sub

    ''' <summary>
    ''' Runs a query with a 30-second timeout and returns a DataTable through
    ''' MedicalServiceExecutionService.Table. There is no transaction, so it is only for code paths
    ''' that do not hold one; TableTx is the variant used inside transactions.
    ''' </summary>
    Private Shared Function Table(ByVal connection As SqlConnection, ByVal sql As String, ParamArray parameters() As SqlParameter) As DataTable
        Using command As New SqlCommand(sql, connection)
            command.CommandTimeout = 30
            command.Parameters.AddRange(parameters)
            Return MedicalServiceExecutionService.Table(command)
        End Using
    End Function

    ''' <summary>
    ''' Builds one typed parameter. A size of 0 leaves Size unset, which the callers use for numeric
    ''' and bit types. A null value becomes DBNull so that SQL receives NULL.
    ''' </summary>
    Private Shared Function P(ByVal name As String, ByVal type As SqlDbType, ByVal value As Object, Optional ByVal size As Integer = 0) As SqlParameter
        Dim parameter As New SqlParameter(name, type)
        If size <> 0 Then parameter.Size = size
        parameter.Value = If(value, DBNull.Value)
        Return parameter
    End Function

    ''' <summary>
    ''' Turns optional text into a column value. Null or whitespace becomes DBNull; otherwise the
    ''' text is trimmed and silently cut to maxLength. Example: a 120-character device name with
    ''' maxLength 200 is kept, while with maxLength 100 only its first 100 characters are stored.
    ''' </summary>
    Private Shared Function OptionalText(ByVal value As String, ByVal maxLength As Integer) As Object
        If String.IsNullOrWhiteSpace(value) Then Return DBNull.Value
        Dim clean As String = value.Trim()
        Return If(clean.Length > maxLength, clean.Substring(0, maxLength), clean)
    End Function

    ''' <summary>
    ''' Returns the clinic (EiadaNo) of a non-deleted instrument, which most methods pass to
    ''' Authorize. A missing or deleted instrument, or a NULL clinic, throws
    ''' InvalidOperationException, so later writes never reach a deleted instrument.
    ''' </summary>
    Private Shared Function InstrumentClinic(ByVal connection As SqlConnection, ByVal instrumentId As Long) As Long
        Using command As New SqlCommand("SELECT EiadaNo FROM dbo.TblLabInstrument WHERE IDNumber=@id AND Del=0", connection)
            command.Parameters.Add(P("@id", SqlDbType.BigInt, instrumentId, 0))
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse Convert.IsDBNull(value) Then
                Throw New InvalidOperationException("جهاز التحاليل غير معرف.")
            End If
            Return Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    ' ===================== قراءة الأقسام والأجهزة =====================

    ''' <summary>أجهزة القسم الحالية مع عدّاد نتائجها المنتظرة وحجرها.</summary>
    Public Shared Function ReadInstruments(ByVal cs As String, ByVal user As Long, ByVal clinicId As Long) As DataTable
        ' The clinic id is checked before any connection opens. Authorization here uses the clinic
        ' directly, not an instrument lookup.
        If clinicId <= 0 Then Throw New ArgumentException("اختر قسم المختبر.")
        Using connection = OpenReady(cs)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinicId, "Read", 0, 0, False)
            ' PendingCount counts results still in Pending status. QuarantineCount only counts
            ' quarantined messages received in the last 7 days, measured against SYSUTCDATETIME,
            ' so ReceivedAt is compared as UTC. The ISNULL defaults mean that unset protocol,
            ' charset and text columns reach the screen as defaults or empty strings, never as
            ' DBNull.
            Return Table(
                connection,
                "SELECT i.IDNumber,i.InstrumentName,ISNULL(i.ModelName,N'') ModelName," &
                "ISNULL(i.SerialNumber,N'') SerialNumber,i.IsActive," &
                "ISNULL(i.Protocol,N'HL7-MLLP') Protocol,ISNULL(i.ListenPort,0) ListenPort," &
                "ISNULL(i.HostMachine,N'') HostMachine,i.IsListening," &
                "ISNULL(i.DeviceIp,N'') DeviceIp,ISNULL(i.CharsetName,N'UTF-8') CharsetName," &
                "i.LastMessageAt,ISNULL(i.DeviceFamily,N'') DeviceFamily," &
                "(SELECT COUNT(*) FROM dbo.TblLabDeviceResult r WHERE r.InstrumentID=i.IDNumber AND r.Status=N'Pending') PendingCount," &
                "(SELECT COUNT(*) FROM dbo.TblLabDeviceMessage m WHERE m.InstrumentID=i.IDNumber AND m.Status=N'Quarantine'" &
                " AND m.ReceivedAt>=DATEADD(day,-7,SYSUTCDATETIME())) QuarantineCount" &
                " FROM dbo.TblLabInstrument i WHERE i.EiadaNo=@clinic AND i.Del=0 ORDER BY i.InstrumentName,i.IDNumber",
                P("@clinic", SqlDbType.BigInt, clinicId, 0))
        End Using
    End Function

    ''' <summary>منافذ الاستقبال المستخدمة فعلًا لأجهزة HL7-MLLP.</summary>
    Public Shared Function ReadUsedListenPorts(ByVal cs As String, ByVal user As Long, ByVal hostMachine As String) As List(Of Integer)
        ' Needs admin rights, but the query spans every non-deleted instrument in every clinic. It
        ' keeps ports above 0 whose protocol is the listening one, with a NULL protocol counted as
        ' listening. The list has no defined order because the query has no ORDER BY.
        DemandAdmin(user)
        Using connection = OpenReady(cs)
            Return Table(connection, "SELECT DISTINCT ListenPort FROM dbo.TblLabInstrument WHERE Del=0 AND ISNULL(ListenPort,0)>0 AND ISNULL(Protocol,N'HL7-MLLP')=N'HL7-MLLP'").AsEnumerable().
                Select(Function(row) Convert.ToInt32(row("ListenPort"), Globalization.CultureInfo.InvariantCulture)).ToList()
        End Using
    End Function

    ''' <summary>عائلة الجهاز: BC أو BS أو CL أو GEN، أو فارغ.</summary>
    Public Shared Sub SaveDeviceFamily(ByVal cs As String, ByVal user As Long, ByVal instrumentId As Long, ByVal family As String)
        ' Only the five values below are accepted. The empty string clears the family.
        DemandAdmin(user)
        If instrumentId <= 0 Then Throw New ArgumentException("اختر الجهاز أولاً.")
        ' Normalizes before the check, so " bc " becomes "BC" and passes, while "XX" is rejected.
        Dim value As String = If(family, "").Trim().ToUpperInvariant()
        If Not New String() {"", "BC", "BS", "CL", "GEN"}.Contains(value) Then
            Throw New ArgumentException("عائلة الجهاز غير معروفة.")
        End If
        Using connection = OpenReady(cs)
            ' Looking up the clinic first also confirms that the instrument exists and is not
            ' deleted, so the UPDATE below does not need its row count checked.
            Dim clinic As Long = InstrumentClinic(connection, instrumentId)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinic, "Read", 0, 0, False)
            ' The extra WHERE clause on the current value turns an unchanged family into a no-op.
            ' The row then keeps its previous EditUser, EditDate and EditTime. Example: saving
            ' "BC" on an instrument that is already BC updates 0 rows.
            Using command As New SqlCommand("UPDATE dbo.TblLabInstrument SET DeviceFamily=@family,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE())" &
                                            " WHERE IDNumber=@id AND Del=0 AND ISNULL(DeviceFamily,N'')<>@value", connection)
                ' An empty family is stored as NULL, while @value stays "" so that the comparison
                ' against ISNULL(DeviceFamily,N'') still works.
                command.Parameters.AddRange(New SqlParameter() {
                    P("@family", SqlDbType.NVarChar, If(value.Length <> 0, CType(value, Object), DBNull.Value), 10),
                    P("@value", SqlDbType.NVarChar, value, 10),
                    P("@user", SqlDbType.BigInt, user, 0),
                    P("@id", SqlDbType.BigInt, instrumentId, 0)})
                ' The affected row count is not checked here, so the no-op case above returns
                ' without an error.
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' ===================== إعداد الاتصال =====================

    ''' <summary>إعداد طريقة الاتصال للجهاز المختار: الكمبيوتر المستقبل ومنفذه،
    ''' أو الكمبيوتر الذي يتصل بالجهاز وعنوان الجهاز. يُرفض منفذ أو عنوان
    ''' مضبوط مسبقًا لجهاز آخر.</summary>
    Public Shared Sub SaveConnection(ByVal cs As String, ByVal user As Long, ByVal instrumentId As Long, ByVal protocol As String, ByVal port As Integer, ByVal hostMachine As String, ByVal listening As Boolean, ByVal deviceIp As String, ByVal charsetName As String)
        ' Validation happens in this order: admin rights, instrument id, connection rules with no
        ' database, then the instrument's clinic and Authorize, then the port or address clash
        ' check, then the write.
        DemandAdmin(user)
        If instrumentId <= 0 Then Throw New ArgumentException("اختر الجهاز أولاً.")
        ' The machine name is trimmed once, so the value that is validated and the value that is
        ' stored are identical.
        Dim machine As String = If(hostMachine, "").Trim()
        Dim value As String = ValidateConnection(protocol, port, machine, listening, deviceIp)
        ' deviceInitiated is true when this computer connects out to the device. It selects both
        ' the clash query and the wording of the error.
        Dim deviceInitiated As Boolean = (value = ClientProtocol)
        Using connection = OpenReady(cs)
            Dim clinic As Long = InstrumentClinic(connection, instrumentId)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinic, "Read", 0, 0, False)

            ' Clashes are only possible for listening setups, so a non-listening save skips the
            ' check and may share a port with anything.
            If listening Then
                ' For the listening protocol, any other listening, non-deleted instrument on the
                ' same port clashes, regardless of machine. For the client protocol, a clash needs
                ' the same port and the same trimmed device address. A NULL protocol counts as the
                ' listening protocol in both branches.
                Using command As New SqlCommand("SELECT TOP(1) InstrumentName FROM dbo.TblLabInstrument WHERE IDNumber<>@id AND Del=0 AND IsListening=1 AND ListenPort=@port AND " & If(deviceInitiated, "ISNULL(Protocol,N'HL7-MLLP')=N'HL7-MLLP-CLIENT' AND LTRIM(RTRIM(ISNULL(DeviceIp,N'')))=@ip", "ISNULL(Protocol,N'HL7-MLLP')=N'HL7-MLLP'"), connection)
                    command.Parameters.AddRange(New SqlParameter() {P("@id", SqlDbType.BigInt, instrumentId, 0), P("@port", SqlDbType.Int, port, 0), P("@host", SqlDbType.NVarChar, machine, 100), P("@ip", SqlDbType.NVarChar, deviceIp, 50)})
                    Dim other = command.ExecuteScalar()
                    If other IsNot Nothing AndAlso Not Convert.IsDBNull(other) Then
                        ' The message names the instrument that already holds the port or address.
                        ' For the listening protocol it adds that one receiving port serves all
                        ' devices.
                        Throw New ArgumentException(If(deviceInitiated, "هذا الجهاز (" & deviceIp & ":" & port.ToString(Globalization.CultureInfo.InvariantCulture) & ") مضبوط مسبقًا باسم: ", "المنفذ " & port.ToString(Globalization.CultureInfo.CurrentCulture) & " مستخدم للجهاز: ") & Convert.ToString(other, Globalization.CultureInfo.CurrentCulture) & If(deviceInitiated, "", " (منفذ الاستقبال واحد لكل شركة؛ خدمات سيلا على الجهاز الرئيسي تستقبل كل الأجهزة)"))
                    End If
                End Using
            End If

            ' Overwrites every connection column at once. Fields the caller leaves blank are
            ' cleared to NULL by OptionalText rather than kept.
            Using command As New SqlCommand("UPDATE dbo.TblLabInstrument SET Protocol=@protocol,ListenPort=@port,HostMachine=@host,IsListening=@listening," &
                                            "DeviceIp=@ip,CharsetName=@charset,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE())" &
                                            " WHERE IDNumber=@id AND Del=0", connection)
                ' A port of 0 or less is stored as NULL, which matches the ISNULL(ListenPort,0)
                ' reads in ReadInstruments and ReadUsedListenPorts.
                command.Parameters.AddRange(New SqlParameter() {
                    P("@protocol", SqlDbType.NVarChar, value, 20),
                    P("@port", SqlDbType.Int, If(port > 0, CType(port, Object), DBNull.Value), 0),
                    P("@host", SqlDbType.NVarChar, OptionalText(machine, 100), 100),
                    P("@listening", SqlDbType.Bit, listening, 0),
                    P("@ip", SqlDbType.NVarChar, OptionalText(deviceIp, 50), 50),
                    P("@charset", SqlDbType.NVarChar, OptionalText(charsetName, 20), 20),
                    P("@user", SqlDbType.BigInt, user, 0),
                    P("@id", SqlDbType.BigInt, instrumentId, 0)})
                ' Exactly one row must change. Zero rows means the instrument was deleted between
                ' the clinic lookup and this UPDATE.
                If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("تعذر حفظ إعداد الاتصال.")
            End Using
        End Using
    End Sub

    ' ===================== قراءة الربط =====================

    ''' <summary>قوالب القسم ذات التحاليل المربوطة فعلًا (لاختيار القالب
    ''' المطلوب سحب أكوادها).</summary>
    Public Shared Function ReadTemplateChoices(ByVal cs As String, ByVal user As Long, ByVal clinicId As Long) As DataTable
        ' Lists active templates that are mapped to at least one non-deleted service of this
        ' clinic. A template used only by other clinics' services does not appear.
        If clinicId <= 0 Then Throw New ArgumentException("اختر قسم المختبر.")
        Using connection = OpenReady(cs)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinicId, "Read", 0, 0, False)
            Return Table(
                connection,
                "SELECT t.IDNumber TemplateID,ISNULL(t.TemplateTitle,t.TemplateName) TemplateTitle," &
                "ISNULL(STUFF((SELECT N', '+i.ItemName FROM dbo.TblLabServiceTemplateMap m JOIN dbo.TblItem i ON i.ItemID=m.ItemID" &
                " WHERE m.TemplateID=t.IDNumber AND m.Del=0 AND i.EiadaNo=@clinic AND ISNULL(i.Del,0)=0" &
                " ORDER BY i.ItemName FOR XML PATH(''),TYPE).value('.','nvarchar(max)'),1,2,N''),N'') Items" &
                " FROM dbo.TblLabResultTemplate t WHERE ISNULL(t.Del,0)=0 AND t.IsActive=1" &
                " AND EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap m JOIN dbo.TblItem i ON i.ItemID=m.ItemID" &
                " WHERE m.TemplateID=t.IDNumber AND m.Del=0 AND i.EiadaNo=@clinic AND ISNULL(i.Del,0)=0)" &
                " ORDER BY TemplateTitle,t.IDNumber",
                P("@clinic", SqlDbType.BigInt, clinicId, 0))
        End Using
    End Function

    ''' <summary>القوالب النشطة المربوطة بخدمة تحليل واحدة.</summary>
    Public Shared Function ReadItemTemplateIds(ByVal cs As String, ByVal user As Long, ByVal clinicId As Long, ByVal itemId As Long) As List(Of Long)
        ' The clinic id feeds only the authorization. The query filters by item alone and returns
        ' every active, non-deleted template mapped to that item.
        If clinicId <= 0 Then Throw New ArgumentException("اختر قسم المختبر.")
        If itemId <= 0 Then Throw New ArgumentException("اختر التحليل.")
        Using connection = OpenReady(cs)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinicId, "Read", 0, 0, False)
            Dim list As New List(Of Long)()
            ' DISTINCT collapses several live mapping rows to the same template into one id. The
            ' list order is not defined.
            For Each row As DataRow In Table(
                connection,
                "SELECT DISTINCT m.TemplateID FROM dbo.TblLabServiceTemplateMap m JOIN dbo.TblLabResultTemplate t ON t.IDNumber=m.TemplateID" &
                " WHERE m.ItemID=@item AND m.Del=0 AND ISNULL(t.Del,0)=0 AND t.IsActive=1",
                P("@item", SqlDbType.BigInt, itemId, 0)).Rows
                list.Add(Convert.ToInt64(row("TemplateID"), Globalization.CultureInfo.InvariantCulture))
            Next
            Return list
        End Using
    End Function

    ''' <summary>حقول قوالب القسم (عدا النصوص الثابتة) مع عنوان القالب والتحاليل
    ''' المربوطة به؛ عمود Display يجمع الحقل ووحدته وقالبه في قائمة واحدة.</summary>
    Public Shared Function ReadFieldChoices(ByVal cs As String, ByVal user As Long, ByVal clinicId As Long) As DataTable
        ' Returns every non-LabelText field of the clinic's active, service-mapped templates.
        ' Ordering by template title, then DisplayOrder, then id keeps each template's fields
        ' together and in screen order.
        If clinicId <= 0 Then Throw New ArgumentException("اختر قسم المختبر.")
        Using connection = OpenReady(cs)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinicId, "Read", 0, 0, False)
            ' The template set and its service list are computed once into a table variable and
            ' joined to the fields. SET NOCOUNT ON stops the INSERT's row count from being
            ' reported along with the final SELECT.
            Dim choices As DataTable = Table(
                connection,
                "SET NOCOUNT ON; " &
                "DECLARE @templates TABLE(TemplateID bigint PRIMARY KEY,TemplateTitle nvarchar(max),Items nvarchar(max)); " &
                "INSERT @templates(TemplateID,TemplateTitle,Items) " &
                "SELECT t.IDNumber,ISNULL(t.TemplateTitle,t.TemplateName)," &
                "ISNULL(STUFF((SELECT N', '+i.ItemName FROM dbo.TblLabServiceTemplateMap m JOIN dbo.TblItem i ON i.ItemID=m.ItemID" &
                " WHERE m.TemplateID=t.IDNumber AND m.Del=0 AND i.EiadaNo=@clinic AND ISNULL(i.Del,0)=0" &
                " ORDER BY i.ItemName FOR XML PATH(''),TYPE).value('.','nvarchar(max)'),1,2,N''),N'') " &
                "FROM dbo.TblLabResultTemplate t WHERE ISNULL(t.Del,0)=0 AND t.IsActive=1" &
                " AND EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap m JOIN dbo.TblItem i ON i.ItemID=m.ItemID" &
                " WHERE m.TemplateID=t.IDNumber AND m.Del=0 AND i.EiadaNo=@clinic AND ISNULL(i.Del,0)=0); " &
                "SELECT f.IDNumber TemplateFieldID,x.TemplateID,x.TemplateTitle,f.FieldLabel,f.FieldKey," &
                "ISNULL(f.UnitLabel,N'') UnitLabel,f.FieldKind,f.DisplayOrder,x.Items" &
                " FROM dbo.TblLabResultTemplateField f JOIN @templates x ON x.TemplateID=f.TemplateID" &
                " WHERE ISNULL(f.Del,0)=0 AND f.FieldKind<>N'LabelText'" &
                " ORDER BY x.TemplateTitle,f.DisplayOrder,f.IDNumber",
                P("@clinic", SqlDbType.BigInt, clinicId, 0))

            ' Display is built in .NET after the query. Example: label "Hemoglobin", unit "g/dL",
            ' template "CBC" gives "Hemoglobin (g/dL) | CBC". An empty unit drops the parentheses
            ' and gives "Hemoglobin | CBC".
            choices.Columns.Add("Display", GetType(String))
            For Each row As DataRow In choices.Rows
                Dim unitLabel As String = Convert.ToString(row("UnitLabel"), Globalization.CultureInfo.CurrentCulture)
                row("Display") = Convert.ToString(row("FieldLabel"), Globalization.CultureInfo.CurrentCulture) &
                                 If(unitLabel.Length > 0, " (" & unitLabel & ")", "") & " | " &
                                 Convert.ToString(row("TemplateTitle"), Globalization.CultureInfo.CurrentCulture)
            Next
            Return choices
        End Using
    End Function

    ''' <summary>ربط أكواد الجهاز: كود الجهاز ↔ حقل في قالب نتيجة سيلا، مع
    ''' وحدة الجهاز ومعامل تحويلها. عمود TemplateFieldID فارغ = كود جديد
    ''' بانتظار الربط.</summary>
    Public Shared Function ReadCodeMaps(ByVal cs As String, ByVal user As Long, ByVal instrumentId As Long) As DataTable
        ' Authorization resolves the instrument's clinic inside the same call, so an unknown or
        ' deleted instrument fails before the map query runs.
        If instrumentId <= 0 Then Throw New ArgumentException("اختر الجهاز.")
        Using connection = OpenReady(cs)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, InstrumentClinic(connection, instrumentId), "Read", 0, 0, False)
            ' IsStale is 1 only for a mapped row whose field or template is deleted, or whose
            ' template no longer has any live service mapping, checked across all clinics.
            ' Unmapped rows sort first (TemplateFieldID NULL gives 0), then by code and id, so
            ' codes still waiting for a mapping head the list. A NULL TemplateFieldID is returned
            ' as 0.
            Return Table(
                connection,
                "SELECT c.IDNumber,c.DeviceCode,ISNULL(c.DeviceName,N'') DeviceName,ISNULL(c.TemplateFieldID,0) TemplateFieldID," &
                "ISNULL(c.DeviceUnit,N'') DeviceUnit,c.UnitFactor,c.DecimalPlaces,c.IsActive,c.LastSeenAt," &
                "ISNULL(f.FieldLabel,N'') FieldLabel,ISNULL(f.UnitLabel,N'') TargetUnit,ISNULL(f.ConfigOptions,N'') FieldOptions," &
                "ISNULL(t.TemplateTitle,t.TemplateName) TemplateTitle," &
                "CONVERT(bit,CASE WHEN c.TemplateFieldID IS NOT NULL AND (ISNULL(f.Del,0)<>0 OR ISNULL(t.Del,0)<>0" &
                " OR NOT EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap m WHERE m.TemplateID=f.TemplateID AND m.Del=0))" &
                " THEN 1 ELSE 0 END) IsStale" &
                " FROM dbo.TblLabDeviceCodeMap c LEFT JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=c.TemplateFieldID" &
                " LEFT JOIN dbo.TblLabResultTemplate t ON t.IDNumber=f.TemplateID" &
                " WHERE c.InstrumentID=@instrument AND c.Del=0" &
                " ORDER BY CASE WHEN c.TemplateFieldID IS NULL THEN 0 ELSE 1 END,c.DeviceCode,c.IDNumber",
                P("@instrument", SqlDbType.BigInt, instrumentId, 0))
        End Using
    End Function

    ''' <summary>حفظ سطر تعيين واحد. تحقق من المدخلات قبل الحفظ، ويُرفض تكرار
    ''' الربط نفسه. تُعاد معالجة نتائج الكود إن كان مربوطًا ومفعّلًا.</summary>
    Public Shared Function SaveCodeMap(ByVal cs As String, ByVal user As Long, ByVal id As Long,
                                       ByVal instrumentId As Long, ByVal deviceCode As String, ByVal deviceName As String,
                                       ByVal templateFieldId As Long, ByVal deviceUnit As String,
                                       ByVal unitFactor As Decimal, ByVal decimalPlaces As Integer?,
                                       ByVal isActive As Boolean) As Long
        ' The code is validated before any connection opens. Nothing is written if the code,
        ' factor or decimals are out of range.
        DemandAdmin(user)
        If instrumentId <= 0 Then Throw New ArgumentException("اختر الجهاز.")
        ' ValidCodeMap returns the trimmed code, and that trimmed value is what is stored, shown
        ' in the duplicate message and reprocessed.
        Dim code As String = ValidCodeMap(deviceCode, unitFactor, decimalPlaces)
        Dim savedId As Long
        Using connection = OpenReady(cs)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, InstrumentClinic(connection, instrumentId), "Read", 0, 0, False)
            ' Errors 2601 and 2627 are SQL Server's duplicate-key errors from a unique index or
            ' constraint. They are turned into a readable message about the same code already
            ' being mapped to this field.
            Try
                savedId = WriteCodeMap(connection, Nothing, user, id, instrumentId, code, deviceName, templateFieldId,
                                       deviceUnit, unitFactor, decimalPlaces, isActive)
            Catch ex As SqlException When ex.Number = 2601 OrElse ex.Number = 2627
                Throw New ArgumentException("الكود " & code & " مربوط فعلًا بهذا الحقل لنفس الجهاز.")
            End Try
        End Using
        ' Reprocessing runs after the connection is disposed, and only when the row both points to
        ' a field and is active. Saving an unmapped or disabled row does not touch pending
        ' results.
        If templateFieldId > 0 AndAlso isActive Then
            LabDeviceIngestService.ReprocessForCodes(cs, user, instrumentId, New String() {code})
        End If
        Return savedId
    End Function

    ''' <summary>حفظ عدة سطور تعيين في عملية واحدة: خطأ في سطر يُرجع العملية
    ''' كلها فلا يبقى الربط ناقصًا.</summary>
    Public Shared Function SaveCodeMaps(ByVal cs As String, ByVal user As Long, ByVal instrumentId As Long,
                                        ByVal edits As IEnumerable(Of LabDeviceCodeMapEdit)) As List(Of Long)
        ' Admin rights are checked here, then the shared core runs without checking them again.
        DemandAdmin(user)
        Return SaveCodeMapsCore(cs, user, instrumentId, edits)
    End Function

    Private Shared Function SaveCodeMapsCore(ByVal cs As String, ByVal user As Long, ByVal instrumentId As Long,
                                             ByVal edits As IEnumerable(Of LabDeviceCodeMapEdit)) As List(Of Long)
        If instrumentId <= 0 Then Throw New ArgumentException("اختر الجهاز.")
        ' A null sequence becomes empty and null elements are dropped, so the returned id list
        ' lines up with the non-null edits in their original order.
        Dim rows As List(Of LabDeviceCodeMapEdit) = (If(edits, Enumerable.Empty(Of LabDeviceCodeMapEdit)())).
            Where(Function(edit) edit IsNot Nothing).ToList()
        ' Every edit is validated before the database is touched, so one bad row fails the whole
        ' call with nothing written. The loop also trims DeviceCode in place on the caller's
        ' objects.
        For Each edit As LabDeviceCodeMapEdit In rows
            edit.DeviceCode = ValidCodeMap(edit.DeviceCode, edit.UnitFactor, edit.DecimalPlaces)
        Next
        Dim savedIds As New List(Of Long)()
        ' An empty batch returns an empty list without opening a connection or reprocessing
        ' anything.
        If rows.Count = 0 Then Return savedIds

        Using connection = OpenReady(cs)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, InstrumentClinic(connection, instrumentId), "Read", 0, 0, False)
            ' All rows are written in one transaction, so a failure in any row leaves none of them
            ' saved.
            Using tx = connection.BeginTransaction()
                ' current remembers the edit being written, so that the duplicate-key message can
                ' name the code that clashed.
                Dim current As LabDeviceCodeMapEdit = Nothing
                Try
                    For Each edit In rows
                        current = edit
                        savedIds.Add(WriteCodeMap(connection, tx, user, edit.ID, instrumentId, edit.DeviceCode, edit.DeviceName, edit.TemplateFieldID,
                                                  edit.DeviceUnit, edit.UnitFactor, edit.DecimalPlaces, edit.IsActive))
                    Next
                    tx.Commit()
                Catch ex As SqlException When ex.Number = 2601 OrElse ex.Number = 2627
                    ' Errors raised by Rollback itself are swallowed, so the caller sees the
                    ' duplicate message or the original exception rather than a rollback error.
                    Try
                        tx.Rollback()
                    Catch
                    End Try
                    Throw New ArgumentException("الكود " & If(current Is Nothing, "", current.DeviceCode) & " مربوط فعلًا بهذا الحقل لنفس الجهاز؛ لم يُحفظ أي سطر.")
                Catch
                    Try
                        tx.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using

        ' Runs only after commit, for edits that are mapped to a field and active. The query is
        ' lazy, so ReprocessForCodes reads the validated, trimmed codes.
        LabDeviceIngestService.ReprocessForCodes(cs, user, instrumentId,
            From edit In rows Where edit.TemplateFieldID > 0 AndAlso edit.IsActive Select edit.DeviceCode)
        Return savedIds
    End Function

    ''' <summary>
    ''' Shared by SaveCodeMap and SaveCodeMaps. The code must be 1 to 100 characters after trimming,
    ''' the unit factor must be above 0 (1 meaning no conversion), and decimal places may be null or
    ''' 0 to 6. Examples: factor 0 is rejected, and decimals 7 are rejected.
    ''' </summary>
    Private Shared Function ValidCodeMap(ByVal deviceCode As String, ByVal unitFactor As Decimal, ByVal decimalPlaces As Integer?) As String
        Dim code As String = If(deviceCode, "").Trim()
        If code.Length = 0 OrElse code.Length > 100 Then Throw New ArgumentException("اكتب كود الجهاز (حتى 100 حرف).")
        If unitFactor <= 0 Then
            Throw New ArgumentException("معامل الوحدة يجب أن يكون أكبر من صفر (1 عندما لا يوجد تحويل).")
        End If
        If decimalPlaces IsNot Nothing AndAlso (decimalPlaces.Value < 0 OrElse decimalPlaces.Value > 6) Then
            Throw New ArgumentException("عدد الخانات العشرية بين 0 و6.")
        End If
        Return code
    End Function

    Private Shared Function WriteCodeMap(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal user As Long, ByVal id As Long,
                                         ByVal instrumentId As Long, ByVal code As String, ByVal deviceName As String,
                                         ByVal templateFieldId As Long, ByVal deviceUnit As String,
                                         ByVal unitFactor As Decimal, ByVal decimalPlaces As Integer?,
                                         ByVal isActive As Boolean) As Long
        ' A field id of 0 or less stores NULL, which marks the row as a code waiting for a
        ' mapping. A null decimals value stores NULL as well.
        Dim fieldValue As Object = If(templateFieldId > 0, CType(templateFieldId, Object), DBNull.Value)
        Dim decimalsValue As Object = If(decimalPlaces IsNot Nothing, CType(decimalPlaces.Value, Object), DBNull.Value)
        Dim unit As String = If(deviceUnit, "").Trim()
        ' When a code is mapped without a unit, the unit is learned from this code's other rows or
        ' its latest result, inside the same transaction if there is one. An unmapped row with no
        ' unit stays empty.
        If unit.Length = 0 AndAlso templateFieldId > 0 Then
            unit = LearnedDeviceUnit(connection, tx, instrumentId, code)
        End If

        ' A positive id updates that row. The WHERE clause also requires the same instrument, so
        ' an id belonging to another instrument updates nothing and fails below.
        If id > 0 Then
            Using command As New SqlCommand("UPDATE dbo.TblLabDeviceCodeMap SET DeviceCode=@code,DeviceName=@name,TemplateFieldID=@field,DeviceUnit=@unit," &
                                            "UnitFactor=@factor,DecimalPlaces=@decimals,IsActive=@active,EditUser=@user," &
                                            "EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE())" &
                                            " WHERE IDNumber=@id AND InstrumentID=@instrument AND Del=0", connection, tx)
                command.Parameters.AddRange(New SqlParameter() {
                    P("@code", SqlDbType.NVarChar, code, 100),
                    P("@name", SqlDbType.NVarChar, OptionalText(deviceName, 200), 200),
                    P("@field", SqlDbType.BigInt, fieldValue, 0),
                    P("@unit", SqlDbType.NVarChar, OptionalText(unit, 50), 50),
                    P("@factor", SqlDbType.Decimal, unitFactor, 0),
                    P("@decimals", SqlDbType.Int, decimalsValue, 0),
                    P("@active", SqlDbType.Bit, isActive, 0),
                    P("@user", SqlDbType.BigInt, user, 0),
                    P("@id", SqlDbType.BigInt, id, 0),
                    P("@instrument", SqlDbType.BigInt, instrumentId, 0)})
                ' Zero rows means the row was deleted or belongs to a different instrument. Inside
                ' SaveCodeMaps this exception rolls back the whole batch.
                If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("سطر التعيين لم يعد موجودًا.")
                Return id
            End Using
        End If

        ' The insert returns the new IDNumber through OUTPUT INSERTED, which ExecuteScalar reads
        ' in the same round trip.
        Using command As New SqlCommand("INSERT dbo.TblLabDeviceCodeMap(InstrumentID,DeviceCode,DeviceName,TemplateFieldID,DeviceUnit,UnitFactor,DecimalPlaces,IsActive,SaveUser,SaveDate,SaveTime,Del)" &
                                        " OUTPUT INSERTED.IDNumber VALUES(@instrument,@code,@name,@field,@unit,@factor,@decimals,@active,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, tx)
            command.Parameters.AddRange(New SqlParameter() {
                P("@instrument", SqlDbType.BigInt, instrumentId, 0),
                P("@code", SqlDbType.NVarChar, code, 100),
                P("@name", SqlDbType.NVarChar, OptionalText(deviceName, 200), 200),
                P("@field", SqlDbType.BigInt, fieldValue, 0),
                P("@unit", SqlDbType.NVarChar, OptionalText(unit, 50), 50),
                P("@factor", SqlDbType.Decimal, unitFactor, 0),
                P("@decimals", SqlDbType.Int, decimalsValue, 0),
                P("@active", SqlDbType.Bit, isActive, 0),
                P("@user", SqlDbType.BigInt, user, 0)})
            Return Convert.ToInt64(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Finds a unit for a code that is being mapped without one. It first looks at this code's
    ''' non-deleted rows that have a unit, preferring unmapped rows (o = 0), then the most recent
    ''' LastSeenAt, then the highest id. If none has a unit, it falls back to the RawUnit of the
    ''' newest result for the code. It returns "" when neither source has one.
    ''' </summary>
    Friend Shared Function LearnedDeviceUnit(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal instrumentId As Long, ByVal code As String) As String
        Using command As New SqlCommand("SELECT TOP(1) u FROM (SELECT ISNULL(DeviceUnit,N'') u,CASE WHEN TemplateFieldID IS NULL THEN 0 ELSE 1 END o,LastSeenAt,IDNumber FROM dbo.TblLabDeviceCodeMap" &
                                        " WHERE InstrumentID=@instrument AND DeviceCode=@code AND Del=0 AND ISNULL(DeviceUnit,N'')<>N'') x" &
                                        " ORDER BY o,LastSeenAt DESC,IDNumber DESC", connection, tx)
            command.Parameters.AddRange(New SqlParameter() {
                P("@instrument", SqlDbType.BigInt, instrumentId, 0),
                P("@code", SqlDbType.NVarChar, code, 100)})
            Dim value = command.ExecuteScalar()
            If value IsNot Nothing AndAlso Not Convert.IsDBNull(value) Then Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        End Using
        ' لا وحدة محفوظة في سطور الكود: وحدة آخر قراءة بالكود
        Using command As New SqlCommand("SELECT TOP(1) RawUnit FROM dbo.TblLabDeviceResult" &
                                        " WHERE InstrumentID=@instrument AND DeviceCode=@code AND ISNULL(RawUnit,N'')<>N'' ORDER BY IDNumber DESC", connection, tx)
            command.Parameters.AddRange(New SqlParameter() {
                P("@instrument", SqlDbType.BigInt, instrumentId, 0),
                P("@code", SqlDbType.NVarChar, code, 100)})
            Dim value = command.ExecuteScalar()
            Return If(value IsNot Nothing AndAlso Not Convert.IsDBNull(value), Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), "")
        End Using
    End Function

    Public Shared Sub DeleteCodeMap(ByVal cs As String, ByVal user As Long, ByVal id As Long)
        DemandAdmin(user)
        If id <= 0 Then Throw New ArgumentException("اختر سطر التعيين.")
        Using connection = OpenReady(cs)
            ' The owning instrument is read first so that authorization uses that instrument's
            ' clinic. A row that is already deleted fails here, before Authorize.
            Dim owner As DataTable = Table(connection, "SELECT InstrumentID FROM dbo.TblLabDeviceCodeMap WHERE IDNumber=@id AND Del=0", P("@id", SqlDbType.BigInt, id, 0))
            If owner.Rows.Count <> 1 Then Throw New InvalidOperationException("سطر التعيين لم يعد موجودًا.")
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, InstrumentClinic(connection, Convert.ToInt64(owner.Rows(0)(0), Globalization.CultureInfo.InvariantCulture)), "Read", 0, 0, False)
            ' A soft delete: the row keeps its data with Del=1. A second delete of the same ID
            ' raises the not-found error.
            Using command As New SqlCommand("UPDATE dbo.TblLabDeviceCodeMap SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE())" &
                                            " WHERE IDNumber=@id AND Del=0", connection)
                command.Parameters.AddRange(New SqlParameter() {P("@user", SqlDbType.BigInt, user, 0), P("@id", SqlDbType.BigInt, id, 0)})
                If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("سطر التعيين لم يعد موجودًا.")
            End Using
        End Using
    End Sub

    ' ===================== الربط التلقائي =====================

    Private Shared Function ReadInstrumentRow(ByVal connection As SqlConnection, ByVal instrumentId As Long) As DataRow
        ' Returns the one non-deleted instrument row, with ModelName and DeviceFamily defaulted to
        ' "". LabAnalyzerFamily.OfRow reads these columns to decide the family.
        Dim instrumentTable As DataTable = Table(connection, "SELECT IDNumber,InstrumentName,ISNULL(ModelName,N'') ModelName,EiadaNo,ISNULL(DeviceFamily,N'') DeviceFamily FROM dbo.TblLabInstrument WHERE IDNumber=@id AND Del=0", P("@id", SqlDbType.BigInt, instrumentId, 0))
        If instrumentTable.Rows.Count <> 1 Then Throw New InvalidOperationException("جهاز التحاليل غير معرف.")
        Return instrumentTable.Rows(0)
    End Function

    ''' <summary>حقول القالب الرقمية مع النص المتوقع: فيه الوحدة، ومنه الحد
    ''' الأعلى لوحدات الجهاز.</summary>
    Private Shared Function ReadNumericFields(ByVal connection As SqlConnection, ByVal templateId As Long) As List(Of TemplateFieldInfo)
        ' For each numeric field, ExpectedText comes from one reference range. A general range (no
        ' sex and no age limits) is preferred, then the lowest id. Fields with no range get "".
        Dim fieldTable As DataTable = Table(connection,
            "SELECT f.IDNumber,f.FieldKey,f.FieldLabel,ISNULL(f.UnitLabel,N'') UnitLabel," &
            "ISNULL((SELECT TOP(1) r.ExpectedText FROM dbo.TblLabReferenceRange r WHERE r.TemplateFieldID=f.IDNumber AND ISNULL(r.Del,0)=0" &
            " ORDER BY CASE WHEN r.Sex IS NULL AND r.AgeFrom IS NULL AND r.AgeTo IS NULL THEN 0 ELSE 1 END,r.IDNumber),N'') ExpectedText" &
            " FROM dbo.TblLabResultTemplateField f WHERE f.TemplateID=@template AND ISNULL(f.Del,0)=0 AND f.FieldKind=N'Numeric'" &
            " ORDER BY f.DisplayOrder,f.IDNumber", P("@template", SqlDbType.BigInt, templateId, 0))
        Dim fields As New List(Of TemplateFieldInfo)()
        For Each row As DataRow In fieldTable.Rows
            Dim low As Decimal? = Nothing
            Dim high As Decimal? = Nothing
            ' Only the upper bound is kept, because UnitFactor uses it to judge which device unit
            ' fits the field. HasRange records whether the text could be parsed at all.
            Dim hasRange As Boolean = LabResultService.ParseReferenceBounds(Convert.ToString(row("ExpectedText"), Globalization.CultureInfo.CurrentCulture), low, high)
            fields.Add(New TemplateFieldInfo() With {
                .ID = Convert.ToInt64(row("IDNumber"), Globalization.CultureInfo.InvariantCulture),
                .Key = Convert.ToString(row("FieldKey"), Globalization.CultureInfo.InvariantCulture),
                .Label = Convert.ToString(row("FieldLabel"), Globalization.CultureInfo.CurrentCulture),
                .Normalized = LabAnalyzerCatalog.NormalizeLabel(Convert.ToString(row("FieldLabel"), Globalization.CultureInfo.CurrentCulture)),
                .Unit = Convert.ToString(row("UnitLabel"), Globalization.CultureInfo.CurrentCulture),
                .High = high,
                .HasRange = hasRange})
        Next
        Return fields
    End Function

    ''' <summary>يختار الحقل المتوافق مع الكود. «ambiguous» إذا تساوت الحقول
    ''' المرشحة، أو وُجد حقل مطابق بوحدة غير مفهومة. الترتيب: مفتاح الحقل
    ''' الأساسي، ثم المفاتيح البديلة، ثم المفتاح المرقّم، ثم المرادفات.</summary>
    Private Shared Function ChooseField(ByVal entry As LabAnalyzerCode, ByVal deviceUnit As String, ByVal fields As List(Of TemplateFieldInfo), ByRef ambiguous As Boolean) As FieldChoice
        ' Four tiers are tried in order, and the first tier that yields any usable field decides
        ' the result. Later tiers are not consulted even when that tier turns out ambiguous. A
        ' tier's candidate is usable only if MarkerAllows accepts it and UnitFactor finds a
        ' conversion from the device unit to the field unit.
        ambiguous = False
        Dim unitClash As Boolean = False
        ' Matches numbered copies of the primary key. Example: for primary key WBC, the keys WBC_1
        ' and wbc_12 match, while WBC_A and WBC match neither (WBC is handled by the first tier).
        Dim aPanel As New Regex("^" & Regex.Escape(entry.PrimaryKey) & "_\d+$", RegexOptions.IgnoreCase)
        For Each tier As Func(Of TemplateFieldInfo, Boolean) In New Func(Of TemplateFieldInfo, Boolean)() {
                Function(f) String.Equals(f.Key, entry.PrimaryKey, StringComparison.OrdinalIgnoreCase),
                Function(f) entry.AltKeys.Any(Function(key) String.Equals(f.Key, key, StringComparison.OrdinalIgnoreCase)),
                Function(f) aPanel.IsMatch(f.Key),
                Function(f) entry.Synonyms.Contains(f.Normalized)}
            Dim choices As New List(Of FieldChoice)()
            ' fields.Where(tier) keeps the order of ReadNumericFields (display order, then id).
            ' When the tie-breaks leave one candidate, it is that one.
            For Each field As TemplateFieldInfo In fields.Where(tier)
                If LabAnalyzerCatalog.MarkerAllows(entry, field.Normalized) Then
                    Dim factor As Decimal? = LabAnalyzerCatalog.UnitFactor(entry, deviceUnit, field.Unit, field.High)
                    If factor IsNot Nothing Then
                        choices.Add(New FieldChoice() With {.Field = field, .Factor = factor.Value})
                    Else
                        ' A name match whose unit cannot be converted is remembered. It only
                        ' matters if no tier finds a usable field, and then it makes the result
                        ' ambiguous instead of absent.
                        unitClash = True
                    End If
                End If
            Next
            ' An empty tier moves on to the next one.
            If choices.Count = 0 Then Continue For
            ' المعامل «1» يغلب التحويل، والحقل ذو المدى يغلب الحقل بلا مدى
            If choices.Count > 1 AndAlso choices.Any(Function(c) c.Factor = 1D) Then
                choices = choices.Where(Function(c) c.Factor = 1D).ToList()
            End If
            If choices.Count > 1 AndAlso choices.Any(Function(c) c.Field.HasRange) Then
                choices = choices.Where(Function(c) c.Field.HasRange).ToList()
            End If
            ' Two or more candidates still tied after both filters make the code ambiguous.
            ' Example: two fields with factor 1 and both with ranges. Nothing is returned, and
            ' later tiers are not tried.
            If choices.Count > 1 Then
                ambiguous = True
                Return Nothing
            End If
            Return choices(0)
        Next
        ' No usable field in any tier. The result is ambiguous only if some name match failed on
        ' its unit; otherwise the caller may create a new field.
        ambiguous = unitClash
        Return Nothing
    End Function

    ''' <summary>القالب الأكثر ربطًا بأكواد الجهاز المفعّلة؛ الجهاز الجديد قبل
    ''' أول إعداد = 0.</summary>
    Public Shared Function SuggestDeviceTemplate(ByVal cs As String, ByVal user As Long, ByVal instrumentId As Long) As Long
        ' A non-positive id returns 0 without opening a connection or authorizing.
        If instrumentId <= 0 Then Return 0
        Using connection = OpenReady(cs)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, InstrumentClinic(connection, instrumentId), "Read", 0, 0, False)
            ' Counts active, non-deleted mappings per live, service-mapped template and takes the
            ' template with the most. A tie goes to the higher template id. No such mapping
            ' returns 0.
            Dim ranked As DataTable = Table(
                connection,
                "SELECT TOP(1) f.TemplateID FROM dbo.TblLabDeviceCodeMap c" &
                " JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=c.TemplateFieldID" &
                " JOIN dbo.TblLabResultTemplate t ON t.IDNumber=f.TemplateID" &
                " WHERE c.InstrumentID=@instrument AND c.Del=0 AND c.IsActive=1 AND ISNULL(f.Del,0)=0" &
                " AND ISNULL(t.Del,0)=0 AND t.IsActive=1" &
                " AND EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap m WHERE m.TemplateID=f.TemplateID AND m.Del=0)" &
                " GROUP BY f.TemplateID ORDER BY COUNT(*) DESC,f.TemplateID DESC",
                P("@instrument", SqlDbType.BigInt, instrumentId, 0))
            If ranked.Rows.Count = 0 Then Return 0
            Return Convert.ToInt64(ranked.Rows(0)(0), Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>خطة الربط التلقائي لأجهزة الدم BC، تُحسب للمراجعة بلا كتابة:
    ''' كل كود يُربط بحقل متوافق في القالب، أو يُنشأ حقله، أو يُعطَّل إن لم
    ''' يكن نتيجة؛ كودان يختاران حقلًا واحدًا = غامض يُربط يدويًا.</summary>
    Public Shared Function PlanAutoMap(ByVal cs As String, ByVal user As Long, ByVal instrumentId As Long, ByVal templateId As Long) As LabAutoMapPlan
        ' Builds the plan only; nothing is written here. ApplyAutoMapCore calls it again before
        ' writing, so a plan shown earlier is never applied as it stood.
        If instrumentId <= 0 OrElse templateId <= 0 Then Throw New ArgumentException("اختر الجهاز وقالب الجهاز (مثل CBC).")
        Using connection = OpenReady(cs)
            Dim instrumentRow As DataRow = ReadInstrumentRow(connection, instrumentId)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, Convert.ToInt64(instrumentRow("EiadaNo"), Globalization.CultureInfo.InvariantCulture), "Read", 0, 0, False)
            ' Only instruments whose family resolves to BC use this catalog-driven flow.
            ' PlanChemistryCore handles the BS and CL families.
            If LabAnalyzerFamily.OfRow(instrumentRow) <> "BC" Then
                Throw New InvalidOperationException("الربط التلقائي متاح لأجهزة الدم Mindray BC-20/BC-30؛ اربط أكواد هذا الجهاز يدويًا.")
            End If
            Dim templateTable As DataTable = Table(connection, "SELECT ISNULL(TemplateTitle,TemplateName) TemplateTitle FROM dbo.TblLabResultTemplate WHERE IDNumber=@template AND ISNULL(Del,0)=0 AND IsActive=1", P("@template", SqlDbType.BigInt, templateId, 0))
            If templateTable.Rows.Count <> 1 Then Throw New InvalidOperationException("قالب الجهاز غير نشط أو محذوف؛ اختر القالب المربوط بخدمة CBC الحالية.")

            Dim plan As New LabAutoMapPlan() With {.InstrumentID = instrumentId, .TemplateID = templateId, .TemplateTitle = Convert.ToString(templateTable.Rows(0)(0), Globalization.CultureInfo.CurrentCulture)}
            Dim fields As List(Of TemplateFieldInfo) = ReadNumericFields(connection, templateId)
            ' Within each code, rows are ordered by newest LastSeenAt then highest id. The "first
            ' non-empty" name and unit picked below therefore come from the most recently seen
            ' row. FieldInUse is 0 for a row with no field, a deleted field, or a field whose
            ' template has no live service mapping.
            Dim mapTable As DataTable = Table(connection,
                "SELECT c.IDNumber,c.DeviceCode,ISNULL(c.DeviceName,N'') DeviceName,ISNULL(c.DeviceUnit,N'') DeviceUnit," &
                "ISNULL(c.TemplateFieldID,0) TemplateFieldID,c.IsActive,ISNULL(c.UnitFactor,1) UnitFactor," &
                "ISNULL(f.FieldLabel,N'') FieldLabel,ISNULL(f.TemplateID,0) FieldTemplateID," &
                "CASE WHEN f.IDNumber IS NULL OR ISNULL(f.Del,0)<>0 OR NOT EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap m WHERE m.TemplateID=f.TemplateID AND m.Del=0)" &
                " THEN 0 ELSE 1 END FieldInUse" &
                " FROM dbo.TblLabDeviceCodeMap c LEFT JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=c.TemplateFieldID" &
                " WHERE c.InstrumentID=@instrument AND c.Del=0 ORDER BY c.DeviceCode,c.LastSeenAt DESC,c.IDNumber DESC", P("@instrument", SqlDbType.BigInt, instrumentId, 0))
            ' Codes are grouped case-insensitively, so "WBC" and "wbc" rows form one device code
            ' and one plan line.
            Dim deviceGroups = mapTable.AsEnumerable().GroupBy(Function(row) Convert.ToString(row("DeviceCode"), Globalization.CultureInfo.InvariantCulture), StringComparer.OrdinalIgnoreCase).ToList()
            Dim lineFields As New HashSet(Of Long)()

            For Each deviceGroup In deviceGroups
                Dim rows As List(Of DataRow) = deviceGroup.ToList()
                ' Name and unit are the first non-empty values in the newest-first order. A code
                ' with only blank names leaves name as Nothing, which If(name, "") turns into "".
                Dim name As String = rows.Select(Function(row) Convert.ToString(row("DeviceName"), Globalization.CultureInfo.CurrentCulture)).FirstOrDefault(Function(text) text.Length > 0)
                Dim unit As String = If(rows.Select(Function(row) Convert.ToString(row("DeviceUnit"), Globalization.CultureInfo.CurrentCulture)).FirstOrDefault(Function(text) text.Length > 0), "")
                ' A code counts as active if any of its rows is active, and as mapped if any row
                ' has a field.
                Dim active As Boolean = rows.Any(Function(row) Convert.ToBoolean(row("IsActive"), Globalization.CultureInfo.InvariantCulture))
                Dim hasCbcMap As Boolean = rows.Any(Function(row) Convert.ToInt64(row("TemplateFieldID"), Globalization.CultureInfo.InvariantCulture) > 0)
                Dim line As New LabAutoMapLine() With {.DeviceCode = deviceGroup.Key, .DeviceName = If(name, ""), .DeviceUnit = unit}

                ' Chart, flag or setting codes are planned for Disable only when something would
                ' change, meaning the code is still active or still mapped. Codes that are already
                ' inactive and unmapped produce no line.
                If LabAnalyzerCatalog.IsNonResultCode(deviceGroup.Key, "", "") Then
                    If active OrElse hasCbcMap Then
                        line.Action = "Disable"
                        line.Note = "كود رسم بياني أو تنبيه أو إعداد من الجهاز وليس نتيجة."
                        plan.Lines.Add(line)
                    End If
                    Continue For
                End If

                ' A code missing from the catalog gets a Keep line only while active, so the
                ' reviewer sees it. Inactive unknown codes are left out of the plan.
                Dim entry = LabAnalyzerCatalog.Find(deviceGroup.Key)
                If entry Is Nothing Then
                    If active Then
                        line.Action = "Keep"
                        line.Note = "ليس في كتالوج BC-20/BC-30؛ اربطه يدويًا إن لزم."
                        plan.Lines.Add(line)
                    End If
                    Continue For
                End If
                If line.DeviceName.Length = 0 Then line.DeviceName = entry.DeviceName
                ' A code the lab has deactivated is reported as Keep and never reactivated
                ' automatically.
                If Not active Then
                    line.Action = "Keep"
                    line.Note = "الكود معطّل من المختبر؛ لا يُعاد تفعيله تلقائيًا."
                    plan.Lines.Add(line)
                    Continue For
                End If

                Dim ambiguous As Boolean = False
                ' The unit passed to ChooseField is the device unit taken from the code's rows,
                ' not a live result. An empty unit is passed as "".
                Dim bestChoice As FieldChoice = ChooseField(entry, unit, fields, ambiguous)
                Dim mappedFields As List(Of String) = rows.Where(Function(row) Convert.ToInt64(row("TemplateFieldID"), Globalization.CultureInfo.InvariantCulture) > 0) _
                    .Select(Function(row) Convert.ToString(row("FieldLabel"), Globalization.CultureInfo.CurrentCulture)).Distinct().ToList()
                If bestChoice IsNot Nothing Then
                    Dim choice As FieldChoice = bestChoice
                    line.Action = "Map"
                    line.TemplateFieldID = choice.Field.ID
                    line.FieldKey = choice.Field.Key
                    line.FieldLabel = choice.Field.Label
                    line.FieldUnit = choice.Field.Unit
                    line.UnitFactor = choice.Factor
                    Dim targetFieldId As Long = choice.Field.ID
                    Dim deviceCode As String = deviceGroup.Key
                    ' AlreadyMapped needs all three of these. Some active row of this code already
                    ' points at the chosen field with the same factor. No row of this code points
                    ' at another field in this template, or at a field that is no longer in use.
                    ' No other code points at the chosen field. Rows mapped to fields of other
                    ' live templates do not block it.
                    line.AlreadyMapped = rows.Any(Function(row) Convert.ToInt64(row("TemplateFieldID"), Globalization.CultureInfo.InvariantCulture) = targetFieldId AndAlso Convert.ToBoolean(row("IsActive"), Globalization.CultureInfo.InvariantCulture) AndAlso Convert.ToDecimal(row("UnitFactor"), Globalization.CultureInfo.InvariantCulture) = choice.Factor) _
                        AndAlso Not rows.Any(Function(row) Convert.ToInt64(row("TemplateFieldID"), Globalization.CultureInfo.InvariantCulture) > 0 AndAlso Convert.ToInt64(row("TemplateFieldID"), Globalization.CultureInfo.InvariantCulture) <> targetFieldId AndAlso (Convert.ToInt64(row("FieldTemplateID"), Globalization.CultureInfo.InvariantCulture) = templateId OrElse Convert.ToInt32(row("FieldInUse"), Globalization.CultureInfo.InvariantCulture) = 0)) _
                        AndAlso Not mapTable.AsEnumerable().Any(Function(row) Convert.ToInt64(row("TemplateFieldID"), Globalization.CultureInfo.InvariantCulture) = targetFieldId AndAlso Not String.Equals(Convert.ToString(row("DeviceCode"), Globalization.CultureInfo.InvariantCulture), deviceCode, StringComparison.OrdinalIgnoreCase))
                    ' lineFields holds the fields claimed by Map lines. The panel-duplicate
                    ' listing below uses it so that a claimed field is not reported as unused.
                    lineFields.Add(choice.Field.ID)
                ElseIf ambiguous Then
                    line.Action = "Ambiguous"
                    line.Note = "حقل مطابق بوحدة غير مفهومة (أو «1» بلا مدى) أو أكثر من حقل متساوٍ؛ اختر الحقل يدويًا."
                Else
                    ' With no field in the template, the factor is worked out against the
                    ' catalog's own unit, because the field will be created with that unit. A unit
                    ' the catalog cannot convert leaves the code for manual mapping.
                    Dim factor As Decimal? = LabAnalyzerCatalog.UnitFactor(entry, unit, entry.SilaUnit, Nothing)
                    If factor Is Nothing Then
                        line.Action = "Ambiguous"
                        line.Note = "وحدة الجهاز (" & unit & ") غير متوقعة لهذا الكود؛ اربطه يدويًا."
                    Else
                        line.Action = "Create"
                        line.FieldKey = entry.PrimaryKey
                        line.FieldLabel = entry.Label
                        line.FieldUnit = entry.SilaUnit
                        line.UnitFactor = factor.Value
                    End If
                End If
                ' If the code was mapped to a field under another label, the line records the old
                ' labels so that the reviewer sees the change. When one of the old labels equals
                ' the new one, no note is added.
                If mappedFields.Count > 0 AndAlso (line.Action = "Map" OrElse line.Action = "Create") Then
                    If Not mappedFields.Contains(line.FieldLabel) Then
                        line.Note = "كان مربوطًا بـ: " & String.Join("، ", mappedFields)
                    End If
                End If
                plan.Lines.Add(line)
            Next

            ' Two or more Map lines that picked the same field are all turned to Ambiguous, and
            ' the field is freed from lineFields. Example: WBC and a second white-cell code both
            ' choosing field 42 leaves field 42 unmapped by the plan.
            For Each ambiguousActionGroup In plan.Lines.Where(Function(candidate) candidate.Action = "Map").GroupBy(Function(candidate) candidate.TemplateFieldID).Where(Function(g) g.Count() > 1).ToList()
                For Each candidate As LabAutoMapLine In ambiguousActionGroup
                    candidate.Action = "Ambiguous"
                    candidate.Note = "أكثر من كود يناسب الحقل «" & candidate.FieldLabel & "»؛ اختر يدويًا."
                    lineFields.Remove(candidate.TemplateFieldID)
                Next
            Next
            ' Create lines are compared by FieldKey, ignoring case, because the fields do not
            ' exist yet. Two codes asking for the same new key are both left for manual mapping.
            For Each createGroup In plan.Lines.Where(Function(candidate) candidate.Action = "Create").GroupBy(Function(candidate) candidate.FieldKey, StringComparer.OrdinalIgnoreCase).Where(Function(g) g.Count() > 1).ToList()
                For Each candidate As LabAutoMapLine In createGroup
                    candidate.Action = "Ambiguous"
                    candidate.Note = "كودان يطلبان إنشاء الحقل نفسه؛ اربطهما يدويًا."
                Next
            Next

            ' For each catalog code that got a Map line, the other numbered panel fields
            ' (PrimaryKey_n) that no line claims are listed as unused duplicates for the reviewer.
            For Each entry In LabAnalyzerCatalog.All
                Dim entryLocal = entry
                Dim action As LabAutoMapLine = plan.Lines.FirstOrDefault(Function(line) line.Action = "Map" AndAlso String.Equals(line.DeviceCode, entryLocal.Code, StringComparison.OrdinalIgnoreCase))
                If action Is Nothing Then Continue For
                Dim panel As New Regex("^" & Regex.Escape(entryLocal.PrimaryKey) & "_\d+$", RegexOptions.IgnoreCase)
                For Each ordinary As TemplateFieldInfo In fields.Where(Function(f) f.ID <> action.TemplateFieldID AndAlso Not lineFields.Contains(f.ID) AndAlso panel.IsMatch(f.Key))
                    plan.UnusedDuplicates.Add(ordinary.Key & " (" & ordinary.Label & If(ordinary.Unit.Length > 0, " " & ordinary.Unit, "") & ")")
                Next
            Next
            ' Catalog codes that this instrument has never sent (no map row at all) are listed as
            ' not seen, with their catalog device name.
            For Each entry In LabAnalyzerCatalog.All
                Dim entryLocal = entry
                Dim hasSeenCode = deviceGroups.Any(Function(code) String.Equals(code.Key, entryLocal.Code, StringComparison.OrdinalIgnoreCase))
                If Not hasSeenCode Then plan.NotSeen.Add(entryLocal.Code & " " & entryLocal.DeviceName)
            Next
            Return plan
        End Using
    End Function

    ''' <summary>تنفيذ الخطة: حقول سيلا أوّلًا (وحداتها الصحيحة من الكتالوج)،
    ''' ثم سطور التعيين. كل الربط والتعطيل في عملية واحدة.</summary>
    Public Shared Function ApplyAutoMap(ByVal cs As String, ByVal user As Long, ByVal instrumentId As Long, ByVal templateId As Long) As LabAutoMapPlan
        DemandAdmin(user)
        Return ApplyAutoMapCore(cs, user, instrumentId, templateId)
    End Function

    Private Shared Function ApplyAutoMapCore(ByVal cs As String, ByVal user As Long, ByVal instrumentId As Long, ByVal templateId As Long) As LabAutoMapPlan
        ' The plan is rebuilt from the current database state, which also re-runs authorization
        ' and the BC family check.
        Dim plan As LabAutoMapPlan = PlanAutoMap(cs, user, instrumentId, templateId)
        ' Fields for Create lines are added first, and each new id is stored on its line. This
        ' call takes the connection string, so the fields are created before the transaction below
        ' opens and are not covered by its rollback.
        For Each line In plan.Lines.Where(Function(item) item.Action = "Create")
            line.TemplateFieldID = LabTemplateSettingsService.AppendFieldCore(cs, templateId, line.FieldKey, line.FieldLabel, "Numeric", line.FieldUnit, line.FieldUnit, Nothing, Nothing, user)
        Next
        Using connection = OpenReady(cs)
            Using tx = connection.BeginTransaction()
                Try
                    ' Disabling runs before mapping inside one transaction. A code cannot be both
                    ' disabled and mapped in one plan, so the order only matters for rows that
                    ' share a field.
                    For Each disabled In plan.Lines.Where(Function(item) item.Action = "Disable")
                        DisableCode(connection, tx, instrumentId, disabled.DeviceCode, user)
                    Next
                    ' Create lines whose field creation returned no id (0) are skipped. Lines
                    ' marked AlreadyMapped are Map lines and are still rewritten, which is
                    ' harmless.
                    For Each ready In plan.Lines.Where(Function(item) (item.Action = "Map" OrElse item.Action = "Create") AndAlso item.TemplateFieldID > 0)
                        UpsertAutoMap(connection, tx, instrumentId, templateId, ready, user)
                    Next
                    tx.Commit()
                Catch
                    ' Only these two rollback failures are swallowed. The bare Throw then rethrows
                    ' the error that caused the rollback.
                    Try
                        tx.Rollback()
                    Catch ex As InvalidOperationException
                    Catch ex As SqlException
                    End Try
                    Throw
                End Try
            End Using
        End Using
        ' Pending results are reprocessed after commit, for the same set of Map and Create lines
        ' that were written.
        LabDeviceIngestService.ReprocessForCodes(cs, user, instrumentId, plan.Lines.Where(Function(item) (item.Action = "Map" OrElse item.Action = "Create") AndAlso item.TemplateFieldID > 0).Select(Function(item) item.DeviceCode))
        Return plan
    End Function

    ''' <summary>
    ''' Runs a statement inside the given transaction with a 30-second timeout and returns
    ''' ExecuteNonQuery's row count. UpsertAutoMap and UpsertChemistryMap test that count to choose
    ''' their fallback.
    ''' </summary>
    Private Shared Function Exec(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ParamArray parameters() As SqlParameter) As Integer
        Using command As New SqlCommand(sql, connection, tx)
            command.CommandTimeout = 30
            command.Parameters.AddRange(parameters)
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Leaves exactly one row per code, unmapped and inactive. The first statement soft-deletes
    ''' every other live row of the code, and the second clears the field and the active flag on the
    ''' survivor. Example: live rows 10, 14 and 20 give 14 and 20 deleted, and 10 kept with
    ''' TemplateFieldID NULL and IsActive 0. The code stays known, so it is still shown and can
    ''' still lend its unit.
    ''' </summary>
    Private Shared Sub DisableCode(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal instrumentId As Long, ByVal code As String, ByVal user As Long)
        Exec(connection, tx,
             "UPDATE dbo.TblLabDeviceCodeMap SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE())" &
             " WHERE InstrumentID=@instrument AND DeviceCode=@code AND Del=0 AND IDNumber<>(SELECT MIN(IDNumber) FROM dbo.TblLabDeviceCodeMap WHERE InstrumentID=@instrument AND DeviceCode=@code AND Del=0);" &
             " UPDATE dbo.TblLabDeviceCodeMap SET TemplateFieldID=NULL,IsActive=0,EditUser=@user," &
             "EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE())" &
             " WHERE InstrumentID=@instrument AND DeviceCode=@code AND Del=0",
             P("@user", SqlDbType.BigInt, user, 0), P("@instrument", SqlDbType.BigInt, instrumentId, 0), P("@code", SqlDbType.NVarChar, code, 100))
    End Sub

    ''' <summary>يكتب سطر الكود للحقل المطلوب: تُحذف سطور الكود المربوطة بحقل
    ''' آخر من القالب نفسه أو بحقل لم يعد مستعملًا، ويُحرَّر الحقل من الأكواد
    ''' الأخرى، ثم يُحدَّث سطر الكود على الحقل، أو سطره غير المربوط، أو يُضاف
    ''' سطر جديد.</summary>
    Private Shared Sub UpsertAutoMap(ByVal connection As SqlConnection, ByVal tx As SqlTransaction, ByVal instrumentId As Long, ByVal templateId As Long, ByVal line As LabAutoMapLine, ByVal user As Long)
        ' A factory rather than one array, because a SqlParameter can belong to only one command's
        ' collection. Each Exec call below gets fresh parameter objects.
        Dim values As New Func(Of SqlParameter())(Function() New SqlParameter() {
            P("@user", SqlDbType.BigInt, user, 0), P("@instrument", SqlDbType.BigInt, instrumentId, 0),
            P("@code", SqlDbType.NVarChar, line.DeviceCode, 100), P("@field", SqlDbType.BigInt, line.TemplateFieldID, 0),
            P("@template", SqlDbType.BigInt, templateId, 0), P("@factor", SqlDbType.Decimal, line.UnitFactor, 0),
            P("@unit", SqlDbType.NVarChar, OptionalText(line.DeviceUnit, 50), 50), P("@name", SqlDbType.NVarChar, OptionalText(line.DeviceName, 200), 200)})
        ' Step one removes this code's rows that point at a different field of the same template,
        ' or at a field that is deleted or no longer service-mapped. Rows that feed fields of
        ' other live templates survive, so one code can still feed several templates.
        Exec(connection, tx,
             "UPDATE c SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE())" &
             " FROM dbo.TblLabDeviceCodeMap c LEFT JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=c.TemplateFieldID" &
             " WHERE c.InstrumentID=@instrument AND c.DeviceCode=@code AND c.Del=0 AND c.TemplateFieldID IS NOT NULL AND c.TemplateFieldID<>@field" &
             " AND (f.TemplateID=@template OR ISNULL(f.Del,0)<>0 OR NOT EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap m WHERE m.TemplateID=f.TemplateID AND m.Del=0))",
             values())
        ' Step two takes the target field away from other codes. A code whose only row is this one
        ' is just unmapped, so it stays known. The second statement then deletes the remaining
        ' rows of codes that have other rows. The first statement has already cleared their field,
        ' so sole rows no longer match it.
        Exec(connection, tx,
             "UPDATE c SET TemplateFieldID=NULL,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE())" &
             " FROM dbo.TblLabDeviceCodeMap c WHERE c.InstrumentID=@instrument AND c.TemplateFieldID=@field AND c.DeviceCode<>@code AND c.Del=0" &
             " AND NOT EXISTS(SELECT 1 FROM dbo.TblLabDeviceCodeMap o WHERE o.InstrumentID=c.InstrumentID AND o.DeviceCode=c.DeviceCode AND o.Del=0 AND o.IDNumber<>c.IDNumber);" &
             " UPDATE c SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE())" &
             " FROM dbo.TblLabDeviceCodeMap c WHERE c.InstrumentID=@instrument AND c.TemplateFieldID=@field AND c.DeviceCode<>@code AND c.Del=0",
             values())
        ' Step three writes the mapping, trying three things in turn. First the existing row for
        ' this field is refreshed. If there is none, one unmapped row of the code is claimed, with
        ' its DecimalPlaces reset to NULL. If there is none either, a new row is inserted. The
        ' AndAlso short-circuit stops at the first step that changes a row.
        If Exec(connection, tx, "UPDATE dbo.TblLabDeviceCodeMap SET UnitFactor=@factor,IsActive=1,DeviceUnit=@unit,EditUser=@user," &
                "EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE InstrumentID=@instrument AND DeviceCode=@code AND TemplateFieldID=@field AND Del=0", values()) <= 0 AndAlso
           Exec(connection, tx, "UPDATE TOP(1) dbo.TblLabDeviceCodeMap SET TemplateFieldID=@field,UnitFactor=@factor,DecimalPlaces=NULL,IsActive=1,DeviceUnit=@unit,EditUser=@user," &
                "EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE InstrumentID=@instrument AND DeviceCode=@code AND TemplateFieldID IS NULL AND Del=0", values()) <= 0 Then
            Exec(connection, tx, "INSERT dbo.TblLabDeviceCodeMap(InstrumentID,DeviceCode,DeviceName,TemplateFieldID,DeviceUnit,UnitFactor,DecimalPlaces,IsActive,SaveUser,SaveDate,SaveTime,Del)" &
                 " VALUES(@instrument,@code,@name,@field,@unit,@factor,NULL,1,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", values())
        End If
    End Sub

    ' ===================== الربط التلقائي للكيمياء والمناعة =====================

    ''' <summary>خطة الربط التلقائي لأجهزة الكيمياء والمناعة: تُبنى من أسماء
    ''' التحاليل في خدمات القسم لا من طراز الجهاز. الحقل الرقمي الواحد يُربط،
    ''' والقالب النصي يُضاف له حقل رقمي، والقوالب المستبعدة والمشتركة تُربط
    ''' يدويًا، والأكواد التي ليست نتائج تُعطَّل.</summary>
    Public Shared Function PlanChemistryAutoMap(ByVal cs As String, ByVal user As Long,
                                                ByVal instrumentId As Long) As LabChemistryMapPlan
        ' Read-only plan. The instrument's family picks the catalog inside PlanChemistryCore, and
        ' Nothing is passed as the transaction.
        If instrumentId <= 0 Then Throw New ArgumentException("اختر الجهاز.")
        Using connection = OpenReady(cs)
            Dim instrumentRow As DataRow = ReadInstrumentRow(connection, instrumentId)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user,
                Convert.ToInt64(instrumentRow("EiadaNo"), Globalization.CultureInfo.InvariantCulture), "Read", 0, 0, False)
            Return PlanChemistryCore(connection, Nothing, instrumentRow)
        End Using
    End Function

    Public Shared Function ApplyChemistryAutoMap(ByVal cs As String, ByVal user As Long,
                                                 ByVal instrumentId As Long) As LabChemistryMapPlan
        DemandAdmin(user)
        Return ApplyChemistryAutoMapCore(cs, user, instrumentId)
    End Function

    Private Shared Function ApplyChemistryAutoMapCore(ByVal cs As String, ByVal user As Long,
                                                      ByVal instrumentId As Long) As LabChemistryMapPlan
        ' The write and the reprocessing are split so that reprocessing runs after the transaction
        ' has committed and its connection is closed. Only lines whose IsWrite is set are
        ' reprocessed.
        Dim plan As LabChemistryMapPlan = ApplyChemistryAutoMapWrite(cs, user, instrumentId)
        ' إعادة معالجة النتائج المنتظرة للأكواد المكتوبة، خارج عملية الكتابة
        LabDeviceIngestService.ReprocessForCodes(cs, user, instrumentId,
            plan.Lines.Where(Function(line) line.IsWrite).Select(Function(line) line.DeviceCode))
        Return plan
    End Function

    Private Shared Function ApplyChemistryAutoMapWrite(ByVal cs As String, ByVal user As Long,
                                                       ByVal instrumentId As Long) As LabChemistryMapPlan
        If instrumentId <= 0 Then Throw New ArgumentException("اختر الجهاز.")
        Using connection = OpenReady(cs)
            Dim instrumentRow As DataRow = ReadInstrumentRow(connection, instrumentId)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user,
                Convert.ToInt64(instrumentRow("EiadaNo"), Globalization.CultureInfo.InvariantCulture), "Read", 0, 0, False)
            Using tx = connection.BeginTransaction()
                Try
                    ' The plan is computed inside the same transaction that applies it, so the
                    ' writes follow exactly the rows that were read.
                    Dim plan As LabChemistryMapPlan = PlanChemistryCore(connection, tx, instrumentRow)
                    ' Each code is disabled once, even if several of its lines say Disable.
                    For Each stale In plan.Lines.Where(Function(line) line.Action = "Disable").Select(Function(line) line.DeviceCode).Distinct(StringComparer.OrdinalIgnoreCase)
                        DisableCode(connection, tx, instrumentId, stale, user)
                    Next
                    For Each line In plan.Lines
                        Select Case line.Action
                            Case "Map"
                                UpsertChemistryMap(connection, tx, instrumentId, line, line.TemplateFieldID, user)
                            Case "AddUnit"
                                LabTemplateSettingsService.AddUnitOptionInTransaction(connection, tx, line.TemplateFieldID, line.TargetUnit, user)
                                UpsertChemistryMap(connection, tx, instrumentId, line, line.TemplateFieldID, user)
                            Case "Create"
                                ' A target unit of "1" marks a value without a unit, so the new
                                ' field gets an empty unit.
                                Dim unitValue As String = If(line.TargetUnit = "1", "", line.TargetUnit)
                                Dim fieldId As Long = LabTemplateSettingsService.AppendFieldInTransaction(
                                    connection, tx, line.TemplateID, line.AnalyteKey, line.AnalyteLabel, "Numeric", unitValue, unitValue, Nothing, Nothing, user)
                                ' The new field id is stored on the line so that the returned plan
                                ' shows where the code was mapped.
                                line.TemplateFieldID = fieldId
                                UpsertChemistryMap(connection, tx, instrumentId, line, fieldId, user)
                        End Select
                    Next
                    tx.Commit()
                    Return plan
                Catch
                    Try
                        tx.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Same as Table, but enlisted in the given transaction. With Nothing it behaves like Table,
    ''' which lets PlanChemistryCore serve both the read-only and the writing path.
    ''' </summary>
    Private Shared Function TableTx(ByVal connection As SqlConnection, ByVal tx As SqlTransaction,
                                    ByVal sql As String, ParamArray parameters() As SqlParameter) As DataTable
        Using command As New SqlCommand(sql, connection, tx)
            command.CommandTimeout = 30
            command.Parameters.AddRange(parameters)
            Return MedicalServiceExecutionService.Table(command)
        End Using
    End Function

    Private Shared Function PlanChemistryCore(ByVal connection As SqlConnection, ByVal tx As SqlTransaction,
                                              ByVal instrument As DataRow) As LabChemistryMapPlan
        ' The plan starts from the code rows already stored for the instrument. A code the device
        ' has sent but that has no map row does not appear at all.
        Dim instrumentId As Long = Convert.ToInt64(instrument("IDNumber"), Globalization.CultureInfo.InvariantCulture)
        Dim clinic As Long = Convert.ToInt64(instrument("EiadaNo"), Globalization.CultureInfo.InvariantCulture)
        ' A family without an analyte catalog gets Nothing here and is refused with an
        ' explanation, instead of getting an empty plan.
        Dim catalog As LabAnalyteResolver = LabAnalyteResolver.ForFamily(LabAnalyzerFamily.OfRow(instrument))
        If catalog Is Nothing Then
            Throw New InvalidOperationException("الربط التلقائي بأسماء التحاليل متاح لأجهزة Mindray BS (كيمياء) وCL (مناعة)؛ اكتب الطراز أو اختر العائلة في بيانات الجهاز.")
        End If
        Dim plan As New LabChemistryMapPlan() With {.InstrumentID = instrumentId}

        ' أهداف خدمات القسم: كل قالب فيه تحليل معروف مع حقله المناسب
        Dim targets As List(Of ChemistryTarget) = ReadChemistryTargets(connection, tx, clinic, catalog)
        ' Live rows only, ordered by code then id, which decides which row counts as first in the
        ' dictionaries below.
        Dim existingMaps As DataTable = TableTx(connection, tx,
            "SELECT c.IDNumber,c.DeviceCode,ISNULL(c.DeviceName,N'') DeviceName,ISNULL(c.DeviceUnit,N'') DeviceUnit," &
            "ISNULL(c.TemplateFieldID,0) TemplateFieldID,c.IsActive,ISNULL(c.UnitFactor,1) UnitFactor,c.DecimalPlaces" &
            " FROM dbo.TblLabDeviceCodeMap c WHERE c.InstrumentID=@instrument AND c.Del=0" &
            " ORDER BY c.DeviceCode,c.IDNumber", P("@instrument", SqlDbType.BigInt, instrumentId, 0))
        ' آخر وحدة واسم أرسلهما الجهاز لكل كود
        Dim latestResults As DataTable = TableTx(connection, tx,
            "SELECT r.DeviceCode,ISNULL(r.RawUnit,N'') RawUnit,ISNULL(r.DeviceName,N'') DeviceName" &
            " FROM dbo.TblLabDeviceResult r WHERE r.IDNumber IN (SELECT MAX(x.IDNumber) FROM dbo.TblLabDeviceResult x" &
            " WHERE x.InstrumentID=@instrument GROUP BY x.DeviceCode)", P("@instrument", SqlDbType.BigInt, instrumentId, 0))
        ' Filled from the newest result per code. The device's latest unit is preferred over the
        ' stored map unit, and its latest name is used when the stored rows have none.
        Dim liveUnits As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim codeNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each result As DataRow In latestResults.Rows
            liveUnits(Convert.ToString(result("DeviceCode"), Globalization.CultureInfo.InvariantCulture)) =
                Convert.ToString(result("RawUnit"), Globalization.CultureInfo.InvariantCulture)
            codeNames(Convert.ToString(result("DeviceCode"), Globalization.CultureInfo.InvariantCulture)) =
                Convert.ToString(result("DeviceName"), Globalization.CultureInfo.CurrentCulture)
        Next
        ' For each field, the first active code mapped to it in code-then-id order. A later code
        ' that finds the field taken by another code is marked Ambiguous.
        Dim mappedCodes As New Dictionary(Of Long, String)()
        For Each existing As DataRow In existingMaps.Rows
            Dim fieldId As Long = Convert.ToInt64(existing("TemplateFieldID"), Globalization.CultureInfo.InvariantCulture)
            If fieldId > 0 AndAlso Convert.ToBoolean(existing("IsActive"), Globalization.CultureInfo.InvariantCulture) AndAlso Not mappedCodes.ContainsKey(fieldId) Then
                mappedCodes(fieldId) = Convert.ToString(existing("DeviceCode"), Globalization.CultureInfo.InvariantCulture)
            End If
        Next

        ' وحدات المراجع لكل حقل هدف
        Dim referenceUnits As Dictionary(Of Long, List(Of String)) = ReadReferenceUnits(connection, tx,
                targets.Where(Function(t) t.FieldID > 0).Select(Function(t) t.FieldID).Distinct().ToList())
        ' As in the BC flow, codes are grouped case-insensitively, giving one decision per code.
        For Each codeGroup In existingMaps.AsEnumerable().GroupBy(Function(row) Convert.ToString(row("DeviceCode"), Globalization.CultureInfo.InvariantCulture), StringComparer.OrdinalIgnoreCase)
            Dim rows As List(Of DataRow) = codeGroup.ToList()
            Dim code As String = codeGroup.Key
            ' الاسم من سطور الكود أوّلًا، ثم من آخر نتيجة
            Dim name As String = If(rows.Select(Function(row) Convert.ToString(row("DeviceName"), Globalization.CultureInfo.CurrentCulture)).FirstOrDefault(Function(text) text.Length > 0), "")
            ' The stored rows' name is used first. The latest result's name only fills in when
            ' every row's name is blank.
            Dim storedName As String = Nothing
            If name.Length = 0 AndAlso codeNames.TryGetValue(code, storedName) Then name = storedName
            Dim unit As String = Nothing
            ' A missing or empty live unit falls back to the first non-empty stored DeviceUnit,
            ' and then to "".
            If Not liveUnits.TryGetValue(code, unit) OrElse unit.Length = 0 Then
                unit = If(rows.Select(Function(row) Convert.ToString(row("DeviceUnit"), Globalization.CultureInfo.InvariantCulture)).FirstOrDefault(Function(text) text.Length > 0), "")
            End If
            Dim active As Boolean = rows.Any(Function(row) Convert.ToBoolean(row("IsActive"), Globalization.CultureInfo.InvariantCulture))
            Dim hadFieldMap As Boolean = rows.Any(Function(row) Convert.ToInt64(row("TemplateFieldID"), Globalization.CultureInfo.InvariantCulture) > 0)
            Dim line As LabChemistryMapLine = New LabChemistryMapLine() With {.DeviceCode = code, .DeviceName = name, .DeviceUnit = unit}

            ' Non-result codes are recognized by device name here, unlike the BC flow, which
            ' checks the code. They are disabled only if still active or mapped.
            If catalog.IsNonResultName.Invoke(name) Then
                If active OrElse hadFieldMap Then
                    plan.Lines.Add(line.WithAction("Disable", "مؤشر للعينة أو قيمة مساعدة من الجهاز وليس نتيجة."))
                End If
                Continue For
            End If

            ' An unresolved name gives Keep while active and nothing while inactive, so the
            ' reviewer only sees codes that are still in use.
            Dim analyte As LabChemistryAnalyte = catalog.Resolve.Invoke(name)
            If analyte Is Nothing Then
                If active Then
                    plan.Lines.Add(line.WithAction("Keep", "اسم التحليل غير معروف في كتالوج " & catalog.Title & "؛ اربطه يدويًا إن لزم."))
                End If
                Continue For
            End If
            line.AnalyteKey = analyte.Key
            line.AnalyteLabel = analyte.Label
            If Not active Then
                plan.Lines.Add(line.WithAction("Keep", "الكود معطّل من المختبر؛ لا يُعاد تفعيله تلقائيًا."))
                Continue For
            End If

            ' Nothing means the catalog does not accept this unit for the analyte. "" means the
            ' analyte accepts a value without a unit.
            Dim allowedUnit As String = LabChemistryCatalog.AllowedUnit(analyte, unit)
            If allowedUnit Is Nothing Then
                plan.Lines.Add(line.WithAction("Ambiguous", "وحدة الجهاز «" & If(unit.Length = 0, "بلا وحدة", unit) & "» غير متوقعة لـ " & analyte.Label & "؛ اربطه يدويًا."))
                Continue For
            End If
            ' Decimal places come from the catalog for this analyte and unit. They are compared
            ' with stored rows to detect AlreadyMapped and are written by UpsertChemistryMap.
            Dim decimals As Integer? = LabChemistryCatalog.DecimalsFor(analyte, unit)

            ' All service targets for the analyte are collected, so one code can produce several
            ' lines, one per template that asks for it.
            Dim assigned As List(Of ChemistryTarget) = targets.Where(Function(t) t.Analyte IsNot Nothing AndAlso t.Analyte.Key = analyte.Key).ToList()
            If assigned.Count = 0 Then
                plan.Lines.Add(line.WithAction("NoService", "لا تحليل «" & analyte.Label & "» في خدمات القسم؛ أضف الخدمة أو عطّل الكود."))
                Continue For
            End If

            For Each target As ChemistryTarget In assigned
                ' Each target gets its own copy of the line, carrying the template, services,
                ' field and decimals, so that later changes to one copy do not leak into another.
                Dim candidate As LabChemistryMapLine = line.CopyFor(target.TemplateID, target.TemplateTitle, target.Services, target.FieldID, target.FieldKey, target.FieldLabel, decimals)
                ' Manual and Shared targets are reported only. Apply writes no mapping for them.
                If target.Kind = "Manual" Then
                    candidate.Action = "Manual"
                    candidate.Note = "قالب لعينة أو قياس آخر (بول، سائل، OGTT...)؛ يُربط يدويًا عند الحاجة."
                ElseIf target.Kind = "Shared" Then
                    candidate.Action = "Ambiguous"
                    candidate.Note = "القالب مشترك بين خدمات تحاليل مختلفة (" & target.Services & ")؛ اربطه يدويًا."
                ElseIf target.Kind = "Create" Then
                    candidate.Action = "Create"
                    candidate.TargetUnit = If(allowedUnit.Length = 0, "1", allowedUnit)
                    candidate.ReferenceMissing = True
                    candidate.Note = "قالبه نصي فقط؛ يُضاف حقل رقمي «" & analyte.Label & "» بوحدة الجهاز."
                Else
                    ' سطور هذا الكود على حقل الهدف: ربط يدوي سابق بمعامل أو وحدة
                    ' أخرى لا تغيّره التهيئة التلقائية
                    Dim sameFields As List(Of DataRow) = rows.Where(Function(row) Convert.ToInt64(row("TemplateFieldID"), Globalization.CultureInfo.InvariantCulture) = target.FieldID).ToList()
                    Dim mappedCode As String = Nothing
                    ' Looks for one of the field's units, from its default unit or its configured
                    ' options, that matches what the device sends. Nothing means no match.
                    Dim suggestion As String = LabChemistryCatalog.MatchFieldUnit(target.UnitLabel, target.ConfigOptions, unit)
                    candidate.TargetUnit = If(suggestion, unit)
                    ' ReferenceMissing flags that no reference range exists for the unit the field
                    ' will show. A range without a unit counts only for the field's default unit.
                    candidate.ReferenceMissing = Not HasReferenceFor(referenceUnits, target.FieldID, target.UnitLabel, candidate.TargetUnit)
                    ' A field already fed by a different active code of this instrument is never
                    ' taken over automatically.
                    If mappedCodes.TryGetValue(target.FieldID, mappedCode) AndAlso Not String.Equals(mappedCode, code, StringComparison.OrdinalIgnoreCase) Then
                        ' الحقل مربوط بكود آخر من الجهاز نفسه
                        candidate.Action = "Ambiguous"
                        candidate.Note = "الحقل مربوط بالكود " & mappedCode & " من الجهاز نفسه؛ راجع الربط يدويًا."
                    ElseIf sameFields.Any(Function(row) Decimal.Compare(Convert.ToDecimal(row("UnitFactor"), Globalization.CultureInfo.InvariantCulture), 1D) <> 0 OrElse
                                          (Convert.ToString(row("DeviceUnit"), Globalization.CultureInfo.InvariantCulture).Length > 0 AndAlso Not LabAnalyzerCatalog.SameUnit(Convert.ToString(row("DeviceUnit"), Globalization.CultureInfo.InvariantCulture), unit))) Then
                        ' Earlier manual work is left alone. That means a row on this field with a
                        ' factor other than 1, or with a stored unit that differs from the device
                        ' unit.
                        candidate.Action = "Ambiguous"
                        candidate.Note = "ربط يدوي سابق بمعامل أو وحدة مختلفة؛ لا يُغيَّر تلقائيًا."
                    ElseIf suggestion Is Nothing AndAlso allowedUnit.Length = 0 Then
                        ' الجهاز يرسل بلا وحدة والحقل بوحدة؛ لا نثبّت «بلا وحدة» على
                        ' الحقل صامتًا
                        candidate.Action = "Ambiguous"
                        candidate.Note = "الجهاز يرسل القيمة بلا وحدة وحقل سيلا بوحدة «" & target.UnitLabel & "»؛ اربطه يدويًا."
                    ElseIf suggestion Is Nothing Then
                        ' حقل قائم بوحدة مختلفة: تُضاف وحدة الجهاز إلى وحداته
                        candidate.Action = "AddUnit"
                        candidate.TargetUnit = allowedUnit
                        candidate.ReferenceMissing = Not HasReferenceFor(referenceUnits, target.FieldID, target.UnitLabel, allowedUnit)
                        candidate.Note = "تُضاف «" & allowedUnit & "» إلى وحدات الحقل (الوحدة الافتراضية لا تتغير)."
                    ElseIf sameFields.Any(Function(row) Convert.ToBoolean(row("IsActive"), Globalization.CultureInfo.InvariantCulture) AndAlso
                                          Nullable.Equals(If(row.IsNull("DecimalPlaces"), CType(Nothing, Integer?), Convert.ToInt32(row("DecimalPlaces"), Globalization.CultureInfo.InvariantCulture)), decimals)) Then
                        ' Nothing to write when an active row already points at the field with the
                        ' same decimals. A NULL stored value equals a null catalog value here.
                        candidate.Action = "AlreadyMapped"
                    Else
                        ' The remaining case maps with factor 1 through UpsertChemistryMap.
                        candidate.Action = "Map"
                    End If
                End If
                plan.Lines.Add(candidate)
            Next
        Next

        ' أكثر من كود للهدف نفسه: قرار يدوي
        For Each ambiguousGroup In plan.Lines.Where(Function(line) line.IsWrite OrElse line.Action = "AlreadyMapped").GroupBy(Function(line) If(line.Action = "Create", -line.TemplateID, line.TemplateFieldID)).Where(Function(g) g.Select(Function(line) line.DeviceCode).Distinct(StringComparer.OrdinalIgnoreCase).Count() > 1)
            ' Lines are grouped by target, using the negated template id for Create lines (which
            ' have no field yet) so that they cannot collide with positive field ids. Example: a
            ' Create on template 7 has key -7, while a Map on field 7 has key 7. Only distinct
            ' codes count, so one code with two lines on one target is not ambiguous.
            Dim codes As String = String.Join("، ", ambiguousGroup.Select(Function(line) line.DeviceCode).Distinct(StringComparer.OrdinalIgnoreCase))
            For Each candidate As LabChemistryMapLine In ambiguousGroup
                candidate.Action = "Ambiguous"
                candidate.Note = "أكثر من كود للهدف نفسه: " & codes & "؛ اربط يدويًا."
            Next
        Next
        Return plan
    End Function

    Private Shared Function ReadChemistryTargets(ByVal connection As SqlConnection, ByVal tx As SqlTransaction,
                                                 ByVal clinic As Long, ByVal catalog As LabAnalyteResolver) As List(Of ChemistryTarget)
        ' One row per live template and clinic service pair. PackageKey is the first live Item
        ' mapping's SourceKey, or "", and the catalog uses it to identify the analyte a service
        ' packages.
        Dim serviceRows As DataTable = TableTx(connection, tx,
            "SELECT t.IDNumber TemplateID,ISNULL(t.TemplateTitle,t.TemplateName) TemplateTitle,i.ItemID,i.ItemName," &
            "ISNULL((SELECT TOP(1) k.SourceKey FROM dbo.TblHospitalTemplateMap k WHERE k.EntityType=N'Item' AND k.TargetID=i.ItemID AND ISNULL(k.Del,0)=0),N'') PackageKey" &
            " FROM dbo.TblLabResultTemplate t JOIN dbo.TblLabServiceTemplateMap m ON m.TemplateID=t.IDNumber AND m.Del=0" &
            " JOIN dbo.TblItem i ON i.ItemID=m.ItemID AND i.EiadaNo=@clinic AND ISNULL(i.Del,0)=0" &
            " WHERE ISNULL(t.Del,0)=0 AND t.IsActive=1 ORDER BY t.IDNumber,i.ItemName",
            P("@clinic", SqlDbType.BigInt, clinic, 0))
        ' Fields of every active template used by this clinic's services, in display order, so
        ' that the first numeric field is the one shown first.
        Dim fieldsTable As DataTable = TableTx(connection, tx,
            "SELECT f.IDNumber,f.TemplateID,f.FieldKey,f.FieldLabel,f.FieldKind,ISNULL(f.UnitLabel,N'') UnitLabel,ISNULL(f.ConfigOptions,N'') ConfigOptions" &
            " FROM dbo.TblLabResultTemplateField f JOIN dbo.TblLabResultTemplate t ON t.IDNumber=f.TemplateID" &
            " WHERE ISNULL(f.Del,0)=0 AND ISNULL(t.Del,0)=0 AND t.IsActive=1" &
            " AND EXISTS(SELECT 1 FROM dbo.TblLabServiceTemplateMap m JOIN dbo.TblItem i ON i.ItemID=m.ItemID" &
            " WHERE m.TemplateID=t.IDNumber AND m.Del=0 AND i.EiadaNo=@clinic AND ISNULL(i.Del,0)=0)" &
            " ORDER BY f.TemplateID,f.DisplayOrder,f.IDNumber", P("@clinic", SqlDbType.BigInt, clinic, 0))

        Dim targets As New List(Of ChemistryTarget)()
        ' Each template is decided on its own, from its services, its title and its numeric
        ' fields.
        For Each templateGroup In serviceRows.AsEnumerable().GroupBy(Function(row) Convert.ToInt64(row("TemplateID"), Globalization.CultureInfo.InvariantCulture))
            Dim title As String = Convert.ToString(templateGroup.First()("TemplateTitle"), Globalization.CultureInfo.CurrentCulture)
            Dim services As List(Of String) = templateGroup.Select(Function(row) Convert.ToString(row("ItemName"), Globalization.CultureInfo.CurrentCulture)).Distinct().ToList()
            Dim servicesText As String = String.Join("، ", services)
            ' قالب مستبعد بعنوانه أو بإحدى خدماته يُربط يدويًا
            Dim excludedTemplate As Boolean = catalog.IsExcludedName.Invoke(title) OrElse services.Any(Function(item) catalog.IsExcludedName.Invoke(item))
            ' تحليل الحزمة من مفتاح الخدمة في الكتالوج
            Dim packageAnalyte As LabChemistryAnalyte = templateGroup.Select(Function(row) catalog.ResolvePackage.Invoke(Convert.ToString(row("PackageKey"), Globalization.CultureInfo.InvariantCulture))).FirstOrDefault(Function(found) found IsNot Nothing)
            ' LabelText and other non-numeric kinds stay in fieldsOfTemplate, so the Qualitative
            ' check below can see them.
            Dim fieldsOfTemplate As List(Of DataRow) = fieldsTable.AsEnumerable().Where(Function(row) Convert.ToInt64(row("TemplateID"), Globalization.CultureInfo.InvariantCulture) = templateGroup.Key).ToList()
            Dim numericFields As List(Of DataRow) = fieldsOfTemplate.Where(Function(row) String.Equals(Convert.ToString(row("FieldKind"), Globalization.CultureInfo.InvariantCulture), "Numeric", StringComparison.Ordinal)).ToList()
            ' تحليل من عنوان القالب، وإلا من أسماء خدماته
            Dim titleAnalyte As LabChemistryAnalyte = catalog.ResolveTitle.Invoke(title)
            ' The title is tried first, then each service name in order, and the first match wins.
            If titleAnalyte Is Nothing Then
                titleAnalyte = services.Select(Function(serviceName) catalog.ResolveTitle.Invoke(serviceName)).FirstOrDefault(Function(found) found IsNot Nothing)
            End If

            ' Distinct analytes behind the template's services, one per analyte key. Each service
            ' uses its package key first and its name second.
            Dim templateAnalytes As List(Of LabChemistryAnalyte) = templateGroup.Select(Function(row) If(catalog.ResolvePackage.Invoke(Convert.ToString(row("PackageKey"), Globalization.CultureInfo.InvariantCulture)), catalog.ResolveTitle.Invoke(Convert.ToString(row("ItemName"), Globalization.CultureInfo.CurrentCulture)))).Where(Function(found) found IsNot Nothing) _
                .GroupBy(Function(found) found.Key).Select(Function(found) found.First()).ToList()

            ' Several analytes sharing at most one numeric field cannot be told apart, so each
            ' analyte gets a Shared target. An excluded template skips this branch and is handled
            ' by the field-count branches below.
            If templateAnalytes.Count > 1 AndAlso numericFields.Count <= 1 AndAlso Not excludedTemplate Then
                ' خدمات القالب لأكثر من تحليل وفيه حقل رقمي واحد أو لا شيء:
                ' قالب مشترك يُربط يدويًا
                For Each templateAnalyte In templateAnalytes
                    If numericFields.Count = 1 Then
                        targets.Add(TargetOf(templateGroup.Key, title, servicesText, numericFields(0), templateAnalyte, "Shared"))
                    Else
                        targets.Add(New ChemistryTarget() With {.TemplateID = templateGroup.Key, .TemplateTitle = title, .Services = servicesText, .Kind = "Shared", .Analyte = templateAnalyte})
                    End If
                Next
            ElseIf numericFields.Count = 0 Then
                ' A template with no numeric field gets a Create target only if its analyte allows
                ' field creation and the template is not excluded. The package analyte is
                ' preferred over the title analyte.
                Dim createAnalyte As LabChemistryAnalyte = If(packageAnalyte, titleAnalyte)
                If createAnalyte IsNot Nothing AndAlso createAnalyte.AllowCreateField AndAlso Not excludedTemplate Then
                    ' قالب فيه نتيجة نوعية لا يُضاف له حقل رقمي إلا إن سمح الكتالوج
                    If Not catalog.CreateBesideQualitative AndAlso fieldsOfTemplate.Any(Function(row) String.Equals(Convert.ToString(row("FieldKind"), Globalization.CultureInfo.InvariantCulture), "Qualitative", StringComparison.Ordinal)) Then Continue For
                    ' Reached only when the catalog allows creating a field beside a qualitative
                    ' one, or when the template has no qualitative field.
                    targets.Add(New ChemistryTarget() With {.TemplateID = templateGroup.Key, .TemplateTitle = title, .Services = servicesText, .Kind = "Create", .Analyte = createAnalyte})
                End If
            ElseIf numericFields.Count = 1 Then
                Dim onlyField As DataRow = numericFields(0)
                Dim numericAnalyte As LabChemistryAnalyte = If(packageAnalyte, If(titleAnalyte, catalog.ResolveTitle.Invoke(Convert.ToString(onlyField("FieldLabel"), Globalization.CultureInfo.CurrentCulture))))
                ' When the catalog requires matching units, a single field whose unit does not fit
                ' the analyte becomes Manual instead of Map.
                Dim unitConflict As Boolean = numericAnalyte IsNot Nothing AndAlso catalog.RequireAnalyteUnit AndAlso Not LabAnalyteResolver.FieldUnitFits(numericAnalyte, Convert.ToString(onlyField("UnitLabel"), Globalization.CultureInfo.InvariantCulture))
                If numericAnalyte IsNot Nothing Then _
                    targets.Add(TargetOf(templateGroup.Key, title, servicesText, onlyField, numericAnalyte, If(excludedTemplate OrElse unitConflict, "Manual", "Map")))
            Else
                ' A panel template is resolved field by field, by field key first and then by
                ' label. Fields whose unit does not fit a unit-strict catalog are skipped
                ' entirely, not marked Manual.
                For Each field As DataRow In numericFields
                    Dim fieldAnalyte As LabChemistryAnalyte = catalog.ResolvePanelField.Invoke(Convert.ToString(field("FieldKey"), Globalization.CultureInfo.InvariantCulture))
                    If fieldAnalyte Is Nothing Then fieldAnalyte = catalog.ResolveTitle.Invoke(Convert.ToString(field("FieldLabel"), Globalization.CultureInfo.CurrentCulture))
                    If fieldAnalyte Is Nothing OrElse Not catalog.RequireAnalyteUnit OrElse LabAnalyteResolver.FieldUnitFits(fieldAnalyte, Convert.ToString(field("UnitLabel"), Globalization.CultureInfo.InvariantCulture)) Then
                        If fieldAnalyte IsNot Nothing Then targets.Add(TargetOf(templateGroup.Key, title, servicesText, field, fieldAnalyte, If(excludedTemplate, "Manual", "Map")))
                    End If
                Next
            End If
        Next
        Return targets
    End Function

    ''' <summary>
    ''' Copies the field's id, key, label, unit and options into the target, so that later steps do
    ''' not need the DataRow.
    ''' </summary>
    Private Shared Function TargetOf(ByVal templateId As Long, ByVal title As String, ByVal services As String, ByVal field As DataRow, ByVal analyte As LabChemistryAnalyte, ByVal kind As String) As ChemistryTarget
        Return New ChemistryTarget() With {
            .TemplateID = templateId, .TemplateTitle = title, .Services = services, .Kind = kind, .Analyte = analyte,
            .FieldID = Convert.ToInt64(field("IDNumber"), Globalization.CultureInfo.InvariantCulture),
            .FieldKey = Convert.ToString(field("FieldKey"), Globalization.CultureInfo.InvariantCulture),
            .FieldLabel = Convert.ToString(field("FieldLabel"), Globalization.CultureInfo.CurrentCulture),
            .UnitLabel = Convert.ToString(field("UnitLabel"), Globalization.CultureInfo.InvariantCulture),
            .ConfigOptions = Convert.ToString(field("ConfigOptions"), Globalization.CultureInfo.InvariantCulture)}
    End Function

    Private Shared Function ReadReferenceUnits(ByVal connection As SqlConnection, ByVal tx As SqlTransaction,
                                               ByVal fieldIds As List(Of Long)) As Dictionary(Of Long, List(Of String))
        ' حد SQL Server للمعاملات (2100): الحقول تُقرأ بصفحات من 200
        Dim result As New Dictionary(Of Long, List(Of String))()
        ' SQL Server accepts at most 2100 parameters per request, so the ids are sent in pages of
        ' 200. Example: 450 ids give (450+199)\200 = 3 pages of 200, 200 and 50.
        For Each page As List(Of Long) In Enumerable.Range(0, (fieldIds.Count + 199) \ 200).
                Select(Function(index) fieldIds.Skip(index * 200).Take(200).ToList())
            If page.Count = 0 Then Continue For
            Dim parameters As New List(Of SqlParameter)()
            Dim names As New List(Of String)()
            For offset As Integer = 0 To page.Count - 1
                ' Parameter names restart at @f0 on each page, because each page is a separate
                ' command.
                names.Add("@f" & offset.ToString(Globalization.CultureInfo.InvariantCulture))
                parameters.Add(P(names(offset), SqlDbType.BigInt, page(offset), 0))
            Next
            Dim refs As DataTable = TableTx(connection, tx,
                "SELECT TemplateFieldID,ISNULL(UnitLabel,N'') UnitLabel FROM dbo.TblLabReferenceRange WHERE ISNULL(Del,0)=0 AND TemplateFieldID IN (" & String.Join(",", names) & ")",
                parameters.ToArray())
            For Each refRow As DataRow In refs.Rows
                Dim fieldKey As Long = Convert.ToInt64(refRow("TemplateFieldID"), Globalization.CultureInfo.InvariantCulture)
                Dim unitList As List(Of String) = Nothing
                If Not result.TryGetValue(fieldKey, unitList) Then
                    unitList = New List(Of String)()
                    result(fieldKey) = unitList
                End If
                ' A range without a unit adds "", which HasReferenceFor treats as the field's
                ' default unit. A field with no ranges has no dictionary entry.
                unitList.Add(Convert.ToString(refRow("UnitLabel"), Globalization.CultureInfo.InvariantCulture))
            Next
        Next
        Return result
    End Function

    ' مرجع بلا وحدة يُحسَب للوحدة الافتراضية
    Private Shared Function HasReferenceFor(ByVal referenceUnits As Dictionary(Of Long, List(Of String)),
                                            ByVal fieldId As Long, ByVal defaultUnit As String, ByVal unit As String) As Boolean
        Dim units As List(Of String) = Nothing
        If Not referenceUnits.TryGetValue(fieldId, units) Then Return False
        ' Units are compared trimmed, ordinal and case-sensitive. Example: default "mg/dL" and
        ' unit "mg/dL" with ranges [""] gives true. Unit "mmol/L" with ranges [""] gives false.
        ' Ranges ["mmol/L"] with unit "mmol/L" gives true.
        Dim sameDefault As Boolean = String.Equals(If(defaultUnit, "").Trim(), If(unit, "").Trim(), StringComparison.Ordinal)
        Return units.Any(Function(candidate) If(candidate.Length <> 0, String.Equals(candidate, If(unit, "").Trim(), StringComparison.Ordinal), sameDefault))
    End Function

    ''' <summary>
    ''' Same three-step fallback as UpsertAutoMap, but always with factor 1 and the catalog's
    ''' decimals. It does not free the field from other codes, because the plan already marks those
    ''' cases Ambiguous.
    ''' </summary>
    Private Shared Sub UpsertChemistryMap(ByVal connection As SqlConnection, ByVal tx As SqlTransaction,
                                          ByVal instrumentId As Long, ByVal line As LabChemistryMapLine, ByVal fieldId As Long, ByVal user As Long)
        Dim values As New Func(Of SqlParameter())(Function() New SqlParameter() {
            P("@user", SqlDbType.BigInt, user, 0), P("@instrument", SqlDbType.BigInt, instrumentId, 0),
            P("@code", SqlDbType.NVarChar, line.DeviceCode, 100), P("@field", SqlDbType.BigInt, fieldId, 0),
            P("@unit", SqlDbType.NVarChar, OptionalText(line.DeviceUnit, 50), 50), P("@name", SqlDbType.NVarChar, OptionalText(line.DeviceName, 200), 200),
            P("@decimals", SqlDbType.Int, If(line.Decimals IsNot Nothing, CType(line.Decimals.Value, Object), DBNull.Value), 0)})
        ' Refreshing the existing row fills the unit and name only where they are empty. A unit or
        ' name typed by the lab is kept.
        If Exec(connection, tx, "UPDATE dbo.TblLabDeviceCodeMap SET UnitFactor=1,DecimalPlaces=@decimals,IsActive=1," &
                "DeviceUnit=CASE WHEN ISNULL(DeviceUnit,N'')=N'' THEN @unit ELSE DeviceUnit END," &
                "DeviceName=CASE WHEN ISNULL(DeviceName,N'')=N'' THEN @name ELSE DeviceName END," &
                "EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE())" &
                " WHERE InstrumentID=@instrument AND DeviceCode=@code AND TemplateFieldID=@field AND Del=0", values()) <= 0 AndAlso
           Exec(connection, tx, "UPDATE TOP(1) dbo.TblLabDeviceCodeMap SET TemplateFieldID=@field,UnitFactor=1,DecimalPlaces=@decimals,IsActive=1," &
                "DeviceUnit=CASE WHEN @unit IS NULL THEN DeviceUnit ELSE @unit END," &
                "DeviceName=CASE WHEN ISNULL(DeviceName,N'')=N'' THEN @name ELSE DeviceName END," &
                "EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE())" &
                " WHERE InstrumentID=@instrument AND DeviceCode=@code AND TemplateFieldID IS NULL AND Del=0", values()) <= 0 Then
            ' Inserted only when the code has no row on this field and no unmapped row to claim.
            Exec(connection, tx, "INSERT dbo.TblLabDeviceCodeMap(InstrumentID,DeviceCode,DeviceName,TemplateFieldID,DeviceUnit,UnitFactor,DecimalPlaces,IsActive,SaveUser,SaveDate,SaveTime,Del)" &
                 " VALUES(@instrument,@code,@name,@field,@unit,1,@decimals,1,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", values())
        End If
    End Sub

    ' ===================== قراءة الرسائل والنتائج =====================

    ''' <summary>آخر رسائل الجهاز للشاشة: الأحدث أوّلًا، بعدّاد نتائج كل
    ''' رسالة بحالاتها. يُفلتر بالفترة (البدء شامل والانتهاء حصريّ بتوقيت
    ''' UTC) وبحالة وكود العينة/رقم الرسالة.</summary>
    Public Shared Function ReadMessages(ByVal cs As String, ByVal user As Long, ByVal instrumentId As Long,
                                        ByVal status As String, ByVal search As String, ByVal top As Integer) As DataTable
        ' Convenience overload with no date range.
        Return ReadMessages(cs, user, instrumentId, status, search, Nothing, Nothing, top)
    End Function

    Public Shared Function ReadMessages(ByVal cs As String, ByVal user As Long, ByVal instrumentId As Long,
                                        ByVal status As String, ByVal search As String, ByVal fromUtc As Date?, ByVal toUtc As Date?, ByVal top As Integer) As DataTable
        If instrumentId <= 0 Then Throw New ArgumentException("اختر الجهاز.")
        ' The row count is clamped to 1 to 500. Example: top 0 gives 1, and top 1000 gives 500.
        ' The clamped integer is the only value placed into the SQL text, as TOP's literal.
        Dim rowLimit As Integer = Math.Max(1, Math.Min(500, top))
        Dim keyword As String = (If(search, "")).Trim()
        If keyword.Length > 50 Then keyword = keyword.Substring(0, 50)
        ' The search is cut to 50 characters and its LIKE wildcards are escaped with brackets, so
        ' "A_1" matches the literal text and not any character. The parameter size of 160 leaves
        ' room for the brackets and the surrounding %.
        Dim escapedKeyword As String = keyword.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]")
        Dim wanted As String = (If(status, "")).Trim()

        Dim conditions As New List(Of String)() From {"m.InstrumentID=@instrument"}
        Dim parameters As New List(Of SqlParameter)() From {P("@instrument", SqlDbType.BigInt, instrumentId, 0)}
        If fromUtc.HasValue Then
            conditions.Add("m.ReceivedAt>=@from")
            parameters.Add(P("@from", SqlDbType.DateTime2, fromUtc.Value, 0))
        End If
        If toUtc.HasValue Then
            conditions.Add("m.ReceivedAt<@to")
            parameters.Add(P("@to", SqlDbType.DateTime2, toUtc.Value, 0))
        End If
        ' Compared ignoring case. Any other non-empty status is matched exactly against the
        ' message's own Status.
        If String.Equals(wanted, "Unrequested", StringComparison.OrdinalIgnoreCase) Then
            ' فلتر «بلا طلب» يعني الرسائل التي فيها قيم بلا طلب، لا الرسائل
            ' التي حالتها Unrequested
            conditions.Add("EXISTS(SELECT 1 FROM dbo.TblLabDeviceResult u WHERE u.MessageID=m.IDNumber AND u.Status=N'Unrequested')")
        ElseIf wanted.Length > 0 Then
            conditions.Add("m.Status=@status")
            parameters.Add(P("@status", SqlDbType.NVarChar, wanted, 20))
        End If
        If keyword.Length > 0 Then
            ' The same pattern is matched as a substring of the sample id or the message control
            ' id.
            conditions.Add("(m.SampleID LIKE @pattern OR m.MessageControlID LIKE @pattern)")
            parameters.Add(P("@pattern", SqlDbType.NVarChar, "%" & escapedKeyword & "%", 160))
        End If

        Using connection = OpenReady(cs)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, InstrumentClinic(connection, instrumentId), "Read", 0, 0, False)
            ' The CTE picks the newest messages first, then OUTER APPLY counts each one's results
            ' by status. ISNULL turns the NULL sums of a message with no results into 0.
            ' ValueCount counts every result that is not Superseded.
            Return Table(
                connection,
                "WITH recent AS (SELECT TOP(" & rowLimit.ToString(Globalization.CultureInfo.InvariantCulture) & ") m.IDNumber,m.ReceivedAt,m.SampleID,m.MessageType,m.ProcessingID,m.Status,m.ErrorText,m.RemoteIp,m.MessageControlID" &
                " FROM dbo.TblLabDeviceMessage m WHERE " & String.Join(" AND ", conditions) & " ORDER BY m.ReceivedAt DESC,m.IDNumber DESC)" &
                " SELECT x.IDNumber,x.ReceivedAt,ISNULL(x.SampleID,N'') SampleID,ISNULL(x.MessageType,N'') MessageType,ISNULL(x.ProcessingID,N'') ProcessingID,x.Status,ISNULL(x.ErrorText,N'') ErrorText,ISNULL(x.RemoteIp,N'') RemoteIp,ISNULL(x.MessageControlID,N'') MessageControlID," &
                "ISNULL(c.PendingCount,0) PendingCount,ISNULL(c.QuarantineCount,0) QuarantineCount,ISNULL(c.UnrequestedCount,0) UnrequestedCount,ISNULL(c.ValueCount,0) ValueCount" &
                " FROM recent x OUTER APPLY (SELECT SUM(CASE WHEN r.Status=N'Pending' THEN 1 ELSE 0 END) PendingCount,SUM(CASE WHEN r.Status=N'Quarantine' THEN 1 ELSE 0 END) QuarantineCount,SUM(CASE WHEN r.Status=N'Unrequested' THEN 1 ELSE 0 END) UnrequestedCount,SUM(CASE WHEN r.Status<>N'Superseded' THEN 1 ELSE 0 END) ValueCount FROM dbo.TblLabDeviceResult r WHERE r.MessageID=x.IDNumber) c" &
                " ORDER BY x.ReceivedAt DESC,x.IDNumber DESC",
                parameters.ToArray())
        End Using
    End Function

    ''' <summary>نتائج رسالة واحدة مع الحقل والخدمة المرتبطين بكل قيمة؛
    ''' includeSuperseded يُظهر القيم المستبدلة أيضًا.</summary>
    Public Shared Function ReadMessageResults(ByVal cs As String, ByVal user As Long, ByVal messageId As Long) As DataTable
        ' The three-argument overload includes superseded values.
        Return ReadMessageResults(cs, user, messageId, True)
    End Function


    Public Shared Function ReadMessageResults(ByVal cs As String, ByVal user As Long, ByVal messageId As Long, ByVal includeSuperseded As Boolean) As DataTable
        If messageId <= 0 Then Throw New ArgumentException("اختر رسالة.")
        Using connection = OpenReady(cs)
            Dim instrumentId As Long
            ' The message is looked up without a Del filter. Its instrument then gives the clinic
            ' to authorize against.
            Using command As New SqlCommand("SELECT InstrumentID FROM dbo.TblLabDeviceMessage WHERE IDNumber=@id", connection)
                command.Parameters.Add(P("@id", SqlDbType.BigInt, messageId, 0))
                Dim value = command.ExecuteScalar()
                If value Is Nothing OrElse Convert.IsDBNull(value) Then Throw New InvalidOperationException("رسالة الجهاز غير موجودة.")
                instrumentId = Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture)
            End Using
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, InstrumentClinic(connection, instrumentId), "Read", 0, 0, False)
            ' Joins are LEFT, so a result with no field or service still appears with empty
            ' FieldLabel and ItemName. @all = 1 keeps superseded rows, and 0 hides them.
            Return Table(
                connection,
                "SELECT r.IDNumber,r.DeviceCode,ISNULL(r.DeviceName,N'') DeviceName,ISNULL(r.RawValue,N'') RawValue," &
                "ISNULL(r.RawUnit,N'') RawUnit,ISNULL(r.ConvertedValue,N'') ConvertedValue,ISNULL(r.TargetUnit,N'') TargetUnit," &
                "ISNULL(r.FlagText,N'') FlagText,ISNULL(r.ReferenceText,N'') ReferenceText,r.Status,ISNULL(r.StatusReason,N'') StatusReason," &
                "ISNULL(f.FieldLabel,N'') FieldLabel,ISNULL(e.ItemName,N'') ItemName,r.AppliedReportID" &
                " FROM dbo.TblLabDeviceResult r LEFT JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=r.TemplateFieldID" &
                " LEFT JOIN dbo.TblMedicalServiceExecution e ON e.MedicalServiceID=r.MedicalServiceID" &
                " WHERE r.MessageID=@message AND (@all=1 OR r.Status<>N'Superseded') ORDER BY r.IDNumber",
                P("@message", SqlDbType.BigInt, messageId, 0), P("@all", SqlDbType.Bit, includeSuperseded, 0))
        End Using
    End Function

    ''' <summary>النص الخام كاملًا، بأسطر مفصولة لكل مقطع.</summary>
    Public Shared Function ReadRawText(ByVal cs As String, ByVal user As Long, ByVal messageId As Long) As String
        ' Loads the full text, so large messages come back whole. ReadRawTextPreview is the
        ' bounded variant.
        If messageId <= 0 Then Throw New ArgumentException("اختر رسالة.")
        Using connection = OpenReady(cs)
            Dim source As DataTable = Table(connection, "SELECT m.InstrumentID,m.RawText FROM dbo.TblLabDeviceMessage m WHERE m.IDNumber=@id", P("@id", SqlDbType.BigInt, messageId, 0))
            If source.Rows.Count <> 1 Then Throw New InvalidOperationException("رسالة الجهاز غير موجودة.")
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, InstrumentClinic(connection, Convert.ToInt64(source.Rows(0)("InstrumentID"), Globalization.CultureInfo.InvariantCulture)), "Read", 0, 0, False)
            ' HL7 separates segments with a carriage return. Replacing it with Environment.NewLine
            ' shows one segment per line.
            Return Convert.ToString(source.Rows(0)("RawText"), Globalization.CultureInfo.InvariantCulture).Replace(ControlChars.Cr, Environment.NewLine)
        End Using
    End Function

    ''' <summary>معاينة مقتطعة للنص الخام بأول سطوره: الشاشة والويب لا تحمل
    ''' رسالة ثقيلة كاملة. يُعاد الطول الإجمالي (بالحروف) ليُحسب حجم الرسالة
    ''' تقريبيًا.</summary>
    Public Shared Function ReadRawTextPreview(ByVal cs As String, ByVal user As Long, ByVal messageId As Long, ByVal maxChars As Integer) As LabDeviceRawPreview
        If messageId <= 0 Then Throw New ArgumentException("اختر رسالة.")
        ' The preview size is clamped to 1,000 to 1,000,000 characters, whatever the caller asks
        ' for.
        Dim cap As Integer = Math.Max(1000, Math.Min(1000000, maxChars))
        Using connection = OpenReady(cs)
            ' TotalLength is the byte length halved, which equals the character count for a
            ' two-byte-per-character column. SUBSTRING limits what crosses the wire to @max
            ' characters.
            Dim source As DataTable = Table(connection,
                "SELECT m.InstrumentID,ISNULL(DATALENGTH(m.RawText),0)/2 TotalLength,SUBSTRING(m.RawText,1,@max) Preview" &
                " FROM dbo.TblLabDeviceMessage m WHERE m.IDNumber=@id",
                P("@id", SqlDbType.BigInt, messageId, 0), P("@max", SqlDbType.Int, cap, 0))
            If source.Rows.Count <> 1 Then Throw New InvalidOperationException("رسالة الجهاز غير موجودة.")
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, InstrumentClinic(connection, Convert.ToInt64(source.Rows(0)("InstrumentID"), Globalization.CultureInfo.InvariantCulture)), "Read", 0, 0, False)
            Dim total As Long = Convert.ToInt64(source.Rows(0)("TotalLength"), Globalization.CultureInfo.InvariantCulture)
            ' Truncated compares the full length with the clamped cap. Example: 2500 characters
            ' with cap 1000 gives Truncated True and 1000 characters of text.
            Return New LabDeviceRawPreview() With {
                .Text = Convert.ToString(source.Rows(0)("Preview"), Globalization.CultureInfo.InvariantCulture).Replace(ControlChars.Cr, Environment.NewLine),
                .TotalLength = total,
                .Truncated = total > cap}
        End Using
    End Function

    ' ===================== صفات مساعدة =====================

    Private NotInheritable Class TemplateFieldInfo
        Public ID As Long
        Public Key As String = ""
        Public Label As String = ""
        ''' <summary>
        ''' The label normalized by LabAnalyzerCatalog.NormalizeLabel. ChooseField matches synonyms
        ''' and MarkerAllows against it.
        ''' </summary>
        Public Normalized As String = ""
        Public Unit As String = ""
        ''' <summary>
        ''' The reference upper bound, or Nothing. UnitFactor uses it to decide which device unit
        ''' fits the field.
        ''' </summary>
        Public High As Decimal?
        ''' <summary>
        ''' True when the field's expected text parsed as a range. ChooseField prefers such fields
        ''' when candidates tie.
        ''' </summary>
        Public HasRange As Boolean
    End Class

    Private NotInheritable Class FieldChoice
        Public Field As TemplateFieldInfo
        ''' <summary>
        ''' The multiplier from the device unit to the field unit. 1 means no conversion and wins
        ''' ties in ChooseField.
        ''' </summary>
        Public Factor As Decimal
    End Class

    Private NotInheritable Class ChemistryTarget
        Public TemplateID As Long
        Public TemplateTitle As String = ""
        Public Services As String = ""
        ''' <summary>
        ''' Zero for Create targets and for Shared targets on templates without a numeric field.
        ''' </summary>
        Public FieldID As Long
        Public FieldKey As String = ""
        Public FieldLabel As String = ""
        Public UnitLabel As String = ""
        Public ConfigOptions As String = ""
        ''' <summary>
        ''' One of "Map", "Manual", "Shared" or "Create", set by ReadChemistryTargets.
        ''' PlanChemistryCore turns it into the line's action.
        ''' </summary>
        Public Kind As String = ""
        Public Analyte As LabChemistryAnalyte
    End Class

End Class
