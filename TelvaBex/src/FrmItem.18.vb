' Manages two child lists of the current item: commission rows edited in the ItemNisba grid, and
' one gift record edited through the gift text fields. A commission row gets its account only from
' the FrmSearchTree dialog. On save, every row is checked first, then a normalized copy of the
' table goes to SilaInventoryAtomicOperations and FillItemNisba reloads the grid. Gift editing
' picks an item with TempFrmSearchItem, reads its name and any gift quantity already stored, then
' saves or deletes through the same atomic operations and reloads with FillItemGift. Each change
' first passes AllowItemChildMutation, and both dialogs drop their result if the item or
' connection changed while they were open.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports Microsoft.VisualBasic.ApplicationServices

Imports System.Resources

Imports DevExpress.Data.Helpers
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports System.Web

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns the row the focused account pick should be written into. If the grid has no table,
    ''' an empty one is bound first. If no data row has focus (negative handle), a new row stamped
    ''' with the current ItemID is appended and focused, so a pick made on an empty grid still gets
    ''' a row.
    ''' </summary>
    Private Function GetFocusedItemNisbaDataRow() As DataRow
        Dim tbl As DataTable = TryCast(GridControlItemNisba.DataSource, DataTable)
        If IsNothing(tbl) Then
            tbl = GetEmptyItemNisbaTable()
            GridControlItemNisba.DataSource = tbl
        End If

        ' Posts any open editor and pending row edit before the focused handle is read, so a
        ' half-typed row is treated as a real row.
        GridViewItemNisba.CloseEditor()
        GridViewItemNisba.UpdateCurrentRow()

        If GridViewItemNisba.FocusedRowHandle >= 0 Then
            Dim rowView As DataRowView = TryCast(GridViewItemNisba.GetRow(GridViewItemNisba.FocusedRowHandle), DataRowView)
            If Not IsNothing(rowView) Then Return rowView.Row
        End If

        Dim newRow As DataRow = tbl.NewRow()
        newRow("ItemID") = OBJ.ToDec(ItemID.Text, Nothing)
        tbl.Rows.Add(newRow)
        ' Count-1 is the appended row's index in the data source, which GetRowHandle turns into a
        ' grid handle; the two differ when the grid is sorted or grouped.
        GridViewItemNisba.FocusedRowHandle = GridViewItemNisba.GetRowHandle(tbl.DefaultView.Count - 1)
        Return newRow
    End Function

    ''' <summary>
    ''' Snapshots the item ID and connection string before the modal tree dialog, reusing the dialog
    ''' unless it was disposed. Afterwards it writes the chosen account into the focused or new row
    ''' and moves focus to the value column.
    ''' </summary>
    Private Sub SearchItemNisbaTree()
        Dim currentItemID As Object = OBJ.ToDec(ItemID.Text, Nothing)
        Dim currentItemSource As String = Me.ItemMasterConnectionString

        If IsNothing(TempFrmSearchTreeItemNisba) OrElse TempFrmSearchTreeItemNisba.IsDisposed Then
            TempFrmSearchTreeItemNisba = New FrmSearchTree
        End If
        TempFrmSearchTreeItemNisba.PrepareForDialog(Nothing)
        TempFrmSearchTreeItemNisba.SQLConditional = ""
        TempFrmSearchTreeItemNisba.ChildOnly = False
        ' With the program setting TreeType = 1, the dialog's list is grouped by tree type.
        If ProgDr("TreeType") = 1 Then
            TempFrmSearchTreeItemNisba.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        TempFrmSearchTreeItemNisba.RememberStateKey = "FrmItem|TreeNisba"
        TempFrmSearchTreeItemNisba.ShowDialog()

        ' TreeID 0 means nothing was chosen. The pick is also dropped if the form moved to another
        ' item or data source while the dialog was open, so an account never lands on the wrong
        ' item.
        If TempFrmSearchTreeItemNisba.TreeID = 0 OrElse currentItemID <> OBJ.ToDec(ItemID.Text, Nothing) OrElse currentItemSource <> Me.ItemMasterConnectionString Then Exit Sub

        Dim row As DataRow = GetFocusedItemNisbaDataRow()
        SetItemNisbaAccount(row, TempFrmSearchTreeItemNisba.TreeID, TempFrmSearchTreeItemNisba.TreeName)
        GridViewItemNisba.RefreshData()
        GridViewItemNisba.FocusedColumn = colItemNisbaQema
        GridViewItemNisba.UpdateCurrentRow()
    End Sub

    ''' <summary>
    ''' Needs a saved item (ItemID not 0) and edit permission. The first loop only validates, so one
    ''' bad row stops the whole save before anything is written. Rows with neither account nor value
    ''' are skipped as blank. Example: a row with TreeID 5 and value "0%" becomes "0" after removing
    ''' %, parses to 0, and is rejected.
    ''' </summary>
    Private Sub BtnSaveItemNisba_Click(sender As Object, e As EventArgs)
        If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then Exit Sub
        If Not AllowItemChildMutation(False) Then Exit Sub

        EnsureItemNisbaSchema()
        GridViewItemNisba.CloseEditor()
        GridViewItemNisba.UpdateCurrentRow()

        Dim tbl As DataTable = TryCast(GridControlItemNisba.DataSource, DataTable)
        If IsNothing(tbl) Then Exit Sub

        For Each row As DataRow In tbl.Rows
            If row.RowState = DataRowState.Deleted Then Continue For

            Dim treeID As Object = OBJ.ToDec(row("TreeID"), Nothing)
            Dim qema As String = FormatItemNisbaQema(row("ItemNisbaQema").ToString)
            If treeID = 0 AndAlso qema.Trim = "" Then Continue For

            If treeID = 0 Then
                XtraMessageBox.Show("الرجـاء إختـيار حساب نسبة الصنف", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                XtraTabControl1.SelectedTabPage = XtraTabPageItemNisba
                Exit Sub
            End If
            If qema.Trim = "" OrElse OBJ.ToDec(qema.Replace("%", ""), Nothing) = 0 Then
                XtraMessageBox.Show("الرجـاء إدخال قيمة أو نسبة صحيحة للصنف", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                XtraTabControl1.SelectedTabPage = XtraTabPageItemNisba
                Exit Sub
            End If
        Next

        ' Clone copies only the schema. Rows marked deleted are left out, and each copied value is
        ' normalized again, so the save gets the grid's current rows in stored form.
        Try
            Dim tempTbl As DataTable = tbl.Clone
            For Each row As DataRow In tbl.Rows
                If row.RowState = DataRowState.Deleted Then Continue For

                Dim newRow As DataRow = tempTbl.NewRow
                newRow.ItemArray = row.ItemArray
                newRow("ItemNisbaQema") = FormatItemNisbaQema(Convert.ToString(row("ItemNisbaQema")))
                tempTbl.Rows.Add(newRow)
            Next
            ' When the kind feature is on, the overload that also saves the row kind is used.
            If ItemNisbaKindEnabled() Then
                SilaInventoryAtomicOperations.SaveItemCommissionsWithKind(Me.ItemMasterConnectionString, OBJ.ToDec(ItemID.Text, Nothing), tempTbl, Nothing)
            Else
                SilaInventoryAtomicOperations.SaveItemCommissions(Me.ItemMasterConnectionString, OBJ.ToDec(ItemID.Text, Nothing), tempTbl, Nothing)
            End If
        Catch ex As Exception
            ' On failure the edited grid is left untouched so the user can correct and retry; only
            ' success reloads from the database.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("لم يتم حفظ عمولات الصنف.", ex, "FrmItem.BtnSaveItemNisba_Click", Me, "لم يتم حفظ عمولات الصنف: " & ex.Message, MessageBoxIcon.Error, "")
            Exit Sub
        End Try

        RunItemRefreshWithoutWaiting(FillItemNisba(""))
    End Sub

    ''' <summary>
    ''' Opens the account search only when the double-click lands on a row or cell and the
    ''' account-name column has focus.
    ''' </summary>
    Private Sub GridViewItemNisba_DoubleClick(sender As Object, e As EventArgs) Handles GridViewItemNisba.DoubleClick
        Dim ea As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = TryCast(sender, GridView).CalcHitInfo(ea.Location)
        If info.InRow OrElse info.InRowCell Then
            If GridViewItemNisba.FocusedColumn.Name = colTreeNameItemNisba.Name Then SearchItemNisbaTree()
        End If
    End Sub

    ''' <summary>
    ''' Delete removes rows only in the grid; nothing is written until the save button. Enter, Up
    ''' and Down on the account column open the search instead of moving the focus.
    ''' </summary>
    Private Sub GridViewItemNisba_KeyDown(sender As Object, e As KeyEventArgs) Handles GridViewItemNisba.KeyDown
        If e.KeyCode = Keys.Delete Then
            DeleteSelectedItemNisbaRows()
            e.Handled = True
            Exit Sub
        End If
        If Not IsNothing(GridViewItemNisba.FocusedColumn) AndAlso GridViewItemNisba.FocusedColumn.Name = colTreeNameItemNisba.Name AndAlso (e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down) Then
            SearchItemNisbaTree()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Any printable key on the account column is swallowed and opens the search, so the account
    ''' name can only be set through the dialog.
    ''' </summary>
    Private Sub GridViewItemNisba_KeyPress(sender As Object, e As KeyPressEventArgs) Handles GridViewItemNisba.KeyPress
        If Not IsNothing(GridViewItemNisba.FocusedColumn) AndAlso GridViewItemNisba.FocusedColumn.Name = colTreeNameItemNisba.Name AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
            SearchItemNisbaTree()
        End If
    End Sub

    ''' <summary>
    ''' Blocks the editor on the two cut columns whenever ItemNisbaCutCellEditable rejects the cell.
    ''' </summary>
    Private Sub GridViewItemNisba_ShowingEditor(sender As Object, e As ComponentModel.CancelEventArgs) Handles GridViewItemNisba.ShowingEditor
        If GridViewItemNisba.FocusedColumn Is colItemNisbaCutUnit OrElse GridViewItemNisba.FocusedColumn Is colItemNisbaCutEdges Then
            If Not ItemNisbaCutCellEditable(GridViewItemNisba.FocusedRowHandle, GridViewItemNisba.FocusedColumn) Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A cut cell is editable only if the cut feature is on, the row kind is 1 and the value is not
    ''' a percentage. CutEdges also needs CutUnit to be 0. Example: kind 1, value "15", CutUnit 2
    ''' makes CutUnit editable and CutEdges locked; value "15%" locks both.
    ''' </summary>
    Private Function ItemNisbaCutCellEditable(ByVal rowHandle As Integer, ByVal column As DevExpress.XtraGrid.Columns.GridColumn) As Boolean
        If Not ItemNisbaCutColumnsEnabled() Then Return False
        If OBJ.ToDec(GridViewItemNisba.GetRowCellValue(rowHandle, colItemNisbaKind), Nothing) <> 1 Then Return False
        If Convert.ToString(GridViewItemNisba.GetRowCellValue(rowHandle, colItemNisbaQema)).Trim.EndsWith("%", StringComparison.Ordinal) Then Return False
        If column Is colItemNisbaCutEdges Then Return OBJ.ToDec(GridViewItemNisba.GetRowCellValue(rowHandle, colItemNisbaCutUnit), Nothing) = 0
        Return True
    End Function

    Private Sub GridViewItemNisba_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles GridViewItemNisba.RowCellStyle
        ' Applies the same rule so locked cut cells look disabled. The handle check skips group
        ' and new-item rows.
        If (e.Column Is colItemNisbaCutUnit OrElse e.Column Is colItemNisbaCutEdges) AndAlso e.RowHandle >= 0 AndAlso Not ItemNisbaCutCellEditable(e.RowHandle, e.Column) Then
            e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.DisabledTextColor
            e.Appearance.Options.UseForeColor = True
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected rows, or the focused row when none are selected. Handles are sorted and
    ''' walked from highest to lowest because deleting a row drops it from the view, which would
    ''' shift the handles of rows after it. Negative handles (group or new-item rows) are skipped.
    ''' </summary>
    Private Sub DeleteSelectedItemNisbaRows()
        GridViewItemNisba.CloseEditor()
        GridViewItemNisba.UpdateCurrentRow()
        Dim [handles] As Integer() = GridViewItemNisba.GetSelectedRows
        If IsNothing([handles]) OrElse [handles].Length = 0 Then [handles] = {GridViewItemNisba.FocusedRowHandle}
        Array.Sort([handles])
        For i As Integer = [handles].Length - 1 To 0 Step -1
            If [handles](i) < 0 Then Continue For
            Dim rowView As DataRowView = TryCast(GridViewItemNisba.GetRow([handles](i)), DataRowView)
            If Not IsNothing(rowView) Then rowView.Row.Delete()
        Next
        GridViewItemNisba.RefreshData()
    End Sub

    Private Sub RepositoryItemButtonEditItemNisbaTree_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemButtonEditItemNisbaTree.ButtonClick
        SearchItemNisbaTree()
    End Sub

    Private Sub GridViewItemNisba_RowCellClick(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellClickEventArgs) Handles GridViewItemNisba.RowCellClick
        If e.Column.Name = colTreeNameItemNisba.Name AndAlso e.Button = MouseButtons.Left Then
            SearchItemNisbaTree()
        End If
    End Sub

    ''' <summary>
    ''' Normalizes the value as soon as its editor closes, so the grid shows the same form that save
    ''' would store.
    ''' </summary>
    Private Sub GridViewItemNisba_ValidatingEditor(sender As Object, e As DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs) Handles GridViewItemNisba.ValidatingEditor
        If GridViewItemNisba.FocusedColumn.Name = colItemNisbaQema.Name AndAlso Not IsNothing(e.Value) Then
            e.Value = FormatItemNisbaQema(e.Value.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Works only on a saved item. The guard built here is checked after the dialog and again after
    ''' the query, so a pick is discarded if the form has since moved on. It holds only while
    ''' OBJ.SQLconn's connection string equals ItemMasterConnectionString.
    ''' </summary>
    Private Sub BtnSearchItemGift_Click(sender As Object, e As EventArgs) Handles BtnSearchItemGift.Click
        If OBJ.ToDec(Me.ItemID.Text, Nothing) = 0 Then Exit Sub
        Dim currentItemSource As String = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        Dim canCaptureSelection = VelratoItemPickerEditorSupport.CaptureSelectionGuard(ItemNameGift, Function() currentItemSource = Me.ItemMasterConnectionString, ItemID, ItemIDGift, IDNumberGift)


        ' The dialog's ItemID is reset to 0 so a cancelled dialog leaves 0, which ends the
        ' handler.
        TempFrmSearchItem.ItemID = 0
        TempFrmSearchItem.RememberStateKey = "FrmItem"
        TempFrmSearchItem.ShowDialog()

        If Not canCaptureSelection() Then Exit Sub
        Dim AAA As Long = TempFrmSearchItem.ItemID
        If AAA = 0 Then Exit Sub
        ' Reads the picked item's name together with the first gift quantity already stored for
        ' the current item. That quantity column comes back null when none exists.
        Dim Aquery As String = "SELECT ItemID AS ItemIDGift, ItemName AS ItemNameGift, " _
                             & "(SELECT TOP(1) ItemKmiaToGift FROM TblItemGift WHERE ItemID=" & OBJ.ToDec(Me.ItemID.Text, Nothing) & ") AS ItemKmiaToGift " _
                             & "FROM TblItem a WHERE ItemID=" & AAA
        Dim rs As DataTable
        Try
            rs = OBJ.GetDataTable(Aquery)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.BtnSearchItemGift_Click", Me, ex.Message, MessageBoxIcon.Error, "")
            Exit Sub
        End Try

        ' An empty result leaves the earlier gift fields unchanged and only warns.
        If rs Is Nothing OrElse rs.Rows.Count = 0 Then
            XtraMessageBox.Show("تعذر قراءة صنف الهدية؛ بقي الاختيار السابق كما هو.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim itemGiftName As String = Convert.ToString(rs.Rows(0)("ItemNameGift"))
        Dim itemGiftQema As String = Convert.ToString(rs.Rows(0)("ItemKmiaToGift"))
        If String.IsNullOrWhiteSpace(itemGiftName) Then Exit Sub
        If Not canCaptureSelection() Then Exit Sub

        ItemIDGift.Text = AAA.ToString
        ItemNameGift.Text = itemGiftName
        Me.ItemKmiaToGift.Text = itemGiftQema
        ' Tag keeps the quantity that was read. If it is 0 or missing, the quantity field is
        ' cleared and unlocked for input. Otherwise it stays read-only at the stored value and
        ' focus moves to the gift quantity.
        Me.ItemKmiaToGift.Tag = Me.ItemKmiaToGift.Text
        If OBJ.ToDec(Me.ItemKmiaToGift.Tag, Nothing) = 0 Then
            Me.ItemKmiaToGift.ReadOnly = False
            Me.ItemKmiaToGift.Text = ""
            Me.ItemKmiaToGift.Select()
        Else
            Me.ItemKmiaToGift.ReadOnly = True
            Me.ItemKmiaToGift.Text = Me.ItemKmiaToGift.Tag
            Me.ItemKmiaGift.Select()
        End If
    End Sub

    ''' <summary>
    ''' Enter in the gift name runs the search, but only while the name field and search button are
    ''' usable.
    ''' </summary>
    Private Sub ItemNameGift_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemNameGift.KeyDown
        If ItemNameGift.Enabled AndAlso Not ItemNameGift.Properties.ReadOnly AndAlso BtnSearchItemGift.Enabled AndAlso e.KeyCode = Keys.Enter Then
            BtnSearchItemGift_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' All three numbers (gift item, both quantities) must be non-zero, or nothing happens. flage
    ''' is True when IDNumberGift is 0, meaning a new gift row.
    ''' </summary>
    Private Sub BtnSaveGift_Click(sender As Object, e As EventArgs) Handles BtnSaveGift.Click
        If OBJ.ToDec(ItemIDGift.Text, Nothing) = 0 Or OBJ.ToDec(Me.ItemKmiaToGift.Text, Nothing) = 0 Or OBJ.ToDec(Me.ItemKmiaGift.Text, Nothing) = 0 Then Exit Sub
        If Not AllowItemChildMutation(False) Then Exit Sub

        Dim flage = OBJ.ToDec(IDNumberGift.Text, Nothing) = 0
        ' Only edits of an existing row ask for confirmation, and only when called with event
        ' arguments; a call with e = Nothing saves without asking.
        If Not flage AndAlso e IsNot Nothing Then
            If XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then Exit Sub
        End If

        Dim newRowID As Long
        Try
            newRowID = SilaInventoryAtomicOperations.SaveItemGift(Me.ItemMasterConnectionString, OBJ.ToDec(Me.ItemID.Text, Nothing), OBJ.ToDec(Me.IDNumberGift.Text, Nothing), OBJ.ToDec(Me.ItemIDGift.Text, Nothing), OBJ.ToDec(Me.ItemKmiaToGift.Text, Nothing), OBJ.ToDec(Me.ItemKmiaGift.Text, Nothing), Nothing)
            ' The returned row ID is written back so the next save on this form updates that row
            ' instead of adding another.
            Me.IDNumberGift.Text = newRowID.ToString
            SetUserHistory(0, 0, If(flage, "إضافة صنف الهدية", "تعديل صنف الهدية"), _
                           "الصنف: " & Me.ItemID.Text & "، سطر الهدية: " & newRowID & "، الهدية: " & Me.ItemNameGift.Text)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر حفظ الهدية.", ex, "FrmItem.BtnSaveGift_Click", Me, "تعذر حفظ الهدية: " & ex.Message, MessageBoxIcon.Error, "")
            Exit Sub
        End Try

        RunItemRefreshWithoutWaiting(FillItemGift(""))
        ItemNameGift.Select()
    End Sub

    ''' <summary>
    ''' With no gift item chosen, the fields are just reset through a reload. Otherwise, after
    ''' confirmation, the row identified by IDNumberGift is deleted.
    ''' </summary>
    Private Sub BtnDeleteGift_Click(sender As Object, e As EventArgs) Handles BtnDeleteGift.Click
        If Not AllowItemChildMutation(True) Then Exit Sub

        If OBJ.ToDec(ItemIDGift.Text, Nothing) = 0 Then RunItemRefreshWithoutWaiting(FillItemGift("")) : Exit Sub
        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then Exit Sub
        Try
            SilaInventoryAtomicOperations.DeleteItemGift(Me.ItemMasterConnectionString, OBJ.ToDec(Me.ItemID.Text, Nothing), OBJ.ToDec(Me.IDNumberGift.Text, Nothing), Nothing)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر حذف الهدية.", ex, "FrmItem.BtnDeleteGift_Click", Me, "تعذر حذف الهدية: " & ex.Message, MessageBoxIcon.Error, "")
            Exit Sub
        End Try

        ' Logged only after the delete succeeded; the failure path returns before this.
        SetUserHistory(0, 0, "حذف صنف الهدية", "حذف صنف الهدية: [ " & Me.ItemNameGift.Text & " ]  عند الساعة: " & Now & " ")
        RunItemRefreshWithoutWaiting(FillItemGift(""))
        ItemNameGift.Select()
    End Sub

    ''' <summary>
    ''' Reloading the gift list resets the fields for entering a new gift.
    ''' </summary>
    Private Sub BtnGiftNew_Click(sender As Object, e As EventArgs) Handles BtnGiftNew.Click
        RunItemRefreshWithoutWaiting(FillItemGift(""))
    End Sub

    ''' <summary>
    ''' Loads the double-clicked gift row into the fields. They are cleared first so no value from a
    ''' previous gift remains if the read does not fill them all.
    ''' </summary>
    Private Sub GridView7_DoubleClick(sender As Object, e As EventArgs) Handles GridView7.DoubleClick
        Dim ea As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = TryCast(sender, GridView).CalcHitInfo(ea.Location)
        If info.InRow OrElse info.InRowCell Then
            If OBJ.ToDec(GridView7.GetFocusedRowCellDisplayText(colIDNumberGift), Nothing) <> 0 Then
                Dim Number As Object = OBJ.ToDec(GridView7.GetFocusedRowCellDisplayText(colIDNumberGift), Nothing)

                Me.ItemKmiaToGift.Text = ""
                Me.ItemIDGift.Text = ""
                Me.ItemNameGift.Text = ""
                Me.ItemKmiaGift.Text = ""

                ' The aliases give the columns the names of the gift fields (IDNumberGift,
                ' ItemNameGift), and the gift item's name comes from TblItem.
                Dim Query As String = "SELECT *, a.IDNumber AS IDNumberGift, (SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=a.ItemIDGift) AS ItemNameGift " & _
                                      "FROM TblItemGift a WHERE IDNumber=" & Number

                ' A non-empty ERR means the read failed. The message asks the user to reread the
                ' record before retrying, and focus still moves on.
                ERR = OBJ.GetDataRowByQuery(Query, XtraTabPageGift)
                If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmItem.GridView7_DoubleClick", Me, MessageBoxIcon.Error)
                UnitName.Select()
            End If
        End If
    End Sub

End Class
