' Holds a fixed, in-memory list of application definitions that is built once, the first time the
' catalog type is used, and answers lookups against that list. Each definition carries a key,
' caption, category, display order, icon field, the gate key of the capability that controls the
' app, and the main-window module keys the app reaches. BuildApps fills the list through the App
' helper. All exposes the list in insertion order, Find matches an app by its key, and
' GateKeyForWorkspaceModule maps a module key back to the gate of the first app that lists it.
' Both lookups trim the input and ignore case.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Linq

''' <summary>One admitted application inside the Desktop product.</summary>
Public NotInheritable Class VelratoAppDefinition
    ''' <summary>
    ''' Find matches this value case-insensitively, but it is not trimmed, so stored keys must carry
    ''' no surrounding spaces.
    ''' </summary>
    Public Property Key As String = String.Empty
    Public Property Caption As String = String.Empty
    Public Property Category As String = String.Empty
    ''' <summary>
    ''' Nothing in the catalog sorts by this value, so it only carries meaning for callers that
    ''' choose to order by it.
    ''' </summary>
    Public Property DisplayOrder As Integer
    ''' <summary>Icon/folder field used for the app.</summary>
    Public Property IconField As String = String.Empty
    ''' <summary>Capability owning the app's gate action row.</summary>
    Public Property GateKey As String = String.Empty
    ''' <summary>Main-window module gate keys reachable through this app.</summary>
    Public Property WorkspaceModuleKeys As String() = Array.Empty(Of String)()
End Class

