Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.IO.Pipes
Imports System.Security.AccessControl
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Linq
Imports DevExpress.XtraGrid
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraBars.Docking2010
Imports System.Drawing.Text
Imports Bunifu.Framework.Lib
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonPanel
Imports System.Runtime.CompilerServices
Imports System.Management
Imports DevExpress.XtraReports.Design
Imports DevExpress.Spreadsheet
Imports DevExpress.DataAccess.Native.ObjectBinding
Imports System.Net.Http
Imports Telegram.Bot
Imports TelvaBex.DataSet1TableAdapters
Imports Tesseract


Partial Public Class FrmFatora
    Inherits XtraForm

    ' ===== Entry tip (تلميح خطوات الإدخال) ===================================
    ' Stops and releases the tip's timer and hides the tip.
    Private Sub HideEntryTip()
        ' The timer is stopped before disposal and cleared, so a second call has nothing left to
        ' stop.
        If _entryTipTimer IsNot Nothing Then
            _entryTipTimer.Stop()
            _entryTipTimer.Dispose()
            _entryTipTimer = Nothing
        End If
        ' The panel is not touched once the form is disposed.
        If Not IsDisposed Then EntryTipPanel.Visible = False
    End Sub
    ' The user closing the tip hides it early.
    Private Sub BtnEntryTipClose_Click(sender As Object, e As EventArgs) Handles BtnEntryTipClose.Click
        HideEntryTip()
    End Sub

    ' ===== Side panel fold (`GroupControlSide`) ───────────────────────────────
    ' `GroupControlSide` (the invoice-entry toolbox hosting `PanelItemBoxHost`) can
    ' fold to a thin vertical rail so the item grid gets the full width. The user's
    ' fold choice is remembered per [UserID, DocumentType].
    ' `SetSidePanelFolded` is the single owner of the fold/unfold display states: it
    ' collapses/expands `GroupControlSide`, shows its restore rail, re-hosts the item
    ' box and optionally persists the choice.
    Friend Sub SetSidePanelFolded(folded As Boolean, Optional remember As Boolean = True)
        ' Only applies once the entry placement is active.
        If Not _entryPlacementActive OrElse IsDisposed OrElse Disposing Then Exit Sub
        ' The state is stored first because EnsureItemBoxHosted reads _sidePanelFolded to choose
        ' the host.
        _sidePanelFolded = folded
        ' The toolbox and its thin rail are mutually exclusive: exactly one shows.
        GroupControlSide.Visible = Not folded
        PanelSidePanelRail.Visible = folded
        If _entryItemInBar Then
            ' Restore the item box hosting now that the toolbox edge changed.
            EnsureItemBoxHosted()
        Else
            ' InGrid: collapse the entry strip.
            EntryBar.Visible = False
        End If
        If remember Then
            ' The fold is normal interaction state, so plain try/catch persistence.
            Try
                Dim ctx As String = SidePanelFoldContextKey
                ' When SidePanelFoldWriter is set, it receives the choice instead of the database
                ' write.
                If SidePanelFoldWriter Is Nothing Then
                    VelratoInvoiceSidePanelPreferences.WriteFold(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(TelvaBexModule.User, Nothing)), CLng(DocumentType_Sheet), ctx, folded)
                Else
                    SidePanelFoldWriter.Invoke(ctx, folded)
                End If
            Catch ex As Exception
                ' A failed save leaves the fold applied on screen; only the remembered choice is
                ' lost.
                FrmVelratoErrorDetails.ShowFailureWithSeverity(
                    "تعذر حفظ اختيارك لطيّ اللوح.",
                    ex,
                    "FrmFatora.SetSidePanelFolded", Me,
                    "تعذر حفظ اختيارك لطيّ اللوح: " & ex.Message,
                    MessageBoxIcon.Exclamation, "")
            End Try
        End If
    End Sub

    ' A click on the toolbox's fold button lands in `CustomButtonClick` with the
    ' clicked button.
    Private Sub SideFoldButton_Click(sender As Object, e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles GroupControlSide.CustomButtonClick
        ' CustomButtonClick fires for every custom button on the group. Only SideFoldButton folds
        ' it.
        If ReferenceEquals(e.Button, SideFoldButton) Then FoldSidePanelByUser(True)
    End Sub
    Private Sub BtnSidePanelRail_Click(sender As Object, e As EventArgs) Handles BtnSidePanelRail.Click
        FoldSidePanelByUser(False)
    End Sub
    ' The rail's vertical caption is palette-owned (not the DevExpress button's
    ' hot-tracking default), so it tracks the same blend yet tints on hover;
    ' BtnSidePanelRail_Paint draws it rotated along the rail.
    Friend Function RailCaptionColor() As Color
        Return VelratoWorkspaceThemeHelper.GetTextColor(If(_railHot, VelratoWorkspaceThemeHelper.HotTrackedColor, VelratoWorkspaceThemeHelper.GetSurfaceColor(BtnSidePanelRail)))
    End Function
    Private Sub BtnSidePanelRail_HotOn(sender As Object, e As EventArgs) Handles BtnSidePanelRail.MouseEnter
        _railHot = True
        BtnSidePanelRail.Invalidate()
    End Sub
    Private Sub BtnSidePanelRail_HotOff(sender As Object, e As EventArgs) Handles BtnSidePanelRail.MouseLeave
        _railHot = False
        BtnSidePanelRail.Invalidate()
    End Sub
    Private Sub BtnSidePanelRail_Paint(sender As Object, e As PaintEventArgs) Handles BtnSidePanelRail.Paint
        Dim b As SimpleButton = BtnSidePanelRail
        Dim s As Double = DeviceDpiOf(b) / 96
        ' The caption starts below the button's top area, scaled by DPI. At 96 DPI the top is 16 +
        ' 12 = 28 px and the bottom inset is 8. At 144 DPI (s = 1.5) they are 24 + 18 = 42 px and
        ' 12.
        Dim contentTop As Integer = CInt(16 * s) + CInt(12 * s)
        Dim textRect As New Rectangle(0, contentTop, b.ClientSize.Width, b.ClientSize.Height - contentTop - CInt(8 * s))
        ' On a rail too small for a readable caption, nothing is drawn.
        If textRect.Width < 10 OrElse textRect.Height < 20 Then Exit Sub
        Using sb As New SolidBrush(RailCaptionColor())
            ' With right-to-left direction, Near anchors the caption at the right end of the
            ' rotated line, which after the turn is the top of the rail.
            Using sf As New StringFormat(StringFormatFlags.DirectionRightToLeft Or StringFormatFlags.NoWrap)
                Using f As New Font(b.Font.FontFamily, b.Font.SizeInPoints + 1, FontStyle.Regular, GraphicsUnit.Point)
                    sf.LineAlignment = StringAlignment.Center
                    sf.Alignment = StringAlignment.Near
                    ' The graphics state is saved so the translation, rotation and text hint do
                    ' not carry over to anything painted after the caption.
                    Dim state As Drawing2D.GraphicsState = e.Graphics.Save()
                    Try
                        e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
                        ' Rotating -90 degrees about the centre turns the text to run along the
                        ' rail's length, reading from bottom to top.
                        e.Graphics.TranslateTransform(textRect.Left + textRect.Width / 2, textRect.Top + textRect.Height / 2)
                        e.Graphics.RotateTransform(-90)
                        ' Width and height are swapped because, after the turn, the rail's height
                        ' is the length the caption can use.
                        Dim rr As New RectangleF(-textRect.Height / 2, -textRect.Width / 2, textRect.Height, textRect.Width)
                        e.Graphics.DrawString(b.Text, f, sb, rr, sf)
                    Finally
                        e.Graphics.Restore(state)
                    End Try
                End Using
            End Using
        End Using
    End Sub
    ' One user-initiated fold gesture (fold button or rail click): put the fold
    ' state through the single owner, then refit the expense panel through
    ' ApplyInvoiceExpensePanelHeight ONLY when it is already built (_expenseSplitter
    ' Is Nothing means it isn't built yet), then put focus back onto the item box
    ' so the cashier keeps typing the next item without an extra click.
    Private Sub FoldSidePanelByUser(folded As Boolean)
        SetSidePanelFolded(folded, remember:=True)
        ' A failed refit is ignored so the fold still completes and focus still returns to the
        ' item box.
        If _expenseSplitter IsNot Nothing Then
            Try
                ApplyInvoiceExpensePanelHeight()
            Catch
            End Try
        End If
        If ItemBarcode.CanFocus Then ItemBarcode.Focus()
    End Sub

    Friend ReadOnly Property EntryRowInGrid As Boolean
        Get
            ' Both of these properties are false until SetupEntryRow has run.
            Return _entryRowReady AndAlso Not _entryItemInBar
        End Get
    End Property

    Friend ReadOnly Property EntryItemInBar As Boolean
        Get
            Return _entryItemInBar
        End Get
    End Property

    Friend ReadOnly Property EntryItemSpansBarcode As Boolean
        Get
            Return _entryItemSpansBarcode
        End Get
    End Property

    Friend ReadOnly Property EntryRowShown As Boolean
        Get
            Return _entryRowReady AndAlso Not _entryRowHidden
        End Get
    End Property

    ' === Entry grid group (BuildEntrySlots / EntryRow_) ========================
    ' The item strip under the grid: one slot per container, each with its editors
    ' and the grid column they sit under, in the draw order of the invoice grid
    ' (CellItem, CellUnit, CellQty, ..., CellAdd). Every editor gets a stop rank
    ' in that order.
    Private Sub BuildEntrySlots()
        ' The slot order is the stop order: item box first, save button last.
        _entrySlots = New List(Of EntrySlot)()
        Dim itemSlot As New EntrySlot(CellItem, True, False)
        itemSlot.Editors.Add(New KeyValuePair(Of Control, GridColumn)(ItemBarcode, Nothing))
        _entrySlots.Add(itemSlot)
        AddEntrySlot(CellUnit, ItemPair(UnitName, colUnitName))
        AddEntrySlot(CellQty, ItemPair(FatoraKmia, colFatoraKmia))
        AddEntrySlot(GroupMaxUnity, ItemPair(MaxUnitKmia, colMaxUnitKmia))
        AddEntrySlot(GroupCysarex, ItemPair(Altol, colAltol), ItemPair(Alard, colAlard), ItemPair(Alertefa, colAlertefa), ItemPair(Aladad, colAladad))
        AddEntrySlot(GroupPrice, ItemPair(CurrSar, colCurrSar), ItemPair(Sum, colSum))
        AddEntrySlot(GroupItemCost, ItemPair(ItemCost, colItemCost))
        AddEntrySlot(GroupSlahiaDate, ItemPair(SlahiaDate, colSlahiaDate))
        AddEntrySlot(GroupSar, ItemPair(ItemSar, colItemSarPay), ItemPair(ItemSarJ, colItemSarPayJ), ItemPair(ItemSarJJ, colItemSarPayJJ))
        Dim addSlot As New EntrySlot(CellAdd, False, True)
        addSlot.Editors.Add(New KeyValuePair(Of Control, GridColumn)(BtnSaveItem, Nothing))
        _entrySlots.Add(addSlot)
        _entryStopRanks = New Dictionary(Of Control, Integer)()
        Dim rank As Integer = 0
        ' Ranks run across all editors in slot order. ItemBarcode is 0, UnitName 1, FatoraKmia 2
        ' and MaxUnitKmia 3. Altol to Aladad are 4–7, CurrSar and Sum 8–9, ItemCost 10 and
        ' SlahiaDate 11. ItemSar to ItemSarJJ are 12–14 and BtnSaveItem is 15.
        For Each slot As EntrySlot In _entrySlots
            For Each pair As KeyValuePair(Of Control, GridColumn) In slot.Editors
                ' A control listed twice would keep only its later rank.
                _entryStopRanks(pair.Key) = rank
                rank += 1
            Next
        Next
    End Sub

    Private Shared Function ItemPair(editor As Control, column As GridColumn) As KeyValuePair(Of Control, GridColumn)
        Return New KeyValuePair(Of Control, GridColumn)(editor, column)
    End Function

    Private Sub AddEntrySlot(container As Control, ParamArray pairs As KeyValuePair(Of Control, GridColumn)())
        Dim slot As New EntrySlot(container, False, False)
        slot.Editors.AddRange(pairs)
        _entrySlots.Add(slot)
    End Sub

    ' One-time setup of the entry row: builds the slots, themes their editors and
    ' joins the grid, item box and document-state events that drive the row.
    Private Sub SetupEntryRow()
        If _entryRowReady Then Exit Sub
        BuildEntrySlots()
        ' The InBar mode is decided once, at setup, from Sheet_Fatora_POS. Later changes to that
        ' value do not switch modes.
        _entryItemInBar = (Sheet_Fatora_POS = 1)
        _entryRowTint = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.06F)
        If _entryItemInBar Then
            ' These two handlers exist only in InBar mode. In that mode ItemID.TextChanged drives
            ' both EntryPosItemID_TextChanged and EntryItem_ItemIDChanged.
            AddHandler EntryBar.SizeChanged, AddressOf EntryBar_SizeChangedForItem
            AddHandler ItemID.TextChanged, AddressOf EntryPosItemID_TextChanged
            EnsureItemBoxHosted()
        End If
        For Each slot As EntrySlot In _entrySlots
            For Each pair As KeyValuePair(Of Control, GridColumn) In slot.Editors
                If Not ReferenceEquals(pair.Key, BtnSaveItem) Then
                    Dim edit As BaseEdit = TryCast(pair.Key, BaseEdit)
                    If edit IsNot Nothing Then
                        VelratoWorkspaceThemeHelper.ApplySemanticBackground(edit, _entryRowTint)
                        ' In InBar mode the item box keeps its own font. Every other editor takes
                        ' the grid's row font so the strip matches the rows above it.
                        If Not _entryItemInBar OrElse Not ReferenceEquals(edit, ItemBarcode) Then
                            If GridView1.Appearance.Row.Font IsNot Nothing Then
                                edit.Properties.Appearance.Font = GridView1.Appearance.Row.Font
                                edit.Properties.Appearance.Options.UseFont = True
                            End If
                        End If
                    End If
                End If
            Next
        Next
        GridView1.NewItemRowText = String.Empty
        Alertefa.Enabled = True
        EntrySnapshotDeniedColumns()
        ' This event is reached through the type name, so it is static. It is removed in
        ' EntryRow_Disposed; otherwise the service would keep this form referenced after close.
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf EntryRow_LayoutRestored
        _entryKeyFilter = New EntryKeyNoteFilter(Me)
        ' The filter is application-wide and holds this form. EntryRow_Disposed removes and
        ' releases it.
        Application.AddMessageFilter(_entryKeyFilter)
        AddHandler ItemID.TextChanged, AddressOf EntryItem_ItemIDChanged
        AddHandler GridView1.LeftCoordChanged, AddressOf EntryRow_GeometryChanged
        AddHandler GridView1.TopRowChanged, AddressOf EntryRow_GeometryChanged
        AddHandler GridView1.ColumnWidthChanged, AddressOf EntryRow_GeometryChanged
        AddHandler GridView1.ColumnPositionChanged, AddressOf EntryRow_GeometryChanged
        AddHandler GridView1.ColumnPositionChanged, AddressOf EntryRow_ColumnsChanged
        AddHandler GridView1.RowCountChanged, AddressOf EntryRow_RowCountChanged
        AddHandler GridView1.FocusedRowChanged, AddressOf EntryRow_FocusedRowChanged
        AddHandler GridView1.InitNewRow, AddressOf EntryRow_InitNewRow
        AddHandler GridControl1.SizeChanged, AddressOf EntryRow_GeometryChanged
        AddHandler GridControl1.SizeChanged, AddressOf EntryRow_GridResized
        AddHandler GridView1.LeftCoordChanged, AddressOf EntryRow_GridResized
        AddHandler GridView1.ColumnWidthChanged, AddressOf EntryRow_GridResized
        AddHandler GridView1.MouseUp, AddressOf EntryRow_GridMouseUp
        AddHandler GridControl1.KeyDown, AddressOf EntryRow_GridKeyDown
        AddHandler ItemBarcode.KeyDown, AddressOf EntryRow_ItemBoxKeyDown
        AddHandler ItemBarcode.Enter, AddressOf EntryRow_ItemBoxEnter
        AddHandler DonDocumentLable.VisibleChanged, AddressOf EntryRow_StateChanged
        AddHandler DeletedDocumentLable.VisibleChanged, AddressOf EntryRow_StateChanged
        AddHandler DocumentWait.TextChanged, AddressOf EntryRow_StateChanged
        AddHandler Del.TextChanged, AddressOf EntryRow_StateChanged
        AddHandler BtnDeleteItem.EnabledChanged, AddressOf EntryRow_DeleteStateChanged
        AddHandler FatoraID.TextChanged, AddressOf EntryRow_StateChanged
        For Each slot As EntrySlot In _entrySlots
            AddHandler slot.Container.VisibleChanged, AddressOf EntryRow_StateChanged
            For Each pair As KeyValuePair(Of Control, GridColumn) In slot.Editors
                AddHandler pair.Key.VisibleChanged, AddressOf EntryRow_StateChanged
                AddHandler pair.Key.Enter, AddressOf EntryRow_StopEnter
                AddHandler pair.Key.Leave, AddressOf EntryRow_StopLeave
                If TypeOf pair.Key Is BaseEdit AndAlso Not ReferenceEquals(pair.Key, ItemBarcode) Then
                    AddHandler pair.Key.KeyDown, AddressOf EntryRow_StopKeyDown
                End If
            Next
        Next
        ' The ready flag is set before the first reconciliation, because ApplyEntryRowState and
        ' QueueEntryRowState exit while it is false.
        _entryRowReady = True
        HideEntryOverlays()
        ApplyEntryRowState()
    End Sub

    ' A slightly smaller copy of the grid's row font for child rows; cached per
    ' base font, replaced copies are kept for disposal on close.
    Private Function ChildRowFont() As Font
        Dim baseFont As Font = GridView1.Appearance.Row.Font
        If baseFont Is Nothing Then Return Nothing
        ' The cached copy is reused only while the grid's row font is the same font it was made
        ' from. Any change creates a new copy.
        If _childRowFont IsNot Nothing AndAlso _childRowFontBase IsNot Nothing AndAlso _childRowFontBase.Equals(baseFont) Then Return _childRowFont
        ' The copy is 1.5 pt smaller but never below 8 pt. For example, 12 pt gives 10.5 pt and 9
        ' pt gives 8 pt.
        Dim childSize As Single = Math.Max(8.0F, baseFont.SizeInPoints - 1.5F)
        Dim created As Font
        Try
            created = New Font(baseFont.FontFamily, childSize, baseFont.Style, GraphicsUnit.Point, baseFont.GdiCharSet)
        Catch
            ' If the font cannot be created, the grid's own font is returned without being cached.
            ' It is never added to the disposal list.
            Return baseFont
        End Try
        ' The previous copy is not disposed here. It is queued and disposed on close with the
        ' current one.
        If _childRowFont IsNot Nothing Then _childRowFontsToDispose.Add(_childRowFont)
        _childRowFont = created
        _childRowFontBase = baseFont
        Return _childRowFont
    End Function

    Private Sub EntryRow_DisposeChildFonts()
        For Each oldFont As Font In _childRowFontsToDispose
            oldFont.Dispose()
        Next
        _childRowFontsToDispose.Clear()
        If _childRowFont IsNot Nothing Then
            _childRowFont.Dispose()
            _childRowFont = Nothing
        End If
        _childRowFontBase = Nothing
    End Sub

    Private Sub EntryRow_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        EntryRow_DisposeChildFonts()
        If _entryMarbleDimBitmap IsNot Nothing Then
            _entryMarbleDimBitmap.Dispose()
            _entryMarbleDimBitmap = Nothing
        End If
        RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf EntryRow_LayoutRestored
        If _entryKeyFilter IsNot Nothing Then
            Application.RemoveMessageFilter(_entryKeyFilter)
            _entryKeyFilter.Release()
            _entryKeyFilter = Nothing
        End If
        If _entryBarcodeTimer IsNot Nothing Then
            _entryBarcodeTimer.Stop()
            _entryBarcodeTimer.Dispose()
            _entryBarcodeTimer = Nothing
        End If
        If _entryPosTimer IsNot Nothing Then
            _entryPosTimer.Stop()
            _entryPosTimer.Dispose()
            _entryPosTimer = Nothing
        End If
    End Sub

    Private Sub EntryRow_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If Not _entryRowReady Then Exit Sub
        EnsureItemBoxHosted()
        EntryApplyPendingColumnDefaults()
        ApplyEntryRowState()
        EnsureEntryRowVisible()
        ' Once the first placement has succeeded, later calls queue instead of placing at once.
        ' The flag is set only when cells were found or in InBar mode.
        If _entryFirstPlaced Then
            QueueEntryRowPlacement()
            Exit Sub
        End If
        PlaceEntryRow()
        If _entryLastCells.Count > 0 OrElse _entryItemInBar Then _entryFirstPlaced = True
    End Sub

    Friend Sub EnsureItemBoxHosted()
        ' The InBar item box follows the side panel state: folded, CellItem sits on
        ' EntryBar; expanded, it fills PanelItemBoxHost inside the side panel. This
        ' method re-asserts the parenting, layout, width and visibility; every write
        ' is guarded against its current value.
        If Not _entryItemInBar OrElse IsDisposed OrElse Disposing Then Exit Sub
        Dim spHost As Boolean = _sidePanelFolded
        Dim bar As Control = If(spHost, DirectCast(EntryBar, Control), PanelItemBoxHost)
        ' Focus is read before CellItem is reparented, so it can be given back to the item box
        ' after the move.
        Dim barFocused As Boolean = ItemBarcode.ContainsFocus
        ' Layout is resumed without a full pass. Only the receiving host, and the side panel when
        ' expanded, are laid out below.
        SuspendLayout()
        Try
            ' CellItem moves between EntryBar and PanelItemBoxHost.
            If Not ReferenceEquals(CellItem.Parent, bar) Then CellItem.Parent = bar
            If spHost Then
                ' Folded: CellItem sits on the fixed-height EntryBar with an inset margin.
                CellItem.Dock = DockStyle.None
                CellItem.Margin = New Padding(3, 0, 3, 4)
                ' The fixed height fits CellItem onto the fixed-height EntryBar.
                CellItem.Height = 36
                EntryBar.Visible = True
                PanelItemBoxHost.Visible = False
            Else
                ' Expanded: CellItem fills PanelItemBoxHost inside the side panel and
                ' EntryBar is hidden.
                CellItem.Dock = DockStyle.Fill
                CellItem.Margin = Padding.Empty
                PanelItemBoxHost.Visible = True
                EntryBar.Visible = False
            End If
            If Not ReferenceEquals(ItemBarcode.Parent, CellItem) Then ItemBarcode.Parent = CellItem
            ItemBarcode.Dock = DockStyle.Fill
            If Not CellItem.Visible Then CellItem.Visible = True
        Finally
            ResumeLayout(False)
        End Try
        bar.PerformLayout()
        If Not spHost Then GroupControlSide.PerformLayout()
        ' The width is applied directly because the re-host may not change EntryBar's size, and
        ' then SizeChanged would not fire.
        EntryBar_SizeChangedForItem(Nothing, EventArgs.Empty)
        If barFocused AndAlso ItemBarcode.CanFocus Then ItemBarcode.Select()
    End Sub

    Private Sub EntryBar_SizeChangedForItem(sender As Object, e As EventArgs)
        ' While CellItem sits on EntryBar, size it to the bar's client width minus
        ' the bar's padding and CellItem's own margins.
        If Not _entryItemInBar OrElse ReferenceEquals(CellItem.Parent, EntryBar) = False Then Exit Sub
        ' For example, an 800 px client width with 4 + 4 padding and 3 + 3 margins gives 786.
        Dim w As Integer = EntryBar.ClientSize.Width - EntryBar.Padding.Horizontal - CellItem.Margin.Horizontal
        ' Widths of 100 or less are ignored, such as while the bar is collapsed or not yet laid
        ' out.
        If w > 100 AndAlso CellItem.Width <> w Then CellItem.Width = w
    End Sub

    Private Sub EntryPosItemID_TextChanged(sender As Object, e As EventArgs)
        ' InBar: a non-zero item number arms a short timer that opens the entry row;
        ' clearing the number cancels the timer and closes the row again.
        If IsDisposed OrElse Disposing Then Exit Sub
        ' A non-zero number waits 150 ms before the row opens. Rapid edits restart nothing while
        ' the timer runs; they only re-arm it after it stops.
        If OBJ.ToDec(ItemID.Text, Nothing) <> 0 Then
            If Not _entryPosItemWaiting AndAlso (_entryPosTimer Is Nothing OrElse Not _entryPosTimer.Enabled) Then
                If _entryPosTimer Is Nothing Then
                    ' The timer is created once and reused. EntryRow_Disposed stops and disposes
                    ' it.
                    _entryPosTimer = New Timer With {.Interval = 150}
                    AddHandler _entryPosTimer.Tick, AddressOf EntryPosTimer_Tick
                End If
                _entryPosTimer.Start()
            End If
        Else
            If _entryPosTimer IsNot Nothing Then _entryPosTimer.Stop()
            If _entryPosItemWaiting Then
                _entryPosItemWaiting = False
                QueueEntryRowState()
            End If
        End If
    End Sub
    Private Sub EntryPosTimer_Tick(sender As Object, e As EventArgs)
        _entryPosTimer.Stop()
        ' The number is read again at the tick. A number cleared in the meantime opens nothing.
        If Not IsDisposed AndAlso Not Disposing AndAlso OBJ.ToDec(ItemID.Text, Nothing) <> 0 AndAlso Not _entryPosItemWaiting Then
            _entryPosItemWaiting = True
            QueueEntryRowState()
        End If
    End Sub

    ' Whether the entry row should be shown for the current document state.
    Private Function EntryRowWanted() As Boolean
        ' The checks run in order: deleted, then locked, then, in InBar mode only, a waiting item.
        If Not _entryRowReady OrElse IsDisposed OrElse Disposing Then Return False
        ' A deleted document shows no entry surface.
        If DeletedDocumentLable.Visible Then Return False
        ' A locked document shows no entry surface.
        If FastGrid_DocumentLocked() Then Return False
        ' InBar: the row shows only while a selected item is waiting.
        If _entryItemInBar Then Return _entryPosItemWaiting
        Return True
    End Function

    ''' <summary>
    ''' Loading calls nest. Only the outermost end runs the deferred work.
    ''' </summary>
    Friend Sub EntryRowGridLoading(loading As Boolean)
        If loading Then
            _entryGridLoadingCount += 1
            Return
        End If
        ' An unmatched end never drives the count below zero.
        If _entryGridLoadingCount > 0 Then _entryGridLoadingCount -= 1
        If _entryGridLoadingCount = 0 AndAlso _entryDeferredForGrid Then
            _entryDeferredForGrid = False
            If Not IsDisposed AndAlso Not Disposing AndAlso IsHandleCreated Then
                Try
                    ' End-of-batch reconciliation: applies the state and placement
                    ' deferred while the grid was loading.
                    ApplyEntryRowState()
                    PlaceEntryRow()
                Catch ex As Exception
                    VelratoFailureDiagnostics.Capture(ex, "FrmFatora.EntryRowGridLoading", "", Nothing)
                End Try
            End If
        End If
    End Sub

    Private Sub EntryRow_StateChanged(sender As Object, e As EventArgs)
        QueueEntryRowState()
    End Sub

    Private Sub QueueEntryRowState()
        ' Deferred so the enter/leave handshakes and click handlers finish their
        ' focus juggling first; coalesced so several state changes in one gesture
        ' fire the reconciliation once.
        If _entryStateQueued OrElse Not _entryRowReady Then Exit Sub
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then Exit Sub
        _entryStateQueued = True
        Try
            BeginInvoke(DirectCast(
            Sub()
                ' The flag is cleared before applying, so a change made during the apply queues a
                ' fresh pass.
                _entryStateQueued = False
                If IsDisposed OrElse Disposing Then Exit Sub
                EntryApplyPendingColumnDefaults()
                ApplyEntryRowState()
            End Sub, System.Action))
        Catch
            ' If BeginInvoke fails, the flag is reset so later changes can still queue.
            _entryStateQueued = False
        End Try
    End Sub
    ' The one state-reconciliation owner: decides the strip/editor properties from
    ' the current state, with every write guarded against its current value.
    Private Sub ApplyEntryRowState()
        If Not _entryRowReady OrElse IsDisposed OrElse Disposing Then Exit Sub
        If _entryGridLoadingCount > 0 Then
            ' While the grid loads, defer to the completed fill; only hide the
            ' overlays at once when the row is not wanted.
            _entryDeferredForGrid = True
            If Not EntryRowWanted() Then HideEntryOverlays()
            Exit Sub
        End If
        Dim active As Boolean = EntryRowWanted()
        ' The new-item row follows EntryRowWanted.
        Dim newItemPos As NewItemRowPosition = If(active, NewItemRowPosition.Bottom, NewItemRowPosition.None)
        If GridView1.OptionsView.NewItemRowPosition <> newItemPos Then GridView1.OptionsView.NewItemRowPosition = newItemPos
        ' A width of exactly 28 is reset to -1, the automatic width. Any other width is left as it
        ' is.
        If GridView1.IndicatorWidth = 28 Then GridView1.IndicatorWidth = -1
        ' GroupControl9 is enabled exactly while colAlertefa is visible.
        If colAlertefa.Visible <> GroupControl9.Enabled Then GroupControl9.Enabled = colAlertefa.Visible
        ' The item name column stays shown and cannot be hidden by the user.
        If colItemName.OptionsColumn.AllowShowHide Then colItemName.OptionsColumn.AllowShowHide = False
        If Not colItemName.Visible Then colItemName.Visible = True
        EnsureEntrySaveColumn(active)
        If active Then EnsureEntryItemHasPlace()
        EnsureHeaderFit()
        ' The placement may change with any of the states decided here.
        QueueEntryRowPlacement()
    End Sub

    ' Whether an editor may be overlaid on the entry row: visible, enabled (for
    ' UnitName and FatoraKmia their container's state counts) and a tab stop or
    ' one of the always-reachable editors.
    Private Function EntryEditorOverlayable(editor As Control) As Boolean
        If editor Is Nothing OrElse Not editor.Visible Then Return False
        ' ItemCost counts as overlayable whenever it is visible, even when disabled or not a tab
        ' stop.
        If ReferenceEquals(editor, ItemCost) Then Return True
        ' For UnitName and FatoraKmia the parent's enabled state decides. Their own Enabled is
        ' ignored, and a missing parent counts as enabled.
        Dim editorEnabled As Boolean = If(ReferenceEquals(editor, UnitName) OrElse ReferenceEquals(editor, FatoraKmia), editor.Parent Is Nothing OrElse editor.Parent.Enabled, editor.Enabled)
        If Not editorEnabled Then Return False
        Dim edit As BaseEdit = TryCast(editor, BaseEdit)
        ' FatoraKmia, Altol, CurrSar and SlahiaDate stay reachable even with TabStop off.
        Return If(edit IsNot Nothing, edit.TabStop, editor.TabStop) OrElse ReferenceEquals(editor, FatoraKmia) OrElse ReferenceEquals(editor, Altol) OrElse ReferenceEquals(editor, CurrSar) OrElse ReferenceEquals(editor, SlahiaDate)
    End Function
End Class
