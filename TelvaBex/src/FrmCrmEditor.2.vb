' Builds the field editors of a CRM record form for the current kind, either empty with defaults
' for a new record or filled from the stored row. LoadFields walks the service's columns for the
' kind and asks MakeEditor for a suitable editor for each. It then places every editor through
' AddField, which keeps the label and editor pairs in the panel's Tag so that ArrangeFields can
' re-lay the whole panel in one or two column pairs. The editors, customEditors and customKinds
' dictionaries and the version bytes are filled here for the rest of the form to use. LoadDetails,
' the theme and the saved state run only after all fields exist.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmCrmEditor
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Rebuilds both panels from nothing, so it can be called again: old controls are disposed and
    ''' all three editor dictionaries are emptied before any new editor is made.
    ''' </summary>
    Private Sub LoadFields()
        ClearFields(Me.FieldsPanel)
        ClearFields(Me.AdvancedPanel)
        editors.Clear()
        customEditors.Clear()
        customKinds.Clear()
        Dim row As DataRow = Nothing
        ' A recordId of zero means a new record, so row stays Nothing; that drives the defaulting
        ' branch below. For a saved record, the RowVersion bytes are kept in version.
        If recordId > 0 Then
            row = service.Read(kind, recordId)
            version = DirectCast(row("RowVersion"), Byte())
        End If
        Me.HeaderLabel.Text = Caption(kind)
        Me.Text = WindowTitle()
        Me.DescriptionLabel.Text = If(recordId = 0,
            If(kind = "Party", "ابدأ باسم العميل ورقمه إن توفر، ثم احفظ. الحساب المالي والتفاصيل الإضافية اختيارية.",
            "املأ البيانات الأساسية ثم احفظ. الحقول الإضافية في التبويب التالي."),
            "السجل محفوظ — يمكنك إضافة متابعة أو تسجيل تواصل من الأزرار أسفل البطاقة.")
        ' Columns listed for a kind stay on FieldsPanel and every other column goes to
        ' AdvancedPanel; kinds missing from this map put all their columns on FieldsPanel.
        Dim commonFields = New Dictionary(Of String, String) From {
            {"Party", "Name,PartyType,Phone,City,SourceId,TreeID"},
            {"Contact", "PartyId,Name,ContactRole,Phone,WhatsApp,Consent,Evidence"},
            {"Deal", "PartyId,Name,Description,StageId,TagId,OwnerUser,Status,ExpectedValue,CurrencyId,ExpectedDate,Reason,ResumeDate,Agreement"},
            {"Activity", "PartyId,Name,ActivityTypeId,Priority,OwnerUser,DueDate,Status,Result"},
            {"Case", "PartyId,Name,Description,Priority,DueDate,Status,Solution,CustomerAcknowledgment,ClosureReason"}}
        Dim access = service.GetAccess()
        For Each columnName In SilaCrmService.Columns(kind)
            ' Skipped columns get no editor at all, so later code must not expect keys such as
            ' ExpectedValue in editors when the user lacks CanAmounts.
            If (columnName = "ExpectedValue" OrElse columnName = "CurrencyId") AndAlso Not access.CanAmounts Then Continue For
            ' CreditDays appears for a saved row only if the row's table carries the column, and
            ' for a new record only if VisitsAvailable reports true.
            If columnName = "CreditDays" AndAlso row IsNot Nothing AndAlso Not row.Table.Columns.Contains("CreditDays") Then Continue For
            If columnName = "CreditDays" AndAlso row Is Nothing AndAlso Not service.VisitsAvailable() Then Continue For
            Dim initialValue As Object = Nothing
            If row IsNot Nothing Then initialValue = row(columnName)
            ' Defaults apply only to new records; the initial stage, party, deal and case IDs are
            ' used only when positive.
            If row Is Nothing Then
                Select Case columnName
                    Case "StageId" : If initialStage > 0 Then initialValue = initialStage
                    Case "PartyId" : If initialParty > 0 Then initialValue = initialParty
                    Case "DealId" : If initialDeal > 0 Then initialValue = initialDeal
                    Case "CaseId" : If initialCase > 0 Then initialValue = initialCase
                    Case "OwnerUser" : initialValue = access.UserNo
                    Case "TeamId" : initialValue = access.TeamId
                    Case "PartyType" : initialValue = "Person"
                    Case "Consent" : initialValue = "Unknown"
                    Case "Preferred" : initialValue = "WhatsApp"
                    Case "Status" : initialValue = If(kind = "Case", "New", "Open")
                    Case "Priority" : initialValue = "Normal"
                    Case "Kind" : initialValue = "Source"
                    Case "EntityKind" : initialValue = "Party"
                    Case "FieldType" : initialValue = "Text"
                    ' The default due date is stored as UTC because MakeEditor treats every date
                    ' value as UTC and converts it to local time. For example, now plus one day is
                    ' converted to UTC here and shown again as tomorrow's local time.
                    Case "DueDate" : initialValue = Date.Now.AddDays(1).ToUniversalTime()
                    Case "SortOrder" : initialValue = 10
                    Case "Archived", "IsQualified" : initialValue = False
                End Select
            End If
            ' Caller-supplied InitialValues override the defaults above, again only for new
            ' records.
            If row Is Nothing AndAlso InitialValues.ContainsKey(columnName) Then
                initialValue = InitialValues(columnName)
            End If
            ' The party passed on is the saved row's non-null PartyId for kinds other than Party;
            ' otherwise it is initialParty. MakeEditor hands it to ReferenceData when it loads
            ' lookup rows.
            Dim editor = MakeEditor(columnName, initialValue, If(row IsNot Nothing AndAlso kind <> "Party" AndAlso row.Table.Columns.Contains("PartyId") AndAlso Not IsDBNull(row("PartyId")), CLng(row("PartyId")), initialParty))
            ' Kind is locked when the caller fixed it through InitialValues.
            If columnName = "Kind" AndAlso InitialValues.ContainsKey("Kind") Then editor.Enabled = False
            editors(columnName) = editor
            ' Assignment fields stay editable only for users with CanAssign or manager rights.
            If (columnName = "OwnerUser" OrElse columnName = "TeamId") AndAlso Not access.CanAssign AndAlso Not access.IsManager Then editor.Enabled = False
            If columnName = "Archived" AndAlso Not access.CanArchive Then editor.Enabled = False
            ' The party of a saved record cannot be changed here.
            If columnName = "PartyId" AndAlso recordId > 0 Then editor.Enabled = False
            ' For a Deal, ExpectedValue is in the list and goes to FieldsPanel, while a column
            ' such as TeamId that is not listed goes to AdvancedPanel.
            Dim targetPanel = If(commonFields.ContainsKey(kind) AndAlso Not commonFields(kind).Split(","c).Contains(columnName), Me.AdvancedPanel, Me.FieldsPanel)
            AddField(targetPanel, If(columnName = "Name", If(kind = "Party" OrElse kind = "Contact", "الاسم *", "الموضوع *"), Caption(columnName)), editor)
        Next
        ' Custom fields exist only for these three kinds. Each is keyed by its field ID, and its
        ' FieldType is kept under the same ID so its value can later be read back by type.
        If {"Party", "Deal", "Case"}.Contains(kind) Then
            For Each custom As DataRow In service.Fields(kind, recordId).Rows
                Dim editor = MakeCustomEditor(CStr(custom("FieldType")), Convert.ToString(custom("Choices")), Convert.ToString(custom("Value")))
                customEditors(CLng(custom("ID"))) = editor
                customKinds(CLng(custom("ID"))) = CStr(custom("FieldType"))
                AddField(Me.AdvancedPanel, CStr(custom("Name")), editor)
            Next
        End If
        ' For a saved Activity with an assigner, a read-only box shows the assigner. It keeps the
        ' generic text if the user lookup finds no match or throws UnauthorizedAccessException.
        If kind = "Activity" AndAlso row IsNot Nothing AndAlso row.Table.Columns.Contains("AssignedBy") AndAlso Not IsDBNull(row("AssignedBy")) Then
            Dim assigner = CLng(row("AssignedBy"))
            Dim editor As New TextEdit With {.EditValue = "مستخدم", .Enabled = False}
            Try
                Dim assignerRow = SilaCrmDesktop.ReferenceData(service, "OwnerUser", PartyId()).AsEnumerable().FirstOrDefault(Function(item) CLng(item("ID")) = assigner)
                If assignerRow IsNot Nothing Then editor.EditValue = CStr(assignerRow("Name"))
            Catch ex As UnauthorizedAccessException
            End Try
            AddField(Me.FieldsPanel, "كلّف بها", editor)
        End If
        ' The handler is attached only after every editor exists, so that loading the initial
        ' party value does not trigger SyncPartyIntoNewDetails.
        If editors.ContainsKey("PartyId") Then AddHandler editors("PartyId").EditValueChanged, Sub() SyncPartyIntoNewDetails()
        LoadDetails()
        VelratoCrmUi.ApplyTheme(Me)
        ApplySavedState()
    End Sub

    ''' <summary>
    ''' Setting Tag to Nothing drops the pair list that AddField and ArrangeFields share. The
    ''' controls are copied to an array first because disposing a control removes it from the
    ''' collection being enumerated.
    ''' </summary>
    Private Shared Sub ClearFields(p As TableLayoutPanel)
        p.Tag = Nothing
        For Each c In p.Controls.Cast(Of Control).ToArray() : c.Dispose() : Next
        p.Controls.Clear()
    End Sub

    ''' <summary>
    ''' Styles a right-aligned, non-wrapping label, creates the panel's pair list in Tag on first
    ''' use, appends the pair and re-lays the whole panel after every addition.
    ''' </summary>
    Private Shared Sub AddField(p As TableLayoutPanel, text As String, editor As BaseEdit)
        Dim label As New LabelControl With {.Text = text, .Dock = DockStyle.Fill, .Margin = New Padding(4, 2, 4, 2), .AutoSizeMode = LabelAutoSizeMode.None}
        label.Appearance.Font = New Drawing.Font("Segoe UI", 9.5F)
        label.Appearance.Options.UseFont = True
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        label.Appearance.Options.UseTextOptions = True
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(4)
        editor.Properties.AutoHeight = False
        Dim items = TryCast(p.Tag, List(Of Tuple(Of LabelControl, BaseEdit)))
        If items Is Nothing Then
            items = New List(Of Tuple(Of LabelControl, BaseEdit))()
            p.Tag = items
        End If
        items.Add(Tuple.Create(label, editor))
        ArrangeFields(p)
    End Sub

    Private Shared Sub ArrangeFields(p As TableLayoutPanel)
        Dim items = TryCast(p.Tag, List(Of Tuple(Of LabelControl, BaseEdit)))
        If items Is Nothing Then Return
        ' Layout scales with DPI: at 144 DPI the scale is 1.5, so two column pairs need a client
        ' width of at least 1350 px and each label column is 165 px wide.
        Dim scale = DeviceDpiOf(p) / 96.0F
        Dim two = p.ClientSize.Width >= 900 * scale
        p.SuspendLayout()
        Try
            p.Controls.Clear()
            p.ColumnStyles.Clear()
            p.RowStyles.Clear()
            p.ColumnCount = If(two, 4, 2)
            For pair = 1 To If(two, 2, 1)
                p.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 110 * scale))
                p.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, If(two, 50.0F, 100.0F)))
            Next
            Dim r = 0, c = 0
            For Each item In items
                ' Memo editors and the label that starts with the account text are wide. If a wide
                ' item would start in the second pair, it moves to a fresh row first.
                Dim wide = TypeOf item.Item2 Is MemoEdit OrElse item.Item1.Text.StartsWith("الحساب المالي", StringComparison.Ordinal)
                If wide AndAlso c <> 0 Then
                    r += 1 : c = 0
                End If
                ' Rows are added as needed at 34 px times scale; a memo row is raised to 88 px
                ' times scale.
                Do While p.RowStyles.Count <= r : p.RowStyles.Add(New RowStyle(SizeType.Absolute, 34 * scale)) : Loop
                p.RowCount = r + 1
                If TypeOf item.Item2 Is MemoEdit Then p.RowStyles(r).Height = 88 * scale
                p.Controls.Add(item.Item1, c, r)
                p.Controls.Add(item.Item2, c + 1, r)
                p.SetColumnSpan(item.Item2, If(two AndAlso wide, 3, 1))
                ' The cursor moves to the next row in one-pair mode, after a wide item, or after
                ' filling the second pair. For example, with items A, B and memo C in two-pair
                ' mode, A sits at (0,0), B at (2,0), and C at (0,1) spanning three columns.
                If Not two OrElse wide OrElse c = 2 Then
                    r += 1 : c = 0
                Else
                    c = 2
                End If
            Next
            ' A trailing percent row takes up the spare height so the fields stay at the top. When
            ' the last row holds only one pair (c = 2), the filler goes below that row rather than
            ' replacing it.
            Dim fillerRow = If(c = 0, r, r + 1)
            Do While p.RowStyles.Count <= fillerRow
                p.RowStyles.Add(New RowStyle(SizeType.Absolute, 34 * scale))
            Loop
            p.RowStyles(fillerRow) = New RowStyle(SizeType.Percent, 100.0F)
            p.RowCount = fillerRow + 1
        Finally
            ' Layout is resumed in Finally so the panel is not left suspended if building the rows
            ' throws.
            p.ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the editor type from the field name, in order: the account button, an OptionsFor
    ''' table, a reference lookup, a checkbox, a date, spin editors, the lost-reason combo, a memo,
    ''' and finally plain text. It then sets the starting value.
    ''' </summary>
    Private Function MakeEditor([field] As String, value As Object, party As Long) As BaseEdit
        Dim table = OptionsFor([field], kind)
        If [field] = "TreeID" Then
            Dim account As New ButtonEdit
            account.Properties.TextEditStyle = TextEditStyles.HideTextEditor
            account.Properties.Buttons.Clear()
            account.Properties.Buttons.AddRange({New EditorButton(ButtonPredefines.Combo), New EditorButton(ButtonPredefines.Plus), New EditorButton(ButtonPredefines.Glyph)})
            ' The account ID lives in Tag, with 0 when there is no value; the caption falls back
            ' to a fixed text when the user may not read accounts.
            account.Tag = If(value Is Nothing OrElse IsDBNull(value), 0L, CLng(value))
            Try
                account.Text = SilaCrmDesktop.AccountCaption(CLng(account.Tag))
            Catch ex As UnauthorizedAccessException
                account.Text = "حساب مرتبط — يتطلب صلاحية الحساب"
            End Try
            AddHandler account.ButtonClick, Sub(s, e)
                ' Combo picks an existing account through the selection dialog, Plus calls
                ' ChooseAccount seeded with the current Name text, and the glyph opens the linked
                ' account only when its ID is positive.
                Select Case e.Button.Kind
                    Case ButtonPredefines.Combo
                        Using picker As New FrmCrmAccountSelection()
                            picker.Current = CLng(account.Tag)
                            If picker.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                            Dim accountId = picker.SelectedId
                            account.Tag = accountId
                            account.Text = SilaCrmDesktop.AccountCaption(accountId)
                        End Using
                    Case ButtonPredefines.Plus
                        Dim accountId = SilaCrmDesktop.ChooseAccount(Me, If(editors.ContainsKey("Name"), editors("Name").Text, ""), True)
                        If accountId > 0 Then
                            account.Tag = accountId
                            account.Text = SilaCrmDesktop.AccountCaption(accountId)
                        End If
                    Case Else
                        If CLng(account.Tag) > 0 Then Call New FrmCrmAccount With {.accountId = CLng(account.Tag)}.Show(Me)
                End Select
            End Sub
            Return account
        End If

        Dim editor As BaseEdit
        If table IsNot Nothing Then
            editor = Lookup(table)
        ElseIf {"PartyId", "DealId", "CaseId", "StageId", "TagId", "SourceId", "ActivityTypeId", "CategoryId", "OwnerUser", "TeamId", "TreeID", "CurrencyId"}.Contains([field]) Then
            Dim referenceTable As DataTable
            Try
                referenceTable = SilaCrmDesktop.ReferenceData(service, [field], party)
            Catch ex As UnauthorizedAccessException
                referenceTable = New DataTable()
                referenceTable.Columns.Add("ID", GetType(Long))
                referenceTable.Columns.Add("Name")
                If value IsNot Nothing AndAlso Not IsDBNull(value) Then
                    referenceTable.Rows.Add(value, "مرتبط — يتطلب صلاحية البطاقة")
                End If
            End Try
            editor = Lookup(referenceTable)
            If [field] = "PartyId" Then
                Dim typedEditor = DirectCast(editor, LookUpEdit)
                typedEditor.Properties.Buttons.Clear()
                ' The party lookup gets three buttons: Delete clears the value, Plus opens the
                ' party search, and the glyph opens the selected party.
                typedEditor.Properties.Buttons.AddRange({New EditorButton(ButtonPredefines.Delete), New EditorButton(ButtonPredefines.Glyph), New EditorButton(ButtonPredefines.Plus)})
                AddHandler typedEditor.ButtonClick, Sub(_s, e)
                    Select Case e.Button.Kind
                        Case ButtonPredefines.Delete
                            typedEditor.EditValue = Nothing
                        Case ButtonPredefines.Ellipsis, ButtonPredefines.Plus
                            Using picker As New FrmCrmPartySearch()
                                If picker.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                                typedEditor.EditValue = picker.SelectedId
                            End Using
                        Case Else
                            OpenParty(CLng(typedEditor.EditValue))
                    End Select
                End Sub
            End If
            ' A new record with exactly one available party gets it preselected, and StageId or
            ' ActivityTypeId default to the first reference row. A DBNull value from a saved row
            ' is not Nothing, so it stays empty.
            If [field] = "PartyId" AndAlso value Is Nothing AndAlso referenceTable.Rows.Count = 1 Then
                value = referenceTable.Rows(0)("ID")
            End If
            If value Is Nothing AndAlso {"StageId", "ActivityTypeId"}.Contains([field]) AndAlso referenceTable.Rows.Count > 0 Then
                value = referenceTable.Rows(0)("ID")
            End If
        ElseIf {"Archived", "IsQualified"}.Contains([field]) Then
            editor = New CheckEdit With {.Text = "نعم"}
            ' A missing flag is shown as unchecked.
            If value Is Nothing Then value = False
        ElseIf [field].EndsWith("Date", StringComparison.Ordinal) Then
            Dim dates As New DateEdit
            dates.Properties.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
            dates.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            dates.Properties.EditMask = "yyyy/MM/dd HH:mm"
            editor = dates
            If value IsNot Nothing AndAlso Not IsDBNull(value) Then value = DateTime.SpecifyKind(CDate(value), DateTimeKind.Utc).ToLocalTime()
        ElseIf [field] = "CreditDays" Then
            ' CreditDays takes whole days from 0 to 365, and an empty value is allowed and shown
            ' with its null text.
            Dim days As New SpinEdit
            days.Properties.MinValue = 0
            days.Properties.MaxValue = 365
            days.Properties.IsFloatValue = False
            days.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
            days.Properties.NullText = "افتراض المنشأة"
            editor = days
        ElseIf [field] = "ExpectedValue" OrElse [field] = "SortOrder" Then
            ' ExpectedValue and SortOrder accept non-negative values only, up to fifteen nines.
            Dim amount As New SpinEdit
            amount.Properties.MinValue = 0
            amount.Properties.MaxValue = 999999999999999D
            amount.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
            editor = amount
        ElseIf [field] = "Reason" AndAlso kind = "Deal" Then
            Dim reasons As New ComboBoxEdit
            For Each reason As DataRow In service.List("Lookup", 0L, False, "").Select("Kind='LostReason'", "SortOrder ASC")
                reasons.Properties.Items.Add(CStr(reason("Name")))
            Next
            editor = reasons
        ElseIf {"Description", "Notes", "Body", "Solution", "Agreement", "Reason", "Evidence", "Result", "Choices", "ClosureReason", "CustomerAcknowledgment", "ChangeReason"}.Contains([field]) Then
            editor = New MemoEdit
        Else
            editor = New TextEdit
        End If
        ' DBNull is turned into Nothing so the editor shows an empty value.
        editor.EditValue = If(IsDBNull(value), Nothing, value)
        ' Phone numbers, amounts and dates stay left-to-right inside the right-to-left form.
        If {"Phone", "WhatsApp", "ExpectedValue"}.Contains([field]) OrElse TypeOf editor Is DateEdit Then editor.RightToLeft = RightToLeft.No
        Return editor
    End Function

End Class
