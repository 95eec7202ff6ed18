' Handles the stock-movement grid and its filter editors on this form. Double-clicking a row
' checks the user's right for the row's document type and the sheet's group link, then opens the
' matching document form. Each lookup editor follows the same pattern: ButtonClick opens a search
' dialog and writes back the chosen values, KeyDown opens it on Enter in an empty editor or on
' Up/Down and clears it on Backspace/Delete, and Click opens it unless a delete-button press was
' just marked. Group and classification lookups are passed to _itemFilterController, and row
' styling tints rows when either filter switch is on.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Opens the document behind the focused row, after resolving its real DocumentType and
    ''' checking that the current user may open it.
    ''' </summary>
    Private Sub GridView1_DoubleClick(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) Handles GridView1.DoubleClick
        Try
            ' The colDocumentType cell holds the sheet number, not the document type. The actual
            ' DocumentType is read from TblSheet for that sheet below. A zero FatoraID stops here
            ' before any query runs.
            Dim sheet = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentType), Nothing), FatoraID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colFatoraID), Nothing)
            If FatoraID = 0 Then Exit Sub

            ' Permission starts at 1, so when there is no user row (UserDr is Nothing) the row
            ' opens without any check.
            Dim DocumentType = OBJ.ToDec(OBJ.GetValue("SELECT DocumentType FROM TblSheet WHERE SheetID=" & sheet, "DocumentType"), Nothing),
                Permission As Integer = 1
            ' Each DocumentType reads its own permission column from the user row. A type not
            ' listed keeps the default 1 and still goes through the group check below.
            If IsNothing(UserDr) = False Then
                If DocumentType = 1 Then
                    Permission = UserDr("BarFatoraPay")
                ElseIf DocumentType = 2 Then
                    Permission = UserDr("BarFatoraShra")
                ElseIf DocumentType = 3 Then
                    Permission = UserDr("BarFatoraReturnPay")
                ElseIf DocumentType = 4 Then
                    Permission = UserDr("BarFatoraReturnShra")
                ElseIf DocumentType = 5 Then
                    Permission = UserDr("BarFatoraTempPay")
                ElseIf DocumentType = 6 Then
                    Permission = UserDr("BarFatoraFirst")
                ElseIf DocumentType = 7 Then
                    Permission = UserDr("BarItemJard")
                ElseIf DocumentType = 24 Then
                    Permission = UserDr("BarItemJardMemo")
                ElseIf DocumentType = 8 Then
                    Permission = UserDr("BarEsalQabd")
                ElseIf DocumentType = 9 Then
                    Permission = UserDr("BarEsalSarf")
                ElseIf DocumentType = 10 Then
                    Permission = UserDr("BarFatoraStore")
                ElseIf DocumentType = 11 Then
                    Permission = UserDr("BarQaidMaly")
                ElseIf DocumentType = 12 Then
                    Permission = UserDr("BarEsalTahweel")
                ElseIf DocumentType = 13 Then
                    Permission = UserDr("BarFatoraTempShra")
                ElseIf DocumentType = 14 Then
                    Permission = UserDr("BarFatoraEntaj")
                ElseIf DocumentType = 15 Then
                    Permission = UserDr("BarFatoraSarf")
                ElseIf DocumentType = 16 Then
                    Permission = UserDr("BarFatoraEstelam")
                ElseIf DocumentType = 17 Then
                    Permission = UserDr("BarFatoraGarmetraPayNo")
                ElseIf DocumentType = 18 Then
                    Permission = UserDr("BarFatoraGarmetraShraNo")
                End If

                ' A granted type permission is not enough on its own. The sheet must also be
                ' undeleted (Del<>1), have this DocumentType and be linked to the user's group in
                ' TblGroupAndSheet, or permission drops to 0.
                If Permission = 1 Then
                    Dim SQL As String = "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & DocumentType & " AND SheetID=" & sheet & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                    If OBJ.CheckRecordExsist(SQL) = False Then Permission = 0
                End If
            End If

            ' Permission 0 shows the warning and returns without opening anything.
            If Permission = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            End If

            ' SilaReferenceDocuments.Open is tried first. When it returns True it has handled the
            ' document, and none of the forms below are created.
            If SilaReferenceDocuments.Open(DocumentType, sheet, FatoraID, Me) Then Return

            ' Types 7 and 24 open dedicated forms with their own FormType_Number and numbering
            ' table name. Every other type opens FrmFatora with only the sheet and id. All of them
            ' are shown modeless and owned by this form.
            If DocumentType = 7 Then
                Dim JardFrm As New FrmItemJard
                JardFrm.FormType_Number = 7
                JardFrm.DocumentType_Sheet = sheet
                JardFrm.TblFatoraNo = "TblFatoraJardNo"
                JardFrm.SelectedFatoraID = FatoraID
                JardFrm.MinimizeBox = False
                JardFrm.Show(Me)
            ElseIf DocumentType = 24 Then
                Dim JardFrm As New FrmItemJardMemo
                JardFrm.FormType_Number = 24
                JardFrm.DocumentType_Sheet = sheet
                JardFrm.TblFatoraNo = "TblFatoraJardMemoNo"
                JardFrm.SelectedFatoraID = FatoraID
                JardFrm.MinimizeBox = False
                JardFrm.Show(Me)
            Else
                Dim TempFrm As New FrmFatora
                TempFrm.DocumentType_Sheet = sheet
                TempFrm.SelectedFatoraID = FatoraID
                TempFrm.MinimizeBox = False
                TempFrm.Show(Me)
            End If
        Catch ex As Exception
            ' Any exception raised here, whether from parsing, the queries or creating the forms,
            ' goes to the shared error dialog, with this handler's name as context.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmMakhzonHaraka.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    ''' <summary>
    ''' Lists each distinct SlahiaDate of the current item with its summed SlahiaMelsavel as Col5,
    ''' largest total first. Only rows with StoreID&gt;0 whose store still exists in TblStore count.
    ''' The list is narrowed to the chosen store when StoreID is non-zero; for example, store 3
    ''' appends " AND StoreID=3".
    ''' </summary>
    Private Sub SlahiaDate_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SlahiaDate.ButtonClick
        ' The delete button reuses the Delete-key path so that clearing follows one rule. The mark
        ' lets the Click event that follows be ignored.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SlahiaDate_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim SearchFrm As New FrmSearch
        Dim SQL As String = " AND StoreID>0 AND EXISTS(SELECT 1 FROM dbo.TblStore validExpiryStore WHERE validExpiryStore.StoreID=TblSlahiaDate.StoreID)"
        If OBJ.ToDec(StoreID.Text, Nothing) <> 0 Then SQL = SQL & " AND StoreID=" & OBJ.ToDec(StoreID.Text, Nothing)
        Dim query As String = "SELECT i=0, no=0, SlahiaDate AS name, SUM(SlahiaMelsavel) AS Col5 FROM TblSlahiaDate WHERE ItemID=" & OBJ.ToDec(ItemID.Text, Nothing) & " " & SQL & " GROUP BY SlahiaDate ORDER BY Col5 DESC"
        SearchFrm.Query = query
        SearchFrm.GridView1.Columns.ColumnByName("colName").Caption = "تاريخ الصلاحيـة"
        SearchFrm.GridView1.Columns.ColumnByName("colCol5").Visible = True
        SearchFrm.GridView1.Columns.ColumnByName("colCol5").Caption = "الـرصيـد"
        SearchFrm.GridView1.Columns.ColumnByName("colCol5").Fixed = FixedStyle.Right

        SearchFrm.ShowDialog()
        ' An empty ReturnedName means the dialog closed without a choice. Otherwise the name
        ' column carried the SlahiaDate value, so it is turned back into a date with CDate.
        If SearchFrm.ReturnedName <> "" Then SlahiaDate.Text = CDate(SearchFrm.ReturnedName)

    End Sub
    ''' <summary>
    ''' Enter in an empty editor, Up or Down opens the lookup, but only when FormAccess grants the
    ''' named right. Backspace/Delete clear the value unless the editor is in Standard text-edit
    ''' style, where those keys edit the text as usual.
    ''' </summary>
    Private Sub SlahiaDate_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SlahiaDate.KeyDown
        If (e.KeyCode = Keys.Enter And SlahiaDate.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            If GlobalVariables.FormAccess("تواريخ الصلاحية", False) = True Then SlahiaDate_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If SlahiaDate.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
            SlahiaDate.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' ConsumeDeleteButtonClick swallows the click raised right after a delete-button press, so
    ''' clearing the value does not reopen the lookup. In Standard style the editor behaves as plain
    ''' text and no dialog opens.
    ''' </summary>
    Private Sub SlahiaDate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlahiaDate.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If SlahiaDate.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        SlahiaDate_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The delete path runs before the ReadOnly check, so the delete button still reaches the
    ''' KeyDown clearing logic. The rest of the lookup is skipped for a read-only editor.
    ''' </summary>
    Private Sub StoreName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles StoreName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            StoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If StoreName.ReadOnly = True Then Exit Sub
        Dim SearchFrm As New FrmSearch
        Dim query As String = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore "
        SearchFrm.Query = query
        SearchFrm.GridView1.Columns.ColumnByName("colName").Caption = "اسم المخـزن"

        SearchFrm.ShowDialog()
        ' A ReturnedNo of 0 means no store was chosen and leaves both fields as they were.
        ' Otherwise StoreID and StoreName are set together.
        If SearchFrm.ReturnedNo <> 0 Then
            StoreID.Text = SearchFrm.ReturnedNo
            StoreName.Text = SearchFrm.ReturnedName
        End If

    End Sub
    ''' <summary>
    ''' StoreID is cleared together with StoreName, so the SlahiaDate lookup stops filtering by a
    ''' store that is no longer shown.
    ''' </summary>
    Private Sub StoreName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles StoreName.KeyDown
        If (e.KeyCode = Keys.Enter And StoreName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            StoreName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If StoreName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
            StoreID.Text = ""
            StoreName.Text = ""
        End If
    End Sub
    Private Sub StoreName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StoreName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If StoreName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        StoreName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The tree search lists only TreeIDs that are no other row's TreeParentID, which are nodes
    ''' without children. The current selection is taken from TreeCostID. When ProgDr TreeType is 1,
    ''' results are grouped by colTreeType.
    ''' </summary>
    Private Sub TreeName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim Frm As New FrmSearchTree
        Frm.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        Frm.ChildOnly = False
        Frm.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing)
        If ProgDr("TreeType") = 1 Then
            Frm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        Frm.ShowDialog()

        ' A TreeID of 0 means the dialog was cancelled, and the current values stay.
        If Frm.TreeID <> 0 Then
            Me.TreeID.Text = Frm.TreeID
            Me.TreeName.Text = Frm.TreeName
        End If
    End Sub
    ''' <summary>
    ''' Clearing resets TreeName and TreeID together, so the id never outlives the shown name.
    ''' </summary>
    Private Sub TreeName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeName.KeyDown
        If (e.KeyCode = Keys.Enter And TreeName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
            TreeName.Text = ""
            TreeID.Text = ""
        End If
    End Sub
    Private Sub TreeName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        TreeName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The group lookup itself belongs to _itemFilterController. The form only marks delete presses
    ''' so the following Click is consumed. With no controller, nothing beyond the mark happens.
    ''' </summary>
    Private Sub ItemGroup_ButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles ItemGroup.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
        If _itemFilterController IsNot Nothing Then _itemFilterController.HandleGroupButtonClick(e)
    End Sub
    ''' <summary>
    ''' After the controller reacts to the new group, ValidateSelectedItemScope rechecks the current
    ''' selection against the changed filters.
    ''' </summary>
    Private Sub ItemGroup_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemGroup.EditValueChanged
        If _itemFilterController IsNot Nothing Then _itemFilterController.GroupChanged()
        ValidateSelectedItemScope()
    End Sub
    ''' <summary>
    ''' The category is kept on the form in _selectedItemCategoryID rather than in the controller.
    ''' The delete button clears both the text and the id directly.
    ''' </summary>
    Private Sub ItemCategory_ButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles ItemCategory.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ItemCategory.Text = ""
            _selectedItemCategoryID = Nothing
            Return
        End If

        ' The selector gets the live connection string and the current category, so it can show
        ' the existing choice. Only when WasSelected is true are the display path and id replaced
        ' and the scope rechecked.
        Dim Result = FrmItemCategoryTreeSelector.SelectCategory(Me, _
                                                                OBJ.SQLconn.ConnectionString, _
                                                                _selectedItemCategoryID, _
                                                                True, _
                                                                "MakhzonHaraka", _
                                                                False, _
                                                                0L)
        If Result.WasSelected Then
            ItemCategory.Text = Result.DisplayPath
            _selectedItemCategoryID = Result.CategoryID
            ValidateSelectedItemScope()
        End If
    End Sub
    ''' <summary>
    ''' Clearing the group also clears ItemAltasnef, so no classification is left set without its
    ''' group.
    ''' </summary>
    Private Sub ItemGroup_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ItemGroup.KeyDown
        If (e.KeyCode = Keys.Enter And ItemGroup.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemGroup_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If ItemGroup.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
            ItemGroup.Text = ""
            ItemAltasnef.Text = ""
        End If
    End Sub
    Private Sub ItemGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemGroup.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If ItemGroup.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        ItemGroup_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub ItemAltasnef_ButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles ItemAltasnef.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
        If _itemFilterController IsNot Nothing Then _itemFilterController.HandleClassificationButtonClick(e)
    End Sub
    Private Sub ItemAltasnef_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemAltasnef.EditValueChanged
        If _itemFilterController IsNot Nothing Then _itemFilterController.ClassificationChanged()
        ValidateSelectedItemScope()
    End Sub
    ''' <summary>
    ''' Clearing the classification leaves the group untouched, unlike clearing the group.
    ''' </summary>
    Private Sub ItemAltasnef_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ItemAltasnef.KeyDown
        If (e.KeyCode = Keys.Enter And ItemAltasnef.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemAltasnef_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If ItemAltasnef.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
            ItemAltasnef.Text = ""
        End If
    End Sub
    Private Sub ItemAltasnef_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemAltasnef.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If ItemAltasnef.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        ItemAltasnef_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' In manufacturing selection mode, VelratoManufacturingDemandGridSupport paints the row first,
    ''' and a True result ends styling. Otherwise the tints apply only while ChWaitHarakaOnly or
    ''' ChHajezHarakaOnly is on.
    ''' </summary>
    Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) Handles GridView1.RowStyle
        If Not _manufacturingSelectionMode OrElse Not VelratoManufacturingDemandGridSupport.PaintFocusedRow(sender, GridView1, e.RowHandle, e.Appearance) Then
            If (ChWaitHarakaOnly.IsOn = False And ChHajezHarakaOnly.IsOn = False) Then Return
            ' Negative row handles, such as group rows, are skipped because they have no cell
            ' values to read.
            If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
            Dim TypeNo = SilaGridCellValue.Number(GridView1, e.RowHandle, colFatoraType)
            ' Rows with FatoraType 2 get a translucent light-blue gradient end, and this takes
            ' precedence over the colDocumentWait tint.
            If TypeNo = 2 Then
                e.Appearance.BackColor2 = Drawing.Color.FromArgb(150, Color.LightBlue) : Return
            End If

            e.Appearance.BackColor2 = e.Appearance.BackColor
            ' A colDocumentWait of 1 gives a translucent orange gradient end. Any other value sets
            ' BackColor2 equal to BackColor, so no gradient shows.
            If SilaGridCellValue.Number(GridView1, e.RowHandle, colDocumentWait) = 1 Then
                e.Appearance.BackColor2 = Drawing.Color.FromArgb(150, Color.Orange)
            Else
                e.Appearance.BackColor2 = e.Appearance.BackColor
            End If
        End If
    End Sub
End Class
