' Records on this device which company database and server were last linked to the Sila Web
' server, and separately the last failed automatic link attempt, as JSON files in the tls folder.
' Decide combines the located local server, whether the schema is installed and enabled,
' main-device status, the success marker and the attempt file into one decision, with a 24-hour
' wait after a failure for the same database. SilaWebAutoUpkeep runs an hourly headless loop: it
' first updates the contract, then reads both files, calls Decide, and on Provision links the
' company. A failed link writes an attempt that feeds the next cycle's decision, and
' WriteAfterSuccess stores the marker and clears that attempt.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' علامة تثبيت سيلا ويب (ملف tls\provisioned.json): تسجّل الشركة والخادم اللذين رُبطا بنجاح على هذا الجهاز،
''' ومعها ملف المحاولات الفاشلة للربط التلقائي.
''' </summary>
Friend NotInheritable Class SilaWebProvisionMarker
    ''' <summary>اسم ملف العلامة في مجلد سيلا ويب (tls).</summary>
    Public Const FileName As String = "provisioned.json"

    ''' <summary>
    ''' ملف محاولات الربط التلقائي الفاشلة: منفصل عن العلامة الناجحة؛ يمنع تكرار المحاولة قبل المهلة.
    ''' </summary>
    Public Const AttemptFileName As String = "provision-attempt.json"

    ''' <summary>
    ''' مهلة بين محاولتي ربط بعد فشل لنفس الشركة.
    ''' </summary>
    Public Shared ReadOnly RetryAfter As TimeSpan = TimeSpan.FromHours(24)

    ''' <summary>
    ''' One shape serves both files: the success marker fills ServerVersion, the attempt file fills
    ''' LastError, and Server is always stored already normalized.
    ''' </summary>
    <JsonProperty("database")>
    Public Property Database As String = ""
    <JsonProperty("server")>
    Public Property Server As String = ""
    <JsonProperty("utc")>
    Public Property Utc As DateTime?
    <JsonProperty("serverVersion")>
    Public Property ServerVersion As String = ""
    <JsonProperty("error")>
    Public Property LastError As String = ""

    ''' <summary>
    ''' UTC handling keeps the stored time comparable with the UTC now passed to Decide. Indented
    ''' output keeps the file readable for diagnosis.
    ''' </summary>
    Private Shared ReadOnly JsonSettings As New JsonSerializerSettings With {
        .DateTimeZoneHandling = DateTimeZoneHandling.Utc,
        .Formatting = Formatting.Indented
    }

    ''' <summary>
    ''' توحيد اسم الخادم للمقارنة: يحذف البادئة tcp: والمسافات، ويحوّل (local) وlocalhost إلى النقطة،
    ''' ثم يحوّل إلى أحرف صغيرة.
    ''' </summary>
    Public Shared Function NormalizeServer(dataSource As String) As String
        ' Null becomes empty. Example: " tcp:LocalHost\SQLEXPRESS " is trimmed, loses tcp:,
        ' becomes .\SQLEXPRESS and ends as .\sqlexpress, the same result a connection using
        ' (local)\SQLEXPRESS gives.
        Dim value = (If(dataSource, "")).Trim()
        ' البادئة tcp: لا تغيّر الخادم.
        If value.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase) Then value = value.Substring(4)
        ' حذف المسافات داخل الاسم.
        value = Regex.Replace(value, "\s+", "")
        ' (local) وlocalhost هما نفس الخادم المحلي.
        If value.StartsWith("(local)", StringComparison.OrdinalIgnoreCase) Then value = "." + value.Substring(7)
        If value.StartsWith("localhost", StringComparison.OrdinalIgnoreCase) Then value = "." + value.Substring(9)
        ' Lowercasing here lets StateOf compare servers ordinally. Normalizing an already
        ' normalized name returns it unchanged, so stored markers still compare equal.
        Return value.ToLowerInvariant()
    End Function

    ''' <summary>
    ''' حالة العلامة بالنسبة لقاعدة الشركة وخادمها.
    ''' </summary>
    Public Shared Function StateOf(markerDatabase As String,
                                   markerServer As String,
                                   database As String,
                                   server As String) As SilaWebProvisionMarkerState
        ' A blank marker database, which is also what a missing file is read as, means no link has
        ' been recorded.
        If String.IsNullOrWhiteSpace(markerDatabase) Then Return SilaWebProvisionMarkerState.Missing
        ' Database names match when trimmed and compared case-insensitively. A different database
        ' is reported before the server is looked at.
        If Not String.Equals(markerDatabase.Trim(), (If(database, "")).Trim(), StringComparison.OrdinalIgnoreCase) Then
            Return SilaWebProvisionMarkerState.OtherDatabase
        End If
        If Not String.Equals(NormalizeServer(markerServer), NormalizeServer(server), StringComparison.Ordinal) Then
            Return SilaWebProvisionMarkerState.OtherServer
        End If
        Return SilaWebProvisionMarkerState.Current
    End Function

    ''' <summary>
    ''' Checks run in a fixed order, so the earliest failing condition names the result: no local
    ''' server, then web not enabled, then not the main device, then the marker state. Missing and
    ''' OtherServer both fall through to the retry check, so the same database seen on a new server
    ''' is linked again.
    ''' </summary>
    Public Shared Function Decide(serverInstalled As Boolean,
                                  webEnabled As Boolean,
                                  isMainDevice As Boolean,
                                  markerDatabase As String,
                                  markerServer As String,
                                  database As String,
                                  server As String,
                                  attemptDatabase As String,
                                  attemptUtc As DateTime?,
                                  nowUtc As DateTime) As SilaWebAutoProvisionDecision
        If Not serverInstalled Then Return SilaWebAutoProvisionDecision.NotInstalled
        If Not webEnabled Then Return SilaWebAutoProvisionDecision.NotEnabled
        If Not isMainDevice Then Return SilaWebAutoProvisionDecision.NotMainDevice
        Select Case StateOf(markerDatabase, markerServer, database, server)
            Case SilaWebProvisionMarkerState.Current : Return SilaWebAutoProvisionDecision.None
            Case SilaWebProvisionMarkerState.OtherDatabase : Return SilaWebAutoProvisionDecision.OtherCompany
        End Select

        ' The wait applies only when the last failed attempt was for this same database (trimmed,
        ' case-insensitive) and is less than RetryAfter old. The attempt's server is not compared.
        ' Example: a failure at 08:00 UTC gives WaitRetry at 20:00 that day, and Provision at
        ' 08:00 the next day, when the gap equals 24 hours.
        If attemptUtc.HasValue AndAlso
           String.Equals((If(attemptDatabase, "")).Trim(), (If(database, "")).Trim(), StringComparison.OrdinalIgnoreCase) AndAlso
           nowUtc - attemptUtc.Value < RetryAfter Then
            Return SilaWebAutoProvisionDecision.WaitRetry
        End If
        Return SilaWebAutoProvisionDecision.Provision
    End Function

    ''' <summary>
    ''' Returns Nothing when the file is absent, unreadable or not valid JSON, which callers treat
    ''' as no marker.
    ''' </summary>
    Public Shared Function Read() As SilaWebProvisionMarker
        Return Load(FileName)
    End Function

    Public Shared Function ReadAttempt() As SilaWebProvisionMarker
        Return Load(AttemptFileName)
    End Function

    ''' <summary>
    ''' Deleting the attempt file after a success removes any pending 24-hour wait. IO and access
    ''' errors are ignored, so a failed write leaves the earlier files as they were.
    ''' </summary>
    Public Shared Sub WriteAfterSuccess(database As String, dataSource As String, serverVersion As String)
        Try
            Save(FileName, New SilaWebProvisionMarker With {
                .Database = database,
                .Server = NormalizeServer(dataSource),
                .Utc = DateTime.UtcNow,
                .ServerVersion = If(serverVersion, "")
            })
            Dim attempt = IO.Path.Combine(SilaWebSecureLink.TlsFolder(), AttemptFileName)
            If IO.File.Exists(attempt) Then IO.File.Delete(attempt)
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites any earlier attempt, so only the latest failure's time and database set the retry
    ''' window.
    ''' </summary>
    Public Shared Sub WriteFailedAttempt(database As String, dataSource As String, message As String)
        Try
            Save(AttemptFileName, New SilaWebProvisionMarker With {
                .Database = database,
                .Server = NormalizeServer(dataSource),
                .Utc = DateTime.UtcNow,
                .LastError = If(message, "")
            })
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    Private Shared Function Load(name As String) As SilaWebProvisionMarker
        Try
            Dim path = IO.Path.Combine(SilaWebSecureLink.TlsFolder(), name)
            If Not IO.File.Exists(path) Then Return Nothing
            Return JsonConvert.DeserializeObject(Of SilaWebProvisionMarker)(IO.File.ReadAllText(path), JsonSettings)
        Catch ex As IOException
            Return Nothing
        Catch ex As UnauthorizedAccessException
            Return Nothing
        Catch ex As JsonException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates the tls folder first so the write does not fail on a fresh install. Writes UTF-8
    ''' without a byte order mark. Errors reach the caller.
    ''' </summary>
    Private Shared Sub Save(name As String, value As SilaWebProvisionMarker)
        Dim folder = SilaWebSecureLink.TlsFolder()
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllText(IO.Path.Combine(folder, name),
                             JsonConvert.SerializeObject(value, JsonSettings),
                             New UTF8Encoding(False))
    End Sub
