''' <summary>
''' النواة المكتبية للعمل دون اتصال. تحفظ المستند في مخزن الجهاز الحالي حصراً ولا تلمس
''' قاعدة الشركة.
''' </summary>
Partial Public NotInheritable Class SilaOfflineDeskController
    Implements IDisposable

    ' أسطر البداية: تشرح للمستخدم لماذا لا تعمل الشاشة.
    Public Const NoSnapshotLine As String = "لا توجد بيانات محفوظة لهذا المستخدم على هذا الجهاز. يلزم اتصال واحد لتحميلها."
    ''' <summary>
    ''' Every Public Const here is a compile-time constant, so .NET copies its value into any
    ''' assembly that references it; changing a text means rebuilding those callers as well, not
    ''' just this class.
    ''' </summary>
    Public Const StoreUnavailableLine As String = "تعذر فتح مستندات هذا الجهاز الآن. أغلق أي نافذة أخرى للعمل دون اتصال وحاول مرة أخرى."
    Public Const StoppedLine As String = "أوقف المدير هذا الجهاز عن العمل دون اتصال. مستنداتك محفوظة. راجع المدير."
    ''' <summary>
    ''' A composite format string with one placeholder. String.Format(DaysLeftFormat, 4) puts 4
    ''' where {0} stands, giving the sentence with "4" as the count of remaining days.
    ''' </summary>
    Public Const DaysLeftFormat As String = "بقي {0} يومًا للعمل دون إنترنت. اتصل بالإنترنت مرة قبل انتهائها."

    ' أسطر البيع: صريحة ومفهومة، لا تسرّب التفاصيل.
    Public Const NoLinesLine As String = "أضف صنفًا واحدًا على الأقل قبل الحفظ."
    ''' <summary>
    ''' This line and the next differ only in the document kind they name. Both ask for a named
    ''' customer rather than the walk-in text held in WalkInName.
    ''' </summary>
    Public Const CreditNeedsCustomerLine As String = "البيع الآجل يحتاج عميلًا مسمّى. اختر العميل أو غيّر الدفع إلى نقدي."
    Public Const ReturnNeedsCustomerLine As String = "المرتجع على الحساب يحتاج عميلًا مسمّى. اختر العميل."
    Public Const NoPaymentLine As String = "لا توجد طريقة دفع متاحة لك في هذا الدفتر. اختر دفترًا آخر أو راجع المدير."
    Public Const NoRightLine As String = "لا تملك صلاحية هذا النوع من المستندات. راجع المدير."
    Public Const NoBookLine As String = "اختر الدفتر."
    Public Const BookCashOnlyLine As String = "هذا الدفتر للبيع النقدي فقط."
    Public Const BookCreditOnlyLine As String = "هذا الدفتر للبيع الآجل فقط."
    Public Const StoreLine As String = "المخزن المحدد غير متاح لك. اختر مخزنًا آخر."
    Public Const NotSellableLine As String = "لا يمكن بيع هذا الصنف دون اتصال لهذا العميل. سعره يُحدَّد عند الاتصال."
    Public Const DiscountOverTotalLine As String = "الخصم أكبر من إجمالي المستند. صحّح الخصم."
    ''' <summary>
    ''' {0} sits just before a literal percent sign, so the value passed should be the bare number.
    ''' Passing 10 shows "(10%)"; passing "10%" would show the sign twice.
    ''' </summary>
    Public Const DiscountOverLimitFormat As String = "الخصم أكبر من الحد المسموح لك ({0}%). خفّض الخصم."
    Public Const OrderRequiredLine As String = "إعدادات الشركة تُلزم بأمر بيع قبل الفاتورة، ولا يمكن ذلك دون اتصال."
    Public Const CostCenterLine As String = "مركز التكلفة مطلوب في إعدادات الشركة، ولا يمكن تحديده دون اتصال."
    Public Const SerialLine As String = "هذا الصنف يحتاج أرقامًا تسلسلية، ولا يمكن بيعه دون اتصال."
    Public Const CurrencyLine As String = "عملة العميل لا تطابق عملة الدفتر. اختر دفترًا أو عميلًا آخر."
    Public Const QuantityLine As String = "الكمية يجب أن تكون أكبر من صفر."
    Public Const PriceLine As String = "السعر لا يكون أقل من صفر."
    Public Const PriceLockedLine As String = "سعر هذا الصنف ثابت ولا تملك صلاحية تغييره."
    Public Const ItemOutsideBookLine As String = "هذا الصنف خارج أصناف هذا الدفتر."
    Public Const ItemMovementStoppedLine As String = "حركة هذا الصنف موقوفة."
    Public Const ItemSaleStoppedLine As String = "بيع هذا الصنف موقوف."
    Public Const BarcodeUnknownLine As String = "الباركود غير موجود في بيانات هذا الجهاز."

    ' أسطر إيصال القبض.
    Public Const NoCustomerLine As String = "اختر العميل صاحب الإيصال."
    Public Const NoCashBoxLine As String = "اختر الخزنة التي استلمت المبلغ."
    Public Const AmountLine As String = "اكتب قيمة الإيصال أو الخصم."
    ''' <summary>
    ''' The receipt texts run in the order a form would be filled: customer, cash box, amount, then
    ''' the balance ceiling.
    ''' </summary>
    Public Const CeilingLine As String = "رصيد العميل لا يسمح بهذا القبض حسب حدّ مجموعته."

    ' سطر صريح لكل تحذير؛ يُراجَع المستند عند وصوله إلى الشركة.
    Public Const WarnStockLine As String = "الكمية المتاحة حسب آخر مزامنة أقل من المطلوب. سيراجَع المستند عند وصوله للشركة."
    ''' <summary>
    ''' Like WarnStockLine above, this is worded as a warning that the document goes on to be
    ''' reviewed later, not as a refusal.
    ''' </summary>
    Public Const WarnCreditLine As String = "رصيد العميل يتجاوز حده حسب آخر مزامنة. سيراجَع المستند عند وصوله."
    ''' <summary>
    ''' {0} is placed right after the Arabic word for "before" or "ago", so it expects a ready-made
    ''' span of time as text, such as a number of days with its unit.
    ''' </summary>
    Public Const WarnOldFormat As String = "آخر تحديث للبيانات كان قبل {0}. قد تكون الأسعار تغيّرت."
    ''' <summary>
    ''' The text tells the user the save time was already adjusted, so it reports a change that has
    ''' happened, not a request.
    ''' </summary>
    Public Const WarnClockLine As String = "ساعة الجهاز أقدم من آخر مستند سُجّل عليه. عدّلنا وقت الحفظ، وسيراجَع التاريخ عند الوصول."

    ' أسطر الحفظ.
    Public Const SavedFormat As String = "حُفظ المستند برقم {0}."
    ''' <summary>
    ''' Two placeholders: {0} is the document number and {1} the printer name, shown inside «»
    ''' quotes. It begins with the same words as SavedFormat, so the user still learns the number
    ''' when printing fails.
    ''' </summary>
    Public Const PrintFailedFormat As String = "حُفظ المستند برقم {0}. تعذرت الطباعة على «{1}»."
    Public Const SaveFailedLine As String = "تعذر حفظ المستند على هذا الجهاز. حاول مرة أخرى، وإن تكرر فراجع المدير."

    ' أسطر الإلغاء: صريحة وتنطق بالخطأ دون تسريب تفاصيل قاعدة البيانات.
    Public Const VoidNotMineLine As String = "لا يمكنك إلغاء مستند سجّله مستخدم آخر."
    Public Const VoidNotPendingLine As String = "هذا المستند أُرسل أو عولج، فلا يمكن إلغاؤه من هنا. راجع المحاسب."
    Public Const VoidAlreadyLine As String = "هذا المستند ملغى من قبل."
    Public Const VoidReasonLine As String = "اكتب سبب الإلغاء."
    ''' <summary>
    ''' The 200-character limit is literal text here, not taken from any constant, so changing the
    ''' limit means editing this sentence too.
    ''' </summary>
    Public Const VoidReasonLongLine As String = "سبب الإلغاء طويل. اختصره إلى 200 حرف."
    Public Const VoidReasonInvalidLine As String = "سبب الإلغاء يحتوي رموزًا غير مقبولة."
    Public Const VoidMissingLine As String = "لم يوجد هذا المستند على هذا الجهاز."
    Public Const VoidedLine As String = "أُلغي المستند. لن يُرسل إلى الشركة."


    ''' <summary>
    ''' A display name for the default printer. It is plain text, not a system printer name.
    ''' </summary>
    Public Const PrintDefaultPrinterName As String = "الطابعة الافتراضية"

    ' العميل النقدي: النص الظاهر للمستخدم.
    Public Const WalkInName As String = "زبون نقدي"

    Public Const SupplierRequiredLine As String = "اختر المورد."
    Public Const SupplierCeilingLine As String = "رصيد المورد لا يسمح بهذه الفاتورة حسب حدّ مجموعته."
    Public Const PurchasePriceUnknownLine As String = "لا يمكن إدخال هذا الصنف دون اتصال. سعره يُعرف عند الاتصال."
    Public Const ToStoreRequiredLine As String = "اختر المخزن الذي ستُنقل إليه البضاعة."
    Public Const SameStoreLine As String = "المخزن المنقول إليه هو نفسه المخزن المنقول منه. اختر مخزنًا آخر."
    Public Const PayAccountLine As String = "اختر الحساب الذي يُدفع له."
    Public Const TransferAccountLine As String = "اختر الحساب الذي يخرج منه المبلغ، غير الخزينة التي تستلمه."
    Public Const PayCeilingLine As String = "رصيد الحساب لا يسمح بهذا الدفع حسب حدّ مجموعته."
    Public Const JournalMinLinesLine As String = "القيد يحتاج سطرين على الأقل."
    Public Const JournalNoteLine As String = "اكتب بيان القيد."
    Public Const JournalAccountLine As String = "اختر الحساب في كل سطر."
    Public Const JournalSideLine As String = "في كل سطر اكتب مبلغًا مدينًا أو دائنًا، لا الاثنين معًا."
    ''' <summary>
    ''' Both journal formats take the missing amount as {0}. The debit text names the debit side as
    ''' the short one; the next line names the credit side.
    ''' </summary>
    Public Const JournalDebitMissingFormat As String = "القيد غير متوازن: ينقص {0} في الجانب المدين."
    Public Const JournalCreditMissingFormat As String = "القيد غير متوازن: ينقص {0} في الجانب الدائن."
    Public Const CardNameLine As String = "اكتب الاسم."
    Public Const CardItemUnitLine As String = "اكتب وحدة الصنف."
    Public Const CardLongLine As String = "أحد النصوص أطول من المسموح. اختصره."
    Public Const CardExistsLine As String = "يوجد بطاقة بالاسم نفسه. قد لا تُنشأ بطاقة جديدة عند الإرسال."
    Public Const CardPricePurposeLine As String = "الصنف الجديد لا رصيد له حتى يصل إلى الشركة، وسعره ما تكتبه هنا."
    ''' <summary>
    ''' {0} is the number of the document being edited. EditSavedFormat below takes the new number
    ''' first and the replaced number second.
    ''' </summary>
    Public Const EditLineFormat As String = "تعديل المستند {0}"
    Public Const EditSavedFormat As String = "حُفظ التعديل برقم {0} بدل {1}."
    ''' <summary>تنبيه الفتح: المستند المُرسل يُعدَّل من البرنامج الكامل بعد وصوله.</summary>
    Public Const EditSentLine As String = "أُرسل المستند. يُعدَّل من سيلا بعد وصوله."
    ''' <summary>
    ''' This differs from EditSentLine: here the original was sent after editing began but before
    ''' the edit was saved.
    ''' </summary>
    Public Const EditOriginalSentLine As String = "أُرسل المستند الأصلي قبل حفظ التعديل. عدّله من سيلا."
    ''' <summary>تنبيه الفتح: المستند غير مسجّل باسم هذا المستخدم.</summary>
    Public Const EditNotMineLine As String = "لا يمكنك تعديل مستند سجّله مستخدم آخر."
    ''' <summary>تنبيه الفتح: المستند ملغى لا يُعدَّل.</summary>
    Public Const EditVoidedLine As String = "هذا المستند ملغى، فلا يُعدَّل."
    Public Const EditCardUsedLine As String = "هذه البطاقة مذكورة في مستندات سُجّلت بعدها، فلا تُعدَّل هنا. عدّلها من سيلا بعد وصولها."
    Public Const EditItemGoneLine As String = "صنف من المستند لم يعد في بيانات هذا الجهاز، فحُذف سطره. أضفه من جديد إن لزم."
    Public Const EditUnitGoneLine As String = "وحدة أحد الأصناف لم تعد في بيانات هذا الجهاز، فأُخذت وحدته الأساسية بسعرها الحالي."
    ''' <summary>تنبيه حفظ التعديل في قائمة المستندات: الرقم الجديد بعد الإلغاء وإعادة الإدخال محليًا.</summary>
    Public Const EditedStateFormat As String = "عُدّل برقم {0}"
    Public Const CurrencyAccountLine As String = "اختر حساب العملة الذي استلم العملة المشتراة."
    Public Const CurrencySaleAccountLine As String = "اختر حساب العملة الذي سُحبت منه العملة المباعة."
    Public Const QuantityAmountLine As String = "اكتب كمية العملة المشتراة."
    Public Const QuantitySaleLine As String = "اكتب كمية العملة المباعة."
    Public Const RateMissingLine As String = "لا يوجد سعر صرف لهذه العملة في بيانات الجهاز. اطلب من المحاسب تسجيله ثم حدّث البيانات."
    ''' <summary>
    ''' The "four decimal places" in the text is literal and is not tied to any constant in this
    ''' class.
    ''' </summary>
    Public Const RateTypeLine As String = "اكتب سعر صرف أكبر من صفر (أربع خانات عشرية على الأكثر)."
    Public Const CurrencyBookLine As String = "عملة الحساب لا تطابق عملة هذا الدفتر. اختر حسابًا آخر."
    Public Const CashBoxSameLine As String = "الخزنة هي حساب العملة نفسه. اختر خزنة أخرى."
    Public Const CurrencyWaitLine As String = "يصل إذن شراء العملة إلى الشركة معلّقًا، ويعتمده المحاسب بترتيبه من «مركز المزامنة» أو من شاشته."
    Public Const CurrencySaleWaitLine As String = "يصل إذن بيع العملة إلى الشركة معلّقًا، ويحسب سيلا ربحه أو خسارته من تكلفة العملة عند اعتماد المحاسب بترتيبه."
    Public Const HeaderAccountLine As String = "اختر الحساب الرئيسي للسند."
    Public Const HeaderFixedLine As String = "الحساب الرئيسي ثابت في هذا الدفتر."
    Public Const VoucherLinesLine As String = "أضف سطرًا واحدًا على الأقل."
    Public Const VoucherHeaderLineLine As String = "لا يُكتب سطر على الحساب الرئيسي نفسه؛ سطره يُحسب تلقائيًا."
    Public Const VoucherGroupLine As String = "أحد الحسابات خارج مجموعة الحسابات المحددة لهذا الدفتر."
    ''' <summary>
    ''' {0} receives the account's display name, which is shown inside «» quotes.
    ''' </summary>
    Public Const VoucherNatureFormat As String = "طبيعة الحساب «{0}» لا تقبل هذا الجانب."
    Public Const CountServiceLine As String = "الخدمات لا تُجرد."
    Public Const CountAgainLine As String = "الصنف معدود في هذه المذكرة. اكتب كميته من جديد فتحل محل السابقة."
    Public Const CountQuantityLine As String = "الكمية المعدودة لا تكون سالبة."
    Public Const CountWaitLine As String = "تصل مذكرة الجرد إلى الشركة مسودة، ويرحّلها المحاسب من «مركز المزامنة» أو من شاشة مذكرة الجرد."
    Public Const CountNotInStoreLine As String = "الصنف غير متاح في مخزن الجرد الحالي."
    Public Const CountNewItemLine As String = "هذا الصنف جديد ولم يصل إلى الشركة بعد، فلا رصيد له ليُجرد."
    ''' <summary>
    ''' {0} is the item's name in «» quotes. The sentence offers two ways out: enter a date or set
    ''' the quantity to zero.
    ''' </summary>
    Public Const CountExpiryNeededFormat As String = "اكتب تاريخ صلاحية الصنف «{0}»، أو اجعل كميته صفرًا."
    Public Const CountExpiryTwiceLine As String = "هذا التاريخ معدود للصنف نفسه في سطر آخر."
    Public Const CountNothingLine As String = "اكتب الكمية المعدودة لصنف واحد على الأقل."
    Public Const CountApproveWaitLine As String = "تُرحَّل مذكرة الجرد عند وصولها إلى الشركة. وإن لم يكتمل عدّ المخزن هناك بقيت مسودة بانتظار الترحيل."
    Public Const CountIncompleteFormat As String = "بقي {0} من أصناف المخزن بلا عدّ. تصل المذكرة مسودة ولا تُرحَّل حتى يكتمل العدّ."
    ''' <summary>
    ''' Worded as a yes/no question, so it suits a confirmation prompt. {0} is the count of
    ''' uncounted items that would be set to zero.
    ''' </summary>
    Public Const CountZeroAskFormat As String = "سيُحسب {0} من الأصناف غير المعدودة بكمية صفر. هل تريد المتابعة؟"
    Public Const CountZeroNoneLine As String = "لا توجد أصناف غير معدودة في القائمة. اختر «كل أصناف المخزن» أو فئة أولًا."
    ''' <summary>
    ''' Three placeholders: {0} is the number of parts, {1} the first document number and {2} the
    ''' last. With 3, 41, 43 it reads as three parts numbered 41 to 43.
    ''' </summary>
    Public Const CountPartsFormat As String = "حُفظت المذكرة في {0} أجزاء بالأرقام من {1} إلى {2}، وتجتمع في مذكرة واحدة عند الشركة."
    Public Const CountBigEditLine As String = "هذه المذكرة كبيرة. احفظها كما كانت، وأكمل العدّ في مذكرة جديدة فتجتمعان في مذكرة واحدة عند الشركة."
    ''' <summary>
    ''' Starts with a space so it can be appended straight after another text without extra spacing.
    ''' </summary>
    Public Const CountApprovedMark As String = " (ترحيل عند الوصول)"
    Public Const CountScopeCountedText As String = "المعدود فقط"
    Public Const CountScopeAllText As String = "كل أصناف المخزن"
    ''' <summary>
    ''' A one-character marker, separate from the two display texts above. Comparing against it
    ''' rather than against the Arabic wording keeps the check independent of what the user sees.
    ''' </summary>
    Public Const CountScopeAll As String = "*"
    Public Const DeliveredLine As String = "اكتب المبلغ المسلَّم، أكبر من صفر."
    Public Const RemainingLine As String = "الباقي في الدرج لا يكون سالبًا."
    Public Const SettlementWaitLine As String = "تصل التسوية إلى الشركة معلّقة، ويرحّلها المحاسب بعد مراجعة العجز والزيادة."
    Public Const ApprovedArriveLine As String = "اعتمدتَه هنا، وسيُعتمد تلقائيًا عند وصوله إلى الشركة."
    Public Const ShiftAlreadyOpenLine As String = "توجد وردية مفتوحة. أقفلها أولًا."
    Public Const ShiftNoneOpenLine As String = "لا توجد وردية مفتوحة لإقفالها."
    Public Const ShiftOpeningLine As String = "اكتب افتتاح الخزينة، صفرًا أو أكثر."
    Public Const ShiftCountedLine As String = "اكتب المبلغ المعدود، صفرًا أو أكثر."
    Public Const ShiftHasLaterLine As String = "سُجّلت مستندات بعد هذه الوردية، فلا تُعدَّل ولا تُلغى."
    Public Const EditAfterShiftLine As String = "سُجّل بعد هذا المستند إقفال وردية أو فتحها، فلا يُعدَّل. ألغِه وسجّله من جديد."
    Public Const ShiftOpenSavedLine As String = "تُفتح الوردية في الشركة بوقت فتحها هنا."
    Public Const ShiftCloseSavedLine As String = "تُقفل الوردية في الشركة بوقت إقفالها هنا إذا وصلت كل مستنداتها، وإلا يقفلها المدير."
    Public Const ShiftNeededLine As String = "لا توجد وردية مفتوحة. افتح وردية ليُسجَّل البيع فيها، أو تابع ويراجعه المدير."
    Public Const VoucherRateLine As String = "لا يوجد سعر صرف لعملة السند في بيانات الجهاز. اختر عملة الدفتر أو حدّث البيانات."
    ''' <summary>
    ''' {0} is the count of serials required and {1} the item name in «» quotes. SerialOverFormat
    ''' uses only the item name.
    ''' </summary>
    Public Const SerialCountFormat As String = "اختر {0} من الأرقام التسلسلية للصنف «{1}» قبل الحفظ."
    Public Const SerialOverFormat As String = "أرقام الصنف «{0}» التسلسلية أكثر من كميته. احذف رقمًا أو زد الكمية."
    Public Const SerialTwiceFormat As String = "الرقم التسلسلي {0} مكتوب في المستند من قبل."
    Public Const SerialLongLine As String = "الرقم التسلسلي أطول من المسموح. اختصره."
    Public Const SerialBelowLine As String = "الكمية أقل من عدد الأرقام التسلسلية المختارة. احذف رقمًا أولًا."
    Public Const WarnSerialUnknownLine As String = "هذا الرقم غير موجود في بيانات الجهاز. سيراجَع المستند عند وصوله."
    Public Const WarnSerialInStockLine As String = "هذا الرقم موجود في المخزن حسب بيانات الجهاز. سيراجَع المستند عند وصوله."
    Public Const SerialNotFoundLine As String = "هذا الرقم التسلسلي غير موجود في بيانات هذا الجهاز."
    Public Const WarnExpiryMissingFormat As String = "لم يُكتب تاريخ الصلاحية للصنف «{0}». سيُحفظ دون تاريخ."
    Public Const WarnFreeLineFormat As String = "لم يُكتب سعر للصنف «{0}». سيُحفظ دون سعر."

    ''' <summary>
    ''' Shared, so a single delegate serves every instance in the process. It starts as Nothing
    ''' until something assigns it.
    ''' </summary>
    Public Shared StoreClock As Func(Of DateTime)

    ''' <summary>
    ''' Private compile-time values; these three are fixed for every instance and cannot be changed
    ''' at run time.
    ''' </summary>
    Private Const StaleDays As Integer = 3
    ''' <summary>
    ''' 1500 milliseconds is one and a half seconds.
    ''' </summary>
    Private Const LeaseIdleMilliseconds As Integer = 1500
    Private Const MaxDaySummaries As Integer = 5000

    ''' <summary>
    ''' ReadOnly fields can be assigned only in a constructor or initializer, so the session, user
    ''' number, folder and company key stay fixed for the life of each controller.
    ''' </summary>
    Private ReadOnly _session As SilaOfflineSession
    Private ReadOnly _userNo As Long
    Private ReadOnly _rootFolder As String
    Private ReadOnly _companyKey As String

    ''' <summary>
    ''' _external is ReadOnly while _store, of the same type, can be reassigned. So _store may point
    ''' at different store objects over time, but _external cannot.
    ''' </summary>
    Private ReadOnly _external As VelratoOfflineStore
    ''' <summary>
    ''' System.Threading.Timer is IDisposable and runs its callback on a thread-pool thread, not on
    ''' the UI thread.
    ''' </summary>
    Private _lease As System.Threading.Timer
    ''' <summary>
    ''' ReadOnly, so this flag is settled when the controller is constructed and never changes
    ''' afterwards.
    ''' </summary>
    Private ReadOnly _clockWentBack As Boolean

    Private _store As VelratoOfflineStore
    ''' <summary>
    ''' An Integer rather than a Boolean, so it can be changed with System.Threading.Interlocked,
    ''' which has Integer overloads but no Boolean ones.
    ''' </summary>
    Private _busy As Integer

    Private _snapshot As VelratoOfflineSnapshot
    ''' <summary>
    ''' Together these hold per-instance state that can be replaced after construction, unlike the
    ''' ReadOnly fields above.
    ''' </summary>
    Private _status As SilaDeskOpenStatus
    Private _stopped As Boolean
    Private _day As SilaDeskDayTotals
    ''' <summary>
    ''' Date is Visual Basic's name for DateTime, so this value also carries a time of day unless it
    ''' is set to midnight.
    ''' </summary>
    Private _dayDate As Date

    ''' <summary>
    ''' Follows the usual IDisposable pattern of a flag on the instance.
    ''' </summary>
    Private _disposed As Boolean

    ''' <summary>
    ''' Keyed by Long numbers; looking up a missing key with the indexer throws
    ''' KeyNotFoundException, while TryGetValue does not.
    ''' </summary>
    Private _ledgerNames As Dictionary(Of Long, String)
    Private _pendingParties As List(Of SilaDeskParty)
    ''' <summary>
    ''' Nullable, so it has three states: Nothing, True and False. "Not yet known" is different from
    ''' False.
    ''' </summary>
    Private _datedItems As Boolean?
    ''' <summary>
    ''' A HashSet ignores duplicate adds, so each Long appears at most once.
    ''' </summary>
    Private _ledgerIds As HashSet(Of Long)

    ''' <summary>
    ''' Four placeholders: {0} is the counted total, then shortage, surplus and matching counts in
    ''' that order. The text adds that the differences come from the last sync and are recalculated
    ''' later.
    ''' </summary>
    Public Const CountSummaryFormat As String = "المعدود {0}: عجز {1}، زيادة {2}، مطابق {3} (حسب آخر مزامنة). تُحسب الفروق من جديد عند وصول الجرد إلى الشركة."

    ''' <summary>
    ''' Integer.MaxValue is 2,147,483,647, so only 147,483,647 values fit above this base. For
    ''' example, the base plus 5 is 2,000,000,005, and any sum beyond that maximum overflows an
    ''' Integer.
    ''' </summary>
    Private Const PendingItemBase As Integer = 2000000000

    ''' <summary>
    ''' Unlike SavedFormat, this line has no placeholder and gives no document number.
    ''' </summary>
    Public Const WaitingSavedLine As String = "المستند محفوظ في الشركة، وينتظر اعتماد المحاسب."
    ''' <summary>
    ''' These two suffixes are short first-person verbs ("you approved" and "you posted") meant to
    ''' be attached to another text.
    ''' </summary>
    Public Const QueueApprovedSuffix As String = "اعتمدتَه"
    Public Const QueueCountPostedSuffix As String = "رحّلتَه"

End Class
