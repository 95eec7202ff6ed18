' Opens the offline desk for one user. It obtains a local offline store, loads that user's
' snapshot from it, and exposes the status, rights, device code and document-kind mapping that the
' desk works from. Open and OpenStore build a controller and immediately run Load, which acquires
' the store, reads the snapshot, the pending cards and the day, and then gives the store back
' through ReleaseSoon. A store opened by the controller is counted under _gate: each AcquireStore
' is paired with one ReleaseSoon. When the count reaches zero, a one-shot timer closes the store
' after an idle delay unless a new acquisition stops it first. A store passed in by the caller is
' used as is and is never closed here.
Imports System.Reflection
Imports System.Text

Partial Public NotInheritable Class SilaOfflineDeskController
    Implements IDisposable

    ''' <summary>
    ''' Single lock for the owned store, its busy count, the idle timer and the disposed flag. The
    ''' timer callback takes it too, so acquisition and idle release cannot interleave.
    ''' </summary>
    Private ReadOnly _gate As New Object

    Private _device As String = String.Empty
    Private _daySeqs As New HashSet(Of Long)
    ''' <summary>
    ''' Stays "0" until the constructor fills it from AppVersionText, which itself falls back to "0"
    ''' on any failure.
    ''' </summary>
    Private _appVersion As String = "0"

    ''' <summary>
    ''' Replaceable source of local time. The default delegate reads the machine clock on each call,
    ''' so a caller can substitute a fixed or shifted clock.
    ''' </summary>
    Public Property LocalNow As Func(Of DateTime) = Function() DateTime.Now

    Private _pendingItems As New List(Of SilaDeskPendingItem)
    Private _pendingCategories As New List(Of SilaDeskPendingCategory)

    ''' <summary>
    ''' Only records its inputs; nothing is read from disk until Load, so each factory method calls
    ''' Load before returning. A non-null external store makes AcquireStore ignore rootFolder and
    ''' companyKey, while an empty companyKey with no external store makes every acquisition fail.
    ''' </summary>
    Private Sub New(session As SilaOfflineSession, userNo As Long, rootFolder As String,
                    companyKey As String, external As VelratoOfflineStore, clockWentBack As Boolean)
        _session = session
        _userNo = userNo
        _rootFolder = rootFolder
        _companyKey = companyKey
        _external = external
        _clockWentBack = clockWentBack
        _appVersion = AppVersionText()
    End Sub

    '''<summary>نسخة الملف الحالي مجردة إلى نص يصلح لحقل النسخة في خادم سيلا.</summary>
    Public Shared Function AppVersionText() As String
        ' Any failure reading the version resource yields "0" instead of an exception, so building
        ' a controller does not fail on this step.
        Try
            Dim raw = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion
            If String.IsNullOrWhiteSpace(raw) Then Return "0"
            Dim builder As New StringBuilder()
            For Each ch In raw
                If (ch >= "0"c AndAlso ch <= "9"c) OrElse (ch >= "A"c AndAlso ch <= "Z"c) OrElse
                   (ch >= "a"c AndAlso ch <= "z"c) OrElse ch = "."c Then builder.Append(ch)
            Next
            Dim text = builder.ToString()
            ' A version made only of dropped characters ends up empty and is reported as "0".
            If text.Length = 0 Then Return "0"
            ' Capped at 32 characters, so a 40-character result keeps only its first 32.
            Return If(text.Length > 32, text.Substring(0, 32), text)
        Catch
            Return "0"
        End Try
    End Function

    '''<summary>فتحة تشغيلية من جلسة حية: رقم المستخدم من الجلسة والجذر الافتراضي.</summary>
    Public Shared Function Open(session As SilaOfflineSession) As SilaOfflineDeskController
        ' A null session is rejected at once. A session with no company yields an empty key, which
        ' makes AcquireStore give up and Load report StoreUnavailable.
        If session Is Nothing Then Throw New ArgumentNullException(NameOf(session))
        Dim key As String = If(session.Company Is Nothing, String.Empty, session.Company.CompanyKey)
        ' Uses the default root folder and no external store. The clock flag is set only from the
        ' ClockWentBack bit of the session warnings, so other warning bits do not affect it.
        Dim controller As New SilaOfflineDeskController(session, session.UserNo, VelratoOfflineStore.DefaultRoot(), key, Nothing,
                                             (session.Warnings And SilaOfflineSessionWarnings.ClockWentBack) <> 0)
        controller.Load()
        Return controller
    End Function

    '''<summary>فتحة تشغيلية فوق مخزن مفتوح بيد المستدعي.</summary>
    Public Shared Function OpenStore(store As VelratoOfflineStore, userNo As Long,
                                     Optional clockWentBack As Boolean = False) As SilaOfflineDeskController
        ' The empty root and company key do no harm here because AcquireStore returns the external
        ' store before it looks at them. The controller never disposes this store, not even in
        ' Dispose.
        Dim controller As New SilaOfflineDeskController(Nothing, userNo, String.Empty, String.Empty, store, clockWentBack)
        controller.Load()
        Return controller
    End Function

    ''' <summary>
    ''' Sets _status to StoreUnavailable when no store can be had. It sets NoSnapshot when the
    ''' snapshot fails to load, is missing, or belongs to another user, and Ok only once the
    ''' snapshot is accepted. Pending cards and the day are read only on the Ok path.
    ''' </summary>
    Private Sub Load()
        Dim acquired As VelratoOfflineStore = Nothing
        Try
            acquired = AcquireStore()
            If acquired Is Nothing Then
                _status = SilaDeskOpenStatus.StoreUnavailable
                Return
            End If
            Dim loaded = VelratoOfflineSnapshot.Load(acquired, _userNo)
            ' A snapshot can load with an Ok status yet carry another user's number; comparing
            ' UserNo rejects that case.
            If loaded.Status <> VelratoOfflineSnapshotLoadStatus.Ok OrElse loaded.Snapshot Is Nothing OrElse
               loaded.Snapshot.UserNo <> _userNo Then
                _status = SilaDeskOpenStatus.NoSnapshot
                Return
            End If
            _snapshot = loaded.Snapshot
            ' Refreshed while the store is still held, before ReleaseSoon can schedule it for
            ' closing.
            _snapshot.RefreshCaptured(acquired, 0L)
            _device = acquired.Device.DeviceCode
            _stopped = VelratoOfflineDeviceState.IsStopped(acquired)
            _status = SilaDeskOpenStatus.Ok
            ' Both run after _status is already Ok, so an exception from either leaves Ok behind
            ' while propagating out of the factory method.
            LoadPendingCards(acquired)
            BuildDay(acquired)
        Finally
            ' Runs on every path, including early returns and exceptions. When the store is
            ' external, or no owned store exists, ReleaseSoon returns at once.
            ReleaseSoon()
        End Try
    End Sub

    Public ReadOnly Property Status As SilaDeskOpenStatus
        Get
            Return _status
        End Get
    End Property

    Public ReadOnly Property StatusLine As String
        Get
            ' Only the two failure statuses carry a message; Ok and any other status give an empty
            ' line.
            If _status = SilaDeskOpenStatus.NoSnapshot Then Return NoSnapshotLine
            If _status = SilaDeskOpenStatus.StoreUnavailable Then Return StoreUnavailableLine
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property Snapshot As VelratoOfflineSnapshot
        Get
            Return _snapshot
        End Get
    End Property

    Public ReadOnly Property Session As SilaOfflineSession
        Get
            Return _session
        End Get
    End Property

    Public ReadOnly Property UserNo As Long
        Get
            Return _userNo
        End Get
    End Property

    Public ReadOnly Property DeviceCode As String
        Get
            Return _device
        End Get
    End Property

    ''' <summary>
    ''' Shared by every controller and writable from within the assembly, so changing it affects all
    ''' instances at once.
    ''' </summary>
    Friend Shared CountPartLines As Integer = 10000

    ''' <summary>
    ''' Maps server reason codes to the Arabic messages shown to the user. Keys compare ordinally,
    ''' so a code matches only in its exact case.
    ''' </summary>
    Private Shared ReadOnly ReasonTexts As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"WEB_DISABLED", "سيلا ويب متوقف لهذه الشركة."},
        {"WEB_USER_NOT_ENABLED", "المستخدم غير مفعّل للدخول من الويب."},
        {"WEB_INVALID_ENVELOPE", "بيانات المستند غير مكتملة."},
        {"WEB_KIND_NOT_AVAILABLE", "هذا النوع من المستندات غير متاح من الويب بعد."},
        {"WEB_PERMISSION_DENIED", "صلاحيات المستخدم في سيلا لا تسمح بحفظ هذا المستند."},
        {"WEB_SHEET_NOT_ALLOWED", "هذا الدفتر غير مسموح للمستخدم في صلاحيات سيلا."},
        {"WEB_SHEET_REQUIRED", "الدفتر غير محدد."},
        {"WEB_ACCOUNT_UNAVAILABLE", "الحساب غير متاح لهذا المستند."},
        {"WEB_ACCOUNT_OUTSIDE_BOOK", "الحساب خارج حسابات الدفتر المسموحة في سيلا."},
        {"WEB_CASH_SALE_WITHOUT_ACCOUNT_ONLY", "البيع النقدي لزبون بلا حساب فقط."},
        {"WEB_CURRENCY_MISMATCH", "عملة المستند لا تطابق عملة الحساب."},
        {"WEB_STORE_NOT_ALLOWED", "المخزن غير متاح للمستخدم."},
        {"WEB_LINES_REQUIRED", "لا يوجد سطر في المستند."},
        {"WEB_DUPLICATE_LINE", "سطر مكرر في المستند."},
        {"WEB_ITEM_OR_UNIT_UNAVAILABLE", "الصنف أو الوحدة غير متاح."},
        {"WEB_ITEM_SALE_STOPPED", "بيع هذا الصنف موقوف في سيلا."},
        {"WEB_ITEM_MOVEMENT_STOPPED", "حركة هذا الصنف موقوفة في سيلا."},
        {"WEB_PRICE_NOT_ALLOWED", "السعر يختلف عن السعر المسموح للمستخدم."},
        {"WEB_DISCOUNT_EXCEEDS_LIMIT", "الخصم أكبر من المسموح للمستخدم."},
        {"WEB_INSUFFICIENT_STOCK", "الكمية أكبر من رصيد المخزن."},
        {"WEB_CREDIT_LIMIT", "الحساب تجاوز سقف التعامل المحدد لمجموعته في سيلا."},
        {"WEB_OPEN_SHIFT_REQUIRED", "المستخدم بلا وردية مفتوحة."},
        {"WEB_FISCAL_DATABASE_LOCKED", "السنة المالية مقفلة."},
        {"WEB_AMOUNT_REQUIRED", "المبلغ غير مكتوب."},
        {"WEB_AMOUNT_INVALID", "المبلغ غير صحيح."},
        {"WEB_ID_REQUIRED", "حقل مطلوب غير موجود."},
        {"WEB_ID_INVALID", "قيمة غير صحيحة."},
        {"WEB_TEXT_INVALID", "نص أطول من المسموح أو غير صحيح."},
        {"WEB_COST_CENTER_REQUIRED", "مركز التكلفة مطلوب في إعدادات النظام."},
        {"WEB_ACCOUNT_NATURE", "طبيعة الحساب لا تسمح بهذا الطرف."},
        {"WEB_RATE_CHANGED", "تغيّر سعر الصرف."},
        {"WEB_BOOK_CURRENCY_LOCKED", "عملة هذا الدفتر ثابتة في سيلا."},
        {"WEB_SERIAL_COUNT", "عدد الأرقام التسلسلية لا يطابق الكمية."},
        {"WEB_SERIAL_DUPLICATE", "رقم تسلسلي مكرر في الفاتورة."},
        {"WEB_DESKTOP_SERIAL_UNAVAILABLE", "الرقم التسلسلي بيع من قبل أو غير موجود في المخزن. حُفظ المستند منتظرًا المراجعة."},
        {"WEB_DESKTOP_SERIAL_IN_STOCK", "الرقم التسلسلي موجود في المخزن من قبل. حُفظ المستند منتظرًا المراجعة."},
        {"WEB_DESKTOP_SERIAL_NOT_SOLD", "الرقم التسلسلي لم يُبع من قبل. حُفظ المستند منتظرًا المراجعة."},
        {"WEB_OFFLINE_DUPLICATE", "المستند وصل إلى سيلا من قبل، ولم يُكرَّر."},
        {"WEB_OFFLINE_REF_CONFLICT", "رقم هذا المستند استُعمل من قبل لمستند آخر من الجهاز نفسه، فلم يُحفظ. راجعه في مركز المزامنة."},
        {"WEB_DESKTOP_DISABLED", "العمل دون اتصال غير مفعّل لهذه الشركة."},
        {"WEB_DESKTOP_DEVICE_INVALID", "هذا الجهاز غير مجهّز للعمل دون اتصال. جهّزه من الإعدادات."},
        {"WEB_DESKTOP_DEVICE_STOPPED", "أوقف المدير هذا الجهاز. المستند محفوظ هنا للمراجعة ولم يُرحَّل."},
        {"WEB_DESKTOP_SEAL_INVALID", "ملف هذا المستند تغيّر بعد تسجيله، فلم يُحفظ. راجعه مع المدير."},
        {"WEB_DESKTOP_VOID_AFTER_POST", "طُلب إلغاء هذا المستند بعد ترحيله. راجعه المحاسب."},
        {"WEB_DESKTOP_VOID_TARGET_MISSING", "المستند المطلوب إلغاؤه لم يصل من هذا الجهاز."},
        {"WEB_DESKTOP_VOIDED", "أُلغي هذا المستند على الجهاز قبل إرساله."},
        {"WEB_DESKTOP_PERIOD_LOCKED", "تاريخ المستند في فترة مقفلة. حُفظ منتظرًا المراجعة."},
        {"WEB_DESKTOP_DATE_FUTURE", "تاريخ المستند بعد تاريخ اليوم. حُفظ منتظرًا المراجعة."},
        {"WEB_DESKTOP_CLOCK_DRIFT", "ساعة الجهاز تختلف عن ساعة الخادم. راجع تاريخ المستند."},
        {"WEB_DESKTOP_USER_STOPPED", "المستخدم موقوف الآن. حُفظ المستند منتظرًا المراجعة."},
        {"WEB_DESKTOP_NO_SHIFT", "لا توجد وردية مفتوحة للمستخدم. حُفظ المستند منتظرًا المراجعة."},
        {"WEB_DESKTOP_FREE_DOCUMENT", "كل أصناف المستند دون سعر. راجعه واعتمده من شاشته."},
        {"WEB_DESKTOP_MARBLE_REVIEW", "تفاصيل الرخام لم تُكتب على الفاتورة. افتحها من شاشتها وأدخل المقاسات ثم اعتمدها."},
        {"WEB_DESKTOP_SLAB_MISSING", "لوح هذا السطر لم يصل إلى الشركة بعد. اختر اللوح على السطر من شاشة الفاتورة ثم اعتمدها."},
        {"WEB_DESKTOP_SLAB_SOLD", "لوح هذا السطر بيع في فاتورة أخرى معتمدة. راجع الفاتورتين ثم اعتمد."},
        {"WEB_DESKTOP_SLAB_QUANTITY", "كمية سطر اللوح لا تساوي مقاساته. صحّح الكمية أو المقاسات ثم اعتمد الفاتورة."},
        {"WEB_MARBLE_REJECTED", "قيد مصنعيات الرخام لم يُكتب. راجع «إعدادات الرخام» ثم اعتمد الفاتورة."},
        {"WEB_DESKTOP_SAME_ACCOUNT", "الحساب نفسه في طرفي الإيصال. صحّحه من شاشة الإيصال ثم اعتمده."},
        {"WEB_DESKTOP_NEGATIVE_LINE", "سطر بسعر أو كمية سالبة لم يُكتب في المستند. راجعه من شاشته ثم اعتمده."},
        {"WEB_DESKTOP_COST_CENTER_RIGHT", "تغيير مركز التكلفة صلاحية لم تعد متاحة. حُفظ المستند بمركزه الافتراضي بانتظار الاعتماد."},
        {"WEB_DESKTOP_PROJECT_RIGHT", "تغيير مشروع المستند صلاحية لم تعد متاحة. حُفظ المستند بلا مشروع بانتظار الاعتماد."},
        {"WEB_DESKTOP_BRANCH_RIGHT", "تغيير فرع المستند صلاحية لم تعد متاحة. حُفظ المستند على فرع الجلسة بانتظار الاعتماد."},
        {"WEB_DESKTOP_APPLY_FAILED", "تعذّر تطبيق التعديل في الشركة؛ أعد المحاولة أو راجعه."},
        {"WEB_DESKTOP_KIND_RIGHT", "وصل المستند محفوظًا. هذا النوع من المستندات ليس لك الآن في الشركة، ويعتمده المحاسب."},
        {"WEB_DESKTOP_POSTING_REFUSED", "وصل المستند محفوظًا ولم يُرحَّل. يراجعه المحاسب في الشركة."},
        {"WEB_DESKTOP_INVOICE_WAITING", "فاتورة هذا الإيصال بانتظار الاعتماد. يُعتمد الإيصال بعدها."},
        {"WEB_DESKTOP_INVOICE_MISSING", "فاتورة هذا الإيصال لم تصل بعد. حُفظ الإيصال منتظرًا المراجعة."},
        {"WEB_DESKTOP_DEMAND_LINK", "فاتورة البيع المربوطة بالمنتج لم تصل بعد. حُفظت المذكرة منتظرة المراجعة."},
        {"WEB_DESKTOP_WAITS_EXPENSE", "إيصالات مصاريف المذكرة لم تصل كلها بعد. تُعتمد المذكرة عند وصولها."},
        {"WEB_MANUFACTURING_REVIEW", "تكلفة فاتورة التصنيع تحتاج مراجعة في الشركة قبل اعتمادها."},
        {"WEB_MANUFACTURING_BLOCKED", "فاتورة التصنيع محفوظة وتنتظر مراجعة تكلفتها في الشركة."},
        {"WEB_MANUFACTURING_REJECTED", "لم تُحفظ فاتورة التصنيع في الشركة. تُراجَع من مركز المزامنة."},
        {"WEB_DESKTOP_NUMBER_USED", "رقم المستند مستعمل في الشركة. راجعه ثم اعتمده."},
        {"WEB_BOOK_ON_LOAN", "الدفتر مع فرع الآن. أعد المحاولة بعد رجوع الفرع."},
        {"WEB_BOOK_CASH_ONLY", "هذا الدفتر للبيع النقدي فقط."},
        {"WEB_BOOK_CREDIT_ONLY", "هذا الدفتر للبيع الآجل فقط."},
        {"WEB_CARD_SALE_WITHOUT_ACCOUNT_ONLY", "البيع بالبطاقة لزبون بلا حساب فقط."},
        {"WEB_DESKTOP_CURRENCY_ORDER", "إذن العملة محفوظ معلّقًا. تُحسب تكلفته ومتوسط العملة عند اعتماده بترتيبه."},
        {"WEB_DESKTOP_APPROVE_ORDER", "ينتظر اعتماد مستند سابق له."},
        {"WEB_DESKTOP_APPROVE_RIGHT", "وصل المستند محفوظًا. اعتماد هذا النوع ليس لك الآن، ويعتمده المحاسب."},
        {"WEB_DOCUMENT_CHANGED", "تغيّر المستند في الشركة. يراجعه المحاسب."},
        {"WEB_DESKTOP_COUNT_DRAFT", "مذكرة الجرد محفوظة مسودة بانتظار الاعتماد."},
        {"WEB_DESKTOP_COUNT_MOVED", "تحرّكت أصناف من هذا الجرد في المخزن بعد العد. يراجعها المحاسب في مذكرة الجرد."},
        {"WEB_DESKTOP_COUNT_NOT_APPROVED", "وصلت مذكرة الجرد وبقيت مسودة، ولم تُعتمد. يعتمدها المحاسب بعد المراجعة."},
        {"WEB_DESKTOP_SETTLEMENT_BALANCE", "التسوية محفوظة معلّقة على رصيد الخزينة يوم وصولها. راجع العجز والزيادة قبل اعتمادها."},
        {"WEB_SETTLEMENT_CASHBOX_REQUIRED", "لا توجد خزينة لهذا المستخدم في سيلا. راجع المحاسب."},
        {"WEB_SETTLEMENT_SETUP", "حسابات التسوية غير مضبوطة في سيلا. راجع المحاسب."},
        {"WEB_COUNT_REJECTED", "لم تُحفظ مذكرة الجرد. راجع الأصناف في شاشة مذكرة الجرد."},
        {"WEB_DESKTOP_SHIFT_ALREADY_OPEN", "كانت لك وردية مفتوحة في الشركة، فبقيت المبيعات عليها."},
        {"WEB_DESKTOP_SHIFT_COUNTED", "وصل الإقفال، والوردية باقية مفتوحة حتى يراجعها المدير."},
        {"WEB_DESKTOP_SHIFT_NOT_OPENED", "الوردية لم تُفتح في الشركة. يراجعها المدير."},
        {"WEB_DESKTOP_SHIFT_NOT_CURRENT", "الوردية أُقفلت أو تغيّرت في الشركة. يراجعها المدير."},
        {"WEB_DESKTOP_SHIFT_DOCS_MISSING", "لم تصل كل مستندات الوردية أو لم يُحفظ بعضها. يراجعها المدير."},
        {"WEB_DESKTOP_SHIFT_DOCS_WAITING", "في الوردية مستندات بانتظار الاعتماد. يقفلها المدير بعد اعتمادها."},
        {"WEB_DESKTOP_SHIFT_LATE_DOCS", "حُفظت مستندات في الوردية بعد وقت الإقفال. يقفلها المدير."},
        {"WEB_SHIFT_NOT_EMPLOYEE", "المستخدم ليس موظف وردية في سيلا."},
        {"WEB_SHIFT_CASHBOX_REQUIRED", "لا توجد خزينة لهذا المستخدم في سيلا. راجع المحاسب."},
        {"WEB_SHIFT_ALREADY_OPEN", "لك وردية مفتوحة من قبل."},
        {"WEB_SHIFT_CLOSE_UNKNOWN", "لم تتأكد نتيجة إقفال الوردية. يراجعها المدير."},
        {"WEB_OFFLINE_DEPENDENCY", "ينتظر وصول البطاقة الجديدة (عميل أو صنف) أولًا."},
        {"WEB_OFFLINE_DEPENDENCY_FAILED", "البطاقة الجديدة التي يذكرها المستند لم تُقبل، أو لم توجد وحدتها."},
        {"WEB_ORDER_REQUIRED_IN_DESKTOP", "إعدادات سيلا تُلزم بأمر بيع أو شراء قبل الفاتورة."},
        {"WEB_ORDER_REQUIRED", "الرجاء اختيار أمر بيع/ شراء أولاً."},
        {"WEB_COMMISSION_IN_DESKTOP", "للصنف عمولة تُسجَّل من برنامج سيلا."},
        {"WEB_GIFT_IN_DESKTOP", "للصنف هدية تُضاف من برنامج سيلا."},
        {"WEB_CARD_AMOUNT_INVALID", "مبلغ البطاقة غير صحيح."},
        {"WEB_ACCOUNT_REQUIRED", "الحساب أو المورد مطلوب في هذا المستند."},
        {"WEB_JOURNAL_NOT_BALANCED", "القيد غير متوازن."},
        {"WEB_JOURNAL_LINE_SIDE", "في كل سطر جانب واحد فقط: مدين أو دائن."},
        {"WEB_NOTE_REQUIRED", "بيان القيد غير مكتوب."},
        {"WEB_TRANSFER_SAME_STORE", "المخزن المنقول إليه هو نفسه المنقول منه."},
        {"WEB_PRICE_REQUIRED", "سعر الصنف غير مكتوب."},
        {"WEB_PRICE_TYPE_UNSUPPORTED", "نوع سعر هذا الصنف يُحدَّد من برنامج سيلا."},
        {"WEB_DISCOUNT_NOT_ALLOWED", "هذا النوع من المستندات لا يقبل خصمًا."},
        {"WEB_SERIAL_OR_EXPIRY_REQUIRED", "للصنف رقم تسلسلي أو تاريخ صلاحية يُدخلان من برنامج سيلا."},
        {"WEB_ITEM_OUTSIDE_BOOK", "الصنف خارج أصناف هذا الدفتر."},
        {"WEB_ITEM_REPEATED", "الصنف مكرر في المستند."},
        {"WEB_QUANTITY_REQUIRED", "الكمية غير مكتوبة."},
        {"WEB_ACCOUNT_NAME_REQUIRED", "اسم الحساب غير مكتوب."},
        {"WEB_ITEM_NAME_REQUIRED", "اسم الصنف غير مكتوب."},
        {"WEB_CATEGORY_NAME_REQUIRED", "اسم الفئة غير مكتوب."},
        {"WEB_ITEM_NAME_TAKEN", "يوجد صنف بالاسم نفسه، فلم يُنشأ صنف جديد."},
        {"WEB_ACCOUNT_NAME_TAKEN", "يوجد حساب بالاسم نفسه، فلم يُنشأ حساب جديد."},
        {"WEB_ACCOUNT_EXISTS_HIDDEN", "يوجد حساب مخفي بالاسم نفسه."},
        {"WEB_CATEGORY_NAME_TAKEN", "توجد فئة بالاسم نفسه."},
        {"WEB_CATEGORY_PARENT_UNAVAILABLE", "الفئة الأم غير متاحة."},
        {"WEB_RECEIPT_OVER_BALANCE", "مبلغ الإيصال أكبر من رصيد الحساب."}}

    ''' <summary>
    ''' Taken in Load from the store's device state. It stays False when Load stopped before
    ''' reaching that step.
    ''' </summary>
    Public ReadOnly Property Stopped As Boolean
        Get
            Return _stopped
        End Get
    End Property

    Public ReadOnly Property SeesPrices As Boolean
        Get
            ' False whenever no snapshot was loaded, so a failed open sees no prices.
            Return _snapshot IsNot Nothing AndAlso _snapshot.User.CanSeePrice
        End Get
    End Property

    Public ReadOnly Property SeesStock As Boolean
        Get
            ' AndAlso binds tighter than OrElse, so this is True when the snapshot grants the
            ' profit-report right, or whenever SeesPrices is True. Anyone who sees prices
            ' therefore also sees stock.
            Return _snapshot IsNot Nothing AndAlso _snapshot.Can("inventory.profitreport.access") OrElse
                   SeesPrices
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing once disposed or when no store can be opened. Each owned store it returns
    ''' adds one to _busy, which one ReleaseSoon must balance. An external store is returned without
    ''' counting.
    ''' </summary>
    Private Function AcquireStore() As VelratoOfflineStore
        SyncLock _gate
            If _disposed Then Return Nothing
            If _external IsNot Nothing Then Return _external
            ' Stops a pending idle release, so the store cannot be closed under this caller while
            ' it works.
            If _lease IsNot Nothing Then _lease.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
            If _store IsNot Nothing Then
                _busy += 1
                Return _store
            End If
            ' Only an InUse result is retried, for up to three attempts, each waiting up to 2500
            ' ms for the mutex. Any other failure ends the loop at once.
            For attempt = 1 To 3
                Dim reason As String = String.Empty
                ' StoreClock, when set, replaces the default UTC clock for the store.
                Dim clock As Func(Of DateTime) = If(StoreClock, Function() DateTime.UtcNow)
                Dim result As SilaOfflineOpenResult = Nothing
                Dim machineHash = SilaOfflineDesk.MachineHash()
                ' Without a machine hash or company key the store cannot be addressed, so the
                ' method returns without further attempts.
                If String.IsNullOrEmpty(machineHash) OrElse String.IsNullOrEmpty(_companyKey) Then Return Nothing
                result = VelratoOfflineStore.Open(_rootFolder, _companyKey, machineHash, clock,
                                               New SilaOfflineStoreOptions With {.MutexWaitMs = 2500})
                ' A store that opens but is not provisioned counts as a failure and is closed
                ' below.
                If result.Status = VelratoOfflineOpenStatus.Ok AndAlso result.Store IsNot Nothing AndAlso
                   result.Store.IsProvisioned Then
                    _store = result.Store
                    _busy += 1
                    Return _store
                End If
                ' Closes a rejected handle so it is not left open between attempts.
                If result.Store IsNot Nothing Then result.Store.Dispose()
                If result.Status <> VelratoOfflineOpenStatus.InUse Then Exit For
            Next
            Return Nothing
        End SyncLock
    End Function

    ''' <summary>
    ''' Decrements the busy count and never takes it below zero. At zero it arms or re-arms the
    ''' one-shot timer, so the store closes after LeaseIdleMilliseconds without use; a later
    ''' AcquireStore stops that timer. With an external store, or no owned store, nothing changes.
    ''' </summary>
    Private Sub ReleaseSoon()
        SyncLock _gate
            If _external IsNot Nothing OrElse _store Is Nothing Then Return
            If _busy > 0 Then _busy -= 1
            If _busy > 0 Then Return
            If _lease Is Nothing Then
                _lease = New Threading.Timer(AddressOf ReleaseNow, Nothing, LeaseIdleMilliseconds,
                                             Threading.Timeout.Infinite)
            Else
                _lease.Change(LeaseIdleMilliseconds, Threading.Timeout.Infinite)
            End If
        End SyncLock
    End Sub

    Private Sub ReleaseNow(state As Object)
        SyncLock _gate
            ' A timer tick that races with a new acquisition sees _busy above zero and leaves the
            ' store open. After Dispose, the store closes even while still counted busy.
            If _busy > 0 AndAlso Not _disposed Then Return
            If _store IsNot Nothing Then
                ' Errors while closing are swallowed, so neither the timer thread nor Dispose
                ' throws from here; the handle is cleared either way.
                Try
                    _store.Dispose()
                Catch
                End Try
                _store = Nothing
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Marks the controller disposed first so AcquireStore refuses new work, stops the timer, then
    ''' closes the owned store right away.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock _gate
            _disposed = True
            If _lease IsNot Nothing Then
                _lease.Dispose()
                _lease = Nothing
            End If
        End SyncLock
        ' Called after leaving the lock; ReleaseNow takes _gate itself and closes the store
        ' regardless of the busy count because _disposed is now True.
        ReleaseNow(Nothing)
    End Sub

    ''' <summary>
    ''' Nothing is allowed without a snapshot. Card and shift modes depend on the kind right; every
    ''' other mode needs at least one book.
    ''' </summary>
    Public Function ModeAllowed(mode As SilaDeskMode) As Boolean
        If _snapshot Is Nothing Then Return False
        If IsCardMode(mode) Then Return HasKindRight(mode)
        If IsShiftMode(mode) Then Return HasKindRight(mode)
        Return Books(mode).Count > 0
    End Function

    Public Shared Function IsShiftMode(mode As SilaDeskMode) As Boolean
        Return mode = SilaDeskMode.ShiftOpen OrElse mode = SilaDeskMode.ShiftClose
    End Function

    ''' <summary>
    ''' String form of IsShiftMode, for kind codes held as text.
    ''' </summary>
    Public Shared Function IsShiftKind(kind As String) As Boolean
        Return kind = "shift.open" OrElse kind = "shift.close"
    End Function

    ''' <summary>
    ''' Twelve line-document modes, each of which EngineKind maps to a non-zero kind.
    ''' </summary>
    Public Shared ReadOnly OtherLineModes As SilaDeskMode() = {
        SilaDeskMode.PurchaseInvoice, SilaDeskMode.PurchaseReturn, SilaDeskMode.PurchaseQuotation,
        SilaDeskMode.PurchaseOrder, SilaDeskMode.SaleQuotation, SilaDeskMode.SupplyOrder,
        SilaDeskMode.StockTransfer, SilaDeskMode.StockIssue, SilaDeskMode.StockReceipt,
        SilaDeskMode.StockOpening, SilaDeskMode.StockCount, SilaDeskMode.ItemStocktake}

    Public Shared Function IsCurrencyMode(mode As SilaDeskMode) As Boolean
        Return mode = SilaDeskMode.CurrencyPurchase OrElse mode = SilaDeskMode.CurrencySale
    End Function

    '''<summary>رقم نوع المستند في محرك سيلا؛ صفر لما سواها.</summary>
    Public Shared Function EngineKind(mode As SilaDeskMode) As Integer
        ' Journal and both settlement modes share kind 11. Any mode not listed here, including
        ' ShiftOpen and ShiftClose, returns 0.
        Select Case mode
            Case SilaDeskMode.Sale : Return 1
            Case SilaDeskMode.SaleReturn : Return 3
            Case SilaDeskMode.Collection : Return 8
            Case SilaDeskMode.Payment : Return 9
            Case SilaDeskMode.PurchaseInvoice : Return 2
            Case SilaDeskMode.PurchaseReturn : Return 4
            Case SilaDeskMode.PurchaseQuotation : Return 13
            Case SilaDeskMode.PurchaseOrder : Return 18
            Case SilaDeskMode.SaleQuotation : Return 5
            Case SilaDeskMode.SupplyOrder : Return 17
            Case SilaDeskMode.StockTransfer : Return 10
            Case SilaDeskMode.StockIssue : Return 15
            Case SilaDeskMode.StockReceipt : Return 16
            Case SilaDeskMode.StockOpening : Return 6
            Case SilaDeskMode.Journal : Return 11
            Case SilaDeskMode.CurrencyPurchase : Return 19
            Case SilaDeskMode.CurrencySale : Return 20
            Case SilaDeskMode.Voucher : Return 25
            Case SilaDeskMode.StockCount : Return 24
            Case SilaDeskMode.ItemStocktake : Return 7
            Case SilaDeskMode.CashSettlement, SilaDeskMode.CardSettlement : Return 11
            Case SilaDeskMode.Transfer : Return 12
            Case Else : Return 0
        End Select
    End Function

End Class
