' Handles the purchase-analysis search and the supplier and item pickers that fill the filter
' fields. A search validates the date range, builds the filter and runs the analysis on a worker
' thread. It then binds the returned table to the grid, restores the previously focused row and
' writes totals to the status label. A loading flag and a version counter together block
' overlapping searches and discard stale results. In the pickers, the editor's delete button
' clears an ID/name pair and marks the sender so that the Click event that follows does not reopen
' the picker.
Imports DevExpress.XtraGrid.Views.Grid
Partial Public Class FrmPurchaseAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub SearchClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSearch.Click

        ' Clicks are ignored while a search is still running.
        If _loading Then Return
        ' The range is checked only when both ends are set, so an open-ended range passes; on
        ' failure, focus moves to the end-date editor.
        If PeriodFrom.HasValue AndAlso PeriodTo.HasValue AndAlso PeriodTo.Value < PeriodFrom.Value Then
            StatusLabel.Text = "تاريخ النهاية قبل تاريخ البداية."
            DateTo.Select()
            Return
        End If
        EnsureReportShell()
        Dim Flt As VelratoPurchaseAnalysisFilter = BuildFilter()
        ' Filters are captured before the run but committed only after the data is bound, so a
        ' failed search never marks them as applied.
        Dim BeforeApply As String = _shell.CaptureFilters()
        ' Copied to a local so the worker-thread lambda does not read form members.
        Dim Cs As String = Me.Cs
        _loading = True
        ' Each search takes a new number; after the await, a result whose number is no longer
        ' current, or one that arrives after the form closed, is dropped.
        _version += 1
        Dim Version As Integer = _version
        BtnSearch.Enabled = False
        StatusLabel.Text = "جاري التحليل..."
        Dim Clock As Stopwatch = Stopwatch.StartNew()
        Try
            Dim Data As DataTable = Await Task.Run(Function() VelratoPurchaseAnalysisService.Analyze(Cs, Flt))
            If IsDisposed OrElse Version <> _version Then Return
            ' The focused key is read before rebinding because replacing DataSource resets focus;
            ' if that key is in the new table, focus and scrolling return to its row.
            Dim KeepKey As String = FocusedKey()
            _shownDimension = Flt.Dimension
            colDimName.Caption = VelratoPurchaseAnalysisService.DimensionCaption(Flt.Dimension)
            Grid.DataSource = Data
            If KeepKey <> String.Empty Then
                Dim Rh As Integer = View.LocateByValue("DimKey", KeepKey)
                If Rh >= 0 Then
                    View.FocusedRowHandle = Rh
                    View.MakeRowVisible(Rh)
                End If
            End If
            _shell.CommitApplied(BeforeApply)
            ' Totals are summed over every returned row through the conversion helpers, reading
            ' the Value, ReturnsValue and InvoiceCount columns.
            Dim NetTotal As Decimal = 0D, RetTotal As Decimal = 0D, Invoices As Integer = 0
            For Each Row As DataRow In Data.Rows
                NetTotal += SilaOrderWorkflowSql.ToDec(Row("Value"))
                RetTotal += SilaOrderWorkflowSql.ToDec(Row("ReturnsValue"))
                Invoices += SilaOrderWorkflowSql.ToInt(Row("InvoiceCount"))
            Next
            ' An empty table gives a no-purchases message; otherwise the label shows the row
            ' count, net and returns totals as grouped three-decimal values (1234.5 becomes
            ' "1,234.500"), the invoice count and the elapsed milliseconds, all in invariant
            ' culture.
            StatusLabel.Text =
                If(Data.Rows.Count = 0, "لا مشتريات معتمدة في هذا النطاق.",
                    VelratoPurchaseAnalysisService.DimensionCaption(Flt.Dimension) & ": " & Data.Rows.Count.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                    "    |    صافي المشتريات: " & NetTotal.ToString("#,##0.000", System.Globalization.CultureInfo.InvariantCulture) &
                    "    |    المرتجعات: " & RetTotal.ToString("#,##0.000", System.Globalization.CultureInfo.InvariantCulture) &
                    "    |    الفواتير: " & Invoices.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                    "    |    " & Clock.ElapsedMilliseconds.ToString(System.Globalization.CultureInfo.InvariantCulture) & " م.ث")
            WriteHistory("عرض تقرير", "عرض [ " & Me.Text & " ] حسب [ " & colDimName.Caption & " ] عند الساعة: " & Now & " ")
        Catch Ex As Exception
            ' Exit Try still runs the Finally block, which restores the button.
            If IsDisposed Then Exit Try
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(Ex.Message, "تعذر إكمال التحليل. أعد المحاولة.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال التحليل. تحقق من البيانات ثم أعد المحاولة.", Ex, "FrmPurchaseAnalysis.SearchClick", Me, Ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            ' Only the search that still holds the current number clears the flag and re-enables
            ' the button.
            If Version = _version Then
                _loading = False
                If Not IsDisposed Then BtnSearch.Enabled = True
            End If
        End Try

    End Sub

    Private Async Sub SupplierButton(ByVal sender As Object,
                                     ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) _
                                     Handles SupplierName.ButtonClick
        ' The delete button clears both ID and name together, so the filter never keeps one
        ' without the other.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SupplierID.Text = ""
            SupplierName.Text = ""
            Return
        End If
        Await PickSupplierAsync()
    End Sub

    Private Async Sub SupplierClick(ByVal sender As Object, ByVal e As EventArgs) Handles SupplierName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        Await PickSupplierAsync()
    End Sub


    ''' <summary>
    ''' Candidates load on a worker thread over a connection opened and disposed there; on failure
    ''' the status shows the error and no dialog opens.
    ''' </summary>
    Private Async Function PickSupplierAsync() As Task
        Dim Cs As String = Me.Cs
        Dim Table As DataTable
        Try
            Table = Await Task.Run(Function()
                                       Using Cn As New System.Data.SqlClient.SqlConnection(Cs)
                                           Cn.Open()
                                           Return SilaRfqService.SupplierCandidates(Cn, Nothing)
                                       End Using
                                   End Function)
        Catch Ex As Exception
            StatusLabel.Text = "تعذر قراءة الموردين: " & Ex.Message
            Exit Function
        End Try
        If IsDisposed Then Exit Function
        Using Form As New FrmSearch
            Form.DT = Table
            Form.Text = "اختيار مورد"
            Form.Height = 460
            Form.GridView1.Columns.ColumnByName("colName").Caption = "المورد"
            Form.ShowDialog(Me)
            ' A returned number of zero or less means nothing was chosen, and both fields stay
            ' unchanged.
            If Form.ReturnedNo > 0 Then
                SupplierID.Text = Form.ReturnedNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
                SupplierName.Text = Form.ReturnedName
            End If
        End Using
    End Function

    Private Async Sub ItemButton(ByVal sender As Object,
                           ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) _
                           Handles ItemName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ItemID.Text = ""
            ItemName.Text = ""
            Return
        End If
        Await PickItemAsync()
    End Sub

    Private Async Sub ItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles ItemName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        Await PickItemAsync()
    End Sub

    Private Async Function PickItemAsync() As Task
        Dim ChosenItem As Long
        Using Form As New FrmSearchItem
            ' The key ties the dialog's remembered state to this form.
            Form.RememberStateKey = "FrmPurchaseAnalysis"
            Form.ShowDialog(Me)
            ChosenItem = Form.ItemID
        End Using
        ' If no item is chosen, the ID and name are left as they were.
        If ChosenItem <= 0 Then Exit Function
        ItemID.Text = ChosenItem.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Dim Cs As String = Me.Cs
        Dim Target As DevExpress.XtraEditors.ComboBoxEdit = ItemName
        Try
            ' The item name is looked up on a worker thread after the ID is already set; on
            ' failure both fields are cleared so that a mismatched pair is not kept.
            Target.Text = Await Task.Run(Function() VelratoSupplierPriceListService.ItemName(Cs, ChosenItem))
        Catch Ex As Exception
            If IsDisposed Then Exit Function
            ItemID.Text = "" : Target.Text = ""
            StatusLabel.Text = "تعذر قراءة اسم الصنف: " & Ex.Message
        End Try
    End Function

End Class
