' Renders a CRM customer file on a form: identity card, summary tiles, a balance tile and tabbed
' grids. ApplyFile fills everything from the in-memory file data. Tabs load lazily through
' EnsureTabLoaded, and its per-tab flags decide what later reloads rebind or refetch. Every button
' and double-click handler runs through SafeRun, so a thrown exception becomes a status message
' and an error dialog instead of crashing the form. The balance is fetched on a worker thread and
' marshalled back through OnUi; the summary tiles are computed from rows already loaded.
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab

Partial Public Class FrmCrmCustomerFile
    Inherits XtraForm

#Region "Card rendering"

    ''' <summary>يملأ هوية البطاقة وحالة الموقع والتبويبات المربوطة من بيانات الملف.</summary>
    Private Sub ApplyFile()
        ' Text fields that may be null fall back to a dash. The last-contact timestamp is stored
        ' as UTC: it is re-tagged as UTC before ToLocalTime, otherwise an Unspecified kind would
        ' be shifted as if it were local.
        Dim header = HeaderRow()
        ValueName.Text = Convert.ToString(header("Name"))
        ' الهاتف قد يكون فارغًا للعميل/المورد (حقل اختياري)؛ تُعرض شرطة بدلًا من خطأ التحويل
        ValuePhone.Text = If(IsDBNull(header("Phone")), "—", Convert.ToString(header("Phone")))
        ValueOwner.Text = If(IsDBNull(header("OwnerName")), "—", Convert.ToString(header("OwnerName")))
        ValueSource.Text = If(IsDBNull(header("SourceName")), "—", Convert.ToString(header("SourceName")))
        ValueLastContact.Text = If(IsDBNull(header("LastActivityUtc")),
                                   "لا يوجد تواصل بعد",
                                   Date.SpecifyKind(CDate(header("LastActivityUtc")), DateTimeKind.Utc).ToLocalTime().ToString("yyyy/MM/dd HH:mm"))

        ' حقل الموقع: لا يُفعَّل ما لم يكن عموده موجودًا فعليًا على الجدول
        locationReady = header.Table.Columns.Contains("HasLocation")
        If locationReady Then
            ValueLocation.Text = If(IsDBNull(header("HasLocation")) OrElse CInt(header("HasLocation")) = 0, "غير محدد", "محدد")
        Else
            ValueLocation.Text = "—"
        End If

        ' Only tabs the user has already opened are rebound here, so unopened tabs stay empty
        ' until EnsureTabLoaded first binds them.
        If dealsBound Then BindGrid(DealsGrid, DealsView, fileData.Tables("Deals"))
        If activitiesBound Then
            BindGrid(ActivitiesGrid, ActivitiesView, fileData.Tables("Activities"))
            ' أعمدة الحضور تظهر فقط إن توفرت في الجدول
            Dim hasCheck = fileData.Tables("Activities").Columns.Contains("CheckInUtc")
            ColA_CheckIn.Visible = hasCheck : ColA_CheckOut.Visible = hasCheck
        End If
        If casesBound Then BindGrid(CasesGrid, CasesView, fileData.Tables("Cases"))
        If contactsBound Then BindGrid(ContactsGrid, ContactsView, fileData.Tables("Contacts"))
        ' Called after the deals grid may have been rebound, so the quotation button follows the
        ' row that now has focus.
        UpdateQuotationState()

        ' الأرقام السريعة (ملء فوري من الملف) والهوية
        UpdateSummaryTiles()
        Avatar.Invalidate()
        ' OpenDeals is formatted with "n0", so 1234 shows with the current culture's group
        ' separator.
        StatusLabel.Text = "الفرص المفتوحة: " & Convert.ToInt64(header("OpenDeals")).ToString("n0") & " — آخر تحديث " & Date.Now.ToString("HH:mm")
    End Sub

    ''' <summary>يحمل تبويب السجلات الطرفية عند أول فتح فقط؛ التبويبات الأخرى جاهزة من الملف.</summary>
    Private Sub EnsureTabLoaded(ByVal page As XtraTabPage)
        If page Is OverviewPage Then
            ' The flag is set before the fetch. If the timeline throws
            ' UnauthorizedAccessException, later tab switches do not retry it. Any other exception
            ' propagates to SafeRun in Tabs_SelectedPageChanged.
            If Not timelineLoaded Then
                timelineLoaded = True
                Try
                    ' خط الزمن المقروء: تفاصيل بما يكفي دون المعرّفات والحقول التقنية
                    BindGrid(OverviewGrid, OverviewView, ReadableTimeline(service.Timeline("Party", crmPartyId)))
                    StatusLabel.Text = "سجل كل أحداث هذا العميل في علاقات العملاء؛ التوقيت محلي."
                Catch ex As UnauthorizedAccessException
                    ' العميل يتبع موظفًا آخر: تُعرض رسالة مفهومة بدل الخطأ
                    StatusLabel.Text = "سجل أحداث هذا العميل يتبع موظفًا آخر في علاقات العملاء."
                End Try
            End If
        ElseIf page Is DealsPage Then
            ' Local tabs rebind from fileData on every visit because the data is already in
            ' memory. Setting the flag makes ApplyFile rebind them after each reload.
            dealsBound = True
            BindGrid(DealsGrid, DealsView, fileData.Tables("Deals"))
            UpdateQuotationState()
        ElseIf page Is ActivitiesPage Then
            activitiesBound = True
            BindGrid(ActivitiesGrid, ActivitiesView, fileData.Tables("Activities"))
            Dim hasCheck = fileData.Tables("Activities").Columns.Contains("CheckInUtc")
            ColA_CheckIn.Visible = hasCheck : ColA_CheckOut.Visible = hasCheck
        ElseIf page Is CasesPage Then
            casesBound = True
            BindGrid(CasesGrid, CasesView, fileData.Tables("Cases"))
        ElseIf page Is ContactsPage Then
            contactsBound = True
            BindGrid(ContactsGrid, ContactsView, fileData.Tables("Contacts"))
        ElseIf page Is MessagesPage Then
            ' Messages, documents and attachments are fetched only once. Later refreshes go
            ' through the RefreshXxxIfLoaded helpers, which also check these flags.
            If Not messagesLoaded Then
                messagesLoaded = True
                BindGrid(MessagesGrid, MessagesView, service.Messages("Party", crmPartyId))
            End If
        ElseIf page Is DocumentsPage Then
            If Not documentsLoaded Then
                documentsLoaded = True
                BindGrid(DocumentsGrid, DocumentsView, service.Documents("Party", crmPartyId))
            End If
        ElseIf page Is AttachmentsPage Then
            If Not attachmentsBound Then
                attachmentsBound = True
                Attachments.Bind(55555555L, cardPartyId, ValueName.Text, "party")
            End If
        End If
    End Sub

    ''' <summary>يحوّل تفاصيل السجل إلى نص مقروء: عناوين عربية للأعمدة وقيم من→إلى،
    ''' مع إخفاء المعرّفات والحقول التقنية.</summary>
    Private Shared Function ReadableTimeline(ByVal data As DataTable) As DataTable
        ' Rewrites the Details column in place and returns the same table; a null table or one
        ' without Details is returned unchanged.
        If data Is Nothing OrElse Not data.Columns.Contains("Details") Then Return data
        For Each row As DataRow In data.Rows
            If IsDBNull(row("Details")) Then Continue For
            Dim lines = New System.Collections.Generic.List(Of String)
            ' Each line of the form "Name: value" is parsed. Lines that do not match, including
            ' names containing digits, are kept as trimmed free text, and blank lines are dropped.
            For Each piece In CStr(row("Details")).Replace(vbCr, "").Split(ControlChars.Lf)
                Dim parts = Regex.Match(piece, "^\s*([A-Za-z_]+)\s*:\s*(.*)$")
                If Not parts.Success Then
                    If piece.Trim() <> "" Then lines.Add(piece.Trim())
                    Continue For
                End If
                ' The suffix test is ordinal and case-sensitive, so "PartyId" and "TreeID" are
                ' dropped while "Paid" is kept.
                Dim column = parts.Groups(1).Value
                ' المعرّفات والحقول التقنية لا تفيد رجال المبيعات
                If column.EndsWith("Id", StringComparison.Ordinal) OrElse column.EndsWith("ID", StringComparison.Ordinal) _
                   OrElse {"OwnerUser", "UserNo", "RowVersion", "TreeID"}.Contains(column) Then Continue For
                ' Old and new values are split on "→", each mapped through ValueCaptions when a
                ' caption exists, and empty sides removed. For example "Status: Open → Won"
                ' becomes Caption("Status") followed by the two mapped values joined by " ← ".
                ' "Phone:  → 123" keeps only "123".
                Dim changes = parts.Groups(2).Value.Split(New String() {"→"}, StringSplitOptions.None).Select(
                    Function(v) If(ValueCaptions.ContainsKey(v.Trim()), ValueCaptions(v.Trim()), v.Trim()))
                lines.Add(FrmCrmEditor.Caption(column) & ": " & String.Join(" ← ", changes.Where(Function(v) v <> "")))
            Next
            ' A row whose every line was hidden shows a dash rather than an empty cell.
            row("Details") = If(lines.Count = 0, "—", String.Join(" ؛ ", lines))
        Next
        Return data
    End Function

    ''' <summary>
    ''' The data source is set first so the view's columns exist before formatting and caption
    ''' renaming look them up.
    ''' </summary>
    Private Shared Sub BindGrid(ByVal g As GridControl, ByVal v As GridView, ByVal data As DataTable)
        g.DataSource = data
        FrmCrmEditor.FormatGrid(v, Nothing)
        FixCaptions(v)
    End Sub

    ''' <summary>يجمّل تسميات بعض الأعمدة الخام في هذه الشاشة.</summary>
    Private Shared Sub FixCaptions(ByVal v As GridView)
        ' A flat list of field-name and caption pairs read two at a time. Its length must stay
        ' even or rename(i + 1) runs past the end. Fields absent from the bound table are skipped.
        Dim rename() As String = {
            "StageName", "المرحلة", "ActivityTypeName", "نوع المتابعة",
            "CategoryName", "التصنيف", "Caption", "المستند",
            "DatabaseName", "قاعدة البيانات", "PeriodLabel", "الفترة"}
        For i = 0 To rename.Length - 1 Step 2
            Dim column = v.Columns.ColumnByFieldName(rename(i))
            If column IsNot Nothing Then column.Caption = rename(i + 1)
        Next
    End Sub

    ''' <summary>يحدّث خط الزمن إن كان محمّلًا فيُظهر الواقعة الجديدة دون إعادة البناء.</summary>
    Private Sub RefreshTimelineIfLoaded()
        If timelineLoaded Then BindGrid(OverviewGrid, OverviewView, ReadableTimeline(service.Timeline("Party", crmPartyId)))
    End Sub

    Private Sub RefreshMessagesIfLoaded()
        If messagesLoaded Then BindGrid(MessagesGrid, MessagesView, service.Messages("Party", crmPartyId))
    End Sub

    Private Sub RefreshDocumentsIfLoaded()
        If documentsLoaded Then BindGrid(DocumentsGrid, DocumentsView, service.Documents("Party", crmPartyId))
    End Sub

    ''' <summary>
    ''' Throws with a user-facing message when nothing is focused; callers run inside SafeRun, which
    ''' shows that message in the status label.
    ''' </summary>
    Private Function FocusedRow(ByVal v As GridView) As DataRow
        Dim row = v.GetFocusedDataRow()
        If row Is Nothing Then Throw New InvalidOperationException("اختر سجلًا أولًا")
        Return row
    End Function

    ''' <summary>
    ''' Double-click handlers pass an existing row ID, while the creation buttons pass id 0 together
    ''' with the party id.
    ''' </summary>
    Private Sub OpenEditor(ByVal kind As String, ByVal id As Long, Optional ByVal partyId As Long = 0)
        Using editor As New FrmCrmEditor(service, kind, id, partyId, 0, 0, 0)
            editor.ShowDialog(Me)
        End Using
        ' قد تتغير البيانات عبر الشاشة الفرعية؛ يعاد تحميل الملف وخط الزمن دون قطع التصفح.
        ReloadCore()
        RefreshTimelineIfLoaded()
    End Sub

    ''' <summary>
    ''' The shared error boundary for every event handler here: the message goes to the status bar
    ''' and a detail dialog is raised with this form as owner.
    ''' </summary>
    Private Sub SafeRun(ByVal action As System.Action)
        Try
            action()
        Catch ex As Exception
            StatusLabel.Text = ex.Message
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmCrmCustomerFile", Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try
    End Sub

