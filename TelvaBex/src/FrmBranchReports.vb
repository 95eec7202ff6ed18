' Branch comparison and inter-branch reconciliation screen. On load it checks the schema, the
' permission and the branch session, closing itself if any check throws, then sets a default
' period running from January 1 of the current year to today. SearchClick uses the selected tab to
' decide which service query runs, binds the returned DataTable to that tab's grid and writes a
' summary to the status label. PrintClick and BuildPrintFrame reuse the same tab choice and
' filters, so a grid must be searched before it can be printed.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraTab

''' <summary>
''' شاشة البحث والتقارير والمطابقة للفروع.
'''   • مقارنة: ربحية كل فرع في الفترة بالقواعد نفسها، مع زر «استبعاد
'''     الحركات بين الفروع» للحصول على مجموع دون تضخيم.
'''   • مطابقة: التحقق من الحساب في كل فرع عندما يكون طرف الاتفاق.
'''
''' تعتمد على الصلاحية «BarBranchReports».
''' </summary>
Public Class FrmBranchReports
    Public Property ConnectionString As String = ""
    ''' <summary>
    ''' When either initial date is set, the load handler switches to the comparison tab, turns
    ''' inter-branch exclusion on and starts a search by itself.
    ''' </summary>
    Public Property InitialPeriodFrom As Date? = Nothing
    Public Property InitialPeriodTo As Date? = Nothing
    ''' <summary>
    ''' Created lazily by EnsureReportShell, so whichever of Load or ProcessCmdKey runs first builds
    ''' it.
    ''' </summary>
    Private _shell As SilaReportShellBinder

    Private Function Cs() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString(ConnectionString)
    End Function

    ''' <summary>
    ''' The checks run in order: schema, then permission, then branch session. The first one that
    ''' fails throws, shows a warning and closes the form through BeginInvoke, so Close runs only
    ''' after the load handler has returned.
    ''' </summary>
    Private Sub ReportsLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        EnsureReportShell()

        Try
            If Not VelratoBranchService.SchemaReady(Cs()) Then Throw New InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة لإتاحة الفروع.")
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarBranchReports", False) Then Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية «تقارير الفروع».")
            If Not SilaBranchSession.Active() Then Throw New InvalidOperationException("الفروع غير مفعّلة لهذه الشركة؛ أنشئ الفروع من «الفروع» أولًا.")

            Dim today As Date = Date.Today
            DateFrom.EditValue = New Date(today.Year, 1, 1)
            DateTo.EditValue = today

            ' Each initial date overrides only its own default. For example, setting only
            ' InitialPeriodTo keeps January 1 of the current year as the start.
            If InitialPeriodFrom.HasValue OrElse InitialPeriodTo.HasValue Then
                If InitialPeriodFrom.HasValue Then DateFrom.EditValue = InitialPeriodFrom.Value.Date
                If InitialPeriodTo.HasValue Then DateTo.EditValue = InitialPeriodTo.Value.Date
                Tabs.SelectedTabPage = ComparePage
                ExcludeInterBranch.Checked = True
                ' The search is deferred with BeginInvoke so it runs after Load completes instead
                ' of inside it.
                BeginInvoke(New Windows.Forms.MethodInvoker(Sub() SearchClick(Me, EventArgs.Empty)))
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBranchReports.ReportsLoad", Me, ex.Message, MessageBoxIcon.Warning, "")
            BeginInvoke(New Windows.Forms.MethodInvoker(AddressOf Me.Close))
        End Try
    End Sub

    Private Sub EnsureReportShell()
        ' The guard makes sure the shell is built and both grids are registered with it only once
        ' per form instance.
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer,
                                             BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout, BtnSearch, CommandPanel,
                                             Nothing, Nothing, Nothing, Nothing)
            _shell.CommitOnBind(CompareGrid)
            _shell.CommitOnBind(ReconcileGrid)
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Windows.Forms.Message, keyData As Windows.Forms.Keys) As Boolean
        EnsureReportShell()

        ' The shell gets the first chance at every command key, and only the keys it declines
        ' reach the base handling.
        If _shell.HandleCommandKey(keyData, ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Function PeriodFrom() As Date?
        ' Returns Nothing when the editor is empty or holds something other than a Date. Callers
        ' then fall back to today for the reconcile end date.
        If TypeOf DateFrom.EditValue Is Date Then Return CDate(DateFrom.EditValue)
        Return Nothing
    End Function

    Private Function PeriodTo() As Date?
        If TypeOf DateTo.EditValue Is Date Then Return CDate(DateTo.EditValue)
        Return Nothing
    End Function

    Private Function ReconcileSelected() As Boolean
        Return Tabs.SelectedTabPage Is ReconcilePage
    End Function

    Private Sub SearchClick(sender As Object, e As EventArgs) Handles BtnSearch.Click
        Try
            Cursor = Cursors.WaitCursor
            ' The order check applies only when both dates are present. A start date later than
            ' the end date throws before any query runs, and the catch block reports it.
            If PeriodFrom().HasValue AndAlso PeriodTo().HasValue AndAlso PeriodTo().Value < PeriodFrom().Value Then
                Throw New ArgumentException("تاريخ النهاية قبل تاريخ البداية.")
            End If

            ' The same allowed branch set goes to both queries, which scopes the results to the
            ' branches the picker permits.
            Dim allowed As HashSet(Of Long) = VelratoBranchScope.AllowedForPicker()

            If ReconcileSelected() Then
                ' Reconciliation takes only the end date, which is why TabChanged disables
                ' DateFrom on this tab.
                Dim recon As DataTable = SilaBranchReportsService.ReconcileInterBranch(Cs(), PeriodTo(), allowed)
                ReconcileGrid.DataSource = recon
                Dim mismatches As Integer = 0
                For Each row As DataRow In recon.Rows
                    ' A pair counts as mismatched when the absolute Difference is at least 0.0005.
                    ' So -0.0004 is ignored, while 0.0005 or -0.01 counts. The invariant culture
                    ' keeps the conversion independent of the user's locale.
                    If Math.Abs(Convert.ToDecimal(row("Difference"), Globalization.CultureInfo.InvariantCulture)) >= 0.0005D Then mismatches += 1
                Next

                ' An empty result shows guidance text instead of a count. Without an end date the
                ' text names today as the cut-off.
                StatusLabel.Text = If(recon.Rows.Count = 0,
                    "لا توجد أزواج فروع بحساب جاري لكل منهما؛ أنشئ حساب جاري لكل فرع من «الفروع» (زر + بجوار الحساب الجاري).",
                    "عدد الأزواج: " & recon.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " — بفرق: " & mismatches.ToString(Globalization.CultureInfo.InvariantCulture) &
                    ". الأرصدة حتى " & If(PeriodTo().HasValue, PeriodTo().Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture), "اليوم") & ".")
            Else
                Dim compare As DataTable = SilaBranchReportsService.CompareBranches(Cs(), PeriodFrom(), PeriodTo(), ExcludeInterBranch.Checked, allowed)
                CompareGrid.DataSource = compare
                StatusLabel.Text = "عدد الفروع: " & compare.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture) &
                    If(ExcludeInterBranch.Checked, " — بلا الحركات بين الفروع.", " — شاملة الحركات بين الفروع.") &
                    " الهامش = صافي الربح ÷ صافي الإيرادات."
            End If

            ' The history entry is written only after a successful search, because any exception
            ' jumps to the catch before this line.
            TelvaBexModule.SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Me.Text & " - " & Tabs.SelectedTabPage.Text & " ]  عند الساعة: " & CStr(Now) & " ")
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBranchReports.SearchClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        Finally
            ' The cursor is restored whether the query succeeded or failed.
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub TabChanged(sender As Object, e As TabPageChangedEventArgs) Handles Tabs.SelectedPageChanged
        Dim reconcile As Boolean = ReconcileSelected()
        ' The exclusion toggle and start date are disabled on the reconcile tab because its query
        ' uses neither of them.
        ExcludeInterBranch.Enabled = Not reconcile
        DateFrom.Enabled = Not reconcile
        StatusLabel.Text = If(reconcile,
            "المطابقة: رصيد «جاري ب» في دفاتر أ مع رصيد «جاري أ» في دفاتر ب حتى تاريخ النهاية؛ مجموعهما صفر عند التطابق.",
            "المقارنة: ربحية كل فرع في الفترة. فعّل «استبعاد الحركات بين الفروع» لرؤية المجموع بلا تضخيم.")
    End Sub

    Private Sub PrintClick(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Try
            ' Prints the grid of the active tab. A grid that has never been searched still has a
            ' Nothing DataSource, so the method stops with a hint.
            Dim grid As GridControl = If(ReconcileSelected(), ReconcileGrid, CompareGrid)
            If grid.DataSource Is Nothing Then
                StatusLabel.Text = "اعرض التقرير أولًا («بحث»)، ثم اطبعه."
                Return
            End If

            Dim title As String = Tabs.SelectedTabPage.Text
            ' The nested Using blocks keep the link and printing system alive until the preview
            ' dialog closes, since the viewer's document source is the link itself.
            Using ps As New DevExpress.XtraPrinting.PrintingSystem
            Using composite As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
            ps.Links.Add(composite)
            composite.Component = grid
            SilaGridPrint.PrepareRightToLeft(composite)
            composite.RightToLeftLayout = True
            VelratoReportFrame.Apply(composite, BuildPrintFrame())
            ps.ExportOptions.PrintPreview.DefaultFileName = title
            ' CreateDocument runs after the layout, the frame and the file name are set, so the
            ' generated pages include them.
            composite.CreateDocument()

            Using f As New FrmReport
                f.docViewer.DocumentSource = composite
                f.docViewer.Refresh()
                f.DocumentTitel = title
                f.ShowDialog(Me)
            End Using
            End Using
            End Using

            ' Printing is logged only once the preview dialog has closed without an exception.
            TelvaBexModule.SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & title & " ]  عند الساعة: " & CStr(Now) & " ")
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmBranchReports.PrintClick", ex.Message)
        End Try
    End Sub

    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        ' The frame records the tab title, the current user caption and the time at the moment of
        ' printing.
        Dim frame As New VelratoReportFrameInfo With {.Title = Tabs.SelectedTabPage.Text, .PrintedBy = Convert.ToString(TelvaBexModule.UserCaption), .PrintedAt = Now}
        If ReconcileSelected() Then
            ' Reconcile prints its as-of date and falls back to today when no end date is set,
            ' which matches the status text.
            frame.AddFilter("الأرصدة حتى", If(PeriodTo().HasValue, PeriodTo().Value, Date.Today).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
        Else
            frame.AddPeriod(PeriodFrom(), PeriodTo())
            If ExcludeInterBranch.Checked Then frame.AddFilter("الحركات بين الفروع", "مستبعدة")
        End If

        ' Uses the same grid that PrintClick picked, based on the selected tab.
        frame.AddGridFilter(If(ReconcileSelected(), ReconcileGrid, CompareGrid))
        Return frame
    End Function

    ''' <summary>
    ''' F5 and F12 call the handlers directly with EventArgs.Empty. This works because both handlers
    ''' read only form state and ignore sender and e.
    ''' </summary>
    Private Sub ReportsKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.F5
                SearchClick(sender, EventArgs.Empty) : e.Handled = True
            Case Windows.Forms.Keys.F12
                PrintClick(sender, EventArgs.Empty) : e.Handled = True
            Case Windows.Forms.Keys.Escape
                Close() : e.Handled = True
        End Select
    End Sub

End Class
