' Keeps the invoice command buttons and their overflow menus in step with the document's state,
' and wires the item entry row into the information bar. RefreshInvoiceCommands runs whenever the
' document fields, the commit buttons or the lock caption change. It derives draft, return,
' posting-lock and editable-draft flags, sets the main button's caption, tooltip, icon and enabled
' state and the delete and lock buttons, then updates the print menu button. The popup menus
' mirror hidden SimpleButtons kept in each bar item's Tag, and bar item clicks are routed back to
' those buttons. ApplyEntryPlacement wires the barcode editor, the repeat toggle and the
' caption-based tooltips once, then restores the side panel fold; painting of the entry preview
' depends on the flags it sets.
Imports System.Windows.Forms
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports PrivaFen

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub RefreshInvoiceCommands() Handles Del.TextChanged, FatoraID.TextChanged, DocumentWait.TextChanged, BtnFatoraDon.TextChanged, BtnFatoraDon.EnabledChanged, BtnDocumentWait.EnabledChanged, DonDocumentLable.VisibleChanged, Me.Shown
        ' Nothing runs until the ready flag is set. The refreshing flag blocks re-entry, because
        ' assigning BtnFatoraDon.Text or Enabled raises events this same handler listens to.
        If Not _invoiceCommandsReady OrElse _invoiceCommandsRefreshing OrElse IsDisposed Then Return
        _invoiceCommandsRefreshing = True
        Try
            Dim draft = OBJ.ToDec(FatoraID.Text, Nothing) > 0
            Dim returnInvoice = OBJ.ToDec(Del.Text, Nothing) = 1
            ' True only while an atomic sales posting is running for this exact invoice id,
            ' document type and connection string.
            Dim lockedSalesPost = _atomicSalesPostingActive AndAlso _activeSalesPostingContext IsNot Nothing AndAlso
                _activeSalesPostingContext.FatoraID = CLng(OBJ.ToDec(FatoraID.Text, Nothing)) AndAlso
                _activeSalesPostingContext.DocumentType = DocumentType_Sheet AndAlso
                _activeSalesPostingContext.ConnectionString = OBJ.SQLconn.ConnectionString
            ' Example: FatoraID "12", DocumentWait "0", Del "0" and no posting gives an editable
            ' draft, so the button offers to suspend rather than approve.
            Dim editableDraft = draft AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) = 0 AndAlso Not returnInvoice AndAlso Not lockedSalesPost
            ' These form type numbers, or Sheet_StopFatoraQaid = 1, switch the commit wording from
            ' approve to save.
            Dim saveOnlyCommand = FormType_Number = 5 OrElse FormType_Number = 13 OrElse
                FormType_Number = 17 OrElse FormType_Number = 18 OrElse Sheet_StopFatoraQaid = 1

            ' Caption priority is return first, then editable draft, then save-only, then approve.
            BtnFatoraDon.Text = If(returnInvoice, "استرجاع", If(editableDraft, "تعليق المستند", If(saveOnlyCommand, "حفظ المستند", "اعتماد المستند")))
            BtnFatoraDon.ToolTip = If(editableDraft,
                "تعليق المستند للسماح بتعديله (F2)" & vbCrLf & "لقفل المستند: انقر بالزر الأيمن، أو «المزيد» ثم «قفل المستند»",
                If(saveOnlyCommand, "حفظ المستند (F1)", "اعتماد الفاتورة وحفظ قيدها (F1)"))
            ' The icon variant follows whether the document is not an editable draft; the SVG size
            ' is fixed to 32×32 right after.
            SilaDocumentActionVisuals.ApplyIcon(BtnFatoraDon, Not editableDraft, 22)
            BtnFatoraDon.ImageOptions.SvgImageSize = New Size(32, 32)
            ' Enabled is set here only for returned documents and editable drafts; in every other
            ' case it keeps whatever value other code gave it.
            If returnInvoice Then
                BtnFatoraDon.Enabled = draft AndAlso Not lockedSalesPost AndAlso Not _invoicePostingPreparing AndAlso
                    SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Edit", True)
                BtnFatoraDon.ToolTip = "استرجاع المستند كمسودة للمراجعة"
            ElseIf editableDraft Then
                ' Suspending is allowed only while BtnDocumentWait is enabled and the lock caption
                ' is hidden.
                BtnFatoraDon.Enabled = BtnDocumentWait.Enabled AndAlso Not DonDocumentLable.Visible
            End If

            ' Deleting needs a saved document that is neither returned nor an editable draft, with
            ' no lock caption, plus the matching permission.
            BtnDelete.Enabled = draft AndAlso Not returnInvoice AndAlso Not editableDraft AndAlso
                Not DonDocumentLable.Visible AndAlso SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Delete", True)
            BtnDeleteItem.Enabled = draft AndAlso Not returnInvoice AndAlso
                Not editableDraft AndAlso Not DonDocumentLable.Visible AndAlso
                SilaPermissionEvaluator.CanExecuteLegacyField("ChRemoveFatoraItem", True)

            ' A visible label counts as a lock only when it is not serving as the no-edit marker.
            Dim lockedByCaption = DonDocumentLable.Visible AndAlso Not _documentLabelForNoEdit
            ' The lock button shows only for an editable draft that is not already locked, but its
            ' enabled state uses the broader saved, not returned, not posting test.
            BtnInvoiceLock.Visible = editableDraft AndAlso Not lockedByCaption
            BtnInvoiceLock.Enabled = draft AndAlso Not returnInvoice AndAlso Not lockedSalesPost
            BtnInvoiceLock.ToolTip = "قفل المستند"
        Finally
            ' Reset in Finally so an exception does not block every later refresh.
            _invoiceCommandsRefreshing = False
        End Try

        RefreshPrintMenuButton()
    End Sub

    Private Sub InvoiceLockClick(sender As Object, e As EventArgs) Handles BtnInvoiceLock.Click
        ' A save still running for this invoice blocks the lock toggle, as do pending item entry
        ' and posting preparation.
        Dim pendingSave = GetPendingSaveQaidTask(CLng(OBJ.ToDec(FatoraID.Text, Nothing)), DocumentType_Sheet)
        If HasPendingItemEntry() OrElse _invoicePostingPreparing Then Return
        If pendingSave IsNot Nothing AndAlso Not pendingSave.IsCompleted Then Return
        If OBJ.ToDec(FatoraID.Text, Nothing) <= 0 OrElse OBJ.ToDec(Del.Text, Nothing) = 1 Then Return

        ' EventArgs.Empty is passed when the label shows a lock caption and Nothing otherwise, so
        ' the shared click handler can tell the two states apart.
        DonDocumentLable_Click(sender, If(DonDocumentLable.Visible AndAlso Not _documentLabelForNoEdit, EventArgs.Empty, Nothing))
        ' Refreshed explicitly so the buttons reflect the new lock state straight away.
        RefreshInvoiceCommands()
    End Sub

    ''' <summary>
    ''' Each menu item mirrors the visibility, enabled state and images of the SimpleButton in its
    ''' Tag. Items whose button is not in InvoiceServiceCommands are left untouched.
    ''' </summary>
    Private Sub InvoiceMoreBeforePopup(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles PopupInvoiceMore.BeforePopup, PopupInvoiceTopMore.BeforePopup
        Dim menu = DirectCast(sender, PopupMenu)
        Dim anyVisible = False
        For Each link As BarItemLink In menu.ItemLinks
            Dim source = TryCast(link.Item.Tag, SimpleButton)
            If source Is Nothing OrElse source.Parent IsNot InvoiceServiceCommands Then Continue For
            link.Item.Visibility = If(source.Visible, BarItemVisibility.Always, BarItemVisibility.Never)
            link.Item.Enabled = source.Enabled
            link.Item.ImageOptions.Image = source.ImageOptions.Image
            link.Item.ImageOptions.SvgImage = source.ImageOptions.SvgImage
            anyVisible = anyVisible OrElse source.Visible
        Next
        ' Cancelling when nothing is visible stops an empty popup from opening.
        e.Cancel = Not anyVisible
    End Sub

    Private Sub PrintOptionsBeforePopup(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles PopupPrintOptions.BeforePopup
        ' Updated first so items with no backing button have current visibility; those items count
        ' toward anyVisible by their own Visibility.
        UpdateMarbleMenuState()
        Dim anyVisible = False
        For Each link As BarItemLink In PopupPrintOptions.ItemLinks
            Dim source = TryCast(link.Item.Tag, SimpleButton)
            If source Is Nothing Then
                anyVisible = anyVisible OrElse link.Item.Visibility = BarItemVisibility.Always
                Continue For
            End If
            link.Item.Visibility = If(source.Visible, BarItemVisibility.Always, BarItemVisibility.Never)
            link.Item.Enabled = source.Enabled
            link.Item.ImageOptions.Image = source.ImageOptions.Image
            link.Item.ImageOptions.SvgImage = source.ImageOptions.SvgImage
            anyVisible = anyVisible OrElse source.Visible
        Next
        e.Cancel = Not anyVisible
    End Sub

    Private Sub RefreshPrintMenuButton()
        ' Returns while any of the needed controls is still Nothing or the form is disposed.
        If BtnPrintMenu Is Nothing OrElse BtnPrint Is Nothing OrElse BarMarblePrintSketch Is Nothing OrElse IsDisposed Then Return
        ' The menu button shows if any of the five print buttons is visible or the sketch bar item
        ' is set to Always; its enabled state follows BtnPrint.
        BtnPrintMenu.Visible = BtnPrintTaslem.Visible OrElse BtnPrintTaslem_Gartefen.Visible OrElse BtnPrint_Recipt.Visible OrElse
            BtnPrintAsGroup.Visible OrElse BtnCostumPrint.Visible OrElse BarMarblePrintSketch.Visibility = BarItemVisibility.Always
        BtnPrintMenu.Enabled = BtnPrint.Enabled
    End Sub

    Private Sub PrintMenuSourceVisibleChanged(sender As Object, e As EventArgs) Handles BtnPrintTaslem.VisibleChanged, BtnPrintTaslem_Gartefen.VisibleChanged, BtnCostumPrint.VisibleChanged, BtnPrintAsGroup.VisibleChanged, BtnPrint_Recipt.VisibleChanged
        RefreshPrintMenuButton()
    End Sub

    ''' <summary>
    ''' One handler for every item of BarManager1. It ignores items with no tagged button and items
    ''' whose button is hidden or disabled.
    ''' </summary>
    Private Sub InvoiceServiceItemClick(sender As Object, e As ItemClickEventArgs) Handles BarManager1.ItemClick
        Dim source = TryCast(e.Item.Tag, SimpleButton)
        If source Is Nothing OrElse Not source.Visible OrElse Not source.Enabled Then Return
        Dim printCommand = e.Item Is CommandBtnPrintTaslem OrElse e.Item Is CommandBtnPrintTaslem_Gartefen OrElse
            e.Item Is CommandBtnPrint_Recipt OrElse e.Item Is CommandBtnPrintAsGroup OrElse
            e.Item Is CommandBtnCostumPrint
        ' Buttons outside InvoiceServiceCommands are accepted only for the five print commands.
        If source.Parent IsNot InvoiceServiceCommands AndAlso Not printCommand Then Return
        ' A synthetic single left click at 0,0 is used because the print buttons act on MouseDown
        ' rather than Click.
        Dim mouse = New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
        If source Is BtnPrintTaslem OrElse source Is BtnPrint_Recipt Then
            BtnPrint_MouseDown(source, mouse, False)
        ElseIf source Is BtnPrintAsGroup Then
            BtnPrintAsGroup_MouseDown(source, mouse, False)
        ElseIf source Is BtnPrintTaslem_Gartefen Then
            BtnPrintTaslem_Gartefen_MouseDown(source, mouse)
        ElseIf source Is BtnCostumPrint Then
            BtnCostumPrint_Click(source, EventArgs.Empty)
        ElseIf source Is BtnBarQaidTaswya Then
            BtnBarQaidTaswya_DoubleClick(source, EventArgs.Empty)
        Else
            source.PerformClick()
        End If
    End Sub

#Region "تكامل إدخال البند داخل شريط المعلومات"
    ''' <summary>
    ''' When SidePanelFoldReader is Nothing, ApplySidePanelFoldForBook reads the fold from
    ''' VelratoInvoiceSidePanelPreferences instead.
    ''' </summary>
    Friend Property SidePanelFoldReader As Func(Of String, Boolean)

    Friend Property SidePanelFoldWriter As Action(Of String, Boolean)

    Friend Property SidePanelFoldHasReader As Func(Of String, Boolean)

    Friend ReadOnly Property EntryPlacementActive As Boolean
        Get
            Return _entryPlacementActive
        End Get
    End Property

    Friend ReadOnly Property SidePanelFolded As Boolean
        Get
            Return _sidePanelFolded
        End Get
    End Property

    Friend ReadOnly Property SidePanelFoldContextKey As String
        Get
            ' The key combines connection string, user id and document type, so a fold preference
            ' is kept per database, per user and per sheet.
            Return VelratoInvoiceSidePanelPreferences.CreateKey(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(User, Nothing)), DocumentType_Sheet)
        End Get
    End Property


    ''' <summary>
    ''' The window and denied-column steps run on every call; the wiring below runs only once. Later
    ''' calls re-evaluate the fold only when the document type has changed since the last
    ''' evaluation.
    ''' </summary>
    Private Sub ApplyEntryPlacement()
        ReapplyInvoiceWindowForBook()
        EntrySnapshotDeniedColumns()
        If _entryPlacementActive Then
            If _sideFoldEvaluatedSheet <> DocumentType_Sheet Then ApplySidePanelFoldForBook()
            Return
        End If
        _entryPlacementActive = True
        ' The barcode editor's background is tinted 6% from the window color toward the success
        ' color.
        VelratoWorkspaceThemeHelper.ApplySemanticBackground(ItemBarcode,
            VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.06F))
        AddHandler ItemBarcode.Properties.CustomDisplayText, AddressOf ItemBarcode_CustomDisplayTextForBar
        ' Synced before the handlers are attached, so this first assignment does not trigger the
        ' cross-update.
        BarEntryRepeatItem.Checked = ChSkipAddKmia.Checked
        AddHandler ChSkipAddKmia.CheckedChanged, AddressOf ChSkipAddKmia_CheckedChangedForBar
        AddHandler BarEntryRepeatItem.CheckedChanged, AddressOf BarEntryRepeatItem_CheckedChanged
        AddHandler BarEntryNewBarcodeItem.ItemClick, AddressOf BarEntryNewBarcodeItem_ItemClick
        SetupEntryRow()
        WireEntryNames()
        AddHandler GroupSar.TextChanged, AddressOf GroupSar_TextChangedForBar
        ' Called once directly to seed _entryGroupSarTip and the two price tooltips.
        GroupSar_TextChangedForBar(Nothing, EventArgs.Empty)
        RefreshEntrySelection()
        ApplySidePanelFoldForBook()
    End Sub

    ''' <summary>
    ''' Restores the saved side panel fold preference; without one, point-of-sale sheets open unfolded.
    ''' </summary>
    Private Sub ApplySidePanelFoldForBook()
        _sideFoldEvaluatedSheet = DocumentType_Sheet
        ' Default: folded unless the sheet is a point-of-sale sheet (Sheet_Fatora_POS = 1).
        Dim fold As Boolean = Sheet_Fatora_POS <> 1
        Try
            Dim key = SidePanelFoldContextKey
            Dim saved As Boolean = False
            Dim hasSavedFold As Boolean
            ' There are three sources: the built-in store; a has-reader paired with a reader; or
            ' the reader alone. With the reader alone, True is taken as both saved and folded, and
            ' False as no preference.
            If SidePanelFoldReader Is Nothing Then
                hasSavedFold = VelratoInvoiceSidePanelPreferences.TryReadFold(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(User, Nothing)),
                    DocumentType_Sheet, key, saved)
            ElseIf SidePanelFoldHasReader IsNot Nothing Then
                hasSavedFold = SidePanelFoldHasReader(key)
                If hasSavedFold Then saved = SidePanelFoldReader(key)
            Else
                ' Example: on a non-POS sheet the default is folded, and a False read keeps it
                ' folded. On a POS sheet the default is unfolded, and a True read folds it.
                saved = SidePanelFoldReader(key)
                hasSavedFold = saved
            End If
            If hasSavedFold Then fold = saved
        Catch
            ' Any failure in reading falls back to the same default.
            fold = Sheet_Fatora_POS <> 1
        End Try
        SetSidePanelFolded(fold, False)
    End Sub

    Private Sub GroupSar_TextChangedForBar(sender As Object, e As EventArgs)
        ' Stored first because ApplyEntryName uses this group text as the base tip for ItemSar and
        ' ItemSarJ.
        _entryGroupSarTip = GroupSar.Text
        ApplyEntryName(LabelControl15, ItemSar)
        ApplyEntryName(LabelControl33, ItemSarJ)
    End Sub

    Private Sub WireEntryNames()
        ' Captions and editors are parallel arrays paired by index, so both must keep the same
        ' length and order.
        Dim captions() As LabelControl = {LabelItemBarcode, LabelControl36, LabelControl8, LblMaxUnity,
            LblDimLength, LblDimWidth, LblDimHeight, LblDimCount, LabelSar, LabelControl10,
            LabelControl13, LabelControl11, LabelControl15, LabelControl33}
        Dim editors() As BaseEdit = {ItemBarcode, UnitName, FatoraKmia, MaxUnitKmia,
            Altol, Alard, Alertefa, Aladad, CurrSar, Sum, ItemCost, SlahiaDate, ItemSar, ItemSarJ}
        ' The original prompt is captured once so ApplyEntryName can always rebuild it from this
        ' base.
        _entryItemPrompt = DirectCast(ItemBarcode.Properties, RepositoryItemTextEdit).NullValuePrompt
        For i = 0 To captions.Length - 1
            Dim caption = captions(i)
            Dim editor = editors(i)
            ' Each editor's designer tooltip is recorded before any change, so repeated caption
            ' changes do not stack names.
            _entryBaseTips(editor) = editor.ToolTip
            ' The lambda captures the loop-local caption and editor, so each handler updates its
            ' own pair.
            AddHandler caption.TextChanged, Sub() ApplyEntryName(caption, editor)
            ApplyEntryName(caption, editor)
        Next
    End Sub

    Private Sub ApplyEntryName(ByVal caption As LabelControl, ByVal editor As BaseEdit)
        ' Removes the tatweel character, then trims spaces and trailing colons. Example: "Qty :"
        ' becomes "Qty".
        Dim name = (If(caption.Text, String.Empty)).Replace("ـ", String.Empty).Trim().TrimEnd(":"c).Trim()
        If name.Length = 0 Then Return
        If ReferenceEquals(editor, ItemBarcode) Then
            ' The prompt gets the caption as a prefix only when the caption starts with the
            ' waiting phrase; otherwise the original prompt is restored.
            DirectCast(ItemBarcode.Properties, RepositoryItemTextEdit).NullValuePrompt =
                If(name.StartsWith("في الانتظار", StringComparison.Ordinal), name & " — " & _entryItemPrompt, _entryItemPrompt)
        End If
        Dim baseTip As String = Nothing
        _entryBaseTips.TryGetValue(editor, baseTip)
        If ReferenceEquals(editor, ItemSar) OrElse ReferenceEquals(editor, ItemSarJ) Then baseTip = _entryGroupSarTip
        ' Example: name "Qty" with base tip "Units sold" gives "Qty — Units sold". With no base
        ' tip, or one that already contains the name, the name alone is used.
        Dim tip = If(String.IsNullOrEmpty(baseTip) OrElse baseTip.Contains(name), name, name & " — " & baseTip)
        If editor.ToolTip <> tip Then editor.ToolTip = tip
    End Sub

    ''' <summary>
    ''' Suppresses or restores the selected-item preview over the barcode editor and repaints the new item row.
    ''' </summary>
    Private Sub SetCashierEntryPreviewSuppressed(ByVal suppress As Boolean)
        ' Does nothing when the state is unchanged, so the repaint runs only on a real switch.
        If _cashierEntryPreviewSuppressed = suppress Then Return
        _cashierEntryPreviewSuppressed = suppress
        RefreshEntrySelection()
        GridView1.InvalidateRow(DevExpress.XtraGrid.GridControl.NewItemRowHandle)
    End Sub

    Private Sub ItemName_TextChangedForStrip(sender As Object, e As EventArgs) Handles ItemName.TextChanged
        If _cashierEntryPreviewSuppressed Then Return
        RefreshEntrySelection()
    End Sub

    Private Sub ItemBarcode_FocusChangedForBar(sender As Object, e As EventArgs) Handles ItemBarcode.Enter, ItemBarcode.Leave
        RefreshEntrySelection()
        ' Only one deferred refresh is queued at a time. BeginInvoke runs it after the focus
        ' change finishes, and the flag is reset there or if posting fails.
        If _entryDisplayQueued OrElse Not IsHandleCreated OrElse IsDisposed Then Return
        _entryDisplayQueued = True
        Try
            BeginInvoke(Sub()
                _entryDisplayQueued = False
                If IsDisposed OrElse Disposing Then Return
                ItemBarcode.RefreshDisplayTextNow()
            End Sub)
        Catch
            _entryDisplayQueued = False
        End Try
    End Sub

    Private Sub ItemBarcode_TextChangedForBar(sender As Object, e As EventArgs) Handles ItemBarcode.TextChanged
        RefreshEntrySelection()
    End Sub

    ''' <summary>
    ''' Show a clear button while there is text to dismiss, and snap the displayed
    ''' selected item back when the editor is not focused.
    ''' </summary>
    Private Sub RefreshEntrySelection()
        ' Runs only after ApplyEntryPlacement has been called.
        If Not _entryPlacementActive OrElse IsDisposed OrElse Disposing Then Return
        Dim hasText = Not _cashierEntryPreviewSuppressed AndAlso
            (EntryTypedText().Length > 0 OrElse ItemName.Text.Length > 0)
        If EntryItemClearButton.Visible <> hasText Then EntryItemClearButton.Visible = hasText
        ' While focused, the editor is repainted without replacing its text. When unfocused,
        ' RefreshDisplayTextNow makes CustomDisplayText paint the item name.
        If ItemBarcode.ContainsFocus Then
            If _cashierEntryPreviewSuppressed Then
                ItemBarcode.Invalidate()
            Else
                ItemBarcode.Refresh()
            End If
        Else
            ItemBarcode.RefreshDisplayTextNow()
        End If
    End Sub

    ''' <summary>
    ''' Live typed text of the barcode editor, read from its edit value.
    ''' </summary>
    Private Function EntryTypedText() As String
        Return Convert.ToString(ItemBarcode.EditValue, Globalization.CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' The selected item name shown over the unfocused barcode editor. When the typed text
    ''' sits in the barcode cell or the item name spans it, typed text that the name does not
    ''' already contain is appended after the name.
    ''' </summary>
    Private Function EntrySelectedDisplayText() As String
        ' Empty when placement is inactive, the preview is suppressed, no item name is shown or
        ' ItemID is 0.
        If Not _entryPlacementActive OrElse _cashierEntryPreviewSuppressed Then Return String.Empty
        Dim fullItemText = (If(ItemName.Text, String.Empty)).Trim()
        If fullItemText.Length = 0 OrElse OBJ.ToDec(ItemID.Text, Nothing) = 0 Then Return String.Empty
        Dim typed = EntryTypedText().Trim()
        ' Example: name "Blue Pen" with typed "123" and the item in the bar gives "Blue Pen  ·
        ' 123". Typed "pen" gives just "Blue Pen", because the match ignores case.
        If typed.Length > 0 AndAlso (_entryItemInBar OrElse _entryItemSpansBarcode) Then
            If fullItemText.IndexOf(typed, StringComparison.CurrentCultureIgnoreCase) < 0 Then
                Return fullItemText & "  ·  " & typed
            End If
        End If
        Return fullItemText
    End Function

    ''' <summary>
    ''' Paint the selected item name over the unfocused barcode editor.
    ''' </summary>
    Private Sub ItemBarcode_CustomDisplayTextForBar(sender As Object, e As CustomDisplayTextEventArgs)
        ' Skipped while focused so typing shows the raw text; an empty result leaves the default
        ' display.
        If ItemBarcode Is Nothing OrElse ItemBarcode.ContainsFocus Then Return
        Dim text = EntrySelectedDisplayText()
        If text.Length > 0 Then e.DisplayText = text
    End Sub

    Private Sub ItemBarcode_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ItemBarcode.ButtonClick
        If e Is Nothing OrElse e.Button Is Nothing Then Return
        If ReferenceEquals(e.Button, EntryItemSearchButton) Then
            If ItemBarcode.ReadOnly Then
                NotifyLockedEditAttempt()
                Return
            End If
            ' Typed text with no item selected yet is entered directly; otherwise the item picker
            ' opens if it is allowed.
            If EntryTypedText().Trim().Length > 0 AndAlso OBJ.ToDec(ItemID.Text, Nothing) = 0 Then
                EnterTypedItemFromBar()
            ElseIf BtnSearchItem.Enabled AndAlso CanUseItemPicker() Then
                BtnSearchItemButton_Click(BtnSearchItem, EventArgs.Empty)
            End If
        ElseIf ReferenceEquals(e.Button, EntryItemClearButton) AndAlso
            BtnSearchItem.Enabled AndAlso CanUseItemPicker() Then
            ClearItemDetails(False)
        End If
    End Sub

    Private Sub ChSkipAddKmia_CheckedChangedForBar(sender As Object, e As EventArgs)
        ' The syncing flag stops the two toggles from updating each other in a loop. The grid is
        ' repainted only once the entry row has been set up.
        If _entrySyncingRepeat Then Return
        _entrySyncingRepeat = True
        Try
            BarEntryRepeatItem.Checked = ChSkipAddKmia.Checked
        Finally
            _entrySyncingRepeat = False
        End Try
        If _entryRowReady Then GridControl1.Invalidate()
    End Sub

    Private Sub BarEntryRepeatItem_CheckedChanged(sender As Object, e As ItemClickEventArgs)
        If _entrySyncingRepeat Then Return
        _entrySyncingRepeat = True
        Try
            ChSkipAddKmia.Checked = BarEntryRepeatItem.Checked
        Finally
            _entrySyncingRepeat = False
        End Try
        If _entryRowReady Then GridControl1.Invalidate()
    End Sub

    Private Sub BarEntryNewBarcodeItem_ItemClick(sender As Object, e As ItemClickEventArgs)
        BtnAddNewItemBarocde_Click(BtnAddNewItemBarocde, EventArgs.Empty)
    End Sub

    Friend Property EntryTipSeenReader As Func(Of String, Boolean)

    Friend Property EntryTipSeenWriter As Action(Of String, Boolean)

    Private Sub ShowEntryTipOnce()
        Try
            ' The key uses only connection and user, not document type, so the tip shows once per
            ' user per database.
            Dim key = VelratoInvoiceSidePanelPreferences.CreateTipKey(OBJ.SQLconn.ConnectionString,
                                                                   CLng(OBJ.ToDec(User, Nothing)))
            If If(EntryTipSeenReader Is Nothing,
                  VelratoInvoiceSidePanelPreferences.Read(key),
                  EntryTipSeenReader(key)) Then
                Return
            End If
            EntryTipPanel.Visible = True
            Dim tipColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor,
                DevExpress.LookAndFeel.DXSkinColors.FillColors.Primary, 0.14F)
            EntryTipPanel.Appearance.BackColor = tipColor
            EntryTipPanel.Appearance.Options.UseBackColor = True
            EntryTipLabel.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(tipColor)
            EntryTipLabel.Appearance.Options.UseForeColor = True
            ' The tip is marked as seen as soon as it is shown, so a later failure still counts as
            ' shown.
            If EntryTipSeenWriter Is Nothing Then
                VelratoInvoiceSidePanelPreferences.Write(key, True)
            Else
                EntryTipSeenWriter.Invoke(key, True)
            End If
            ' Hides the tip through HideEntryTip after 20000 ms, which is 20 seconds.
            _entryTipTimer = New Timer() With {.Interval = 20000}
            AddHandler _entryTipTimer.Tick, Sub(s As Object, e As EventArgs) HideEntryTip()
            _entryTipTimer.Start()
        Catch
            ' The hint is optional and must not block the sheet.
        End Try
    End Sub
#End Region

End Class