#End Region

#Region "Events"
    ''' <summary>تحميل عند فتح تبويب طرفي فقط</summary>
    Private Sub Tabs_SelectedPageChanged(sender As Object, e As TabPageChangedEventArgs) Handles Tabs.SelectedPageChanged
        ' Page changes can fire before the service is assigned, so nothing is loaded until it
        ' exists.
        If service Is Nothing Then Exit Sub  ' لا خدمة قبل تحميل الملف
        SafeRun(Sub() EnsureTabLoaded(Tabs.SelectedTabPage))
    End Sub

    ''' <summary>لا يصدر عرض سعر إلا لفرصة محددة.</summary>
    Private Sub UpdateQuotationState()
        ' Quotations need a focused deal; BtnQuotation_Click still relies on FocusedRow in case
        ' focus is lost.
        BtnQuotation.Enabled = DealsView.GetFocusedDataRow() IsNot Nothing
    End Sub

    Private Sub DealsView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles DealsView.FocusedRowChanged
        UpdateQuotationState()
    End Sub

    Private Sub DealsView_DoubleClick(sender As Object, e As EventArgs) Handles DealsView.DoubleClick
        SafeRun(Sub() OpenEditor("Deal", CLng(FocusedRow(DealsView)("ID"))))
    End Sub

    Private Sub ActivitiesView_DoubleClick(sender As Object, e As EventArgs) Handles ActivitiesView.DoubleClick
        SafeRun(Sub() OpenEditor("Activity", CLng(FocusedRow(ActivitiesView)("ID"))))
    End Sub

    Private Sub CasesView_DoubleClick(sender As Object, e As EventArgs) Handles CasesView.DoubleClick
        SafeRun(Sub() OpenEditor("Case", CLng(FocusedRow(CasesView)("ID"))))
    End Sub

    Private Sub ContactsView_DoubleClick(sender As Object, e As EventArgs) Handles ContactsView.DoubleClick
        SafeRun(Sub()
                    Dim row = FocusedRow(ContactsView)
                    ' Rows with a null ContactId have no record of their own to open, so the
                    ' status bar explains where that contact is managed.
                    If IsDBNull(row("ContactId")) Then
                        ' جهة الاتصال الأساسية للعميل تُدار من البطاقة الموحدة لا من هذا السجل
                        StatusLabel.Text = "جهة الاتصال تُدار من البطاقة الموحدة للعميل والمورد."
                        Exit Sub
                    End If
                    OpenEditor("Contact", CLng(row("ContactId")))
                End Sub)
    End Sub

    Private Sub DocumentsView_DoubleClick(sender As Object, e As EventArgs) Handles DocumentsView.DoubleClick
        ' Documents open through SilaCrmDesktop with this party's context and the focused document
        ' ID.
        SafeRun(Sub() SilaCrmDesktop.OpenDocument(Me, service, "Party", crmPartyId, CLng(FocusedRow(DocumentsView)("ID"))))
    End Sub

    Private Sub BtnActivity_Click(sender As Object, e As EventArgs) Handles BtnActivity.Click
        ' The three creation buttons pass id 0 with the CRM party id; OpenEditor then reloads the
        ' file and timeline.
        SafeRun(Sub() OpenEditor("Activity", 0, crmPartyId))
    End Sub

    Private Sub BtnDeal_Click(sender As Object, e As EventArgs) Handles BtnDeal.Click
        SafeRun(Sub() OpenEditor("Deal", 0, crmPartyId))
    End Sub

    Private Sub BtnCase_Click(sender As Object, e As EventArgs) Handles BtnCase.Click
        SafeRun(Sub() OpenEditor("Case", 0, crmPartyId))
    End Sub

    Private Sub BtnWhatsApp_Click(sender As Object, e As EventArgs) Handles BtnWhatsApp.Click
        SafeRun(Sub()
                    Using composer As New FrmCrmCompose(service, "Party", crmPartyId)
                        composer.ShowDialog(Me)
                    End Using
                    ' The refreshes run whatever the composer returned; each refetches only if its
                    ' tab was opened.
                    RefreshMessagesIfLoaded()
                    RefreshTimelineIfLoaded()
                    StatusLabel.Text = "حُدّث سجل رسائل واتساب لهذا العميل."
                End Sub)
    End Sub

    Private Sub BtnQuotation_Click(sender As Object, e As EventArgs) Handles BtnQuotation.Click
        SafeRun(Sub()
                    Dim deal = FocusedRow(DealsView)
                    SilaCrmDesktop.NewQuotation(Me, service, CLng(deal("ID")))
                    StatusLabel.Text = "فُتح عرض سعر للفرصة المحددة؛ يُربط المستند بالفرصة عند حفظه."
                End Sub)
    End Sub

    Private Sub BtnAssign_Click(sender As Object, e As EventArgs) Handles BtnAssign.Click
        SafeRun(Sub()
                    ' Nothing happens without a positive CRM party id.
                    If crmPartyId <= 0 Then Exit Sub
                    Using assign As New FrmCrmAssign(service, New Long() {crmPartyId}, 0, 0, "")
                        VelratoFormPlacement.CenterOnOwner(assign, Me, False)
                        ' Exit Sub inside the Using still disposes the dialog and leaves the
                        ' lambda, so a cancelled assignment skips the reload.
                        If assign.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                    End Using
                    ReloadCore()
                    StatusLabel.Text = "كُلِّف المندوب بمتابعة على هذا العميل؛ سيصله تنبيه «تكليف جديد»."
                End Sub)
    End Sub

    Private Sub BtnPartyCard_Click(sender As Object, e As EventArgs) Handles BtnPartyCard.Click
        SafeRun(Sub()
                    ' The party card is shown modelessly and owned by this form; it is not
                    ' disposed here.
                    Dim card As New FrmParty()
                    card.OpenForParty(cardPartyId)
                    card.Show(Me)
                    StatusLabel.Text = "فُتحت البطاقة الموحدة للعميل والمورد."
                End Sub)
    End Sub

    ''' <summary>تسجيل موقع العميل الدائم؛ يُقاس عليه إثبات الزيارة في خط السير.</summary>
    Private Sub BtnLocation_Click(sender As Object, e As EventArgs) Handles BtnLocation.Click
        SafeRun(Sub()
                    ' locationReady is set by ApplyFile only when the header table has a
                    ' HasLocation column, so the button does nothing on data without it.
                    If crmPartyId <= 0 OrElse Not locationReady Then Exit Sub
                    Using location As New FrmCrmPartyLocation(service, crmPartyId, ValueName.Text)
                        VelratoFormPlacement.CenterOnOwner(location, Me, False)
                        If location.ShowDialog(Me) = DialogResult.OK Then
                            ReloadCore()
                            StatusLabel.Text = "حُفظ موقع العميل؛ سيقاس عليه إثبات الزيارة في خط السير."
                        End If
                    End Using
                End Sub)
    End Sub

    Private Sub BtnArchive_Click(sender As Object, e As EventArgs) Handles BtnArchive.Click
        SafeRun(Sub()
                    ' Changing the page raises SelectedPageChanged, and EnsureTabLoaded then binds
                    ' the attachments on the first visit.
                    Tabs.SelectedTabPage = AttachmentsPage
                    StatusLabel.Text = "مرفقات البطاقة في الأرشيف الإلكتروني نفسها التي تظهر في البطاقة الموحدة."
                End Sub)
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        SafeRun(AddressOf RefreshAll)
    End Sub

    ''' <summary>يعيد تحميل الملف ويحدّث ما جُلب منه من تبويبات والرصيد.</summary>
    Private Sub RefreshAll()
        ' The core reload runs first, then only the tabs already fetched are refetched. The
        ' balance request returns immediately, so the status text appears before the balance
        ' arrives.
        ReloadCore()
        RefreshTimelineIfLoaded()
        RefreshMessagesIfLoaded()
        RefreshDocumentsIfLoaded()
        LoadCountersAsync()
        StatusLabel.Text = "حُدّث ملف العميل."
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub
#End Region

