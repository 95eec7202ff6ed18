' Drives the grid and lookup editors of a document movement report form. When the visible rows
' change, it rebuilds the footer summary from the filtered rows. It colors rows by document type
' and wait status, and opens the source document on double-click after a permission check. The
' tree, store, cost-center and sheet pickers all share one button/key/click pattern: the delete
' button marks the sender and routes through KeyDown with Delete, and the Click that follows
' consumes that mark so the picker does not reopen. Changing the sheet or document type reapplies
' the user scope to the search-type control, and the due-date and day-count fields feed each
' other.
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports Newtonsoft.Json
Imports ZaldaTor

Partial Public Class FrmFatoraHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs on both row-count and column-filter changes, so the footer always reflects only the
    ''' rows that pass the current grid filter; the footer is cleared when there are no such rows or
    ''' when the invoice total column is hidden.
    ''' </summary>
    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged, GridView1.ColumnFilterChanged
        Dim footerTable As DataTable = SilaInventoryReportQueryPolicy.CopyFilteredRows(GridView1)
        EnsureReportPresentation()
        If Not IsDBNull(footerTable) AndAlso footerTable.Rows.Count > 0 Then
            If colFatoraTotal.Visible = True Then
                ' The cost-visibility permission is passed into the footer model together with the
                ' filtered invoice rows.
                _reportFooterPresenter.SetModel(VelratoInventoryReportFooterModel.FromInvoiceRows(footerTable,
                    SilaInventoryReportQueryPolicy.CanViewCosts()))
            Else
                _reportFooterPresenter.Clear()
            End If
        Else
            _reportFooterPresenter.Clear()
        End If
    End Sub
    ''' <summary>
    ''' In manufacturing selection mode the focused-row painter gets first chance; when it reports
    ''' that it painted the row, the remaining coloring is skipped.
    ''' </summary>
    Private Sub GridView1_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        If _manufacturingSelectionMode AndAlso
           VelratoManufacturingDemandGridSupport.PaintFocusedRow(sender, GridView1, e.RowHandle, e.Appearance) Then
            Return
        End If
        ' Group rows and other negative handles carry no document data, so they are left unstyled.
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub

        ' Type and wait coloring applies only while the due-date editor holds no value.
        If Not EstehqaqDate.EditValue <> Nothing Then
            ' A document type of 2 wins over the wait flag: the row gets the light blue second
            ' color and the wait check is not reached.
            If SilaGridCellValue.Number(GridView1, e.RowHandle, colFatoraType) = 2 Then
                e.Appearance.BackColor2 = System.Drawing.Color.FromArgb(150, System.Drawing.Color.LightBlue)
                Exit Sub
            Else
                ' Setting BackColor2 equal to BackColor removes any gradient, so the row shows a
                ' flat base color.
                e.Appearance.BackColor2 = e.Appearance.BackColor
            End If
            ' Rows whose document-wait flag is 1 get an orange second color.
            If SilaGridCellValue.Number(GridView1, e.RowHandle, colDocumentWait) = 1 Then
                e.Appearance.BackColor2 = System.Drawing.Color.FromArgb(150, System.Drawing.Color.Orange)
                Exit Sub
            Else
                e.Appearance.BackColor2 = e.Appearance.BackColor
            End If
        End If
    End Sub
    ''' <summary>
    ''' Validates the typed TreeID against TblItem; on a query error it shows the failure details
    ''' and resets the form through BtnNew_Click, otherwise it moves focus to FromDate.
    ''' </summary>
    Private Sub TreeID_KeyDown(sender As Object, e As KeyEventArgs)
        ERR = OBJ.GetDataRowByQuery("SELECT TreeID, ItemName FROM TblItem WHERE TreeID=" & OBJ.ToDec(TreeID.Text), Me)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmFatoraHaraka.TreeID_KeyDown", Me, MessageBoxIcon.Error)
            BtnNew_Click(Nothing, Nothing)
            Exit Sub
        End If

        FromDate.Select()
    End Sub

    ''' <summary>
    ''' Opens the account search; on a selection it fills the account ID, name, three-decimal
    ''' balance and the mobile number read from TblTree.
    ''' </summary>
    Private Sub TreeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim frm As New FrmSearchTree
        ' Limits the search to leaf accounts, meaning rows whose TreeID never appears as another
        ' row's TreeParentID.
        frm.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        frm.ChildOnly = False
        frm.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
        ' When the program setting TreeType is 1, the search grid is grouped by tree type.
        If ProgDr("TreeType") = 1 Then frm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        frm.ShowDialog()
        ' The fields change only when the dialog returned an account, so cancelling keeps the
        ' current values.
        If frm.TreeID <> Nothing Then
            TreeID.Text = frm.TreeID
            TreeName.Text = frm.TreeName
            TreeMelsavel.Text = OBJ.ToDec(frm.TreeMelsavel, "n3")
            ' Builds the number as ContCode followed by MobileNo without its leading zero; for
            ' example, code 44 and number 0123 give 44123.
            Dim SQL As Object = "SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text)
            MobileNo.Text = OBJ.GetValue(SQL, "MobileNo")
        End If
    End Sub

    ''' <summary>
    ''' And binds tighter than Or, so the picker opens on Enter with empty text, or on Up or Down
    ''' regardless of text.
    ''' </summary>
    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName.KeyDown
        If e.KeyCode = Keys.Enter And TreeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing) : Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Back and Delete clear the linked fields only when the editor is not in Standard text
            ' style, where typing is allowed and the key should edit text instead.
            If Not ((TreeName.Properties.TextEditStyle = TextEditStyles.Standard)) Then
                TreeName.Text = "" : TreeID.Text = "" : TreeMelsavel.Text = "" : MobileNo.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click that follows the delete button is swallowed here; clicks in a free-typing editor
    ''' also do nothing.
    ''' </summary>
    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles TreeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If
        If TreeName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        TreeName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub StoreName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles StoreName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            StoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' A read-only store field never opens the picker, though the delete path above still runs
        ' first.
        If StoreName.ReadOnly = True Then Exit Sub
        Dim frm As New FrmSearch
        ' Columns are aliased to i, no and name for the search form, whose ReturnedNo and
        ' ReturnedName are read after the dialog closes.
        frm.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore "
        frm.GridView1.Columns.ColumnByName("colName").Caption = "اسم المخـزن"
        frm.ShowDialog()
        If Not frm.ReturnedNo = Nothing Then
            StoreID.Text = frm.ReturnedNo
            StoreName.Text = frm.ReturnedName
        End If
    End Sub

    Private Sub StoreName_KeyDown(sender As Object, e As KeyEventArgs) Handles StoreName.KeyDown
        If e.KeyCode = Keys.Enter And StoreName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            StoreName_ButtonClick(Nothing, Nothing) : Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If Not ((StoreName.Properties.TextEditStyle = TextEditStyles.Standard)) Then
                StoreID.Text = "" : StoreName.Text = ""
            End If
        End If
    End Sub

    Private Sub StoreName_Click(sender As Object, e As EventArgs) Handles StoreName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If
        If StoreName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        StoreName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the document behind the focused row, provided the user holds the per-type permission
    ''' flag and, when that flag is set, the sheet is assigned to the user's group.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            ' The document-type column holds the sheet ID, and the document's own type is then
            ' looked up from TblSheet.
            Dim SheetID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentType))
            Dim FatoraNo As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colFatoraID))

            ' Rows without an invoice number, such as blank or summary rows, open nothing.
            If FatoraNo = 0 Then
                Exit Sub
            End If
            Dim FormType As Object = OBJ.ToDec(OBJ.GetValue("SELECT DocumentType FROM TblSheet WHERE SheetID=" & SheetID, "DocumentType"))
            ' Access defaults to allowed, so with no user row loaded, or a type outside the list
            ' below, only the flag check is skipped.
            Dim Bar As Integer = 1
            If Not IsNothing(UserDr) Then
                If FormType = 1 Then
                    Bar = UserDr("BarFatoraPay")
                ElseIf FormType = 2 Then
                    Bar = UserDr("BarFatoraShra")
                ElseIf FormType = 3 Then
                    Bar = UserDr("BarFatoraReturnPay")
                ElseIf FormType = 4 Then
                    Bar = UserDr("BarFatoraReturnShra")
                ElseIf FormType = 5 Then
                    Bar = UserDr("BarFatoraTempPay")
                ElseIf FormType = 6 Then
                    Bar = UserDr("BarFatoraFirst")
                ElseIf FormType = 7 Then
                    Bar = UserDr("BarItemJard")
                ElseIf FormType = 24 Then
                    Bar = UserDr("BarItemJardMemo")
                ElseIf FormType = 8 Then
                    Bar = UserDr("BarEsalQabd")
                ElseIf FormType = 9 Then
                    Bar = UserDr("BarEsalSarf")
                ElseIf FormType = 10 Then
                    Bar = UserDr("BarFatoraStore")
                ElseIf FormType = 11 Then
                    Bar = UserDr("BarQaidMaly")
                ElseIf FormType = 12 Then
                    Bar = UserDr("BarEsalTahweel")
                ElseIf FormType = 13 Then
                    Bar = UserDr("BarFatoraTempShra")
                ElseIf FormType = 14 Then
                    Bar = UserDr("BarFatoraEntaj")
                ElseIf FormType = 15 Then
                    Bar = UserDr("BarFatoraSarf")
                ElseIf FormType = 16 Then
                    Bar = UserDr("BarFatoraEstelam")
                ElseIf FormType = 17 Then
                    Bar = UserDr("BarFatoraGarmetraPayNo")
                ElseIf FormType = 18 Then
                    Bar = UserDr("BarFatoraGarmetraShraNo")
                End If
                ' A set flag still requires the sheet to be undeleted, of this type, and linked to
                ' the user's group in TblGroupAndSheet; otherwise access is denied.
                If Bar = 1 Then
                    Dim sq As Object = "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType & " AND SheetID=" & SheetID & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                    If TelvaBexModule.OBJ.CheckRecordExsist(sq) = False Then
                        Bar = 0 : GoTo 1
                    End If
                End If
            End If
