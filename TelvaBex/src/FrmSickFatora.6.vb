' A partial form for patient service invoices that picks the book (sheet) to work in, loads or
' starts an invoice, keeps each patient's ledger account and journal accounts in step, and guards
' the save. On load it settles the book first, then loads a patient, invoice or admission, and
' applies the preset clinic, doctor and permission values last, since loading would overwrite
' them. Before a save, ValidateHospitalLineStores uses two per-form caches to check that every
' stock line's clinic has a store. BtnSave_Click wraps SaveInvoiceCore in a re-entry flag and
' cleanup, and raises the committed notification only on success.
Imports System.Data.SqlClient
Imports System.Speech.Synthesis
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Tile
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid
Imports System.Data.OleDb

Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Passes each account from a previous journal to SetTreeMelsavel_Core with False, unless the
    ''' current journal (QaidID) still uses that account. For example, with old accounts {5, 7} and
    ''' a current journal using {7}, only 5 is passed. When currentQaidID is 0 nothing is still in
    ''' use, so every non-zero old account is passed. Rows with TreeID 0 are skipped.
    ''' </summary>
    Private Sub RefreshAccountsLeftHospitalJournal(ByVal oldAccounts As DataTable, ByVal currentQaidID As Long)
        If oldAccounts Is Nothing OrElse oldAccounts.Rows.Count = 0 Then Exit Sub

        Dim stillUsed As New HashSet(Of Long)
        If currentQaidID <> 0 Then
            ' Collects the distinct accounts on the current journal's rows so they can be
            ' excluded.
            Dim dtCurrent As DataTable = OBJ.GetDataTable("SELECT DISTINCT TreeID FROM TblQaid WHERE QaidID=" & currentQaidID)
            If Not dtCurrent Is Nothing Then
                For Each rowCurrent As DataRow In dtCurrent.Rows
                    stillUsed.Add(CLng(OBJ.ToDec(rowCurrent("TreeID"), Nothing)))
                Next
            End If
        End If

        For Each row As DataRow In oldAccounts.Rows
            Dim treeID As Long = CLng(OBJ.ToDec(row("TreeID"), Nothing))
            If treeID <> 0 AndAlso Not stillUsed.Contains(treeID) Then
                TelvaBexModule.SetTreeMelsavel_Core(treeID, OBJ.SQLconn.ConnectionString, False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates a ledger account named after the patient under the customers parent account from
    ''' TreeDr, then points the patient's TblSick.TreeID at it. If there is no parent, or the insert
    ''' fails, the patient is linked to the TreeID_HospitalOutsideEiada account instead, so
    ''' TblSick.TreeID is always written.
    ''' </summary>
    Sub add_tree_num()
        Dim DTT As DataTable = OBJ.GetDataTable("SELECT * FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeDr("TreeID_Customer"), Nothing))
        If IsNothing(DTT) OrElse DTT.Rows.Count = 0 Then
            TreeID.Text = OBJ.ToDec(TreeDr("TreeID_HospitalOutsideEiada"), Nothing)
            OBJ.SqlCommand("UPDATE TblSick SET TreeID=" & OBJ.ToDec(TreeID.Text, Nothing) & " WHERE SickNo=" & OBJ.ToDec(SickNo.Text, Nothing), False)
            DevExpress.XtraEditors.XtraMessageBox.Show("لا يـمـكن إنشاء حسـاب للحالة لأن حسـاب العملاء غير محدد في شجرة الحسابات", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim parentTreeRow As DataRow = DTT.Rows(0)
        Dim parent_treeId = parentTreeRow("TreeID")
        Dim parent_treeNum = parentTreeRow("TreeNum")
        Dim parent_treelevel = parentTreeRow("TreeLevel")
        ' The new account sits one level below its parent.
        Dim next_level = OBJ.ToDec(parent_treelevel, Nothing) + 1

        Dim parent_treetype = parentTreeRow("TreeType")
        Dim new_treenum = ""
        Dim new_TreeName = SickName.Text.Trim
        ' The child count plus one is used only when the parent has no children yet. The count is
        ' then 0, so the branch is 1.
        Dim next_branch = OBJ.ToDec(OBJ.GetValue("SELECT COUNT(TreeNum) AS TreeNum FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(parent_treeId, Nothing), "TreeNum"), Nothing) + 1
        ' Casting to bigint picks the numerically highest child number rather than the lexically
        ' highest: "12010" sorts below "1209" as text. Every child TreeNum must be numeric for
        ' this cast to succeed.
        Dim max_treenum = OBJ.GetValue("SELECT TOP(1) TreeNum AS TreeNum FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(parent_treeId, Nothing) & " ORDER BY CAST(TreeNum AS bigint) DESC ", "TreeNum")
        ' With no children, the first number is the parent number, then "00", then the branch. For
        ' parent "12" that gives "12001".
        If max_treenum.Trim = "" Then
            new_treenum = parent_treeNum & "00" & next_branch
        Else
            ' Strips the parent prefix to leave the serial suffix. For parent "12" and max "12005"
            ' the suffix is "005", which goes to GetNextSerial and is prefixed with "12" again. A
            ' max number that does not start with the parent number is used whole.
            Dim numPart = If(max_treenum.ToString.StartsWith(parent_treeNum.ToString), max_treenum.ToString.Substring(parent_treeNum.ToString.Length), max_treenum.ToString)
            ' A child numbered exactly like its parent leaves an empty suffix, so the parent
            ' number seeds the serial instead.
            If numPart = "" Then numPart = parent_treeNum
            new_treenum = parent_treeNum & GetNextSerial(numPart)
        End If
        ' The new account inherits the parent's type and starts with zero opening balances, not
        ' hidden, in the system currency, with no cost centre, and stamped with the current user,
        ' date and time.
        Dim fields As New Dictionary(Of String, Object) From {{"TreeParentID", parent_treeId}, {"TreeLevel", next_level}, {"TreeNum", new_treenum}, {"TreeName", new_TreeName}, {"TreeType", parent_treetype}, {"MelsavelFirstMa", 0}, {"MelsavelFirstDa", 0}, {"HideTree", 0}, {"TreeCurrID", SysCurrID}, {"TreeCostID", 0}, {"SaveUser", User}, {"SaveDate", Format(Now, "yyyy-MM-dd")}, {"SaveTime", Format(Now, "HH:mm:ss")}}
        ERR = OBJ.AddFieldRow("TblTree", fields)
        ' On a failed insert the patient still gets the fallback account before the error is
        ' shown.
        If ERR <> "" Then
            TreeID.Text = OBJ.ToDec(TreeDr("TreeID_HospitalOutsideEiada"), Nothing)
            OBJ.SqlCommand("UPDATE TblSick SET TreeID=" & OBJ.ToDec(TreeID.Text, Nothing) & " WHERE SickNo=" & OBJ.ToDec(SickNo.Text, Nothing), False)
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmSickFatora.add_tree_num", Me, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Takes the new account's ID as the highest TreeID under the parent, so the row just
        ' inserted must carry the largest ID among its siblings.
        TreeID.Text = OBJ.GetMaxID("TblTree", "TreeID", " WHERE TreeParentID=" & OBJ.ToDec(parent_treeId, Nothing))
        OBJ.SqlCommand("UPDATE TblSick SET TreeID=" & OBJ.ToDec(TreeID.Text, Nothing) & " WHERE SickNo=" & OBJ.ToDec(SickNo.Text, Nothing), False)
    End Sub

    Private Sub FrmSickFatora_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        VelratoDocumentStateMark.Attach(Me, GridControl1, Nothing, DeletedDocumentLable, StateVerifiedLock, DonDocumentLable)
        ' Editing is blocked only for a saved invoice (FatoraID > 0) while the hospital financial
        ' lock applies.
        VelratoDocumentEditState.Attach(Me, Function() OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso HospitalFinancialLockBlocksEditing, FatoraID, StateVerifiedLock, DonDocumentLable)
        VelratoDocumentClassificationBinding.Attach(Me, ClassificationEditor, Function() New VelratoDocumentClassificationIdentity("khedma", OBJ.ToDec(FatoraID.Text, Nothing), 0), Function() If(DeletedDocumentLable.Visible, "المستند محذوف.", ""), Nothing, FatoraID, QaidID, StateVerifiedLock, DonDocumentLable, DeletedDocumentLable, ClassificationEditor.DocumentClassification)
        ' In medical-order mode, a failed or throwing book preparation closes the form before any
        ' book is chosen.
        If MedicalOrderMode Then
            Try
                If Not PrepareMedicalOrderBook() Then
                    Close()
                    Exit Sub
                End If
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر التحقق من إعداد طلبات الخدمات.", ex, "FrmSickFatora.FrmSickFatora_Load", Me, "تعذر التحقق من إعداد طلبات الخدمات. " & ex.Message, MessageBoxIcon.Warning, "")
                Close()
                Exit Sub
            End Try
        End If
        Dim sheetDT As New DataTable
        If DocumentType_Sheet <> 0 Then
            sheetDT = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet)
            ' A preset book whose branch the user may not access is treated as if it were missing.
            If Not IsNothing(sheetDT) AndAlso sheetDT.Rows.Count > 0 AndAlso sheetDT.Columns.Contains("BranchID") AndAlso Not VelratoBranchScope.BookAllowed(SilaDimensionTags.ToId(sheetDT.Rows(0)("BranchID"))) Then sheetDT = Nothing
            ' A preset book must exist, must not be deleted, and must match this form's document
            ' type. Otherwise the form closes.
            If IsNothing(sheetDT) OrElse sheetDT.Rows.Count = 0 OrElse OBJ.ToDec(sheetDT.Rows(0)("DocumentType"), Nothing) <> FormType_Number Then
                DevExpress.XtraEditors.XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Close()
                Exit Sub
            End If
            SelectedSheetName = CStr(sheetDT.Rows(0)("SheetName"))
        Else
            ' With no preset book, books are limited by branch scope and, for a non-zero user, to
            ' books granted to that user's group.
            Dim sheetWhere As String = VelratoBranchScope.BookCondition("BranchID")
            If OBJ.ToDec(User, Nothing) <> 0 Then
                sheetWhere &= " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
            End If
            ' ORDER BY is appended last because sheetWhere ends both the list query and the picker
            ' query below.
            If VelratoBranchScope.BookOrderKey("BranchID") <> "0" Then sheetWhere &= " ORDER BY " & VelratoBranchScope.BookOrderKey("BranchID") & ", SheetID"
            sheetDT = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & sheetWhere)
            If IsNothing(sheetDT) OrElse sheetDT.Rows.Count = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Close()
                Exit Sub
            End If
            ' With several books the user picks one, and cancelling (ReturnedNo 0) closes the
            ' form. A single book is taken without asking.
            If sheetDT.Rows.Count > 1 Then
                Dim frm As New FrmSearch
                frm.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & sheetWhere
                frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                frm.Height = 400
                frm.Text = "الـرجـاء إخـتـيـار دفـتـر"
                Try
                    frm.ShowDialog()
                    If frm.ReturnedNo = 0 Then
                        Close()
                        Exit Sub
                    End If
                    DocumentType_Sheet = OBJ.ToDec(frm.ReturnedNo, Nothing)
                    SelectedSheetName = frm.ReturnedName
                Finally
                    frm.Dispose()
                End Try
                ' Re-reads the chosen book so sheetDT matches the picked ID for the final check
                ' and the branch notice.
                sheetDT = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet)
                If IsNothing(sheetDT) OrElse sheetDT.Rows.Count = 0 Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Close()
                    Exit Sub
                End If
            Else
                DocumentType_Sheet = OBJ.ToDec(sheetDT.Rows(0)("SheetID"), Nothing)
                SelectedSheetName = CStr(sheetDT.Rows(0)("SheetName"))
            End If
        End If
        ' Final guard: a book row, a form type and a book ID must all be present before anything
        ' is loaded.
        If IsNothing(sheetDT) OrElse sheetDT.Rows.Count = 0 Or FormType_Number = 0 Or DocumentType_Sheet = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Close()
            Exit Sub
        End If
        Me.Text = SelectedSheetName
        If sheetDT.Columns.Contains("BranchID") AndAlso sheetDT.Rows.Count > 0 Then VelratoBranchBookNotice.ShowOnce(Me, OBJ.ToDec(DocumentType_Sheet, Nothing), SilaDimensionTags.ToId(sheetDT.Rows(0)("BranchID")), Nothing, Nothing)
        ' Only one record source loads, in this order: patient, then invoice, then admission. With
        ' none of them set, a new invoice is started. Each goes through its KeyDown handler with
        ' Nothing arguments.
        If SelectedSickNo <> 0 Then
            SickNo.Text = SelectedSickNo
            SickNo_KeyDown(Nothing, Nothing)
        ElseIf FatNo <> 0 Then
            FatoraID.Text = FatNo
            FatoraID_KeyDown(Nothing, Nothing)
        ElseIf SelectedEnterNo <> 0 Then
            EnterNo.Text = SelectedEnterNo
            EnterNo_KeyDown(Nothing, Nothing)
        Else
            BtnNew_Click(Nothing, Nothing)
        End If
        If SelectedEiadaTypeNo <> 0 Then
            EiadaTypeNo.Text = SelectedEiadaTypeNo
        End If

        ' The source encounter and admission are applied only to new invoices, after the loading
        ' above.
        If FatNo = 0 AndAlso SelectedSourceEncounterID > 0 Then
            SourceEncounterID.Text = SelectedSourceEncounterID.ToString()
        End If
        If FatNo = 0 AndAlso SelectedEnterNo > 0 Then
            ' The preset admission must belong to the loaded patient and must not be deleted.
            ' Otherwise the form closes.
            If Not OBJ.CheckRecordExsist("SELECT EnterNo FROM TblEwa WHERE EnterNo=" & SelectedEnterNo & " AND SickNo=" & OBJ.ToDec(SickNo.Text, Nothing) & " AND ISNULL(Del,0)<>1") Then
                DevExpress.XtraEditors.XtraMessageBox.Show("الدخول المحدد لا يخص هذه الحالة.", "فاتورة خدمة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Close()
                Exit Sub
            End If
            EnterNo.Text = SelectedEnterNo.ToString()
        End If
        If SelectedEiadaNo <> 0 Then
            EiadaNo.Text = SelectedEiadaNo
        End If
        If SelectedDocNo <> 0 Then
            DocNo.Text = SelectedDocNo
        End If
        ' Preset names are shown and locked so the invoice stays tied to that clinic type, clinic
        ' and doctor.
        If SelectedEiadaTypeName <> "" Then
            EiadaTypeName.Text = SelectedEiadaTypeName
            EiadaTypeName.Enabled = False
        End If
        If SelectedEiadaName <> "" Then
            EiadaName.Text = SelectedEiadaName
            EiadaName.Enabled = False
        End If
        If SelectedDocName <> "" Then
            DocName.Text = SelectedDocName
            DocName.Enabled = False
        End If
        If SelectedDocNo <> 0 Then IsDoctor = True

        ' For a doctor user the clinic type is locked, while clinic and doctor become editable
        ' again, overriding the locks set just above.
        If Not IsNothing(UserDr) AndAlso UserDr.Item("IsDoctor") = 1 Then
            EiadaTypeName.Enabled = False
            EiadaName.Enabled = True
            DocName.Enabled = True
            IsDoctor = True
        End If
        ewa_setting()

        ' Users without ChangeSarPay cannot focus the price column.
        If User <> 0 AndAlso UserDr.Item("ChangeSarPay") = 0 Then
            GridView1.Columns.ColumnByName("G_ItemSar").OptionsColumn.AllowFocus = False
        End If
        ' On a new invoice the visit_type label is moved onto the grid, cleared and hidden.
        If FatNo = 0 Then
            visit_type.BackColor = Color.Transparent
            visit_type.ForeColor = Color.LightCoral
            visit_type.Parent = GridControl1
            visit_type.BringToFront()
            visit_type.Text = ""
            visit_type.Visible = False
        End If
        ' A preset room runs the service search for that room straight away.
        If RoomId <> 0 Then
            btn_search_khedma_Click(Nothing, Nothing, RoomId)
        End If
    End Sub

    ''' <summary>
    ''' Returns the store linked to a clinic, or 0 for clinic 0. Results, including 0 for a clinic
    ''' with no store, are cached per clinic, so each clinic is queried once per validation run.
    ''' </summary>
    Private Function GetHospitalEiadaStoreID(ByVal rowEiadaNo As Long) As Long
        If rowEiadaNo = 0 Then Return 0
        If HospitalEiadaStoreCache.ContainsKey(rowEiadaNo) Then Return HospitalEiadaStoreCache.Item(rowEiadaNo)
        Dim storeID As Object = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) StoreID FROM TblEiada WHERE EiadaNo=" & rowEiadaNo & " AND ISNULL(Del,0)<>1", "StoreID"), Nothing)
        HospitalEiadaStoreCache.Item(rowEiadaNo) = storeID
        Return storeID
    End Function

    ''' <summary>
    ''' An item affects stock unless its ItemType is 1. Item 0 never does. The result is cached per
    ''' item for the life of the form.
    ''' </summary>
    Private Function IsHospitalStockAffectingItem(ByVal rowItemID As Long) As Boolean
        If rowItemID = 0 Then Return False
        If HospitalItemStockAffectingCache.ContainsKey(rowItemID) Then Return HospitalItemStockAffectingCache.Item(rowItemID)
        Dim affectsStock As Object = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) ItemType FROM TblItem WHERE ItemID=" & rowItemID & " AND ISNULL(Del,0)<>1", "ItemType"), Nothing) <> 1
        HospitalItemStockAffectingCache.Item(rowItemID) = affectsStock
        Return affectsStock
    End Function

    ' A line whose item affects stock requires the clinic of that line to be linked to a store.
    Private Function ValidateHospitalLineStores() As Boolean
        ' Only the store cache is cleared, so store links changed between saves are read again.
        ' The item cache is kept.
        HospitalEiadaStoreCache.Clear()
        For rowHandle As Integer = 0 To GridView1.RowCount - 1
            ' Group rows and lines without an item are skipped. Item and clinic IDs are read from
            ' the cells' display text.
            If GridView1.IsGroupRow(rowHandle) OrElse OBJ.ToDec(GridView1.GetRowCellDisplayText(rowHandle, colItemID), Nothing) = 0 Then Continue For
            If Not IsHospitalStockAffectingItem(OBJ.ToDec(GridView1.GetRowCellDisplayText(rowHandle, colItemID), Nothing)) Then Continue For
            ' Validation stops at the first stock line whose clinic has no store, naming that
            ' clinic and item.
            If GetHospitalEiadaStoreID(OBJ.ToDec(GridView1.GetRowCellDisplayText(rowHandle, colEiadaNo), Nothing)) = 0 Then
                Dim lineEiadaName As String = GridView1.GetRowCellDisplayText(rowHandle, colEiadaName)
                Dim lineItemName As String = GridView1.GetRowCellDisplayText(rowHandle, colItemName)
                DevExpress.XtraEditors.XtraMessageBox.Show("الرجاء ربط العيادة بمخزن قبل حفظ المادة" & vbCrLf & "العيادة: " & lineEiadaName & vbCrLf & "الصنف: " & lineItemName, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        Next
        Return True
    End Function

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' Ignores a second click while a save is running.
        If InvoiceSaveInProgress Then Exit Sub
        LastInvoiceSaveSucceeded = False
        pendingCommittedNotification = Nothing
        ' The order and admission-room checks run before the in-progress flag is set, so failing
        ' them leaves no state to clean up.
        If Not VerifyMedicalOrderContext() OrElse Not VerifyAdmissionRoomChargeContext() Then Exit Sub
        ReservedMedicalInvoice = 0
        InvoiceSaveInProgress = True
        Try
            ' Thrown rather than returned, so the block goes through the same error display as
            ' save failures.
            If MedicalDeletionRecoveryMode Then
                Throw New InvalidOperationException("هذه الفاتورة في استكمال الحذف. استخدم زر الحذف لإكمال العملية أولاً.")
            End If
            SaveInvoiceCore(sender, e)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSickFatora.BtnSave_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        Finally
            ' Runs after success or failure: it clears the flag, releases any unwritten medical
            ' reservation, disposes the save scope, and reapplies the financial privacy settings.
            InvoiceSaveInProgress = False
            ResetUnwrittenMedicalReservation()
            If MedicalSaveScope IsNot Nothing Then
                MedicalSaveScope.Dispose()
                MedicalSaveScope = Nothing
            End If
            ApplyMedicalFinancialPrivacy()
        End Try
        ' The success notification is raised only after the save has succeeded.
        If LastInvoiceSaveSucceeded Then MedicalInvoiceNotifications.NotifyCommitted(pendingCommittedNotification)
        ' Cleared so a later save cannot send a stale notification.
        pendingCommittedNotification = Nothing
    End Sub


End Class
