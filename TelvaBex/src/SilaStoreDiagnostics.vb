' Builds the store connection status checklist. Collect opens one connection, reads the single
' Settings row (Id=1) and checks many things in turn: the schema, the worker, the setup choices,
' the endpoint, the signing key, the last test, notifications, the SQL server settings, data
' counts, clock drift and activation. Each check is appended as a SilaStoreCheck with an area, a
' title, a state ("ok", "warn", "error" or "info"), a result and an action. Summary reduces the
' list to one line by taking the first error, or else the first warning, so the order of the Add
' calls in Collect decides which problem is reported. RecordTest stores a connection test outcome
' that Collect later reads back, and ReadLog feeds the panel's log view.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' لوحة «حالة الربط»: تجمع كل ما يلزم ليعرف الموظف وحده هل الربط يعمل،
''' وإن لم يعمل فما الخطوة الناقصة وما الذي يصلحها. كل بند يحمل
''' مستوى وسبباً واحداً وإجراءً واحداً.
''' </summary>
Public NotInheritable Class SilaStoreDiagnostics

    ''' <summary>
    ''' The private constructor prevents instances; all members are Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Appends the new check to the caller's list and also returns it. Action defaults to an empty
    ''' string, which Summary treats as "no action to show".
    ''' </summary>
    Private Shared Function Add(list As List(Of SilaStoreCheck), area As String, title As String,
                                state As String, result As String, Optional action As String = "") As SilaStoreCheck
        Dim item As New SilaStoreCheck With {.Area = area, .Title = title, .State = state,
                                             .Result = result, .Action = action}
        list.Add(item)
        Return item
    End Function

    ''' <summary>فحص شامل لكل بنود الربط.</summary>
    Public Shared Function Collect(repo As VelratoStoreRepository) As List(Of SilaStoreCheck)
        Dim list As New List(Of SilaStoreCheck)

        ' The Using block disposes the connection on every exit, including the early return when
        ' the schema is not ready.
        Using cn = repo.Open()

            ' Every later query reads sila_store tables, so a missing schema produces exactly one
            ' error and nothing else is checked.
            If Not VelratoStoreRepository.Ready(cn) Then
                Add(list, "التهيئة", "مخطط التكامل", "error",
                    "لم يُهيأ المتجر لهذه الشركة.", "اضغط «تهيئة المتجر».")
                Return list
            End If

            Dim v2 = VelratoStoreRepository.HasV2(cn, Nothing)
            ' Rows(0) expects the Settings row with Id=1 to exist once Ready passes. Later reads
            ' pass Column a fallback value such as Date.MinValue, "" or 0, and the checks below
            ' treat that value as "never set".
            Dim row = VelratoStoreRepository.Table(cn, Nothing, "SELECT * FROM sila_store.Settings WHERE Id=1").Rows(0)

            Add(list, "التهيئة", "مخطط التكامل",
                If(v2, "ok", "warn"),
                If(v2, "مثبت ومحدث.", "مثبت لكن ينقصه تحديث هذا الإصدار."),
                If(v2, "", "من «المزيد» اختر «تحديث مخطط التكامل»."))

            ' This item is an error, not a warning, because an outdated contract means the store
            ' cannot read items or save orders at all.
            Dim contract = VelratoStoreRepository.ContractCurrent(cn, Nothing)
            Add(list, "التهيئة", "توافق واجهات المتجر",
                If(contract, "ok", "error"),
                If(contract, "واجهات الطلب وقراءة الفئات متوافقة مع برنامج المتجر.",
                   "واجهات المتجر من إصدار أقدم: المتجر لا يقرأ الأصناف ولا يحفظ الطلبات."),
                If(contract, "", "من «المزيد» اختر «تحديث مخطط التكامل»، أو افتح «تهيئة المتجر»."))

            ' حضور عامل الربط: على الجهاز الرئيسي فقط يسجل دورته (وقت + رسالة)،
            ' وعلى باقي الأجهزة يُعرف الجهاز الرئيسي أو آخر دورة وآخر جهاز شغّله.
            Dim isMain = My.Settings.IsMainServer
            ' age is the number of seconds since the worker's last recorded cycle, or -1 when no
            ' cycle was recorded. SpecifyKind marks the stored value as UTC so that subtracting it
            ' from UtcNow is valid.
            Dim lastCycle = VelratoStoreRepository.Column(Of Date)(row, "LastWorkerUtc", Date.MinValue)
            Dim lastMachine = VelratoStoreRepository.Column(Of String)(row, "LastWorkerMachine", "")
            Dim age As Double = If(lastCycle = Date.MinValue, -1.0,
                         (Date.UtcNow - DateTime.SpecifyKind(lastCycle, DateTimeKind.Utc)).TotalSeconds)
            ' Without the v2 update, the worker's timing is not judged. The item is informational
            ' only, and on the main machine it includes VelratoStoreWorker.LastState.
            If Not v2 Then
                Add(list, "الجهاز", "خدمات سيلا", "info",
                    If(isMain, "هذا هو الجهاز الرئيسي. " & VelratoStoreWorker.LastState,
                       "الطلبات والإشعارات تعمل من الجهاز الرئيسي فقط."), "")
            ElseIf age >= 0 AndAlso age < 90 Then
                Add(list, "الجهاز", "خدمات سيلا", "ok",
                    "عامل الربط يعمل على الجهاز " & lastMachine &
                    " (آخر دورة قبل " & CInt(age).ToString(Globalization.CultureInfo.InvariantCulture) & " ثانية).", "")
            ElseIf age >= 0 Then
                Add(list, "الجهاز", "خدمات سيلا", "error",
                    "لم تعمل دورة الربط منذ " & Elapsed(age) & " على الجهاز " & lastMachine & ".",
                    "افتح سيلا على الجهاز الرئيسي (Is Main Server) وأبقه مفتوحًا.")
            Else
                Add(list, "الجهاز", "خدمات سيلا", If(isMain, "warn", "error"),
                    If(isMain, "لم تُسجَّل أي دورة بعد. " & VelratoStoreWorker.LastState,
                       "لم يعمل عامل الربط بعد على أي جهاز."),
                    "شغّل سيلا على الجهاز الرئيسي (Is Main Server في شاشة الاتصال بقاعدة البيانات).")
            End If

            ' حلقة التهيئة
            Dim storeOk = Convert.ToInt32(VelratoStoreRepository.Scalar(cn, Nothing,
                "SELECT COUNT(*) FROM dbo.TblStore WHERE StoreID=@id",
                "@id", VelratoStoreRepository.Column(Of Long)(row, "StoreID", 0L))) = 1
            ' COUNT must be exactly 1. A StoreID that falls back to 0 normally matches no row and
            ' gives an error.
            Add(list, "التهيئة", "مخزن المتجر",
                If(storeOk, "ok", "error"), If(storeOk, "محدد.", "غير محدد."),
                If(storeOk, "", "الخطوة 1 في «تهيئة المتجر»."))

            ' The preliminary sheet must exist, have DocumentType 5 and not be deleted. Anything
            ' other than exactly one row is reported as "not set".
            Dim prelim = VelratoStoreRepository.Table(cn, Nothing,
                "SELECT SheetName,TblNoName FROM dbo.TblSheet WHERE SheetID=@id AND DocumentType=5 AND ISNULL(Del,0)=0",
                "@id", VelratoStoreRepository.Column(Of Long)(row, "PreliminarySheetID", 0L))
            If prelim.Rows.Count <> 1 Then
                Add(list, "التهيئة", "دفتر المبدئيات", "error", "غير محدد.",
                    "الخطوة 1: اختر دفترًا من نوع عرض سعر أو أنشئ «مبدئيات المتجر».")
            Else
                Dim tblNo = Convert.ToString(prelim.Rows(0)!TblNoName)
                ' The numbering table name must be non-empty and match ^Tbl[A-Za-z0-9_]+$ before
                ' OBJECT_ID is queried. AndAlso skips the query for names that fail. OBJECT_ID
                ' returns NULL, read as DBNull, when no such table exists.
                Dim tableOk = tblNo <> "" AndAlso Regex.IsMatch(tblNo, "^Tbl[A-Za-z0-9_]+$") AndAlso
                              Not IsDBNull(VelratoStoreRepository.Scalar(cn, Nothing,
                                  "SELECT OBJECT_ID(@t)", "@t", "dbo." & tblNo))
                Add(list, "التهيئة", "دفتر المبدئيات", If(tableOk, "ok", "error"),
                    Convert.ToString(prelim.Rows(0)!SheetName) & If(tableOk, "", " — جدول ترقيمه غير موجود."),
                    If(tableOk, "", "افتح الدفتر من شاشة الدفاتر واحفظه، أو أنشئ «مبدئيات المتجر» من التهيئة."))
            End If

            ' Convert.ToString turns both a missing row (Nothing) and DBNull into "", so an empty
            ' name means no valid sales sheet was found.
            Dim sales = Convert.ToString(VelratoStoreRepository.Scalar(cn, Nothing,
                "SELECT SheetName FROM dbo.TblSheet WHERE SheetID=@id AND DocumentType=1 AND ISNULL(Del,0)=0",
                "@id", VelratoStoreRepository.Column(Of Long)(row, "SalesSheetID", 0L)))
            Add(list, "التهيئة", "دفتر المبيعات", If(sales <> "", "ok", "error"),
                If(sales <> "", sales, "غير محدد."),
                If(sales <> "", "", "الخطوة 1: اختر دفتر المبيعات النهائية."))

            Dim guest = VelratoStoreRepository.Column(Of Long)(row, "GuestAccountID", 0L)
            ' The guest account is valid only if it is a single non-deleted TblTree row with no
            ' non-deleted children, that is, a leaf account.
            Dim guestOk = Convert.ToInt32(VelratoStoreRepository.Scalar(cn, Nothing,
                "SELECT COUNT(*) FROM dbo.TblTree t WHERE TreeID=@id AND ISNULL(Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree x WHERE x.TreeParentID=t.TreeID AND ISNULL(x.Del,0)=0)",
                "@id", guest)) = 1
            Add(list, "التهيئة", "حساب ضيف المتجر",
                If(guestOk, "ok", "error"),
                If(guestOk, "حساب تحليلي صالح.", "غير محدد أو ليس حسابًا تحليليًا."),
                If(guestOk, "", "الخطوة 1: اختر الحساب أو أنشئ «عملاء المتجر الإلكتروني»."))

            ' الربط: العنوان + الموصل + مفتاح التوقيع المحفوظ
            Dim uri = CStr(row!Endpoint)
            ' signKey holds the endpoint problem text, not a key. Nothing means the endpoint was
            ' accepted.
            Dim connector = CType(row!ConnectorID, Guid)
            Dim signKey As String = Nothing
            Try
                If uri = "" Then
                    signKey = "لم يُدخل رابط الاستقبال."
                Else
                    ' Endpoint reports an invalid address by throwing InvalidOperationException,
                    ' and its message becomes the item's result. Other exception types are not
                    ' caught here.
                    VelratoStoreProtocol.Endpoint(uri, VelratoStoreRepository.AllowLocalHttp(row))
                End If
            Catch ex As InvalidOperationException
                signKey = ex.Message
            End Try
            ' The two-argument If shows the error text when there is one. Otherwise it shows the
            ' URL wrapped in U+200E left-to-right marks so it displays correctly inside Arabic
            ' text.
            Add(list, "الربط", "رابط الاستقبال ومعرف الموصل", If(signKey Is Nothing, "ok", "error"),
                If(signKey, ChrW(&H200E) & uri & ChrW(&H200E)),
                If(signKey Is Nothing, "", "الخطوة 2: اكتب نطاق متجرك أو الصق صفحة الموصل."))
            ' This extra warning appears only when local http is allowed and the URL really uses
            ' plain http, even if the endpoint check passed.
            If VelratoStoreRepository.AllowLocalHttp(row) AndAlso uri.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Then
                Add(list, "الربط", "تشفير الاتصال", "warn",
                    "رابط تجريبي محلي بلا تشفير (http على هذا الجهاز).",
                    "للتشغيل الحقيقي استعمل رابط https من المتجر.")
            End If

            ' The local secret store is checked every time, but its answer is used only when the
            ' worker's state is unknown.
            Dim keyHere = SilaStoreSecrets.Exists(repo.ConnectionString, connector)
            Dim worker = VelratoStoreRepository.Column(Of Byte)(row, "WorkerSecretState", 255)
            ' WorkerSecretState 1 means the key is on the worker machine and 0 means it is
            ' missing. Any other value, including the fallback 255, falls through to the local
            ' check below.
            If worker = 1 Then
                Add(list, "الربط", "مفتاح التوقيع", "ok",
                    "محفوظ على جهاز عامل الربط" & If(lastMachine <> "", " (" & lastMachine & ")", "") & ".", "")
            ElseIf worker = 0 Then
                Add(list, "الربط", "مفتاح التوقيع", "error",
                    "غير موجود على جهاز عامل الربط" & If(lastMachine <> "", " (" & lastMachine & ")", "") & ".",
                    "على الجهاز الرئيسي: «تهيئة المتجر» ← الخطوة 2، والصق الكتلة مرة أخرى.")
            Else
                Add(list, "الربط", "مفتاح التوقيع", If(keyHere, "ok", "warn"),
                    If(keyHere, "محفوظ على هذا الجهاز.", "غير محفوظ على هذا الجهاز."),
                    If(keyHere, "", "يُحفظ على الجهاز الرئيسي من الخطوة 2."))
            End If

            ' نتيجة آخر اتصال حقيقي بالمتجر.
            If v2 Then
                Dim testCode = VelratoStoreRepository.Column(Of String)(row, "LastHttpTestCode", "")
                Dim testAt = VelratoStoreRepository.Column(Of Date)(row, "LastHttpTestUtc", Date.MinValue)
                If testCode = "" Then
                    Add(list, "الربط", "اختبار الاتصال", "warn",
                        "لم يُجرَّب الاتصال الحقيقي بالمتجر بعد.", "اضغط «اختبار الاتصال».")
                Else
                    ' A stored reply of HTTP_200, HTTP_202, HTTP_400 or HTTP_422 counts as having
                    ' reached the store and is ok. Any other code is an error, including
                    ' "invalid_input" written by RecordTest. The result text falls back to the
                    ' code itself when LastHttpTestResult is empty.
                    Dim done = {"HTTP_422", "HTTP_400", "HTTP_200", "HTTP_202"}.Contains(testCode)
                    Add(list, "الربط", "اختبار الاتصال", If(done, "ok", "error"),
                        VelratoStoreRepository.Column(Of String)(row, "LastHttpTestResult", testCode) &
                        " (" & LocalTime(testAt) & ")",
                        If(done, "", "صحح السبب ثم أعد الاختبار."))
                End If
            End If

            ' الإشعارات
            Dim paused = VelratoStoreRepository.Column(Of String)(row, "PausedCode", "")
            ' MAX over an empty Outbox returns NULL, which is why the check below handles both
            ' Nothing and DBNull.
            Dim lastSent = VelratoStoreRepository.Scalar(cn, Nothing,
                "SELECT MAX(DeliveredAt) FROM sila_store.Outbox")
            ' A pause takes priority: a set PausedCode is an error even if notifications were
            ' delivered earlier.
            If paused <> "" Then
                Add(list, "الربط", "إرسال الإشعارات", "error",
                    "متوقف: " & VelratoStoreConnectionTest.DescribeCode(paused),
                    "صحح السبب ثم «إعادة محاولة المتعثر».")
            ElseIf lastSent IsNot Nothing AndAlso Not IsDBNull(lastSent) Then
                Add(list, "الربط", "إرسال الإشعارات", "ok",
                    "آخر إشعار وصل للمتجر: " & LocalTime(Convert.ToDateTime(lastSent)) & ".", "")
            Else
                ' When nothing has been delivered yet, the item is info if no HTTP reply is
                ' recorded and a warning if one is, with that reply described.
                Dim code = VelratoStoreRepository.Column(Of String)(row, "LastHttpCode", "")
                Add(list, "الربط", "إرسال الإشعارات", If(code = "", "info", "warn"),
                    If(code = "", "لم يصل أي إشعار بعد.",
                       "لم يصل أي إشعار بعد؛ آخر رد: " & VelratoStoreConnectionTest.DescribeCode(code)),
                    "انشر صنفًا وانتظر دورة الربط (15 ثانية).")
            End If

            ' حساب SQL الذي يستخدمه المتجر لجلب البيانات وحفظ الطلبات
            Dim sql = SilaStoreSqlAccess.Inspect(repo)
            ' Zero connector role members is only a warning, because the message allows that the
            ' current login may simply lack permission to see them.
            Add(list, "المتجر", "حساب SQL للمتجر",
                If(sql.ConnectorMembers > 0, "ok", "warn"),
                If(sql.ConnectorMembers > 0,
                   "يوجد " & sql.ConnectorMembers.ToString(Globalization.CultureInfo.InvariantCulture) & " حساب في دور المتجر.",
                   "لا يوجد حساب دخول للمتجر في دور sila_store_connector (أو لا تملك صلاحية رؤيته)."),
                If(sql.ConnectorMembers > 0, "",
                   "تبويب «حساب SQL للمتجر» ← «إنشاء حساب SQL للمتجر»."))
            If sql.IntegratedOnly Then
                ' المتجر يدخل باسم وكلمة مرور SQL، وهذا لا يعمل في وضع
                ' الدخول بالويندوز فقط.
                Add(list, "المتجر", "مصادقة SQL", "error",
                    "الخادم يقبل دخول ويندوز فقط، والمتجر يدخل باسم وكلمة مرور SQL.",
                    "فعّل SQL Server and Windows Authentication mode من SQL Server Management Studio " &
                    "ثم أعد تشغيل الخدمة.")
            End If
            If sql.TcpDisabled Then
                ' المتجر يتصل بالعنوان والمنفذ من على بُعد، وهذا لا يعمل إن
                ' كان بروتوكول TCP/IP معطلاً على الخادم.
                Add(list, "المتجر", "بروتوكول TCP/IP", "error",
                    "بروتوكول TCP/IP معطل في هذا الخادم، وخادم المتجر يتصل بالعنوان والمنفذ.",
                    "فعّل TCP/IP من SQL Server Configuration Manager وثبّت منفذًا " &
                    "ثم أعد تشغيل خدمة SQL Server.")
            End If
            Dim portNote = ""
            ' The dynamic port note is built only when a port was found. It becomes the action
            ' text of an item that still shows "ok".
            If sql.Port > 0 AndAlso sql.DynamicPort Then
                portNote = "المنفذ ديناميكي؛ ثبّته من SQL Server Configuration Manager لأن المتجر يتصل بالعنوان والمنفذ."
            End If
            ' A Port of 0 or less means the TCP port could not be determined from this connection,
            ' which gives a warning.
            Add(list, "المتجر", "منفذ SQL Server",
                If(sql.Port > 0, "ok", "warn"),
                If(sql.Port > 0, sql.Server & ", منفذ " & sql.Port.ToString(Globalization.CultureInfo.InvariantCulture),
                   "تعذر معرفة منفذ TCP من هذا الاتصال."),
                If(sql.Port > 0, portNote,
                   "تحقق من تفعيل TCP/IP ومن المنفذ في SQL Server Configuration Manager."))

            ' البيانات
            Dim data = VelratoStoreRepository.Table(cn, Nothing,
                "SELECT (SELECT COUNT(*) FROM sila_store.v1_products WHERE Published=1) Published," &
                "(SELECT COUNT(*) FROM sila_store.v1_products WHERE Published=1 AND GuestPrice IS NULL) NoPrice," &
                "(SELECT COUNT(*) FROM sila_store.Product p WHERE p.Published=1 AND NOT EXISTS(SELECT 1 FROM sila_store.Image i WHERE i.ItemID=p.ItemID AND i.Published=1)) NoImage," &
                "(SELECT COUNT(*) FROM sila_store.Inbox WHERE State='pending') InPending," &
                "(SELECT COUNT(*) FROM sila_store.Inbox WHERE State='failed') InFailed," &
                "(SELECT COUNT(*) FROM sila_store.Outbox WHERE State IN('pending','sending')) OutPending," &
                "(SELECT COUNT(*) FROM sila_store.Outbox WHERE State IN('failed','paused')) OutFailed").Rows(0)
            Dim published = CInt(data!Published)
            Add(list, "البيانات", "الأصناف المنشورة",
                If(published > 0, "ok", "warn"),
                "منشورة: " & CStr(published) & " | بلا سعر للضيف: " & CStr(CInt(data!NoPrice)) &
                " | بلا صورة: " & CStr(CInt(data!NoImage)),
                If(published > 0, "", "انشر الأصناف من «إدارة الأصناف» أو من تاب المتجر في بطاقة الصنف."))
            ' Paused outbox entries are counted in OutFailed. Any failed inbox or outbox entry
            ' turns this item into a warning.
            Dim inFailed = CInt(data!InFailed)
            Dim outFailed = CInt(data!OutFailed)
            Add(list, "البيانات", "الطلبات والإشعارات",
                If(inFailed + outFailed > 0, "warn", "ok"),
                "طلبات بانتظار المعالجة: " & CStr(CInt(data!InPending)) &
                " | طلبات متعثرة: " & CStr(inFailed) &
                " | إشعارات في الانتظار: " & CStr(CInt(data!OutPending)) &
                " | إشعارات متعثرة: " & CStr(outFailed),
                If(inFailed + outFailed > 0, "راجع «طلبات المتجر» والسجل ثم «إعادة محاولة المتعثر».", ""))

            ' الجهاز: فرق الساعة يجعل المتجر يرفض الإشعار (النافذة خمس دقائق)
            Dim dbNow = Convert.ToDateTime(VelratoStoreRepository.Scalar(cn, Nothing, "SELECT SYSUTCDATETIME()"))
            ' drift is the absolute gap in seconds between this machine's UTC clock and the
            ' server's SYSUTCDATETIME. Above 120 it warns before the five-minute limit is reached.
            ' For example, 200 seconds is reported as 3 minutes.
            Dim drift = Math.Abs((Date.UtcNow - dbNow).TotalSeconds)
            Add(list, "الجهاز", "ساعة الجهاز",
                If(drift > 120, "warn", "ok"),
                If(drift > 120, "تختلف ساعة هذا الجهاز عن خادم القاعدة بنحو " & Elapsed(drift) & ".", "مضبوطة."),
                If(drift > 120, "اضبط الوقت؛ المتجر يرفض الإشعار إذا اختلفت الساعة أكثر من 5 دقائق.", ""))

            ' التفعيل
            Dim enabled = CBool(row!Enabled)
            ' Matching and activation are added last, so Summary reports them only when no earlier
            ' check has failed.
            Dim bootstrapped = CBool(row!BootstrapConfirmed)
            Add(list, "التهيئة", "مطابقة الأصناف",
                If(bootstrapped, "ok", "error"), If(bootstrapped, "مؤكدة.", "غير مؤكدة."),
                If(bootstrapped, "", "الخطوة 3: متجر جديد، أو مطابقة متجر قائم."))
            Add(list, "التهيئة", "تفعيل التكامل",
                If(enabled, "ok", "error"), If(enabled, "مفعّل.", "معطل."),
                If(enabled, "", "«إنهاء وتفعيل» في الخطوة 3."))
        End Using

        Return list
    End Function

    ''' <summary>
    ''' هل هُيّئ المتجر بنجاح؟ المعيار المختصر: لا خطوة ناقصة
    ''' توقف التفعيل، والتفعيل مُطبَّق فعلاً في قاعدة البيانات.
    ''' </summary>
    Public Shared Function IsSetupComplete(repo As VelratoStoreRepository) As Boolean
        ' Does not call Collect. Only the schema, FirstEnableBlocker and the stored Enabled flag
        ' decide the result, so warnings and worker state do not matter here.
        Using cn = repo.Open()
            If Not VelratoStoreRepository.Ready(cn) Then Return False
            ' Any non-Nothing blocker means some step still prevents enabling, so the answer is
            ' False.
            If VelratoStoreRepository.FirstEnableBlocker(cn, Nothing) IsNot Nothing Then Return False
            Return CBool(VelratoStoreRepository.Scalar(cn, Nothing, "SELECT Enabled FROM sila_store.Settings WHERE Id=1"))
        End Using
    End Function

    ''' <summary>سطر حالة واحد: أول خطأ، وإلا أول تنبيه، وإلا أن الربط جاهز.</summary>
    Public Shared Function Summary(repo As VelratoStoreRepository) As String
        ' Runs the full Collect, including its own connection and every query.
        Dim checks = Collect(repo)
        Dim firstError = checks.FirstOrDefault(Function(x) x.State = "error")
        If firstError IsNot Nothing Then
            ' Only errors get their action text appended. Warnings show just the title and result.
            Return "لا يعمل الربط بعد — " & firstError.Title & ": " & firstError.Result &
                   If(firstError.Action <> "", " " & firstError.Action, "")
        End If
        Dim firstWarn = checks.FirstOrDefault(Function(x) x.State = "warn")
        If firstWarn IsNot Nothing Then
            Return "الربط يعمل مع تنبيه — " & firstWarn.Title & ": " & firstWarn.Result
        End If
        Return "الربط جاهز ويعمل. التفاصيل في «حالة الربط»."
    End Function

    ''' <summary>وقت محلي مقروء من وقت UTC للعرض.</summary>
    Public Shared Function LocalTime(utc As Date) As String
        ' Date.MinValue is the "never set" fallback used by Collect, and it is shown as a dash.
        If utc = Date.MinValue Then Return "—"
        ' The value is forced to UTC whatever its Kind, then converted to this machine's local
        ' zone and formatted with the invariant culture.
        Dim local = DateTime.SpecifyKind(utc, DateTimeKind.Utc)
        local = local.ToLocalTime()
        Return local.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Chooses the unit by size: under 120 seconds it shows seconds, under 7200 minutes, under
    ''' 172800 hours, and otherwise days. CInt rounds, so 5400 gives 90 minutes, 10800 gives 3 hours
    ''' and 259200 gives 3 days.
    ''' </summary>
    Private Shared Function Elapsed(seconds As Double) As String
        If seconds < 120 Then Return CInt(seconds).ToString(Globalization.CultureInfo.InvariantCulture) & " ثانية"
        If seconds < 7200 Then Return CInt(seconds / 60).ToString(Globalization.CultureInfo.InvariantCulture) & " دقيقة"
        If seconds < 172800 Then Return CInt(seconds / 3600).ToString(Globalization.CultureInfo.InvariantCulture) & " ساعة"
        Return CInt(seconds / 86400).ToString(Globalization.CultureInfo.InvariantCulture) & " يوم"
    End Function

    ''' <summary>
    ''' يحفظ نتيجة اختبار الاتصال بالمتجر، ويُسجَّل رمزها في سجل العمليات.
    ''' </summary>
    Public Shared Sub RecordTest(repo As VelratoStoreRepository, outcome As VelratoStoreConnectionTest.Outcome)
        ' An outcome with no Result is recorded with the code "invalid_input".
        Dim code = If(outcome.Result Is Nothing, "invalid_input", outcome.Result.Code)
        Using cn = repo.Open()
            ' Demand is called with "ChStoreSettings" before anything is written.
            repo.Demand(cn, Nothing, "ChStoreSettings")
            ' The test columns exist only in v2. Without v2 the outcome still goes to the log
            ' below.
            If VelratoStoreRepository.HasV2(cn, Nothing) Then
                ' The stored result is cut to 400 characters. The log entry keeps the full
                ' message.
                VelratoStoreRepository.Exec(cn, Nothing,
                    "UPDATE sila_store.Settings SET LastHttpTestUtc=SYSUTCDATETIME(),LastHttpTestCode=@c,LastHttpTestResult=@r,LastHttpTestMachine=@m WHERE Id=1",
                    "@c", code, "@r", If(outcome.Message.Length > 400, outcome.Message.Substring(0, 400), outcome.Message),
                    "@m", Environment.MachineName)
            End If
            ' Successful tests are logged as info and failed ones as warn, with the source "test"
            ' and the repository's actor.
            VelratoStoreRepository.LogTo(cn, Nothing, If(outcome.Success, "info", "warn"),
                "test", code, outcome.Message, Nothing, repo.Actor)
        End Using
    End Sub

    ''' <summary>يقرأ آخر أحداث السجل لعرضها في اللوحة، أو جدولاً فارغاً بالأعمدة نفسها إن لم يكن المخطط محدثاً.</summary>
    Public Shared Function ReadLog(repo As VelratoStoreRepository, Optional take As Integer = 500) As DataTable
        Using cn = repo.Open()
            ' Without the schema or the v2 update, an empty table is returned so callers always
            ' receive the same six columns.
            If Not VelratoStoreRepository.Ready(cn) OrElse Not VelratoStoreRepository.HasV2(cn, Nothing) Then
                Dim empty As New DataTable()
                ' Columns.Add with only a name creates string columns.
                For Each c In {"AtUtc", "Level", "Source", "Code", "Message", "Machine"}
                    empty.Columns.Add(c)
                Next
                Return empty
            End If
            ' TOP(@n) limits the rows to take, and ordering by LogID descending returns the newest
            ' entries first.
            Return VelratoStoreRepository.Table(cn, Nothing,
                "SELECT TOP(@n) AtUtc,Level,Source,Code,Message,Machine FROM sila_store.Log ORDER BY LogID DESC",
                "@n", take)
        End Using
    End Function

End Class
