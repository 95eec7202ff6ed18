' Lets an administrator edit one user's role memberships and per-permission allow/deny exceptions,
' then save them together. On form load, LoadAssignments fetches the user's assigned roles, the
' available roles, stored effects and an edit stamp from SilaPermissionV2Repository. It fills the
' checked role list and builds a DataTable with one row per catalog permission, whose Effect
' column holds one of three display captions. ApplyOverrideFilter turns the search box and the
' exceptions-only toggle into a RowFilter on that table. Saving maps captions back to effects, may
' revert newly denied document-secrecy keys, and sends the stamp, checked roles, effects and
' ExactReviewedKeys to the repository; once a save commits or its outcome is unknown,
' SaveCommitted blocks any further save or confirm.
Imports System.Globalization
Imports DevExpress.XtraEditors

Public Class FrmUserSecurityRoles
    ''' <summary>
    ''' These captions are also the stored values of the Effect column: filtering, confirming and
    ''' saving all map text back to effects by exact comparison with these constants, so each Effect
    ''' cell must hold exactly one of them.
    ''' </summary>
    Private Const InheritText As String = "توريث من الأدوار"
    Private Const AllowText As String = "سماح خاص"
    Private Const DenyText As String = "منع خاص"

    Private ReadOnly TargetUserNo As Long
    Private ReadOnly TargetUserName As String
    Private ReadOnly OverridesTable As New DataTable()
    Private OverridesDataView As DataView
    ''' <summary>
    ''' Edit stamp taken at load; saving is refused while it is Nothing, so a failed load leaves the
    ''' form unable to save.
    ''' </summary>
    Private NativeUserStamp As SilaPermissionUserEditStamp
    ''' <summary>
    ''' Stays False while the grid is being filled, so CellValueChanged events raised during loading
    ''' do not mark keys as reviewed; both command buttons also check it.
    ''' </summary>
    Private AssignmentsLoaded As Boolean
    ''' <summary>
    ''' Set after a committed or unknown-outcome save, so the same form instance cannot submit a
    ''' second time.
    ''' </summary>
    Private SaveCommitted As Boolean
    ''' <summary>
    ''' Permission keys the user edited or explicitly confirmed in this session, compared
    ''' case-insensitively; handed to the save call alongside the full effect map.
    ''' </summary>
    Private ReadOnly ExactReviewedKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Effects as loaded, kept as the baseline for detecting newly denied document keys and for
    ''' restoring those keys when the classification engine is unavailable.
    ''' </summary>
    Private ReadOnly LoadedEffects As New Dictionary(Of String, SilaPermissionEffect)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal userNo As Long, ByVal userName As String)
        InitializeComponent()
        TargetUserNo = userNo
        TargetUserName = If(userName, String.Empty)
        Me.Text = "الإدارة | أدوار واستثناءات المستخدم - " & TargetUserName
        ' The record is identified by the user number in invariant culture, so 1042 is always
        ' "1042" with no group separators.
        SaveStatus.RecordIdentity = Function() TargetUserNo.ToString(CultureInfo.InvariantCulture)
    End Sub

    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager,
                                    ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource strings hold SVG markup, which is encoded as UTF-8 into a memory stream for
        ' SvgImage.FromStream.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(
            System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl,
                                      ByVal name As String, ByVal caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!,
                                                               System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub CenterGridText(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        ' Centering is set on the view and again on each column present now, because column
        ' appearance can override the view's; columns added later are not covered.
        For Each appearance As DevExpress.Utils.AppearanceObject In {view.Appearance.HeaderPanel, view.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            For Each appearance As DevExpress.Utils.AppearanceObject In {column.AppearanceHeader, column.AppearanceCell}
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
    End Sub

    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton,
                                        ByVal name As String, ByVal caption As String,
                                        ByVal hint As String, ByVal iconKey As String,
                                        ByVal resources As System.ComponentModel.ComponentResourceManager,
                                        ByVal width As Integer)
        ' Every command button gets the same 41-pixel height, light paint style and 20x20 icon at
        ' the middle left; only the width varies.
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
    End Sub

    Private Sub FrmUserSecurityRoles_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
            Handles Me.KeyDown
        ' Closes on a bare Escape only, and only when VelratoEscClose.ShouldClose allows it.
        ' KeyPreview lets the form see the key before the focused control.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso _
                VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.Close()
        End If
    End Sub

    Private Sub FrmUserSecurityRoles_Load(ByVal sender As Object, ByVal e As EventArgs) _
            Handles MyBase.Load
        LoadAssignments()
    End Sub

    Private Sub LoadAssignments()
        ' State is reset before the fetch, so a failed load leaves no stale stamp or reviewed
        ' keys; on failure the save button is disabled and the grid is not built.
        AssignmentsLoaded = False
        NativeUserStamp = Nothing
        ExactReviewedKeys.Clear()
        Dim result = SilaPermissionV2Repository.LoadUserAssignmentsNative(TargetUserNo)
        If Not result.Loaded Then
            BtnSaveAssignments.Enabled = False
            FrmVelratoErrorDetails.ShowResultFailure(
                "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", result.ErrorMessage,
                "FrmUserSecurityRoles.LoadAssignments", Me, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' All population happens inside the BeginLoading scope; ReportLoaded and AssignmentsLoaded
        ' = True come only after the scope is disposed.
        Using SaveStatus.BeginLoading()
            NativeUserStamp = result.NativeStamp
            Dim assignedRoles = result.Roles

            Dim availableRoles = result.AvailableRoles
            RolesList.Items.Clear()
            If availableRoles IsNot Nothing Then
                For Each role As DataRow In availableRoles.Rows
                    ' GroupNo is read through OBJ.ToDec and truncated to Long; each item carries
                    ' it as its value and starts checked when assignedRoles contains it.
                    Dim groupNo As Long = CLng(OBJ.ToDec(role("GroupNo"), Nothing))
                    RolesList.Items.Add(New DevExpress.XtraEditors.Controls.CheckedListBoxItem(
                                            groupNo, Convert.ToString(role("GroupName")),
                                            If(assignedRoles.Contains(groupNo),
                                               CheckState.Checked, CheckState.Unchecked)))
                Next
            End If

            Dim effects = result.Effects
            ' Entries are copied into LoadedEffects so the baseline stays available after loading
            ' finishes.
            LoadedEffects.Clear()
            If effects IsNot Nothing Then
                For Each pair In effects
                    LoadedEffects(pair.Key) = pair.Value
                Next
            End If
            OverridesTable.Columns.Add("PermissionKey", GetType(String))
            OverridesTable.Columns.Add("AppCaption", GetType(String))
            OverridesTable.Columns.Add("Caption", GetType(String))
            OverridesTable.Columns.Add("Effect", GetType(String))
            OverridesTable.Columns.Add("SearchText", GetType(String))
            ' One row per catalog definition, ordered by module and then by sort order; any effect
            ' that is neither Allow nor Deny is shown as InheritText.
            For Each definition In SilaPermissionCatalog.All.OrderBy(
                     Function(item) item.ModuleOrder).ThenBy(Function(item) item.SortOrder)
                Dim effect As SilaPermissionEffect = SilaPermissionEffect.Inherit
                effects.TryGetValue(definition.PermissionKey, effect)
                Dim effectText = If(effect = SilaPermissionEffect.Allow, AllowText,
                                    If(effect = SilaPermissionEffect.Deny, DenyText, InheritText))
                ' Falls back to the short caption when FullCaption is blank.
                Dim displayName = If(String.IsNullOrWhiteSpace(definition.FullCaption),
                                     definition.Caption, definition.FullCaption)
                ' SearchText joins the module caption, display name, key and legacy field names,
                ' normalized the same way as the search box text in ApplyOverrideFilter, so a term
                ' can match any of them.
                OverridesTable.Rows.Add(definition.PermissionKey, definition.ModuleCaption,
                    displayName, effectText, FrmSecurity.NormalizePermissionSearch(
                        definition.ModuleCaption & " " & displayName & " " & definition.PermissionKey &
                        " " & String.Join(" ", definition.LegacyFields)))
            Next
            OverridesDataView = New DataView(OverridesTable)
            OverridesGrid.DataSource = OverridesDataView
            ' Starts in exceptions-only mode whenever the user has any stored effect;
            ' ApplyOverrideFilter is then called explicitly so the view is filtered either way.
            ExceptionsOnly.Checked = effects.Count > 0
            ApplyOverrideFilter()
        End Using
        SaveStatus.ReportLoaded()
        AssignmentsLoaded = True
    End Sub

    Friend Sub ApplyOverrideFilter()
        ' Each normalized search term becomes its own LIKE clause joined with AND, so every term
        ' must appear somewhere in SearchText; for example, "sales print" yields two clauses.
        If OverridesDataView Is Nothing Then Exit Sub
        Dim filters As New List(Of String)()
        For Each term In FrmSecurity.NormalizePermissionSearch(OverrideSearch.Text).Split(
                 New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            ' Quotes are doubled and bracket and wildcard characters are removed because they are
            ' special in DataView filter expressions; a term left empty by this is dropped.
            Dim safe = term.Replace("'", "''").Replace("[", String.Empty).Replace("]", String.Empty).Replace("*", String.Empty).Replace("%", String.Empty)
            If safe <> String.Empty Then filters.Add("SearchText LIKE '%" & safe & "%'")
        Next
        If ExceptionsOnly.Checked Then filters.Add("Effect <> '" & InheritText & "'")
        OverridesDataView.RowFilter = String.Join(" AND ", filters)
        ' The exception count scans the whole table rather than the view, so it stays the same
        ' under any filter, while the summary also shows visible rows out of total rows.
        Dim exceptionCount = OverridesTable.Rows.Cast(Of DataRow).Count(Function(row) _
            Convert.ToString(row("Effect")) <> InheritText)
        LblOverrideSummary.Text = "الاستثناءات الحالية: " & CStr(exceptionCount) & "    |    الظاهر: " &
            OverridesDataView.Count & " من " & OverridesTable.Rows.Count
    End Sub

    Private Sub OverrideSearch_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles OverrideSearch.EditValueChanged
        ApplyOverrideFilter()
    End Sub

    Private Sub ExceptionsOnly_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles ExceptionsOnly.CheckedChanged
        ApplyOverrideFilter()
    End Sub

    Private Sub OverridesView_CellValueChanged(ByVal sender As Object,
                                               ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) _
            Handles OverridesView.CellValueChanged
        ' Only edits to the Effect column count as review. Refiltering makes a row switched to
        ' Inherit leave the view when exceptions-only is on.
        If e.Column IsNot ColOverrideEffect Then Exit Sub
        Dim row = OverridesView.GetDataRow(e.RowHandle)
        If AssignmentsLoaded AndAlso row IsNot Nothing Then
            ExactReviewedKeys.Add(Convert.ToString(row("PermissionKey")))
        End If
        ApplyOverrideFilter()
    End Sub

    Private Sub BtnConfirmSelectedEffect_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles BtnConfirmSelectedEffect.Click
        ' Marks the focused row's current effect as reviewed even if it is unchanged, so an
        ' explicit Inherit decision is also sent as exact.
        If SaveCommitted OrElse Not AssignmentsLoaded Then Exit Sub
        Dim row = OverridesView.GetDataRow(OverridesView.FocusedRowHandle)
        If row Is Nothing Then Exit Sub
        ' Commits any open editor first, so the row holds the value on screen before it is read.
        OverridesView.CloseEditor()
        OverridesView.UpdateCurrentRow()
        Dim permissionKey = Convert.ToString(row("PermissionKey"))
        Dim effect = Convert.ToString(row("Effect"))
        ' Rows whose key is not in the catalog, or whose caption is not one of the three
        ' constants, are ignored.
        If SilaPermissionCatalog.Find(permissionKey) Is Nothing OrElse
           (effect <> AllowText AndAlso effect <> DenyText AndAlso effect <> InheritText) Then Exit Sub
        ExactReviewedKeys.Add(permissionKey)
        XtraMessageBox.Show("سيُعتمد هذا القرار المحدد عند الضغط على حفظ الأدوار والاستثناءات: " &
                            effect & Environment.NewLine & Convert.ToString(row("Caption")),
                            "تأكيد القرار المحدد", MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
    End Sub

    Private Sub BtnSaveAssignments_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles BtnSaveAssignments.Click
        If SaveCommitted OrElse Not AssignmentsLoaded OrElse NativeUserStamp Is Nothing Then Exit Sub
        OverridesView.CloseEditor()
        OverridesView.UpdateCurrentRow()

        ' Collects the checked group numbers; if the stamp names a positive primary group that is
        ' not checked, the save stops before anything is sent.
        Dim groupNos As New List(Of Long)
        For Each item As DevExpress.XtraEditors.Controls.CheckedListBoxItem In RolesList.Items
            If item.CheckState = CheckState.Checked Then groupNos.Add(CLng(item.Value))
        Next

        ' المجموعة الأساسية بطاقة مؤشر؛ لا يُحذف عضوها بصمت من هنا.
        If NativeUserStamp.PrimaryGroupNo > 0 AndAlso Not groupNos.Contains(NativeUserStamp.PrimaryGroupNo) Then
            XtraMessageBox.Show("المجموعة الأساسية تُحدد من بطاقة المستخدم. أعد تحديدها هنا أو غيّرها " &
                                "من بطاقة المستخدم أولاً.", "أدوار المستخدم",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Every table row is sent, not only the changed ones; any caption other than AllowText or
        ' DenyText maps to Inherit.
        Dim values As New Dictionary(Of String, SilaPermissionEffect)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In OverridesTable.Rows
            Dim effectText = Convert.ToString(row("Effect"))
            Dim effect As SilaPermissionEffect = If(effectText = AllowText, SilaPermissionEffect.Allow,
                                           If(effectText = DenyText, SilaPermissionEffect.Deny, SilaPermissionEffect.Inherit))
            values(Convert.ToString(row("PermissionKey"))) = effect
        Next

        Dim secrecyNotice = String.Empty
        ' Keys newly denied compared with the loaded effects need the classification engine; if
        ' engaging it returns an error, those keys revert to their loaded effect, leave the
        ' reviewed set, and the save still proceeds with a notice. Example: a key loaded as
        ' Inherit and edited to Deny goes back to Inherit, and its row shows InheritText again.
        Dim deniedDocumentKeys = VelratoDocumentSecrecyGuard.UserNewlyDeniedKeys(LoadedEffects, values)
        If deniedDocumentKeys.Count > 0 Then
            Dim classificationError = SilaDocumentClassificationEngine.TryEngage(
                OBJ.SQLconn.ConnectionString)
            If classificationError IsNot Nothing Then
                For Each deniedKey In deniedDocumentKeys
                    Dim restoredEffect = SilaPermissionEffect.Inherit
                    LoadedEffects.TryGetValue(deniedKey, restoredEffect)
                    values(deniedKey) = restoredEffect
                    ExactReviewedKeys.Remove(deniedKey)
                    For Each row As DataRow In OverridesTable.Rows
                        If String.Equals(Convert.ToString(row("PermissionKey")), deniedKey,
                                         StringComparison.OrdinalIgnoreCase) Then
                            ' A reverted row shows AllowText only when its loaded effect was
                            ' Allow; any other loaded effect is shown as InheritText.
                            row("Effect") = If(restoredEffect = SilaPermissionEffect.Allow,
                                               AllowText, InheritText)
                        End If
                    Next
                Next
                secrecyNotice = VelratoDocumentSecrecyGuard.Notice(classificationError)
            End If
        End If

        Dim operation = SaveStatus.BeginOperation()
        ' The acting user number comes from OBJ.ToDec(User), truncated to Long.
        Dim saveResult = SilaPermissionV2Repository.SaveUserAssignmentsNative(
            NativeUserStamp, groupNos, values, ExactReviewedKeys, CLng(OBJ.ToDec(User, Nothing)))
        ' An unknown outcome locks the form the same way a commit does, and the user is told to
        ' reopen the record before retrying.
        If saveResult.CommitOutcomeUnknown Then
            SaveStatus.ReportSaveUnknown(operation)
            SaveCommitted = True
            BtnSaveAssignments.Enabled = False
            FrmVelratoErrorDetails.ShowResultFailure(
                "تعذر تأكيد الحفظ. أعد فتح السجل قبل إعادة المحاولة.", saveResult.ErrorMessage,
                "FrmUserSecurityRoles.BtnSaveAssignments_Click", Me, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' A plain failure leaves SaveCommitted false and the button enabled, so the user can retry
        ' from the same edits.
        If Not saveResult.Committed Then
            FrmVelratoErrorDetails.ShowResultFailure(
                "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", saveResult.ErrorMessage,
                "FrmUserSecurityRoles.BtnSaveAssignments_Click", Me, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        SaveStatus.ReportSaved(operation, "تم الحفظ")
        SaveCommitted = True
        BtnSaveAssignments.Enabled = False
        ' NeedsRefresh is reported through the error-details dialog with an information icon and
        ' suppresses the generic success message.
        If saveResult.NeedsRefresh Then
            FrmVelratoErrorDetails.ShowResultFailure("تم الحفظ. أعد فتح السجل لتحديث العرض.",
                saveResult.ErrorMessage,
                "FrmUserSecurityRoles.SaveAssignments.Refresh", Me, MessageBoxIcon.Information)
        End If
        ' The secrecy notice takes precedence over the success message; either way the form closes
        ' with DialogResult.OK.
        If secrecyNotice <> String.Empty Then
            XtraMessageBox.Show(secrecyNotice, "سرية المستندات",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf Not saveResult.NeedsRefresh Then
            XtraMessageBox.Show("تم حفظ أدوار واستثناءات المستخدم.", "الصلاحيات",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
