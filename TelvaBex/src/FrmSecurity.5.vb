' Builds the rows of the security form's permission tree and handles how the user ticks them.
' Ribbon pages, groups and buttons are walked, along with a fixed list of operation permissions
' that have no ribbon item. Every name is registered as known, but a row is added only where
' VelratoModuleAccessService reports the scope available and the system type allowing it. Row ids
' come from one counter passed by reference into AddPermissionRow. Tick changes then flow through
' the tree: classic mode cascades down and marks ancestors, V2 mode delegates to the V2 helpers,
' and both raise PermissionTreeLoading only while the change runs.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Adds one page row, then group rows, then button rows under rootId; nextId is by reference so
    ''' AddPermissionRow can advance the same counter for every row this form builds.
    ''' </summary>
    Private Sub AddRibbonPermissions(ByVal ribbon As RibbonControl, ByVal rootId As Integer, ByRef nextId As Integer)
        If ribbon Is Nothing Then Return

        ' A page with a blank name is skipped along with all its groups and buttons, so nothing
        ' under it is registered either.
        For Each page As RibbonPage In GetRibbonPages(ribbon)
            If String.IsNullOrWhiteSpace(page.Name) Then Continue For
            RegisterKnownPermission(page.Name)
            RegisterRibbonPermissionNames(page)

            ' Visibility needs both the available scope and the system-type check; a page that
            ' fails them can still get a row through a visible group below it.
            Dim pageScope As String = RibbonPermissionScope(page.Name)
            Dim pageVisible As Boolean = PermissionVisible(page.Name, pageScope)

            ' Groups and buttons are gathered first and rows added afterwards, because whether the
            ' page row exists depends on the result for its children.
            Dim visibleGroups As New List(Of RibbonPageGroup)()
            Dim visibleButtonsByGroup As New Dictionary(Of String, List(Of BarButtonItem))(StringComparer.OrdinalIgnoreCase)

            For Each group As RibbonPageGroup In page.Groups
                If String.IsNullOrWhiteSpace(group.Name) Then Continue For
                RegisterKnownPermission(group.Name)

                Dim groupScope As String = RibbonPermissionScope(group.Name)
                Dim groupVisible As Boolean = PermissionVisible(group.Name, groupScope)
                Dim visibleButtons As New List(Of BarButtonItem)()

                For Each link As BarItemLink In group.ItemLinks
                    Dim item As BarButtonItem = TryCast(link.Item, BarButtonItem)
                    ' Only links whose item is a BarButtonItem with a name count; other bar items
                    ' get no permission row.
                    If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Name) Then Continue For
                    ' Excluded names are dropped before registration, so they are neither known
                    ' permissions nor rows.
                    If ExcludedRibbonPermissionFields.Contains(item.Name) Then Continue For
                    RegisterKnownPermission(item.Name)

                    Dim itemScope As String = RibbonPermissionScope(item.Name)
                    If PermissionVisible(item.Name, itemScope) Then
                        visibleButtons.Add(item)
                    End If
                Next

                ' A group is kept if it is visible itself or holds at least one visible button.
                ' For example, a group whose scope is unavailable but which holds one allowed
                ' button still gets a row, so that button has a parent.
                If groupVisible OrElse visibleButtons.Count > 0 Then
                    visibleGroups.Add(group)
                    visibleButtonsByGroup(group.Name) = visibleButtons
                End If
            Next

            ' The same rule one level up: a page is dropped only when it is hidden and has no kept
            ' group.
            If Not pageVisible AndAlso visibleGroups.Count = 0 Then Continue For

            ' AddPermissionRow returns the new row's id, which becomes the parent id for the group
            ' rows.
            Dim pageRowId As Integer = AddPermissionRow(nextId, rootId, page.Name, page.Text, "صفحة", True, pageScope)
            ' -1 from AddPermissionRow means no row was made, so the page's groups and buttons are
            ' skipped rather than attached to a missing parent.
            If pageRowId = -1 Then Continue For

            For Each group As RibbonPageGroup In visibleGroups
                Dim groupScope As String = RibbonPermissionScope(group.Name)
                Dim groupRowId As Integer = AddPermissionRow(nextId, pageRowId, group.Name, group.Text, "مجموعة", True, groupScope)
                ' A group whose row could not be added also skips its buttons.
                If groupRowId = -1 OrElse Not visibleButtonsByGroup.ContainsKey(group.Name) Then Continue For

                For Each button As BarButtonItem In visibleButtonsByGroup(group.Name)
                    AddPermissionRow(nextId, groupRowId, button.Name, button.Caption, "زر", True, RibbonPermissionScope(button.Name))
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Collects the ribbon's own pages, then the pages inside page categories, keeping the first
    ''' page for each name compared without case. A name that appears both directly and in a
    ''' category is listed once, from Pages.
    ''' </summary>
    Private Function GetRibbonPages(ByVal ribbon As RibbonControl) As List(Of RibbonPage)
        Dim pages As New List(Of RibbonPage)()
        Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For Each page As RibbonPage In ribbon.Pages
            If page IsNot Nothing AndAlso names.Add(page.Name) Then
                pages.Add(page)
            End If
        Next

        For Each category As RibbonPageCategory In ribbon.PageCategories
            For Each page As RibbonPage In category.Pages
                If page IsNot Nothing AndAlso names.Add(page.Name) Then
                    pages.Add(page)
                End If
            Next
        Next

        Return pages
    End Function

    ''' <summary>
    ''' Adds permissions that are not tied to a ribbon item, each under a grouping row below rootId.
    ''' </summary>
    Private Sub AddProgrammaticPermissions(ByVal rootId As Integer, ByRef nextId As Integer)
        Dim groups As List(Of PermissionGroupDefinition) = ProgrammaticPermissionGroups()
        Dim definitions As List(Of ProgrammaticPermissionDefinition) = ProgrammaticPermissionDefinitions()

        ' Every definition is registered as known before any scope check, so field names of hidden
        ' groups are still known.
        For Each definition As ProgrammaticPermissionDefinition In definitions
            RegisterKnownPermission(definition.FieldName)
        Next

        ' Groups come out in list order, and only groups whose scope is available get a row.
        For Each group As PermissionGroupDefinition In groups
            If Not PermissionScopeAllowed(group.ScopeTag) Then Continue For

            ' Definitions are matched to a group by GroupKey, and Where keeps their list order. A
            ' definition's own ScopeTag is not checked here; it is only passed to its row.
            Dim groupDefinitions As List(Of ProgrammaticPermissionDefinition) = definitions.Where(Function(x) x.GroupKey = group.GroupKey).ToList()
            ' A group with no matching definitions gets no empty grouping row.
            If groupDefinitions.Count = 0 Then Continue For

            ' Grouping rows have an empty field name, which is how AnyPermissionRowChecked tells
            ' them apart from real permissions.
            Dim groupRowId As Integer = AddPermissionRow(nextId, rootId, "", group.Caption, "تجميعة", True, group.ScopeTag)
            For Each definition As ProgrammaticPermissionDefinition In groupDefinitions
                AddPermissionRow(nextId, groupRowId, definition.FieldName, definition.Caption, "تشغيل", True, definition.ScopeTag)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Each entry pairs a GroupKey, the caption shown on the grouping row and the scope tag that
    ''' decides whether the group appears. The shift group uses the literal tag "Shifts", which its
    ''' definitions repeat.
    ''' </summary>
    Private Function ProgrammaticPermissionGroups() As List(Of PermissionGroupDefinition)
        Return New List(Of PermissionGroupDefinition) From {
            New PermissionGroupDefinition("GeneralOperations", "صلاحيات تشغيل عامة", ScopeGeneral),
            New PermissionGroupDefinition("InvoiceOperations", "صلاحيات تشغيل الفواتير", ScopeGeneral),
            New PermissionGroupDefinition("AccountingOperations", "صلاحيات تشغيل الحسابات", ScopeGeneral),
            New PermissionGroupDefinition("WorkOrderOperations", "صلاحيات تشغيل أوامر العمل", ScopeWorkOrders),
            New PermissionGroupDefinition("RestaurantOperations", "صلاحيات تشغيل نقطة البيع", ScopeRestaurant),
            New PermissionGroupDefinition("WelvezoOperations", "صلاحيات تشغيل الأسمنت والحجز", ScopeWelvezo),
            New PermissionGroupDefinition("RoomOperations", "صلاحيات تشغيل الغرف", ScopeRooms),
            New PermissionGroupDefinition("HospitalOperations", "صلاحيات تشغيل المستشفى", ScopeHospital),
            New PermissionGroupDefinition("ShiftOperations", "صلاحيات الورديات", "Shifts"),
            New PermissionGroupDefinition("FixedAssetOperations", "صلاحيات تشغيل الأصول الثابتة", ScopeFixedAssets)
        }
    End Function

    ''' <summary>
    ''' Each entry gives the permission field name, its caption, the GroupKey of its parent grouping
    ''' and its scope tag. A definition whose GroupKey has no group in ProgrammaticPermissionGroups
    ''' is registered but never shown.
    ''' </summary>
    Private Function ProgrammaticPermissionDefinitions() As List(Of ProgrammaticPermissionDefinition)
        Return New List(Of ProgrammaticPermissionDefinition) From {
            New ProgrammaticPermissionDefinition("ChArchiveComment", "الأرشيف: إضافة وتصحيح ملاحظاتي", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChArchiveGeneralManage", "الأرشيف العام: إنشاء مجلد رئيسي وإدارة صلاحياته", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChArchiveEdit", "الأرشيف: تحرير وحفظ إصدارات", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChArchiveModerate", "الأرشيف: إدارة الملاحظات وسجلها", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChArchiveAddendum", "الأرشيف: تعقيب على خدمة مكتملة أو ملغاة", "HospitalOperations", ScopeHospital),
            New ProgrammaticPermissionDefinition("ChEditHaraka", "تعديل الحركات", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChStoreSettings", "المتجر: إدارة الربط والإعدادات", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChStorePublish", "المتجر: نشر الأصناف وحد النفاد", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChStorePrices", "المتجر: سياسات أسعار الأصناف والعملاء", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChStoreImages", "المتجر: إدارة صور الأصناف", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChStoreOrders", "المتجر: مراجعة واعتماد الطلبات", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChDeleteHaraka", "حذف الحركات", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowLockDocument", "قفل وفتح المستندات", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ShowAllDocument", "إظهار كل المستندات", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ShowAllTree", "إظهار كل الحسابات", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ShowHideTree", "إخفاء/إظهار الحسابات", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ShowHideTreeCost", "إظهار مراكز التكلفة", "AccountingOperations", ScopeCostCenters),
            New ProgrammaticPermissionDefinition("ChangeTreeCost", "تغيير مركز التكلفة", "AccountingOperations", ScopeCostCenters),
            New ProgrammaticPermissionDefinition("ChangeProject", "تغيير مشروع المستند", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ShowHideProject", "إظهار المشاريع المخفية", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowSkipTreeNature", "تجاوز طبيعة الحساب", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("BarSendSMS", "إرسال SMS", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowWebSyncManage", "مركز المزامنة: تشغيل الآن وإعادة المحاولة والإلغاء والتعديل", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("SkipSerialNo", "تجاوز الأرقام التسلسلية", "GeneralOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("UserSkipItemMelsavel", "تجاوز رصيد الصنف", "InvoiceOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowFatoraAjel", "السماح بالفاتورة الآجلة", "InvoiceOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowFatoraNaqdy", "السماح بالفاتورة النقدية", "InvoiceOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChangeSarPay", "تغيير سعر البيع", "InvoiceOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("CanFatoraPayDon", "السماح بحفظ المستندات الصادرة", "InvoiceOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("CanFatoraShraDon", "السماح بحفظ المستندات الواردة", "InvoiceOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChangeStore", "تغيير المخزن", "InvoiceOperations", ScopeStoreManagement),
            New ProgrammaticPermissionDefinition("SkipMaxMelsavel", "تجاوز الحد الأعلى للرصيد", "InvoiceOperations", ScopeStoreManagement),
            New ProgrammaticPermissionDefinition("AllowChangeEsalKhazena", "تغيير خزينة الإيصال", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowChangeCardKhazena", "تغيير خزينة البطاقة", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowPrepareFinancialStatements", "إعداد وتصنيف القوائم المالية", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowApproveFinancialStatements", "اعتماد القوائم المالية", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowFiscalYearRollover", "ترحيل سنة بقاعدة مستقلة", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowSameDatabaseClose", "إقفال سنة داخل نفس القاعدة", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowReopenFiscalYear", "إعادة فتح سنة مؤرشفة", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowPostPriorYearAdjustment", "اعتماد قيد تصحيح سنة سابقة", "AccountingOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ChRemoveFatoraItem", "حذف بند من الفاتورة", "InvoiceOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ShowSarPay", "إظهار سعر البيع", "InvoiceOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("ShowMarbleTechnicianWages", "الرخام: عرض وطباعة أجور الفنيين", "InvoiceOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("AllowSplitSubPack", "الرخام: السماح ببيع الحزم الفرعية مفصلة", "InvoiceOperations", ScopeGeneral),
            New ProgrammaticPermissionDefinition("SkipFatoraGarmetra", "تجاوز فواتير أمر العمل", "WorkOrderOperations", ScopeWorkOrders),
            New ProgrammaticPermissionDefinition("BarAllowConfirmGarmetraAmal", "اعتماد أمر العمل", "WorkOrderOperations", ScopeWorkOrders),
            New ProgrammaticPermissionDefinition("AllowPrintFatora", "طباعة فاتورة نقطة البيع", "RestaurantOperations", ScopeRestaurant),
            New ProgrammaticPermissionDefinition("AllowPrintTalabya", "طباعة طلبية نقطة البيع", "RestaurantOperations", ScopeRestaurant),
            New ProgrammaticPermissionDefinition("BarWelvezoEsalHajez", "إيصال حجز إسمنت", "WelvezoOperations", ScopeWelvezo),
            New ProgrammaticPermissionDefinition("AllowCheckIn", "تسجيل دخول الغرفة", "RoomOperations", ScopeRooms),
            New ProgrammaticPermissionDefinition("AllowCheckOut", "تسجيل خروج الغرفة", "RoomOperations", ScopeRooms),
            New ProgrammaticPermissionDefinition("ChEditAlamalyat", "تعديل العمليات", "HospitalOperations", ScopeHospital),
            New ProgrammaticPermissionDefinition("ChEditSick", "تعديل ملف المريض", "HospitalOperations", ScopeHospital),
            New ProgrammaticPermissionDefinition("ChDeleteSick", "حذف ملف المريض", "HospitalOperations", ScopeHospital),
            New ProgrammaticPermissionDefinition("ChEditFat", "تعديل فاتورة المستشفى", "HospitalOperations", ScopeHospital),
            New ProgrammaticPermissionDefinition("ChDeleteFat", "حذف فاتورة المستشفى", "HospitalOperations", ScopeHospital),
            New ProgrammaticPermissionDefinition("ChPrintComEsal", "طباعة إيصال الشركة", "HospitalOperations", ScopeHospital),
            New ProgrammaticPermissionDefinition("BarShiftClose", "إقفال وردية", "ShiftOperations", "Shifts"),
            New ProgrammaticPermissionDefinition("BarShiftUnlock", "إلغاء قفل وردية", "ShiftOperations", "Shifts"),
            New ProgrammaticPermissionDefinition("BarFixedAssetMovementDelete", "حذف حركة أصل غير مرحلة", "FixedAssetOperations", ScopeFixedAssets)
        }
    End Function

    ''' <summary>
    ''' Prefers the trimmed caption, then the trimmed fallback, and finally a fixed generic label,
    ''' so the result is never blank.
    ''' </summary>
    Private Function SafePermissionCaption(ByVal caption As String, ByVal fallback As String) As String
        If Not String.IsNullOrWhiteSpace(caption) Then Return caption.Trim()
        If Not String.IsNullOrWhiteSpace(fallback) Then Return fallback.Trim()
        Return "صلاحية"
    End Function

    ''' <summary>
    ''' Both checks must pass: the scope must be available and the system type must allow the field
    ''' name.
    ''' </summary>
    Private Function PermissionVisible(ByVal fieldName As String, ByVal scopeTag As String) As Boolean
        Return PermissionScopeAllowed(scopeTag) AndAlso SystemTypeAllowsPermission(fieldName)
    End Function

    Private Function PermissionScopeAllowed(ByVal scopeTag As String) As Boolean
        Return VelratoModuleAccessService.ScopeAvailable(scopeTag)
    End Function

    Private Function SystemTypeAllowsPermission(ByVal fieldName As String) As Boolean
        Return VelratoModuleAccessService.SystemTypeAllowsPermission(fieldName)
    End Function

    Private Function RibbonPermissionScope(ByVal fieldName As String) As String
        Return VelratoModuleAccessService.PermissionScope(fieldName)
    End Function

    ''' <summary>
    ''' Reads a column from ProgDr. A missing row, a missing table, a missing column or DBNull all
    ''' give 0, so callers see an unset value as off.
    ''' </summary>
    Private Function GetProgValue(ByVal columnName As String) As Object
        If ProgDr Is Nothing OrElse ProgDr.Table Is Nothing OrElse Not ProgDr.Table.Columns.Contains(columnName) Then Return 0
        If IsDBNull(ProgDr(columnName)) Then Return 0
        Return ProgDr(columnName)
    End Function

    ''' <summary>
    ''' Nothing and DBNull give False and a Boolean is used as is; any other value goes through
    ''' OBJ.ToDec and counts as allowed when non-zero, e.g. 1 or -1 from a bit or int column give
    ''' True and 0 gives False.
    ''' </summary>
    Private Function PermissionValueToBool(ByVal value As Object) As Boolean
        If value Is Nothing OrElse IsDBNull(value) Then Return False
        If TypeOf value Is Boolean Then Return CBool(value)
        Return OBJ.ToDec(value, Nothing) <> 0
    End Function

    ''' <summary>
    ''' Ticks or clears every row at once, with tree updates suspended so the control redraws once.
    ''' </summary>
    Private Sub SetAllPermissionRows(ByVal allowed As Boolean)
        If PermissionTreeData Is Nothing Then Return

        ' The loading flag is raised for the bulk change, and the Finally block clears it and ends
        ' the update even if a row write throws.
        PermissionTreeLoading = True
        If TreeListPermissions IsNot Nothing Then TreeListPermissions.BeginUpdate()
        Try
            ' V2 mode keeps its values elsewhere, so its own routine does the work; classic mode
            ' writes Allowed on every row, grouping rows included.
            If PermissionTreeV2Mode Then
                SetAllPermissionRowsV2(allowed)
            Else
                For Each dr As DataRow In PermissionTreeData.Rows
                    dr("Allowed") = allowed
                Next
            End If
            TreeListPermissions.RefreshDataSource()
        Finally
            If TreeListPermissions IsNot Nothing Then TreeListPermissions.EndUpdate()
            PermissionTreeLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Gives the legacy column name that SilaPermissionCatalog maps to a field name, used when the
    ''' security table still carries the old column.
    ''' </summary>
    Private Function PermissionFieldAlias(ByVal fieldName As String) As String
        Return SilaPermissionCatalog.LegacyColumnAlias(fieldName)
    End Function

    ''' <summary>
    ''' Looks for the exact name first and falls back to its legacy alias, returning an empty string
    ''' when neither is in the set. Whether case matters depends on the comparer of the set the
    ''' caller passes.
    ''' </summary>
    Private Function ResolveSecurityColumnName(ByVal fieldName As String, ByVal columns As HashSet(Of String)) As String
        If String.IsNullOrWhiteSpace(fieldName) OrElse columns Is Nothing Then Return String.Empty
        If columns.Contains(fieldName) Then Return fieldName
        ' An empty alias means there is no legacy name, so it is never looked up.
        Dim aliasName As String = PermissionFieldAlias(fieldName)
        If aliasName <> String.Empty AndAlso columns.Contains(aliasName) Then Return aliasName
        Return String.Empty
    End Function

    ''' <summary>
    ''' The same resolution against a DataRow's table. DataColumnCollection.Contains ignores case,
    ''' so "chedithARAKA" would resolve to a column named ChEditHaraka.
    ''' </summary>
    Private Function ResolveSecurityDataColumnName(ByVal dr As DataRow, ByVal fieldName As String) As String
        If dr Is Nothing OrElse dr.Table Is Nothing OrElse String.IsNullOrWhiteSpace(fieldName) Then Return String.Empty
        If dr.Table.Columns.Contains(fieldName) Then Return fieldName
        Dim aliasName As String = PermissionFieldAlias(fieldName)
        If aliasName <> String.Empty AndAlso dr.Table.Columns.Contains(aliasName) Then Return aliasName
        Return String.Empty
    End Function

    ''' <summary>
    ''' Reports whether at least one real permission is ticked. V2 mode has its own check.
    ''' </summary>
    Private Function AnyPermissionRowChecked() As Boolean
        If PermissionTreeData Is Nothing Then Return False
        If PermissionTreeV2Mode Then Return AnyPermissionV2Checked()

        For Each dr As DataRow In PermissionTreeData.Rows
            ' Rows with an empty FieldName are grouping rows and do not count, even if their
            ' Allowed cell is ticked.
            If dr("FieldName").ToString <> "" AndAlso PermissionValueToBool(dr("Allowed")) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Sets every descendant to the same value, depth first; the node itself is left for the caller
    ''' to set.
    ''' </summary>
    Private Sub CascadePermissionNode(ByVal node As TreeListNode, ByVal allowed As Boolean)
        If node Is Nothing Then Return
        For Each child As TreeListNode In node.Nodes
            child.SetValue(colPermissionAllowed, allowed)
            CascadePermissionNode(child, allowed)
        Next
    End Sub

    ''' <summary>
    ''' Walks upward from the node's parent to the root, ticking each ancestor so an allowed item is
    ''' never under a cleared parent. The null-conditional read makes a Nothing node a no-op.
    ''' </summary>
    Private Sub MarkPermissionNodeAncestorsAllowed(ByVal node As TreeListNode)
        Dim parent As TreeListNode = node?.ParentNode
        While parent IsNot Nothing
            parent.SetValue(colPermissionAllowed, True)
            parent = parent.ParentNode
        End While
    End Sub

    ''' <summary>
    ''' Applies a tick change to one node and keeps the tree consistent with it; V2 mode and classic
    ''' mode follow different rules.
    ''' </summary>
    Private Sub SetPermissionNodeAllowed(ByVal node As TreeListNode, ByVal allowed As Boolean)
        If node Is Nothing Then Return
        If PermissionTreeV2Mode Then
            PermissionTreeLoading = True
            TreeListPermissions.BeginUpdate()
            Try
                node.SetValue(colPermissionAllowed, allowed)
                Dim dr As DataRowView = TryCast(TreeListPermissions.GetDataRecordByNode(node), DataRowView)
                ' V2 also writes the value to the Access column of the bound row, because the V2
                ' data is read from there rather than from the cell alone.
                If dr IsNot Nothing Then dr.Row("Access") = allowed
                ' In V2 only ticking cascades down to a branch; clearing a parent leaves its
                ' children as they were. The counters are then refreshed to match.
                If allowed AndAlso node.Nodes.Count > 0 Then SetPermissionV2Branch(node, True)
                UpdatePermissionV2Counters()
            Finally
                TreeListPermissions.EndUpdate()
                PermissionTreeLoading = False
            End Try
            Exit Sub
        End If

        ' Classic mode: ticking a button also ticks its group and page; clearing a page clears
        ' every group and button under it but leaves its ancestors ticked.
        PermissionTreeLoading = True
        TreeListPermissions.BeginUpdate()
        Try
            node.SetValue(colPermissionAllowed, allowed)
            If allowed Then MarkPermissionNodeAncestorsAllowed(node)
            CascadePermissionNode(node, allowed)
        Finally
            TreeListPermissions.EndUpdate()
            PermissionTreeLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Flips the node's current value. A DBNull or empty cell reads as False, so the first toggle
    ''' always ticks it.
    ''' </summary>
    Private Sub TogglePermissionNode(ByVal node As TreeListNode)
        If node Is Nothing Then Return
        SetPermissionNodeAllowed(node, Not PermissionValueToBool(node.GetValue(colPermissionAllowed)))
    End Sub

    ''' <summary>
    ''' Decides whether a click landed on the check mark itself rather than elsewhere in the cell.
    ''' Only cell hits in the allowed column or a V2 boolean column qualify.
    ''' </summary>
    Private Function IsPermissionCheckBoxClick(ByVal hit As DevExpress.XtraTreeList.TreeListHitInfo, ByVal point As Point) As Boolean
        If hit Is Nothing OrElse hit.Node Is Nothing Then Return False
        If hit.Column IsNot colPermissionAllowed AndAlso Not IsPermissionV2BooleanColumn(hit.Column) Then Return False
        If hit.HitInfoType <> DevExpress.XtraTreeList.HitInfoType.Cell Then Return False

        Dim bounds As Rectangle = hit.Bounds
        If bounds.Width <= 0 OrElse bounds.Height <= 0 Then Return False
        ' The mark is a square 8 px smaller than the cell's shorter side, kept between 18 and 22
        ' px. For a 100x30 cell, min(30)-8 = 22, so the mark is 22; for a 100x20 cell, 20-8 = 12
        ' is raised to 18.
        Dim markSize As Integer = Math.Min(22, Math.Max(18, Math.Min(bounds.Width, bounds.Height) - 8))
        ' The square is centred with integer division: for a 100-wide cell and an 18 px mark, the
        ' left edge is bounds.Left + 41.
        Dim markBounds As New Rectangle(bounds.Left + ((bounds.Width - markSize) \ 2), bounds.Top + ((bounds.Height - markSize) \ 2), markSize, markSize)
        ' Two pixels of slack on each side, so an 18 px mark accepts clicks over 22 px.
        markBounds.Inflate(2, 2)
        Return markBounds.Contains(point)
    End Function

End Class
