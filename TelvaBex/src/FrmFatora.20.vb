Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports DevExpress.Data.Filtering
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports VelratoSysCon.CRUD
Imports TelvaBex.Class_Automation

Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Imports DevExpress.XtraReports.UI.Frames
Imports DevExpress.XtraReports.UI.Scripts
Imports DevExpress.XtraReports.UI.Shapes
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Data
Imports System.Drawing
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList
Imports PrivaFen.MPrivaFen

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ' ---- Entry point: click glyphs on the rows ------------------------------

    ' A left click on a row glyph opens the dimensions or deletes the line.
    Private Sub GridView1_EntryDeleteMouseDown(
            sender As Object, e As MouseEventArgs) Handles GridView1.MouseDown
        If e.Button = MouseButtons.Left AndAlso _entryRowReady AndAlso
           Not IsDisposed AndAlso Not Disposing Then
            Dim handle As Integer = 0
            Dim kind As EntryGlyphKind = EntryGlyphAt(e.Location, handle)
            If handle >= 0 Then
                ' Marking the click handled keeps the grid from focusing or editing the cell under
                ' the glyph.
                DXMouseEventArgs.GetMouseArgs(e).Handled = True
                Select Case kind
                    Case EntryGlyphKind.Marble
                        If Not HasPendingItemEntry() AndAlso
                           BarMarbleDimensions.Enabled Then
                            Try
                                ' Deferred so the dialog opens after the grid has finished its own
                                ' mouse handling. BeginInvoke throws if the handle is gone, and
                                ' the click is then dropped.
                                BeginInvoke(
                                    Sub()
                                        EntryOpenMarbleAt(handle)
                                    End Sub)
                            Catch
                            End Try
                        End If
                    Case EntryGlyphKind.Delete
                        If EntryCanDeleteLines() AndAlso
                           Not HasPendingItemEntry() Then
                            Try
                                BeginInvoke(
                                    Sub()
                                        EntryDeleteLineAt(handle)
                                    End Sub)
                            Catch
                            End Try
                        End If
                End Select
            End If
        End If
    End Sub

    ' Focus the row and open the dimensions dialog for it.
    Private Sub EntryOpenMarbleAt(rowHandle As Integer)
        ' The click was deferred, so the row handle is checked again; the row may have been
        ' deleted or the button hidden in the meantime.
        If Not IsDisposed AndAlso Not Disposing AndAlso
           rowHandle >= 0 AndAlso rowHandle < GridView1.DataRowCount AndAlso
           EntryMarbleButtonShown() Then
            ' MarbleDimensionsClick gets no arguments, so it is given the row through the focus.
            GridView1.FocusedRowHandle = rowHandle
            MarbleDimensionsClick(Nothing, Nothing)
        End If
    End Sub


    ' ---- Tooltips ------------------------------------------------------------

    ' Tooltips over the glyphs.
    Private Sub InvoiceGridToolTip_GetActiveObjectInfo(
            sender As Object, e As ToolTipControllerGetActiveObjectInfoEventArgs) _
            Handles InvoiceGridToolTipController.GetActiveObjectInfo
        Dim handle As Integer = 0
        If e.SelectedControl Is GridControl1 Then
            Select Case EntryGlyphAt(e.ControlMousePosition, handle)
                Case EntryGlyphKind.Marble
                    ' The key differs per row and glyph, so moving between glyphs refreshes the
                    ' tooltip instead of keeping the old one.
                    e.Info = New ToolTipControlInfo(handle.ToString(CultureInfo.InvariantCulture) & ":marble",
                                                    "المقاسات والمصنعيات")
                Case EntryGlyphKind.Delete
                    ' When lines cannot be deleted, Info stays empty and no tooltip shows.
                    If EntryCanDeleteLines() Then
                        e.Info = New ToolTipControlInfo(handle.ToString(CultureInfo.InvariantCulture) & ":delete",
                                                        "حذف البند")
                    End If
            End Select
        End If
    End Sub

    ' Show the "delete line" entry only when lines may be deleted and a
    ' data row is focused.
    Private Sub EntryRow_PopupMenu1BeforePopup(
            sender As Object, e As System.ComponentModel.CancelEventArgs) _
            Handles PopupMenu1.BeforePopup
        If BarDeleteInvoiceLine IsNot Nothing Then
            BarDeleteInvoiceLine.Visibility =
                    If(EntryCanDeleteLines() AndAlso GridView1.FocusedRowHandle >= 0,
                       BarItemVisibility.Always, BarItemVisibility.Never)
        End If
    End Sub

    ' ---- Data rendering ----------------------------------------------------

    Private Function PermitLinkedToOrderRepeatsAsNewLine() As Boolean
        ' Only form types 15 and 16 qualify, and only while this form is the active target of an
        ' existing order link on this sheet with at least one source document.
        If (FormType_Number = 15 OrElse FormType_Number = 16) Then
            ' Read once into a local, so every check below sees the same snapshot.
            Dim os = _orderWfSnapshot
            If os IsNot Nothing AndAlso os.Active AndAlso os.Exists AndAlso
               os.SheetID = OrderWfSheet AndAlso
               os.Role = VelratoOrderStripRole.Target AndAlso
               os.SourceDocuments.Count > 0 Then
                Return True
            End If
        End If
        Return False
    End Function
    Private Sub GridView1_EntryRowCustomDrawCell(
            sender As Object, e As RowCellCustomDrawEventArgs) Handles GridView1.CustomDrawCell
        If e.RowHandle <> GridControl.NewItemRowHandle Then
            If e.RowHandle >= 0 AndAlso ReferenceEquals(e.Column, colEntrySave) Then
                ' Data rows draw the delete glyph in the save column.
                EntryDrawDeleteGlyph(e)
            End If
        Else
            ' While the save button is hidden the new row shows no text.
            If _entrySaveHiding Then
                ' Exit skips the tint and the re-lay check below while the button is hidden.
                e.DisplayText = String.Empty
                Exit Sub
            End If
            ' The new row is painted in the entry tint with the rows' font,
            ' vertically centered.
            e.Appearance.BackColor = _entryRowTint
            e.Appearance.Options.UseBackColor = True
            Dim rowFont As Font = GridView1.Appearance.Row.Font
            If rowFont IsNot Nothing Then
                e.Appearance.Font = rowFont
                e.Appearance.Options.UseFont = True
            End If
            e.Appearance.TextOptions.VAlignment = VertAlignment.Center
            e.Appearance.Options.UseTextOptions = True
            e.DisplayText = String.Empty
            If e.Column Is colGridIndex Then
                ' The row number previews the next line's position, so 4 lines show "5". When
                ' ChSkipAddKmia is checked, the fixed label shows instead.
                e.DisplayText = If(ChSkipAddKmia.Checked, "تكرار", (GridView1.DataRowCount + 1).ToString(CultureInfo.InvariantCulture))
            ElseIf Not _cashierEntryPreviewSuppressed AndAlso
                   Not _entryItemSpansBarcode AndAlso
                   e.Column Is EntryItemFirstColumn() AndAlso
                   OBJ.ToDec(ItemID.Text, Nothing) <> 0 Then
                ' Show the chosen item's number in the first item column.
                e.DisplayText = EntryItemNumberText()
            ElseIf Not _cashierEntryPreviewSuppressed AndAlso
                   _entryItemInBar AndAlso
                   e.Column Is colItemName AndAlso
                   OBJ.ToDec(ItemID.Text, Nothing) <> 0 Then
                ' Show the chosen item's name in the item-name column.
                e.DisplayText = ItemName.Text
            End If
            ' A cell drawn at other bounds than last laid out queues a re-lay.
            Dim laidBounds As Rectangle
            ' Only one placement is queued at a time.
            If _entryRowReady AndAlso Not _entryPlaceQueued Then
                If _entryLastCells.TryGetValue(e.Column, laidBounds) Then
                    If laidBounds <> e.Bounds Then QueueEntryRowPlacement()
                ElseIf _entryRowHidden AndAlso EntryRowWanted() Then
                    QueueEntryRowPlacement()
                End If
            End If
        End If
    End Sub

    ' ---- Row indicator of the new row ----------------------------------------

    ' The new row's indicator is drawn empty, without image or text.
    Private Sub GridView1_EntryRowCustomDrawRowIndicator(
            sender As Object, e As RowIndicatorCustomDrawEventArgs) _
            Handles GridView1.CustomDrawRowIndicator
        If e.RowHandle = GridControl.NewItemRowHandle AndAlso _entryRowReady Then
            e.Info.ImageIndex = -1
            e.Info.DisplayText = String.Empty
            ' The cell is drawn from the emptied info, and Handled stops the default drawing from
            ' adding the image and text back.
            e.Painter.DrawObject(e.Info)
            e.Handled = True
        End If
    End Sub

    ' ---- Row-content tracking ----------------------------------------------

    ' Column layout changes re-queue the entry row's state.
    Private Sub EntryRow_ColumnsChanged(sender As Object, e As EventArgs)
        QueueEntryRowState()
    End Sub

    ' Tracks the chosen item: remembers the typed text, re-lays and repaints
    ' the new row, and in barcode mode (re)starts the barcode lookup timer.
    Private Sub EntryItem_ItemIDChanged(sender As Object, e As EventArgs)
        If _entryRowReady AndAlso Not IsDisposed AndAlso Not Disposing Then
            ' itemNow is True when no item is chosen.
            Dim itemNow As Object = OBJ.ToDec(ItemID.Text, Nothing) = 0
            _entryItemFresh = Not itemNow
            _entryLoadedBoxText = If(CBool(itemNow), String.Empty,
                                     If(EntryTypedText(), String.Empty).Trim())
            ' A placement is queued only when the empty or chosen state differs from
            ' _entryItemEmpty.
            If itemNow <> _entryItemEmpty Then QueueEntryRowPlacement()
            If Not _entryItemInBar Then GridView1.InvalidateRow(GridControl.NewItemRowHandle)
            If CBool(itemNow) OrElse Sheet_ChFatoraBarcode <> 1 Then
                ' No item or no barcode mode: no lookup is pending.
                If _entryBarcodeTimer IsNot Nothing Then _entryBarcodeTimer.Stop()
            Else
                ' Every change restarts the timer, so quick successive
                ' changes lead to a single lookup.
                If _entryBarcodeTimer Is Nothing Then
                    ' The timer is created once with a single Tick handler. A lookup starts only
                    ' after 350 ms with no further change.
                    _entryBarcodeTimer = New System.Windows.Forms.Timer With {.Interval = 350}
                    AddHandler _entryBarcodeTimer.Tick, AddressOf EntryBarcodeTimer_Tick
                End If
                _entryBarcodeTimer.Stop()
                _entryBarcodeTimer.Start()
            End If
        End If
    End Sub

    ' Looks up the chosen item's barcode once the timer fires, unless it is
    ' already remembered or found on an existing line.
    Private Sub EntryBarcodeTimer_Tick(sender As Object, e As EventArgs)
        ' Stopped first so one restart gives exactly one tick.
        _entryBarcodeTimer.Stop()
        If Not IsDisposed AndAlso Not Disposing Then
            Dim itemNow As Long = OBJ.ToDec(ItemID.Text, Nothing)
            ' A lookup is skipped when the barcode is remembered or found on a line; the grid scan
            ' also fills the memo.
            If itemNow <> 0 AndAlso Not _entryBarcodeMemo.ContainsKey(itemNow) AndAlso
               EntryBarcodeFromLines(itemNow) Is Nothing Then
                EntryReadBarcodeAsync(itemNow)
            End If
        End If
    End Sub

    ' The barcode of the first line (of at most 3000) that carries the item;
    ' it is remembered for later.
    Private Function EntryBarcodeFromLines(forItemNo As Long) As String
        ' At most the first 3000 lines are scanned, and later ones fall through to the async read.
        ' With no lines the loop does not run.
        For j As Integer = 0 To Math.Min(GridView1.DataRowCount, 3000) - 1
            If CLng(OBJ.ToDec(GridView1.GetRowCellValue(j, colItemID), Nothing)) = forItemNo Then
                Dim line As String = Convert.ToString(
                    GridView1.GetRowCellValue(j, colDefultItemBarcode),
                    CultureInfo.InvariantCulture)
                ' Blank barcodes are passed over and the scan goes on.
                If Not String.IsNullOrWhiteSpace(line) Then
                    _entryBarcodeMemo(forItemNo) = line.Trim()
                    Return line.Trim()
                End If
            End If
        Next
        Return Nothing
    End Function

    ' The text shown in the new row's first item column: the item's number,
    ' or in barcode mode its known barcode, or a typed all-digit code that is
    ' neither the number nor part of the item's name.
    Private Function EntryItemNumberText() As String
        Dim idNow As Long = OBJ.ToDec(ItemID.Text, Nothing)
        If idNow = 0 Then Return String.Empty
        If Sheet_ChFatoraBarcode <> 1 Then Return idNow.ToString(CultureInfo.InvariantCulture)
        Dim code As String = Nothing
        If _entryBarcodeMemo.TryGetValue(idNow, code) Then Return code
        Dim typed As String = EntryTypedText().Trim
        Dim itemText As String = If(ItemName.Text, String.Empty)
        ' A typed code shows only with at least 4 characters, all digits, differing from the item
        ' number and not found in the item name. For item 12 named "Tile 60x60", "6290" shows,
        ' while "12" and "60" do not.
        If typed.Length >= 4 AndAlso typed.All(Function(ch) Char.IsDigit(ch)) AndAlso
           Not String.Equals(typed, idNow.ToString(CultureInfo.InvariantCulture), StringComparison.Ordinal) AndAlso
           itemText.IndexOf(typed, StringComparison.CurrentCultureIgnoreCase) < 0 Then
            Return typed
        End If
        Return String.Empty
    End Function

    ' Focusing the new row moves the focus back to the last data row and the
    ' barcode box.
    Private Sub EntryRow_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs)
        If e.FocusedRowHandle = GridControl.NewItemRowHandle AndAlso
           Not IsDisposed AndAlso Not Disposing Then
            ' Deferred so it runs after the grid's own focus handling.
            Try
                BeginInvoke(Sub()
                                If Not IsDisposed AndAlso Not Disposing Then
                                    Dim last As Integer = GridView1.DataRowCount - 1
                                    ' Something else may have moved the focus before this ran.
                                    If GridView1.FocusedRowHandle = GridControl.NewItemRowHandle Then
                                        ' Integer.MinValue is DevExpress's invalid row handle, so
                                        ' no row is focused when there are no data rows.
                                        GridView1.FocusedRowHandle = If(last >= 0, last, Integer.MinValue)
                                    End If
                                    If ItemBarcode.CanFocus Then ItemBarcode.Select()
                                End If
                            End Sub)
            Catch
            End Try
        End If
    End Sub

    ' ---- The new row never becomes a real row --------------------------------

    ' How many times a new row was started (and cancelled).
    Friend ReadOnly Property EntryRowNewRowAttempts As Integer
        Get
            Return _entryRowNewRowAttempts
        End Get
    End Property

    ' A new row started in the grid is counted and cancelled at once.
    Private Sub EntryRow_InitNewRow(sender As Object, e As InitNewRowEventArgs)
        ' The attempt is counted even if the cancel below fails.
        _entryRowNewRowAttempts += 1
        Try
            ' Cancelling keeps the grid's own new row from ever holding data.
            GridView1.CancelUpdateCurrentRow()
        Catch
        End Try
    End Sub

    ' Down on the last data row moves the focus to the barcode box.
    Private Sub EntryRow_GridKeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Down AndAlso _entryRowReady AndAlso Not _entryItemInBar AndAlso
           Not GridView1.IsEditing AndAlso GridView1.FocusedRowHandle >= 0 AndAlso
           GridView1.FocusedRowHandle = GridView1.DataRowCount - 1 AndAlso
           ItemBarcode.CanFocus Then
            e.Handled = True
            ItemBarcode.Select()
        End If
    End Sub

    ' Up in the empty item boxes moves the focus to the last data row.
    Private Sub EntryRow_ItemBoxKeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Up AndAlso _entryRowReady AndAlso Not _entryItemInBar AndAlso
           ItemBarcode.Text.Length = 0 AndAlso OBJ.ToDec(ItemID.Text) = 0 AndAlso
           GridView1.DataRowCount <> 0 Then
            e.Handled = True
            ' The grid takes focus first so the row change below is made in the focused grid.
            GridView1.Focus()
            GridView1.FocusedRowHandle = GridView1.DataRowCount - 1
        End If
    End Sub

    ' Entering the item boxes brings the entry row into view.
    Private Sub EntryRow_ItemBoxEnter(sender As Object, e As EventArgs)
        If _entryRowReady AndAlso Not _entryItemInBar AndAlso
           Not _entryRowHidden Then
            EnsureEntryRowVisible()
            QueueEntryRowPlacement()
        End If
    End Sub

    '=================================================================
    ' ── Elastic width of the header panels ──
    '=================================================================

    ' Turns a control's repainting off or on.
    Private Shared Sub SetRedraw(control As Control, enabled As Boolean)
        ' Reading Handle would create the handle, so a control without one is left alone; there is
        ' nothing painted to suppress yet.
        If control.IsHandleCreated Then
            ' WM_SETREDRAW takes 1 to turn painting on and 0 to turn it off.
            ' Where user32 is not there (Mono) painting is simply not suppressed.
            Try
                SendMessage(control.Handle, WM_SETREDRAW, If(enabled, New IntPtr(1), IntPtr.Zero), IntPtr.Zero)
            Catch ex As EntryPointNotFoundException
            Catch ex As DllNotFoundException
            End Try
        End If
    End Sub

    Private Sub ElasticLayout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' These handlers do nothing until StartElasticLayout sets _elasticReady.
        AddHandler PanelTop.SizeChanged, AddressOf ElasticLayout_HostResized
        AddHandler XtraTabControl1.SelectedPageChanged, AddressOf ElasticLayout_PageChanged
    End Sub

    Friend Sub StartElasticLayout()
        If Not _elasticReady AndAlso Not IsDisposed AndAlso Not Disposing Then
            _elasticReady = True
            BuildElasticLayout()
            ' The first pass runs even when the extra width matches the last value.
            _elasticForce = True
            RunElasticLayout()
        End If
    End Sub

    ' Which containers widen and which of their controls stretch or stay
    ' anchored.
    Private Sub BuildElasticLayout()
        ' 96 dpi is scale 1.0, and 144 dpi gives 1.5.
        Dim scale As Double = DeviceDpiOf(Me) / 96
        ' The baseline is GroupControl11's width when the layout is built. Before it has a size,
        ' 1013 px scaled by DPI is used, for example 1520 at 150%.
        _elasticDesignWidth = If(GroupControl11.Width > 0, GroupControl11.Width, CInt(ElasticDesignWidth * scale))
        _elastic = New VelratoInvoiceElasticLayout(scale)
        _elasticSpecs = New List(Of VelratoInvoiceElasticLayout.Spec)
        _elasticSpecs.Add(New VelratoInvoiceElasticLayout.Spec(GroupControl11).Stretch(New Control() {TreeName, StoreName, GroupTree2}).Nest(GroupTree2, New VelratoInvoiceElasticLayout.Spec(GroupTree2).Stretch(New Control() {TreeName_2})))
        _elasticSpecs.Add(New VelratoInvoiceElasticLayout.Spec(SidePanelRight).Stretch(New Control() {FatoraType, FatoraTalabyaType, FatoraSarType, FatoraNote, ProjectName, TreeCostName, CurrName}).Anchored(New Control() {GroupControl13, GroupControl14, GroupButton}).WideChild(GroupHotel, New VelratoInvoiceElasticLayout.Spec(GroupHotel).Stretch(New Control() {GroupHotelDetails})))
        _elasticSpecs.Add(New VelratoInvoiceElasticLayout.Spec(GroupControl2).Stretch(New Control() {FatoraDetailsNote, AltasnefFatora, ReminderNote}))
        _elasticSpecs.Add(New VelratoInvoiceElasticLayout.Spec(GroupStore).Stretch(New Control() {FromStoreName, ToStoreName, FromTreeCostName, ToTreeCostName, FromStoreAmen, ToStoreAmen, StoreFatoraNote}))
        _elasticSpecs.Add(New VelratoInvoiceElasticLayout.Spec(GroupControl12).Stretch(New Control() {GarmetraAmalName}).WideChild(GroupEntaj, New VelratoInvoiceElasticLayout.Spec(GroupEntaj).Stretch(New Control() {EntajStoreName, EntajItemName, FatoraTotalMasrof})))
        _elasticSpecs.Add(New VelratoInvoiceElasticLayout.Spec(GroupControlLegacyLink).Stretch(New Control() {FatoraGarmetraPayShraName, FatoraPayShraName}))
        For Each spec As VelratoInvoiceElasticLayout.Spec In _elasticSpecs
            HookElasticVisibility(spec)
        Next
    End Sub

    ' A child shown or hidden forces a new pass.
    Private Sub HookElasticVisibility(spec As VelratoInvoiceElasticLayout.Spec)
        ' Only direct children are hooked, and wide and nested specs are walked recursively. This
        ' runs only once, because StartElasticLayout builds the layout only while _elasticReady is
        ' false.
        For Each child As Control In spec.Container.Controls
            AddHandler child.VisibleChanged, AddressOf ElasticLayout_Changed
        Next
        For Each wideSpec As VelratoInvoiceElasticLayout.Spec In spec.Wide.Values
            HookElasticVisibility(wideSpec)
        Next
        For Each innerSpec As VelratoInvoiceElasticLayout.Spec In spec.Inner.Values
            HookElasticVisibility(innerSpec)
        Next
    End Sub

    Private Sub ElasticLayout_HostResized(sender As Object, e As EventArgs)
        If _elasticReady Then
            QueueElasticLayout()
        End If
    End Sub

    Private Sub ElasticLayout_PageChanged(sender As Object, e As EventArgs)
        If _elasticReady Then
            ' A page switch lays out at once and with force; a plain host resize only queues an
            ' unforced pass.
            _elasticForce = True
            RunElasticLayout()
        End If
    End Sub

    Private Sub ElasticLayout_Changed(sender As Object, e As EventArgs)
        If _elasticReady Then
            ' A child shown or hidden can change the layout at an unchanged width, so the pass
            ' must be forced.
            _elasticForce = True
            QueueElasticLayout()
        End If
    End Sub

    ' A burst of requests folds into one deferred pass.
    Private Sub QueueElasticLayout()
        ' At most one pass is pending at a time, and BeginInvoke needs a created handle.
        If Not _elasticQueued AndAlso _elasticReady AndAlso Not IsDisposed AndAlso
           Not Disposing AndAlso IsHandleCreated Then
            _elasticQueued = True
            Try
                BeginInvoke(Sub()
                                ' The flag is cleared before the pass runs, so a request made
                                ' during the pass queues a new one instead of being lost.
                                _elasticQueued = False
                                If Not IsDisposed AndAlso Not Disposing Then
                                    RunElasticLayout()
                                End If
                            End Sub)
            Catch
                ' BeginInvoke throws without a usable handle; clearing the flag keeps later
                ' requests from being blocked for good.
                _elasticQueued = False
            End Try
        End If
    End Sub

    ' The width beyond the design width; a few pixels of slack count as none.
    Private Function ElasticExtra(hostWidth As Integer) As Integer
        ' An unsized host (zero or negative width) never widens anything.
        If hostWidth <= 0 Then Return 0
        Dim scale As Double = DeviceDpiOf(Me) / 96
        Dim spare As Integer = hostWidth - _elasticDesignWidth
        ' Spare width up to 6 px, scaled by DPI, is ignored. At 96 dpi with a design width of
        ' 1013, a host of 1018 gives 0 and a host of 1030 gives 17. At 150% the threshold is 9 px.
        Return If(spare <= CInt(6 * scale), 0, spare)
    End Function

    Friend ReadOnly Property ElasticLayoutReady As Boolean
        Get
            Return _elasticReady
        End Get
    End Property

    ' Puts every control back to its design layout and holds further passes
    ' until ReleaseElasticLayoutHold.
    Friend Sub RevertElasticLayout()
        If _elasticReady AndAlso _elastic IsNot Nothing Then
            Try
                ' Each revert adds one hold, and RunElasticLayout does nothing while any hold is
                ' left. Every revert therefore needs its own ReleaseElasticLayoutHold; only a
                ' failure resets the count to 0.
                _elasticHoldDepth += 1
                SetRedraw(PanelTop, False)
                Try
                    _elastic.RevertAll()
                Finally
                    SetRedraw(PanelTop, True)
                    PanelTop.Invalidate(True)
                End Try
                ' -1 never equals a computed extra width, and with the force flag the next pass
                ' after the hold is released runs in full.
                _elasticLastTop = -1
                _elasticForce = True
            Catch ex As Exception
                DisableElasticLayout(ex, "FrmFatora.RevertElasticLayout")
            End Try
        End If
    End Sub

    Friend Sub ReleaseElasticLayoutHold()
        If _elasticHoldDepth > 0 Then
            _elasticHoldDepth -= 1
            If _elasticHoldDepth <= 0 Then
                _elasticForce = True
                QueueElasticLayout()
            End If
        End If
    End Sub

    ' A failure turns the elastic layout off and is reported.
    Private Sub DisableElasticLayout(ex As Exception, where As String)
        _elasticReady = False
        _elasticHoldDepth = 0
        Try
            VelratoFailureDiagnostics.Capture(ex, where, "", Nothing)
        Catch
        End Try
    End Sub

    Friend Sub RunElasticLayout()
        If _elasticReady AndAlso _elasticHoldDepth <= 0 AndAlso Not _elasticRunning AndAlso
           _elastic IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing Then
            Dim force As Boolean = _elasticForce
            _elasticForce = False
            Dim extra As Integer = ElasticExtra(PanelTop.Width)
            ' A last width of -1, set after a revert, counts as 0 here.
            Dim prev As Integer = Math.Max(_elasticLastTop, 0)
            ' Nothing spare, nothing widened before and no delta left means the design layout
            ' already stands, so the pass is skipped.
            If extra = 0 AndAlso prev = 0 AndAlso Not _elastic.HasDelta() Then
                _elasticLastTop = 0
                Exit Sub
            End If
            If Not force AndAlso extra = _elasticLastTop Then Exit Sub
            ' _elasticRunning blocks re-entry: the resize and visibility events raised by the
            ' moves below would otherwise start a nested pass over the same specs.
            _elasticRunning = True
            Try
                ' A dry run first finds out whether anything would move.
                _elastic.DryRun = True
                _elastic.Changed = False
                Try
                    For Each spec In _elasticSpecs
                        _elastic.ApplyContainer(spec, extra)
                    Next
                Finally
                    _elastic.DryRun = False
                End Try
                ' The width is recorded even when nothing would move, so the next unforced pass at
                ' the same width stops at the check above.
                _elasticLastTop = extra
                If Not _elastic.Changed Then Exit Sub
                ' The real moves run with painting off and every container's
                ' layout suspended, then all is resumed and repainted once.
                SetRedraw(PanelTop, False)
                PanelTop.SuspendLayout()
                Try
                    For Each spec In _elasticSpecs
                        spec.Container.SuspendLayout()
                    Next
                    Try
                        For Each spec In _elasticSpecs
                            _elastic.ApplyContainer(spec, extra)
                        Next
                    Finally
                        For Each spec In _elasticSpecs
                            spec.Container.ResumeLayout(False)
                        Next
                    End Try
                Finally
                    ' Containers resume without a layout pass; PanelTop lays out only when the
                    ' extra width differs from the last applied one. For example, going from 0 to
                    ' 40 triggers it, but a forced pass at the same 40 does not.
                    PanelTop.ResumeLayout(extra <> prev)
                    SetRedraw(PanelTop, True)
                    PanelTop.Invalidate(True)
                End Try
            Catch ex As Exception
                ' After a failure _elasticReady is false, so every handler and queued pass becomes
                ' a no-op.
                DisableElasticLayout(ex, "FrmFatora.RunElasticLayout")
            Finally
                _elastic.DryRun = False
                _elasticRunning = False
            End Try
        End If
    End Sub

    '=================================================================
    ' ── Lower totals ──
    '=================================================================
    Private Sub TotalsLayout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler GroupTotal.SizeChanged, AddressOf Totals_Changed
        AddHandler LabelBottom.TextChanged, AddressOf Totals_Changed
        AddHandler LabelSysCurrName.TextChanged, AddressOf Totals_Changed
        AddHandler TxtUserKhazenaQema.VisibleChanged, AddressOf Totals_Changed
        AddHandler TxtUserKhazenaQema.TextChanged, AddressOf Totals_Changed
        ' Percentage boxes go to their own handler instead of the plain re-arrange.
        AddHandler CurrAlkhasmNisba.TextChanged, AddressOf Totals_PercentChanged
        AddHandler AddSarNisba.TextChanged, AddressOf Totals_PercentChanged
        ' The net amount follows the skin's colors.
        ApplyTotalsNetTint()
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf Totals_SkinChanged
        ' The default look-and-feel is shared and outlives the form. Its event would keep the form
        ' referenced and call it after disposal unless the handler is removed.
        AddHandler Disposed, Sub() RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf Totals_SkinChanged
        ' The fonts in _totalsNetFonts belong to this form and are released with it.
        AddHandler Disposed, AddressOf Totals_DisposeFonts
        InstallItemCountSummary()
    End Sub
    Private Sub Totals_DisposeFonts(sender As Object, e As EventArgs)
        For Each f In _totalsNetFonts.Values
            f.Dispose()
        Next
        _totalsNetFonts.Clear()
    End Sub
    Private Sub ApplyTotalsNetTint()
        ' The tint is the window color moved 18% toward the success color, so it stays close to
        ' the skin's background.
        Dim tint = VelratoWorkspaceThemeHelper.Blend(
            VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.18F)
        VelratoWorkspaceThemeHelper.ApplySemanticBackground(CurrFatoraAlsafy, tint)
        ' Read-only, the box keeps the tinted surface and its normal text color.
        CurrFatoraAlsafy.Properties.AppearanceReadOnly.BackColor = VelratoWorkspaceThemeHelper.GetSemanticSurface(tint)
        CurrFatoraAlsafy.Properties.AppearanceReadOnly.ForeColor = CurrFatoraAlsafy.Properties.Appearance.ForeColor
        CurrFatoraAlsafy.Properties.AppearanceReadOnly.Options.UseBackColor = True
        CurrFatoraAlsafy.Properties.AppearanceReadOnly.Options.UseForeColor = True
    End Sub
    Private Sub Totals_SkinChanged(sender As Object, e As EventArgs)
        ' Skin changes are global and can arrive while the form is closing.
        If Not IsDisposed AndAlso Not Disposing Then ApplyTotalsNetTint()
    End Sub
    ' Size, text and visibility changes re-arrange the totals.
    Private Sub Totals_Changed(sender As Object, e As EventArgs)
        ArrangeTotals()
    End Sub

End Class
