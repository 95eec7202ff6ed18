' Edits a lab template's field list on a partial form, keeps each template's tube type and print
' note in step with the selected template, and routes the advanced menu to its dialogs. The
' creating flag divides the screen into two modes. While creating, edits stay in the fields table
' and SaveClicked writes them, with the chosen tube type and print note, in one pass. Otherwise,
' tube type and print note changes save at once to the selected template. The tubeBinding and
' printNoteBinding flags mark programmatic value changes so the save handlers skip them.
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Partial Public Class FrmLabTemplateMap
    Inherits XtraForm

    ''' <summary>
    ''' Deletes the focused field row after checking that at least one active field would remain. A
    ''' field already stored in the database (TemplateFieldID above zero) needs a Yes answer first,
    ''' and the prompt adds how many reference ranges and device codes are tied to it. A row without
    ''' a stored id is deleted with no prompt. Any exception is shown in the status label and not
    ''' rethrown.
    ''' </summary>
    Private Sub DeleteFocusedField()
        Try
            Dim row = FieldView.GetFocusedDataRow()
            If row Is Nothing OrElse row.RowState = DataRowState.Deleted Then
                StatusLabel.Text = "اختر السطر الذي تريد حذفه من حقول القالب."
                Return
            End If

            ' When the form is not yet editing, EditClicked is called first, and the method goes
            ' on only if creating is now set and fields exists.
            If Not creating Then
                Dim key = Convert.ToString(row("FieldKey"), CultureInfo.InvariantCulture)
                EditClicked(Nothing, EventArgs.Empty)
                If Not creating OrElse fields Is Nothing Then Return
                ' Looks up the same field in fields by its FieldKey, compared case-insensitively,
                ' so the row that gets deleted is in the editable table. If no key matches,
                ' nothing is deleted.
                row = fields.Rows.Cast(Of DataRow)().FirstOrDefault(
                    Function(candidate) String.Equals(Convert.ToString(candidate("FieldKey"), CultureInfo.InvariantCulture), key, StringComparison.OrdinalIgnoreCase))
                If row Is Nothing Then Return
            Else
                ' Commits any open cell edit before reading the focused row again, so a newly
                ' typed row is a real DataRow that can be deleted.
                FieldView.CloseEditor()
                FieldView.UpdateCurrentRow()
                row = FieldView.GetFocusedDataRow()
                If row Is Nothing OrElse row.RowState = DataRowState.Deleted Then Return
            End If

            If ActiveFieldCount() <= 1 Then
                StatusLabel.Text = "القالب يحتاج حقلًا واحدًا على الأقل؛ لا يُحذف آخر سطر."
                Return
            End If

            Dim label = Convert.ToString(row("FieldLabel"), CultureInfo.CurrentCulture).Trim()
            ' Uses 0 when the column or value is missing, which treats the row as never saved and
            ' skips the confirmation.
            Dim templateFieldId = If(fields.Columns.Contains("TemplateFieldID") AndAlso Not row.IsNull("TemplateFieldID"),
                Convert.ToInt64(row("TemplateFieldID"), CultureInfo.InvariantCulture), 0L)
            If templateFieldId > 0 Then
                Dim referenceCount = If(row.IsNull("ReferenceCount"), 0, Convert.ToInt32(row("ReferenceCount"), CultureInfo.InvariantCulture))
                Dim deviceCodes = LabTemplateSettingsService.CountFieldDeviceCodes(ConnectionString, templateFieldId, CurrentUser)
                Dim message = "حذف «" & label & "» من القالب؟ يُحذف من النسخة الجديدة عند الحفظ، ونتائج المرضى السابقة لا تتغير."
                If referenceCount > 0 Then message &= Environment.NewLine & "مجالاته المرجعية (" & referenceCount & ") تبقى على النسخة السابقة."
                If deviceCodes > 0 Then message &= Environment.NewLine & "مربوط بأكواد جهاز (" & deviceCodes & ")؛ أعد ربطها بعد الحفظ إن لزم."
                If XtraMessageBox.Show(Me, message, "حذف السطر",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
            End If

            ' For a row that was already saved, Delete only marks it Deleted, so the save can
            ' still see it. A row added since the last load is removed outright.
            row.Delete()
            SyncOptionsColumn(Nothing)
            StatusLabel.Text = "حُذف «" & label & "»؛ احفظ لتطبيق النسخة الجديدة. النتائج السابقة لا تتغير."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.DeleteFocusedField", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Gives a new grid row its defaults: a generated key, Narrative kind, not required, no
    ''' reference ranges, and a display order one past ActiveFieldCount.
    ''' </summary>
    Private Sub NewField(sender As Object, e As InitNewRowEventArgs) Handles FieldView.InitNewRow
        FieldView.SetRowCellValue(e.RowHandle, ColKey, NextFieldKey(""))
        FieldView.SetRowCellValue(e.RowHandle, ColKind, "Narrative")
        FieldView.SetRowCellValue(e.RowHandle, ColOrder, ActiveFieldCount() + 1)
        FieldView.SetRowCellValue(e.RowHandle, ColRequired, False)
        FieldView.SetRowCellValue(e.RowHandle, ColReferenceCount, 0)
    End Sub

    ''' <summary>
    ''' Builds a unique FieldKey from a label by keeping only ASCII letters, digits and underscore,
    ''' capped at 40 characters. For example, "Hb (g/dL)" becomes "HbgdL". If that key is taken it
    ''' becomes "HbgdL1", then "HbgdL2". A label that is empty, fully non-Latin, or starts with a
    ''' digit or underscore falls back to "F" plus a three-digit number. That number starts one past
    ''' the count of existing keys: with 3 keys it is F004, and if F004 is taken it moves to F005.
    ''' </summary>
    Private Function NextFieldKey(label As String) As String
        ' مفتاح ثابت للحقل، لا بعنوانه. يُولّد عند الإنشاء فقط؛ تقوم محاذاته على هذا
        ' المفتاح، فتغيير العنوان (أو إعادة ترقيم الترتيب) لا يفصل الحقل عن نتائجه.
        ' FieldKey ترميز داخلي (لاتيني/أرقام/شرطة سفلية) لذلك لا يُترجم.
        Dim sanitized = System.Text.RegularExpressions.Regex.Replace(If(label, ""), "[^A-Za-z0-9_]", "")
        If sanitized.Length > 40 Then sanitized = sanitized.Substring(0, 40)
        If sanitized.Length = 0 OrElse Not Char.IsLetter(sanitized(0)) Then sanitized = "F"
        ' Keys of rows marked Deleted are left out, so their keys can be given out again. The
        ' lookup is case-sensitive.
        Dim taken As New HashSet(Of String)(StringComparer.Ordinal)
        If fields IsNot Nothing Then
            For Each existing As DataRow In fields.Rows
                If existing.RowState <> DataRowState.Deleted Then
                    taken.Add(Convert.ToString(existing("FieldKey"), CultureInfo.InvariantCulture).Trim())
                End If
            Next
        End If
        Dim suffix = 0
        Dim candidate = sanitized
        If sanitized = "F" Then
            suffix = taken.Count + 1
            candidate = "F" & suffix.ToString("000", CultureInfo.InvariantCulture)
        End If
        Do While taken.Contains(candidate)
            suffix += 1
            candidate = sanitized & suffix.ToString(If(sanitized = "F", "000", ""), CultureInfo.InvariantCulture)
        Loop
        Return candidate
    End Function

    Private Sub DirectoryDoubleClicked(sender As Object, e As EventArgs) Handles DirectoryView.DoubleClick
        ' ضغطة مزدوجة على خدمة في الدليل تضيفها كحقل في القالب المفتوح (نسخ)؛
        ' هكذا تُملأ الحقول بدلًا من استيرادها دفعة واحدة.
        If loading OrElse Not creating OrElse fields Is Nothing Then Return
        ' The hit test skips double-clicks on headers or empty grid space. If the event args carry
        ' no mouse position, the check is skipped and the focused row is used.
        Dim mouse = TryCast(e, DXMouseEventArgs)
        If mouse IsNot Nothing Then
            Dim hit As GridHitInfo = DirectoryView.CalcHitInfo(mouse.Location)
            If Not hit.InRow AndAlso Not hit.InRowCell Then Return
        End If
        Dim row = DirectoryView.GetFocusedDataRow()
        If row IsNot Nothing Then AddServiceField(Convert.ToString(row("ItemName"), CultureInfo.CurrentCulture).Trim())
    End Sub

    ''' <summary>
    ''' Appends a directory service as a Numeric field. A label that is empty, or already used by an
    ''' active field (current-culture, case-insensitive), is refused with a status message.
    ''' </summary>
    Private Sub AddServiceField(label As String)
        If label.Length = 0 Then Return
        ' Commits the grid's pending edit first, so the duplicate check sees labels that were just
        ' typed.
        FieldView.CloseEditor()
        FieldView.UpdateCurrentRow()
        For Each existing As DataRow In fields.Rows
            If existing.RowState <> DataRowState.Deleted AndAlso
                    String.Equals(Convert.ToString(existing("FieldLabel"), CultureInfo.CurrentCulture).Trim(), label, StringComparison.CurrentCultureIgnoreCase) Then
                StatusLabel.Text = "«" & label & "» موجود في القالب."
                Return
            End If
        Next
        Dim row = fields.NewRow()
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"FieldKey", NextFieldKey(label)},
            {"FieldLabel", label},
            {"FieldKind", "Numeric"},
            {"UnitLabel", ""},
            {"GroupName", ""},
            {"DisplayOrder", ActiveFieldCount() + 1},
            {"IsRequired", False},
            {"ConfigOptions", ""},
            {"ExpectedText", ""},
            {"ReferenceCount", 0}
        }
        ' Only columns that fields actually has get a value, so a table with fewer columns still
        ' accepts the row.
        For Each item In values
            If fields.Columns.Contains(item.Key) Then row(item.Key) = item.Value
        Next
        fields.Rows.Add(row)
        ' Moves grid focus to the last row (RowCount - 1).
        FieldView.FocusedRowHandle = FieldView.RowCount - 1
        StatusLabel.Text = "أُضيف «" & label & "» إلى القالب. حدد النوع والوحدة ثم احفظ."
    End Sub

    ''' <summary>
    ''' Returns the selected template kind as a string. When nothing is selected this is an empty
    ''' string, which matches no kind.
    ''' </summary>
    Private Function KindCode() As String
        Return Convert.ToString(KindSelector.EditValue, CultureInfo.InvariantCulture)
    End Function

    Private Sub KindChanged(sender As Object, e As EventArgs) Handles KindSelector.SelectedIndexChanged
        ' Acts only when a new, still-empty template is switched to BloodTransfusion, so switching
        ' kinds never adds presets to a template that already has fields.
        If Not creating OrElse fields Is Nothing OrElse ActiveFieldCount() > 0 OrElse KindCode() <> "BloodTransfusion" Then Return

        ' Fresh template only: editable field names, clinical values start empty.
        Dim presets(,) As String = {
            {"BloodUnitNo", "Blood unit number", "LabelText"},
            {"BloodGroup", "Blood group", "LabelText"},
            {"Rh", "Rh", "LabelText"},
            {"ExpiryDate", "Expiry date", "DateText"},
            {"VirusScreen", "Viral screen result", "LabelText"},
            {"VirusScreenMethod", "Viral screen method", "LabelText"},
            {"Vdrl", "VDRL result", "LabelText"},
            {"VdrlMethod", "VDRL method", "LabelText"},
            {"Crossmatch", "Crossmatch result", "LabelText"},
            {"CrossmatchTemperature", "Crossmatch temperature", "LabelText"},
            {"DateOfTest", "Date of test", "DateText"}}
        ' The values are positional, so they must follow the column order of fields: key, label,
        ' kind, empty unit, group "Blood Transfusion", display order 1 to 11, not required, empty
        ' options and expected text, and zero references.
        For index = 0 To presets.GetUpperBound(0)
            fields.Rows.Add(New Object() {presets(index, 0), presets(index, 1), presets(index, 2),
                "", "Blood Transfusion", index + 1, False, "", "", 0})
        Next
        StatusLabel.Text = "أسماء حقول نقل الدم قابلة للتعديل؛ القيم السريرية كلها تبدأ فارغة."
    End Sub

    ''' <summary>
    ''' Saves the template being edited. The focused field key, service, copy flag, tube type and
    ''' print note are all captured before the database calls, because RefreshCatalog and
    ''' RestoreSelection run afterwards and the final message and selection depend on the mode the
    ''' save started in.
    ''' </summary>
    Private Sub SaveClicked(sender As Object, e As EventArgs) Handles BtnSave.Click
        If Not creating Then Return
        Try
            FieldView.CloseEditor()
            FieldView.UpdateCurrentRow()
            Dim selectedKey = FocusedFieldKey()
            ' Renumbers display order from the current grid order, so the saved order matches what
            ' the user sees.
            RenumberFields(OrderedFields())

            Dim serviceId = SelectedId(ServiceSelector)
            Dim wasCopy = copying
            Dim tubeTypeId = SelectedId(TubeTypeSelector)
            Dim printNote = PrintNoteEditor.Text.Trim()

            Dim templateId As Long
            Dim mapNotice As String = Nothing
            ' Picks one of four paths. A copy always becomes a standalone template. An edit of an
            ' existing template (editingSource) is revised and remapped. A new template with a
            ' service is created and mapped. Otherwise it is created unmapped.
            If copying Then
                templateId = LabTemplateSettingsService.CreateTemplate(ConnectionString, NameEditor.Text, TitleEditor.Text, KindCode(), fields, CurrentUser)
            ElseIf editingSource > 0 Then
                templateId = LabTemplateSettingsService.ReviseAndMapTemplate(
                    ConnectionString, serviceId, editingSource, NameEditor.Text, TitleEditor.Text, KindCode(), fields, CurrentUser, mapNotice)
            ElseIf serviceId > 0 Then
                templateId = LabTemplateSettingsService.CreateAndMapTemplate(ConnectionString, serviceId, NameEditor.Text, TitleEditor.Text, KindCode(), fields, CurrentUser)
            Else
                templateId = LabTemplateSettingsService.CreateTemplate(ConnectionString, NameEditor.Text, TitleEditor.Text, KindCode(), fields, CurrentUser)
            End If
            ' The two apply steps report failure only through StatusLabel. It is cleared before
            ' each call and read afterwards, so both failure texts are collected into applyFailure
            ' and added to the final message.
            StatusLabel.Text = ""
            ApplyTubeTypeAfterSave(templateId, tubeTypeId)
            Dim tubeFailure = StatusLabel.Text
            StatusLabel.Text = ""
            ApplyPrintNoteAfterSave(templateId, printNote)
            Dim applyFailure = (tubeFailure & " " & StatusLabel.Text).Trim()
            RefreshCatalog(templateId)
            ' After a copy the service selector is left alone and RestoreSelection gets service 0,
            ' because the copy is not mapped to any service.
            If serviceId > 0 AndAlso Not wasCopy Then ServiceSelector.EditValue = serviceId
            RestoreSelection(If(wasCopy, 0, serviceId), selectedKey)
            StatusLabel.Text = If(wasCopy, "حُفظت نسخة مستقلة. اختر خدمة أخرى ثم اربطها بها من المزيد.",
                If(serviceId > 0, "حُفظ التحليل ورُبط بالخدمة. النتائج السابقة لم تتغير.",
                "حُفظ القالب. اختر خدمة لربطه بها.")) & If(String.IsNullOrEmpty(mapNotice), "", " " & mapNotice) &
                If(String.IsNullOrEmpty(applyFailure), "", " " & applyFailure)
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabTemplateMap.SaveClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Restores the service's default template, after confirming that unsaved edits can be
    ''' discarded and asking a second Yes/No question. A missing service is thrown as an exception
    ''' so its message reaches the status label through the catch.
    ''' </summary>
    Private Sub RestoreClicked(sender As Object, e As EventArgs) Handles BtnRestore.Click, MenuRestore.Click
        If Not ConfirmDiscard() Then Return
        Try
            Dim serviceId = SelectedId(ServiceSelector)
            If serviceId <= 0 Then Throw New InvalidOperationException("اختر خدمة مختبر أولاً.")
            If XtraMessageBox.Show(Me,
                    "استعادة القالب الافتراضي لهذه الخدمة؟ سيبقى القالب المخصص والتقارير القديمة محفوظين.",
                    "إعداد المختبر", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

            Dim templateId = LabTemplateSettingsService.RestorePackageTemplate(ConnectionString, serviceId, CurrentUser)
            RefreshCatalog(templateId)
            ServiceSelector.EditValue = serviceId
            RestoreSelection(serviceId, "")
            StatusLabel.Text = "استُعيد القالب الافتراضي لهذه الخدمة."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.RestoreClicked", ex.Message)
        End Try
    End Sub

    Private Sub AdvancedClicked(sender As Object, e As EventArgs) Handles BtnAdvanced.Click
        ' إظهار القائمة فوق الزر مباشرة في جميع الحالات (تجنّب طفو الزوايا عند الحافة).
        AdvancedMenu.Show(BtnAdvanced, New Point(0, -AdvancedMenu.GetPreferredSize(Size.Empty).Height))
    End Sub

    Private Sub ReportGroupsClicked(sender As Object, e As EventArgs) Handles MenuReportGroups.Click
        Using screen As New FrmLabReportGroups() With {.ConnectionString = ConnectionString}
            screen.ShowDialog(Me)
        End Using
    End Sub

    Private Sub TubeTypesClicked(sender As Object, e As EventArgs) Handles MenuTubeTypes.Click
        Using screen As New FrmLabTubeTypes() With {.ConnectionString = ConnectionString}
            screen.ShowDialog(Me)
        End Using
        ' Reloads the tube type list after the dialog closes, so types added or renamed there show
        ' up in the selector.
        LoadTubeTypes()
    End Sub

    Private Sub LabelSettingsClicked(sender As Object, e As EventArgs) Handles MenuLabelSettings.Click
        Using screen As New FrmLabLabelSettings() With {.ConnectionString = ConnectionString}
            screen.ShowDialog(Me)
        End Using
    End Sub

    Private Sub ExternalSettingsClicked(sender As Object, e As EventArgs) Handles MenuExternalSettings.Click
        Using screen As New FrmLabExternalSettings() With {.ConnectionString = ConnectionString}
            screen.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Rebinds the tube type list and keeps the current selection. tubeBinding stays set
    ''' throughout, so TubeTypeChanged does not save a value while it is being rebound. If loading
    ''' fails, the data source is cleared, which also turns off TubeTypeFollowsTemplate.
    ''' </summary>
    Private Sub LoadTubeTypes()
        tubeBinding = True
        Try
            Dim current = TubeTypeSelector.EditValue
            TubeTypeSelector.Properties.DataSource = LabTubeTypeService.ReadTypes(ConnectionString, False)
            TubeTypeSelector.EditValue = current
        Catch ex As Exception
            TubeTypeSelector.Properties.DataSource = Nothing
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.LoadTubeTypes", ex.Message)
        Finally
            tubeBinding = False
        End Try
    End Sub

    ''' <summary>
    ''' Shows the stored tube type only when exactly one catalog row matches the template's IDNumber
    ''' and its TubeTypeID is positive. Otherwise the selector is cleared. The tubeBinding flag
    ''' stops this change from being saved back.
    ''' </summary>
    Private Sub TubeTypeFollowsTemplate(sender As Object, e As EventArgs) Handles TemplateSelector.EditValueChanged
        ' نوع الأنبوب لكل قالب: عند اختيار قالب يُعرض نوعه المخزن (أو لا شيء).
        If creating OrElse TubeTypeSelector.Properties.DataSource Is Nothing Then Return
        tubeBinding = True
        Try
            Dim templates = TryCast(TemplateSelector.Properties.DataSource, DataTable)
            Dim templateId = SelectedId(TemplateSelector)
            Dim tubeId As Object = Nothing
            If templates IsNot Nothing AndAlso templateId > 0 AndAlso templates.Columns.Contains("TubeTypeID") Then
                Dim rows = templates.Select("IDNumber=" & templateId.ToString(CultureInfo.InvariantCulture))
                If rows.Length = 1 AndAlso Convert.ToInt64(rows(0)("TubeTypeID"), CultureInfo.InvariantCulture) > 0 Then
                    tubeId = rows(0)("TubeTypeID")
                End If
            End If
            TubeTypeSelector.EditValue = tubeId
        Finally
            tubeBinding = False
        End Try
    End Sub

    ''' <summary>
    ''' While creating, the value is not saved here. SaveClicked applies it through
    ''' ApplyTubeTypeAfterSave once the template exists.
    ''' </summary>
    Private Sub TubeTypeChanged(sender As Object, e As EventArgs) Handles TubeTypeSelector.EditValueChanged
        ' نوع الأنبوب لكل قالب: يُحفظ فور الاختيار على قالب قائم.
        If tubeBinding OrElse loading OrElse creating Then Return
        Dim templateId = SelectedId(TemplateSelector)
        If templateId <= 0 Then Return
        Try
            ' Passing 0 (no selection) clears the template's tube type. The directory then shows
            ' an empty tube name.
            LabTemplateSettingsService.SetTemplateTubeType(ConnectionString, templateId, SelectedId(TubeTypeSelector), CurrentUser)
            ShowTemplateTube(templateId, If(SelectedId(TubeTypeSelector) > 0, TubeTypeSelector.Text, ""))
            StatusLabel.Text = If(SelectedId(TubeTypeSelector) > 0,
                "حُفظ نوع الأنبوب للقالب؛ يُطبع على ملصقات العينات الجديدة.",
                "أُلغي نوع الأنبوب للقالب.")
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.TubeTypeChanged", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Callable from other types in the same assembly.
    ''' </summary>
    Friend Sub ShowTemplateTube(templateId As Long, tubeName As String)
        ' يُحدّث عرض نوع الأنبوب في الدليل.
        Dim list = TryCast(DirectoryGrid.DataSource, DataTable)
        If list IsNot Nothing AndAlso list.Columns.Contains("TubeName") AndAlso list.Columns.Contains("TemplateID") Then
            ' Every directory row with this TemplateID is updated, and the search text is rebuilt
            ' afterwards so it matches the new tube name.
            For Each row As DataRow In list.Rows
                If Convert.ToInt64(row("TemplateID"), CultureInfo.InvariantCulture) = templateId Then
                    row("TubeName") = If(tubeName, "")
                End If
            Next
            BuildSearchText(list)
        End If
    End Sub

    ''' <summary>
    ''' Handles the same TemplateSelector event as TubeTypeFollowsTemplate and loads the stored
    ''' note, or an empty one when no single catalog row matches. printNoteBinding is set while the
    ''' text is assigned programmatically.
    ''' </summary>
    Private Sub PrintNoteFollowsTemplate(sender As Object, e As EventArgs) Handles TemplateSelector.EditValueChanged
        ' سطر الطباعة لكل قالب: عند اختيار قالب يُعرض سطره المخزن (أو لا شيء).
        If creating Then Return
        printNoteBinding = True
        Try
            Dim templates = TryCast(TemplateSelector.Properties.DataSource, DataTable)
            Dim templateId = SelectedId(TemplateSelector)
            Dim note = ""
            If templates IsNot Nothing AndAlso templateId > 0 AndAlso templates.Columns.Contains("PrintNote") Then
                Dim rows = templates.Select("IDNumber=" & templateId.ToString(CultureInfo.InvariantCulture))
                If rows.Length = 1 Then note = Convert.ToString(rows(0)("PrintNote"), CultureInfo.CurrentCulture)
            End If
            PrintNoteEditor.Text = note
        Finally
            printNoteBinding = False
        End Try
    End Sub

    Private Sub PrintNoteLeft(sender As Object, e As EventArgs) Handles PrintNoteEditor.Leave
        ' سطر الطباعة تحت التحليل: يُحفظ عند مغادرة الحقل إن تغيّر، بلا شريط حفظ.
        If printNoteBinding OrElse loading OrElse creating Then Return
        Dim templateId = SelectedId(TemplateSelector)
        If templateId <= 0 Then Return
        Try
            Dim templates = TryCast(TemplateSelector.Properties.DataSource, DataTable)
            Dim rows = If(templates Is Nothing OrElse Not templates.Columns.Contains("PrintNote"), Nothing,
                templates.Select("IDNumber=" & templateId.ToString(CultureInfo.InvariantCulture)))
            ' The stored note is read from the catalog row, not the database, so the comparison
            ' needs no round trip. For example, a stored "Fasting" against a typed " Fasting " is
            ' equal after Trim, and nothing is saved.
            Dim stored = If(rows IsNot Nothing AndAlso rows.Length = 1,
                Convert.ToString(rows(0)("PrintNote"), CultureInfo.CurrentCulture), "")
            Dim note = PrintNoteEditor.Text.Trim()
            If String.Equals(stored, note, StringComparison.Ordinal) Then Return
            LabTemplateSettingsService.SetTemplatePrintNote(ConnectionString, templateId, note, CurrentUser)
            ' Updates the cached catalog row so a later comparison, or reselecting the template,
            ' sees the saved note without a reload.
            If rows IsNot Nothing AndAlso rows.Length = 1 Then rows(0)("PrintNote") = note
            StatusLabel.Text = If(note.Length > 0,
                "حُفظ السطر؛ يُطبع تحت التحليل في النتائج الجديدة، وللنتائج المحفوظة بزر «تحديث».",
                "أُلغي السطر؛ لن يُطبع شيء تحت التحليل.")
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.PrintNoteLeft", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A blank note is skipped, so saving a template with no note writes nothing. Failures go to
    ''' StatusLabel, where SaveClicked picks them up.
    ''' </summary>
    Private Sub ApplyPrintNoteAfterSave(templateId As Long, note As String)
        ' سطر الطباعة يُحفظ على القالب لا على النموذج المعروض: يُطبّق عليه بعد الحفظ.
        If templateId <= 0 OrElse String.IsNullOrWhiteSpace(note) Then Return
        Try
            LabTemplateSettingsService.SetTemplatePrintNote(ConnectionString, templateId, note, CurrentUser)
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.ApplyPrintNoteAfterSave", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the print note, this runs even when tubeTypeId is 0, so the saved template always
    ''' gets the screen's tube choice, including none. Failures go to StatusLabel for SaveClicked to
    ''' collect.
    ''' </summary>
    Private Sub ApplyTubeTypeAfterSave(templateId As Long, tubeTypeId As Long)
        ' نوع الأنبوب المختار في الشاشة يُطبّق على القالب بعد حفظه.
        If templateId <= 0 Then Return
        Try
            LabTemplateSettingsService.SetTemplateTubeType(ConnectionString, templateId, tubeTypeId, CurrentUser)
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.ApplyTubeTypeAfterSave", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the device center outside creating mode.
    ''' </summary>
    Private Sub OpenDeviceCenter()
        If creating Then
            StatusLabel.Text = "احفظ القالب أو ألغِ التعديل قبل فتح أجهزة التحاليل."
            Return
        End If
        Try
            ' تدفق ثابت: اختر خدمة عيّنة، ثم افتح الأجهزة، ثم اربط قالب تقرير
            ' لكل كود. تُفتح شاشة الأجهزة على عيادة هذه الخدمة.
            Dim serviceId = SelectedId(ServiceSelector)
            Dim serviceTable = TryCast(ServiceSelector.Properties.DataSource, DataTable)
            Using screen As New FrmLabDeviceCenter() With {.ConnectionString = ConnectionString}
                ' The clinic is set only when exactly one service row matches ItemID. Otherwise
                ' the dialog opens with no ClinicID assigned.
                If Not creating AndAlso serviceId > 0 AndAlso serviceTable IsNot Nothing Then
                    Dim rows = serviceTable.Select("ItemID=" & serviceId.ToString(CultureInfo.InvariantCulture))
                    If rows.Length = 1 Then screen.ClinicID = Convert.ToInt64(rows(0)("EiadaNo"), CultureInfo.InvariantCulture)
                End If
                screen.ShowDialog(Me)
            End Using
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmLabTemplateMap.OpenDeviceCenter", "تعذر فتح أجهزة التحاليل: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Routes each advanced menu item to its handler by comparing the sender. Any sender that
    ''' matches none of the five checks, which here is MenuUnmap, falls through to UnmapClicked.
    ''' </summary>
    Private Sub AdvancedSelection(sender As Object, e As EventArgs) Handles MenuMap.Click, MenuCopy.Click, MenuReference.Click, MenuSuggestions.Click, MenuDevices.Click, MenuUnmap.Click
        If sender Is MenuCopy Then
            CopyClicked(sender, e)
        ElseIf sender Is MenuMap Then
            MapClicked(sender, e)
        ElseIf sender Is MenuReference Then
            ApproveReferenceClicked(sender, e)
        ElseIf sender Is MenuSuggestions Then
            SuggestionsClicked(sender, e)
        ElseIf sender Is MenuDevices Then
            OpenDeviceCenter()
        Else
            UnmapClicked(sender, e)
        End If
    End Sub

End Class
