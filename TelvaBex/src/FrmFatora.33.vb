' Validates an invoice held in the form's controls and, when every check passes, posts it through
' helpers of the partial class that write the header and its journal. FatoraDon runs its guard
' steps in a fixed order: pending work, permissions, hotel room data, account, store, order link,
' manufacturing cost, serial numbers and credit limit. Each step returns False on its first
' failure, often after showing a message or opening a picker. The posting branch depends on
' FormType_Number and on whether TreeID is set. Cash documents of types 1 and 3 pass through
' FrmSadad to collect payment, and other documents are posted with nothing paid. The state
' involved includes the form's text fields, is_Dirty, the user row UserDr and the journal snapshot
' dictionary read under PendingSaveQaidLock.
Imports System.Globalization
Imports System.Threading.Tasks
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' Returns True once the document is posted, or when Don is False and the draft save succeeds.
    ''' Returns False as soon as a check fails, although some branches write data before stopping,
    ''' such as the draft save when approval is denied or the booking link update. AllowPrint only
    ''' controls the print after posting.
    ''' </summary>
    Public Function FatoraDon(Optional Don As Boolean = False, Optional AllowPrint As Boolean = True) As Boolean
        ' With Don False the whole validation chain is skipped and the draft save's result is
        ' returned directly, so every later step runs with Don True.
        If Not Don Then Return SaveInvoiceDraftWithoutPosting()
        ' A saved invoice (FatoraID above 0) can only continue while DocumentWait is 1; any other
        ' wait value stops here without a message.
        If OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1 Then Return False
        ' In atomic sales posting mode the grid is reloaded in full and totals are confirmed
        ' before the line order is saved, so both reflect the current rows. This refresh is
        ' skipped while _invoicePostingPreparing is set.
        If UsesAtomicSalesPosting AndAlso Not _invoicePostingPreparing Then
            FillGrid("", -1, False, FatoraGridRefreshMode.Full)
            If Not EnsurePendingFatoraTotalsBeforeSave() Then Return False
        End If
        If Not SavePendingInvoiceLineOrder() Then Return False
        ' An unfinished background journal save for this invoice and document type blocks posting;
        ' a finished or absent task lets it through.
        Dim pendingSave = GetPendingSaveQaidTask(OBJ.ToDec(FatoraID.Text), DocumentType_Sheet)
        If pendingSave IsNot Nothing AndAlso Not pendingSave.IsCompleted Then Return False
        If Not ConfirmedProductionQuantityReady() Then Return False
        ' Because Don is True past the early return, requiredState is empty for any invoice that
        ' has a FatoraID. The permission check below therefore applies only to a new document
        ' (FatoraID 0), where EditActionFor receives True and the DocumentWait value.
        Dim requiredState As String = If(Don AndAlso OBJ.ToDec(FatoraID.Text) <> 0, String.Empty, VelratoDocumentStateAction.EditActionFor(OBJ.ToDec(FatoraID.Text) = 0, OBJ.ToDec(DocumentWait.Text)))
        If requiredState <> String.Empty AndAlso
           Not SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, requiredState, True) Then
            XtraMessageBox.Show(VelratoDocumentStateAction.EditDeniedMessage(requiredState),
                                "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        ' Unfinished item entry, unresolved shortcut entries or totals that cannot be settled each
        ' stop posting. Totals are checked again after the shortcut entries complete.
        If HasPendingItemEntry() Then Return False
        If Not CompletePendingShortcutEntries() Then Return False
        If Not EnsurePendingFatoraTotalsBeforeSave() Then Return False

        ' Posting stops silently while DonDocumentLable is shown.
        If DonDocumentLable.Visible = True Then Return False
        If Don AndAlso Not ConfirmInvoiceProjectItemBudget() Then Return False

        ' On hotel sheets with room management access, when the grid is still empty but a room is
        ' chosen, the room itself is added as the invoice line before other checks run, with
        ' HajezDay as its quantity.
        If Sheet_Fatora_Hotel = 1 AndAlso GlobalVariables.FormAccess("إدارة الغرف", False) Then
            If (GridView1.RowCount = 0 And OBJ.ToDec(RoomID.Text) <> 0) Then
                If OBJ.ToDec(RoomID.Text) = 0 Then
                    XtraMessageBox.Show("يجب إختيـار الغرفة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    RoomName_ButtonClick(Nothing, Nothing)
                    Return False
                End If
                Dim CheckInDateEmpty = IsNothing(CheckInDate.EditValue)
                Dim CheckOutDateEmpty = IsNothing(CheckOutDate.EditValue)
                ' The combined test is true whenever either date is Nothing, so both dates must be
                ' set to go on.
                If (CheckInDateEmpty OrElse CheckOutDateEmpty) OrElse (CheckInDateEmpty AndAlso (Not CheckOutDateEmpty)) OrElse (CheckInDateEmpty AndAlso CheckOutDateEmpty = False) Then
                    XtraMessageBox.Show("يجب إدخال تاريخ الدخول والخروج أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
                If CheckInDateEmpty = False Then
                    If CheckOutDateEmpty = True Then
                        XtraMessageBox.Show("يجب إدخال تاريخ الدخول أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        CheckInDate.Select()
                        CheckInDate.ShowPopup()
                        Return False
                    End If
                End If
                If (CheckInDateEmpty = True) AndAlso (CheckOutDateEmpty = False) Then
                    XtraMessageBox.Show("يجب إدخال تاريخ الخروج أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    CheckOutDate.Select()
                    CheckOutDate.ShowPopup()
                    Return False
                End If
                ' An account is required before the room line is added: the picker opens, and
                ' posting stops if the account is still empty.
                If OBJ.ToDec(TreeID.Text) = 0 Then
                    TreeName_ButtonClick(Nothing, Nothing)
                    If OBJ.ToDec(TreeID.Text) = 0 Then Return False
                End If
                ' The room is itself an item. Its ItemID is placed in ItemBarcode and the enter
                ' handler resolves it. If no ItemID results, posting stops; otherwise the quantity
                ' is set to HajezDay and the line is saved.
                Dim TadDr = OBJ.GetDataTable("SELECT TOP(1) * FROM TblItem a WHERE a.ItemID=" & OBJ.ToDec(RoomID.Text))
                If Not IsNothing(TadDr) = True AndAlso TadDr.Rows.Count > 0 Then
                    Dim ItemBarcode_ = OBJ.ToDec(TadDr.Rows(0)("ItemID"))
                    If ItemBarcode_ <> 0 Then
                        ItemBarcode.Text = ItemBarcode_
                        BtnEnter_Click(Nothing, Nothing, 0, 0, 0)
                        If OBJ.ToDec(ItemID.Text) = 0 Then Return False
                        FatoraKmia.Text = OBJ.ToDec(HajezDay.Text)
                        BtnSaveItem_Click(Nothing, Nothing, False)
                    End If
                End If
            End If
            ' An invoice with a room but no booking link becomes its own booking. HajezID and
            ' HajezDocumentType take the invoice's own id and sheet type, and the same values are
            ' written to TblFatora through the draft tool so the row matches the form. Failure to
            ' open or run the tool stops posting.
            If OBJ.ToDec(FatoraID.Text) <> 0 And OBJ.ToDec(RoomID.Text) <> 0 And OBJ.ToDec(HajezID.Text) = 0 Then
                HajezID.Text = OBJ.ToDec(FatoraID.Text)
                HajezDocumentType.Text = OBJ.ToDec(DocumentType_Sheet)
                Dim HajezStr = "UPDATE TblFatora SET HajezID=" & OBJ.ToDec(FatoraID.Text) & ", HajezDocumentType=" & OBJ.ToDec(DocumentType_Sheet) & " WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & "AND DocumentType=" & DocumentType_Sheet & " "
                Dim InvoiceDraftTool = OpenInvoiceDraftTool()
                If InvoiceDraftTool Is Nothing OrElse Not ExecuteInvoiceDraftTool(InvoiceDraftTool, {HajezStr}) Then Return False
            End If
        Else
            ' Outside hotel mode the invoice must already be saved and have at least one grid row.
            If OBJ.ToDec(FatoraID.Text) = 0 Then Return False
            If GridView1.RowCount = 0 Then Return False
        End If
        ' A sheet must be chosen; a DocumentType_Sheet of 0 stops with a message.
        If OBJ.ToDec(DocumentType_Sheet) = 0 Then
            XtraMessageBox.Show("لايمكن إعتماد الفاتورة, يجب إختيار دفتر أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' Don is always True here, so this block runs on every posting call.
        If Don OrElse (is_Dirty AndAlso OBJ.ToDec(FatoraID.Text) <> 0 And GridView1.RowCount > 0) Then
            ' HasApprove is False for form types 5, 6, 10, 13, 14, 17 and 18, which skips the
            ' account and delivery date requirements below for them.
            Dim HasApprove As Boolean = FormType_Number <> 5 AndAlso FormType_Number <> 17 AndAlso FormType_Number <> 6 AndAlso FormType_Number <> 10 AndAlso FormType_Number <> 13 AndAlso FormType_Number <> 18 AndAlso FormType_Number <> 14
            ' When approval is refused, the outcome depends on the cause. A transient check
            ' failure stops with a retry message and saves nothing. A real refusal still saves the
            ' draft without posting and then shows the notice through ShowApprovalNotAllowedOnce.
            If UserDr IsNot Nothing AndAlso Not InvoiceApproveAllowed() Then
                If _approveCheckTransient Then
                    XtraMessageBox.Show("تعذر التحقق من صلاحية الاعتماد الآن بسبب تعثر الاتصال. حاول مرة أخرى.",
                                        "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
                SaveInvoiceDraftWithoutPosting()
                ShowApprovalNotAllowedOnce()
                Return False
            End If
            ' Except under SystemType 5, an empty TreeID is accepted only when
            ' Sheet_FatoraNaqdyAjel is not 2 and the user row has AllowFatoraNaqdy set and a
            ' KhazenaID. Otherwise the account picker opens, and an empty result stops posting
            ' with a reason.
            If HasApprove AndAlso OBJ.ToDec(ProgDr("SystemType")) <> 5 AndAlso OBJ.ToDec(TreeID.Text) = 0 Then
                If Sheet_FatoraNaqdyAjel = 2 OrElse IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("AllowFatoraNaqdy")) = 0 OrElse UserDr("KhazenaID") = 0 Then
                    TreeName_ButtonClick(Nothing, Nothing)
                    If OBJ.ToDec(TreeID.Text) = 0 Then
                        ShowAccountRequiredReason()
                        Return False
                    End If
                End If
            End If
            ' FatoraType index 2 needs an account and a delivery date no earlier than the document
            ' date. With an empty account the picker opens and posting stops even if one is
            ' chosen, so the user must post again.
            If HasApprove AndAlso OBJ.ToDec(TreeID.Text) = 0 AndAlso FatoraType.SelectedIndex = 2 Then
                TreeName_ButtonClick(Nothing, Nothing)
                Return False
            ElseIf HasApprove AndAlso FatoraType.SelectedIndex = 2 Then
                ' A DBNull or Nothing delivery date opens the date picker instead of showing a
                ' message.
                If IsDBNull(DocumentDateTaslem.EditValue) OrElse DocumentDateTaslem.EditValue = Nothing Then
                    DocumentDateTaslem.Select()
                    DocumentDateTaslem.ShowPopup()
                    Return False
                ElseIf CDate(DocumentDateTaslem.EditValue) < CDate(DocumentDate.EditValue) Then
                    XtraMessageBox.Show("يجب أن يكون تاريخ الإستلام أكبر من أو يساوي تاريخ الفاتورة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    DocumentDateTaslem.Select()
                    DocumentDateTaslem.ShowPopup()
                    Return False
                End If
            End If

            ' A store typed by name without an id is looked up in TblStore, with single quotes
            ' doubled for the SQL literal. If the name matches no store, the id stays 0 and the
            ' next check stops posting.
            If OBJ.ToDec(StoreID.Text) = 0 And StoreName.Text.Trim = "" Then
                XtraMessageBox.Show("الرجـاء إختـيار المخـزن أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ClearItemDetails(False)
                Return False
            ElseIf OBJ.ToDec(StoreID.Text) = 0 And StoreName.Text.Trim <> "" Then
                StoreID.Text = OBJ.ToDec(OBJ.GetValue("SELECT StoreID FROM TblStore WHERE StoreName=N'" & StoreName.Text.Trim.Replace("'", "''") & "'", "StoreID"))
            End If

            If OBJ.ToDec(StoreID.Text) = 0 Then
                XtraMessageBox.Show("الرجـاء إختـيار المخـزن أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ClearItemDetails(False)
                Return False
            End If

            ' When order entry is enabled, an order link is required except on document types 17
            ' and 18. Users with SkipFatoraGarmetra 0 are blocked. Others are asked, and answering Yes
            ' stops so the order can be entered first.
            If SilaLegacyOrderLink.UiVisible AndAlso ProgDr("EnterFatoraGarmetra") = 1 And
               (DocumentType_Sheet <> 17 And DocumentType_Sheet <> 18) And OBJ.ToDec(OBJ.ToDec(FatoraGarmetraPayShraID.Text)) = 0 Then
                ' An empty FatoraGarmetraPayShraType falls back to a fixed label used only in the
                ' prompts below.
                Dim FatoraGarmetraPayShraType_ = FatoraGarmetraPayShraType.Text
                If FatoraGarmetraPayShraType_ = "" Then FatoraGarmetraPayShraType_ = "أمر بيع/ شراء"
                ' Only a user row with SkipFatoraGarmetra 0 is blocked outright. With no user row,
                ' or any other value, the Yes/No prompt is shown, and No lets posting continue
                ' without the link.
                If UserDr IsNot Nothing AndAlso UserDr("SkipFatoraGarmetra") = 0 Then
                    XtraMessageBox.Show("الرجـاء إختـيار " & FatoraGarmetraPayShraType_ & " أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ClearItemDetails(False)
                    Return False
                ElseIf XtraMessageBox.Show("هل تريد إدخال " & FatoraGarmetraPayShraType_ & " أولا ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Return False
                End If
            End If

            ' For form type 14 with the manufacturing batch UI active, posting needs products, a
            ' ready snapshot and confirmed quantities, and otherwise switches to the products tab.
            ' Without that UI, a single product (EntajItemID) must be chosen, and its cost is
            ' computed from the invoice totals.
            If FormType_Number = 14 AndAlso IsManufacturingBatchUiActive Then
                If Not (HasManufacturingBatchProducts AndAlso
                   ManufacturingBatchSnapshotReady AndAlso
                   ManufacturingBatchQuantityReady()) Then
                    XtraMessageBox.Show(Me, "أضف منتجات التصنيع وانتظر اكتمال قراءتها وأكد الكميات قبل الاعتماد.", "منتجات التصنيع")
                    XtraTabControl1.SelectedTabPage = _manufacturingProductsPage
                    Return False
                End If
            ElseIf FormType_Number = 14 Then
                If OBJ.ToDec(EntajItemID.Text) = 0 Then
                    XtraMessageBox.Show("الرجـاء إختـيار اسم المنتج أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ClearItemDetails(False)
                    BtnEntajSearchItem_Click(Nothing, Nothing)
                    Return False
                Else
                    Dim CurrFatoraTotal_ = OBJ.ToDec(CurrFatoraTotal.Text)
                    Dim FatoraTotalMasrof_ = OBJ.ToDec(FatoraTotalMasrof.Text)
                    Dim Altahmel_ = OBJ.ToDec(AltahmelQema.Text)
                    ' Integrated expense documents multiply the net amount by the rate, add
                    ' expenses and loading value, then divide back by the rate. Example:
                    ' CurrFatoraAlsafy 100, CurrSarf 2, FatoraTotalMasrof 20 and AltahmelQema 10
                    ' give 200, then (200 + 20 + 10) / 2 = 115.000. Both roundings use three
                    ' places away from zero, and the rate and quantity must be above 0 so the
                    ' divisions are defined.
                    If IsIntegratedExpenseDocument Then
                        Dim Sarf_ = CDec(OBJ.ToDec(CurrSarf.Text))
                        If Sarf_ <= 0 OrElse OBJ.ToDec(EntajFatoraKmia.Text) <= 0 Then
                            XtraMessageBox.Show("تأكد من كمية الإنتاج وسعر الصرف قبل الاعتماد.",
                                                "تكلفة التصنيع")
                            Return False
                        End If
                        Dim FatoraAlsafy_ As Decimal
                        FatoraAlsafy_ = Decimal.Round(CDec(OBJ.ToDec(CurrFatoraAlsafy.Text)) * Sarf_, 3, MidpointRounding.AwayFromZero)
                        EntajSum.Text = Decimal.Round((FatoraAlsafy_ + CDec(FatoraTotalMasrof_) + CDec(Altahmel_)) / Sarf_, 3, MidpointRounding.AwayFromZero).ToString("0.000")
                    Else
                        If OBJ.ToDec(EntajFatoraKmia.Text) <= 0 Then
                            XtraMessageBox.Show("تأكد من كمية الإنتاج قبل الاعتماد.",
                                                "تكلفة التصنيع")
                            Return False
                        End If
                        ' Otherwise the cost is the plain sum of CurrFatoraTotal,
                        ' FatoraTotalMasrof and AltahmelQema, with no rate applied.
                        EntajSum.Text = OBJ.ToDec(CurrFatoraTotal_ + FatoraTotalMasrof_ + Altahmel_, "n3")
                    End If
                    ' Unit cost is total cost divided by production quantity, kept to six
                    ' decimals; continuing the example with EntajFatoraKmia 4 gives 115 / 4 =
                    ' 28.75.
                    EntajCurrSar.Text = OBJ.ToDec(OBJ.ToDec(EntajSum.Text) / OBJ.ToDec(EntajFatoraKmia.Text), "n6")
                End If
            End If

            ' Del is captured here, before posting, and at the end it decides which history entry
            ' is written.
            Dim Del_ = OBJ.ToDec(Del.Text)
            ' Serial number checking applies only with serial number access and form types 1, 2,
            ' 3, 4, 6, 10, 15 or 16.
            Dim CheckSerialNo = GlobalVariables.FormAccess("الأرقام التسلسلية", False) AndAlso (FormType_Number = 1 OrElse FormType_Number = 2 OrElse FormType_Number = 3 OrElse FormType_Number = 4 OrElse FormType_Number = 6 OrElse FormType_Number = 10 OrElse FormType_Number = 15 OrElse FormType_Number = 16)
            If CheckSerialNo Then
                Dim RetSerial = True
                ' Serial counts come from one grouped query over the distinct ItemIDNumber values
                ' of serial-tracked rows, and each row's quantity is then compared with its count.
                Dim FatoraKmiaBySerial As New Dictionary(Of Long, Decimal)
                Dim ItemsToCheck As New HashSet(Of Long)
                For i As Integer = 0 To GridView1.RowCount - 1
                    If OBJ.ToDec(GridView1.GetRowCellDisplayText(i, colItemHasSerialNumber)) = 1 Then
                        ItemsToCheck.Add(OBJ.ToDec(GridView1.GetRowCellDisplayText(i, colIDNumber)))
                    End If
                Next
                If ItemsToCheck.Count > 0 Then
                    Dim SerialDt_ = OBJ.GetDataTable("SELECT ItemIDNumber, COUNT(SerialID) AS SerialKmia FROM TblSerialNumber WHERE ItemIDNumber IN (" & String.Join(",", ItemsToCheck) & ") GROUP BY ItemIDNumber")
                    If Not IsNothing(SerialDt_) Then
                        For Each SerialRow As DataRow In SerialDt_.Rows
                            FatoraKmiaBySerial(OBJ.ToDec(SerialRow("ItemIDNumber"))) = OBJ.ToDec(SerialRow("SerialKmia"))
                        Next
                    End If
                End If
                For i As Integer = 0 To GridView1.RowCount - 1
                    Dim RowHasSerialNumner = OBJ.ToDec(GridView1.GetRowCellDisplayText(i, colItemHasSerialNumber))
                    Dim SerialItemID = OBJ.ToDec(GridView1.GetRowCellDisplayText(i, colIDNumber))
                    If RowHasSerialNumner = 1 Then
                        Dim FatoraKmia = OBJ.ToDec(GridView1.GetRowCellValue(i, colKmia))
                        Dim NumberOfSerialNumbers As Integer = 0
                        ' An item with no serial rows counts as 0, so any serial-tracked row with
                        ' a nonzero quantity fails, and the loop stops at the first mismatch.
                        ' Example: quantity 3 with 2 registered serials fails.
                        If FatoraKmiaBySerial.ContainsKey(SerialItemID) Then NumberOfSerialNumbers = Convert.ToInt32(FatoraKmiaBySerial(SerialItemID))
                        If FatoraKmia <> NumberOfSerialNumbers Then
                            RetSerial = False
                            Exit For
                        End If
                    End If
                Next
                If RetSerial = False Then
                    ' With no user row, or SkipSerialNo 1, the user may continue past missing
                    ' serials; every other user is blocked.
                    If IsNothing(UserDr) OrElse UserDr("SkipSerialNo") = 1 Then
                        If XtraMessageBox.Show("يوجد أصناف بدون أرقام تسلسلية, هـل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                            Return False
                        End If
                    Else
                        XtraMessageBox.Show("يوجد أصناف بدون أرقام تسلسلية, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                End If
            End If

            ' The hotel checks run again on the posting path, now also requiring a room, a valid
            ' date order and no booking conflict. RoomStatus defaults to index 1 when nothing is
            ' selected.
            If Sheet_Fatora_Hotel = 1 AndAlso GlobalVariables.FormAccess("إدارة الغرف", False) Then
                If RoomStatus.SelectedIndex < 0 Then RoomStatus.SelectedIndex = 1
                If OBJ.ToDec(RoomID.Text) = 0 Then
                    XtraMessageBox.Show("يجب إختيـار الغرفة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    RoomName_ButtonClick(Nothing, Nothing)
                    Return False
                End If
                Dim CheckInDateEmpty = IsNothing(CheckInDate.EditValue)
                Dim CheckOutDateEmpty = IsNothing(CheckOutDate.EditValue)
                If (CheckInDateEmpty OrElse CheckOutDateEmpty) OrElse (CheckInDateEmpty AndAlso (Not CheckOutDateEmpty)) OrElse (CheckInDateEmpty AndAlso CheckOutDateEmpty = False) Then
                    XtraMessageBox.Show("يجب إدخال تاريخ الدخول والخروج أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
                If CheckInDateEmpty = False Then
                    If CheckOutDateEmpty = True Then
                        XtraMessageBox.Show("يجب إدخال تاريخ الدخول أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        CheckInDate.Select()
                        CheckInDate.ShowPopup()
                        Return False
                    End If
                End If
                If (CheckInDateEmpty = True) AndAlso (CheckOutDateEmpty = False) Then
                    XtraMessageBox.Show("يجب إدخال تاريخ الخروج أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    CheckOutDate.Select()
                    CheckOutDate.ShowPopup()
                    Return False
                End If
                ' For RoomStatus index 0 or 1, a check-out date equal to or earlier than check-in
                ' is refused.
                If RoomStatus.SelectedIndex = 0 Or RoomStatus.SelectedIndex = 1 Then
                    If CDate(CheckOutDate.EditValue) <= CDate(CheckInDate.EditValue) Then
                        XtraMessageBox.Show("تاريخ الخروج أصغر من أو يساوي تاريخ الدخول, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        CheckOutDate.Select()
                        CheckOutDate.ShowPopup()
                        Return False
                    End If
                End If
                ' Availability is checked only when the invoice is its own booking. A conflicting
                ' booking id equal to this FatoraID is ignored, so posting again does not clash
                ' with the invoice's own booking.
                If (OBJ.ToDec(FatoraID.Text) = OBJ.ToDec(HajezID.Text) And OBJ.ToDec(DocumentType_Sheet) = OBJ.ToDec(HajezDocumentType.Text)) Then
                    Dim ret_id = ConflictingRoomBookingID(OBJ.ToDec(RoomID.Text), CheckInDate.EditValue, CheckOutDate.EditValue)
                    If ret_id <> 0 And ret_id <> OBJ.ToDec(FatoraID.Text) Then
                        XtraMessageBox.Show("!الغرفة غير متاحة في هذه الفترة, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End If
                End If
                ' The room line's quantity is brought in line with HajezDay by passing the
                ' difference to SetKmia. Example: HajezDay 5 with 3 on the grid sends 2. If the
                ' room row is absent, ItemRowIndex and ItemKmia stay 0 and the full 5 is sent.
                If OBJ.ToDec(FatoraID.Text) <> 0 And OBJ.ToDec(HajezDay.Text) <> 0 Then
                    Dim ItemRowIndex = 0
                    Dim ItemKmia As Double = 0
                    For I As Integer = 0 To GridView1.RowCount - 1
                        If Convert.ToInt32(GridView1.GetRowCellValue(I, colItemID)) = OBJ.ToDec(RoomID.Text) Then
                            ItemRowIndex = OBJ.ToDec(GridView1.GetRowCellValue(I, colIDNumber))
                            ItemKmia = OBJ.ToDec(GridView1.GetRowCellValue(I, colFatoraKmia))
                            Exit For
                        End If
                    Next
                    Dim NewKmia = OBJ.ToDec(HajezDay.Text)
                    If NewKmia > 0 And NewKmia <> ItemKmia Then
                        Dim SetQty = NewKmia - ItemKmia
                        SetKmia(OBJ.ToDec(RoomID.Text), ItemRowIndex, SetQty, NewKmia, False, "", 0)
                    End If
                End If
            End If

            ' The credit limit is converted to invoice currency by dividing it by CurrSarf.
            ' Example: CustomerMaxMelsavel 1000 at rate 2 gives 500, and a type 1 invoice of net
            ' 150 on a balance of 400 reaches 550, which exceeds it. Type 2 uses a negative limit:
            ' -1000 gives -500, and a balance of -300 minus a net of 250 reaches -550, which is
            ' below it.
            If OBJ.ToDec(TreeID.Text) <> 0 AndAlso OBJ.ToDec(CustomerMaxMelsavel.Text) <> 0 Then
                Dim ReasedMin_ = OBJ.ToDec(CustomerMaxMelsavel.Text) / OBJ.ToDec(CurrSarf.Text)
                ' The empty Then branch is the within-limit case. Beyond the limit, a user row
                ' with SkipMaxMelsavel 0 is blocked; anyone else, including a missing user row, is
                ' asked, and only No stops posting.
                If FormType_Number = 2 AndAlso OBJ.ToDec(CustomerMaxMelsavel.Text) < 0 Then
                    If Not (InvoiceBusinessBalance() - OBJ.ToDec(CurrFatoraAlsafy.Text) < ReasedMin_) Then
                    ElseIf Not IsNothing(UserDr) AndAlso UserDr("SkipMaxMelsavel") = 0 Then
                        XtraMessageBox.Show("لقد تجاوز هذا الحساب سقـف التعامل, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    ElseIf XtraMessageBox.Show("لقد تجاوز هذا الحساب سقـف التعامل, هل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> Windows.Forms.DialogResult.No Then
                    Else
                        Return False
                    End If
                ElseIf FormType_Number = 1 AndAlso OBJ.ToDec(CustomerMaxMelsavel.Text) > 0 AndAlso (InvoiceBusinessBalance() + OBJ.ToDec(CurrFatoraAlsafy.Text)) > ReasedMin_ Then
                    ' Type 1 follows the same rule: SkipMaxMelsavel 0 blocks, and otherwise the
                    ' user chooses.
                    If Not IsNothing(UserDr) AndAlso UserDr("SkipMaxMelsavel") = 0 Then
                        XtraMessageBox.Show("لقد تجاوز هذا الحساب سقـف التعامل, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    ElseIf XtraMessageBox.Show("لقد تجاوز هذا الحساب سقـف التعامل, هل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                        Return False
                    End If
                End If
            End If

            ' An empty DocumentNo takes the FatoraID text.
            If DocumentNo.Text.Trim = "" Then DocumentNo.Text = FatoraID.Text

            ' Types 1 and 3 with no account are paid now through FrmSadad. All other documents
            ' take the Else branch, which posts them with nothing paid and the whole net amount
            ' remaining.
            Dim HasSadad = (FormType_Number = 1 Or FormType_Number = 3) AndAlso OBJ.ToDec(TreeID.Text) = 0
            If HasSadad Then
                Dim TadNew = New FrmSadad
                TadNew.CurrFatoraTotal.Text = CurrFatoraTotal.Text
                TadNew.CurrFatoraAlkhasm.Text = CurrFatoraAlkhasm.Text
                TadNew.CurrAlkhasmNisba.Text = CurrAlkhasmNisba.Text
                TadNew.CurrFatoraAlsafy.Text = CurrFatoraAlsafy.Text
                ' With no cash amount entered, the cash default is net minus card. Example: net
                ' 100 and card 30 give 70.
                If OBJ.ToDec(CurrFatoraAlmadfo.Text) = 0 Then
                    TadNew.CurrFatoraAlmadfo.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlsafy.Text) - OBJ.ToDec(CurrFatoraAlmadfoCard.Text), "n3")
                Else
                    TadNew.CurrFatoraAlmadfo.Text = OBJ.ToDec(CurrFatoraAlmadfo.Text, "n3")
                End If
                TadNew.CurrFatoraAlmadfoCard.Text = OBJ.ToDec(CurrFatoraAlmadfoCard.Text, "n3")
                ' The card account comes from the form if set, else from the user's CardKhazenaID,
                ' else from TreeDr's TreeID_CardKhazena.
                If OBJ.ToDec(TreeID_Card.Text) = 0 Then
                    If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("CardKhazenaID")) <> 0 Then
                        TadNew.TreeID_Card.Text = OBJ.ToDec(UserDr("CardKhazenaID"))
                    Else
                        TadNew.TreeID_Card.Text = OBJ.ToDec(TreeDr("TreeID_CardKhazena"))
                    End If
                Else
                    TadNew.TreeID_Card.Text = OBJ.ToDec(TreeID_Card.Text)
                End If
                ' A stored payment preference is reused only when no payment was entered, the
                ' invoice is saved, and the preference matches the currency and net amount. A card
                ' amount without a card account is ignored, and any exception while reading the
                ' preference is swallowed, leaving the defaults in place.
                If OBJ.ToDec(CurrFatoraAlmadfo.Text) = 0 AndAlso OBJ.ToDec(CurrFatoraAlmadfoCard.Text) = 0 AndAlso OBJ.ToDec(FatoraID.Text) > 0 Then
                    Try
                        Dim pref = VelratoInvoicePaymentPreference.Read(OBJ.SQLconn.ConnectionString, OBJ.ToDec(FatoraID.Text), DocumentType_Sheet)
                        If pref IsNot Nothing AndAlso pref.Matches(OBJ.ToDec(CurrID.Text), OBJ.ToDec(CurrFatoraAlsafy.Text)) Then
                            If pref.CardAmount = 0 OrElse pref.CardAccountID > 0 Then
                                TadNew.CurrFatoraAlmadfo.Text = OBJ.ToDec(pref.CashAmount, "n3")
                                TadNew.CurrFatoraAlmadfoCard.Text = OBJ.ToDec(pref.CardAmount, "n3")
                                If pref.CardAccountID > 0 Then TadNew.TreeID_Card.Text = pref.CardAccountID
                            End If
                        End If
                    Catch
                    End Try
                End If

                ' The cash account falls back to TempUser_Khazena when the form has none. A
                ' restricted user gets a cleared query and a search limited by
                ' UserKhazenaSearchCondition; other users search the children of TreeDr's
                ' TreeID_Khazena.
                Dim CashTree As Long = OBJ.ToDec(TreeID_Khazena.Text)
                If CashTree = 0 Then CashTree = TempUser_Khazena
                TadNew.TreeID_Cash.Text = CashTree
                If IsUserKhazenaSearchRestricted("AllowChangeEsalKhazena") Then
                    TadNew.CashSearchClearsQuery = True
                    TadNew.CashSearchConditional = UserKhazenaSearchCondition("AllowChangeEsalKhazena", "a")
                Else
                    TadNew.CashSearchConditional = "WHERE TreeParentID=" & OBJ.ToDec(TreeDr("TreeID_Khazena"))
                End If
                Try
                    ' The dialog is shown only when ChShowSadadForm is checked; otherwise the
                    ' prefilled values are copied back without user input. Cancelling the dialog
                    ' stops posting, and the Finally block disposes the form on every path,
                    ' including that return.
                    If ChShowSadadForm.Checked = True Then
                        TadNew.TreeName_Card.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TadNew.TreeID_Card.Text), "TreeName")
                        If CashTree > 0 Then TadNew.TreeName_Cash.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & CashTree, "TreeName")
                        TadNew.ShowDialog()
                        If TadNew.SadadOK = False Then
                            XtraMessageBox.Show("تم إلغـاء عملية الـسـداد.!!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return False
                        End If
                    End If
                    ' The payment results overwrite the invoice fields, including the discount and
                    ' net amount, so the base currency amounts below use what FrmSadad returned.
                    CurrFatoraAlmadfo.Text = OBJ.ToDec(TadNew.CurrFatoraAlmadfo.Text)
                    CurrFatoraAlmadfoCard.Text = OBJ.ToDec(TadNew.CurrFatoraAlmadfoCard.Text)

                    CurrFatoraAlbaqy.Text = OBJ.ToDec(TadNew.CurrFatoraAlbaqy.Text)
                    CurrFatoraAlkhasm.Text = OBJ.ToDec(TadNew.CurrFatoraAlkhasm.Text)
                    CurrFatoraAlsafy.Text = OBJ.ToDec(TadNew.CurrFatoraAlsafy.Text)
                    TreeID_Card.Text = OBJ.ToDec(TadNew.TreeID_Card.Text)

                    ' The cash account changes only when the dialog returned a different, positive
                    ' one.
                    If OBJ.ToDec(TadNew.TreeID_Cash.Text) > 0 AndAlso CLng(OBJ.ToDec(TadNew.TreeID_Cash.Text)) <> CashTree Then
                        TreeID_Khazena.Text = OBJ.ToDec(TadNew.TreeID_Cash.Text)
                    End If
                Finally
                    TadNew.Dispose()
                End Try

                ' Base currency amounts are the currency amounts multiplied by CurrSarf. Example:
                ' CurrFatoraAlsafy 50 at rate 3.75 gives FatoraAlsafy 187.5.
                FatoraTotal.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraTotal.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
                FatoraAlkhasm.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlkhasm.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
                FatoraAlsafy.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlsafy.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
                FatoraAlmadfo.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlmadfo.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
                FatoraAlmadfoCard.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlmadfoCard.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
                FatoraAlbaqy.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlbaqy.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
                ' Integrated expense documents post through a single atomic commit. Other
                ' documents refresh commissions, save the header and then the journal, and each of
                ' these steps is timed and traced in milliseconds.
                If IsIntegratedExpenseDocument Then
                    If Not CommitInvoiceDocumentAtomic(0, False, Nothing, Nothing) Then Return False
                Else
                    Dim ApprovePosting = Stopwatch.StartNew()
                    If Not RefreshInvoiceCommissionsBeforePosting() Then Return False
                    ApprovePosting.Stop()
                    SilaWorkspacePerformanceTrace.Write(
                        "invoice.approve.commissions",
                        "FrmFatora",
                        "elapsedMs=" & ApprovePosting.ElapsedMilliseconds.ToString(CultureInfo.InvariantCulture))
                    ' For types 1 and 3 with DocumentWait 0, the last committed journal snapshot
                    ' for this invoice, sheet and connection is read into
                    ' _legacyPreviousApprovedSnapshot under PendingSaveQaidLock. In every other
                    ' case it stays Nothing.
                    _legacyPreviousApprovedSnapshot = Nothing
                    If FormType_Number = 1 OrElse FormType_Number = 3 Then
                        If OBJ.ToDec(DocumentWait.Text) = 0 Then
                            SyncLock PendingSaveQaidLock
                                JournalCommittedSnapshots.TryGetValue(
                                    InvoiceJournalTaskKey(
                                        OBJ.ToDec(FatoraID.Text),
                                        DocumentType_Sheet,
                                        OBJ.SQLconn.ConnectionString),
                                    _legacyPreviousApprovedSnapshot)
                            End SyncLock
                        End If
                    End If
                    Dim headerTrace = Stopwatch.StartNew()
                    ' The header is written by EditTblFatora before SaveTblQaid writes the
                    ' journal.
                    EditTblFatora(0, True)
                    headerTrace.Stop()
                    SilaWorkspacePerformanceTrace.Write(
                        "invoice.approve.header",
                        "FrmFatora",
                        "elapsedMs=" & headerTrace.ElapsedMilliseconds.ToString(CultureInfo.InvariantCulture))
                    Dim journalTrace = Stopwatch.StartNew()
                    SaveTblQaid()
                    journalTrace.Stop()
                    SilaWorkspacePerformanceTrace.Write(
                        "invoice.approve.journal",
                        "FrmFatora",
                        "elapsedMs=" & journalTrace.ElapsedMilliseconds.ToString(CultureInfo.InvariantCulture))
                    ' SetItemMelsavel runs only outside atomic posting and only for types other
                    ' than 1 and 3.
                    If Not UsesAtomicSalesPosting AndAlso FormType_Number <> 1 AndAlso FormType_Number <> 3 Then SetItemMelsavel(0, 0, False)
                End If
                ' Values are copied into locals before Task.Run, so the background work never
                ' reads form controls off the UI thread. The task is not awaited, so this method
                ' returns without knowing its outcome.
                Dim FatoraID_ As Long = OBJ.ToDec(FatoraID.Text)
                Dim DocumentType_ As Long = DocumentType_Sheet
                Dim TableName_ = OBJ.SQLconn.ConnectionString
                Dim UserID_ As Long = OBJ.ToDec(User)
                Dim Pref_ As New VelratoInvoicePaymentPreference With {
                    .ShowPaymentForm = ChShowSadadForm.Checked,
                    .CashAmount = OBJ.ToDec(CurrFatoraAlmadfo.Text),
                    .CardAmount = OBJ.ToDec(CurrFatoraAlmadfoCard.Text),
                    .CardAccountID = OBJ.ToDec(TreeID_Card.Text),
                    .CurrencyID = OBJ.ToDec(CurrID.Text),
                    .NetAmount = OBJ.ToDec(CurrFatoraAlsafy.Text)}
                Task.Run(Sub() SavePaymentPreferenceAndPayCard(FatoraID_, DocumentType_, TableName_, UserID_, Pref_))
                is_Dirty = False
            Else
                ' Non-cash documents record nothing paid, and the remaining amount equals the net.
                ' Its base value is net times CurrSarf; for example, net 80 at rate 2 leaves 160.
                CurrFatoraAlmadfo.Text = 0
                CurrFatoraAlmadfoCard.Text = 0
                CurrFatoraAlbaqy.Text = CurrFatoraAlsafy.Text
                FatoraAlmadfo.Text = 0
                FatoraAlmadfoCard.Text = 0
                FatoraAlbaqy.Text = OBJ.ToDec(CurrFatoraAlsafy.Text) * OBJ.ToDec(CurrSarf.Text)
                ' Same posting order as the cash branch, without timing: an atomic commit for
                ' integrated expense documents, otherwise commissions, snapshot, header and
                ' journal.
                If IsIntegratedExpenseDocument Then
                    If Not CommitInvoiceDocumentAtomic(0, False, Nothing, Nothing) Then Return False
                ElseIf Not RefreshInvoiceCommissionsBeforePosting() Then
                    Return False
                Else
                    _legacyPreviousApprovedSnapshot = Nothing
                    If FormType_Number = 1 OrElse FormType_Number = 3 Then
                        If OBJ.ToDec(DocumentWait.Text) = 0 Then
                            SyncLock PendingSaveQaidLock
                                JournalCommittedSnapshots.TryGetValue(
                                    InvoiceJournalTaskKey(
                                        OBJ.ToDec(FatoraID.Text),
                                        DocumentType_Sheet,
                                        OBJ.SQLconn.ConnectionString),
                                    _legacyPreviousApprovedSnapshot)
                            End SyncLock
                        End If
                    End If
                    EditTblFatora(0, True)
                    SaveTblQaid()
                    If Not UsesAtomicSalesPosting AndAlso FormType_Number <> 1 AndAlso FormType_Number <> 3 Then SetItemMelsavel(0, 0, False)
                End If
                ' Restaurant sheets refresh the label showing the name and TreeMelsavel of the
                ' user's KhazenaID account after posting.
                If Sheet_Fatora_Resturant = 1 AndAlso Not IsNothing(UserDr) Then
                    Dim KhazenaDt = OBJ.GetDataTable("SELECT TreeName, TreeMelsavel FROM TblTree WHERE TreeID=" & UserDr("KhazenaID"))
                    If Not IsNothing(KhazenaDt) AndAlso KhazenaDt.Rows.Count > 0 Then
                        Dim TreeName_ = KhazenaDt.Rows(0)("TreeName")
                        Dim CashVal_ = OBJ.ToDec(KhazenaDt.Rows(0)("TreeMelsavel"), "n3")
                        TxtUserKhazenaQema.Text = "قيـمة " & TreeName_ & " : " & CashVal_ & " " & SysCurrName & "."
                    End If
                End If
                BtnWaithigFatoraMesg.Visible = False : DeletedDocumentLable.Visible = False : is_Dirty = False
            End If
            ' Printing follows posting only when AllowPrint is True and the sheet prints after
            ' save.
            If AllowPrint AndAlso Sheet_PrintAfterSave = 1 Then BtnPrint_MouseDown(Nothing, Nothing, False)
            ' A Del value of 1 logs the post as an undelete entry and any other value logs it as
            ' an approval entry; both are keyed by sheet and FatoraID.
            If Del_ = 1 Then
                Dim FatoraID_ = OBJ.ToDec(FatoraID.Text)
                Dim Msgg_ = "إلغاء حذف [ " & LblTitel.Text & " ] رقم: [ " & FatoraID_ & " ]  عند الساعة:  " & Now & "  "
                SetUserHistory(DocumentType_Sheet, FatoraID_, "إلغاء حذف فاتورة", Msgg_)
            Else
                Dim FatoraID_ = OBJ.ToDec(FatoraID.Text)
                Dim Msgg_ = "إعتماد [ " & LblTitel.Text & " ] رقم: [ " & FatoraID_ & " ]  عند الساعة:  " & Now & "  "
                SetUserHistory(DocumentType_Sheet, FatoraID_, "إعتماد فاتورة", Msgg_)
            End If
        End If

        ' is_Dirty is cleared before True is returned, so the form no longer treats the invoice as
        ' changed.
        is_Dirty = False
        ' A restaurant sheet opened with MinimizeBox False closes itself after a successful post.
        If Sheet_Fatora_Resturant = 1 AndAlso MinimizeBox = False Then Close()
        Return True
    End Function
End Class
