' Supports the permission tree in its V2 mode: it links legacy permission fields to ribbon anchors
' and readable captions, decides which action cells of each tree row can be edited, and grants or
' clears every row in one pass. Rows of PermissionTreeData carry one column per action in
' PermissionV2Actions, each paired with an "<action>Key" column, plus "Allowed", "FieldName",
' "ResourceKey" and "ScopeMode". SetAllPermissionRowsV2 raises or lowers the
' PermissionV2GrantUnavailableCatalogKeys and PermissionV2FullScopeReviewPending flags.
' PermissionV2SelectAllSummary, FullGrantUnavailableScopeResources and
' FullGrantCurrentOrdinaryResources read those flags afterwards, so their results depend on the
' last select-all or clear-all.
Imports Newtonsoft.Json
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

Partial Public Class FrmSecurity
    Inherits XtraForm

    ''' <summary>
    ''' Maps a legacy field name to the name of the ribbon item it belongs under, so "ShowAllTree"
    ''' gives "BarTree". More than one group leads to "BarEsalQabd". Any name not listed gives an
    ''' empty string, which callers treat as having no anchor.
    ''' </summary>
    Private Function PermissionV2OperationAnchor(ByVal fieldName As String) As String
        Select Case fieldName
            Case "ChangeSarPay", "ShowSarPay", "CanFatoraPayDon", "AllowFatoraAjel", "AllowFatoraNaqdy", "ChRemoveFatoraItem", "AllowPrintFatora", "AllowPrintTalabya"
                Return "BarFatoraPay"
            Case "CanFatoraShraDon"
                Return "BarFatoraShra"
            Case "SkipMaxMelsavel", "UserSkipItemMelsavel", "ChangeStore", "SkipSerialNo"
                Return "BarItem"
            Case "BarItemJardValueCorrection"
                Return "BarItemJard"
            Case "RibbonPagePayroll"
                Return "BarPayrollRun"
            Case "ShowAllTree", "ShowHideTree", "AllowSkipTreeNature"
                Return "BarTree"
            Case "ShowHideTreeCost", "ChangeTreeCost"
                Return "BarTreeCost"
            Case "AllowChangeEsalKhazena"
                Return "BarEsalQabd"
            Case "AllowChangeCardKhazena"
                Return "BarQaidTaswyaCard"
            Case "AllowPrepareFinancialStatements", "AllowApproveFinancialStatements"
                Return "BarFinancialStatements"
            Case "AllowFiscalYearRollover", "AllowSameDatabaseClose", "AllowReopenFiscalYear", "AllowPostPriorYearAdjustment"
                Return "BarQaidMaly"
            Case "SkipFatoraGarmetra", "BarAllowConfirmGarmetraAmal"
                Return "BarGarmetraAmal"
            Case "AllowCheckIn", "AllowCheckOut"
                Return "BarFatoraHajez"
            Case "ChEditSick", "ChDeleteSick"
                Return "BarHospitalSick"
            Case "ChEditAlamalyat", "ChEditFat", "ChDeleteFat", "ChPrintComEsal", "ChArchiveAddendum"
                Return "BarHospitalKhedma"
            Case "ChArchiveComment", "ChArchiveGeneralManage", "ChArchiveEdit", "ChArchiveModerate"
                Return "BarArchiveCenter"
            Case "BarShiftUnlock"
                Return "BarShiftClose"
            Case "BarFixedAssetMovementDelete"
                Return "BarFixedAssetMovement"
            Case "ChStoreSettings", "ChStorePublish", "ChStorePrices", "ChStoreImages", "ChStoreOrders"
                Return "BarSetting"
            Case "BarEsalHaraka", "RibbonPageGroup_EsalReports"
                Return "BarEsalQabd"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' "Module" is an alias for "Access". Any other name is matched against PermissionV2Actions
    ''' without regard to case, and the spelling stored in that list is returned. An unknown name
    ''' returns Nothing, not an empty string.
    ''' </summary>
    Private Function NormalizePermissionV2Action(ByVal actionName As String) As String
        If String.Equals(actionName, "Module", StringComparison.OrdinalIgnoreCase) Then Return "Access"
        Return PermissionV2Actions.FirstOrDefault(Function(action) String.Equals(action, actionName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' A missing or empty LegacyFields array gives an empty string. An array holding only blank
    ''' entries makes FirstOrDefault return Nothing instead.
    ''' </summary>
    Private Function FirstLegacyField(ByVal definition As VelratoPermissionDefinition) As String
        If definition Is Nothing OrElse definition.LegacyFields Is Nothing OrElse definition.LegacyFields.Length = 0 Then Return String.Empty
        Return definition.LegacyFields.FirstOrDefault(Function(item) Not String.IsNullOrWhiteSpace(item))
    End Function

    ''' <summary>
    ''' Records each non-blank legacy field in both PermissionFieldNames and
    ''' KnownPermissionFieldNames, so the two collections get the same entries from each definition.
    ''' </summary>
    Private Sub RememberPermissionV2LegacyFields(ByVal definition As VelratoPermissionDefinition)
        If definition Is Nothing OrElse definition.LegacyFields Is Nothing Then Return
        For Each fieldName In definition.LegacyFields
            If String.IsNullOrWhiteSpace(fieldName) Then Continue For
            PermissionFieldNames.Add(fieldName)
            KnownPermissionFieldNames.Add(fieldName)
        Next
    End Sub

    ''' <summary>
    ''' Chooses a caption in this order: the ribbon caption, or else the own caption, of the
    ''' resource's Access definition; then a fixed caption for a few resource keys; then the caption
    ''' of the first definition. The last step indexes definitions(0), so the list must not be empty
    ''' when there is no usable Access definition. A Nothing caption compares equal to String.Empty
    ''' in VB, so it falls through the first check too.
    ''' </summary>
    Private Function PermissionV2ResourceCaption(ByVal resourceKey As String, ByVal definitions As List(Of VelratoPermissionDefinition)) As String
        Dim accessDefinition = definitions.FirstOrDefault(Function(item) String.Equals(item.ActionName, "Access", StringComparison.OrdinalIgnoreCase))
        If accessDefinition IsNot Nothing AndAlso accessDefinition.Caption <> String.Empty Then
            Dim fieldName = FirstLegacyField(accessDefinition)
            Dim ribbonCaption = PermissionV2RibbonCaption(fieldName, accessDefinition.Caption)
            If String.Equals(resourceKey, "receipts.reports", StringComparison.OrdinalIgnoreCase) Then
                ' Only "receipts.reports" gets a suffix added after the ribbon caption.
                Return $"{ribbonCaption} (مشترك مع الدفع والتسويات)"
            Else
                Return ribbonCaption
            End If
        End If

        Dim resourceCaptions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"archive.file", "ملفات الأرشيف"},
            {"archive.general", "الأرشيف العام"},
            {"hospital.invoice", "فاتورة المستشفى"}
        }
        If resourceCaptions.ContainsKey(resourceKey) Then Return resourceCaptions(resourceKey)
        Return definitions(0).Caption
    End Function

    ''' <summary>
    ''' Reads the live caption of the ribbon item whose Name equals the legacy field, taken from the
    ''' first open FrmMain. The fallback is used when the field is blank, the main form or its
    ''' ribbon manager is missing, no item matches, or the item caption is blank.
    ''' </summary>
    Private Function PermissionV2RibbonCaption(ByVal fieldName As String, ByVal fallbackCaption As String) As String
        If String.IsNullOrWhiteSpace(fieldName) Then Return fallbackCaption
        Dim frm = Application.OpenForms.OfType(Of FrmMain).FirstOrDefault()
        If frm Is Nothing OrElse frm.RibbonControl1 Is Nothing OrElse frm.RibbonControl1.Manager Is Nothing Then Return fallbackCaption
        Dim item = frm.RibbonControl1.Manager.Items.Cast(Of BarItem).FirstOrDefault(Function(bar) bar.Name = fieldName)
        If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Caption) Then Return fallbackCaption
        Return item.Caption.Trim
    End Function

    ''' <summary>
    ''' The key column for an action is the action name followed by "Key", for example "ViewKey". A
    ''' missing column gives an empty string, and a DBNull value also becomes an empty string
    ''' through Convert.ToString.
    ''' </summary>
    Private Function PermissionV2Key(ByVal row As DataRow, ByVal actionName As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains($"{actionName}Key") Then Return String.Empty
        Return Convert.ToString(row($"{actionName}Key")).Trim
    End Function

    ''' <summary>
    ''' Finds the action by checking column references one by one against the dictionary values, so
    ''' it only matches the exact column instances stored in PermissionV2BooleanColumns.
    ''' </summary>
    Private Function PermissionV2ActionForColumn(ByVal column As TreeListColumn) As String
        If column Is Nothing Then Return String.Empty
        For Each item In PermissionV2BooleanColumns
            If item.Value Is column Then Return item.Key
        Next
        Return String.Empty
    End Function

    Private Function IsPermissionV2BooleanColumn(ByVal column As TreeListColumn) As Boolean
        ' Always false outside V2 mode, even for a column that is registered.
        Return PermissionTreeV2Mode AndAlso PermissionV2ActionForColumn(column) <> String.Empty
    End Function

    ''' <summary>
    ''' Decides whether a tree cell holds a meaningful checkbox. Access is editable on any node that
    ''' has children and on any row carrying a legacy FieldName, even when it has no AccessKey.
    ''' Every other action needs its own non-empty key column.
    ''' </summary>
    Private Function PermissionV2CellSupported(ByVal node As TreeListNode, ByVal column As TreeListColumn) As Boolean
        If node Is Nothing OrElse column Is Nothing Then Return False
        Dim actionName = PermissionV2ActionForColumn(column)
        If actionName = String.Empty Then Return False
        Dim row = TryCast(node.TreeList.GetDataRecordByNode(node), DataRowView)
        If row Is Nothing Then Return False
        If actionName = "Access" AndAlso node.Nodes.Count > 0 Then Return True
        If actionName = "Access" AndAlso Convert.ToString(row.Row("FieldName")) <> String.Empty Then Return True
        Return PermissionV2Key(row.Row, actionName) <> String.Empty
    End Function

    ''' <summary>
    ''' Lists catalog permission keys that no tree row manages, with duplicates removed without
    ''' regard to case. Whether a key counts as managed depends on how the set returned by
    ''' CollectManagedPermissionV2Keys compares keys.
    ''' </summary>
    Private Function PermissionV2UnavailableCatalogKeys() As List(Of String)
        Dim managedKeys = CollectManagedPermissionV2Keys()
        Return SilaPermissionCatalog.All.
            Select(Function(item) item.PermissionKey).
            Where(Function(key) Not managedKeys.Contains(key)).
            Distinct(StringComparer.OrdinalIgnoreCase).
            ToList()
    End Function

    ''' <summary>
    ''' Returns extra status text only after a grant-all in V2 mode with tree data loaded. For
    ''' example, 4 unmanaged catalog keys produce the fixed message with 4 inserted; a count of 0
    ''' produces no text.
    ''' </summary>
    Private Function PermissionV2SelectAllSummary() As String
        If Not PermissionTreeV2Mode OrElse Not PermissionV2GrantUnavailableCatalogKeys OrElse PermissionTreeData Is Nothing Then Return String.Empty
        Dim unavailableCount = PermissionV2UnavailableCatalogKeys().Count
        If unavailableCount = 0 Then Return String.Empty
        Return $"    |    ومعها {unavailableCount} صلاحية غير متاحة الآن بسبب الترخيص أو نوع النشاط"
    End Function

    ''' <summary>
    ''' Rows whose ScopeMode is DBNull, or whose ResourceKey is blank, are left alone. Otherwise
    ''' ScopeMode becomes 3 only when the resource has a "View" definition, matched with a
    ''' case-sensitive comparison here.
    ''' </summary>
    Private Sub GrantFullDocumentScope(ByVal row As DataRow)
        If row Is Nothing OrElse IsDBNull(row("ScopeMode")) Then Return
        Dim resourceKey = Convert.ToString(row("ResourceKey")).Trim()
        If resourceKey = String.Empty Then Return
        Dim definitions = SilaPermissionCatalog.ResourceDefinitions(resourceKey)
        If definitions.Any(Function(definition) definition.ActionName = "View") Then
            row("ScopeMode") = 3
        End If
    End Sub

    ''' <summary>
    ''' Collects the resources behind unmanaged "View" keys, leaving out blank resource keys and
    ''' legacy bridge resources. The set is empty unless the last bulk action was a grant-all.
    ''' </summary>
    Private Function FullGrantUnavailableScopeResources() As HashSet(Of String)
        Dim resources As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If Not PermissionV2GrantUnavailableCatalogKeys Then Return resources
        For Each key In PermissionV2UnavailableCatalogKeys()
            Dim definition = SilaPermissionCatalog.Find(key)
            If definition IsNot Nothing AndAlso definition.ActionName = "View" AndAlso
               Not String.IsNullOrWhiteSpace(definition.ResourceKey) AndAlso Not IsLegacyBridgeResource(definition.ResourceKey) Then
                resources.Add(definition.ResourceKey)
            End If
        Next
        Return resources
    End Function

    ''' <summary>
    ''' While the full-scope review flag is set, gathers every catalog resource that is not a
    ''' key-only role definition; otherwise returns an empty set.
    ''' </summary>
    Private Function FullGrantCurrentOrdinaryResources() As HashSet(Of String)
        Dim resources As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If Not PermissionV2FullScopeReviewPending Then Return resources
        For Each definition In SilaPermissionCatalog.All
            If Not SilaPermissionCatalog.IsKeyOnlyRoleDefinition(definition) AndAlso Not String.IsNullOrWhiteSpace(definition.ResourceKey) Then
                resources.Add(definition.ResourceKey)
            End If
        Next
        Return resources
    End Function

    ''' <summary>
    ''' Captures the native full-grant command first when granting and clears it to Nothing when
    ''' revoking, then sets both flags before the rows change. Each keyed action column takes the
    ''' new value. Allowed follows AccessKey, or FieldName for legacy rows, and is otherwise forced
    ''' to False. ScopeMode is widened only on grant and left unchanged on clear. Counters are
    ''' updated last so they count the final values.
    ''' </summary>
    Private Sub SetAllPermissionRowsV2(ByVal allowed As Boolean)
        PermissionV2FullGrantCommand = If(allowed, SilaPermissionPriorPolicyStore.CaptureNativeFullGrantCommand(PermissionNativeRoleStamp, PermissionV2ProfileVersions), Nothing)
        PermissionV2GrantUnavailableCatalogKeys = allowed
        PermissionV2FullScopeReviewPending = allowed
        For Each row As DataRow In PermissionTreeData.Rows
            For Each actionName In PermissionV2Actions
                If PermissionV2Key(row, actionName) <> String.Empty Then row(actionName) = allowed
            Next
            row("Allowed") = If(PermissionV2Key(row, "Access") <> String.Empty, allowed, False)
            If PermissionV2Key(row, "Access") = String.Empty AndAlso Convert.ToString(row("FieldName")) <> String.Empty Then
                row("Allowed") = allowed
            End If
            If allowed Then GrantFullDocumentScope(row)
        Next
        UpdatePermissionV2Counters()
    End Sub

    ''' <summary>
    ''' True when any legacy row is Allowed, or when any action that has a key is set on any row.
    ''' Action columns without keys are ignored even if they hold True.
    ''' </summary>
    Private Function AnyPermissionV2Checked() As Boolean
        Return PermissionTreeData.Rows.Cast(Of DataRow)().Any(Function(row) (Convert.ToString(row("FieldName")) <> String.Empty AndAlso PermissionValueToBool(row("Allowed"))) OrElse PermissionV2Actions.Any(Function(actionName) PermissionV2Key(row, actionName) <> String.Empty AndAlso PermissionV2Value(row, actionName)))
    End Function
End Class
