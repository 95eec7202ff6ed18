' Handles the store, category and code-series editing actions of the item master control: saving,
' deleting and stopping records through VelratoItemMasterDataService, then refreshing the lists
' and reselecting the affected record. Each action first checks RequireConnection, and store
' actions also check edit or delete permission, before any confirmation dialog or service call.
' Saves go through ExecuteSave, which reads whether the record is new from the ID text box before
' calling the service, logs store changes through AfterStoreMutation, reloads data and raises
' MasterSaved; deletes and stops raise MastersChanged instead. The picker sections set the hidden
' ID text boxes and the visible combo text together, and the preview handlers rebuild the category
' path and the sample series code as the user types, skipping updates while _isBinding is set. The
' Read helpers turn text box or editor values into numbers, giving 0 for anything empty or
' unparsable, so 0 means unsaved or unset throughout.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class UcItemMasterManagement
    Inherits DevExpress.XtraEditors.XtraUserControl

#Region "State"

#End Region

#Region "Store Actions"

    ''' <summary>
    ''' The order matters: connection check, then permission, then the form is read into a lookup
    ''' object. The save is wrapped in a closure so ExecuteSave can capture whether the store is new
    ''' before the service runs.
    ''' </summary>
    Private Sub BtnStoreSave_Click(sender As Object, e As EventArgs) Handles BtnStoreSave.Click
        If Not RequireConnection() Then
            Return
        End If
        If Not CanEditStores Then
            ShowStorePermissionDenied(False)
            Return
        End If

        ' An empty or non-numeric store ID reads as 0, which ExecuteSave treats as a new store.
        ' BranchID is sent only when the branch field is shown; otherwise it is Nothing rather
        ' than 0.
        Dim store As VelratoStoreLookup = New VelratoStoreLookup With {
            .StoreID = ReadLong(TxtStoreID.Text),
            .StoreName = TxtStoreName.Text,
            .StoreTreeID = ReadLong(TxtStoreTreeID.Text),
            .BranchID = If(_storeBranchShown, CType(ReadLong(TxtStoreBranchID.Text), Nullable(Of Long)), Nothing)
        }
        ExecuteSave(Function() VelratoItemMasterDataService.SaveStore(store, ConnectionString, StoreAccountRequired), UcItemMasterSection.Store)
    End Sub

    ''' <summary>
    ''' The deleting flag chooses the wording of the warning: True for a delete, False for an edit.
    ''' </summary>
    Private Shared Sub ShowStorePermissionDenied(deleting As Boolean)
        DevExpress.XtraEditors.XtraMessageBox.Show(
            "ليس لديك صلاحية " & If(deleting, "الحذف.", "تعديل بيانات الصنف."),
            "الصلاحيات",
            MessageBoxButtons.OK,
            MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Runs after a store is added, edited or deleted. It writes a user history line made of the
    ''' action, the trimmed store name and the current time, and then clears the read-only loader's
    ''' session cache. Each step has its own empty Catch, so a failure in either one is swallowed
    ''' and never reaches the caller after the mutation has already succeeded.
    ''' </summary>
    Private Sub AfterStoreMutation(action As String, storeName As String)
        Try
            ' A Nothing store name becomes an empty string before Trim, so the history text is
            ' still built when there is no name.
            TelvaBexModule.SetUserHistory(0, 0, action, action & ": [ " & (If(storeName, "")).Trim() & " ]  عند الساعة: " & Now & " ")
        Catch
        End Try

        Try
            VelratoReadOnlyDataLoader.ClearSessionCache()
        Catch
        End Try
    End Sub

#End Region

#Region "Save Helpers"

    ''' <summary>
    ''' Maps a section to the ID text box it edits. Any section other than Category or Store,
    ''' including CodeSeries, falls to the series box. A blank box reads as 0.
    ''' </summary>
    Private Function CurrentEntityID(section As UcItemMasterSection) As Long
        Select Case section
            Case UcItemMasterSection.Category
                Return ReadLong(TxtCategoryID.Text)
            Case UcItemMasterSection.Store
                Return ReadLong(TxtStoreID.Text)
            Case Else
                Return ReadLong(TxtSeriesID.Text)
        End Select
    End Function

    Private Function CurrentEntityName(section As UcItemMasterSection) As String
        Select Case section
            Case UcItemMasterSection.Category
                Return TxtCategoryName.Text
            Case UcItemMasterSection.Store
                Return TxtStoreName.Text
            Case Else
                Return TxtSeriesName.Text
        End Select
    End Function

    ''' <summary>
    ''' Categories are described by their full path from TxtCategoryPath (parent \ name) rather than
    ''' the bare name; stores and series use their name.
    ''' </summary>
    Private Function CurrentEntityDisplayText(section As UcItemMasterSection) As String
        If section = UcItemMasterSection.Category Then
            Return TxtCategoryPath.Text
        End If
        Return CurrentEntityName(section)
    End Function

    ''' <summary>
    ''' This is the shared save pipeline for all three sections. isNew must be read before the
    ''' action runs, because after a successful save FocusAndLoadEntity loads the stored record and
    ''' the ID box is no longer 0. Example: saving a store with a blank ID gives isNew True, so the
    ''' history entry says add and MasterSaved carries True even though the store now has a real ID.
    ''' </summary>
    Private Sub ExecuteSave(action As Func(Of VelratoItemMasterSaveResult), section As UcItemMasterSection)
        Try
            Dim isNew As Boolean = (CurrentEntityID(section) <= 0)
            Dim result As VelratoItemMasterSaveResult = action.Invoke()
            ' A Nothing result and a failed result both stop here, so nothing is refreshed, logged
            ' or raised. ShowServiceError translates the failure message before showing it.
            If result Is Nothing OrElse Not result.IsSuccess Then
                ShowServiceError(If(result Is Nothing, "تعذر إكمال الحفظ؛ لم تُرجع الخدمة نتيجة.", result.Message))
                Return
            End If

            ' Only stores are written to user history here; category and series saves are not
            ' logged.
            If section = UcItemMasterSection.Store Then
                AfterStoreMutation(If(isNew, "إضافة مخزن", "تعديل مخزن"), TxtStoreName.Text)
            End If

            ' Data is refreshed before FocusAndLoadEntity searches the in-memory lists, so the
            ' record just saved can be found by the ID the service returned.
            RefreshData(False)
            FocusAndLoadEntity(section, result.EntityID)

            ' These values are read after the record is reloaded into the form, so they reflect
            ' what was loaded rather than what was typed. A parent ID is sent only for categories,
            ' and a blank or non-positive parent becomes Nothing.
            Dim savedID As Long = result.EntityID
            Dim savedName As String = CurrentEntityName(section)
            Dim savedDisplayText As String = CurrentEntityDisplayText(section)
            Dim savedParentID As Nullable(Of Long) = If(section = UcItemMasterSection.Category, ReadNullableLong(TxtCategoryParentID.Text), Nothing)
            RaiseEvent MasterSaved(Me, New UcItemMasterSavedEventArgs(section, savedID, savedName, savedDisplayText, savedParentID, isNew))

            ' Category saves raise the event without a message box; store and series saves show a
            ' success message.
            If section <> UcItemMasterSection.Category Then
                DevExpress.XtraEditors.XtraMessageBox.Show(
                    "تم حفظ التعريف بنجاح.",
                    "رسالة",
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ShowException("تعذر حفظ التعريف.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the saved or stopped record in its tree or grid and loads it into the editor. An ID
    ''' of 0 or less is ignored. If the ID is not in the in-memory list, FirstOrDefault passes
    ''' Nothing to the Load method.
    ''' </summary>
    Private Sub FocusAndLoadEntity(section As UcItemMasterSection, entityID As Long)
        If entityID <= 0 Then
            Return
        End If

        Select Case section
            Case UcItemMasterSection.Category
                RestoreCategoryFocus(entityID)
                LoadCategory(_categories.FirstOrDefault(Function(item) item.CategoryID = entityID))
            Case UcItemMasterSection.Store
                RestoreGridFocus(GridViewStores, "StoreID", entityID)
                LoadStore(_stores.FirstOrDefault(Function(item) item.StoreID = entityID))
            Case Else
                RestoreGridFocus(GridViewSeries, "SeriesID", entityID)
                LoadSeries(_series.FirstOrDefault(Function(item) item.SeriesID = entityID))
        End Select
    End Sub

#End Region

#Region "Delete Methods"

    ''' <summary>
    ''' Deletes the category focused in the tree, not the one shown in the editor. Only the
    ''' connection is checked before the confirmation is shown.
    ''' </summary>
    Private Sub BtnCategoryDelete_Click(sender As Object, e As EventArgs) Handles BtnCategoryDelete.Click
        If Not RequireConnection() Then
            Return
        End If

        Dim focusedNode As TreeListNode = TreeListCategories.FocusedNode
        ' The focused node's data record must be a category lookup. A missing node or any other
        ' record type gives Nothing, and the user is asked to pick a category.
        Dim category As VelratoItemCategoryLookup = If(focusedNode Is Nothing, Nothing, TryCast(TreeListCategories.GetDataRecordByNode(focusedNode), VelratoItemCategoryLookup))
        If category Is Nothing Then
            DevExpress.XtraEditors.XtraMessageBox.Show(
                "اختر الفئة المطلوب حذفها من الشجرة أولاً.",
                "حذف الفئة",
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If DevExpress.XtraEditors.XtraMessageBox.Show(
            "هل تريد حذف الفئة «" & category.CategoryName & "»؟",
            "تأكيد حذف الفئة",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If

        Try
            Dim result As VelratoItemMasterSaveResult = VelratoItemMasterDataService.DeleteCategory(
                category.CategoryID, ConnectionString, SaveUser)
            If Not result.IsSuccess Then
                ShowServiceError(result.Message)
                Return
            End If

            ' If the editor shows the deleted category, or a category whose parent was the deleted
            ' one, the editor is reset to a blank new category so it stops referring to a removed
            ' ID.
            If ReadLong(TxtCategoryID.Text) = category.CategoryID OrElse ReadLong(TxtCategoryParentID.Text) = category.CategoryID Then
                BeginNewCategory(Nothing)
            End If
            RefreshData(False)
            ' Deletes raise MastersChanged rather than MasterSaved, since there is no saved entity
            ' to report.
            RaiseEvent MastersChanged(Me, EventArgs.Empty)
        Catch ex As Exception
            ShowException("تعذر حذف الفئة؛ لم يتم تغيير بياناتها.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The checks run in order: connection, delete permission, focused grid row, confirmation, then
    ''' the service call. Any step that fails returns before anything changes.
    ''' </summary>
    Private Sub BtnStoreDelete_Click(sender As Object, e As EventArgs) Handles BtnStoreDelete.Click
        If Not RequireConnection() Then
            Return
        End If
        If Not CanDeleteStores Then
            ShowStorePermissionDenied(True)
            Return
        End If

        Dim store As VelratoStoreLookup = TryCast(GridViewStores.GetFocusedRow(), VelratoStoreLookup)
        If store Is Nothing Then
            DevExpress.XtraEditors.XtraMessageBox.Show(
                "اختر المخزن المطلوب حذفه من القائمة أولاً.",
                "حذف المخزن",
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If DevExpress.XtraEditors.XtraMessageBox.Show(
            "هل تريد حذف المخزن «" & store.StoreName & "»؟",
            "تأكيد حذف المخزن",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If

        Try
            Dim result As VelratoItemMasterSaveResult = VelratoItemMasterDataService.DeleteStore(store.StoreID, ConnectionString)
            If Not result.IsSuccess Then
                ShowServiceError(result.Message)
                Return
            End If

            ' History and cache clearing run only after the service reports success. They use the
            ' name taken from the grid row that was captured before the refresh.
            AfterStoreMutation("حذف مخزن", store.StoreName)
            ' The editor is reset only when it is showing the deleted store.
            If ReadLong(TxtStoreID.Text) = store.StoreID Then
                BeginNewStore()
            End If
            RefreshData(False)
            RaiseEvent MastersChanged(Me, EventArgs.Empty)
        Catch ex As Exception
            ShowException("تعذر حذف المخزن؛ لم يتم تغيير بياناته.", ex)
        End Try
    End Sub

#End Region

#Region "Stop Actions"

    ''' <summary>
    ''' Stops the series currently in the editor, taken from TxtSeriesID, not the focused grid row.
    ''' The service call is passed as a function of the ID so ExecuteStop can validate and confirm
    ''' first.
    ''' </summary>
    Private Sub BtnSeriesStop_Click(sender As Object, e As EventArgs) Handles BtnSeriesStop.Click
        ExecuteStop(UcItemMasterSection.CodeSeries, ReadLong(TxtSeriesID.Text), "السلسلة",
                    Function(id) VelratoItemMasterDataService.StopCodeSeries(id, ConnectionString, SaveUser))
    End Sub

    ''' <summary>
    ''' Shared stop flow. It checks the connection, requires a saved ID above 0, asks for
    ''' confirmation, and then runs the action with that ID. On success it refreshes, reselects the
    ''' same ID and raises MastersChanged. entityName is inserted into the warning and confirmation
    ''' texts.
    ''' </summary>
    Private Sub ExecuteStop(section As UcItemMasterSection, entityID As Long, entityName As String,
                            action As Func(Of Long, VelratoItemMasterSaveResult))
        If Not RequireConnection() Then
            Return
        End If

        If entityID <= 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show(
                "اختر " & entityName & " محفوظة أولاً.",
                "تنبيه",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If DevExpress.XtraEditors.XtraMessageBox.Show(
            "هل تريد إيقاف " & entityName & " المحددة؟ سيظل الربط التاريخي محفوظاً.",
            "تأكيد الإيقاف",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If

        Try
            Dim result As VelratoItemMasterSaveResult = action.Invoke(entityID)
            If result Is Nothing OrElse Not result.IsSuccess Then
                ShowServiceError(If(result Is Nothing, "تعذر إكمال الإيقاف.", result.Message))
                Return
            End If

            RefreshData(False)
            FocusAndLoadEntity(section, entityID)
            RaiseEvent MastersChanged(Me, EventArgs.Empty)
        Catch ex As Exception
            ShowException("تعذر إيقاف التعريف.", ex)
        End Try
    End Sub

#End Region

#Region "Toolbar And Navigation"

    ''' <summary>
    ''' All three back buttons share this handler; the host decides what going back means through
    ''' BackRequested.
    ''' </summary>
    Private Sub Back_Click(sender As Object, e As EventArgs) Handles BtnCategoryBack.Click, BtnSeriesBack.Click, BtnStoreBack.Click
        RaiseEvent BackRequested(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "Store Selector"

    ''' <summary>
    ''' The kind of editor button chooses the action: Right clears the account, Up creates one, and
    ''' any other button opens the search dialog.
    ''' </summary>
    Private Sub CboStoreTree_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CboStoreTree.ButtonClick
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Right Then
            ClearStoreAccount()
        ElseIf e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Up Then
            CreateStoreAccount()
        Else
            SelectStoreAccount()
        End If
    End Sub

    ''' <summary>
    ''' Back and Delete clear the whole selection rather than editing the text; Enter and the arrow
    ''' keys open the picker. Setting Handled stops the editor from also processing the key.
    ''' </summary>
    Private Sub CboStoreTree_KeyDown(sender As Object, e As KeyEventArgs) Handles CboStoreTree.KeyDown
        If e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            ClearStoreAccount()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            SelectStoreAccount()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the tree search dialog limited to rows whose TreeParentID equals
    ''' StoreAccountParentTreeID, grouped by tree type when StoreAccountGroupByType is set. A TreeID
    ''' of 0 after the dialog closes means nothing was chosen, and the current account is kept.
    ''' </summary>
    Private Sub SelectStoreAccount()
        Using frm As New FrmSearchTree
        frm.SQLConditional = "WHERE TreeParentID=" & StoreAccountParentTreeID.ToString
        frm.ChildOnly = False
        If StoreAccountGroupByType Then
            frm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If

        ' The dialog is owned by the containing form when there is one; otherwise it is shown
        ' without an owner.
        Dim owner As IWin32Window = Me.FindForm()
        If owner Is Nothing Then
            frm.ShowDialog()
        Else
            frm.ShowDialog(owner)
        End If

        If frm.TreeID <> 0 Then
            TxtStoreTreeID.Text = frm.TreeID.ToString
            CboStoreTree.Text = frm.TreeName
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Clears both the hidden ID and the shown name; the blank ID reads as 0 when the store is
    ''' saved.
    ''' </summary>
    Private Sub ClearStoreAccount()
        TxtStoreTreeID.Text = ""
        CboStoreTree.Text = ""
    End Sub

#End Region

#Region "Category Parent Selector"

    ''' <summary>
    ''' Right clears the parent; every other button opens the category tree picker.
    ''' </summary>
    Private Sub CboCategoryParent_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CboCategoryParent.ButtonClick
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Right Then
            ClearCategoryParent()
        Else
            SelectCategoryParent()
        End If
    End Sub

    Private Sub CboCategoryParent_KeyDown(sender As Object, e As KeyEventArgs) Handles CboCategoryParent.KeyDown
        If e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            ClearCategoryParent()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            SelectCategoryParent()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Chooses a parent category in a tree dialog. The dialog starts on the current parent when one
    ''' is set (ID above 0) and starts with no selection otherwise.
    ''' </summary>
    Private Sub SelectCategoryParent()
        Dim currentCategoryID As Long = ReadLong(TxtCategoryID.Text)
        Dim currentParentID As Long = ReadLong(TxtCategoryParentID.Text)
        Dim owner As IWin32Window = Me.FindForm()
        If owner Is Nothing Then
            owner = Me
        End If

        Dim selection As SilaItemCategorySelectionResult =
            FrmItemCategoryTreeSelector.SelectCategory(owner, ConnectionString,
                                                      If(currentParentID > 0,
                                                         CType(currentParentID, Nullable(Of Long)),
                                                         CType(Nothing, Nullable(Of Long))),
                                                      False, "CategoryParent", False, 0)

        If Not selection.WasSelected Then
            Return
        End If

        ' A saved category cannot take itself or any of its descendants as its parent, because
        ' that would form a loop in the tree. A new category with ID 0 skips this check.
        If currentCategoryID > 0 AndAlso
           SilaItemCategorySelectorLogic.IsSelfOrDescendant(_categories, currentCategoryID, selection.CategoryID) Then
            DevExpress.XtraEditors.XtraMessageBox.Show(
                "لا يمكن اختيار الفئة نفسها أو أحد فروعها كفئة أصل.",
                "تعريفات الأصناف",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The ID, the shown path and the preview are updated together. The preview reads the combo
        ' text, so the combo text must be set before the preview is updated.
        TxtCategoryParentID.Text = selection.CategoryID.ToString()
        CboCategoryParent.Text = selection.DisplayPath
        UpdateCategoryPathPreview()
    End Sub

    ''' <summary>
    ''' Clearing the parent makes the category a root, so the preview shrinks to just its name.
    ''' </summary>
    Private Sub ClearCategoryParent()
        TxtCategoryParentID.Text = ""
        CboCategoryParent.Text = ""
        UpdateCategoryPathPreview()
    End Sub

    ''' <summary>
    ''' Fills the table in CreateSearchTable's column order: 0 in i, the category ID in no, the
    ''' display path in name, the code in Col5, and empty Col6 and Col7.
    ''' </summary>
    Private Shared Function BuildCategorySearchTable(values As IEnumerable(Of VelratoItemCategoryLookup)) As DataTable
        Dim table As DataTable = CreateSearchTable()
        For Each item In values
            table.Rows.Add(0, item.CategoryID, item.DisplayPath, item.CategoryCode, "", "")
        Next

        Return table
    End Function

    ''' <summary>
    ''' Rows.Add fills columns by position, so every row added to this table must follow the column
    ''' order defined here.
    ''' </summary>
    Private Shared Function CreateSearchTable() As DataTable
        Dim table As DataTable = New DataTable()
        table.Columns.Add("i", GetType(Integer))
        table.Columns.Add("no", GetType(Long))
        table.Columns.Add("name", GetType(String))
        table.Columns.Add("Col5", GetType(String))
        table.Columns.Add("Col6", GetType(String))
        table.Columns.Add("Col7", GetType(String))
        Return table
    End Function

#End Region

#Region "UI Rules And Validation"

    ''' <summary>
    ''' Returns the category's display path, with a stopped marker appended when the category is
    ''' inactive. Nothing, or an ID missing from _categories, gives an empty string.
    ''' </summary>
    Private Function CategoryDisplayName(categoryID As Nullable(Of Long)) As String
        If Not categoryID.HasValue Then
            Return ""
        End If

        Dim item As VelratoItemCategoryLookup = _categories.FirstOrDefault(Function(category) category.CategoryID = categoryID.Value)
        If item Is Nothing Then
            Return ""
        End If

        Return item.DisplayPath & If(item.IsActive, "", " (موقوف)")
    End Function

    ''' <summary>
    ''' A category counts as protected when at least one loaded category names it as its parent; an
    ''' ID of 0 or less is never protected.
    ''' </summary>
    Private Function IsProtectedCategory(categoryID As Long) As Boolean
        Return categoryID > 0 AndAlso _categories.Any(Function(item) item.ParentCategoryID = categoryID)
    End Function

    ''' <summary>
    ''' Returns True for a positive ID that appears in the loaded series list.
    ''' </summary>
    Private Function IsProtectedSeries(seriesID As Long) As Boolean
        Return seriesID > 0 AndAlso _series.Any(Function(item) item.SeriesID = seriesID)
    End Function

    ''' <summary>
    ''' This is skipped while _isBinding is set, so loading a record into the form does not rebuild
    ''' the preview partway through.
    ''' </summary>
    Private Sub TxtCategoryName_EditValueChanged(sender As Object, e As EventArgs) Handles TxtCategoryName.EditValueChanged
        If _isBinding Then
            Return
        End If
        UpdateCategoryPathPreview()
    End Sub

    ''' <summary>
    ''' Builds the category path from the parent path and the name. Example: parent Food and name
    ''' Drinks give Food \ Drinks; no parent gives Drinks; a parent with a blank name gives Food. It
    ''' then refreshes the inherited series prompt.
    ''' </summary>
    Private Sub UpdateCategoryPathPreview()
        Dim name As String = TxtCategoryName.Text.Trim()
        Dim parent As String = CboCategoryParent.Text.Trim()
        TxtCategoryPath.Text = If(parent = "", name, parent & If(name = "", "", " \ " & name))
        UpdateInheritedSeriesPrompt()
    End Sub

    Private Sub SeriesPreview_EditValueChanged(sender As Object, e As EventArgs) Handles TxtSeriesPrefix.EditValueChanged, TxtSeriesSuffix.EditValueChanged, SpnSeriesDigitCount.EditValueChanged, SpnSeriesNextNumber.EditValueChanged
        If _isBinding Then
            Return
        End If
        UpdateSeriesPreview()
    End Sub

    ''' <summary>
    ''' Validates the prefix, suffix, digit count and next number through the service. If they are
    ''' valid, the label shows a sample code from FormatSeriesCode in a success color; otherwise it
    ''' shows the translated validation message in Firebrick.
    ''' </summary>
    Private Sub UpdateSeriesPreview()
        ' Both read helpers turn an empty or bad editor value into 0, so validation receives 0
        ' instead of an exception.
        Dim digitCount As Integer = ReadInteger(SpnSeriesDigitCount.EditValue)
        Dim nextNumber As Long = ReadLong(SpnSeriesNextNumber.EditValue)
        Dim validation As VelratoItemCodeSeriesValidationResult =
            VelratoItemMasterDataService.ValidateCodeSeries(TxtSeriesPrefix.Text.Trim(), TxtSeriesSuffix.Text.Trim(), digitCount, nextNumber)

        If validation.IsValid Then
            VelratoWorkspaceThemeHelper.ApplySemanticForeground(LblSeriesPreview, Color.FromArgb(3, 125, 68))
            LblSeriesPreview.Text = "المعاينة: " & SilaItemMasterCore.FormatSeriesCode(TxtSeriesPrefix.Text.Trim(), nextNumber, digitCount, TxtSeriesSuffix.Text.Trim())
            Return
        End If

        VelratoWorkspaceThemeHelper.ApplySemanticForeground(LblSeriesPreview, Color.Firebrick)
        LblSeriesPreview.Text = "المعاينة: " & TranslateServiceMessage(validation.Message)
    End Sub

#End Region

#Region "Basic Helpers"

    ''' <summary>
    ''' Every action handler calls this first. A blank or whitespace-only connection string shows a
    ''' warning and returns False.
    ''' </summary>
    Private Function RequireConnection() As Boolean
        If Not String.IsNullOrWhiteSpace(ConnectionString) Then
            Return True
        End If

        DevExpress.XtraEditors.XtraMessageBox.Show("لم يتم تحديد اتصال قاعدة البيانات لتعريفات الأصناف.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>
    ''' A trimmed text parse is tried first, so " 42 " gives 42. If that fails, Convert.ToInt64
    ''' handles numeric values: a Decimal 5.0 prints as "5.0", which fails the parse but converts to
    ''' 5. Nothing, DBNull and anything that still fails give 0.
    ''' </summary>
    Private Shared Function ReadLong(value As Object) As Long
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0
        End If

        Dim number As Long
        If Long.TryParse(Convert.ToString(value).Trim(), number) Then
            Return number
        End If

        Try
            Return Convert.ToInt64(value)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as ReadLong for 32-bit values. A number outside the Integer range
    ''' fails both steps and gives 0.
    ''' </summary>
    Private Shared Function ReadInteger(value As Object) As Integer
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0
        End If

        Dim number As Integer
        If Integer.TryParse(Convert.ToString(value).Trim(), number) Then
            Return number
        End If

        Try
            Return Convert.ToInt32(value)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Zero and negative values map to Nothing, so a blank parent box means no parent rather than
    ''' parent 0.
    ''' </summary>
    Private Shared Function ReadNullableLong(value As Object) As Nullable(Of Long)
        Dim number As Long = ReadLong(value)
        Return If(number <= 0, CType(Nothing, Nullable(Of Long)), number)
    End Function

    ''' <summary>
    ''' Appends the exception's message on a new line when there is a non-blank one.
    ''' </summary>
    Private Shared Sub ShowException(prefix As String, ex As Exception)
        Dim extra As String = If(ex Is Nothing OrElse String.IsNullOrWhiteSpace(ex.Message), "", Environment.NewLine & ex.Message)
        DevExpress.XtraEditors.XtraMessageBox.Show(prefix & extra, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' The service's message code is translated before it is shown.
    ''' </summary>
    Private Shared Sub ShowServiceError(messageCode As String)
        DevExpress.XtraEditors.XtraMessageBox.Show(TranslateServiceMessage(messageCode), "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

#End Region

End Class
