' Validates and saves imported rows shown in GridView1 through the engine held in _engine. The
' timer tick, the void wrapper, the save button and the accept button all run validation through
' ValidateAllAsync. ValidateAllAsync commits any open cell edit, runs the engine check and
' refreshes the form. SetBusy brackets each long step, and _busy stops a second operation from
' starting while one is running. Saving makes sure the rows are validated, asks about rows
' matching existing records, shows a confirmation summary, optionally backs up, then saves with
' progress reporting and a cancellation source that exists only for that save.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraExport
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Imports ZaldaTor

Partial Public Class FrmSmartImport
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Q - الأزرار وشريط الحالة"

    ''' <summary>
    ''' When the form is disposed, busy, editing a cell or unfocused, the tick returns without
    ''' stopping the timer, so it retries later. Once those checks pass the timer stops, and
    ''' validation runs only if there are rows and the engine is not already validated.
    ''' </summary>
    Private Async Sub RevalidateTick(sender As Object, e As EventArgs)
        If Me.IsDisposed OrElse _busy OrElse GridView1.IsEditing OrElse Not Me.ContainsFocus Then Exit Sub
        _revalidateTimer.Stop()
        If _engine.IsValidated OrElse _engine.Summarize.Total = 0 Then Exit Sub
        Await ValidateAllAsync()
    End Sub

    ''' <summary>
    ''' Wrapper for callers that need a Sub; the Boolean result of the validation is discarded.
    ''' </summary>
    Private Async Sub ValidateAll()
        Await Me.ValidateAllAsync()
    End Sub

    ''' <summary>
    ''' Returns False when busy or when validation throws, and True otherwise, including when there
    ''' are no rows at all.
    ''' </summary>
    Private Async Function ValidateAllAsync() As Task(Of Boolean)
        If _busy Then Return False
        ' Commits any pending grid edit so the value being typed is included in validation.
        GridView1.CloseEditor()
        If _engine.Summarize.Total = 0 Then Refreshall() : Return True
        SetBusy(True, "جاري التحقق من البيانات...")
        Try
            ' ConfigureAwait(True) resumes on the UI thread, which the grid and label updates that
            ' follow require.
            Await _engine.ValidateAsync().ConfigureAwait(True)
            AutoShowGroupsForNewItems()
            If _emptyFields.Count > 0 Then RecomputeEmptyColumns()
            Return True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر التحقق من البيانات.", ex, "FrmSmartImport.ValidateAllAsync", Me, "تعذر التحقق من البيانات" & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
            Return False
        Finally
            ' Busy state is cleared and the grid refreshed whether validation succeeded or threw.
            SetBusy(False, "")
            Refreshall()
        End Try
    End Function

    Private Async Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If _busy Then Exit Sub
        GridView1.CloseEditor()
        If _engine.Summarize.Total = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("لا توجد بيانات للحفظ.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Validates only when the engine's results are stale; if validation fails, the save stops
        ' there.
        If Not _engine.IsValidated Then
            Dim valid = Await ValidateAllAsync()
            If Not valid Then Exit Sub
        End If
        Dim sum = _engine.Summarize
        ' Rows with errors block the save unless the save-valid-only option is checked, in which
        ' case those rows are left out.
        If sum.ErrorCount > 0 AndAlso Not ChkSaveValidOnly.Checked Then
            DevExpress.XtraEditors.XtraMessageBox.Show("لا يمكن حفظ هذه البيانات لوجود أخطاء فيها... يرجي التحقق" & vbCrLf &
                                                       "صحح الخلايا الملونة بالأحمر، أو اختر «حفظ الصحيح فقط».",
                                                       "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim updateMatched = False
        Dim matched = _engine.ExistingMatchCount
        If matched > 0 Then
            ' Yes updates matched existing rows, No skips them, and any other answer cancels the
            ' whole save.
            Select Case AskExistingChoice(Me, matched)
                Case DialogResult.Yes
                    updateMatched = True
                Case DialogResult.No
                    updateMatched = False
                Case Else
                    Exit Sub
            End Select
        End If
        ' Example: 10 saveable rows and 3 matched give 13 when updating matched rows, and 10
        ' otherwise.
        Dim savable = sum.SaveableCount + If(updateMatched, matched, 0)
        If savable = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("لا توجد أسطر صالحة للحفظ.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim prv = _engine.Preview
        Dim msg = "سيتم حفظ " & savable.ToString(System.Globalization.CultureInfo.InvariantCulture) & " سطر" &
                  " في [ " & _engine.Profile.Title & " ]."
        If prv.NewValues.Count > 0 Then
            msg &= vbCrLf & vbCrLf & "وسيتم إنشاء قيم جديدة (القائمة ظاهرة في اللوحة الجانبية):" &
                   NewValuesLine(prv, SilaImportNewValueKind.Category, "فئات") &
                   NewValuesLine(prv, SilaImportNewValueKind.ItemGroup, "مجموعات") &
                   NewValuesLine(prv, SilaImportNewValueKind.ItemClassification, "تصنيفات") &
                   NewValuesLine(prv, SilaImportNewValueKind.Item, "أصناف") &
                   NewValuesLine(prv, SilaImportNewValueKind.Account, "حسابات")
        End If
        If sum.WarningCount > 0 Then
            msg &= vbCrLf & vbCrLf & "يوجد " & sum.WarningCount.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                   " سطر عليه تحذير، وسيحفظ بعد موافقتك."
        End If
        If updateMatched Then
            msg &= vbCrLf & "وستُعدَّل الأصناف الموجودة مسبقًا بالبيانات الجديدة (عددها " &
                   matched.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")."
        End If
        ' Matched rows are treated as part of SkippedCount. For example, 5 skipped with 3 matched
        ' rows being updated reports 2 skipped.
        Dim skippedRows = sum.SkippedCount - If(updateMatched, matched, 0)
        If skippedRows > 0 Then
            msg &= vbCrLf & "سيتم تخطي " & skippedRows.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                   " سطر موجود مسبقاً."
        End If
        If sum.ErrorCount > 0 Then
            msg &= vbCrLf & "لن تحفظ " & sum.ErrorCount.ToString(System.Globalization.CultureInfo.InvariantCulture) & " أسطر خاطئة."
        End If
        msg &= vbCrLf & vbCrLf & "هل تريد المتابعة؟"
        If DevExpress.XtraEditors.XtraMessageBox.Show(msg, "تأكيد الحفظ", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub

        ' A backup is attempted only when the option is both visible and checked. If it fails, the
        ' user chooses whether to continue without a backup or stop.
        If ChkBackupBefore.Visible AndAlso ChkBackupBefore.Checked Then
            Dim BackupMsg As String = ""
            SetBusy(True, "جاري أخذ نسخة احتياطية...")
            Dim BackupOk = SilaImportBackupService.TryBackupBeforeImport(BackupMsg)
            SetBusy(False, "")
            If Not BackupOk Then
                If DevExpress.XtraEditors.XtraMessageBox.Show("يـوجد خـطـأ في النسخ الإحتياطي" & vbCrLf & BackupMsg &
                                                              vbCrLf & vbCrLf & "هل تريد المتابعة بدون نسخة احتياطية؟",
                                                              "النسخ الإحتياطي", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub
            End If
        End If

        ' A new cancellation source is created for each save and kept in a field so the save can
        ' be stopped from elsewhere while it runs.
        _saveCancellation = New Threading.CancellationTokenSource
        SetBusy(True, "جاري الحفظ... (Esc أو زر الإغلاق لإيقاف الحفظ)")
        Dim result As SilaImportSaveResult = Nothing
        Dim cancelled As Boolean = False
        Try
            Dim progress As New Progress(Of String)(Sub(text) ShowImportProgress(text))
            result = Await _engine.SaveAsync(ChkSaveValidOnly.Checked, True, True, progress, _saveCancellation.Token, updateMatched).ConfigureAwait(True)
        Catch ex As Exception
            ' An exception becomes a failed result, so the reporting below handles thrown and
            ' returned failures the same way.
            result = SilaImportSaveResult.Fail(ex.Message)
        Finally
            ' The cancellation flag is read before the source is disposed and cleared.
            cancelled = _saveCancellation.IsCancellationRequested
            _saveCancellation.Dispose()
            _saveCancellation = Nothing
            SetBusy(False, "")
            Refreshall()
        End Try
        ' A cancelled, failed save whose message mentions cancelling is reported with a localized
        ' message saying nothing from this sheet was saved.
        If cancelled AndAlso result IsNot Nothing AndAlso Not result.Succeeded Then
            If result.Message.Contains("operation was canceled") OrElse result.Message.Contains("cancel") Then
                result.Message = "أُوقف الحفظ بطلبك؛ لم يُحفظ شيء من هذه الورقة."
            End If
        End If
        If result.Succeeded Then
            ' A history entry is written here only when the profile does not record its own
            ' history.
            If Not _engine.Profile.WritesOwnHistory Then SetUserHistory(0, 0, "استيراد ذكي", "استيراد [ " & _engine.Profile.Title & " ] عدد " & result.SavedCount.ToString(System.Globalization.CultureInfo.InvariantCulture) & " سطر وإنشاء " & result.CreatedValueCount.ToString(System.Globalization.CultureInfo.InvariantCulture) & " قيمة جديدة من " & LblSource.Text & " عند الساعة: " & Now & " ")
            LblProgress.Text = result.Message
            DevExpress.XtraEditors.XtraMessageBox.Show(result.Message, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' Translates the engine's code for unconfirmed new values into a readable message; any
            ' other message is shown as returned.
            Dim Err As String = If(result.Message = "LOOKUP_CREATION_NOT_CONFIRMED", "يجب تأكيد إنشاء القيم الجديدة قبل الحفظ.", result.Message)
            LblProgress.Text = Err
            DevExpress.XtraEditors.XtraMessageBox.Show(Err, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Async Sub BtnAcceptVisible_Click(sender As Object, e As EventArgs) Handles BtnAcceptVisible.Click
        If _busy Then Exit Sub
        GridView1.CloseEditor()
        Dim visible = VisibleAcceptableRows()
        If visible.Count = 0 Then Exit Sub
        ' If any visible row is not yet accepted, all visible rows are passed with overrideErrors
        ' True. If all are already accepted, they are passed with False, so repeated clicks toggle
        ' the visible rows.
        Dim overrideErrors As Boolean = visible.Any(Function(r) Not r.Accepted)
        Dim toggled = _engine.SetAccepted(visible, overrideErrors)
        ' When the engine changed no rows, the form skips revalidation and leaves the status text
        ' unchanged.
        If toggled = 0 Then Exit Sub
        LblProgress.Text = If(overrideErrors,
                              "تجاوزت أخطاء " & toggled.ToString(System.Globalization.CultureInfo.InvariantCulture) & " سطر ظاهر؛ ستدخل الحفظ وتبقى أسبابها تنبيهًا.",
                              "أُعيدت أخطاء " & toggled.ToString(System.Globalization.CultureInfo.InvariantCulture) & " سطر ظاهر.")
        ' Revalidates so the summary and cell colouring reflect the new accepted state.
        Await ValidateAllAsync()
    End Sub

#End Region

End Class
