' Loads a saved invoice into the form when Enter is pressed in the invoice-number box, or when the
' handler is called with a Nothing argument. After two guards pass, it opens a save-status loading
' scope, releases the previous lease, clears the screen and writes the parsed number back. It then
' checks tree visibility for the user and reads the header with one SELECT that joins TblFatora to
' its lookup tables. On success it records the original header and snapshot and refreshes the grid
' and display fields. Later steps set currency captions, warn about a missing journal entry, set
' focus, write history and enable or lock the action buttons, and the Finally block undoes the
' busy state.
Imports System.Globalization

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Other code can call this with e = Nothing to reload whatever number is in FatoraID without a
    ''' key press.
    ''' </summary>
    Private Sub FatoraID_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        ' Both guards run only on Enter or a Nothing argument. If either returns False,
        ' nothing is cleared or loaded.
        If (IsNothing(e) OrElse e.KeyCode = Keys.Enter) AndAlso
           (Not ConfirmedProductionQuantityReady() OrElse
            Not PersistPendingInvoiceExpensesBeforeNavigation()) Then Return
        ' A Nothing argument forces a load without a key press. Any key other than Enter does
        ' nothing.
        If (IsNothing(e) OrElse e.KeyCode = Keys.Enter) Then
            ' The scope is taken before the Try, and the Finally block disposes it on every exit,
            ' including the permission Exit Sub.
            Dim loadSavedScope As IDisposable = SaveStatus.BeginLoading()
            _statusInvoiceReadFailed = True
            ' The flag is read once so the Finally block undoes the same indicator that was
            ' started here, even if the field changes while the load runs.
            Dim skipWaitSplash As System.Boolean = _navigateWithoutWaitSplash
            Dim waitCursorScope As IDisposable = Nothing
            Try
                IsLoadingInvoice = True
                If skipWaitSplash Then
                    MyBase.UseWaitCursor = True
                Else
                    ' The splash is disposed in the Finally block. In the wait-cursor path it
                    ' stays Nothing, and the cursor is reset instead.
                    waitCursorScope = SilaBusyIndicator.Begin(Me, "جارٍ التحميل…", 400)
                End If
                ' The id is kept as Object and concatenated straight into the SQL text below, so
                ' every query here uses this parsed value rather than the raw box text.
                Dim id As Object = OBJ.ToDec(FatoraID.Text, Nothing)

                ' FATORA_LOAD_DB_TO_UI_BOUNDARY:
                ' Drop any leftover invoice-id lease from the previous screen, then
                ' clear the form so a failed load does not leave the previous
                ' invoice's values on screen.
                ReleaseOpenLease(_openLeaseFatoraId)
                ClearFatoraScreenForLoad()

                ' The parsed value is written back after clearing, and every later step reads the
                ' number through FatoraID.Text.
                FatoraID.Text = id

                ' The branch condition and the optional cost-centre filter are both appended to
                ' the WHERE clause. A user whose filter is 5, for example, adds " AND
                ' a.TreeCostID=5".
                Dim branchCondition As String = VelratoBranchScope.DocumentCondition("a.BranchID")
                If Not IsNothing(UserDr) AndAlso SilaBranchSession.UserCostCentreFilter() <> 0 Then branchCondition &= " AND a.TreeCostID=" & SilaBranchSession.UserCostCentreFilter()
                If Not IsNothing(UserDr) Then
                    ' The check runs only for users whose ShowHideTree is 0. If the invoice's tree
                    ' has HideTree = 1, the method stops after clearing, so the form keeps only
                    ' the number.
                    If UserDr("ShowHideTree") = 0 Then
                        Dim TreeHideQ As Object = "SELECT HideTree FROM TblTree WHERE TreeID=(SELECT TreeID FROM TblFatora WHERE FatoraID=" & id & " AND DocumentType=" & DocumentType_Sheet & ")"
                        If OBJ.ToDec(OBJ.GetValue(TreeHideQ, "HideTree"), Nothing) = 1 Then
                            DevExpress.XtraEditors.XtraMessageBox.Show("لا يمكن عرض هذا المستند, الرجاء التحقق من الصلاحيات والأمان", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    End If
                End If

                ' For every form type except 17 and 18, two labelled columns are added. Both pair
                ' an id with tree1.TreeName, which is the name joined through a.TreeID.
                Dim mid As String = ""
                If FormType_Number <> 17 _
                   And FormType_Number <> 18 Then
                    mid = mid & "  (CONVERT(nvarchar, a.FatoraGarmetraPayShraID) + ' - ' + tree1.TreeName) AS FatoraGarmetraPayShraName, "
                    mid = mid & "  (CONVERT(nvarchar, a.FatoraPayShraID) + ' - ' + tree1.TreeName) AS FatoraPayShraName, "
                End If

                Dim sql As String = "SELECT " _
                    & "  a.FatoraGarmetraPayShraType, a.FatoraGarmetraPayShraID, a.FatoraGarmetraDocumentType, a. FatoraPayShraType, a.FatoraPayShraID, a.FatoraDocumentType, a.FatoraNote, a.EstelamType, "

                Dim sql2 As String = "(tree1.TreeNum + '-' + tree1.TreeName) AS TreeName, " _
                    & "(tree2.TreeNum + '-' + tree2.TreeName) AS TreeName_2, " _
                    & "treeCost.TreeCostName AS TreeCostName, " _
                    & "(SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, " _
                    & "(CONVERT(nvarchar, a.GarmetraAmalID) + ' - ' + garmetraAmal.GarmetraAmalName) AS GarmetraAmalName, " _
                    & "garmetraAmal.GarmetraAmalState AS GarmetraAmalState, " _
                    & "fromTreeCost.TreeCostName AS FromTreeCostName, " _
                    & "toTreeCost.TreeCostName AS ToTreeCostName, " _
                    & "(treeMandob.TreeNum + '-' + treeMandob.TreeName) AS TreeName_Mandob, " _
                    & "saveUser.UserName AS UserName, "

                Dim sql3 As String = "storeMain.StoreName AS StoreName, " _
                    & "storeFrom.StoreName AS FromStoreName, " _
                    & "storeTo.StoreName AS ToStoreName, " _
                    & "shippingCom.ShippingComName AS ShippingComName, " _
                    & "roomItem.ItemName AS RoomName, a.CurrID, a.CurrSarf, curr.CurrName As CurrName, "

                Dim sql5 As String = " FROM TblFatora a" _
                    & " LEFT JOIN TblTree tree1 ON a.TreeID=tree1.TreeID" _
                    & " LEFT JOIN TblTree tree2 ON a.TreeID_2=tree2.TreeID" _
                    & " LEFT JOIN TblTreeCost treeCost ON a.TreeCostID=treeCost.TreeCostID" _
                    & " LEFT JOIN TblGarmetraAmal garmetraAmal ON a.GarmetraAmalID=garmetraAmal.GarmetraAmalID" _
                    & " LEFT JOIN TblTreeCost fromTreeCost ON a.FromTreeCostID=fromTreeCost.TreeCostID" _
                    & " LEFT JOIN TblTreeCost toTreeCost ON a.ToTreeCostID=toTreeCost.TreeCostID" _
                    & " LEFT JOIN TblTree treeMandob ON a.TreeID_Mandob=treeMandob.TreeID" _
                    & " LEFT JOIN TblStore storeMain ON a.StoreID=storeMain.StoreID" _
                    & " LEFT JOIN TblStore storeFrom ON a.FromStoreID=storeFrom.StoreID" _
                    & " LEFT JOIN TblStore storeTo ON a.ToStoreID=storeTo.StoreID" _
                    & " LEFT JOIN TblShippingCompany shippingCom ON a.ShippingComID=shippingCom.ShippingComID" _
                    & " LEFT JOIN TblItem roomItem ON a.RoomID=roomItem.ItemID" _
                    & " LEFT JOIN TblCurrency curr ON a.CurrID=curr.CurrID" _
                    & " LEFT JOIN TblUser saveUser ON a.SaveUser=saveUser.UserNo"

                Dim sql4 As Object = " WHERE a.FatoraID=" & id & " " _
                    & branchCondition & "  AND a.DocumentType=" & DocumentType_Sheet & " "

                ' The fragments join in this order: fixed columns, sql2, sql3, mid, a.*, FROM,
                ' WHERE. Each fragment ends with ", ", so for form type 17, where mid is empty,
                ' sql3's trailing comma sits directly before a.*.
                sql = sql & sql2 & sql3 & mid & " a.* " & sql5 & sql4

                Dim fatoraDr As DataRow = Nothing
                ' ERR holds the error text and is blank on success. fatoraDr is filled by the call
                ' and used only when ERR is blank.
                ERR = OBJ.GetDataRowByQuery(sql, Me, fatoraDr)
                If ERR.Trim = "" Then
                    ' The header is captured from the row as read, before any screen code touches
                    ' the fields, together with the current journal context.
                    RememberInvoiceOriginalHeader(fatoraDr, CaptureFatoraJournalContext())

                    UpdateInvoiceDocumentSnapshot(Nothing,
                                                  OBJ.SQLconn.ConnectionString,
                                                  OBJ.ToDec(FatoraID.Text, Nothing),
                                                  DocumentType_Sheet)
                End If
                If ERR.Trim <> "" Then
                    ' An error whose reason code is SILA_SQL_TIMEOUT becomes a TimeoutException,
                    ' and any other error becomes an InvalidOperationException. Both carry ERR as
                    ' the message.
                    Dim loadException As Exception = If(
                        VelratoFailureDiagnostics.KnownReasonCode(ERR) = "SILA_SQL_TIMEOUT",
                        CType(New TimeoutException(ERR), Exception),
                        New InvalidOperationException(ERR))
                    FrmVelratoErrorDetails.ShowFailure(
                        "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.",
                        loadException,
                        "FrmFatora.FatoraID_KeyDown",
                        Me,
                        ERR,
                        "")
                Else
                    ' The identity is stored before ReportLoaded, then the form is marked clean
                    ' and the grid is fully refreshed for the new invoice.
                    RememberInvoiceSaveStatusIdentity()
                    ' The document opened cleanly, so clear the loading status
                    ' the load began with.
                    SaveStatus.ReportLoaded()
                    is_Dirty = False
                    FillGrid("", -1, False, FatoraGridRefreshMode.Full)

                    ReportFatoraType.SelectedIndex = OBJ.ToDec(Sheet_PaperType, Nothing)
                    ' When an id reads as zero, its id, name and document-type boxes are blanked
                    ' so that no zero reference is shown.
                    If OBJ.ToDec(FatoraGarmetraPayShraID.Text, Nothing) = 0 Then FatoraGarmetraDocumentType.Text = "" : FatoraGarmetraPayShraName.Text = "" : FatoraGarmetraPayShraID.Text = ""
                    If OBJ.ToDec(FatoraPayShraID.Text, Nothing) = 0 Then FatoraDocumentType.Text = "" : FatoraPayShraName.Text = "" : FatoraPayShraID.Text = ""

                    ApplyFatoraTreeInfo(False, Not ChHideTreeMelsavel.Checked, True, False)

                    ' StoreFatoraNote gets a trimmed copy of the header note that was just loaded.
                    StoreFatoraNote.Text = FatoraNote.Text.Trim

                    ' With the restaurant setting on, the current user's cash-box tree (UserDr
                    ' KhazenaID) is read and its name and balance are shown in the system
                    ' currency.
                    If Sheet_Fatora_Resturant = 1 Then
                        If Not IsNothing(UserDr) Then
                            Dim dtbl2 As DataTable = OBJ.GetDataTable("SELECT TreeName, TreeMelsavel FROM TblTree WHERE TreeID=" & UserDr("KhazenaID"))
                            If Not IsNothing(dtbl2) Then
                                If dtbl2.Rows.Count > 0 Then
                                    Dim KhazenaName As Object = dtbl2.Rows(0)("TreeName")
                                    ' TreeMelsavel is passed through ToDec with the "n3" argument
                                    ' before it is shown beside the cash-box name.
                                    Dim KhazenaCash As Object = OBJ.ToDec(dtbl2.Rows(0)("TreeMelsavel"), "n3")
                                    TxtUserKhazenaQema.Text = "قيـمة " & KhazenaName & " : " & KhazenaCash & " " & SysCurrName & "."
                                End If
                            End If
                        End If
                    End If

                    ' شريط «عرض الملاحظات» لملاحظات أصناف الفاتورة
                    SetFatoraGridNote()

                End If


                ' This line and the steps below run whether or not the read succeeded. The
                ' checkbox value is also captured for the background task.
                If Sheet_ShowSadadForm = 1 Then ChShowSadadForm.Checked = True Else ChShowSadadForm.Checked = False


                If FormType_Number = 1 _
                  OrElse FormType_Number = 3 _
                  Then
                    ' Background task: works on a captured connection string
                    ' instead of OBJ.SQLconn.
                    If OBJ.ToDec(FatoraID.Text, Nothing) > 0 Then
                        ' Every input is copied into plain values now, so the task does not read
                        ' the form. The method does not wait for the task, so the load finishes
                        ' before the preference is applied.
                        Dim bg As New FatoraLoadBackgroundWork With {
                            .UiOwner = Me,
                            .InvoiceId = OBJ.ToDec(FatoraID.Text, Nothing),
                            .DocumentType = DocumentType_Sheet,
                            .ConnectionString = OBJ.SQLconn.ConnectionString,
                            .ShowSadadForm = ChShowSadadForm.Checked
                        }
                        Task.Run(New Func(Of VelratoInvoicePaymentPreference)(AddressOf bg.ResolvePaymentPreference)) _
                            .ContinueWith(New Action(Of Task(Of VelratoInvoicePaymentPreference))(AddressOf bg.ApplyPaymentPreference))
                    End If
                End If

                ' For a foreign currency, the captions use the first word of the currency name
                ' before any "-". For example, "US Dollar-USD" becomes "US Dollar" and then "US".
                ' The cost column always uses the system currency name.
                If OBJ.ToDec(CurrID.Text, Nothing) <> 0 AndAlso OBJ.ToDec(CurrID.Text, Nothing) <> SysCurrID Then
                    Dim CurrNameF As String = CurrName.Text.Split("-")(0)
                    If CurrNameF.Contains(" ") Then CurrNameF = CurrNameF.Split(" ")(0)
                    Dim SysCurrNameF As Object = SysCurrName
                    If SysCurrNameF.Contains(" ") Then SysCurrNameF = SysCurrNameF.Split(" ")(0)
                    GridView1.Columns.ColumnByName(colCurrSar.Name).Caption = "السعر - " & CurrNameF
                    GridView1.Columns.ColumnByName(colSum.Name).Caption = "المجموع - " & CurrNameF
                    GridView1.Columns.ColumnByName(colItemCost.Name).Caption = "سعر التكلفة - " & SysCurrNameF
                Else
                    GridView1.Columns.ColumnByName(colCurrSar.Name).Caption = "السعر"
                    GridView1.Columns.ColumnByName(colSum.Name).Caption = "المجموع"
                    GridView1.Columns.ColumnByName(colItemCost.Name).Caption = "سعر التكلفة"
                End If

                ' The missing-journal warning needs all of these: StopFatoraQaid is 0, QaidID is
                ' 0, the document is not waiting, and the grid has rows. The form type must also
                ' be outside 5, 6, 10, 13, 17 and 18.
                Dim IsSanadMaly = If(Sheet_StopFatoraQaid = 0 AndAlso OBJ.ToDec(QaidID.Text, Nothing) = 0 AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) = 0 AndAlso GridView1.RowCount > 0, True, False)
                Dim IsNotSanadGarmetra = If(FormType_Number <> 5 AndAlso FormType_Number <> 17 AndAlso FormType_Number <> 6 AndAlso FormType_Number <> 10 AndAlso FormType_Number <> 13 AndAlso FormType_Number <> 18, True, False)
                ' For types 15 and 16, a quantity-only document suppresses the warning. For type
                ' 16, a document awaiting pricing does too. Both are checked against the database
                ' only when the id is positive.
                Dim IsProductionQuantityOnly = If((FormType_Number = 15 OrElse FormType_Number = 16) AndAlso OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso SilaOrderPermitPosting.IsQuantityOnly(OBJ.SQLconn.ConnectionString, DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing)), True, False)
                Dim IsAwaitingPricingReceipt = If(FormType_Number = 16 AndAlso OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso SilaOrderPermitPosting.IsAwaitingPricingReceipt(OBJ.SQLconn.ConnectionString, DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing)), True, False)

                If IsSanadMaly AndAlso IsNotSanadGarmetra AndAlso Not IsProductionQuantityOnly AndAlso Not IsAwaitingPricingReceipt Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("لا يـوجد قيد مالي مرتبط بهذه الـفـاتورة, الرجاء التحقق", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

                ' set focus
                If Sheet_ChFatoraLiveEnter = 1 Then
                    ItemBarcode.Text = ""
                    ItemBarcode.Select()
                Else
                    ' Focus goes to TreeName only for an empty header with no rows on a type other
                    ' than 10, and only if TreeName is editable. Every other case goes to a
                    ' cleared barcode box.
                    If FormType_Number <> 10 And TreeName.Text.Trim = "" And GridView1.RowCount = 0 Then
                        If Not TreeName.ReadOnly Then
                            TreeName.Select()
                        Else
                            ItemBarcode.Text = ""
                            ItemBarcode.Select()
                        End If
                    Else
                        ItemBarcode.Text = ""
                        ItemBarcode.Select()
                    End If
                End If

                ' The shipping tab is only shown here, never hidden, so whatever visibility it had
                ' before is kept when there is no shipping company.
                If OBJ.ToDec(ShippingComID.Text, Nothing) <> 0 Then XtraTabPageShipping.PageVisible = True

                ' Now is formatted with the current culture inside the history note.
                Dim Note = "عرض [ " & LblTitel.Text & " ]  رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing), "عرض فاتورة", Note)

                ' A waiting document (DocumentWait = 1) shows the waiting button. Types 5, 13, 17
                ' and 18 get a save caption and the others an approval caption, all tagged BtnDon.
                If OBJ.ToDec(DocumentWait.Text, Nothing) = 1 Then
                    BtnWaithigFatoraMesg.Visible = True
                    BtnWaithigFatoraMesg.BringToFront()
                    is_Dirty = True
                    If FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 13 Or FormType_Number = 18 Then BtnFatoraDon.Text = "حـفـظ الفاتورة" : BtnFatoraDon.Tag = "BtnDon" Else BtnFatoraDon.Text = "اعتماد المستند" : BtnFatoraDon.Tag = "BtnDon"
                Else
                    BtnWaithigFatoraMesg.Visible = False
                    is_Dirty = False
                    BtnFatoraDon.Text = "اعتماد المستند"
                    BtnFatoraDon.Tag = "BtnDon"

                End If

                ' Del = 1 marks a deleted document: the label appears and the main button becomes
                ' a restore action.
                If OBJ.ToDec(Del.Text, Nothing) = 1 Then
                    DeletedDocumentLable.Visible = True
                    BtnFatoraDon.Text = "إسترجاع الفاتورة"
                    BtnFatoraDon.Tag = "BtnDon"
                Else
                    DeletedDocumentLable.Visible = False
                End If

                ' The lock decision combines three checks. Del = 2 and a set real checkout date
                ' count only when DocumentWait is 0, while a linked journal with nonzero QaidDon
                ' counts in any state.
                Dim isDocumentDone As Boolean = OBJ.ToDec(DocumentWait.Text, Nothing) = 0
                Dim isEnable As Boolean = False
                Dim isAwaitingSettlementFinal As Boolean = False
                Dim isLeaveDocumentDone As Boolean = False
                Dim isCalmLockRow As Boolean = False

                If isDocumentDone Then

                    isAwaitingSettlementFinal = OBJ.ToDec(Del.Text, Nothing) = 2

                    ' A checkout date counts only when EditValue is neither DBNull nor Nothing.
                    isLeaveDocumentDone =
                        Not IsDBNull(RealCheckOutDate.EditValue) AndAlso RealCheckOutDate.EditValue <> Nothing

                End If

                If OBJ.ToDec(QaidID.Text, Nothing) > 0 Then
                    ' QaidID is turned into a Long and formatted with the invariant culture, so
                    ' the query text does not depend on local number formatting. For example,
                    ' 1234.0 becomes "1234".
                    Dim callFeedQuery As String = "SELECT QaidDon FROM TblQaidNo WHERE QaidID=" & CLng(OBJ.ToDec(QaidID.Text, Nothing)).ToString(CultureInfo.InvariantCulture)
                    isCalmLockRow = OBJ.ToDec(OBJ.GetValue(callFeedQuery, "QaidDon"), Nothing) <> 0
                End If

                isEnable = isAwaitingSettlementFinal Or isLeaveDocumentDone Or isCalmLockRow

                ' In a branch database, a non-empty seeded note forces the lock. Elsewhere the
                ' note is empty, which also clears any note left on SaveStatus from the previous
                ' invoice.
                Dim branchCalmNote As String = If(SilaBranchMode.IsBranchDatabase, SilaBranchMode.SeededNote(SilaBranchHeader.Invoice, OBJ.ToDec(FatoraID.Text, Nothing), DocumentType_Sheet), String.Empty)
                If branchCalmNote.Length > 0 Then
                    isEnable = True
                End If

                SaveStatus.CalmNote = branchCalmNote

                ' In the locked path, buttons are disabled only when User reads as nonzero. With
                ' User 0, the buttons keep whatever state they had.
                If isEnable Then

                    If OBJ.ToDec(User, Nothing) <> 0 Then
                        BtnFatoraDon.Enabled = False
                        BtnDocumentWait.Enabled = False
                        BtnDelete.Enabled = False
                    End If

                    ShowDocumentLockLabel(False)

                    If OBJ.ToDec(Del.Text, Nothing) = 2 Then
                        BtnSaveAsFinalFatora.Enabled = False
                    End If

                ElseIf isDocumentDone Then
                    ' A finished document cannot be approved again. Cancel and delete follow the
                    ' user's document permissions for this form type.
                    BtnFatoraDon.Enabled = False
                    BtnDocumentWait.Enabled = SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Cancel", False)
                    BtnDelete.Enabled = SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Delete", False)
                    DonDocumentLable.Visible = False
                ElseIf OBJ.ToDec(User, Nothing) <> 0 AndAlso
                       Not SilaPermissionEvaluator.CanExecuteDocument(FormType_Number,
                                                                      VelratoDocumentStateAction.EditActionFor(False,
                                                                                                             OBJ.ToDec(DocumentWait.Text, Nothing)),
                                                                      True) Then
                    If OBJ.ToDec(User, Nothing) <> 0 Then
                        BtnFatoraDon.Enabled = False
                        BtnDocumentWait.Enabled = False
                    End If
                    ShowDocumentLockLabel(True)
                    If OBJ.ToDec(Del.Text, Nothing) = 2 Then
                        BtnSaveAsFinalFatora.Enabled = False
                    End If

                Else

                    ' Only this fully editable path marks the invoice busy, through SetFatoraBusy
                    ' with the id and 1.
                    BtnFatoraDon.Enabled = True
                    BtnDocumentWait.Enabled = True
                    BtnDelete.Enabled = True

                    DonDocumentLable.Visible = False

                    Dim FatoraIDv As Object = OBJ.ToDec(FatoraID.Text, Nothing)
                    SetFatoraBusy(FatoraIDv, 1, False)

                End If

                ' Every load that reaches this point ends clean, including a waiting document that
                ' was marked dirty above.
                is_Dirty = False

                SilaDeletedDocumentUi.Apply(Me, OBJ.ToDec(Del.Text, Nothing) = 1)

                ' Deleted document (Del=1): lock the buttons regardless of permissions
                If OBJ.ToDec(Del.Text, Nothing) = 1 Then
                    BtnDelete.Enabled = False
                    BtnDocumentWait.Enabled = False
                    BtnSaveAsFinalFatora.Enabled = False
                End If

                ' The proforma conversion state is applied after all button and label decisions
                ' above.
                ApplyProformaConversionState()
            Finally
                ' Runs on every exit: the loading flag is cleared, the save-status scope ends, and
                ' the cursor or splash chosen at the start is removed.
                IsLoadingInvoice = False
                loadSavedScope.Dispose()
                If skipWaitSplash Then
                    MyBase.UseWaitCursor = False
                Else
                    waitCursorScope?.Dispose()
                End If
            End Try
        End If
    End Sub

End Class
