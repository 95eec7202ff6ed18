' Saves the settings form and handles its admin actions. The save button checks permission, the
' fiscal-year start date and number formats, then finds which TblProgSetting row the current group
' scope targets. It updates that row, or inserts one when none exists, and reads
' GroupTalabyaPrinter back to confirm the write. A chain of global-value savers follows, and any
' of them can stop the save. After the commit point, features switched on since load are
' provisioned by comparing the toggles with the load-time row and the saved-on flags, then session
' values and the main form are refreshed. Other handlers toggle ProgLogOut, store the admin note,
' keep the activity toggles to one choice and pick the default currency.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Partial Public Class FrmSetting
    Inherits XtraForm

    ''' <summary>
    ''' Every guard up to the number-format check runs before SaveStatus.BeginOperation, so leaving
    ''' at any of them starts no tracked operation and reports no unknown save result.
    ''' </summary>
    Private Sub btn_save_Click(sender As Object, e As EventArgs) Handles btn_save.Click
        If Not AllowSettingsManagement() Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'تحقق من تاريخ بداية العام المالي
        If YearStartDate.EditValue = Nothing OrElse Not IsDate(YearStartDate.EditValue) Then
            XtraMessageBox.Show("الرجاء التأكد من إدخال تاريخ بداية العام المالي", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            YearStartDate.Select()
            Exit Sub
        End If

        'الحفظ الفعلي
        ProgLogOut.Text = "0"
        ' A negative index means nothing is selected, so both combos fall back to their first item
        ' before the row is written.
        If CodeLabelSize.SelectedIndex < 0 Then CodeLabelSize.SelectedIndex = 0
        If PaperType.SelectedIndex < 0 Then PaperType.SelectedIndex = 0
        ApplySilaPrivateFeatureVisibility()
        ' ToDec gets Nothing as its fallback, and the resulting group number decides whether the
        ' query scopes the global row or a group row.
        Dim settingScopeQuery As String = BuildProgSettingScopeQuery(OBJ.ToDec(ProgGroupNo.Text, Nothing))
        If _SettingsLoadFailed Then
            XtraMessageBox.Show("الشاشة محمّلة بقيم غير مكتملة بعد فشل التحميل. أعد فتح الإعدادات ثم أعد الحفظ.", "حفظ الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The branches below read the result as three cases: negative aborts, zero means no row
        ' exists yet so one is inserted, and a positive value is the IDNumber to update.
        Dim targetSettingID As Long = Convert.ToInt64(ResolveProgSettingID(settingScopeQuery, False))
        If targetSettingID < 0 Then
            XtraMessageBox.Show("تعذر تحديد صف الإعدادات المخصص للحفظ. تحقق من قاعدة البيانات ثم أعد المحاولة.", "حفظ الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        'التحقق من صيغ الأرقام قبل فتح أي عملية حفظ.
        If Not ValidateNumberFormatBeforeSave() Then
            Exit Sub
        End If

        ' savedCommitted stays False until the commit point, so the Finally block reports an
        ' unknown result for every exit in between, including a failed saver.
        Dim operation As SilaSaveStatusOperation = SaveStatus.BeginOperation()
        Dim savedCommitted As Boolean
        Try
        ' Exit Sub inside this Using still disposes the loading scope, so the loading state ends
        ' on every path.
        Using SaveStatus.BeginLoading()
        If targetSettingID <> 0 Then
            ' The invariant culture keeps the ID as plain digits in the SQL text whatever the
            ' user's regional settings are.
            ERR = OBJ.UpdateRowByQuery("SELECT * FROM TblProgSetting WHERE IDNumber=" & targetSettingID.ToString(System.Globalization.CultureInfo.InvariantCulture), Me)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.btn_save_Click", Me, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        Else
            ERR = OBJ.AddNewRowByTableName("TblProgSetting", Me, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.btn_save_Click", Me, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If
        ' An insert does not return its new ID, so the row is resolved again with True to find the
        ' row just written before it is read back.
        Dim groupTalabyaPrinterSelectionID As Long = targetSettingID
        If groupTalabyaPrinterSelectionID = 0 Then groupTalabyaPrinterSelectionID = Convert.ToInt64(ResolveProgSettingID(settingScopeQuery, True))
        Dim groupTalabyaPrinterSavedValue As Decimal = -1
        Dim groupTalabyaPrinterCheckDT As DataTable = Nothing
        If groupTalabyaPrinterSelectionID <> 0 Then
            Try
                groupTalabyaPrinterCheckDT = OBJ.GetDataTable("SELECT GroupTalabyaPrinter FROM TblProgSetting WHERE IDNumber=" & groupTalabyaPrinterSelectionID.ToString(System.Globalization.CultureInfo.InvariantCulture))
            Catch
                ' A failed read leaves the table Nothing, so the saved value stays -1 and the
                ' check below rejects the save.
                groupTalabyaPrinterCheckDT = Nothing
            End Try
            If Not IsNothing(groupTalabyaPrinterCheckDT) AndAlso groupTalabyaPrinterCheckDT.Rows.Count = 1 AndAlso Not IsDBNull(groupTalabyaPrinterCheckDT.Rows(0)("GroupTalabyaPrinter")) Then
                groupTalabyaPrinterSavedValue = OBJ.ToDec(groupTalabyaPrinterCheckDT.Rows(0)("GroupTalabyaPrinter"), Nothing)
            End If
        End If
        ' The stored value must be exactly 0 or 1 and match the toggle. Toggle on with stored 1
        ' passes. Stored NULL keeps -1 and fails. Stored 0 while the toggle is on fails.
        If groupTalabyaPrinterSavedValue < 0 OrElse groupTalabyaPrinterSavedValue > 1 OrElse groupTalabyaPrinterSavedValue <> If(GroupTalabyaPrinter.IsOn, CType(1, Decimal), CType(0, Decimal)) Then
            XtraMessageBox.Show("تعذر تأكيد حفظ إعداد دمـج الأصناف في الطلبية. تحقق من صف الإعدادات المخصص ثم أعد الحفظ.", "حفظ الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Each saver returns False to stop. By then the row was already written above, and because
        ' savedCommitted is still False the Finally block reports the outcome as unknown.
        If Not SaveExpiryGlobalValue() Then Exit Sub
        If Not SaveNumberFormatGlobalValue() Then Exit Sub
        If Not SaveProjectsGlobalValue() Then Exit Sub
        If Not SaveBranchesGlobalValue() Then Exit Sub
        If Not SaveOrderWorkflowGlobalValue() Then Exit Sub
        If Not SaveDocumentClassificationGlobalValue() Then Exit Sub
        If Not SaveClassicShellGlobalValue() Then Exit Sub
        If Not SaveHideTreeMelsavelForAllGroups() Then Exit Sub
        If Not SaveCostCentersGlobalValue() Then Exit Sub
        If Not SaveManufacturingCorrectionGlobalValue() Then Exit Sub
        If Not SaveOfflineWorkGlobalValue() Then Exit Sub
        If Not SaveHospitalInpatientSettings() Then Exit Sub
        ' Unlike the savers above, a False from the marble saver shows its own message here.
        If Not SaveMarbleGlobalSettings() Then
            XtraMessageBox.Show(Me, "تعذر تأكيد حفظ إعدادات الرخام. تحقق من الاتصال ثم أعد الحفظ.", "حفظ الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        savedCommitted = True
        ' Provisioning must run before _orderWorkflowSavedOn and _orderWorkOrderSavedOn are
        ' overwritten below, because BuildSwitchedOnSettings compares the toggles against those
        ' fields.
        Dim provisionResults As List(Of VelratoProvisionResult) = ApplySwitchedOnProvisioning()
        SaveStatus.ReportSaved(operation, BuildSavedActionText(provisionResults))
        ' This is computed before the saved flags change. Example: if workflow was saved off and
        ' the toggle is now on and enabled, the first comparison is True, so the ribbon is
        ' refreshed later.
        Dim orderRibbonChanged As Boolean = (OrderWorkflowToggle.Enabled AndAlso OrderWorkflowToggle.IsOn) <> _orderWorkflowSavedOn OrElse OrderWorkOrderToggle.IsOn <> _orderWorkOrderSavedOn
        _orderWorkOrderSavedOn = OrderWorkOrderToggle.IsOn
        ' The wizard is offered only when workflow was just turned on and provisioning did not
        ' finish it. BeginInvoke defers the prompt until this handler has returned.
        If OrderWorkflowToggle.Enabled AndAlso OrderWorkflowToggle.IsOn AndAlso Not _orderWorkflowSavedOn AndAlso
           Not OrderWorkflowAutoReady(provisionResults) AndAlso FrmOrderWorkflowSetupWizard.CanUse() Then
            ' إن لم تكتمل تهيئة دورة الأوامر تلقائياً عند الحفظ يُعرض المعالج
            ' نفسه الذي يستدعيه الزرّ يدوياً.
            BeginInvoke(New MethodInvoker(Sub()
                            If XtraMessageBox.Show(Me, "تم تشغيل دورة الأوامر. هل تهيّئ الدورة الآن؟ " &
                               "(الدفاتر وفواتير الاستلام والتسليم والصلاحيات في خطوة واحدة)", "دورة الأوامر",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                OrderWorkflowSetupButton_Click(OrderWorkflowSetupButton, EventArgs.Empty)
                            End If
                        End Sub))
        End If
        ' A disabled toggle counts as off, matching how orderRibbonChanged compares it.
        _orderWorkflowSavedOn = OrderWorkflowToggle.Enabled AndAlso OrderWorkflowToggle.IsOn
        ' If the refresh fails, the session values below (currency, default unit) are not
        ' updated.
        If Not RefreshRuntimeProgramSettings() Then Exit Sub

        ' These reads depend on ProgDr having been reloaded by RefreshRuntimeProgramSettings.
        SysCurrID = OBJ.ToDec(ProgDr("CurrID"))
        SysCurrName = OBJ.GetValue("SELECT CurrName FROM TblCurrency WHERE CurrID=" & ProgDr("CurrID"), "CurrName")
        ' An empty or "0" DefultUnity falls back to the fixed default unit text.
        If ProgDr("DefultUnity").ToString <> "" And ProgDr("DefultUnity").ToString <> "0" Then
            SysDefultUnity = ProgDr("DefultUnity")
        Else
            SysDefultUnity = "قطعة"
        End If

        ' تفريغ تخزين الجداول الثابتة ليعاد بناؤها بعد تغيير الإعدادات
        VelratoReadOnlyDataLoader.ClearSessionCache()
        ApplyUseSilaWorkspaceToMainForm()
        ApplyMarbleRibbonToMainForm()
        If orderRibbonChanged Then RefreshOrderWorkflowRibbonOnMainForm()
        ShowMarbleAccountsNoticeIfPending()
        ' The history entry embeds the current time through Now and its default string form.
        SetUserHistory(0, 0, "تعديل الإعدادات", "تعديل إعدادت النظام  عند الساعة: " & Now & " ")
        VelratoAiProviderSettings.Invalidate()
        ApplySilaAiTab()
        RefreshHospitalBootstrapVisibility()
        ShowSettingsScope(True)
        OfferHospitalBootstrapAfterSave()
        End Using
        Finally
            ' Runs on every exit, including exceptions, but reports unknown only when the commit
            ' point was never reached.
            If Not savedCommitted Then SaveStatus.ReportSaveUnknown(operation)
        End Try
    End Sub

    ''' <summary>
    ''' تهيئة الميزات التي شُغّلت في هذا الحفظ ضمن الإعدادات العامة، مع عرض
    ''' ما تعذّرت تهيئته منها على المستخدم.
    ''' </summary>
    Private Function ApplySwitchedOnProvisioning() As List(Of VelratoProvisionResult)
        ' An empty list is returned for any group scope (non-zero ProgGroupNo) and when nothing
        ' was newly switched on.
        Dim results As New List(Of VelratoProvisionResult)
        If OBJ.ToDec(ProgGroupNo.Text, Nothing) <> 0 Then Return results
        Dim turnedOn As List(Of String) = BuildSwitchedOnSettings()
        If turnedOn.Count = 0 Then Return results
        Try
            ' The user value goes through ToDec with Nothing as fallback before CLng, and the
            ' connection string is resolved with an empty name.
            results = VelratoActivityProvisioning.Apply(turnedOn,
                VelratoFinancialStatementsSchemaService.ResolveConnectionString(""), CLng(OBJ.ToDec(User, Nothing)))
        Catch ex As Exception
            ' An exception becomes a single failed result named "Apply", so the loop below
            ' captures it and shows its line like any other failure.
            results = New List(Of VelratoProvisionResult) From {New VelratoProvisionResult() With {
                .SettingName = "Apply", .Failed = True, .Failure = ex,
                .FailureLine = "تعذرت التهيئة التلقائية بعد الحفظ؛ أكمل التهيئة من شاشات الميزات."}}
        End Try
        ' The marble refresh runs whenever marble was switched on, even if Apply threw.
        If turnedOn.Contains("SystemEdit_Marble") Then RefreshMarbleAfterProvisioning()
        Dim failed As New List(Of String)
        ' Only failed results that carry a Failure are captured. One with an empty FailureLine is
        ' logged but not shown.
        For Each result In results
            If result.Failed AndAlso result.Failure IsNot Nothing Then
                VelratoFailureDiagnostics.Capture(result.Failure, "FrmSetting.SilaActivityProvisioning." & result.SettingName, result.SettingName, Nothing)
                If result.FailureLine <> "" Then failed.Add(result.FailureLine)
            End If
        Next
        If failed.Count > 0 Then
            ' The message opens by saying the settings were saved, because this runs after the
            ' commit point.
            XtraMessageBox.Show(Me, "حُفظت الإعدادات. " & String.Join(" ", failed), "حفظ الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Return results
    End Function

    ''' <summary>
    ''' نص تأكيد الحفظ مع ملخص لما هُيّئ من أثر الميزات.
    ''' </summary>
    Private Shared Function BuildSavedActionText(ByVal results As List(Of VelratoProvisionResult)) As String
        ' Example: results with StatusLine "A" and "" produce the base text followed by ". A".
        ' Empty lines add nothing.
        Dim text As String = "تم حفظ الإعدادات"
        If results IsNot Nothing Then
            For Each result In results
                If result.StatusLine <> "" Then text &= ". " & result.StatusLine
            Next
        End If
        Return text
    End Function

    ''' <summary>
    ''' هل أنهت دورة الأوامر تهيئتها تلقائياً في الحفظ نفسه؟ عندها لا يُعرَض معالجها.
    ''' </summary>
    Private Shared Function OrderWorkflowAutoReady(ByVal results As List(Of VelratoProvisionResult)) As Boolean
        ' The first result named UseOrderWorkflow, compared without case, decides. If none exists
        ' the result is False, so the wizard stays available.
        If results Is Nothing Then Return False
        For Each result In results
            If String.Equals(result.SettingName, "UseOrderWorkflow",
                             StringComparison.OrdinalIgnoreCase) Then
                Return Not result.FallbackToWizard
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' الميزات التي شُغّلت في دورة الحفظ الحالية ضمن الإعدادات العامة: كل مفتاح
    ''' مشغّل على الشاشة ولم يكن مشغّلاً عند تحميلها، وهي ما يُمرَّر إلى
    ''' VelratoActivityProvisioning.
    ''' </summary>
    Private Function BuildSwitchedOnSettings() As List(Of String)
        ' Each key counts only when it is on now and was off at load, so toggles left on are not
        ' provisioned again.
        Dim turnedOn As New List(Of String)
        If OBJ.ToDec(ProgGroupNo.Text, Nothing) <> 0 Then Return turnedOn
        ' Both order keys also need the wizard to be usable and compare against the saved-on
        ' fields rather than the load-time row.
        Dim canUse As Boolean = FrmOrderWorkflowSetupWizard.CanUse()
        If canUse AndAlso OrderWorkflowToggle.Enabled AndAlso OrderWorkflowToggle.IsOn AndAlso Not _orderWorkflowSavedOn Then
            turnedOn.Add("UseOrderWorkflow")
        End If
        If canUse AndAlso OrderWorkOrderToggle.IsOn AndAlso Not _orderWorkOrderSavedOn Then
            turnedOn.Add("UseOrderWorkOrder")
        End If
        If UseItemExpiryDatesToggle.Enabled AndAlso UseItemExpiryDatesToggle.IsOn AndAlso Not WasSwitchOnAtLoad("UseItemExpiryDates") Then
            turnedOn.Add("UseItemExpiryDates")
        End If
        If UseProjectsToggle.Enabled AndAlso UseProjectsToggle.IsOn AndAlso Not WasSwitchOnAtLoad("UseProjects") Then
            turnedOn.Add("UseProjects")
        End If
        If UseBranchesToggle.Enabled AndAlso UseBranchesToggle.IsOn AndAlso Not WasSwitchOnAtLoad("UseBranches") Then
            turnedOn.Add("UseBranches")
        End If
        If UseCostCentersToggle.Enabled AndAlso UseCostCentersToggle.IsOn AndAlso Not CostCentersWereOnAtLoad() Then
            turnedOn.Add("UseCostCenters")
        End If
        If DocumentClassificationToggle.Enabled AndAlso DocumentClassificationToggle.IsOn AndAlso Not WasSwitchOnAtLoad("DocumentClassificationEnabled") Then
            turnedOn.Add("DocumentClassificationEnabled")
        End If
        If SystemEdit_Marble.Enabled AndAlso SystemEdit_Marble.IsOn AndAlso Not WasSwitchOnAtLoad("SystemEdit_Marble") Then
            turnedOn.Add("SystemEdit_Marble")
        End If
        ' These activity toggles are not checked for Enabled, unlike the toggles above.
        If SystemEdit_Resturant.IsOn AndAlso Not WasSwitchOnAtLoad("SystemEdit_Resturant") Then turnedOn.Add("SystemEdit_Resturant")
        If SystemEdit_Car.IsOn AndAlso Not WasSwitchOnAtLoad("SystemEdit_Car") Then turnedOn.Add("SystemEdit_Car")
        If SystemEdit_Service.IsOn AndAlso Not WasSwitchOnAtLoad("SystemEdit_Service") Then turnedOn.Add("SystemEdit_Service")
        If SystemEdit_Gartefen.IsOn AndAlso Not WasSwitchOnAtLoad("SystemEdit_Gartefen") Then turnedOn.Add("SystemEdit_Gartefen")
        If SystemEdit_Welvezo.IsOn AndAlso Not WasSwitchOnAtLoad("SystemEdit_Welvezo") Then turnedOn.Add("SystemEdit_Welvezo")
        If SystemEdit_PelteZa.IsOn AndAlso Not WasSwitchOnAtLoad("SystemEdit_PelteZa") Then turnedOn.Add("SystemEdit_PelteZa")
        Return turnedOn
    End Function

    Private Function WasSwitchOnAtLoad(ByVal columnName As String) As Boolean
        ' The state comes from _hospitalGlobalRow as captured at load, not from the database at
        ' save time.
        Return VelratoProjectSettings.IsOn(GlobalSettingText(_hospitalGlobalRow, columnName))
    End Function

    Private Function CostCentersWereOnAtLoad() As Boolean
        ' A missing row or column, or a blank value, counts as already on, so cost centers are not
        ' reported as newly switched on in those cases.
        If _hospitalGlobalRow Is Nothing OrElse Not _hospitalGlobalRow.Table.Columns.Contains("UseCostCenters") Then
            Return True
        End If
        Dim raw As String = GlobalSettingText(_hospitalGlobalRow, "UseCostCenters")
        If String.IsNullOrWhiteSpace(raw) Then Return True
        Return VelratoProjectSettings.IsOn(raw)
    End Function

    ''' <summary>
    ''' A stored value of 0 means running, so the button offers to stop; any other value offers to
    ''' start. No is the default button, and any answer other than No goes ahead. The UPDATE has no
    ''' WHERE, so it applies to every row of TblProgSetting.
    ''' </summary>
    Private Sub btn_stop_prog_Click(sender As Object, e As EventArgs) Handles btn_stop_prog.Click
        If OBJ.ToDec(OBJ.GetValue("SELECT ProgLogOut FROM TblProgSetting", "ProgLogOut"), Nothing) = 0 Then
            If XtraMessageBox.Show("هل تريد تأكـيـد إيـقـاف تـشـغـيـل الـمـنـظـومـة ؟", "الأمـان", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No Then
                ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET ProgLogOut=1", False)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.btn_stop_prog_Click", Me, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                XtraMessageBox.Show("تم إيقاف المنظومة. لا يدخل غير مشرف النظام حتى تضغط «تشغيل المنظومة».", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            If XtraMessageBox.Show("هل تريد تأكـيـد تـشـغـيـل الـمـنـظـومـة ؟", "الأمـان", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No Then
                ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET ProgLogOut=0", False)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.btn_stop_prog_Click", Me, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                XtraMessageBox.Show("تم تشغيل المنظومة.", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    Private Sub btn_message_Click(sender As Object, e As EventArgs) Handles btn_message.Click
        ' Doubling single quotes keeps the note inside the N'' literal. Like ProgLogOut, the note
        ' is written to every row of TblProgSetting.
        ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET AdminNote=N'" & txt_msg.Text.Trim.Replace("'", "''") & "'", False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSetting.btn_message_Click", Me, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        XtraMessageBox.Show("تم حفظ رسالة المشرف. تظهر للمستخدمين أثناء إيقاف المنظومة.", "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    Private Sub BtnMainDevice_Click(sender As Object, e As EventArgs) Handles BtnMainDevice.Click
        ' The device services dialog opens only when the private features check passes.
        If VelratoPrivateFeatures.IsEligible() = False Then Exit Sub

        Using frm As New FrmMainDeviceServices()
            frm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' The pending flag is consumed once and reports the scope as loaded or edited. It is left
    ''' pending if the load failed.
    ''' </summary>
    Private Sub ShowSettingsScope(Optional ByVal saved As Boolean = False)
        If Not _SettingsLoadFailed AndAlso _statusSettingsScopePending Then
            _statusSettingsScopePending = False
            If _statusSettingsScopeStored Then SaveStatus.ReportLoaded() Else SaveStatus.ReportEdited()
        End If
        SaveStatus.RefreshStatus()
        RefreshNumberFormatScope()
    End Sub

    ''' <summary>
    ''' أنشطة المنشأة بصفتها خياراً واحداً: لا يكون مشغّلاً منها إلا نشاط واحد.
    ''' </summary>
    Private Function ActivityFlags() As ToggleSwitch()
        ' The order matters: RefreshActivityChoice picks the first toggle that is on in this
        ' order.
        Return {SystemEdit_Resturant, SystemEdit_Car, SystemEdit_Service, SystemEdit_Marble,
                SystemEdit_Gartefen, SystemEdit_Welvezo, SystemEdit_PelteZa}
    End Function

    ''' <summary>
    ''' If no toggle is on, activeName stays empty and is looked up as the choice value.
    ''' </summary>
    Private Sub RefreshActivityChoice()
        Dim activeName As String = String.Empty
        For Each flag As ToggleSwitch In ActivityFlags()
            If flag.IsOn Then
                activeName = flag.Name
                Exit For
            End If
        Next
        ' This flag keeps ActivityChoice_SelectedIndexChanged from turning the selection back into
        ' toggle changes during the sync.
        _ActivityChoiceSyncing = True
        Try
            ActivityChoice.SelectedIndex = ActivityChoice.Properties.Items.GetItemIndexByValue(activeName)
            ' خيار الرخام لا يُتاح إلا إذا كان مفتاحه متاحاً.
            Dim marbleItem = ActivityChoice.Properties.Items.GetItemByValue(SystemEdit_Marble.Name)
            If marbleItem IsNot Nothing Then
                marbleItem.Enabled = SystemEdit_Marble.Enabled
            End If
        Finally
            _ActivityChoiceSyncing = False
        End Try
    End Sub

    Private Sub ActivityChoice_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ActivityChoice.SelectedIndexChanged
        ' Changes made during sync, during load or before the handle exists are ignored, so only
        ' user picks change the toggles.
        If _ActivityChoiceSyncing OrElse _LoadingSettings OrElse Not IsHandleCreated Then Exit Sub
        If ActivityChoice.SelectedIndex < 0 Then Exit Sub
        Dim chosen As String = Convert.ToString(ActivityChoice.Properties.Items(ActivityChoice.SelectedIndex).Value)
        ' The other toggles are turned off first, then the chosen one is turned on. The length
        ' check keeps an unnamed toggle from ever matching.
        For Each flag As ToggleSwitch In ActivityFlags()
            If flag.Name <> chosen AndAlso flag.IsOn Then flag.IsOn = False
        Next
        For Each flag As ToggleSwitch In ActivityFlags()
            If flag.Name.Length > 0 AndAlso flag.Name = chosen AndAlso Not flag.IsOn Then flag.IsOn = True
        Next
    End Sub

    Private Sub Frm_simple_card_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F10 calls the save handler directly with no sender or arguments, so it goes through the
        ' same permission and validation guards.
        If e.KeyCode = Keys.F10 Then btn_save_Click(Nothing, Nothing)
    End Sub

    Private Sub CurrName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CurrName.ButtonClick
        ' The delete button is routed to the Delete key handler, and the search dialog does not
        ' open.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CurrName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Delete))
            Exit Sub
        End If
        If CurrName.ReadOnly Then Exit Sub

        ' InUseQuery's {0} placeholder checks three tables for the currency. Query aliases
        ' CurrCost and CurrMelsavel as Col5 and Col6, which appear as the grid columns colCol5 and
        ' colCol6 set up below.
        Using finder As New FrmSearchListEditor With {
            .RightToLeft = Me.RightToLeft,
            .RightToLeftLayout = True,
            .Text = "الـبـحـث",
            .Frm_load = 1,
            .Tbl_Name = "TblCurrency",
            .Col_Id = "CurrID",
            .Col_Name = "CurrName",
            .InUseQuery = "SELECT TOP(1) CurrID FROM TblProgSetting WHERE CurrID={0} UNION ALL SELECT TOP(1) CurrID FROM TblQaid WHERE CurrID={0} UNION ALL SELECT TOP(1) CurrID FROM TblFatoraHaraka WHERE CurrID={0}",
            .LicenseFeature = "تعدد العملات",
            .ItemCaption = "العـمـلــة",
            .Query = "SELECT " & .Col_Id & " AS i, " & .Col_Id & " AS no, " & .Col_Name & " AS name, CurrCost AS Col5, CurrMelsavel AS Col6, Del FROM " & .Tbl_Name}

        finder.View.Columns.ColumnByName("colCol5").Visible = True
        finder.View.Columns.ColumnByName("colCol5").Caption = "التكلفة"
        finder.View.Columns.ColumnByName("colCol5").Fixed = FixedStyle.Right
        finder.View.Columns.ColumnByName("colCol6").Visible = True
        finder.View.Columns.ColumnByName("colCol6").Caption = "الرصيـد"
        finder.View.Columns.ColumnByName("colCol6").Fixed = FixedStyle.Right
        finder.ShowDialog()
        ' A ReturnedNo of 0 means nothing was picked. The two checks refuse the change if TblQaid
        ' or TblFatoraHaraka holds any row at all, whatever its currency.
        If finder.ReturnedNo <> 0 Then
            If OBJ.CheckRecordExsist("SELECT TOP(1) CurrID FROM TblQaid") Then
                XtraMessageBox.Show("لا يمكن تعديل العملة الإفتراضية لوجود حركة مالية", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If OBJ.CheckRecordExsist("SELECT TOP(1) CurrID FROM TblFatoraHaraka") Then
                XtraMessageBox.Show("لا يمكن تعديل العملة الإفتراضية لوجود حركة مالية", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' The old ID is taken before the new one is assigned. Example: old 1 and pick 1 means
            ' no edit is reported, while old 1 and pick 2 marks the form edited.
            Dim oldCurrID As Object = OBJ.ToDec(CurrID.Text, Nothing)
            ' The session currency changes only after Save succeeds.
            CurrID.Text = finder.ReturnedNo
            CurrName.Text = finder.ReturnedName
            ' أعد بيان التغيير فقط إذا تغيّر الاختيار فعلاً عن القيمة السابقة.
            If oldCurrID <> OBJ.ToDec(CurrID.Text, Nothing) Then
                SaveStatus.ReportEdited()
            End If
        End If
        End Using
    End Sub

End Class
