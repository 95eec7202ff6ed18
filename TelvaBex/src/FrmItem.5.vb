' Checks and resolves the item's filter group and classification before a save, and collects the
' form's control values and image into a creation request for a new item. Group and classification
' text is matched by trimmed, case-insensitive name. An unknown name is only accepted after the
' user confirms that it will be created with the save. The item grid's image column is filled
' lazily by a loader, and refreshes triggered by grid events are merged into one posted call. The
' units grid is kept in its data-source order by removing any sorting or grouping.
Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm


    Private Function FindFilterClassificationByName(name As String) As VelratoItemFilterClassificationLookup
        For Each classification In _itemFilterClassifications
            If String.Equals(classification.ClassificationName.Trim(), If(name, "").Trim(), StringComparison.CurrentCultureIgnoreCase) Then
                Return classification
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Reports which editor holds the filter context as (isGroup, id, name, isActive). For example,
    ''' when the group editor is the context and its text matches group 5, it returns (True, 5,
    ''' name, active). It returns Nothing when neither editor is the context or the text matches
    ''' nothing.
    ''' </summary>
    Private Function CurrentItemFilterContext() As Tuple(Of Boolean, Long, String, Boolean)
        If _itemFilterContextEditor Is ItemFilterGroupName Then
            Dim group = FindFilterGroupByName(ItemFilterGroupName.Text)
            Return If(group Is Nothing, Nothing, Tuple.Create(True, group.FilterGroupID, group.GroupName, group.IsActive))
        ElseIf _itemFilterContextEditor Is ItemFilterClassificationName Then
            Dim classification = FindFilterClassificationByName(ItemFilterClassificationName.Text)
            Return If(classification Is Nothing, Nothing, Tuple.Create(False, classification.FilterClassificationID, classification.ClassificationName, classification.IsActive))
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns False, with focus on the editor at fault, at the first failed check. On success the
    ''' ID editors hold the resolved IDs, or stay blank for a group or classification the user
    ''' agreed to create.
    ''' </summary>
    Private Function ValidateAndResolveFilterDimensions(itemIsNew As Boolean) As Boolean
        Dim filterGroupText = ItemFilterGroupName.Text.Trim()
        Dim filterClassificationText = ItemFilterClassificationName.Text.Trim()

        ' A blank group clears its ID and reloads the classification list with no group.
        If filterGroupText = "" Then
            ItemFilterGroupID.Text = ""
            RefreshFilterClassificationItems(Nothing)
        End If

        Dim group = FindFilterGroupByName(filterGroupText)
        If group IsNot Nothing Then
            ' An existing item may keep an inactive group it is already linked to. For example, if
            ' original group 7 is now inactive, re-saving the item with 7 passes, but a new item
            ' choosing 7 is rejected.
            Dim keepOriginal = Not itemIsNew AndAlso _originalItemFilterGroupID.HasValue AndAlso group.FilterGroupID = _originalItemFilterGroupID.Value
            If Not group.IsActive AndAlso Not keepOriginal Then
                XtraMessageBox.Show("المجموعة المختارة موقوفة ولا يمكن ربطها بصنف آخر.", "تعريفات الصنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ItemFilterGroupName.Select()
                Return False
            End If
            ItemFilterGroupID.Text = group.FilterGroupID.ToString()

            RefreshFilterClassificationItems(group.FilterGroupID)
        ElseIf filterGroupText <> "" Then
            ItemFilterGroupID.Text = ""
            ItemFilterClassificationID.Text = ""
            _itemFilterClassifications = New List(Of VelratoItemFilterClassificationLookup)()
            ' On a branch database, RefuseNewItemGroup can block the creation before the user is
            ' asked.
            If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseNewItemGroup(Me) Then
                ItemFilterGroupName.Select()
                Return False
            End If
            If XtraMessageBox.Show("المجموعة [ " & filterGroupText & " ] غير موجودة. هل تريد إنشاءها مع حفظ الصنف؟", "إنشاء مجموعة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                ItemFilterGroupName.Select()
                Return False
            End If
        End If

        ' No classification text means the item is saved with the group alone.
        If filterClassificationText = "" Then
            ItemFilterClassificationID.Text = ""
            Return True
        End If

        Dim classification = FindFilterClassificationByName(filterClassificationText)
        If classification IsNot Nothing Then
            ' The classification's group must equal the resolved group, compared as Long? so that
            ' no group matches only a classification with no group. For example, a classification
            ' under group 3 is rejected while group 4 is chosen.
            If Not Nullable.Equals(classification.FilterGroupID, If(group Is Nothing, CType(Nothing, Long?), group.FilterGroupID)) Then
                XtraMessageBox.Show("التصنيف لا يتبع المجموعة المختارة.", "تعريفات الصنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ItemFilterClassificationID.Text = ""
                ItemFilterClassificationName.Select()
                Return False
            End If
            ' Same keep-original rule as for groups: an inactive classification passes only for an
            ' existing item already linked to it.
            Dim keepOriginal = Not itemIsNew AndAlso _originalItemFilterClassificationID.HasValue AndAlso classification.FilterClassificationID = _originalItemFilterClassificationID.Value
            If Not classification.IsActive AndAlso Not keepOriginal Then
                XtraMessageBox.Show("التصنيف المختار موقوف ولا يمكن ربطه بصنف آخر.", "تعريفات الصنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ItemFilterClassificationName.Select()
                Return False
            End If
            ItemFilterClassificationID.Text = classification.FilterClassificationID.ToString()
            Return True
        End If

        ' Reached only when non-empty classification text matched nothing in the loaded list, so
        ' it is treated as a new classification under the typed group.
        ItemFilterClassificationID.Text = ""
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseNewItemGroup(Me) Then
            ItemFilterClassificationName.Select()
            Return False
        End If
        If XtraMessageBox.Show("التصنيف [ " & filterClassificationText & " ] غير موجود تحت المجموعة [ " & filterGroupText & " ]. هل تريد إنشاءه مع حفظ الصنف؟", "إنشاء تصنيف", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            ItemFilterClassificationName.Select()
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Combines the generic per-control values with typed fields. The trimmed group and
    ''' classification names travel alongside their ID editors, which validation leaves blank for
    ''' entries to be created. SeriesID is always Nothing here, and BeforeCommit carries the hook
    ''' from StoreSaveHook.
    ''' </summary>
    Private Function BuildNewItemCreationRequest(barcode As String) As VelratoItemCreationRequest
        ' Keys ignore case, so control names that differ only in case share one entry, and the
        ' later control overwrites the earlier one.
        Dim additionalValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        CollectItemInsertValues(Me, additionalValues)
        ' Set after the control walk, so it replaces any value collected from the ItemImage editor
        ' itself.
        additionalValues("ItemImage") = SerializeItemImage()

        Return New VelratoItemCreationRequest With {
            .ItemName = ItemName.Text.Trim(),
            .ItemCode = ItemCode.Text.Trim(),
            .SeriesID = Nothing,
            .ItemCategoryID = NullableMasterID(ItemCategoryID),
            .ItemFilterGroupID = NullableMasterID(ItemFilterGroupID),
            .ItemFilterGroupName = ItemFilterGroupName.Text.Trim(),
            .ItemFilterClassificationID = NullableMasterID(ItemFilterClassificationID),
            .ItemFilterClassificationName = ItemFilterClassificationName.Text.Trim(),
            .UnitName = DefultUnitName.Text.Trim(),
            .Barcode = If(barcode, "").Trim(),
            .UnitSalePrice = OBJ.ToDec(ItemSar.Text, Nothing),
            .SaveUser = OBJ.ToDec(User, Nothing),
            .AdditionalItemValues = additionalValues,
            .BeforeCommit = StoreSaveHook()
        }
    End Function
    ''' <summary>
    ''' Walks the control tree depth-first and stores one value per named editor or label under its
    ''' control name. Unnamed containers are still searched through. MarbleWastePercent is included
    ''' only when MarbleWastePercentWritable allows it.
    ''' </summary>
    Private Sub CollectItemInsertValues(parent As Control, values As IDictionary(Of String, Object))
        For Each itemControl As Control In parent.Controls
            Dim controlName As String = If(itemControl.Name, "").Trim()
            If controlName <> "" Then
                If itemControl IsNot MarbleWastePercent OrElse MarbleWastePercentWritable() Then
                    Dim edit As BaseEdit = TryCast(itemControl, BaseEdit)
                    If edit IsNot Nothing Then
                        Dim value As Object = edit.EditValue
                        ' Conversion order matters: toggles and checks become 1/0 first, then
                        ' specific controls override. ItemType and ItemGearBox store their
                        ' selected index, and the two printer combos store
                        ' ComboTextToStoredPrinter's result with "بدون" as the placeholder.
                        If TypeOf edit Is ToggleSwitch Then
                            value = If(CType(edit, ToggleSwitch).IsOn, 1, 0)
                        End If
                        If TypeOf edit Is CheckEdit Then
                            value = If(CType(edit, CheckEdit).Checked, 1, 0)
                        End If
                        If itemControl Is ItemType Then
                            value = ItemType.SelectedIndex
                        End If
                        If itemControl Is ItemGearBox Then
                            value = ItemGearBox.SelectedIndex
                        End If
                        If itemControl Is ItemTalabyaPrinter OrElse itemControl Is ItemBarPrinter Then
                            value = FrmItemMasterUiLogic.ComboTextToStoredPrinter(Convert.ToString(edit.EditValue), "بدون")
                        End If
                        ' Only blank or null values become DBNull. A numeric 0 (for example an
                        ' unchecked box) converts to "0" and is kept.
                        If value Is Nothing OrElse Convert.ToString(value).Trim() = "" Then
                            value = DBNull.Value
                        End If
                        values(controlName) = value
                    Else
                        Dim label As LabelControl = TryCast(itemControl, LabelControl)
                        If label IsNot Nothing Then
                            values(controlName) = If(label.Text.Trim() <> "", CType(label.Text.Trim(), Object), DBNull.Value)
                        End If
                    End If
                End If
            End If

            If itemControl.HasChildren Then
                CollectItemInsertValues(itemControl, values)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Runs only when the program row's SystemEdit_Resturant converts to 1. It turns each stored
    ''' printer value back into combo text, the reverse of the mapping used when collecting values.
    ''' </summary>
    Private Sub ApplyRestaurantPrinterComboState()
        If Not (OBJ.ToDec(ProgDr("SystemEdit_Resturant"), Nothing) <> 1) Then
            For Each printerCombo In New ComboBoxEdit() {ItemTalabyaPrinter, ItemBarPrinter}
                printerCombo.EditValue = FrmItemMasterUiLogic.StoredPrinterToComboText(Convert.ToString(printerCombo.EditValue), "بدون")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Prefers the editor's raw bytes when non-empty, returns DBNull when nothing is shown, and
    ''' otherwise re-encodes the displayed image as PNG.
    ''' </summary>
    Private Function SerializeItemImage() As Object
        Dim imageBytes = TryCast(ItemImage.EditValue, Byte())
        If imageBytes IsNot Nothing AndAlso imageBytes.Length > 0 Then
            Return imageBytes
        End If

        Dim imageOnly = ItemImage.Image
        If imageOnly Is Nothing Then
            Return DBNull.Value
        End If

        Try
            ' Drawing onto a new 32bpp ARGB bitmap means the saved PNG comes from this fresh
            ' canvas rather than from the source image object. ToArray is read before the stream
            ' is disposed.
            Using bmp As New System.Drawing.Bitmap(imageOnly.Width, imageOnly.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Using g = System.Drawing.Graphics.FromImage(bmp)
                    Using ms As New MemoryStream
                        g.DrawImage(imageOnly, 0, 0, imageOnly.Width, imageOnly.Height)
                        bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                        Return ms.ToArray
                    End Using
                End Using
            End Using
        Catch ex As Exception When TypeOf ex Is ExternalException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is OutOfMemoryException
            Throw New InvalidOperationException("تعذر تجهيز صورة الصنف. اختر صورة أخرى (JPG أو PNG) ثم احفظ.", ex)
        End Try
    End Function


    ''' <summary>
    ''' Searches the whole control tree but attaches SetIsDirty only to the TextEdit whose name
    ''' equals ItemSar's, so only price edits set is_Dirty.
    ''' </summary>
    Private Sub AddDirtyEvent(ByVal Controls As Control)
        For Each ctrls As Control In Controls.Controls
            On Error Resume Next
            If TypeOf ctrls Is TextEdit And ctrls.Name = ItemSar.Name Then
                Dim txt As TextEdit = DirectCast(ctrls, TextEdit)
                AddHandler txt.EditValueChanged, AddressOf SetIsDirty
            End If
            If ctrls.Controls.Count > 0 Then Call AddDirtyEvent(ctrls)
        Next
    End Sub

    Private Sub SetIsDirty(sender As Object, e As EventArgs)
        is_Dirty = True
    End Sub

    Private Sub RunItemRefreshWithoutWaiting(refreshTask As Task)
    End Sub


    ''' <summary>
    ''' Builds the image repository and loader on first use and reuses them afterwards. The
    ''' repository is registered with GridControl1 before being assigned as the column editor.
    ''' Loaded images are keyed by the ItemID column and delivered through ApplyLoadedItemImages.
    ''' </summary>
    Private Function EnsureItemImageViewLoader() As VelratoItemImageViewLoader
        If _itemImageViewLoader Is Nothing Then
            _itemImageRepository = New RepositoryItemImageEdit() With {
                .SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze,
                .AutoHeight = False
            }
            GridControl1.RepositoryItems.Add(_itemImageRepository)
            colItemImage.ColumnEdit = _itemImageRepository
            _itemImageViewLoader = New VelratoItemImageViewLoader(GridView1, colItemImage, "ItemID", AddressOf ApplyLoadedItemImages, False)
        End If
        Return _itemImageViewLoader
    End Function

    ''' <summary>
    ''' Copies loaded images into DBNull ItemImage cells of the bound table. It exits if the form is
    ''' closing, the loader is gone, or either column is missing.
    ''' </summary>
    Private Sub ApplyLoadedItemImages()
        If IsDisposed OrElse Disposing OrElse _itemImageViewLoader Is Nothing Then Exit Sub
        Dim table = TryCast(GridControl1.DataSource, DataTable)
        If table Is Nothing OrElse Not table.Columns.Contains("ItemID") OrElse Not table.Columns.Contains("ItemImage") Then Exit Sub

        ' The column may arrive read-only from the data source, which would make the assignment
        ' below throw.
        table.Columns("ItemImage").ReadOnly = False

        For Each row As DataRow In table.Rows
            ' Deleted rows are skipped because reading their current values throws. Cells that
            ' already hold an image are left as they are.
            If row.RowState <> DataRowState.Deleted AndAlso TypeOf row("ItemImage") Is DBNull Then
                Dim img As Byte() = Nothing
                If _itemImageViewLoader.TryGetImage(OBJ.ToDec(row("ItemID"), Nothing), img) AndAlso img IsNot Nothing Then
                    row("ItemImage") = img
                    ' AcceptChanges keeps the filled-in image from leaving the row marked as
                    ' changed.
                    row.AcceptChanges()
                End If
            End If
        Next
    End Sub

    Private Sub ItemImageGridDataSourceChanged(sender As Object, e As EventArgs) Handles GridControl1.DataSourceChanged
        ' The loader is told about the new source before the adjust is queued, so the queued pass
        ' requests images for the new rows.
        EnsureItemImageViewLoader().OnDataSourceChanged()
        QueueItemImageAdjust()
    End Sub

    Private Sub ItemImageGridChanged(sender As Object, e As EventArgs) Handles GridView1.ColumnPositionChanged, GridView1.TopRowChanged, GridView1.ColumnFilterChanged, GridView1.RowCountChanged
        QueueItemImageAdjust()
    End Sub

    ''' <summary>
    ''' Merges bursts of grid events into one posted ItemImageAdjust. The flag is cleared at the
    ''' start of the callback, so events raised during the adjust can queue another pass. If
    ''' BeginInvoke throws, the flag is reset so later events are not blocked. Nothing is queued
    ''' before the window handle exists.
    ''' </summary>
    Private Sub QueueItemImageAdjust()
        If _itemImageAdjustQueued OrElse IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then Exit Sub
        _itemImageAdjustQueued = True
        Try
            BeginInvoke(Sub()
                            _itemImageAdjustQueued = False
                            If Not IsDisposed AndAlso Not Disposing Then ItemImageAdjust()
                        End Sub)
        Catch
            _itemImageAdjustQueued = False
        End Try
    End Sub
    Private Sub ItemImageAdjust()
        Dim loader = EnsureItemImageViewLoader()
        ' Image-sized row height applies only outside edit-form mode and while RowCount is at most
        ' LargeItemGridRowAutoHeightLimit. Above that count, rows keep a fixed height.
        loader.ApplyImageColumnRowHeight(Not IsGridEditForm AndAlso GridView1.RowCount <= LargeItemGridRowAutoHeightLimit)
        loader.RequestVisibleImages()
    End Sub

    ''' <summary>
    ''' Disposing the loader together with the form lets ApplyLoadedItemImages' IsDisposed check
    ''' stop late callbacks.
    ''' </summary>
    Private Sub DetachItemImageViewLoader(sender As Object, e As EventArgs) Handles Me.Disposed
        If _itemImageViewLoader IsNot Nothing Then
            _itemImageViewLoader.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the units grid in data-source order by turning off user sorting and grouping and
    ''' clearing any that exist. The _restoringUnitOrder guard stops re-entry, because ClearSorting
    ''' raises EndSorting, which is handled here.
    ''' </summary>
    Private Sub PreserveItemUnitOrder(sender As Object, e As EventArgs) Handles GridControl2.DataSourceChanged, GridView2.EndSorting
        If _restoringUnitOrder Then Exit Sub

        ' Captured before clearing, because only a grid that actually had a sort or grouping needs
        ' the second, posted pass.
        Dim hadCustomSortOrGrouping = GridView2.SortInfo.Count > 0 OrElse GridView2.GroupedColumns.Count > 0
        _restoringUnitOrder = True
        Try
            GridView2.OptionsCustomization.AllowSort = False
            GridView2.OptionsCustomization.AllowGroup = False
            If GridView2.GroupedColumns.Count > 0 Then GridView2.ClearGrouping()
            If GridView2.SortInfo.Count > 0 Then GridView2.ClearSorting()
        Finally
            _restoringUnitOrder = False
        End Try

        ' The posted pass runs after the current event finishes, clearing any sort or grouping
        ' applied in the meantime and refreshing the rows. It is skipped without a handle or on a
        ' closing form.
        If hadCustomSortOrGrouping AndAlso IsHandleCreated AndAlso Not IsDisposed AndAlso Not Disposing Then
            BeginInvoke(New MethodInvoker(Sub()
                                              If IsDisposed OrElse Disposing Then Exit Sub
                                              _restoringUnitOrder = True
                                              Try
                                                  GridView2.ClearGrouping()
                                                  GridView2.ClearSorting()
                                                  GridView2.RefreshData()
                                              Finally
                                                  _restoringUnitOrder = False
                                              End Try
                                          End Sub))
        End If
    End Sub
End Class
