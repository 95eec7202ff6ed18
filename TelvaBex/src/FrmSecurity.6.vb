' The form lets a user edit one security group: they toggle permissions in a tree list, the
' group's settings row is loaded into the editor, and SaveSecurityGroup writes the group back
' inside one serializable SQL transaction and then updates the screen. PermissionTreeLoading is
' set whenever code changes the tree itself, so the cell-change and accordion handlers ignore
' those changes. PermissionTreeMouseToggling is set on MouseDown and cleared on MouseUp, and while
' it is set, clicks toggle checkboxes directly instead of opening editors. LoadSecurityGroup and
' SaveSecurityGroup set PermissionV2LoadFailed, PermissionV2PublicationPending and
' PermissionV2UnknownGroupNo, and these block the next save until the group is reopened.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
#End Region

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Changes made while PermissionTreeLoading is set are ignored. In V2 mode only boolean
    ''' permission columns are forwarded. In legacy mode only colPermissionAllowed triggers the
    ''' ancestor and descendant cascade.
    ''' </summary>
    Private Sub TreeListPermissions_CellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs) Handles TreeListPermissions.CellValueChanged
        If Not PermissionTreeLoading AndAlso e IsNot Nothing AndAlso e.Node IsNot Nothing Then
            If PermissionTreeV2Mode Then
                If IsPermissionV2BooleanColumn(e.Column) Then
                    HandlePermissionV2CellValueChanged(e.Node, e.Column, e.Value)
                End If
            ElseIf e.Column Is colPermissionAllowed Then
                ' The cascade writes other nodes' values and would raise this event again for each
                ' of them. The flag makes those nested calls no-ops, and Finally clears it even if
                ' the cascade throws.
                PermissionTreeLoading = True
                Try
                    ' Granting a node also marks its ancestors allowed, so a granted child never
                    ' sits under a denied parent. Revoking leaves ancestors untouched and only
                    ' cascades down.
                    If PermissionValueToBool(e.Value) Then
                        MarkPermissionNodeAncestorsAllowed(e.Node)
                    End If
                    CascadePermissionNode(e.Node, PermissionValueToBool(e.Value))
                Finally
                    PermissionTreeLoading = False
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Left clicks on a checkbox column toggle the value here instead of through the in-place
    ''' editor. Every path that reaches a checkbox column sets PermissionTreeMouseToggling, so
    ''' ShowingEditor cancels the editor for the rest of this click.
    ''' </summary>
    Private Sub TreeListPermissions_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeListPermissions.MouseDown
        If e.Button = MouseButtons.Left AndAlso Not PermissionTreeLoading Then
            Dim HitInfo As TreeListHitInfo = TreeListPermissions.CalcHitInfo(e.Location)
            If HitInfo IsNot Nothing AndAlso HitInfo.Node IsNot Nothing Then
                If HitInfo.Column Is colPermissionAllowed OrElse IsPermissionV2BooleanColumn(HitInfo.Column) Then
                    ' A click inside the cell but outside the checkbox glyph still sets the flag.
                    ' It therefore neither toggles the value nor opens an editor.
                    If Not IsPermissionCheckBoxClick(HitInfo, e.Location) Then
                        PermissionTreeMouseToggling = True
                        Return
                    End If
                    ' Focus moves to the clicked cell before validation, so the group-name check
                    ' and the toggle work on the cell the user clicked.
                    TreeListPermissions.FocusedNode = HitInfo.Node
                    TreeListPermissions.FocusedColumn = HitInfo.Column
                    ' When the group-name check fails, no toggle happens, but the flag is still
                    ' set so the editor stays closed.
                    If Not EnsureGroupNameForPermissionSelection() Then
                        PermissionTreeMouseToggling = True
                        Return
                    End If
                    PermissionTreeMouseToggling = True
                    If PermissionTreeV2Mode Then
                        TogglePermissionV2Cell(HitInfo.Node, HitInfo.Column)
                        Return
                    End If
                    TogglePermissionNode(HitInfo.Node)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any button release ends the suppression window that MouseDown started, so later keyboard or
    ''' programmatic editing is not blocked.
    ''' </summary>
    Private Sub TreeListPermissions_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeListPermissions.MouseUp
        PermissionTreeMouseToggling = False
    End Sub

    ''' <summary>
    ''' Decides whether the in-place editor may open. In V2 mode the scope column is cancelled for
    ''' unsupported nodes or a failed group-name check, and it returns before the mouse-toggle
    ''' check, so a click can open the scope editor. Unsupported V2 boolean cells are cancelled, and
    ''' other V2 columns open freely. In legacy mode only colPermissionAllowed is guarded.
    ''' </summary>
    Private Sub TreeListPermissions_ShowingEditor(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TreeListPermissions.ShowingEditor
        If PermissionTreeV2Mode Then
            If TreeListPermissions.FocusedColumn Is PermissionV2ScopeColumn Then
                If Not PermissionV2ScopeSupported(TreeListPermissions.FocusedNode) Then
                    e.Cancel = True
                End If
                If Not e.Cancel AndAlso Not EnsureGroupNameForPermissionSelection() Then
                    e.Cancel = True
                End If
                Return
            End If
            If Not IsPermissionV2BooleanColumn(TreeListPermissions.FocusedColumn) Then Return
            If Not PermissionV2CellSupported(TreeListPermissions.FocusedNode, TreeListPermissions.FocusedColumn) Then
                e.Cancel = True
                Return
            End If
        ElseIf TreeListPermissions.FocusedColumn IsNot colPermissionAllowed Then
            Return
        End If
        ' MouseDown has already flipped the value for this click. Opening the editor now would
        ' apply the same click a second time.
        If PermissionTreeMouseToggling Then
            e.Cancel = True
            Return
        End If
        If Not EnsureGroupNameForPermissionSelection() Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Space toggles the focused cell the same way a checkbox click does. Setting e.Handled keeps
    ''' the tree list from applying its own Space handling on top. Every other case falls back to
    ''' TogglePermissionNode, including V2 mode with a non-boolean column focused.
    ''' </summary>
    Private Sub TreeListPermissions_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TreeListPermissions.KeyDown
        If e.KeyCode = Keys.Space AndAlso TreeListPermissions.FocusedNode IsNot Nothing Then
            If Not EnsureGroupNameForPermissionSelection() Then
                e.Handled = True
                Return
            End If
            If PermissionTreeV2Mode AndAlso IsPermissionV2BooleanColumn(TreeListPermissions.FocusedColumn) Then
                TogglePermissionV2Cell(TreeListPermissions.FocusedNode, TreeListPermissions.FocusedColumn)
            Else
                TogglePermissionNode(TreeListPermissions.FocusedNode)
            End If
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Expanding a node works as an accordion: every branch that is not on the expanded node's
    ''' ancestor path is collapsed. The two flags skip this during loads and prevent nested runs
    ''' while the collapse is in progress.
    ''' </summary>
    Private Sub TreeListPermissions_BeforeExpand(ByVal sender As Object, ByVal e As BeforeExpandEventArgs) Handles TreeListPermissions.BeforeExpand
        If Not PermissionTreeLoading AndAlso Not PermissionTreeAccordionChanging AndAlso e IsNot Nothing AndAlso e.Node IsNot Nothing Then
            PermissionTreeAccordionChanging = True
            Try
                CollapsePermissionNodesExceptPath(e.Node)
            Finally
                PermissionTreeAccordionChanging = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Each root is visited, so branches under other roots are collapsed too.
    ''' </summary>
    Private Sub CollapsePermissionNodesExceptPath(ByVal expandedNode As TreeListNode)
        If expandedNode IsNot Nothing AndAlso TreeListPermissions IsNot Nothing Then
            For Each RootNode As TreeListNode In TreeListPermissions.Nodes
                CollapsePermissionNodeExceptPath(RootNode, expandedNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A node on the path (the expanded node or one of its ancestors) is kept, and its children are
    ''' visited. Any other node is collapsed together with its whole subtree, and the walk does not
    ''' descend into it. Example: expanding B under root A keeps A, collapses B's sibling C, then
    ''' visits B's children; none of them is on the path, so each is collapsed.
    ''' </summary>
    Private Sub CollapsePermissionNodeExceptPath(ByVal node As TreeListNode, ByVal expandedNode As TreeListNode)
        If node IsNot Nothing Then
            If Not PermissionNodeIsInPath(node, expandedNode) Then
                node.CollapseAll()
                node.Expanded = False
                Return
            End If
            For Each ChildNode As TreeListNode In node.Nodes
                CollapsePermissionNodeExceptPath(ChildNode, expandedNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Walks the parent chain up from expandedNode. Returns True when node is expandedNode itself
    ''' or one of its ancestors, and False when the chain ends at Nothing.
    ''' </summary>
    Private Function PermissionNodeIsInPath(ByVal node As TreeListNode, ByVal expandedNode As TreeListNode) As Boolean
        Dim CurrentNode As TreeListNode = expandedNode
        Do While CurrentNode IsNot Nothing
            If CurrentNode Is node Then Return True
            CurrentNode = CurrentNode.ParentNode
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Collapsing a node also collapses its descendants, so expanding it again shows only one
    ''' level.
    ''' </summary>
    Private Sub TreeListPermissions_AfterCollapse(ByVal sender As Object, ByVal e As NodeEventArgs) Handles TreeListPermissions.AfterCollapse
        If e IsNot Nothing AndAlso e.Node IsNot Nothing Then
            e.Node.CollapseAll()
        End If
    End Sub

    ''' <summary>
    ''' Font depends on position. Roots are 11 pt bold, nodes with children are 10 pt bold, and
    ''' leaves are 9 pt regular. A root without children is still 11 pt bold, because level 0 forces
    ''' bold.
    ''' </summary>
    Private Sub TreeListPermissions_NodeCellStyle(ByVal sender As Object, ByVal e As GetCustomNodeCellStyleEventArgs) Handles TreeListPermissions.NodeCellStyle
        If e IsNot Nothing AndAlso e.Node IsNot Nothing Then
            Dim NodeFontSize As Single = If(e.Node.Level = 0, 11.0F, If(e.Node.Nodes.Count > 0, 10.0F, 9.0F))
            Dim NodeFontStyle As FontStyle
            If e.Node.Nodes.Count <= 0 AndAlso e.Node.Level <> 0 Then
                NodeFontStyle = FontStyle.Regular
            Else
                NodeFontStyle = FontStyle.Bold
            End If
            ' When the cell appearance has no font, the tree's own font is used. A new Font object
            ' is created every time a cell is styled.
            Dim BaseFont As Font = If(e.Appearance.Font, TreeListPermissions.Font)
            e.Appearance.Font = New Font(BaseFont.FontFamily, NodeFontSize, NodeFontStyle)
            e.Appearance.Options.UseFont = True
        End If
    End Sub

    ''' <summary>
    ''' A group number of 0 means no group, and nothing is loaded. When no row is found, the method
    ''' also exits and leaves the current field values as they are.
    ''' </summary>
    Private Sub LoadSecurityGroup(ByVal groupNoValue As Decimal)
        If groupNoValue = 0 Then Exit Sub

        Dim dt As DataTable = Obj.GetDataTable("SELECT * FROM TblSecurity WHERE GroupNo=" & groupNoValue)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Exit Sub

        ' All fields are filled inside the SaveStatus.BeginLoading scope. ReportLoaded runs only
        ' after that scope is disposed, and it is skipped if any step throws.
        Using SaveStatus.BeginLoading()
            Dim dr As DataRow = dt.Rows(0)
            ' In legacy mode the role profile is read here to record the load state and the native
            ' role stamp. V2 mode loads its role through LoadPermissionTreeFromDataRow instead.
            If Not PermissionTreeV2Mode Then
                Dim result = SilaPermissionV2Repository.LoadRoleProfile(Convert.ToInt64(groupNoValue))
                ' A failed load makes SaveSecurityGroup refuse to save. A successful load clears
                ' the pending and unknown markers left by an earlier save and records this group
                ' as the committed one.
                PermissionV2LoadFailed = result.State = SilaRoleResourceProfileState.LoadFailed
                PermissionNativeRoleStamp = result.NativeStamp
                If Not PermissionV2LoadFailed Then
                    PermissionV2PublicationPending = False
                    PermissionV2UnknownGroupNo = 0
                    PermissionV2CommittedGroupNo = Convert.ToInt64(groupNoValue)
                End If
            End If
            GroupNo.Text = GetDataText(dr, "GroupNo", groupNoValue.ToString)
            GroupName.Text = GetDataText(dr, "GroupName", "")
            CurrAlkhasmNisba.Text = GetDataText(dr, "CurrAlkhasmNisba", "0 %")
            ' The temporary percentage starts as a copy of the current one read from the row.
            TempAlkhasmNisba.Text = CurrAlkhasmNisba.Text
            ' Missing or DBNull values become 0. SetComboIndex then clamps any out-of-range stored
            ' value to the first item.
            SetComboIndex(UserSarType, CDec(Obj.ToDec(GetDataValue(dr, "UserSarType", 0), Nothing)))
            SetComboIndex(AlkhasmType, CDec(Obj.ToDec(GetDataValue(dr, "AlkhasmType", 0), Nothing)))
            AlkhasmNisba.Text = GetDataText(dr, "AlkhasmNisba", "0 %")

            ' This must run after GroupNo.Text is set, because the V2 branch of
            ' LoadPermissionTreeFromDataRow reads the group number from that text box.
            LoadPermissionTreeFromDataRow(dr)
            LoadWorkbenchPins(Convert.ToInt64(groupNoValue))
            LoadWorkbenchHomeSections(Convert.ToInt64(groupNoValue))
            ResetPermissionTemplateSelection()
            FillGridSheet()
            ' Workbench changes are accepted last, so every value filled above counts as the
            ' unchanged baseline.
            AcceptPermissionWorkbenchChanges()
        End Using
        SaveStatus.ReportLoaded()

    End Sub

    ''' <summary>
    ''' In legacy mode each row of PermissionTreeData takes its Allowed value from the matching
    ''' column of the security row. In V2 mode loading is handed to LoadPermissionV2Role.
    ''' </summary>
    Private Sub LoadPermissionTreeFromDataRow(ByVal dr As DataRow)
        If PermissionTreeData Is Nothing OrElse dr Is Nothing Then Exit Sub

        If PermissionTreeV2Mode Then
            LoadPermissionV2Role(CLng(Obj.ToDec(GroupNo.Text, Nothing)), dr)
            Exit Sub
        End If

        PermissionTreeLoading = True
        Try
            For Each LoopRow As DataRow In PermissionTreeData.Rows
                Dim LoopFieldName As String = LoopRow("FieldName").ToString
                ' Rows with an empty FieldName, and rows whose field has no resolvable column in
                ' the security row, default to allowed. Only rows with a resolved column take the
                ' stored value.
                If LoopFieldName = String.Empty Then
                    LoopRow("Allowed") = True
                ElseIf ResolveSecurityDataColumnName(dr, LoopFieldName) <> String.Empty Then
                    LoopRow("Allowed") = PermissionValueToBool(dr(ResolveSecurityDataColumnName(dr, LoopFieldName)))
                Else
                    LoopRow("Allowed") = True
                End If
            Next
            ' The bound table was changed directly, so the tree list is refreshed and then
            ' collapsed. The loading flag keeps the cell-change and expand handlers from reacting
            ' meanwhile.
            TreeListPermissions.RefreshDataSource()
            CollapsePermissionTree()
        Finally
            PermissionTreeLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns defaultValue when the row is Nothing, the column does not exist, or the stored value
    ''' is DBNull.
    ''' </summary>
    Private Function GetDataValue(ByVal dr As DataRow, ByVal columnName As String, ByVal defaultValue As Object) As Object
        If dr Is Nothing OrElse Not dr.Table.Columns.Contains(columnName) OrElse IsDBNull(dr(columnName)) Then
            Return defaultValue
        End If
        Return dr(columnName)
    End Function

    ''' <summary>
    ''' Gives the text form of a column value. Example: if the AlkhasmNisba column is absent,
    ''' GetDataValue returns "0 %" and that text is returned unchanged.
    ''' </summary>
    Private Function GetDataText(ByVal dr As DataRow, ByVal columnName As String, ByVal defaultValue As String) As String
        Dim value = GetDataValue(dr, columnName, defaultValue)
        If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
        Return value.ToString
    End Function

    ''' <summary>
    ''' An empty combo is left untouched. Convert.ToInt32 rounds a Decimal to the nearest even
    ''' integer, so 1.5 becomes 2. An out-of-range index falls back to 0; for example, 7 with three
    ''' items selects item 0.
    ''' </summary>
    Private Sub SetComboIndex(ByVal combo As ComboBoxEdit, ByVal value As Decimal)
        If combo Is Nothing OrElse combo.Properties.Items.Count = 0 Then Exit Sub

        Dim ComboIndex As Integer = Convert.ToInt32(value)
        If ComboIndex < 0 OrElse ComboIndex >= combo.Properties.Items.Count Then
            ComboIndex = 0
        End If
        combo.SelectedIndex = ComboIndex
    End Sub

    ''' <summary>
    ''' Used when no stored row applies: all three percentage fields show 0 % and both combos select
    ''' their first item.
    ''' </summary>
    Private Sub SetDefaultSecuritySettings()
        CurrAlkhasmNisba.Text = "0 %"
        TempAlkhasmNisba.Text = "0 %"
        AlkhasmNisba.Text = "0 %"
        SetComboIndex(UserSarType, 0)
        SetComboIndex(AlkhasmType, 0)
    End Sub

    ''' <summary>
    ''' Returns an empty string on success and otherwise a message for the user. committedInSql,
    ''' commitSucceeded and rollbackAttempted track how far the transaction got, so the outer Catch
    ''' can tell a failed save from a committed one or one with an unknown outcome.
    ''' </summary>
    Private Function SaveSecurityGroup(ByVal isUpdate As Boolean) As String
        SaveSecurityGroupPriorCode = ""
        DocumentSecrecyNotice = String.Empty
        SaveSecurityGroupAdaptationNote = ""
        Dim savedGroupNo As Long = 0
        Dim committedInSql As Boolean = False
        Dim commitSucceeded As Boolean = False
        Dim rollbackAttempted As Boolean = False
        Try
            ' A group whose permissions failed to load is never saved, so stored decisions are not
            ' replaced with the partial screen state.
            If PermissionV2LoadFailed Then Return "تعذر تحميل صلاحيات هذه المجموعة من قاعدة البيانات؛ أعد فتح المجموعة قبل الحفظ حتى لا تُستبدل قرارات موجودة بوضع الشاشة الحالي."
            ' While an earlier save still waits for its screen update, new saves are refused. A
            ' known unknown-outcome group number gets the more specific message.
            If PermissionV2PublicationPending Then
                If PermissionV2UnknownGroupNo > 0 Then Return "تعذر تحديد نتيجة الحفظ السابقة للمجموعة رقم " & PermissionV2UnknownGroupNo.ToString(CultureInfo.InvariantCulture) & ". أعد فتحها وقراءة حالتها قبل أي حفظ جديد."
                Return "التُزم الحفظ السابق في قاعدة البيانات لكن تعذر تحديث الشاشة؛ أعد فتح المجموعة قبل أي حفظ آخر حتى لا تتكرر التغييرات عمياء."
            End If
            ' A create (isUpdate False) is refused while the editor still holds a loaded or
            ' committed group. This check uses the role stamp, a non-zero GroupNo text and the
            ' committed group number.
            If Not isUpdate AndAlso (PermissionNativeRoleStamp IsNot Nothing OrElse Obj.ToDec(GroupNo.Text, Nothing) <> 0 OrElse PermissionV2CommittedGroupNo <> 0) Then
                Return "المجموعة المفتوحة حُذفت أو تغيرت؛ أعد اختيارها. لإنشاء مجموعة مستقلة اضغط جديد أولاً، ولا تحفظ محررًا قديمًا كأنه إنشاء جديد."
            End If

            ' The schema is checked for the edited group number on update, or for -1 on create.
            Dim SchemaError As String = SilaPermissionV2SchemaService.EnsureSchema(Nothing, If(isUpdate, CLng(Obj.ToDec(GroupNo.Text, Nothing)), -1L))
            If SchemaError <> String.Empty Then Return SchemaError
            Dim Columns As HashSet(Of String) = LoadSecurityColumns()
            DocumentSecrecyNotice = If(PermissionTreeV2Mode, GuardDocumentSecrecyClearances(isUpdate), String.Empty)
            Dim Values As Dictionary(Of String, Object) = CollectSecurityValues(isUpdate, Columns)
            Dim ReviewedResources As HashSet(Of String) = If(PermissionTreeV2Mode, CollectReviewedPermissionV2Resources(), Nothing)
            If PermissionTreeV2Mode AndAlso NormalizeReviewedPermissionV2Resources(ReviewedResources) > 0 Then SaveSecurityGroupAdaptationNote = "بقيت الصلاحيات غير المتاحة كما هي."
            Dim KeyOnlyChanges As Dictionary(Of String, Boolean) = If(PermissionTreeV2Mode, CollectPermissionV2KeyOnlyChanges(CollectPermissionV2Grants(), CollectManagedPermissionV2Keys(), ReviewedResources), Nothing)
            Dim SavedProfileVersions As Dictionary(Of String, Integer) = Nothing
            Dim SavedKeyOnlyStates As Dictionary(Of String, SilaPermissionRoleKeyEditState) = Nothing
            Dim CommittedEditStamp As SilaPermissionRoleEditStamp = PermissionNativeRoleStamp
            Dim Published As Boolean
            ' A dedicated connection is opened from Obj.SQLconn's connection string. The immediate
            ' intent write is prepared on it before the transaction starts and bound inside it.
            Using Connection As New SqlConnection(Obj.SQLconn.ConnectionString)
                Connection.Open()
                Dim ImmediateIntentWrite As SilaPermissionCurrentIntentWriteContext = Nothing
                If PermissionTreeV2Mode AndAlso isUpdate Then ImmediateIntentWrite = SilaPermissionPriorPolicyStore.PrepareRoleCurrentIntentWrite(Connection, CommittedEditStamp, PermissionV2ProfileVersions, PermissionV2FullGrantCommand, PermissionV2FullScopeReviewPending, ReviewedResources)
                ' Serializable isolation plus the company lock make every read and write below one
                ' consistent unit.
                Using Transaction As SqlTransaction = Connection.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        SilaPermissionPriorPolicyStore.LockCompanyForWrite(Connection, Transaction)
                        SilaPermissionPriorPolicyStore.BindRoleCurrentIntentWrite(Connection, Transaction, ImmediateIntentWrite)
                        If isUpdate Then
                            ' The edit stamp is asserted before any write, so a change committed
                            ' by another session since loading aborts the save and rolls it back.
                            SilaPermissionPriorPolicyStore.AssertRoleEditStamp(Connection, Transaction, CLng(Obj.ToDec(GroupNo.Text, Nothing)), CommittedEditStamp)
                            PrepareGroupSheetSave(Connection, Transaction, CLng(Obj.ToDec(GroupNo.Text, Nothing)))
                            If PermissionTreeV2Mode Then SilaPermissionV2Repository.CaptureLegacyCompatibility(Connection, Transaction, CLng(Obj.ToDec(GroupNo.Text, Nothing)), CollectManagedPermissionV2Resources(), ReviewedResources, CommittedEditStamp)
                            ExecuteSecurityUpdate(Connection, Transaction, Values)
                            savedGroupNo = CLng(Obj.ToDec(GroupNo.Text, Nothing))
                        Else
                            PrepareGroupSheetSave(Connection, Transaction, 0L)
                            ' A non-positive new group number throws, which rolls back the sheet
                            ' preparation already done.
                            Dim NewGroupNo As Long = ExecuteSecurityInsert(Connection, Transaction, Values)
                            If NewGroupNo <= 0 Then Throw New InvalidOperationException("تعذر إنشاء رقم المجموعة.")
                            savedGroupNo = NewGroupNo
                            ' For a new group in V2 mode the initial intent comes from the
                            ' screen's grants. In legacy mode it is read back from the
                            ' just-inserted row.
                            Dim NewRoleIntent As HashSet(Of String) = If(PermissionTreeV2Mode, CollectPermissionV2Grants(), SilaPermissionPriorPolicyStore.LegacyRoleIntent(Connection, Transaction, savedGroupNo))
                            If PermissionTreeV2Mode AndAlso PermissionV2GrantUnavailableCatalogKeys Then NewRoleIntent.UnionWith(PermissionV2UnavailableCatalogKeys())
                            CommittedEditStamp = SilaPermissionV2Repository.InitializeNewRoleIntent(Connection, Transaction, savedGroupNo, NewRoleIntent, If(PermissionTreeV2Mode, CollectPermissionV2Scopes(), Nothing), CLng(Obj.ToDec(User, Nothing)))
                            If PermissionTreeV2Mode Then SilaPermissionV2Repository.CaptureLegacyCompatibility(Connection, Transaction, savedGroupNo, CollectManagedPermissionV2Resources(), ReviewedResources, CommittedEditStamp)
                        End If
                        Dim savedV2Profiles As Dictionary(Of String, Integer) = SavePermissionV2Role(Connection, Transaction, savedGroupNo, ReviewedResources, CommittedEditStamp, KeyOnlyChanges, ImmediateIntentWrite)
                        ' The witness is read before the pins, home sections and sheets are
                        ' written. In V2 mode it is compared again at the end, and any difference
                        ' throws PERMISSION_PRIOR_LATE_ROLE_WRITE_CHANGED.
                        Dim LateRoleWriteWitness As String = SilaPermissionPriorPolicyStore.RoleManagedWriteWitness(Connection, Transaction, savedGroupNo)
                        If Not PermissionTreeV2Mode AndAlso isUpdate Then SilaPermissionV2Repository.SaveRole(Connection, Transaction, savedGroupNo, SilaPermissionPriorPolicyStore.LegacyRoleIntent(Connection, Transaction, savedGroupNo), Nothing, CLng(Obj.ToDec(User, Nothing)), CommittedEditStamp)
                        If PermissionGroupPinsReady Then SilaWorkspaceGroupShortcutService.Save(Connection, Transaction, savedGroupNo, PermissionGroupPins.Values)
                        If PermissionHomeSectionsReady Then SilaWorkspaceGroupHomeSectionService.Save(Connection, Transaction, savedGroupNo, Math.Max(0L, VelratoWorkspaceAuthorizationService.CurrentUserNumber()), CollectHomeSectionStates())
                        SaveGroupSheets(Connection, Transaction, savedGroupNo)
                        MarkSavedGroupMembersForSessionEnd(Connection, Transaction, savedGroupNo)
                        ' The stamp is read again after all writes, so the stamp kept in memory
                        ' matches what is committed.
                        CommittedEditStamp = SilaPermissionPriorPolicyStore.ReadRoleEditStamp(Connection, Transaction, savedGroupNo)
                        VerifySavedGroupSheets(Connection, Transaction, savedGroupNo)
                        If PermissionTreeV2Mode Then
                            If LateRoleWriteWitness <> SilaPermissionPriorPolicyStore.RoleManagedWriteWitness(Connection, Transaction, savedGroupNo) Then Throw New InvalidOperationException("PERMISSION_PRIOR_LATE_ROLE_WRITE_CHANGED")
                            SilaPermissionPriorPolicyStore.VerifyRoleKeyOnlyChanges(Connection, Transaction, savedGroupNo, KeyOnlyChanges, CommittedEditStamp)
                            SavedKeyOnlyStates = SilaPermissionV2Repository.ReadRoleKeyOnlyEditStates(Connection, Transaction, savedGroupNo)
                            ' Each key-only change must be present after the save with the same
                            ' Allowed value. Otherwise the whole transaction is rolled back.
                            For Each envelopeMembership As KeyValuePair(Of String, Boolean) In KeyOnlyChanges
                                If Not SavedKeyOnlyStates.ContainsKey(envelopeMembership.Key) OrElse SavedKeyOnlyStates(envelopeMembership.Key).Allowed <> envelopeMembership.Value Then Throw New InvalidOperationException("PERMISSION_PRIOR_KEY_ONLY_PUBLICATION_CHANGED")
                            Next
                        End If
                        ' Set before Commit. If Commit throws, committedInSql is True while
                        ' commitSucceeded stays False, which marks the outcome as uncertain.
                        committedInSql = True
                        Transaction.Commit()
                        commitSucceeded = True
                        PermissionV2CommittedGroupNo = savedGroupNo
                        ' Stays True until every screen update after the transaction has
                        ' succeeded.
                        PermissionV2PublicationPending = True
                        SavedProfileVersions = savedV2Profiles
                    Catch SaveError As Exception
                        Try
                            ' A failing rollback is swallowed so the original error is rethrown.
                            ' rollbackAttempted then stays False.
                            Transaction.Rollback()
                            rollbackAttempted = True
                        Catch RollbackError As Exception
                        End Try
                        Throw
                    End Try
                End Using
            End Using

            ' From here the database result stands. Published is computed before the screen is
            ' updated, and a screen-update failure returns before Published is checked.
            PermissionV2CommittedGroupNo = savedGroupNo
            PermissionNativeRoleStamp = CommittedEditStamp
            Published = PublishSavedGroup(savedGroupNo)
            Try
                ' Only a create shows the new group number. For an update the text box already
                ' holds it.
                If Not isUpdate AndAlso savedGroupNo > 0 Then GroupNo.Text = savedGroupNo.ToString()
                If SavedProfileVersions IsNot Nothing Then
                    For Each committedVersion As KeyValuePair(Of String, Integer) In SavedProfileVersions
                        PermissionV2ProfileVersions(committedVersion.Key) = committedVersion.Value
                    Next
                End If
                MarkCommittedGroupSheetsAssigned()
                If SavedKeyOnlyStates IsNot Nothing Then PermissionV2KeyOnlyEditStates = SavedKeyOnlyStates
                AcceptPermissionV2SavedState()
                AcceptPermissionWorkbenchChanges()
                ' The pending flag is cleared only after every step above has succeeded.
                PermissionV2PublicationPending = False
            Catch publicationError As Exception
                PermissionV2PublicationPending = True
                Trace.WriteLine("Committed group publication failed (DB outcome stands): " & publicationError.ToString)
                Return "التُزم الحفظ في قاعدة البيانات للمجموعة رقم " & PermissionV2CommittedGroupNo.ToString(CultureInfo.InvariantCulture) & "، لكن تعذر تحديث الشاشة (" & publicationError.Message & "). أعد فتح هذه المجموعة بالذات قبل أي حفظ آخر حتى لا تتكرر التغييرات عمياء."
            End Try
            ' The screen is updated, but the cache publication reported failure, so the next save
            ' stays blocked until the group is reopened.
            If Not Published Then
                PermissionV2PublicationPending = True
                Return "التُزم الحفظ في قاعدة البيانات للمجموعة رقم " & PermissionV2CommittedGroupNo.ToString(CultureInfo.InvariantCulture) & "، لكن تعذر تحديث الذاكرة المؤقتة للصلاحيات. أعد فتح هذه المجموعة بالذات قبل أي حفظ آخر."
            End If
            Return ""
        Catch ex As Exception
            If ex.Message.StartsWith("PERMISSION_PRIOR_", StringComparison.Ordinal) Then SaveSecurityGroupPriorCode = ex.Message
            ' A message starting with [STALE-PROFILE] is mapped to a prior code, so it is reported
            ' as a concurrent edit.
            If ex.Message.StartsWith("[STALE-PROFILE]", StringComparison.Ordinal) Then SaveSecurityGroupPriorCode = "PERMISSION_PRIOR_STALE_PROFILE"
            ' The data is committed, so the group is still published. Later saves stay blocked
            ' until the editor is reopened.
            If commitSucceeded Then
                PermissionV2PublicationPending = True
                PublishSavedGroup(savedGroupNo)
                Return "التُزم حفظ المجموعة رقم " & savedGroupNo.ToString(CultureInfo.InvariantCulture) & "، لكن تعذر إنهاء تحديث المحرر. أعد فتح المجموعة ولا تكرر الحفظ."
            End If
            ' Example: Commit throws and the following Rollback also throws, so rollbackAttempted
            ' stays False. Whether the data was stored is unknown, and the group number is kept to
            ' block the next save.
            If committedInSql AndAlso Not rollbackAttempted Then
                PermissionV2PublicationPending = True
                PermissionV2UnknownGroupNo = savedGroupNo
                PublishSavedGroup(savedGroupNo)
                Return "تعذر تحديد نتيجة الالتزام للمجموعة رقم " & savedGroupNo.ToString(CultureInfo.InvariantCulture) & ". أعد قراءة هذه المجموعة قبل أي محاولة أخرى؛ لا تكرر الحفظ عمياء."
            End If
            ' Concurrent-edit codes get a reload-and-review message. Every other prior code is
            ' reported as a permission data fault.
            If ex.Message.StartsWith("PERMISSION_PRIOR_", StringComparison.Ordinal) OrElse SaveSecurityGroupPriorCode = "PERMISSION_PRIOR_STALE_PROFILE" Then
                If IsConcurrentPermissionSaveCode(SaveSecurityGroupPriorCode) Then Return "عدّل جهاز آخر هذه المجموعة الآن. أُعيد تحميلها؛ راجع ثم احفظ."
                Return "تعذر حفظ المجموعة بسبب خلل في بيانات الصلاحيات. أعد المحاولة، وإن تكرر الأمر أرسل التشخيص للدعم."
            End If
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Lists the prior codes that mean another session changed the group or company state during
    ''' the save.
    ''' </summary>
    Private Shared Function IsConcurrentPermissionSaveCode(ByVal code As String) As Boolean
        Return code = "PERMISSION_PRIOR_STALE_ROLE_INSTANCE_OR_REPLACEMENT" OrElse
            code = "PERMISSION_PRIOR_STALE_COMPANY_SOURCE" OrElse
            code = "PERMISSION_PRIOR_CURRENT_INTENT_STALE_PROFILE" OrElse
            code = "PERMISSION_PRIOR_STALE_PROFILE" OrElse
            code = "PERMISSION_PRIOR_STALE_KEY_ONLY_EDIT" OrElse
            code = "PERMISSION_PRIOR_MANAGED_UNTOUCHED_STATE_CHANGED"
    End Function

End Class
