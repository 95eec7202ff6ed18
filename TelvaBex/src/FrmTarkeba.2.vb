' Code-behind for a form that edits a product's recipe: a list of components with their quantities
' and line costs, saved as a whole for one product. BtnNew_Click sets up an empty, schema-only
' grid table, and each component row is then recalculated from the product's requested quantity,
' giving per-row quantities and costs that RecalculateAllComponentsAndTotals adds up into a
' template total and a per-piece cost. The _recalculatingTarkeba flag stops recalculation passes
' from nesting. Save, delete and the template expense editor each check the user's permission
' first. Focus changes and Enter transitions are posted with BeginInvoke so they run after the
' current event finishes.
Imports DevExpress.XtraEditors
Imports ZaldaTor

Partial Public Class FrmTarkeba
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub EnsureItemPickerEditors()
        ' The picker runs the search only when BtnSearch is enabled, and uses
        ' ClearRecipeItemPicker as its clear action.
        VelratoItemPickerEditorSupport.Attach(
            MontajName,
            Sub() If BtnSearch.Enabled Then btn_Search_Click(BtnSearch, EventArgs.Empty),
            AddressOf ClearRecipeItemPicker)
    End Sub

    Private Sub ClearRecipeItemPicker()
        ' Clearing is skipped while searching is disabled or a lookup is opening, so a lookup that
        ' is appearing does not wipe the loaded recipe.
        If Not BtnSearch.Enabled OrElse _lookupOpening Then Return

        ' Clone keeps the columns but drops every row, so the grid empties without losing its
        ' schema; a Nothing table is replaced by a new, columnless one that EnsureCostColumns then
        ' fills in.
        GridDt_1 = If(GridDt_1 Is Nothing, New DataTable, GridDt_1.Clone)
        EnsureCostColumns(GridDt_1)
        GridControl1.DataSource = GridDt_1

        MontajID.EditValue = Nothing
        MontajName.EditValue = Nothing
        MontajUnitID.EditValue = Nothing
        MontajUnitName.EditValue = Nothing
        MontajUnitKmia.EditValue = Nothing
        MontajItemKmia.EditValue = Nothing
        MontajKmia.EditValue = Nothing
        TempDufultUnity = ""
        lbl_kmia.Text = "الكمية الكلية"
        RecalculateAllComponentsAndTotals()

        MontajName.Select()
    End Sub

    Private Sub InitializeTemplateExpenseButton()
        ' This runs once; later calls return early, so the Click handler is never attached twice.
        If _templateExpenseButton IsNot Nothing Then Return
        _templateExpenseButton = BtnTemplateExpenseLines
        ' The button shows only when ProgDr is present and its TreeJardType is 1.
        _templateExpenseButton.Visible = ProgDr IsNot Nothing AndAlso OBJ.ToDec(ProgDr("TreeJardType")) = 1
        AddHandler _templateExpenseButton.Click, AddressOf EditTemplateExpenseLines
    End Sub

    Private Sub EditTemplateExpenseLines(sender As Object, e As EventArgs)
        If Not FrmItem.IsItemChildMutationAllowed(VelratoWorkspaceAuthorizationService.CurrentUserNumber(), UserDr, False) Then
            XtraMessageBox.Show(Me, "ليس لديك صلاحية تنفيذ العملية.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim productId As Long = OBJ.ToDec(MontajID.Text)
        If productId <= 0L Then
            XtraMessageBox.Show(Me, "اختر المنتج أولاً.", "بنود صرف القالب", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Try
            Dim connectionString As String = OBJ.SQLconn.ConnectionString
            ' templateLines is kept as loaded, and SaveTemplate gets both it and the edited lines.
            Dim templateLines As List(Of VelratoInvoiceExpenseLine) = VelratoInvoiceExpenseService.LoadTemplate(connectionString, productId)
            Using editor As New FrmInvoiceExpenseEditor(connectionString, templateLines, True)
                If editor.ShowDialog(Me) <> DialogResult.OK Then Return
                ' If the selected product or the connection changed while the editor was open, the
                ' edits are dropped and nothing is saved.
                If productId <> OBJ.ToDec(MontajID.Text) OrElse Not String.Equals(connectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
                    Return
                End If

                VelratoInvoiceExpenseService.SaveTemplate(
                    connectionString,
                    productId,
                    editor.ExpenseLines,
                    templateLines)

                ' A failure to record user history is swallowed, so it cannot turn a completed
                ' template save into a reported error.
                Try
                    SetUserHistory(0, 0, "تعديل بنود صرف قالب التصنيع", "حفظ بنود صرف قالب المنتج رقم " & productId.ToString())
                Catch
                End Try
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmTarkeba.EditTemplateExpenseLines", Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the three cost columns as Decimal only if they are missing, so calling it again on the
    ''' same table does nothing.
    ''' </summary>
    Private Sub EnsureCostColumns(table As DataTable)
        If table Is Nothing Then Return
        If Not table.Columns.Contains("CardItemCost") Then table.Columns.Add("CardItemCost", GetType(Decimal))
        If Not table.Columns.Contains("ComponentUnitKmia") Then table.Columns.Add("ComponentUnitKmia", GetType(Decimal))
        If Not table.Columns.Contains("TarkebaItemCost") Then table.Columns.Add("TarkebaItemCost", GetType(Decimal))
    End Sub

    Private Function GetComponentRow(rowHandle As Integer) As DataRow
        ' A handle whose row is not a DataRowView yields Nothing instead of throwing.
        Dim rowView As DataRowView = TryCast(GridView1.GetRow(rowHandle), DataRowView)
        If rowView Is Nothing Then Return Nothing
        Return rowView.Row
    End Function

    ''' <summary>
    ''' Searches the view's current rows by reference and returns -1 if the row is Nothing or is not
    ''' among them.
    ''' </summary>
    Private Function FindComponentRowHandle(row As DataRow) As Integer
        If row Is Nothing Then Return -1
        For rowHandle As Integer = 0 To GridView1.RowCount - 1
            If ReferenceEquals(GetComponentRow(rowHandle), row) Then Return rowHandle
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The quantity typed for the whole batch is divided by the product's requested quantity to get
    ''' the amount per product. For example, EnterKmia 6 with MontajItemKmia 3 gives ItemKmia 2, and
    ''' with ComponentUnitKmia 12, Kmia becomes 24.
    ''' </summary>
    Private Sub RecalculateComponentRow(row As DataRow, Optional normalizeEnteredQuantity As Boolean = False)
        If row Is Nothing OrElse row.RowState = DataRowState.Deleted Then Return
        EnsureCostColumns(row.Table)

        Dim enteredQuantity = OBJ.ToDec(row("EnterKmia"))
        ' With normalization on, a zero or negative entered quantity is raised to 1 and written
        ' back to the row.
        If normalizeEnteredQuantity AndAlso enteredQuantity <= 0D Then
            enteredQuantity = 1D
            row("EnterKmia") = enteredQuantity
        End If

        Dim requestedProductQuantity = OBJ.ToDec(MontajItemKmia.Text)
        Dim componentUnitQuantity = OBJ.ToDec(row("ComponentUnitKmia"))
        Dim componentQuantity As Decimal = 0D
        ' A requested quantity of zero or less leaves the per-product quantity at 0 rather than
        ' dividing by it.
        If requestedProductQuantity > 0D Then
            componentQuantity = enteredQuantity / requestedProductQuantity
        End If

        row("ItemKmia") = componentQuantity
        row("Kmia") = componentQuantity * componentUnitQuantity
        row("TarkebaItemCost") = FrmTarkebaCostCalculator.CalculateLineCost(
            OBJ.ToDec(row("CardItemCost")),
            enteredQuantity,
            componentUnitQuantity)
    End Sub

    Private Sub RecalculateComponentRowAndTotals(row As DataRow, Optional normalizeEnteredQuantity As Boolean = False)
        If row Is Nothing OrElse row.RowState = DataRowState.Deleted Then Return

        ' While the flag is set, any call into RecalculateAllComponentsAndTotals returns at once,
        ' so the writes below cannot start a nested full pass; the flag is cleared before the
        ' deliberate full pass that follows.
        _recalculatingTarkeba = True
        Try
            RecalculateComponentRow(row, normalizeEnteredQuantity)
        Finally
            _recalculatingTarkeba = False
        End Try

        RecalculateAllComponentsAndTotals()
    End Sub

    Private Sub RecalculateAllComponentsAndTotals()
        ' A pass that is already running, or a single-row update in progress, makes this call a
        ' no-op.
        If _recalculatingTarkeba Then Return

        _recalculatingTarkeba = True
        Try
            EnsureCostColumns(GridDt_1)
            Dim rowCosts As New List(Of Decimal)
            If GridDt_1 IsNot Nothing Then
                For Each row As DataRow In GridDt_1.Rows
                    ' Deleted rows are skipped, because reading their fields would throw and they
                    ' must not count toward the total.
                    If row.RowState = DataRowState.Deleted Then Continue For
                    RecalculateComponentRow(row)
                    rowCosts.Add(OBJ.ToDec(row("TarkebaItemCost")))
                Next
            End If

            Dim templateTotal = FrmTarkebaCostCalculator.CalculateTemplateTotal(rowCosts)
            ' The piece cost comes from the template total and the total quantity in MontajKmia;
            ' both results are shown with three decimals.
            Dim pieceCost = FrmTarkebaCostCalculator.CalculatePieceCost(
                templateTotal,
                OBJ.ToDec(MontajKmia.Text))
            TarkebaTotalCost.Text = OBJ.ToDec(templateTotal, "n3")
            TarkebaPieceCost.Text = OBJ.ToDec(pieceCost, "n3")
            ' Values were written straight into the DataTable, so the grid is refreshed to show
            ' them.
            GridControl1.RefreshDataSource()
        Finally
            _recalculatingTarkeba = False
        End Try
    End Sub

    Private Sub FocusProductNameDeferred()
        ' BeginInvoke needs a live window handle, so nothing is posted once the form is disposed
        ' or being disposed.
        If IsDisposed OrElse Disposing Then Return
        BeginInvoke(New MethodInvoker(
            Sub()
                MontajName.Focus()
                MontajName.SelectAll()
            End Sub))
    End Sub

    Private Sub FocusProductQuantityDeferred()
        If IsDisposed OrElse Disposing Then Return
        BeginInvoke(New MethodInvoker(
            Sub()
                MontajItemKmia.Focus()
                MontajItemKmia.SelectAll()
            End Sub))
    End Sub

    Private Sub FocusComponentQuantityDeferred(row As DataRow)
        ' The row is checked again inside the posted call, because it may be deleted before the
        ' call runs.
        If row Is Nothing OrElse row.RowState = DataRowState.Deleted OrElse IsDisposed OrElse Disposing Then Return
        BeginInvoke(New MethodInvoker(
            Sub()
                If row.RowState = DataRowState.Deleted Then Return
            End Sub))
    End Sub

    Private Sub QueueEnterAction(action As Action)
        ' Only one Enter action can be pending at a time, and none is queued while a lookup is
        ' opening.
        If action Is Nothing OrElse _enterTransitionPending OrElse _lookupOpening Then Return
        _enterTransitionPending = True
        BeginInvoke(New MethodInvoker(
            Sub()
                ' The pending flag is cleared before the action runs, so the action can queue the
                ' next step itself.
                _enterTransitionPending = False
                action()
            End Sub))
    End Sub

    Private Sub Frm_tarkeba_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The picker and the button are wired before BtnNew_Click resets the form, so the first
        ' empty state already shows the final layout.
        EnsureItemPickerEditors()
        InitializeTemplateExpenseButton()
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click

        If Not FrmItem.IsItemChildMutationAllowed(VelratoWorkspaceAuthorizationService.CurrentUserNumber(), UserDr, False) Then
            XtraMessageBox.Show("ليس لديك صلاحية تنفيذ العملية.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Nothing is saved when no product is selected; the method just returns.
        If OBJ.ToDec(MontajID.Text) <> 0 Then

            If OBJ.ToDec(MontajUnitID.Text) = 0 OrElse OBJ.ToDec(MontajUnitKmia.Text) <= 0D Then
                XtraMessageBox.Show("عذراً... يجب اختيار وحدة صحيحة للمنتج أولاً", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                MontajUnitName.Focus()
                Exit Sub
            End If

            If OBJ.ToDec(MontajKmia.Text) <= 0D Then
                XtraMessageBox.Show("عذراً... يجب إدخال كمية كلية أكبر من صفر", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                FocusProductQuantityDeferred()
                Exit Sub
            End If

            ' The open cell editor is posted and the current row committed first, so the value
            ' just typed is included in the recalculation and the save.
            GridView1.PostEditor()
            GridView1.UpdateCurrentRow()
            RecalculateAllComponentsAndTotals()

            If GridView1.RowCount = 0 Then
                XtraMessageBox.Show("عذراً... يجب إضافة تركيبة للمنتج أولاً", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' The overwrite prompt appears only when a recipe already exists and e is not Nothing,
            ' so calls with Nothing for e save without asking.
            If OBJ.CheckRecordExsist("SELECT MontajID FROM TblTarkeba WHERE MontajID=" & OBJ.ToDec(MontajID.Text)) AndAlso IsNothing(e) <> True Then
                If XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    Exit Sub
                End If
            End If

            ' Each non-deleted row is stamped with the form's total quantity and product unit
            ' before the table is handed to SaveRecipe.
            For i As Integer = 0 To GridDt_1.Rows.Count - 1

                If GridDt_1.Rows(i).RowState = DataRowState.Deleted Then Continue For
                GridDt_1.Rows(i)("MontajKmia") = OBJ.ToDec(MontajKmia.Text)
                GridDt_1.Rows(i)("MontajUnitID") = OBJ.ToDec(MontajUnitID.Text)

            Next

            Dim operationId = SaveStatus.BeginOperation()
            Try
                SilaInventoryAtomicOperations.SaveRecipe(OBJ.SQLconn.ConnectionString, OBJ.ToDec(MontajID.Text), OBJ.ToDec(MontajUnitID.Text), OBJ.ToDec(MontajKmia.Text), GridDt_1, Nothing)
                ' ERR is cleared on success, so the check below only reflects this save attempt.
                ERR = ""
            Catch ex As Exception
                ERR = ex.Message
            End Try

            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في حفظ القالب " & vbCrLf & ERR, "FrmTarkeba.BtnSave_Click", Me, MessageBoxIcon.Warning)
                Exit Sub
            Else
                SaveStatus.ReportSaved(operationId, "تم الحفظ")
            End If

        End If
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' Unlike save, the permission check here passes True as its last argument.
        If Not FrmItem.IsItemChildMutationAllowed(VelratoWorkspaceAuthorizationService.CurrentUserNumber(), UserDr, True) Then
            XtraMessageBox.Show("ليس لديك صلاحية تنفيذ العملية.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If OBJ.ToDec(MontajID.Text) <> 0 Then

            ' The DELETE runs only when a recipe exists for the product, but the form is reset in
            ' either case as long as a product was selected.
            If OBJ.CheckRecordExsist("SELECT MontajID FROM TblTarkeba WHERE MontajID=" & OBJ.ToDec(MontajID.Text)) Then

                If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    Exit Sub
                End If

                ERR = OBJ.SqlCommand("DELETE FROM TblTarkeba WHERE MontajID=" & OBJ.ToDec(MontajID.Text), False)

                If Not String.IsNullOrWhiteSpace(ERR) Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmTarkeba.BtnDelete_Click", Me, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            BtnNew_Click(Nothing, Nothing)

        End If
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs, Optional Fill_Grid As Boolean = True) Handles BtnNew.Click
        ' The loading scope ends before ReportNew, so the new state is reported only after the
        ' whole reset is finished.
        Using SaveStatus.BeginLoading()
            Dim SqlTxt As String = ""

            OBJ.ClearControls(Me, "CLEAR")
            ' TOP(0) returns no rows but gives the grid table its full schema, including looked-up
            ' names and the three cost columns as zero-valued decimals.
            SqlTxt = "SELECT TOP(0) a.*, (SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=a.ItemID) AS ItemName, " &
                     "(SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=a.MontajID) AS MontajName, " &
                     "(SELECT UnitName FROM TblUnity WHERE UnitID=a.UnitID AND ItemID=a.ItemID) AS UnitName, " &
                     "CAST(0 AS DECIMAL(18,3)) AS CardItemCost, CAST(0 AS DECIMAL(18,8)) AS ComponentUnitKmia, CAST(0 AS DECIMAL(18,3)) AS TarkebaItemCost " &
                     "FROM TblTarkeba a ORDER BY IDNumber"

            GridDt_1 = OBJ.GetDataTable(SqlTxt)
            EnsureCostColumns(GridDt_1)
            GridControl1.DataSource = GridDt_1

            If Fill_Grid = True Then
                ' The lower grid is filled with items of ItemType 3 whose Del is not 1, each with
                ' the name of its default unit; callers can skip this reload by passing False for
                ' Fill_Grid.
                OBJ.FillDataGrid(GridControl2, "SELECT (SELECT UnitName FROM TblUnity WHERE ItemID=a.ItemID AND UnitDefult=1) AS DefultUnitName, *  FROM TblItem a WHERE ItemType=3 AND Del<>1 ", False)
            End If
            lbl_kmia.Text = "الكمية الكلية"
            RecalculateAllComponentsAndTotals()
            FocusProductNameDeferred()
        End Using
        SaveStatus.ReportNew()
    End Sub

End Class
