' Builds, once per process, a fixed in-memory catalog of permission definitions and answers
' lookups over it. Shared fields initialize in declaration order: module presentations come from
' VelratoAppCatalog.All, then BuildDefinitions fills the list through the Add* helpers and
' ApplyPresentationMetadata, and then the key index and the book-backed resource set are derived
' from that list. Each definition ties a dotted permission key to a domain, a resource, an action
' name and legacy role columns, plus flags such as Hidden, ShadowRefinable, SeedFromKey,
' DerivedFromKey and BackfillVersion. Public helpers turn numeric document types into keys,
' resolve seeds and deny families, pick out late column bridges and key-only rows, and list
' columns that carry no permission.
Partial Public NotInheritable Class SilaPermissionCatalog
    ''' <summary>
    ''' Threshold for a late column bridge: IsLateColumnDefinition and LateBridgeKeys accept only
    ''' definitions whose BackfillVersion is at least this value. It equals
    ''' WebSyncCenterBackfillVersion, so settings.websync.access at 1024 qualifies while
    ''' settings.silaai.access at 1023 does not.
    ''' </summary>
    Public Const LateBridgeFirstVersion As Integer = 1024
    ' جسور الأعمدة حسب النشر الذي أضافها: كل عمود جسر يتبع النشر الذي جاء معه
    ' لا زمن إعداد المستخدم للدور.
    Public Const LegacyBridgeBackfillVersion As Integer = 1002
    Public Const ProjectsBridgeBackfillVersion As Integer = 1003
    Public Const ProjectReportsBridgeBackfillVersion As Integer = 1005
    Public Const BranchesBridgeBackfillVersion As Integer = 1007
    Public Const SubLedgerBridgeBackfillVersion As Integer = 1004
    Public Const PartyBridgeBackfillVersion As Integer = 1006
    Public Const ProjectsAppBridgeBackfillVersion As Integer = 1009
    Public Const BranchesAppBridgeBackfillVersion As Integer = 1010
    ' جسور الإيواء في المستشفى (1016).
    Public Const HospitalInpatientBridgeBackfillVersion As Integer = 1016
    ' مساحات عمل المستشفى: المختبر والإيواء والعمليات (1019).
    Public Const HospitalWorkspaceAppsBridgeBackfillVersion As Integer = 1019
    ' إجراءات قفل المستند (1020).
    Public Const DocumentLockBackfillVersion As Integer = 1020
    ''' <summary>
    ''' Passed as approveBackfillVersion for sales.order and purchases.order, so only those two
    ''' approve rows carry 1021; every other AddResource approve row is set to the default 0.
    ''' </summary>
    Public Const OrderApproveBackfillVersion As Integer = 1021
    Public Const ProjectItemsBridgeBackfillVersion As Integer = 1022
    Public Const SilaAiBridgeBackfillVersion As Integer = 1023
    ''' <summary>
    ''' Single legacy column behind settings.silaai.access; it is also passed through
    ''' VelratoModuleAccessService.PermissionScope to give that row its scope tag.
    ''' </summary>
    Public Const SilaAiPermissionColumn As String = "BarSilaAi"
    Public Const WebSyncCenterBackfillVersion As Integer = 1024
    Public Const WebSyncCenterColumn As String = "BarWebSyncCenter"
    Public Const WebSyncManageColumn As String = "AllowWebSyncManage"
    Public Const AccountTransactionsBackfillVersion As Integer = 1025
    Public Const AccountTransactionsColumn As String = "BarAccountTransactions"
    Public Const StateAwareActionSeedVersion As Integer = 1026
    Public Const FinancialTxnBackfillVersion As Integer = 1027
    Public Const FinancialTxnColumn As String = "BarFinancialTxn"
    Public Const FinancialTxnApproveColumn As String = "AllowFinancialTxnApprove"
    ''' <summary>
    ''' Resource key shared by every accounting.financialtxn row. DocumentPermissionKey maps
    ''' FinancialTxnDocumentType to it, and BuildBookBackedResourceKeys adds it by name because 25
    ''' lies outside that builder's 1 to 24 loop.
    ''' </summary>
    Public Const FinancialTxnResourceKey As String = "accounting.financialtxn"
    Public Const FinancialTxnDocumentType As Integer = 25
    Public Const HospitalDocumentActionsBackfillVersion As Integer = 1028
    ''' <summary>
    ''' Column for every lock and unlock row that AddResource and the hospital invoice rows create.
    ''' It also appears literally in DerivedLegacyColumns, so a rename has to be mirrored there.
    ''' </summary>
    Public Const DocumentLockColumn As String = "AllowLockDocument"
    ' خطوة ترحيل Lab to Lab.
    Public Const LabExternalBackfillVersion As Integer = 1029
    ''' <summary>
    ''' Used twice: on the crm module container right after AddDomain, and on the four crm.* access
    ''' rows in AddLegacyBridges, which all read CrmColumn.
    ''' </summary>
    Public Const CrmBackfillVersion As Integer = 1045
    Public Const CrmColumn As String = "BarCRM"
    ''' <summary>
    ''' Version for the order-step rows, purchase variance acceptance, create-from-order on invoices
    ''' and the three read-only purchase pages. Permit rows on receipts and issues use
    ''' OrderRolesBackfillVersion, and sales.order.price uses OrderWorkOrdersBackfillVersion.
    ''' </summary>
    Public Const OrderWorkflowBackfillVersion As Integer = 1050
    Public Const OrderConfirmColumn As String = "AllowOrderConfirm"
    Public Const OrderCloseColumn As String = "AllowOrderClose"
    Public Const OrderReopenColumn As String = "AllowOrderReopen"
    Public Const OrderOverdeliverColumn As String = "AllowOrderOverdeliver"
    Public Const OrderApproveLargeColumn As String = "AllowOrderApproveLarge"
    Public Const PurchaseVarianceAcceptColumn As String = "AllowPurchaseVarianceAccept"
    Public Const CreateFromOrderColumn As String = "AllowCreateFromOrder"
    Public Const OrderRolesBackfillVersion As Integer = 1055
    Public Const PermitFromOrderColumn As String = "AllowPermitFromOrder"
    Public Const PermitOverdeliverColumn As String = "AllowPermitOverdeliver"
    Public Const PermitPricesColumn As String = "AllowPermitPrices"
    Public Const OrderWorkOrdersBackfillVersion As Integer = 1056
    Public Const OrderPriceColumn As String = "AllowOrderPrice"
    Public Const BranchSwitchBackfillVersion As Integer = 1060
    Public Const SwitchWorkBranchColumn As String = "SwitchWorkBranch"
    ''' <summary>
    ''' Applied to the two documentprivacy access rows; the classification-change row uses the next
    ''' version.
    ''' </summary>
    Public Const DocumentSecrecyBackfillVersion As Integer = 1070
    Public Const DocumentClassificationChangeBackfillVersion As Integer = 1071
    Public Const DocumentClassificationChangeColumn As String = "BarChangeDocumentClassification"

    ''' <summary>
    ''' Must be declared before Definitions. Shared fields initialize in textual order, and
    ''' BuildDefinitions reaches ApplyPresentationMetadata, which reads Presentations; declared
    ''' below, that read would see Nothing and throw.
    ''' </summary>
    Private Shared ReadOnly Presentations As List(Of VelratoPermissionModulePresentation) = BuildModulePresentations()
    Private Shared ReadOnly Definitions As List(Of VelratoPermissionDefinition) = BuildDefinitions()
    ''' <summary>
    ''' Case-insensitive index used by Find; blank keys are skipped. ToDictionary throws on a
    ''' duplicate key, which here would fail type initialization, so every PermissionKey the
    ''' builders emit has to be unique ignoring case.
    ''' </summary>
    Private Shared ReadOnly ByKey As Dictionary(Of String, VelratoPermissionDefinition) = Definitions _
        .Where(Function(item) Not String.IsNullOrWhiteSpace(item.PermissionKey)) _
        .ToDictionary(Function(item) item.PermissionKey, StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Must follow ByKey: BuildBookBackedResourceKeys goes through DocumentPermissionKey,
    ''' ReceiptPermissionKey and ResourceOf, and all three call Find, which reads ByKey.
    ''' </summary>
    Private Shared ReadOnly BookBackedResourceKeys As HashSet(Of String) = BuildBookBackedResourceKeys()
    ''' <summary>
    ''' Columns matched by IsDerivedLegacyColumn. Each is still a legacy field of catalog rows
    ''' (save, approve, edit, cancel, delete and lock columns), so FindByLegacyField keeps returning
    ''' definitions for them.
    ''' </summary>
    Public Shared ReadOnly DerivedLegacyColumns As String() = {
        "CanFatoraPayDon", "CanFatoraShraDon", "ChEditHaraka", "ChDeleteHaraka", "AllowLockDocument"
    }
    ''' <summary>
    ''' Initialized last; it reads no other field of the class.
    ''' </summary>
    Private Shared ReadOnly ExclusionMap As Dictionary(Of String, String) = BuildExclusions()

    ''' <summary>
    ''' Private constructor: the type is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared ReadOnly Property All As IReadOnlyList(Of VelratoPermissionDefinition)
        Get
            ' Returns a read-only wrapper over the shared list in SortOrder order. Callers cannot
            ' add or remove items, but the definitions they get are the same objects the catalog
            ' holds.
            Return Definitions.AsReadOnly()
        End Get
    End Property

    Public Shared ReadOnly Property ModulePresentations As IReadOnlyList(Of VelratoPermissionModulePresentation)
        Get
            Return Presentations.AsReadOnly()
        End Get
    End Property

    ''' <summary>
    ''' Trims the key and looks it up ignoring case; null, empty or blank input and unknown keys all
    ''' give Nothing. Example: " SALES.Invoice.Edit " finds sales.invoice.edit.
    ''' </summary>
    Public Shared Function Find(permissionKey As String) As VelratoPermissionDefinition
        If String.IsNullOrWhiteSpace(permissionKey) Then Return Nothing
        Dim result As VelratoPermissionDefinition = Nothing
        ByKey.TryGetValue(permissionKey.Trim(), result)
        Return result
    End Function

    ''' <summary>
    ''' Runs inside the Presentations field initializer, before any definition exists.
    ''' </summary>
    Private Shared Function BuildModulePresentations() As List(Of VelratoPermissionModulePresentation)
        ' There is one presentation per entry of VelratoAppCatalog.All, in the same order.
        Return VelratoAppCatalog.All.Select(Function(app) ModulePresentation(app.Key, app.Caption, app.Category, app.DisplayOrder, app.IconField)).ToList()
    End Function

    Private Shared Function ModulePresentation(key As String, caption As String, category As String, displayOrder As Integer, iconField As String) As VelratoPermissionModulePresentation
        Return New VelratoPermissionModulePresentation With {
            .Key = key,
            .Caption = caption,
            .Category = category,
            .DisplayOrder = displayOrder,
            .IconField = iconField
        }
    End Function

    ''' <summary>
    ''' Works in two passes over the finished list. The first copies module metadata from the
    ''' presentation whose key matches ResolveModuleKey; rows with no match keep their module fields
    ''' unset. The second builds ResourceCaption and FullCaption, and needs every row present
    ''' because a caption may come from a sibling added later, such as hospital.invoice.access from
    ''' AddHospitalDocumentActions.
    ''' </summary>
    Private Shared Sub ApplyPresentationMetadata(definitionItems As IEnumerable(Of VelratoPermissionDefinition))
        For Each item In definitionItems
            Dim moduleKey = ResolveModuleKey(item)
            ' Linear, case-insensitive search for each definition; if two presentations share a
            ' key, the first one wins.
            Dim presentation = Presentations.FirstOrDefault(Function(module1) String.Equals(module1.Key, moduleKey, StringComparison.OrdinalIgnoreCase))
            If presentation IsNot Nothing Then
                item.ModuleKey = presentation.Key
                item.ModuleCaption = presentation.Caption
                item.ModuleCategory = presentation.Category
                item.ModuleOrder = presentation.DisplayOrder
                item.ModuleIconField = presentation.IconField
            End If
        Next

        Dim allDefinitions = definitionItems.ToList()
        For Each item In allDefinitions
            ' The resource caption comes from the first row with the same ResourceKey whose action
            ' is Access or which is a container. For sales.invoice.edit that is
            ' sales.invoice.access; a resource with neither, such as sales.marble, falls back to
            ' the row's own Caption.
            Dim resource = allDefinitions.FirstOrDefault(Function(candidate) String.Equals(candidate.ResourceKey, item.ResourceKey, StringComparison.OrdinalIgnoreCase) AndAlso (String.Equals(candidate.ActionName, "Access", StringComparison.OrdinalIgnoreCase) OrElse candidate.IsContainer))
            item.ResourceCaption = If(resource Is Nothing, item.Caption, resource.Caption)
            Dim parts As New List(Of String)()
            ' Comparing with String.Empty in VB also treats Nothing as empty, so a row whose
            ' module was not resolved contributes no module segment.
            If item.ModuleCaption <> String.Empty Then parts.Add(item.ModuleCaption)
            ' Containers skip the resource segment, and it is also dropped when it only repeats
            ' the module caption.
            If Not item.IsContainer AndAlso item.ResourceCaption <> String.Empty AndAlso item.ResourceCaption <> item.ModuleCaption Then parts.Add(item.ResourceCaption)
            ' Example: module.sales.access becomes module caption › الدخول إلى التطبيق;
            ' sales.invoice.access becomes module caption › فاتورة مبيعات; sales.invoice.edit
            ' becomes module caption › فاتورة مبيعات › تعديل, because only non-Access actions
            ' append their own caption.
            If item.IsContainer Then
                parts.Add("الدخول إلى التطبيق")
            ElseIf Not String.Equals(item.ActionName, "Access", StringComparison.OrdinalIgnoreCase) Then
                parts.Add(item.Caption)
            End If
            item.FullCaption = String.Join(" › ", parts)
        Next
    End Sub

    ''' <summary>
    ''' Maps a definition to the presentation key used by ApplyPresentationMetadata. Customer and
    ''' supplier cards are checked first, so they land under accountcards despite their sales and
    ''' purchases domains. The workorders domain maps to manufacturing, and an unknown domain gives
    ''' an empty key, which matches no presentation.
    ''' </summary>
    Private Shared Function ResolveModuleKey(definition As VelratoPermissionDefinition) As String
        If definition Is Nothing Then Return String.Empty
        If String.Equals(definition.ResourceKey, "sales.customer", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(definition.ResourceKey, "purchases.supplier", StringComparison.OrdinalIgnoreCase) Then Return "accountcards"
        Select Case definition.DomainKey
            Case "accountcards" : Return "accountcards"
            Case "welvezo" : Return "welvezo"
            Case "store" : Return "store"
            Case "sales" : Return "sales"
            Case "purchases" : Return "purchases"
            Case "inventory" : Return "inventory"
            Case "accounting" : Return "accounting"
            Case "archive" : Return "archive"
            Case "workorders" : Return "manufacturing"
            Case "hospital" : Return "hospital"
            Case "rooms" : Return "rooms"
            Case "fixedassets" : Return "fixedassets"
            Case "payroll" : Return "payroll"
            Case "shifts" : Return "shifts"
            Case "projects" : Return "projects"
            Case "crm" : Return "crm"
            Case "branches" : Return "branches"
            Case "settings" : Return "settings"
            ' The documentprivacy container gets an empty key and so no module data, while its
            ' access and classification rows go to settings.
            Case "documentprivacy"
                Return If(definition.IsContainer, String.Empty, "settings")
            ' Receipts are split by resource: any receipts.currency.* key goes to foreigncurrency,
            ' payment to payments, transfer and both settlements to settlements, and everything
            ' else, including collection, reports and the receipts section bridges, to
            ' collections.
            Case "receipts"
                If definition.ResourceKey.StartsWith("receipts.currency.", StringComparison.OrdinalIgnoreCase) Then Return "foreigncurrency"
                Select Case definition.ResourceKey
                    Case "receipts.payment" : Return "payments"
                    Case "receipts.transfer", "receipts.cashsettlement", "receipts.cardsettlement" : Return "settlements"
                    Case Else : Return "collections"
                End Select
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Returns the key a definition is seeded from, or its own key when it has none. Example:
    ''' sales.invoice.editdraft gives sales.invoice.edit, hospital.invoice.unlock gives
    ''' hospital.invoice.lock, and accounting.financialtxn.editdraft gives itself because
    ''' AddFinancialTxnResource sets no seed.
    ''' </summary>
    Public Shared Function CapacityBasisKey(definition As VelratoPermissionDefinition) As String
        If definition Is Nothing Then Return String.Empty
        Return If(String.IsNullOrEmpty(definition.SeedFromKey), definition.PermissionKey, definition.SeedFromKey)
    End Function

    ' تعديل المسودة/المعتمد المشتق من عمود التعديل (متلازمة الحالة).
    Public Shared Function IsSeededEditAction(definition As VelratoPermissionDefinition) As Boolean
        ' True only for EditDraft or EditApproved rows that have a seed and a
        ' RequiredActionContractVersion of zero; seeded Unlock rows fail the action test. In this
        ' catalog only the editdraft and editapproved rows from AddResource can pass.
        Return definition IsNot Nothing _
            AndAlso definition.RequiredActionContractVersion = 0 _
            AndAlso Not String.IsNullOrEmpty(definition.SeedFromKey) _
            AndAlso (String.Equals(definition.ActionName, "EditDraft", StringComparison.OrdinalIgnoreCase) _
                OrElse String.Equals(definition.ActionName, "EditApproved", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Collects every seeded row: editdraft and editapproved of resources built with edit, unlock
    ''' of resources built with lock, and hospital.invoice.unlock. Keys are lowered and the set
    ''' ignores case, so lookups match in any casing.
    ''' </summary>
    Public Shared Function SeededActionKeys() As HashSet(Of String)
        Return New HashSet(Of String)(Definitions.Where(
            Function(item) Not String.IsNullOrEmpty(item.SeedFromKey)) _
            .Select(Function(item) item.PermissionKey.ToLowerInvariant()), StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A late bridge is at or above LateBridgeFirstVersion, unseeded, and backed by exactly one
    ''' legacy column. sales.order.confirm at 1050 with AllowOrderConfirm qualifies, as does the crm
    ''' container at 1045 with CrmColumn; hospital.invoice.lock at 1020 and the cross-branch stock
    ''' lookup with no column do not.
    ''' </summary>
    Public Shared Function IsLateColumnDefinition(definition As VelratoPermissionDefinition) As Boolean
        Return definition IsNot Nothing AndAlso definition.BackfillVersion >= LateBridgeFirstVersion _
            AndAlso String.IsNullOrEmpty(definition.SeedFromKey) AndAlso definition.LegacyFields IsNot Nothing AndAlso definition.LegacyFields.Length = 1
    End Function

    ''' <summary>
    ''' Same test as IsLateColumnDefinition applied to the whole catalog, returning lowered keys. It
    ''' reads LegacyFields.Length directly; every builder here stores a non-null array, falling back
    ''' to Array.Empty.
    ''' </summary>
    Public Shared Function LateBridgeKeys() As HashSet(Of String)
        Return New HashSet(Of String)(Definitions.Where(
            Function(item) item.BackfillVersion >= LateBridgeFirstVersion AndAlso String.IsNullOrEmpty(item.SeedFromKey) _
            AndAlso item.LegacyFields.Length = 1).Select(Function(item) item.PermissionKey.ToLowerInvariant()), StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns every row that lists the trimmed column, ignoring case; blank input gives an empty
    ''' list, never Nothing. A shared column yields many rows: ChEditHaraka matches each edit,
    ''' editdraft and editapproved row plus the journal cancel row, and AllowLockDocument matches
    ''' all lock and unlock rows except the financial transaction pair.
    ''' </summary>
    Public Shared Function FindByLegacyField(fieldName As String) As List(Of VelratoPermissionDefinition)
        If String.IsNullOrWhiteSpace(fieldName) Then Return New List(Of VelratoPermissionDefinition)
        Return Definitions.Where(Function(item) item.LegacyFields.Any(Function(candidate) String.Equals(candidate, fieldName.Trim(), StringComparison.OrdinalIgnoreCase))).ToList()
    End Function

    ''' <summary>
    ''' Lists one resource's rows in SortOrder; the key is compared ignoring case but, unlike Find,
    ''' is not trimmed. Example: hospital.invoice gives edit, delete, lock and unlock from
    ''' BuildDefinitions, then access, create, view and print from AddHospitalDocumentActions, which
    ''' runs later.
    ''' </summary>
    Public Shared Function ResourceDefinitions(resourceKey As String) As List(Of VelratoPermissionDefinition)
        If String.IsNullOrWhiteSpace(resourceKey) Then Return New List(Of VelratoPermissionDefinition)
        Return Definitions.Where(Function(item) String.Equals(item.ResourceKey, resourceKey, StringComparison.OrdinalIgnoreCase)).OrderBy(Function(item) item.SortOrder).ToList()
    End Function

    ''' <summary>
    ''' يبني مفتاح صلاحية مستند دفتري من نوعه. الأنواع غير المعروفة أو المفاتيح غير الموجودة
    ''' في الكتالوج تعود بسلسلة فارغة ليستمر تحقق الشاشة القديم.
    ''' </summary>
    Public Shared Function DocumentPermissionKey(documentType As Long, actionName As String) As String
        Dim resource As String
        ' Types 5 and 17 both map to sales.order and 13 and 18 to purchases.order; any type not
        ' listed, including the receipt types handled by ReceiptPermissionKey, returns an empty
        ' string.
        Select Case documentType
            Case 1 : resource = "sales.invoice"
            Case 3 : resource = "sales.return"
            Case 5, 17 : resource = "sales.order"
            Case 2 : resource = "purchases.invoice"
            Case 4 : resource = "purchases.return"
            Case 13, 18 : resource = "purchases.order"
            Case 6 : resource = "inventory.opening"
            Case 10 : resource = "inventory.memo"
            Case 14 : resource = "workorders.production"
            Case 15 : resource = "inventory.issue"
            Case 16 : resource = "inventory.receipt"
            Case 22 : resource = "hospital.invoice"
            Case FinancialTxnDocumentType : resource = FinancialTxnResourceKey
            Case Else : Return String.Empty
        End Select
        ' The action is trimmed and lowered before joining, and the key is returned only if Find
        ' knows it. Example: (1, " Edit ") gives sales.invoice.edit; (22, "Approve") gives an
        ' empty string because hospital.invoice has no approve row; a Nothing action leaves a
        ' trailing dot, which is never a key.
        Dim normalized = (If(actionName, String.Empty)).Trim().ToLowerInvariant()
        Dim combined = resource & "." & normalized
        Return If(Find(combined) IsNot Nothing, combined, String.Empty)
    End Function

    ''' <summary>
    ''' Receipt counterpart of DocumentPermissionKey for types 8, 9, 12, 19 and 20, with the same
    ''' trimming, lowering and existence check. Cash and card settlements have no type number here,
    ''' so BuildBookBackedResourceKeys adds them by name.
    ''' </summary>
    Public Shared Function ReceiptPermissionKey(documentType As Long, actionName As String) As String
        Dim resource As String
        Select Case documentType
            Case 8 : resource = "receipts.collection"
            Case 9 : resource = "receipts.payment"
            Case 12 : resource = "receipts.transfer"
            Case 19 : resource = "receipts.currency.purchase"
            Case 20 : resource = "receipts.currency.sale"
            Case Else : Return String.Empty
        End Select
        Dim normalized = (If(actionName, String.Empty)).Trim().ToLowerInvariant()
        Dim combined = resource & "." & normalized
        Return If(Find(combined) IsNot Nothing, combined, String.Empty)
    End Function

    Private Shared Function BuildBookBackedResourceKeys() As HashSet(Of String)
        Dim keys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Probes every type from 1 to 24 with the Access action, so a type contributes only when
        ' its resource has an access row; hospital.invoice qualifies through the row from
        ' AddHospitalDocumentActions. Type 25 is outside the loop, which is why the financial
        ' transaction resource is added below.
        For typeId = 1L To 24L
            Dim invoice = ResourceOf(DocumentPermissionKey(typeId, "Access"))
            If invoice <> String.Empty Then keys.Add(invoice)
            Dim receipt = ResourceOf(ReceiptPermissionKey(typeId, "Access"))
            If receipt <> String.Empty Then keys.Add(receipt)
        Next
        ' Resources with no document type number in either mapping are added by name.
        keys.Add("accounting.journal")
        keys.Add("receipts.cashsettlement")
        keys.Add("receipts.cardsettlement")
        keys.Add(FinancialTxnResourceKey)
        Return keys
    End Function

    ''' <summary>
    ''' Turns a permission key back into its resource key; blank or unknown keys give an empty
    ''' string, which the builder above skips.
    ''' </summary>
    Private Shared Function ResourceOf(permissionKey As String) As String
        If String.IsNullOrWhiteSpace(permissionKey) Then Return String.Empty
        Dim definition = Find(permissionKey)
        Return If(definition Is Nothing, String.Empty, definition.ResourceKey)
    End Function

    ' المورد المدعوم ببيانات التشغيل أو القيود المحفوظة.
    Public Shared Function IsBookBackedResource(resourceKey As String) As Boolean
        ' Trims, and ignores case through the set's comparer; blank input gives False.
        If String.IsNullOrWhiteSpace(resourceKey) Then Return False
        Return BookBackedResourceKeys.Contains(resourceKey.Trim())
    End Function

    ''' <summary>
    ''' Decides whether denying one definition also denies another. The same key always covers;
    ''' otherwise both must share a resource, and then Edit covers EditDraft and EditApproved while
    ''' Lock covers Unlock. It is one-way: denying sales.invoice.edit covers
    ''' sales.invoice.editapproved, but denying editdraft does not cover edit, and a sales.invoice
    ''' lock never covers purchases.invoice.unlock.
    ''' </summary>
    Public Shared Function DenyFamilyCovers(deniedDefinition As VelratoPermissionDefinition, targetDefinition As VelratoPermissionDefinition) As Boolean
        If deniedDefinition Is Nothing OrElse targetDefinition Is Nothing Then Return False
        If String.Equals(deniedDefinition.PermissionKey, targetDefinition.PermissionKey, StringComparison.OrdinalIgnoreCase) Then Return True
        If Not String.Equals(deniedDefinition.ResourceKey, targetDefinition.ResourceKey, StringComparison.OrdinalIgnoreCase) Then Return False
        Dim deniedAction = deniedDefinition.ActionName
        Dim targetAction = targetDefinition.ActionName
        ' منع التعديل يشمل تعديل المسودة والمعتمد؛ منع القفل يشمل فتح القفل.
        If String.Equals(deniedAction, "Edit", StringComparison.OrdinalIgnoreCase) AndAlso
            (String.Equals(targetAction, "EditDraft", StringComparison.OrdinalIgnoreCase) OrElse
             String.Equals(targetAction, "EditApproved", StringComparison.OrdinalIgnoreCase)) Then Return True
        If String.Equals(deniedAction, "Lock", StringComparison.OrdinalIgnoreCase) AndAlso
            (String.Equals(targetAction, "Lock", StringComparison.OrdinalIgnoreCase) OrElse
             String.Equals(targetAction, "Unlock", StringComparison.OrdinalIgnoreCase)) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Inverse of DenyFamilyCovers: lists the other keys whose denial covers this definition. It
    ''' builds them by concatenation without checking the catalog, so sales.invoice.editapproved
    ''' gives sales.invoice.edit, hospital.invoice.unlock gives hospital.invoice.lock, and any other
    ''' action gives an empty list.
    ''' </summary>
    Public Shared Function DenyFamilyPredecessorKeys(definition As VelratoPermissionDefinition) As List(Of String)
        Dim keys As New List(Of String)()
        If definition Is Nothing Then Return keys
        If String.Equals(definition.ActionName, "EditDraft", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(definition.ActionName, "EditApproved", StringComparison.OrdinalIgnoreCase) Then
            keys.Add(definition.ResourceKey & ".edit")
        ElseIf String.Equals(definition.ActionName, "Unlock", StringComparison.OrdinalIgnoreCase) Then
            keys.Add(definition.ResourceKey & ".lock")
        End If
        Return keys
    End Function

    ''' <summary>
    ''' Adds every definition in display order: all helpers share the ByRef order counter, so
    ''' SortOrder is the global insertion position starting at 1. Statements written as
    ''' result(result.Count - 1) patch the row just added and must stay directly after the call that
    ''' added it; after AddResource that row is the last action it emitted.
    ''' </summary>
    Private Shared Function BuildDefinitions() As List(Of VelratoPermissionDefinition)
        Dim result As New List(Of VelratoPermissionDefinition)()
        Dim order As Integer = 0

        AddDomain(result, order, "sales", "المبيعات", "Invoices", "RibbonPageGroup_Pay")
        ' With every flag and supportsLock set, AddResource emits twelve rows here: access,
        ' create, view, edit, editdraft, editapproved, delete, print, approve, cancel, lock and
        ' unlock. The save column CanFatoraPayDon also serves as the approve column.
        AddResource(result, order, "sales", "sales.invoice", "فاتورة مبيعات", "Invoices", "BarFatoraPay", "CanFatoraPayDon", True, True, True, True, "ChDeleteHaraka", "CanFatoraPayDon", True)
        AddResource(result, order, "sales", "sales.return", "مردود مبيعات", "Invoices", "BarFatoraReturnPay", "CanFatoraPayDon", True, True, True, True, "ChDeleteHaraka", "CanFatoraPayDon", True)
        ' Same shape as the invoice, with approve and cancel left visible and the approve row
        ' stamped with OrderApproveBackfillVersion; confirm, close and the other order steps are
        ' appended later by AddOrderWorkflowActions.
        AddResource(result, order, "sales", "sales.order", "عرض سعر", "Invoices", "BarFatoraTempPay", "CanFatoraPayDon", True, True, True, True, "ChDeleteHaraka", "CanFatoraPayDon", True, True, True, True, OrderApproveBackfillVersion)
        AddAccess(result, order, "sales", "sales.reports", "تقارير المبيعات", "Invoices", "BarFatoraHaraka")
        AddAccess(result, order, "sales", "sales.customer", "بطاقة عميل", "AccountCards", "BarCustomer")
        ' Marble actions use the sales invoice column as license name but have their own legacy
        ' columns; the resource has no Access row, so its captions fall back to each action's own
        ' caption.
        AddSimpleAction(result, order, "sales", "sales.marble", "sales.marble.wages", "عرض وطباعة أجور الفنيين", "View", "Invoices", "BarFatoraPay", "ShowMarbleTechnicianWages")
        AddSimpleAction(result, order, "sales", "sales.marble", "sales.marble.subpack.split", "السماح ببيع الحزم الفرعية مفصلة", "Edit", "Invoices", "BarFatoraPay", "AllowSplitSubPack")

        AddDomain(result, order, "purchases", "المشتريات", "Invoices", "RibbonPageGroup_Shra")
        AddResource(result, order, "purchases", "purchases.invoice", "فاتورة مشتريات", "Invoices", "BarFatoraShra", "CanFatoraShraDon", True, True, True, True, "ChDeleteHaraka", "CanFatoraShraDon", True)
        AddResource(result, order, "purchases", "purchases.return", "مردود مشتريات", "Invoices", "BarFatoraReturnShra", "CanFatoraShraDon", True, True, True, True, "ChDeleteHaraka", "CanFatoraShraDon", True)
        AddResource(result, order, "purchases", "purchases.order", "طلب شراء", "Invoices", "BarFatoraTempShra", "CanFatoraShraDon", True, True, True, True, "ChDeleteHaraka", "CanFatoraShraDon", True, True, True, True, OrderApproveBackfillVersion)
        AddAccess(result, order, "purchases", "purchases.reports", "تقارير المشتريات", "Invoices", "BarFatoraHaraka")
        AddAccess(result, order, "purchases", "purchases.supplier", "بطاقة مورد", "AccountCards", "BarSupplier")

        AddDomain(result, order, "accountcards", "بطاقات الحسابات", "General", "RibbonPageCards")

        AddDomain(result, order, "receipts", "الإيصالات", "Receipts", "RibbonPageAlEsalat")
        ' Receipt resources use their screen column for both access and save; cancel stays on
        ' ChDeleteHaraka and approve borrows the purchase or sale done column.
        AddResource(result, order, "receipts", "receipts.collection", "إيصال قبض", "Receipts", "BarEsalQabd", "BarEsalQabd", True, True, True, True, "ChDeleteHaraka", "CanFatoraShraDon", True)
        AddResource(result, order, "receipts", "receipts.payment", "إيصال دفع", "Receipts", "BarEsalSarf", "BarEsalSarf", True, True, True, True, "ChDeleteHaraka", "CanFatoraPayDon", True)
        AddResource(result, order, "receipts", "receipts.transfer", "تحويل خزينة", "Receipts", "BarEsalTahweel", "BarEsalTahweel", True, True, True, True, "ChDeleteHaraka", "CanFatoraShraDon", True)
        ' Settlements pass no approve column and approveVisible False, so approve and cancel rows
        ' exist but are hidden and not shadow-refinable, with approve on the access column; no
        ' lock rows are added.
        AddResource(result, order, "receipts", "receipts.cashsettlement", "تسوية خزينة", "Receipts", "BarQaidTaswya", "BarQaidTaswya", True, True, True, True, "ChDeleteHaraka", Nothing, False, False)
        AddResource(result, order, "receipts", "receipts.cardsettlement", "تسوية بطاقة / مصرف", "Receipts", "BarQaidTaswyaCard", "BarQaidTaswyaCard", True, True, True, True, "ChDeleteHaraka", Nothing, False, False)
        AddAccess(result, order, "receipts", "receipts.reports", "تقرير حركة الإيصالات", "Receipts", "BarEsalHaraka")
        ' Currency receipts get lock rows but no approve column, so approve falls back to the
        ' access column.
        AddResource(result, order, "receipts", "receipts.currency.purchase", "شراء عملة", "Currency", "BarCurrencyEsalShra", "BarCurrencyEsalShra", True, True, True, True, "ChDeleteHaraka", Nothing, True)
        AddResource(result, order, "receipts", "receipts.currency.sale", "بيع عملة", "Currency", "BarCurrencyEsalPay", "BarCurrencyEsalPay", True, True, True, True, "ChDeleteHaraka", Nothing, True)

        AddDomain(result, order, "inventory", "المخزون", "Inventory", "RibbonPageAlmakhzon")
        AddAccess(result, order, "inventory", "inventory.item", "بطاقة الصنف", "Inventory", "BarItem")
        AddResource(result, order, "inventory", "inventory.opening", "رصيد افتتاحي", "StoreManagement", "BarFatoraFirst", "BarFatoraFirst", True, True, True, True, "ChDeleteHaraka", "CanFatoraShraDon", True)
        AddResource(result, order, "inventory", "inventory.memo", "مذكرة مخزون", "StoreManagement", "BarFatoraStore", "BarFatoraStore", True, True, True, True, "ChDeleteHaraka", "CanFatoraShraDon", True)
        AddResource(result, order, "inventory", "inventory.receipt", "إذن استلام", "StoreManagement", "BarFatoraEstelam", "BarFatoraEstelam", True, True, True, True, "ChDeleteHaraka", "CanFatoraShraDon", True)
        AddResource(result, order, "inventory", "inventory.issue", "إذن صرف", "StoreManagement", "BarFatoraSarf", "BarFatoraSarf", True, True, True, True, "ChDeleteHaraka", "CanFatoraPayDon", True)
        AddResource(result, order, "inventory", "inventory.count", "تسويات جردية", "Inventory", "BarItemJard", "BarItemJard", True, True, True, True, "ChDeleteHaraka", Nothing, False, False)
        AddResource(result, order, "inventory", "inventory.countmemo", "مذكرة الجرد", "Inventory", "BarItemJardMemo", "BarItemJardMemo", True, True, True, True, "ChDeleteHaraka", Nothing, False, False)
        AddResource(result, order, "inventory", "inventory.valuecorrection", "تصحيح قيمة الجرد", "Inventory", "BarItemJardValueCorrection", "BarItemJardValueCorrection", True, True, True, True, "ChDeleteHaraka", Nothing, False, False)
        AddAccess(result, order, "inventory", "inventory.itemmovement", "حركة صنف", "Inventory", "BarItemHaraka")
        AddAccess(result, order, "inventory", "inventory.stockmovement", "حركة المخزون", "Inventory", "BarMakhzonHaraka")
        AddAccess(result, order, "inventory", "inventory.balance", "أرصدة الأصناف", "Inventory", "BarItemMelsavel")
        ' الاطلاع على أرصدة جميع المخازن قرار إداري مستقل عن فتح مخزن المستند.
        AddSimpleAction(result, order, "inventory", "inventory.crossbranchstocklookup", "inventory.crossbranchstocklookup.access", "الاطلاع على أرصدة جميع المخازن", "Access", "Inventory", "BarItemMelsavel", Array.Empty(Of String)(), False)

        ' A domain may list several ribbon columns; the first becomes LicensePermissionName and
        ' all are kept in LegacyFields.
        AddDomain(result, order, "accounting", "الحسابات", "Accounting", "RibbonPageHesabat", "RibbonPageHesaba")
        ' The journal uses ChEditHaraka as its cancel column instead of the default
        ' ChDeleteHaraka, and its approve falls back to BarQaidMaly.
        AddResource(result, order, "accounting", "accounting.journal", "القيد المالي", "Accounting", "BarQaidMaly", "BarQaidMaly", True, True, True, True, "ChEditHaraka", Nothing, True)
        AddAccess(result, order, "accounting", "accounting.accounts", "دليل الحسابات", "Accounting", "BarTree")
        AddAccess(result, order, "accounting", "accounting.accountmovement", "كشف حساب", "Accounting", "BarTreeHaraka")
        AddAccess(result, order, "accounting", "accounting.journalreport", "الحركة اليومية", "Accounting", "BarQaidHaraka")
        AddAccess(result, order, "accounting", "accounting.trialbalance", "ميزان المراجعة", "Accounting", "BarMezanAlmoraja")
        AddAccess(result, order, "accounting", "accounting.finalreport", "التقارير الختامية", "Accounting", "BarFinalReport")
        AddAccess(result, order, "accounting", "accounting.statements", "القوائم المالية", "Accounting", "BarFinancialStatements")

        ' AddDomain takes no version, so the container's BackfillVersion is set on the next line
        ' against the row just added.
        AddDomain(result, order, "crm", "علاقات العملاء", "CRM", CrmColumn)
        result(result.Count - 1).BackfillVersion = CrmBackfillVersion

        AddDomain(result, order, "archive", "الأرشيف", "Archive", "BarArchiveCenter")
        AddAccess(result, order, "archive", "archive.center", "مركز الأرشيف", "Archive", "BarArchiveCenter")
        AddSimpleAction(result, order, "archive", "archive.file", "archive.file.create", "إضافة ملف", "Create", "Archive", "BarArchiveCenter", "ChArchiveEdit")
        AddSimpleAction(result, order, "archive", "archive.file", "archive.file.edit", "تحرير وحفظ إصدار", "Edit", "Archive", "BarArchiveCenter", "ChArchiveEdit")
        AddSimpleAction(result, order, "archive", "archive.file", "archive.file.delete", "حذف ملف", "Delete", "Archive", "BarArchiveCenter", "ChDeleteHaraka")
        AddSimpleAction(result, order, "archive", "archive.general", "archive.general.manage", "إدارة مجلدات الأرشيف العام", "Approve", "Archive", "BarArchiveCenter", "ChArchiveGeneralManage")

        ' Both spellings of the work-order ribbon page are kept as legacy fields;
        ' LegacyColumnAlias maps each to the other.
        AddDomain(result, order, "workorders", "أوامر العمل والتصنيع", "WorkOrders", "RibbonPage_GarmetraAmal", "RibbonPageGarmetraAmal")
        ' supportsApprove is False, so the approve, cancel and lock arguments after it have no
        ' effect; approval is the separate workorders.order.approve row below, with its own
        ' column.
        AddResource(result, order, "workorders", "workorders.order", "أمر عمل", "WorkOrders", "BarGarmetraAmal", "BarGarmetraAmal", True, True, True, False, "ChDeleteHaraka", Nothing, False, True, True)
        AddResource(result, order, "workorders", "workorders.production", "فاتورة إنتاج", "WorkOrders", "BarFatoraEntaj", "BarFatoraEntaj", True, True, True, True, "ChDeleteHaraka", "CanFatoraShraDon", True)
        AddAccess(result, order, "workorders", "workorders.reports", "تقارير أوامر العمل", "WorkOrders", "BarGarmetraAmalHaraka")
        AddSimpleAction(result, order, "workorders", "workorders.order", "workorders.order.approve", "اعتماد أمر العمل", "Approve", "WorkOrders", "BarGarmetraAmal", "BarAllowConfirmGarmetraAmal")

        AddDomain(result, order, "hospital", "المستشفى", "Hospital", "RibbonPageHospitalCard")
        AddAccess(result, order, "hospital", "hospital.patient", "ملف المريض", "Hospital", "BarHospitalSick")
        AddAccess(result, order, "hospital", "hospital.service", "الخدمات الطبية", "Hospital", "BarHospitalKhedma")
        ' Hides hospital.service.access only; its caption still feeds the captions of any
        ' hospital.service row.
        result(result.Count - 1).Hidden = True
        AddAccess(result, order, "hospital", "hospital.lab", "نتائج المختبر", "Hospital", "BarHospitalLabResult")
        AddAccess(result, order, "hospital", "hospital.lab-settings", "إعداد المختبر", "Hospital", "BarHospitalLabDevice")
        AddAccess(result, order, "hospital", "hospital.operation-schedule", "جدول العمليات", "Hospital", "BarHospitalOperationSchedule")
        AddSimpleAction(result, order, "hospital", "hospital.operation-schedule", "hospital.operation-schedule.edit", "تنسيق جدول العمليات", "Edit", "Hospital", "BarHospitalOperationSchedule", "BarHospitalOperationScheduleEdit")
        AddSimpleAction(result, order, "hospital", "hospital.patient", "hospital.patient.edit", "تعديل ملف المريض", "Edit", "Hospital", "BarHospitalSick", "ChEditSick")
        AddSimpleAction(result, order, "hospital", "hospital.patient", "hospital.patient.delete", "حذف ملف المريض", "Delete", "Hospital", "BarHospitalSick", "ChDeleteSick")
        AddSimpleAction(result, order, "hospital", "hospital.invoice", "hospital.invoice.edit", "تعديل فاتورة المستشفى", "Edit", "Hospital", "BarHospitalKhedma", "ChEditFat")
        AddSimpleAction(result, order, "hospital", "hospital.invoice", "hospital.invoice.delete", "حذف فاتورة المستشفى", "Delete", "Hospital", "BarHospitalKhedma", "ChDeleteFat")
        ' hospital.invoice is not built with AddResource, so its lock pair is assembled here with
        ' the same version, ShadowRefinable flag and unlock seed that AddResource applies to lock
        ' pairs.
        AddSimpleAction(result, order, "hospital", "hospital.invoice", "hospital.invoice.lock", "قفل وفتح فاتورة المستشفى", "Lock", "Hospital", "BarHospitalKhedma", DocumentLockColumn)
        result(result.Count - 1).BackfillVersion = DocumentLockBackfillVersion
        result(result.Count - 1).ShadowRefinable = True
        AddSimpleAction(result, order, "hospital", "hospital.invoice", "hospital.invoice.unlock", "فتح قفل فاتورة المستشفى", "Unlock", "Hospital", "BarHospitalKhedma", DocumentLockColumn)
        result(result.Count - 1).ShadowRefinable = True
        result(result.Count - 1).SeedFromKey = "hospital.invoice.lock"

        AddDomain(result, order, "rooms", "الغرف", "Rooms", "RibbonPageRoom")
        AddAccess(result, order, "rooms", "rooms.card", "إدارة الغرف", "Rooms", "BarRoom")
        AddAccess(result, order, "rooms", "rooms.booking", "الحجز", "Rooms", "BarFatoraHajez")
        AddSimpleAction(result, order, "rooms", "rooms.booking", "rooms.booking.checkin", "تسجيل الدخول", "Approve", "Rooms", "BarFatoraHajez", "AllowCheckIn")
        AddSimpleAction(result, order, "rooms", "rooms.booking", "rooms.booking.checkout", "تسجيل الخروج", "Cancel", "Rooms", "BarFatoraHajez", "AllowCheckOut")

        AddDomain(result, order, "fixedassets", "الأصول الثابتة", "FixedAssets", "RibbonPageFixedAssets")
        ' Each pair is a column and a caption. The resource key drops the first three characters
        ' of the column and lowers the rest, so BarFixedAssetTypes becomes
        ' fixedassets.fixedassettypes with key fixedassets.fixedassettypes.access; a column
        ' without a three-character prefix would give a wrong key.
        For Each item In New String()() {
            New String() {"BarFixedAssetTypes", "أنواع الأصول"}, New String() {"BarFixedAssetCard", "بطاقة أصل"}, New String() {"BarFixedAssetMovement", "حركات الأصول"},
            New String() {"BarFixedAssetDepreciation", "إهلاك شهري"}, New String() {"BarFixedAssetDisposal", "بيع واستبعاد أصل"},
            New String() {"BarFixedAssetInventoryTransfer", "تحويل مخزون إلى أصل"}, New String() {"BarFixedAssetReports", "تقارير الأصول"}
        }
            AddAccess(result, order, "fixedassets", "fixedassets." & item(0).Substring(3).ToLowerInvariant(), item(1), "FixedAssets", item(0))
        Next

        AddDomain(result, order, "payroll", "المرتبات", "Payroll", "RibbonPagePayroll")
        AddAccess(result, order, "payroll", "payroll.run", "تشغيل المرتبات", "Payroll", "BarPayrollRun")

        AddDomain(result, order, "shifts", "الورديات", "Shifts", "RibbonPageGroup_ShiftSetting")
        AddAccess(result, order, "shifts", "shifts.open", "فتح وردية", "Shifts", "BarShiftOpen")
        AddAccess(result, order, "shifts", "shifts.join", "الدخول في وردية", "Shifts", "BarShiftJoin")
        AddAccess(result, order, "shifts", "shifts.close", "إقفال وردية", "Shifts", "BarShiftClose")
        AddAccess(result, order, "shifts", "shifts.archive", "أرشيف الورديات", "Shifts", "BarShiftArchive")
        AddAccess(result, order, "shifts", "shifts.analysis", "تحليل الورديات", "Shifts", "BarShiftAnalysis")

        ' The projects and branches containers list their screen columns, while the per-screen
        ' rows come from AddLegacyBridges with later backfill versions.
        AddDomain(result, order, "projects", "المشاريع", "Projects", "BarProject", "BarProjectAllocation", "BarProjectHaraka", "BarProjectVariance")

        AddDomain(result, order, "branches", "الفروع", "Branches", "BarBranch", "BarBranchReports")

        AddDomain(result, order, "settings", "الإعدادات والأمان", "General", "RibbonPageSetting")
        AddAccess(result, order, "settings", "settings.system", "إعدادات النظام", "General", "BarSetting")
        AddAccess(result, order, "settings", "settings.security", "صلاحيات المستخدمين", "General", "BarSecurity")
        AddAccess(result, order, "settings", "settings.history", "حركة المستخدمين", "UserHistory", "BarUserHistory")
        AddAccess(result, order, "settings", "settings.whatsapp", "الواتساب", "WhatsApp", "BarWhatsApp")
        ' Called here so every bridge row, including financial transaction, hospital document and
        ' order workflow rows, sorts after settings and before documentprivacy.
        AddLegacyBridges(result, order)
        ' ResolveModuleKey gives this container no module, while its children resolve to settings.
        AddDomain(result, order, "documentprivacy", "سرية المستندات", "General", "BarConfidentialDocuments", "BarTopSecretDocuments")
        AddAccess(result, order, "documentprivacy", "documents.confidential", "المستندات السرية", "General", "BarConfidentialDocuments")
        AddAccess(result, order, "documentprivacy", "documents.topsecret", "المستندات السرية للغاية", "General", "BarTopSecretDocuments")
        ' Count - 2 and Count - 1 are the two access rows just added; adding a row between them
        ' would move the version onto the wrong definitions.
        result(result.Count - 2).BackfillVersion = DocumentSecrecyBackfillVersion
        result(result.Count - 1).BackfillVersion = DocumentSecrecyBackfillVersion
        ' The classification column serves as both license name and legacy field.
        AddSimpleAction(result, order, "documentprivacy", "documents.classification", "documents.classification.change", "تغيير درجة السرية", "Access", "General", DocumentClassificationChangeColumn, DocumentClassificationChangeColumn)
        result(result.Count - 1).BackfillVersion = DocumentClassificationChangeBackfillVersion

        ' Must run after every row exists, since resource captions are taken from sibling rows and
        ' module data from Presentations.
        ApplyPresentationMetadata(result)

        Return result
    End Function

    ''' <summary>
    ''' Case-insensitive membership test on DerivedLegacyColumns; Nothing matches no entry and gives
    ''' False, and surrounding spaces are not trimmed.
    ''' </summary>
    Public Shared Function IsDerivedLegacyColumn(fieldName As String) As Boolean
        Return DerivedLegacyColumns.Any(Function(item) String.Equals(item, fieldName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Maps a column or ribbon item name to the reason it carries no permission; the text before
    ''' the colon is a category tag such as SystemItem, DerivedPermission or Policy.
    ''' </summary>
    Public Shared ReadOnly Property Exclusions As IReadOnlyDictionary(Of String, String)
        Get
            Return ExclusionMap
        End Get
    End Property

    ''' <summary>
    ''' Assigns through the indexer, so a name repeated across groups keeps its last reason instead
    ''' of throwing; lookups ignore case.
    ''' </summary>
    Private Shared Function BuildExclusions() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each item In {
                "_cloudActivateItem", "_cloudSwitchItem", "BarBarcodeReader", "BarButtonItem1", "BarButtonItem2", "BarClearPrinting", "BarHelp", "BarGuide",
                "BarQuery", "BarScheduler", "BarWorkspaceShortcut", "lblTrailRemain", "lblTrailTitle", "ResidentExit",
                "ResidentRestore", "ResidentStatus", "BarActiveInfo", "BarLogout", "BarUpdate", "RibbonPage2",
                "RibbonPage3", "BarSwitchBranch", "TxtBranchName"}
            result(item) = "SystemItem: أداة عامة لكل مستخدم مسجل، بلا عمود صلاحية"
        Next
        For Each item In {"RibbonPageArchive", "RibbonGroupArchive", "RibbonPageGroup_EsalPayments", "RibbonPageGroup_EsalSettlements", "RibbonPageGroup_FinancialVouchers", "RibbonPageGroup_MakhzonJard", "RibbonPageGroup_QaidAndPayroll", "RibbonPageGroup_RoomReports", "RibbonPageGroup_Projects", "RibbonPageGroup_Branches"}
            result(item) = "NoPermissionColumn: يظهر بظهور أوامره، بلا عمود صلاحية"
        Next
        For Each item In {"BarOrderTrackingShra", "BarOrderTrackingPay"}
            result(item) = "DerivedPermission: يتبع دخول أوامر الشراء أو التوريد ومفتاح دورة الأوامر، بلا عمود صلاحية"
        Next
        result("RibbonPageGroup_Marble") = "NoPermissionColumn: تظهر بتفعيل نشاط الرخام مع مجموعته، بلا عمود صلاحية"
        For Each item In {"BarMarbleCatalog", "BarMarbleSlabs"}
            result(item) = "DerivedPermission: يتبع تفعيل نشاط الرخام وصلاحية بطاقة الأصناف BarItem، بلا عمود صلاحية"
        Next
        result("BarMarbleWorkerStatement") = "DerivedPermission: يتبع تفعيل نشاط الرخام وصلاحية عرض أجور الفنيين ShowMarbleTechnicianWages، بلا عمود صلاحية"
        result("BarMarbleSettings") = "DerivedPermission: يتبع تفعيل نشاط الرخام وصلاحية إدارة الإعدادات BarSetting، بلا عمود صلاحية"
        For Each item In {"BarShiftUsers", "RibbonPageHospital", "NotAllowFatoraNaqdy"}
            result(item) = "Obsolete: عمود قديم لا يقرؤه البرنامج"
        Next
        For Each item In {"GroupNo", "GroupName", "FatoraType", "CurrAlkhasmNisba", "UserSarType", "AlkhasmType", "AlkhasmNisba", "HideFatoraDetails", "ShowUserShortCutButton", "SubLedgerPickMode"}
            result(item) = "Policy: إعداد أو قيد للدور وليس صلاحية"
        Next
        result("RibbonPageGroup_�Store") = "EncodingArtifact: اسم تالف في سكربت التحديث، والاسم الصحيح مكتلج"
        result("PermissionInstanceID") = "SystemColumn: هوية الدور في سجل السياسة السابقة (GUID)، ليست صلاحية"
        Return result
    End Function

    ''' <summary>
    ''' Returns the other spelling of the work-order ribbon page column, ignoring case, or an empty
    ''' string for any other name, Nothing included.
    ''' </summary>
    Public Shared Function LegacyColumnAlias(name As String) As String
        If String.Equals(name, "RibbonPage_GarmetraAmal", StringComparison.OrdinalIgnoreCase) Then Return "RibbonPageGarmetraAmal"
        If String.Equals(name, "RibbonPageGarmetraAmal", StringComparison.OrdinalIgnoreCase) Then Return "RibbonPage_GarmetraAmal"
        Return String.Empty
    End Function


    ''' <summary>
    ''' Key-only means a module container or an Access row stamped with LegacyBridgeBackfillVersion.
    ''' Example: module.sales.access and sales.changeprice.access qualify, while
    ''' settings.silaai.access at 1023 does not.
    ''' </summary>
    Friend Shared Function IsKeyOnlyRoleDefinition(definition As VelratoPermissionDefinition) As Boolean
        Return definition IsNot Nothing AndAlso (definition.IsContainer OrElse (definition.BackfillVersion = LegacyBridgeBackfillVersion AndAlso String.Equals(definition.ActionName, "Access", StringComparison.OrdinalIgnoreCase)))
    End Function
    ''' <summary>
    ''' True when a key-only row shares its resource with at least one row that is not key-only.
    ''' Example: hospital.admission.access is a 1002 bridge, while hospital.admission.create, edit,
    ''' delete and print carry 1028, so it counts as mixed.
    ''' </summary>
    Friend Shared Function IsMixedResourceKeyOnlyDefinition(definition As VelratoPermissionDefinition) As Boolean
        If IsKeyOnlyRoleDefinition(definition) AndAlso Not String.IsNullOrWhiteSpace(definition.ResourceKey) Then Return ResourceDefinitions(definition.ResourceKey).Any(Function(item) Not IsKeyOnlyRoleDefinition(item))
        Return False
    End Function
    ''' <summary>
    ''' Adds a module container keyed module.&lt;domain&gt;.access whose ResourceKey is the domain
    ''' itself and whose ActionName is Module; unlike action rows it gets no ParentKey. The first
    ''' legacy field doubles as license name, and with no fields both are empty.
    ''' </summary>
    Private Shared Sub AddDomain(result As List(Of VelratoPermissionDefinition), ByRef order As Integer, domainKey As String, caption As String, scopeTag As String, ParamArray legacyFields() As String)
        order += 1
        result.Add(New VelratoPermissionDefinition() With {
            .PermissionKey = "module." & domainKey & ".access",
            .DomainKey = domainKey,
            .ResourceKey = domainKey,
            .Caption = caption,
            .ActionName = "Module",
            .ScopeTag = scopeTag,
            .LicensePermissionName = If(legacyFields Is Nothing OrElse legacyFields.Length = 0, String.Empty, legacyFields(0)),
            .LegacyFields = If(legacyFields, Array.Empty(Of String)()),
            .IsContainer = True,
            .SortOrder = order
        })
    End Sub

    ''' <summary>
    ''' Shorthand for a resource's Access row in which one column is both license name and legacy
    ''' field.
    ''' </summary>
    Private Shared Sub AddAccess(result As List(Of VelratoPermissionDefinition), ByRef order As Integer, domainKey As String, resourceKey As String, caption As String, scopeTag As String, legacyField As String)
        AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".access", caption, "Access", scopeTag, legacyField, legacyField)
    End Sub

    ''' <summary>
    ''' Emits a resource's standard actions in fixed order: access, create, a hidden view derived
    ''' from access, then the optional edit trio, delete, print, approve with cancel, and the lock
    ''' pair. Every row takes accessLegacy as license name. The edit trio lists the save column and
    ''' ChEditHaraka with LegacyAllRequired set, editdraft and editapproved are seeded from edit,
    ''' and unlock from lock.
    ''' </summary>
    Private Shared Sub AddResource(result As List(Of VelratoPermissionDefinition), ByRef order As Integer, domainKey As String, resourceKey As String, caption As String, scopeTag As String,
                                   accessLegacy As String, saveLegacy As String, supportsEdit As Boolean, supportsDelete As Boolean, supportsPrint As Boolean, supportsApprove As Boolean,
                                   Optional cancelLegacyField As String = "ChDeleteHaraka", Optional approveLegacy As String = Nothing,
                                   Optional supportsLock As Boolean = False,
                                   Optional approveVisible As Boolean = True,
                                   Optional cancelVisible As Boolean = True,
                                   Optional addCancel As Boolean = True,
                                   Optional approveBackfillVersion As Integer = 0)
        AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".access", caption, "Access", scopeTag, accessLegacy, accessLegacy)
        AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".create", "إنشاء", "Create", scopeTag, accessLegacy, accessLegacy)
        result(result.Count - 1).ShadowRefinable = True
        AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".view", "عرض", "View", scopeTag, accessLegacy, accessLegacy)
        result(result.Count - 1).Hidden = True
        result(result.Count - 1).DerivedFromKey = resourceKey & ".access"
        If supportsEdit Then
            AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".edit", "تعديل", "Edit", scopeTag, accessLegacy, New String() {saveLegacy, "ChEditHaraka"}, True)
            result(result.Count - 1).ShadowRefinable = True
            AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".editdraft", "تعديل المعلق", "EditDraft", scopeTag, accessLegacy, New String() {saveLegacy, "ChEditHaraka"}, True)
            result(result.Count - 1).ShadowRefinable = True
            ' تعديل المسودة/المعتمد مُشتقان من التعديل (متلازمة الحالة).
            result(result.Count - 1).SeedFromKey = resourceKey & ".edit"
            AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".editapproved", "تعديل المعتمد", "EditApproved", scopeTag, accessLegacy, New String() {saveLegacy, "ChEditHaraka"}, True)
            result(result.Count - 1).ShadowRefinable = True
            result(result.Count - 1).SeedFromKey = resourceKey & ".edit"
            ' editapproved is hidden while editdraft stays visible.
            result(result.Count - 1).Hidden = True
        End If
        If supportsDelete Then
            AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".delete", "حذف", "Delete", scopeTag, accessLegacy, "ChDeleteHaraka")
            result(result.Count - 1).ShadowRefinable = True
        End If
        If supportsPrint Then AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".print", "طباعة", "Print", scopeTag, accessLegacy, accessLegacy)
        If supportsApprove Then
            ' A blank approveLegacy falls back to the access column.
            AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".approve", "ترحيل", "Approve", scopeTag, accessLegacy, If(String.IsNullOrWhiteSpace(approveLegacy), accessLegacy, approveLegacy))
            result(result.Count - 1).Hidden = Not approveVisible
            result(result.Count - 1).ShadowRefinable = approveVisible
            ' Always assigned, so approve rows from callers that omit the argument get 0.
            result(result.Count - 1).BackfillVersion = approveBackfillVersion
            ' Cancel is only ever added together with approve.
            If addCancel Then
                AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".cancel", "تعليق", "Cancel", scopeTag, accessLegacy, cancelLegacyField)
                result(result.Count - 1).Hidden = Not cancelVisible
                result(result.Count - 1).ShadowRefinable = cancelVisible
            End If
        End If
        If supportsLock Then
            AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".lock", "قفل وفتح", "Lock", scopeTag, accessLegacy, DocumentLockColumn)
            result(result.Count - 1).BackfillVersion = DocumentLockBackfillVersion
            result(result.Count - 1).ShadowRefinable = True
            AddSimpleAction(result, order, domainKey, resourceKey, resourceKey & ".unlock", "فتح القفل", "Unlock", scopeTag, accessLegacy, DocumentLockColumn)
            result(result.Count - 1).ShadowRefinable = True
            result(result.Count - 1).SeedFromKey = resourceKey & ".lock"
        End If
    End Sub

    ''' <summary>
    ''' Single-column overload; LegacyAllRequired is False.
    ''' </summary>
    Private Shared Sub AddSimpleAction(result As List(Of VelratoPermissionDefinition), ByRef order As Integer, domainKey As String, resourceKey As String, permissionKey As String, caption As String, actionName As String, scopeTag As String, licensePermissionName As String, legacyField As String)
        AddSimpleAction(result, order, domainKey, resourceKey, permissionKey, caption, actionName, scopeTag, licensePermissionName, New String() {legacyField}, False)
    End Sub

    ''' <summary>
    ''' Core row builder: it bumps the shared order before use, so SortOrder starts at 1, and
    ''' derives ParentKey from domainKey alone. A Nothing legacy array is stored as empty.
    ''' </summary>
    Private Shared Sub AddSimpleAction(result As List(Of VelratoPermissionDefinition), ByRef order As Integer, domainKey As String, resourceKey As String, permissionKey As String, caption As String, actionName As String, scopeTag As String, licensePermissionName As String, legacyFields() As String, legacyAllRequired As Boolean)
        order += 1
        result.Add(New VelratoPermissionDefinition() With {
            .PermissionKey = permissionKey,
            .ParentKey = "module." & domainKey & ".access",
            .DomainKey = domainKey,
            .ResourceKey = resourceKey,
            .Caption = caption,
            .ActionName = actionName,
            .ScopeTag = scopeTag,
            .LicensePermissionName = licensePermissionName,
            .LegacyFields = If(legacyFields, Array.Empty(Of String)()),
            .LegacyAllRequired = legacyAllRequired,
            .SortOrder = order
        })
    End Sub

    ''' <summary>
    ''' Adds the one-column Access bridges, then later groups each stamped with the version in which
    ''' its column appeared; table rows hold domain, resource, caption, column and an optional scope
    ''' tag. It ends by calling the financial transaction, hospital document and order workflow
    ''' builders, so their rows sort here too.
    ''' </summary>
    Private Shared Sub AddLegacyBridges(result As List(Of VelratoPermissionDefinition), ByRef order As Integer)
        For Each item In New String()() {
        New String() {"sales", "sales.section.invoicespage", "صفحة الفواتير", "RibbonPageFatora"},
        New String() {"sales", "sales.supplyorder", "أمر بيع", "BarFatoraGarmetraPayNo"},
        New String() {"sales", "sales.changeprice", "تغيير سعر البيع في الفواتير", "ChangeSarPay"},
        New String() {"sales", "sales.showprice", "إظهار الأسعار والمبالغ", "ShowSarPay"},
        New String() {"sales", "sales.creditinvoice", "السماح بالفاتورة الآجلة", "AllowFatoraAjel"},
        New String() {"sales", "sales.cashinvoice", "السماح بالفاتورة النقدية", "AllowFatoraNaqdy"},
        New String() {"sales", "sales.removeline", "حذف بند من الفاتورة", "ChRemoveFatoraItem"},
        New String() {"sales", "sales.skipserial", "تجاوز الأرقام التسلسلية", "SkipSerialNo"},
        New String() {"sales", "sales.pos.printinvoice", "طباعة فاتورة نقطة البيع", "AllowPrintFatora", "Restaurant"},
        New String() {"sales", "sales.pos.printorder", "طباعة طلبية نقطة البيع", "AllowPrintTalabya", "Restaurant"},
        New String() {"purchases", "purchases.purchaseorder", "أمر شراء", "BarFatoraGarmetraShraNo"},
        New String() {"inventory", "inventory.section.stockdocuments", "مجموعة المستندات المخزنية", "RibbonPageGroup_ٍStore"},
        New String() {"inventory", "inventory.section.items", "مجموعة الأصناف والمواد", "RibbonPageGroup_Makhzon"},
        New String() {"inventory", "inventory.section.movement", "مجموعة حركة المواد", "RibbonPageGroup_MakhzonFatora"},
        New String() {"inventory", "inventory.section.reports", "مجموعة الحركة والأرصدة والتقارير", "RibbonPageGroup_MakhzonReports"},
        New String() {"inventory", "inventory.profitreport", "تقرير أرباح الفواتير", "BarMojmalDakhl"},
        New String() {"inventory", "inventory.changestore", "تغيير المخزن في المستندات", "ChangeStore"},
        New String() {"inventory", "inventory.skipmaxbalance", "تجاوز الحد الأعلى للرصيد", "SkipMaxMelsavel"},
        New String() {"inventory", "inventory.skipitembalance", "تجاوز رصيد الصنف", "UserSkipItemMelsavel"},
        New String() {"receipts", "receipts.section.collections", "مجموعة المقبوضات", "RibbonPageGroup_Esal"},
        New String() {"receipts", "receipts.section.reports", "مجموعة تقارير الإيصالات", "RibbonPageGroup_EsalReports"},
        New String() {"receipts", "receipts.changecashbox", "تغيير خزينة الإيصال", "AllowChangeEsalKhazena"},
        New String() {"receipts", "receipts.changecardcashbox", "تغيير خزينة البطاقة", "AllowChangeCardKhazena"},
        New String() {"receipts", "receipts.currency.section", "مجموعة إدارة العملات الأجنبية", "RibbonPageGroup_Curr"},
        New String() {"receipts", "receipts.currency.rates", "العملات وأسعار الصرف", "BarCurrencySarf"},
        New String() {"welvezo", "welvezo.section.receipts", "مجموعة إيصالات الحجز", "RibbonPageGroup_Welvezo"},
        New String() {"welvezo", "welvezo.section.bookings", "مجموعة الحجوزات والفوترة", "RibbonPageGroup_Hajez"},
        New String() {"welvezo", "welvezo.bookinginvoice", "فاتورة حجز", "BarFatoraAndHajez"},
        New String() {"welvezo", "welvezo.bookingreceipt", "إيصال حجز إسمنت", "BarWelvezoEsalHajez"},
        New String() {"welvezo", "welvezo.drivers", "السائقون", "BarWelvezoDriver"},
        New String() {"welvezo", "welvezo.transportprices", "قوائم أسعار النقل", "BarWelvezoNaqlList"},
        New String() {"accountcards", "accountcards.section.basic", "مجموعة الحسابات الأساسية", "RibbonPageGroup_TreeCards"},
        New String() {"accountcards", "accountcards.section.groups", "مجموعة مجموعات الحسابات", "RibbonPageGroup_Customer"},
        New String() {"accountcards", "accountcards.customergroups", "مجموعات العملاء", "BarCustomerGroup"},
        New String() {"accountcards", "accountcards.employee", "بطاقة موظف", "BarEmployee"},
        New String() {"accountcards", "accountcards.expense", "بطاقة مصروف", "BarMasrof"},
        New String() {"accountcards", "accountcards.cashbox", "بطاقة خزينة", "BarKhazena"},
        New String() {"accountcards", "accountcards.bank", "بطاقة مصرف", "BarBank"},
        New String() {"accountcards", "accountcards.salesrep", "مندوب المبيعات", "BarMandob"},
        New String() {"accountcards", "accountcards.otherdebtors", "مدينون آخرون", "BarOtherMaden"},
        New String() {"accountcards", "accountcards.othercreditors", "دائنون مختلفون", "BarOtherDaen"},
        New String() {"accounting", "accounting.section.accounts", "مجموعة دليل الحسابات ومراكز التكلفة", "RibbonPageGroup_Hesabat"},
        New String() {"accounting", "accounting.section.reports", "مجموعة التقارير المالية", "RibbonPageGroup_HesabatReport"},
        New String() {"accounting", "accounting.costcenters", "مراكز التكلفة", "BarTreeCost"},
        New String() {"accounting", "accounting.cashboxstatement", "كشف خزينة", "BarTreeHarakaKhazena"},
        New String() {"accounting", "accounting.balances", "أرصدة الحسابات", "BarTreeMelsavel"},
        New String() {"accounting", "accounting.customerdebts", "ديون العملاء", "BarTreeMelsavel_Madenon"},
        New String() {"accounting", "accounting.supplierdebts", "ديون الموردين", "BarTreeMelsavel_Supplier"},
        New String() {"accounting", "accounting.showalltree", "إظهار كل الحسابات", "ShowAllTree"},
        New String() {"accounting", "accounting.hideaccounts", "إخفاء وإظهار الحسابات", "ShowHideTree"},
        New String() {"accounting", "accounting.showcostcenters", "إظهار مراكز التكلفة", "ShowHideTreeCost"},
        New String() {"accounting", "accounting.changecostcenter", "تغيير مركز التكلفة", "ChangeTreeCost"},
        New String() {"accounting", "accounting.skipaccountnature", "تجاوز طبيعة الحساب", "AllowSkipTreeNature"},
        New String() {"accounting", "accounting.statements.prepare", "إعداد وتصنيف القوائم المالية", "AllowPrepareFinancialStatements"},
        New String() {"accounting", "accounting.statements.approve", "اعتماد القوائم المالية", "AllowApproveFinancialStatements"},
        New String() {"accounting", "accounting.fiscalyear.rollover", "ترحيل السنة إلى قاعدة مستقلة", "AllowFiscalYearRollover"},
        New String() {"accounting", "accounting.fiscalyear.close", "إقفال السنة داخل نفس القاعدة", "AllowSameDatabaseClose"},
        New String() {"accounting", "accounting.fiscalyear.zeroonly", "تصفير الحركة وفتح سنة جديدة", "AllowFiscalYearZeroOnly"},
        New String() {"accounting", "accounting.fiscalyear.reopen", "إعادة فتح سنة مؤرشفة", "AllowReopenFiscalYear"},
        New String() {"accounting", "accounting.fiscalyear.prioradjustment", "اعتماد قيد تصحيح سنة سابقة", "AllowPostPriorYearAdjustment"},
        New String() {"shifts", "shifts.section.reports", "مجموعة تقارير الورديات", "RibbonPageGroup_ShiftAccounting"},
        New String() {"shifts", "shifts.unlock", "إلغاء قفل وردية", "BarShiftUnlock"},
        New String() {"workorders", "workorders.section.orders", "مجموعة أوامر العمل والتصنيع", "RibbonPageGroup_GarmetraAmal"},
        New String() {"workorders", "workorders.section.factory", "مجموعة التصنيع", "RibbonPageGroup_Factory"},
        New String() {"workorders", "workorders.templates", "قوالب التصنيع", "BarTarkeba"},
        New String() {"workorders", "workorders.skipinvoices", "تجاوز فواتير أمر العمل", "SkipFatoraGarmetra", "WorkOrders"},
        New String() {"hospital", "hospital.section.movementpage", "صفحة حركات المستشفى", "RibbonPageHospitalHaraka"},
        New String() {"hospital", "hospital.section.cards", "مجموعة بطاقات المستشفى", "RibbonPageGroup_HosbitalCards"},
        New String() {"hospital", "hospital.section.movement", "مجموعة الاستقبال والفوترة", "RibbonPageGroup_Haraka"},
        New String() {"hospital", "hospital.section.reports", "مجموعة تقارير الاستقبال", "RibbonPageGroup_HospitalReport"},
        New String() {"hospital", "hospital.companies", "شركات التأمين", "BarHospitalCompany"},
        New String() {"hospital", "hospital.companyprices", "قوائم أسعار الشركات", "BarHospitalCompanyNisba"},
        New String() {"hospital", "hospital.doctors", "الأطباء والفنيون", "BarHospitalDoctor"},
        New String() {"hospital", "hospital.doctordepartments", "الأطباء والأقسام", "BarHospitalDoctorEiada"},
        New String() {"hospital", "hospital.doctorserviceshare", "نسبة الطبيب حسب الخدمة", "BarHospitalDoctorItemNisba"},
        New String() {"hospital", "hospital.doctorprices", "قوائم أسعار الأطباء", "BarHospitalDoctorNisba"},
        New String() {"hospital", "hospital.departments", "الأقسام والعيادات", "BarHospitalEiada"},
        New String() {"hospital", "hospital.items", "الخدمات والتشخيصات", "BarHospitalItem"},
        New String() {"hospital", "hospital.pricecategories", "الفئات السعرية", "BarHospitalPriceNisba"},
        New String() {"hospital", "hospital.rooms", "الحجرات والإيواء", "BarHospitalRooms"},
        New String() {"hospital", "hospital.labnormal", "القيم الطبيعية للمختبر", "BarHospitalLabNormal"},
        New String() {"hospital", "hospital.myclinic", "عيادتي", "BarHospitalDoctorCard"},
        New String() {"hospital", "hospital.visitreceipt", "إيصال زيارة", "BarHospitalEsalSick"},
        New String() {"hospital", "hospital.admission", "ملف الدخول", "BarHospitalFileEnter"},
        New String() {"hospital", "hospital.operationsreport", "تقرير حركة العمليات", "BarHospitalAmalyaHaraka"},
        New String() {"hospital", "hospital.companiesreport", "تقرير حركة شركات التأمين", "BarHospitalCompanyHaraka"},
        New String() {"hospital", "hospital.doctorsreport", "تقرير حركة الأطباء", "BarHospitalDoctorHaraka"},
        New String() {"hospital", "hospital.doctorsdaily", "تقرير يومية الأطباء", "BarHospitalDoctorReport"},
        New String() {"hospital", "hospital.departmentsreport", "تقرير حركة العيادات", "BarHospitalEiadaHaraka"},
        New String() {"hospital", "hospital.receptionreport", "تقرير حركة الاستقبال", "BarHospitalEsteqbalHaraka"},
        New String() {"hospital", "hospital.servicesreport", "تقرير حركة الخدمات", "BarHospitalKhedmaHaraka"},
        New String() {"hospital", "hospital.accountreport", "تقرير حركة حساب", "BarHospitalTreeHaraka"},
        New String() {"hospital", "hospital.editoperations", "تعديل العمليات", "ChEditAlamalyat", "Hospital"},
        New String() {"hospital", "hospital.printcompanyreceipt", "طباعة إيصال الشركة", "ChPrintComEsal", "Hospital"},
        New String() {"rooms", "rooms.section.rooms", "مجموعة إدارة الغرف", "RibbonPageGroup_Rooms"},
        New String() {"rooms", "rooms.movement", "حركة الغرف", "BarRoomHaraka"},
        New String() {"fixedassets", "fixedassets.section.cards", "مجموعة البطاقات والحركات", "RibbonPageGroup_FixedAssetCards"},
        New String() {"fixedassets", "fixedassets.section.operations", "مجموعة العمليات", "RibbonPageGroup_FixedAssetOperations"},
        New String() {"fixedassets", "fixedassets.section.reports", "مجموعة التقارير", "RibbonPageGroup_FixedAssetReports"},
        New String() {"fixedassets", "fixedassets.center", "مركز الأصول الثابتة", "BarFixedAssetCenter"},
        New String() {"fixedassets", "fixedassets.movementdelete", "حذف حركة أصل غير مرحلة", "BarFixedAssetMovementDelete"},
        New String() {"payroll", "payroll.section.run", "مجموعة كشف المرتبات", "RibbonPageGroup_Payroll"},
        New String() {"archive", "archive.comment", "إضافة وتصحيح ملاحظاتي", "ChArchiveComment"},
        New String() {"archive", "archive.moderate", "إدارة الملاحظات وسجلها", "ChArchiveModerate"},
        New String() {"archive", "archive.addendum", "تعقيب على خدمة مكتملة أو ملغاة", "ChArchiveAddendum"},
        New String() {"settings", "settings.section.securitypage", "صفحة الصلاحيات والأمان", "RibbonPageSecurity"},
        New String() {"settings", "settings.section.security", "مجموعة الصلاحيات والأمان", "RibbonPageGroup_Security"},
        New String() {"settings", "settings.section.settings", "مجموعة الإعدادات", "RibbonPageGroup_Setting"},
        New String() {"settings", "settings.attendance", "الحضور والانصراف", "BarBioTime"},
        New String() {"settings", "settings.companyinfo", "بيانات النشاط", "BarInfo"},
        New String() {"settings", "settings.financialbooks", "الدفاتر المالية", "BarSheet"},
        New String() {"settings", "settings.backups", "النسخ الاحتياطي", "BarBackups"},
        New String() {"settings", "settings.chartsettings", "إعدادات دليل الحسابات", "BarTreeStatic"},
        New String() {"settings", "settings.telegrambot", "بوت سيلا على تيليجرام", "BarSilaTelegramBot"},
        New String() {"settings", "settings.telegramfreesql", "استعلامات القراءة الحرة من سيلا AI", "AllowTelegramFreeSql"},
        New String() {"settings", "settings.sms", "إرسال الرسائل النصية", "BarSendSMS"},
        New String() {"settings", "settings.alldocuments", "إظهار مستندات كل المستخدمين", "ShowAllDocument"},
        New String() {"store", "store.settings", "إدارة الربط والإعدادات", "ChStoreSettings"},
        New String() {"store", "store.publish", "نشر الأصناف وحد النفاد", "ChStorePublish"},
        New String() {"store", "store.prices", "سياسات أسعار الأصناف والعملاء", "ChStorePrices"},
        New String() {"store", "store.images", "إدارة صور الأصناف", "ChStoreImages"},
        New String() {"store", "store.orders", "مراجعة واعتماد الطلبات", "ChStoreOrders"}
        }
            ' A fifth element overrides the scope tag, as for the Restaurant print rows and the
            ' work-order and hospital extras; otherwise VelratoModuleAccessService.PermissionScope
            ' derives it from the column.
            Dim licensePermission = If(item.Length > 4, item(4), VelratoModuleAccessService.PermissionScope(item(3)))
            AddSimpleAction(result, order, item(0), item(1), item(1) & ".access", item(2), "Access", licensePermission, item(3), item(3))
            result(result.Count - 1).BackfillVersion = LegacyBridgeBackfillVersion
            ' Three bridges are hidden by column name after being added.
            If String.Equals(item(3), "ShowAllDocument", StringComparison.OrdinalIgnoreCase) Then result(result.Count - 1).Hidden = True
            If String.Equals(item(3), "BarSilaTelegramBot", StringComparison.OrdinalIgnoreCase) Then result(result.Count - 1).Hidden = True
            If String.Equals(item(3), "BarFixedAssetCenter", StringComparison.OrdinalIgnoreCase) Then result(result.Count - 1).Hidden = True
        Next
        AddSimpleAction(result, order, "settings", "settings.silaai", "settings.silaai.access", "سيلا AI", "Access", VelratoModuleAccessService.PermissionScope(SilaAiPermissionColumn), SilaAiPermissionColumn, SilaAiPermissionColumn)
        result(result.Count - 1).BackfillVersion = SilaAiBridgeBackfillVersion
        AddSimpleAction(result, order, "settings", "settings.websync", "settings.websync.access", "مركز المزامنة",
                        "Access", VelratoModuleAccessService.PermissionScope(WebSyncCenterColumn), WebSyncCenterColumn, WebSyncCenterColumn)
        result(result.Count - 1).BackfillVersion = WebSyncCenterBackfillVersion
        AddSimpleAction(result, order, "settings", "settings.websync.manage", "settings.websync.manage",
                        "إدارة مركز المزامنة", "Access", VelratoModuleAccessService.PermissionScope(WebSyncManageColumn),
                        WebSyncManageColumn, WebSyncManageColumn)
        result(result.Count - 1).BackfillVersion = WebSyncCenterBackfillVersion
        AddSimpleAction(result, order, "accounting", "accounting.accounttransactions",
                        "accounting.accounttransactions.access", "معاملات الحساب", "Access",
                        VelratoModuleAccessService.PermissionScope(AccountTransactionsColumn),
                        AccountTransactionsColumn, AccountTransactionsColumn)
        result(result.Count - 1).BackfillVersion = AccountTransactionsBackfillVersion
        ' The four CRM screens all depend on CrmColumn, the same column as the crm container, each
        ' at CrmBackfillVersion.
        For Each item In New String()() {
                New String() {"crm.today", "عملي اليوم"},
                New String() {"crm.customerfile", "ملف العميل"},
                New String() {"crm.deals", "الفرص"},
                New String() {"crm.cases", "خدمة العملاء"}}
            AddSimpleAction(result, order, "crm", item(0), item(0) & ".access", item(1), "Access", "CRM", CrmColumn, CrmColumn)
            result(result.Count - 1).BackfillVersion = CrmBackfillVersion
        Next
        ' Project screen bridges at ProjectsAppBridgeBackfillVersion; as in the later groups, the
        ' scope tag comes from PermissionScope of the column.
        For Each item In New String()() {
                New String() {"projects", "projects.card", "بطاقة المشاريع", "BarProject"},
                New String() {"projects", "projects.changeproject", "تغيير مشروع المستند", "ChangeProject"},
                New String() {"projects", "projects.showhidden", "إظهار المشاريع المخفية", "ShowHideProject"},
                New String() {"projects", "projects.allocation", "تخصيص المشاريع", "BarProjectAllocation"},
                New String() {"projects", "projects.movement", "حركة المشاريع وكشف المشروع", "BarProjectHaraka"}}
            Dim licensePermission = item(3)
            AddSimpleAction(result, order, item(0), item(1), item(1) & ".access", item(2), "Access", VelratoModuleAccessService.PermissionScope(licensePermission), licensePermission, licensePermission)
            result(result.Count - 1).BackfillVersion = ProjectsAppBridgeBackfillVersion
        Next
        ' Built the same way as the group above and kept apart only to carry
        ' ProjectItemsBridgeBackfillVersion.
        For Each item In New String()() {
                New String() {"projects", "projects.variance", "انحرافات المشاريع", "BarProjectVariance"},
                New String() {"projects", "projects.skipbudget", "تجاوز موازنة بنود المشروع", "SkipProjectBudget"}}
            Dim licensePermission = item(3)
            ' ظهر هذان القراران لأول مرة في نشر 1022.
            AddSimpleAction(result, order, item(0), item(1), item(1) & ".access", item(2), "Access", VelratoModuleAccessService.PermissionScope(licensePermission), licensePermission, licensePermission)
            result(result.Count - 1).BackfillVersion = ProjectItemsBridgeBackfillVersion
        Next
        For Each item In New String()() {
                New String() {"branches", "branches.card", "بطاقة الفروع", "BarBranch"},
                New String() {"branches", "branches.changebranch", "تغيير فرع المستند", "ChangeBranch"},
                New String() {"branches", "branches.allbranches", "إظهار مستندات كل الفروع", "ShowAllBranches"},
                New String() {"branches", "branches.reports", "تقارير الفروع", "BarBranchReports"}}
            Dim licensePermission = item(3)
            AddSimpleAction(result, order, item(0), item(1), item(1) & ".access", item(2), "Access", VelratoModuleAccessService.PermissionScope(licensePermission), licensePermission, licensePermission)
            result(result.Count - 1).BackfillVersion = BranchesAppBridgeBackfillVersion
        Next
        AddSimpleAction(result, order, "branches", "branches.switchbranch", "branches.switchbranch.access", "تبديل فرع العمل",
                        "Access", VelratoModuleAccessService.PermissionScope(SwitchWorkBranchColumn), SwitchWorkBranchColumn, SwitchWorkBranchColumn)
        result(result.Count - 1).BackfillVersion = BranchSwitchBackfillVersion
        ' Sub-ledger rows span three domains but share one version. Versions in this method are
        ' not ascending, since SortOrder follows call order, not version.
        For Each item In New String()() {
                New String() {"accountcards", "accountcards.subledgerparties", "الحسابات التحليلية", "BarSubLedgerParties"},
                New String() {"accounting", "accounting.subledger", "دفتر الأستاذ المساعد", "BarSubLedger"},
                New String() {"settings", "settings.subledgersetup", "إعداد الأستاذ المساعد", "BarSubLedgerSetup"}}
            Dim licensePermission = item(3)
            AddSimpleAction(result, order, item(0), item(1), item(1) & ".access", item(2), "Access", VelratoModuleAccessService.PermissionScope(licensePermission), licensePermission, licensePermission)
            result(result.Count - 1).BackfillVersion = SubLedgerBridgeBackfillVersion
        Next
        AddSimpleAction(result, order, "accountcards", "accountcards.party", "accountcards.party.access",
                        "بطاقة الأستاذ المساعد", "Access", VelratoModuleAccessService.PermissionScope("BarParty"),
                        "BarParty", "BarParty")
        result(result.Count - 1).BackfillVersion = PartyBridgeBackfillVersion

        For Each item In New String()() {
                New String() {"hospital", "hospital.admissionboard", "لوحة الإيواء", "BarHospitalAdmissionBoard"},
                New String() {"hospital", "hospital.nursing", "محطة التمريض", "BarHospitalNursing"},
                New String() {"hospital", "hospital.operations", "العمليات الجراحية", "BarHospitalAmalya"}}
            Dim licensePermission = item(3)
            AddSimpleAction(result, order, item(0), item(1), item(1) & ".access", item(2), "Access", VelratoModuleAccessService.PermissionScope(licensePermission), licensePermission, licensePermission)
            result(result.Count - 1).BackfillVersion = HospitalInpatientBridgeBackfillVersion
        Next

        For Each item In New String()() {
                New String() {"hospital", "hospital.section.clinics", "مجموعة العيادات والمختبر", "RibbonPageGroup_HospitalClinics"},
                New String() {"hospital", "hospital.section.clinicsreports", "مجموعة تقارير العيادات", "RibbonPageGroup_HospitalClinicsReport"},
                New String() {"hospital", "hospital.section.inpatient", "مجموعة الإيواء والعمليات", "RibbonPageGroup_HospitalInpatient"},
                New String() {"hospital", "hospital.section.inpatientreports", "مجموعة تقارير الإيواء", "RibbonPageGroup_HospitalInpatientReport"}}
            Dim licensePermission = item(3)
            AddSimpleAction(result, order, item(0), item(1), item(1) & ".access", item(2), "Access", VelratoModuleAccessService.PermissionScope(licensePermission), licensePermission, licensePermission)
            result(result.Count - 1).BackfillVersion = HospitalWorkspaceAppsBridgeBackfillVersion
        Next

        ' The order of these three calls fixes where their rows sort: after every bridge and
        ' before documentprivacy.
        AddFinancialTxnResource(result, order)

        AddHospitalDocumentActions(result, order)

        AddOrderWorkflowActions(result, order)
    End Sub

    ''' <summary>
    ''' Adds hospital document actions at HospitalDocumentActionsBackfillVersion, each with scope
    ''' tag Hospital and its screen column as license name and legacy field. The colon-joined
    ''' statements on each line patch the row just added; the view row is hidden and derived from
    ''' hospital.invoice.access like AddResource views, and the two Lab to Lab rows use
    ''' LabExternalBackfillVersion instead.
    ''' </summary>
    Private Shared Sub AddHospitalDocumentActions(result As List(Of VelratoPermissionDefinition), ByRef order As Integer)
        Const permissionScope = "Hospital"
        Const backfillVersion = HospitalDocumentActionsBackfillVersion
        AddSimpleAction(result, order, "hospital", "hospital.invoice", "hospital.invoice.access", "فاتورة الخدمة", "Access", permissionScope, "BarHospitalKhedma", "BarHospitalKhedma") : result(result.Count - 1).BackfillVersion = backfillVersion
        AddSimpleAction(result, order, "hospital", "hospital.invoice", "hospital.invoice.create", "إنشاء", "Create", permissionScope, "BarHospitalKhedma", "BarHospitalKhedma") : result(result.Count - 1).BackfillVersion = backfillVersion : result(result.Count - 1).ShadowRefinable = True
        AddSimpleAction(result, order, "hospital", "hospital.invoice", "hospital.invoice.view", "عرض", "View", permissionScope, "BarHospitalKhedma", "BarHospitalKhedma") : result(result.Count - 1).BackfillVersion = backfillVersion : result(result.Count - 1).Hidden = True : result(result.Count - 1).DerivedFromKey = "hospital.invoice.access"
        AddSimpleAction(result, order, "hospital", "hospital.invoice", "hospital.invoice.print", "طباعة", "Print", permissionScope, "BarHospitalKhedma", "BarHospitalKhedma") : result(result.Count - 1).BackfillVersion = backfillVersion
        AddSimpleAction(result, order, "hospital", "hospital.operations", "hospital.operations.create", "إنشاء", "Create", permissionScope, "BarHospitalAmalya", "BarHospitalAmalya") : result(result.Count - 1).BackfillVersion = backfillVersion : result(result.Count - 1).ShadowRefinable = True
        AddSimpleAction(result, order, "hospital", "hospital.operations", "hospital.operations.print", "طباعة", "Print", permissionScope, "BarHospitalAmalya", "BarHospitalAmalya") : result(result.Count - 1).BackfillVersion = backfillVersion
        AddSimpleAction(result, order, "hospital", "hospital.admission", "hospital.admission.create", "إنشاء", "Create", permissionScope, "BarHospitalFileEnter", "BarHospitalFileEnter") : result(result.Count - 1).BackfillVersion = backfillVersion : result(result.Count - 1).ShadowRefinable = True
        AddSimpleAction(result, order, "hospital", "hospital.admission", "hospital.admission.edit", "تعديل", "Edit", permissionScope, "BarHospitalFileEnter", "BarHospitalFileEnter") : result(result.Count - 1).BackfillVersion = backfillVersion : result(result.Count - 1).ShadowRefinable = True
        AddSimpleAction(result, order, "hospital", "hospital.admission", "hospital.admission.delete", "حذف", "Delete", permissionScope, "BarHospitalFileEnter", "BarHospitalFileEnter") : result(result.Count - 1).BackfillVersion = backfillVersion : result(result.Count - 1).ShadowRefinable = True
        AddSimpleAction(result, order, "hospital", "hospital.admission", "hospital.admission.print", "طباعة", "Print", permissionScope, "BarHospitalFileEnter", "BarHospitalFileEnter") : result(result.Count - 1).BackfillVersion = backfillVersion
        AddSimpleAction(result, order, "hospital", "hospital.prescription", "hospital.prescription.access", "الوصفة الطبية", "Access", permissionScope, "BarHospitalDoctorCard", "BarHospitalDoctorCard") : result(result.Count - 1).BackfillVersion = backfillVersion
        AddSimpleAction(result, order, "hospital", "hospital.prescription", "hospital.prescription.create", "إنشاء", "Create", permissionScope, "BarHospitalDoctorCard", "BarHospitalDoctorCard") : result(result.Count - 1).BackfillVersion = backfillVersion : result(result.Count - 1).ShadowRefinable = True
        AddSimpleAction(result, order, "hospital", "hospital.prescription", "hospital.prescription.print", "طباعة", "Print", permissionScope, "BarHospitalDoctorCard", "BarHospitalDoctorCard") : result(result.Count - 1).BackfillVersion = backfillVersion
        AddSimpleAction(result, order, "hospital", "hospital.lab", "hospital.lab.print", "طباعة", "Print", permissionScope, "BarHospitalLabResult", "BarHospitalLabResult") : result(result.Count - 1).BackfillVersion = backfillVersion
        AddSimpleAction(result, order, "hospital", "hospital.lab", "hospital.lab.external-register", "تسجيل حالات Lab to Lab", "Create", permissionScope, "BarHospitalLabResult", "BarHospitalLabResult") : result(result.Count - 1).BackfillVersion = LabExternalBackfillVersion : result(result.Count - 1).ShadowRefinable = True
        AddSimpleAction(result, order, "hospital", "hospital.lab", "hospital.lab.external-post", "ترحيل قيد Lab to Lab", "Edit", permissionScope, "BarHospitalLabResult", "BarHospitalLabResult") : result(result.Count - 1).BackfillVersion = LabExternalBackfillVersion
    End Sub

    ''' <summary>
    ''' Adds order-cycle actions: five steps for each of sales.order and purchases.order, purchase
    ''' variance acceptance, sales order pricing, create-from-order on four document resources,
    ''' permit overdelivery and price display on receipts and issues, and three read-only purchase
    ''' pages. Rows take the screen column as license name and the step's own column as legacy
    ''' field; all but the read-only pages are shadow-refinable.
    ''' </summary>
    Private Shared Sub AddOrderWorkflowActions(result As List(Of VelratoPermissionDefinition), ByRef order As Integer)
        For Each orderItem In New String()() {
                New String() {"sales", "sales.order", "BarFatoraTempPay"},
                New String() {"purchases", "purchases.order", "BarFatoraTempShra"}}
            For Each mainItem In New String()() {
                    New String() {"confirm", "تأكيد الأمر", "Confirm", OrderConfirmColumn},
                    New String() {"close", "إغلاق الأمر", "Close", OrderCloseColumn},
                    New String() {"reopen", "إعادة فتح الأمر", "Reopen", OrderReopenColumn},
                    New String() {"overdeliver", "تجاوز الكمية المطلوبة", "Overdeliver", OrderOverdeliverColumn},
                    New String() {"approvelarge", "اعتماد الأوامر الكبيرة", "ApproveLarge", OrderApproveLargeColumn}}
                ' Example: sales.order with confirm gives sales.order.confirm with action Confirm,
                ' scope tag Invoices, license name BarFatoraTempPay and legacy field
                ' AllowOrderConfirm.
                AddSimpleAction(result, order, orderItem(0), orderItem(1), orderItem(1) & "." & mainItem(0), mainItem(1), mainItem(2), "Invoices", orderItem(2), mainItem(3))
                result(result.Count - 1).BackfillVersion = OrderWorkflowBackfillVersion
                result(result.Count - 1).ShadowRefinable = True
            Next
        Next

        AddSimpleAction(result, order, "purchases", "purchases.invoice", "purchases.invoice.varianceaccept", "قبول فروق الشراء", "VarianceAccept", "Invoices", "BarFatoraShra", PurchaseVarianceAcceptColumn)
        result(result.Count - 1).BackfillVersion = OrderWorkflowBackfillVersion : result(result.Count - 1).ShadowRefinable = True
        AddSimpleAction(result, order, "sales", "sales.order", "sales.order.price", "تسعير أمر البيع", "Price", "Invoices", "BarFatoraTempPay", OrderPriceColumn)
        result(result.Count - 1).BackfillVersion = OrderWorkOrdersBackfillVersion : result(result.Count - 1).ShadowRefinable = True
        For Each orderDoc In New String()() {
                New String() {"inventory", "inventory.receipt", "BarFatoraEstelam", "StoreManagement"},
                New String() {"inventory", "inventory.issue", "BarFatoraSarf", "StoreManagement"},
                New String() {"purchases", "purchases.invoice", "BarFatoraShra", "Invoices"},
                New String() {"sales", "sales.invoice", "BarFatoraPay", "Invoices"}}
            ' Receipts and issues use the permit column and OrderRolesBackfillVersion, invoices
            ' the create-from-order column and OrderWorkflowBackfillVersion. Example:
            ' inventory.issue.fromorder reads AllowPermitFromOrder at 1055, while
            ' sales.invoice.fromorder reads AllowCreateFromOrder at 1050.
            Dim isIssueReceipt = String.Equals(orderDoc(1), "inventory.receipt", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(orderDoc(1), "inventory.issue", StringComparison.OrdinalIgnoreCase)
            AddSimpleAction(result, order, orderDoc(0), orderDoc(1), orderDoc(1) & ".fromorder", "إنشاء من أمر", "FromOrder",
                            orderDoc(3), orderDoc(2), If(isIssueReceipt, PermitFromOrderColumn, CreateFromOrderColumn))
            result(result.Count - 1).BackfillVersion = If(isIssueReceipt, OrderRolesBackfillVersion, OrderWorkflowBackfillVersion)
            result(result.Count - 1).ShadowRefinable = True
        Next
        ' Permit-only rows: overdeliver and showprice on inventory.receipt and inventory.issue,
        ' four rows at OrderRolesBackfillVersion.
        For Each doc In New String()() {
                New String() {"inventory", "inventory.receipt", "BarFatoraEstelam", "StoreManagement"},
                New String() {"inventory", "inventory.issue", "BarFatoraSarf", "StoreManagement"}}
            For Each permit In New String()() {
                    New String() {"overdeliver", "تجاوز الكمية المطلوبة", "Overdeliver", PermitOverdeliverColumn},
                    New String() {"showprice", "عرض الأسعار في الإذن", "ShowPrice", PermitPricesColumn}}
                AddSimpleAction(result, order, doc(0), doc(1), doc(1) & "." & permit(0), permit(1), permit(2), doc(3), doc(2), permit(3))
                result(result.Count - 1).BackfillVersion = OrderRolesBackfillVersion : result(result.Count - 1).ShadowRefinable = True
            Next
        Next
        For Each readOnlyPage In New String()() {
                New String() {"purchases.analysis", "تحليل المشتريات", "BarPurchaseAnalysis"},
                New String() {"purchases.supplierperformance", "أداء الموردين", "BarSupplierPerformance"},
                New String() {"purchases.pricelist", "اتفاقيات أسعار الموردين", "BarSupplierPriceList"}}
            ' Read-only pages get only an Access row, with the page column as license name and
            ' legacy field, and are not marked shadow-refinable.
            AddSimpleAction(result, order, "purchases", readOnlyPage(0), readOnlyPage(0) & ".access", readOnlyPage(1), "Access", "Invoices", readOnlyPage(2), readOnlyPage(2))
            result(result.Count - 1).BackfillVersion = OrderWorkflowBackfillVersion
        Next
    End Sub

    ''' <summary>
    ''' Builds the financial transaction resource from a table of key suffix, caption, action,
    ''' legacy column, a shadow-refinable flag and a hidden-view flag. Unlike AddResource there is
    ''' no editapproved row and no SeedFromKey, so CapacityBasisKey returns each row's own key;
    ''' approve and cancel read FinancialTxnApproveColumn while the others read FinancialTxnColumn.
    ''' </summary>
    Private Shared Sub AddFinancialTxnResource(result As List(Of VelratoPermissionDefinition), ByRef order As Integer)
        Const resource = FinancialTxnResourceKey
        ' The scope tag is derived once from the base column and shared by all eleven rows.
        Dim permissionScope = VelratoModuleAccessService.PermissionScope(FinancialTxnColumn)
        For Each item In New String()() {
                New String() {".access", "سند مالي", "Access", FinancialTxnColumn, "0", "0"},
                New String() {".create", "إنشاء", "Create", FinancialTxnColumn, "1", "0"},
                New String() {".view", "عرض", "View", FinancialTxnColumn, "0", "1"},
                New String() {".edit", "تعديل", "Edit", FinancialTxnColumn, "1", "0"},
                New String() {".editdraft", "تعديل المسودة", "EditDraft", FinancialTxnColumn, "1", "0"},
                New String() {".delete", "حذف", "Delete", FinancialTxnColumn, "1", "0"},
                New String() {".print", "طباعة", "Print", FinancialTxnColumn, "0", "0"},
                New String() {".approve", "اعتماد", "Approve", FinancialTxnApproveColumn, "1", "0"},
                New String() {".cancel", "إلغاء الاعتماد", "Cancel", FinancialTxnApproveColumn, "1", "0"},
                New String() {".lock", "قفل وفتح", "Lock", FinancialTxnColumn, "1", "0"},
                New String() {".unlock", "فتح القفل", "Unlock", FinancialTxnColumn, "1", "0"}}
            AddSimpleAction(result, order, "accounting", resource, resource & item(0), item(1), item(2), permissionScope, FinancialTxnColumn, item(3))
            Dim definition = result(result.Count - 1)
            definition.BackfillVersion = FinancialTxnBackfillVersion
            ' Only the text "1" sets the flag; any other value leaves it False.
            definition.ShadowRefinable = item(4) = "1"
            ' In a single-line If every colon-separated statement after Then is conditional, so
            ' only the view row is hidden and derived from the access row.
            If item(5) = "1" Then definition.Hidden = True : definition.DerivedFromKey = resource & ".access"
        Next
    End Sub
End Class
