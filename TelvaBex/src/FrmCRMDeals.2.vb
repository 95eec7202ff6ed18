' Drives the deals screen: saving and deleting named filter presets, reloading a dashboard
' snapshot for the chosen period and filters, and fanning that snapshot out to the stage board,
' the list grid, the metric labels and the analysis charts. Reload is the single entry point; it
' stores the result in the shared snapshot field, and ShowSnapshot then calls each view binder in
' a fixed order. Board events and the card menu change data through the service and then call
' Reload, so every view is rebuilt from fresh data. The busy and loadingPreferences flags stop
' reloads from re-entering or firing while values are set in code.
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraLayout
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class FrmCrmDeals
    Inherits DevExpress.XtraEditors.XtraForm

#Region "أزرار الفلتر: حفظ/حذف"

    Private Sub SaveFilterButton_Click(sender As Object, e As EventArgs) Handles SaveFilterButton.Click
        SafeRun(Sub()
                    ' The input box starts with the current combo text, so saving under an
                    ' existing name offers overwrite as the default.
                    Dim filterName = XtraInputBox.Show("اسم الفلتر الشخصي", "حفظ الفلتر", SavedFilterCombo.Text)
                    If String.IsNullOrWhiteSpace(filterName) Then Return
                    filterName = filterName.Trim()
                    ' Owner defaults to -1 and source and tag to 0, the same fallbacks Reload
                    ' passes to the service, so a saved preset reproduces the same query.
                    Dim filter = New XElement("Filter",
                        New XAttribute("Search", SearchEdit.Text),
                        New XAttribute("Owner", FilterId(OwnerFilter, -1L)),
                        New XAttribute("Source", FilterId(SourceFilter, 0L)),
                        New XAttribute("Tag", FilterId(TagFilter, 0L)),
                        New XAttribute("NoNext", NoNextCheck.Checked),
                        New XAttribute("ThisMonth", IsThisMonth()),
                        New XAttribute("From", FromDate.DateTime.ToString("yyyy-MM-dd")),
                        New XAttribute("To", ToDate.DateTime.ToString("yyyy-MM-dd")))
                    ' تعارض تزامن إن تغيّر الفلتر من جلسة أخرى لا تستبدل الآخر بصمت.
                    Dim existing = savedFilters.AsEnumerable().FirstOrDefault(Function(r) CStr(r("Name")) = filterName)
                    ' The stored RowVersion is sent only when a filter with this name already
                    ' exists; a new name sends Nothing.
                    service.SavePreference("Filter", filterName, filter.ToString(), If(existing Is Nothing, Nothing, CType(existing("RowVersion"), Byte())))
                    ' Reloading refreshes the combo and picks up the new RowVersion, so a second
                    ' save or a delete sends the current version.
                    LoadSavedFilters()
                    ' بعد التحديث يبقى الفلتر المحفوظ مختاراً (بلا إعادة تطبيق إضافية).
                    loadingPreferences = True
                    ' Finally clears the flag even if the selection throws, so later user
                    ' selections are still applied.
                    Try : SavedFilterCombo.SelectedItem = filterName : Finally : loadingPreferences = False : End Try
                    StatusLabel.Text = $"حُفظ الفلتر «{filterName}»؛ اختره من «الفلاتر المحفوظة» متى شئت."
                End Sub)
    End Sub

    Private Sub DeleteFilterButton_Click(sender As Object, e As EventArgs) Handles DeleteFilterButton.Click
        SafeRun(Sub()
                    ' Without a selection the handler aborts with an exception instead of reaching
                    ' First, which would fail on no match.
                    If savedFilters Is Nothing OrElse SavedFilterCombo.SelectedIndex < 0 Then Throw New ArgumentException("اختر فلترًا محفوظًا أولًا")
                    Dim filterName = CStr(SavedFilterCombo.SelectedItem)
                    Dim row = savedFilters.AsEnumerable().First(Function(r) CStr(r("Name")) = filterName)
                    ' The row's RowVersion goes along with the name, so the delete applies to the
                    ' version this screen loaded.
                    service.DeletePreference(filterName, CType(row("RowVersion"), Byte()))
                    LoadSavedFilters()
                    StatusLabel.Text = $"حُذف الفلتر المحفوظ «{filterName}»."
                End Sub)
    End Sub

