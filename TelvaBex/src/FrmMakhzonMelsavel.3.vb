' Runs the presentation side of the stock balance report form: a filter drawer and statistics
' footer built on first use, a threshold editor that is enabled only for certain balance
' comparison modes, a command menu that checks permissions again before calling the toolbar button
' handlers, item thumbnails loaded in the background, and the column plan. Grid events and
' BindReportGrid all lead to RefreshBalanceFooter, which calls EnsureReportPresentation first so
' the footer presenter exists before a model is set. Thumbnails are built on thread-pool threads
' and handed back to the UI thread through BeginInvoke. A generation counter, raised by
' ClearItemThumbnails, makes results from an earlier data binding discard themselves.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports TelvaBex.SilaControlStyler

Partial Public Class FrmMakhzonMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Builds the footer model from the data row handles the grid currently exposes, which are 0 to
    ''' DataRowCount - 1. The flag blocks re-entry if setting the model raises grid events that call
    ''' back here. The handle and disposal checks skip work before the form is shown and during
    ''' teardown.
    ''' </summary>
    Private Sub RefreshBalanceFooter()
        If _updatingBalanceFooter OrElse Not IsHandleCreated OrElse IsDisposed OrElse Disposing Then Return

        _updatingBalanceFooter = True
        Try
            EnsureReportPresentation()
            Dim rows As New List(Of DataRow)()
            For rowHandle As Integer = 0 To GridView1.DataRowCount - 1
                Dim row As DataRow = GridView1.GetDataRow(rowHandle)
                If row IsNot Nothing Then rows.Add(row)
            Next
            ' Cost totals reach the footer only when the value column is visible and the cost-view
            ' policy allows it, so hiding that column also hides its total.
            _reportFooterPresenter.SetModel(VelratoInventoryReportFooterModel.FromBalanceRows(rows, colItemQema.Visible AndAlso SilaInventoryReportQueryPolicy.CanViewCosts()))
        Finally
            _updatingBalanceFooter = False
        End Try
    End Sub
    ''' <summary>
    ''' Filter changes, row count changes and column moves all change what the footer should
    ''' summarize.
    ''' </summary>
    Private Sub BalanceRowsChanged(sender As Object, e As EventArgs) Handles GridView1.ColumnFilterChanged, GridView1.RowCountChanged, GridView1.ColumnPositionChanged
        RefreshBalanceFooter()
    End Sub
    Private Sub BtnReportMore_Click(sender As Object, e As EventArgs) Handles BtnReportMore.Click
        ' The item child-mutation permission is computed once and reused for both balance refresh
        ' actions.
        Dim userNumber As Decimal = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim threadChildMutationAllowed As Boolean = FrmItem.IsItemChildMutationAllowed(userNumber, TelvaBexModule.UserDr, False)

        ' Each menu action copies its toolbar button's Enabled state and adds a permission check,
        ' so the menu never enables an action whose button is disabled.
        ReportActionBtnRefreshItemMelsavel.Enabled = BtnRefreshItemMelsavel.Enabled AndAlso threadChildMutationAllowed
        ReportActionBtnRefreshItemCost.Enabled = BtnRefreshItemCost.Enabled AndAlso FrmItem.CanRunItemCostRepair()
        ReportActionBtnRefreshSlahiaMelsavel.Enabled = BtnRefreshSlahiaMelsavel.Enabled AndAlso threadChildMutationAllowed
        ' Cost repair and the expiry-date refresh are hidden entirely, not just disabled, when
        ' their permission or form access is missing.
        ReportActionBtnRefreshItemCost.Visibility = If(FrmItem.CanRunItemCostRepair(), BarItemVisibility.Always, BarItemVisibility.Never)
        ReportActionBtnRefreshSlahiaMelsavel.Visibility = If(GlobalVariables.FormAccess("تواريخ الصلاحية", False), BarItemVisibility.Always, BarItemVisibility.Never)

        ' The popup is anchored at the button's top-right corner, converted to screen coordinates.
        ReportCommandsMenu.ShowPopup(BtnReportMore.PointToScreen(New Point(BtnReportMore.Width, 0)))
    End Sub
    Private Sub ReportCommand_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ReportActionBtnRefreshItemMelsavel.ItemClick, ReportActionBtnRefreshItemCost.ItemClick, ReportActionBtnRefreshSlahiaMelsavel.ItemClick
        ' Clicks on hidden or disabled items are ignored. The rest are routed by item name to the
        ' toolbar handlers, with the real button passed as sender, so the names must match the
        ' designer Name values exactly.
        If e.Item.Visibility = BarItemVisibility.Never OrElse Not e.Item.Enabled Then Return
        Select Case e.Item.Name
            Case "ReportActionBtnRefreshItemMelsavel"
                BtnRefreshItemMelsavel_Click(BtnRefreshItemMelsavel, EventArgs.Empty)
            Case "ReportActionBtnRefreshItemCost"
                BtnRefreshItemCost_Click(BtnRefreshItemCost, EventArgs.Empty)
            Case "ReportActionBtnRefreshSlahiaMelsavel"
                BtnRefreshSlahiaMelsavel_Click(BtnRefreshSlahiaMelsavel, EventArgs.Empty)
        End Select
    End Sub
    ''' <summary>
    ''' Each presenter is created only on the first call, so every entry point (Shown, the filter
    ''' button, Escape, footer refresh) can call this freely. The threshold editor state is updated
    ''' on every call.
    ''' </summary>
    Private Sub EnsureReportPresentation()
        UpdateBalanceThresholdState()
        If _reportFilterPresentation Is Nothing Then
            ' The dictionary makes DescribeBalanceThreshold the text source for the threshold
            ' editor.
            _reportFilterPresentation = New SilaReportFilterPresentation(
                ReportFilterRoot,
                ReportDrawerRoot,
                ReportAdvancedSummary,
                ReportFilterDrawer,
                BtnReportFilters,
                BtnPinReportFilters,
                ReportDrawerLayout,
                BtnSearch,
                New Dictionary(Of BaseEdit, Func(Of String))() From {
                    {TxtItemMelsavel, AddressOf DescribeBalanceThreshold}
                }
            )
        End If

        If _reportFooterPresenter Is Nothing Then
            _reportFooterPresenter = New VelratoInventoryReportFooterPresenter(GridView1, ReportStatisticsHost)
            _reportFooterPresenter.Attach(colItemMelsavel)
            ' The connection string is read once here and captured along with the number format.
            Dim connectionString As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
            Dim caret = VelratoNumberFormat.Capture(connectionString)
            ' The visibility callback compares the captured format against the connection string
            ' that is current each time it is asked.
            Dim formatVisibility As Func(Of Boolean) = Function() caret.BelongsTo(TelvaBexModule.OBJ.SQLconn.ConnectionString)
            _reportFooterPresenter.ConfigureCapturedNumbers(caret, formatVisibility)
            ' Field names are compared ordinally, so each key must match the grid field name
            ' exactly, including case.
            _reportNumberGrid = VelratoNumberDisplayHooks.AttachGridCaptured(
                Me,
                GridView1,
                connectionString,
                Function() TelvaBexModule.OBJ.SQLconn.ConnectionString,
                New Dictionary(Of String, VelratoNumberKind)(StringComparer.Ordinal) From {
                    {"ItemMelsavel", VelratoNumberKind.Quantity},
                    {"ItemJardKmia", VelratoNumberKind.Quantity},
                    {"StoreMelsavelHajez", VelratoNumberKind.Quantity},
                    {"ItemMelsavelLow", VelratoNumberKind.Quantity},
                    {"KmiaMatloba", VelratoNumberKind.Quantity},
                    {"ItemCost", VelratoNumberKind.Cost},
                    {"LastStorePurchaseCost", VelratoNumberKind.Cost},
                    {"ItemSar", VelratoNumberKind.Price},
                    {"ItemSarJ", VelratoNumberKind.Price},
                    {"ItemSarJJ", VelratoNumberKind.Price},
                    {"ItemQema", VelratoNumberKind.Amount}
                },
                caret,
                Nothing,
                Nothing
            )
        End If
    End Sub
    Private Function UsesBalanceThreshold() As Boolean
        ' Only combo indexes 4 through 7 inclusive use a typed threshold. For example, index 3 or
        ' 8 disables the editor.
        Return CmbItemMelsavel.SelectedIndex >= 4 AndAlso CmbItemMelsavel.SelectedIndex <= 7
    End Function
    Private Sub UpdateBalanceThresholdState()
        Dim thresholdEnabled As Boolean = UsesBalanceThreshold()
        TxtItemMelsavel.Enabled = thresholdEnabled
        TxtItemMelsavel.TabStop = thresholdEnabled
    End Sub
    Private Sub TxtItemMelsavel_CustomDisplayText(sender As Object, e As CustomDisplayTextEventArgs) Handles TxtItemMelsavel.CustomDisplayText
        ' When the threshold is unused and the editor is empty, a placeholder label is shown
        ' instead of a blank. A typed value is still displayed.
        If UsesBalanceThreshold() OrElse Not String.IsNullOrWhiteSpace(Convert.ToString(e.Value)) Then Return
        e.DisplayText = "مقارنة الرصيد"
    End Sub
    ''' <summary>
    ''' The value is set to zero first, so callers get zero both when threshold mode is off (which
    ''' counts as success) and when parsing fails. Parsing uses the current culture's Number style,
    ''' which allows a sign and group separators. For example, "-2.5" in an en-US culture gives
    ''' -2.5. Empty input fails.
    ''' </summary>
    Private Function TryReadBalanceThreshold(ByRef value As Decimal, Optional showError As Boolean = False) As Boolean
        value = 0D
        If Not UsesBalanceThreshold() Then Return True

        Dim input As String = Convert.ToString(TxtItemMelsavel.EditValue)
        Dim valid As Boolean = Not String.IsNullOrWhiteSpace(input) AndAlso Decimal.TryParse(input.Trim(), Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, value)
        ' The message and refocus happen only on request, so DescribeBalanceThreshold can parse
        ' silently.
        If Not valid AndAlso showError Then
            XtraMessageBox.Show("أدخل قيمة رقمية لمقارنة الرصيد. يمكن إدخال صفر أو قيمة سالبة أو عشرية.", "مقارنة الرصيد", MessageBoxButtons.OK, MessageBoxIcon.Information)
            TxtItemMelsavel.Select()
            TxtItemMelsavel.SelectAll()
        End If
        Return valid
    End Function
    ''' <summary>
    ''' Returns Nothing when no threshold applies. The label is the layout caption with trailing
    ''' colons trimmed, so "Balance :" becomes "Balance". A valid number prints with no trailing
    ''' zeros (5.50 gives "5.5"). Unparseable input is echoed back trimmed.
    ''' </summary>
    Private Function DescribeBalanceThreshold() As String
        Dim input As String = Convert.ToString(TxtItemMelsavel.EditValue)
        If Not UsesBalanceThreshold() OrElse String.IsNullOrWhiteSpace(input) Then Return Nothing
        Dim label As String = ReportLayoutTxtItemMelsavel.Text.Trim().TrimEnd(":"c).Trim()
        Dim value As Decimal
        If TryReadBalanceThreshold(value) Then
            Return label & ": " & value.ToString("0.############################", Globalization.CultureInfo.CurrentCulture)
        End If
        Return label & ": " & input.Trim()
    End Function
    Private Sub TxtItemMelsavel_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtItemMelsavel.KeyDown
        ' Enter starts the search only in threshold mode. SuppressKeyPress stops the keystroke
        ' from also reaching the editor.
        If e.KeyCode <> Keys.Enter OrElse Not UsesBalanceThreshold() Then Return
        e.Handled = True
        e.SuppressKeyPress = True
        BtnSearch_Click(BtnSearch, EventArgs.Empty)
    End Sub
    Private Sub ReportPresentation_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The handle exists by Shown, so the footer refresh guard passes here.
        EnsureReportPresentation()
        RefreshBalanceFooter()
    End Sub
    Private Sub BtnReportFilters_Click(sender As Object, e As EventArgs) Handles BtnReportFilters.Click
        EnsureReportPresentation()
        _reportFilterPresentation.ToggleDrawer()
    End Sub
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Escape closes the filter drawer unless the active editor has its dropdown open, in which
        ' case Escape is left to close that dropdown. If TryCloseDrawer returns False, the key
        ' goes to the base handling.
        If keyData = Keys.Escape AndAlso ReportFilterDrawer.Visible Then
            Dim popupEdit As PopupBaseEdit = TryCast(ActiveControl, PopupBaseEdit)
            If popupEdit Is Nothing OrElse Not popupEdit.IsPopupOpen Then
                EnsureReportPresentation()
                If _reportFilterPresentation.TryCloseDrawer() Then Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
    Private Sub EnsureItemThumbnailRepository()
        ' The repository is created once and registered with the grid before it is assigned to the
        ' thumbnail column.
        If _itemThumbnailRepository IsNot Nothing Then Return

        _itemThumbnailRepository = New RepositoryItemImageEdit() With {
            .SizeMode = PictureSizeMode.Squeeze
        }
        GridControl1.RepositoryItems.Add(_itemThumbnailRepository)
        colItemImageThumb.ColumnEdit = _itemThumbnailRepository
    End Sub
    Private Sub ClearItemThumbnails()
        ' Raising the generation makes in-flight background results discard themselves. The
        ' pending set is cleared so items can be requested again, and cached images are disposed
        ' before the dictionary is emptied.
        _itemThumbnailGeneration += 1
        _itemThumbnailPending.Clear()
        _itemThumbnailRefreshQueued = False
        For Each oldThumbnail As Image In _itemThumbnailCache.Values
            If oldThumbnail IsNot Nothing Then oldThumbnail.Dispose()
        Next
        _itemThumbnailCache.Clear()
    End Sub
    Private Sub TrimItemThumbnailCache()
        ' Once the cache reaches ItemThumbnailCacheLimit, every entry is disposed and dropped
        ' instead of one being evicted. Images then reload on demand through
        ' CustomUnboundColumnData.
        If _itemThumbnailCache.Count < ItemThumbnailCacheLimit Then Return
        For Each oldThumbnail As Image In _itemThumbnailCache.Values
            If oldThumbnail IsNot Nothing Then oldThumbnail.Dispose()
        Next
        _itemThumbnailCache.Clear()
    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread and opens its own connection. Returns Nothing for a
    ''' non-positive id, a missing or empty image, or any exception.
    ''' </summary>
    Private Function BuildItemThumbnail(itemID As Long) As Image
        If itemID <= 0L Then Return Nothing

        Try
            Using connection As New SqlConnection(TelvaBexModule.OBJ.SQLconn.ConnectionString)
                connection.Open()
                Using command As New SqlCommand("SELECT ItemImage FROM dbo.TblItem WHERE ItemID=@ItemID", connection)
                    command.CommandTimeout = 5
                    command.Parameters.Add("@ItemID", SqlDbType.BigInt).Value = itemID
                    Dim imageBytes As Byte() = TryCast(command.ExecuteScalar(), Byte())
                    If imageBytes Is Nothing OrElse imageBytes.Length <= 0 Then Return Nothing

                    Using imageStream As New IO.MemoryStream(imageBytes)
                        Using fullImage As Image = Image.FromStream(imageStream)
                            ' Fits the image inside 48x48, keeps its aspect ratio and centers it
                            ' on a transparent background. For a 200x100 image, ratio = min(0.24,
                            ' 0.48) = 0.24, giving 48x24 drawn at (0, 12).
                            Dim thumbnail As New Bitmap(48, 48)
                            Using thumbnailGraphics As Graphics = Graphics.FromImage(thumbnail)
                                thumbnailGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                                thumbnailGraphics.Clear(Color.Transparent)
                                Dim ratio As Single = Math.Min(48.0F / fullImage.Width, 48.0F / fullImage.Height)
                                Dim thumbWidth As Integer = CInt(fullImage.Width * ratio)
                                Dim thumbHeight As Integer = CInt(fullImage.Height * ratio)
                                thumbnailGraphics.DrawImage(fullImage, (48 - thumbWidth) \ 2, (48 - thumbHeight) \ 2, thumbWidth, thumbHeight)
                            End Using
                            ' The new bitmap belongs to the caller. The source image and stream
                            ' are disposed when the Using blocks exit.
                            Return thumbnail
                        End Using
                    End Using
                End Using
            End Using
        Catch
            Return Nothing
        End Try

        Return Nothing
    End Function
    Private Sub QueueItemThumbnail(itemID As Long)
        ' The pending set keeps one outstanding request per item. The generation is captured at
        ' queue time and checked when the result arrives.
        If itemID <= 0L OrElse _itemThumbnailPending.Contains(itemID) Then Return

        _itemThumbnailPending.Add(itemID)
        Dim generation As Integer = _itemThumbnailGeneration
        Threading.ThreadPool.QueueUserWorkItem(
            Sub(state)
                Dim lookupID As Long = Convert.ToInt64(state)
                Dim thumbnail As Image = BuildItemThumbnail(lookupID)
                ' A Nothing result is retried exactly once.
                If thumbnail Is Nothing Then thumbnail = BuildItemThumbnail(lookupID)

                ' After a disposal check the bitmap is freed without marshaling back to the form.
                If IsDisposed OrElse Disposing Then
                    If thumbnail IsNot Nothing Then thumbnail.Dispose()
                    Return
                End If

                Try
                ' The cache, pending set and refresh flag are touched only on the UI thread,
                ' inside this callback.
                BeginInvoke(Sub()
                                If generation <> _itemThumbnailGeneration Then
                                    If thumbnail IsNot Nothing Then thumbnail.Dispose()
                                    Return
                                End If

                                ' An item with no image stays pending, so refreshes do not queue it again.
                                If thumbnail IsNot Nothing Then _itemThumbnailPending.Remove(lookupID)
                                ' If the same item was cached meanwhile, the duplicate bitmap is
                                ' disposed instead of replacing the entry.
                                If thumbnail IsNot Nothing AndAlso Not _itemThumbnailCache.ContainsKey(lookupID) Then
                                    TrimItemThumbnailCache()
                                    _itemThumbnailCache(lookupID) = thumbnail
                                ElseIf thumbnail IsNot Nothing Then
                                    thumbnail.Dispose()
                                End If
                                ' The flag merges many arrivals into one RefreshData. That call
                                ' raises CustomUnboundColumnData again, which picks up the newly
                                ' cached images.
                                If Not _itemThumbnailRefreshQueued Then
                                    _itemThumbnailRefreshQueued = True
                                    BeginInvoke(Sub()
                                                    _itemThumbnailRefreshQueued = False
                                                    If Not IsDisposed AndAlso Not Disposing Then GridView1.RefreshData()
                                                End Sub)
                                End If
                            End Sub)
                Catch ex As InvalidOperationException
                    ' BeginInvoke throws InvalidOperationException when the form's handle is
                    ' unavailable. In that case the bitmap is freed here.
                    If thumbnail IsNot Nothing Then thumbnail.Dispose()
                End Try
            End Sub, itemID)
    End Sub
    Private Sub GridView1_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles GridView1.CustomUnboundColumnData
        ' On a cache hit the image is shown. On a miss the cell is shown empty and a background
        ' load is queued, and a later refresh fills it in.
        If e.Column IsNot colItemImageThumb OrElse Not e.IsGetData Then Return

        Dim rowView As DataRowView = TryCast(e.Row, DataRowView)
        If rowView Is Nothing OrElse Not rowView.Row.Table.Columns.Contains("ItemID") Then Return

        ' The id is converted with ToDec and then with CLng, and the result serves as both the
        ' cache key and the lookup argument.
        Dim itemID As Object = TelvaBexModule.OBJ.ToDec(rowView.Row("ItemID"), Nothing)
        Dim thumbnail As Image = Nothing
        If _itemThumbnailCache.TryGetValue(CLng(itemID), thumbnail) Then
            e.Value = thumbnail
        Else
            e.Value = Nothing
            QueueItemThumbnail(CLng(itemID))
        End If
    End Sub
    Private Sub FrmMakhzonMelsavel_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Frees the cached bitmaps and invalidates any loads still running.
        ClearItemThumbnails()
    End Sub
    ''' <summary>
    ''' Thumbnails are cleared before the new data so old results are discarded. Row data is
    ''' protected before binding and amount columns after. RowAutoHeight is used only up to
    ''' ReportGridAutoLayoutRowLimit rows, and a Nothing table counts as zero rows. The footer
    ''' refreshes after EndDataUpdate so it reads the new rows.
    ''' </summary>
    Private Sub BindReportGrid(table As DataTable)
        GridView1.BeginDataUpdate()
        Try
            ClearItemThumbnails()
            SilaInventoryReportQueryPolicy.ProtectReportData(table)
            GridControl1.DataSource = table
            SilaInventoryReportQueryPolicy.ProtectAmountColumns(Me.GridView1)
            SilaInventoryReportQueryPolicy.ProtectAmountColumns(Me.GridView1, "ItemCost", "ItemSar", "ItemSarJ", "ItemSarJJ", "ItemQema")
            Dim rowCount As Integer = If(table Is Nothing, 0, table.Rows.Count)
            GridView1.OptionsView.RowAutoHeight = rowCount <= ReportGridAutoLayoutRowLimit
        Finally
            GridView1.EndDataUpdate()
            RefreshBalanceFooter()
        End Try
    End Sub
    Private Function ColumnPlan() As VelratoReportColumnPlan
        ' Attached once, with the layout version plus callbacks for column order, defaults for
        ' older layouts, enforced rules and print weight.
        If _columnPlan Is Nothing Then
            _columnPlan = VelratoReportColumnPlan.Attach(
                Me,
                GridView1,
                StockValueLayoutVersion,
                AddressOf StockValueColumnOrder,
                AddressOf StockValueDefaultsForOldLayout,
                AddressOf EnforceStockValueColumnRules,
                AddressOf StockValuePrintWeight
            )
        End If
        Return _columnPlan
    End Function
    Private Function StockValueColumnOrder() As GridColumn()
        ' Default left-to-right column order for the stock value layout.
        Return {
            colItemID, colItemName, colCarIDNo, colSlahiaDate, colStoreName, colDefultUnitName,
            colItemMelsavel, colItemMelsavelLow, colKmiaMatloba, colItemCost,
            colLastStorePurchaseCost, colItemQema
        }
    End Function
    ''' <summary>
    ''' These rules run regardless of any saved layout and only ever hide columns. Price and cost
    ''' columns are hidden when ShowSarPay is 0. The store purchase cost is hidden when its flag is
    ''' off, the car column unless SystemEdit_Car is 1, and the expiry column outside the
    ''' expiry-date form.
    ''' </summary>
    Private Sub EnforceStockValueColumnRules()
        If Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 0 Then
            For Each gridColumn As GridColumn In {colItemCost, colItemSar, colItemSarJ, colItemSarJJ, colItemQema, colLastStorePurchaseCost}
                gridColumn.Visible = False
            Next
        End If

        If Not _showStorePurchaseCost Then colLastStorePurchaseCost.Visible = False
        If ProgDr Is Nothing OrElse OBJ.ToDec(ProgDr("SystemEdit_Car"), Nothing) <> 1D Then colCarIDNo.Visible = False
        If Not _storeIsSlahiaForm Then colSlahiaDate.Visible = False
    End Sub
    Private Sub StockValueDefaultsForOldLayout()
        ' Resetting for an older layout hides the secondary columns and then shows the core ones.
        For Each gridColumn As GridColumn In {colItemCode, colDefultItemBarcode, colItemCategory, colItemGroup, colItemAltasnef, colStoreMelsavelHajez, colItemSar, colItemSarJ, colItemSarJJ, colItemJardKmia}
            gridColumn.Visible = False
        Next

        For Each gridColumn As GridColumn In {colItemID, colItemName, colStoreName, colDefultUnitName, colItemMelsavel}
            gridColumn.Visible = True
        Next

        ' Cost columns are shown when there is no user row or ShowSarPay is nonzero. The store
        ' purchase cost still depends on its own flag.
        If IsNothing(UserDr) OrElse UserDr("ShowSarPay") <> 0 Then
            colItemCost.Visible = True
            colItemQema.Visible = True
            colLastStorePurchaseCost.Visible = _showStorePurchaseCost
        End If
        If Not IsNothing(ProgDr) AndAlso OBJ.ToDec(ProgDr("SystemEdit_Car"), Nothing) = 1D Then
            colCarIDNo.Visible = True
        End If
    End Sub
End Class
