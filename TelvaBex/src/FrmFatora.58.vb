' Holds toolbar and editor event handlers for the invoice form. They open the account statement,
' adjustment-entry, archive and smart-import dialogs, print or preview the document's QR code, and
' switch controls when the invoice type changes. All handlers read the shared editors FatoraID,
' TreeID, CurrID, CurrName and StoreID, parsing their text through OBJ.ToDec. After a modal dialog
' closes, the loaded invoice is reloaded so the screen matches the database. Smart import splits
' its work: BtnExcel_Click builds the dialog, and PrepareDocumentExcelImport later decides whether
' the import may go ahead.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Partial Public Class FrmFatora

    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Packs the given account editors with the form's currency and work-order fields into one
    ''' context. Only the text before the first "-" in CurrName is kept, so "USD - Dollar" becomes
    ''' "USD". Numeric editors go through OBJ.ToDec and then CLng. The document type is fixed at
    ''' 7777.
    ''' </summary>
    Private Function FatoraQuickActionContext(idEditor As TextEdit, nameEditor As ComboBoxEdit) As SilaAccountQuickActionContext
        Return New SilaAccountQuickActionContext() With {
            .TreeID = CLng(OBJ.ToDec(idEditor.Text)),
            .TreeName = nameEditor.Text.Trim(),
            .CurrID = CLng(OBJ.ToDec(CurrID.Text)),
            .CurrName = CurrName.Text.Split("-")(0).Trim(),
            .WorkOrderID = CLng(OBJ.ToDec(GarmetraAmalID.Text)),
            .WorkOrderDocumentType = 7777,
            .Owner = Me
        }
    End Function

    ''' <summary>
    ''' When a user row is loaded, the user must have the BarTreeHaraka permission; with UserDr as
    ''' Nothing the check is skipped. The account movement dialog opens for the current TreeID and
    ''' currency.
    ''' </summary>
    Private Sub BtnKashfHesab_Click(sender As Object, e As EventArgs) Handles BtnKashfHesab.Click

        If Not IsNothing(UserDr) Then
            If UserDr("BarTreeHaraka") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        Dim frm As New FrmTreeHaraka
        frm.SelectedTreeID = CLng(OBJ.ToDec(TreeID.Text))
        frm.SelectedCurrID = CLng(OBJ.ToDec(CurrID.Text))
        frm.SelectedCurrName = CurrName.Text.Split("-")(0).Trim()
        frm.MinimizeBox = False
        frm.ShowDialog(Me)
        frm.Dispose()

        ' Reloads the invoice only when one is loaded, because the dialog may have changed data
        ' the invoice shows.
        If OBJ.ToDec(FatoraID.Text) <> 0 Then
            ' FatoraID_KeyDown may change DonDocumentLable, so its visibility is saved first and
            ' restored afterwards.
            Dim Flg As Boolean = DonDocumentLable.Visible
            FatoraID_KeyDown(Nothing, Nothing)
            DonDocumentLable.Visible = Flg
            ' For an invoice that is not finalised, reopens it for editing and clears its busy
            ' flag through SetFatoraBusy.
            If Flg = False Then
                BtnFatoraDon.Enabled = True
                BtnDocumentWait.Enabled = True
                BtnDelete.Enabled = True
                DonDocumentLable.Visible = False
                Dim FatID = OBJ.ToDec(FatoraID.Text)
                SetFatoraBusy(FatID, 0, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' A left click, or a call with e as Nothing, prints straight to the configured code printer; a
    ''' right click shows a preview instead. Any failure is reported through ShowFailure rather than
    ''' raised.
    ''' </summary>
    Private Sub BtnPrintQRCode_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrintQRCode.MouseDown
        Try
            Dim CodePrinter As String = ProgDr("CodePrinter")
            Dim rpt As New RptQRCode
            If OBJ.ToDec(FatoraID.Text) = 0 Then Exit Sub
            ' The parameter joins document type and invoice number, e.g. type 3 and invoice 125
            ' give "3-125".
            rpt.Parameters("FatoraID").Value = OBJ.ToDec(DocumentType_Sheet) & "-" & OBJ.ToDec(FatoraID.Text)

            If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                ' A missing, "0" or empty CodePrinter setting ends the click quietly with nothing
                ' printed.
                If IsNothing(CodePrinter) OrElse CodePrinter = "0" OrElse CodePrinter = "" Then Exit Sub
                rpt.PrinterName = CodePrinter
                Dim Tool As New ReportPrintTool(rpt, False)
                Tool.Print(CodePrinter)
            ElseIf e.Button = MouseButtons.Right Then
                rpt.CreateDocument()
                FrmReport.docViewer.DocumentSource = rpt
                FrmReport.docViewer.Refresh()
                FrmReport.ShowDialog()
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر تجهيز الطباعة. راجع المستند وإعدادات الطابعة ثم أعد المحاولة.", ex, "FrmFatora.BtnPrintQRCode_MouseDown", Me, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Needs the BarQaidTaswya permission when a user row is loaded, then opens the entry dialog in
    ''' adjustment mode.
    ''' </summary>
    Private Sub BtnBarQaidTaswya_DoubleClick(sender As Object, e As EventArgs) Handles BtnBarQaidTaswya.DoubleClick

        If Not IsNothing(UserDr) Then
            If UserDr("BarQaidTaswya") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        Dim frm As New FrmQaidMaly With {.BarQaidTaswya = True, .BarQaidTaswya_Type = "QaidTaswyaKhazena", .FormType_Number = WM_SETREDRAW}

        frm.ShowDialog(Me)
        frm.Dispose()

        ' In restaurant mode, refreshes the balance label from TblTree for the account whose
        ' TreeID is the user's KhazenaID. The value is shown with three decimals ("n3") and the
        ' system currency name.
        If Sheet_Fatora_Resturant = 1 AndAlso Not IsNothing(UserDr) Then
            Dim dataTable = OBJ.GetDataTable("SELECT TreeName, TreeMelsavel FROM TblTree WHERE TreeID=" & CLng(OBJ.ToDec(UserDr("KhazenaID"))))
            If Not IsNothing(dataTable) AndAlso dataTable.Rows.Count > 0 Then
                Dim TreeName = dataTable.Rows(0).Item("TreeName")
                Dim TreeMelsavel = OBJ.ToDec(dataTable.Rows(0).Item("TreeMelsavel"), "n3")
                TxtUserKhazenaQema.Text = "قيـمة " & TreeName & " : " & TreeMelsavel & " " & SysCurrName & "."
            End If
        End If

    End Sub
    ''' <summary>
    ''' True means a pending item entry exists and WaitFatoraTimer has been re-enabled so the wait
    ''' work can try again on a later tick; False means nothing is pending and the timer is left
    ''' alone.
    ''' </summary>
    Private Function DeferWaitTimerForPendingItemEntry() As Boolean
        If Not HasPendingItemEntry() Then
            Return False
        End If
        WaitFatoraTimer.Enabled = True
        Return True
    End Function

    ''' <summary>
    ''' Compares values captured earlier with the form's current state. It returns True only when
    ''' all six match: connection string (ordinal comparison), document type, invoice number, form
    ''' type, user and restaurant mode. A disposed or disposing form, or any exception while reading
    ''' state, returns False.
    ''' </summary>
    Private Function IsCurrentWaitTimerContext(connectionString As String, documentType As Integer, currentFatoraID As Decimal, formType As Integer, currentUser As Integer, restaurantMode As Decimal) As Boolean
        If IsDisposed OrElse Disposing Then
            Return False
        End If

        Try
            Return String.Equals(OBJ.SQLconn.ConnectionString, connectionString, StringComparison.Ordinal) AndAlso
                   DocumentType_Sheet = documentType AndAlso
                   OBJ.ToDec(FatoraID.Text) = currentFatoraID AndAlso
                   FormType_Number = formType AndAlso
                   User = currentUser AndAlso
                   OBJ.ToDec(Sheet_Fatora_Resturant) = restaurantMode
        Catch
            Return False
        End Try
    End Function

    Private Sub BtnInfo_Click(sender As Object, e As EventArgs) Handles BtnInfo.Click

        XtraMessageBox.Show(" (F1) إعتماد الفاتورة " & vbNewLine & " (F2) تعليق الفاتورة " & vbNewLine & " (F3) الإختصارات " & vbNewLine & " (F4) الفاتورة التالية " & vbNewLine & " (F5) الفاتورة السابقة " & vbNewLine & " (F6) الخصـم " & vbNewLine & " (F7) تعديل اسم الصنف " & vbNewLine & " (F8) تعديل كمية الصنف " & vbNewLine & " (F9) تعديل سعر الصنف " & vbNewLine & " (F10) البحث عن فاتورة " & vbNewLine & " (F11) حذف الفاتورة " & vbNewLine & " (F12) طباعة الفاتورة " & vbNewLine & " (ESC) الخـروج ", "الإختصارات", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    Private Sub BtnArsheef_Click(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        Dim FatID = OBJ.ToDec(FatoraID.Text)
        ' Opens the archive for this document type and number. The done-label visibility is passed
        ' along, and the caption ends with the invoice number.
        SilaArchiveLauncher.Open(
            Me,
            CLng(OBJ.ToDec(DocumentType.Text)),
            CLng(FatID),
            LblTitel.Text,
            "",
            DonDocumentLable.Visible,
            "إضـافـة مـسـتند | " & LblTitel.Text & " رقم : " & FatID)
    End Sub

    ''' <summary>
    ''' In restaurant mode, BtnEsal is enabled only when an index other than 0 is selected.
    ''' </summary>
    Private Sub FatoraType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FatoraType.SelectedIndexChanged
        If Sheet_Fatora_Resturant = 1 Then
            If FatoraType.SelectedIndex = 0 Then
                BtnEsal.Enabled = False
            Else
                BtnEsal.Enabled = True
            End If
        End If

        ' Only for a loaded invoice: index 0 stamps the payment date with Now, and any later index
        ' clears it.
        If OBJ.ToDec(FatoraID.Text) <> 0 Then
            If FatoraType.SelectedIndex = 0 Then
                DocumentDateSadad.EditValue = Now
            ElseIf FatoraType.SelectedIndex > 0 Then
                DocumentDateSadad.EditValue = Nothing
            End If
        End If

        ' Index 2 is allowed only for form type 1; other form types fall back to index 1. Changing
        ' SelectedIndex here can raise this handler again with index 1.
        If FatoraType.SelectedIndex = 2 And FormType_Number <> 1 Then
            FatoraType.SelectedIndex = 1
        End If

        ' The final-save button shows for index 2 or for form types 5, 17, 13 and 18; otherwise it
        ' is hidden.
        If FatoraType.SelectedIndex = 2 Then
            BtnSaveAsFinalFatora.Visible = True
        ElseIf FormType_Number = 5 Or
               FormType_Number = 17 Or
               FormType_Number = 13 Or
               FormType_Number = 18 Then
            BtnSaveAsFinalFatora.Visible = True
        Else
            BtnSaveAsFinalFatora.Visible = False
        End If

        ' Index 2 gets a light blue background; Nothing is passed for the other indexes.
        VelratoWorkspaceThemeHelper.ApplySemanticBackground(
            FatoraType,
            If(FatoraType.SelectedIndex = 2, Color.LightBlue, Nothing))
    End Sub

    ''' <summary>
    ''' When an invoice exists, the post-import action exports it through BtnExportSila_Click. The
    ''' prepare callback is wired only outside POS mode, for an invoice that is not done and is
    ''' either new or waiting (DocumentWait = 1). The Using block disposes the dialog when it
    ''' closes.
    ''' </summary>
    Private Sub BtnExcel_Click(sender As Object, e As EventArgs) Handles BtnExcel.Click
        If Not GlobalVariables.FormAccess("ملفات الإكسيل", False) Then Exit Sub
        Dim postImportAction As Action(Of Form) = Nothing
        If OBJ.ToDec(FatoraID.Text) > 0 Then
            postImportAction = Sub(owner As Form) BtnExportSila_Click(owner, EventArgs.Empty)
        End If

        Dim prepareImportContext As Func(Of FrmSmartImport, Boolean) = Nothing
        If Sheet_Fatora_POS <> 1 AndAlso DonDocumentLable.Visible = False Then
            If OBJ.ToDec(FatoraID.Text) = 0 OrElse OBJ.ToDec(DocumentWait.Text) = 1 Then
                prepareImportContext = AddressOf PrepareDocumentExcelImport
            End If
        End If

        Using dialog As New FrmSmartImport(prepareImportContext, postImportAction)
            dialog.Text = "الاستيراد الذكي | " & LblTitel.Text
            dialog.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Called by FrmSmartImport before an import. Returning False stops the import; some failures
    ''' also open a picker so the user can fill in the missing value. Access and editability are
    ''' checked again here because the form may have changed after the dialog opened.
    ''' </summary>
    Private Function PrepareDocumentExcelImport(dialog As FrmSmartImport) As Boolean
        If Not GlobalVariables.FormAccess("ملفات الإكسيل", False) Then Return False
        If DonDocumentLable.Visible = True Then Return False
        If OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1 Then Return False

        ' A cost centre is required when EnterTreeCost is 1 and none is chosen. Users who may not
        ' change it are sent to the picker. Otherwise, if the editor is writable and the grid is
        ' empty, they are only asked whether to pick one.
        If ProgDr("EnterTreeCost") = 1 And OBJ.ToDec(OBJ.ToDec(TreeCostID.Text)) = 0 Then
            If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
                XtraMessageBox.Show("الرجـاء إختـيار مركز التكلفة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ClearItemDetails(False)
                TreeCostName_ButtonClick(Nothing, Nothing)
                Return False
            End If

            If FromTreeCostName.ReadOnly = False And GridView1.RowCount = 0 Then
                If XtraMessageBox.Show("هل تريد إدخال مركز التكلفة أولا ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    TreeCostName_ButtonClick(Nothing, Nothing)
                    Return False
                End If
            End If
        End If

        ' Form type 10 needs both source and target stores. Form type 14 needs a product, checked
        ' as batch products when the batch UI is active and as EntajItemID otherwise. Every other
        ' type needs StoreID; the store picker opens, and the import continues only if a store was
        ' picked.
        If FormType_Number = 10 Then
            If OBJ.ToDec(FromStoreID.Text) = 0 Or OBJ.ToDec(ToStoreID.Text) = 0 Then
                XtraMessageBox.Show("الرجـاء إختـيار المخـازن أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ClearItemDetails(False)
                Return False
            End If
        ElseIf FormType_Number = 14 AndAlso If(IsManufacturingBatchUiActive, Not HasManufacturingBatchProducts, OBJ.ToDec(EntajItemID.Text) = 0) Then
            XtraMessageBox.Show("الرجـاء إختـيار اسم المنتج أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ClearItemDetails(False)
            BtnEntajSearchItem_Click(Nothing, Nothing)
            Return False
        ElseIf OBJ.ToDec(StoreID.Text) = 0 Then
            XtraMessageBox.Show("الرجـاء إختـيار المخـزن أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            StoreName_ButtonClick(Nothing, Nothing)
            If OBJ.ToDec(StoreID.Text) = 0 Then Return False
        End If

        ' These form types never require a customer or supplier account. SystemType 5 also skips
        ' the requirement.
        Dim requiresAccount = Not (FormType_Number = 5 OrElse FormType_Number = 17 OrElse FormType_Number = 6 OrElse FormType_Number = 10 OrElse FormType_Number = 13 OrElse FormType_Number = 18 OrElse FormType_Number = 14)
        Dim systemTypeAllows As Boolean = OBJ.ToDec(ProgDr("SystemType")) <> 5
        Dim currentTreeIsEmpty As Boolean = OBJ.ToDec(TreeID.Text) = 0

        ' The account picker opens when TreeID is empty and the invoice cannot fall back to cash.
        ' That is the case when Sheet_FatoraNaqdyAjel is 2, no user row is loaded,
        ' AllowFatoraNaqdy is 0, or KhazenaID is 0.
        If requiresAccount AndAlso systemTypeAllows AndAlso currentTreeIsEmpty AndAlso (Sheet_FatoraNaqdyAjel = 2 OrElse IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("AllowFatoraNaqdy")) = 0 OrElse UserDr("KhazenaID") = 0) Then
            TreeName_ButtonClick(Nothing, Nothing)

            ' If TreeID is still empty after the picker, the reason is shown and the import stops.
            If InvoiceApproveAllowed() AndAlso Not IsNothing(UserDr) AndAlso OBJ.ToDec(TreeID.Text) = 0 Then
                ShowAccountRequiredReason()
                Return False
            End If
        End If

        ' An empty string means the current document supports smart import.
        Dim unsupportedReason As String = SmartImportUnsupportedReason()
        If unsupportedReason <> "" Then
            XtraMessageBox.Show(unsupportedReason, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Dim importSettings As SilaInvoiceImportSettings = BuildSmartImportSettings()
        ' Transfers (form type 10) import against the source store rather than StoreID.
        If FormType_Number = 10 Then
            importSettings.StoreID = OBJ.ToDec(FromStoreID.Text)
        End If
        ' Passes the form's current ids, currency rate and title to the import so the imported
        ' lines match this document.
        Dim importContext As New VelratoImportHostContext() With {
            .FormType_Number = FormType_Number,
            .DocumentType_Sheet = DocumentType_Sheet,
            .LblFatoraTitel = LblTitel.Text,
            .TreeID = OBJ.ToDec(TreeID.Text),
            .TreeCostID = OBJ.ToDec(TreeCostID.Text),
            .StoreID = importSettings.StoreID,
            .FromStoreID = OBJ.ToDec(FromStoreID.Text),
            .ToStoreID = OBJ.ToDec(ToStoreID.Text),
            .CurrID = OBJ.ToDec(CurrID.Text),
            .CurrSarf = OBJ.ToDec(CurrSarf.Text),
            .HostForm = Me
        }

        dialog.ConfigureDocumentImport(New SilaInvoiceLinesImportProfile(importSettings), importContext, Nothing)
        dialog.Text = "الاستيراد الذكي | " & LblTitel.Text
        Return True
    End Function

    Private Sub FatoraTotal_DoubleClick(sender As Object, e As EventArgs) Handles FatoraTotal.DoubleClick

    End Sub

End Class
