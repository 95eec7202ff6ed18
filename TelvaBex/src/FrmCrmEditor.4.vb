' Gives DevExpress grid views in the CRM editor a shared look and localized text. FormatGrid
' themes the view, renames columns through Caption, hides bookkeeping columns and formats dates.
' When a service is supplied, it swaps reference-id columns for lookup editors. It then hooks a
' display-text handler that converts UTC dates to local time and turns status numbers and code
' strings into Arabic labels through TranslateCode, and finally sizes the columns. Caption and
' TranslateCode use the same pipe-and-equals table scan and return their input unchanged when no
' entry matches.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmCrmEditor
    Inherits XtraForm

    ''' <summary>
    ''' Columns must already exist on the view when this runs, because the caption, visibility,
    ''' format and editor passes loop over v.Columns once and skip any column added later.
    ''' </summary>
    Shared Sub FormatGrid(v As GridView, Optional s As SilaCrmService = Nothing)
        VelratoWorkspaceThemeHelper.ApplyGrid(v)
        v.GroupPanelText = "اسحب عنوان عمود هنا لتجميع السجلات"
        v.OptionsClipboard.AllowCopy = DefaultBoolean.False
        v.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 10)
        v.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 10)
        For Each c As DevExpress.XtraGrid.Columns.GridColumn In v.Columns
            c.Caption = FrmCrmEditor.Caption(c.FieldName)
            ' RowVersion and RequestId stay bound to the view but are hidden, so they remain in
            ' the row data while the user never sees them.
            If c.FieldName = "RowVersion" Or c.FieldName = "RequestId" Then c.Visible = False
            If c.ColumnType Is GetType(Date) Then
                c.DisplayFormat.FormatType = FormatType.DateTime
                c.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
            End If
            ' Lookup editors are attached only when a service is passed. Without one, these id
            ' columns keep showing raw numbers.
            If s IsNot Nothing AndAlso {"PartyId", "OwnerUser", "TeamId", "StageId", "TagId", "SourceId", "CategoryId", "ActivityTypeId", "CurrencyId"}.Contains(c.FieldName) Then
                Dim ed As New RepositoryItemLookUpEdit
                ' Each listed column gets its own repository item, filled from
                ' SilaCrmDesktop.ReferenceData for that field name. The item binds the ID field as
                ' the value and the Name field as the shown text.
                ed.DataSource = SilaCrmDesktop.ReferenceData(s, c.FieldName, 0L)
                ed.ValueMember = "ID"
                ed.DisplayMember = "Name"
                ed.NullText = "غير محدد"
                v.GridControl.RepositoryItems.Add(ed)
                c.ColumnEdit = ed
            End If
        Next
        ' The handler runs for every cell that is drawn. Its date branch and its code branch can
        ' both apply to the same cell, and the date branch runs first.
        AddHandler v.CustomColumnDisplayText,
            Sub(sender As Object, e As CustomColumnDisplayTextEventArgs)
                If e.Value IsNot Nothing AndAlso Not IsDBNull(e.Value) AndAlso TypeOf e.Value Is Date Then
                    With e
                        ' Stored dates are treated as UTC whatever Kind they carry, then shifted
                        ' to the machine's zone. For example, a stored 10:00 shows as 13:00 on a
                        ' machine at UTC+3.
                        Dim d = Date.SpecifyKind(CDate(e.Value), DateTimeKind.Utc)
                        d = d.ToLocalTime
                        .DisplayText = d.ToString("yyyy/MM/dd HH:mm")
                    End With
                End If
                ' JobStatus is an index into the eight labels below, so 0 gives the first label
                ' and 7 the last. Because this branch and the next are joined by ElseIf, JobStatus
                ' values never go through TranslateCode.
                If e.Column.FieldName = "JobStatus" AndAlso e.Value IsNot Nothing AndAlso Not IsDBNull(e.Value) Then
                    Dim statuses = {"قيد الانتظار", "محجوزة للمعالجة", "رفع المرفق", "جاري الإرسال", "مقبولة للإرسال", "فشلت", "النتيجة غير مؤكدة", "ملغاة"}
                    Dim id = Convert.ToInt32(e.Value)
                    ' An index outside 0 to 7 leaves the grid's default text, which is the plain
                    ' number.
                    If id >= 0 AndAlso id < statuses.Length Then
                        e.DisplayText = statuses(id) : Exit Sub
                    End If
                ElseIf {"Status", "PartyType", "Consent", "RoleCode", "Priority", "EntityKind", "Kind", "FieldType"}.Contains(e.Column.FieldName) Then
                    ' Codes are matched exactly and with case, so "open" stays as it is while
                    ' "Open" is translated.
                    e.DisplayText = TranslateCode(Convert.ToString(e.Value))
                End If
            End Sub
        ' Best fit sizes each column to its contents first. The loop below then holds every width
        ' between 100 and 450 pixels, so a 60-pixel fit becomes 100 and a 700-pixel fit becomes
        ' 450.
        v.BestFitColumns()
        For Each c As DevExpress.XtraGrid.Columns.GridColumn In v.Columns
            c.Width = Math.Min(450, Math.Max(100, c.Width))
        Next
    End Sub

    Private Shared Function TranslateCode(s As String) As String
        ' The table is rebuilt and split on every call, and each entry is one code and its label
        ' joined by "=".
        Dim pairs = "Open=مفتوحة|Deferred=مؤجلة|Won=رابحة|Lost=خاسرة|New=جديد|Working=قيد المعالجة|Waiting=بانتظار العميل|Solved=تم الحل|Closed=مغلق|Done=مكتملة|Cancelled=ملغاة|Person=فرد|Company=شركة|Unknown=غير موثق|Requested=طلب التواصل|Consented=موافق|Stopped=أوقف التواصل|Employee=موظف|Leader=مسؤول فريق|Manager=مدير|Normal=عادية|High=عالية|Low=منخفضة|Urgent=عاجلة|Party=عميل|Deal=فرصة|Case=طلب خدمة|Activity=متابعة|Stage=مرحلة|Source=مصدر|Category=تصنيف|LostReason=سبب خسارة|Team=فريق|Template=قالب رسالة|Text=نص|Number=رقم|Date=تاريخ|Choice=اختيار|Boolean=نعم / لا".Split("|"c)
        For Each p In pairs
            Dim x = p.Split("="c)
            ' The search is linear, so if a code appeared twice, its first entry would win.
            If x(0) = s Then Return x(1)
        Next
        ' Codes missing from the table are shown as they are.
        Return s
    End Function

    Shared Function Caption(key As String) As String
        ' Keys are field names or section keys, and several keys share one label, such as TagId
        ' and TagName.
        Dim pairs = "TagId=تصنيف الفرصة|TagName=تصنيف الفرصة|ColorKey=اللون|CustomerName=العميل|OwnerName=المسؤول|CurrName=العملة|NextDue=المتابعة القادمة|OpenCount=مفتوحة / مؤجلة|Party=العميل|Contact=أشخاص الاتصال|Deal=الفرص|Activity=المتابعات|Case=خدمة العملاء|Lookup=الإعدادات والقوالب|Field=الحقول الإضافية|ID=الرقم|Name=الاسم / الموضوع|PartyType=نوع العميل|City=المدينة|Area=المنطقة|Phone=الهاتف|WhatsApp=واتساب|SourceId=المصدر|Tags=تصنيفات واهتمامات|Notes=ملاحظات داخلية|TreeID=الحساب المالي|CreditDays=أيام الائتمان|OwnerUser=المسؤول|TeamId=الفريق|Archived=مؤرشف|PartyId=العميل|ContactRole=صفة جهة الاتصال|Consent=حالة التواصل|Evidence=توثيق التواصل|Preferred=الوسيلة المفضلة|Description=وصف الاحتياج / المشكلة|IsQualified=احتياج واضح / فرصة مؤهلة|StageId=مرحلة المتابعة|Status=الحالة|Priority=الأولوية|ExpectedValue=القيمة المتوقعة|CurrencyId=العملة|ExpectedDate=الموعد المتوقع|ResumeDate=موعد الرجوع|Reason=سبب الخسارة / إعادة الفتح|Agreement=توثيق الاتفاق|DealId=الفرصة المرتبطة|CaseId=طلب الخدمة المرتبط|ActivityTypeId=نوع المتابعة|DueDate=موعد المتابعة / الاستحقاق|Result=نتيجة المتابعة|ChangeReason=سبب تغيير الموعد|CategoryId=التصنيف|Solution=الحل المنفذ|CustomerAcknowledgment=تأكيد العميل (الاسم والنتيجة)|ClosureReason=سبب الإغلاق / إعادة الفتح|Kind=نوع الإعداد|SortOrder=الترتيب|Body=نص القالب|EntityKind=نوع السجل|FieldType=نوع الحقل|Choices=الاختيارات — اختيار بكل سطر|CreatedUtc=تاريخ الإضافة|UpdatedUtc=آخر تحديث|QualifiedUtc=تاريخ التأهيل|ClosedUtc=تاريخ الإغلاق|CompletedUtc=تاريخ الإكمال|EvidenceUtc=تاريخ التوثيق|OccurredUtc=وقت الحدث|Action=الإجراء|Details=التفاصيل|UserNo=المستخدم|UserName=المستخدم|Recipient=المستلم|MessageText=الرسالة|JobStatus=حالة الإرسال|DiagnosticCode=رمز التشخيص|UserMessage=نتيجة المزود|ProviderMessageId=مرجع المزود|Stage=المرحلة|DealCount=عدد الفرص|ClosedCount=الفرص المغلقة|WonCount=الرابحة|WinPercent=نسبة الفوز %|AverageDays=متوسط أيام الإغلاق|Source=المصدر|InquiryCount=الاستفسارات|QualifiedCount=المؤهلة|CaseCount=عدد الطلبات|Overdue=متأخرة|Reopened=مرات إعادة الفتح|ReopenCount=مرات إعادة الفتح|Timing=التوقيت|DatabaseName=قاعدة المستند|DocumentType=نوع المستند|DocumentId=رقم المستند|Caption=الوصف|PeriodLabel=الفترة|Available=متاح|EntityId=رقم السجل|FileName=اسم المرفق|SavedAt=تاريخ الحفظ|RoleCode=الدور|CanAmounts=عرض المبالغ|CanExport=تصدير|CanSend=إرسال|CanArchive=أرشفة|CanAssign=إسناد|Enabled=مفعل".Split("|"c)
        For Each p In pairs
            Dim x = p.Split("="c)
            If x(0) = key Then Return x(1)
        Next
        ' An unknown field name becomes its own caption, so a new column still gets a header.
        Return key
    End Function

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are freed only when disposing is true. MyBase.Dispose sits in Finally, so
            ' it runs even if freeing the components throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
