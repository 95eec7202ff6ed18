' Handles the invoice grid's context-menu commands and the grid's fast-edit mode. The commands
' read the focused row and act on it: they queue it into a temporary purchase list, show a price
' picker whose choice goes back through SetSar, open the item's folder or archive, enter assembly
' components, or re-copy item names into the invoice lines. Fast-edit mode unlocks the columns
' chosen by FastGrid_CanEditColumn. It also saves each column's original options in the
' FastGridOld dictionaries, but only on the first enable. Later calls, including those made after
' the layout service restores GridView1, only reapply the rules, so the saved snapshot keeps its
' pre-edit values.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraReports.UI
Imports System.Diagnostics
Imports System.IO
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.XtraScheduler

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BarAddToFatoraTempShra_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarAddToFatoraTempShra.ItemClick
        ' IDs are read from display text and the quantities and cost from cell values, all
        ' converted with OBJ.ToDec, then passed to AddToFatoraTempShra; no item name is read from
        ' the grid.
        Dim ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
        Dim ItemName = DBNull.Value.ToString
        Dim UnitID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colUnitID))
        Dim UnitKmia = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colUnitKmia))
        Dim FatoraKmia = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colFatoraKmia))
        Dim ItemKmia = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colKmia))
        Dim ItemCost = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemCost))
        AddToFatoraTempShra(ItemID, ItemName, UnitID, UnitKmia, FatoraKmia, ItemKmia, ItemCost, True)
    End Sub
    Private Sub BarShowItemPrice_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShowItemPrice.ItemClick
        Try
            ' The user may proceed when no user row is loaded, or when both ChangeSarPay and
            ' ShowSarPay equal 1; because the operator is And rather than AndAlso, both fields are
            ' read.
            If IsNothing(UserDr) OrElse (UserDr("ChangeSarPay") = 1 And UserDr("ShowSarPay") = 1) Then
                ' A focused row with no item, or with item ID 0, ends the command silently.
                If IsNothing(GridView1.GetFocusedRowCellValue(colItemID)) OrElse OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID)) = 0 Then : Exit Sub : End If
                Dim ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID))
                ' The item cost is refreshed before any query runs, so the cost row built below
                ' reads TblItem after that refresh.
                FrmItem.RefreshItemCost(ItemID)
                ' The currency name is appended to the labels of the three sale prices.
                Dim CurrName = OBJ.GetValue("SELECT CurrName FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemCurrID)), "CurrName")
                Dim f As New FrmSearch
                ' Only users with BarMojmalDakhl, or sessions with no user row, also see the cost
                ' and last-purchase rows.
                If IsNothing(UserDr) OrElse UserDr("BarMojmalDakhl") = 1 Then
                    ' Each UNION branch yields one price row, with SortOrder fixing the display
                    ' order 1 to 5. Row 5 takes the newest qualifying purchase line (sheet type 2,
                    ' 6 or 14, KmiaShra above 0, no KmiaPay, not waiting or deleted) and divides
                    ' CurrSar by UnitKmia, treating 0 as 1. For example, CurrSar 120 with UnitKmia
                    ' 12 gives 10.000 followed by the currency name.
                    Dim Q = "SELECT * FROM (SELECT 1 AS SortOrder, ItemID AS i, ItemID AS no, Col5=N'السعر الأول - " & CurrName & "', FORMAT(ItemSar,'n3') AS name FROM TblItem WHERE ItemID=" & ItemID &
                             " UNION ALL SELECT 2, ItemID, ItemID, N'السعر الثاني - " & CurrName & "', " &
                             "FORMAT(ItemSarJ,'n3') FROM TblItem WHERE ItemID=" & ItemID & " UNION ALL SELECT 3, ItemID, ItemID, N'السعر الثالث - " & CurrName & "', " &
                             "FORMAT(ItemSarJJ,'n3') FROM TblItem WHERE ItemID=" & ItemID & " UNION ALL SELECT 4, ItemID, ItemID, N'سعر التكلفة', FORMAT(ItemCost,'n3') FROM TblItem WHERE ItemID=" & ItemID &
                             " UNION ALL SELECT 5, ItemID, ItemID, N'أخر سعر شراء', " &
                             "(SELECT TOP(1) CONVERT(nvarchar,FORMAT(CurrSar/ISNULL(NULLIF(UnitKmia,0),1),'n3')) + ' ' + " &
                             "(SELECT CurrName FROM TblCurrency WHERE CurrID=b.CurrID) " &
                             "FROM TblFatoraHaraka a JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " &
                             "JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE a.ItemID=" & ItemID & " AND (s.DocumentType IN (2,6,14)) AND a.KmiaShra>0 AND ISNULL(a.KmiaPay,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND b.DocumentWait<>1 AND b.Del<>1 " &
                             "ORDER BY b.DocumentDate DESC, a.IDNumber DESC) FROM TblItem WHERE ItemID=" & ItemID & ") AS ItemSar ORDER BY SortOrder"

                    f.Query = Q
                Else
                    ' This reduced query returns only the three sale-price rows.
                    Dim Q = "SELECT * FROM (SELECT 1 AS SortOrder, ItemID AS i, ItemID AS no, Col5=N'السعر الأول - " & CurrName & "', FORMAT(ItemSar,'n3') AS name FROM TblItem WHERE ItemID=" & ItemID &
                    " UNION ALL SELECT 2, ItemID, ItemID, N'السعر الثاني - " & CurrName & "', " &
                             "FORMAT(ItemSarJ,'n3') FROM TblItem WHERE ItemID=" & ItemID & " UNION ALL SELECT 3, ItemID, ItemID, N'السعر الثالث - " & CurrName & "', " &
                             "FORMAT(ItemSarJJ,'n3') FROM TblItem WHERE ItemID=" & ItemID & ") AS ItemSar ORDER BY SortOrder"
                    f.Query = Q
                End If
                ' The picker shows Col5 as the label column and the formatted price in the name
                ' column, which is pinned to the right.
                f.GridView1.Columns.ColumnByName("colCol5").Visible = True
                f.GridView1.Columns.ColumnByName("colCol5").Caption = "الاسـم"
                f.GridView1.Columns.ColumnByName("colCol5").MinWidth = 200
                f.GridView1.Columns.ColumnByName("colName").Caption = "الـسـعـر"
                f.GridView1.Columns.ColumnByName("colName").MinWidth = 100
                f.GridView1.Columns.ColumnByName("colName").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right

                ' Using disposes the picker once the modal dialog closes.
                Using f
                    f.ShowDialog()
                    ' ReturnedName carries the chosen row's price text; when it converts to 0,
                    ' nothing is written.
                    If OBJ.ToDec(f.ReturnedName) <> 0 Then
                        ' The invoice line is identified by its IDNumber text; a line without one
                        ' cannot receive the price, so the command exits.
                        Dim BarCode = GridView1.GetFocusedRowCellDisplayText(colIDNumber)
                        If BarCode = "" Then : Exit Sub : End If
                        Dim Sar = OBJ.ToDec(f.ReturnedName)
                        Call SetSar(BarCode, Sar, 0, False, False, False, True, Nothing)
                    End If
                End Using
            Else
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        Catch ex As Exception
            ' Any failure is reported through ShowFailure, tagged with this handler's name.
            FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", ex, "FrmFatora.BarShowItemPrice_ItemClick", Me, "", "")
        End Try
    End Sub
    Private Sub BarShowItemUnity_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShowItemUnity.ItemClick
        ' The double-click handler is reused with the unit-name column's name, so this behaves
        ' like double-clicking that column on the focused row.
        GridView1_DoubleClick(Nothing, Nothing, colUnitName.Name, False, Nothing)
    End Sub
    Private Sub BarShowItemFolder_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShowItemFolder.ItemClick
        OpenItemFolderShortcut(OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID)))
    End Sub
    ''' <summary>
    ''' The item folder is ITEMS\&lt;item ID&gt;, placed beside the database's data folder. Both
    ''' levels are created if absent, then the folder is opened through the shell.
    ''' </summary>
    Private Sub OpenItemFolderShortcut(ByVal TmpItemID As Long)
        Try
            If TmpItemID = 0 Then : Exit Sub : End If
            Dim DataSourcePath As String = ""
            ' Without a sharing path, the location comes from SQL Server's sys.database_files;
            ' with one, WithoutDataFolder adjusts the configured path.
            If SharingPath = "" Then
                DataSourcePath = "SELECT physical_name FROM sys.database_files"
                DataSourcePath = OBJ.GetValue(DataSourcePath, "physical_name")
            Else
                DataSourcePath = SharingPath
                DataSourcePath = VelratoServiceConnectionConfig.WithoutDataFolder(DataSourcePath)
            End If

            ' When the path is not reachable from this machine, the server path is turned into a
            ' share path. For example, D:\SQL\DATA\Shop.mdf on server SRV becomes
            ' \\SRV\D\SQL\DATA\Shop.mdf, because every colon is removed.
            If Not File.Exists(DataSourcePath) Then
                If SharingPath = "" Then
                    DataSourcePath = "\\" & ServerName & "\" & DataSourcePath
                    DataSourcePath = DataSourcePath.Replace(":", "")
                End If
            End If
            ' The data-file suffix \DATA\<DataBaseName>.mdf is removed and \ITEMS appended, so
            ' \\SRV\D\SQL\DATA\Shop.mdf gives \\SRV\D\SQL\ITEMS. The string Replace is
            ' case-sensitive.
            Dim ItemsPath As String = DataSourcePath.Replace("\DATA\" & DataBaseName & ".mdf", "") & "\ITEMS"
            Dim MyDocPath As String = ItemsPath & "\" & TmpItemID
            If System.IO.Directory.Exists(ItemsPath) = False Then : System.IO.Directory.CreateDirectory(ItemsPath) : End If
            If System.IO.Directory.Exists(MyDocPath) = False Then : System.IO.Directory.CreateDirectory(MyDocPath) : End If
            Dim strCmdText As String
            strCmdText = ""
            Dim MyProcess As New Process()
            ' Starting a directory path opens it in the system file browser.
            Process.Start(MyDocPath, strCmdText)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", ex, "FrmFatora.BarShowItemFolder_ItemClick", Me, "", "")
        End Try
    End Sub
    Private Sub BarShowItemArsheef_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShowItemArsheef.ItemClick
        OpenItemArchiveShortcut(OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID)), GridView1.GetFocusedRowCellDisplayText(colItemName))
    End Sub
    Private Sub OpenItemArchiveShortcut(ByVal TmpItemID As Long, ByVal selectedItemName As String)
        Try
            ' Item ID 0 means there is no item to archive, so nothing opens.
            If TmpItemID = 0 Then : Exit Sub : End If
            Dim ID = OBJ.ToDec(TmpItemID)
            ' The item ID, a fixed numeric argument and captions that include the focused item's
            ' name are handed to the archive launcher.
            SilaArchiveLauncher.Open(Me, OBJ.ToDec(88888888), ID, "بيانات صنـف", "item", False,
                                      "إضـافـة مـسـتند | " & selectedItemName)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", ex, "FrmFatora.BarShowItemArsheef_ItemClick", Me, "", "")
        End Try
    End Sub

    Private Sub BarEnterTarkeba_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarEnterTarkeba.ItemClick
        Try
            ' The assembly components are expanded for the focused item, using the line's quantity
            ' from colKmia.
            If IsNothing(GridView1.GetFocusedRowCellValue(colItemID)) OrElse OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID)) = 0 Then : Exit Sub : End If
            Dim MainItemID = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID))
            Dim kmiaShra = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colKmia))
            GetMontajTarkeba(OBJ.ToDec(MainItemID), kmiaShra)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", ex, "FrmFatora.BarEnterTarkeba_ItemClick", Me, "", "")
        End Try
    End Sub

    Private Sub BaUpdateItemName_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BaUpdateItemName.ItemClick
        Try
            Dim Q As String = ""
            ' Every line of the current invoice, matched on both FatoraID and the sheet's document
            ' type, gets its ItemName re-copied from TblItem.
            Q = "UPDATE TblFatoraHaraka  SET ItemName=(SELECT ItemName FROM TblItem WHERE ItemID=TblFatoraHaraka.ItemID) " &
                "WHERE  FatoraID=" & OBJ.ToDec(FatoraID.Text) & "  AND  DocumentType=" & DocumentType_Sheet & ""

            ' In manufacturing-batch mode the statement runs through the batch runner, and the
            ' call blocks until it finishes. Both paths return error text, where an empty trimmed
            ' string counts as success.
            If IsManufacturingBatchUiActive Then
                ERR = RunManufacturingBatchRawSqlAsync(False, New String() {Q}).GetAwaiter().GetResult()
            Else
                ERR = OBJ.SqlCommand(Q, 0)
            End If
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.BaUpdateItemName_ItemClick", Me, ERR, "")
            Else
                XtraMessageBox.Show("تم تحديث اسماء الأصناف بنجاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' The grid is reloaded whether or not the update succeeded, so it shows what the
            ' database now holds.
            FillGrid("", -1, False, FatoraGridRefreshMode.Full)
            Exit Sub
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", ex, "FrmFatora.BaUpdateItemName_ItemClick", Me, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for the six quantity and dimension columns, matched by column Name.
    ''' </summary>
    Private Function FastGrid_IsDifferenceColumn(ByVal colName As String) As Boolean
        Return colName = colFatoraKmia.Name OrElse colName = colMaxUnitKmia.Name OrElse colName = colAltol.Name OrElse
               colName = colAlard.Name OrElse colName = colAlertefa.Name OrElse colName = colAladad.Name
    End Function

    Private Sub BarGridEdit_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarGridEdit.ItemClick
        ' A click while fast edit is already on, or still starting, is ignored.
        If FastGridEditWorking OrElse FastGridEditEnabled Then : Exit Sub : End If
        FastGrid_StartEdit()
    End Sub

    ''' <summary>
    ''' The first enable saves the view-level options and clears the old snapshots before ApplyRules
    ''' records fresh ones. Later calls skip recording, so the originals are not overwritten with
    ''' already-unlocked values.
    ''' </summary>
    Private Sub FastGrid_EnableAlways()
        If IsDisposed OrElse Disposing Then : Exit Sub : End If

        If FastGridEditEnabled Then
            FastGrid_ApplyRules(False)
        Else
            FastGridEditEnabled = True
            FastGridEditPending = False
            FastGridEditWorking = False
            FastGridOldAllowEdit.Clear()
            FastGridOldAllowFocus.Clear()
            FastGridOldReadOnlyCol.Clear()
            FastGridOldColumnEdit.Clear()
            FastGridOldEditable = GridView1.OptionsBehavior.Editable
            FastGridOldReadOnly = GridView1.OptionsBehavior.ReadOnly
            FastGridOldEditorShowMode = GridView1.OptionsBehavior.EditorShowMode
            FastGrid_ApplyRules(True)
        End If
    End Sub

    ''' <summary>
    ''' The handler is added on Load and removed on Disposed, so the layout service stops calling
    ''' into a disposed form.
    ''' </summary>
    Private Sub AttachFastGridLayoutRestore(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf FastGridLayoutRestored
    End Sub

    Private Sub DetachFastGridLayoutRestore(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf FastGridLayoutRestored
    End Sub

    ''' <summary>
    ''' A restored layout can bring back the saved column options, so the fast-edit rules are
    ''' reapplied, but only when GridView1 itself was restored.
    ''' </summary>
    Private Sub FastGridLayoutRestored(ByVal restoredView As Object)
        If IsDisposed OrElse Disposing Then : Exit Sub : End If
        If restoredView Is GridView1 Then
            FastGrid_EnableAlways()
        End If
    End Sub

    Private Sub FastGrid_StartEdit()
        If FastGridEditEnabled Then
            Exit Sub
        End If

        FastGrid_EnableAlways()
        ' A failure to set the caption is swallowed so that editing still starts.
        Try : BarGridEdit.Caption = "إيقاف التعديل السريع" : Catch : End Try

        ' The editor opens at once on the focused cell only if its column passes the edit rules.
        GridView1.Focus()
        If FastGrid_CanEditColumn(GridView1.FocusedColumn) Then
            GridView1.ShowEditor()
        End If

    End Sub

    ''' <summary>
    ''' BeginUpdate and EndUpdate wrap all option changes so the view refreshes once. EndUpdate sits
    ''' in Finally so that an exception cannot leave the view locked.
    ''' </summary>
    Private Sub FastGrid_ApplyRules(ByVal recordOld As Boolean)
        GridView1.BeginUpdate()
        Try
            If Not GridView1.OptionsBehavior.Editable Then GridView1.OptionsBehavior.Editable = True
            If GridView1.OptionsBehavior.ReadOnly Then GridView1.OptionsBehavior.ReadOnly = False
            If GridView1.OptionsBehavior.EditorShowMode <> DevExpress.Utils.EditorShowMode.MouseDownFocused Then
                GridView1.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseDownFocused
            End If

            ' The shared text editor is created once and registered with the grid's repository,
            ' then reused on later calls.
            If FastGridTextEditRepository Is Nothing Then
                FastGridTextEditRepository = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
                FastGridTextEditRepository.NullText = ""
                GridView1.GridControl.RepositoryItems.Add(FastGridTextEditRepository)
            End If

            For Each col As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
                ' Column snapshots are keyed by column Name and taken before any option on that
                ' column is changed.
                If recordOld Then
                    FastGridOldAllowEdit(col.Name) = col.OptionsColumn.AllowEdit
                    FastGridOldAllowFocus(col.Name) = col.OptionsColumn.AllowFocus
                    FastGridOldReadOnlyCol(col.Name) = col.OptionsColumn.ReadOnly
                    FastGridOldColumnEdit(col.Name) = col.ColumnEdit
                End If

                ' Editable columns are unlocked and, when FastGrid_UseTextEditor agrees, given the
                ' shared text editor. Every other column is made read-only and unfocusable, and
                ' each property is written only when its value differs.
                If FastGrid_CanEditColumn(col) Then
                    If col.OptionsColumn.ReadOnly Then col.OptionsColumn.ReadOnly = False
                    If Not col.OptionsColumn.AllowEdit Then col.OptionsColumn.AllowEdit = True
                    If Not col.OptionsColumn.AllowFocus Then col.OptionsColumn.AllowFocus = True

                    If FastGrid_UseTextEditor(col) AndAlso col.ColumnEdit IsNot FastGridTextEditRepository Then
                        col.ColumnEdit = FastGridTextEditRepository
                    End If
                Else
                    If Not col.OptionsColumn.ReadOnly Then col.OptionsColumn.ReadOnly = True
                    If col.OptionsColumn.AllowEdit Then col.OptionsColumn.AllowEdit = False
                    If col.OptionsColumn.AllowFocus Then col.OptionsColumn.AllowFocus = False
                End If
            Next
        Finally
            GridView1.EndUpdate()
        End Try
        ' The entry-row state is applied after EndUpdate, once the column rules are in place.
        ApplyEntryRowState()
    End Sub

End Class
