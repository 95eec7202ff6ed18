' FrmEsal opens the document behind a grid row in FrmFatora once the user passes a permission
' check, and attaches shared helpers for the receipt lifecycle, history, classification and edit
' state. It also runs the Excel smart import and the export of receipts. Most members read the
' current EsalID.Text, DocumentType_Sheet and FormType_Number, along with the UserDr, ProgDr and
' TreeDr rows. Any change to EsalID recomputes whether BtnPasteExcel is shown. That button opens
' FrmSmartImport with an optional export callback and an optional import-preparation callback. The
' preparation callback repeats the permission checks before it builds the import settings.
Imports DevExpress.XtraEditors

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Takes the sheet id from the colDocumentType cell and the document id from colFatoraID, and
    ''' exits when the document id is zero. It maps the document's type to one permission column of
    ''' UserDr. For example, type 8 reads BarEsalQabd. A value of 1 must then also pass the group
    ''' query below.
    ''' </summary>
    Private Sub GridView2_DoubleClick(sender As Object, e As EventArgs) Handles GridView2.DoubleClick
        Try
            Dim Sheet_ID = OBJ.ToDec(GridView2.GetFocusedRowCellDisplayText(colDocumentType))
            Dim FatoraID = OBJ.ToDec(GridView2.GetFocusedRowCellDisplayText(colFatoraID))
            If FatoraID = 0 Then Exit Sub

            ' Takes the type from TblSheet rather than from the grid, so the permission column
            ' follows the type stored for that sheet.
            Dim FatoraType = OBJ.ToDec(OBJ.GetValue("SELECT DocumentType FROM TblSheet WHERE SheetID=" & Sheet_ID, "DocumentType"))
            ' Starts at 1. A type outside 1 to 18 therefore skips the column lookup and goes
            ' straight to the group query, and with no UserDr no check runs at all.
            Dim AccessState As Integer = 1

            If Not IsNothing(UserDr) Then

                If FatoraType = 1 Then
                    AccessState = UserDr("BarFatoraPay")
                ElseIf FatoraType = 2 Then
                    AccessState = UserDr("BarFatoraShra")
                ElseIf FatoraType = 3 Then
                    AccessState = UserDr("BarFatoraReturnPay")
                ElseIf FatoraType = 4 Then
                    AccessState = UserDr("BarFatoraReturnShra")
                ElseIf FatoraType = 5 Then
                    AccessState = UserDr("BarFatoraTempPay")
                ElseIf FatoraType = 6 Then
                    AccessState = UserDr("BarFatoraFirst")
                ElseIf FatoraType = 7 Then
                    AccessState = UserDr("BarItemJard")
                ElseIf FatoraType = 8 Then
                    AccessState = UserDr("BarEsalQabd")
                ElseIf FatoraType = 9 Then
                    AccessState = UserDr("BarEsalSarf")
                ElseIf FatoraType = 10 Then
                    AccessState = UserDr("BarFatoraStore")
                ElseIf FatoraType = 11 Then
                    AccessState = UserDr("BarQaidMaly")
                ElseIf FatoraType = 12 Then
                    AccessState = UserDr("BarEsalTahweel")
                ElseIf FatoraType = 13 Then
                    AccessState = UserDr("BarFatoraTempShra")
                ElseIf FatoraType = 14 Then
                    AccessState = UserDr("BarFatoraEntaj")
                ElseIf FatoraType = 15 Then
                    AccessState = UserDr("BarFatoraSarf")
                ElseIf FatoraType = 16 Then
                    AccessState = UserDr("BarFatoraEstelam")
                ElseIf FatoraType = 17 Then
                    AccessState = UserDr("BarFatoraGarmetraPayNo")
                ElseIf FatoraType = 18 Then
                    AccessState = UserDr("BarFatoraGarmetraShraNo")
                End If

                If AccessState = 1 Then
                    ' The row must match both the type and the sheet id, must not have Del equal
                    ' to 1, and must be linked in TblGroupAndSheet to the group of the current
                    ' User. If no such row exists, access is denied.
                    Dim SQLstr = "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & FatoraType & " AND SheetID=" & Sheet_ID & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                    If Not OBJ.CheckRecordExsist(SQLstr) Then AccessState = 0
                End If

            End If

            If AccessState = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' Shown with Show(Me), so the invoice form is owned by this form but does not block
            ' it.
            Dim FrmFat = New FrmFatora With {
                .DocumentType_Sheet = Sheet_ID,
                .SelectedFatoraID = FatoraID,
                .MinimizeBox = False
            }
            FrmFat.Show(Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", ex, "FrmEsal.GridView2_DoubleClick", Me, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Passes lambdas rather than values, so both helpers read the receipt id, sheet, form type and
    ''' wait state as they are at the time of each call. The reload action simulates Enter on
    ''' EsalID.
    ''' </summary>
    Private Sub AttachReceiptLifecycle(sender As Object, e As EventArgs) Handles Me.Shown
        SilaReceiptLifecycle.Attach(
            Me, LblTitel,
            Function() CLng(OBJ.ToDec(EsalID.Text)),
            Function() CLng(DocumentType_Sheet),
            Function() CLng(FormType_Number),
            Function() CLng(OBJ.ToDec(DocumentWait.Text)),
            Sub() EsalID_KeyDown(EsalID, New System.Windows.Forms.KeyEventArgs(Keys.Enter), True),
            Sub() DonDocumentLable_Click(Nothing, Nothing),
            Function() DonDocumentLable.Visible,
            Function() SaveForApproval())

        VelratoDocumentHistory.Attach(
            Me, PanelControl1,
            Function() CLng(DocumentType_Sheet),
            Function() CLng(OBJ.ToDec(EsalID.Text)),
            Function() LblTitel.Text,
            SilaDocumentHistoryStamps.Receipt,
            EsalID)
    End Sub

    ''' <summary>
    ''' When a fast save is running, this method hands itself over to be deferred and returns.
    ''' Otherwise VelratoDocumentKeys may take over the print, and only if it does not is the print
    ''' button handler called.
    ''' </summary>
    Private Sub PrintAfterShortcut()
        If DeferWhileFastSaving(AddressOf PrintAfterShortcut) Then Exit Sub
        If VelratoDocumentKeys.InterceptPrint(Me) Then Exit Sub
        BtnPrint_MouseDown(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Clears the flag before saving, so the result is True only if BtnSave_Click sets
    ''' _receiptEditSaved during this call. A save that fails or exits early therefore reports
    ''' False.
    ''' </summary>
    Private Function SaveForApproval() As Boolean
        _receiptEditSaved = False
        BtnSave_Click(BtnSave, Nothing)
        Return _receiptEditSaved
    End Function

    ''' <summary>
    ''' The edit-state predicate is true only for a loaded receipt that is either not waiting or
    ''' shows DonDocumentLable. For example, EsalID 15 with DocumentWait 1 and the label hidden
    ''' gives False.
    ''' </summary>
    Private Sub AttachDocumentEditingState(sender As Object, e As EventArgs) Handles MyBase.Load
        VelratoDocumentClassificationBinding.Attach(Me, ClassificationEditor,
            Function() New VelratoDocumentClassificationIdentity("receipt", CLng(OBJ.ToDec(EsalID.Text)), CLng(OBJ.ToDec(DocumentType_Sheet))),
            Function() "",
            Sub(stored As SilaDocumentClassificationLevel)
            End Sub,
            EsalID, DocumentWait, DonDocumentLable)

        VelratoDocumentEditState.Attach(Me,
            Function() OBJ.ToDec(EsalID.Text) > 0 AndAlso (OBJ.ToDec(DocumentWait.Text) <> 1 OrElse DonDocumentLable.Visible),
            EsalID, DocumentWait, DonDocumentLable)
    End Sub


    Private Sub DocumentDate_FutureGuard(sender As Object, e As EventArgs) Handles DocumentDate.Validated
        SilaDocumentDateGuard.WarnIfFarFuture(Me, DocumentDate)
    End Sub

    Private Sub EsalSmartImport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Queues the visibility check to run after the current Load processing, rather than inside
        ' it.
        BeginInvoke(New MethodInvoker(AddressOf EsalSmartImportApplyVisibility))
    End Sub

    Private Sub EsalSmartImportApplyVisibility()
        ' The queued call can arrive after the form has closed, so it does nothing on a disposed
        ' form.
        If IsDisposed Then Exit Sub
        Dim formNo = CInt(OBJ.ToDec(FormType_Number))
        ' Shown only with Excel access, and then either for a saved receipt (for export) or for
        ' form types 8 or 9 with Sheet_ChEsalSarfDriver not 1 and Create permission (for import).
        ' BtnPasteExcel_Click and PrepareDocumentExcelImport use the same conditions, so keep all
        ' three in step.
        BtnPasteExcel.Visible = GlobalVariables.FormAccess("ملفات الإكسيل", False) AndAlso (OBJ.ToDec(EsalID.Text) > 0 OrElse
            ((formNo = 8 OrElse formNo = 9) AndAlso Sheet_ChEsalSarfDriver <> 1 AndAlso
             SilaPermissionEvaluator.CanExecuteReceipt(FormType_Number, "Create", True)))
    End Sub

    Private Sub BtnPasteExcel_Click(sender As Object, e As EventArgs) Handles BtnPasteExcel.Click
        If Not GlobalVariables.FormAccess("ملفات الإكسيل", False) Then Exit Sub

        Dim exportAction As Action(Of Form) = Nothing
        ' Export is offered only when a receipt is loaded.
        If OBJ.ToDec(EsalID.Text) > 0 Then
            exportAction = Sub(owner)
                               BtnExportSila_Click(owner, EventArgs.Empty)
                           End Sub
        End If

        Dim prepareImport As Func(Of FrmSmartImport, Boolean) = Nothing
        ' When import is not allowed, prepareImport stays Nothing, so the dialog can open with
        ' export only or with neither callback.
        If FormType_Number = 8 OrElse FormType_Number = 9 Then
            If Sheet_ChEsalSarfDriver <> 1 AndAlso SilaPermissionEvaluator.CanExecuteReceipt(FormType_Number, "Create", True) Then
                prepareImport = AddressOf PrepareDocumentExcelImport
            End If
        End If

        Using frm = New FrmSmartImport(prepareImport, exportAction)
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Function PrepareDocumentExcelImport(dialog As FrmSmartImport) As Boolean
        ' Runs when the dialog asks for it, so it re-checks access, form type and the driver flag
        ' rather than relying on the button's visibility.
        If Not GlobalVariables.FormAccess("ملفات الإكسيل", False) OrElse ((FormType_Number <> 8) AndAlso (FormType_Number <> 9)) OrElse Sheet_ChEsalSarfDriver = 1 Then Return False
        ' Create permission is always required, and when UserDr exists Approve permission is
        ' required as well.
        If Not SilaPermissionEvaluator.CanExecuteReceipt(FormType_Number, "Create", True) OrElse
           (Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.CanExecuteReceipt(FormType_Number, "Approve", False)) Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' The import stops here if PrepareShiftForSave returns False.
        If Not PrepareShiftForSave() Then Return False

        Dim formNo = CInt(OBJ.ToDec(FormType_Number))
        Dim cashAccountID As Long = 0
        ' The cash account comes from the user's KhazenaID first. If that is not positive, the
        ' sheet default is used: the _da account for form 9 and the _ma account otherwise. For
        ' example, form 8 with KhazenaID 0 uses Sheet_EsalTreeID_ma.
        If Not IsNothing(UserDr) Then cashAccountID = OBJ.ToDec(UserDr("KhazenaID"))
        If cashAccountID <= 0 Then cashAccountID = If(formNo = 9, Sheet_EsalTreeID_da, Sheet_EsalTreeID_ma)
        ' The order is reversed for the cost center: the sheet value comes first and the user's
        ' TreeCostID is used only when that is not positive.
        Dim costCenterID = If(formNo = 9, Sheet_EsalTreeCostID_da, Sheet_EsalTreeCostID_ma)
        If costCenterID <= 0 AndAlso Not IsNothing(UserDr) Then costCenterID = OBJ.ToDec(UserDr("TreeCostID"))
        Dim defaultDate = Now.Date
        ' Uses the date on the form when it holds a valid date, and today's date otherwise.
        If Not DocumentDate.EditValue Is Nothing AndAlso Not IsDBNull(DocumentDate.EditValue) AndAlso IsDate(DocumentDate.EditValue) Then defaultDate = CDate(DocumentDate.EditValue).Date

        Dim settings = New VelratoReceiptImportSettings() With {
            .FormType = formNo,
            .SheetID = OBJ.ToDec(DocumentType_Sheet),
            .SheetName = Convert.ToString(SelectedSheetName),
            .TblNoName = Convert.ToString(SelectedTblEsalNo),
            .DefaultCashAccountID = cashAccountID,
            .DefaultCostCenterID = costCenterID,
            .DefaultCurrencyID = If(Sheet_EsalCurrID <> Nothing, Sheet_EsalCurrID, OBJ.ToDec(SysCurrID)),
            .RequireCostCenter = (OBJ.ToDec(ProgDr("EnterTreeCost")) = 1),
            .ProjectRequired = VelratoProjectSettings.IsRequired(),
            .ShiftID = OBJ.ToDec(ShiftID.Text),
            .BranchID = OBJ.ToDec(BranchID.Text),
            .CanCreateAccounts = True,
            .UserCanSkipNature = (IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("AllowSkipTreeNature")) <> 0),
            .UserCanSkipMaxMelsavel = (IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("SkipMaxMelsavel")) <> 0),
            .RestaurantMode = (OBJ.ToDec(ProgDr("SystemEdit_Resturant")) = 1),
            .CustomerRootID = OBJ.ToDec(TreeDr("TreeID_Customer")),
            .SupplierRootID = OBJ.ToDec(TreeDr("TreeID_Supplier")),
            .DefaultDate = defaultDate,
            .DiscountAccountID = EsalSmartImportTreeSetting(If(formNo = 9, "TreeID_AlKhasmAlMoktasab", "TreeID_AlKhasmAlMasmoh"))}
        ' Carries the host form's type, sheet, account-creation rules and numbering mode to the
        ' import dialog.
        Dim hostContext = New VelratoImportHostContext() With {
            .FormType_Number = formNo,
            .DocumentType_Sheet = settings.SheetID,
            .CanCreateAccounts = True,
            .CanCreateAccountType = AddressOf FrmSearchTree.CanCreateAccountType,
            .AccountTypeRoots = FrmQaidMaly.SmartImportAccountTypeRoots(),
            .TreeNumberingMode = OBJ.ToDec(ProgDr("TreeType")),
            .SysCurrID = OBJ.ToDec(SysCurrID)}
        Dim profile = New VelratoReceiptsImportProfile(settings)
        ' The callback passes this form and the profile to ReceiptSmartCreateProductLookup.
        dialog.ConfigureDocumentImport(profile, hostContext,
                                       Sub() ReceiptSmartCreateProductLookup(Me, profile))
        Return True
    End Function

    ''' <summary>
    ''' Returns 0 when TreeDr is Nothing, when the column is absent, or when reading the value
    ''' throws.
    ''' </summary>
    Private Shared Function EsalSmartImportTreeSetting(columnName As String) As Long
        Try
            If Not TreeDr Is Nothing AndAlso TreeDr.Table.Columns.Contains(columnName) Then Return OBJ.ToDec(TreeDr(columnName))
        Catch
        End Try
        Return 0
    End Function

    Private Function ChooseSilaExportPath(ByVal defaultName As String, ByVal owner As IWin32Window) As String
        Using dlg As New SaveFileDialog()
            dlg.Filter = "Excel (*.xlsx)|*.xlsx"
            ' Every invalid file-name character is replaced by an underscore. For example, "إيصال
            ' 12/5" becomes "إيصال 12_5.xlsx".
            dlg.FileName = String.Join("_", defaultName.Split(IO.Path.GetInvalidFileNameChars())).Trim() & ".xlsx"
            dlg.Title = "تصدير إلى سيلا"
            ' Returns Nothing on cancel. The dialog is owned by the caller's window when one is
            ' given, and by this form otherwise.
            If dlg.ShowDialog(If(owner, Me)) <> System.Windows.Forms.DialogResult.OK Then Return Nothing
            Return dlg.FileName
        End Using
    End Function

    Private Sub ReportSilaExport(ByVal path As String, ByVal owner As IWin32Window)
        If XtraMessageBox.Show(If(owner, Me), "حُفظ الملف:" & vbCrLf & path & vbCrLf & vbCrLf &
            "انقله إلى منظومة سيلا الأخرى، ثم افتح المستند هناك واضغط «لصق من إكسل» واختر الملف." & vbCrLf &
            "هل تفتح مجلد الملف؟", "تصدير إلى سيلا",
            MessageBoxButtons.YesNo, MessageBoxIcon.Information) = System.Windows.Forms.DialogResult.Yes Then
            ' Opens Explorer with the exported file selected.
            Process.Start("explorer.exe", "/select,""" & path & """")
        End If
    End Sub

    Private Sub SilaExportVisibility(sender As Object, e As EventArgs) Handles EsalID.TextChanged
        ' BtnExportSila is hidden on every id change, so export is reached through the paste
        ' dialog's callback.
        BtnExportSila.Visible = False
        EsalSmartImportApplyVisibility()
    End Sub

    Private Sub BtnExportSila_Click(sender As Object, e As EventArgs) Handles BtnExportSila.Click
        ' Export needs a loaded receipt and Excel access. The file name uses DocumentNo when it is
        ' filled, and EsalID otherwise.
        If OBJ.ToDec(EsalID.Text) <= 0 OrElse Not GlobalVariables.FormAccess("ملفات الإكسيل", False) Then Exit Sub
        Dim path = ChooseSilaExportPath("إيصال " & If(DocumentNo.Text.Trim() <> "", DocumentNo.Text.Trim(), EsalID.Text.Trim()), TryCast(sender, IWin32Window))
        If path Is Nothing Then Exit Sub
        Try
            ' ExportReceipt returns the path that was written, and that returned path is the one
            ' logged and reported.
            path = VelratoDocumentExchange.ExportReceipt(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(EsalID.Text)), CLng(OBJ.ToDec(DocumentType_Sheet)), path)
            SetUserHistory(0, 0, "تصدير إلى سيلا", "تصدير [ إيصال " & If(DocumentNo.Text.Trim() <> "", DocumentNo.Text.Trim(), EsalID.Text.Trim()) & " ] إلى ملف إكسل عند الساعة: " & Now)
            ReportSilaExport(path, TryCast(sender, IWin32Window))
        Catch ex As InvalidOperationException
            XtraMessageBox.Show(ex.Message, "تصدير إلى سيلا", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تصدير المستند إلى إكسل.", ex, "FrmEsal.BtnExportSila_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' Holds a party's id and name together with the tree id and name of its controlling account.
    ''' </summary>
    Private NotInheritable Class PendingPartySide
        Public PartyID As Long
        Public ControlTreeID As Long
        Public Name As String = ""
        Public PartyName As String = ""
    End Class

End Class