#End Region

    Private Sub SearchEdit_KeyDown(sender As Object, e As KeyEventArgs) Handles SearchEdit.KeyDown
        ' Enter runs the search; SuppressKeyPress stops the key from also reaching the editor.
        If e.KeyCode = Keys.[Return] Then
            e.SuppressKeyPress = True
            SafeRun(AddressOf Reload)
        End If

        ' Escape is handled only when there is text to clear, so on an empty box the key passes on
        ' normally.
        If e.KeyCode = Keys.Escape AndAlso SearchEdit.Text <> "" Then
            e.SuppressKeyPress = True
            SearchEdit.Text = ""
            SafeRun(AddressOf Reload)
        End If
    End Sub

    Private Sub SearchEdit_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles SearchEdit.ButtonClick
        SafeRun(AddressOf Reload)
    End Sub

    Private Sub Reload()
        ' Re-entry guard: a reload requested while one is running returns at once and does
        ' nothing.
        If busy Then Return

        busy = True
        UseWaitCursor = True

        Try
            Dim ownerId = FilterId(OwnerFilter, -1L)
            Dim sourceId = FilterId(SourceFilter, 0L)
            Dim tagId = FilterId(TagFilter, 0L)
            ' An empty start date falls back to the first of the current month: on the 17th,
            ' AddDays(1 - 17) moves back 16 days to the 1st.
            Dim fromLocal = If(FromDate.EditValue IsNot Nothing AndAlso Not IsDBNull(FromDate.EditValue), FromDate.DateTime, Today.AddDays(1 - Today.Day))
            Dim toLocal = If(ToDate.EditValue IsNot Nothing AndAlso Not IsDBNull(ToDate.EditValue), ToDate.DateTime, Today)
            Dim fromUtc = fromLocal.Date.ToUniversalTime()
            ' The end bound is midnight after the chosen end day, so the whole end day is included
            ' and the range is end-exclusive.
            Dim toUtc = toLocal.Date.AddDays(1).ToUniversalTime()

            ' The snapshot is a DataSet whose tables (Stages, Deals, Summary, NoNext, Sources,
            ' Owners, Values) feed every view below.
            snapshot = service.Dashboard(fromUtc, toUtc, SearchEdit.Text, ownerId, sourceId, NoNextCheck.Checked, tagId)

            ShowSnapshot(fromUtc, toUtc, Nothing)
        Finally
            ' Finally resets the flag and cursor even when the service throws, otherwise every
            ' later reload would be skipped.
            busy = False
            UseWaitCursor = False
        End Try
    End Sub

    Private Sub ShowSnapshot(fromUtc As Date, toUtc As Date, due As DataTable)
        ' Only the ID is kept, because the old DataRow belongs to the replaced snapshot.
        Dim selected = If(selectedRow Is Nothing, -1L, CLng(selectedRow("ID")))
        ' لوحة المراحل بالسحب والإفلات: كل بطاقة تحمل فرصة، وسحبها يغيّر المرحلة.
        Board.Bind(snapshot.Tables("Stages"), snapshot.Tables("Deals"), collapsed, canAmounts, isManager)
        BindList()
        UpdateMetrics(fromUtc, toUtc, due)
        DrawAnalysis()
        UpdateFiltersCaption()
        VelratoCrmUi.ApplyTheme(Me)
        ' يُعاد تنسيق لوحة المراحل بعد ApplyTheme حتى لا تغلبه ألوانه.
        ApplyBoardTheme()

        ' The previous selection is looked up by ID in the new Deals table; if the deal is gone
        ' the selection becomes Nothing.
        selectedRow = snapshot.Tables("Deals").AsEnumerable().FirstOrDefault(Function(row) CLng(row("ID")) = selected)
        ShowDetails(selectedRow)
        StatusLabel.Text = $"{Summary()}  •  آخر تحديث {Date.Now:HH:mm}"
    End Sub

    Private Function Summary() As String
        Dim deals = snapshot.Tables("Deals")
        ' One deal gets the singular wording; any other count, zero included, uses the numeric
        ' form.
        Dim summaryText = If(deals.Rows.Count = 1, "فرصة واحدة مفتوحة أو مؤجلة", $"{deals.Rows.Count} فرصة مفتوحة أو مؤجلة")
        Dim noNext = deals.AsEnumerable().Count(Function(r) IsDBNull(r("NextDue")))
        ' NextDue is compared with UtcNow because it is stored in UTC, the same assumption
        ' BindList makes when converting it.
        Dim overdue = deals.AsEnumerable().Count(Function(r) Not IsDBNull(r("NextDue")) AndAlso CType(r("NextDue"), Date) < Date.UtcNow)

        If noNext > 0 Then summaryText += $"  •  {noNext} بلا متابعة"
        If overdue > 0 Then summaryText += $"  •  {overdue} متأخرة"

        If canAmounts AndAlso deals.Columns.Contains("ExpectedValue") Then
            ' Amounts are summed per currency name so different currencies never add together:
            ' rows of 100 and 250 in currency A and 40 in B give two parts, 350 A and 40 B.
            For Each currency In deals.AsEnumerable().Where(Function(r) Not IsDBNull(r("ExpectedValue"))).GroupBy(Function(r) Convert.ToString(r("CurrName")))
                summaryText += $"  •  {currency.Sum(Function(r) Convert.ToDecimal(r("ExpectedValue"))):N0} {currency.Key} متوقعة"
            Next
        End If

        Return $"{summaryText}  •  اسحب البطاقة لتغيير المرحلة؛ الربح والخسارة من بطاقة الفرصة"
    End Function

    Private Sub BindList()
        ' A copy is bound so the extra display columns do not alter the Deals table the board is
        ' bound to.
        listTable = snapshot.Tables("Deals").Copy()
        listTable.Columns.Add("StageName", GetType(String))
        listTable.Columns.Add("NextDueLocal", GetType(Date))
        ' These columns are added only when missing, so the grid finds them whether or not the
        ' snapshot supplied them.
        If Not listTable.Columns.Contains("ExpectedValue") Then listTable.Columns.Add("ExpectedValue", GetType(Decimal))
        If Not listTable.Columns.Contains("CurrName") Then listTable.Columns.Add("CurrName", GetType(String))
        If Not listTable.Columns.Contains("TagName") Then listTable.Columns.Add("TagName", GetType(String))

        Dim names = snapshot.Tables("Stages").AsEnumerable().ToDictionary(Function(r) CLng(r("ID")), Function(r) CStr(r("Name")))

        For Each row As DataRow In listTable.Rows
            Dim stage As String = Nothing
            ' A deal whose stage ID is not in Stages shows an empty stage name instead of failing.
            row("StageName") = If(names.TryGetValue(CLng(row("StageId")), stage), stage, "")

            If Not IsDBNull(row("NextDue")) Then
                ' NextDue is marked as UTC before conversion; without SpecifyKind an unspecified
                ' value would not be shifted to local time.
                row("NextDueLocal") = Date.SpecifyKind(CType(row("NextDue"), Date), DateTimeKind.Utc).ToLocalTime()
            End If
        Next

        DealsGrid.DataSource = listTable
    End Sub

    Private Sub UpdateMetrics(fromUtc As Date, toUtc As Date, Optional prefetchedDue As DataTable = Nothing)
        ' Without a Summary row there is nothing to show, and the labels keep their previous
        ' values.
        If snapshot Is Nothing OrElse Not snapshot.Tables.Contains("Summary") OrElse snapshot.Tables("Summary").Rows.Count = 0 Then Return

        Dim summaryRow = snapshot.Tables("Summary").Rows(0)
        Dim won = CInt(summaryRow("WonCount"))
        Dim lost = CInt(summaryRow("LostCount"))

        OpenValueLabel.Text = CStr(summaryRow("OpenCount"))
        DeferredValueLabel.Text = CStr(summaryRow("DeferredCount"))
        NoNextValueLabel.Text = CStr(snapshot.Tables("NoNext").Rows(0)("TotalCount"))

        ' Shown as a percentage with at most one decimal: 3 won and 1 lost gives 75%, 2 won and 1
        ' lost gives 66.7%; with no closed deals a dash is shown.
        WinRateValueLabel.Text = If(won + lost = 0, "—", (100D * won / Math.Max(1, won + lost)).ToString("0.#") & "%")

        ' المتأخرات: إن لم تُجلب مسبقاً يجري جلبها على خيط خلفي.
        If prefetchedDue IsNot Nothing Then
            OverdueValueLabel.Text = prefetchedDue.AsEnumerable().Count(Function(r) CStr(r("Timing")) = "متأخر").ToString()
        Else
            ' The overdue count is fetched off the UI thread so the screen does not wait for it;
            ' the label is filled in later.
            Task.Run(Function() service.Report("Due", fromUtc, toUtc)).ContinueWith(Sub(t)
                                                                                   ' The result is read only when the task did not
                                                                                   ' fault and the form still has a live handle to
                                                                                   ' marshal to.
                                                                                   If Not t.IsFaulted AndAlso Not IsDisposed AndAlso IsHandleCreated Then
                                                                                       Dim overdueText = t.Result.AsEnumerable().Count(Function(r) CStr(r("Timing")) = "متأخر").ToString()
                                                                                       ' BeginInvoke moves the label update to the UI
                                                                                       ' thread; if the handle is destroyed between the
                                                                                       ' check and the call, the exception is swallowed.
                                                                                       Try : BeginInvoke(New Action(Sub() OverdueValueLabel.Text = overdueText)) : Catch ex As InvalidOperationException : End Try
                                                                                   End If
                                                                               End Sub)
        End If
    End Sub

    ''' <summary>
    ''' الرسوم التحليلية: قمع المراحل غير المؤرشفة، وتوزيع المصادر، وتوزيع المسؤولين،
    ''' وأرصدة القيم في شبكة.
    ''' </summary>
    Private Sub DrawAnalysis()
        ' قمع المراحل غير المؤرشفة.
        Dim funnel As New Series("المراحل", ViewType.Funnel)
        ' Archived stages are left out of the funnel.
        For Each stage As DataRow In snapshot.Tables("Stages").AsEnumerable().Where(Function(r) Not CBool(r("Archived")))
            funnel.Points.Add(New SeriesPoint(CStr(stage("Name")), New Double() {Convert.ToDouble(stage("DealCount"))}))
        Next
        funnel.LabelsVisibility = DevExpress.Utils.DefaultBoolean.[True]
        funnel.Label.TextPattern = "{A}: {V}"
        ReplaceSeries(FunnelChart, funnel, False)

        Dim sources As New Series("المصادر", ViewType.Doughnut)
        For Each source As DataRow In snapshot.Tables("Sources").Rows
            Dim sourceName = Convert.ToString(source("Source"))
            If String.IsNullOrWhiteSpace(sourceName) Then sourceName = "بلا مصدر"
            ' Sources with zero deals are skipped and blank names get a label of their own, so the
            ' doughnut has no empty or unnamed slices.
            If Convert.ToDouble(source("DealCount")) > 0 Then sources.Points.Add(New SeriesPoint(sourceName, New Double() {Convert.ToDouble(source("DealCount"))}))
        Next
        sources.LabelsVisibility = DevExpress.Utils.DefaultBoolean.[True]
        sources.Label.TextPattern = "{A}: {V}"
        sources.LegendTextPattern = "{A}"
        ReplaceSeries(SourcesChart, sources, True)

        Dim owners As New Series("الفرص", ViewType.Bar)
        For Each ownerRow As DataRow In snapshot.Tables("Owners").Rows
            owners.Points.Add(New SeriesPoint(Convert.ToString(ownerRow("OwnerName")), New Double() {Convert.ToDouble(ownerRow("DealCount"))}))
        Next
        owners.LabelsVisibility = DevExpress.Utils.DefaultBoolean.[True]
        ReplaceSeries(OwnersChart, owners, False)
        Dim diagram = TryCast(OwnersChart.Diagram, XYDiagram)
        ' Rotating the diagram turns the owner bars horizontal.
        If diagram IsNot Nothing Then diagram.Rotated = True
        ' أرصدة القيم لمن له اطلاع على المبالغ؛ وإلا يظهر تلميح.
        Dim showValues = canAmounts AndAlso snapshot.Tables.Contains("Values")
        ' The values grid and the hint are shown in turn; which one appears depends on the amounts
        ' permission and on the table being present.
        ValuesGrid.Visible = showValues
        ValuesHintLabel.Visible = Not showValues
        If showValues Then ValuesGrid.DataSource = snapshot.Tables("Values")

        ' تنسيق شبكة القيم يُطبق مرة واحدة.
        If Not analysisFormatted Then
            ' The flag is set before formatting, so this block runs only on the first call.
            analysisFormatted = True
            If showValues Then FrmCrmEditor.FormatGrid(ValuesView, Nothing)
        End If
    End Sub

    Private Shared Sub ReplaceSeries(chart As ChartControl, series As Series, legend As Boolean)
        chart.Series.Clear()
        ' An empty series is not added, so a chart with no data shows no series rather than an
        ' empty one.
        If series.Points.Count > 0 Then chart.Series.Add(series)
        chart.Legend.Visibility = If(legend, DevExpress.Utils.DefaultBoolean.[True], DevExpress.Utils.DefaultBoolean.[False])
        chart.Legend.AlignmentHorizontal = LegendAlignmentHorizontal.Right
        ' The theme is reapplied on every replacement because the chart gets a fresh series each
        ' time.
        VelratoWorkspaceThemeHelper.ApplyChart(chart)
    End Sub

