' Maps laboratory services to result templates and manages each service's display order number,
' the catalog load, the search text and quick field creation. Selecting a service in
' ServiceSelector or the side directory shows its order number and switches TemplateSelector to
' the service's template, which reloads the header and field grid. A typed order number is saved
' through LabServiceOrderService on Enter, on leaving the box, or before another service is shown,
' and a catalog reload may follow. The flags loading, orderBinding, orderCommitting, headerBinding
' and creating are shared across these handlers and stop event handlers from acting while controls
' are being filled or a save is running.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmLabTemplateMap
    Inherits DevExpress.XtraEditors.XtraForm

#Region "رقم ترتيب الخدمة"

    ''' <summary>
    ''' Returns the service row only when the table bound to ServiceSelector has exactly one match.
    ''' A missing table, an id of zero or less, or a missing ItemID column gives Nothing. For id 42
    ''' the filter is "ItemID=42", formatted with the invariant culture so no group separators
    ''' appear.
    ''' </summary>
    Private Function ServiceRow(itemId As Long) As DataRow
        Dim services = TryCast(ServiceSelector.Properties.DataSource, DataTable)
        If services Is Nothing OrElse itemId <= 0L OrElse Not services.Columns.Contains("ItemID") Then Return Nothing
        Dim found = services.Select("ItemID=" & itemId.ToString(CultureInfo.InvariantCulture))
        Return If(found.Length = 1, found(0), Nothing)
    End Function

    ''' <summary>
    ''' Returns 0 for "no number": when the row, column or value is missing, when the value does not
    ''' parse, or when it is zero or less. The Integer.MaxValue placeholder written at the local
    ''' update below also reads back as 0, so CommitTypedOrder compares like with like.
    ''' </summary>
    Private Function SavedOrder(itemId As Long) As Integer
        Dim row = ServiceRow(itemId)
        If row Is Nothing OrElse Not row.Table.Columns.Contains("DisplayOrder") OrElse row.IsNull("DisplayOrder") Then Return 0
        Dim value As Integer
        If Not Integer.TryParse(Convert.ToString(row("DisplayOrder"), CultureInfo.InvariantCulture),
                                NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then Return 0
        ' الحدّ الأعلى يعني «بلا رقم».
        Return If(value <= 0 OrElse value >= Integer.MaxValue, 0, value)
    End Function

    ''' <summary>
    ''' Truncates the editor value and clamps it to 0..99999. For example, 12.7 gives 12, -3 gives 0
    ''' and 150000 gives 99999. Empty or unparsable input gives 0, and committing 0 clears the
    ''' service's number.
    ''' </summary>
    Private Function TypedOrder() As Integer
        Dim value = OrderEditor.EditValue
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0
        Dim typed As Decimal
        If Not Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture),
                                NumberStyles.Number, CultureInfo.InvariantCulture, typed) Then Return 0
        Return Convert.ToInt32(Math.Max(0D, Math.Min(Math.Truncate(typed), 99999D)))
    End Function

    ''' <summary>
    ''' Returns 0 when the service row or its EiadaNo value is missing. The result is passed as the
    ''' last argument to SetOrder.
    ''' </summary>
    Private Function ServiceClinic(itemId As Long) As Long
        Dim row = ServiceRow(itemId)
        If row Is Nothing OrElse Not row.Table.Columns.Contains("EiadaNo") OrElse row.IsNull("EiadaNo") Then Return 0L
        Return Convert.ToInt64(row("EiadaNo"), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' CommitTypedOrder returns early while orderBinding is set, so nothing reached during this
    ''' refill can save the value that was just loaded. Finally clears the flag even if binding
    ''' throws. The box stays disabled when no service is selected.
    ''' </summary>
    Private Sub BindOrderBox()
        orderBinding = True
        Try
            Dim saved = SavedOrder(orderItemId)
            OrderEditor.EditValue = If(saved > 0, CObj(saved), Nothing)
            OrderEditor.Enabled = orderItemId > 0L
        Finally
            orderBinding = False
        End Try
    End Sub

    ''' <summary>
    ''' The pending number must be committed before orderItemId moves to the new service; otherwise
    ''' the typed value would be lost or saved against the wrong service. Skip means no catalog
    ''' reload follows this save.
    ''' </summary>
    Private Sub ShowServiceOrder()
        CommitTypedOrder(OrderResort.Skip)
        orderItemId = SelectedId(ServiceSelector)
        BindOrderBox()
    End Sub

    ''' <summary>
    ''' Saves only when the typed number differs from the stored one. For example, stored 5 and
    ''' typed 5 returns at once. orderItemId is copied to a local because the failure path and later
    ''' steps rebind the box. orderCommitting blocks re-entry, such as Leave firing while this call
    ''' is running.
    ''' </summary>
    Private Sub CommitTypedOrder(resort As OrderResort)
        If loading OrElse orderBinding OrElse orderCommitting OrElse orderItemId <= 0L Then Return
        Dim itemId = orderItemId
        Dim typed = TypedOrder()
        If typed = SavedOrder(itemId) Then Return
        orderCommitting = True
        Try
            Dim saved = False
            Try
                ' A typed value of 0 is sent as is and clears the service's number.
                LabServiceOrderService.SetOrder(ConnectionString, itemId, typed, CurrentUser, ServiceClinic(itemId))
                saved = True
            Catch ex As Exception
                ' On failure, any pending reload is cancelled and the box is rebound to the stored
                ' number, so the rejected value is not shown as if it were saved.
                orderNote = VelratoFailureDiagnostics.CustomerFailureMessage(
                    ex, "FrmLabTemplateMap.CommitTypedOrder",
                    "تعذر حفظ رقم الترتيب: " & ex.Message)
                orderResortPending = False
                BindOrderBox()
            End Try
            If saved Then
                ' The database save has already succeeded, so an error while updating the local
                ' copy is ignored. Clearing stores Integer.MaxValue, which sorts unnumbered
                ' services after numbered ones and is hidden by DirectoryOrderDisplayText.
                Try
                    ' نحدّث الدليل المحلي كي يعكس الرقم الجديد دون إعادة تحميل.
                    Dim row = ServiceRow(itemId)
                    If row IsNot Nothing AndAlso row.Table.Columns.Contains("DisplayOrder") Then
                        row("DisplayOrder") = If(typed > 0, typed, Integer.MaxValue)
                    End If
                Catch
                End Try
                orderNote = If(typed > 0,
                    "حُفظ رقم الترتيب " & typed.ToString(CultureInfo.CurrentCulture) & " لهذا التحليل؛ يُطبَّق على إدخال النتائج والطباعة والملصق.",
                    "حُفظ رقم الترتيب: أُلغي رقم هذا التحليل، فيأتي بعد التحاليل المرقَّمة.")
                ' A reload is requested only for Immediate and AfterEvent.
                orderResortPending = resort <> OrderResort.Skip
            End If
            ' The note also stays in orderNote, because FinishOrderCommit may add to it or restore
            ' it after a reload.
            StatusLabel.Text = orderNote
            ' Enter finishes at once. Leave posts FinishOrderCommit with BeginInvoke, so the
            ' reload runs after the focus change has completed; this needs a window handle. Skip
            ' ends here.
            If resort = OrderResort.Immediate Then
                FinishOrderCommit()
                Return
            End If
            If resort = OrderResort.AfterEvent AndAlso IsHandleCreated Then
                BeginInvoke(New MethodInvoker(AddressOf FinishOrderCommit))
            End If
        Finally
            orderCommitting = False
        End Try
    End Sub

    ''' <summary>
    ''' When a reload is pending and the form is not loading, either the reload is postponed while a
    ''' new template is being created, or the catalog is reread and the selected template, service
    ''' and focused field are restored. If the reload fails, DirectoryGrid.DataSource is Nothing and
    ''' the note is dropped, so RefreshCatalog's error message stays visible.
    ''' </summary>
    Private Sub FinishOrderCommit()
        If IsDisposed OrElse Disposing Then Return
        Dim note = orderNote
        If orderResortPending AndAlso Not loading Then
            If creating Then
                note &= " يُعاد ترتيب الدليل بعد حفظ القالب."
            Else
                Dim itemId = SelectedId(ServiceSelector)
                Dim fieldKey = FocusedFieldKey()
                RefreshCatalog(SelectedId(TemplateSelector))
                RestoreSelection(itemId, fieldKey)
                If DirectoryGrid.DataSource Is Nothing Then note = String.Empty
            End If
        End If
        ' The flag is cleared on every path, so one reload request is served once at most.
        orderResortPending = False
        If note.Length > 0 Then StatusLabel.Text = note
    End Sub

    ''' <summary>
    ''' Suppressing the key press stops the Enter from reaching the form. DoValidate pushes the
    ''' typed text into EditValue before TypedOrder reads it.
    ''' </summary>
    Private Sub OrderKey(sender As Object, e As KeyEventArgs) Handles OrderEditor.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        e.Handled = True : e.SuppressKeyPress = True
        OrderEditor.DoValidate()
        CommitTypedOrder(OrderResort.Immediate)
    End Sub

    ''' <summary>
    ''' Leaving the box saves and defers any reload until the focus change is done.
    ''' </summary>
    Private Sub OrderLeft(sender As Object, e As EventArgs) Handles OrderEditor.Leave
        CommitTypedOrder(OrderResort.AfterEvent)
    End Sub

#End Region

#Region "السياق والتحميل الأولي"

    ''' <summary>
    ''' The steps run in order: configure permissions, fill in a connection string if none was
    ''' given, then close before any query when laboratory setup is not permitted. After the catalog
    ''' loads, the focused directory row is applied, and a service passed in InitialItemID is
    ''' focused and selected only if the directory contains it.
    ''' </summary>
    Private Sub ShownHandler(sender As Object, e As EventArgs) Handles Me.Shown
        MedicalServicePermissions.Configure()
        ' قد لا تُمرَّر سلسلة الاتصال إلى الشاشة — نشتقّها كي لا تفتح النافذة بلا قاعدة.
        If String.IsNullOrWhiteSpace(ConnectionString) Then
            ConnectionString = MedicalClinicalSql.ConnectionString()
        End If
        ' نغلق قبل أي استعلام حين لا يملك المستخدم صلاحية إعداد المختبر.
        If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            XtraMessageBox.Show(Me, "إعداد قوالب المختبر يتطلب صلاحية «إعداد المختبر» أو «الأقسام والعيادات».",
                                "المختبر", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Close()
            Return
        End If
        RefreshCatalog(0)
        DirectoryChanged(Nothing, Nothing)
        ' فُتحت من خدمة محدّدة — ننتقل إليها ونختارها مباشرة.
        If InitialItemID > 0 Then
            Dim row = DirectoryView.LocateByValue("ItemID", InitialItemID)
            If row >= 0 Then
                DirectoryView.FocusedRowHandle = row
                DirectoryView.MakeRowVisible(row)
                SelectDirectoryService()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rereads templates and services, rebinds every list and resets the create and copy state. The
    ''' loading flag keeps the EditValueChanged handlers from firing on each assignment. On failure
    ''' the data sources are cleared and the grid is left empty.
    ''' </summary>
    Private Sub RefreshCatalog(templateId As Long)
        loading = True
        Try
            Dim templates = LabTemplateSettingsService.ReadTemplates(ConnectionString, CurrentUser)
            Dim services = LabTemplateSettingsService.ReadServices(ConnectionString, CurrentUser)
            BuildSearchText(services)
            TemplateSelector.Properties.DataSource = templates
            ServiceSelector.Properties.DataSource = services
            DirectoryGrid.DataSource = services
            LoadTubeTypes()
            ' Counts the services whose TemplateID is greater than zero. For example, 30 of 45
            ' covered shows "30/45" in the summary, next to the reference counts from the first
            ' coverage row.
            Dim covered = services.AsEnumerable().
                Count(Function(row) Convert.ToInt64(row("TemplateID"), CultureInfo.InvariantCulture) > 0L)
            Dim reference = LabTemplateSettingsService.ReadReferenceCoverage(ConnectionString, CurrentUser).Rows(0)
            catalogSummary = "الخدمات ذات قالب: " & covered & "/" & services.Rows.Count &
                " | خدمات لها مرجع واحد على الأقل: " & Convert.ToString(reference("ReferencedServiceCount"), CultureInfo.CurrentCulture) &
                "/" & Convert.ToString(reference("ServiceCount"), CultureInfo.CurrentCulture) &
                " | حقول لها مرجع: " & Convert.ToString(reference("ReferencedFieldCount"), CultureInfo.CurrentCulture) &
                "/" & Convert.ToString(reference("FieldCount"), CultureInfo.CurrentCulture) &
                " | خدمات بنتيجة نصية مفردة: " & Convert.ToString(reference("GenericServiceCount"), CultureInfo.CurrentCulture) &
                " | حقول رقمية بلا وحدة: " & Convert.ToString(reference("MissingNumericUnitCount"), CultureInfo.CurrentCulture) & "."
            fields = NewFields()
            FieldGrid.DataSource = fields
            creating = False
            copying = False
            editingSource = 0L
            ' This assignment happens while loading is set, so TemplateChanged is called
            ' explicitly after Finally.
            TemplateSelector.EditValue = If(templateId > 0, CObj(templateId), Nothing)
            FieldView.OptionsBehavior.Editable = False
            FieldView.OptionsView.NewItemRowPosition = NewItemRowPosition.None
            ShowFieldColumns(False)
            BtnSave.Enabled = False
            StatusLabel.Text = catalogSummary & " اختر خدمة وقالباً أو أنشئ قالباً جديداً."
        Catch ex As Exception
            TemplateSelector.Properties.DataSource = Nothing
            ServiceSelector.Properties.DataSource = Nothing
            DirectoryGrid.DataSource = Nothing
            catalogSummary = String.Empty
            fields = NewFields()
            FieldGrid.DataSource = fields
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                ex, "FrmLabTemplateMap.RefreshCatalog",
                "تعذر تحميل إعدادات المختبر: " & ex.Message)
        Finally
            loading = False
        End Try
        ' أثناء التحميل لا تعمل الأحداث بسبب الحارس loading، فنستدعي
        ' التوصيل والتعبئة صراحةً بعد تحريره.
        TemplateChanged(Nothing, EventArgs.Empty)
        ShowServiceOrder()
        SyncSaveEnabled()
    End Sub


