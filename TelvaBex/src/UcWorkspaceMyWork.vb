' Drives a workspace panel that shows four areas. The first is a grid of unfinished documents to
' resume. The second is a quick-new list of sheets or commands. The third is an order-queue
' summary, and the fourth is a row of up to four KPI cells; a notice strip and a loading bar sit
' on top. The host pushes data in through the Bind*, SetLoading and ShowNotice methods, and the
' control reports user intent back only by raising events. ApplyWorkspaceTheme caches the theme
' colours that the cell-style and empty-text painters read later. ShowCommandsOnly is a one-way
' switch; once set, later KPI and order-queue binds hide their panels and the quick list fills the
' body.
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

Public Class UcWorkspaceMyWork

    Public Sub New()
        InitializeComponent()

        ' The handler is attached to a shared, process-wide look-and-feel event, so it is detached
        ' in the Disposed handler; without that, the static event would keep this control
        ' reachable and call into a disposed instance.
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf Me.WorkspaceThemeChanged
        Me.ApplyWorkspaceTheme()
    End Sub

    '===================== أحداث الشاشة =====================

    ''' <summary>طلب فتح مستند مستمر — (DocumentType، DocumentID، SheetID).</summary>
    Public Event DocumentOpenRequested(ByVal documentType As Integer, ByVal documentId As Long, ByVal sheetId As Long)

    ''' <summary>طلب بدء/فتح شاشة إدخال سريعة عبر زر "جديد سريع" (خاصة المستندات).</summary>
    Public Event QuickNewRequested(ByVal sheetId As Long, ByVal documentType As Integer)

    ''' <summary>طلب الانتقال إلى قائمة الأوامر (يربطها المستضيف بالشاشة المناسبة).</summary>
    Public Event OrdersViewRequested()

    ''' <summary>طلب تحديث المحتوى من المصدر.</summary>
    Public Event ReloadRequested()

    ''' <summary>
    ''' ينجم عن نقر صف في قائمة "جديد سريع" يحمل مفتاح أمر (CommandKey): يتولى المستضيف توجيهه عبر مسار الأوامر العام.
    ''' </summary>
    Public Event CommandRequested(ByVal commandKey As String)

    '===================== حالة الشاشة =====================

    Private Const ContinueEmptyText As String = "لا توجد مستندات بانتظارك"
    Private Const QuickEmptyText As String = "لا توجد دفاتر متاحة لك"
    Private Const CommandsEmptyText As String = "لا توجد أوامر متاحة لك"
    Private Const DefaultCommandsTitle As String = "أوامر هذا التطبيق"
    Private Const DefaultAccountCaption As String = "الحساب"
    ''' <summary>
    ''' A StatusKind of 0 paints the status cell in the pending colour, and every other non-null
    ''' value uses the approved colour.
    ''' </summary>
    Private Const PendingStatusKind As Integer = 0
    ''' <summary>
    ''' The value must equal the four caption/value label pairs and the four tblKpi column styles
    ''' that BindKpis indexes by position.
    ''' </summary>
    Private Const MaximumKpiCells As Integer = 4
    ''' <summary>
    ''' Limits how many rows the quick list grows to fit before it scrolls; it is not used in
    ''' commands-only mode.
    ''' </summary>
    Private Const MaximumQuickRows As Integer = 8
    Private Const MaximumOrderQueueRows As Integer = 6

    ''' <summary>
    ''' This is set only by ShowCommandsOnly and never cleared. BindKpis, BindOrderQueues,
    ''' BindQuickNew and the quick empty text all branch on it.
    ''' </summary>
    Private _commandsOnly As Boolean
    ''' <summary>
    ''' Remembers which caption editor and icon column layout is applied, so BindQuickNew swaps them
    ''' only when the wanted state changes.
    ''' </summary>
    Private _quickIconsShown As Boolean
    ''' <summary>
    ''' The three colours are filled by ApplyWorkspaceTheme and read during painting by
    ''' gvContinue_RowCellStyle and DrawEmptyText, so they must be set before the first paint.
    ''' </summary>
    Private _emptyTextColor As Color
    Private _pendingTextColor As Color
    Private _approvedTextColor As Color

    '===================== الثيم =====================

    Private Sub WorkspaceThemeChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.ApplyWorkspaceTheme()
    End Sub

    ''' <summary>
    ''' Reapplies the theme once the control loads, so the colours follow whatever skin is active at
    ''' that point as well as at construction.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Me.ApplyWorkspaceTheme()
    End Sub

    Public Sub ApplyWorkspaceTheme()
        If Me.IsDisposed Or Me.Disposing Then
            Exit Sub
        End If

        Dim hostColor As Color = VelratoWorkspaceThemeHelper.ControlColor
        Dim panelColor As Color = VelratoWorkspaceThemeHelper.WindowColor
        Dim textColor As Color = VelratoWorkspaceThemeHelper.GetTextColor(panelColor)
        Dim mutedTextColor As Color = VelratoWorkspaceThemeHelper.GetMutedTextColor(panelColor)

        Me.Appearance.BackColor = hostColor
        Me.Appearance.Options.UseBackColor = True
        Me.pnlLoadingHost.BackColor = hostColor
        Me.tblBody.BackColor = hostColor

        VelratoWorkspaceThemeHelper.ApplyPanel(Me.pnlKpi, False, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(Me.pnlNotice, False, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(Me.pnlKpiCard, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(Me.pnlContinue, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(Me.pnlSide, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(Me.pnlContinueHeader, True, False)
        VelratoWorkspaceThemeHelper.ApplyPanel(Me.pnlOrderQueues, True, False)

        Me.tblKpi.BackColor = panelColor

        For Each captionLabel As LabelControl In Me.KpiCaptionLabels()
            captionLabel.Appearance.ForeColor = mutedTextColor
        Next

        For Each valueLabel As LabelControl In Me.KpiValueLabels()
            valueLabel.Appearance.ForeColor = textColor
        Next

        Me.lblQuickTitle.Appearance.BackColor = panelColor
        Me.lblQuickTitle.Appearance.Options.UseBackColor = True

        ' The notice background is the panel colour tinted toward the warning colour: 22% in a
        ' dark theme and 10% in a light one, keeping the strip visible on dark panels.
        Dim noticeBack As Color = VelratoWorkspaceThemeHelper.Blend(panelColor, VelratoWorkspaceThemeHelper.WarningColor, If(VelratoWorkspaceThemeHelper.IsDarkTheme, 0.22!, 0.1!))
        Me.pnlNoticeCard.Appearance.BackColor = noticeBack
        Me.pnlNoticeCard.Appearance.Options.UseBackColor = True
        ' The foreground is computed against the blended background rather than the plain panel
        ' colour, so the text contrast matches what is actually drawn.
        Me.lblNotice.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(noticeBack, VelratoWorkspaceThemeHelper.WarningColor)

        Me.lblContinueTitle.Appearance.ForeColor = textColor
        Me.lblQuickTitle.Appearance.ForeColor = textColor
        Me.lblOrderQueuesTitle.Appearance.ForeColor = textColor

        VelratoWorkspaceThemeHelper.ApplyGrid(Me.gvContinue)
        VelratoWorkspaceThemeHelper.ApplyGrid(Me.gvQuick)
        VelratoWorkspaceThemeHelper.ApplyGrid(Me.gvOrderQueues)

        ' The cached colours only affect the next paint, which is why the whole control and its
        ' children are invalidated at the end.
        Me._emptyTextColor = mutedTextColor
        Me._pendingTextColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(panelColor, VelratoWorkspaceThemeHelper.WarningColor)
        Me._approvedTextColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(panelColor, VelratoWorkspaceThemeHelper.SuccessColor)

        Me.Invalidate(True)
    End Sub

    '===================== ربط وإظهار =====================

    ''' <summary>
    ''' ربط قائمة المستندات المستمرة ([DocumentType, DocumentID, SheetID, DocumentNo, DocumentDate, AccountName, SheetName,
    ''' Amount, StatusKind, LastSaved]). يُعاد التركيز بعد الربط على المستند المحدد سابقاً بمفتاحه لا بكائن السطر، ويُظهر عمود
    ''' المبلغ فقط إذا احتوى الجدول عليه.
    ''' </summary>
    Public Sub BindDocuments(ByVal table As DataTable)
        If Me.IsDisposed Or Me.Disposing Then
            Exit Sub
        End If

        Dim sheetId As Long
        Dim documentId As Long
        ' The focused key is read before the data source is replaced, because the old row objects
        ' belong to the previous table and cannot be matched afterwards.
        Dim restoreFocus As Boolean = TryReadDocumentKey(Me.gvContinue.GetFocusedDataRow(), sheetId, documentId)
        ' The amount column is offered only when the incoming table has that field; a null table
        ' counts as having no amount.
        Dim showAmount As Boolean = table IsNot Nothing AndAlso table.Columns.Contains(Me.colContinueAmount.FieldName)

        Me.gcContinue.BeginUpdate()
        Try
            ' A null table becomes an empty DataTable, so the empty-state painter, which requires
            ' a DataTable with zero rows, still shows its message.
            Me.gcContinue.DataSource = If(table, New DataTable())
            Me.colContinueAmount.OptionsColumn.ShowInCustomizationForm = showAmount
            Me.colContinueAmount.OptionsColumn.AllowShowHide = showAmount

            If showAmount Then
                If Not Me.colContinueAmount.Visible Then
                    ' Places the amount column right after the account column. If the account
                    ' column is hidden its index is -1, so Math.Max gives 0 and the amount column
                    ' lands at index 1.
                    Me.colContinueAmount.VisibleIndex = Math.Max(0, Me.colContinueAccount.VisibleIndex) + 1
                End If
            Else
                Me.colContinueAmount.Visible = False
            End If
        Finally
            Me.gcContinue.EndUpdate()
        End Try

        ' Focus is restored only if the previously focused row had both a positive sheet ID and a
        ' positive document ID.
        If restoreFocus Then
            Me.RestoreDocumentFocus(sheetId, documentId)
        End If
    End Sub

    ''' <summary>يضبط عنوان عمود الحساب ليطابق النوع المعروض (عميل، مورد، بنك، ...). والعنوان الفارغ يعيد العنوان
    ''' الافتراضي.</summary>
    Public Sub SetAccountCaption(ByVal caption As String)
        If Me.IsDisposed Or Me.Disposing Then
            Exit Sub
        End If

        Dim resolved As String = If(caption, String.Empty).Trim()
        Me.colContinueAccount.Caption = If(resolved.Length = 0, DefaultAccountCaption, resolved)
    End Sub

    Private Sub RestoreDocumentFocus(ByVal sheetId As Long, ByVal documentId As Long)
        Dim rowHandle As Integer

        ' The scan is linear over the data rows and stops at the first row whose sheet and
        ' document IDs both match; if nothing matches, the grid keeps its default focus.
        For rowHandle = 0 To Me.gvContinue.DataRowCount - 1
            Dim rowSheetId As Long
            Dim rowDocumentId As Long

            If TryReadDocumentKey(Me.gvContinue.GetDataRow(rowHandle), rowSheetId, rowDocumentId) _
               AndAlso rowSheetId = sheetId AndAlso rowDocumentId = documentId Then

                Me.gvContinue.FocusedRowHandle = rowHandle
                Me.gvContinue.MakeRowVisible(rowHandle)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>يقرأ مفتاح المستند من صف شبكة المستندات. يعيد صحيحاً فقط إذا كان المفتاح مكتمل البيانات.</summary>
    Private Shared Function TryReadDocumentKey(ByVal row As DataRow, ByRef sheetId As Long, ByRef documentId As Long) As Boolean
        sheetId = ReadLong(row, "SheetID")
        documentId = ReadLong(row, "DocumentID")
        ' ReadLong returns 0 for a null row, a missing column or DBNull, so a key counts as
        ' present only when both values are positive.
        Return sheetId > 0 AndAlso documentId > 0
    End Function

    '===================== توجيه الأحداث للتطبيق =====================

    Private Sub RequestFocusedDocument()
        Dim row As DataRow = Me.gvContinue.GetFocusedDataRow()
        Dim sheetId As Long
        Dim documentId As Long

        If Not TryReadDocumentKey(row, sheetId, documentId) Then
            Exit Sub
        End If

        ' The document type must also be positive, otherwise no open request is raised even when
        ' the key is valid.
        Dim documentType As Integer = CInt(ReadLong(row, "DocumentType"))
        If documentType <= 0 Then
            Exit Sub
        End If
        RaiseEvent DocumentOpenRequested(documentType, documentId, sheetId)
    End Sub

    Private Sub gvContinue_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles gvContinue.DoubleClick
        ' For a mouse double-click, the hit test ignores clicks on headers or empty space. When
        ' the args are not mouse args, the focused row is used directly.
        Dim mouseArgs As MouseEventArgs = TryCast(e, MouseEventArgs)
        If mouseArgs IsNot Nothing Then
            Dim hit As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = Me.gvContinue.CalcHitInfo(mouseArgs.Location)
            If hit Is Nothing OrElse Not hit.InRow Then
                Exit Sub
            End If
        End If

        Me.RequestFocusedDocument()
    End Sub

    Private Sub gvContinue_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gvContinue.KeyDown
        ' A non-negative handle excludes special rows. Handled and SuppressKeyPress stop the
        ' grid's own Enter handling, so the key only opens the document.
        If e.KeyCode = Keys.Enter AndAlso e.Modifiers = Keys.None AndAlso Me.gvContinue.FocusedRowHandle >= 0 Then
            e.Handled = True
            e.SuppressKeyPress = True
            Me.RequestFocusedDocument()
        End If
    End Sub

    '===================== شبكة "أكمل من حيث توقفت" =====================

    Private Sub gvContinue_RowCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) Handles gvContinue.RowCellStyle
        ' Only the status column of real data rows is restyled; other cells keep the theme's grid
        ' appearance.
        If e.Column Is Me.colContinueStatus AndAlso e.RowHandle >= 0 Then
            Dim row As DataRow = Me.gvContinue.GetDataRow(e.RowHandle)
            If row IsNot Nothing AndAlso row.Table.Columns.Contains("StatusKind") AndAlso Not IsDBNull(row("StatusKind")) Then
                ' For example, StatusKind 0 gives the pending colour in bold, while 1 or 2 gives
                ' the approved colour in bold; a DBNull status leaves the default style.
                Dim pending As Boolean = Convert.ToInt32(row("StatusKind"), CultureInfo.InvariantCulture) = PendingStatusKind
                e.Appearance.ForeColor = If(pending, Me._pendingTextColor, Me._approvedTextColor)
                e.Appearance.FontStyleDelta = FontStyle.Bold
            End If
        End If
    End Sub

    Private Sub gvContinue_CustomDrawEmptyForeground(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs) Handles gvContinue.CustomDrawEmptyForeground
        Dim table As DataTable = TryCast(Me.gcContinue.DataSource, DataTable)
        ' The custom text is drawn only for a bound DataTable with no rows; any other data source
        ' falls back to the grid's normal empty drawing.
        If table IsNot Nothing AndAlso table.Rows.Count <= 0 Then
            Me.DrawEmptyText(Me.gcContinue, e, ContinueEmptyText)
        End If
    End Sub

    '===================== شبكة "جديد سريع" =====================

    Public Sub BindQuickNew(ByVal table As DataTable)
        If Me.IsDisposed Or Me.Disposing Then
            Exit Sub
        End If

        Dim rowCount As Integer = If(table Is Nothing, 0, table.Rows.Count)
        ' Icons are used only in commands-only mode and only when the table carries an Icon
        ' column.
        Dim showIcons As Boolean = Me._commandsOnly AndAlso table IsNot Nothing AndAlso table.Columns.Contains("Icon")

        Me.gcQuick.BeginUpdate()
        Try
            If showIcons <> Me._quickIconsShown Then
                Me._quickIconsShown = showIcons
                ' The CType gives both branches of If a common RepositoryItem type so the ternary
                ' compiles.
                Me.colQuickCaption.ColumnEdit = If(showIcons, CType(Me.repoCommandCaption, RepositoryItem), Me.repoQuickCaption)
                Me.colQuickIcon.Visible = showIcons

                If showIcons Then
                    ' In icon mode the icon is forced into the first position and the caption into
                    ' the second; leaving icon mode only hides the icon column.
                    Me.colQuickIcon.VisibleIndex = 0
                    Me.colQuickCaption.VisibleIndex = 1
                End If
            End If

            Me.gcQuick.DataSource = If(table, New DataTable())
        Finally
            Me.gcQuick.EndUpdate()
        End Try

        ' The row count is taken from the incoming table before binding, so a null table sizes the
        ' list as empty.
        Me.UpdateQuickListHeight(rowCount)
    End Sub

    Private Sub UpdateQuickListHeight(ByVal rowCount As Integer)
        ' In commands-only mode the grid is docked to fill, so its height is not managed here.
        If Me._commandsOnly Then
            Exit Sub
        End If

        ' The height scales from 96 DPI. For example, at 144 DPI with a RowHeight of 20 and 12
        ' rows: scale 1.5, capped to 8 rows, ceil(22 × 1.5 × 8) = 264, plus 4 gives 268. Zero rows
        ' still reserves 2 rows for the empty text.
        Dim scaleFactor As Double = If(DeviceDpiOf(Me) > 0, DeviceDpiOf(Me), 96) / 96.0
        Dim visibleRows As Integer = If(rowCount <= 0, 2, Math.Min(rowCount, MaximumQuickRows))
        Me.gcQuick.Height = CInt(Math.Ceiling((Me.gvQuick.RowHeight + 2) * scaleFactor * visibleRows)) + 4
    End Sub

    ''' <summary>يجعل الشاشة لوحة أوامر فقط: إخفاء المؤشرات وقائمة المستندات وقائمة الأوامر، وتوسيع "جديد سريع" ليأخذ كامل العرض.</summary>
    Public Sub ShowCommandsOnly(Optional ByVal title As String = Nothing)
        If Me.IsDisposed Or Me.Disposing Then
            Exit Sub
        End If

        Dim resolved As String = If(title, String.Empty).Trim()
        ' The title is updated on every call, including repeat calls when the control is already
        ' in commands-only mode.
        Me.lblQuickTitle.Text = If(resolved.Length = 0, DefaultCommandsTitle, resolved)

        ' The layout change runs only once; later calls only retitle.
        If Me._commandsOnly Then
            Exit Sub
        End If
        Me._commandsOnly = True

        Me.SuspendLayout()
        Me.tblBody.SuspendLayout()
        Me.pnlSide.SuspendLayout()
        Try
            Me.pnlKpi.Visible = False
            Me.pnlOrderQueues.Visible = False
            Me.pnlContinue.Visible = False
            ' Column 0 collapses to zero absolute width, and column 1 takes the full 100%, so the
            ' side panel holding the quick list spans the body.
            Me.tblBody.ColumnStyles(0).SizeType = SizeType.Absolute
            Me.tblBody.ColumnStyles(0).Width = 0
            Me.tblBody.ColumnStyles(1).SizeType = SizeType.Percent
            Me.tblBody.ColumnStyles(1).Width = 100
            Me.gcQuick.Dock = DockStyle.Fill
            ' The find panel stays open so the user can filter what may be a long command list.
            Me.gvQuick.OptionsFind.AlwaysVisible = True
        Finally
            ' Layout resumes in reverse order of suspension, inner panel first, so each parent
            ' lays out its already-updated children.
            Me.pnlSide.ResumeLayout(True)
            Me.tblBody.ResumeLayout(True)
            Me.ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>هل الشاشة في وضع الأوامر فقط.</summary>
    Public ReadOnly Property IsCommandsOnly As Boolean
        Get
            Return Me._commandsOnly
        End Get
    End Property

    Private Sub RequestQuickNew(ByVal rowHandle As Integer)
        If rowHandle < 0 Then
            Exit Sub
        End If

        Dim row As DataRow = Me.gvQuick.GetDataRow(rowHandle)
        Dim commandKey As String = ReadText(row, "CommandKey")

        ' A non-empty CommandKey takes precedence; the row is routed as a command and its SheetID
        ' and DocumentType are ignored.
        If commandKey.Length > 0 Then
            RaiseEvent CommandRequested(commandKey)
            Exit Sub
        End If

        Dim sheetId As Long = ReadLong(row, "SheetID")
        Dim documentType As Integer = CInt(ReadLong(row, "DocumentType"))
        ' Both the sheet ID and the document type must be positive, so a row missing either does
        ' nothing.
        If sheetId <= 0 OrElse documentType <= 0 Then
            Exit Sub
        End If

        RaiseEvent QuickNewRequested(sheetId, documentType)
    End Sub

    Private Sub gvQuick_RowClick(ByVal sender As Object, ByVal e As RowClickEventArgs) Handles gvQuick.RowClick
        ' Only the first click of a left click fires, so a double-click raises the request once
        ' rather than twice.
        If e.Button = MouseButtons.Left AndAlso e.Clicks = 1 Then
            RequestQuickNew(e.RowHandle)
        End If
    End Sub

    Private Sub gvQuick_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gvQuick.KeyDown
        If e.KeyCode = Keys.Enter AndAlso e.Modifiers = Keys.None Then
            e.Handled = True
            e.SuppressKeyPress = True
            ' RequestQuickNew ignores a negative focused handle, so Enter on an empty list is
            ' consumed but raises nothing.
            RequestQuickNew(Me.gvQuick.FocusedRowHandle)
        End If
    End Sub

    ''' <summary>
    ''' يرسم النص الشاغر في قائمة "جديد سريع" وسط الشبكة بخط أوضح، ويختار نص الأوامر في وضع الأوامر فقط.
    ''' </summary>
    Private Sub gvQuick_CustomDrawEmptyForeground(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs) Handles gvQuick.CustomDrawEmptyForeground
        Dim table As DataTable = TryCast(Me.gcQuick.DataSource, DataTable)
        If table IsNot Nothing AndAlso table.Rows.Count <= 0 Then
            Me.DrawEmptyText(Me.gcQuick, e, If(Me._commandsOnly, CommandsEmptyText, QuickEmptyText))
        End If
    End Sub

    '===================== شبكة "طوابير الأوامر" =====================

    ''' <summary>ربط قائمة الأوامر. عند خلوها أو في وضع الأوامر فقط تُخفى اللوحة كاملة، وإلا يُضبط ارتفاعها بحد أقصى
    ''' لعدد الصفوف الظاهرة.</summary>
    Public Sub BindOrderQueues(ByVal table As DataTable)
        If Me.IsDisposed Or Me.Disposing Then
            Exit Sub
        End If

        Dim rowCount As Integer = If(table Is Nothing, 0, table.Rows.Count)

        ' An empty table or commands-only mode hides the panel and drops the old data source, so
        ' stale rows are not kept.
        If rowCount = 0 OrElse Me._commandsOnly Then
            Me.pnlOrderQueues.Visible = False
            Me.gcOrderQueues.DataSource = Nothing
            Exit Sub
        End If

        Me.gcOrderQueues.BeginUpdate()
        Try
            Me.gcOrderQueues.DataSource = table
        Finally
            Me.gcOrderQueues.EndUpdate()
        End Try

        ' Scaled the same way as the quick list. For example, at 96 DPI with a RowHeight of 20 and
        ' 10 rows: capped to 6, 22 × 6 = 132, plus the title height plus 6.
        Dim scaleFactor As Double = If(DeviceDpiOf(Me) > 0, DeviceDpiOf(Me), 96) / 96.0
        Dim visibleRows As Integer = Math.Min(rowCount, MaximumOrderQueueRows)
        Me.pnlOrderQueues.Height = Me.lblOrderQueuesTitle.Height + CInt(Math.Ceiling((Me.gvOrderQueues.RowHeight + 2) * scaleFactor * visibleRows)) + 6
        Me.pnlOrderQueues.Visible = True
    End Sub

    Private Sub gvOrderQueues_RowClick(ByVal sender As Object, ByVal e As RowClickEventArgs) Handles gvOrderQueues.RowClick
        ' Any data row raises the same event with no row data; the host decides where the orders
        ' view opens.
        If e.Button = MouseButtons.Left AndAlso e.Clicks = 1 AndAlso e.RowHandle >= 0 Then
            RaiseEvent OrdersViewRequested()
        End If
    End Sub

    Private Sub gvOrderQueues_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gvOrderQueues.KeyDown
        If e.KeyCode = Keys.Enter AndAlso e.Modifiers = Keys.None AndAlso Me.gvOrderQueues.FocusedRowHandle >= 0 Then
            e.Handled = True
            e.SuppressKeyPress = True
            RaiseEvent OrdersViewRequested()
        End If
    End Sub

    '===================== المؤشرات (KPIs) =====================

    ''' <summary>
    ''' ربط المؤشرات: يعرض حتى أربعة مقاييس ظاهرة بتسمياتها وقيمها (بتنسيق الثقافة الحالية)، وتُعرض القيمة الجاهزة
    ''' <see cref="VelratoWorkspaceMetric.DisplayValue"/> مباشرة إن وُجدت.
    ''' </summary>
    Public Sub BindKpis(ByVal metrics As IEnumerable(Of VelratoWorkspaceMetric), Optional ByVal scopeHint As String = Nothing)
        If Me.IsDisposed Or Me.Disposing Then
            Exit Sub
        End If

        Dim visible As New List(Of VelratoWorkspaceMetric)()
        If metrics IsNot Nothing Then
            For Each metric As VelratoWorkspaceMetric In metrics
                ' Null, hidden and blank-caption metrics are skipped; the rest keep their input
                ' order, and reading stops after the fourth.
                If metric IsNot Nothing AndAlso metric.IsVisible AndAlso Not String.IsNullOrWhiteSpace(metric.Caption) Then
                    visible.Add(metric)

                    If visible.Count = MaximumKpiCells Then
                        Exit For
                    End If
                End If
            Next
        End If

        ' If nothing qualifies, or the control is in commands-only mode, the whole KPI strip is
        ' hidden instead of showing empty cells.
        If visible.Count = 0 OrElse Me._commandsOnly Then
            Me.HideKpis()
            Exit Sub
        End If

        Dim captionLabels() As LabelControl = Me.KpiCaptionLabels()
        Dim valueLabels() As LabelControl = Me.KpiValueLabels()
        ' One trimmed scope hint serves as the tooltip for every shown caption and value.
        Dim tooltip As String = If(scopeHint, String.Empty).Trim()

        Me.tblKpi.SuspendLayout()
        Try
            For index As Integer = 0 To MaximumKpiCells - 1
                Dim hasMetric As Boolean = index < visible.Count

                captionLabels(index).Visible = hasMetric
                valueLabels(index).Visible = hasMetric
                ' Used cells share the width equally and unused ones collapse. For example, with 3
                ' metrics each column gets 33.33% and the fourth gets an absolute width of 0.
                Me.tblKpi.ColumnStyles(index).SizeType = If(hasMetric, SizeType.Percent, SizeType.Absolute)
                Me.tblKpi.ColumnStyles(index).Width = If(hasMetric, 100.0! / visible.Count, 0)

                If Not hasMetric Then
                    captionLabels(index).Text = String.Empty
                    valueLabels(index).Text = String.Empty
                Else
                    captionLabels(index).Text = visible(index).Caption.Trim()
                    valueLabels(index).Text = FormatMetricValue(visible(index))
                    ' Tooltips are set only on cells with a metric; unused cells are hidden with
                    ' their text cleared.
                    captionLabels(index).ToolTip = tooltip
                    valueLabels(index).ToolTip = tooltip
                End If
            Next
        Finally
            Me.tblKpi.ResumeLayout(True)
        End Try

        ' The strip is made visible only after every cell and column is laid out.
        Me.pnlKpi.Visible = True
    End Sub

    Public Sub HideKpis()
        If Me.IsDisposed Or Me.Disposing Then
            Exit Sub
        End If

        Me.pnlKpi.Visible = False
    End Sub

    Private Shared Function FormatMetricValue(ByVal metric As VelratoWorkspaceMetric) As String
        ' A non-blank DisplayValue is shown trimmed as it is, and Kind and Value are ignored.
        If Not String.IsNullOrWhiteSpace(metric.DisplayValue) Then
            Return metric.DisplayValue.Trim()
        End If

        Select Case metric.Kind
            Case VelratoWorkspaceMetricKind.Amount, VelratoWorkspaceMetricKind.Quantity
                ' Amounts and quantities use two decimals with current-culture grouping; for
                ' example, 1234.5 shows as 1,234.50 under en-US.
                Return metric.Value.ToString("N2", CultureInfo.CurrentCulture)
            Case VelratoWorkspaceMetricKind.Percentage
                ' The value is taken as already being a percentage, so 12.34 shows as 12.3% with
                ' no multiplication by 100.
                Return metric.Value.ToString("N1", CultureInfo.CurrentCulture) & "%"
            Case Else
                ' Any other kind is rounded to a whole number, so 7.6 shows as 8.
                Return metric.Value.ToString("N0", CultureInfo.CurrentCulture)
        End Select
    End Function

    ''' <summary>
    ''' The array order defines the slot index, which BindKpis pairs with the same tblKpi column
    ''' index; KpiValueLabels must keep the same order.
    ''' </summary>
    Private Function KpiCaptionLabels() As LabelControl()
        Return New LabelControl() {Me.lblKpiCaption1, Me.lblKpiCaption2, Me.lblKpiCaption3, Me.lblKpiCaption4}
    End Function

    Private Function KpiValueLabels() As LabelControl()
        Return New LabelControl() {Me.lblKpiValue1, Me.lblKpiValue2, Me.lblKpiValue3, Me.lblKpiValue4}
    End Function

    '===================== الإشعارات, التحميل, التحديث =====================

    ''' <summary>يُظهر/يخفي شريط التقدم أعلى الشاشة ويعطّل أزرار التحديث أثناءه.</summary>
    Public Sub SetLoading(ByVal isLoading As Boolean)
        If Me.IsDisposed Or Me.Disposing Then
            Exit Sub
        End If

        ' Both reload buttons are disabled during loading, because each raises ReloadRequested and
        ' would request another reload while one is running.
        Me.progressLoading.Visible = isLoading
        Me.btnReload.Enabled = Not isLoading
        Me.btnNoticeRetry.Enabled = Not isLoading
    End Sub

    ''' <summary>يُظهر شريط إشعار/خطأ في قمة الشاشة بنص معطى. والنص الفارغ يخفي الشريط.</summary>
    Public Sub ShowNotice(ByVal text As String, Optional ByVal allowRetry As Boolean = True)
        If Me.IsDisposed Or Me.Disposing Then
            Exit Sub
        End If

        Dim noticeText As String = If(text, String.Empty).Trim()
        If noticeText.Length = 0 Then
            Me.ClearNotice()
            Exit Sub
        End If

        Me.lblNotice.Text = noticeText
        ' With allowRetry False, the strip shows text only, for notices that a reload cannot
        ' resolve.
        Me.btnNoticeRetry.Visible = allowRetry
        Me.pnlNotice.Visible = True
    End Sub

    Public Sub ClearNotice()
        If Me.IsDisposed Or Me.Disposing Then
            Exit Sub
        End If

        ' The text is cleared as well as hidden, so a later ShowNotice never briefly shows an old
        ' message.
        Me.lblNotice.Text = String.Empty
        Me.pnlNotice.Visible = False
    End Sub

    ''' <summary>
    ''' The toolbar button and the notice retry button both raise the same event; the host is
    ''' expected to reload and call the Bind methods again.
    ''' </summary>
    Private Sub btnReload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReload.Click
        RaiseEvent ReloadRequested()
    End Sub

    Private Sub btnNoticeRetry_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNoticeRetry.Click
        RaiseEvent ReloadRequested()
    End Sub

    '===================== أدوات مشتركة =====================

    ''' <summary>يرسم نصاً شاغراً وسط حدود الشبكة بخط أوضح — الخط الافتراضي صغير وملصق بالقمة.</summary>
    Private Sub DrawEmptyText(ByVal grid As GridControl, ByVal e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs, ByVal text As String)
        Dim textRectangle As Rectangle = e.Bounds
        ' If the view reports an empty bounds rectangle, the grid's whole client area is used so
        ' the text is still centred.
        If textRectangle.Width <= 0 OrElse textRectangle.Height <= 0 Then
            textRectangle = grid.ClientRectangle
        End If

        Using textFont As New Font("Segoe UI", 10.0!, FontStyle.Regular)
            Using textBrush As New SolidBrush(Me._emptyTextColor)
                ' The right-to-left flag lays out the Arabic empty texts correctly, and both axes
                ' are centred.
                Using stringFormat As New StringFormat(StringFormatFlags.DirectionRightToLeft)
                    stringFormat.Alignment = StringAlignment.Center
                    stringFormat.LineAlignment = StringAlignment.Center
                    e.Graphics.DrawString(text, textFont, textBrush, New RectangleF(textRectangle.Left, textRectangle.Top, textRectangle.Width, textRectangle.Height), stringFormat)
                End Using
            End Using
        End Using

        ' Marking the event handled stops the grid from drawing its own empty text over this one.
        e.Handled = True
    End Sub

    Private Shared Function ReadLong(ByVal row As DataRow, ByVal columnName As String) As Long
        ' A null row, a detached row, a missing column or DBNull all give 0, which callers read as
        ' an absent value through their greater-than-zero checks.
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then
            Return 0
        End If

        ' The invariant culture keeps string-to-number conversion independent of the user's
        ' regional settings.
        Return Convert.ToInt64(row(columnName), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ReadText(ByVal row As DataRow, ByVal columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then
            Return String.Empty
        End If

        ' The value is trimmed, so a whitespace-only CommandKey reads as empty and the quick row
        ' falls through to the sheet path.
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
    End Function

    Private Sub UcWorkspaceMyWork_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        ' Detaches from the shared style event attached in the constructor, so theme changes stop
        ' reaching this disposed control.
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf Me.WorkspaceThemeChanged
    End Sub

End Class