End Class

''' <summary>
''' الربط التلقائي لشركة بخادم سيلا ويب من الخدمة المساعدة المخفية.
''' </summary>
Friend NotInheritable Class SilaWebAutoUpkeep
    ''' <summary>
    ''' Shared loop state, changed under Gate: the token source that stops the loop and the task
    ''' that runs it.
    ''' </summary>
    Private Shared _cancellation As Threading.CancellationTokenSource
    Private Shared _running As Threading.Tasks.Task
    Private Shared ReadOnly Gate As New Object()

    Private Sub New()
    End Sub

    ''' <summary>يبدأ الفحص الدوري (كل ساعة) فى الخدمة المساعدة المخفية.</summary>
    Public Shared Sub StartHeadless(companyConnectionString As String, companyName As String)
        ' Does nothing outside the hidden helper service.
        If Not SilaHeadlessCompanyHost.IsHeadless Then Return
        SyncLock Gate
            ' A loop that is still running is left alone, so repeated calls do not start another.
            If _running IsNot Nothing AndAlso Not _running.IsCompleted Then Return
            _cancellation = New Threading.CancellationTokenSource()
            Dim token = _cancellation.Token
            _running = Threading.Tasks.Task.Run(
                Async Function()
                    Try
                        ' The first cycle waits two minutes. Cancelling during this wait ends the
                        ' task without running any cycle.
                        Await Threading.Tasks.Task.Delay(TimeSpan.FromMinutes(2), token).ConfigureAwait(False)
                    Catch ex As OperationCanceledException
                        Return
                    End Try
                    While Not token.IsCancellationRequested
                        Try
                            ' Any exception from a cycle is swallowed so that one failure does not
                            ' end the hourly loop.
                            RunHeadlessOnce(companyConnectionString, companyName, DateTime.UtcNow)
                        Catch ex As Exception
                        End Try
                        Try
                            Await Threading.Tasks.Task.Delay(TimeSpan.FromHours(1), token).ConfigureAwait(False)
                        Catch ex As OperationCanceledException
                            Exit While
                        End Try
                    End While
                End Function)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Cancels the pending delay and forgets the task, so a later StartHeadless begins a new loop
    ''' even if the old one has not finished yet.
    ''' </summary>
    Public Shared Sub StopHeadless()
        SyncLock Gate
            If _cancellation IsNot Nothing Then _cancellation.Cancel()
            _running = Nothing
        End SyncLock
    End Sub

    ''' <summary>دورة واحدة: تحديث العقد ثم قرار الربط التلقائي للشركة.</summary>
    Friend Shared Function RunHeadlessOnce(companyConnectionString As String,
                                           companyName As String,
                                           nowUtc As DateTime) As SilaWebAutoProvisionDecision
        ' These defaults let the catch block and the log step run even if parsing the connection
        ' string fails: decision stays None, database stays empty and nothing is logged.
        Dim decision = SilaWebAutoProvisionDecision.None
        Dim database = ""
        Dim dataSource = ""
        Dim contractOutcome = "current"
        Try
            Dim csb As New Data.SqlClient.SqlConnectionStringBuilder(companyConnectionString)
            database = csb.InitialCatalog
            dataSource = csb.DataSource

            ' تحديث العقد من الخدمة المساعدة قبل قرار الربط.
            contractOutcome = SilaWebContractUpkeep.RunHeadlessContractUpdate(companyConnectionString, SilaWebSecureLink.IsCloudCompany())

            ' When Locate returns Nothing, serverInstalled and isMainDevice are both false, so
            ' Decide returns NotInstalled.
            Dim server = SilaWebLocalServer.Locate()
            Dim serverInstalled = False
            If server IsNot Nothing AndAlso SilaWebAvailability.IsAvailable Then
                Dim repo = New SilaWebRepository(companyConnectionString, 0)
                ' True only when the schema is installed and the Enabled setting is true. Decide
                ' receives this value as webEnabled.
                serverInstalled = repo.IsInstalled() AndAlso CBool(repo.Settings()("Enabled"))
            End If
            Dim isMainDevice = server IsNot Nothing AndAlso SilaWebMainDeviceGate.Refusal(companyConnectionString) = ""
            Dim marker = SilaWebProvisionMarker.Read()
            Dim attempt = SilaWebProvisionMarker.ReadAttempt()
            ' A missing marker or attempt file becomes empty strings and a null time, which Decide
            ' reads as Missing with no pending wait.
            decision = SilaWebProvisionMarker.Decide(server IsNot Nothing, serverInstalled, isMainDevice,
                                                     If(marker Is Nothing, "", marker.Database),
                                                     If(marker Is Nothing, "", marker.Server),
                                                     database, dataSource,
                                                     If(attempt Is Nothing, "", attempt.Database),
                                                     If(attempt Is Nothing, CType(Nothing, DateTime?), attempt.Utc),
                                                     nowUtc)
            If decision = SilaWebAutoProvisionDecision.Provision Then
                ' Starts the local server before linking the company if it is not already running.
                If Not SilaWebLocalServer.ReadStatus().Running Then SilaWebLocalServer.StartServer(companyConnectionString)
                Dim result = SilaWebLocalServer.ProvisionCompany(companyConnectionString, companyName)
                ' A failed result records an attempt, which makes Decide return WaitRetry for this
                ' database for the next 24 hours.
                If Not result.Ok Then SilaWebProvisionMarker.WriteFailedAttempt(database, dataSource, result.Message)
                LastDecision = "provision " & If(result.Ok, "ok", "failed")
                VelratoWebEvents.Add(If(result.Ok,
                    "ربطت «خدمات سيلا» الشركة بخادم سيلا ويب تلقائيًا.",
                    "تعذر على «خدمات سيلا» ربط الشركة بالخادم: " & result.Message & " تعيد المحاولة بعد يوم."))
                ' بعد الربط الناجح: تشغيل صيانة النفق فورًا.
                If result.Ok Then
                    ' Tunnel upkeep runs only after a successful link. A non-empty result is
                    ' appended to LastDecision.
                    Dim tunnel = SilaWebSecureLink.KickTunnelUpkeep(companyConnectionString)
                    If tunnel <> "" Then LastDecision &= "; tunnel: " & tunnel
                End If
            Else
                LastDecision = decision.ToString()
            End If
        Catch ex As Exception
            ' An exception after Provision was decided also records an attempt, with the exception
            ' type as the error, so the link is retried only after the wait.
            If decision = SilaWebAutoProvisionDecision.Provision Then SilaWebProvisionMarker.WriteFailedAttempt(database, dataSource, ex.GetType().Name)
            LastDecision = "failed " & ex.GetType().Name
        End Try
        ' سجل تشخيص الشركة فى الخدمة المساعدة.
        Try
            ' Without a database name there is no company key, so nothing is logged.
            If database <> "" Then
                VelratoServicePaths.WriteLog("company-" & VelratoServicePaths.CompanyKey(database),
                    "SILA_WEB_AUTO_PROVISION " & LastDecision)
                ' Contract outcomes are logged only when something was applied or failed. Current,
                ' cloud, notinstalled and otherdevice would otherwise repeat every hour.
                If contractOutcome = "applied" OrElse contractOutcome = "failed" Then
                    VelratoServicePaths.WriteLog("company-" & VelratoServicePaths.CompanyKey(database),
                        "SILA_WEB_CONTRACT_UPDATE " & contractOutcome)
                End If
            End If
        Catch
        End Try
        Return decision
    End Function

    ''' <summary>
    ''' Text of the latest cycle's decision. It is shared and overwritten each cycle.
    ''' </summary>
    Friend Shared LastDecision As String = ""
End Class
