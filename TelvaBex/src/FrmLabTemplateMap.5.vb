' Handles the actions of a lab template settings form: copying a template into an unsaved draft,
' mapping or unmapping a lab service to a saved template, viewing or approving adult reference
' ranges for a result field, opening the reference review dialog, and opening the report layout
' designer. The shared flags creating and copying mark a draft. Most actions refuse to run while
' creating is set, and ConfirmDiscard guards the paths that would lose the draft. After a database
' change, the handlers reload the catalog or template and call RestoreSelection with the
' remembered service and field key, so the user's focus survives the reload. Failures become a
' status-line message instead of propagating.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmLabTemplateMap
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer

    Private Sub CopyClicked(sender As Object, e As EventArgs)
        ' ConfirmDiscard returns True at once when no draft exists, so the user is asked only when
        ' a copy would overwrite unsaved draft input.
        If Not ConfirmDiscard() Then Return
        Try
            Dim sourceTemplateID = SelectedId(TemplateSelector)
            If sourceTemplateID <= 0 Then Throw New InvalidOperationException("اختر قالباً لنسخه أولاً.")
            ' Only reads from the source template. The copied fields live in the grid until the
            ' draft is saved, so the source is untouched here.
            fields = LabTemplateSettingsService.ReadFields(ConnectionString, sourceTemplateID, CurrentUser)
            FieldGrid.DataSource = fields
            ' While creating is True, mapping, range approval and suggestions all refuse to run.
            ' editingSource 0 means the draft is tied to no existing template.
            creating = True
            copying = True
            editingSource = 0
            ' Both texts get a suffix, e.g. a name "CBC" becomes "CBC (Copy)". This also means
            ' ConfirmDiscard will always prompt for a copied draft.
            NameEditor.Text &= " (Copy)"
            TitleEditor.Text &= " (Copy)"
            FieldView.OptionsBehavior.Editable = True
            ' An editable grid with the new-item row at the bottom lets the user add fields to the
            ' draft.
            FieldView.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
            ShowFieldColumns(True)
            BtnSave.Enabled = True
            StatusLabel.Text = "نسخة جديدة مستقلة؛ احفظها ثم اختر خدمة أخرى لربطها من المزيد. خدمة المصدر لن تتغير."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.CopyClicked", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing EditValue yields 0, and every caller treats a value &lt;= 0 as "nothing selected".
    ''' Invariant culture makes a string value convert the same way under any UI culture.
    ''' </summary>
    Private Function SelectedId(editor As BaseEdit) As Long
        If editor.EditValue Is Nothing Then Return 0
        Return Convert.ToInt64(editor.EditValue, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub MapClicked(sender As Object, e As EventArgs) Handles BtnMap.Click
        Try
            ' A draft has to be saved before it can be mapped.
            If creating Then Throw New InvalidOperationException("احفظ القالب الجديد قبل ربط الخدمة.")
            Dim serviceID = SelectedId(ServiceSelector)
            Dim templateID = SelectedId(TemplateSelector)
            If serviceID <= 0 OrElse templateID <= 0 Then Throw New InvalidOperationException("اختر خدمة المختبر والقالب المحفوظ.")
            ' The focused field is captured before RefreshCatalog, so RestoreSelection can refocus
            ' the same field afterwards.
            Dim focusedField = FocusedFieldKey()
            LabTemplateSettingsService.SetMapping(ConnectionString, serviceID, templateID, CurrentUser)
            RefreshCatalog(templateID)
            ' The mapped service is put back into the selector after the catalog reload, and then
            ' grid focus is restored.
            ServiceSelector.EditValue = serviceID
            RestoreSelection(serviceID, focusedField)
            StatusLabel.Text = "رُبطت الخدمة بالقالب. النتائج المنشورة سابقاً لم تتغير."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.MapClicked", ex.Message)
        End Try
    End Sub

    Private Sub ApproveReferenceClicked(sender As Object, e As EventArgs) Handles BtnApproveReference.Click
        Try
            If creating Then Throw New InvalidOperationException("احفظ القالب قبل اعتماد مجال مرجعي.")
            Dim templateID = SelectedId(TemplateSelector)
            Dim field = FieldView.GetFocusedDataRow()
            If templateID <= 0 OrElse field Is Nothing Then Throw New InvalidOperationException("اختر قالباً محفوظاً ثم حقل نتيجة.")
            ' A nonzero ReferenceCount makes this button read-only for the field: it lists the
            ' existing ranges and returns. Only a field with a count of 0 reaches the approval
            ' prompt.
            If Convert.ToInt32(field("ReferenceCount"), System.Globalization.CultureInfo.InvariantCulture) <> 0 Then
                Dim ranges = LabTemplateSettingsService.ReadReferenceRanges(ConnectionString, templateID, Convert.ToString(field("FieldKey"), System.Globalization.CultureInfo.InvariantCulture), CurrentUser)
                Dim lines As New List(Of String)
                For Each range As DataRow In ranges.Rows
                    Dim details As New List(Of String)
                    ' Each optional column adds a detail only when it is not null. For example, a
                    ' range with only Sex and Method set shows ExpectedText followed by those two
                    ' details in parentheses; a range with none shows ExpectedText alone.
                    If Not range.IsNull("Sex") Then details.Add("الجنس: " & Convert.ToString(range("Sex"), System.Globalization.CultureInfo.CurrentCulture))
                    If Not range.IsNull("AgeFrom") Then details.Add("العمر من: " & Convert.ToString(range("AgeFrom"), System.Globalization.CultureInfo.CurrentCulture) & " سنة")
                    If Not range.IsNull("AgeTo") Then details.Add("العمر إلى: " & Convert.ToString(range("AgeTo"), System.Globalization.CultureInfo.CurrentCulture) & " سنة")
                    If Not range.IsNull("Method") Then details.Add("الطريقة: " & Convert.ToString(range("Method"), System.Globalization.CultureInfo.CurrentCulture))
                    If Not range.IsNull("UnitLabel") Then details.Add("الوحدة: " & Convert.ToString(range("UnitLabel"), System.Globalization.CultureInfo.CurrentCulture))
                    lines.Add(Convert.ToString(range("ExpectedText"), System.Globalization.CultureInfo.CurrentCulture) & If(details.Count = 0, "", " (" & String.Join("، ", details) & ")"))
                Next
                ' If no rows come back despite the count, a fallback message is shown instead of
                ' an empty box.
                XtraMessageBox.Show(Me, If(lines.Count = 0, "لا توجد مجالات محفوظة لهذا الحقل الآن.", String.Join(Environment.NewLine, lines)),
                                    "المجالات المرجعية: " & Convert.ToString(field("FieldLabel"), System.Globalization.CultureInfo.CurrentCulture),
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim fieldKey = Convert.ToString(field("FieldKey"), System.Globalization.CultureInfo.InvariantCulture)
            Dim suggestion = LabTemplateSettingsService.SuggestedAdultReference(ConnectionString, templateID, fieldKey, CurrentUser)
            Dim prompt = "أدخل المجال المرجعي المحلي المعتمد للبالغين (18 سنة فأكثر) لهذا الحقل. راجع طريقة الجهاز والوحدة قبل التأكيد."
            ' A non-empty suggestion is appended to the prompt and also prefilled as the default
            ' response, where the user can accept, edit or clear it.
            If suggestion.Length > 0 Then
                prompt &= Environment.NewLine & "مثال منشور للمراجعة فقط من MedlinePlus؛ قد لا يناسب مختبرك: " & suggestion
            End If
            Dim reference As String
            ' Forces left-to-right entry for the range text.
            Using editor As New TextEdit With {.RightToLeft = RightToLeft.No}
                Dim inputArgs As New DevExpress.XtraEditors.XtraInputBoxArgs With {
                    .Owner = Me,
                    .Caption = "اعتماد مجال مرجعي",
                    .Prompt = prompt,
                    .DefaultResponse = suggestion,
                    .Editor = editor
                }
                ' Convert.ToString turns a Nothing result into an empty string, which the next
                ' check treats the same as blank input.
                reference = Convert.ToString(XtraInputBox.Show(inputArgs), System.Globalization.CultureInfo.CurrentCulture)
            End Using
            ' Blank or whitespace input ends the action silently without saving.
            If String.IsNullOrWhiteSpace(reference) Then Return
            ' A second confirmation is required, and any answer other than Yes aborts before
            ' anything is written.
            If XtraMessageBox.Show(Me, "هل اعتمد مسؤول المختبر هذا المجال لنتائج البالغين؟ لن يظهر قبل الحفظ، ولا يشمل الأطفال." & Environment.NewLine & reference, "تأكيد سريري", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
            LabTemplateSettingsService.ApproveAdultReference(ConnectionString, templateID, fieldKey, reference, CurrentUser)
            ' TemplateChanged is called directly to reload the template's fields, so the field's
            ' new ReferenceCount is shown. Service ID 0 is then passed so that only the field is
            ' refocused.
            TemplateChanged(Nothing, EventArgs.Empty)
            RestoreSelection(0, fieldKey)
            StatusLabel.Text = "تم اعتماد المجال للبالغين فقط؛ تُترك نتائج الأطفال دون مجال افتراضي."
        Catch ex As Exception
            ' Unlike the other handlers, this one also opens an error-details dialog with warning
            ' severity in addition to setting the status text.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
                                           ex, "FrmLabTemplateMap.ApproveReferenceClicked", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub SuggestionsClicked(sender As Object, e As EventArgs) Handles BtnSuggestions.Click
        ' Guard failures here go to the status line instead of through an exception.
        If creating Then
            StatusLabel.Text = "احفظ القالب قبل مراجعة المقترحات."
            Return
        End If
        Dim templateID = SelectedId(TemplateSelector)
        If templateID <= 0 Then
            StatusLabel.Text = "اختر قالب تحليل أولاً."
            Return
        End If
        Dim fieldKey = FocusedFieldKey()
        Using form As New FrmLabReferenceReview()
            form.ConnectionString = ConnectionString
            form.TemplateID = templateID
            form.ShowDialog(Me)
        End Using
        ' After the modal review dialog closes, the template is reloaded whatever happened inside
        ' it, and the previously focused field is refocused.
        TemplateChanged(Nothing, EventArgs.Empty)
        RestoreSelection(0, fieldKey)
    End Sub

    Private Sub DesignClicked(sender As Object, e As EventArgs) Handles BtnDesign.Click
        ' Without laboratory configuration permission, the click is ignored silently.
        If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then Return
        ' A negative Y offset equal to the menu's preferred height opens the menu above the
        ' button. For example, a menu 120 px tall appears at y = -120, so its bottom edge meets
        ' the button's top.
        DesignMenu.Show(BtnDesign, New Point(0, -DesignMenu.GetPreferredSize(Size.Empty).Height))
    End Sub

    Private Sub RestoreDesignClicked(sender As Object, e As EventArgs) Handles MenuRestoreSingle.Click, MenuRestoreGrouped.Click
        ' OrElse short-circuits, so a user without permission is never asked the question.
        If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() OrElse XtraMessageBox.Show(Me, "استرجاع التصميم الذي كان محفوظاً قبل إصلاح موضع QR والتجميع؟",
                                "استرجاع التصميم", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            ' The menu item that was clicked decides whether the grouped or the single layout
            ' backup is restored.
            LabResultPrinting.RestoreLayoutBackup(ConnectionString, sender Is MenuRestoreGrouped)
            StatusLabel.Text = "تم استرجاع التصميم السابق؛ لن يعاد إصلاحه تلقائياً."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.RestoreDesignClicked", ex.Message)
        End Try
    End Sub

    Private Sub DesignSelectionClicked(sender As Object, e As EventArgs) Handles MenuDesignSingle.Click, MenuDesignGrouped.Click, MenuRepairSingle.Click, MenuRepairGrouped.Click
        If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then Return
        ' Four menu items share this handler. Either grouped item selects the grouped layout, and
        ' either repair item selects the repair preview below.
        Dim groupedReport = sender Is MenuDesignGrouped OrElse sender Is MenuRepairGrouped
        Dim previewReport As RptLabResultReport = Nothing
        Try
            previewReport = LabResultPrinting.CreateDesignPreview(groupedReport)
            ' A failure while applying the saved layout is captured and turned into a question
            ' about falling back to the default design. Answering No returns, and the Finally
            ' block still disposes the preview.
            Try
                LabResultPrinting.ApplySavedLayout(previewReport, ConnectionString, groupedReport)
            Catch ex As Exception
                VelratoFailureDiagnostics.Capture(ex, "FrmLabTemplateMap.OpenSavedDesign", "", Nothing)
                If XtraMessageBox.Show(Me, "تعذر فتح التصميم المحفوظ." & Environment.NewLine &
                        "فتح التصميم الافتراضي الآن سيستبدل التصميم القديم عند حفظه. هل تتابع؟",
                        "تصميم المختبر", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
                ' The old preview is disposed before the variable is replaced, because the Finally
                ' block only disposes whatever report is held at the end.
                previewReport.Dispose()
                previewReport = LabResultPrinting.CreateDesignPreview(groupedReport)
            End Try
            ' The repair items discard the preview built so far and use one built from the
            ' database instead.
            If sender Is MenuRepairSingle OrElse sender Is MenuRepairGrouped Then
                previewReport.Dispose()
                previewReport = LabResultPrinting.CreateLayoutRepairPreview(ConnectionString, groupedReport)
            End If
            Using designer As New FrmReportsDesigner() With {
                .Rpt = previewReport,
                .RptName = LabResultPrinting.LayoutName(groupedReport),
                .DocumentType = 0,
                .UserName = CurrentUser.ToString(System.Globalization.CultureInfo.InvariantCulture)
            }
                designer.ShowDialog(Me)
            End Using
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.DesignSelectionClicked", "تعذر فتح التصميم: " & ex.Message)
        Finally
            ' Runs after the designer closes, and also on an early Return or an exception, so
            ' every preview created here is disposed exactly once.
            If previewReport IsNot Nothing Then previewReport.Dispose()
        End Try
    End Sub

    Private Sub MethodSettingsClicked(sender As Object, e As EventArgs) Handles BtnMethodSettings.Click
        OpenDeviceCenter()
    End Sub

    Private Sub UnmapClicked(sender As Object, e As EventArgs) Handles BtnUnmap.Click
        Try
            Dim serviceID = SelectedId(ServiceSelector)
            If serviceID <= 0 Then Throw New InvalidOperationException("اختر خدمة مختبر أولاً.")
            ' Declining returns before any change is made.
            If XtraMessageBox.Show(Me, "فك ربط القالب؟ ستستخدم الطلبات الجديدة النتيجة السردية العامة.", "المختبر", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            ' Template ID 0 is passed to SetMapping to remove the mapping, and RefreshCatalog(0)
            ' reloads with no template selected.
            LabTemplateSettingsService.SetMapping(ConnectionString, serviceID, 0, CurrentUser)
            RefreshCatalog(0)
            ServiceSelector.EditValue = serviceID
            ' An empty field key is passed because no template field remains to refocus.
            RestoreSelection(serviceID, "")
            StatusLabel.Text = "فُك ربط الخدمة بالقالب. النتائج القديمة محفوظة."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.UnmapClicked", ex.Message)
        End Try
    End Sub

    Private Sub RefreshClicked(sender As Object, e As EventArgs) Handles BtnRefresh.Click, MenuRefresh.Click
        If Not ConfirmDiscard() Then Return
        Dim serviceID = SelectedId(ServiceSelector)
        ' Both the service and the field are captured before RefreshCatalog, so RestoreSelection
        ' can put them back afterwards.
        Dim fieldKey = FocusedFieldKey()
        RefreshCatalog(SelectedId(TemplateSelector))
        RestoreSelection(serviceID, fieldKey)
    End Sub

    Private Function ConfirmDiscard() As Boolean
        If Not creating Then Return True
        ' Closing the editor and updating the current row first commits any cell still being typed
        ' into, so ActiveFieldCount sees it.
        FieldView.CloseEditor()
        FieldView.UpdateCurrentRow()
        ' A draft with an empty name, an empty title and no active fields is dropped without
        ' asking.
        If NameEditor.Text.Trim().Length = 0 AndAlso TitleEditor.Text.Trim().Length = 0 AndAlso ActiveFieldCount() = 0 Then Return True
        If XtraMessageBox.Show(Me, "تغييرات القالب لم تُحفظ. تجاهل المدخلات؟", "إعداد قوالب المختبر",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
            Return True
        End If
        ' When the user answers No, the status line explains why, and returning False makes every
        ' caller abort.
        StatusLabel.Text = "بقيت تعديلات القالب بلا حفظ؛ احفظ القالب لإثباتها أو أجب بنعم لتجاهلها."
        Return False
    End Function

    Private Sub TemplateMapClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A typed order is committed without resorting before the discard check. Setting e.Cancel
        ' keeps the form open if the user declines to discard.
        CommitTypedOrder(OrderResort.Skip)
        If Not ConfirmDiscard() Then e.Cancel = True
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the designer's component container only on an explicit dispose, and then lets
        ' the base form release its own resources.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