1:              If Bar = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' The shared reference-document opener gets the first chance; the local forms are used
            ' only when it reports that it did not open the document.
            If Not SilaReferenceDocuments.Open(FormType, CLng(SheetID), CLng(FatoraNo), Me) Then
                ' Types 7 and 24 have dedicated forms, each bound to its own number table; every
                ' other type opens in FrmFatora. Each form is shown modeless and owned by this
                ' form.
                If FormType = 7 Then
                    Dim frm As New FrmItemJard
                    frm.FormType_Number = 7
                    frm.DocumentType_Sheet = SheetID
                    frm.TblFatoraNo = "TblFatoraJardNo"
                    frm.SelectedFatoraID = FatoraNo
                    frm.MinimizeBox = False
                    frm.Show(Me)
                ElseIf FormType = 24 Then
                    Dim frm As New FrmItemJardMemo
                    frm.FormType_Number = 24
                    frm.DocumentType_Sheet = SheetID
                    frm.TblFatoraNo = "TblFatoraJardMemoNo"
                    frm.SelectedFatoraID = FatoraNo
                    frm.MinimizeBox = False
                    frm.Show(Me)
                Else
                    Dim frm As New FrmFatora
                    frm.DocumentType_Sheet = SheetID
                    frm.SelectedFatoraID = FatoraNo
                    frm.MinimizeBox = False
                    frm.Show(Me)
                End If
            End If
        Catch ex As Exception
            ' Any failure during lookup or opening is reported as a warning with the exception
            ' details instead of propagating.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFatoraHaraka.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub TreeCostName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' A read-only cost-center field blocks the picker but not the delete path above.
        If TreeCostName.ReadOnly = True Then Exit Sub
        Dim Name As String = TreeCostName.Text.Trim
        Dim frm As New FrmTreeCost
        frm.FormBorderStyle = FormBorderStyle.FixedToolWindow
        frm.ShowDialog()
        ' Cost-center fields update only when the dialog returned a value.
        If Not frm.ReturnedNo = Nothing Then
            TreeCostID.Text = frm.ReturnedNo
            TreeCostName.Text = frm.ReturnedName
        End If
    End Sub

    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        If e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing) : Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If Not ((TreeCostName.Properties.TextEditStyle = TextEditStyles.Standard)) Then
                TreeCostName.Text = "" : TreeCostID.Text = ""
            End If
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If
        If TreeCostName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        TreeCostName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Builds the sheet search query from either the workspace's fixed document type or the type
    ''' chosen in the document type list.
    ''' </summary>
    Private Sub DocumentTypeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles SheetName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocumentTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If SheetName.ReadOnly Then Exit Sub
        Dim frm As New FrmSearch
        ' With a fixed workspace type, the list excludes deleted sheets and, when a current user
        ' number is known, keeps only sheets assigned to that user's group.
        If WorkspaceDocumentType > 0 Then
            Dim groupCondition As String = String.Empty
            Dim userNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            If userNumber <> 0 Then
                groupCondition = " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & userNumber & "))"
            End If
            frm.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name FROM TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=" & WorkspaceDocumentType & groupCondition & VelratoBranchScope.ViewBookCondition("BranchID") & " ORDER BY SheetName"
        Else
            ' Without a workspace type, the SQL type value comes from the selected caption, and
            ' this branch filters by type and branch only.
            frm.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name FROM TblSheet WHERE DocumentType=" & SilaDocumentTypeNames.DocumentTypeSqlFromCaption(DocumentTypeName.Text) & VelratoBranchScope.ViewBookCondition("BranchID") & " ORDER BY SheetName "
        End If
        frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
        frm.Height = 400
        frm.ShowDialog()
        If Not frm.ReturnedNo = Nothing Then
            SheetID.Text = frm.ReturnedNo
            SheetName.Text = frm.ReturnedName
        End If
    End Sub

    Private Sub DocumentTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles SheetName.KeyDown
        If e.KeyCode = Keys.Enter And SheetName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            DocumentTypeName_ButtonClick(Nothing, Nothing) : Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Unlike the other pickers, clearing here also requires the sheet field to be
            ' editable.
            If SheetName.ReadOnly = False Then
                If Not ((SheetName.Properties.TextEditStyle = TextEditStyles.Standard)) Then
                    SheetID.Text = "" : SheetName.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub DocumentTypeName_Click(sender As Object, e As EventArgs) Handles SheetName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If
        If SheetName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        DocumentTypeName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Reapplies the report user scope to the search-type control for the current document types
    ''' and sheet.
    ''' </summary>
    Private Sub RefreshDocumentUserScope()
        Dim selectedType As Integer
        ' Text changes can fire while the form is still initializing; the scope is applied only
        ' once the window handle exists.
        If Not IsHandleCreated Then Return
        ' By default every listed report type is in scope; a readable selection in the type list
        ' narrows it to that single type.
        Dim formTypes As Integer() = New Integer() {1, 2, 3, 4, 5, 6, 7, 10, 13, 14, 15, 16, 17, 18, 24}
        If SilaInventoryReportQueryPolicy.TryReadDocumentTypeValue(DocumentTypeName.SelectedItem, selectedType) Then
            formTypes = New Integer() {selectedType}
        End If
        SilaInventoryReportQueryPolicy.ApplyReportUserScope(FatoraSaarchType, formTypes, False, OBJ.ToDec(SheetID.Text))
    End Sub
    ''' <summary>
    ''' Any change to the sheet ID, including clearing it, reapplies the scope.
    ''' </summary>
    Private Sub ReportUserScopeChanged(sender As Object, e As EventArgs) Handles SheetID.TextChanged
        RefreshDocumentUserScope()
    End Sub
    ''' <summary>
    ''' A new document type invalidates the chosen sheet, so the sheet is cleared first; clearing
    ''' SheetID can itself trigger a refresh, so the scope may be applied twice.
    ''' </summary>
    Private Sub DocumentTypeName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DocumentTypeName.SelectedIndexChanged
        SheetID.Text = "" : SheetName.Text = ""
        RefreshDocumentUserScope()
    End Sub

    ''' <summary>
    ''' Shows how many days lie between the due date and today; a due date 10 days ago gives 10, and
    ''' a future date gives a negative count. Conversion errors are ignored.
    ''' </summary>
    Private Sub EstehqaqDate_EditValueChanged(sender As Object, e As EventArgs) Handles EstehqaqDate.EditValueChanged
        Try
            If EstehqaqDate.EditValue <> Nothing Then
                EstehqaqDay.Text = DateDiff(DateInterval.Day, CDate(EstehqaqDate.EditValue), Now.Date)
            Else
                EstehqaqDay.Text = ""
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Converts a typed number of days into a due date that many days before today; entering 30
    ''' sets today minus 30, which the due-date handler then shows back as 30.
    ''' </summary>
    Private Sub EstehqaqDay_DoubleClick(sender As Object, e As EventArgs) Handles EstehqaqDay.DoubleClick
        Try
            Dim Days As Object = DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال عدد أيام الإستحقاق...", "عدد أيام الإستحقاق", "")
            ' Cancelling or leaving the box empty leaves the due date unchanged.
            If IsNothing(Days) Then Exit Sub
            If Days.ToString.Trim = "" Then Exit Sub
            EstehqaqDate.EditValue = Now.Date.AddDays(OBJ.ToDec(Days) * -1)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The wait-only and reservation-only toggles exclude each other: turning one on turns the
    ''' other off, while turning one off leaves the other alone.
    ''' </summary>
    Private Sub ChWaitFatoraOnly_Toggled(sender As Object, e As EventArgs) Handles ChWaitFatoraOnly.Toggled
        If ChWaitFatoraOnly.IsOn = True Then
            ChHajezFatoraOnly.IsOn = False
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the wait-only toggle, so at most one of the two filters is on at a time.
    ''' </summary>
    Private Sub ChHajezFatoraOnly_Toggled(sender As Object, e As EventArgs) Handles ChHajezFatoraOnly.Toggled
        If ChHajezFatoraOnly.IsOn = True Then
            ChWaitFatoraOnly.IsOn = False
        End If
    End Sub
End Class
