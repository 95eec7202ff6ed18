''' <summary>
''' تحديث عقد خدمات سيلا الدورية: بعد تحديث برنامج سيلا يُطبَّق عقد الخدمات الجديد تلقائيًا على قاعدة الشركة،
''' من غير زر «تحديث العقد» ومن غير إعادة إنشاء ربط «خدمات سيلا».
''' <para>يُكتشف التغيير بمقارنة هاش السكربتات المضمَّنة مع الهاش الذى خُزِّن عند آخر تثبيت/تحديث.
''' لا تغيير فى الهاش = لا تحديث.</para>
''' <para>يُطبَّق التحديث عند أول دخول تالٍ لسيلا على الجهاز الرئيسى، ويُكتب الدليل للتشخيص فقط.</para>
''' </summary>
Friend NotInheritable Class SilaWebContractUpkeep
    ''' <summary>هاش السكربتات المضمَّنة فى سيلا الحالى (يُحسب مرة).</summary>
    Private Shared ReadOnly EmbeddedHashValue As New Lazy(Of String)(
        Function() SilaWebRepository.ScriptHash(SilaWebRepository.SchemaScript()))

    ''' <summary>
    ''' Only shared members are used, so no instance is ever created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>هاش عقد الخدمات المُضمّن فى هذا الإصدار.</summary>
    Public Shared ReadOnly Property EmbeddedHash As String
        Get
            ' Lazy computes the hash on first use and reuses it for the rest of the process.
            Return EmbeddedHashValue.Value
        End Get
    End Property

    ''' <summary>
    ''' هل يحتاج عقد الخدمات إلى تحديث؟ نعم فقط إذا كان مثبتًا (<paramref name="installed"/>) والهاش
    ''' المُخزَّن (<paramref name="installedHash"/>) يختلف عن الهاش المضمَّن (<paramref name="embeddedHash"/>).
    ''' </summary>
    Public Shared Function NeedsUpdate(installed As Boolean, installedHash As String, embeddedHash As String) As Boolean
        ' An empty embedded hash never triggers an update, so a build without scripts cannot
        ' overwrite an installed contract.
        If Not installed OrElse String.IsNullOrWhiteSpace(embeddedHash) Then Return False
        ' A missing stored hash counts as empty. Both sides are trimmed and compared ignoring
        ' case, so "AB12 " matches "ab12".
        Return Not String.Equals((If(installedHash, "")).Trim(), embeddedHash.Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' أين يُسمح بتطبيق تحديث العقد؟ شركة على السحابة → مدير عام؛ شركة محلية → الجهاز الرئيسى.
    ''' والخدمة المساعدة المخفية لا تطبّقه من هنا.
    ''' </summary>
    Public Shared Function MayApplyHere(isCloud As Boolean,
                                        ownsMainDevice As Boolean,
                                        isAdministrator As Boolean,
                                        isHeadless As Boolean) As Boolean
        ' The hidden service is rejected before any other flag is checked.
        If isHeadless Then Return False
        If isCloud Then Return isAdministrator
        Return ownsMainDevice
    End Function

    ''' <summary>
    ''' نفس المسموحات مع الفتح المباشر على ويندوز: إذا كان الدخول المباشر مفعّلًا يُسمح بالتحديث،
    ''' ما لم تكن الخدمة المساعدة المخفية.
    ''' </summary>
    Public Shared Function MayApplyHere(isCloud As Boolean,
                                        ownsMainDevice As Boolean,
                                        isAdministrator As Boolean,
                                        isHeadless As Boolean,
                                        desktopOfflineOn As Boolean) As Boolean
        If isHeadless Then Return False
        ' Direct desktop access skips the cloud administrator and main device checks entirely.
        If desktopOfflineOn Then Return True
        Return MayApplyHere(isCloud, ownsMainDevice, isAdministrator, isHeadless)
    End Function

    ''' <summary>
    ''' المسموح فى الخدمة المساعدة المخفية: على الجهاز الرئيسى فقط، وحصريًا فى الشركات المحلية.
    ''' </summary>
    Public Shared Function MayApplyHeadless(isCloud As Boolean, ownsMainDevice As Boolean) As Boolean
        If isCloud Then Return False
        Return ownsMainDevice
    End Function

    ''' <summary>
    ''' تحديث العقد من الخدمة المساعدة المخفية مع إرجاع النتيجة للدليل. يتكرر النداء كل ساعة، فلا يُكتب
    ''' سطر الدليل إلا إذا تغيّر.
    ''' </summary>
    Friend Shared Function RunHeadlessContractUpdate(connectionString As String, isCloud As Boolean) As String
        Dim outcome = "current"
        Dim line = ""
        Try
            ' Only "applied" and "failed" set a log line. Every early return here skips the event
            ' log.
            If Not SilaWebAvailability.IsAvailable Then Return "current"
            If isCloud Then Return "cloud"
            Dim repo = New SilaWebRepository(connectionString, 0)
            If Not repo.IsInstalled() Then Return "notinstalled"
            If Not NeedsUpdate(True, repo.InstalledContractHash(), EmbeddedHash) Then Return "current"
            ' محجوز للجهاز الرئيسي — نفس منطق ربط «خدمات سيلا».
            If Not MayApplyHeadless(False, SilaWebMainDeviceGate.Refusal(connectionString) = "") Then
                Return "otherdevice"
            End If
            repo.ApplyContractUpdate()
            outcome = "applied"
            line = "حُدّث ربط سيلا ويب تلقائيًا من «خدمات سيلا»."
        Catch ex As Exception
            Trace.WriteLine("Sila Web headless contract upkeep: " & ex.GetType().Name)
            outcome = "failed"
            line = "تعذر تحديث ربط سيلا ويب من «خدمات سيلا» (" & ex.GetType().Name & ")؛ يعيد سيلا المحاولة تلقائيًا كل ساعة."
        End Try
        ' The same failure type repeats hourly but is logged only once. A change back to "applied"
        ' logs again.
        If line <> "" AndAlso Not String.Equals(line, _lastHeadlessContractLine, StringComparison.Ordinal) Then
            _lastHeadlessContractLine = line
            VelratoWebEvents.Add(line)
        End If
        Return outcome
    End Function

    ''' <summary>
    ''' آخر سطر دليل كتبته الخدمة المساعدة — لا يتكرر كل ساعة، ويُكتب من جديد عند تغيّر الحال.
    ''' </summary>
    Private Shared _lastHeadlessContractLine As String

    ''' <summary>
    ''' فحص تحديث العقد بعد دخولٍ ناجح إلى سيلا؛ يجرى الفحص والتطبيق فى الخلفية.
    ''' </summary>
    Public Shared Sub AfterDesktopLogin()
        Try
            If SilaHeadlessCompanyHost.IsHeadless OrElse Not SilaWebAvailability.IsAvailable Then Exit Sub
            If TelvaBexModule.OBJ Is Nothing OrElse TelvaBexModule.OBJ.SQLconn Is Nothing OrElse
               String.IsNullOrWhiteSpace(TelvaBexModule.OBJ.SQLconn.Database) Then Exit Sub
            ' The connection details are captured on the login thread before the background task
            ' starts.
            Dim connectionString = TelvaBexModule.OBJ.SQLconn.ConnectionString
            Dim actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            Dim isCloud = SilaWebSecureLink.IsCloudCompany()
            ' The task is not awaited. RunOnce catches its own errors and reports through the
            ' event log.
            System.Threading.Tasks.Task.Run(Function() RunOnce(connectionString, actor, isCloud))
        Catch ex As Exception
            VelratoWebEvents.Add("تعذر فحص تحديث سيلا ويب بعد الدخول: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' تحديث عقد قاعدة باتصال شركة مفتوحة، ويُرجع سطر الحالة. Friend لتمكين الاختبار.
    ''' </summary>
    Friend Shared Function RunOnce(connectionString As String, actor As Long, isCloud As Boolean) As String
        Try
            Dim repo = New SilaWebRepository(connectionString, actor)
            Dim installed = repo.IsInstalled()
            ' Nothing is logged when the contract is not installed or already current. Only Note
            ' writes events.
            If Not NeedsUpdate(installed, If(installed, repo.InstalledContractHash(), ""), EmbeddedHash) Then
                Return If(installed, "ربط سيلا ويب محدث.", "")
            End If
            ' The main device gate applies only to local companies, and the administrator check
            ' only to cloud ones.
            Dim isMainDevice = Not isCloud AndAlso SilaWebMainDeviceGate.Refusal(connectionString) = ""
            Dim isAdministrator = isCloud AndAlso repo.CanAdminister()
            If Not MayApplyHere(isCloud, isMainDevice, isAdministrator, SilaHeadlessCompanyHost.IsHeadless) Then
                Return Note("ربط سيلا ويب يحتاج تحديثًا؛ يتم تلقائيًا عند فتح سيلا على الجهاز الرئيسي.")
            End If
            repo.ApplyContractUpdate()
            Return Note("حُدّث ربط سيلا ويب تلقائيًا بعد تحديث سيلا.")
        Catch ex As Exception
            Trace.WriteLine("Sila Web contract upkeep: " & ex.GetType().Name)
            Return Note("تعذر تحديث ربط سيلا ويب تلقائيًا: " & ex.Message & " يعيد سيلا المحاولة عند الدخول التالي على الجهاز الرئيسي.")
        End Try
    End Function

    Private Shared Function Note(line As String) As String
        VelratoWebEvents.Add(line)
        Return line
    End Function
End Class