''' <summary>
''' Stable app registry.
''' </summary>
Public NotInheritable Class VelratoAppCatalog
    ''' <summary>
    ''' Built once during type initialization and never changed afterwards, so every call to All,
    ''' Find and GateKeyForWorkspaceModule sees the same entries in the same order.
    ''' </summary>
    Private Shared ReadOnly Apps As List(Of VelratoAppDefinition) = BuildApps()

    ''' <summary>
    ''' The private constructor prevents instances, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared ReadOnly Property All As IReadOnlyList(Of VelratoAppDefinition)
        Get
            ' AsReadOnly wraps the same list without copying it, so callers get the BuildApps
            ' order and cannot add or remove entries.
            Return Apps.AsReadOnly()
        End Get
    End Property

    Public Shared Function Find(ByVal appKey As String) As VelratoAppDefinition
        ' Nothing, empty and all-whitespace keys return Nothing without scanning the list.
        If String.IsNullOrWhiteSpace(appKey) Then Return Nothing
        ' The first match in list order wins. For example, " Sales " trims to "Sales" and matches
        ' the "sales" entry.
        Return Apps.FirstOrDefault(Function(item) String.Equals(item.Key, appKey.Trim(), StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Resolve one main-window module row to its owning app gate.</summary>
    Public Shared Function GateKeyForWorkspaceModule(ByVal workspaceModuleKey As String) As String
        ' Nothing is treated like an empty key, and surrounding spaces are removed before
        ' matching.
        Dim moduleKey As String = (If(workspaceModuleKey, String.Empty)).Trim()
        If moduleKey = String.Empty Then Return String.Empty
        ' Scanning stops at the first app in list order whose module keys contain the key.
        ' "Accounting" is listed by both accounting (80) and payroll (140), so it resolves to
        ' module.accounting.access.
        Dim owner = Apps.FirstOrDefault(Function(item)
                                             Return item.WorkspaceModuleKeys.Any(
                                                 Function(key) String.Equals(key, moduleKey, StringComparison.OrdinalIgnoreCase))
                                         End Function)
        ' An unknown module and an owner with an empty gate key both give String.Empty, so callers
        ' cannot tell these two cases apart.
        Return If(owner Is Nothing, String.Empty, owner.GateKey)
    End Function

    Private Shared Function BuildApps() As List(Of VelratoAppDefinition)
        ' Entries are added in ascending DisplayOrder and nothing sorts them, so list position
        ' is the order that All and the lookups see. Gaps in the numbers leave room for new
        ' apps. Several finance apps share module.receipts.access. welvezo and store have no
        ' gate key and no module keys, and archive and shifts list no modules, so
        ' GateKeyForWorkspaceModule never returns their gates.
        Dim result As New List(Of VelratoAppDefinition)()
        result.Add(App("sales", "المبيعات", "التشغيل", 10, "BarFatoraPay", "module.sales.access", "Sales"))
        result.Add(App("purchases", "المشتريات", "التشغيل", 20, "BarFatoraShra", "module.purchases.access", "Purchases"))
        ' Inventory owns two module rows, so either StockDocuments or Inventory resolves to
        ' module.inventory.access.
        result.Add(App("inventory", "المخزون", "التشغيل", 30, "BarItem", "module.inventory.access", "StockDocuments", "Inventory"))
        result.Add(App("collections", "القبض", "المالية", 40, "BarEsalQabd", "module.receipts.access", "Collections"))
        result.Add(App("payments", "الدفع", "المالية", 50, "BarEsalSarf", "module.receipts.access", "Payments"))
        result.Add(App("settlements", "التحويل والتسويات", "المالية", 60, "BarEsalTahweel", "module.receipts.access", "Settlements"))
        result.Add(App("foreigncurrency", "العملات الأجنبية", "المالية", 70, "BarCurrencyEsalShra", "module.receipts.access", "ForeignCurrency"))
        result.Add(App("accountcards", "بطاقات الحسابات", "المالية", 75, "BarCustomer", "module.accountcards.access", "AccountCards"))
        result.Add(App("accounting", "الحسابات", "المالية", 80, "BarQaidMaly", "module.accounting.access", "Accounting"))
        result.Add(App("projects", "المشاريع", "التشغيل", 85, "BarProject", "module.projects.access", "Projects"))
        result.Add(App("crm", "علاقات العملاء", "التشغيل", 87, "BarCRM", "module.crm.access", "RibbonPageCRM"))
        result.Add(App("archive", "الأرشيف", "الإدارة", 90, "BarArchiveCenter", "module.archive.access"))
        result.Add(App("manufacturing", "أوامر العمل والتصنيع", "التشغيل", 100, "BarFatoraEntaj", "module.workorders.access", "Manufacturing"))
        ' Each of these five module keys resolves to the hospital gate.
        result.Add(App("hospital", "إدارة المستشفى", "التشغيل", 110, "BarHospitalSick", "module.hospital.access",
                       "HospitalManagement",
                       "HospitalReception", "HospitalClinics", "HospitalInpatient",
                       "HospitalMovement"))
        result.Add(App("rooms", "إدارة الغرف", "التشغيل", 120, "BarRoom", "module.rooms.access", "Rooms"))
        result.Add(App("welvezo", "الأسمنت والحجوزات", "التشغيل", 125, "BarFatoraAndHajez", String.Empty))
        ' IconField values are not unique: store and inventory both use BarItem.
        result.Add(App("store", "المتجر الإلكتروني", "التشغيل", 128, "BarItem", String.Empty))
        result.Add(App("fixedassets", "الأصول الثابتة", "المالية", 130, "BarFixedAssetCard", "module.fixedassets.access", "FixedAssets"))
        ' Because accounting comes earlier in the list, payroll's "Accounting" entry never wins a
        ' lookup, and only "Payroll" resolves to module.payroll.access.
        result.Add(App("payroll", "المرتبات", "المالية", 140, "BarPayrollRun", "module.payroll.access", "Payroll", "Accounting"))
        result.Add(App("shifts", "الورديات", "الإدارة", 150, "BarShiftOpen", "module.shifts.access"))
        result.Add(App("branches", "الفروع", "الإدارة", 155, "BarBranch", "module.branches.access", "Branches"))
        ' Both Security and Settings resolve to module.settings.access.
        result.Add(App("settings", "الإعدادات والأمان", "الإدارة", 160, "BarSetting", "module.settings.access", "Security", "Settings"))
        Return result
    End Function

    ''' <summary>
    ''' Trailing arguments are collected into the ParamArray. With none, the array is empty, and the
    ''' If guard also turns an explicit Nothing into an empty array, so WorkspaceModuleKeys is never
    ''' Nothing for catalog entries.
    ''' </summary>
    Private Shared Function App(ByVal key As String,
                                ByVal caption As String,
                                ByVal category As String,
                                ByVal displayOrder As Integer,
                                ByVal iconField As String,
                                ByVal gateKey As String,
                                ParamArray workspaceModuleKeys As String()) As VelratoAppDefinition
        Return New VelratoAppDefinition() With {
            .Key = key,
            .Caption = caption,
            .Category = category,
            .DisplayOrder = displayOrder,
            .IconField = iconField,
            .GateKey = gateKey,
            .WorkspaceModuleKeys = If(workspaceModuleKeys, Array.Empty(Of String)())
        }
    End Function
End Class
