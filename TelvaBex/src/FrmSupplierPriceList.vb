' Maintains supplier price agreements: a grid lists every agreement, and the editors below it hold
' the one being added or changed. Focusing a grid row copies its values into the editors and then
' loads that item's units. Save and delete run through the price-list service on a background
' task, then reload the grid and refocus the affected row. The _binding flag stops the focus
' handler from refilling the editors while code changes the grid itself, and _busy stops writes
' from overlapping. Each background call reads the connection string on the UI thread first, and
' after every await the form checks that it has not been disposed.
Imports System.Data.SqlClient
Imports System.Globalization

Public Class FrmSupplierPriceList

    ''' <summary>
    ''' Read through Cs on every database call, so a value set after the form opens is used by the
    ''' next call.
    ''' </summary>
    Public Property ConnectionString As String = ""

    ''' <summary>
    ''' Set while a save or delete is awaiting. Both handlers return at once while it is set, so a
    ''' second click or F10/F11 press cannot start an overlapping write.
    ''' </summary>
    Private _busy As Boolean
    ''' <summary>
    ''' True while code replaces the grid's data source or moves its focus. FocusedRowChanged
    ''' returns early while it is set, so the editors are not overwritten by a row the user did not
    ''' pick.
    ''' </summary>
    Private _binding As Boolean

    ''' <summary>
    ''' Called on the UI thread, and the result is stored in a local before each Task.Run, so the
    ''' background lambdas never read form state.
    ''' </summary>
    Private Function Cs() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString(ConnectionString)
    End Function

    ''' <summary>
    ''' Failures are swallowed so that a failed history write cannot make a completed save or delete
    ''' look failed.
    ''' </summary>
    Private Shared Sub WriteHistory(ByVal action As String, ByVal details As String)
        Try
            TelvaBexModule.SetUserHistory(0, 0, action, details)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Also drops the unit list, so the units of the previously shown item are no longer offered.
    ''' </summary>
    Private Sub ClearEditors()
        AgreementID.Text = ""
        SupplierID.Text = ""
        SupplierName.Text = ""
        ItemID.Text = ""
        ItemName.Text = ""
        UnitEditor.Properties.DataSource = Nothing
        UnitEditor.EditValue = Nothing
        PriceEditor.EditValue = 0D
        CurrencyEditor.EditValue = Nothing
        MinQtyEditor.EditValue = 0D
        FromDate.EditValue = Nothing
        ToDate.EditValue = Nothing
        NoteEditor.Text = ""
    End Sub

    ''' <summary>
    ''' A blank or null unit or currency becomes 0, and a date editor that holds no Date gives
    ''' Nothing, meaning no bound on that side. An empty AgreementID gives ID 0, which SaveClick
    ''' logs as an add rather than an edit.
    ''' </summary>
    Private Function CurrentEntry() As SilaSupplierPriceEntry
        Return New SilaSupplierPriceEntry With {
                    .ID = SilaDimensionTags.ToId(AgreementID.Text),
                    .SupplierTreeID = SilaDimensionTags.ToId(SupplierID.Text),
                    .ItemID = SilaDimensionTags.ToId(ItemID.Text),
                    .UnitID = If(UnitEditor.EditValue Is Nothing OrElse IsDBNull(UnitEditor.EditValue), 0L, CLng(OBJ.ToDec(UnitEditor.EditValue, Nothing))),
                    .Price = CDec(OBJ.ToDec(PriceEditor.EditValue, Nothing)),
                    .CurrID = If(CurrencyEditor.EditValue Is Nothing OrElse IsDBNull(CurrencyEditor.EditValue), 0L, CLng(OBJ.ToDec(CurrencyEditor.EditValue, Nothing))),
                    .MinQty = CDec(OBJ.ToDec(MinQtyEditor.EditValue, Nothing)),
                    .FromDate = If(TypeOf FromDate.EditValue Is Date, CDate(FromDate.EditValue), CType(Nothing, Date?)),
                    .ToDate = If(TypeOf ToDate.EditValue Is Date, CDate(ToDate.EditValue), CType(Nothing, Date?)),
                    .Note = NoteEditor.Text
                }
    End Function

    Private Sub NewClick(sender As Object, e As EventArgs) Handles BtnNew.Click
        _binding = True
        Try
            ' Focus is cleared under _binding, so the focus handler does not repopulate the
            ' editors that ClearEditors is about to reset.
            View.FocusedRowHandle = DevExpress.XtraGrid.GridControl.InvalidRowHandle
        Finally
            _binding = False
        End Try
        ClearEditors()
        StatusLabel.Text = "اتفاقية جديدة: اختر المورد والصنف ثم السعر، ثم «تخزين»."
        SupplierName.Select()
    End Sub

    Private Sub PrintClick(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' Nothing is sent to preview when the grid has no rows.
        If View.RowCount = 0 Then
            StatusLabel.Text = "لا اتفاقيات للطباعة."
            Return
        End If
        SilaGridPrint.ShowPreview(Grid, New VelratoReportFrameInfo With {
            .Title = SilaGridPrint.TitleFromCaption(Text),
            .PrintedBy = Convert.ToString(TelvaBexModule.UserCaption),
            .PrintedAt = Now})
    End Sub

    Private Sub PriceListKeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' The shortcuts go through PerformClick, so they pass the same busy, selection and
        ' validation checks as the buttons.
        Select Case e.KeyCode
            Case Keys.F10
                BtnSave.PerformClick()
                e.Handled = True
            Case Keys.F11
                BtnDelete.PerformClick()
                e.Handled = True
            Case Keys.F1
                BtnNew.PerformClick()
                e.Handled = True
            Case Keys.F12
                BtnPrint.PerformClick()
                e.Handled = True
            Case Keys.Escape
                Me.Close()
                e.Handled = True
        End Select
    End Sub

    Private Async Sub PriceListLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Throwing here sends the refusal to the catch below, which shows it and closes the
            ' form.
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarSupplierPriceList", False) Then Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية «اتفاقيات أسعار الموردين».")

            ' The grid gets an empty list before the first await, so it is bound while the
            ' currencies and agreements are still loading.
            Grid.DataSource = VelratoSupplierPriceListService.EmptyList()

            Dim schemaConnection As String = Cs()
            Dim currencies As DataTable = Await Task.Run(Function() VelratoSupplierPriceListService.Currencies(schemaConnection))
            ' The form may have closed during the await, and touching its controls after disposal
            ' would fail.
            If IsDisposed Then Return
            CurrencyEditor.Properties.DataSource = currencies
            ClearEditors()
            Await ReloadAsync(0)
            SupplierName.Select()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر فتح «اتفاقيات أسعار الموردين».", ex, NameOf(FrmSupplierPriceList) & "." & NameOf(PriceListLoad), Me, ex.Message, MessageBoxIcon.Exclamation, "")
            ' The close is queued with BeginInvoke, so it runs only after the Load handler has
            ' returned.
            BeginInvoke(CType(AddressOf Me.Close, MethodInvoker))
        End Try
    End Sub

    ''' <summary>
    ''' Reloads all agreements. If focusId is positive, that row is focused and scrolled into view;
    ''' otherwise focus is cleared. Both changes happen under _binding, so the editors keep what
    ''' they already show.
    ''' </summary>
    Private Async Function ReloadAsync(ByVal focusId As Long) As Task
        Dim schemaConnection As String = Cs()
        Dim table As DataTable = Await Task.Run(Function() VelratoSupplierPriceListService.Load(schemaConnection, False, Nothing))
        If IsDisposed Then Return
        _binding = True
        Try
            Grid.DataSource = table
            If focusId > 0 Then
                ' A negative index means the ID is not in the new table, and the focus is left
                ' wherever the grid put it.
                Dim index As Integer = View.LocateByValue("ID", focusId)
                If index >= 0 Then
                    View.FocusedRowHandle = index
                    View.MakeRowVisible(index)
                End If
            Else
                View.FocusedRowHandle = DevExpress.XtraGrid.GridControl.InvalidRowHandle
            End If
        Finally
            _binding = False
        End Try
        Dim agreementsActiveToday As Integer = 0
        For Each sourceRow As DataRow In table.Rows
            ' Counts rows whose State is 0. For example, 12 rows of which 9 have State 0 give
            ' "الاتفاقيات: 12" and "السارية اليوم: 9".
            If SilaOrderWorkflowSql.ToInt(sourceRow("State")) = 0 Then agreementsActiveToday += 1
        Next
        StatusLabel.Text = "الاتفاقيات: " & table.Rows.Count.ToString(CultureInfo.InvariantCulture) & "    |    السارية اليوم: " & agreementsActiveToday.ToString(CultureInfo.InvariantCulture)
    End Function

    Private Async Sub FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles View.FocusedRowChanged
        ' Skips changes made by code and negative handles, which do not point at a data row.
        If _binding OrElse e.FocusedRowHandle < 0 Then Return
        Dim rowSource As DataRow = View.GetDataRow(e.FocusedRowHandle)
        If rowSource Is Nothing Then Return
        AgreementID.Text = Convert.ToString(rowSource("ID"), CultureInfo.InvariantCulture)
        SupplierID.Text = Convert.ToString(rowSource("SupplierTreeID"), CultureInfo.InvariantCulture)
        SupplierName.Text = Convert.ToString(rowSource("SupplierName"), CultureInfo.InvariantCulture)
        ItemID.Text = Convert.ToString(rowSource("ItemID"), CultureInfo.InvariantCulture)
        ItemName.Text = Convert.ToString(rowSource("ItemName"), CultureInfo.InvariantCulture)
        PriceEditor.EditValue = SilaOrderWorkflowSql.ToDec(rowSource("Price"))
        ' A currency ID of zero or less leaves the currency editor empty.
        CurrencyEditor.EditValue = If(SilaOrderWorkflowSql.ToLong(rowSource("CurrID")) > 0L, CObj(SilaOrderWorkflowSql.ToLong(rowSource("CurrID"))), Nothing)
        MinQtyEditor.EditValue = SilaOrderWorkflowSql.ToDec(rowSource("MinQty"))
        ' Only the date part is kept, and DBNull leaves the editor empty.
        FromDate.EditValue = If(IsDBNull(rowSource("FromDate")), Nothing, CObj(Convert.ToDateTime(rowSource("FromDate"), CultureInfo.InvariantCulture).Date))
        ToDate.EditValue = If(IsDBNull(rowSource("ToDate")), Nothing, CObj(Convert.ToDateTime(rowSource("ToDate"), CultureInfo.InvariantCulture).Date))
        NoteEditor.Text = Convert.ToString(rowSource("Note"), CultureInfo.InvariantCulture)
        ' Units are loaded last because LoadUnitsAsync compares its item with ItemID.Text, which
        ' is set just above.
        Await LoadUnitsAsync(SilaOrderWorkflowSql.ToLong(rowSource("ItemID")), SilaOrderWorkflowSql.ToLong(rowSource("UnitID")))
    End Sub

    Private Async Function LoadUnitsAsync(ByVal forItem As Long, ByVal selectedUnit As Long) As Task
        ' A non-positive item clears the unit editor without calling the database.
        If forItem <= 0 Then
            UnitEditor.Properties.DataSource = Nothing
            UnitEditor.EditValue = Nothing
            Return
        End If
        Dim schemaConnection As String = Cs()
        Dim units As DataTable = Nothing
        Try
            units = Await Task.Run(Function() VelratoSupplierPriceListService.ItemUnits(schemaConnection, forItem))
        Catch ex As Exception
            ' A read failure leaves the item with no unit list, so no unit of the previous item
            ' stays offered.
            If IsDisposed Then Return
            StatusLabel.Text = "تعذر قراءة وحدات الصنف: " & ex.Message
        End Try
        If IsDisposed Then Return
        ' Drops a stale result. For example, if units are being read for item 5 and the user picks
        ' item 8 before they arrive, ItemID.Text is 8 and item 5's units are not applied.
        If SilaDimensionTags.ToId(ItemID.Text) <> forItem Then Return
        UnitEditor.Properties.DataSource = units
        UnitEditor.EditValue = If(selectedUnit > 0L, CObj(selectedUnit), Nothing)
    End Function

    Private Async Sub SaveClick(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' Ignored while another save or delete is still running.
        If _busy Then Return
        Dim entry As SilaSupplierPriceEntry = CurrentEntry()
        Dim rejection As String = VelratoSupplierPriceListService.Validate(entry)
        ' Validate returns an empty string for an acceptable entry. Any other text is shown, and
        ' nothing is written.
        If rejection <> String.Empty Then
            StatusLabel.Text = rejection
            DevExpress.XtraEditors.XtraMessageBox.Show(rejection, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        _busy = True
        Dim schemaConnection As String = Cs()
        ' The user ID is read on the UI thread, before the background task starts.
        Dim userId As Long = CLng(OBJ.ToDec(User, Nothing))
        Try
            Dim agreementId As Long = Await Task.Run(Function() VelratoSupplierPriceListService.Save(schemaConnection, entry, userId))
            If IsDisposed Then Return
            ' The history label depends on the ID the entry had before saving, not on the ID that
            ' Save returns.
            WriteHistory(If(entry.ID > 0, "تعديل", "إضافة"), "اتفاقية سعر رقم [ " & agreementId.ToString(CultureInfo.InvariantCulture) & " ] للمورد [ " & SupplierName.Text.Trim() & " ] والصنف [ " & ItemName.Text.Trim() & " ]")
            Await ReloadAsync(agreementId)
            ' Set after the reload because the refocus runs under _binding and does not refill the
            ' editors. A further save then carries this ID and is logged as an edit.
            Me.AgreementID.Text = agreementId.ToString(CultureInfo.InvariantCulture)
            ' The prefix keeps the agreement counts that ReloadAsync has just written.
            StatusLabel.Text = "تم حفظ الاتفاقية. " & StatusLabel.Text
        Catch rule As ArgumentException
            StatusLabel.Text = rule.Message
            DevExpress.XtraEditors.XtraMessageBox.Show(rule.Message, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر حفظ الاتفاقية.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر حفظ الاتفاقية.", ex, NameOf(FrmSupplierPriceList) & "." & NameOf(SaveClick), Me, ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            _busy = False
        End Try
    End Sub

    Private Async Sub DeleteClick(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If _busy Then Return
        Dim agreementId As Long = SilaDimensionTags.ToId(Me.AgreementID.Text)
        If agreementId <= 0 Then
            StatusLabel.Text = "اختر اتفاقية من السجل أولًا."
            Return
        End If
        ' Any answer except Yes cancels before _busy is set.
        If DevExpress.XtraEditors.XtraMessageBox.Show("حذف اتفاقية السعر المحددة؟ لن تُقترح بعدها في أوامر الشراء.", "تأكيد", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        _busy = True
        Dim schemaConnection As String = Cs()
        Dim userId As Long = CLng(OBJ.ToDec(User, Nothing))
        Try
            Await Task.Run(Sub() VelratoSupplierPriceListService.Delete(schemaConnection, agreementId, userId))
            If IsDisposed Then Return
            WriteHistory("حذف", "اتفاقية سعر رقم [ " & agreementId.ToString(CultureInfo.InvariantCulture) & " ]")
            ' The editors are cleared before the reload, which runs with focusId 0 so no row ends
            ' up focused.
            ClearEditors()
            Await ReloadAsync(0)
            StatusLabel.Text = "تم حذف الاتفاقية. " & StatusLabel.Text
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر حذف الاتفاقية.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر حذف الاتفاقية.", ex, NameOf(FrmSupplierPriceList) & "." & NameOf(DeleteClick), Me, ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            _busy = False
        End Try
    End Sub

    Private Async Sub SupplierButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SupplierName.ButtonClick
        ' The delete button clears the supplier and marks the click. SupplierClick then consumes
        ' that mark and returns, so clearing does not also open the picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SupplierID.Text = ""
            SupplierName.Text = ""
            Return
        End If
        Await PickSupplierAsync()
    End Sub

    Private Async Sub SupplierClick(sender As Object, e As EventArgs) Handles SupplierName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        Await PickSupplierAsync()
    End Sub

    Private Async Function PickSupplierAsync() As Task
        Dim schemaConnection As String = Cs()
        Dim suppliers As DataTable
        Try
            ' The connection is opened inside the background task and disposed by the Using block
            ' there.
            suppliers = Await Task.Run(Function()
                Using connection As New SqlConnection(schemaConnection)
                    connection.Open()
                    Return SilaRfqService.SupplierCandidates(connection, Nothing)
                End Using
            End Function)
        Catch ex As Exception
            StatusLabel.Text = "تعذر قراءة الموردين: " & ex.Message
            Return
        End Try
        If IsDisposed Then Return
        Using form As New FrmSearch
            form.DT = suppliers
            form.Text = "اختيار مورد"
            form.Height = 460
            form.GridView1.Columns.ColumnByName("colName").Caption = "المورد"
            form.ShowDialog(Me)
            ' A ReturnedNo of zero or less means nothing was picked, and the current supplier is
            ' kept.
            If form.ReturnedNo <= 0 Then Return
            SupplierID.Text = form.ReturnedNo.ToString(CultureInfo.InvariantCulture)
            SupplierName.Text = form.ReturnedName
        End Using
        ItemName.Select()
    End Function

    Private Async Sub ItemButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ItemID.Text = ""
            ItemName.Text = ""
            ' Clearing the item also clears its units, because LoadUnitsAsync treats 0 as no item.
            Await LoadUnitsAsync(0, 0)
        Else
            Await PickItemAsync()
        End If
    End Sub

    Private Async Sub ItemClick(sender As Object, e As EventArgs) Handles ItemName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        Await PickItemAsync()
    End Sub

    Private Async Function PickItemAsync() As Task
        Dim chosen As Long
        Using searchItem As New FrmSearchItem
            ' The key identifies this form to the item search, so its state is kept separate from
            ' other callers.
            searchItem.RememberStateKey = NameOf(FrmSupplierPriceList)
            searchItem.ShowDialog(Me)
            chosen = searchItem.ItemID
        End Using
        If chosen <= 0L Then Return
        ' ItemID is set before the await, so LoadUnitsAsync's stale-result check matches this
        ' item.
        ItemID.Text = chosen.ToString(CultureInfo.InvariantCulture)
        Dim schemaConnection As String = Cs()
        Try
            ItemName.Text = Await Task.Run(Function() VelratoSupplierPriceListService.ItemName(schemaConnection, chosen))
        Catch ex As Exception
            If IsDisposed Then Return
            ' On failure both fields are cleared, so an item ID is never kept without its name.
            ItemID.Text = "" : ItemName.Text = ""
            StatusLabel.Text = "تعذر قراءة اسم الصنف: " & ex.Message
            Return
        End Try
        If IsDisposed Then Return
        ' A newly chosen item starts with no unit preselected.
        Await LoadUnitsAsync(chosen, 0L)
        PriceEditor.Select()
    End Function

End Class
