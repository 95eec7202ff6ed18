' Builds and drives the detail pages of a CRM record editor: lookup and custom-field editors,
' saving, child records, notes, documents and attachments. SaveRecord turns the `editors` and
' `customEditors` maps into plain values for `service.Save`, takes back the record id and reloads
' the fields. LoadDetails shows or hides the tab pages from `kind` and `recordId` and refills
' their grids through FillGrid and BindGrid. Each action that opens another form, whether a child
' record, a linked document or an attachment, calls RequireSaved first and then calls LoadDetails
' again once the dialog closes, so the lists on this form match the stored data.
Partial Public Class FrmCrmEditor

    ''' <summary>
    ''' Makes a searchable drop-down over a table with `ID` and `Name` columns. The stored value
    ''' comes from `ID`, and only `Name` is listed. The default buttons are cleared and replaced by
    ''' a combo button and a plus button. Empty input is allowed and shows the optional placeholder
    ''' text.
    ''' </summary>
    Private Shared Function Lookup(ByVal data As DataTable) As DevExpress.XtraEditors.LookUpEdit
        Dim editor As New DevExpress.XtraEditors.LookUpEdit()
        editor.Properties.DataSource = data
        editor.Properties.ValueMember = "ID"
        editor.Properties.DisplayMember = "Name"
        editor.Properties.NullText = "— اختياري —"
        editor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        editor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Name", "الاسم"))
        editor.Properties.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus))
        Return editor
    End Function

    ''' <summary>
    ''' Turns a fixed `ID=Name|ID=Name` string into a two-column table that Lookup can use. For
    ''' example, `Low=منخفضة` becomes a row with ID `Low` and Name `منخفضة`. An unknown field leaves
    ''' `text` as Nothing, so the caller gets Nothing and not an empty table.
    ''' </summary>
    Public Shared Function OptionsFor(ByVal field As String, ByVal kind As String) As DataTable
        Dim text As String = Nothing
        Select Case field
            Case "PartyType" : text = "Person=فرد|Company=شركة"
            Case "Consent" : text = "Unknown=غير موثق|Requested=طلب تواصل موثق|Consented=موافقة موثقة|Stopped=أوقف التواصل"
            Case "Preferred" : text = "WhatsApp=واتساب|Phone=اتصال|Visit=زيارة"
            Case "Priority" : text = "Low=منخفضة|Normal=عادية|High=عالية|Urgent=عاجلة"
            ' The Status list depends on the entity: `Deal` and `Case` each have their own list,
            ' and every other kind falls through to the Open/Done/Cancelled list.
            Case "Status" : text = If(kind = "Deal", "Open=مفتوحة|Deferred=مؤجلة|Won=رابحة|Lost=خاسرة", If(kind = "Case", "New=جديد|Working=قيد المعالجة|Waiting=بانتظار العميل|Solved=تم الحل|Closed=مغلق", "Open=مفتوحة|Done=مكتملة|Cancelled=ملغاة"))
            Case "ColorKey" : text = "Primary=أساسي|Info=سماوي|Success=أخضر|Warning=برتقالي|Danger=أحمر|Neutral=رمادي"
            Case "Kind" : text = "DealTag=تصنيف فرصة|Stage=مرحلة|Source=مصدر|Activity=نوع متابعة|Category=تصنيف خدمة|LostReason=سبب خسارة|Template=قالب واتساب|Team=فريق"
            Case "EntityKind" : text = "Party=العميل|Deal=الفرصة|Case=طلب الخدمة"
            Case "FieldType" : text = "Text=نص|Number=رقم|Date=تاريخ|Choice=اختيار|Boolean=نعم أو لا"
        End Select
        If text Is Nothing Then Return Nothing
        Dim data As New DataTable()
        data.Columns.Add("ID")
        data.Columns.Add("Name")
        For Each part As String In text.Split("|"c)
            ' Each part is expected to hold exactly one `=`: the text before it becomes the stored
            ' ID and the text after it becomes the shown name.
            Dim segments() As String = part.Split("="c)
            data.Rows.Add(segments(0), segments(1))
        Next
        Return data
    End Function

    ''' <summary>
    ''' Picks the editor control for a custom field from its type name and loads the stored text
    ''' value into it. Any type other than Boolean, Date or Choice gets a plain text box.
    ''' </summary>
    Private Shared Function MakeCustomEditor(ByVal type As String, ByVal choices As String, ByVal value As String) As DevExpress.XtraEditors.BaseEdit
        Select Case type
            Case "Boolean"
                Dim check As New DevExpress.XtraEditors.CheckEdit()
                check.Text = "نعم"
                Dim boolEditor As DevExpress.XtraEditors.BaseEdit = check
                ' Only the text `True`, in any letter case, ticks the box; an empty or any other
                ' value leaves it unticked.
                boolEditor.EditValue = String.Equals(value, "True", StringComparison.OrdinalIgnoreCase)
                Return boolEditor
            Case "Date"
                Dim dateEditor As New DevExpress.XtraEditors.DateEdit()
                Dim parsed As Date
                ' This reads the same invariant `yyyy-MM-dd` form that SaveRecord writes for Date
                ' custom fields. A value that does not parse leaves the editor empty and does not
                ' raise an error.
                If Date.TryParseExact(value, "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsed) Then dateEditor.EditValue = parsed
                Return dateEditor
            Case "Choice"
                Dim data As New DataTable()
                data.Columns.Add("ID")
                data.Columns.Add("Name")
                ' Choices are stored one per line. Carriage returns are removed so that both CRLF
                ' and LF line endings split cleanly, and blank lines are skipped. Each item is
                ' used as both its ID and its name.
                For Each item As String In choices.Replace(vbCr, "").Split(ControlChars.Lf)
                    If item.Trim() <> "" Then data.Rows.Add(item, item)
                Next
                Dim editor As DevExpress.XtraEditors.BaseEdit = Lookup(data)
                ' An empty stored value becomes Nothing, so the lookup shows its placeholder and
                ' no blank entry is selected.
                editor.EditValue = If(value = "", CType(Nothing, String), value)
                Return editor
            Case Else
                Dim text As New DevExpress.XtraEditors.TextEdit()
                text.EditValue = value
                Return text
        End Select
    End Function

    ''' <summary>
    ''' Collects every editor value and asks before creating a Party that may be a duplicate. It
    ''' then sends standard and custom values to the service, adopts the returned id and reloads the
    ''' form.
    ''' </summary>
    Private Sub SaveRecord()
        Dim values As New Dictionary(Of String, Object)
        For Each pair In editors
            ' The `TreeID` field is read from the editor's Tag and not from its EditValue. A Tag
            ' of 0 counts as no value, so it is stored as null.
            Dim value As Object = If(pair.Key = "TreeID", CType(If(Convert.ToInt64(pair.Value.Tag) = 0, Nothing, CObj(pair.Value.Tag)), Object), pair.Value.EditValue)
            ' الواجهة المحلية تمثل تقويمها ثم يحفظ قبل إرساله إلى الوجهة البعيدة.
            If TypeOf pair.Value Is DevExpress.XtraEditors.DateEdit AndAlso value IsNot Nothing AndAlso Not IsDBNull(value) Then
                ' The picked calendar value is marked as local time and converted to UTC. For
                ' example, at UTC+3 a local 10:00 is stored as 07:00.
                value = DateTime.SpecifyKind(CDate(value), DateTimeKind.Local).ToUniversalTime()
            End If
            ' LookUpEdit, SpinEdit and DateEdit all derive from TextEdit, so they are excluded
            ' here. Only plain text boxes have blank or whitespace-only input turned into null.
            If TypeOf pair.Value Is DevExpress.XtraEditors.TextEdit AndAlso Not TypeOf pair.Value Is DevExpress.XtraEditors.LookUpEdit AndAlso Not TypeOf pair.Value Is DevExpress.XtraEditors.SpinEdit AndAlso Not TypeOf pair.Value Is DevExpress.XtraEditors.DateEdit AndAlso String.IsNullOrWhiteSpace(Convert.ToString(value)) Then value = Nothing
            ' Nothing becomes DBNull.Value, so every key is always present in `values`, with null
            ' values marked for the database.
            values(pair.Key) = If(value, DBNull.Value)
        Next
        ' تنبيه واحد لبطاقات العملاء الجديدة يمنع الازدواجية دون منع إنشاء عميل مستقل مقصود.
        If kind = "Party" AndAlso recordId = 0 Then
            Dim duplicates As DataTable = service.DuplicateCandidates(SilaCrmRules.Text(values, "Name"), SilaCrmRules.Text(values, "Phone"))
            ' Only a Yes answer continues. No, or closing the box, stops here before anything is
            ' saved.
            If duplicates.Rows.Count > 0 AndAlso DevExpress.XtraEditors.XtraMessageBox.Show(Me, "توجد بطاقات مشابهة: " & String.Join("، ", duplicates.AsEnumerable().Select(Function(r) CStr(r("Name")))) & Environment.NewLine & "هل هذا عميل مستقل وتريد إنشاءه؟", "مراجعة التكرار", MessageBoxButtons.YesNo) <> System.Windows.Forms.DialogResult.Yes Then Return
        End If
        Dim customValues As New Dictionary(Of Long, String)
        For Each pair In customEditors
            Dim value = pair.Value.EditValue
            ' التقويم ينتج Date الواجهة، ثم يرسل نصاً ثابتاً قبل الانتقال بين الأجهزة.
            customValues(pair.Key) = If(value Is Nothing, "", If(customKinds(pair.Key) = "Date", Convert.ToDateTime(value).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture), Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)))
        Next
        ' The returned id replaces `recordId`. After the first save of a new record the id is no
        ' longer 0, so later saves and LoadDetails treat the record as stored.
        recordId = service.Save(kind, recordId, version, values, customValues)
        LoadFields()
        Text = "علاقات العملاء | " & Caption(kind) & " — محفوظ " & CStr(recordId)
    End Sub

    ''' <summary>
    ''' Opens a new child editor of the given kind, tied to this record's party, with 0 as its own
    ''' id; elsewhere in this class, 0 marks an unsaved record. Details and theme are refreshed once
    ''' the modal dialog closes.
    ''' </summary>
    Private Sub Child(ByVal childKind As String)
        RequireSaved()
        Using editor As New FrmCrmEditor(service, childKind, 0, PartyId(), 0, 0, 0)
            editor.ShowDialog(Me)
        End Using
        LoadDetails()
        VelratoCrmUi.ApplyTheme(Me)
    End Sub

    Private Sub NewActivity()
        RequireSaved()
        ' From a Deal or a Case, the new activity is linked to that record. Otherwise its deal and
        ' case ids start at 0.
        Dim dealId = If(kind = "Deal", recordId, 0L)
        Dim caseId = If(kind = "Case", recordId, 0L)
        ' From an Activity, the new activity takes the same deal and case as the stored one. A
        ' null column leaves its id at 0.
        If kind = "Activity" Then
            Dim source = service.Read(kind, recordId)
            If Not IsDBNull(source("DealId")) Then dealId = CLng(source("DealId"))
            If Not IsDBNull(source("CaseId")) Then caseId = CLng(source("CaseId"))
        End If
        Using editor As New FrmCrmEditor(service, "Activity", 0, PartyId(), dealId, caseId, 0)
            editor.ShowDialog(Me)
        End Using
        LoadDetails()
        VelratoCrmUi.ApplyTheme(Me)
    End Sub

    Private Sub LogNote()
        RequireSaved()
        Dim summary = DevExpress.XtraEditors.XtraInputBox.Show("ملخص التواصل أو رد العميل — يسجل باسم الموظف", "تسجيل تواصل يدوي", "")
        ' A cancelled prompt or a blank summary logs nothing and skips the refresh.
        If Not String.IsNullOrWhiteSpace(summary) Then
            service.LogInteraction(kind, recordId, summary)
            LoadDetails()
        End If
    End Sub

    Private Sub LinkDocument()
        RequireSaved()
        Dim table As DataTable = SilaCrmDesktop.DocumentChoices(service, kind, recordId)
        Using picker As New DevExpress.XtraEditors.XtraForm() With {
            .Text = "اختر مستند العميل المحفوظ",
            .Size = New System.Drawing.Size(800, 500),
            .RightToLeft = System.Windows.Forms.RightToLeft.Yes,
            .RightToLeftLayout = True,
            .StartPosition = FormStartPosition.CenterParent
        }
            Dim grid As New DevExpress.XtraGrid.GridControl() With {.Dock = DockStyle.Fill}
            Dim view As New DevExpress.XtraGrid.Views.Grid.GridView()
            grid.MainView = view
            grid.ViewCollection.Add(view)
            grid.DataSource = table
            ' The picker grid is read-only; its columns come from the table, and then
            ' `DocumentType` is hidden.
            view.OptionsBehavior.Editable = False
            view.PopulateColumns()
            FormatGrid(view, Nothing)
            view.Columns("DocumentType").Visible = False
            Dim pick As New DevExpress.XtraEditors.SimpleButton() With {.Text = "ربط المستند المحدد", .Dock = DockStyle.Bottom, .Height = 36}
            VelratoCrmUi.StyleButton(pick, "Document", False)
            picker.Controls.Add(grid)
            picker.Controls.Add(pick)
            VelratoCrmUi.Attach(picker, Nothing)
            picker.ShowDialog(Me)
        End Using
        LoadDetails()
        VelratoCrmUi.ApplyTheme(Me)
    End Sub

    Private Sub AddAttachment()
        RequireSaved()
        Using picker As New OpenFileDialog() With {.Title = "إضافة مرفق داخلي — مشاركته تحتاج اختيارًا صريحًا"}
            ' Anything other than OK returns before the service call and also skips the refresh
            ' below.
            If picker.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then Return
            service.AddArchiveFile(kind, recordId, picker.FileName)
        End Using
        LoadDetails()
        VelratoCrmUi.ApplyTheme(Me)
    End Sub

    Private Sub LoadDetails()
        ' Only these four kinds get the mirrored pages, and only after the record has an id. The
        ' change history needs just a saved id.
        Dim withDetails = {"Party", "Deal", "Activity", "Case"}.Contains(kind)
        Dim mirrored = recordId > 0 AndAlso withDetails
        ChangesPage.PageVisible = recordId > 0
        MessagesPage.PageVisible = mirrored
        DocumentsPage.PageVisible = mirrored
        ' The balances page is hidden first and shown again only for a Party whose financial
        ' summary actually has columns.
        BalancesPage.PageVisible = False
        AttachmentsPage.PageVisible = mirrored
        ContactsListPage.PageVisible = mirrored
        DealsListPage.PageVisible = mirrored
        ActivitiesListPage.PageVisible = mirrored
        CasesListPage.PageVisible = mirrored
        ' A new record has nothing to load, so only the page visibility above is applied.
        If recordId = 0 Then Return
        FillGrid(ChangesGrid, ChangesView, ChangesEmpty, service.Timeline(kind, recordId))
        If mirrored Then
            FillGrid(MessagesGrid, MessagesView, MessagesEmpty, service.Messages(kind, recordId))
            FillGrid(DocumentsGrid, DocumentsView, DocumentsEmpty, service.Documents(kind, recordId))
            If kind = "Party" Then
                Dim balances As DataTable = SilaCrmDesktop.FinancialSummary(service, kind, recordId)
                BalancesPage.PageVisible = balances.Columns.Count > 0
                If balances.Columns.Count > 0 Then FillGrid(BalancesGrid, BalancesView, BalancesEmpty, balances)
            End If
            FillGrid(AttachmentsGrid, AttachmentsView, AttachmentsEmpty, service.ArchiveFiles(kind, recordId))
            For Each childKind In {"Contact", "Deal", "Activity", "Case"}
                ' Each child list is loaded for the whole party, including for a Deal or Case
                ' record.
                Dim childData = service.List(childKind, PartyId(), False, "")
                If kind = "Deal" AndAlso childKind = "Activity" Then
                    ' Within a Deal, activities are narrowed to that deal; for deal 42 the filter
                    ' is `DealId=42`. ToTable copies the filtered rows, so the empty-label check
                    ' in FillGrid counts only the matching rows.
                    childData.DefaultView.RowFilter = "DealId=" & recordId
                    childData = childData.DefaultView.ToTable()
                End If
                If kind = "Case" AndAlso childKind = "Activity" Then
                    childData.DefaultView.RowFilter = "CaseId=" & recordId
                    childData = childData.DefaultView.ToTable()
                End If
                If childKind = "Contact" Then FillGrid(ContactsListGrid, ContactsListView, ContactsListEmpty, childData)
                If childKind = "Deal" Then FillGrid(DealsListGrid, DealsListView, DealsListEmpty, childData)
                If childKind = "Activity" Then FillGrid(ActivitiesListGrid, ActivitiesListView, ActivitiesListEmpty, childData)
                If childKind = "Case" Then FillGrid(CasesListGrid, CasesListView, CasesListEmpty, childData)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Binds the table with no entity kind, so all of its captioned columns are shown. The empty
    ''' label is shown exactly when the table has no rows.
    ''' </summary>
    Private Shared Sub FillGrid(g As DevExpress.XtraGrid.GridControl, v As DevExpress.XtraGrid.Views.Grid.GridView, empty As DevExpress.XtraEditors.LabelControl, data As DataTable)
        BindGrid(g, v, data, Nothing, "")
        empty.Visible = data.Rows.Count = 0
    End Sub

    Private Sub OpenChildGridRow(ByVal childKind As String, ByVal v As DevExpress.XtraGrid.Views.Grid.GridView)
        Dim row = v.GetFocusedDataRow()
        ' A double-click with no focused data row does nothing.
        If row Is Nothing Then Return
        ' Opens the chosen row's existing record by its `ID`. The party, deal and case ids passed
        ' are 0.
        Using editor As New FrmCrmEditor(service, childKind, CLng(row("ID")), 0, 0, 0, 0)
            editor.ShowDialog(Me)
        End Using
        LoadDetails()
        VelratoCrmUi.ApplyTheme(Me)
    End Sub

    Private Sub ContactsListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ContactsListView.DoubleClick
        ' Each grid and button handler runs its action through Run and not directly.
        Run(Sub() OpenChildGridRow("Contact", ContactsListView))
    End Sub

    Private Sub DealsListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles DealsListView.DoubleClick
        Run(Sub() OpenChildGridRow("Deal", DealsListView))
    End Sub

    Private Sub ActivitiesListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ActivitiesListView.DoubleClick
        Run(Sub() OpenChildGridRow("Activity", ActivitiesListView))
    End Sub

    Private Sub CasesListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles CasesListView.DoubleClick
        Run(Sub() OpenChildGridRow("Case", CasesListView))
    End Sub

    Private Sub DocumentsView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles DocumentsView.DoubleClick
        Run(Sub()
                Dim row = DocumentsView.GetFocusedDataRow()
                If row Is Nothing Then Return
                ' Opens the focused document using this record's kind and id together with the
                ' document row's `ID`.
                SilaCrmDesktop.OpenDocument(Me, service, kind, recordId, CLng(row("ID")))
            End Sub)
    End Sub

    Private Sub AttachmentsView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles AttachmentsView.DoubleClick
        Run(Sub()
                Dim row = AttachmentsView.GetFocusedDataRow()
                If row Is Nothing Then Return
                ' Double-clicking an attachment hands it to the service's export call, with this
                ' form passed as the owner.
                service.ExportArchiveFile(kind, recordId, CLng(row("ID")), Me)
            End Sub)
    End Sub

    Private Sub BtnAddContact_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddContact.Click
        Run(Sub() Child("Contact"))
    End Sub

    Private Sub BtnAddDeal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddDeal.Click
        Run(Sub() Child("Deal"))
    End Sub

    Private Sub BtnAddActivity_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddActivity.Click
        ' Activities go through NewActivity instead of Child, so they can inherit the deal or case
        ' link.
        Run(AddressOf NewActivity)
    End Sub

    Private Sub BtnAddCase_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddCase.Click
        Run(Sub() Child("Case"))
    End Sub

    ' نفس مواصفات قائمة النظام: ترتيب قانوني، إخفاء المفاتيح الداخلية، وتسميات عربية.
    Public Shared Sub BindGrid(g As DevExpress.XtraGrid.GridControl, v As DevExpress.XtraGrid.Views.Grid.GridView, data As DataTable, Optional s As SilaCrmService = Nothing, Optional entityKind As String = "")
        ' أعمدة محددة لكل جنس وترتيبها هنا، لا بكشف قاعدة البيانات الزائد نفسه.
        Dim display As String = ""
        ' An unknown or empty kind leaves `display` empty. Every data column is then considered,
        ' in the table's own order.
        Select Case entityKind
            Case "Party"
                display = "Name,Phone,City,SourceId,OwnerUser"
            Case "Contact"
                display = "Name,ContactRole,Phone,WhatsApp,Consent,Preferred"
            Case "Deal"
                display = "Name,StageId,TagId,Status,Priority,ExpectedValue,CurrencyId,OwnerUser,ExpectedDate"
            Case "Activity"
                display = "Name,ActivityTypeId,DueDate,Status,Result,OwnerUser"
            Case "Case"
                display = "Name,Priority,Status,DueDate,OwnerUser,Solution"
        End Select
        ' Automatic population is turned off so that binding the data source below does not add
        ' back the columns filtered out here.
        v.OptionsBehavior.AutoPopulateColumns = False
        v.Columns.Clear()
        For Each fieldName As String In If(display <> "", display.Split(","c).AsEnumerable(), data.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
            ' A column is shown only if it exists in the data, is not one of the internal key
            ' columns, and has a caption different from its own name. Columns without a caption
            ' are therefore dropped.
            If data.Columns.Contains(fieldName) AndAlso Not {"ID", "PartyId", "DealId", "CaseId", "RowVersion", "RequestId", "EntityId"}.Contains(fieldName) AndAlso Caption(fieldName) <> fieldName Then
                Dim column = v.Columns.AddField(fieldName)
                column.Caption = Caption(fieldName)
                column.Visible = True
                SilaGridAlignment.CenterColumn(column)
            End If
        Next
        ' The data source is set only after the columns are defined, and then the shared
        ' formatting is applied with the optional service.
        g.DataSource = data
        FormatGrid(v, s)
        v.OptionsView.ColumnAutoWidth = True
        v.OptionsView.ShowGroupPanel = False
    End Sub

End Class
