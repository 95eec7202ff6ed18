' Loads, checks, previews and saves company-wide settings: display decimals, a marble switch,
' offline work with a cloud mailbox option, and the hospital inpatient tab. Each group follows the
' same path: a load or refresh step fills editors from stored values, enables them only in company
' scope (ProgGroupNo converts to zero) when their columns or snapshot are ready, and a save step
' writes back only in that scope. Flags such as _numberFormatLoading, _MarbleSettingsLoading and
' _offlineSilent make the event handlers skip work while code sets editor values. Number format
' saving reuses the snapshot captured at load, and that snapshot must still belong to the current
' connection string.
Imports DevExpress.XtraEditors

Partial Public Class FrmSetting
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The order here is the index order of VelratoNumberKind. The loops cast the index to a kind,
    ''' the values array has six slots, and the preview labels and the percent case (index 5) all
    ''' depend on this order.
    ''' </summary>
    Private Function NumberFormatEditors() As SpinEdit()
        Return {
            DisplayDecimalsQuantity,
            DisplayDecimalsAmount,
            DisplayDecimalsCost,
            DisplayDecimalsPrice,
            DisplayDecimalsRate,
            DisplayDecimalsPercent
        }
    End Function
    ''' <summary>
    ''' The connection string ties a snapshot to one company database, and BelongsTo compares
    ''' against it at save time, so a snapshot captured under another connection is refused.
    ''' </summary>
    Private Function CurrentNumberFormatSource() As String
        Return OBJ.SQLconn.ConnectionString
    End Function
    Private Sub LoadNumberFormatSettings()
        ' Set before any EditValue is assigned so NumberFormatValueChanged does not rebuild the
        ' preview for each editor as it is filled; the Finally clears it even when loading throws.
        _numberFormatLoading = True
        Try
            ' Reset on every load so a block from an earlier failed save does not outlive a
            ' reload.
            _numberFormatBlocked = False
            _numberFormatSnapshot = VelratoNumberFormat.Capture(CurrentNumberFormatSource())
            Dim editors = NumberFormatEditors()
            For i = 0 To editors.Length - 1
                ' Index i becomes a VelratoNumberKind through the editor order, so each editor
                ' reads its own kind's override; an absent override leaves the editor empty, which
                ' means no override.
                Dim value = _numberFormatSnapshot.GetOverride(CType(i, VelratoNumberKind))
                editors(i).EditValue = If(value Is Nothing, Nothing, CObj(CDec(value.Value)))
            Next
            ' An unreadable snapshot that only needs a schema update is not counted as a failure;
            ' any other unreadable state blocks the editors and saving and marks the whole
            ' settings load as failed.
            If Not _numberFormatSnapshot.IsReadable AndAlso Not _numberFormatSnapshot.RequiresSchemaUpdate Then
                _numberFormatBlocked = True
                _SettingsLoadFailed = True
            End If
        Catch ex As Exception
            ' Dropping the snapshot makes later checks see Nothing, so validation refuses to save
            ' and the hint shows the connection message.
            _numberFormatSnapshot = Nothing
            _numberFormatBlocked = True
            _SettingsLoadFailed = True
        Finally
            _numberFormatLoading = False
        End Try

        ' Runs after the Try block so the enabled state, hint and preview reflect the final flags
        ' whether loading succeeded or failed.
        RefreshNumberFormatScope()
        RefreshNumberFormatPreview()
    End Sub
    Private Sub RefreshNumberFormatScope()
        If NumberFormatHintLabel Is Nothing Then Return

        ' Only group 0 is company scope; any other group sees these editors disabled, because the
        ' values apply to the whole company.
        Dim companyScope = CDec(OBJ.ToDec(ProgGroupNo.Text)) = 0
        ' Editing needs both conditions; for example, group 0 with a readable snapshot whose
        ' SchemaReady is False keeps the editors disabled and shows the snapshot's ErrorText.
        Dim snapshotReady = _numberFormatSnapshot IsNot Nothing AndAlso _numberFormatSnapshot.IsReadable AndAlso
                            _numberFormatSnapshot.SchemaReady AndAlso Not _numberFormatBlocked
        For Each editor In NumberFormatEditors()
            editor.Enabled = companyScope AndAlso snapshotReady
        Next

        If Not companyScope Then
            NumberFormatHintLabel.Text = "هذه الخانات للشركة كلها. ارجع إلى الإعدادات العامة لتعديلها."
        ElseIf Not snapshotReady Then
            ' Message precedence is the blocked state first, then a missing snapshot, then the
            ' snapshot's own error text.
            NumberFormatHintLabel.Text = If(_numberFormatBlocked,
                "تعذر تحميل هذه الخانات أو تأكيد حفظها. أعد فتح الإعدادات للتحقق من القيم الحالية.",
                If(_numberFormatSnapshot Is Nothing,
                   "تعذر تحميل هذه الإعدادات. أعد فتح الإعدادات بعد التحقق من الاتصال.",
                   _numberFormatSnapshot.ErrorText))
        Else
            NumberFormatHintLabel.Text = "اترك الخانة فارغة لاستعمال عرض كل شاشة كما هو. تغييرها يؤثر في العرض فقط؛ لا يغيّر القيم المحفوظة."
        End If
    End Sub
    ''' <summary>
    ''' Fills values with one slot per editor, where Nothing means no override. It stops at the
    ''' first invalid editor, returning False with a reason and moving focus there; if every editor
    ''' passes, VelratoNumberFormat.Validate makes the final decision and may also set reason.
    ''' </summary>
    Private Function ReadNumberFormatChoices(ByRef values() As Integer?, ByRef reason As String) As Boolean
        ' Upper bound 5 gives six slots, matching the six editors and the kind indexes 0 to 5.
        values = New Integer?(5) {}
        reason = String.Empty

        Dim editors = NumberFormatEditors()
        For i = 0 To editors.Length - 1
            Dim raw = editors(i).EditValue
            ' Nothing, DBNull and blank display text all leave the slot as Nothing; checking Text
            ' also treats an editor that shows nothing as empty even if EditValue still holds a
            ' value.
            If raw Is Nothing OrElse Convert.IsDBNull(raw) OrElse String.IsNullOrWhiteSpace(editors(i).Text) Then
                Continue For
            End If
            Dim digits As Decimal
            ' Accepts only whole numbers from zero up to that kind's MaximumDigits: 2 passes, 2.5
            ' fails the Truncate test, and -1 fails the sign test. The raw value is written and
            ' read back with the same current culture.
            If Not Decimal.TryParse(Convert.ToString(raw, Globalization.CultureInfo.CurrentCulture),
                                    Globalization.NumberStyles.Number,
                                    Globalization.CultureInfo.CurrentCulture,
                                    digits) OrElse
               digits <> Decimal.Truncate(digits) OrElse
               digits < 0 OrElse
               digits > VelratoNumberFormat.MaximumDigits(CType(i, VelratoNumberKind)) Then
                reason = "راجع عدد الخانات العشرية؛ أدخل عددًا صحيحًا ضمن الحد الموضح أو اترك الخانة فارغة."
                editors(i).Select()
                Return False
            End If
            ' Reached only for a whole, non-negative value within the kind's limit, so CInt drops
            ' no fraction.
            values(i) = CInt(digits)
        Next

        Return VelratoNumberFormat.Validate(values, reason)
    End Function
    ''' <summary>
    ''' Returns True without checks outside company scope, and when the snapshot only awaits a
    ''' schema update and is not blocked, the same cases in which SaveNumberFormatGlobalValue writes
    ''' nothing. Otherwise the checks run in order (complete load, same database, editor values),
    ''' and the first failure's reason is shown in a warning box.
    ''' </summary>
    Private Function ValidateNumberFormatBeforeSave() As Boolean
        If CDec(OBJ.ToDec(ProgGroupNo.Text)) <> 0 Then Return True
        If _numberFormatSnapshot IsNot Nothing AndAlso _numberFormatSnapshot.RequiresSchemaUpdate AndAlso
           Not _numberFormatBlocked Then
            Return True
        End If

        Dim reason As String = Nothing
        Dim values As Integer?() = Nothing
        If _numberFormatBlocked OrElse _numberFormatSnapshot Is Nothing OrElse Not _numberFormatSnapshot.IsReadable Then
            reason = "لم تُحمّل إعدادات الخانات العشرية بصورة مكتملة. أعد فتح الإعدادات قبل الحفظ."
        ElseIf Not _numberFormatSnapshot.BelongsTo(CurrentNumberFormatSource()) Then
            reason = "تغيرت قاعدة الشركة أثناء فتح الإعدادات. أغلق النافذة وافتحها من جديد قبل الحفظ."
        ElseIf ReadNumberFormatChoices(values, reason) Then
            Return True
        End If
        XtraMessageBox.Show(Me, reason, "حفظ الإعدادات",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function
    ''' <summary>
    ''' After the same early exits, it validates, reads the values again and passes them with the
    ''' loaded snapshot to TrySave. On success the returned snapshot replaces the old one, so the
    ''' next save starts from the stored state; on failure the section stays blocked until
    ''' LoadNumberFormatSettings runs again.
    ''' </summary>
    Private Function SaveNumberFormatGlobalValue() As Boolean
        If CDec(OBJ.ToDec(ProgGroupNo.Text)) <> 0 Then Return True
        If _numberFormatSnapshot IsNot Nothing AndAlso _numberFormatSnapshot.RequiresSchemaUpdate AndAlso
           Not _numberFormatBlocked Then
            Return True
        End If
        ' ValidateNumberFormatBeforeSave shows its own warning, so no second box is shown here.
        If Not ValidateNumberFormatBeforeSave() Then Return False

        Dim values As Integer?() = Nothing
        Dim reason As String = Nothing
        If Not ReadNumberFormatChoices(values, reason) Then Return False

        Dim saved As VelratoNumberFormat.Snapshot = Nothing
        If Not VelratoNumberFormat.TrySave(_numberFormatSnapshot, values, saved, reason) Then
            ' Blocking disables the editors through RefreshNumberFormatScope and makes any later
            ' save in this session stop at the validation check.
            _numberFormatBlocked = True
            _SettingsLoadFailed = True
            RefreshNumberFormatScope()
            XtraMessageBox.Show(Me, reason, "حفظ الإعدادات",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        _numberFormatSnapshot = saved
        RefreshNumberFormatScope()
        RefreshNumberFormatPreview()
        Return True
    End Function
    Private Sub NumberFormatValueChanged(sender As Object, e As EventArgs) _
        Handles DisplayDecimalsQuantity.EditValueChanged,
                DisplayDecimalsAmount.EditValueChanged,
                DisplayDecimalsCost.EditValueChanged,
                DisplayDecimalsPrice.EditValueChanged,
                DisplayDecimalsRate.EditValueChanged,
                DisplayDecimalsPercent.EditValueChanged
        ' Skipped while either load is filling the editors, and before the form has a window
        ' handle.
        If _numberFormatLoading OrElse _LoadingSettings OrElse Not IsHandleCreated Then Return
        RefreshNumberFormatPreview()
    End Sub
    ''' <summary>
    ''' Delete with no modifier keys clears an enabled editor to Nothing, which reads as no
    ''' override; marking the key handled and suppressed keeps the spin editor from acting on it as
    ''' well.
    ''' </summary>
    Private Sub NumberFormatDelete(sender As Object, e As KeyEventArgs) _
        Handles DisplayDecimalsQuantity.KeyDown,
                DisplayDecimalsAmount.KeyDown,
                DisplayDecimalsCost.KeyDown,
                DisplayDecimalsPrice.KeyDown,
                DisplayDecimalsRate.KeyDown,
                DisplayDecimalsPercent.KeyDown
        If e.KeyCode <> Keys.Delete OrElse e.Modifiers <> Keys.None Then Return
        Dim editor = TryCast(sender, SpinEdit)
        If editor Is Nothing OrElse Not editor.Enabled Then Return
        ' Setting EditValue raises EditValueChanged, so the preview updates through
        ' NumberFormatValueChanged.
        editor.EditValue = Nothing
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub
    ''' <summary>
    ''' Shows either the validation reason or one formatted sample per kind, with labels in the same
    ''' order as the editors.
    ''' </summary>
    Private Sub RefreshNumberFormatPreview()
        If NumberFormatPreviewLabel Is Nothing Then Return
        Dim values As Integer?() = Nothing
        Dim reason As String = Nothing
        If Not ReadNumberFormatChoices(values, reason) Then
            NumberFormatPreviewLabel.Text = reason
            Return
        End If

        Dim labels = {"الكمية", "المبالغ", "التكلفة", "السعر", "سعر الصرف", "النسبة"}
        Dim parts As New List(Of String)
        For i = 0 To values.Length - 1
            ' Index 5 is the percent kind, so it gets a smaller sample and a percent suffix; a
            ' value of 2 builds the format string n2, which prints the sample with two decimals
            ' and current-culture group separators.
            Dim sample As Decimal = If(i = 5, 12.34567D, 1234.56789D)
            Dim text = If(values(i) Is Nothing,
                          "حسب العرض الحالي",
                          sample.ToString("n" & values(i).Value.ToString(Globalization.CultureInfo.InvariantCulture),
                                          Globalization.CultureInfo.CurrentCulture) & If(i = 5, " %", String.Empty))
            parts.Add(labels(i) & ": " & text)
        Next
        NumberFormatPreviewLabel.Text = "معاينة: " + String.Join("   |   ", parts)
    End Sub
    ''' <summary>
    ''' Returns True when the column is missing, after forcing the switch off and disabling it. It
    ''' returns False on any error or when no company row comes back. Otherwise it passes the first
    ''' company row and the connection string to SilaMarbleRuntime and sets the switch from the
    ''' stored value, with NULL read as off.
    ''' </summary>
    Private Function LoadMarbleGlobalSettings() As Boolean
        ' Makes SystemEdit_Marble_Toggled return early while IsOn is set from storage.
        _MarbleSettingsLoading = True
        Try
            If Not ProgSettingColumnExists("SystemEdit_Marble") Then
                SystemEdit_Marble.IsOn = False
                SystemEdit_Marble.Enabled = False
                Return True
            End If
            Dim settingsTable = OBJ.GetDataTable(
                "SELECT TOP(1) SystemEdit_Marble,MarbleExpenseTreeID,MarbleJournalSheetID,MarbleCatalogVersion,MarbleSchemaReady,ISNULL(ProgGroupNo,0) AS ProgGroupNo " &
                "FROM TblProgSetting p WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
            ' TOP(1) already caps the result at one row, so this rejects only a missing table or
            ' an empty result.
            If settingsTable Is Nothing OrElse settingsTable.Rows.Count <> 1 Then Return False
            Dim row = settingsTable.Rows(0)
            SilaMarbleRuntime.CaptureCompanySettings(row, OBJ.SQLconn.ConnectionString)
            SystemEdit_Marble.IsOn = Not row.IsNull("SystemEdit_Marble") AndAlso
                                     Convert.ToBoolean(row("SystemEdit_Marble"))
            RefreshMarbleSettingsState()
            Return True
        Catch
            Return False
        Finally
            _MarbleSettingsLoading = False
        End Try
    End Function
    Private Sub RefreshMarbleSettingsState()
        ' Only company scope may change the marble switch.
        Dim companyScope = OBJ.ToDec(ProgGroupNo.Text) = 0D
        SystemEdit_Marble.Enabled = companyScope
    End Sub
    Private Sub SystemEdit_Marble_Toggled(sender As Object, e As EventArgs) Handles SystemEdit_Marble.Toggled
        If _LoadingSettings OrElse _MarbleSettingsLoading Then Return
        RefreshMarbleSettingsState()
    End Sub
    ''' <summary>
    ''' Clears any pending notice, writes the switch to the company row, then reads that row back.
    ''' The save counts only if the stored value matches what was written. In that case the runtime
    ''' is refreshed, and switching on while the expense tree or journal sheet is still unset queues
    ''' a notice for ShowMarbleAccountsNoticeIfPending.
    ''' </summary>
    Private Function SaveMarbleGlobalSettings() As Boolean
        _MarbleAccountsNoticePending = False
        If OBJ.ToDec(ProgGroupNo.Text) <> 0D Then Return True
        ' Without the column nothing can be stored, so the save succeeds only when the switch is
        ' off.
        If Not ProgSettingColumnExists("SystemEdit_Marble") Then Return Not SystemEdit_Marble.IsOn
        Dim rowID = ResolveProgSettingID(" WHERE ISNULL(ProgGroupNo,0)=0", False)
        ' A non-positive ID means no company row was resolved, and the save fails.
        If rowID <= 0 Then Return False
        Dim value = If(SystemEdit_Marble.IsOn, 1, 0)
        Dim msg = OBJ.SqlCommand("UPDATE TblProgSetting SET SystemEdit_Marble=" & value.ToString(Globalization.CultureInfo.InvariantCulture) &
                                 " WHERE IDNumber=" & rowID.ToString(Globalization.CultureInfo.InvariantCulture) &
                                 " AND ISNULL(ProgGroupNo,0)=0", False)
        ' Any non-empty text returned by the command is treated as a failure and shown to the
        ' user.
        If msg <> String.Empty Then
            XtraMessageBox.Show(Me, msg, "حفظ إعدادات الرخام", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Dim after = OBJ.GetDataTable("SELECT SystemEdit_Marble,MarbleExpenseTreeID,MarbleJournalSheetID,MarbleCatalogVersion,MarbleSchemaReady,ISNULL(ProgGroupNo,0) AS ProgGroupNo " &
                                     "FROM TblProgSetting WHERE IDNumber=" & rowID.ToString(Globalization.CultureInfo.InvariantCulture))
        Dim hasAfter = after IsNot Nothing AndAlso after.Rows.Count = 1 AndAlso
                       Not after.Rows(0).IsNull("SystemEdit_Marble") AndAlso
                       Convert.ToBoolean(after.Rows(0)("SystemEdit_Marble")) = (value = 1)
        If hasAfter Then
            SilaMarbleRuntime.CaptureCompanySettings(after.Rows(0), OBJ.SQLconn.ConnectionString)
            ' An ID of zero or less in either column counts as not yet chosen.
            If value = 1 AndAlso (OBJ.ToDec(after.Rows(0)("MarbleExpenseTreeID")) <= 0D OrElse
                                  OBJ.ToDec(after.Rows(0)("MarbleJournalSheetID")) <= 0D) Then
                _MarbleAccountsNoticePending = True
            End If
        End If
        Return hasAfter
    End Function
    ''' <summary>
    ''' Rereads the company row and recomputes the notice from the switch's current state. Any error
    ''' is swallowed, which leaves the earlier runtime state and notice flag as they were.
    ''' </summary>
    Private Sub RefreshMarbleAfterProvisioning()
        Try
            Dim after = OBJ.GetDataTable("SELECT TOP(1) SystemEdit_Marble,MarbleExpenseTreeID,MarbleJournalSheetID,MarbleCatalogVersion,MarbleSchemaReady,ISNULL(ProgGroupNo,0) AS ProgGroupNo " &
                                         "FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
            If after Is Nothing OrElse after.Rows.Count <> 1 Then Return
            SilaMarbleRuntime.CaptureCompanySettings(after.Rows(0), OBJ.SQLconn.ConnectionString)
            _MarbleAccountsNoticePending =
                SystemEdit_Marble.IsOn AndAlso
                (OBJ.ToDec(after.Rows(0)("MarbleExpenseTreeID")) <= 0D OrElse
                 OBJ.ToDec(after.Rows(0)("MarbleJournalSheetID")) <= 0D)
        Catch
        End Try
    End Sub
    Private Sub ShowMarbleAccountsNoticeIfPending()
        ' The flag is cleared before the box is shown, so each queued notice appears only once.
        If Not _MarbleAccountsNoticePending Then Return
        _MarbleAccountsNoticePending = False
        XtraMessageBox.Show(Me,
            "فُعّل نشاط مصانع قص الرخام. حدد حساب مصروف المصنعيات ودفتر القيود من زر «إعدادات الرخام» في الشريط قبل اعتماد أول فاتورة رخام.",
            "إعدادات الرخام", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    Private Function OfflineColumnsReady() As Boolean
        Return ProgSettingColumnExists(OfflineSwitchColumn)
    End Function
    ''' <summary>
    ''' Hides the whole group when the web feature is unavailable. Otherwise it sets the toggle from
    ''' the cached global row and records the saved state that decides whether confirmation is
    ''' needed. It then refreshes the mailbox toggle, the dependent editors and the status line, in
    ''' that order.
    ''' </summary>
    Private Sub RefreshOfflineWorkSetting()
        Dim webAvailable = SilaWebAvailability.IsAvailable
        OfflineWorkGroup.Visible = webAvailable
        If Not webAvailable Then Return
        Dim ready = OfflineColumnsReady()
        Dim companyScope As Boolean = ready AndAlso OBJ.ToDec(ProgGroupNo.Text) = 0
        ' Stops OfflineWorkToggle_Toggled from asking for confirmation while the stored value is
        ' loaded.
        _offlineSilent = True
        Try
            OfflineWorkToggle.IsOn = ready AndAlso
                VelratoProjectSettings.IsOn(GlobalSettingText(_hospitalGlobalRow, OfflineSwitchColumn))
        Finally
            _offlineSilent = False
        End Try
        OfflineWorkToggle.Enabled = companyScope
        If Not ready Then
            OfflineWorkToggle.ToolTip = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة هذا الإعداد."
        End If
        ' Baseline for confirmation: switching on asks for acknowledgement only if the setting was
        ' off when loaded or last saved.
        _offlineSavedOn = OfflineWorkToggle.IsOn
        _offlineAcknowledged = False
        ' companyScope already includes the column check, so the mailbox is treated as editable
        ' only when the offline column exists as well.
        RefreshCloudMailboxSetting(companyScope)
        RefreshOfflineWorkEditors()
        LoadOfflineStatusLine()
    End Sub
    Private Shared Function CloudMailboxShown() As Boolean
        ' The mailbox option is offered only when not online and not on a branch database.
        Return Not SilaCloudRuntime.IsOnline AndAlso Not SilaBranchMode.IsBranchDatabase
    End Function
    Private Sub RefreshCloudMailboxSetting(editable As Boolean)
        Dim shown = CloudMailboxShown()
        _cloudMailboxReady = ProgSettingColumnExists(CloudMailboxColumn)
        CloudMailboxToggle.Visible = shown
        CloudMailboxHintLabel.Visible = shown
        Dim table = TryCast(OfflineWorkGroup.Controls("OfflineWorkTable"), TableLayoutPanel)
        ' Rows 1 and 2 collapse to zero height when the mailbox controls are hidden, and the group
        ' height is recomputed for 5 or 3 rows.
        If table IsNot Nothing AndAlso table.RowStyles.Count > 2 Then
            table.RowStyles(1).Height = If(shown, 32, 0)
            table.RowStyles(2).Height = If(shown, 32, 0)
        End If
        OfflineWorkGroup.Height = GroupHeight(If(shown, 5, 3))
        _offlineSilent = True
        Try
            ' The mailbox reads as on only if it is shown, its column exists and offline work is
            ' on.
            CloudMailboxToggle.IsOn = shown AndAlso _cloudMailboxReady AndAlso
                OfflineWorkToggle.IsOn AndAlso
                VelratoProjectSettings.IsOn(GlobalSettingText(_hospitalGlobalRow, CloudMailboxColumn))
        Finally
            _offlineSilent = False
        End Try
        If shown AndAlso editable AndAlso Not _cloudMailboxReady Then
            CloudMailboxToggle.ToolTip = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة هذا الإعداد."
        End If
    End Sub
    Private Sub RefreshOfflineWorkEditors()
        OfflinePrepareButton.Enabled = OfflineWorkToggle.Enabled AndAlso OfflineWorkToggle.IsOn
        ' The mailbox depends on offline work, so switching offline off turns the mailbox off
        ' silently; the earlier silent flag is restored because a caller may already have set it.
        If Not OfflineWorkToggle.IsOn AndAlso CloudMailboxToggle.IsOn Then
            Dim was = _offlineSilent
            _offlineSilent = True
            Try
                CloudMailboxToggle.IsOn = False
            Finally
                _offlineSilent = was
            End Try
        End If
        CloudMailboxToggle.Enabled = OfflineWorkToggle.Enabled AndAlso
                                     OfflineWorkToggle.IsOn AndAlso _cloudMailboxReady
    End Sub
    ''' <summary>
    ''' Switching on from a saved-off state requires acknowledgement, and declining flips the toggle
    ''' back silently. Switching off drops any acknowledgement so none is recorded at save.
    ''' </summary>
    Private Sub OfflineWorkToggle_Toggled(sender As Object, e As EventArgs) Handles OfflineWorkToggle.Toggled
        If _LoadingSettings OrElse _offlineSilent Then Return
        If OfflineWorkToggle.IsOn Then
            If Not _offlineSavedOn Then
                If VelratoOfflineDialogs.Acknowledge(Me) Then
                    _offlineAcknowledged = True
                Else
                    _offlineSilent = True
                    Try
                        OfflineWorkToggle.IsOn = False
                    Finally
                        _offlineSilent = False
                    End Try
                End If
            End If
        Else
            _offlineAcknowledged = False
        End If
        RefreshOfflineWorkEditors()
    End Sub
    Private Sub OfflinePrepareButton_Click(sender As Object, e As EventArgs) Handles OfflinePrepareButton.Click
        FrmBranchServerSetup.OpenForTechnician(Me)
        ' The dialog is modal-style and returns before this check, so the status line is refreshed
        ' only if the form still exists.
        If IsDisposed Then Return
        LoadOfflineStatusLine()
    End Sub
    ''' <summary>
    ''' Writes only when the web feature is available, the scope is company-wide and the column
    ''' exists; each of those cases otherwise counts as success. _offlineSavedOn moves to the new
    ''' state only after both this write and the mailbox write succeed.
    ''' </summary>
    Private Function SaveOfflineWorkGlobalValue() As Boolean
        If Not SilaWebAvailability.IsAvailable Then Return True
        If OBJ.ToDec(ProgGroupNo.Text) <> 0 Then Return True
        If Not OfflineColumnsReady() Then Return True
        ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET UseDesktopOffline=" &
                             (If(OfflineWorkToggle.IsOn, 1, 0)).ToString(Globalization.CultureInfo.InvariantCulture) &
                             " WHERE ISNULL(ProgGroupNo,0)=0", False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure(
                "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                ERR, "FrmSetting.SaveOfflineWorkGlobalValue", Me, MessageBoxIcon.Warning)
            Return False
        End If
        ' Acceptance is recorded only when offline work was switched on in this session after
        ' acknowledgement, and the flag is cleared so it is recorded once.
        If OfflineWorkToggle.IsOn AndAlso _offlineAcknowledged AndAlso Not _offlineSavedOn Then
            VelratoOfflineDialogs.RecordAcceptance(OBJ, CLng(OBJ.ToDec(User)), Environment.MachineName, TelvaBexVersion)
            _offlineAcknowledged = False
        End If
        If Not SaveCloudMailboxValue() Then Return False
        _offlineSavedOn = OfflineWorkToggle.IsOn
        _offlineAcknowledged = False
        Return True
    End Function
    ''' <summary>
    ''' The stored mailbox value is forced off whenever offline work is off, whatever the mailbox
    ''' toggle shows. SilaBranchMailboxSettings.Forget is called only after the update succeeds.
    ''' </summary>
    Private Function SaveCloudMailboxValue() As Boolean
        If Not CloudMailboxShown() OrElse Not _cloudMailboxReady Then Return True
        Dim value = CloudMailboxToggle.IsOn AndAlso OfflineWorkToggle.IsOn
        ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET UseCloudMailbox=" &
                             (If(value, 1, 0)).ToString(Globalization.CultureInfo.InvariantCulture) &
                             " WHERE ISNULL(ProgGroupNo,0)=0", False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure(
                "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                ERR, "FrmSetting.SaveCloudMailboxValue", Me, MessageBoxIcon.Warning)
            Return False
        End If
        SilaBranchMailboxSettings.Forget()
        Return True
    End Function
    ''' <summary>
    ''' The tab is visible only for medical setups. Each setting is filled only if its column
    ''' exists, editable only in company scope, and given a tooltip when its column is missing. The
    ''' pharmacy sheet and overdue minutes depend on the prescription column.
    ''' </summary>
    Private Sub RefreshHospitalInpatientTab(isMedical As Boolean)
        XtraTabPageHospital.PageVisible = isMedical
        If Not isMedical Then Return
        Dim companyScope = OBJ.ToDec(ProgGroupNo.Text) = 0
        Dim hasAutoRoomInvoiceColumn = HospitalInpatientSettings.ColumnExists("HospitalAutoRoomInvoice")
        Dim hasPrescriptionColumn = HospitalInpatientSettings.ColumnExists("HospitalStructuredPrescription")
        Dim hasAdmissionFeeColumn = HospitalInpatientSettings.ColumnExists("HospitalAdmissionFileFeeItemID")
        Dim schemaMessage = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة هذا الإعداد."

        HospitalAutoRoomInvoiceToggle.IsOn = hasAutoRoomInvoiceColumn AndAlso HospitalInpatientSettings.AutoRoomInvoiceEnabled()
        HospitalAutoRoomInvoiceToggle.Enabled = hasAutoRoomInvoiceColumn AndAlso companyScope
        If Not hasAutoRoomInvoiceColumn Then HospitalAutoRoomInvoiceToggle.ToolTip = schemaMessage

        HospitalStructuredPrescriptionToggle.IsOn = hasPrescriptionColumn AndAlso HospitalInpatientSettings.StructuredPrescriptionEnabled()
        HospitalStructuredPrescriptionToggle.Enabled = hasPrescriptionColumn AndAlso companyScope
        If Not hasPrescriptionColumn Then HospitalStructuredPrescriptionToggle.ToolTip = schemaMessage

        ' An ID of 0 means no item, which leaves the name empty without a lookup.
        hospitalAdmissionFeeItemId = If(hasAdmissionFeeColumn, HospitalInpatientSettings.AdmissionFileFeeItemID(), 0L)
        HospitalAdmissionFeeName.Text =
            If(hospitalAdmissionFeeItemId > 0, Convert.ToString(OBJ.GetValue(
                "SELECT ItemName FROM TblItem WHERE ItemID=" & hospitalAdmissionFeeItemId.ToString(Globalization.CultureInfo.InvariantCulture), "ItemName")), "")
        HospitalAdmissionFeeName.Enabled = hasAdmissionFeeColumn AndAlso companyScope
        If Not hasAdmissionFeeColumn Then
            HospitalAdmissionFeeName.ToolTip = schemaMessage
            HospitalAdmissionFeeName.Text = ""
        Else
            HospitalAdmissionFeeName.ToolTip = "صنف خدمة ثابت يُضاف سطرًا واحدًا إلى فاتورة إيواء كل ملف دخول عند تفعيله؛ الفراغ يطفئه."
        End If

        hospitalPharmacySheetId = If(hasPrescriptionColumn, HospitalInpatientSettings.PharmacySheetID(), 0L)
        HospitalPharmacySheetName.Text =
            If(hospitalPharmacySheetId > 0, Convert.ToString(OBJ.GetValue(
                "SELECT SheetName FROM TblSheet WHERE SheetID=" & hospitalPharmacySheetId.ToString(Globalization.CultureInfo.InvariantCulture), "SheetName")), "")
        HospitalPharmacySheetName.Enabled = hasPrescriptionColumn AndAlso companyScope

        ' The minutes value is loaded regardless of the column; only the enabled state depends on
        ' it.
        HospitalOverdueMinutesSpin.Value = HospitalInpatientSettings.MedicationOverdueMinutes()
        HospitalOverdueMinutesSpin.Enabled = hasPrescriptionColumn AndAlso companyScope

        ShowHospitalSchemaState()
        RefreshPharmacyCatalogState(companyScope)
    End Sub

End Class