#End Region

#Region "البحث المتعدد الكلمات والأرقام العربية"

    ''' <summary>يجمع اسم كل خدمة وكودها وقالبها وأنبوبها وحقولها في نص بحث
    ''' واحد، بالأرقام اللاتينية والعربية معاً.</summary>
    Friend Shared Sub BuildSearchText(services As DataTable)
        ' Joins the name, code, template, tube and field columns that exist and are not null,
        ' normalizes the result, then appends a copy with Arabic-Indic digits. For example, "CBC
        ' 12" becomes "CBC 12 CBC ١٢". AcceptChanges keeps these computed values from leaving the
        ' rows marked Modified.
        If services Is Nothing Then Return
        If Not services.Columns.Contains("SearchText") Then
            services.Columns.Add("SearchText", GetType(String))
        End If
        For Each row As DataRow In services.Rows
            Dim parts As New List(Of String)
            For Each col In {"ItemName", "OldName", "ItemCode", "ExamNo",
                             "TemplateTitle", "TubeName", "FieldNames"}
                If services.Columns.Contains(col) AndAlso Not row.IsNull(col) Then
                    parts.Add(Convert.ToString(row(col), CultureInfo.CurrentCulture))
                End If
            Next
            Dim normalized = NormalizeSearch(String.Join(" ", parts))
            ' نحفظ الأرقام بالصيغتين ليطابق البحث الأرقام العربية واللاتينية.
            row("SearchText") = normalized & " " & ArabicDigits(normalized)
        Next
        services.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Converts any Unicode decimal digit, such as an Arabic-Indic digit, to ASCII 0-9 using its
    ''' numeric value. It then collapses runs of whitespace to one space and trims. Nothing is
    ''' treated as empty.
    ''' </summary>
    Private Shared Function NormalizeSearch(value As String) As String
        Dim chars = (If(value, "")).ToCharArray()
        For i = 0 To chars.Length - 1
            If Char.IsDigit(chars(i)) Then chars(i) = ChrW(AscW("0"c) + CInt(Char.GetNumericValue(chars(i))))
        Next
        Return Regex.Replace(New String(chars), "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Shifts ASCII 0-9 to the Arabic-Indic digits U+0660–U+0669, so '7' becomes U+0667. All other
    ''' characters are unchanged.
    ''' </summary>
    Private Shared Function ArabicDigits(value As String) As String
        Dim chars = (If(value, "")).ToCharArray()
        For i = 0 To chars.Length - 1
            If chars(i) >= "0"c AndAlso chars(i) <= "9"c Then
                chars(i) = ChrW(&H660 + AscW(chars(i)) - AscW("0"c))
            End If
        Next
        Return New String(chars)
    End Function

#End Region

#Region "إضافة حقل سريعة"

    ''' <summary>
    ''' Adds one field from the quick-entry boxes. An empty label is rejected first, and an empty
    ''' kind counts as Numeric.
    ''' </summary>
    Private Sub QuickAddClicked(sender As Object, e As EventArgs) Handles BtnQuickAdd.Click
        Dim label = QuickLabel.Text.Trim()
        If label.Length = 0 Then
            StatusLabel.Text = "اكتب اسم الحقل الجديد أولًا."
            QuickLabel.Focus() : Return
        End If
        Dim kind = If(QuickKind.EditValue Is Nothing, "Numeric", Convert.ToString(QuickKind.EditValue, CultureInfo.InvariantCulture))
        Dim unit = QuickUnit.Text.Trim()
        ' For Qualitative, the unit box holds the choice list, joined with '|' into ConfigOptions.
        Dim options As String = If(kind = "Qualitative", String.Join("|", LabResultTemplates.ChoiceOptions(unit, True)), "")
        ' For Numeric, the entered text is turned into options and the unit becomes the first
        ' option.
        If kind = "Numeric" Then
            Dim option_items = LabResultTemplates.ChoiceOptions(unit, True)
            options = String.Join("|", option_items)
            unit = If(option_items.Count > 0, option_items(0), "")
        End If
        ' Units longer than 50 characters are rejected before anything is added.
        If kind = "Numeric" AndAlso unit.Length > 50 Then
            StatusLabel.Text = "الوحدة أطول من 50 حرفًا."
            QuickUnit.Focus() : Return
        End If
        ' A numeric field with no unit falls back to "1" for both unit and options.
        If kind = "Numeric" AndAlso unit.Length = 0 Then
            unit = "1" : options = "1"
        End If
        Dim expected = QuickExpected.Text.Trim()
        Try
            ' A label that matches a non-deleted row, ignoring case and surrounding spaces, is
            ' refused. Throwing sends the message through the same catch as a database error.
            If fields IsNot Nothing AndAlso fields.AsEnumerable().
                    Any(Function(row) row.RowState <> DataRowState.Deleted AndAlso
                        Convert.ToString(row("FieldLabel"), CultureInfo.CurrentCulture).Trim().
                        Equals(label, StringComparison.OrdinalIgnoreCase)) Then
                Throw New InvalidOperationException("«" & label & "» موجود في القالب.")
            End If

            ' CloseEditor and UpdateCurrentRow commit any cell still being edited before the new
            ' row is added. Only columns present in the table are filled, and DisplayOrder puts
            ' the field after the active fields.
            If creating Then
                ' قالب لم يُحفظ بعد: الإضافة إلى الشبكة المحليّة، ويُحفظ الكل مع القالب.
                FieldView.CloseEditor() : FieldView.UpdateCurrentRow()
                Dim newRow = fields.NewRow()
                For Each item In New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                    {"FieldKey", NextFieldKey(label)}, {"FieldLabel", label}, {"FieldKind", kind},
                    {"UnitLabel", If(kind = "Numeric", unit, "")}, {"GroupName", ""},
                    {"DisplayOrder", ActiveFieldCount() + 1}, {"IsRequired", False},
                    {"ConfigOptions", options}, {"ExpectedText", expected}, {"ReferenceCount", 0}}
                    If fields.Columns.Contains(item.Key) Then newRow(item.Key) = item.Value
                Next
                fields.Rows.Add(newRow)
                SyncOptionsColumn(Nothing)
                FieldView.FocusedRowHandle = FieldView.RowCount - 1
                StatusLabel.Text = "أُضيف «" & label & "» إلى القالب الذي تعدّله؛ احفظ القالب في النهاية."
            Else
                ' قالب محفوظ: يُضاف الحقل مباشرة إلى القاعدة؛ النتائج السابقة لا تتغير.
                Dim templateId = SelectedId(TemplateSelector)
                If templateId <= 0 Then Throw New InvalidOperationException("اختر خدمة وقالبها أولًا، أو «قالب جديد».")
                Dim newFieldId = LabTemplateSettingsService.AppendField(
                    ConnectionString, templateId, Nothing, label, kind,
                    CStr(If(kind = "Numeric", unit, Nothing)),
                    CStr(If(options.Length > 0, options, Nothing)),
                    Nothing, expected, CurrentUser)
                TemplateChanged(Nothing, EventArgs.Empty)
                Dim row = FieldView.LocateByValue("TemplateFieldID", newFieldId)
                If row < 0 Then row = FieldView.RowCount - 1
                If row >= 0 Then FieldView.FocusedRowHandle = row : FieldView.MakeRowVisible(row)
                StatusLabel.Text = "أُضيف «" & label & "» إلى القالب مباشرة؛ النتائج السابقة لم تتغير."
            End If
            ' The inputs are cleared only after a successful add, so a failed attempt keeps what
            ' was typed.
            QuickLabel.Text = String.Empty
            QuickUnit.Text = String.Empty
            QuickExpected.Text = String.Empty
            QuickKind.EditValue = "Numeric"
            QuickLabel.Focus()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                ex, "FrmLabTemplateMap.QuickAddClicked", ex.Message)
        End Try
    End Sub

#End Region

#Region "اختيار القالب والخدمة"

    ' عند تغيير نوع الحقل السريع: تلميح الوحدة وعنوانها يتبعان النوع،
    ' والوحدة متاحة للرقمي والنوعي فقط.
    Private Sub QuickKindChanged(sender As Object, e As EventArgs) Handles QuickKind.EditValueChanged
        ' An empty kind counts as Numeric here too, matching QuickAddClicked.
        Dim kind = If(QuickKind.EditValue Is Nothing, "Numeric", Convert.ToString(QuickKind.EditValue, CultureInfo.InvariantCulture))
        QuickUnit.Properties.NullValuePrompt = If(kind = "Qualitative", "Negative|Positive", "mg/dL")
        QuickUnitCaption.Text = If(kind = "Qualitative", "الخيارات", "الوحدة")
        QuickUnit.Enabled = (kind = "Numeric" OrElse kind = "Qualitative")
    End Sub

    ' تسلسل الإضافة السريعة: Enter ينقل إلى الحقل التالي، وإن انتهى التسلسل
    ' استدعى الإضافة نفسها كي تبقى الإضافة متواصلة بلا فأرة.
    Private Sub QuickAddKey(sender As Object, e As KeyEventArgs) Handles QuickLabel.KeyDown, QuickUnit.KeyDown, QuickExpected.KeyDown
        ' From the label box, Enter moves to the unit box only when it is enabled, so kinds
        ' without a unit skip straight to the expected text.
        If e.KeyCode <> Keys.Enter Then Return
        e.Handled = True : e.SuppressKeyPress = True
        If sender Is QuickLabel Then
            If QuickUnit.Enabled Then QuickUnit.Focus() Else QuickExpected.Focus()
        ElseIf sender Is QuickUnit Then
            QuickExpected.Focus()
        Else
            QuickAddClicked(sender, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' The handler is ignored while loading, and while creating so unsaved new fields are not
    ''' replaced. fieldsTemplateId is zeroed first, so a failed or aborted read never leaves it
    ''' pointing at the old template.
    ''' </summary>
    Private Sub TemplateChanged(sender As Object, e As EventArgs) Handles TemplateSelector.EditValueChanged
        If loading OrElse creating Then Return
        ' نصفّر معرّف القالب المحمّل إلى أن تُقرأ حقول القالب الجديد.
        fieldsTemplateId = 0L
        Dim templateId As Long
        If TemplateSelector.EditValue Is Nothing OrElse
                Not Long.TryParse(Convert.ToString(TemplateSelector.EditValue, CultureInfo.InvariantCulture), templateId) Then
            ' بلا اختيار: ترويسة فارغة تماماً، مثلما بدأ النموذج.
            headerBinding = True
            Try
                NameEditor.Text = String.Empty
                TitleEditor.Text = String.Empty
                KindSelector.EditValue = Nothing
            Finally
                headerBinding = False
            End Try
            fields = NewFields()
            FieldGrid.DataSource = fields
            SyncEditReady() : SyncSaveEnabled()
            StatusLabel.Text = catalogSummary & " اختر خدمة وقالباً أو أنشئ قالباً جديداً."
            Return
        End If
        Try
            ' ترويسة القالب من المصدر نفسه الذي عُبّئ منه السلكتور.
            Dim templateTable As DataTable = TryCast(TemplateSelector.Properties.DataSource, DataTable)
            ' A template id with no single match in the selector's table returns early. The grid
            ' keeps its previous rows, but fieldsTemplateId stays 0.
            Dim selected = If(templateTable Is Nothing, Nothing,
                templateTable.Select("IDNumber=" & templateId.ToString(CultureInfo.InvariantCulture)))
            If selected Is Nothing OrElse selected.Length <> 1 Then
                SyncEditReady()
                Return
            End If
            headerBinding = True
            Try
                NameEditor.Text = Convert.ToString(selected(0)("TemplateName"), CultureInfo.CurrentCulture)
                TitleEditor.Text = Convert.ToString(selected(0)("TemplateTitle"), CultureInfo.CurrentCulture)
                Dim kind = Convert.ToString(selected(0)("TemplateKind"), CultureInfo.InvariantCulture)
                ' The kind is shown only when the combo has a matching item, compared without
                ' regard to case. Otherwise the selector is left empty.
                KindSelector.EditValue = If(KindSelector.Properties.Items.Cast(Of ImageComboBoxItem)().
                    Any(Function(item) Convert.ToString(item.Value, CultureInfo.InvariantCulture).Equals(kind, StringComparison.OrdinalIgnoreCase)), CObj(kind), Nothing)
            Finally
                headerBinding = False
            End Try
            fields = LabTemplateSettingsService.ReadFields(ConnectionString, templateId, CurrentUser)
            FieldGrid.DataSource = fields
            fieldsTemplateId = templateId
            SyncEditReady()
            ShowFieldColumns(False)
            SyncSaveEnabled()
            ' Counts fields with at least one reference. For example, 3 of 8 shows "3/8". The
            ' editable check is read after SyncEditReady has run.
            Dim withReference = fields.AsEnumerable().Count(Function(row) Convert.ToInt32(row("ReferenceCount"), CultureInfo.InvariantCulture) > 0)
            StatusLabel.Text = catalogSummary & " حقول ذات مراجع: " & withReference &
                "/" & fields.Rows.Count & "." & If(FieldView.OptionsBehavior.Editable, " اكتب في الجدول لتعديل الحقول أو اسحب السطر (Ctrl+↑/↓) لترتيبها، ثم «حفظ».", " هذا القالب معروض للقراءة؛ لتعديله اختر خدمته من الدليل.")
        Catch ex As Exception
            SyncEditReady()
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                ex, "FrmLabTemplateMap.TemplateChanged", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The order number is switched first, so a pending number for the previous service is saved.
    ''' While creating, the template selector is left alone. A service whose TemplateID is 0 clears
    ''' the selector, and a single matching template loads through TemplateChanged.
    ''' </summary>
    Private Sub ServiceChanged(sender As Object, e As EventArgs) Handles ServiceSelector.EditValueChanged
        If loading Then Return
        ' اختيار خدمة: نعرض رقم ترتيبها ثم ننتقل إلى قالبها.
        ShowServiceOrder()
        If creating OrElse ServiceSelector.EditValue Is Nothing Then Return
        Dim serviceTable As DataTable =
            TryCast(ServiceSelector.Properties.DataSource, DataTable)
        Dim itemId As Long
        If serviceTable Is Nothing OrElse
           Not Long.TryParse(Convert.ToString(ServiceSelector.EditValue, CultureInfo.InvariantCulture), itemId) Then Return
        Dim found = serviceTable.Select("ItemID=" & itemId.ToString(CultureInfo.InvariantCulture))
        If found.Length <> 1 Then Return
        Dim templateId = Convert.ToInt64(found(0)("TemplateID"), CultureInfo.InvariantCulture)
        TemplateSelector.EditValue = If(templateId > 0, CObj(templateId), Nothing)
        SyncEditReady()
        SyncSaveEnabled()
    End Sub

#End Region

#Region "الدليل الجانبي — الخدمات وأرقام الترتيب"

    ' اختيار خدمة من الدليل ينقل الشاشة إليها.
    Private Sub DirectoryChanged(sender As Object, e As FocusedRowChangedEventArgs) _
            Handles DirectoryView.FocusedRowChanged
        ' Moving focus in the directory selects that service on screen.
        SelectDirectoryService()
    End Sub
    Private Sub DirectoryOrderDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) _
            Handles DirectoryView.CustomColumnDisplayText
        ' الحدّ الأعلى قيمة بديلة للخدمات بلا رقم؛ لا نعرضه كأنه ترتيب.
        If e.Column IsNot DirectoryOrder OrElse e.Value Is Nothing OrElse Convert.IsDBNull(e.Value) Then Return
        ' Integer.MaxValue marks a service with no number, so the cell shows blank text instead of
        ' that value.
        If Convert.ToInt32(e.Value, CultureInfo.InvariantCulture) >= Integer.MaxValue Then e.DisplayText = ""
    End Sub
    ''' <summary>
    ''' Clicking a row that is already focused raises no FocusedRowChanged, so the click handler
    ''' selects the service as well.
    ''' </summary>
    Private Sub DirectoryClicked(sender As Object, e As RowClickEventArgs) _
            Handles DirectoryView.RowClick
        SelectDirectoryService()
    End Sub
#End Region

End Class