#Region "Balance & open demands"

    ''' <summary>يجلب الرصيد في الخلفية دون تجميد الشاشة.</summary>
    Private Sub LoadCountersAsync()
        ' Ids are copied to locals before Task.Run so the worker uses the values current at the
        ' call, not fields that may change later.
        Dim partyId = cardPartyId
        Dim statePartyId = crmPartyId
        Task.Run(Sub()
                     Dim bal = GetPartyBalance(partyId)
                     ' The balance tile is a control, so it is updated on the UI thread through
                     ' OnUi.
                     OnUi(Sub() ShowBalance(bal))
                 End Sub)
    End Sub

    ''' <summary>يملأ بطاقة الرصيد، ويخفيها إن لم توجد حركات بعد.</summary>
    Private Sub ShowBalance(ByVal balance As DataTable)
        ' A null, column-less or row-less result hides all three balance controls instead of
        ' showing zero.
        If balance Is Nothing OrElse balance.Columns.Count = 0 OrElse balance.Rows.Count = 0 Then
            HideBalance()
            Exit Sub
        End If
        Dim parts As New List(Of String)
        ' One "currency amount" entry per row, three decimals, trimmed when the currency is null.
        ' A row ("USD", 1234.5) gives "USD 1,234.500" under a culture that groups with commas, and
        ' several rows are joined with an Arabic comma.
        For Each row As DataRow In balance.Rows
            parts.Add(((If(IsDBNull(row("CurrName")), "", Convert.ToString(row("CurrName"))) & " " &
                        If(IsDBNull(row("Balance")), 0D, Convert.ToDecimal(row("Balance"))).ToString("n3"))).Trim())
        Next
        LblBalance.Visible = True : ValueBalance.Visible = True : BalanceTile.Visible = True
        ValueBalance.Text = String.Join("، ", parts)
        ' The theme is reapplied because the balance tile may have just become visible.
        ApplyCardTheme()
    End Sub

    Private Sub HideBalance()
        LblBalance.Visible = False : ValueBalance.Visible = False : BalanceTile.Visible = False
    End Sub

    Private Sub OnUi(ByVal action As System.Action)
        ' The form can close while the worker runs. Besides this check, exceptions from a handle
        ' destroyed between the check and BeginInvoke are swallowed, and BeginInvoke does not
        ' block the worker.
        If IsDisposed OrElse Not IsHandleCreated Then Exit Sub
        Try
            BeginInvoke(action)
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        End Try
    End Sub

