''' <summary>
''' يصلح صلاحيات قاعدة البيانات تلقائيًا عندما تُبلغ الخدمة عن رفض الدخول (SQL 4060 أو 18456)،
''' مرة واحدة كل ساعة على الأكثر.
''' </summary>
Friend NotInheritable Class SilaMainDeviceAutoRepair

    ''' <summary>
    ''' The repair may run at most once per this many minutes; Throttled compares against it with a
    ''' strict less-than, so a repair exactly 60 minutes after the last one is allowed.
    ''' </summary>
    Private Const ThrottleMinutes As Integer = 60
    Private Const ThrottleFileName As String = "auto-repair.json"
    ''' <summary>
    ''' Set while a repair is in progress so a repeated call returns at once instead of starting a
    ''' second repair.
    ''' </summary>
    Private Shared _running As Boolean
    ''' <summary>
    ''' This copy in memory keeps the throttle working when the status file can't be read or
    ''' written; MinValue means no attempt yet, so the first check isn't throttled.
    ''' </summary>
    Private Shared _lastAttemptUtc As DateTime = DateTime.MinValue

    Private Sub New()
    End Sub

    Public Shared Function NeedsRepair(statusText As String) As Boolean
        If String.IsNullOrWhiteSpace(statusText) Then Return False
        ' \b stops a longer number from matching: "SQL 4060." matches, "SQL 40601" doesn't.
        Return System.Text.RegularExpressions.Regex.IsMatch(statusText, "SQL (4060|18456)\b")
    End Function

    Public Shared Function Throttled(lastAttemptUtc As DateTime, nowUtc As DateTime) As Boolean
        ' Example: last 10:00, now 10:59 gives 59 minutes, so it's throttled; at 11:00 it isn't. A
        ' last attempt later than now gives a negative span, which also counts as throttled.
        Return nowUtc - lastAttemptUtc < TimeSpan.FromMinutes(ThrottleMinutes)
    End Function

    Public Shared Function BuildRegistryConnection() As String
        Try
            ' An empty string means there is no registry connection, whether the app is online, no
            ' server name is set, or building it throws.
            If SilaCloudRuntime.IsOnline OrElse String.IsNullOrWhiteSpace(My.Settings.server_name) Then Return ""
            Return (New VelratoServiceConnectionConfig With {
                .ServerName = My.Settings.server_name,
                .UserName = My.Settings.name_sa,
                .Password = My.Settings.pas_sa,
                .RegistryDatabase = If(String.IsNullOrWhiteSpace(My.Settings.Company_db), "A_TelvaBex", My.Settings.Company_db),
                .AccessPort = Convert.ToString(My.Settings.AccessPort)
            }).RegistryConnectionString()
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Shared Function MaybeRunNow(companyConnection As String, registryConnection As String) As String
        Try
            If _running Then Return ""
            If String.IsNullOrWhiteSpace(companyConnection) Then Return ""
            If SilaCloudRuntime.IsOnline Then Return ""
            If Not NeedsRepair(ReadSupervisorText()) Then Return ""
            ' Guards run in order, and the supervisor file is read only after the cheaper checks
            ' pass; each failed guard returns "".
            If Throttled(ReadLastAttempt(), DateTime.UtcNow) Then Return ""
            _running = True
            Dim nowUtc As DateTime = DateTime.UtcNow
            Try
                ' The attempt is recorded before the repair runs, so a repair that fails or throws
                ' still starts the hour.
                WriteLastAttempt(nowUtc)
                _lastAttemptUtc = nowUtc
                Dim report As VelratoWebRepairReport = SilaWebAutoRepair.RunAutoRepair(companyConnection, registryConnection, "", Function(sessionCount As Integer) False, Nothing, False)
                Dim message As String = "إصلاح تلقائي من سيلا (رأت الخدمة رفض دخول قاعدة البيانات): " & If(report.Ok, "أُصلحت الصلاحيات وتعود الخدمة خلال دقيقة.", "اكتمل ما أمكن؛ اضغط «إصلاح تلقائي» في شاشة الجهاز الرئيسي للبقية.")
                VelratoServicePaths.WriteLog("service", "AUTO_REPAIR " & report.SummaryLine())
                Try
                    ' A failure to record the event is ignored, so the caller still gets the
                    ' message.
                    VelratoWebEvents.Add(message)
                Catch ex As Exception
                End Try
                Return message
            Finally
                _running = False
            End Try
        Catch ex As Exception
            ' An empty string tells the caller that nothing ran or that something failed.
            Return ""
        End Try
    End Function

    Private Shared Function ReadSupervisorText() As String
        Try
            Dim path As String = VelratoServicePaths.SupervisorStatusFile
            If Not System.IO.File.Exists(path) Then Return ""
            ' Sharing write and delete lets the file be read while another process is still
            ' writing or replacing it.
            Using stream As New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read Or System.IO.FileShare.Write Or System.IO.FileShare.Delete)
                Using reader As New System.IO.StreamReader(stream, System.Text.Encoding.UTF8)
                    Return reader.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Shared Function ReadLastAttempt() As DateTime
        Try
            Dim attempt As SilaAutoRepairAttempt = VelratoServicePaths.ReadJson(Of SilaAutoRepairAttempt)(System.IO.Path.Combine(VelratoServicePaths.StatusFolder, ThrottleFileName))
            ' The later of the file and memory times wins, so deleting or corrupting the file
            ' can't shorten the wait.
            If attempt IsNot Nothing AndAlso attempt.LastAttemptUtc > _lastAttemptUtc Then Return attempt.LastAttemptUtc
        Catch ex As Exception
        End Try
        Return _lastAttemptUtc
    End Function

    Private Shared Sub WriteLastAttempt(value As DateTime)
        Try
            VelratoServicePaths.WriteJson(Of SilaAutoRepairAttempt)(System.IO.Path.Combine(VelratoServicePaths.StatusFolder, ThrottleFileName), New SilaAutoRepairAttempt With {.LastAttemptUtc = value})
        Catch ex As Exception
        End Try
    End Sub

End Class

<System.Runtime.Serialization.DataContract>
Public NotInheritable Class SilaAutoRepairAttempt

    Public Sub New()
        LastAttemptUtc = DateTime.UtcNow
    End Sub

    <System.Runtime.Serialization.DataMember>
    Public Property LastAttemptUtc As DateTime

End Class