#Region "المرشحات والمنظور"

    Private Sub ThisMonthButton_Click(sender As Object, e As EventArgs) Handles ThisMonthButton.Click
        SafeRun(Sub()
                    ' Same first-of-month calculation as Reload's fallback.
                    FromDate.DateTime = Today.AddDays(1 - Today.Day)
                    ToDate.DateTime = Today
                    ' The explicit reload refreshes the board and list views too, since
                    ' PeriodChanged reloads only in the analysis view.
                    Reload()
                End Sub)
    End Sub

    Private Sub PeriodChanged(sender As Object, e As EventArgs) Handles FromDate.EditValueChanged, ToDate.EditValueChanged
        ' Date edits reload only in the analysis view, after a first snapshot exists, and not
        ' while preferences are being applied in code.
        If snapshot Is Nothing OrElse loadingPreferences OrElse Not ViewAnalysis.Checked Then Return
        SafeRun(AddressOf Reload)
    End Sub

    Private Sub ViewChanged(sender As Object, e As EventArgs) Handles ViewBoard.CheckedChanged, ViewList.CheckedChanged, ViewAnalysis.CheckedChanged
        Dim button = CType(sender, DevExpress.XtraEditors.CheckButton)
        ' Toggling views raises the event for both the released and the pressed button; only the
        ' pressed one is handled.
        If Not button.Checked OrElse Tabs Is Nothing OrElse Tabs.TabPages.Count < 3 OrElse Details Is Nothing Then Return

        ' تبديل الصفحة حسب زر العرض؛ التفاصيل تظهر لفرصة مختارة خارج صفحة التحليل.
        Tabs.SelectedTabPage = If(button Is ViewList, ListPage, If(button Is ViewAnalysis, AnalysisPage, BoardPage))
        ' The details panel hides in the analysis view and whenever no deal is selected.
        Details.Visible = selectedRow IsNot Nothing AndAlso Tabs.SelectedTabPage IsNot AnalysisPage
    End Sub