#End Region

#Region "Indicator tiles & theme"

    ''' <summary>تحدث أرقام الصف السريعة من الملف نفسه دون استعلام إضافي.</summary>
    Private Sub UpdateSummaryTiles()
        ' Deals count as open when Status is Open or Deferred; other statuses are excluded.
        Dim deals = fileData.Tables("Deals").AsEnumerable().
            Where(Function(r) {"Open", "Deferred"}.Contains(Convert.ToString(r("Status")))).ToList()
        KpiDealsValue.Text = deals.Count.ToString("n0")
        ' قيمة الفرص المتوقعة تظهر في عنوان البطاقة إن وُجد عمودها
        If fileData.Tables("Deals").Columns.Contains("ExpectedValue") Then
            ' Null expected values are skipped. The sum is kept in DealsTile.Tag and cleared when
            ' it is zero. If the column is missing, Tag keeps its earlier value, which then drives
            ' the caption below.
            Dim value = deals.Where(Function(r) Not IsDBNull(r("ExpectedValue"))).Sum(Function(r) Convert.ToDecimal(r("ExpectedValue")))
            DealsTile.Tag = If(value > 0, "فرص بقيمة " & value.ToString("n0"), Nothing)
        End If
        Dim activities = fileData.Tables("Activities").AsEnumerable().Where(Function(r) Convert.ToString(r("Status")) = "Open").ToList()
        ' DueDate is compared with UTC now. With 5 open activities, 2 of them past due, the tile
        ' shows 5 and its caption names 2 overdue.
        Dim overdue = activities.Where(Function(r) Not IsDBNull(r("DueDate")) AndAlso CDate(r("DueDate")) < Date.UtcNow).Count()
        KpiActivitiesValue.Text = activities.Count.ToString("n0")
        KpiActivitiesCaption.Text = If(overdue > 0, "متابعات • " & overdue.ToString() & " متأخرة", "متابعات مفتوحة")
        ' كل حالة غير منتهية ولا مغلقة تُحسب مفتوحة كي لا تخفى المطالبات الجديدة.
        KpiCasesValue.Text = fileData.Tables("Cases").AsEnumerable().
            Count(Function(r) Not {"Solved", "Closed"}.Contains(Convert.ToString(r("Status")))).ToString("n0")
        ' The deals caption is read from the Tag set above, falling back to the plain open-deals
        ' caption.
        KpiDealsCaption.Text = If(DealsTile.Tag Is Nothing, "فرص مفتوحة", CStr(DealsTile.Tag))
        ApplyCardTheme()
    End Sub

    ''' <summary>يرسم الأحرف الأولى من الاسم داخل دائرة بلون مشتق من ألوان السمة.</summary>
    Private Sub PaintAvatar(sender As Object, e As PaintEventArgs)
        ' Nothing is drawn for an empty name or the dash placeholder used when no name is set.
        Dim name = If(ValueName.Text, "").Trim()
        If name = "" OrElse name = "—" Then Exit Sub
        ' أول حرف من أول كلمتين مع تجاهل «ال» التعريف: «شركة النور» تصبح «شن»
        Dim initials = String.Concat(name.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).
            Take(2).Select(Function(w) If(w.StartsWith("ال") AndAlso w.Length > 2, w.Substring(2), w).Substring(0, 1)))
        ' With a non-empty trimmed name, the split always yields at least one word, and a lone
        ' two-letter article such as "ال" is kept as its first letter. A single word like "النور"
        ' gives "ن".
        If initials = "" Then initials = name.Substring(0, 1)
        Dim g = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias
        ' Two pixels are subtracted so the anti-aliased edge of the circle is not clipped, and the
        ' square is centred within the control.
        Dim size = Math.Min(Avatar.Width, Avatar.Height) - 2
        Dim bounds = New Rectangle((Avatar.Width - size) \ 2, (Avatar.Height - size) \ 2, size, size)
        ' The fill mixes the window and primary theme colours with weight 0.85, and the text
        ' colour comes from GetTextColor for that tone so the initials follow the theme.
        Dim tone = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.PrimaryColor, 0.85F)
        Using brush As New SolidBrush(tone)
            g.FillEllipse(brush, bounds)
        End Using
        Using font As New Font("Segoe UI Semibold", 18.0F)
            TextRenderer.DrawText(g, initials, font, bounds, VelratoWorkspaceThemeHelper.GetTextColor(tone),
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.RightToLeft Or
                                  TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding)
        End Using
    End Sub

#End Region

End Class
