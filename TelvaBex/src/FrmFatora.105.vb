' Saves the edited header of an invoice and the records that hang on it. It starts with early
' exits and a totals barrier. Integrated expense documents are then committed in one call and
' atomic sales postings are staged; every other document goes down the longer path. That path sets
' the waiting state, updates car and barcode status per line, writes or defers the line-dimension
' SQL, and writes the production (Entaj) row. Last, it writes the TblFatora header from the form,
' retrying once if the header is stale. useAsyncWriter picks awaited or synchronous writer calls
' throughout, and the shift flags and _pendingHeaderLineFix carry state to later steps.
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' TempDocumentWait becomes the new DocumentWait value. With UpdateData False, the method only
    ''' normalizes controls and refreshes the waiting-state buttons. Apart from the TblTree lookup,
    ''' it touches nothing in the database.
    ''' </summary>
    Private Async Function EditTblFatoraCoreAsync(useAsyncWriter As Boolean,
                                                  Optional TempDocumentWait As Integer = 1,
                                                  Optional UpdateData As Boolean = False) As Task
        ' Shift flags are cleared on every call. _itemEntryShiftPrepared survives only while a
        ' header entry is already in progress, so a nested call does not undo the preparation.
        _shiftPreparedForNextQaid = False
        If Not _itemEntryHeaderInProgress Then
            _itemEntryShiftPrepared = False
        End If
        ' A saved document (FatoraID above 0) can only be edited while it is waiting. For example,
        ' FatoraID 15 with DocumentWait 0 exits here with nothing changed, while a new document
        ' with FatoraID 0 always passes.
        If DonDocumentLable.Visible OrElse (OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1) Then Exit Function
        MarkInvoiceEntryGap("before-header-total-barrier")

        If UpdateData Then
            ' Pending totals must be settled before any save. If the barrier fails, the method
            ' returns quietly without raising an error, and no control or row is changed.
            If If(useAsyncWriter,
                  Not Await EnsurePendingFatoraTotalsBeforeSaveAsync(),
                  Not EnsurePendingFatoraTotalsBeforeSave()) Then
                Exit Function
            End If
        End If
        MarkInvoiceEntryGap("header-total-barrier")

        ' An existing integrated expense document is committed in one atomic call when UpdateData
        ' is set, and skips every step below. A failure surfaces as InvoiceSaveReportedException.
        If IsIntegratedExpenseDocument AndAlso OBJ.ToDec(FatoraID.Text) > 0 Then
            If UpdateData AndAlso Not CommitInvoiceDocumentAtomic(TempDocumentWait, False, Nothing, Nothing) Then
                Throw New InvoiceSaveReportedException()
            End If
            Exit Function
        End If

        ' If shift preparation fails, the method returns before any control is touched. On
        ' success, the flag and tick count let later code see that the shift was prepared and
        ' when.
        If UpdateData AndAlso Not PrepareShiftForHeaderUpdate() Then Exit Function
        If UpdateData Then
            _shiftPreparedForNextQaid = True
            _shiftPreparedTick = Environment.TickCount
        End If
        If OBJ.ToDec(ShiftID.Text) = 0 Then ShiftID.Text = 0

        Del.Text = 0

        TalabyaID.Text = OBJ.ToDec(TalabyaID.Text)

        TreeID_Khazena.Text = OBJ.ToDec(TreeID_Khazena.Text)
        ' The cash account falls back to TempUser_Khazena in three cases. The first is when it is
        ' 0. The second is when a two-trip entry reports it missing or holds a different tree ID.
        ' The third is when, without a two-trip entry, TblTree has no matching row. The two-trip
        ' case is decided without a database round trip.
        If OBJ.ToDec(TreeID_Khazena.Text) = 0 OrElse
           (_twoTripEntry IsNot Nothing AndAlso
            (Not _twoTripEntry.KhazenaExists OrElse
             _twoTripEntry.Request.KhazenaTreeID <> CLng(OBJ.ToDec(TreeID_Khazena.Text)))) OrElse
           (_twoTripEntry Is Nothing AndAlso
            OBJ.ToDec(Await GetItemEntryValueAsync(useAsyncWriter,
                                                    "SELECT TreeID FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_Khazena.Text),
                                                    "TreeID")) = 0) Then
            TreeID_Khazena.Text = TempUser_Khazena
        End If
        TreeID_Card.Text = OBJ.ToDec(TreeID_Card.Text)

        ' Atomic sales posting applies only to approval (TempDocumentWait 0) with UpdateData. It
        ' exits before DocumentWait is overwritten, so the control keeps its previous value.
        If UsesAtomicSalesPosting AndAlso TempDocumentWait = 0 AndAlso UpdateData Then
            StageAtomicSalesPosting()
            Exit Function
        End If

        Dim _DocumentWait_ As Object = OBJ.ToDec(DocumentWait.Text)
        Dim _Back_ As Boolean = False
        DocumentWait.Text = TempDocumentWait

        ' This block runs only when the document moves into waiting (1) from another state. For
        ' example, an approved document going from 0 to 1 has all six paid and remaining amounts
        ' reset to 0 when UpdateData is set.
        If _DocumentWait_ <> TempDocumentWait And TempDocumentWait = 1 Then
            If UpdateData Then
                CurrFatoraAlmadfoCard.Text = 0
                CurrFatoraAlmadfo.Text = 0
                CurrFatoraAlbaqy.Text = 0
                FatoraAlmadfoCard.Text = 0
                FatoraAlmadfo.Text = 0
                FatoraAlbaqy.Text = 0

                ' For form types 1 and 3, SaveTblQaid is postponed until after the header is
                ' written at the end of the method. Other types run it here, followed by
                ' SetItemMelsavel(0, 0, False).
                If FormType_Number = 1 OrElse FormType_Number = 3 Then
                    _Back_ = True
                Else
                    SaveTblQaid()
                    SetItemMelsavel(0, 0, False)
                End If

                Dim _FatoraID_ As Object = OBJ.ToDec(FatoraID.Text)
                Dim Txt As String = "تعليق [ " & LblTitel.Text & " ] رقم: [ " & _FatoraID_ & " ]  عند الساعة:  " & Now & "  "
                ' A history entry is written only for the saving transition, keyed by document
                ' type and invoice ID.
                TelvaBexModule.SetUserHistory(DocumentType_Sheet, _FatoraID_, "تعليق فاتورة", Txt)

            End If



            ' In the waiting state the form is flagged dirty and the waiting message button is
            ' brought to the front. Otherwise the dirty flag is cleared.
            If OBJ.ToDec(DocumentWait.Text) = 1 Then
                BtnWaithigFatoraMesg.Visible = True
                BtnWaithigFatoraMesg.BringToFront()

                is_Dirty = True

                BtnFatoraDon.Text = "اعتماد المستند"
                BtnFatoraDon.Tag = "BtnDon"
            Else
                BtnWaithigFatoraMesg.Visible = False
                is_Dirty = False
                BtnFatoraDon.Text = "اعتماد المستند"
                BtnFatoraDon.Tag = "BtnDon"
            End If

            If OBJ.ToDec(Del.Text) = 1 Then
                DeletedDocumentLable.Visible = True
                BtnFatoraDon.Text = "إسترجاع الفاتورة"
                BtnFatoraDon.Tag = "BtnDon"
            Else
                DeletedDocumentLable.Visible = False

            End If

        End If
        If UpdateData Then
            ' Car status is driven from the grid rows on approval (TempDocumentWait 0), and only
            ' for rows whose CarIDNo is not blank.
            If ProgDr("SystemEdit_Car") = 1 Then

                If TempDocumentWait = 0 Then
                    For i_03 As Integer = 0 To GridView1.RowCount - 1
                        Dim CURRItemID As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(i_03, colItemID))

                        If GridView1.GetRowCellDisplayText(i_03, colCarIDNo).ToString.Trim <> "" Then
                            ' The buyer label joins the account name and mobile number, replacing
                            ' the "+218" prefix with "0". For example, "+218911234567" becomes
                            ' "0911234567". Single quotes are doubled before the label goes into
                            ' SQL.
                            Dim CarSaleName As String = TreeName.Text & " | " & MobileNo.Text.Replace("+218", "0")
                            Dim CarSaleDate As String = Format(DocumentDate.EditValue, "yyyy-MM-dd")

                            ' For form type 1, the row is marked sold and its reservation is
                            ' cleared, unless FatoraType index 2 is selected. In that case the
                            ' reverse happens: the sale is cleared and a reservation is set under
                            ' the same name and date. Form type 3 clears both, and types 13 and 18
                            ' set the store flags instead.
                            If FormType_Number = 1 Then
                                If FatoraType.SelectedIndex <> 2 Then

                                    Await RunItemEntrySqlCommandAsync(useAsyncWriter,
                                        "UPDATE TblItem SET CarSale=1, CarSaleName=N'" & CarSaleName.Replace("'", "''") & "', CarSaleDate='" & CarSaleDate & "' WHERE ItemID=" & CURRItemID
                                    )


                                    Await RunItemEntrySqlCommandAsync(useAsyncWriter, "UPDATE TblItem SET CarHajez=0, CarHajezName=NULL, CarHajezDate=NULL WHERE ItemID=" & CURRItemID)

                                ElseIf FatoraType.SelectedIndex = 2 Then

                                    Await RunItemEntrySqlCommandAsync(useAsyncWriter, "UPDATE TblItem SET CarSale=0, CarSaleName=NULL, CarSaleDate=NULL WHERE ItemID=" & CURRItemID)

                                    Await RunItemEntrySqlCommandAsync(useAsyncWriter,
                                        "UPDATE TblItem SET CarHajez=1, CarHajezName=N'" & CarSaleName.Replace("'", "''") & "', CarHajezDate='" & CarSaleDate & "' WHERE ItemID=" & CURRItemID
                                    )

                                End If

                            ElseIf FormType_Number = 3 Then
                                Await RunItemEntrySqlCommandAsync(useAsyncWriter, "UPDATE TblItem SET CarSale=0, CarSaleName=NULL, CarSaleDate=NULL WHERE ItemID=" & CURRItemID)
                                Await RunItemEntrySqlCommandAsync(useAsyncWriter, "UPDATE TblItem SET CarHajez=0, CarHajezName=NULL, CarHajezDate=NULL WHERE ItemID=" & CURRItemID)
                            ElseIf FormType_Number = 13 Or FormType_Number = 18 Then
                                Await RunItemEntrySqlCommandAsync(useAsyncWriter,
"UPDATE TblItem SET CarStore=1, CarStoreName=N'" & CarSaleName.Replace("'", "''") & "', CarStoreDate='" & CarSaleDate & "' WHERE ItemID=" & CURRItemID
                                    )
                            End If

                        End If

                    Next
                ElseIf TempDocumentWait = 1 Then
                    ' Returning a type 1 invoice to waiting clears sale and reservation for the
                    ' items on this invoice's stored lines, read from TblFatoraHaraka rather than
                    ' the grid. The extra conditions leave rows that are already clear untouched.
                    If FormType_Number = 1 Then
                        Dim CarWhere As String =
                            "ItemID IN (SELECT DISTINCT ItemID FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) &
                            " AND DocumentType=" & DocumentType_Sheet & " AND ISNULL(CarIDNo, '')<>'')"

                        Await RunItemEntrySqlCommandAsync(useAsyncWriter,
                            "UPDATE TblItem SET CarSale=0, CarSaleName=NULL, CarSaleDate=NULL WHERE " & CarWhere &
                            " AND (ISNULL(CarSale, 0)<>0 OR CarSaleName IS NOT NULL OR CarSaleDate IS NOT NULL)"
                        )

                        Await RunItemEntrySqlCommandAsync(useAsyncWriter,
                            "UPDATE TblItem SET CarHajez=0, CarHajezName=NULL, CarHajezDate=NULL WHERE " & CarWhere &
                            " AND (ISNULL(CarHajez, 0)<>0 OR CarHajezName IS NOT NULL OR CarHajezDate IS NOT NULL)"
                        )
                    End If
                End If
            End If
            If Sheet_ShowCysarex = 1 Then

                If TempDocumentWait = 0 Then
                    For i_03 As Integer = 0 To GridView1.RowCount - 1
                        Dim CURRItemID As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(i_03, colItemID))
                        Dim CysarexBarcodeID As String = GridView1.GetRowCellDisplayText(i_03, colCysarexBarcodeID).ToString
                        Dim CysarexBarcode As String = GridView1.GetRowCellDisplayText(i_03, colCysarexBarcode).ToString

                        ' An empty barcode ID becomes "0". It is then rewritten in
                        ' invariant-culture form so the number put into the SQL never uses a
                        ' culture-specific decimal separator.
                        If CysarexBarcodeID = "" Then CysarexBarcodeID = "0"
                        CysarexBarcodeID = CDec(OBJ.ToDec(CysarexBarcodeID)).ToString(System.Globalization.CultureInfo.InvariantCulture)


                        If OBJ.ToDec(CysarexBarcodeID) <> 0 Then

                            ' Barcode sale flags follow the same rules as the car flags. Type 1
                            ' sets the flag unless FatoraType index 2 is selected, which clears
                            ' it, and type 3 always clears it.
                            If FormType_Number = 1 Then
                                If FatoraType.SelectedIndex <> 2 Then

                                    Await RunItemEntrySqlCommandAsync(useAsyncWriter, "UPDATE TblBarcode SET BarcodeSale=1 WHERE BarcodeID=" & CysarexBarcodeID)

                                ElseIf FatoraType.SelectedIndex = 2 Then
                                    Await RunItemEntrySqlCommandAsync(useAsyncWriter, "UPDATE TblBarcode SET BarcodeSale=0 WHERE BarcodeID=" & CysarexBarcodeID)
                                End If
                            ElseIf FormType_Number = 3 Then
                                Await RunItemEntrySqlCommandAsync(useAsyncWriter, "UPDATE TblBarcode SET BarcodeSale=0 WHERE BarcodeID=" & CysarexBarcodeID)
                            End If
                        End If
                    Next
                ElseIf TempDocumentWait = 1 Then
                    ' Returning a type 1 invoice to waiting clears BarcodeSale only for barcodes
                    ' on its stored lines that are still flagged.
                    If FormType_Number = 1 Then
                        Dim AbarcodeWhere As String =
                            "BarcodeID IN (SELECT DISTINCT CysarexBarcodeID FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) &
                            " AND DocumentType=" & DocumentType_Sheet & " AND ISNULL(CysarexBarcodeID, 0)<>0)"

                        Await RunItemEntrySqlCommandAsync(useAsyncWriter,
                            "UPDATE TblBarcode SET BarcodeSale=0 WHERE " & AbarcodeWhere & " AND ISNULL(BarcodeSale, 0)<>0"
                        )
                    End If
                End If

            End If
            ' Missing save user, date and time are filled with the current user and the current
            ' time. SaveDate is filled first so that the CDate fallback for DocumentDate below
            ' always has a valid date to read.
            If OBJ.ToDec(SaveUser.Text) = 0 Then SaveUser.Text = User

            If Not IsDate(SaveDate.Text.Trim) Then SaveDate.Text = Format(Now, SysDateFormat)

            If Not IsDate(SaveTime.Text.Trim) Then SaveTime.Text = Format(Now, "HH:mm:ss")

            If Not TypeOf DocumentDate.EditValue Is Date AndAlso Not IsDate(DocumentDate.Text.Trim) Then
                DocumentDate.EditValue = CDate(SaveDate.Text).Date
            End If
            ' Blank or non-numeric amounts are rewritten as a literal 0, so the header write reads
            ' numbers from these controls.
            If OBJ.ToDec(CurrFatoraAlmadfo.Text) = 0 Then CurrFatoraAlmadfo.Text = 0
            If OBJ.ToDec(CurrFatoraAlmadfoCard.Text) = 0 Then CurrFatoraAlmadfoCard.Text = 0

            If OBJ.ToDec(CurrFatoraAlbaqy.Text) = 0 Then CurrFatoraAlbaqy.Text = 0

            If OBJ.ToDec(FatoraAlmadfoCard.Text) = 0 Then FatoraAlmadfoCard.Text = 0
            If OBJ.ToDec(FatoraAlmadfo.Text) = 0 Then FatoraAlmadfo.Text = 0
            If OBJ.ToDec(FatoraAlbaqy.Text) = 0 Then FatoraAlbaqy.Text = 0


            If IsNothing(DocumentDate.EditValue) Then DocumentDate.EditValue = Now.Date

            ' FatoraBusy is set to 1 before the header write at the end, so the saved header
            ' carries it.
            FatoraBusy.Text = 1
            If FormType_Number <> 10 Then
                ' Form type 10 skips the line-dimension fix entirely.
                Dim EditFatoraLineSql As String = BuildInvoiceLineDimensionFixSql()

                ' With a two-trip entry, the fix SQL must match the one prepared in its request. A
                ' match leaves nothing pending, and a mismatch throws so no line is saved against
                ' changed invoice data.
                If _twoTripEntry IsNot Nothing AndAlso
                   String.Equals(_twoTripEntry.Request.LineFixSql, EditFatoraLineSql, StringComparison.Ordinal) Then
                    _pendingHeaderLineFix = Nothing
                ElseIf _twoTripEntry IsNot Nothing Then
                    Throw New InvalidOperationException("تغيرت بيانات الفاتورة أثناء الحفظ؛ لم يُحفظ الصنف. أعد المحاولة.")
                ElseIf useAsyncWriter AndAlso VelratoStartupPerformanceSwitches.InvoiceEntryBatch AndAlso
                   OBJ.ToDec(FatoraID.Text) > 0 AndAlso FormType_Number <> 14 AndAlso
                   OBJ.ToDec(EntajIDNumber.Text) = 0 AndAlso
                   OBJ.ToDec(EntajItemID.Text) = 0 Then
                    _pendingHeaderLineFix = New List(Of String) From {EditFatoraLineSql}
                    If _pendingLineStoreMoveAllSql IsNot Nothing Then
                        _pendingHeaderLineFix.Add(_pendingLineStoreMoveAllSql)
                        _pendingLineStoreMoveAllSql = Nothing
                    End If
                Else
                    Dim EDITFatora_ERR As String = Await RunItemEntrySqlCommandAsync(useAsyncWriter, EditFatoraLineSql)
                    ERR = EDITFatora_ERR
                    If _pendingLineStoreMoveAllSql IsNot Nothing Then
                        Dim StoreMoveAllSql As String = _pendingLineStoreMoveAllSql
                        _pendingLineStoreMoveAllSql = Nothing
                        Dim CoreErr As String = ERR
                        ' Error text from both statements is concatenated, so a single refusal
                        ' message reports every failure.
                        ERR = CoreErr & Await RunItemEntrySqlCommandAsync(useAsyncWriter, StoreMoveAllSql)
                    End If

                    If ERR.Trim <> "" Then
                        ShowWriterRefusal("FrmFatora.EditTblFatoraCoreAsync", ERR, "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.")
                    End If
                End If

            End If


            ' Assigning the default unit factor of 1 must not alter the dirty flag, so the flag is
            ' saved and restored around it.
            If OBJ.ToDec(EntajUnitKmia.Text) = 0 Then
                Dim KeepDirty As Boolean = is_Dirty
                EntajUnitKmia.Text = 1
                is_Dirty = KeepDirty
            End If

            ' An existing production row (EntajIDNumber set) is updated in place. Sar is CurrSar
            ' times CurrSarf, for example 10 × 4.8 = 48. ItemCost is that price converted to the
            ' base unit through EntajUnitKmia.
            If OBJ.ToDec(EntajIDNumber.Text) <> 0 Then

                Dim EditFatoraEntaj As String = Await UpdateItemEntryFieldRowAsync(useAsyncWriter,
                  "TblFatoraHaraka", "IDNumber", OBJ.ToDec(EntajIDNumber.Text),
                  SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                    {"FatoraID", OBJ.ToDec(FatoraID.Text)},
                    {"DocumentType", DocumentType_Sheet},
                    {"TreeCostID", OBJ.ToDec(OBJ.ToDec(TreeCostID.Text))},
                    {"ItemID", OBJ.ToDec(EntajItemID.Text)},
                    {"ItemName", EntajItemName.Text.Trim},
                    {"UnitID", OBJ.ToDec(EntajUnitID.Text)},
                    {"UnitKmia", OBJ.ToDec(EntajUnitKmia.Text)},
                    {"FatoraKmia", OBJ.ToDec(EntajFatoraKmia.Text)},
                    {"MaxUnitKmia", OBJ.ToDec(MaxUnitKmia.Text)},
                    {"Kmia", OBJ.ToDec(EntajKmia.Text)},
                    {"KmiaShra", OBJ.ToDec(EntajKmia.Text)},
                    {"KmiaPay", 0},
                    {"CurrSar", OBJ.ToDec(EntajCurrSar.Text)},
                    {"Sar", OBJ.ToDec(EntajCurrSar.Text) * OBJ.ToDec(CurrSarf.Text)},
                    {"Sum", OBJ.ToDec(EntajSum.Text)},
                    {"ItemCost", SilaItemCostService.ConvertToBaseUnitCost(OBJ.ToDec(EntajCurrSar.Text),
                                    OBJ.ToDec(CurrSarf.Text),
                                    OBJ.ToDec(EntajUnitKmia.Text))},
                    {"CurrID", OBJ.ToDec(CurrID.Text)},
                    {"CurrSarf", OBJ.ToDec(CurrSarf.Text)},
                    {"StoreID", OBJ.ToDec(EntajStoreID.Text)},
                    {"HideRow", 1},
                    {"IsEntajRow", 1}
                  }, SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)))
                ERR = EditFatoraEntaj

                If ERR.Trim <> "" Then
                    ShowWriterRefusal("FrmFatora.EditTblFatoraCoreAsync", ERR, "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.")
                End If
            ElseIf OBJ.ToDec(EntajIDNumber.Text) = 0 AndAlso OBJ.ToDec(EntajItemID.Text) <> 0 Then
                ' A new production row first deletes any earlier IsEntajRow line for this invoice,
                ' so re-adding leaves only the row inserted below.
                Dim EDITFatora_ERR As String = Await RunItemEntrySqlCommandAsync(useAsyncWriter,
                    "DELETE FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND DocumentType=" & DocumentType_Sheet & " AND IsEntajRow=1"
                )
                ERR = EDITFatora_ERR

                ERR = ERR & Await AddItemEntryFieldRowAsync(useAsyncWriter, "TblFatoraHaraka", SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                  {"FatoraID", OBJ.ToDec(FatoraID.Text)},
                  {"DocumentType", DocumentType_Sheet},
                  {"TreeCostID", OBJ.ToDec(OBJ.ToDec(TreeCostID.Text))},
                  {"ItemID", OBJ.ToDec(EntajItemID.Text)},
                  {"ItemName", EntajItemName.Text.Trim},
                  {"UnitID", OBJ.ToDec(EntajUnitID.Text)},
                  {"UnitKmia", OBJ.ToDec(EntajUnitKmia.Text)},
                  {"FatoraKmia", OBJ.ToDec(EntajFatoraKmia.Text)},
                  {"MaxUnitKmia", OBJ.ToDec(MaxUnitKmia.Text)},
                  {"Kmia", OBJ.ToDec(EntajKmia.Text)},
                  {"KmiaShra", OBJ.ToDec(EntajKmia.Text)},
                  {"KmiaPay", 0},
                  {"CurrSar", OBJ.ToDec(EntajCurrSar.Text)},
                  {"Sar", OBJ.ToDec(EntajCurrSar.Text) * OBJ.ToDec(CurrSarf.Text)},
                  {"Sum", OBJ.ToDec(EntajSum.Text)},
                  {"ItemCost", SilaItemCostService.ConvertToBaseUnitCost(OBJ.ToDec(EntajCurrSar.Text),
                                    OBJ.ToDec(CurrSarf.Text),
                                    OBJ.ToDec(EntajUnitKmia.Text))},
                  {"CurrID", OBJ.ToDec(CurrID.Text)},
                  {"CurrSarf", OBJ.ToDec(CurrSarf.Text)},
                  {"StoreID", OBJ.ToDec(EntajStoreID.Text)},
                  {"HideRow", 1},
                  {"IsEntajRow", 1}
                }, SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)))

                If ERR.Trim <> "" Then
                    ShowWriterRefusal("FrmFatora.EditTblFatoraCoreAsync", ERR, "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.")
                End If

            End If

            ' The header row is written from the form's controls. If the error carries the
            ' SILA_INVOICE_HEADER_STALE code and the original header reloads from the database,
            ' the write is retried exactly once. Any error left after that is shown, and the CRM
            ' notification runs only on success.
            Dim ERrPhone As String = Await UpdateItemEntryRowByQueryAsync(useAsyncWriter,
                     "SELECT * FROM TblFatora" &
                     " WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND DocumentType=" & DocumentType_Sheet & "" _
                 , Me, "TblFatora")

            ERR = ERrPhone
            If ERR.Trim <> "" AndAlso
               String.Equals(VelratoFailureDiagnostics.KnownReasonCode(ERR), "SILA_INVOICE_HEADER_STALE", StringComparison.Ordinal) AndAlso
               Await ReloadInvoiceOriginalHeaderFromDatabaseAsync(useAsyncWriter) Then
                ERrPhone = Await UpdateItemEntryRowByQueryAsync(useAsyncWriter,
                     "SELECT * FROM TblFatora" &
                     " WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND DocumentType=" & DocumentType_Sheet & "" _
                 , Me, "TblFatora")
                ERR = ERrPhone
            End If

            If ERR.Trim <> "" Then
                ShowWriterRefusal("FrmFatora.EditTblFatoraCoreAsync", ERR, "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.")
            Else
                NotifyCrmHeaderSaved()
            End If
        End If

        ' The postponed SaveTblQaid for form types 1 and 3 runs only after the header write, and
        ' it runs even if that write reported an error.
        If _Back_ Then SaveTblQaid()


    End Function

End Class