#End Region

#Region "أحداث لوحة المراحل وتفاعل السحب بين البطاقات"

    ' اختيار بطاقة فرصة يعرض تفاصيلها، وتفعيلها يفتح الفرصة.
    Private Sub Board_CardSelected(row As DataRow) Handles Board.CardSelected
        selectedRow = row
        ShowDetails(row)
    End Sub

    Private Sub Board_CardActivated(row As DataRow) Handles Board.CardActivated
        ' Activating a card opens the deal editor for its ID.
        SafeRun(Sub() EditRecord("Deal", CLng(row("ID"))))
    End Sub

    ' إفلات البطاقة على مرحلة أخرى ينقل الفرصة إليها ثم يُعاد تحميل اللوحة.
    Private Sub Board_CardDropped(dealId As Long, version As Byte(), stageId As Long) Handles Board.CardDropped
        SafeRun(Sub()
                    ' The card's row version goes with the move, tying it to the data the board
                    ' showed.
                    service.MoveOpportunity(dealId, version, stageId)
                    Reload()
                End Sub)
    End Sub

    ' إضافة فرصة من عمود المرحلة ثم فتح نافذتها.
    Private Sub Board_AddRequested(stageId As Long) Handles Board.AddRequested
        SafeRun(Sub()
                    ' The new deal starts in the column's stage.
                    NewRecord("Deal", stageId)
                End Sub)
    End Sub

    ' طيّ العمود أو فرده: تفضيل شخصي يُحفظ على الخادم.
    Private Sub Board_ColumnToggleRequested(stageId As Long) Handles Board.ColumnToggleRequested
        SafeRun(Sub()
                    ' This toggles the stage; ToggleColumn saves the whole set under the Board
                    ' "Columns" preference.
                    ToggleColumn(stageId)
                    ' Reload rebuilds the board so the new collapsed state takes effect.
                    Reload()
                End Sub)
    End Sub

    ' نقل مرحلة على اللوحة.
    Private Sub Board_StageMoved(stageId As Long, targetStageId As Long) Handles Board.StageMoved
        SafeRun(Sub()
                    ' After the stage order changes, a reload redraws the columns.
                    DropStage(stageId, targetStageId)
                    Reload()
                End Sub)
    End Sub

