''' <summary>
''' Defines a fixed set of named role templates and turns one of them into a permission plan against
''' the permission catalog. Profiles rebuilds every template from scratch on each call, recording
''' for each a scope tag, a denial note, a data scope, per-resource action requests, direct
''' permission keys and optional discount and work-needs text. The name helpers filter those
''' profiles by asking a scope-availability callback once per distinct scope. BuildPlan looks a
''' template up by name, works out each catalog key's availability, then either grants every
''' reachable catalog key (administration template) or resolves the template's requests and direct
''' keys, adds their ancestor keys and fills a preview table. CatalogGrants and the legacy helpers
''' reuse Profiles and BuildPlan and keep no state of their own.
''' </summary>
Public NotInheritable Class VelratoPermissionTemplates
    ''' <summary>
    ''' BuildPlan and LegacyDefinitions compare profile names against this value to pick the
    ''' grant-everything path; it is also the first profile Profiles adds.
    ''' </summary>
    Public Const AdministrationTemplate As String = "الإدارة"

    ''' <summary>
    ''' Private, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Adds one request per space-separated resource, each with its own freshly split action list,
    ''' so a later change to one resource's list does not touch another's. Separators must be single
    ''' spaces: a doubled or trailing space yields an empty resource or action name.
    ''' </summary>
    Private Shared Sub Documents(ByVal profile As SilaPermissionTemplateProfile,
                                 ByVal resources As String,
                                 ByVal actions As String)
        For Each resource As String In resources.Split(" "c)
            profile.Requests.Add(resource, actions.Split(" "c).ToList)
        Next
    End Sub

    ''' <summary>
    ''' Appends each space-separated key to DirectKeys; BuildPlan checks these as whole permission
    ''' keys rather than as resource and action pairs, and the same single-space rule as Documents
    ''' applies.
    ''' </summary>
    Private Shared Sub Keys(ByVal profile As SilaPermissionTemplateProfile, ByVal keys As String)
        For Each key As String In keys.Split(" "c)
            profile.DirectKeys.Add(key)
        Next
    End Sub

    Public Shared Function Profiles() As List(Of SilaPermissionTemplateProfile)
        Dim result As New List(Of SilaPermissionTemplateProfile)
        ' Creating and appending in one step makes the order of add calls the order of the
        ' returned list, and so the order of Names and of every filtered name list.
        Dim add = Function(name As String, scope As String, denied As String,
                           dataScope As SilaPermissionDataScope) As SilaPermissionTemplateProfile
            Dim profile As New SilaPermissionTemplateProfile(name, scope, denied, dataScope)
            result.Add(profile)
            Return profile
        End Function

        ' No requests or keys are recorded: BuildPlan ignores both for this template and derives
        ' its grants from the catalog itself.
        add(AdministrationTemplate, "General", "تبقى حدود الترخيص والنشاط والدفاتر الأصلية نافذة.",
            SilaPermissionDataScope.All)

        Dim cashier = add("كاشير", "Invoices", "لا بيع آجل ولا مردود ولا تغيير سعر ولا خصم ولا حذف أو اعتماد أو فتح قفل؛ مستنداته ووردياته فقط.",
                          SilaPermissionDataScope.Own)
        Documents(cashier, "sales.invoice", "Access View Create Print")
        Documents(cashier, "receipts.collection", "Access View Create Print")
        Keys(cashier, "sales.cashinvoice.access sales.showprice.access sales.customer.access " _
             & "sales.pos.printinvoice.access sales.pos.printorder.access shifts.open.access " _
             & "shifts.join.access shifts.close.access")
        cashier.DiscountPercent = 0
        cashier.WorkNeeds = "خزينة في بطاقة المستخدم (للبيع النقدي)، ودفتر مبيعات نقطة بيع أو دفتر الفرع."

        ' Differs from the cashier mainly by EditDraft on invoices and orders, returns, credit
        ' invoices, removing lines and a 5 percent discount cap.
        Dim sales = add("موظف المبيعات", "Invoices", "لا تغيير سعر ولا حذف ولا اعتماد ولا تعديل معتمد ولا فتح قفل؛ مستنداته فقط وخصم حتى 5٪.",
                        SilaPermissionDataScope.Own)
        Documents(sales, "sales.invoice sales.order", "Access View Create EditDraft Print")
        Documents(sales, "sales.return", "Access View Create Print")
        Documents(sales, "receipts.collection", "Access View Create Print")
        Keys(sales, "sales.cashinvoice.access sales.creditinvoice.access sales.showprice.access " _
             & "sales.removeline.access sales.customer.access shifts.open.access " _
             & "shifts.join.access shifts.close.access")
        sales.DiscountPercent = 5
        sales.WorkNeeds = "خزينة في بطاقة المستخدم للبيع النقدي، ومخزن افتراضي."

        Dim salesManager = add("مدير المبيعات", "Invoices", "لا تكلفة أو أرباح الشركة ولا مشتريات ولا فتح قفل ولا إدارة مستخدمين؛ مستندات القسم المخصص وخصم حتى 20٪.",
                               SilaPermissionDataScope.Assigned)
        ' Approve and Lock are requested here; in BuildPlan a resource with no matching definition
        ' for either action skips it silently instead of blocking.
        Documents(salesManager, "sales.invoice sales.return sales.order",
                  "Access View Create EditDraft Delete Print Approve Lock")
        Documents(salesManager, "receipts.collection", "Access View Create Approve Print")
        Keys(salesManager, "sales.cashinvoice.access sales.creditinvoice.access sales.showprice.access " _
             & "sales.changeprice.access sales.removeline.access sales.customer.access " _
             & "sales.reports.access accounting.customerdebts.access accounting.accountmovement.access " _
             & "shifts.open.access shifts.join.access shifts.close.access shifts.unlock.access")
        salesManager.DiscountPercent = 20
        salesManager.WorkNeeds = "خزينة ومخزن افتراضيان في بطاقة المستخدم."

        Dim purchases = add("موظف المشتريات", "Invoices", "لا حذف ولا اعتماد ولا تعديل معتمد ولا فتح قفل ولا أرباح الشركة؛ مستنداته فقط.",
                            SilaPermissionDataScope.Own)
        Documents(purchases, "purchases.invoice purchases.order", "Access View Create EditDraft Print")
        Documents(purchases, "purchases.return", "Access View Create Print")
        Keys(purchases, "purchases.supplier.access sales.showprice.access")
        purchases.DiscountPercent = 0
        purchases.WorkNeeds = "مخزن افتراضي في بطاقة المستخدم."

        Dim purchasesManager = add("مدير المشتريات", "Invoices", "لا أرباح الشركة ولا مبيعات ولا فتح قفل ولا إدارة مستخدمين؛ مستندات القسم المخصص.",
                                   SilaPermissionDataScope.Assigned)
        Documents(purchasesManager, "purchases.invoice purchases.return purchases.order",
                  "Access View Create EditDraft Delete Print Approve Lock")
        Documents(purchasesManager, "receipts.payment", "Access View Create Print")
        Keys(purchasesManager, "purchases.supplier.access purchases.reports.access " _
             & "accounting.supplierdebts.access accounting.accountmovement.access " _
             & "sales.showprice.access inventory.changestore.access")
        purchasesManager.DiscountPercent = 10
        purchasesManager.WorkNeeds = "مخزن وخزينة افتراضيان في بطاقة المستخدم."

        ' No DiscountPercent is assigned for this and several later profiles, so it keeps whatever
        ' value the profile starts with.
        Dim cashManager = add("أمين الصندوق", "Receipts", "لا حذف أو فتح قفل أو كشف تكلفة؛ يعمل في الخزائن والدفاتر المخصصة فقط.",
                              SilaPermissionDataScope.Assigned)
        Documents(cashManager, "receipts.collection receipts.payment receipts.transfer",
                  "Access View Create EditDraft Approve Print")
        Documents(cashManager, "receipts.cashsettlement receipts.cardsettlement",
                  "Access View Create Print")
        Keys(cashManager, "receipts.changecashbox.access accounting.cashboxstatement.access " _
             & "accounting.accountmovement.access shifts.open.access shifts.join.access " _
             & "shifts.close.access")
        cashManager.WorkNeeds = "خزينة في بطاقة المستخدم."

        Dim collector = add("المحصّل", "Receipts", "لا مدفوعات أو تعديل مستند محفوظ أو حذف؛ مستنداته ودفاتره المخصصة فقط.",
                            SilaPermissionDataScope.Own)
        Documents(collector, "receipts.collection", "Access View Create Approve Print")
        Keys(collector, "accounting.accountmovement.access")
        collector.WorkNeeds = "خزينة في بطاقة المستخدم."

        Dim accountant = add("المحاسب", "Accounting", "لا اعتماد فواتير أو فتح قفل، ولا إدارة مستخدمين أو تفاصيل المرتبات.",
                             SilaPermissionDataScope.All)
        Documents(accountant, "accounting.journal", "Access View Create EditDraft Delete Print")
        ' One action set applied across fourteen resources, giving read and print only; each
        ' resource needs an available Access definition in the catalog, otherwise BuildPlan blocks
        ' it or lists it as unavailable.
        Documents(accountant, "sales.invoice sales.return sales.order purchases.invoice purchases.return purchases.order receipts.collection receipts.payment receipts.transfer inventory.opening inventory.memo inventory.receipt inventory.issue workorders.production",
                  "Access View Print")
        Keys(accountant, "accounting.accountmovement.access accounting.journalreport.access " _
             & "accounting.trialbalance.access accounting.finalreport.access " _
             & "accounting.statements.access accounting.customerdebts.access " _
             & "accounting.supplierdebts.access accounting.cashboxstatement.access " _
             & "accounting.changecostcenter.access sales.showprice.access")

        Dim auditor = add("المراجع المالي", "Accounting", "لا إنشاء أو تعديل أو حذف، ولا إدارة مستخدمين أو إعدادات.",
                          SilaPermissionDataScope.All)
        ' Requests Approve, Cancel, Lock and Unlock on all seventeen listed resources; BuildPlan
        ' drops the first three silently where a resource lacks such a definition, and drops
        ' Unlock wherever the resource has no visible Lock action, so resources without those
        ' states do not block this template.
        Documents(auditor, "sales.invoice sales.return sales.order purchases.invoice purchases.return purchases.order " _
                  & "inventory.opening inventory.memo inventory.receipt inventory.issue accounting.journal workorders.production " _
                  & "receipts.collection receipts.payment receipts.transfer " _
                  & "receipts.currency.purchase receipts.currency.sale",
                  "Access View Print Approve Cancel Lock Unlock")
        Keys(auditor, "accounting.accountmovement.access " _
             & "accounting.journalreport.access accounting.trialbalance.access " _
             & "accounting.finalreport.access accounting.statements.access " _
             & "inventory.balance.access inventory.stockmovement.access " _
             & "inventory.profitreport.access branches.reports.access " _
             & "projects.movement.access sales.showprice.access")

        Dim salesView = add("المبيعات — عرض وطباعة", "Invoices", "عرض وطباعة فقط؛ لا إنشاء أو تعديل أو حذف أو اعتماد أو تكلفة أو أرباح.",
                            SilaPermissionDataScope.Assigned)
        Documents(salesView, "sales.invoice sales.return sales.order", "Access View Print")
        Keys(salesView, "sales.reports.access accounting.accountmovement.access")

        Dim branchManager = add("مدير الفرع", "Invoices", "لا إدارة مستخدمين أو إعدادات ولا فتح قفل ولا أرباح الشركة كلها؛ مستندات فرعه ودفاتره وخصم حتى 25٪.",
                                SilaPermissionDataScope.Assigned)
        Documents(branchManager, "sales.invoice sales.return sales.order purchases.invoice purchases.return purchases.order",
                  "Access View Create EditDraft Delete Print Approve Lock")
        Documents(branchManager, "receipts.collection receipts.payment receipts.transfer",
                  "Access View Create EditDraft Approve Print")
        Documents(branchManager, "inventory.opening inventory.memo inventory.receipt inventory.issue",
                  "Access View Create Approve Print")
        Keys(branchManager, "sales.cashinvoice.access sales.creditinvoice.access sales.showprice.access " _
             & "sales.changeprice.access sales.removeline.access sales.customer.access " _
             & "sales.reports.access purchases.supplier.access purchases.reports.access " _
             & "accounting.customerdebts.access accounting.supplierdebts.access " _
             & "accounting.accountmovement.access accounting.cashboxstatement.access " _
             & "inventory.itemmovement.access inventory.stockmovement.access " _
             & "inventory.balance.access inventory.changestore.access " _
             & "branches.reports.access shifts.open.access shifts.join.access shifts.close.access " _
             & "shifts.unlock.access")
        branchManager.DiscountPercent = 25
        branchManager.WorkNeeds = "الفرع الأصلي وخزينة ومخزن افتراضيان في بطاقة المستخدم."

        Dim storeKeeper = add("أمين المخزن", "Inventory", "لا أسعار أو تكلفة أو تعديل محفوظ أو حذف أو فتح قفل؛ كميات المخازن المخصصة فقط.",
                              SilaPermissionDataScope.Assigned)
        Documents(storeKeeper, "inventory.opening inventory.memo inventory.receipt inventory.issue",
                  "Access View Create Approve Print")
        Keys(storeKeeper, "inventory.itemmovement.access inventory.stockmovement.access " _
             & "inventory.balance.access inventory.changestore.access")
        storeKeeper.WorkNeeds = "مخزن افتراضي في بطاقة المستخدم."

        Dim counter = add("موظف الجرد", "Inventory", "لا اعتماد تصحيح قيمة أو كشف تكلفة؛ مسودات الجرد وفروق الكميات فقط.",
                          SilaPermissionDataScope.Assigned)
        Documents(counter, "inventory.count inventory.countmemo", "Access View Create EditDraft Print")
        Keys(counter, "inventory.balance.access")

        Dim productionUser = add("موظف الإنتاج", "WorkOrders", "لا اعتماد أو كشف تكلفة؛ مسودات الإنتاج وأوامر العمل والكميات المطلوبة فقط.",
                                 SilaPermissionDataScope.Own)
        Documents(productionUser, "workorders.production workorders.order", "Access View Create EditDraft Print")
        Keys(productionUser, "workorders.reports.access")
        ' Inventory resources are requested under a WorkOrders scope; BuildPlan checks every
        ' requested key against its own catalog scope tag, so these can be unavailable even when
        ' this template's scope is available.
        Dim productionManager = add("مشرف الإنتاج", "WorkOrders", "لا أرباح الشركة أو حذف أو إلغاء اعتماد أو فتح قفل؛ تكلفة الإنتاج المسموحة فقط.",
                                    SilaPermissionDataScope.Assigned)
        Documents(productionManager, "workorders.production workorders.order inventory.receipt inventory.issue",
                   "Access View Create EditDraft Print Approve")
        Keys(productionManager, "workorders.reports.access")

        ' Requests Edit, which is not among the actions BuildPlan skips silently, so a catalog
        ' without a visible or derived Edit definition for hospital.patient produces a blocker.
        Dim reception = add("الاستقبال الطبي", "Hospital",
            "يدخل ملف المريض ويعدّله وملف الدخول وفاتورة الخدمة (دخولًا فقط)؛ لا حذف ملف المريض ولا إنشاء فاتورة الخدمة ولا تعديلها ولا طباعتها ولا إيصال الزيارة (دور مالي صريح) ولا ملاحظات سريرية. المواعيد والزيارات بلا مفاتيح مستقلة بعد.",
            SilaPermissionDataScope.Assigned)
        Documents(reception, "hospital.patient", "Access Edit")
        Documents(reception, "hospital.admission hospital.invoice", "Access")

        Dim healthBilling = add("الفوترة الطبية", "Hospital",
            "يدخل فاتورة الخدمة فينشئها ويطبعها، وإيصال الزيارة والعمليات (دخولًا)؛ لا تعديل فاتورة محفوظة ولا حذفها ولا قفلها ولا فتح قفلها (مفاتيح مستقلة بمنح صريح)، ولا ملاحظات أو نتائج سريرية ولا تكلفة.",
            SilaPermissionDataScope.Assigned)
        Documents(healthBilling, "hospital.invoice", "Access View Create Print")
        Documents(healthBilling, "hospital.visitreceipt hospital.operations", "Access")

        Dim physician = add("الطبيب", "Hospital", "يدخل ملف المريض وملف الدخول والعمليات ونتائج المختبر فقط؛ لا تعديل ملف المريض ولا صلاحيات مالية. الملاحظات والأوامر والوصفات بلا مفاتيح مستقلة بعد.",
                            SilaPermissionDataScope.Assigned)
        Documents(physician, "hospital.patient hospital.admission hospital.operations hospital.lab", "Access")

        Dim nursing = add("التمريض", "Hospital", "يدخل ملف المريض ومحطة التمريض فقط؛ لا فوترة ولا اعتماد طبيب ولا تعديل ملف المريض. الملاحظات والخطة التمريضية بلا مفاتيح مستقلة بعد.",
                          SilaPermissionDataScope.Assigned)
        Documents(nursing, "hospital.patient hospital.nursing", "Access")

        Dim labTech = add("فني المختبر", "Hospital",
            "يدخل نتائج المختبر فقط؛ لا إعداد أجهزة وقوالب ولا مالية. إنشاء النتيجة وتعديلها واعتمادها وإلغاء اعتمادها وطباعتها المعتمدة وسجل مراجعتها بلا مفاتيح مستقلة بعد، فالقالبان متطابقان حاليًا.",
            SilaPermissionDataScope.Assigned)
        Documents(labTech, "hospital.lab", "Access")

        ' Requests exactly what the previous template requests, so BuildPlan produces identical
        ' plans for both; only name and note differ.
        Dim labReviewer = add("مراجع المختبر", "Hospital",
            "يدخل نتائج المختبر فقط؛ لا إعداد أجهزة وقوالب ولا مالية. اعتماد النتيجة وإلغاء اعتمادها وسجل مراجعتها بلا مفاتيح مستقلة بعد، فالقالبان متطابقان حاليًا.",
            SilaPermissionDataScope.Assigned)
        Documents(labReviewer, "hospital.lab", "Access")

        Dim assets = add("مسؤول الأصول", "FixedAssets",
            "يدخل شاشات الأصول الخمس (الأنواع والبطاقة والحركات والإهلاك والاستبعاد) وتقارير الأصول فقط؛ ما يُفعل داخل كل شاشة (ومنه الترحيل) يتبع دخولها لا مفتاحًا مستقلًا. لا تحويل المخزون إلى أصل ولا حذف حركة أصل.",
            SilaPermissionDataScope.Assigned)
        ' Only Access is requested on these five resources, so BuildPlan grants no other action on
        ' them even where the catalog defines more.
        Documents(assets, "fixedassets.fixedassettypes fixedassets.fixedassetcard " _
            & "fixedassets.fixedassetmovement fixedassets.fixedassetdepreciation " _
            & "fixedassets.fixedassetdisposal", "Access")
        Keys(assets, "fixedassets.fixedassetreports.access")

        Dim payroll = add("مسؤول المرتبات", "Payroll",
            "يدخل كشف المرتبات فقط؛ الإنشاء والترحيل داخله يتبعان دخول الشاشة لا مفتاحًا مستقلًا. لا بطاقات موظفين (لا مفتاح لها بعد) ولا أرباح الشركة.",
            SilaPermissionDataScope.Assigned)
        Documents(payroll, "payroll.run", "Access")

        Return result
    End Function

    ''' <summary>
    ''' Rebuilds all profiles on every call and returns their 24 names in declaration order, with no
    ''' availability filter.
    ''' </summary>
    Public Shared Function Names() As List(Of String)
        Return Profiles().Select(Function(profile) profile.Name).ToList
    End Function

    ''' <summary>
    ''' أسماء القوالب التي يتاح نطاقها في السياق الحالي (ترخيص ونشاط).
    ''' </summary>
    Public Shared Function NamesForAvailability(ByVal scopeAvailable As Func(Of String, Boolean)) _
        As List(Of String)
        ' A missing callback is treated as nothing available rather than everything available.
        If scopeAvailable Is Nothing Then Return New List(Of String)

        ' كاش إتاحة النطاق: يُسأل عن كل نطاق مرة واحدة.
        Dim scopeCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        ' Any exception from the callback empties the whole result instead of returning a partial
        ' list. With the 24 profiles above sharing 9 distinct scopes, the callback runs 9 times.
        Try
            For Each s As String In Profiles().Select(Function(p) p.Scope).Distinct(StringComparer.OrdinalIgnoreCase)
                scopeCache.Add(s, scopeAvailable(s))
            Next
        Catch
            Return New List(Of String)
        End Try

        ' Profiles is rebuilt here; the lookup cannot miss, because the cache was keyed by these
        ' same scope strings under the same case-insensitive comparer.
        Return Profiles().
            Where(Function(profile) scopeCache(profile.Scope)).
            Select(Function(profile) profile.Name).
            ToList
    End Function

    Public Shared Function AvailableNames() As List(Of String)
        ' Same filter bound to the module-access service's scope check, so the result reflects
        ' what that check reports at call time.
        Return NamesForAvailability(AddressOf VelratoModuleAccessService.ScopeAvailable)
    End Function

    Public Shared Function IsAvailableForCurrentContext(ByVal templateName As String) As Boolean
        ' Recomputes the available names on every call; matching ignores case, so the caller's
        ' spelling need not match exactly.
        Return AvailableNames().Contains(templateName, StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Blockers collect reasons the plan must not be applied, Unavailable lists keys or resources
    ''' excluded by the current context, GrantedKeys holds what the template would grant, and
    ''' Preview is a four-column display table. Early returns leave the preview with columns but no
    ''' rows.
    ''' </summary>
    Public Shared Function BuildPlan(ByVal templateName As String,
                                      ByVal scopeAvailable As Func(Of String, Boolean),
                                      ByVal keyAvailable As Func(Of String, Boolean),
                                      ByVal v2Enabled As Boolean) As SilaPermissionTemplatePlan
        Dim result As New SilaPermissionTemplatePlan
        result.Preview.Columns.Add("Resource", GetType(String))
        result.Preview.Columns.Add("Function", GetType(String))
        result.Preview.Columns.Add("Action", GetType(String))
        result.Preview.Columns.Add("Decision", GetType(String))

        ' Case-insensitive name lookup over a fresh profile list; an unknown name leaves Profile
        ' as Nothing.
        result.Profile = Profiles().
            FirstOrDefault(Function(profile) String.Equals(
                profile.Name, templateName, StringComparison.OrdinalIgnoreCase))
        ' A missing template or callback stops here with one blocker, before either callback has
        ' been called.
        If result.Profile Is Nothing OrElse scopeAvailable Is Nothing OrElse
           keyAvailable Is Nothing Then
            result.Blockers.Add("تعذرت قراءة القالب أو إتاحته؛ لم تتغير مسودة الدور.")
            Return result
        End If

        ' The catalog is read once, so every later pass sees the same definitions in the same
        ' order.
        Dim definitions = SilaPermissionCatalog.All.ToArray
        Dim availabilityByKey As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        Dim scopeAvailability As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        Try
            ' لا نسأل عن النطاق نفسه أكثر من مرة.
            For Each scope As String In definitions.Select(Function(item) item.ScopeTag).Concat({result.Profile.Scope}).Distinct(StringComparer.OrdinalIgnoreCase)
                scopeAvailability.Add(scope, scopeAvailable(scope))
            Next
            For Each definition In definitions
                ' A key counts as available only when both its scope and the key itself are;
                ' AndAlso skips keyAvailable for keys in unavailable scopes. A duplicate
                ' PermissionKey in the catalog makes Dictionary.Add throw, which lands in the
                ' Catch below like a callback failure.
                availabilityByKey.Add(definition.PermissionKey,
                                      scopeAvailability(definition.ScopeTag) AndAlso
                                      keyAvailable(definition.PermissionKey))
            Next
        Catch
            ' The early return leaves GrantedKeys empty, so no grant is built on half-read
            ' availability.
            result.Blockers.Add("تعذرت قراءة الإتاحة؛ أعد فتح شاشة الصلاحيات.")
            Return result
        End Try

        ' قالب نطاقه غير متاح للشركة أو الترخيص يُمنع كاملاً لا جزئيًا.
        If Not scopeAvailability(result.Profile.Scope) Then
            result.Blockers.Add("القالب غير متاح لنشاط الشركة وترخيصها الحالي.")
            Return result
        End If

        ' بلا محرر الصلاحيات التفصيلية لا يُطبَّق إلا قالب الإدارة؛
        ' بقية القوالب لا تُحوَّل إلى أعلام عامة أوسع.
        If Not v2Enabled AndAlso result.Profile.Name <> AdministrationTemplate Then
            ' Unlike the blockers above, this one does not return: grants and preview are still
            ' built so the caller can show what the template would grant.
            result.Blockers.Add("هذا القالب يحتاج محرر الصلاحيات التفصيلية؛ لا يحوّل إلى أعلام عامة أوسع.")
        End If

        ' The administration template ignores its requests and direct keys; its grants come from
        ' the catalog alone. VB string comparison treats a Nothing DerivedFromKey as empty, so
        ' such a hidden key counts as not derived and is left out.
        If result.Profile.Name = AdministrationTemplate Then
            ' قالب الإدارة يمنح كل مفتاح متاح ظاهر أو مشتق، بشرط إتاحة دخول وظيفته
            ' وإتاحة سلسلة آبائه كاملة؛ وإلا سُجّل غير متاح.
            For Each definition In definitions.Where(
                Function(item) availabilityByKey(item.PermissionKey) AndAlso
                               (Not item.Hidden OrElse item.DerivedFromKey <> String.Empty))
                Dim ancestorKey As String = definition.ParentKey
                Dim visitedAncestors As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                ' The resource's Access definition gates every key of that resource: if it exists
                ' but is unavailable, the chain check starts False; if none exists, the key is
                ' judged by its ancestors alone.
                Dim accessDefinition As VelratoPermissionDefinition = definitions.FirstOrDefault(
                    Function(item) item.ResourceKey = definition.ResourceKey AndAlso item.ActionName = "Access")
                Dim ancestorChainAvailable As Boolean =
                    accessDefinition Is Nothing OrElse
                    availabilityByKey(accessDefinition.PermissionKey)
                ' Walks ParentKey up to the root. A repeated key (a cycle), a parent missing from
                ' the availability map, an unavailable parent, or a parent Find cannot resolve
                ' each marks the key unavailable instead of granting it.
                Do While ancestorKey <> String.Empty
                    If Not visitedAncestors.Add(ancestorKey) OrElse
                       Not availabilityByKey.ContainsKey(ancestorKey) OrElse
                       Not availabilityByKey(ancestorKey) Then
                        ancestorChainAvailable = False
                        Exit Do
                    End If
                    Dim current As VelratoPermissionDefinition = SilaPermissionCatalog.Find(ancestorKey)
                    If current Is Nothing Then
                        ancestorChainAvailable = False
                        Exit Do
                    End If
                    ancestorKey = current.ParentKey
                Loop
                ' Example: a visible key whose resource Access is available and whose single
                ' parent is available is granted; if that parent's scope is unavailable, the key
                ' goes to Unavailable.
                If ancestorChainAvailable Then
                    result.GrantedKeys.Add(definition.PermissionKey)
                Else
                    result.Unavailable.Add(definition.PermissionKey)
                End If
            Next
        Else
            ' Each request is one resource with its action names, as recorded by Documents.
            For Each request In result.Profile.Requests
                Dim functionDefinitions = definitions.Where(
                    Function(item) String.Equals(item.ResourceKey,
                        request.Key, StringComparison.OrdinalIgnoreCase)).ToArray
                If functionDefinitions.Length = 0 Then
                    ' وظيفة بلا إجراءات معرّفة: تُمنع وتُعرض إجراءاتها المطلوبة في Preview.
                    result.Blockers.Add(request.Key & ": لم يكتمل ربط إجراءات هذه الوظيفة.")
                    result.Preview.Rows.Add(request.Key, result.Profile.Name,
                                            String.Join("، ", request.Value.Select(AddressOf ActionCaption)),
                                            "إجراءات الوظيفة غير مكتملة")
                    Continue For
                End If
                ' When no definition of the resource is available, the whole resource is listed as
                ' unavailable by its resource key, with no blocker.
                If Not functionDefinitions.Any(Function(item) availabilityByKey(item.PermissionKey)) Then
                    result.Unavailable.Add(request.Key)
                    Continue For
                End If
                ' منح أي إجراء في الوظيفة يتطلب إتاحة دخولها.
                Dim accessDefinition = functionDefinitions.FirstOrDefault(Function(item) item.ActionName = "Access")
                ' A missing or unavailable Access definition blocks the whole resource; the
                ' caption comes from the first definition, which exists because the empty case was
                ' handled above.
                If accessDefinition Is Nothing OrElse Not availabilityByKey(accessDefinition.PermissionKey) Then
                    result.Blockers.Add(functionDefinitions(0).ResourceCaption & ": متطلب دخول الوظيفة غير متاح.")
                    Continue For
                End If
                For Each action In request.Value
                    ' Matched case-insensitively and only among visible or derived definitions, so
                    ' a hidden non-derived action counts as undefined.
                    Dim definition = functionDefinitions.FirstOrDefault(
                        Function(item) String.Equals(item.ActionName,
                            action, StringComparison.OrdinalIgnoreCase) AndAlso
                            (Not item.Hidden OrElse item.DerivedFromKey <> String.Empty))
                    ' Example: Cancel requested on a resource with no Cancel definition is skipped
                    ' with no blocker, while any other undefined action, such as Edit, falls
                    ' through to the blocker below. Unlock is skipped even when defined, if the
                    ' resource has no visible Lock.
                    If definition Is Nothing AndAlso
                       (action = "Approve" OrElse action = "Cancel" OrElse action = "Lock") Then
                        ' الاعتماد والإلغاء والقفل غير المعرّفة لهذه الوظيفة تُتجاوز.
                        Continue For
                    ElseIf action = "Unlock" AndAlso
                       Not functionDefinitions.Any(Function(item) item.ActionName = "Lock" AndAlso
                       Not item.Hidden) Then
                        ' فتح القفل لا يُطلب لوظيفة بلا إجراء قفل ظاهر.
                        Continue For
                    End If
                    ' Definitions that need an action contract version above 1 are treated like
                    ' undefined ones: blocked and shown in the preview as not ready, never
                    ' granted.
                    If definition Is Nothing OrElse definition.RequiredActionContractVersion > 1 Then
                        Dim functionCaption As String = functionDefinitions(0).ResourceCaption
                        result.Blockers.Add(functionCaption & " — " & ActionCaption(action) &
                                            ": لم يكتمل دعم هذا الإجراء منفصلاً.")
                        result.Preview.Rows.Add(request.Key, functionCaption, ActionCaption(action),
                                                "غير جاهز للتطبيق")
                    ElseIf availabilityByKey(definition.PermissionKey) Then
                        result.GrantedKeys.Add(definition.PermissionKey)
                    Else
                        result.Unavailable.Add(definition.PermissionKey)
                    End If
                Next
            Next
            ' For direct keys, a key missing from the catalog blocks, while a known but
            ' unavailable key is dropped silently and is not added to Unavailable.
            For Each key In result.Profile.DirectKeys
                If Not availabilityByKey.ContainsKey(key) Then
                    result.Blockers.Add(key & ": لم يكتمل ربط هذه الصلاحية.")
                ElseIf availabilityByKey(key) Then
                    result.GrantedKeys.Add(key)
                End If
            Next
        End If

        ' Iterating a snapshot lets parents be added to GrantedKeys inside the loop. Each granted
        ' key pulls in its parent chain, so a child is granted together with the keys above it; a
        ' cycle or an unavailable parent adds a blocker naming the child and stops that chain.
        For Each grantedKey As String In result.GrantedKeys.ToArray
            Dim current = SilaPermissionCatalog.Find(grantedKey)
            Dim visited As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            ' The walk ends quietly at a root or where Find returns Nothing for a parent; for a
            ' granted key Find cannot resolve, nothing is added.
            Do While current IsNot Nothing AndAlso current.ParentKey <> String.Empty
                If Not visited.Add(current.ParentKey) OrElse
                   Not availabilityByKey.ContainsKey(current.ParentKey) OrElse
                   Not availabilityByKey(current.ParentKey) Then
                    result.Blockers.Add("تعذر منح متطلب دخول الوظيفة: " & grantedKey)
                    Exit Do
                End If
                result.GrantedKeys.Add(current.ParentKey)
                current = SilaPermissionCatalog.Find(current.ParentKey)
            Loop
        Next

        ' Preview يعرض الإجراءات المتاحة فقط وقرار القالب لكلٍ منها.
        For Each definition In definitions.Where(
            Function(item) availabilityByKey(item.PermissionKey) AndAlso Not item.IsContainer AndAlso
                           (Not item.Hidden OrElse item.DerivedFromKey <> String.Empty))
            ' Rows include definitions the template did not request, which are marked not granted;
            ' Access and View use the generic captions from ActionCaption, other actions use the
            ' definition's own caption.
            result.Preview.Rows.Add(
                definition.ResourceKey,
                definition.ResourceCaption,
                If(definition.ActionName = "Access" OrElse definition.ActionName = "View",
                   ActionCaption(definition.ActionName), definition.Caption),
                If(result.GrantedKeys.Contains(definition.PermissionKey),
                   "ضمن القالب", "غير ممنوح"))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Unknown action names come back unchanged, so a new action name shows as its raw identifier
    ''' until a caption is added here.
    ''' </summary>
    Public Shared Function ActionCaption(ByVal action As String) As String
        Select Case action
            Case "Access" : Return "دخول"
            Case "View" : Return "عرض"
            Case "Create" : Return "إنشاء"
            Case "Edit" : Return "تعديل"
            Case "EditDraft" : Return "تعديل المسودة فقط"
            Case "EditApproved" : Return "تعديل المعتمد"
            Case "Delete" : Return "حذف وفق الحالة الأصلية"
            Case "Print" : Return "طباعة"
            Case "PrintValidated" : Return "طباعة نتيجة معتمدة"
            Case "Approve" : Return "اعتماد"
            Case "Cancel" : Return "إلغاء اعتماد"
            Case "Lock" : Return "قفل"
            Case "Unlock" : Return "فتح قفل"
            Case "Audit" : Return "سجل المراجعة"
            Case Else : Return action
        End Select
    End Function

    Public Shared Function CatalogGrants(ByVal templateName As String) As HashSet(Of String)
        ' All scopes and keys are reported available and the detailed editor enabled, so the
        ' result is what the template grants against the full catalog, apart from licence or
        ' activity. Returns Nothing, not an empty set, when the plan reports it cannot apply.
        Dim plan = BuildPlan(templateName, Function(scope) True, Function(key) True, True)
        If Not plan.CanApply Then Return Nothing
        ' A separate case-insensitive set built from the plan's granted keys.
        Return New HashSet(Of String)(plan.GrantedKeys, StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' One legacy definition per profile, in profile order; the flag is True only for the
    ''' administration template and the remaining eight arguments are passed as Nothing.
    ''' </summary>
    Public Shared Function LegacyDefinitions() As List(Of SilaPermissionTemplateDefinition)
        Return Profiles().
            Select(Function(profile) New SilaPermissionTemplateDefinition(
                profile.Name, profile.Name = AdministrationTemplate,
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)).
            ToList
    End Function

    Public Shared Function FindLegacy(ByVal templateName As String) As SilaPermissionTemplateDefinition
        ' Case-insensitive name match over freshly built definitions; returns Nothing when no
        ' template has that name.
        Return LegacyDefinitions().
            FirstOrDefault(Function(item) String.Equals(
                item.TemplateName, templateName, StringComparison.OrdinalIgnoreCase))
    End Function
End Class
