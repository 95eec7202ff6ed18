' Handles the smaller actions of a sheet settings form. It unlinks an item category from the
' current sheet, with confirmation, a history entry and a grid refresh. It appends dotted
' signature placeholders, and some switches turn on a preset group of options. It also stores each
' sheet's order workflow and billing policy. For the workflow settings,
' SheetOrderWorkflowColumnsReady caches whether TblSheet has both needed columns,
' SheetOrderWorkflowApplies adds the book type and global setting to that check, and the page,
' load and save routines act only when it passes. Billing policy is stored as 1 to 3 and shown as
' combo index 0 to 2.
Imports DevExpress.XtraEditors

Partial Public Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnRemoveItemGroup_Click(sender As Object, e As EventArgs) Handles BtnRemoveItemGroup.Click
        Try
            ' A SheetID of zero means no saved sheet is loaded, so there is no link to remove.
            If OBJ.ToDec(SheetID.Text, Nothing) = 0 Then
                XtraMessageBox.Show("يجب إختيار دفتر أولاً", "الإضافة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim ItemGroupText As String = GridView2.GetFocusedRowCellDisplayText(colItemGroup)
            Dim ItemGroupNo As Object = OBJ.ToDec(GridView2.GetFocusedRowCellValue("ItemCategoryID"), Nothing)
            ' An id of zero or less ends the handler without any message.
            If ItemGroupNo <= 0 Then Exit Sub
            ' The default button is No, so pressing Enter on the prompt does not delete.
            If (XtraMessageBox.Show(Text:="هل تريد تأكـيـد حذف الفئة [ " & ItemGroupText & " ] من الدفتر [ " & SheetName.Text & " ] ؟", Caption:="تأكيد الـحـذف", Buttons:=MessageBoxButtons.YesNo, Icon:=MessageBoxIcon.Warning, DefaultButton:=MessageBoxDefaultButton.Button2)) = System.Windows.Forms.DialogResult.No Then
                Exit Sub
            End If

            ' Only the link row between this sheet and the category is deleted. ERR holds error
            ' text, and an empty value means success.
            ERR = OBJ.SqlCommand("DELETE FROM TblItemCategoryAndSheet WHERE SheetID=" & OBJ.ToDec(SheetID.Text, Nothing) & " AND ItemCategoryID=" & ItemGroupNo, False)
            If ERR.Trim() <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل بشكل صحيح" & vbNewLine & ERR, "FrmSheet.BtnRemoveItemGroup_Click", Me, MessageBoxIcon.Error) : Exit Sub

            ' The history entry is written only after the delete succeeded, because the failure
            ' branch above exits first.
            SetUserHistory(0, 0, "حذف فئة أصناف من دفتر", "حذف الفئة [ " & ItemGroupText & " ] " & " من الدفتر [ " & SheetName.Text.Trim & " ] " & " عند الساعة: " & Now & " ")
            ' The grid is reloaded first so that RowCount below counts only the categories still
            ' linked.
            FillGridItemGroup()

            ' With the restriction switch still on and no categories left, the sheet would show no
            ' items, so the user is warned.
            If AllowFatoraItemGroupSheet.IsOn AndAlso GridView2.RowCount = 0 Then
                XtraMessageBox.Show("خيار تقييد أصناف الدفتر ما زال مفعلاً ولم تبق أي فئة مربوطة بهذا الدفتر." & vbNewLine &
                                    "لن تظهر أي أصناف في هذا الدفتر حتى تضيف فئات أصناف أو توقف خيار التقييد يدوياً.",
                                    "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSheet.BtnRemoveItemGroup_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub BtnSpace_Click(sender As Object, e As EventArgs) Handles BtnSpace.Click
        ' After appending the dotted placeholder, the caret moves to the end so typing continues
        ' after it.
        DocumentSing.Text &= " ...................          "
        DocumentSing.Select()
        DocumentSing.SelectionStart = DocumentSing.Text.Length
    End Sub

    Private Sub SheetName_DoubleClick(sender As Object, e As EventArgs) Handles SheetName.DoubleClick
        ' Only an empty name is prefilled, using the document type name and a trailing space, with
        ' the caret at the end.
        If SheetName.Text.Trim = "" Then
            SheetName.Select()
            SheetName.Text = DocumentTypeName.Text & " "
            SheetName.SelectionStart = SheetName.Text.Length
        End If
    End Sub

    Private Sub Fatora_Resturant_Toggled(sender As Object, e As EventArgs) Handles Fatora_Resturant.Toggled
        ' Focus moves to Fatora_POS before it is switched on, because Fatora_POS_Toggled applies
        ' its preset only while that switch contains focus.
        If Fatora_Resturant.IsOn Then
            Fatora_POS.Select()
            Fatora_POS.Focus()
            Fatora_POS.IsOn = True
        End If
    End Sub

    Private Sub Fatora_POS_Toggled(sender As Object, e As EventArgs) Handles Fatora_POS.Toggled
        ' A change made in code while focus is elsewhere leaves the related switches as they are.
        If Fatora_POS.ContainsFocus Then
            If Fatora_POS.IsOn Then
                SkipCheackItemMelsavel.IsOn = True
                Sheet_StopUserHistory.IsOn = True
                ChFatoraBarcode.IsOn = True
                ChFatoraLiveEnter.IsOn = True
                NewAfterSave.IsOn = True
                PrintFatoraDirect.IsOn = True
                ShowSadadForm.IsOn = True
                PrintAfterSave.IsOn = True
                PaperType.SelectedIndex = 2
            End If
        End If
    End Sub

    Private Sub Fatora_Masrof_Toggled(sender As Object, e As EventArgs) Handles Fatora_Masrof.Toggled
        ' The same focus guard as the POS switch, so only a focused change applies this preset.
        If Fatora_Masrof.ContainsFocus Then
            If Fatora_Masrof.IsOn Then
                StopFatoraCostSale.IsOn = True
                SkipCheackItemMelsavel.IsOn = True
            End If
        End If
    End Sub

    Private Sub BtnSpaceQaid_Click(sender As Object, e As EventArgs) Handles BtnSpaceQaid.Click
        QaidDocumentSing.Text &= " ...................          "
        QaidDocumentSing.Select()
        QaidDocumentSing.SelectionStart = QaidDocumentSing.Text.Length
    End Sub

    Private Function SheetOrderWorkflowColumnsReady() As Boolean
        ' Only a cached True is kept. A missing or False result is rechecked on each call, so
        ' columns added later are found.
        If Not _sheetOrderWorkflowColumns.HasValue OrElse _sheetOrderWorkflowColumns.Value = False Then
            ' COL_LENGTH gives NULL for a missing column, so a row comes back only when both
            ' columns exist.
            _sheetOrderWorkflowColumns = OBJ.CheckRecordExsist("SELECT 1 AS Ready WHERE COL_LENGTH(N'dbo.TblSheet',N'OrderWorkflow') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet',N'BillingPolicy') IS NOT NULL")
        End If
        Return _sheetOrderWorkflowColumns.Value
    End Function

    Private Function SheetOrderWorkflowApplies() As Boolean
        Dim BookType As Integer = CInt(OBJ.ToDec(DocumentType.Text, Nothing))
        ' AndAlso stops at the first failing test, so the column query runs only for listed book
        ' types with the setting enabled.
        Return Array.IndexOf(OrderWorkflowBookTypes, BookType) >= 0 AndAlso VelratoOrderWorkflowSettings.IsEnabled(Nothing) AndAlso SheetOrderWorkflowColumnsReady()
    End Function

    Private Sub ApplyOrderWorkflowSheetPage()
        Dim WorkflowCanApply As Boolean = SheetOrderWorkflowApplies()
        XtraTabPage_OrderWorkflow.PageVisible = WorkflowCanApply
        BtnOrderWorkflowSetup.Visible = VelratoOrderWorkflowSettings.IsEnabled(Nothing)
        ' Book types 17 and 18 are the only ones whose billing policy is shown, matching the save
        ' rule.
        Dim isSell As Boolean = CInt(OBJ.ToDec(DocumentType.Text, Nothing)) = 18 OrElse CInt(OBJ.ToDec(DocumentType.Text, Nothing)) = 17
        SheetBillingPolicyLabel.Visible = isSell
        SheetBillingPolicy.Visible = isSell

        ' A new sheet starts with the workflow off and the first policy selected.
        If CDec(OBJ.ToDec(SheetID.Text, Nothing)) = 0 Then
            SheetOrderWorkflow.IsOn = False
            SheetBillingPolicy.SelectedIndex = 0
        End If
    End Sub

    Private Sub BtnOrderWorkflowSetup_Click(sender As Object, e As EventArgs) Handles BtnOrderWorkflowSetup.Click
        Try
            Using SetupForm As New FrmOrderWorkflowSetupWizard
                SetupForm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر فتح تهيئة دورة الأوامر. أعد المحاولة.", ex, "FrmSheet.BtnOrderWorkflowSetup_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub LoadSheetOrderWorkflow()
        SheetOrderWorkflow.IsOn = False
        SheetBillingPolicy.SelectedIndex = 0
        ' The defaults are set before this check, so every early exit leaves the form in the off,
        ' first-policy state.
        If CDec(OBJ.ToDec(SheetID.Text, Nothing)) = 0 OrElse Not SheetOrderWorkflowApplies() Then Exit Sub

        Dim oDataTable As DataTable = OBJ.GetDataTable("SELECT CONVERT(int,ISNULL(OrderWorkflow,0)) AS OrderWorkflow," &
                                                       "CONVERT(int,ISNULL(BillingPolicy,1)) AS BillingPolicy FROM TblSheet WHERE SheetID=" & CLng(OBJ.ToDec(SheetID.Text, Nothing)).ToString(Globalization.CultureInfo.InvariantCulture))
        If oDataTable Is Nothing OrElse oDataTable.Rows.Count = 0 Then Exit Sub
        SheetOrderWorkflow.IsOn = CInt(oDataTable.Rows(0)("OrderWorkflow")) <> 0
        ' The stored 1 to 3 maps to index 0 to 2 and is clamped. For example, 5 gives Min(2,4)=2,
        ' 0 gives Max(0,-1)=0, and a NULL read as 1 gives 0.
        SheetBillingPolicy.SelectedIndex = Math.Max(0, Math.Min(2, CInt(oDataTable.Rows(0)("BillingPolicy")) - 1))
    End Sub

    Private Sub SaveSheetOrderWorkflow()
        If CDec(OBJ.ToDec(SheetID.Text, Nothing)) = 0 OrElse Not SheetOrderWorkflowApplies() Then Exit Sub
        Dim BookType As Integer = CInt(OBJ.ToDec(DocumentType.Text, Nothing))
        ' Index 1 saves 2, and no selection (-1) saves 1. All other book types always save 1.
        Dim BillingPolicyNo As Integer = If(BookType = 18 OrElse BookType = 17, Math.Max(0, SheetBillingPolicy.SelectedIndex) + 1, 1)
        ERR = OBJ.SqlCommand("UPDATE TblSheet SET OrderWorkflow=" & If(SheetOrderWorkflow.IsOn, 1, 0) & ", BillingPolicy=" & BillingPolicyNo.ToString(Globalization.CultureInfo.InvariantCulture) &
                             " WHERE SheetID=" & CLng(OBJ.ToDec(SheetID.Text, Nothing)).ToString(Globalization.CultureInfo.InvariantCulture), False)
        ' A failure is only reported here; nothing follows, so no exit is needed.
        If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر حفظ إعداد دورة الأوامر لهذا الدفتر. أعد قراءة الدفتر قبل إعادة المحاولة.", ERR, "FrmSheet.SaveSheetOrderWorkflow", Me, MessageBoxIcon.Warning)
    End Sub

End Class
