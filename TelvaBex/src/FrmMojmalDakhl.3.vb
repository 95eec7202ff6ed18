' Drives the income report form's printing, its single-item filter, and the lookup pickers for the
' other filters. Item selection is guarded by `_itemSelectionRevision`: each entry path captures
' it, and `IsCurrentItemSelectionRequest` rejects a result once the revision or connection has
' moved on. `_applyingReportItemSelection` is raised while code writes the item fields, so the
' `ItemID` change handler does not treat those writes as user edits. Any real change of item goes
' through `ClearReportItemResults`, which empties the grid and footer. Most pickers share one
' pattern: a button or Click opens a search dialog, and Up/Down or Enter on an empty field opens
' it too. Back/Delete clears the field only when the editor is not in standard typing mode.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Columns
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraTreeList.Nodes.Operations
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class FrmMojmalDakhl
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Velrato_Report"

#Region "PRINT"
    ''' <summary>
    ''' Printing happens only when `CanViewProfitAmounts` allows it. The print link is built and its
    ''' document created before the report viewer is shown modally. The history entry is written
    ''' only after that dialog closes.
    ''' </summary>
    Private Sub BtnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        If CanViewProfitAmounts() Then
            ' The footer is refreshed before `BuildPrintLink` runs, so anything the link reads
            ' from the footer reflects the current totals rather than stale ones.
            RefreshIncomeFooter()
            Dim link = BuildPrintLink(Nothing)
            ' The viewer gets the link as its source first, and the document is then generated
            ' into it. The viewer is refreshed on both sides of `CreateDocument`.
            FrmReport.docViewer.DocumentSource = link
            FrmReport.docViewer.Refresh()
            link.CreateDocument()
            FrmReport.docViewer.Refresh()
            FrmReport.DocumentTitel = Me.Text
            ' These fields are blanked because this is a summary report with no single document,
            ' account or receiver behind it.
            FrmReport.DocumentNo = ""
            FrmReport.HesabNum = ""
            FrmReport.reciver_number = ""
            FrmReport.ShowDialog()
            ' The log entry records the form title and the current time, so the printed report can
            ' be matched to when it was produced.
            SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Resets everything derived from the last report run: the filter title, the period-expense
    ''' value and its two flags, the grid source and the footer. Incrementing `_searchVersion` makes
    ''' any value captured before the reset unequal to the current one. The null checks let this run
    ''' while controls are missing or being torn down.
    ''' </summary>
    Private Sub ClearReportItemResults()
        _searchVersion += 1
        _appliedReportFilterTitle = Nothing
        _periodExpenses = 0
        _hasPeriodExpenses = False
        _periodExpensesUnavailable = False
        If GridControl1 IsNot Nothing Then GridControl1.DataSource = Nothing
        If _reportFooterPresenter IsNot Nothing Then _reportFooterPresenter.Clear()
    End Sub

    ''' <summary>
    ''' Every change of `ItemID` bumps the revision, so a selection request that captured the old
    ''' revision is refused later. Only a user edit blanks the name and barcode and drops results;
    ''' writes made by `ApplyReportItemSelection` or `ClearReportItemSelection` set
    ''' `_applyingReportItemSelection` and skip that reset.
    ''' </summary>
    Private Sub ReportItemIdentityChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ItemID.EditValueChanged
        _itemSelectionRevision += 1
        If Not _applyingReportItemSelection Then
            If ItemName IsNot Nothing Then ItemName.Text = ""
            If TxtItemBarcode IsNot Nothing Then TxtItemBarcode.Text = ""
            ClearReportItemResults()
        End If
    End Sub

    ''' <summary>
    ''' Closing the form bumps the revision, so a selection still in progress fails
    ''' `IsCurrentItemSelectionRequest` and does not write into a form that is going away.
    ''' </summary>
    Private Sub ReportItemPickerClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        _itemSelectionRevision += 1
    End Sub

    ''' <summary>
    ''' Every item-selection path requires this. The form must be live and the `ItemName` editor
    ''' must exist, be enabled and not be read-only, so locking that editor blocks selecting and
    ''' clearing alike.
    ''' </summary>
    Private Function CanEditReportItemSelection() As Boolean
        Return Not IsDisposed AndAlso Not Disposing _
            AndAlso ItemName IsNot Nothing AndAlso Not ItemName.IsDisposed _
            AndAlso ItemName.Enabled AndAlso Not ItemName.Properties.ReadOnly
    End Function

    ''' <summary>
    ''' Clears only when the item editor is editable; otherwise the current selection is kept.
    ''' </summary>
    Private Sub ClearReportItemSelectionFromEditor()
        If CanEditReportItemSelection() Then ClearReportItemSelection()
    End Sub

    ''' <summary>
    ''' The revision is bumped first, so any pending picker or lookup result becomes stale. The flag
    ''' stops the `ItemID` change handler from clearing a second time, and `Finally` lowers it even
    ''' if a text write throws. Results are then cleared once, explicitly.
    ''' </summary>
    Private Sub ClearReportItemSelection()
        _itemSelectionRevision += 1
        _applyingReportItemSelection = True
        Try
            ItemID.Text = ""
            ItemName.Text = ""
            TxtItemBarcode.Text = ""
        Finally
            _applyingReportItemSelection = False
        End Try
        ClearReportItemResults()
    End Sub

    ''' <summary>
    ''' A request is current only if no selection change happened since it started and the global
    ''' connection still has the identical connection string (ordinal comparison). For example,
    ''' switching databases while the search dialog was open makes the returned item ID meaningless,
    ''' so it is refused.
    ''' </summary>
    Private Function IsCurrentItemSelectionRequest(connectionString As String, revision As Integer) As Boolean
        Return Not IsDisposed AndAlso Not Disposing _
            AndAlso revision = _itemSelectionRevision _
            AndAlso OBJ.SQLconn IsNot Nothing _
            AndAlso String.Equals(connectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Returns True only when the item was written into the fields. It rejects non-positive IDs,
    ''' items outside the current category, group and classification scope, and items missing or
    ''' deleted in `TblItem`. The request's currency is checked both before and after the database
    ''' work.
    ''' </summary>
    Private Function ApplyReportItemSelection(selectedID As Long, barcode As String, connectionString As String, revision As Integer) As Boolean
        If selectedID <= 0 OrElse Not CanEditReportItemSelection() OrElse Not IsCurrentItemSelectionRequest(connectionString, revision) Then Return False
        Try
            ' An item outside the current filters is refused with a message instead of being
            ' selected, so the item and scope filters never contradict each other.
            If Not SilaItemMasterQueryHelper.MatchesItem(connectionString, selectedID, CurrentItemScope()) Then
                XtraMessageBox.Show("الصنف غير متاح ضمن فلاتر الأصناف الحالية.", "اختيار الصنف", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
            Dim foundItemName As String
            Using cn As New SqlConnection(connectionString),
                  cmd As New SqlCommand("SELECT ItemName FROM dbo.TblItem WHERE ItemID=@ItemID AND ISNULL(Del,0)=0", cn)
                cmd.Parameters.Add("@ItemID", SqlDbType.BigInt).Value = selectedID
                cn.Open()
                Dim value = cmd.ExecuteScalar()
                ' `ExecuteScalar` gives Nothing when no row matches and `DBNull` when the row's
                ' name is NULL; both count as not found.
                If value Is Nothing OrElse IsDBNull(value) Then
                    XtraMessageBox.Show("تعذر العثور على الصنف المحدد.", "اختيار الصنف", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
                foundItemName = Convert.ToString(value)
            End Using
            ' Checked again because the revision or connection may have changed while the scope
            ' check and query ran.
            If Not CanEditReportItemSelection() OrElse Not IsCurrentItemSelectionRequest(connectionString, revision) Then Return False
            ' Results are cleared only on an actual change. For example, with `ItemID` showing
            ' "15", the same name and an empty barcode, re-selecting item 15 with barcode Nothing
            ' compares equal, so the grid keeps its data.
            Dim itemChanged As Boolean = CLng(OBJ.ToDec(ItemID.Text, Nothing)) <> selectedID OrElse Not String.Equals(ItemName.Text, foundItemName, StringComparison.Ordinal) OrElse Not String.Equals(TxtItemBarcode.Text, If(barcode, ""), StringComparison.Ordinal)
            ' Bumping here makes any other request that captured the earlier revision stale once
            ' this one has won.
            _itemSelectionRevision += 1
            _applyingReportItemSelection = True
            Try
                ItemID.Text = selectedID.ToString(CultureInfo.InvariantCulture)
                ItemName.Text = foundItemName
                TxtItemBarcode.Text = If(barcode, "")
            Finally
                _applyingReportItemSelection = False
            End Try
            ' Clearing after the writes, rather than through the change handler, keeps results
            ' when the same item is confirmed again.
            If itemChanged Then ClearReportItemResults()
            Return True
        Catch ex As Exception
            ' Failures of stale requests are swallowed silently; only a request still current
            ' reports its error.
            If IsCurrentItemSelectionRequest(connectionString, revision) Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر اختيار الصنف.", ex, "FrmMojmalDakhl.ApplyReportItemSelection", Me, "تعذر اختيار الصنف." & vbCrLf & ex.Message, MessageBoxIcon.Error, "")
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The connection string and revision are captured before the modal search opens, so if the
    ''' user changes `ItemID`, or the form closes while the dialog is up, the returned item is
    ''' discarded. Nothing runs while a barcode lookup is in progress.
    ''' </summary>
    Private Sub SelectReportItem()
        If Not CanEditReportItemSelection() OrElse _itemBarcodeLookupRunning Then Return
        Dim connectionString = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        Dim lookupRevision = _itemSelectionRevision
        Using Fr As New FrmSearchItem()
            ' The search dialog is pre-filtered with the same scope that
            ' `ApplyReportItemSelection` later checks, so the items listed are the ones it will
            ' accept.
            Dim scope = CurrentItemScope()
            Fr.SelectedItemCategoryID = scope.ItemCategoryID
            Fr.SelectedItemFilterGroupID = scope.ItemFilterGroupID
            Fr.SelectedItemFilterClassificationID = scope.ItemFilterClassificationID
            Fr.RememberStateKey = "FrmMojmalDakhl"
            Fr.ShowDialog(Me)
            ' A non-positive `ItemID` from the dialog means nothing was chosen. On success focus
            ' moves on to `FromDate`.
            If Fr.ItemID > 0 AndAlso ApplyReportItemSelection(Fr.ItemID, "", connectionString, lookupRevision) Then
                FromDate.Select()
                Return
            End If
            ' The form may have been closed while the dialog was open, so focus returns to the
            ' name editor only if it still exists.
            If Not IsDisposed AndAlso Not Disposing Then ItemName.Select()
        End Using
    End Sub

    ''' <summary>
    ''' Also runs when called with no event arguments. The typed ID is parsed through `OBJ.ToDec`,
    ''' non-positive values are ignored, and the current revision is passed because there is no wait
    ''' in between.
    ''' </summary>
    Private Sub ItemID_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ItemID.KeyDown
        If e Is Nothing OrElse e.KeyCode = Keys.Enter Then
            Dim selectedID = CLng(OBJ.ToDec(ItemID.Text, Nothing))
            If selectedID <= 0 Then Return
            Dim connectionString = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
            If ApplyReportItemSelection(selectedID, "", connectionString, _itemSelectionRevision) Then FromDate.Select()
        End If
    End Sub
    Private Sub BtnSearchItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSearchItem.Click
        SelectReportItem()
    End Sub
    ''' <summary>
    ''' Enter is consumed here so it does nothing else. An empty name opens the item search; a
    ''' filled one just moves on to the date.
    ''' </summary>
    Private Sub ItemName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ItemName.KeyDown
        If e.Handled Then Return
        If e.KeyCode <> Keys.Return OrElse Not CanEditReportItemSelection() Then Return
        e.Handled = True
        e.SuppressKeyPress = True
        If ItemName.Text.Trim = "" Then
            SelectReportItem()
        Else
            FromDate.Select()
        End If
    End Sub

    ''' <summary>
    ''' The document type and ID are read from the focused row's display text.
    ''' `SilaReferenceDocuments.Open` gets the first chance, and only when it returns False is a
    ''' modeless `FrmFatora`, owned by this form, opened for the row. A zero ID means there is no
    ''' document to open.
    ''' </summary>
    Private Sub GridView1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridView1.DoubleClick
        Try
            Dim fatoraType = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentType), Nothing)
            ' رقم الفاتورة
            Dim FatoraID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colFatoraID), Nothing)

            ' التأكد من وجود معرف فاتورة صالح
            If FatoraID = 0 Then Exit Sub
            If SilaReferenceDocuments.Open(0, fatoraType, FatoraID, Me) Then Exit Sub

            Dim FatDrForm As New FrmFatora() With {.DocumentType_Sheet = fatoraType, .SelectedFatoraID = FatoraID, .MinimizeBox = False}
            FatDrForm.Show(Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmMojmalDakhl.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try

    End Sub
    ''' <summary>
    ''' A delete-button press is marked so that the Click event following it is consumed in
    ''' `ItemGroup_Click` and does not reopen the picker. The filter controller then handles the
    ''' button itself.
    ''' </summary>
    Private Sub ItemGroup_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemGroup.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
        If _itemFilterController IsNot Nothing Then _itemFilterController.HandleGroupButtonClick(e)
    End Sub

    ''' <summary>
    ''' After the controller updates for the new group, the selected item is re-checked against the
    ''' narrowed scope.
    ''' </summary>
    Private Sub ItemGroup_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ItemGroup.EditValueChanged
        If _itemFilterController IsNot Nothing Then _itemFilterController.GroupChanged()
        ValidateSelectedItemScope()
    End Sub
    ''' <summary>
    ''' The delete button clears the category text and ID directly. Otherwise the tree selector
    ''' opens on the current category, and a cancelled selection leaves both unchanged.
    ''' </summary>
    Private Sub ItemCategory_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemCategory.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ItemCategory.Text = ""
            _selectedItemCategoryID = Nothing
            Return
        End If
        Dim selection = FrmItemCategoryTreeSelector.SelectCategory(Me, OBJ.SQLconn.ConnectionString, _selectedItemCategoryID, True, "MojmalDakhl", False, 0L)
        If selection.WasSelected Then
            ItemCategory.Text = selection.DisplayPath
            _selectedItemCategoryID = selection.CategoryID
            ValidateSelectedItemScope()
        End If
    End Sub
    ''' <summary>
    ''' `And` binds tighter than `Or`, so this reads as (Enter with empty text) or Up or Down.
    ''' Back/Delete also clears the classification, because it belongs to the group being removed.
    ''' That clearing happens only outside standard typing mode, where those keys would otherwise
    ''' just edit text.
    ''' </summary>
    Private Sub ItemGroup_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ItemGroup.KeyDown
        If e.KeyCode = Keys.Enter And ItemGroup.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemGroup_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If ItemGroup.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                ItemGroup.Text = ""
                ItemAltasnef.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the picker on click in non-standard mode, unless this click is the one produced by the
    ''' delete button.
    ''' </summary>
    Private Sub ItemGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemGroup.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If ItemGroup.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ItemGroup_ButtonClick(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Same delete-button marking as the group editor, with the button then handed to the
    ''' controller's classification handling.
    ''' </summary>
    Private Sub ItemAltasnef_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemAltasnef.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
        If _itemFilterController IsNot Nothing Then _itemFilterController.HandleClassificationButtonClick(e)
    End Sub

    ''' <summary>
    ''' The classification change is applied to the controller first, so the item validation sees
    ''' the updated scope.
    ''' </summary>
    Private Sub ItemAltasnef_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ItemAltasnef.EditValueChanged
        If _itemFilterController IsNot Nothing Then _itemFilterController.ClassificationChanged()
        ValidateSelectedItemScope()
    End Sub
    ''' <summary>
    ''' Same key rules as the group editor, but only the classification field is cleared.
    ''' </summary>
    Private Sub ItemAltasnef_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ItemAltasnef.KeyDown
        If e.KeyCode = Keys.Enter And ItemAltasnef.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemAltasnef_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If ItemAltasnef.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                ItemAltasnef.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same consume check as the group editor, so pressing delete does not also open the
    ''' picker.
    ''' </summary>
    Private Sub ItemAltasnef_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemAltasnef.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If ItemAltasnef.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ItemAltasnef_ButtonClick(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Delete is routed through `StoreName_KeyDown` with a synthetic Delete key, so it follows the
    ''' same non-standard-mode clearing rule. A read-only store field never opens the picker.
    ''' </summary>
    Private Sub StoreName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles StoreName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            StoreName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If StoreName.ReadOnly Then Exit Sub

        Dim Fr As New FrmSearch
        ' Uses the same i/no/name column shape as the distinct-value queries below. A `ReturnedNo`
        ' of 0 means the dialog was cancelled.
        Fr.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore "
        Fr.GridView1.Columns.ColumnByName("colName").Caption = "اسم المخـزن"
        Fr.ShowDialog()
        If Fr.ReturnedNo <> 0 Then
            StoreID.Text = Fr.ReturnedNo
            StoreName.Text = Fr.ReturnedName
        End If
        Fr.Dispose()
    End Sub
    ''' <summary>
    ''' Clears the store ID together with the name, so the filter cannot keep a hidden ID behind an
    ''' empty name.
    ''' </summary>
    Private Sub StoreName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles StoreName.KeyDown
        If e.KeyCode = Keys.Enter And StoreName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            StoreName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If StoreName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                StoreID.Text = ""
                StoreName.Text = ""
            End If
        End If
    End Sub
    Private Sub StoreName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StoreName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If StoreName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            StoreName_ButtonClick(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' The query excludes every account that is a parent of another account, so only leaf accounts
    ''' are offered. The current cost-center ID is passed to the dialog, and when the program's
    ''' `TreeType` setting is 1 the list is grouped by tree type.
    ''' </summary>
    Private Sub TreeName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim Fr As New FrmSearchTree
        Fr.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        Fr.ChildOnly = False
        Fr.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing)
        If ProgDr("TreeType") = 1 Then
            Fr.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        Fr.ShowDialog()
        If Fr.TreeID <> 0 Then
            TreeID.Text = Fr.TreeID
            TreeName.Text = Fr.TreeName
        End If
        Fr.Dispose()
    End Sub
    ''' <summary>
    ''' Clears the account name and ID together, following the same key rules as the other pickers.
    ''' </summary>
    Private Sub TreeName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeName.KeyDown
        If e.KeyCode = Keys.Enter And TreeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                TreeName.Text = ""
                TreeID.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same delete-click consumption and non-standard-mode rule as the other pickers.
    ''' </summary>
    Private Sub TreeName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

#Region "الرقم_التعريفي_Alraqm_Altejary"
    ''' <summary>
    ''' One handler serves seven combo boxes. Each editor's `Name` is used as the `TblItem` column
    ''' to list, so an editor must be named exactly like its column. Its `Tag` becomes the grid
    ''' caption. Only distinct non-null, non-empty values are listed, and i/no are fixed at 0, so
    ''' only `ReturnedName` matters; an empty return leaves the text as it was.
    ''' </summary>
    Private Sub ItemAlraqmAltejary_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemStoreName.ButtonClick, ItemGlassType.ButtonClick, ItemGlassColor.ButtonClick, ItemAlmaqas.ButtonClick, ItemAlraqmAltejary.ButtonClick, ItemCarName.ButtonClick, ItemCarModel.ButtonClick
        Dim ItemAlraqmAltejary = TryCast(sender, ComboBoxEdit)
        If Not IsNothing(ItemAlraqmAltejary) Then

            Dim Fr = New FrmSearch
            Fr.Query = "SELECT DISTINCT i=0, no=0, " & ItemAlraqmAltejary.Name & " AS name FROM TblItem WHERE " & ItemAlraqmAltejary.Name & " IS NOT NULL AND " & ItemAlraqmAltejary.Name & "<>'' "
            Fr.GridView1.Columns.ColumnByName("colName").Caption = ItemAlraqmAltejary.Tag
            Fr.ShowDialog()
            If Not Fr.ReturnedName = "" Then
                ItemAlraqmAltejary.Text = Fr.ReturnedName
            End If
            Fr.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other pickers, Enter is not a trigger here; only Up/Down open the list.
    ''' Back/Delete clears the value only outside standard typing mode.
    ''' </summary>
    Private Sub ItemAlraqmAltejary_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ItemStoreName.KeyDown, ItemGlassType.KeyDown, ItemGlassColor.KeyDown, ItemAlmaqas.KeyDown, ItemAlraqmAltejary.KeyDown, ItemCarName.KeyDown, ItemCarModel.KeyDown
        Dim ItemAlraqmAltejary = TryCast(sender, ComboBoxEdit)
        If Not IsNothing(ItemAlraqmAltejary) Then
            If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                ItemAlraqmAltejary_ButtonClick(sender, Nothing)
                Exit Sub
            End If
            If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
                If ItemAlraqmAltejary.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    ItemAlraqmAltejary.Text = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the value list on click when the editor is not in standard typing mode.
    ''' </summary>
    Private Sub ItemAlraqmAltejary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemStoreName.Click, ItemGlassType.Click, ItemGlassColor.Click, ItemAlmaqas.Click, ItemAlraqmAltejary.Click, ItemCarName.Click, ItemCarModel.Click
        Dim ItemAlraqmAltejary = TryCast(sender, ComboBoxEdit)
        If Not IsNothing(ItemAlraqmAltejary) Then
            If ItemAlraqmAltejary.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                ItemAlraqmAltejary_ButtonClick(sender, Nothing)
            End If
        End If
    End Sub


#End Region
    ''' <summary>
    ''' Delete routes through `TreeCostName_KeyDown`, and a read-only field never opens the
    ''' cost-center dialog. A `ReturnedNo` of 0 means nothing was chosen, leaving the ID and name
    ''' unchanged.
    ''' </summary>
    Private Sub TreeCostName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If TreeCostName.ReadOnly Then Exit Sub
        TreeCostName.Text.Trim()
        Dim Fr As New FrmTreeCost
        Fr.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Fr.ShowDialog()
        If Fr.ReturnedNo <> 0 Then
            TreeCostID.Text = Fr.ReturnedNo
            TreeCostName.Text = Fr.ReturnedName
            TreeCostName.Text.Trim()
        End If
        Fr.Dispose()
    End Sub
    ''' <summary>
    ''' Clears the cost-center ID with its name under the same key rules as the other pickers.
    ''' </summary>
    Private Sub TreeCostName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeCostName.KeyDown
        If e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                TreeCostName.Text = ""
                TreeCostID.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same delete-click consumption and non-standard-mode rule as the other pickers.
    ''' </summary>
    Private Sub TreeCostName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Lists only the direct children of the account stored in `TreeDr("TreeID_Mandob")`; its
    ''' number is converted and written into the `WHERE` clause. The cost-center ID and the
    ''' `TreeType` grouping are passed the same way as for `TreeName`.
    ''' </summary>
    Private Sub TreeName_Mandob_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName_Mandob.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_Mandob_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim Fr As New FrmSearchTree
        Fr.SQLConditional = "WHERE TreeParentID=" & OBJ.ToDec(TreeDr("TreeID_Mandob"), Nothing)
        Fr.ChildOnly = False
        Fr.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing)

        If ProgDr("TreeType") = 1 Then
            Fr.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        Fr.ShowDialog()
        ' A `TreeID` of 0 means the dialog was closed without a choice, so the current account
        ' stays.
        If Fr.TreeID <> 0 Then
            TreeID_Mandob.Text = Fr.TreeID
            TreeName_Mandob.Text = Fr.TreeName
        End If
        Fr.Dispose()
    End Sub

#End Region

End Class