#End Region

#Region "قائمة بطاقة الفرصة"

    ' قائمة البطاقة: إجراءات الفرصة السريعة، ونقل الفرصة المفتوحة إلى مرحلة أخرى.
    Private Sub Board_CardMenuRequested(row As DataRow, screenPoint As Point) Handles Board.CardMenuRequested
        ' Right-clicking a card also selects it, so the menu actions work on this deal.
        selectedRow = row
        ShowDetails(row)

        ' The menu builds its own font, which is disposed when the menu closes.
        Dim cardMenu As New ContextMenuStrip() With {.RightToLeft = System.Windows.Forms.RightToLeft.Yes, .Font = New Font("Segoe UI", 10)}
        cardMenu.Items.Add("فتح الفرصة", Nothing, AddressOf BtnOpen_Click)
        cardMenu.Items.Add("متابعة جديدة", Nothing, AddressOf BtnFollowup_Click)
        cardMenu.Items.Add("ملف العميل", Nothing, Sub() OpenCustomerFile())
        cardMenu.Items.Add("عرض سعر", Nothing, Sub() RunNewQuotation())

        ' Only open deals offer moving; the list holds non-archived stages other than the deal's
        ' current one.
        If CStr(row("Status")) = "Open" Then
            Dim moveItem As New ToolStripMenuItem("نقل إلى مرحلة")
            For Each stage As DataRow In snapshot.Tables("Stages").AsEnumerable().Where(Function(r) Not CBool(r("Archived")) AndAlso CLng(r("ID")) <> CLng(row("StageId")))
                ' Each menu item keeps its own copy of the target stage ID for its click handler.
                Dim stageId = CLng(stage("ID"))
                moveItem.DropDownItems.Add(CStr(stage("Name")), Nothing, Sub() SafeRun(Sub()
                                                                                           service.MoveOpportunity(CLng(row("ID")), CType(row("RowVersion"), Byte()), stageId)
                                                                                           Reload()
                                                                                       End Sub))
            Next

            cardMenu.Items.Add(New ToolStripSeparator())
            cardMenu.Items.Add(moveItem)
        End If

        Dim menuFont = cardMenu.Font
        ' Disposal is posted to run after the Closed event finishes, not while the menu is still
        ' raising it.
        AddHandler cardMenu.Closed, Sub() BeginInvoke(New Action(Sub()
                                                                     selectedRow = Nothing
                                                                     cardMenu.Dispose()
                                                                     menuFont.Dispose()
                                                                 End Sub))
        ' The menu opens at the screen point the board reported for the click.
        cardMenu.Show(screenPoint)
    End Sub

#End Region

End Class
