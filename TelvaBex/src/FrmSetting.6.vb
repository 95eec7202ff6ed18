' Manages the company-wide project, branch, item-expiry and order-workflow settings on the
' settings form, all stored in the TblProgSetting row or rows whose ProgGroupNo is zero or null.
' Refresh methods read values through GlobalSettingText on _hospitalGlobalRow, check that each
' column exists, and set the toggles, editors, tooltips and hint labels. The editors are enabled
' only when the form is on group zero and the licence scope allows it. Save methods write each
' value with a direct UPDATE and then read it back, stopping at the first failure so that
' dependent columns are not written. Book and account pickers fill an ID text box and a name
' combo, and call SaveStatus.ReportEdited only when the ID actually changes.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmSetting
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True without writing when there is nothing to save here, and False after telling the
    ''' user when the write fails or the stored value does not match the toggle.
    ''' </summary>
    Private Function SaveExpiryGlobalValue() As Boolean

        ' Only group zero owns the global row, so any other group number skips the save and counts
        ' it as a success.
        If TelvaBexModule.OBJ.ToDec(ProgGroupNo.Text, Nothing) <> 0 Then Return True
        ' Older company databases may not have the column yet, so the save is skipped rather than
        ' letting the UPDATE fail.
        If Not ProgSettingColumnExists("UseItemExpiryDates") Then Return True

        Dim useExpiry As Integer = If(UseItemExpiryDatesToggle.IsOn, 1, 0)

        ' The UPDATE targets every row with a zero or null group, not just one row, and SqlCommand
        ' reports failure through a non-empty ERR string.
        TelvaBexModule.ERR = TelvaBexModule.OBJ.SqlCommand("UPDATE TblProgSetting SET UseItemExpiryDates=" & useExpiry & " WHERE ISNULL(ProgGroupNo,0)=0", False)
        If TelvaBexModule.ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", TelvaBexModule.ERR, "FrmSetting.SaveExpiryGlobalValue", Me, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Reads the value back from the first global row by IDNumber to confirm that the write
        ' took effect.
        Dim persistedValue As String = TelvaBexModule.OBJ.GetValue("SELECT TOP(1) UseItemExpiryDates FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", "UseItemExpiryDates")

        ' An empty read-back, meaning no global row or a null value, is treated as a failed save,
        ' as is any value that SilaExpiryDateSettings.IsOn parses to a different state than the
        ' toggle.
        If persistedValue = "" OrElse SilaExpiryDateSettings.IsOn(persistedValue) <> UseItemExpiryDatesToggle.IsOn Then
            XtraMessageBox.Show("تعذر تأكيد حفظ إعداد تواريخ الصلاحية العام للشركة. تحقق من صف الإعدادات العامة لقاعدة البيانات ثم أعد الحفظ.",
                                "حفظ الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Loads the project settings from the cached global row, then refreshes the dependent project
    ''' controls and the licence hint, in that order.
    ''' </summary>
    Private Sub RefreshProjectsSetting()

        Dim columnExists As Boolean = ProgSettingColumnExists("UseProjects")
        Dim scopeAvailable As Boolean = VelratoModuleAccessService.ScopeAvailable("Projects")
        ' The toggle is editable only when all three hold: the column exists, the form is on group
        ' zero, and the Projects scope is licensed.
        UseProjectsToggle.Enabled = columnExists AndAlso TelvaBexModule.OBJ.ToDec(ProgGroupNo.Text, Nothing) = 0 AndAlso scopeAvailable

        Dim isOn As Boolean = VelratoProjectSettings.IsOn(GlobalSettingText(_hospitalGlobalRow, "UseProjects"))
        ' A missing column always shows the toggle off, whatever GlobalSettingText returns.
        UseProjectsToggle.IsOn = columnExists AndAlso isOn

        ' A missing column takes priority for the tooltip, and the licence message is set only
        ' when the column exists but the scope is missing.
        If Not columnExists Then UseProjectsToggle.ToolTip = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة هذا الإعداد."

        If columnExists Then
            If Not scopeAvailable Then UseProjectsToggle.ToolTip = "يحتاج ترخيص المشاريع."
        End If

        Dim projectColumnExists As Boolean = ProgSettingColumnExists("EnterProject")
        ' EnterProject shows on only if its column exists and projects themselves are on, so a
        ' stored 1 under disabled projects still displays as off.
        EnterProjectToggle.IsOn = projectColumnExists AndAlso
                                  isOn AndAlso
                                  VelratoProjectSettings.IsOn(GlobalSettingText(_hospitalGlobalRow, "EnterProject"))

        If ProgSettingColumnExists(ProjectBudgetAlertColumn) Then
            Dim alertMode As Integer = 0
            ' If the cached row lacks the column, alertMode stays 0, while a DBNull value defaults
            ' to 1.
            If _hospitalGlobalRow IsNot Nothing AndAlso _hospitalGlobalRow.Table.Columns.Contains(ProjectBudgetAlertColumn) Then
                Dim alertValue = _hospitalGlobalRow(ProjectBudgetAlertColumn)
                alertMode = If(IsDBNull(alertValue), 1, Convert.ToInt32(alertValue, Globalization.CultureInfo.InvariantCulture))
            End If

            ' Clamps the stored mode into the editor's three items, so a stored 5 becomes index 2
            ' and -1 becomes 0. Index -1 marks the column as missing, and the save relies on that.
            ProjectBudgetAlertEditor.SelectedIndex = Math.Max(0, Math.Min(2, alertMode))
        Else
            ProjectBudgetAlertEditor.SelectedIndex = -1
        End If

        ' Runs after both toggles are set, because enabling EnterProject and the alert editor
        ' depends on UseProjectsToggle's final state.
        RefreshProjectRequiredState()
        RefreshDimensionLicenceHint()

    End Sub

    ''' <summary>
    ''' Adds one sentence per dimension whose column exists but whose licence scope is missing to
    ''' the note label's original text. It is called from both the project refresh and the branch
    ''' refresh.
    ''' </summary>
    Private Sub RefreshDimensionLicenceHint()
        ' على النظام المخفف تُقفل مفاتيح الفروع/المشاريع - أوضح للمستخدم السبب.
        If DimensionsNoteLabel Is Nothing Then Return
        ' Caches the designer text on the first call, so later calls rebuild from it instead of
        ' appending the same sentences again.
        If _dimensionsNoteBase Is Nothing Then _dimensionsNoteBase = DimensionsNoteLabel.Text

        Dim locked As New List(Of String)
        If ProgSettingColumnExists("UseBranches") AndAlso Not VelratoModuleAccessService.ScopeAvailable("Branches") Then
            locked.Add("«تفعيل الفروع» يحتاج ترخيص إدارة الفروع")
        End If
        If ProgSettingColumnExists("UseProjects") AndAlso Not VelratoModuleAccessService.ScopeAvailable("Projects") Then
            locked.Add("«تفعيل المشاريع» يحتاج ترخيص المشاريع")
        End If

        ' With both scopes locked, the label becomes the base text, a space, the two messages
        ' joined by an Arabic comma, and a final full stop. With neither locked, it goes back to
        ' the base text.
        DimensionsNoteLabel.Text = If(locked.Count = 0, _dimensionsNoteBase,
                                      _dimensionsNoteBase & " " & String.Join("، ", locked) & ".")
    End Sub

    ''' <summary>
    ''' Keeps the project sub-controls consistent with UseProjectsToggle. It is called on load and
    ''' on every toggle change.
    ''' </summary>
    Private Sub RefreshProjectRequiredState()

        Dim entryColumnExists As Boolean = ProgSettingColumnExists("EnterProject")
        EnterProjectToggle.Enabled = entryColumnExists AndAlso UseProjectsToggle.Enabled AndAlso UseProjectsToggle.IsOn
        ' Switching projects off also clears EnterProject, so the save never writes EnterProject=1
        ' while projects are off.
        If Not UseProjectsToggle.IsOn Then
            EnterProjectToggle.IsOn = False
        End If

        Dim alertColumnExists As Boolean = ProgSettingColumnExists(ProjectBudgetAlertColumn)
        ProjectBudgetAlertEditor.Enabled = alertColumnExists AndAlso UseProjectsToggle.Enabled AndAlso UseProjectsToggle.IsOn
        ProjectBudgetAlertLabel.Enabled = ProjectBudgetAlertEditor.Enabled

    End Sub

    ''' <summary>
    ''' Any user change to the projects toggle re-evaluates which dependent project editors are
    ''' enabled.
    ''' </summary>
    Private Sub UseProjectsToggle_Toggled(sender As Object, e As EventArgs) Handles UseProjectsToggle.Toggled

        RefreshProjectRequiredState()

    End Sub

    ''' <summary>
    ''' Writes UseProjects first, verifies it, and only then writes EnterProject and the budget
    ''' alert mode, returning False at the first failure.
    ''' </summary>
    Private Function SaveProjectsGlobalValue() As Boolean

        If TelvaBexModule.OBJ.ToDec(ProgGroupNo.Text, Nothing) <> 0 Then Return True
        If Not ProgSettingColumnExists("UseProjects") Then Return True

        Dim useProjects As Integer = If(UseProjectsToggle.IsOn, 1, 0)

        TelvaBexModule.ERR = TelvaBexModule.OBJ.SqlCommand("UPDATE TblProgSetting SET UseProjects=" & useProjects & " WHERE ISNULL(ProgGroupNo,0)=0", False)
        If TelvaBexModule.ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", TelvaBexModule.ERR, "FrmSetting.SaveProjectsGlobalValue", Me, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' The stored value is checked through VelratoProjectSettings.IsEnabled() before the
        ' dependent columns are written. A mismatch stops the save before EnterProject and the
        ' alert mode are touched.
        If VelratoProjectSettings.IsEnabled() <> UseProjectsToggle.IsOn Then
            XtraMessageBox.Show("تعذر تأكيد حفظ إعداد المشاريع العام للشركة. تحقق من صف الإعدادات العامة لقاعدة البيانات ثم أعد الحفظ.",
                                "حفظ الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If ProgSettingColumnExists("EnterProject") Then
            ' Writes 0 whenever projects are off, even if the EnterProject toggle was left on.
            Dim enterProject As Integer = If(UseProjectsToggle.IsOn AndAlso EnterProjectToggle.IsOn, 1, 0)
            TelvaBexModule.ERR = TelvaBexModule.OBJ.SqlCommand("UPDATE TblProgSetting SET EnterProject=" & enterProject & " WHERE ISNULL(ProgGroupNo,0)=0", False)
            If TelvaBexModule.ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", TelvaBexModule.ERR, "FrmSetting.SaveProjectsGlobalValue", Me, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If

        ' A SelectedIndex of -1 means the column was missing at refresh time, so the alert mode is
        ' written only for indexes 0 to 2.
        If ProgSettingColumnExists(ProjectBudgetAlertColumn) AndAlso ProjectBudgetAlertEditor.SelectedIndex >= 0 Then
            TelvaBexModule.ERR = TelvaBexModule.OBJ.SqlCommand("UPDATE TblProgSetting SET ProjectBudgetAlertMode=" & ProjectBudgetAlertEditor.SelectedIndex & " WHERE ISNULL(ProgGroupNo,0)=0", False)
            If TelvaBexModule.ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", TelvaBexModule.ERR, "FrmSetting.SaveProjectsGlobalValue", Me, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Same pattern as the project refresh, but for branches, with no dependent controls beyond the
    ''' shared licence hint.
    ''' </summary>
    Private Sub RefreshBranchesSetting()

        Dim columnExists As Boolean = ProgSettingColumnExists("UseBranches")
        Dim scopeAvailable As Boolean = VelratoModuleAccessService.ScopeAvailable("Branches")

        UseBranchesToggle.Enabled = columnExists AndAlso TelvaBexModule.OBJ.ToDec(ProgGroupNo.Text, Nothing) = 0 AndAlso scopeAvailable
        ' Unlike the enabled state, the displayed value ignores the licence scope and the group,
        ' so an unlicensed company still sees its stored value.
        UseBranchesToggle.IsOn = columnExists AndAlso VelratoProjectSettings.IsOn(GlobalSettingText(_hospitalGlobalRow, "UseBranches"))

        If Not columnExists Then UseBranchesToggle.ToolTip = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة هذا الإعداد."
        If columnExists Then
            If Not scopeAvailable Then UseBranchesToggle.ToolTip = "يحتاج ترخيص إدارة الفروع."
        End If

        RefreshDimensionLicenceHint()

    End Sub

    ''' <summary>
    ''' Loads the order-workflow section: the main toggle, the limits, auto-permit, the receipt and
    ''' issue books, the work-order slice with its book and credit account, and the saved-state
    ''' flags.
    ''' </summary>
    Private Sub RefreshOrderWorkflowSetting()

        ' All three workflow columns must exist, otherwise the whole section is treated as
        ' unavailable and the numeric editors show 0.
        Dim columnExists As Boolean = ProgSettingColumnExists("UseOrderWorkflow") AndAlso
                                      ProgSettingColumnExists("OrderApprovalLimit") AndAlso
                                      ProgSettingColumnExists("PurchaseVarianceTolerance")
        Dim stoppedByBranch = columnExists AndAlso TelvaBexModule.OBJ.ToDec(ProgGroupNo.Text, Nothing) = 0
        ' stoppedByBranch is true when the columns exist and the form is on group zero, and it
        ' drives both this toggle and the setup button.
        OrderWorkflowToggle.Enabled = stoppedByBranch
        OrderWorkflowToggle.IsOn = columnExists AndAlso
                                   VelratoProjectSettings.IsOn(GlobalSettingText(_hospitalGlobalRow, "UseOrderWorkflow"))
        OrderApprovalLimitEditor.EditValue = If(columnExists, TelvaBexModule.OBJ.ToDec(GlobalSettingText(_hospitalGlobalRow, "OrderApprovalLimit"), Nothing), 0D)
        PurchaseVarianceEditor.EditValue = If(columnExists, TelvaBexModule.OBJ.ToDec(GlobalSettingText(_hospitalGlobalRow, "PurchaseVarianceTolerance"), Nothing), 0D)
        If Not columnExists Then
            OrderWorkflowToggle.ToolTip = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة هذا الإعداد."
        End If
        ' الاعتماد التلقائي: الافتراضي مفعّل في قاعدة الشركة إن لم يُضبط بعد.
        Dim autoPermitText = GlobalSettingText(_hospitalGlobalRow, "OrderAutoPermit")
        ' An empty or blank stored value counts as checked, so auto-permit defaults to on until it
        ' is saved explicitly.
        OrderAutoPermitCheck.Checked = autoPermitText.Trim = "" OrElse VelratoProjectSettings.IsOn(autoPermitText)

        ' The permit-book IDs are read only when the extra sheet columns exist. Otherwise 0 is
        ' passed, which clears both book fields.
        Dim permitBooksColumnExists = columnExists AndAlso
                                      ProgSettingColumnExists("OrderReceiptInvoiceSheet") AndAlso
                                      ProgSettingColumnExists("OrderIssueInvoiceSheet")
        LoadOrderPermitBook(OrderReceiptBookID, OrderReceiptBookName,
            If(permitBooksColumnExists, CLng(TelvaBexModule.OBJ.ToDec(GlobalSettingText(_hospitalGlobalRow, "OrderReceiptInvoiceSheet"), Nothing)), 0L))
        LoadOrderPermitBook(OrderIssueBookID, OrderIssueBookName,
            If(permitBooksColumnExists, CLng(TelvaBexModule.OBJ.ToDec(GlobalSettingText(_hospitalGlobalRow, "OrderIssueInvoiceSheet"), Nothing)), 0L))

        ' دورة أوامر الشغل شريحة داخل الرفق 1 + للأنشطة الإنتاجية (2/3) فقط.
        Dim workOrderColumnExists = columnExists AndAlso
                                    ProgSettingColumnExists("UseOrderWorkOrder") AndAlso
                                    ProgSettingColumnExists("OrderProductionValuation") AndAlso
                                    ProgSettingColumnExists("OrderProductionCreditTree") AndAlso
                                    ProgSettingColumnExists("OrderProductionSheet")
        ' Work orders are allowed only when all work-order columns exist, a global row is loaded,
        ' and the global system type is 2 or 3.
        _orderWorkOrderAllowed = workOrderColumnExists AndAlso Not IsNothing(_hospitalGlobalRow) AndAlso
                                 (ReadGlobalSystemType() = 2 OrElse ReadGlobalSystemType() = 3)
        OrderWorkOrderToggle.IsOn = workOrderColumnExists AndAlso
                                    VelratoProjectSettings.IsOn(GlobalSettingText(_hospitalGlobalRow, "UseOrderWorkOrder"))
        ' Only a stored valuation of 2 selects the second item (index 1). Any other value,
        ' including an empty one, selects index 0.
        OrderProductionValuationEditor.SelectedIndex = If(TelvaBexModule.OBJ.ToDec(GlobalSettingText(_hospitalGlobalRow, "OrderProductionValuation"), Nothing) = 2D, 1, 0)
        LoadOrderPermitBook(OrderProductionBookID, OrderProductionBookName,
                            If(workOrderColumnExists, CLng(TelvaBexModule.OBJ.ToDec(GlobalSettingText(_hospitalGlobalRow, "OrderProductionSheet"), Nothing)), 0L))
        LoadOrderProductionCredit(CLng(TelvaBexModule.OBJ.ToDec(GlobalSettingText(_hospitalGlobalRow, "OrderProductionCreditTree"), Nothing)))
        ' Enables or disables the editors only after every value above has been loaded, because it
        ' reads the final toggle states.
        RefreshOrderWorkflowEditors()
        OrderWorkflowSetupButton.Enabled = stoppedByBranch AndAlso FrmOrderWorkflowSetupWizard.CanUse()
        ApplyOrderLegacyLinkRow()
        ' Captures both toggle states exactly as loaded from the global row.
        _orderWorkflowSavedOn = OrderWorkflowToggle.IsOn
        _orderWorkOrderSavedOn = OrderWorkOrderToggle.IsOn

    End Sub

    ''' <summary>
    ''' The legacy-link button is hidden without the licence, and when it is visible it is clickable
    ''' only on group zero.
    ''' </summary>
    Private Sub ApplyOrderLegacyLinkRow()

        ' الزر يظهر فقط عند تثبيت الترخيص.
        Dim licensed As Boolean = FrmOrderLegacyLink.CanUse()
        OrderLegacyLinkButton.Visible = licensed
        OrderLegacyLinkButton.Enabled = licensed AndAlso TelvaBexModule.OBJ.ToDec(ProgGroupNo.Text, Nothing) = 0

    End Sub

    Private Sub OrderLegacyLinkButton_Click(sender As Object, e As EventArgs) Handles OrderLegacyLinkButton.Click

        ' Checks the enabled state and the licence again, since either can change between the
        ' refresh and the click.
        If Not OrderLegacyLinkButton.Enabled OrElse Not FrmOrderLegacyLink.CanUse() Then Return

        ' The dialog is modal, owned by this form, and disposed when the Using block ends.
        Using dialog As New FrmOrderLegacyLink()
            VelratoFormPlacement.CenterOnOwner(dialog, Me, False)
            dialog.ShowDialog(Me)
        End Using

    End Sub

    ''' <summary>
    ''' Recomputes the enabled state of every order-workflow editor, along with the note text and
    ''' its colour.
    ''' </summary>
    Private Sub RefreshOrderWorkflowEditors()

        ' The workflow counts as on only if the toggle is also enabled, so a stored on-value under
        ' a non-zero group still locks the editors.
        Dim workflowOn As Boolean = OrderWorkflowToggle.Enabled AndAlso OrderWorkflowToggle.IsOn
        Dim sheetsColumnOk As Boolean = ProgSettingColumnExists("OrderReceiptInvoiceSheet") AndAlso
                                        ProgSettingColumnExists("OrderIssueInvoiceSheet")

        OrderApprovalLimitEditor.Enabled = workflowOn
        PurchaseVarianceEditor.Enabled = workflowOn
        OrderApprovalLimitLabel.Enabled = workflowOn
        PurchaseVarianceLabel.Enabled = workflowOn
        OrderAutoPermitCheck.Enabled = workflowOn

        For Each item As Control In New Control() {OrderReceiptBookName, OrderIssueBookName,
                                                   OrderReceiptBookLabel, OrderIssueBookLabel}
            ' The book controls also need the sheet columns, so an older schema keeps them
            ' disabled even when the workflow is on.
            item.Enabled = workflowOn AndAlso sheetsColumnOk
        Next

        ' دورة أوامر الشغل: الشريحة الإنتاجية (للأنشطة 2/3) بدفاترها وشجرتها.
        OrderWorkOrderToggle.Enabled = _orderWorkOrderAllowed AndAlso
                                       TelvaBexModule.OBJ.ToDec(ProgGroupNo.Text, Nothing) = 0
        ' The tooltip is set only when work orders are not allowed.
        If Not _orderWorkOrderAllowed Then
            OrderWorkOrderToggle.ToolTip = "لشركات النشاط الصناعي (النشاط: صناعي أو تجاري-صناعي) فقط."
        End If

        ' Production controls require the main workflow, an enabled work-order toggle, and that
        ' toggle switched on.
        Dim workOrderOn As Boolean = workflowOn AndAlso
                                     OrderWorkOrderToggle.Enabled AndAlso OrderWorkOrderToggle.IsOn
        For Each item As Control In New Control() {OrderProductionValuationLabel, OrderProductionValuationEditor,
                                                   OrderProductionBookName, OrderProductionBookLabel,
                                                   OrderProductionCreditName, OrderProductionCreditLabel}
            item.Enabled = workOrderOn
        Next

        ' تنبيهات مرحلية قصيرة: توقف الرفق 1، أو سبب تعذر تشغيل الدورة الإنتاجية.
        Dim workOrderBlocked As Boolean = OrderWorkOrderToggle.Enabled AndAlso
                                          OrderWorkOrderToggle.IsOn AndAlso Not workflowOn
        OrderWorkflowNoteLabel.Text = If(workOrderBlocked,
            OrderWorkOrderNeedsCycleNote, OrderWorkflowDefaultNote)
        OrderWorkflowNoteLabel.Appearance.ForeColor =
            If(workOrderBlocked, DevExpress.LookAndFeel.DXSkinColors.ForeColors.Warning, System.Drawing.Color.Empty)

    End Sub

    ''' <summary>
    ''' Shared, so it touches only the editors passed in. A sheetId of 0 or less skips the lookup
    ''' and leaves the name empty.
    ''' </summary>
    Private Shared Sub LoadOrderPermitBook(idEditor As DevExpress.XtraEditors.TextEdit,
                                           nameEditor As DevExpress.XtraEditors.ComboBoxEdit,
                                           sheetId As Long)

        ' اسم الدفتر يُقرأ من TblSheet مباشرة ليُعرض حتى خارج المرشحين (دفتر
        ' يتيمة). دفتر محذوف يُفرغ الخانتين ليدعو الواجهة لاختيار دفتر سليم.
        Dim sheetName As String = String.Empty
        If sheetId > 0 Then
            Dim tableName As DataTable =
                TelvaBexModule.OBJ.GetDataTable("SELECT TOP(1) ISNULL(SheetName,N'') AS SheetName FROM TblSheet " &
                                                  "WHERE SheetID=" & sheetId.ToString(Globalization.CultureInfo.InvariantCulture) &
                                                  " AND ISNULL(Del,0)<>1")
            ' Any result other than exactly one live row, including a null table, is treated as a
            ' missing or deleted book and resets the ID.
            If tableName IsNot Nothing AndAlso tableName.Rows.Count = 1 Then
                sheetName = Convert.ToString(tableName.Rows(0).Item(0)).Trim
            Else
                sheetId = 0
            End If
        End If

        ' A negative ID is shown as 0. For example, sheetId 15 that is deleted in TblSheet ends as
        ' "0" with an empty name.
        idEditor.Text = Math.Max(0L, sheetId).ToString(Globalization.CultureInfo.InvariantCulture)
        nameEditor.Text = sheetName

    End Sub

    ''' <summary>
    ''' Mirrors LoadOrderPermitBook for the production credit account in TblTree, writing straight
    ''' to this form's credit editors.
    ''' </summary>
    Private Sub LoadOrderProductionCredit(treeId As Long)

        ' الجهة الدائنة للدورة الإنتاجية (TblTree) - يُقرأ اسمها مباشرة ليُعرض
        ' خارج قائمة الاختيار.
        Dim treeName As String = String.Empty
        If treeId > 0 Then
            Dim table As DataTable =
                TelvaBexModule.OBJ.GetDataTable("SELECT TOP(1) ISNULL(TreeName,N'') AS TreeName FROM TblTree " &
                    "WHERE TreeID=" & treeId.ToString(Globalization.CultureInfo.InvariantCulture) & " AND ISNULL(Del,0)<>1")
            If table IsNot Nothing AndAlso table.Rows.Count = 1 Then
                treeName = Convert.ToString(table.Rows(0).Item(0)).Trim
            Else
                treeId = 0
            End If
        End If

        OrderProductionCreditID.Text = Math.Max(0L, treeId).ToString(Globalization.CultureInfo.InvariantCulture)
        OrderProductionCreditName.Text = treeName

    End Sub

    ''' <summary>
    ''' Opens FrmSearch with the candidate books for the given invoice type, and copies the chosen
    ''' ID and name into the editors.
    ''' </summary>
    Private Sub PickOrderPermitBook(idEditor As DevExpress.XtraEditors.TextEdit,
                                    nameEditor As DevExpress.XtraEditors.ComboBoxEdit,
                                    invoiceType As Integer,
                                    caption As String)

        ' اختيار دفتر من نافذة البحث الموحدة.
        If Not nameEditor.Enabled Then Return

        Using picker As New FrmSearch()
            picker.Query = VelratoOrderWorkflowSettings.PermitInvoiceBookCandidatesSql(invoiceType)
            picker.Text = caption
            picker.GridView1.Columns.ColumnByName("colName").Caption = caption
            picker.ShowDialog(Me)
            ' A returned number of 0 means nothing was chosen, so the editors keep their values.
            If picker.ReturnedNo = 0 Then Return

            Dim previous = idEditor.Text
            idEditor.Text = picker.ReturnedNo.ToString(Globalization.CultureInfo.InvariantCulture)
            nameEditor.Text = picker.ReturnedName
            ' The form is marked as edited only when the ID actually changed, so picking the same
            ' book again leaves the save state alone.
            If previous <> idEditor.Text Then SaveStatus.ReportEdited()
        End Using

    End Sub

    ''' <summary>
    ''' Shared by the receipt and issue combos. The sender decides which ID editor and which invoice
    ''' type are used.
    ''' </summary>
    Private Sub OrderPermitBook_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) _
        Handles OrderReceiptBookName.ButtonClick, OrderIssueBookName.ButtonClick

        Dim isReceipt As Boolean = (sender Is OrderReceiptBookName)
        Dim idEditor = If(isReceipt, OrderReceiptBookID, OrderIssueBookID)
        Dim nameEditor = If(isReceipt, OrderReceiptBookName, OrderIssueBookName)

        ' The delete button clears the selection to ID "0" and an empty name, and marks the click
        ' so the Click handler that follows ignores it.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            If idEditor.Text <> "0" Then SaveStatus.ReportEdited()
            idEditor.Text = "0"
            nameEditor.Text = String.Empty
            Return
        End If

        ' Receipt books use invoice type 2 and issue books use type 1.
        PickOrderPermitBook(idEditor, nameEditor, If(isReceipt, 2, 1),
                            If(isReceipt, "دفتر فواتير الاستلام", "دفتر فواتير التسليم"))

    End Sub

    Private Sub OrderPermitBook_Click(sender As Object, e As EventArgs) _
        Handles OrderReceiptBookName.Click, OrderIssueBookName.Click

        ' Skips the click that the delete button has already handled, then opens the same picker
        ' as the drop-down button.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        OrderPermitBook_ButtonClick(sender, Nothing)

    End Sub

    Private Sub OrderPermitBook_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles OrderReceiptBookName.KeyDown, OrderIssueBookName.KeyDown

        Dim isReceipt As Boolean = (sender Is OrderReceiptBookName)
        ' Delete or Backspace clears the book just like the delete button. Up, Down or Enter open
        ' the picker, and both paths suppress the key's default handling.
        If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
            Dim idEditor = If(isReceipt, OrderReceiptBookID, OrderIssueBookID)
            If idEditor.Text <> "0" Then SaveStatus.ReportEdited()
            idEditor.Text = "0"
            If isReceipt Then OrderReceiptBookName.Text = String.Empty Else OrderIssueBookName.Text = String.Empty
            e.Handled = True
        ElseIf e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Enter Then
            OrderPermitBook_ButtonClick(sender, Nothing)
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Checks that at least one candidate book exists before opening the search, and shows guidance
    ''' when there is none.
    ''' </summary>
    Private Sub PickOrderProductionBook()

        ' دفتر الاستلام المعتمد للدورة الإنتاجية (إذن استلام داخل الدورة فقط).
        ' أوضح: إن لم يكن للشركة دفتر استلام داخل الدورة، تُرشد واجهة الدفاتر
        ' بدل ترك المستخدم أمام نافذة بحث فارغة بلا سبب ظاهر.
        If Not OrderProductionBookName.Enabled Then Return

        Dim candidates =
            TelvaBexModule.OBJ.GetDataTable(VelratoOrderWorkflowSettings.ProductionBookCandidatesSql())
        ' A null table is not treated as empty, so in that case the picker opens anyway.
        If candidates IsNot Nothing AndAlso candidates.Rows.Count = 0 Then
            XtraMessageBox.Show(Me,
                "لا يوجد دفتر «إذن استلام» داخل دورة الأوامر." & ControlChars.NewLine &
                "افتح «الدفاتر»، واختر دفتر إذن الاستلام الذي تستلم فيه الإنتاج، وفي تبويب «دورة الأوامر» شغّل «داخل دورة الأوامر» واحفظ، ثم عد إلى هنا.",
                "دفتر استلام الإنتاج", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Using picker As New FrmSearch()
            ' The same candidate query is run again inside the picker, so the count check and the
            ' list shown come from separate reads.
            picker.Query = VelratoOrderWorkflowSettings.ProductionBookCandidatesSql()
            picker.Text = "دفتر استلام الإنتاج"
            picker.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
            picker.ShowDialog(Me)
            If picker.ReturnedNo = 0 Then Return
            Dim previous = OrderProductionBookID.Text
            OrderProductionBookID.Text = picker.ReturnedNo.ToString(Globalization.CultureInfo.InvariantCulture)
            OrderProductionBookName.Text = picker.ReturnedName
            If previous <> OrderProductionBookID.Text Then SaveStatus.ReportEdited()
        End Using

    End Sub

    ''' <summary>
    ''' Picks the production credit account from the account tree. Selection is not limited to leaf
    ''' accounts, because ChildOnly is False.
    ''' </summary>
    Private Sub PickOrderProductionCredit()

        ' الجهة الدائنة للدورة الإنتاجية: بحث شفاف في شجرة الحسابات.
        If Not OrderProductionCreditName.Enabled Then Return

        Using picker As New FrmSearchTree()
            ' TreeID=TreeID holds for every row with a non-null TreeID, so the whole tree is
            ' listed. Each row carries its parent's number and name, or its own name when it has
            ' no parent.
            picker.SQLQuery = "SELECT *, ISNULL( (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName FROM TblTree a WHERE TreeID=TreeID "
            picker.ChildOnly = False
            picker.ShowDialog()
            ' A TreeID of 0 means the user closed the picker without choosing an account.
            If picker.TreeID = 0 Then Return
            Dim previous = OrderProductionCreditID.Text
            OrderProductionCreditID.Text = picker.TreeID.ToString(Globalization.CultureInfo.InvariantCulture)
            OrderProductionCreditName.Text = picker.TreeName
            If previous <> OrderProductionCreditID.Text Then SaveStatus.ReportEdited()
        End Using

    End Sub

    ''' <summary>
    ''' Shared by the production book and credit combos. The delete button clears through
    ''' ClearOrderProductionPick, and any other button opens the picker that matches the sender.
    ''' </summary>
    Private Sub OrderProductionPick_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) _
        Handles OrderProductionBookName.ButtonClick, OrderProductionCreditName.ButtonClick

        ' The Click and KeyDown handlers pass Nothing for e, so the null check lets those calls
        ' reach the picker.
        If e IsNot Nothing AndAlso VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ClearOrderProductionPick(sender)
            Return
        End If

        If sender Is OrderProductionBookName Then PickOrderProductionBook() Else PickOrderProductionCredit()

    End Sub

    Private Sub OrderProductionPick_Click(sender As Object, e As EventArgs) _
        Handles OrderProductionBookName.Click, OrderProductionCreditName.Click

        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        OrderProductionPick_ButtonClick(sender, Nothing)

    End Sub

    ''' <summary>
    ''' Gives the production combos the same keyboard behaviour as the permit-book combos: the clear
    ''' keys empty the field, and the navigation keys open the picker.
    ''' </summary>
    Private Sub OrderProductionPick_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles OrderProductionBookName.KeyDown, OrderProductionCreditName.KeyDown

        If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
            ClearOrderProductionPick(sender)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Enter Then
            OrderProductionPick_ButtonClick(sender, Nothing)
            e.Handled = True
        End If

    End Sub

End Class
