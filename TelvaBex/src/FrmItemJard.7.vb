' Runs the inventory-adjustment form's lookups for store, expiry date, work order and journal
' entry, plus the grid's delete, wheel-navigation and custom summary handlers. Store and expiry
' lookups fill hidden ID fields and the store balance, then move focus to the quantity box,
' FatoraKmia. A change to the store balance reruns FatoraKmia_Leave, so quantity-dependent values
' are refreshed. Combo-style fields share one pattern: ButtonClick opens a search form, KeyDown
' clears the field on Back or Delete, and Click opens the search only when the editor is not in
' Standard text style. A delete-button press is marked in ButtonClick and consumed in Click, so
' clearing a field does not also open its search.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Partial Public Class FrmItemJard
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub SlahiaDate_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SlahiaDate.ButtonClick

        ' The delete button is routed through KeyDown with a synthetic Delete key, so clearing
        ' follows the same rules as pressing Delete.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SlahiaDate_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        ' The store is checked first because both queries below filter by StoreID; without a
        ' store, the store search opens instead.
        If OBJ.ToDec(StoreID.Text) = 0 Then
            XtraMessageBox.Show("الرجـاء إختـيار المخـزن أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Call StoreName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        If OBJ.ToDec(ItemID.Text) = 0 Then Exit Sub

        If CurrentItemHasSlahia = False Then Exit Sub

        Dim FrmSearchObj As FrmSearch = New FrmSearch()
        ' Lists each expiry date of the item in the chosen store with its summed balance, highest
        ' balance first. The i and no columns are fixed at 0, and the name and Col5 aliases feed
        ' the colName and colCol5 grid columns set up below.
        Dim tQuery As String = "SELECT i=0, no=0, SlahiaDate AS name, SUM(SlahiaMelsavel) AS Col5 FROM TblSlahiaDate WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND StoreID=" & OBJ.ToDec(StoreID.Text) & " GROUP BY SlahiaDate ORDER BY Col5 DESC"
        FrmSearchObj.Query = tQuery
        FrmSearchObj.GridView1.Columns.ColumnByName("colName").Caption = "تاريخ الصلاحيـة"
        FrmSearchObj.GridView1.Columns.ColumnByName("colCol5").Visible = True
        FrmSearchObj.GridView1.Columns.ColumnByName("colCol5").Caption = "الـرصيـد"
        FrmSearchObj.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        FrmSearchObj.ShowDialog()

        ' An empty ReturnedName means the search closed without a choice, so the current expiry
        ' date and balance stay as they are.
        If FrmSearchObj.ReturnedName = "" Then Exit Sub

        SlahiaDate.Text = CDate(FrmSearchObj.ReturnedName)

        ' Reads the balance for this exact item, date and store. The date is formatted as
        ' yyyy-MM-dd so the text comparison does not depend on the local date format.
        Dim tQuery2 As String = "SELECT SlahiaMelsavel FROM TblSlahiaDate WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND SlahiaDate='" & Format(CDate(FrmSearchObj.ReturnedName), "yyyy-MM-dd") & "'" & " AND StoreID=" & OBJ.ToDec(StoreID.Text)
        StoreMelsavel.Text = OBJ.GetValue(tQuery2, "SlahiaMelsavel")

        FatoraKmia.Select()
        FatoraKmia.SelectAll()

    End Sub

    Private Sub BtnSearchSlahiaDate_Click(sender As Object, e As EventArgs) Handles BtnSearchSlahiaDate.Click

        ' Guards run in this order: the item tracks expiry, an item is chosen, the user may create
        ' expiry dates, and a store is chosen. Only the missing store opens a lookup; the other
        ' guards just stop or warn.
        If CurrentItemHasSlahia = False Then Exit Sub
        If OBJ.ToDec(ItemID.Text) = 0 Then Exit Sub

        If IsSlahiaForm = False Then
            XtraMessageBox.Show("ليست لديك صلاحية إنشاء تاريخ صلاحية جديد. يمكنك اختيار تاريخ موجود من حقل الصلاحية.", "تسويات جردية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If OBJ.ToDec(StoreID.Text) = 0 Then
            XtraMessageBox.Show("الرجـاء إختـيار المخـزن أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Call StoreName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        Dim InputBoxArgs As XtraInputBoxArgs = New XtraInputBoxArgs()
        InputBoxArgs.Caption = "الرجاء إدخال تاريخ الصلاحية"
        InputBoxArgs.Prompt = "تاريخ الصلاحية"
        InputBoxArgs.DefaultButtonIndex = 0
        Dim dateEdit As DateEdit = New DateEdit()
        dateEdit.Properties.CalendarView = CalendarView.TouchUI
        dateEdit.Properties.Mask.EditMask = SysDateFormat
        InputBoxArgs.Editor = dateEdit
        ' The suggested date is three days after today; a time part is not added because Date is
        ' used.
        InputBoxArgs.DefaultResponse = Date.Now.Date.AddDays(3)
        Dim result = XtraInputBox.Show(InputBoxArgs)
        ' A cancelled or non-date answer leaves the expiry field and balance untouched.
        If Not IsNothing(result) AndAlso IsDate(result) Then
            SlahiaDate.Text = result
            Dim tQuery As String = "SELECT SlahiaMelsavel FROM TblSlahiaDate WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND SlahiaDate='" & Format(CDate(result), "yyyy-MM-dd") & "'" & " AND StoreID=" & OBJ.ToDec(StoreID.Text)
            ' Unlike the search path, the balance is passed through ToDec with three decimals, so
            ' a date with no stored balance is formatted the same way as one that has a balance.
            StoreMelsavel.Text = OBJ.ToDec(OBJ.GetValue(tQuery, "SlahiaMelsavel"), "0.000")
            FatoraKmia.Select()
            FatoraKmia.SelectAll()
        End If

    End Sub

    Private Sub SlahiaDate_KeyDown(sender As Object, e As KeyEventArgs) Handles SlahiaDate.KeyDown

        ' VB evaluates And before Or, so this reads as (Enter with an empty field) or Up or Down.
        ' Enter on a filled field falls to the Else branch and moves on to the quantity.
        If e.KeyCode = Keys.Enter And SlahiaDate.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            If CBool(CurrentItemHasSlahia) Then
                SlahiaDate_ButtonClick(Nothing, Nothing)
                Exit Sub
            End If
        Else

            If e.KeyCode = Keys.Enter Then
                ' Suppressing the key press stops Enter from reaching the editor after focus moves
                ' to FatoraKmia.
                e.SuppressKeyPress = True
                FatoraKmia.Select()
                FatoraKmia.SelectAll()
                Exit Sub
            End If

            If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
                ' In Standard style the user types the date, so Back and Delete edit text
                ' normally. Otherwise a single press clears the whole value.
                If SlahiaDate.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    SlahiaDate.Text = ""
                End If
            End If

        End If

    End Sub

    Private Sub SlahiaDate_Click(sender As Object, e As EventArgs) Handles SlahiaDate.Click
        ' True when the preceding ButtonClick was a delete-button press. Stopping here keeps a
        ' clear from reopening the expiry search.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If SlahiaDate.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        Call SlahiaDate_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub StoreMelsavel_TextChanged(sender As Object, e As EventArgs) Handles StoreMelsavel.TextChanged
        ' Any new store balance, typed or looked up, reruns the quantity leave logic with null
        ' arguments.
        Call FatoraKmia_Leave(Nothing, Nothing)
    End Sub

    Private Sub StoreName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles StoreName.ButtonClick

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            StoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        ' A read-only store field refuses the search but, as the delete path above runs first,
        ' still passes through KeyDown, where the ReadOnly check blocks clearing.
        If StoreName.ReadOnly = True Then Exit Sub

        Dim FrmSearchObj As FrmSearch = New FrmSearch()
        ' WHERE 1=1 lets SheetCondition append its branch filter as an extra AND clause, or
        ' nothing, without breaking the SQL.
        Dim tQuery As String = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore" & " WHERE 1=1" & VelratoBranchScope.SheetCondition("BranchID") & " "
        FrmSearchObj.Query = tQuery
        FrmSearchObj.GridView1.Columns.ColumnByName("colName").Caption = "اسم المخـزن"
        FrmSearchObj.ShowDialog()

        ' ReturnedNo of 0 is the search form's "nothing chosen" result.
        If FrmSearchObj.ReturnedNo = 0 Then Exit Sub

        StoreID.Text = FrmSearchObj.ReturnedNo
        StoreName.Text = FrmSearchObj.ReturnedName

        ' With the barcode option set to 1, focus goes to the barcode box; otherwise it goes to
        ' the item search field.
        If ProgDr("ChFatoraBarcode") = 1 Then
            TxtItemBarcode.Select()
        Else
            SearchedItemID.Select()
        End If
        ' The item handler is rerun after the store changes, before the quantity logic
        ' recalculates with the new store.
        Call ItemID_KeyDown(Nothing, Nothing)

        Call FatoraKmia_Leave(Nothing, Nothing)

    End Sub

    Private Sub StoreName_KeyDown(sender As Object, e As KeyEventArgs) Handles StoreName.KeyDown

        ' Same precedence as the expiry field: Enter opens the search only when the store name is
        ' empty, while Up and Down always open it.
        If e.KeyCode = Keys.Enter And StoreName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            StoreName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Both ID and name are cleared together so StoreID never keeps a store whose name was
            ' removed.
            If StoreName.ReadOnly = False AndAlso StoreName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                StoreID.Text = ""
                StoreName.Text = ""
            End If
        End If

    End Sub

    Private Sub StoreName_Click(sender As Object, e As EventArgs) Handles StoreName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        Call StoreName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub BtnArsheef_Click(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        ' Opens the archive for this document type with a fixed id of 0 and the
        ' inventory-adjustment titles.
        SilaArchiveLauncher.Open(Me, OBJ.ToDec(DocumentType.Text), 0, "تسوية جردية", "", False, "إضـافـة مـسـتند | تسوية جردية")
    End Sub

    Private Sub StoreMelsavelHajez_EditValueChanged(sender As Object, e As EventArgs) Handles StoreMelsavelHajez.EditValueChanged

        ' A positive reserved quantity is highlighted light blue. Zero or negative passes Nothing,
        ' which removes the highlight.
        If OBJ.ToDec(StoreMelsavelHajez.Text) > 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(StoreMelsavelHajez, Color.LightBlue)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(StoreMelsavelHajez, Nothing)
        End If

    End Sub

    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel

        ' An empty grid keeps its default wheel behaviour, since no row can take focus.
        If GridView1.RowCount <= 0 Then Exit Sub

        GridView1.Focus()

        Dim currentRow As Integer = GridView1.FocusedRowHandle

        ' Each wheel event moves the focus one row, whatever the size of Delta. On the first row,
        ' scrolling up stays at row 0; on the last row, scrolling down stays put.
        If e.Delta > 0 Then
            If currentRow > 0 Then
                GridView1.FocusedRowHandle = currentRow - 1
            End If
        Else
            If currentRow < GridView1.RowCount - 1 Then
                GridView1.FocusedRowHandle = currentRow + 1
            End If
        End If

        ' Marking the event handled stops the grid from also scrolling its own way after the focus
        ' moves.
        DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True

    End Sub

    Private Sub QaidID_DoubleClick(sender As Object, e As EventArgs) Handles QaidID.DoubleClick
        ' When UserDr is Nothing the permission check is skipped and the entry opens as long as
        ' QaidID is non-zero.
        If Not IsNothing(UserDr) Then
            If UserDr("BarQaidMaly") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If
        If OBJ.ToDec(QaidID.Text) <> 0 Then
            ' The journal entry opens modally with document and form type 11 and no minimize
            ' button.
            Dim QaidForm = New FrmQaidMaly With {.SelectedQaidID = OBJ.ToDec(QaidID.Text), .MinimizeBox = False, .DocumentType_Sheet = 11, .FormType_Number = 11}
            QaidForm.ShowDialog()
        End If
    End Sub

    Private Sub GarmetraAmalName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles GarmetraAmalName.ButtonClick

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            GarmetraAmalName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        ' The delete-button path runs before this check. The ReadOnly guard in GarmetraAmalName_KeyDown
        ' is what keeps a read-only work order from being cleared.
        If GarmetraAmalName.ReadOnly = True Then Exit Sub

        Dim FrmSearchObj As FrmSearchGarmetraAmal = New FrmSearchGarmetraAmal
        ' The search form is given document type number 7777.
        FrmSearchObj.DocumentTypeNumber = 7777
        FrmSearchObj.ShowDialog()

        ' TempGarmetraAmalID of 0 means no work order was chosen.
        If FrmSearchObj.TempGarmetraAmalID = 0 Then Exit Sub

        ' A stopped work order (state 3) is refused here, so it never reaches GarmetraAmalState.
        If OBJ.ToDec(FrmSearchObj.TempGarmetraAmalState) = 3 Then
            XtraMessageBox.Show("أمر العمل هذا موقوف, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        GarmetraAmalID.Text = FrmSearchObj.TempGarmetraAmalID
        GarmetraAmalState.Text = FrmSearchObj.TempGarmetraAmalState
        ' The field shows "ID - name", so a work order 15 appears as "15 - " followed by its name.
        GarmetraAmalName.Text = FrmSearchObj.TempGarmetraAmalID & " - " & FrmSearchObj.TempGarmetraAmalName
        ' A chosen work order sets the movement type to index 1. Clearing it in
        ' GarmetraAmalName_KeyDown resets the index to -1.
        GarmetraAmalHarakaType.SelectedIndex = 1

    End Sub

    Private Sub GarmetraAmalName_KeyDown(sender As Object, e As KeyEventArgs) Handles GarmetraAmalName.KeyDown

        ' Unlike the store and expiry fields, Enter does not open this search; only Up and Down
        ' do.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If GarmetraAmalName.ReadOnly = False Then
                ' ID, state, name and movement type are cleared together, and clearing the state
                ' also resets the field colour through GarmetraAmalState_TextChanged.
                If GarmetraAmalName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    GarmetraAmalID.Text = ""
                    GarmetraAmalState.Text = ""
                    GarmetraAmalName.Text = ""
                    GarmetraAmalHarakaType.SelectedIndex = -1
                End If
            End If
        End If

    End Sub

    Private Sub GarmetraAmalName_Click(sender As Object, e As EventArgs) Handles GarmetraAmalName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If GarmetraAmalName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        Call GarmetraAmalName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub GarmetraAmalState_TextChanged(sender As Object, e As EventArgs) Handles GarmetraAmalState.TextChanged

        ' Colours the work-order name by state: 0 none, 1 orange, 2 green, 3 light coral. Any
        ' other value leaves the current colour as it is.
        If OBJ.ToDec(GarmetraAmalState.Text) = 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Nothing)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 1 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.Orange)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 2 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.MediumSeaGreen)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 3 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.LightCoral)
        End If

    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick

        Dim args As DevExpress.Utils.DXMouseEventArgs = TryCast(e, DevExpress.Utils.DXMouseEventArgs)

        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)

        ' The hit test on the click point limits deletion to double-clicks on a row or cell;
        ' headers and empty space do nothing.
        Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = view.CalcHitInfo(args.Location)

        If info.InRow OrElse info.InRowCell Then

            ' Only rows with a non-zero FatoraID are deletable. That id is the posting number
            ' passed to the service below.
            If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colFatoraID)) <> 0 Then

                Dim tMaxNo = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colFatoraID))
                Dim tItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
                Dim tItemName = GridView1.GetFocusedRowCellDisplayText(colItemName)

                ' The delete permission on inventory.count is checked only when a user record is
                ' loaded.
                If Not IsNothing(UserDr) Then
                    If Not SilaPermissionEvaluator.CanExecuteResource("inventory.count", "Delete", True) Then
                        XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If

                If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then Exit Sub

                Dim affectedDelta = 0D
                ' Fills affectedDelta by reference. A True result means later movements exist, so
                ' the user gets a second warning showing the balance change to three decimals.
                Dim hasLaterMovement = SilaItemJardPostingService.TryReadLaterMovementImpact(OBJ.ToDec(tMaxNo), DocumentType_Sheet, affectedDelta)
                If hasLaterMovement Then
                    Dim impactAnswer = XtraMessageBox.Show("بعد هذا الجرد حركات على الصنف؛ حذفه يغيّر الرصيد الحالي بمقدار فرق الجرد (" & affectedDelta.ToString("n3") & "). متابعة؟", "حذف جرد", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                    If impactAnswer <> Windows.Forms.DialogResult.Yes Then Exit Sub
                End If

                Try
                    ' The later-movement flag is passed on, so deletion is told whether later
                    ' movements exist.
                    SilaItemJardPostingService.DeletePosting(OBJ.ToDec(tMaxNo), DocumentType_Sheet, hasLaterMovement)

                    ' The history entry is written only after DeletePosting returns without error.
                    ' Any failure jumps to the catch, so no history is written and the form is not
                    ' reset.
                    SetUserHistory(OBJ.ToDec(tMaxNo), 0, "حذف جرد صنف", "حذف جرد الصنف [ " & OBJ.ToDec(tItemID) & " - " & tItemName & " ] والحركة [ " & OBJ.ToDec(tMaxNo) & " ] عند الساعة: " & Now)

                    ' Resets the form to a new document once the deletion and history entry are
                    ' done.
                    Call BtnNew_Click(Nothing, Nothing)

                Catch ex As Exception
                    FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJard.GridView1_DoubleClick", Me, ex.Message, System.Windows.Forms.MessageBoxIcon.[Error], "")
                End Try

            End If
        End If

    End Sub

    Private Sub GridView1_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        ' The grid note is recomputed after every cell edit, filter change and row-count change so
        ' it matches the rows now shown.
        UpdateFatoraGridNote()
    End Sub

    Private Sub GridView1_ColumnFilterChanged(sender As Object, e As EventArgs) Handles GridView1.ColumnFilterChanged
        UpdateFatoraGridNote()
    End Sub

    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        UpdateFatoraGridNote()
    End Sub

    Private Sub GridControl1_DataSourceChanged(sender As Object, e As EventArgs) Handles GridControl1.DataSourceChanged
        ' Summaries are rebuilt before the note refresh, because a new data source needs its
        ' summary items set up again.
        SetupGridSummaries()
        UpdateFatoraGridNote()
    End Sub

    Private Sub GridView1_CustomSummaryCalculate(sender As Object, e As DevExpress.Data.CustomSummaryEventArgs) Handles GridView1.CustomSummaryCalculate
        Dim customItem As DevExpress.XtraGrid.GridSummaryItem = TryCast(e.Item, DevExpress.XtraGrid.GridSummaryItem)
        ' Only summary items tagged AJEZ_VALUE or ZYADA_VALUE are computed here; every other item
        ' returns without changing the total.
        If customItem Is Nothing OrElse customItem.Tag Is Nothing Then
            Return
        End If

        Dim columnName As String

        ' AJEZ_VALUE totals Sum over rows with a positive KmiaPay, and ZYADA_VALUE totals Sum over
        ' rows with a positive KmiaShra.
        Select Case customItem.Tag.ToString()
            Case "AJEZ_VALUE"
                columnName = "KmiaPay"
            Case "ZYADA_VALUE"
                columnName = "KmiaShra"
            Case Else
                Return
        End Select

        ' Start sets the total to zero, and each Calculate call then adds one row.
        If e.SummaryProcess = DevExpress.Data.CustomSummaryProcess.Start Then
            e.TotalValue = Decimal.Zero
        ElseIf e.SummaryProcess = DevExpress.Data.CustomSummaryProcess.Calculate Then
            Dim amountValue = GridView1.GetRowCellValue(e.RowHandle, columnName)
            Dim rowValue = GridView1.GetRowCellValue(e.RowHandle, "Sum")
            ' A row counts only when both cells hold values and the quantity is above zero. For
            ' example, with KmiaPay of 2, 0 and 1 and Sum of 10, 5 and 4, AJEZ_VALUE totals 10 + 4
            ' = 14.
            If amountValue IsNot Nothing AndAlso amountValue IsNot DBNull.Value AndAlso
               rowValue IsNot Nothing AndAlso rowValue IsNot DBNull.Value AndAlso
               Convert.ToDecimal(amountValue) > Decimal.Zero Then
                e.TotalValue = Convert.ToDecimal(e.TotalValue) + Convert.ToDecimal(rowValue)
            End If
        End If
    End Sub

End Class
