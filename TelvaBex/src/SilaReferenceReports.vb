' Holds the fixed catalogue of reports that reference mode may open, and opens them with every
' write action switched off. Shared list `_entries` is built once and read by `Find`, `CanOpen`,
' `Allowed` and `Open`, which all keep catalogue order. `Open` creates the form or reuses an open
' twin, runs the entry's `Prepare`, then calls `ApplyWritePosture` now and again on Load and
' Shown. `ApplyWritePosture` finds named members by reflection, hides them, and hooks controls and
' grid menus once each. The weak tables `Hooked` and `HookedMenus` record what is already hooked
' and do not keep those objects alive.
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' The reference-reports catalogue: the single list of reports that reference
''' mode may open.
'''
''' For each report the catalogue records:
'''   - <see cref="VelratoReferenceReportEntry.FormType"/> -- the form class to open;
'''   - <see cref="VelratoReferenceReportEntry.RibbonPage"/>/<see cref="VelratoReferenceReportEntry.RibbonGroup"/>/<see cref="VelratoReferenceReportEntry.Key"/>
'''     -- the access gates, evaluated through
'''     <see cref="SilaPermissionEvaluator.EvaluateLegacyField"/>.
''' </summary>
Public NotInheritable Class SilaReferenceReports

    ''' <summary>The licence-tag groups the reports are bucketed by.</summary>
    Public Const GroupFinance As String = "المالية"
    Public Const GroupParties As String = "العملاء والموردون"
    Public Const GroupTreasury As String = "الخزينة"
    ''' <summary>
    ''' These names are only used as entry `Group` values; `GroupStock` is also one of the licence
    ''' tags.
    ''' </summary>
    Public Const GroupStock As String = "المخزون"
    Public Const GroupMovement As String = "الفواتير والإيصالات"

    ''' <summary>
    ''' The `Prepare` lambdas built here read `TreeDr` only when a report is opened, not while the
    ''' type initialises.
    ''' </summary>
    Private Shared ReadOnly _entries As ReadOnlyCollection(Of VelratoReferenceReportEntry) = Build()

    ''' <summary>
    ''' Marks grid views that already have the menu-filter handler, so the three posture passes per
    ''' form add it only once.
    ''' </summary>
    Private Shared ReadOnly HookedMenus As New ConditionalWeakTable(Of Object, Object)

    ''' <summary>
    ''' Stored only as a presence marker; lookups test whether a key exists and never read this
    ''' value.
    ''' </summary>
    Private Shared ReadOnly PostureMarker As New Object()
    ''' <summary>
    ''' Marks controls that already have `KeepHidden` attached, so repeated posture passes do not
    ''' stack handlers.
    ''' </summary>
    Private Shared ReadOnly Hooked As New ConditionalWeakTable(Of Control, Object)

    ''' <summary>
    ''' The private constructor stops instances being created; every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Every report, in catalogue order.</summary>
    Public Shared ReadOnly Property All As ReadOnlyCollection(Of VelratoReferenceReportEntry)
        Get
            ' The same read-only wrapper is returned on every call, so callers cannot change the
            ' catalogue.
            Return _entries
        End Get
    End Property

    ''' <summary>
    ''' Add order becomes the order seen through `All` and `Allowed`. `Find` returns the first key
    ''' match, so keys must stay unique. Several entries share a `FormType`, such as three on
    ''' `FrmTreeMelsavel`.
    ''' </summary>
    Private Shared Function Build() As ReadOnlyCollection(Of VelratoReferenceReportEntry)
        Dim list As New List(Of VelratoReferenceReportEntry)

        ' ------------------------------------------------------------------ finance
        list.Add(New VelratoReferenceReportEntry() With {.Key = "BarTreeHaraka", .Caption = "تقرير كـشـف حسـاب", .Group = SilaReferenceReports.GroupFinance, .FormType = GetType(FrmTreeHaraka), .RibbonPage = "RibbonPageHesabat", .RibbonGroup = "RibbonPageGroup_HesabatReport", .WriteMembers = {"BtnSetFatoraType", "ReportActionBtnSetFatoraType", "BarSetPoint", "BarSetPointArchive", "SimpleButton1", "ReportActionSimpleButton1"}})
        list.Add(New VelratoReferenceReportEntry() With {.Key = "BarMezanAlmoraja", .Caption = "ميزان المراجعة", .Group = SilaReferenceReports.GroupFinance, .FormType = GetType(FrmMezanAlmoraja), .RibbonPage = "RibbonPageHesabat", .RibbonGroup = "RibbonPageGroup_HesabatReport"})

        list.Add(New VelratoReferenceReportEntry() With {.Key = "BarTreeMelsavel", .Caption = "تقرير أرصدة الحسابات", .Group = SilaReferenceReports.GroupFinance, .FormType = GetType(FrmTreeMelsavel), .RibbonPage = "RibbonPageHesabat", .RibbonGroup = "RibbonPageGroup_HesabatReport", .WriteMembers = {"BtnSendSMS", "BtnSendWhatsApp"}})

        ' ------------------------------------------------------------------ parties
        list.Add(New VelratoReferenceReportEntry() With {.Key = "BarTreeMelsavel_Madenon", .Caption = "تقرير ديون العملاء", .Group = SilaReferenceReports.GroupParties, .FormType = GetType(FrmTreeMelsavel), .RibbonPage = "RibbonPageHesabat", .RibbonGroup = "RibbonPageGroup_HesabatReport",
            .Prepare = Sub(f As Form)
                           ' Lock the tree to the customer tree.
                           Dim frm As FrmTreeMelsavel = f
                           ' The form is cast without a check, so this entry's FormType must stay
                           ' FrmTreeMelsavel or Prepare throws.
                           frm.SelectedTreeID = OBJ.ToDec(TreeDr("TreeID_Customer"), Nothing)
                           ' Disabling the tree picker keeps the report on the customer tree just
                           ' selected.
                           frm.TreeName.Enabled = False
                       End Sub, .WriteMembers = {"BtnSendSMS", "BtnSendWhatsApp"}})

        list.Add(New VelratoReferenceReportEntry() With {.Key = "BarTreeMelsavel_Supplier", .Caption = "تقرير ديون الموردون", .Group = SilaReferenceReports.GroupParties, .FormType = GetType(FrmTreeMelsavel), .RibbonPage = "RibbonPageHesabat", .RibbonGroup = "RibbonPageGroup_HesabatReport",
            .Prepare = Sub(f As Form)
                           ' Lock the tree to the supplier tree.
                           Dim frm As FrmTreeMelsavel = f
                           ' Same cast rule as the customer entry; FormType must stay
                           ' FrmTreeMelsavel.
                           frm.SelectedTreeID = OBJ.ToDec(TreeDr("TreeID_Supplier"), Nothing)
                           ' As for customers, the picker is disabled so the supplier tree stays
                           ' selected.
                           frm.TreeName.Enabled = False
                       End Sub, .WriteMembers = {"BtnSendSMS", "BtnSendWhatsApp"}})

        ' ---------------------------------------------------------------- treasury
        list.Add(New VelratoReferenceReportEntry() With {.Key = "BarTreeHarakaKhazena", .Caption = "تقرير كشف خزينة", .Group = SilaReferenceReports.GroupTreasury, .FormType = GetType(FrmTreeHaraka), .RibbonPage = "RibbonPageHesabat", .RibbonGroup = "RibbonPageGroup_HesabatReport",
            .Prepare = Sub(f As Form)
                           ' Lock the root to the treasury tree.
                           Dim frm As FrmTreeHaraka = f
                           ' Unlike the party entries, only the root is fixed and the tree control
                           ' stays enabled. The cast means `FormType` must remain `FrmTreeHaraka`.
                           frm.SelectedTreeParentID = OBJ.ToDec(TreeDr("TreeID_Khazena"), Nothing)
                       End Sub, .WriteMembers = {"BtnSetFatoraType", "ReportActionBtnSetFatoraType", "BarSetPoint", "BarSetPointArchive", "SimpleButton1", "ReportActionSimpleButton1"}})

        ' ------------------------------------------------------------------- stock
        list.Add(New VelratoReferenceReportEntry() With {.Key = "BarItemMelsavel", .Caption = "تقرير قيمة المخزون", .Group = SilaReferenceReports.GroupStock, .FormType = GetType(FrmMakhzonMelsavel), .RibbonPage = "RibbonPageAlmakhzon", .RibbonGroup = "RibbonPageGroup_MakhzonReports", .ReuseOpen = True, .WriteMembers = {"BarBarcodeCreator", "BarItem", "BarItemJard", "BarMakhzonHaraka", "BarItemHaraka"}})
        ' This entry hides its buttons and also strips the tagged command from the grid's context
        ' menu.
        list.Add(New VelratoReferenceReportEntry() With {.Key = "BarMakhzonHaraka", .Caption = "تقرير حركة المخزون", .Group = SilaReferenceReports.GroupStock, .FormType = GetType(FrmMakhzonHaraka), .RibbonPage = "RibbonPageAlmakhzon", .RibbonGroup = "RibbonPageGroup_MakhzonReports", .ReuseOpen = True, .WriteMembers = {"BtnManufacturingDemand", "BtnRefreshItemMelsavel", "ReportActionBtnRefreshItemMelsavel"}, .MenuCommandTags = {"ManufacturingDemandCommand"}})

        list.Add(New VelratoReferenceReportEntry() With {.Key = "BarItemHaraka", .Caption = "حـركـة صـنـف", .Group = SilaReferenceReports.GroupStock, .FormType = GetType(FrmItemHaraka), .RibbonPage = "RibbonPageAlmakhzon", .RibbonGroup = "RibbonPageGroup_MakhzonReports", .ReuseOpen = True})

        ' ---------------------------------------------------------------- movement
        ' The grid context menu's manufacturing-demand command is removed while
        ' reference mode is active.
        list.Add(New VelratoReferenceReportEntry() With {.Key = "BarFatoraHaraka", .Caption = "تقرير حركة الفواتير", .Group = SilaReferenceReports.GroupMovement, .FormType = GetType(FrmFatoraHaraka), .RibbonPage = "RibbonPageAlmakhzon", .RibbonGroup = "RibbonPageGroup_MakhzonReports", .ReuseOpen = True, .MenuCommandTags = {"ManufacturingDemandCommand"}})

        ' This is the only entry gated by the receipts ribbon page and group.
        list.Add(New VelratoReferenceReportEntry() With {.Key = "BarEsalHaraka", .Caption = "تقرير حركة الإيصالات", .Group = SilaReferenceReports.GroupMovement, .FormType = GetType(FrmEsalHaraka), .RibbonPage = "RibbonPageAlEsalat", .RibbonGroup = "RibbonPageGroup_EsalReports", .ReuseOpen = True})

        list.Add(New VelratoReferenceReportEntry() With {.Key = "BarMojmalDakhl", .Caption = "تقرير أرباح الفواتير", .Group = SilaReferenceReports.GroupMovement, .FormType = GetType(FrmMojmalDakhl), .RibbonPage = "RibbonPageAlmakhzon", .RibbonGroup = "RibbonPageGroup_MakhzonReports", .ReuseOpen = True})

        ' The wrapper makes `All` read-only while sharing this list.
        Return New ReadOnlyCollection(Of VelratoReferenceReportEntry)(list)
    End Function

    ''' <summary>The ordered, duplicate-free set of licence tags this surface reads --
    ''' the tag argument of every <c>FormAccess(tag)</c> gate.</summary>
    Public Shared ReadOnly Property LicenceTags As String()
        Get
            ' The literal holds repeats, such as the accounts and stock tags, plus an empty
            ' string. An ordinal `Distinct` keeps each tag's first position, so the result starts
            ' with "" and the repeats drop out. A new array is built on every read.
            Return (New String() {"", "الحسابات", SilaReferenceReports.GroupStock, "الإيصالات", "الفواتير", "مراكز التكلفة", "الواتساب",
                "تواريخ الصلاحية", "إدارة الغرف", "الحسابات", "المحاسبة المالية",
                "إدارة المستشفيات", "إدارة الغرف", "أوامر العمل", "الأصول الثابتة",
                "المرتبات", "تعدد العملات", "مراكز التكلفة", "الدفاتر المالية",
                "حركة المستخدمين", "الواتساب", "علاقات العملاء",
                SilaReferenceReports.GroupStock, "الفواتير", "الإيصالات", "الأرشيف الالكتروني"
            }).Distinct(StringComparer.Ordinal).ToArray()
        End Get
    End Property

    ''' <summary>The current answer of <c>FormAccess(tag)</c> for each licence tag.</summary>
    Public Shared Function LicenceAnswersNow() As Dictionary(Of String, Boolean)
        ' The ordinal comparer matches the one `LicenceTags` used, so each distinct tag becomes
        ' exactly one key.
        Dim answers As New Dictionary(Of String, Boolean)(StringComparer.Ordinal)
        For Each tag In LicenceTags
            answers(tag) = GlobalVariables.FormAccess(tag, False)
        Next
        Return answers
    End Function

    Public Shared Function Find(key As String) As VelratoReferenceReportEntry
        ' Blank keys are rejected before any search. The match is ordinal and therefore
        ' case-sensitive.
        If String.IsNullOrWhiteSpace(key) Then Return Nothing
        Return _entries.FirstOrDefault(Function(e As VelratoReferenceReportEntry) String.Equals(e.Key, key, StringComparison.Ordinal))
    End Function

    ''' <summary>
    ''' Exact type identity is used, so a form derived from a catalogued type is not allowed. A type
    ''' counts if any entry uses it, whatever `CanOpen` says.
    ''' </summary>
    Public Shared Function IsAllowedForm(formType As Type) As Boolean
        If formType Is Nothing Then Return False
        For Each e In _entries
            If e.FormType Is formType Then Return True
        Next
        Return False
    End Function

    ''' <summary>Whether the report may be opened: availability, licence,
    ''' administrator, then the page / group / key access gates.</summary>
    Public Shared Function CanOpen(entry As VelratoReferenceReportEntry) As Boolean
        If entry Is Nothing Then Return False
        ' A pending online sign-in denies every report before any service is asked.
        If SilaReferenceMode.NeedsOnlineSignIn Then Return False
        Try
            If Not VelratoModuleAccessService.PermissionAvailable(entry.Key) Then Return False
            If Not VelratoModuleAccessService.PermissionLicenseAllowed(entry.Key, False) Then Return False
            ' Administrators skip only the page, group and key gates; availability and licence
            ' have already been checked.
            If SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(VelratoWorkspaceAuthorizationService.CurrentUserNumber()) Then Return True
            ' Gates run as page, then group, then key. Blank ones are skipped and any false
            ' denies. For example, an entry with a blank group is checked on its page and key
            ' only.
            For Each page In New String() {entry.RibbonPage, entry.RibbonGroup, entry.Key}
                If String.IsNullOrWhiteSpace(page) Then Continue For
                If Not SilaPermissionEvaluator.EvaluateLegacyField(page, True) Then Return False
            Next
            Return True
        Catch ex As Exception
            ' Any exception from the services counts as denied.
            Return False
        End Try
    End Function

    Public Shared Function Allowed() As List(Of VelratoReferenceReportEntry)
        ' `CanOpen` is run again on every call, so the result reflects permissions at that moment.
        Return _entries.Where(Function(e As VelratoReferenceReportEntry) CanOpen(e)).ToList()
    End Function

    ''' <summary>
    ''' Opens an allowed report in reference mode. The write posture is applied
    ''' right away and again on Load and Shown, so the report opens and prints
    ''' without add/edit ability. Returns Nothing outside reference mode, for an
    ''' unknown key, or for a key denied by the access gates.
    ''' </summary>
    Public Shared Function Open(key As String, owner As Form) As Form
        If Not SilaReferenceMode.Active Then
            Return Nothing
        End If
        Dim entry = Find(key)
        If entry Is Nothing OrElse Not CanOpen(entry) Then
            Return Nothing
        End If
        ' The form type needs a parameterless constructor. The instance is created first because
        ' its `Name` and `Text` are compared with forms already open.
        Dim frm As Form = Activator.CreateInstance(entry.FormType)
        If entry.ReuseOpen Then
            For Each openForm As Form In Application.OpenForms
                ' A window is reused only when its type, `Name` and `Text` all match and it is not
                ' disposed.
                If openForm IsNot frm AndAlso openForm.[GetType]() Is entry.FormType AndAlso openForm.Name = frm.Name AndAlso openForm.Text = frm.Text AndAlso Not openForm.IsDisposed Then
                    ' The open window takes the window state the fresh instance's constructor set,
                    ' so a minimised window returns to that state.
                    openForm.WindowState = frm.WindowState
                    ' The fresh instance is thrown away. The reused form keeps its earlier
                    ' `Prepare` and posture handlers and does not run them again.
                    frm.Dispose()
                    openForm.BringToFront()
                    openForm.Activate()
                    Return openForm
                End If
            Next
        End If
        ' `Prepare` runs before `Show`, so its settings are in place when Load fires.
        If entry.Prepare IsNot Nothing Then
            entry.Prepare.Invoke(frm)
        End If
        ' The posture is reapplied on Load and Shown because the form's own load code may show
        ' members again. `Hooked` keeps the handlers single.
        ApplyWritePosture(entry, frm)
        AddHandler frm.Load, Sub(sender As Object, e As EventArgs) ApplyWritePosture(entry, frm)
        AddHandler frm.Shown, Sub(sender As Object, e As EventArgs) ApplyWritePosture(entry, frm)
        If owner IsNot Nothing Then
            VelratoFormPlacement.CenterOnOwner(frm, owner, False)
            frm.Show(owner)
        Else
            frm.Show()
        End If
        Return frm
    End Function

    ''' <summary>
    ''' Every write-action control named by
    ''' <see cref="VelratoReferenceReportEntry.WriteMembers"/> is made invisible and
    ''' disabled and kept so through later visibility/enable changes; bar items
    ''' are hidden and disabled; and the menu commands tagged in
    ''' <see cref="VelratoReferenceReportEntry.MenuCommandTags"/> are removed from the
    ''' form's grid context menu.
    ''' </summary>
    Friend Shared Sub ApplyWritePosture(entry As VelratoReferenceReportEntry, frm As Form)
        ' Null or disposed forms are ignored, so the method is safe to call at any time.
        If entry Is Nothing OrElse frm Is Nothing OrElse frm.IsDisposed Then
            Return
        End If
        For Each memberName As String In entry.WriteMembers
            ' A name that resolves to nothing, or to neither a control nor a bar item, is skipped
            ' without error.
            Dim target = MemberValue(frm, memberName)
            Dim ctl = TryCast(target, Control)
            If ctl IsNot Nothing Then
                ctl.Visible = False
                ctl.Enabled = False
                Dim already As Object = Nothing
                If Not Hooked.TryGetValue(ctl, already) Then
                    Hooked.Add(ctl, PostureMarker)
                    AddHandler ctl.VisibleChanged, AddressOf KeepHidden
                    AddHandler ctl.EnabledChanged, AddressOf KeepHidden
                End If
                ' A control needs no `BarItem` check, so the loop moves on.
                Continue For
            End If
            Dim bar = TryCast(target, BarItem)
            If bar IsNot Nothing Then
                bar.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                bar.Enabled = False
            End If
        Next
        If entry.MenuCommandTags.Length <> 0 Then
            ' The grid is found only under the fixed name `GridView1`. A form without it gets no
            ' menu filtering.
            Dim gridView = TryCast(MemberValue(frm, "GridView1"), GridView)
            If gridView IsNot Nothing Then
                Dim marked As Object = Nothing
                ' The first entry to hook a grid view fixes its deny tags, because later passes
                ' find the marker and skip this block.
                If Not HookedMenus.TryGetValue(gridView, marked) Then
                    HookedMenus.Add(gridView, PostureMarker)
                    Dim denyTags = entry.MenuCommandTags
                    AddHandler gridView.PopupMenuShowing,
                        Sub(sender As Object, e As PopupMenuShowingEventArgs)
                            ' Mode is checked each time the menu opens, so after reference mode
                            ' ends the commands appear again.
                            If e.Menu Is Nothing OrElse Not SilaReferenceMode.Active Then
                                Return
                            End If
                            ' Walking backwards keeps `RemoveAt` from shifting items not yet
                            ' visited. Removing index 3 of 5 leaves indexes 0 to 2 in place.
                            For index As Integer = e.Menu.Items.Count - 1 To 0 Step -1
                                ' Items whose tag is not a string are left alone. The tag
                                ' comparison is case-sensitive.
                                Dim tag = TryCast(e.Menu.Items(index).Tag, String)
                                If tag IsNot Nothing AndAlso denyTags.Contains(tag) Then
                                    e.Menu.Items.RemoveAt(index)
                                End If
                            Next
                        End Sub
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Outside reference mode this handler does nothing, so hooked controls can be shown again.
    ''' </summary>
    Private Shared Sub KeepHidden(sender As Object, e As EventArgs)
        Dim ctl = TryCast(sender, Control)
        If ctl IsNot Nothing AndAlso SilaReferenceMode.Active Then
            ' Each setter raises its changed event again. The `Visible` and `Enabled` guards stop
            ' that second call from doing anything.
            If ctl.Visible Then
                ctl.Visible = False
            End If
            If ctl.Enabled Then
                ctl.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks from the concrete type up through its base types. At each level it tries a property,
    ''' then a field, then a field prefixed with an underscore. `DeclaredOnly` with `NonPublic`
    ''' finds private members of base classes. `target` must not be Nothing.
    ''' </summary>
    Private Shared Function MemberValue(target As Object, name As String) As Object
        Dim binding As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim t = target.[GetType]()
        While t IsNot Nothing
            Dim prop = t.GetProperty(name, binding Or BindingFlags.DeclaredOnly)
            ' Indexed properties are passed over because they cannot be read without arguments.
            If prop IsNot Nothing AndAlso prop.GetIndexParameters().Length = 0 Then
                Return prop.GetValue(target, Nothing)
            End If
            Dim field = t.GetField(name, binding Or BindingFlags.DeclaredOnly)
            If field Is Nothing Then
                field = t.GetField("_" & name, binding Or BindingFlags.DeclaredOnly)
            End If
            If field IsNot Nothing Then
                Return field.GetValue(target)
            End If
            t = t.BaseType
        End While
        ' Nothing means no level declared a matching member.
        Return Nothing
    End Function

End Class
