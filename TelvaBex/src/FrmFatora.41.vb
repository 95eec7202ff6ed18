' Resets the invoice form to a blank new document of the sheet's type. BtnNewFatore_Click first
' runs a chain of guards, and any of them can end the call before anything is cleared. When a user
' triggers it on an unsaved invoice, it may offer to save, and after a successful save it
' re-enters itself with a Nothing sender. The reset then runs inside a programmatic-update scope.
' It clears the controls and reapplies defaults from the Sheet_* settings, the user row UserDr and
' FormType_Number, then refills the grid and sets focus. Manufacturing-batch UI state and the save
' status are refreshed after the scope closes.
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Layout
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.Extensions
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json
Imports PrivaFen
Imports ZaldaTor.Core.Utilities

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' A Nothing sender marks an internal call: the save prompt is skipped, and the busy mark of
    ''' the previous invoice is not released.
    ''' </summary>
    Private Sub BtnNewFatore_Click(sender As Object, e As EventArgs)
        SilaDeletedDocumentUi.Apply(Me, False)
        ' The reset is blocked only by a save task for this ID and sheet type that is still
        ' running and is not _ledgeredPostingNewInvoiceTask; a missing or completed task lets it
        ' proceed.
        Dim currentPendingSaveTask = GetPendingSaveQaidTask(OBJ.ToDec(FatoraID.Text), DocumentType_Sheet)
        If currentPendingSaveTask IsNot Nothing AndAlso Not currentPendingSaveTask.IsCompleted _
            AndAlso Not ReferenceEquals(currentPendingSaveTask, _ledgeredPostingNewInvoiceTask) Then
            Exit Sub
        End If
        ' Each guard below ends the reset early. HasPendingItemEntry aborts when it returns True,
        ' and the others abort when they return False.
        If Not ConfirmedProductionQuantityReady() Then
            Exit Sub
        End If
        If Not PersistPendingInvoiceExpensesBeforeNavigation() Then
            Exit Sub
        End If
        If HasPendingItemEntry() Then
            Exit Sub
        End If
        If Not CompletePendingShortcutEntries() Then
            Exit Sub
        End If
        If Not IsNothing(sender) Then
            Dim shouldOfferPendingSave As Boolean = False
            If is_Dirty Then
                Dim invoiceHasIdentity As Object = (OBJ.ToDec(FatoraID.Text) <> 0)
                Dim invoiceHasPendingLines As Boolean = GridView1.RowCount > 0
                ' Form types 5, 17, 13 and 18 never get the prompt. For example, type 13 with ID
                ' 42 and three rows goes straight to the reset, and its unsaved edits are
                ' discarded.
                Dim isControlOrderType As Object = (((FormType_Number = 5) Or (FormType_Number = 17)) Or (FormType_Number = 13)) Or (FormType_Number = 18)
                shouldOfferPendingSave = (invoiceHasIdentity And invoiceHasPendingLines And Not isControlOrderType)
            End If
            If shouldOfferPendingSave Then
                Dim pendingSaveAnswer As DialogResult = XtraMessageBox.Show("هل تريد حفظ تعديلات المستند المعلق قبل الانتقال؟", "رسـالة", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
                If pendingSaveAnswer = Windows.Forms.DialogResult.Yes Then
                    ' If FatoraDon(False, True) fails, the form is left untouched. On success the
                    ' saved invoice's busy mark is released, and the nested call with a Nothing
                    ' sender resets the form without prompting again.
                    If Not FatoraDon(False, True) Then
                        Exit Sub
                    End If
                    SetFatoraBusy(OBJ.ToDec(FatoraID.Text), 0, False)
                    BtnNewFatore_Click(Nothing, Nothing)
                ElseIf pendingSaveAnswer = Windows.Forms.DialogResult.No Then
                Else
                    If pendingSaveAnswer = Windows.Forms.DialogResult.Cancel Then
                        Exit Sub
                    End If
                End If
            End If
        End If
        Dim lastBusy As Object = OBJ.ToDec(FatoraID.Text)
        ' Incremented once per reset, so the counter differs from any value read before this
        ' point.
        _shortcutDocumentVersion += 1L
        ' The scope returned by BeginProgrammaticUpdate(False) is disposed at End Using, even if a
        ' step inside throws.
        Using BeginProgrammaticUpdate(False)

            ClearInvoiceSaveStatusIdentity()
            ' Generic wipe first; the fields that need specific defaults are set explicitly
            ' afterwards.
            OBJ.ClearControls(Me, "CLEAR")
            SilaDimensionUi.ResetDocumentBranch(BranchID, BranchName, Sheet_BranchID)
            HasMarbleDetails.Text = "0"
            ResetInvoiceExpenseView()
            ResetManufacturingBatchUi()
            FatoraID.Text = ""
            QaidID.Text = ""
            Del.Text = "0"
            DocumentWait.Text = "1"
            GridView1.ClearColumnsFilter()
            GridView1.ClearFindFilter()
            GridView1.ClearGrouping()
            GridView1.ClearSorting()
            CurrAlkhasmNisba.Tag = ""
            GridControl1.DataSource = Nothing
            GridControl3.DataSource = Nothing
            ClearItemDetails(False)
            BtnSelectMardodFatora.BringToFront()
            BtnSelectMardodFatora.Visible = True
            XtraTabPageMardodat.Text = XtraTabPageMardodat.Tag
            ' DBNull.Value.ToString() yields an empty string. SaveDate and SaveTime are
            ' overwritten with the current date and time a few lines below, so only SaveUser stays
            ' blank.
            SaveUser.Text = DBNull.Value.ToString()
            SaveDate.Text = DBNull.Value.ToString()
            SaveTime.Text = DBNull.Value.ToString()
            If Not IsNothing(UserDr) Then
                TreeID_Khazena.Text = OBJ.ToDec(UserDr("KhazenaID"))
                TempUser_Khazena = OBJ.ToDec(UserDr("KhazenaID"))
            End If
            DocumentType.Text = DocumentType_Sheet
            DocumentDate.EditValue = Now.Date
            DocumentDateTaslem.Properties.Mask.EditMask = "dd/MM/yyyy HH:mm"
            DocumentDateTaslem.Properties.Mask.UseMaskAsDisplayFormat = True
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")
            BtnSaveAsFinalFatora.Enabled = True
            HideProformaConversionUi()

            If Sheet_ShowSadadForm = 1 Then
                ChShowSadadForm.Checked = True
            Else
                ChShowSadadForm.Checked = False
            End If
            ' A sheet surcharge like "15%" stores 15 in Tag and shows "15%". Any non-empty sheet
            ' value locks the field, even one without "%", which falls back to "0 %".
            If (Sheet_FatoraAddSarNisba.Trim <> "") Then
                If Sheet_FatoraAddSarNisba.Contains("%") Then
                    AddSarNisba.Tag = OBJ.ToDec(Sheet_FatoraAddSarNisba.Split("%")(0))
                    AddSarNisba.Text = Sheet_FatoraAddSarNisba
                Else
                    AddSarNisba.Tag = ""
                    AddSarNisba.Text = "0 %"
                End If
                AddSarNisba.Enabled = False
            Else
                AddSarNisba.Tag = ""
                AddSarNisba.Text = "0 %"
            End If
            ReportFatoraType.SelectedIndex = OBJ.ToDec(Sheet_PaperType)
            ' Priority order: the sheet's fixed price type (locked), then forms 14–16 (index 3),
            ' then a user with no type (editable, index 0), then the user's own type (locked).
            ' Stored types are 1-based, so a sheet value of 2 selects index 1.
            If (Sheet_FatoraSarType <> 0) Then
                FatoraSarType.Enabled = False
                FatoraSarType.SelectedIndex = Sheet_FatoraSarType - 1
                FatoraSarType.ReadOnly = True
            ElseIf ((FormType_Number = 14) Or (FormType_Number = 15) Or (FormType_Number = 16)) Then
                FatoraSarType.SelectedIndex = 3
            ElseIf IsNothing(UserDr) OrElse (UserDr("UserSarType") = 0) Then
                FatoraSarType.Enabled = True
                FatoraSarType.SelectedIndex = 0
            Else ' مش فاضي   
                FatoraSarType.Enabled = False
                FatoraSarType.SelectedIndex = UserDr("UserSarType") - 1
            End If
            If ((FormType_Number = 13) Or (FormType_Number = 18)) Then
                FatoraType.SelectedIndex = 3
            Else
                FatoraType.SelectedIndex = 0
            End If
            If FormType_Number = 15 Then
                FatoraPayShraType.SelectedIndex = 0
            ElseIf FormType_Number = 16 Then
                FatoraPayShraType.SelectedIndex = 1
            End If
            ' A sheet-fixed currency uses its stored rate, or 1 when there is none, and locks the
            ' currency name. Otherwise the system currency is used at rate 1. Both are shown with
            ' four decimals, e.g. "… - 1.0000".
            If Sheet_FatoraCurrID <> 0 Then
                Dim CurrectDr = VelratoInvoiceStartupCache.GetCurrencyName(Sheet_FatoraCurrID)
                CurrSarf.Text = OBJ.ToDec(StoredCurrencyRateOrOne(Sheet_FatoraCurrID), "n4")
                CurrName.Text = CurrectDr & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                CurrID.Text = Sheet_FatoraCurrID
                CurrName.ReadOnly = True
            Else
                CurrSarf.Text = OBJ.ToDec(1, "n4")
                CurrName.Text = SysCurrName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                CurrID.Text = SysCurrID
            End If
            TreeName.Text = ""
            TreeID.Text = ""
            TreeMelsavel.Text = ""
            MobileNo.Text = ""
            CustomerMaxMelsavel.Text = ""
            LabelSysCurrName.Text = "القيمة بـ : [ " & SysCurrName & " ] "
            GroupSar.Text = "أسعار البيع بـ : [ " & SysCurrName & " ] "
            GroupSar.Tag = "أسعار البيع بـ : [ " & SysCurrName & " ] "

            CurrFatoraAlmadfo.Text = 0
            CurrFatoraAlmadfoCard.Text = 0
            CurrFatoraAlbaqy.Text = 0
            TreeID_Card.Text = 0
            EstelamType.SelectedIndex = 0
            StoreName.Enabled = True
            ' A sheet-fixed store is locked, and on form 10 it also fills the source store.
            ' Otherwise the user's default store is applied.
            If (Sheet_FatoraStoreID <> 0) Then
                StoreID.Text = Sheet_FatoraStoreID
                StoreName.Text = VelratoInvoiceStartupCache.GetStoreName(Sheet_FatoraStoreID)
                StoreName.Enabled = False
                If (FormType_Number = 10) Then
                    FromStoreID.Text = Sheet_FatoraStoreID
                    FromStoreName.Text = VelratoInvoiceStartupCache.GetStoreName(Sheet_FatoraStoreID)
                    FromStoreName.Enabled = False
                End If
            Else
                If Not IsNothing(UserDr) Then
                    If (OBJ.ToDec(UserDr("StoreID")) <> 0) Then
                        StoreID.Text = UserDr("StoreID")
                        StoreName.Text = VelratoInvoiceStartupCache.GetStoreName(OBJ.ToDec(UserDr("StoreID")))
                    End If
                End If
                ' Users with ChangeStore 0 get a locked store. For everyone else, half-filled
                ' pairs are repaired: a name without an ID is cleared, and an ID without a name
                ' gets its name looked up.
                If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("ChangeStore")) = 0 Then
                    StoreName.Enabled = False
                Else
                    StoreName.Enabled = True
                    If OBJ.ToDec(StoreID.Text) = 0 And StoreName.Text <> "" Then
                        StoreID.Text = ""
                        StoreName.Text = ""
                    ElseIf OBJ.ToDec(StoreID.Text) <> 0 And StoreName.Text = "" Then
                        StoreName.Text = VelratoInvoiceStartupCache.GetStoreName(OBJ.ToDec(StoreID.Text))
                    End If
                End If
            End If
            If (Sheet_FatoraEntajStoreID <> 0) Then
                EntajStoreID.Text = Sheet_FatoraEntajStoreID
                EntajStoreName.Text = VelratoInvoiceStartupCache.GetStoreName(Sheet_FatoraEntajStoreID)
                ' Editable only when there is no user row or the user may change stores.
                EntajStoreName.Enabled = (UserDr Is Nothing) OrElse OBJ.ToDec(UserDr("ChangeStore")) <> 0
            Else
                If Not IsNothing(UserDr) Then
                    If (OBJ.ToDec(UserDr("StoreID")) <> 0) Then
                        EntajStoreID.Text = UserDr("StoreID")
                        EntajStoreName.Text = VelratoInvoiceStartupCache.GetStoreName(OBJ.ToDec(UserDr("StoreID")))
                    End If
                End If
                If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("ChangeStore")) = 0 Then
                    ' Inside this branch UserDr exists and ChangeStore is 0, so the expression
                    ' evaluates to False.
                    EntajStoreName.Enabled = (UserDr Is Nothing) OrElse OBJ.ToDec(UserDr("ChangeStore")) <> 0
                Else
                    EntajStoreName.Enabled = True
                    If OBJ.ToDec(EntajStoreID.Text) = 0 And EntajStoreName.Text <> "" Then
                        EntajStoreID.Text = ""
                        EntajStoreName.Text = ""
                    ElseIf OBJ.ToDec(EntajStoreID.Text) <> 0 And EntajStoreName.Text = "" Then
                        EntajStoreName.Text = VelratoInvoiceStartupCache.GetStoreName(OBJ.ToDec(EntajStoreID.Text))
                    End If
                End If

            End If
            ' The sheet's cost centre wins over the user's. On form 10 the user's cost centre is
            ' also copied to the source and destination cost centres, but the sheet's is not.
            If (Sheet_FatoraTreeCostID <> 0) Then
                TreeCostID.Text = Sheet_FatoraTreeCostID
                TreeCostName.Text = VelratoInvoiceStartupCache.GetTreeCostName(Sheet_FatoraTreeCostID)
            ElseIf Not IsNothing(UserDr) Then
                If (OBJ.ToDec(UserDr("TreeCostID")) <> 0) Then
                    TreeCostID.Text = UserDr("TreeCostID")
                    TreeCostName.Text = VelratoInvoiceStartupCache.GetTreeCostName(OBJ.ToDec(UserDr("TreeCostID")))
                    If FormType_Number = 10 Then
                        FromTreeCostID.Text = TreeCostID.Text
                        FromTreeCostName.Text = TreeCostName.Text
                        ToTreeCostID.Text = TreeCostID.Text
                        ToTreeCostName.Text = TreeCostName.Text
                    End If
                End If
            End If
            ' Cost-centre fields are locked when the "مراكز التكلفة" screen is not accessible, or
            ' when the user row forbids changing cost centres.
            If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse
                (Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("ChangeTreeCost")) = 0) Then
                TreeCostName.Enabled = False
                If FormType_Number = 10 Then
                    FromTreeCostName.Enabled = False
                    ToTreeCostName.Enabled = False
                End If
            Else
                TreeCostName.Enabled = True
                If FormType_Number = 10 Then
                    FromTreeCostName.Enabled = True
                    ToTreeCostName.Enabled = True
                End If
            End If
            ' Hidden when either the program-wide flag or the sheet's skip setting is 1.
            ChHideTreeMelsavel.Checked = (OBJ.ToDec(ProgDr("HideTreeMelsavel")) = 1) OrElse (Sheet_SkipSetItemOrHesabMelsavel = 1)
            If Sheet_Fatora_Hajez <> 0 Then
                FatoraType.SelectedIndex = 2
            End If
            ' The final-save button shows for reservation-type invoices (index 2) and for form
            ' types 5, 17, 13 and 18.
            If FatoraType.SelectedIndex = 2 Then
                BtnSaveAsFinalFatora.Visible = True
            ElseIf ((FormType_Number = 5) Or (FormType_Number = 17)) Or (FormType_Number = 13) Or (FormType_Number = 18) Then
                BtnSaveAsFinalFatora.Visible = True
            Else
                BtnSaveAsFinalFatora.Visible = False
            End If
            ' Only UI-triggered resets release the previous invoice's busy mark; internal calls
            ' skip this step.
            If Not IsNothing(sender) Then
                SetFatoraBusy(lastBusy, 0, False)
            End If
            CheckInDate.ReadOnly = False
            CheckOutDate.ReadOnly = False
            HajezDay.Enabled = True
            RoomStatus.ReadOnly = False
            ' On expense-enabled sheets, the second account defaults to the sheet account that
            ' matches form types 1–4, and only when that account is nonzero. Other form types keep
            ' whatever the clear left.
            If Sheet_Fatora_Masrof = 1 Then
                If FormType_Number = 1 Then
                    If Sheet_TreeID_TotalPay <> 0 Then
                        TreeID_2.Text = Sheet_TreeID_TotalPay
                        TreeName_2.Text = VelratoInvoiceStartupCache.GetTreeName(OBJ.ToDec(TreeID_2.Text))
                    End If
                ElseIf FormType_Number = 2 Then
                    If Sheet_TreeID_TotalShra <> 0 Then
                        TreeID_2.Text = Sheet_TreeID_TotalShra
                        TreeName_2.Text = VelratoInvoiceStartupCache.GetTreeName(OBJ.ToDec(TreeID_2.Text))
                    End If
                ElseIf FormType_Number = 3 Then
                    If Sheet_TreeID_MardodPay <> 0 Then
                        TreeID_2.Text = Sheet_TreeID_MardodPay
                        TreeName_2.Text = VelratoInvoiceStartupCache.GetTreeName(OBJ.ToDec(TreeID_2.Text))
                    End If
                ElseIf FormType_Number = 4 Then
                    If Sheet_TreeID_MardodShra <> 0 Then
                        TreeID_2.Text = Sheet_TreeID_MardodShra
                        TreeName_2.Text = VelratoInvoiceStartupCache.GetTreeName(OBJ.ToDec(TreeID_2.Text))
                    End If
                End If
            End If
            ' Runs after every default is set, so the grid is built against the new store,
            ' currency and type.
            FillGrid()
            If Sheet_Fatora_Resturant = 1 Then
                If UserDr IsNot Nothing Then
                    Dim restaurantDrawerId As Long = OBJ.ToDec(UserDr("KhazenaID"))
                    ' The drawer balance is loaded asynchronously only while the form's initial
                    ' load is still pending and the switch is on. Otherwise it is read
                    ' synchronously and formatted to three decimals. An empty result leaves the
                    ' label unchanged.
                    If VelratoStartupPerformanceSwitches.InvoiceRestaurantDrawerAsync AndAlso InvoiceInitialLoadPending Then
                        RefreshOpeningRestaurantDrawerAsync(restaurantDrawerId)
                    Else
                        Dim restaurantDrawerDt = VelratoInvoiceStartupCache.GetTreeNameAndMelsavel(restaurantDrawerId)
                        If restaurantDrawerDt IsNot Nothing AndAlso restaurantDrawerDt.Rows.Count > 0 Then
                            Dim restaurantDrawerTree = restaurantDrawerDt.Rows(0)("TreeName")
                            Dim restaurantDrawerBalance = OBJ.ToDec(restaurantDrawerDt.Rows(0)("TreeMelsavel"), "n3")
                            TxtUserKhazenaQema.Text = "قيـمة " & restaurantDrawerTree & " : " & restaurantDrawerBalance & " " & SysCurrName & "."
                        End If
                    End If
                End If
                ' Restaurant sheets start on the first order type, and other sheets leave the
                ' selector empty.
                FatoraTalabyaType.SelectedIndex = 0
            Else
                FatoraTalabyaType.SelectedIndex = -1
                FatoraTalabyaType.Text = ""
            End If
            ' Focus rule: live-entry sheets go straight to the barcode. Otherwise an empty,
            ' editable document without a customer (outside form 10) focuses the customer field,
            ' or the production item on form 14. Every other case goes to the barcode.
            If Sheet_ChFatoraLiveEnter = 1 Then
                ItemBarcode.Text = ""
                ItemBarcode.Select()
            Else
                If (((FormType_Number <> 10) And (TreeName.Text.Trim = "") And (GridView1.RowCount = 0)) AndAlso (Not TreeName.ReadOnly)) Then
                    If (FormType_Number = 14) Then
                        EntajItemName.Select()
                    Else
                        TreeName.Select()
                    End If
                Else
                    ItemBarcode.Text = ""
                    ItemBarcode.Select()
                End If
            End If
            ' Recorded separately from the actual focus call, which may have chosen a different
            ' control above.
            FormActiveControl = ItemBarcode
            BtnFatoraDon.Enabled = True
            BtnDocumentWait.Enabled = True
            BtnDelete.Enabled = True
            BtnWaithigFatoraMesg.Visible = False
            DeletedDocumentLable.Visible = False
            DonDocumentLable.Visible = False
            ' Restores the item-name column if a previous document hid it.
            If Not GridView1.Columns.ColumnByName(colItemName.Name).Visible Then
                GridView1.Columns.ColumnByName(colItemName.Name).Visible = True
            End If
            ' Cleared after all defaults are in place, so the blank document starts as unmodified.
            is_Dirty = False
            ' Text and Tag are reset together to the approve state for the new document.
            BtnFatoraDon.Text = "اعتماد المستند"
            BtnFatoraDon.Tag = "BtnDon"
        End Using
        ' Runs after the update scope has closed; the batch UI is active only on form 14.
        ApplyManufacturingBatchUiState(FormType_Number = 14)
        SaveStatus.ReportNew()
    End Sub

End Class
