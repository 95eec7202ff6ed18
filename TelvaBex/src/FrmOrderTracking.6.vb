' Runs the order-tracking screen's loading. On Load it sets default filters, decides once whether
' values may be shown, and subscribes to layout restores. It then loads the book and branch
' lookups and shows the orders. Orders load in two stages: ShowOrdersAsync binds the header grid
' from a background query, then starts LoadLinesAsync without awaiting it to fetch line details.
' The shared _version counter lets each stage drop results that a newer load has superseded, and
' _loading rejects a new header load while one is pending.
Imports DevExpress.XtraEditors

Partial Public Class FrmOrderTracking
    Inherits XtraForm

    Private Async Sub FrmOrderTracking_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' No initial side selects index 0; True selects 1 and False selects 2, matching how
        ' ShowOrdersAsync turns indexes 1 and 2 back into a purchase-side flag.
        SideEditor.SelectedIndex = If(InitialPurchaseSide Is Nothing, 0,
                                      If(InitialPurchaseSide.Value, 1, 2))
        StateEditor.SelectedIndex = 0
        FromDate.EditValue = New Date(Date.Today.Year, 1, 1)
        ToDate.EditValue = Date.Today
        ' Captured once here; every later load reads this field, so value visibility is not
        ' rechecked per load.
        _showValues = CanViewValues()
        ' قواعد إخفاء القيمة على مستوى النموذج.
        ApplyOrderValueRules()
        ' بعد كل إعادة بناء لتخطيط النموذج أعد وسم الأعمدة وتطبيق قواعد القيمة.
        RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf OrderTrackingLayoutRestored
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf OrderTrackingLayoutRestored
        ApplySideCaptions()
        UpdateQuickChips()
        ' Awaited first so the branch editor's visibility is settled before ShowOrdersAsync reads
        ' BranchEditor.Visible to build its filter.
        Await LoadLookupsAsync()
        Await ShowOrdersAsync()
    End Sub

    '================================================================
    '  القوائم المنسدلة
    '================================================================
    Private Async Function LoadLookupsAsync() As Task
        ' Values are read on the UI thread before Task.Run, so the background lambda uses only
        ' these locals.
        Dim con As String = OBJ.SQLconn.ConnectionString
        Dim userNo As Long = CLng(OBJ.ToDec(User, Nothing))
        Dim scope As String = VelratoBranchScope.SheetCondition("BranchID")
        Try
            Dim result = Await Task.Run(Function()
                                            Return SilaOrderTrackingRepository.GetLookups(con, userNo, scope)
                                        End Function)
            ' The form may close while the query runs; returning here avoids touching disposed
            ' controls.
            If IsDisposed Then Return
            BookEditor.Properties.DataSource = result.Item1
            ' The branch picker appears only when branches came back and branch settings are
            ' enabled; otherwise column 2 collapses to zero width.
            Dim byBranch As Boolean = result.Item2 IsNot Nothing AndAlso
                                      result.Item2.Rows.Count > 0 AndAlso VelratoBranchSettings.IsEnabled()
            BranchEditor.Properties.DataSource = result.Item2
            BranchEditor.Visible = byBranch
            BranchCaption.Visible = byBranch
            ScopeTable.ColumnStyles(2).Width = If(byBranch, 16.0F, 0.0F)
        Catch ex As Exception
            ' The error is only shown, so Load still continues to ShowOrdersAsync with unbound
            ' lookups.
            StatusLabel.Text = "تعذر قراءة الدفاتر: " & ex.Message
        End Try
    End Function

    '================================================================
    '  تحميل الأوامر (شبكة الرأس أولًا)
    '================================================================
    Private Async Function ShowOrdersAsync() As Task
        ' A click during a header load returns at once rather than queueing a second load.
        If _loading Then Return
        _loading = True
        ' Example: this load takes version 3; if another load raises it to 4 before stage results
        ' arrive, 3 <> 4 and those results are discarded.
        _version += 1
        Dim version As Integer = _version
        Dim filterLines As List(Of String) = CaptureFilterLines()
        Dim filter As New SilaOrderTrackingFilter()
        ' An empty book selection means SheetID 0.
        filter.SheetID = If(BookEditor.EditValue Is Nothing OrElse IsDBNull(BookEditor.EditValue), 0, CLng(OBJ.ToDec(BookEditor.EditValue, Nothing)))
        filter.PurchaseSide = If(SideEditor.SelectedIndex = 1, New Boolean?(True), If(SideEditor.SelectedIndex = 2, New Boolean?(False), New Boolean?()))
        ' Example: state index 0 gives -1 and index 2 gives 1.
        filter.OrderState = StateEditor.SelectedIndex - 1
        filter.LateOnly = LateOnly.Checked
        ' A hidden branch editor always yields 0, whatever value it holds.
        filter.BranchID = If(BranchEditor.Visible AndAlso BranchEditor.EditValue IsNot Nothing AndAlso Not IsDBNull(BranchEditor.EditValue), CLng(OBJ.ToDec(BranchEditor.EditValue, Nothing)), 0)
        filter.UserNo = CLng(OBJ.ToDec(User, Nothing))
        filter.SheetCondition = VelratoBranchScope.SheetCondition("BranchID")
        If FromDate.EditValue IsNot Nothing AndAlso Not IsDBNull(FromDate.EditValue) Then filter.FromDate = CDate(FromDate.EditValue)
        If ToDate.EditValue IsNot Nothing AndAlso Not IsDBNull(ToDate.EditValue) Then filter.ToDate = CDate(ToDate.EditValue)
        Dim connectionString As String = VelratoReadOnlyDataLoader.CaptureCompanySource()
        StatusLabel.Text = "جاري التحميل..."
        BtnShow.Enabled = False
        Try
            Dim showValues As Boolean = _showValues
            Dim table As DataTable = Await Task.Run(Function() SilaOrderTrackingRepository.GetTrackingTable(connectionString, filter, showValues))
            If IsDisposed OrElse version <> _version Then Return

            ApplySideCaptions()
            ApplyOrderValueRules()
            ' Per-order caches are rebuilt because they belong to the previous table.
            _linkedByOrder = New Dictionary(Of String, List(Of SilaLinkedDocument))
            _workOrderByOrder = New Dictionary(Of String, Long)
            ' The focused key is read before rebinding, so the scan below can refocus the same
            ' order in the new rows.
            Dim currentKey As String = FocusedKey()
            OrdersGrid.DataSource = table
            _printFilterLines = filterLines
            If currentKey <> String.Empty Then
                For r As Integer = 0 To OrdersView.RowCount - 1
                    If RowKey(r) = currentKey Then
                        OrdersView.FocusedRowHandle = r
                        OrdersView.MakeRowVisible(r)
                        Exit For
                    End If
                Next
            End If
            UpdateQuickChips()
            ' Each IsLate value goes through CBool; a failure there lands in the Catch below.
            Dim lateCount As Integer = table.Rows.Cast(Of System.Data.DataRow)().Where(Function(row) CBool(row("IsLate"))).Count()
            StatusLabel.Text = "الأوامر: " & table.Rows.Count &
                "    |    المتأخرة: " & lateCount &
                If(VelratoOrderWorkflowSettings.IsEnabled(connectionString),
                   "",
                   "    |    دورة الأوامر غير مفعّلة في «إعدادات النظام»")
            ' Not awaited: Finally clears _loading while lines still load, so the version is
            ' passed for the lines stage to check itself.
            LoadLinesAsync(filter, version)
        Catch ex As Exception
            StatusLabel.Text = "تعذر تحميل الأوامر: " & ex.Message
        Finally
            _loading = False
            BtnShow.Enabled = True
        End Try
    End Function

    '================================================================
    '  تحميل تفاصيل الأسطر بعد تحميل الرأس
    '================================================================
    Private Async Sub LoadLinesAsync(filter As SilaOrderTrackingFilter, version As Integer)
        Dim connectionString As String = VelratoReadOnlyDataLoader.CaptureCompanySource()
        ' Lines use the value setting as it stands when this stage starts.
        Dim masterMode As Boolean = _showValues
        Try
            Dim linesTable As DataTable = Await Task.Run(Function() SilaOrderTrackingRepository.GetLinesTable(connectionString, filter, masterMode))
            If IsDisposed OrElse version <> _version Then Return

            ApplyLineRules(linesTable)
            _linesByOrder = GroupLinesByOrder(linesTable)
            _loadingLines = Nothing

            BindOrdersWithLines(linesTable)
            ' Appends to the status text the header stage wrote.
            StatusLabel.Text &= "    |    تفاصيل السطور: جاهزة"
        Catch ex As Exception
            ' Failures from a superseded load are dropped silently.
            If IsDisposed OrElse version <> _version Then Return
            VelratoFailureDiagnostics.Capture(ex, "OrderTracking.Detail", "", Nothing)
            StatusLabel.Text = "تعذر تحميل تفاصيل السطور. أعد المحاولة."
        End Try
    End Sub

    Private Async Sub BtnShow_Click(sender As Object, e As EventArgs) Handles BtnShow.Click
        Await ShowOrdersAsync()
    End Sub

End Class
