' Decides which modules, menu commands and ribbon pages are enabled for the current installation.
' PermissionScope maps each permission name to a module scope using ordered name rules.
' ScopeAvailable then checks that scope against licence names through FormAccess, against program
' settings read from the ProgDr row, and against the SystemType setting.
' SystemTypeAllowsPermission adds further checks on individual names. PermissionLicenseAllowed is
' a narrower check that looks only at licences and can show a message box when access is refused.
' Branches and Projects can also be opened by grandfather flags, which are read from the settings
' table through cached queries.
Imports System.Globalization

''' <summary>
''' Holds no state of its own. Every answer is worked out again on each call, from FormAccess, the
''' ProgDr row and the cached scalar queries.
''' </summary>
Public Module VelratoModuleAccessService
    ''' <summary>
    ''' Scope tags are the values PermissionScope returns and NormalizeScope accepts. General is not
    ''' in NormalizeScope's list, but it is also the fallback that list produces, so it passes
    ''' through unchanged.
    ''' </summary>
    Public Const ScopeGeneral As String = "General"
    Public Const ScopeAccounting As String = "Accounting"
    Public Const ScopeShifts As String = "Shifts"
    Public Const ScopeHospital As String = "Hospital"
    Public Const ScopeRooms As String = "Rooms"
    Public Const ScopeWorkOrders As String = "WorkOrders"
    Public Const ScopeRestaurant As String = "Restaurant"
    Public Const ScopeWelvezo As String = "Welvezo"
    Public Const ScopeFixedAssets As String = "FixedAssets"
    Public Const ScopePayroll As String = "Payroll"
    Public Const ScopeCurrency As String = "Currency"
    Public Const ScopeCostCenters As String = "CostCenters"
    Public Const ScopeFinancialSheets As String = "FinancialSheets"
    Public Const ScopeUserHistory As String = "UserHistory"
    Public Const ScopeWhatsApp As String = "WhatsApp"
    Public Const ScopeCrm As String = "CRM"
    Public Const ScopeInventory As String = "Inventory"
    Public Const ScopeStoreManagement As String = "StoreManagement"
    Public Const ScopeInvoices As String = "Invoices"
    Public Const ScopeReceipts As String = "Receipts"
    Public Const ScopeArchive As String = "Archive"
    Public Const ScopeAccountCards As String = "AccountCards"
    Public Const ScopeBranches As String = "Branches"
    Public Const ScopeProjects As String = "Projects"

    ''' <summary>
    ''' Licence names are passed to FormAccess as they stand. LicenseFinancialAccounting maps to no
    ''' scope. It is used only as the alternative licence in FinancialAccountingTeaserAllowed.
    ''' </summary>
    Public Const LicenseAccounting As String = "الحسابات"
    Public Const LicenseFinancialAccounting As String = "المحاسبة المالية"
    Public Const LicenseHospital As String = "إدارة المستشفيات"
    Public Const LicenseRooms As String = "إدارة الغرف"
    Public Const LicenseWorkOrders As String = "أوامر العمل"
    Public Const LicenseFixedAssets As String = "الأصول الثابتة"
    Public Const LicensePayroll As String = "المرتبات"
    Public Const LicenseCurrency As String = "تعدد العملات"
    Public Const LicenseCostCenters As String = "مراكز التكلفة"
    Public Const LicenseFinancialSheets As String = "الدفاتر المالية"
    Public Const LicenseUserHistory As String = "حركة المستخدمين"
    Public Const LicenseWhatsApp As String = "الواتساب"
    Public Const LicenseCrm As String = "علاقات العملاء"
    Public Const LicenseInventory As String = "المخزون"
    Public Const LicenseInvoices As String = "الفواتير"
    Public Const LicenseReceipts As String = "الإيصالات"
    Public Const LicenseArchive As String = "الأرشيف الالكتروني"
    Public Const LicenseBranches As String = "إدارة الفروع"
    Public Const LicenseProjects As String = "المشاريع"
    ''' <summary>
    ''' These are column names in TblProgSetting. GrandfatherFlag puts them into its SQL text and
    ''' into its cache keys, so each name must be a valid column identifier.
    ''' </summary>
    Public Const BranchesGrandfatherColumn As String = "BranchesLicenceGrandfathered"
    Public Const ProjectsGrandfatherColumn As String = "ProjectsLicenceGrandfathered"
    Public Const LicenseVelratoAi As String = "الذكاء الاصطناعي"

    ''' <summary>
    ''' Returns True when FormAccess accepts any of three licence names: the base AI licence name,
    ''' or that name with one of two suffixes appended.
    ''' </summary>
    Public Function HasVelratoAiLicence() As Boolean
        Return FormAccess(LicenseVelratoAi) OrElse
               FormAccess(LicenseVelratoAi & " +") OrElse
               FormAccess(LicenseVelratoAi & " برو")
    End Function

    ''' <summary>
    ''' Normalizes the tag before matching. Any unknown, empty or null tag therefore becomes General
    ''' and is reported available by the Case Else branch. Some scopes need a licence and a matching
    ''' SystemType. For example, Hospital is open only with the hospital licence and SystemType 6.
    ''' </summary>
    Public Function ScopeAvailable(ByVal scopeTag As String) As Boolean
        Dim scope = NormalizeScope(scopeTag)

        Select Case scope
            Case ScopeCrm
                Return FormAccess(LicenseCrm)
            Case ScopeAccounting
                Return FormAccess(LicenseAccounting)
            Case ScopeShifts
                ' Shifts has no licence of its own and is governed by the accounting licence.
                Return FormAccess(LicenseAccounting)
            Case ScopeHospital
                Return FormAccess(LicenseHospital) AndAlso SystemTypeAllowsScope(ScopeHospital)
            Case ScopeRooms
                Return FormAccess(LicenseRooms) AndAlso SystemTypeAllowsScope(ScopeRooms)
            Case ScopeWorkOrders
                ' ManufacturingActivityAvailable requires SystemType 2 or 3. With the licence
                ' present but SystemType 1, work orders stay closed.
                Return FormAccess(LicenseWorkOrders) AndAlso ManufacturingActivityAvailable()
            ' Restaurant and Welvezo depend only on their program setting being exactly 1. No
            ' licence is consulted, and a missing column or NULL reads as 0, which gives False.
            Case ScopeRestaurant
                Return OBJ.ToDec(GetProgValue("SystemEdit_Resturant")) = 1
            Case ScopeWelvezo
                Return OBJ.ToDec(GetProgValue("SystemEdit_Welvezo")) = 1
            Case ScopeFixedAssets
                ' The scopes routed through FeatureDisplayAvailable accept either their own
                ' licence or, for every one except WhatsApp, the financial-accounting licence.
                ' They then pass the SystemType filter, which only restricts FixedAssets among
                ' these.
                Return FeatureDisplayAvailable(LicenseFixedAssets, ScopeFixedAssets)
            Case ScopePayroll
                Return FeatureDisplayAvailable(LicensePayroll, ScopePayroll)
            Case ScopeCurrency
                Return FeatureDisplayAvailable(LicenseCurrency, ScopeCurrency)
            Case ScopeCostCenters
                Return FeatureDisplayAvailable(LicenseCostCenters, ScopeCostCenters)
            Case ScopeFinancialSheets
                Return FeatureDisplayAvailable(LicenseFinancialSheets, ScopeFinancialSheets)
            Case ScopeUserHistory
                Return FeatureDisplayAvailable(LicenseUserHistory, ScopeUserHistory)
            Case ScopeWhatsApp
                Return FeatureDisplayAvailable(LicenseWhatsApp, ScopeWhatsApp)
            Case ScopeInventory
                Return FormAccess(LicenseInventory)
            Case ScopeInvoices
                Return FormAccess(LicenseInvoices)
            Case ScopeAccountCards
                ' Account cards open if either the invoices licence or the accounting licence is
                ' present.
                Return FormAccess(LicenseInvoices) OrElse FormAccess(LicenseAccounting)
            Case ScopeReceipts
                Return FormAccess(LicenseReceipts)
            Case ScopeArchive
                Return FormAccess(LicenseArchive)
            Case ScopeBranches
                ' The licence and the grandfather flag are alternatives. GrandfatherFlag is
                ' queried only when FormAccess returns False, because OrElse stops at the first
                ' True.
                Return FormAccess(LicenseBranches) OrElse GrandfatherFlag(BranchesGrandfatherColumn)
            Case ScopeProjects
                Return FormAccess(LicenseProjects) OrElse GrandfatherFlag(ProjectsGrandfatherColumn)
            ' StoreManagement, General and any unmatched tag are never blocked at this level.
            ' SystemTypeAllowsPermission can still refuse individual names.
            Case ScopeStoreManagement
                Return True
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Public read of the branches grandfather flag, on its own, without the licence check that
    ''' ScopeAvailable combines with it.
    ''' </summary>
    Public Function BranchesGrandfathered() As Boolean
        Return GrandfatherFlag(BranchesGrandfatherColumn)
    End Function

    ''' <summary>
    ''' Public read of the projects grandfather flag, without the licence check.
    ''' </summary>
    Public Function ProjectsGrandfathered() As Boolean
        Return GrandfatherFlag(ProjectsGrandfatherColumn)
    End Function

    ''' <summary>
    ''' Runs two cached scalar queries. The first checks with COL_LENGTH whether the column exists
    ''' in dbo.TblProgSetting. The second, which names the column directly, runs only when the first
    ''' reports 1. The two cache keys differ by the "Has." part, so the existence result and the
    ''' value are cached separately.
    ''' </summary>
    Private Function GrandfatherFlag(ByVal columnName As String) As Boolean
        Try
            Dim hasColumn = VelratoReadOnlyDataLoader.GetCachedScalar(
                "Static.Has." & columnName,
                "SELECT CONVERT(int,CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'" & columnName & "') IS NULL THEN 0 ELSE 1 END)",
                15)
            ' A missing result, a NULL or a 0 from the existence check means the column is absent.
            ' The flag is then False, and the value query is never sent.
            If hasColumn Is Nothing OrElse IsDBNull(hasColumn) OrElse Convert.ToInt32(hasColumn, CultureInfo.InvariantCulture) = 0 Then Return False

            ' Reads the first settings row, ordered by IDNumber, among rows whose ProgGroupNo is 0
            ' or NULL. A NULL column value is converted to 0 in SQL.
            Dim value = VelratoReadOnlyDataLoader.GetCachedScalar(
                "Static." & columnName,
                "SELECT TOP(1) CONVERT(int,ISNULL(" & columnName & ",0)) FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber",
                15)
            ' Any nonzero integer counts as set. If no row matches, the scalar is Nothing and the
            ' result is False.
            Return value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso Convert.ToInt32(value, CultureInfo.InvariantCulture) <> 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Both gates must pass. The scope's licence and module rules come first, then the per-name
    ''' SystemType rules. For example, "RibbonPageFatora" falls to General, so the scope gate
    ''' passes, but with SystemType 4 the second gate refuses it.
    ''' </summary>
    Public Function PermissionAvailable(ByVal permissionName As String) As Boolean
        Return ScopeAvailable(PermissionScope(permissionName)) AndAlso SystemTypeAllowsPermission(permissionName)
    End Function

    ''' <summary>
    ''' GetProgValue returns 0 when the column or its value is absent. An installation without a
    ''' SystemType setting therefore never has manufacturing activity.
    ''' </summary>
    Public Function ManufacturingActivityAvailable() As Boolean
        Dim activity = OBJ.ToDec(GetProgValue("SystemType"))
        Return activity = 2 OrElse activity = 3
    End Function

    ''' <summary>
    ''' Checks licences only, with no SystemType rules. A message box appears only when access is
    ''' refused and showMessage is True. The return value is the same whether or not the message is
    ''' shown.
    ''' </summary>
    Public Function PermissionLicenseAllowed(ByVal permissionName As String, ByVal Optional showMessage As Boolean = False) As Boolean
        ' AccountCards is handled through ScopeAvailable because its rule is either of two
        ' licences. PermissionRequiredLicense has no entry for it and returns an empty name, so
        ' the generic path below would always allow it.
        If String.Equals(NormalizeScope(PermissionScope(permissionName)), ScopeAccountCards, StringComparison.Ordinal) Then
            Dim allowedByModule = ScopeAvailable(ScopeAccountCards)
            If Not allowedByModule AndAlso showMessage Then ShowLicenseMessage()
            Return allowedByModule
        End If

        Dim scope = NormalizeScope(PermissionScope(permissionName))
        ' Branches and Projects also go through ScopeAvailable, so the grandfather flag can stand
        ' in for the missing licence. The single-licence path below cannot do that.
        If String.Equals(scope, ScopeBranches, StringComparison.Ordinal) OrElse String.Equals(scope, ScopeProjects, StringComparison.Ordinal) Then
            Dim allowedByModule = ScopeAvailable(scope)
            If Not allowedByModule AndAlso showMessage Then ShowLicenseMessage()
            Return allowedByModule
        End If

        ' For every other scope only the one mapped licence is checked here. SystemType rules and
        ' the FinancialAccounting alternative used by FeatureDisplayAvailable are not applied on
        ' this path. General, Restaurant, Welvezo and StoreManagement map to no licence and are
        ' always allowed.
        Dim licence = PermissionRequiredLicense(permissionName)
        If licence = String.Empty Then Return True
        ' FormAccess is given exactly the one licence mapped to the scope. For example,
        ' "BarCurrencyRate" maps to Currency and needs the currency licence itself.
        Dim allowed = FormAccess(licence)
        If Not allowed AndAlso showMessage Then ShowLicenseMessage()
        Return allowed
    End Function

    ''' <summary>
    ''' Trims the name and returns General for null or blank input. All matching ignores case:
    ''' String.Equals tests the whole name and StartsWith tests prefixes. For example, " barbranch "
    ''' trims to "barbranch" and returns Branches.
    ''' </summary>
    Public Function PermissionScope(ByVal permissionName As String) As String
        permissionName = If(permissionName, String.Empty).Trim()
        If permissionName = String.Empty Then Return ScopeGeneral

        ' CRM names are tested first. IsCrmNavigation receives the trimmed name here, so
        ' surrounding spaces do not stop a match.
        If IsCrmNavigation(permissionName) Then Return ScopeCrm

        ' These two names are caught here on purpose. Otherwise the "BarFatoraGarmetra" prefix rule in
        ' the work-orders block below would send them to WorkOrders, and they would then need the
        ' work-orders licence and a manufacturing SystemType. Checks in this method run top to
        ' bottom and the first match wins, so any new rule placed above an existing one can move
        ' names between scopes.
        If String.Equals(permissionName, "BarFatoraGarmetraPayNo", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarFatoraGarmetraShraNo", StringComparison.OrdinalIgnoreCase) Then
            Return ScopeGeneral
        End If

        ' Purchase and sales invoice names all need exact matches. Similar names such as
        ' "BarFatoraStore" and "BarFatoraSarf" therefore fall through to the store-management rule
        ' further down.
        If (String.Equals(permissionName, "RibbonPageGroup_Pay", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "RibbonPageGroup_Shra", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarFatoraPay", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarFatoraShra", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarFatoraReturnPay", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarFatoraReturnShra", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarFatoraTempPay", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarFatoraTempShra", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarFatoraHaraka", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarPurchaseAnalysis", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarSupplierPerformance", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarSupplierPriceList", StringComparison.OrdinalIgnoreCase)) Then
            Return ScopeInvoices
        End If

        ' "BarSubLedgerParties" goes to AccountCards. The exact matches "BarSubLedger" and
        ' "BarSubLedgerSetup" reach Accounting, because only whole names are compared here.
        If String.Equals(permissionName, "BarCustomer", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarSupplier", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarSubLedgerParties", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarParty", StringComparison.OrdinalIgnoreCase) Then Return ScopeAccountCards

        ' Project names resolve to Projects. That scope accepts the projects licence or the
        ' projects grandfather flag.
        If String.Equals(permissionName, "BarProject", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarProjectAllocation", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarProjectHaraka", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarProjectVariance", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "RibbonPageGroup_Projects", StringComparison.OrdinalIgnoreCase) Then Return ScopeProjects

        ' Branch names resolve to Branches. That scope accepts the branches licence or the
        ' branches grandfather flag.
        If String.Equals(permissionName, "BarBranch", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarBranchReports", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "RibbonPageGroup_Branches", StringComparison.OrdinalIgnoreCase) Then Return ScopeBranches

        ' Receipt pages and vouchers, including the settlement entries "BarQaidTaswya" and
        ' "BarQaidTaswyaCard", need the receipts licence.
        If (String.Equals(permissionName, "RibbonPageAlEsalat", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "RibbonPageGroup_Esal", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "RibbonPageGroup_EsalReports", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarEsalQabd", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarEsalSarf", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarEsalTahweel", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarQaidTaswya", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarQaidTaswyaCard", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarEsalHaraka", StringComparison.OrdinalIgnoreCase)) Then Return ScopeReceipts

        ' The "ChArchive" prefix sends every name that starts with it to Archive. The other three
        ' names must match exactly.
        If String.Equals(permissionName, "RibbonPageArchive", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "RibbonGroupArchive", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarArchiveCenter", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("ChArchive", StringComparison.OrdinalIgnoreCase) Then Return ScopeArchive

        ' The hospital prefixes also cover the ribbon pages "RibbonPageHospitalCard" and
        ' "RibbonPageHospitalHaraka". Because of this, those pages need the hospital licence
        ' together with SystemType 6.
        If permissionName.StartsWith("RibbonPageHospital", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("RibbonPageGroup_Hospital", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("RibbonPageGroup_Hosbital", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("BarHospital", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "RibbonPageGroup_Haraka", StringComparison.OrdinalIgnoreCase) Then Return ScopeHospital

        ' "BarFatoraHajez" belongs to Rooms, while "BarFatoraAndHajez" further down belongs to
        ' Welvezo. The exact name decides which scope applies.
        If String.Equals(permissionName, "RibbonPageRoom", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("RibbonPageGroup_Room", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("BarRoom", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarFatoraHajez", StringComparison.OrdinalIgnoreCase) Then Return ScopeRooms

        ' Every name here is an exact match. Store management is always open in ScopeAvailable and
        ' has no licence in PermissionRequiredLicense, so these names are limited only by
        ' SystemTypeAllowsPermission.
        If String.Equals(permissionName, "RibbonPageGroup_ٍStore", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(permissionName, "RibbonPageGroup_MakhzonFatora", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(permissionName, "BarFatoraStore", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(permissionName, "BarFatoraFirst", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(permissionName, "BarFatoraSarf", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(permissionName, "BarFatoraEstelam", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(permissionName, "ChangeStore", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(permissionName, "SkipMaxMelsavel", StringComparison.OrdinalIgnoreCase) Then Return ScopeStoreManagement

        ' "RibbonPageGroup_MakhzonFatora" is a different whole name and has already returned
        ' StoreManagement above, so it never reaches this inventory rule.
        If (String.Equals(permissionName, "RibbonPageAlmakhzon", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "RibbonPageGroup_Makhzon", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "RibbonPageGroup_MakhzonReports", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarItem", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarItemJard", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarItemHaraka", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarMakhzonHaraka", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarItemMelsavel", StringComparison.OrdinalIgnoreCase)) Then Return ScopeInventory

        ' Both spellings of the work-orders page name are listed here. The same two spellings
        ' appear in SystemTypeAllowsPermission and IsRuntimeVisibleRibbonPage, so all three places
        ' must be kept in step.
        If String.Equals(permissionName, "RibbonPageGarmetraAmal", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "RibbonPage_GarmetraAmal", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("RibbonPageGroup_Garmetra", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "RibbonPageGroup_Factory", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("BarGarmetraAmal", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("BarFatoraGarmetra", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarTarkeba", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarFatoraEntaj", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarAllowConfirmGarmetraAmal", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarOrderQueueProduce", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarOrderProductionTracking", StringComparison.OrdinalIgnoreCase) Then Return ScopeWorkOrders

        ' Fixed-asset names are also blocked for SystemType 4 and 5, through SystemTypeAllowsScope
        ' and, for the page itself, SystemTypeAllowsPermission.
        If String.Equals(permissionName, "RibbonPageFixedAssets", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("RibbonPageGroup_FixedAsset", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("BarFixedAsset", StringComparison.OrdinalIgnoreCase) Then Return ScopeFixedAssets

        If String.Equals(permissionName, "RibbonPagePayroll", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "RibbonPageGroup_Payroll", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarPayrollRun", StringComparison.OrdinalIgnoreCase) Then Return ScopePayroll

        ' Every name starting with "BarCurrency" belongs to Currency. That scope accepts its own
        ' licence or the financial-accounting licence.
        If String.Equals(permissionName, "RibbonPageGroup_Curr", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("BarCurrency", StringComparison.OrdinalIgnoreCase) Then Return ScopeCurrency

        ' The cost-center names are matched before the accounting block. Accounting uses
        ' "BarTreeHaraka" and "BarTreeMelsavel" as prefixes, so the cost-center rules must stay ahead
        ' of any broader "BarTree" prefix added there.
        If String.Equals(permissionName, "BarTreeCost", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "ShowHideTreeCost", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "ChangeTreeCost", StringComparison.OrdinalIgnoreCase) Then Return ScopeCostCenters

        ' These single names resolve to scopes that FeatureDisplayAvailable checks. Sheets and
        ' user history also accept the financial-accounting licence, while WhatsApp needs its own.
        If String.Equals(permissionName, "BarSheet", StringComparison.OrdinalIgnoreCase) Then Return ScopeFinancialSheets
        If String.Equals(permissionName, "BarUserHistory", StringComparison.OrdinalIgnoreCase) Then Return ScopeUserHistory
        If String.Equals(permissionName, "BarWhatsApp", StringComparison.OrdinalIgnoreCase) Then Return ScopeWhatsApp

        ' Welvezo names are not blocked by licence. ScopeAvailable looks only at the program
        ' setting, and PermissionRequiredLicense returns no licence, so PermissionLicenseAllowed
        ' allows them.
        If String.Equals(permissionName, "RibbonPageGroup_Welvezo", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "RibbonPageGroup_Hajez", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("BarWelvezo", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "BarFatoraAndHajez", StringComparison.OrdinalIgnoreCase) Then Return ScopeWelvezo

        ' The "BarShift" prefix catches every shift command. Shifts are licensed through the
        ' accounting licence.
        If String.Equals(permissionName, "RibbonPageGroup_ShiftAccounting", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(permissionName, "RibbonPageGroup_ShiftSetting", StringComparison.OrdinalIgnoreCase) OrElse
           permissionName.StartsWith("BarShift", StringComparison.OrdinalIgnoreCase) Then Return ScopeShifts

        ' "BarTree" and "BarTreeStatic" must match exactly, while "BarTreeHaraka" and
        ' "BarTreeMelsavel" are prefixes. A longer name such as "BarTreeCost" therefore reaches
        ' this block only if nothing above has claimed it.
        If (String.Equals(permissionName, "RibbonPageHesabat", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "RibbonPageGroup_Hesabat", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "RibbonPageGroup_HesabatReport", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarTree", StringComparison.OrdinalIgnoreCase) OrElse
            permissionName.StartsWith("BarTreeHaraka", StringComparison.OrdinalIgnoreCase) OrElse
            permissionName.StartsWith("BarTreeMelsavel", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarTreeStatic", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarQaidMaly", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarQaidHaraka", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarMezanAlmoraja", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarFinalReport", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarFinancialStatements", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarSubLedgerSetup", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarSubLedger", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarAccountTransactions", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "BarFinancialTxn", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "AllowFinancialTxnApprove", StringComparison.OrdinalIgnoreCase)) Then Return ScopeAccounting

        ' Unmatched names are General. ScopeAvailable always allows them, so only
        ' SystemTypeAllowsPermission can hide them.
        Return ScopeGeneral
    End Function

    ''' <summary>
    ''' Applies rules for individual names that sit outside the scopes. Names starting with
    ''' "ChStore" and the two web-sync names need both their availability flag and eligibility.
    ''' After that, SystemType 4 or 5 hides fixed lists of ribbon pages. Any name not caught by
    ''' these rules is allowed.
    ''' </summary>
    Public Function SystemTypeAllowsPermission(ByVal permissionName As String) As Boolean
        permissionName = If(permissionName, String.Empty).Trim()
        If permissionName = String.Empty Then Return True
        If permissionName.StartsWith("ChStore", StringComparison.OrdinalIgnoreCase) AndAlso
           (Not VelratoStoreAvailability.IsAvailable OrElse Not VelratoPrivateFeatures.IsEligible()) Then Return False
        If (String.Equals(permissionName, "BarWebSyncCenter", StringComparison.OrdinalIgnoreCase) OrElse
            String.Equals(permissionName, "AllowWebSyncManage", StringComparison.OrdinalIgnoreCase)) AndAlso
           (Not SilaWebAvailability.IsAvailable OrElse Not VelratoPrivateFeatures.IsEligible()) Then Return False

        ' A missing or NULL SystemType reads as 0. Neither branch below then applies, and the name
        ' is allowed.
        Dim systemType = OBJ.ToDec(GetProgValue("SystemType"))
        If systemType = 4 Then
            ' These Select Case lists compare whole names using VB string comparison rather than
            ' OrdinalIgnoreCase, and the name has only been trimmed. An entry therefore has to be
            ' written exactly as callers pass it.
            Select Case permissionName
                Case "RibbonPageFatora", "RibbonPageAlmakhzon", "RibbonPageGarmetraAmal", "RibbonPage_GarmetraAmal", "RibbonPageFixedAssets"
                    Return False
            End Select
        ElseIf systemType = 5 Then
            Select Case permissionName
                ' SystemType 5 hides the accounting, receipts and cards pages, along with the
                ' work-orders and fixed-assets pages. SystemType 4 instead hides the invoices and
                ' inventory pages.
                Case "RibbonPageGarmetraAmal", "RibbonPage_GarmetraAmal", "RibbonPageFixedAssets", "RibbonPageAlEsalat", "RibbonPageCards", "RibbonPageHesabat", "RibbonPageHesaba"
                    Return False
            End Select
        End If
        Return True
    End Function

    ''' <summary>
    ''' Trims the name and returns True only for the seven listed page names. A null or blank name
    ''' becomes empty and returns False. No licence or setting is consulted.
    ''' </summary>
    Public Function IsRuntimeVisibleRibbonPage(ByVal pageName As String) As Boolean
        pageName = If(pageName, String.Empty).Trim()

        Select Case pageName
            Case "RibbonPageHospitalCard", "RibbonPageHospitalHaraka", "RibbonPageRoom", "RibbonPageGarmetraAmal", "RibbonPage_GarmetraAmal", "RibbonPageArchive", "RibbonPageCRM"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Turns any tag into one of the known scope names. A blank or null tag gives General, a known
    ''' tag is returned trimmed, and anything else also gives General. Through ScopeAvailable's Case
    ''' Else, that makes an unknown tag always available.
    ''' </summary>
    Private Function NormalizeScope(ByVal scopeTag As String) As String
        If String.IsNullOrWhiteSpace(scopeTag) Then Return ScopeGeneral
        Dim text = scopeTag.Trim()
        Select Case text
            Case ScopeAccounting, ScopeShifts, ScopeHospital, ScopeRooms, ScopeWorkOrders, ScopeRestaurant, ScopeWelvezo,
                 ScopeFixedAssets, ScopePayroll, ScopeCurrency, ScopeCostCenters, ScopeFinancialSheets, ScopeUserHistory,
                 ScopeWhatsApp, ScopeCrm, ScopeInventory, ScopeStoreManagement, ScopeInvoices, ScopeReceipts, ScopeArchive,
                 ScopeAccountCards, ScopeBranches, ScopeProjects
                Return text
            Case Else
                Return ScopeGeneral
        End Select
    End Function

    ''' <summary>
    ''' Combines two checks: a licence test, with the financial-accounting licence as an
    ''' alternative, and the SystemType filter. For example, Currency without its own licence, but
    ''' with financial accounting present and SystemType 4, gives True. FixedAssets with SystemType
    ''' 5 gives False whatever the licence.
    ''' </summary>
    Private Function FeatureDisplayAvailable(ByVal licenseName As String, ByVal scopeTag As String) As Boolean
        Dim licensed = FormAccess(licenseName) OrElse FinancialAccountingTeaserAllowed(licenseName)
        Dim allowedByType = SystemTypeAllowsScope(scopeTag)
        Return licensed AndAlso allowedByType
    End Function

    ''' <summary>
    ''' Only the six listed licence names can be replaced by the financial-accounting licence.
    ''' WhatsApp and every other name return False here.
    ''' </summary>
    Private Function FinancialAccountingTeaserAllowed(ByVal licenseName As String) As Boolean
        Select Case licenseName
            Case LicenseCostCenters, LicenseFinancialSheets, LicenseCurrency, LicenseFixedAssets, LicenseUserHistory, LicensePayroll
                Return FormAccess(LicenseFinancialAccounting)
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Maps a permission's scope to the single licence that PermissionLicenseAllowed checks.
    ''' General, Restaurant, Welvezo, StoreManagement and AccountCards map to an empty name, which
    ''' callers treat as no licence required.
    ''' </summary>
    Private Function PermissionRequiredLicense(ByVal permissionName As String) As String
        Select Case NormalizeScope(PermissionScope(permissionName))
            Case ScopeCrm : Return LicenseCrm
            Case ScopeAccounting, ScopeShifts : Return LicenseAccounting
            Case ScopeHospital : Return LicenseHospital
            Case ScopeRooms : Return LicenseRooms
            Case ScopeWorkOrders : Return LicenseWorkOrders
            Case ScopeFixedAssets : Return LicenseFixedAssets
            Case ScopePayroll : Return LicensePayroll
            Case ScopeCurrency : Return LicenseCurrency
            Case ScopeCostCenters : Return LicenseCostCenters
            Case ScopeFinancialSheets : Return LicenseFinancialSheets
            Case ScopeUserHistory : Return LicenseUserHistory
            Case ScopeWhatsApp : Return LicenseWhatsApp
            Case ScopeInventory : Return LicenseInventory
            Case ScopeInvoices : Return LicenseInvoices
            Case ScopeReceipts : Return LicenseReceipts
            Case ScopeArchive : Return LicenseArchive
            Case ScopeBranches : Return LicenseBranches
            Case ScopeProjects : Return LicenseProjects
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Matches whole names, ignoring case, but does not trim. A caller that passes a padded name,
    ''' such as " BarCRM", gets False. String.Equals returns False for Nothing.
    ''' </summary>
    Public Function IsCrmNavigation(ByVal permissionName As String) As Boolean
        Return String.Equals(permissionName, "BarCRM", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(permissionName, "BarCrmCustomerFile", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(permissionName, "BarCrmDeals", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(permissionName, "BarCrmCases", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(permissionName, "RibbonPageCRM", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(permissionName, "RibbonPageGroupCRM", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Shows a modal DevExpress message box with an OK button and an exclamation icon. It does not
    ''' change the access result.
    ''' </summary>
    Private Sub ShowLicenseMessage()
        DevExpress.XtraEditors.XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Maps each scope to the SystemType values it needs: Hospital needs 6, Rooms needs 7,
    ''' WorkOrders needs 2 or 3, and FixedAssets needs anything except 4 or 5. Every other scope
    ''' returns True. For example, SystemType 6 opens hospital but closes rooms and work orders.
    ''' </summary>
    Private Function SystemTypeAllowsScope(ByVal scopeTag As String) As Boolean
        Dim systemType = OBJ.ToDec(GetProgValue("SystemType"))
        Select Case NormalizeScope(scopeTag)
            Case ScopeHospital : Return systemType = 6
            Case ScopeRooms : Return systemType = 7
            Case ScopeWorkOrders : Return ManufacturingActivityAvailable()
            Case ScopeFixedAssets : Return systemType <> 4 AndAlso systemType <> 5
            Case Else : Return True
        End Select
    End Function

    ''' <summary>
    ''' Reads a setting from the ProgDr row. A boxed 0 is returned when the row or its table is
    ''' missing, when the column does not exist, or when the value is DBNull. Callers can therefore
    ''' compare with OBJ.ToDec without checking for absent settings first.
    ''' </summary>
    Private Function GetProgValue(ByVal columnName As String) As Object
        If ProgDr Is Nothing OrElse ProgDr.Table Is Nothing OrElse Not ProgDr.Table.Columns.Contains(columnName) Then
            Return 0
        End If

        If IsDBNull(ProgDr(columnName)) Then
            Return 0
        End If

        ' Returns the stored value unconverted. Each caller decides how to interpret it, and all
        ' callers here use OBJ.ToDec.
        Return ProgDr(columnName)
    End Function
End Module
