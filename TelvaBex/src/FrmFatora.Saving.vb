' The parameterless UI step the posting closures run on the form's thread through Control.Invoke.
Partial Public Class FrmFatora

    Friend Delegate Sub UiStepCallback()

    ' Windows message and virtual-key codes read by the key filters.
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101
    Private Const WM_CHAR As Integer = &H102
    Private Const WM_SYSKEYDOWN As Integer = &H104
    Private Const WM_SYSKEYUP As Integer = &H105
    Private Const VK_RETURN As Integer = &HD
    Private Const VK_ESCAPE As Integer = &H1B

    ' State of one journal posting, run by PostJournal.
    Partial Friend NotInheritable Class JournalPostingRun
        Public JournalContext As FatoraJournalContext
        Public DocumentId, DocumentType, FormType, QaidId As Object
        Public NumberCulture, UiCulture As Globalization.CultureInfo
        Public JournalSnapshot As String
        Public SnapshotTask As Task(Of String)
        Public StagedSalesPosting As VelratoSalesInvoicePosting
        Public CommitAsBatch As Boolean
        Public Writer As SilaDataAccess
        Public CardTree, CashTree, TreeCostId, WorkOrderId, WorkOrderMoveType, ExchangeRate, DocumentWait, CurrencyId, Del As Object
        Public CardAmount, CashAmount, NetAmount, InvoiceTotal, DiscountAmount As Decimal
        Public Note, DimensionFragment, Title As String
        Public SheetFatoraMasrof, SecondTree, SalesTree, AllowedDiscountTree, TotalCost, TreeJardType, StopCostSale, StoreId, CostSaleTree, MandobExpenseTree, MandobPayRule, FatoraType, CurrNet, MardodPayTree, TotalShraTree As Object
        Public AlKhasmAlMoktasabTree, AlKhasmAlMoktasabTree1, MardodShraTree, FromStoreId, ToStoreId, EntajStoreId, InvoiceAlsafy, SkipSetItemOrHesabMelsavel, CostAsSarShra, UserId, SysCurrId As Object
        Public SalesTreeOverridden, MardodPayTreeOverridden, TotalShraTreeOverridden, MardodShraTreeOverridden, Committed As Boolean
        Public MarblePostingAction As Action(Of SqlClient.SqlConnection, SqlClient.SqlTransaction)
        Public OldTrees As DataTable
        ' The Finally calls RefusalText.Trim(), so it starts as a string.
        Public RefusalText As String = ""
        Public PreviousApprovedSnapshot As String
        Public FatoraForm As FrmFatora
        Public BalanceRefreshStep, OverrideRefreshStep As UiStepCallback
    End Class

    ' Runs the committed sales posting's UI step (CommittedPostingUiStep.Apply) on the form's thread.
    Friend Sub PublishAtomicSalesPosting(posting As VelratoSalesInvoicePosting, context As FatoraJournalContext)
        Dim uiStep As New CommittedPostingUiStep With {.Context = context, .Posting = posting, .Owner = Me}
        RunPostingUiStep(AddressOf uiStep.Apply)
    End Sub

    ' Runs the uncommitted sales posting's UI step (DraftPostingUiStep.Apply) on the form's thread.
    Friend Sub RestoreAtomicSalesDraftPresentation(context As FatoraJournalContext)
        Dim uiStep As New DraftPostingUiStep With {.Context = context, .Owner = Me}
        RunPostingUiStep(AddressOf uiStep.Apply)
    End Sub

    Private Sub RunPostingUiStep(uiStep As UiStepCallback)
        If IsDisposed OrElse Not IsHandleCreated Then Return
        If InvokeRequired Then Invoke(uiStep) Else uiStep()
    End Sub

    ' The open-lease timer renews the stamp once a minute; closing the form releases it.
    Private Sub _OpenLeaseTimer_Tick(sender As Object, e As EventArgs)
        TouchOpenLease(True)
    End Sub

    Private Sub _OpenLeaseTimer_FormClosed(sender As Object, e As FormClosedEventArgs)
        ReleaseOpenLease(_openLeaseFatoraId)
        _openLeaseTimer.Stop()
        _openLeaseTimer.Dispose()
    End Sub

    Partial Friend NotInheritable Class PostingClosure
        Public Connection As SqlClient.SqlConnection
    End Class

    Partial Friend NotInheritable Class CommittedPostingUiStep
        Public Context As FatoraJournalContext
    End Class

    Partial Friend NotInheritable Class DraftPostingUiStep
        Public Context As FatoraJournalContext
    End Class

    ' Item-entry reads and writes go async only inside a tracked entry session, which holds the
    ' read cancellation source from its start to its Finally.
    Private Function ShouldUseAsyncItemEntryIo() As Boolean
        Return _invoiceEntryReadCancellation IsNot Nothing
    End Function

    Private ReadOnly Property InvoiceInitialLoadCompleted As Boolean
        Get
            Return Not InvoiceInitialLoadPending
        End Get
    End Property

    Private Sub LogItemEntryFailure(ex As Exception, stage As String)
        SilaWorkspacePerformanceTrace.Write("invoice.entry.failure", "FrmFatora",
            "stage=" & stage & ";operation=" & If(_invoiceEntryTraceID, "standalone") & ";error=" & ex.GetType().Name & ": " & ex.Message)
    End Sub

    ' May be called from a pool thread, so the warning is posted to the form's thread and not awaited.
    Private Sub ShowTransientWarning(source As String, title As String, text As String)
        If IsDisposed OrElse Not IsHandleCreated Then Return
        BeginInvoke(New Action(Sub() DevExpress.XtraEditors.XtraMessageBox.Show(Me, text, source & " - " & title, MessageBoxButtons.OK, MessageBoxIcon.Warning)))
    End Sub

    ' SetSar's write step: one line's price, with the values SetSar read on its own thread.
    Private Sub ApplyPriceChange(isLocked As Boolean, documentName As String, documentNumber As Object, itemName As String, itemCode As Object,
                                 newPrice As Decimal, lineId As Long, unitFactor As Decimal, oldPrice As Object, itemType As Object,
                                 hasPermission As Boolean, itemFlag As Boolean, offerSameItemLines As Boolean)
        Dim readRate As Func(Of Decimal) = Function() OBJ.ToDec(CurrSarf.Text, Nothing)
        Dim writer As New SilaDataAccess
        writer.SQLconn.ConnectionString = OBJ.SQLconn.ConnectionString
        Dim closure As New SetSarClosure With {
            .LineId = lineId, .NewPrice = newPrice, .UnitFactor = unitFactor, .ItemFlag = itemFlag,
            .IsLocked = isLocked, .DataAccess = writer, .HasPermission = hasPermission,
            .CurrencyRate = If(InvokeRequired, CDec(Invoke(readRate)), readRate()),
            .ItemType = itemType, .ItemCode = itemCode, .ItemName = itemName, .DocumentName = documentName,
            .DocumentNumber = documentNumber, .OldPrice = oldPrice, .OfferSameItemLines = offerSameItemLines, .FatoraForm = Me}
        closure.ApplyPrice()
    End Sub

    ' A chain document opened from the order strip closed: the invoice screen hidden behind it
    ' comes back and its strip is read again for what the child changed.
    Friend Sub OrderWorkflowChildFormClosed(sender As Object, e As FormClosedEventArgs)
        If IsDisposed OrElse Disposing Then Return
        If Not Visible Then Show()
        QueueOrderWorkflowRefresh()
    End Sub

    ' The grid's "pending document" watermark shows while the waiting-invoice notice does; that
    ' notice is the watermark's repaint trigger.
    Private Function HasPendingDocumentWatermark() As Boolean
        Return BtnWaithigFatoraMesg.Visible
    End Function

    ' The account quick actions on the invoice's two account boxes act on the account shown,
    ' in the invoice's currency (the text before the first "-" of its name) and work order.
    Private Function GetTreeQuickActionContext() As SilaAccountQuickActionContext
        Return TreeQuickActionContext(TreeID, TreeName)
    End Function

    Private Function GetTree2QuickActionContext() As SilaAccountQuickActionContext
        Return TreeQuickActionContext(TreeID_2, TreeName_2)
    End Function

    Private Function TreeQuickActionContext(idEditor As DevExpress.XtraEditors.TextEdit, nameEditor As DevExpress.XtraEditors.ComboBoxEdit) As SilaAccountQuickActionContext
        Return New SilaAccountQuickActionContext With {
            .TreeID = OBJ.ToDec(idEditor.Text),
            .TreeName = nameEditor.Text.Trim(),
            .CurrID = OBJ.ToDec(CurrID.Text),
            .CurrName = CurrName.Text.Split("-"c)(0).Trim(),
            .WorkOrderID = OBJ.ToDec(GarmetraAmalID.Text),
            .Owner = Me}
    End Function

    ' An allocation menu item picks its mode in the mode combo, as the menu's click closure (ExpenseModeMenuClosure.OnItemClick)
    ' does: only while expenses can be edited and for form types 2 and 4.
    Private Sub SelectExpenseAllocationMethod(index As Integer)
        If InvoiceExpenseCanEdit() AndAlso (FormType_Number = 2 OrElse FormType_Number = 4) Then _expenseMode.SelectedIndex = index
    End Sub

    ' The background half of ManufacturingEditPermissionCached's fast path: a fresh decision is
    ' stored while the cache still holds the same key (a transient denial is not stored), and the
    ' refresh flag is cleared. A failed refresh keeps the cached answer.
    Private Sub RefreshManufacturingEditPermission(key As String, action As String)
        Try
            Dim decision = SilaPermissionEvaluator.EvaluateDocumentDecision(SilaDocumentTypes.Manufacturing, action, True)
            If decision.ExecuteAllowed OrElse Not decision.Transient Then
                BeginInvoke(New Action(Sub()
                                           If Not String.Equals(_manufacturingEditPermissionKey, key, StringComparison.Ordinal) Then Return
                                           _manufacturingEditPermission = decision.ExecuteAllowed
                                           _manufacturingEditPermissionTick = Environment.TickCount
                                       End Sub))
            End If
        Catch ex As Exception
        Finally
            _manufacturingEditPermissionRefreshing = False
        End Try
    End Sub

    ' The grid's max-unit quantity edit outside fast mode: as the fast path does, the amount typed
    ' in the max unit becomes the line's unit (entered x max-unit factor / line factor, e.g.
    ' 2 x 12 / 1 = 24) and the difference goes through the ordinary quantity update.
    Private Async Function UpdateGridMaxUnitQuantityFromUserAsync(itemId As Long, idNumber As Long, enteredMaxUnitQuantity As Decimal, currentInvoiceQuantity As Decimal) As Task
        If Not Await LoadMaxUnitCacheAsync(True, itemId) Then Return
        Dim newQuantity As Decimal = enteredMaxUnitQuantity * MaxUnitCacheUnitKmia / Math.Max(CDec(OBJ.ToDec(GridView1.GetFocusedRowCellValue("UnitKmia"))), 0.000001D)
        If newQuantity <= 0D Then Return
        Await UpdateGridQuantityFromUserAsync(itemId, idNumber, newQuantity - currentInvoiceQuantity, newQuantity)
    End Function

    ' The entry session's busy strip: the save and cancel name buttons and their panel, which the
    ' busy timer sizes while an item entry runs.
    Friend ReadOnly siticonePanel1 As New Panel
    Friend ReadOnly siticoneNameButtonSave As New Button
    Friend ReadOnly siticoneNameButtonSaveFatora As New Button
    Friend ReadOnly siticoneNameButtonCancelFatora As New Button

    ' SetItemMelsavelLegacyLoop's worker: the stock rebuild (SetItemMelsavelClosure) with the values captured on the UI
    ' thread; the rebuild then refreshes the costs itself.
    Private Function SetItemMelsavelCoreAsync(selectedItem As Long, selectedStore As Long, calcDocumentWait As Boolean, skip As Integer,
                                              invoice As Object, sheet As Object, store As Object, toStore As Object, formType As Long, productItem As Object) As Task
        Dim reader As New SilaDataAccess
        reader.SQLconn.ConnectionString = OBJ.SQLconn.ConnectionString
        Dim rebuild As New SetItemMelsavelClosure With {.SkipSetItemMelsavel = skip, .DocumentFatoraID = invoice, .DocumentSheetID = sheet, .SelectedItemID = selectedItem, .DataAccess = reader, .CalcDocumentWait = calcDocumentWait,
                                     .DocumentStoreID = store, .DocumentToStoreID = toStore, .SelectedStoreID = selectedStore, .FormTypeNumber = formType, .EntajItemID = productItem, .FatoraForm = Me}
        rebuild.SetItemMelsavelLegacyLoop()
        Return Task.CompletedTask
    End Function

    ' SetItemCost's worker: refreshes the cost of the document's items (SetItemCostClosure).
    Private Function SetItemCostCoreAsync(selectedInvoice As Long, selectedItem As Long, userId As Object, locked As Boolean, formType As Long,
                                          invoice As Object, productItem As Object, sheet As Object, costAsPurchasePrice As Boolean, connectionString As String) As Task
        Dim reader As New SilaDataAccess
        reader.SQLconn.ConnectionString = connectionString
        Dim refresh As New SetItemCostClosure(Nothing) With {
            .FatoraIdValue = userId, .IsEditMode = locked, .FormTypeNumber = formType, .FatoraId = selectedInvoice, .DocIdValue = invoice,
            .DocumentType = sheet, .ProductionItemId = selectedItem, .DataAccess = reader, .ConnectionString = connectionString,
            .RefreshUnits = costAsPurchasePrice, .ManufacturedItemId = productItem, .FatoraForm = Me}
        refresh.RefreshItemCosts()
        Return Task.CompletedTask
    End Function

    ' Shows a saved invoice of this screen's book again (after a change written outside the
    ' grid); focusLine, when above 0, is the line focused after the load.
    Friend Sub LoadFatora(invoice As Long, focusLine As String, sheet As Long)
        If invoice <= 0 OrElse sheet <> CLng(DocumentType_Sheet) Then Return
        FatoraID.Text = invoice.ToString(Globalization.CultureInfo.InvariantCulture)
        FatoraID_KeyDown(Nothing, Nothing)
        If OBJ.ToDec(focusLine, Nothing) > 0 Then FocusRowByID(CInt(OBJ.ToDec(focusLine, Nothing)))
    End Sub

    ' The payment-form preference read after an invoice loads: read on a pool thread, then the
    ' "show payment form" box follows the saved preference while the same invoice is shown.
    Friend NotInheritable Class FatoraLoadBackgroundWork
        Public UiOwner As FrmFatora
        Public InvoiceId As Long
        Public DocumentType As Long
        Public ConnectionString As String
        Public ShowSadadForm As Boolean

        Public Function ResolvePaymentPreference() As VelratoInvoicePaymentPreference
            Return VelratoInvoicePaymentPreference.Read(ConnectionString, InvoiceId, DocumentType)
        End Function

        Public Sub ApplyPaymentPreference(read As Task(Of VelratoInvoicePaymentPreference))
            If read.IsFaulted OrElse read.IsCanceled OrElse read.Result Is Nothing Then Return
            Dim wanted = read.Result.ShowPaymentForm
            If wanted = ShowSadadForm OrElse UiOwner.IsDisposed OrElse Not UiOwner.IsHandleCreated Then Return
            UiOwner.BeginInvoke(New Action(Sub()
                                               If CLng(OBJ.ToDec(UiOwner.FatoraID.Text, Nothing)) = InvoiceId AndAlso CLng(UiOwner.DocumentType_Sheet) = DocumentType Then UiOwner.ChShowSadadForm.Checked = wanted
                                           End Sub))
        End Sub
    End Class

    ' The item save behind the entry box, the save button, the copies and the importers. The first
    ' save of a new invoice stores its header; with no item on the form (ItemID empty) that is all
    ' it does. Otherwise the line on the form is stored (held as a two-trip entry where the invoice
    ' allows it), its gift lines follow, and the grid, totals and notes are refreshed. A rejection
    ' goes to the running smart import instead of a dialog.
    Private Async Function SaveItemCoreAsync(useAsyncHeader As Boolean, skipSearchItem As Boolean, itemRow As DataRow) As Task
        _itemSaveAttemptedDuringOperation = True
        If DonDocumentLable.Visible OrElse (OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) <> 1) Then
            If Not SmartImportRejectLine("المستند معتمد ولا يقبل التعديل.") Then NotifyLockedEditAttempt()
            Return
        End If
        If OBJ.ToDec(FatoraID.Text, Nothing) <= 0 AndAlso Not Await CreateInvoiceHeaderAsync(useAsyncHeader) Then Return
        ' The state a purchase line's whole-document commit expects back (AddItemEntryFieldRowAsync).
        _purchaseItemCheckpointOriginalWait = CInt(OBJ.ToDec(DocumentWait.Text, Nothing))
        Dim lineItem = CLng(OBJ.ToDec(ItemID.Text, Nothing))
        If lineItem = 0 Then Return

        Dim quantity As Decimal = OBJ.ToDec(FatoraKmia.Text, Nothing)
        If OBJ.ToDec(UnitID.Text, Nothing) = 0 OrElse quantity <= 0 Then
            If Not SmartImportRejectLine("الوحدة أو الكمية غير صحيحة.") Then DevExpress.XtraEditors.XtraMessageBox.Show(Me, "الـرجـاء إدخـال الوحـدة والكميـة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' The base quantity is the unit factor times the entered quantity (12 per unit x 3 = 36).
        Dim unitFactor As Decimal = OBJ.ToDec(UnitKmia.Text, Nothing)
        Dim baseQuantity As Decimal = If(unitFactor = 0D, quantity, unitFactor * quantity)
        If Not Await CheackItemMelsavelAsync(useAsyncHeader, lineItem, baseQuantity, itemRow) Then
            If SmartImportRejectLine("لا يـوجد رصـيد كـافي لـهذا الصنــف في المخـزن") Then Return
            If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("UserSkipItemMelsavel")) = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("لا يـوجد رصـيد كـافي لـهذا الصنــف في المخـزن", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            ElseIf DevExpress.XtraEditors.XtraMessageBox.Show("تـحذير نـفـاذ الكميـة, هـل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                Return
            End If
        End If

        ' The stock side follows the form type, as BuildKmiaShraPayStatements sets it.
        Dim formType = CInt(FormType_Number)
        Dim paysOut = {1, 4, 5, 10, 14, 15, 17}.Contains(formType)
        Dim takesIn = {2, 3, 6, 13, 16, 18}.Contains(formType)
        Dim price As Decimal = OBJ.ToDec(CurrSar.Text, Nothing)
        Dim rate As Decimal = OBJ.ToDec(CurrSarf.Text, Nothing)
        Dim itemNameText = ItemName.Text.Trim()
        Dim expiry As String = If(IsDate(SlahiaDate.Text.Trim), ", SlahiaDate=" & Format(CDate(SlahiaDate.Text), "yyyy-MM-dd"), "")
        Dim fields = SilaDataAccess.WithGeneratedExpiryField(
            SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                {"FatoraID", OBJ.ToDec(FatoraID.Text)}, {"DocumentType", DocumentType_Sheet}, {"TreeCostID", OBJ.ToDec(TreeCostID.Text)},
                {"ItemID", lineItem}, {"ItemName", itemNameText}, {"UnitID", OBJ.ToDec(UnitID.Text)}, {"UnitKmia", unitFactor},
                {"FatoraKmia", quantity}, {"Kmia", baseQuantity}, {"KmiaShra", If(takesIn, baseQuantity, 0D)}, {"KmiaPay", If(paysOut, baseQuantity, 0D)},
                {"CurrSar", price}, {"Sar", price * rate}, {"Sum", OBJ.ToDec(Sum.Text)}, {"ItemCost", OBJ.ToDec(ItemCost.Text)},
                {"RecNote", Format(Now, "yyMMddHHmmss")}, {"CurrID", OBJ.ToDec(CurrID.Text)}, {"CurrSarf", rate},
                {"StoreID", OBJ.ToDec(StoreID.Text)}, {"IsEntajRow", 0}, {"HideRow", 0}
            }, SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)),
            expiry)
        Dim historyText = "إضافة صنف: [ " & lineItem & " - " & itemNameText & " ]  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  الكمية: [ " & quantity & " ]  عند الساعة: " & Now & " "

        If TwoTripItemEntryEligible(useAsyncHeader) Then
            ' Nothing: the entry was not held and the plain insert below runs; "": held; else the error.
            Dim tripError = Await TryBeginTwoTripItemEntryAsync(fields)
            If tripError IsNot Nothing Then
                If tripError <> "" Then
                    If Not SmartImportRejectLine(tripError) Then FrmVelratoErrorDetails.ShowFailure("لم يُحفظ الصنف: " & tripError, New InvalidOperationException(tripError), "FrmFatora.SaveItemCoreAsync", Me, tripError, "")
                    Return
                End If
                _completedNativeItemSaves += 1
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "إضافة صنف", historyText)
                Try
                    ClearItemDetails(False)
                    If Not ApplyTwoTripEntryDisplay(_twoTripEntry) Then
                        Await FinishTwoTripItemEntryAsync()
                        Return
                    End If
                    Await EditTblFatoraCoreAsync(useAsyncHeader, 1, True)
                    If _twoTripEntry IsNot Nothing OrElse _twoTripNeedsGridReload Then Await FinishTwoTripItemEntryAsync()
                Finally
                    FinishTwoTripItemEntryNow()
                End Try
                If OBJ.ToDec(ProgDr.Item("AutoFatoraTempShra"), Nothing) = 1 Then SetItemMelsavel(lineItem, 0L, True)
                Return
            End If
        End If

        ERR = Await AddItemEntryFieldRowAsync(useAsyncHeader, "TblFatoraHaraka", fields)
        ' A transfer line is a pair (BuildKmiaShraPayStatements): out of the source store, then, at the
        ' next IDNumber, into the target store.
        If ERR.Trim = "" AndAlso formType = 10 Then
            Dim inward As New Dictionary(Of String, Object) From {{"StoreID", OBJ.ToDec(ToStoreID.Text)}, {"KmiaShra", baseQuantity}, {"KmiaPay", 0D}}
            ERR = Await AddItemEntryFieldRowAsync(useAsyncHeader, "TblFatoraHaraka", fields.Select(Function(f) If(inward.ContainsKey(f.Key), New KeyValuePair(Of String, Object)(f.Key, inward(f.Key)), f)).ToList())
        End If
        If ERR.Trim <> "" Then
            If Not SmartImportRejectLine("لم يُحفظ الصنف: " & ERR.Trim()) Then ShowWriterRefusal("FrmFatora.SaveItemCoreAsync", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")
            Return
        End If
        _completedNativeItemSaves += 1
        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "إضافة صنف", historyText)
        If OBJ.ToDec(ProgDr("AllowGift"), Nothing) = 1 AndAlso (FormType_Number = 1 Or FormType_Number = 5) AndAlso Await GiftLinkColumnReadyAsync(useAsyncHeader) Then
            Dim lineId = CLng(OBJ.ToDec(Await GetItemEntryValueAsync(useAsyncHeader,
                "SELECT MAX(IDNumber) AS IDNumber FROM TblFatoraHaraka WHERE FatoraID=" & CLng(OBJ.ToDec(FatoraID.Text, Nothing)) & " AND DocumentType=" & CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)) & " AND ItemID=" & lineItem, "IDNumber"), Nothing))
            ERR = Await SyncGiftLinesAsync(useAsyncHeader, lineId, lineItem, quantity, New List(Of VelratoUserHistoryBatchEntry))
        End If
        ClearItemDetails(False)
        FillGrid("", -1, False, FatoraGridRefreshMode.AppendNewRows)
        If useAsyncHeader AndAlso Not Await _gridPresentationTask Then Return
        Await EditTblFatoraCoreAsync(useAsyncHeader, 1, True)
        Await ApplyItemNisbaToFatoraAsync(useAsyncHeader, lineItem, itemNameText)
        If OBJ.ToDec(ProgDr.Item("AutoFatoraTempShra"), Nothing) = 1 Then SetItemMelsavel(lineItem, 0L, True)
        ' Unless the caller goes on with its own entry, the entry box is ready for the next item.
        If Not skipSearchItem AndAlso ItemBarcode.CanFocus Then ItemBarcode.Select()
    End Function

    ' Stores the header of a new invoice: a number from the book's number table, then the TblFatora
    ' row from the screen's fields, as the manufacturing draft header is stored. On failure the
    ' number is taken back off the screen.
    Private Async Function CreateInvoiceHeaderAsync(useAsyncWriter As Boolean) As Task(Of Boolean)
        If Not PrepareShiftForSave() Then Return False
        Using BeginProgrammaticUpdate(False)
            Del.Text = "0"
            DocumentWait.Text = "1"
            DocumentType.Text = CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)).ToString(Globalization.CultureInfo.InvariantCulture)
            SaveUser.Text = User
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")
            If OBJ.ToDec(CurrSarf.Text, Nothing) <= 0 Then CurrSarf.Text = "1.0000"
            If OBJ.ToDec(CurrID.Text, Nothing) <= 0 Then CurrID.Text = CLng(OBJ.ToDec(SysCurrID, Nothing)).ToString(Globalization.CultureInfo.InvariantCulture)
            If DocumentDate.EditValue Is Nothing Then DocumentDate.EditValue = Date.Today
        End Using
        Dim header = Await AddItemEntryIdentityRowAsync(useAsyncWriter, TblFatoraNo, "FatoraID", CLng(OBJ.ToDec(User, Nothing)))
        Dim failure As String = header.ErrorMessage
        If String.IsNullOrWhiteSpace(failure) Then
            Using BeginProgrammaticUpdate(False)
                FatoraID.Text = header.Identity.ToString(Globalization.CultureInfo.InvariantCulture)
                ' An empty number takes the book's prefixed serial when it has one, else the ID.
                If DocumentNo.Text.Trim = "" Then DocumentNo.Text = If(VelratoDocumentNumbering.TryAllocate(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(DocumentType_Sheet, Nothing))), FatoraID.Text)
            End Using
            Dim context = CaptureFatoraJournalContext()
            Dim committed As DataRow = Nothing
            Dim keep As Action(Of DataRow) = Sub(row) committed = row
            failure = If(useAsyncWriter, Await OBJ.AddNewRowByTableNameAsync("TblFatora", Me, keep), OBJ.AddNewRowByTableNameCached("TblFatora", Me, keep))
            If String.IsNullOrWhiteSpace(failure) Then
                RememberInvoiceOriginalHeader(committed, context)
                is_Dirty = True
                Return True
            End If
        End If
        Using BeginProgrammaticUpdate(False)
            FatoraID.Text = ""
        End Using
        If Not SmartImportRejectLine("لم يُحفظ رأس المستند: " & failure) Then ShowWriterRefusal("FrmFatora.CreateInvoiceHeaderAsync", failure, "تعذر حفظ رأس المستند. راجع البيانات ثم أعد المحاولة.")
        Return False
    End Function

    ' Copies the shown invoice into a new waiting invoice: "CopyFatora" into the given book (or one
    ' the user picks when none is given), "ConvertToFatoraPay" and "FinalFatoraPay"/"FinalFatoraShra"
    ' into a book of the given form type. Header and lines take the new number, book and save stamp,
    ' each line's stock side follows the target type, then marble details and expenses follow
    ' (FinishInvoiceCopy). The new invoice opens in a screen of its own.
    Friend Sub SaveNewFatora(mode As String, targetFormType As Long, targetSheet As Long)
        Dim sourceInvoice = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim sourceSheet = CLng(OBJ.ToDec(DocumentType_Sheet, Nothing))
        If sourceInvoice <= 0 OrElse sourceSheet <= 0 Then Return
        If targetSheet = 0 Then targetSheet = PickCopyBook(targetFormType)
        If targetSheet = 0 Then Return
        Dim userNo = CLng(OBJ.ToDec(User, Nothing))
        Dim newInvoice As Long
        Dim sourceLines As New List(Of Long), sourceItems As New List(Of Long)
        Try
            Using con As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
                con.Open()
                Using tx = con.BeginTransaction()
                    Dim book = ReadCopyTable(con, tx, "SELECT DocumentType, TblNoName, SheetName FROM TblSheet WHERE Del<>1 AND SheetID=@p0", targetSheet)
                    If book.Rows.Count = 0 Then Throw New InvalidOperationException("يجـب إخـتـيار دفـتـر أولا")
                    targetFormType = CLng(OBJ.ToDec(book.Rows(0)("DocumentType"), Nothing))
                    Using numberCommand As New SqlClient.SqlCommand("INSERT INTO [" & CStr(book.Rows(0)("TblNoName")).Replace("]", "]]") & "](SaveUser) VALUES(@user); SELECT CAST(SCOPE_IDENTITY() AS bigint)", con, tx)
                        numberCommand.Parameters.AddWithValue("@user", userNo)
                        newInvoice = CLng(numberCommand.ExecuteScalar())
                    End Using
                    Dim stamp As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"FatoraID", newInvoice}, {"DocumentType", targetSheet}, {"DocumentWait", 1}, {"Del", 0}, {"QaidID", 0},
                        {"SaveUser", userNo}, {"SaveDate", Format(Now, SysDateFormat)}, {"SaveTime", Format(Now, "HH:mm:ss")}, {"FatoraBusy", 0}}
                    Dim header = ReadCopyTable(con, tx, "SELECT * FROM TblFatora WHERE FatoraID=@p0 AND DocumentType=@p1", sourceInvoice, sourceSheet)
                    If header.Rows.Count <> 1 Then Throw New DBConcurrencyException("تعذر التقاط رأس المستند المحفوظ.")
                    stamp("DocumentNo") = newInvoice.ToString(Globalization.CultureInfo.InvariantCulture)
                    InsertCopiedRow(con, tx, "TblFatora", header.Rows(0), stamp)
                    stamp.Remove("DocumentNo")
                    ' The stock side follows the target type (see BuildKmiaShraPayStatements).
                    Dim paysOut = {1L, 4L, 5L, 10L, 14L, 15L, 17L}.Contains(targetFormType)
                    Dim takesIn = {2L, 3L, 6L, 13L, 16L, 18L}.Contains(targetFormType)
                    For Each line As DataRow In ReadCopyTable(con, tx, "SELECT * FROM TblFatoraHaraka WHERE FatoraID=@p0 AND DocumentType=@p1 ORDER BY IDNumber", sourceInvoice, sourceSheet).Rows
                        sourceLines.Add(CLng(OBJ.ToDec(line("IDNumber"), Nothing)))
                        sourceItems.Add(CLng(OBJ.ToDec(line("ItemID"), Nothing)))
                        Dim quantity = OBJ.ToDec(line("Kmia"), Nothing)
                        stamp("KmiaShra") = If(takesIn, quantity, 0D)
                        stamp("KmiaPay") = If(paysOut, quantity, 0D)
                        InsertCopiedRow(con, tx, "TblFatoraHaraka", line, stamp)
                    Next
                    ' A proforma saved as final is closed as converted (Del 2), its note naming the invoice it became;
                    ' ApplyProformaConversionState and ProformaConvertGate read that back.
                    If mode.StartsWith("FinalFatora", StringComparison.Ordinal) AndAlso IsProformaBook() Then
                        _convertedTargetSheetName = Convert.ToString(book.Rows(0)("SheetName")) : _convertedTargetFatora = newInvoice
                        Dim note = Convert.ToString(header.Rows(0)("FatoraNote")).Trim()
                        Using mark As New SqlClient.SqlCommand("UPDATE TblFatora SET Del=2, FatoraType=1, FatoraNote=@note WHERE FatoraID=@invoice AND DocumentType=@sheet", con, tx)
                            mark.Parameters.AddWithValue("@note", If(note = "", "", note & Environment.NewLine) & ConvertedLine())
                            mark.Parameters.AddWithValue("@invoice", sourceInvoice) : mark.Parameters.AddWithValue("@sheet", sourceSheet)
                            mark.ExecuteNonQuery()
                        End Using
                    End If
                    tx.Commit()
                End Using
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر نسخ المستند؛ لم يُحفظ شيء.", ex, "FrmFatora.SaveNewFatora", Me, ex.GetBaseException().Message, "")
            Return
        End Try
        Dim notice = FinishInvoiceCopy(sourceLines, sourceItems, newInvoice, targetSheet, targetFormType)
        SetUserHistory(targetSheet, newInvoice, mode, mode & ": [ " & LblTitel.Text & " ] رقم: [ " & sourceInvoice & " ] إلى رقم: [ " & newInvoice & " ]  عند الساعة: " & Now & " ")
        If notice <> "" Then DevExpress.XtraEditors.XtraMessageBox.Show(Me, notice, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Dim copy As New FrmFatora With {.DocumentType_Sheet = targetSheet, .SelectedFatoraID = newInvoice, .MinimizeBox = False}
        copy.Show()
    End Sub

    ' The book a copy goes to: the only book of the form type, or the one the user picks (any type
    ' when formType is 0), among the books the user's group may use. 0 when none.
    Private Function PickCopyBook(formType As Long) As Long
        Dim filter = " FROM TblSheet WHERE Del<>1" & If(formType <> 0, " AND DocumentType=@type", "") & VelratoBranchScope.BookCondition("BranchID") &
                     If(OBJ.ToDec(User, Nothing) <> 0, " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=@user))", "")
        Dim parameters As Func(Of List(Of SqlClient.SqlParameter)) = Function() New List(Of SqlClient.SqlParameter) From {
            New SqlClient.SqlParameter("@type", formType), New SqlClient.SqlParameter("@user", CLng(OBJ.ToDec(User, Nothing)))}
        Dim books As DataTable
        Using con As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString), command As New SqlClient.SqlCommand("SELECT SheetID" & filter, con)
            command.Parameters.AddRange(parameters().ToArray())
            books = New DataTable
            Using adapter As New SqlClient.SqlDataAdapter(command)
                adapter.Fill(books)
            End Using
        End Using
        If books.Rows.Count = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return 0
        End If
        If books.Rows.Count = 1 Then Return CLng(OBJ.ToDec(books.Rows(0)("SheetID"), Nothing))
        Using picker As New FrmSearch
            picker.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5" & filter & " ORDER BY SheetID"
            picker.QueryParameters = parameters()
            picker.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
            picker.Height = 400
            picker.Text = "الـرجـاء إخـتـيـار دفـتـر"
            picker.ShowDialog(Me)
            Return picker.ReturnedNo
        End Using
    End Function

    Private Shared Function ReadCopyTable(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, sql As String, ParamArray values As Object()) As DataTable
        Using command As New SqlClient.SqlCommand(sql, con, tx), adapter As New SqlClient.SqlDataAdapter(command)
            For index = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & index, values(index))
            Next
            Dim table As New DataTable
            adapter.Fill(table)
            Return table
        End Using
    End Function

    ' Inserts a copy of row into table, with the values in stamp for the columns it names; the
    ' identity line number and row-version columns are left to the server.
    Private Shared Sub InsertCopiedRow(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, table As String, row As DataRow, stamp As IDictionary(Of String, Object))
        Using command As New SqlClient.SqlCommand("", con, tx)
            Dim columns As New List(Of String)
            For Each column As DataColumn In row.Table.Columns
                If String.Equals(column.ColumnName, "IDNumber", StringComparison.OrdinalIgnoreCase) OrElse column.DataType Is GetType(Byte()) Then Continue For
                Dim name = "@c" & columns.Count.ToString(Globalization.CultureInfo.InvariantCulture)
                command.Parameters.AddWithValue(name, If(stamp.ContainsKey(column.ColumnName), stamp(column.ColumnName), row(column)))
                columns.Add("[" & column.ColumnName.Replace("]", "]]") & "]")
            Next
            command.CommandText = "INSERT INTO " & table & "(" & String.Join(",", columns) & ") VALUES(" &
                                  String.Join(",", Enumerable.Range(0, columns.Count).Select(Function(i) "@c" & i.ToString(Globalization.CultureInfo.InvariantCulture))) & ")"
            command.ExecuteNonQuery()
        End Using
    End Sub

    ' A header-save line fix may ride with the header only when it is scoped to this document's
    ' lines: its WHERE names both FatoraID and DocumentType, as the dimension fix and the pending
    ' store move do.
    Private Shared Function KeyHasLineIdentityFields(statement As String) As Boolean
        If String.IsNullOrWhiteSpace(statement) Then Return False
        Dim at = statement.IndexOf(" WHERE ", StringComparison.OrdinalIgnoreCase)
        If at < 0 Then Return False
        Dim filter = statement.Substring(at)
        Return filter.IndexOf("FatoraID=", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso filter.IndexOf("DocumentType=", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ' Reads the stored header row of one invoice, the row header saves are compared against.
    Friend NotInheritable Class TableEntryReloader
        Friend Shared Function Load(connectionString As String, invoice As Long, sheet As Long) As DataTable
            Using con As New SqlClient.SqlConnection(connectionString),
                  command As New SqlClient.SqlCommand("SELECT * FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet", con),
                  adapter As New SqlClient.SqlDataAdapter(command)
                command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                Dim table As New DataTable
                adapter.Fill(table)
                Return table
            End Using
        End Function
    End Class

    ' The expense save button's tracked work: the lines captured at click time are saved in one
    ' transaction off the UI thread against the snapshot read then; the screen reads the stored
    ' lines again only while it still shows the same expense read.
    Private Async Function ProcessInvoiceExpenseEntryAsync(invoice As Long, sheet As Long, connection As String,
                                                           lines As IEnumerable(Of VelratoInvoiceExpenseLine),
                                                           expected As IEnumerable(Of VelratoInvoiceExpenseLine),
                                                           mode As SilaInvoiceExpenseAllocationMode,
                                                           inputs As IDictionary(Of Long, VelratoInvoiceExpenseAllocationInput),
                                                           formType As Integer, version As Integer, snapshot As String) As Task
        Dim committedSnapshot = Await Task.Run(Function() SaveExpenseDraftTransaction(connection, invoice, sheet, formType, snapshot, lines, mode, expected, inputs))
        If Not IsCurrentInvoiceExpenseRead(version, invoice, sheet, connection, formType) Then Return
        UpdateInvoiceDocumentSnapshot(committedSnapshot, connection, invoice, sheet)
        NotifyInvoiceExpenseSaved()
    End Function

    ' What one expense read is for: the invoice, its book and the company.
    Private NotInheritable Class ExpenseReadRequest
        Public ReadOnly Invoice As Long
        Public ReadOnly DocumentType As Long
        Public ReadOnly Connection As String
        Public Sub New(invoice As Long, sheet As Long, connection As String)
            Me.Invoice = invoice
            DocumentType = sheet
            Me.Connection = connection
        End Sub
    End Class

    ' One expense read, filled off the UI thread: the stored lines, the posted legacy sources'
    ' base total and the count of all sources, the journal lock and the allocation mode.
    Private NotInheritable Class ExpenseReadSnapshot
        Public ReadOnly Request As ExpenseReadRequest
        Public Lines As List(Of VelratoInvoiceExpenseLine)
        Public LegacyTotal As Decimal
        Public LegacySourceCount As Integer
        Public QaidLocked As Boolean
        Public ManualRows As SilaInvoiceExpenseAllocationMode
        Public Sub New(request As ExpenseReadRequest)
            Me.Request = request
        End Sub
        Public Sub ReadLegacyExpenses()
            Lines = VelratoInvoiceExpenseService.LoadLines(Request.Connection, Request.Invoice, Request.DocumentType)
            Dim legacy = VelratoInvoiceExpenseService.LoadLegacySources(Request.Connection, Request.Invoice, Request.DocumentType)
            LegacyTotal = legacy.Rows.Cast(Of DataRow)().Where(Function(row) CBool(row("IsPosted"))).Sum(Function(row) Convert.ToDecimal(row("BaseAmount")))
            LegacySourceCount = legacy.Rows.Count
            QaidLocked = ReadInvoiceExpenseQaidLock(Request.Connection, Request.Invoice, Request.DocumentType)
            ManualRows = VelratoInvoiceExpenseService.LoadAllocationMode(Request.Connection, Request.Invoice, Request.DocumentType)
        End Sub
    End Class

    ' The production item picker's scope guard: a pick still applies while the screen shows the
    ' company and book the picker was opened for.
    Private Function CanClearProductionItemPickerForNavigation(openedConnection As String, sheet As Long, invoice As Long, rowCount As Integer, openedSheet As Long) As Boolean
        Return String.Equals(openedConnection, If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString), StringComparison.Ordinal) AndAlso sheet = CLng(OBJ.ToDec(openedSheet, Nothing))
    End Function

    ' Approval's background step: the cash/card split (with the card account) is kept for the
    ' invoice, so the payment form offers it again. A failure is only recorded.
    Private Shared Sub SavePaymentPreferenceAndPayCard(invoice As Long, sheet As Long, connectionString As String, userId As Long, preference As VelratoInvoicePaymentPreference)
        Try
            VelratoInvoicePaymentPreference.Save(connectionString, invoice, sheet, preference, userId)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.SavePaymentPreferenceAndPayCard", "", Nothing)
        End Try
    End Sub

    ' The currency the saved invoice holds (CurrID, CurrSarf and the currency's name), read back
    ' after a failed marble currency change.
    Private Shared Function LoadSavedMarbleCurrency(connectionString As String, invoice As Long, sheet As Long) As DataTable
        Using con As New SqlClient.SqlConnection(connectionString),
              command As New SqlClient.SqlCommand("SELECT a.CurrID, a.CurrSarf, ISNULL(c.CurrName, N'') AS CurrName FROM dbo.TblFatora a LEFT JOIN dbo.TblCurrency c ON c.CurrID=a.CurrID WHERE a.FatoraID=@invoice AND a.DocumentType=@sheet", con),
              adapter As New SqlClient.SqlDataAdapter(command)
            command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            Dim table As New DataTable
            adapter.Fill(table)
            Return table
        End Using
    End Function

    ' The journal snapshot committed for the approved invoice in this session (Nothing when none was
    ' posted here), read before the invoice is reopened, as the approval path reads it.
    Private Function LegacyApprovedSnapshotHash(invoice As Long, sheet As Long, connectionString As String) As String
        Dim snapshot As String = Nothing
        SyncLock PendingSaveQaidLock
            JournalCommittedSnapshots.TryGetValue(InvoiceJournalTaskKey(invoice, sheet, connectionString), snapshot)
        End SyncLock
        Return snapshot
    End Function

    ' The items the manufacturing product picker offers: the live items that have a recipe (TblTarkeba
    ' rows naming them as the product). The picker itself applies the book's item groups.
    Private Shared Function GetManufacturingProductItemIds(connectionString As String, sheet As Long) As Long()
        Dim ids As New List(Of Long)
        Using con As New SqlClient.SqlConnection(connectionString),
              command As New SqlClient.SqlCommand("SELECT DISTINCT r.MontajID FROM dbo.TblTarkeba r JOIN dbo.TblItem i ON i.ItemID=r.MontajID WHERE ISNULL(i.Del,0)<>1", con)
            con.Open()
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ids.Add(Convert.ToInt64(reader(0), Globalization.CultureInfo.InvariantCulture))
                End While
            End Using
        End Using
        Return ids.ToArray()
    End Function

    ' A new manufacturing output for the picked item: its name and default unit, one unit made.
    Private Shared Function GetManufacturingBatchOutputByItemId(connectionString As String, itemId As Long) As SilaManufacturingBatchOutput
        Using con As New SqlClient.SqlConnection(connectionString),
              command As New SqlClient.SqlCommand("SELECT TOP(1) i.ItemName, u.UnitID, u.UnitKmia FROM dbo.TblItem i LEFT JOIN dbo.TblUnity u ON u.ItemID=i.ItemID AND u.UnitDefult=1 WHERE i.ItemID=@item", con)
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemId
            con.Open()
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Throw New InvalidOperationException("الصنف المختار غير موجود.")
                Return New SilaManufacturingBatchOutput With {
                    .ItemID = itemId,
                    .ItemName = Convert.ToString(reader(0), Globalization.CultureInfo.CurrentCulture),
                    .UnitID = If(reader.IsDBNull(1), 0L, Convert.ToInt64(reader(1), Globalization.CultureInfo.InvariantCulture)),
                    .UnitFactor = If(reader.IsDBNull(2), 1D, Convert.ToDecimal(reader(2), Globalization.CultureInfo.InvariantCulture)),
                    .Quantity = 1D}
            End Using
        End Using
    End Function

End Class
