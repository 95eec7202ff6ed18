' Handles the item-search form's toolbar actions on the focused or selected grid rows, its row
' colouring, wheel navigation and language toggle, and the async pipeline that refills the grid.
' Opening the barcode dialog, the per-item folder and the archive all start by reading the focused
' row's item ID and stop when it converts to 0. Grid refreshes go through RunFillGridRequestAsync.
' It shares _fillGridCTS, _fillGridRequestSignature and _fillGridRequestVersion across calls, so a
' newer request cancels an older one and the older one's results are dropped.
Imports System.Data.SqlClient
Imports DevExpress.DXperience.Demos
Imports DevExpress.Skins
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports System.Text.Encoding
Imports DevExpress.XtraRichEdit.Layout
Imports DevExpress.XtraRichEdit.Forms
Imports DevExpress.XtraTreeList.Scaling

Partial Public Class FrmSearchItem
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BarBarcodeCreator_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBarcodeCreator.ItemClick
        If MedicalPricesRestricted Then Exit Sub

        Try

            ' Nothing is opened when the focused row's item ID converts to 0, for example when no
            ' row is focused.
            If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID)) = 0 Then Exit Sub

            Dim itemText As String = GridView1.GetFocusedRowCellDisplayText(colItemName).ToString.Trim
            Dim itemBC As String = GridView1.GetFocusedRowCellDisplayText(colDefultItemBarcode).ToString.Trim
            Dim MyCaption As String = ""

            MyCaption = "سعر البيع: " & GridView1.GetFocusedRowCellDisplayText(colItemSar).ToString.Trim

            Dim FrmQuick As New FrmBarcodeCreator
            FrmQuick.MinimizeBox = False
            FrmQuick.MaximizeBox = False
            ' With exactly one selected row the dialog runs in single mode. With several it runs
            ' in multi-code mode. With none, neither branch runs and the dialog opens with its own
            ' defaults.
            If GridView1.SelectedRowsCount = 1 Then

                FrmQuick.GridControl1.Visible = True
                FrmQuick.GroupControl1.Visible = True
                FrmQuick.GridControl2.Visible = False

                ' The barcode, title and captions are passed only when the item has a default
                ' barcode. Otherwise single mode opens with empty inputs.
                If itemBC <> "" Then

                    FrmQuick.TempBarcode = itemBC
                    Dim Mytitle As String = ""
                    Dim rTable As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT * FROM TblInfo", 30)
                    If IsNothing(rTable) = False Then
                        ' The title comes from the Titel column of the first TblInfo row. It stays
                        ' empty when the query returns Nothing or no rows.
                        If rTable.Rows.Count > 0 Then Mytitle = rTable.Rows(0).Item("Titel").ToString
                    End If
                    FrmQuick.TempTitel = Mytitle

                    FrmQuick.TempText1 = itemText
                    FrmQuick.TempText2 = MyCaption

                End If

            ElseIf GridView1.SelectedRowsCount > 1 Then

                FrmQuick.GridControl1.Visible = False
                FrmQuick.GroupControl1.Visible = False
                FrmQuick.GridControl2.Visible = True
                FrmQuick.ISMultiCode = True
                FrmQuick.ISMakhzonMelsavel = True
                ' The whole grid's data goes to the dialog as a table, while IDNumberList narrows
                ' it to the selected items.
                FrmQuick.TempDT = OBJ.GetDtFromGridView(GridView1)
                For Each SelectedRowHandle As Integer In GridView1.GetSelectedRows()
                    ' Negative handles are group rows, which carry no item, so they are skipped.
                    If SelectedRowHandle >= 0 Then
                        Dim MyRowId As Long = OBJ.ToDec(GridView1.GetRowCellValue(SelectedRowHandle, colItemID))
                        FrmQuick.IDNumberList.Add(MyRowId)
                    End If
                Next
            End If

            FrmQuick.ShowDialog(Me)
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            FrmQuick.Dispose()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchItem.BarBarcodeCreator_ItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    Private Sub BarShowItemFolder_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShowItemFolder.ItemClick
        If MedicalPricesRestricted Then Exit Sub

        Try

            Dim _ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
            If _ItemID = 0 Then Exit Sub

            Dim FilePath As String = ""

            ' Without a shared path, the base path comes from the database's physical file name as
            ' SQL Server reports it.
            If SharingPath = "" Then
                FilePath = OBJ.GetValue("SELECT physical_name FROM sys.database_files", "physical_name")
            Else
                FilePath = SharingPath
                FilePath = VelratoServiceConnectionConfig.WithoutDataFolder(FilePath)
            End If
            ' When that path does not exist on this machine, it is rewritten as a UNC path on the
            ' server with the colon removed. For example, with ServerName SRV, C:\X\DATA\Db.mdf
            ' becomes \\SRV\C\X\DATA\Db.mdf.
            If System.IO.File.Exists(FilePath) = False Then
                If SharingPath = "" Then

                    FilePath = "\\" & ServerName & "\" & FilePath
                    FilePath = FilePath.Replace(":", "")
                End If
            End If
            ' Removing \DATA\<DataBaseName>.mdf and appending \ITEMS turns \\SRV\C\X\DATA\Db.mdf
            ' (DataBaseName Db) into \\SRV\C\X\ITEMS. The item's folder is then
            ' \\SRV\C\X\ITEMS\<ItemID>.
            Dim FilePath1 As String = FilePath.Replace("\DATA\" & DataBaseName & ".mdf", "") + "\ITEMS"
            Dim ItemID1 As Object = FilePath1 + "\" & _ItemID
            Dim FolderExists As Boolean = System.IO.Directory.Exists(FilePath1)
            If Not FolderExists Then
                System.IO.Directory.CreateDirectory(FilePath1)
            End If
            Dim ItemFolderExists As Boolean = System.IO.Directory.Exists(ItemID1)

            If Not ItemFolderExists Then
                System.IO.Directory.CreateDirectory(ItemID1)
            End If

            ' Starting a folder path opens it in the shell's file browser.
            Process.Start(ItemID1, "")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchItem.BarShowItemFolder_ItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    Private Sub BarShowItemArsheef_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShowItemArsheef.ItemClick
        If MedicalPricesRestricted Then Exit Sub

        Try

            Dim _ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
            If _ItemID = 0 Then Exit Sub
            Dim ProductID As Object = OBJ.ToDec(_ItemID)
            ' The focused item's ID goes to the archive as the record key, and the item name text
            ' is included in the dialog caption.
            SilaArchiveLauncher.Open(Me, OBJ.ToDec(88888888), ProductID, "بيانات صنـف", "item", False, "إضـافـة مـسـتند | " & ItemName.Text)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchItem.BarShowItemArsheef_ItemClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        If Not (GridView1.RowCount = 0 Or e.RowHandle < 0) Then

            ' When ProgDr("SystemEdit_Car") is 0, rows whose colIStoreMelsavel value is at most 0
            ' turn coral unless the item type is 1 or 4. Otherwise the car columns decide the
            ' colour.
            If ProgDr("SystemEdit_Car") = 0 Then
                Dim ItemNoMelsavel As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colIStoreMelsavel)) <= 0
                Dim _itemType As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colItemType))
                Dim CouldSell As Object = _itemType = 1 OrElse _itemType = 4

                If ItemNoMelsavel AndAlso CouldSell = False Then

                    e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightCoral)

                Else
                    ' Setting BackColor2 equal to BackColor clears any leftover highlight, because
                    ' grid rows are restyled as they are reused.
                    e.Appearance.BackColor2 = e.Appearance.BackColor
                End If
            Else

                ' Car flags are checked in priority order: sale (green), then hajez (orange), then
                ' store (blue). For example, CarSale 0 with CarHajez 1 gives orange even when
                ' CarStore is 1.
                If OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colCarSale)) = 1 Then
                    e.Appearance.BackColor2 = Color.FromArgb(150, Color.MediumSeaGreen)
                Else
                    e.Appearance.BackColor2 = e.Appearance.BackColor

                    If OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colCarHajez)) = 1 Then
                        e.Appearance.BackColor2 = Color.FromArgb(150, Color.Orange)
                    Else
                        e.Appearance.BackColor2 = e.Appearance.BackColor
                        If OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colCarStore)) = 1 Then
                            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightBlue)
                        Else
                            e.Appearance.BackColor2 = e.Appearance.BackColor
                        End If

                    End If

                End If

            End If

            ' The theme helper runs after the colour is chosen, for data rows only.
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        End If
    End Sub

    'BTN Click Change Language 
    Private Sub BtnLanguage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLanguage.Click

        ' The button text toggles only between "Ar" and "En". Any other text is left unchanged.
        If BtnLanguage.Text = "Ar" Then
            BtnLanguage.Text = "En"

        ElseIf BtnLanguage.Text = "En" Then
            BtnLanguage.Text = "Ar"

        End If
        ' Focus goes back to the name box so the user can keep typing after switching.
        ItemName.Select()
    End Sub
    ''' <summary>
    ''' Each wheel event moves focus by exactly one row, whatever the delta size. The event is then
    ''' marked handled so the grid does not also scroll.
    ''' </summary>
    Private Sub GridView1_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            ' The grid takes focus first so that the keyboard follows the row the wheel selects.
            GridView1.Focus()

            Dim currentRow As Integer = GridView1.FocusedRowHandle

            If e.Delta > 0 Then
                ' التمرير لأعلى
                If currentRow > 0 Then
                    GridView1.FocusedRowHandle = currentRow - 1
                End If
            Else
                ' التمرير لأسفل
                If currentRow < GridView1.RowCount - 1 Then
                    GridView1.FocusedRowHandle = currentRow + 1
                End If
            End If

            ' منع حدوث تمرير إضافي
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If


    End Sub

    Private Sub ChSelectAllItem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChSelectAllItem.CheckedChanged
        ' FormLoadOk keeps the search from running while the form is still loading and setting
        ' this checkbox.
        If Not (FormLoadOk = False) Then
            Call SearchItem(False)
        End If
    End Sub

    ''' <summary>
    ''' Snapshot of the search inputs and the grid's view state: filter, sort, focused item, top row
    ''' and whether the grid had focus. Nullable IDs keep "not chosen" apart from every real ID.
    ''' </summary>
    Private NotInheritable Class RememberedSearchState
        Public Text As String

        Public CategoryID As Long?

        Public CategoryText As String

        Public GroupID As Long?

        Public ClassificationID As Long?

        Public FilterString As String

        Public Sort As List(Of KeyValuePair(Of String, DevExpress.Data.ColumnSortOrder))

        Public FocusItemID As Long

        Public TopRowIndex As Integer

        Public FocusGrid As Boolean

    End Class

    ''' <summary>
    ''' Two SQL fragments produced by building a search. Both default to empty strings so they can
    ''' be concatenated without null checks.
    ''' </summary>
    Private NotInheritable Class ItemSearchQuery
        Public WherePart As String = ""

        Public BarcodeJoins As String = ""

    End Class

    Private Async Sub RefreshAfterEscClear()
        Try
            ' An empty query and empty extra signature reload the grid unfiltered. Any exception
            ' is absorbed because nothing awaits this Async Sub.
            Await RunFillGridRequestAsync("", "", Nothing, Nothing, "")
        Catch
        End Try
    End Sub

    Private Async Function LoadTblItemColumnNamesAsync(ByVal cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task
        ' TOP(0) returns only the column layout, with no rows, and it is cached under a fixed key
        ' so later calls skip the query.
        Dim schemaTable As DataTable = Await VelratoReadOnlyDataLoader.GetCachedDataTableAsync("Static.TblItem.Schema", "SELECT TOP(0) * FROM TblItem", 30, cancellationToken).ConfigureAwait(False)
        cancellationToken.ThrowIfCancellationRequested()
        ' Lookups ignore case, so "ItemName" and "itemname" both match.
        Dim columnNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If schemaTable IsNot Nothing Then
            For Each schemaColumn As DataColumn In schemaTable.Columns
                columnNames.Add(schemaColumn.ColumnName)
            Next
        End If

        cancellationToken.ThrowIfCancellationRequested()
        ' Because of ConfigureAwait(False) this may run off the UI thread, so the method only
        ' assigns the field and touches no controls. On cancellation the previous set is kept.
        _tblItemColumnNames = columnNames
    End Function

    Private Async Function RunFillGridRequestAsync(query As String, Optional extraSignature As String = "", Optional extraAltasnefQuery As String = Nothing, Optional requestSignature As String = Nothing, Optional barcodeJoins As String = "") As System.Threading.Tasks.Task
        If IsFormUnavailable() Then Exit Function

        Dim resolvedRequestSignature As String = If(requestSignature, BuildFillGridSignature(query, extraSignature))

        ' A request whose signature matches one already in flight is dropped instead of restarted.
        If String.Equals(_fillGridRequestSignature, resolvedRequestSignature, StringComparison.Ordinal) Then Exit Function

        CancelFillGridRequest()
        _fillGridCTS = New System.Threading.CancellationTokenSource
        _fillGridRequestSignature = resolvedRequestSignature

        ' The version is incremented atomically, and every later step compares against it. If
        ' request 1 is still running when request 2 arrives, request 1 finds 1 ≠ 2 after its await
        ' and exits without applying anything.
        Dim requestVersion As Integer = Threading.Interlocked.Increment(_fillGridRequestVersion)
        Dim cancellationToken As System.Threading.CancellationToken = _fillGridCTS.Token

        Try
            Await FillGrid(query, cancellationToken, requestVersion, barcodeJoins)

            If cancellationToken.IsCancellationRequested OrElse IsFormUnavailable() OrElse requestVersion <> _fillGridRequestVersion Then
                Exit Function
            End If

            ' The extra step runs only when _lastSuccessfulFillGridVersion equals this request's
            ' version.
            If _lastSuccessfulFillGridVersion <> requestVersion Then Exit Function

            If String.IsNullOrWhiteSpace(extraAltasnefQuery) = False Then
                Await FillGridItemAltasnef(extraAltasnefQuery, cancellationToken, requestVersion)
            End If

            If cancellationToken.IsCancellationRequested OrElse IsFormUnavailable() OrElse requestVersion <> _fillGridRequestVersion Then
                Exit Function
            End If

            ' The applied signature is recorded only when both steps finished for the newest
            ' request.
            _lastAppliedRequestSignature = resolvedRequestSignature
        Catch ex As OperationCanceledException

        Finally
            ' The in-flight signature is cleared only if it is still this request's. If a newer
            ' request has already replaced it, that signature stays, so its duplicate check keeps
            ' working.
            If String.Equals(_fillGridRequestSignature, resolvedRequestSignature, StringComparison.Ordinal) Then
                _fillGridRequestSignature = String.Empty
            End If
        End Try
    End Function

End Class
