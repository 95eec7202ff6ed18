' Loads and saves the company-wide program settings in TblProgSetting for the settings form.
' Refresh methods set each toggle's visibility, enablement and state from the loaded global row
' and from which setting columns exist. Save methods write the toggles back, usually to the global
' row only (ProgGroupNo null or 0), and only while the form is editing that row. Each save returns
' True for "nothing to do" or success, and returns False after showing a warning, so the caller
' can stop at the first False. Several saves re-read the setting after the UPDATE and compare it
' with the toggle to confirm the write took effect. The Load handler checks permission, loads the
' global row into the controls under a loading flag, and exits early on any load failure.
Imports DevExpress.XtraEditors

Partial Public Class FrmSetting
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Resets the production book pick or the production credit pick to the unselected state. Any
    ''' sender other than OrderProductionBookName clears the credit pair. An edit is reported only
    ''' when the ID was not already "0", so clearing an empty pick does not mark the form as
    ''' changed.
    ''' </summary>
    Private Sub ClearOrderProductionPick(sender As Object)
        Dim book As Boolean = (sender Is OrderProductionBookName)
        Dim txt = If(book, OrderProductionBookID, OrderProductionCreditID)
        If txt.Text <> "0" Then SaveStatus.ReportEdited()
        txt.Text = "0"
        If book Then
            OrderProductionBookName.Text = String.Empty
        Else
            OrderProductionCreditName.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both toggles, so the dependent editors are recomputed whichever toggle
    ''' changes.
    ''' </summary>
    Private Sub OrderWorkflowToggle_Toggled(sender As Object, e As EventArgs) Handles OrderWorkflowToggle.Toggled, OrderWorkOrderToggle.Toggled
        RefreshOrderWorkflowEditors()
    End Sub

    ''' <summary>
    ''' Does nothing when no main form is open. Otherwise it reapplies the current user's role and
    ''' rebuilds the workspace catalog, so the open main form reflects the saved workflow settings.
    ''' </summary>
    Private Sub RefreshOrderWorkflowRibbonOnMainForm()
        Dim main = GetOpenMainForm()
        If main IsNot Nothing Then
            main.SetUserRole(CLng(OBJ.ToDec(User)))
            main.RefreshWorkspaceCatalog()
        End If
    End Sub

    ''' <summary>
    ''' Writes the order workflow settings in up to three UPDATEs on the global row. Each UPDATE is
    ''' guarded by column checks, so a database that lacks some columns skips those parts instead of
    ''' failing. The method returns True without writing when a group row is being edited or when
    ''' any of the three base columns is missing.
    ''' </summary>
    Private Function SaveOrderWorkflowGlobalValue() As Boolean
        If OBJ.ToDec(ProgGroupNo.Text) <> 0 Then Return True
        If Not ProgSettingColumnExists("UseOrderWorkflow") OrElse
           Not ProgSettingColumnExists("OrderApprovalLimit") OrElse
           Not ProgSettingColumnExists("PurchaseVarianceTolerance") Then Return True
        ' The approval limit is floored at 0, and the tolerance is clamped to 0..100, so 135 is
        ' stored as 100 and -5 as 0. InvariantCulture keeps '.' as the decimal separator in the
        ' SQL text, so 12.5 is never emitted as "12,5".
        Dim limit = Math.Max(0D, CDec(OBJ.ToDec(OrderApprovalLimitEditor.EditValue)))
        Dim variance = Math.Min(100D, Math.Max(0D, CDec(OBJ.ToDec(PurchaseVarianceEditor.EditValue))))
        ' The OrderAutoPermit assignment is appended only when its column exists. Otherwise the
        ' empty string leaves the statement valid.
        Dim permitClause = If(ProgSettingColumnExists("OrderAutoPermit"),
                              ", OrderAutoPermit=" & If(OrderAutoPermitCheck.Checked, 1, 0), "")
        ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET UseOrderWorkflow=" & If(OrderWorkflowToggle.IsOn, 1, 0) &
                             ", OrderApprovalLimit=" & limit.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                             ", PurchaseVarianceTolerance=" & variance.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                             permitClause &
                             " WHERE ISNULL(ProgGroupNo,0)=0", False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.SaveOrderWorkflowGlobalValue", Me, MessageBoxIcon.Warning)
            Return False
        End If
        ' The two invoice-sheet columns are written together, and only when both exist.
        ' PermitInvoiceBookValueSql supplies each SQL value fragment from the book ID.
        If ProgSettingColumnExists("OrderReceiptInvoiceSheet") AndAlso
           ProgSettingColumnExists("OrderIssueInvoiceSheet") Then
            Dim receiptBook = CLng(OBJ.ToDec(OrderReceiptBookID.Text))
            Dim issueBook = CLng(OBJ.ToDec(OrderIssueBookID.Text))
            ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET OrderReceiptInvoiceSheet=" &
                                 VelratoOrderWorkflowSettings.PermitInvoiceBookValueSql(receiptBook, 2) &
                                 ", OrderIssueInvoiceSheet=" &
                                 VelratoOrderWorkflowSettings.PermitInvoiceBookValueSql(issueBook, 1) &
                                 " WHERE ISNULL(ProgGroupNo,0)=0", False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.SaveOrderWorkflowGlobalValue", Me, MessageBoxIcon.Warning)
                Return False
            End If
        End If
        If ProgSettingColumnExists("UseOrderWorkOrder") AndAlso
           ProgSettingColumnExists("OrderProductionValuation") AndAlso
           ProgSettingColumnExists("OrderProductionCreditTree") AndAlso
           ProgSettingColumnExists("OrderProductionSheet") Then
            Dim productionBook = CLng(OBJ.ToDec(OrderProductionBookID.Text))
            Dim productionCredit = CLng(OBJ.ToDec(OrderProductionCreditID.Text))
            ' A positive credit ID is written as a subquery that yields the TreeID only if that
            ' account exists in TblTree and is not marked Del=1. A deleted or unknown account
            ' therefore stores NULL rather than the raw ID. A zero or negative ID writes NULL
            ' directly.
            Dim productionCreditSql = If(productionCredit > 0,
                "(SELECT TOP(1) TreeID FROM TblTree WHERE TreeID=" & productionCredit.ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND ISNULL(Del,0)<>1)",
                "NULL")
            ' Valuation is stored as 2 when the second editor item is selected and as 1 otherwise.
            ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET UseOrderWorkOrder=" & If(OrderWorkOrderToggle.IsOn, 1, 0) &
                                 ", OrderProductionValuation=" & If(OrderProductionValuationEditor.SelectedIndex = 1, "2", "1") &
                                 ", OrderProductionSheet=" & VelratoOrderWorkflowSettings.ProductionBookValueSql(productionBook) &
                                 ", OrderProductionCreditTree=" & productionCreditSql &
                                 " WHERE ISNULL(ProgGroupNo,0)=0", False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.SaveOrderWorkflowGlobalValue", Me, MessageBoxIcon.Warning)
                Return False
            End If
        End If
        ' The cache is invalidated so that IsEnabled re-reads the stored value. An empty ERR does
        ' not prove that a row matched the WHERE clause, so a mismatch with the toggle is treated
        ' as a failed save.
        VelratoOrderWorkflowSettings.Invalidate()
        If VelratoOrderWorkflowSettings.IsEnabled(Nothing) <> OrderWorkflowToggle.IsOn Then
            XtraMessageBox.Show("تعذر تأكيد حفظ إعداد دورة الأوامر العام للشركة. تحقق من صف الإعدادات العامة لقاعدة البيانات ثم أعد الحفظ.", "حفظ الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Ignores the click while the button is disabled. The wizard is disposed by Using, and
    ''' visibility is refreshed only when the wizard ends with OK.
    ''' </summary>
    Private Sub OrderWorkflowSetupButton_Click(sender As Object, e As EventArgs) Handles OrderWorkflowSetupButton.Click
        If Not OrderWorkflowSetupButton.Enabled Then Exit Sub
        Using wizard = New FrmOrderWorkflowSetupWizard()
            If wizard.ShowDialog(Me) = DialogResult.OK Then
                RefreshHospitalBootstrapVisibility()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The toggle is hidden and disabled here whatever the column state. Its IsOn follows the
    ''' stored value only when the column exists and is false otherwise.
    ''' </summary>
    Private Sub RefreshDocumentClassificationSetting()
        Dim available = ProgSettingColumnExists("DocumentClassificationEnabled")
        DocumentClassificationToggle.Visible = False
        DocumentClassificationToggle.Enabled = False
        DocumentClassificationToggle.IsOn = available AndAlso
            VelratoProjectSettings.IsOn(GlobalSettingText(_hospitalGlobalRow, "DocumentClassificationEnabled"))
        If Not available Then
            DocumentClassificationToggle.ToolTip = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة هذا الإعداد."
        End If
    End Sub

    Private Sub RefreshClassicShellSetting()
        ' The toggle is shown only when SystemTypeName equals VelratoName, ignoring case. It is
        ' editable only when the column also exists and CurrentUserNumber is 0.
        Dim classicProgram = String.Equals(Convert.ToString(SystemTypeName), Convert.ToString(VelratoName), StringComparison.OrdinalIgnoreCase)
        Dim available = ProgSettingColumnExists("SilaClassicShell")

        ClassicShellToggle.Visible = classicProgram
        ClassicShellToggle.Enabled = classicProgram AndAlso
                                     available AndAlso
                                     VelratoWorkspaceAuthorizationService.CurrentUserNumber() = 0

        ' IsOn is true when the stored choice (0, 1 or 2), resolved against the automatic default,
        ' comes out as Workspace.
        ClassicShellToggle.IsOn =
            VelratoMainShellModeResolver.ResolveChoice(StoredShellChoice(),
                                                    VelratoMainShellModeResolver.AutomaticWorkspace()) =
            SilaMainShellMode.Workspace

        If Not available Then
            ClassicShellToggle.ToolTip = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة هذا الإعداد."
        End If
    End Sub

    ''' <summary>
    ''' Returns only 1 or 2 as stored. A missing column, blank, non-numeric or any other number
    ''' gives 0, so " 2 " returns 2 and "3" returns 0. Appending "" turns a Nothing result into an
    ''' empty string before Trim.
    ''' </summary>
    Private Function StoredShellChoice() As Long
        If Not ProgSettingColumnExists("SilaClassicShell") Then
            Return 0
        End If

        Dim storedChoice As Long
        If Long.TryParse((GlobalSettingText(_hospitalGlobalRow, "SilaClassicShell") & "").Trim(),
                         storedChoice) AndAlso
           (storedChoice = 1 OrElse storedChoice = 2) Then
            Return storedChoice
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Runs only from the global row and copies its HideTreeMelsavel value to every group row
    ''' (ProgGroupNo not 0). Group rows already holding that value are left untouched, and a null
    ''' counts as 0 through ISNULL.
    ''' </summary>
    Private Function SaveHideTreeMelsavelForAllGroups() As Boolean
        If OBJ.ToDec(ProgGroupNo.Text) <> 0 Then Return True
        If Not ProgSettingColumnExists("HideTreeMelsavel") Then Return True
        ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET HideTreeMelsavel=" & If(HideTreeMelsavel.IsOn, 1, 0) &
                             " WHERE ISNULL(ProgGroupNo,0)<>0 AND ISNULL(HideTreeMelsavel,0)<>" & If(HideTreeMelsavel.IsOn, 1, 0), False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.SaveHideTreeMelsavelForAllGroups", Me, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Saves only for the matching system type, when the column exists, and when CurrentUserNumber
    ''' is 0. These are the same conditions that enable the toggle in RefreshClassicShellSetting.
    ''' </summary>
    Private Function SaveClassicShellGlobalValue() As Boolean
        If Not String.Equals(Convert.ToString(SystemTypeName),
                             Convert.ToString(VelratoName),
                             StringComparison.OrdinalIgnoreCase) Then Return True
        If Not ProgSettingColumnExists("SilaClassicShell") Then Return True
        If VelratoWorkspaceAuthorizationService.CurrentUserNumber() <> 0 Then Return True

        Dim automaticWorkspace = VelratoMainShellModeResolver.AutomaticWorkspace()
        ' Stores 0 when the toggle matches the automatic default, meaning "follow automatic".
        ' Otherwise it stores 2 for on and 1 for off. With automatic True, on gives 0 and off
        ' gives 1; with automatic False, on gives 2 and off gives 0.
        Dim choice As Long = If(ClassicShellToggle.IsOn = automaticWorkspace,
                                0L,
                                If(ClassicShellToggle.IsOn, 2L, 1L))
        ' Skips the write when the encoded choice already equals the stored one.
        If choice = StoredShellChoice() Then Return True

        ' This UPDATE has no WHERE clause, so the value is written to every TblProgSetting row,
        ' group rows included.
        ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET SilaClassicShell=" &
                             choice.ToString(System.Globalization.CultureInfo.InvariantCulture),
                             False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                                                  ERR,
                                                  "FrmSetting.SaveClassicShellGlobalValue",
                                                  Me,
                                                  MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes only when the toggle differs from the stored value on the global row. Turning the
    ''' setting off needs no confirmation.
    ''' </summary>
    Private Function SaveDocumentClassificationGlobalValue() As Boolean
        If Not DocumentClassificationToggle.Visible Then Return True
        If OBJ.ToDec(ProgGroupNo.Text) <> 0 Then Return True
        If Not ProgSettingColumnExists("DocumentClassificationEnabled") Then Return True
        Dim previous = VelratoProjectSettings.IsOn(GlobalSettingText(_hospitalGlobalRow, "DocumentClassificationEnabled"))
        If DocumentClassificationToggle.IsOn = previous Then Return True
        If DocumentClassificationToggle.IsOn Then
            If XtraMessageBox.Show(Me,
                "تفعيل سرية المستندات يضيف خيار «السرية» إلى الفواتير والإيصالات والقيود والسندات، ولا يرى المستند السري إلا من أُعطي صلاحيته." & Environment.NewLine &
                "يُطبَّق بعد خروج كل المستخدمين ودخولهم من جديد، ويصبح اعتماد المستندات على أكثر من جهاز في الوقت نفسه أبطأ قليلًا." & Environment.NewLine & Environment.NewLine &
                "هل تريد التفعيل؟",
                "سرية المستندات", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                ' When the user declines, the toggle is reverted and True is returned, so the
                ' remaining saves still run and nothing is written for this setting.
                DocumentClassificationToggle.IsOn = False
                Return True
            End If
        End If
        ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET DocumentClassificationEnabled=" & If(DocumentClassificationToggle.IsOn, 1, 0) &
                             " WHERE ISNULL(ProgGroupNo,0)=0", False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.SaveDocumentClassificationGlobalValue", Me, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes UseBranches to the global row, then confirms the write by comparing
    ''' VelratoBranchSettings.IsEnabled with the toggle.
    ''' </summary>
    Private Function SaveBranchesGlobalValue() As Boolean
        If OBJ.ToDec(ProgGroupNo.Text) <> 0 Then Return True
        If Not ProgSettingColumnExists("UseBranches") Then Return True
        Dim enabled = If(UseBranchesToggle.IsOn, 1, 0)
        ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET UseBranches=" & enabled & " WHERE ISNULL(ProgGroupNo,0)=0", False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.SaveBranchesGlobalValue", Me, MessageBoxIcon.Warning)
            Return False
        End If
        If VelratoBranchSettings.IsEnabled() <> UseBranchesToggle.IsOn Then
            XtraMessageBox.Show("تعذر تأكيد حفظ إعداد الفروع العام للشركة. تحقق من صف الإعدادات العامة لقاعدة البيانات ثم أعد الحفظ.", "حفظ الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only the global row (ProgGroupNo 0) may change this setting.
    ''' </summary>
    Private Sub RefreshCostCentersSetting()
        Dim available = ProgSettingColumnExists("UseCostCenters")
        UseCostCentersToggle.Enabled = available AndAlso OBJ.ToDec(ProgGroupNo.Text) = 0
        ' This flag is true only when the column holds a non-blank value that
        ' VelratoProjectSettings.IsOn reports as off. The toggle is therefore on for a missing
        ' row, a missing column, a blank value or an "on" value, so cost centers default to on.
        Dim costCentersEnabled = _hospitalGlobalRow IsNot Nothing AndAlso
                                 _hospitalGlobalRow.Table.Columns.Contains("UseCostCenters") AndAlso
                                 Not String.IsNullOrWhiteSpace(GlobalSettingText(_hospitalGlobalRow, "UseCostCenters")) AndAlso
                                 Not VelratoProjectSettings.IsOn(GlobalSettingText(_hospitalGlobalRow, "UseCostCenters"))
        UseCostCentersToggle.IsOn = Not costCentersEnabled
        If Not available Then
            UseCostCentersToggle.ToolTip = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة هذا الإعداد."
        End If
    End Sub

    ''' <summary>
    ''' Writes UseCostCenters to the global row, then confirms the write through
    ''' SilaCostCenterSettings.IsEnabled.
    ''' </summary>
    Private Function SaveCostCentersGlobalValue() As Boolean
        If OBJ.ToDec(ProgGroupNo.Text) <> 0 Then Return True
        If Not ProgSettingColumnExists("UseCostCenters") Then Return True
        Dim enabled = If(UseCostCentersToggle.IsOn, 1, 0)
        ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET UseCostCenters=" & enabled & " WHERE ISNULL(ProgGroupNo,0)=0", False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.SaveCostCentersGlobalValue", Me, MessageBoxIcon.Warning)
            Return False
        End If
        If SilaCostCenterSettings.IsEnabled() <> UseCostCentersToggle.IsOn Then
            XtraMessageBox.Show("تعذر تأكيد حفظ إعداد مراكز التكلفة العام للشركة. تحقق من صف الإعدادات العامة لقاعدة البيانات ثم أعد الحفظ.", "حفظ الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only availability is handled here; the stored value is not read in this method.
    ''' </summary>
    Private Sub RefreshAskCurrencyRateSetting()
        Dim available = ProgSettingColumnExists("AskCurrencyRate")
        AskCurrencyRate.Enabled = available
        If Not available Then
            AskCurrencyRate.ToolTip = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة هذا الإعداد."
        End If
    End Sub

    Private Sub RefreshManufacturingCorrectionSetting()
        Dim available = ProgSettingColumnExists("ManufacturingEffectiveCorrection")
        ManufacturingEffectiveCorrectionToggle.Enabled = available AndAlso
                                                         OBJ.ToDec(ProgGroupNo.Text) = 0
        ' A blank stored value counts as enabled, and so does any nonzero number; only a numeric
        ' zero turns the setting off. The toggle still shows off when the column is missing.
        Dim correctionEnabled = _hospitalGlobalRow IsNot Nothing AndAlso
                                _hospitalGlobalRow.Table.Columns.Contains("ManufacturingEffectiveCorrection") AndAlso
                                (String.IsNullOrWhiteSpace(GlobalSettingText(_hospitalGlobalRow, "ManufacturingEffectiveCorrection")) OrElse
                                 Convert.ToDecimal(OBJ.ToDec(GlobalSettingText(_hospitalGlobalRow, "ManufacturingEffectiveCorrection"))) <> 0D)
        ManufacturingEffectiveCorrectionToggle.IsOn = available AndAlso correctionEnabled
        If Not available Then
            ManufacturingEffectiveCorrectionToggle.ToolTip = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة هذا الإعداد."
        End If
    End Sub

    ''' <summary>
    ''' Writes the correction flag to the global row, then confirms the write through
    ''' SilaManufacturingAutoCorrection.Enabled.
    ''' </summary>
    Private Function SaveManufacturingCorrectionGlobalValue() As Boolean
        If OBJ.ToDec(ProgGroupNo.Text) <> 0 Then Return True
        If Not ProgSettingColumnExists("ManufacturingEffectiveCorrection") Then Return True
        Dim enabled = If(ManufacturingEffectiveCorrectionToggle.IsOn, 1, 0)
        ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET ManufacturingEffectiveCorrection=" & enabled &
                             " WHERE ISNULL(ProgGroupNo,0)=0", False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.SaveManufacturingCorrectionGlobalValue", Me, MessageBoxIcon.Warning)
            Return False
        End If
        If SilaManufacturingAutoCorrection.Enabled() <> ManufacturingEffectiveCorrectionToggle.IsOn Then
            XtraMessageBox.Show("تعذر تأكيد حفظ إعداد التصحيح التلقائي لمذكرات التصنيع. تحقق من صف الإعدادات العامة لقاعدة البيانات ثم أعد الحفظ.", "حفظ الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    Private Sub Frm_Setting_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Users without settings permission get a warning, and the form closes before anything is
        ' loaded.
        If Not AllowSettingsManagement() Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Close()
            Exit Sub
        End If

        RefreshProgSettingColumns()

        ' The loading flag and the SaveStatus loading scope cover every control change below.
        ' Finally clears the flag even on the early Exit Sub paths, and Using ends the loading
        ' scope.
        _LoadingSettings = True
        Using SaveStatus.BeginLoading()
            Try
                Dim connectionId As Long
                HospitalBootstrapUi.TryGetCurrentContext(_hospitalSettingsConnection, connectionId)
                ' The controls and the performance timer for user "0" are shown only to that user.
                If OBJ.ToDec(User) = "0" Then
                    txt_msg.Visible = True
                    btn_message.Visible = True
                    btn_stop_prog.Visible = True
                    XtraTabPageSystemSetting.PageVisible = True
                    RefreshPerformanceStatus()
                    PerformanceStatusTimer.Start()
                    txt_msg.Text = "سـيـتـم إيـقـاف الـمـنـظـومـة لـمدة 5 دقـائـق لـغـرض الـصـيـانـة" & vbCrLf & vbCrLf &
                                            "    شكراً لـتـفـهـمـكم, م.خالد المنصوري"
                End If
                RefreshCashierAgentStatus()

                ' The group fields are cleared so that the form starts on the global row, which is
                ' the row resolved next.
                ProgGroupNo.Text = ""
                ProgGroupName.Text = ""

                ' An ID of 0 or less means no global row was found.
                Dim progSettingId = ResolveProgSettingID(" WHERE ISNULL(ProgGroupNo,0)=0", False)
                If progSettingId <= 0 Then
                    _SettingsLoadFailed = True
                    XtraMessageBox.Show("تعذر تحميل صف الإعدادات العامة للشركة. أعد فتح الشاشة بعد التحقق من قاعدة البيانات.", "تحميل الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    Dim loadError = LoadProgSettingRowIntoControls(progSettingId)
                    If loadError <> "" Then
                        _SettingsLoadFailed = True
                        XtraMessageBox.Show(loadError, "تحميل الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        If Not ApplyLoadedGroupTalabyaPrinter(progSettingId) Then
                            _SettingsLoadFailed = True
                            XtraMessageBox.Show("تعذر التحقق من قيمة دمـج الأصناف في الطلبية بعد تحميل الإعدادات العامة. تحقق من قاعدة البيانات ثم أعد فتح الشاشة.",
                                                "تحميل الإعدادات",
                                                MessageBoxButtons.OK,
                                                MessageBoxIcon.Warning)
                        Else
                            _SettingsLoadFailed = False
                        End If
                    End If
                End If

                ' These two toggles are applied before the failure check, so they run even after a
                ' failed load.
                ApplyLoadedDiagnosticsToggle(progSettingId)
                ApplyLoadedAutoUpdateToggle(progSettingId)
                If _SettingsLoadFailed Then Exit Sub
                ' Marble settings must load; otherwise the form is marked as failed and loading
                ' stops.
                If Not LoadMarbleGlobalSettings() Then
                    _SettingsLoadFailed = True
                    XtraMessageBox.Show(Me, "تعذر تحميل إعدادات الرخام العامة للشركة. أعد فتح الإعدادات بعد التحقق من الاتصال.", "تحميل الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ' The failure flag is checked again after number formats are loaded.
                LoadNumberFormatSettings()
                If _SettingsLoadFailed Then Exit Sub

                ApplySilaPrivateFeatureVisibility()
                ApplySilaAiTab()

                RefreshActivityChoice()
                RefreshHospitalBootstrapVisibility()

                RememberSettingsStatusScope(0D, True)
                ShowSettingsScope(False)

                defult_lang.Text = "ar"

                ' Each installed printer is offered in both the code printer list and the cashier
                ' printer list.
                For Each PrinterName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                    CodePrinter.Properties.Items.Add(PrinterName)
                    CasherPrinter.Properties.Items.Add(PrinterName)
                Next

                ' When the second tree type is selected, the dependent type is forced to its first
                ' item and locked.
                If TreeType.SelectedIndex = 1 Then
                    TreeJardType.SelectedIndex = 0
                    TreeJardType.Enabled = False
                Else
                    TreeJardType.Enabled = True
                End If
            Finally
                _LoadingSettings = False
            End Try
        End Using
    End Sub

End Class
