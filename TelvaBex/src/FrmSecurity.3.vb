' Manages security groups from this form's events. On load it wires an unsaved-changes check,
' ensures database schemas, builds the permission tree and template combo, then resets to a blank
' group through BtnNew_Click. Save pushes pending cell edits, chooses add or edit from
' GetExistingSecurityGroupNo and calls SaveSecurityGroup. On success it logs history, refreshes
' the current user's security and every open main window, reloads the sheet grid and takes a new
' workbench baseline. The PermissionTreeLoading flag mutes the all-permissions checkbox handler
' while code changes that box, and PermissionWorkbenchRefreshing stays set while the blank-group
' reset runs.
Imports DevExpress.XtraEditors

Partial Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub FillGridSheet()
        ' Reloads the sheet grid for whatever number GroupNo currently holds; it runs after the
        ' blank reset and after a save so the grid matches the group being shown.
        LoadGroupSheetGrid(CLng(TelvaBexModule.OBJ.ToDec(GroupNo.Text, Nothing)))
    End Sub

    Private Sub Frm_Security_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' When the workbench is ready, unsaved means the current signature differs from the
        ' baseline that AcceptPermissionWorkbenchChanges recorded, and a Nothing baseline counts
        ' as unchanged. Otherwise only the sheet draft's dirty state counts.
        SaveStatus.ExternalUnsavedChanges = Function() (PermissionWorkbenchReady AndAlso PermissionWorkbenchBaseline IsNot Nothing AndAlso PermissionWorkbenchSignature() <> PermissionWorkbenchBaseline) OrElse (Not PermissionWorkbenchReady AndAlso GroupSheetDraftDirty())
        ApplyResponsiveSecurityWindowBounds()
        SilaShiftService.EnsureShiftSchema()
        Dim connectionString As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
        Dim schemaError As String = ""
        ' The lambda writes into the local schemaError, so the check below sees the error text
        ' only if the gate actually ran the ensure call.
        VelratoStartupSchemaGate.EnsureOnce("FrmSecurity.FinancialStatementsSchema", connectionString, Sub() schemaError = VelratoFinancialStatementsSchemaService.EnsureSchema(connectionString))
        If schemaError <> "" Then
            ' An error result is passed back to the gate under the same key and connection string;
            ' nothing is shown to the user here.
            VelratoStartupSchemaGate.ForgetEnsure("FrmSecurity.FinancialStatementsSchema", connectionString)
        End If
        ' The fixed-asset schema is ensured only with access to that screen and a SystemType other
        ' than 4 or 5.
        If GlobalVariables.FormAccess("الأصول الثابتة", False) AndAlso TelvaBexModule.OBJ.ToDec(GetProgValue("SystemType"), Nothing) <> 4 AndAlso TelvaBexModule.OBJ.ToDec(GetProgValue("SystemType"), Nothing) <> 5 Then
            FendaTraedAssetService.EnsureFixedAssetSchema(False)
        End If
        SetupSecurityPermissionTree()
        ConfigureSecurityScreenLayout()
        SetupPermissionTemplateCombo()
        ' A Nothing sender makes BtnNew_Click skip the discard prompt, so the form opens straight
        ' onto a blank group.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If GroupName.Text.Trim() = "" Then
            XtraMessageBox.Show("الـرجـاء إخـتـيـار الـمجـمـوعة أولاً...", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' Posting and closing both editors moves any half-finished cell edit into the data before
        ' it is saved.
        TreeListPermissions.PostEditor()
        TreeListPermissions.CloseEditor()
        PermissionFunctionsView.PostEditor()
        PermissionFunctionsView.CloseEditor()
        Dim existingGroupNo As Long = GetExistingSecurityGroupNo()
        Dim isEdit As Boolean = existingGroupNo > 0
        ' An existing group found while GroupNo is blank gets its number copied in, so the later
        ' refresh, reload and sheet grid use the right group.
        If isEdit AndAlso TelvaBexModule.OBJ.ToDec(GroupNo.Text, Nothing) = 0 Then
            GroupNo.Text = existingGroupNo.ToString()
        End If
        ' New groups save without asking. Edits need confirmation, and any answer other than No
        ' goes ahead.
        If Not isEdit OrElse XtraMessageBox.Show("هل تريد تأكـيـد الـتـعـديـل ؟", "تأكيد الـتـعـديـل", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> DialogResult.No Then
            Dim operation As SilaSaveStatusOperation = SaveStatus.BeginOperation()
            TelvaBexModule.ERR = SaveSecurityGroup(isEdit)
            If TelvaBexModule.ERR <> "" Then
                ' The earlier failure code, when there is one, is shown as the detail instead of
                ' the general error text.
                Dim detailCode As String = If(SaveSecurityGroupPriorCode <> "", SaveSecurityGroupPriorCode, TelvaBexModule.ERR)
                FrmVelratoErrorDetails.ShowOpaqueFailure(VelratoFailureDiagnostics.CustomerMessage(TelvaBexModule.ERR, "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة."), detailCode, "FrmSecurity.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
                ' A concurrent-save code reloads the group from the database and returns, which
                ' drops the local edits. Other failures leave the editor as it was so the user can
                ' retry.
                If IsConcurrentPermissionSaveCode(SaveSecurityGroupPriorCode) Then
                    Dim groupNumber As Long = CLng(TelvaBexModule.OBJ.ToDec(GroupNo.Text, Nothing))
                    If groupNumber > 0 Then
                        LoadSecurityGroup(CDec(groupNumber))
                        Return
                    End If
                End If
            Else
                SaveStatus.ReportSaved(operation, If(SaveSecurityGroupAdaptationNote = "", "تم الحفظ", "تم الحفظ. " & SaveSecurityGroupAdaptationNote))
                ' A sheet-history entry is written only when at least one sheet was added or
                ' removed.
                If GroupSheetsAdded + GroupSheetsRemoved > 0 Then
                    TelvaBexModule.SetUserHistory(0, 0, "دفاتر مجموعة", "دفاتر المجموعة [ " & GroupName.Text.Trim() & " ]: أضيف " & CStr(GroupSheetsAdded) & " وأزيل " & CStr(GroupSheetsRemoved) & "  عند الساعة: " & CStr(Now) & " ")
                End If
                ' The session cache is cleared before the refreshes below so they read the
                ' committed data.
                VelratoReadOnlyDataLoader.ClearSessionCache()
                If Not isEdit Then
                    TelvaBexModule.SetUserHistory(0, 0, "إضافة مجموعة", "إضافة المجموعة [ " & GroupName.Text.Trim() & " ]  عند الساعة: " & CStr(Now) & " ")
                Else
                    TelvaBexModule.SetUserHistory(0, 0, "تعديل مجموعة", "تعديل بيانات المجموعة [ " & GroupName.Text.Trim() & " ]  عند الساعة: " & CStr(Now) & " ")
                End If
                ' The save is already committed here, so refresh failures are only traced. If one
                ' throws before AcceptPermissionWorkbenchChanges, the baseline is not updated.
                Try
                    RefreshCurrentUserSecurity(CLng(TelvaBexModule.OBJ.ToDec(GroupNo.Text, Nothing)))
                    ' ToArray takes a snapshot, so the loop does not walk the live OpenForms
                    ' collection while main windows refresh.
                    For Each mainForm As FrmMain In Application.OpenForms.OfType(Of FrmMain)().ToArray()
                        mainForm.RefreshWorkspaceShortcuts()
                    Next
                    FillGridSheet()
                    AcceptPermissionWorkbenchChanges()
                Catch ex As Exception
                    Trace.WriteLine("Group save editor refresh failed after commit: " & ex.ToString())
                End Try
                ShowSecurityStatus("تم تخزين المجموعة «" & GroupName.Text.Trim() & "».")
                If DocumentSecrecyNotice <> String.Empty Then
                    Dim notice As String = DocumentSecrecyNotice
                    ' The notice is cleared before it is shown so it appears once per save.
                    DocumentSecrecyNotice = String.Empty
                    XtraMessageBox.Show(notice, "سرية المستندات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        End If
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If Not TelvaBexModule.OBJ.ToDec(GroupNo.Text, Nothing) = 0 Then
            ' Deletion is refused while any user row still points at this group number.
            If TelvaBexModule.OBJ.CheckRecordExsist("SELECT GroupNo FROM TblUser WHERE GroupNo=" & CLng(TelvaBexModule.OBJ.ToDec(GroupNo.Text, Nothing)).ToString()) Then
                XtraMessageBox.Show("عـذراً... لايـمـكن حـذف هذه المجموعة لوجود مستخدمين فيـهـا", "الـحـذف", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            If XtraMessageBox.Show("هل تريد تأكـيـد الـحـذف ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> DialogResult.No Then
                TelvaBexModule.ERR = DeleteSecurityGroup(CLng(TelvaBexModule.OBJ.ToDec(GroupNo.Text, Nothing)))
                If TelvaBexModule.ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", TelvaBexModule.ERR, "FrmSecurity.BtnDelete_Click", Me, MessageBoxIcon.Exclamation)
                    Return
                End If
                ' The name is kept before BtnNew_Click clears the field, so the status message can
                ' still show it.
                Dim deletedName As String = GroupName.Text.Trim()
                TelvaBexModule.SetUserHistory(0, 0, "حذف مجموعة", "حذف المجموعة [ " & GroupName.Text.Trim() & " ]  عند الساعة: " & CStr(Now) & " ")
                BtnNew_Click(Nothing, Nothing)
                ShowSecurityStatus("تم حذف المجموعة «" & deletedName & "».")
            End If
        End If
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' A user click must pass CanDiscardSecurityEditorChanges. Calls from code pass Nothing and
        ' reset without asking.
        If sender Is Nothing OrElse CanDiscardSecurityEditorChanges() Then
            ' The Using block ends the loading scope even if a reset step throws. ReportNew runs
            ' only after that scope closes.
            Using SaveStatus.BeginLoading()
                PermissionWorkbenchRefreshing = True
                Try
                    GroupNo.Text = String.Empty
                    GroupName.Text = String.Empty
                    PermissionNativeRoleStamp = Nothing
                    PermissionV2LoadFailed = False
                    PermissionV2PublicationPending = False
                    PermissionV2UnknownGroupNo = 0
                    PermissionV2CommittedGroupNo = 0
                    PermissionGroupPins.Clear()
                    PermissionGroupPinsReady = True
                    SetHomeSectionChecks(Nothing)
                    PermissionHomeSectionsReady = True
                    ' Setting the flag around the checkbox change keeps
                    ' ch_all_permation_CheckedChanged from acting on the reset.
                    PermissionTreeLoading = True
                    Try
                        ChALLPermation.Checked = False
                    Finally
                        PermissionTreeLoading = False
                    End Try
                    SetDefaultSecuritySettings()
                    SetAllPermissionRows(False)
                    If PermissionTreeV2Mode Then
                        PresetDocumentSecrecyGranted()
                    End If
                    If PermissionTreeV2Mode Then
                        ' In V2 mode, every tree row with a non-empty ResourceKey is given
                        ' ScopeMode 3 after all rows are unchecked.
                        For Each row As DataRow In PermissionTreeData.Rows
                            If Convert.ToString(row("ResourceKey")) <> String.Empty Then
                                row("ScopeMode") = 3
                            End If
                        Next
                    End If
                    ResetPermissionTemplateSelection()
                    CollapsePermissionTree()
                    If PermissionTreeV2Mode Then
                        ' These flags are cleared again, and the profile version map is recreated
                        ' with case-insensitive keys, immediately before the initial resource
                        ' state is captured, so that capture starts from a clean state.
                        PermissionV2LoadFailed = False
                        PermissionV2PublicationPending = False
                        PermissionV2CommittedGroupNo = 0
                        PermissionV2ProfileVersions = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                        CapturePermissionV2InitialResourceState()
                    End If
                    XtraTabControl1.SelectedTabPage = XtraTabPageRibbonPermissions
                    GroupName.Select()
                    FillGridSheet()
                Finally
                    PermissionWorkbenchRefreshing = False
                End Try
                ' Clearing the search, selecting the first department (or -1 when the list is
                ' empty) and then accepting changes makes the blank form count as unchanged.
                If PermissionWorkbenchReady Then
                    PermissionSearch.EditValue = String.Empty
                    PermissionDepartments.SelectedIndex = If(PermissionDepartments.Items.Count > 0, 0, -1)
                    AcceptPermissionWorkbenchChanges()
                End If
                If GroupSheetData IsNot Nothing Then
                    ShowSecurityStatus("عُلّمت الدفاتر الأساسية (أول دفتر لكل نوع مستند، ولكل فرع دفتره)؛ عدّلها في «الدفاتر» قبل الحفظ.")
                End If
            End Using
            SaveStatus.ReportNew()
        End If
    End Sub

    Private Sub GroupName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles GroupName.ButtonClick
        If CanDiscardSecurityEditorChanges() Then
            Dim searchForm As New FrmSearch()
            ' FrmSearch returns the chosen group number in ReturnedNo, and 0 means nothing was
            ' picked.
            searchForm.Query = "SELECT GroupNo AS i, GroupNo AS no, GroupName AS name FROM TblSecurity"
            searchForm.GridView1.Columns.ColumnByName("colName").Caption = "الـمـجـموعـة"
            searchForm.ShowDialog()
            If searchForm.ReturnedNo <> 0 Then
                LoadSecurityGroup(CDec(TelvaBexModule.OBJ.ToDec(searchForm.ReturnedNo, Nothing)))
            End If
        End If
    End Sub

    Private Sub GroupName_KeyDown(sender As Object, e As KeyEventArgs) Handles GroupName.KeyDown
        ' And binds tighter than Or, so the search opens on Enter with a blank name, or on Up or
        ' Down whatever the text. These operators do not short-circuit.
        If e.KeyCode = Keys.Return And GroupName.Text.Trim() = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GroupName_ButtonClick(Nothing, Nothing)
            Return
        End If
        ' Back or Delete clears both number and name only when the name box is not in Standard
        ' text style.
        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso GroupName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            GroupNo.Text = ""
            GroupName.Text = ""
        End If
    End Sub

    Private Sub GroupName_Click(sender As Object, e As EventArgs) Handles GroupName.Click
        ' A click opens the search only when the name box is not in Standard text style.
        If GroupName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            GroupName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub btn_add_user_Click(sender As Object, e As EventArgs) Handles btn_add_user.Click
        Dim userForm As New FrmUser()
        ' The new user form is preset with this group only when there is both a name and a
        ' positive group number.
        If GroupName.Text.Trim() <> "" AndAlso TelvaBexModule.OBJ.ToDec(GroupNo.Text, Nothing) > 0 Then
            userForm.PresetPrimaryGroup(CLng(TelvaBexModule.OBJ.ToDec(GroupNo.Text, Nothing)), GroupName.Text.Trim())
        End If
        VelratoFormPlacement.CenterOnOwner(userForm, Me, False)
        userForm.Show(Me)
    End Sub

    ''' <summary>
    ''' Returns False after warning and moving focus to the name box when it is blank, so callers
    ''' can refuse to change permissions without a group.
    ''' </summary>
    Private Function EnsureGroupNameForPermissionSelection() As Boolean
        If GroupName.Text.Trim() <> "" Then
            Return True
        Else
            XtraMessageBox.Show("الرجاء اختيار مجموعة أو كتابة اسم مجموعة جديدة أولاً", "صلاحيات المستخدمين", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GroupName.Focus()
            GroupName.Select()
            Return False
        End If
    End Function

    Private Sub ch_all_permation_CheckedChanged(sender As Object, e As EventArgs) Handles ChALLPermation.CheckedChanged
        If Not PermissionTreeLoading Then
            ' Without a group name the box is turned back off, with the flag set so that revert
            ' does not run this handler again.
            If Not EnsureGroupNameForPermissionSelection() Then
                PermissionTreeLoading = True
                Try
                    ChALLPermation.Checked = False
                Finally
                    PermissionTreeLoading = False
                End Try
            Else
                SetAllPermissionRows(ChALLPermation.Checked)
            End If
        End If
    End Sub

    Private Sub XtraTabControl1_CustomHeaderButtonClick(sender As Object, e As DevExpress.XtraTab.ViewInfo.CustomHeaderButtonEventArgs) Handles XtraTabControl1.CustomHeaderButtonClick
        If XtraTabControl1.SelectedTabPage Is XtraTabPageRibbonPermissions AndAlso EnsureGroupNameForPermissionSelection() Then
            ' Acts as a toggle: if any row is checked, every row is cleared, and otherwise every
            ' row is checked.
            SetAllPermissionRows(Not AnyPermissionRowChecked())
        End If
    End Sub
End Class
