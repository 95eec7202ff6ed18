' Provides the editing helpers behind the form's entry grid: which columns may open an editor, a
' one-row snapshot used to detect or undo edits, default currency and tree display values written
' into DataRows, and programmatic focus movement. A snapshot is keyed by IDNumber, and only one
' can exist at a time. It must be cleared or restored before another row can be captured. Focus
' requests go into shared pending-focus fields through QaidGridSetPendingFocus, and
' QaidGridApplyPendingFocus consumes them once QaidGridCompletedLoadVersion reaches the version
' the request waits for. Deferred variants post through BeginInvoke and resolve the row again from
' a token at run time. QaidGridProgrammaticNavigation and QaidGridInternalUpdate are raised only
' around programmatic changes and are reset in Finally blocks.
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid
Imports TelvaBex.TelvaBexModule

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The row-level gate QaidGridCanEditRows is checked first, and any column not listed here
    ''' returns False. colma and colda are editable only while visible. The cost column and the two
    ''' GarmetraAmal columns follow the ReadOnly and Enabled state of the matching form editors, so
    ''' locking those editors also locks the grid cells.
    ''' </summary>
    Private Function QaidGridCanEditColumn(ByVal column As DevExpress.XtraGrid.Columns.GridColumn) As Boolean
        ' فحص فوري قبل إظهار المحرر.
        If Not QaidGridCanEditRows() Then Return False
        If IsNothing(column) Then Return False
        If column.Name = colTreeName.Name Then Return True
        If column.Name = colCurrma.Name OrElse column.Name = colCurrda.Name Then Return True
        If column.Name = colNote.Name Then Return True
        If column.Name = colCurrSarf.Name Then Return True
        If column.Name = colma.Name OrElse column.Name = colda.Name Then
            Return column.Visible
        End If
        If column.Name = colCurrName.Name Then Return True
        If column.Name = colTreeCostName.Name Then Return Not TreeCostName.ReadOnly
        If column.Name = colGarmetraAmalName.Name Then Return GarmetraAmalName.Enabled AndAlso Not GarmetraAmalName.ReadOnly
        If column.Name = colGarmetraAmalHarakaType.Name Then
            Return GarmetraAmalName.Enabled AndAlso Not GarmetraAmalName.ReadOnly AndAlso GarmetraAmalHarakaType.Enabled
        End If
        Return False
    End Function
    ''' <summary>
    ''' Capture and comparison share this list. A field that the row's table lacks is skipped in
    ''' both, so adding a name here is harmless for tables without that column.
    ''' </summary>
    Private Function QaidGridSnapshotFields() As String()
        Return New String() {"TreeID", "TreeName", "TreeParentName", "TreeCostID", "TreeCostName", "ProjectID", "ProjectName", "ProjectItemID", "ProjectItemName", "Currma", "Currda", "CurrID", "CurrName", "CurrSarf", "ma", "da", "Note", "GarmetraAmalID", "GarmetraAmalName", "GarmetraAmalState", "GarmetraAmalHarakaType"}
    End Function
    ''' <summary>
    ''' Only the first call after a clear records anything, so the snapshot keeps the values from
    ''' before editing began even if this is called again during the edit. Rows whose IDNumber is 0
    ''' are never captured, so QaidGridSnapshotHasChanges always reports them as changed.
    ''' </summary>
    Private Sub QaidGridCaptureSnapshot(ByVal rowHandle As Integer)
        If Not IsNothing(QaidGridSnapshot) Then Exit Sub
        Dim r = QaidGridGetDataRow(rowHandle)
        If IsNothing(r) Then Exit Sub
        Dim id = QaidGridLong(r, "IDNumber")
        If id = 0 Then Exit Sub
        QaidGridSnapshotIDNumber = id
        QaidGridSnapshot = New Dictionary(Of String, Object)
        For Each f As String In QaidGridSnapshotFields()
            If QaidGridHasField(r, f) Then QaidGridSnapshot(f) = QaidGridGetField(r, f)
        Next
    End Sub
    Private Sub QaidGridClearSnapshot()
        QaidGridSnapshotIDNumber = 0
        QaidGridSnapshot = Nothing
    End Sub
    ''' <summary>
    ''' Values are written back only if the row at this handle still carries the captured IDNumber.
    ''' On a mismatch the method exits before the Try block and the snapshot survives. Otherwise
    ''' QaidGridInternalUpdate stays True during the writes, and the snapshot is cleared in Finally
    ''' even if a write throws.
    ''' </summary>
    Private Sub QaidGridRestoreSnapshot(ByVal rowHandle As Integer)
        If IsNothing(QaidGridSnapshot) Then Exit Sub
        Dim r = QaidGridGetDataRow(rowHandle)
        If IsNothing(r) OrElse QaidGridLong(r, "IDNumber") <> QaidGridSnapshotIDNumber Then Exit Sub
        QaidGridInternalUpdate = True
        Try
            For Each kv In QaidGridSnapshot
                QaidGridSetField(r, kv.Key, kv.Value)
            Next
            GridView1.RefreshData()
        Finally
            QaidGridInternalUpdate = False
            QaidGridClearSnapshot()
        End Try
    End Sub
    ''' <summary>
    ''' A missing snapshot, a null row or an IDNumber mismatch all count as changed, which errs
    ''' toward treating the row as edited.
    ''' </summary>
    Private Function QaidGridSnapshotHasChanges(ByVal row As DataRow) As Boolean
        If IsNothing(QaidGridSnapshot) Then Return True
        If IsNothing(row) Then Return True
        If QaidGridLong(row, "IDNumber") <> QaidGridSnapshotIDNumber Then Return True
        For Each f As String In QaidGridSnapshotFields()
            If QaidGridHasField(row, f) Then
                Dim old As Object = Nothing
                If QaidGridSnapshot.ContainsKey(f) Then old = QaidGridSnapshot(f)
                Dim nv = QaidGridGetField(row, f)
                ' The numeric comparison is tried first, so 100 and 100.00 are equal. The string
                ' comparison is reached only when both values convert to zero. It trims the values
                ' and treats Nothing and DBNull as an empty string.
                If OBJ.ToDec(old) <> 0 OrElse OBJ.ToDec(nv) <> 0 Then
                    If OBJ.ToDec(old) <> OBJ.ToDec(nv) Then Return True
                    Continue For
                End If
                Dim o As String = If(IsNothing(old) OrElse IsDBNull(old), "", old.ToString().Trim())
                Dim n As String = If(IsNothing(nv) OrElse IsDBNull(nv), "", nv.ToString().Trim())
                If o <> n Then Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Any trailing " - rate" suffix is removed first, so formatting an already formatted name does
    ''' not stack suffixes. For example, "ABC - 3.7500" with rate 3.75 becomes "ABC - 3.7500" again,
    ''' not "ABC - 3.7500 - 3.7500". LastIndexOf removes only the final suffix, and an empty name
    ''' falls back to SysCurrName.
    ''' </summary>
    Private Function QaidGridCurrencyDisplay(ByVal currNameText As String, ByVal currSarfValue As Decimal) As String
        currNameText = (If(currNameText, "")).Trim()
        If currNameText.Contains(" - ") Then currNameText = currNameText.Substring(0, currNameText.LastIndexOf(" - ")).Trim()
        If currNameText = "" Then currNameText = CStr(SysCurrName)
        Return currNameText & " - " & OBJ.ToDec(currSarfValue, "n4")
    End Function
    ''' <summary>
    ''' A nonzero sheet currency takes precedence over the system currency.
    ''' </summary>
    Private Function QaidGridDefaultCurrencyID() As Long
        If Sheet_QaidCurrID <> 0 Then Return Sheet_QaidCurrID
        Return OBJ.ToDec(SysCurrID)
    End Function
    ''' <summary>
    ''' ID 0 returns an empty string. The system currency is served from SysCurrName without a
    ''' query. Any other ID is looked up in TblCurrency, and a missing or DBNull result returns an
    ''' empty string.
    ''' </summary>
    Private Function QaidGridCurrencyNameByID(ByVal currIDValue As Long) As String
        If currIDValue = 0 Then Return ""
        If currIDValue = OBJ.ToDec(SysCurrID) AndAlso SysCurrName.Trim() <> "" Then Return CStr(SysCurrName)
        Dim nameValue As String = OBJ.GetValue("SELECT TOP(1) CurrName FROM TblCurrency WHERE CurrID=" & currIDValue, "CurrName")
        If IsNothing(nameValue) OrElse IsDBNull(nameValue) Then Return ""
        Return nameValue.ToString().Trim()
    End Function
    ''' <summary>
    ''' Falls back to SysCurrName when the currency lookup yields nothing.
    ''' </summary>
    Private Function QaidGridDefaultCurrencyName() As String
        Dim currName As String = QaidGridCurrencyNameByID(QaidGridDefaultCurrencyID())
        If currName.Trim() = "" Then currName = CStr(SysCurrName)
        Return currName
    End Function
    ''' <summary>
    ''' Normalizes the currency of one row and skips deleted rows and rows lacking any of the three
    ''' currency columns. Example: CurrID 0, empty name, rate 0, Sheet_QaidCurrID 3. This gives
    ''' CurrID 3, rate 1, and a name looked up for ID 3 followed by " - " and the rate in "n4"
    ''' format.
    ''' </summary>
    Private Sub QaidGridEnsureDefaultCurrency(ByVal row As DataRow)
        If IsNothing(row) Then Exit Sub
        If row.RowState = DataRowState.Deleted Then Exit Sub
        If Not QaidGridHasField(row, "CurrID") OrElse Not QaidGridHasField(row, "CurrName") OrElse Not QaidGridHasField(row, "CurrSarf") Then Exit Sub
        Dim currIDValue As Long = OBJ.ToDec(QaidGridGetField(row, "CurrID"))
        Dim missingCurrID As Boolean = (currIDValue = 0)
        Dim currNameText As String = QaidGridText(row, "CurrName")
        Dim currSarfValue As Decimal = QaidGridDec(row, "CurrSarf")
        Dim defaultCurrID As Long = QaidGridDefaultCurrencyID()
        Dim systemCurrID As Long = OBJ.ToDec(SysCurrID)

        If currIDValue = 0 Then currIDValue = defaultCurrID
        If currNameText.Trim() = "" Then currNameText = QaidGridCurrencyNameByID(currIDValue)
        If currNameText.Trim() = "" Then currNameText = QaidGridDefaultCurrencyName()

        ' A foreign currency whose rate is 0 keeps 0. Only a missing ID or the default or system
        ' currency is forced to 1.
        If currSarfValue = 0 Then
            ' السطر الافتراضي/المرتبط بالعملة الأساسية لا يمكن أن يبقى بسعر صرف صفر.
            ' للأسطر القديمة التي لا تعرف هل كانت عملتها أساسية أم لا، نستخدم 1 كحالة آمنة بدل 0.
            If missingCurrID OrElse currIDValue = defaultCurrID OrElse currIDValue = systemCurrID Then currSarfValue = 1
        End If

        ' All three fields are rewritten even when unchanged. Because QaidGridCurrencyDisplay
        ' strips the old suffix, repeated calls leave the name stable.
        QaidGridSetField(row, "CurrID", currIDValue)
        QaidGridSetField(row, "CurrSarf", currSarfValue)
        QaidGridSetField(row, "CurrName", QaidGridCurrencyDisplay(currNameText, currSarfValue))
    End Sub
    ''' <summary>
    ''' Exits early for a null table or one missing any of the three columns; deleted rows are then
    ''' skipped by the row overload.
    ''' </summary>
    Private Sub QaidGridEnsureDefaultCurrency(ByVal table As DataTable)
        If IsNothing(table) OrElse table.Columns.Contains("CurrID") = False OrElse table.Columns.Contains("CurrName") = False OrElse table.Columns.Contains("CurrSarf") = False Then Exit Sub
        For Each row0 As DataRow In table.Rows
            QaidGridEnsureDefaultCurrency(row0)
        Next
    End Sub
    ''' <summary>
    ''' TreeID 0 blanks both display fields. Otherwise TreeName is built as TreeNum-TreeName from
    ''' TblTree. The parent name comes from the SQL expression SilaSubLedgerDisplay.ParentNameSql
    ''' returns, given the ID and a fallback subquery through ViewTree.TreeID_3.
    ''' </summary>
    Private Sub QaidGridSetTreeDisplayFields(ByVal row As DataRow)
        If IsNothing(row) Then Exit Sub
        Dim treeIDNumber As Long = QaidGridLong(row, "TreeID")
        If treeIDNumber = 0 Then
            QaidGridSetField(row, "TreeName", "")
            QaidGridSetField(row, "TreeParentName", "")
            Exit Sub
        End If

        Dim treeNameValue As String = OBJ.GetValue("SELECT TOP(1) TreeNum + '-' + TreeName AS TreeName FROM TblTree WHERE TreeID=" & treeIDNumber, "TreeName")
        Dim treeParentNameValue As String = OBJ.GetValue("SELECT " & SilaSubLedgerDisplay.ParentNameSql(treeIDNumber.ToString(Globalization.CultureInfo.InvariantCulture), "(SELECT TOP(1) TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=(SELECT TOP(1) TreeID_3 FROM ViewTree WHERE TreeID=" & treeIDNumber & "))") & " AS TreeParentName", "TreeParentName")

        Dim treeNameText As String = If(IsNothing(treeNameValue), "", treeNameValue.ToString().Trim())
        Dim treeParentNameText As String = If(IsNothing(treeParentNameValue), "", treeParentNameValue.ToString().Trim())
        ' If the tree lookup returns nothing, the text of the form's TreeName editor is used
        ' instead.
        If treeNameText.Trim() = "" Then treeNameText = TreeName.Text.Trim()

        QaidGridSetField(row, "TreeName", treeNameText)
        QaidGridSetField(row, "TreeParentName", treeParentNameText)
    End Sub
    Private Sub QaidGridApplyDefaultRow(ByVal rowHandle As Integer)
        QaidGridApplyDefaultRow(QaidGridGetDataRow(rowHandle))
    End Sub

    ''' <summary>
    ''' Fills header-derived values on a new row. QaidID comes from the form, the document fields
    ''' are zeroed, Del is set to False and the currency is normalized. TreeCostID and TreeCostName
    ''' are copied from the form only when the row's own values are empty, so a user's choice is
    ''' kept.
    ''' </summary>
    Private Sub QaidGridApplyDefaultRow(ByVal row As DataRow)
        If IsNothing(row) Then Exit Sub

        ' This is an Object holding a Decimal, compared to 0D below, so a blank or non-numeric
        ' TreeCostID is not copied as long as OBJ.ToDec returns 0 for it.
        Dim costIDNumber As Object = OBJ.ToDec(TreeCostID.Text)
        Dim costName As String = TreeCostName.Text

        QaidGridSetField(row, "QaidID", OBJ.ToDec(QaidID.Text))
        QaidGridSetField(row, "DocumentType", 0)
        QaidGridSetField(row, "DocumentID", 0)
        QaidGridSetField(row, "DocumentWait", 0)
        QaidGridSetField(row, "Del", False)
        QaidGridEnsureDefaultCurrency(row)

        If QaidGridDec(row, "TreeCostID") = 0 AndAlso costIDNumber <> 0D Then QaidGridSetField(row, "TreeCostID", costIDNumber)
        If QaidGridText(row, "TreeCostName") = "" AndAlso costName <> "" Then QaidGridSetField(row, "TreeCostName", costName)
        ' QaidGridEnsureDraftKey runs last, after all defaults are in place.
        QaidGridEnsureDraftKey(row)
    End Sub
    ''' <summary>
    ''' The data source is ensured first. TryCast returns Nothing if the DataSource is not a
    ''' DataTable.
    ''' </summary>
    Private Function QaidGridGetDataTable() As DataTable
        QaidGridEnsureDataSource()
        Return TryCast(GridControl1.DataSource, DataTable)
    End Function
    ''' <summary>
    ''' Resolves the token to a DataRow, then scans the visible handles for the same object by
    ''' reference and skips group rows. Returns -1 when the token does not resolve or the row is
    ''' filtered out of view.
    ''' </summary>
    Private Function QaidGridFindRowHandle(ByVal token As QaidGridRowToken) As Integer
        Dim r = QaidGridResolveRowToken(token, Nothing)
        If IsNothing(r) Then Return -1
        For i As Integer = 0 To GridView1.RowCount - 1
            If GridView1.IsDataRow(i) AndAlso ReferenceEquals(QaidGridGetDataRow(i), r) Then Return i
        Next
        Return -1
    End Function
    Private Function QaidGridFindRowHandle(ByVal row As DataRow) As Integer
        Return QaidGridFindRowHandle(QaidGridCreateRowToken(row))
    End Function
    ''' <summary>
    ''' Returns the handle found, or -1 with the focus left unchanged. The programmatic-navigation
    ''' flag is held only during the focus change.
    ''' </summary>
    Private Function QaidGridFocusRow(ByVal token As QaidGridRowToken, Optional ByVal column As DevExpress.XtraGrid.Columns.GridColumn = Nothing) As Integer
        Dim rowHandle As Integer = QaidGridFindRowHandle(token)
        If rowHandle >= 0 Then
            QaidGridProgrammaticNavigation = True
            Try
                GridView1.FocusedRowHandle = rowHandle
                If Not IsNothing(column) Then GridView1.FocusedColumn = column
                GridView1.MakeRowVisible(rowHandle)
            Finally
                QaidGridProgrammaticNavigation = False
            End Try
        End If
        Return rowHandle
    End Function
    Private Function QaidGridFocusRow(ByVal row As DataRow, Optional ByVal column As DevExpress.XtraGrid.Columns.GridColumn = Nothing) As Integer
        Return QaidGridFocusRow(QaidGridCreateRowToken(row), column)
    End Function
    ''' <summary>
    ''' Matches on GridColumn.Name, not on the bound field name. A blank name returns Nothing.
    ''' </summary>
    Private Function QaidGridColumnByName(ByVal columnName As String) As DevExpress.XtraGrid.Columns.GridColumn
        If columnName.Trim() = "" Then Return Nothing
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            If col.Name = columnName Then Return col
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Only non-negative handles and the new-item row handle are accepted, and other negative
    ''' handles such as group rows are ignored. The editor opens only if QaidGridCanEditColumn
    ''' allows the column. Focus errors are swallowed, which is why callers read the focused cell
    ''' back to confirm success.
    ''' </summary>
    Private Sub QaidGridFocusCell(ByVal rowHandle As Integer, ByVal column As DevExpress.XtraGrid.Columns.GridColumn, Optional ByVal showEditor As Boolean = True)
        If rowHandle < 0 AndAlso rowHandle <> DevExpress.XtraGrid.GridControl.NewItemRowHandle Then Exit Sub
        QaidGridProgrammaticNavigation = True
        Try
            GridControl1.Focus()
            GridView1.Focus()
            GridView1.FocusedRowHandle = rowHandle
            If Not IsNothing(column) Then GridView1.FocusedColumn = column
            If rowHandle >= 0 Then GridView1.MakeRowVisible(rowHandle)
            If showEditor AndAlso Not IsNothing(column) AndAlso QaidGridCanEditColumn(column) Then
                GridView1.ShowEditor()
            End If
        Catch
            ' تخطي أخطاء التركيز بهدوء.
        Finally
            QaidGridProgrammaticNavigation = False
        End Try
    End Sub
    ''' <summary>
    ''' The new-item row has no DataRow, so it is scheduled by handle. Any other handle becomes a
    ''' token now, so the posted call still finds the row if handles shift before it runs. An empty
    ''' token schedules nothing.
    ''' </summary>
    Private Sub QaidGridFocusCellDeferred(ByVal rowHandle As Integer, ByVal column As DevExpress.XtraGrid.Columns.GridColumn, Optional ByVal showEditor As Boolean = True)
        ' تنفيذ بعد إتمام الحدث الجاري لتفادي إعادة الدخول على محرر مغلق.
        If rowHandle = DevExpress.XtraGrid.GridControl.NewItemRowHandle Then
            Try : Me.BeginInvoke(New MethodInvoker(Sub() QaidGridFocusCell(rowHandle, column, showEditor))) : Catch : End Try
            Exit Sub
        End If
        Dim token As QaidGridRowToken = QaidGridCreateRowToken(QaidGridGetDataRow(rowHandle))
        If token.IsEmpty Then Exit Sub
        QaidGridFocusCellDeferred(token, column, showEditor)
    End Sub
    Private Sub QaidGridFocusCellDeferred(ByVal token As QaidGridRowToken, ByVal column As DevExpress.XtraGrid.Columns.GridColumn, Optional ByVal showEditor As Boolean = True)
        Try
            ' The row handle is looked up when the posted delegate runs. If the row is gone it
            ' becomes -1, and QaidGridFocusCell then does nothing. A BeginInvoke failure is
            ' swallowed.
            Me.BeginInvoke(New MethodInvoker(Sub() QaidGridFocusCell(QaidGridFindRowHandle(token), column, showEditor)))
        Catch
        End Try
    End Sub
    Private Sub QaidGridFocusCellDeferred(ByVal row As DataRow, ByVal column As DevExpress.XtraGrid.Columns.GridColumn, Optional ByVal showEditor As Boolean = True)
        QaidGridFocusCellDeferred(QaidGridCreateRowToken(row), column, showEditor)
    End Sub
    ''' <summary>
    ''' Sorting by VisibleIndex gives the left-to-right order in which Enter navigation walks the
    ''' cells.
    ''' </summary>
    Private Function QaidGridEditableColumns() As List(Of DevExpress.XtraGrid.Columns.GridColumn)
        Dim result As New List(Of DevExpress.XtraGrid.Columns.GridColumn)
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            If col.Visible AndAlso col.VisibleIndex >= 0 AndAlso QaidGridCanEditColumn(col) Then result.Add(col)
        Next
        result.Sort(Function(a, b) a.VisibleIndex.CompareTo(b.VisibleIndex))
        Return result
    End Function
    Private Function QaidGridFirstEntryColumn() As DevExpress.XtraGrid.Columns.GridColumn
        ' أول عمود إدخال فعلي: عادة رصيد مدين، ثم أول عمود مرئي قابل للتحرير.
        If colCurrma.Visible AndAlso QaidGridCanEditColumn(colCurrma) Then Return colCurrma
        ' Used when colCurrma is hidden or locked. Returns Nothing if no column is editable, and
        ' callers treat that as nowhere to go.
        Dim cols As List(Of DevExpress.XtraGrid.Columns.GridColumn) = QaidGridEditableColumns()
        If cols.Count = 0 Then Return Nothing
        Return cols(0)
    End Function
    Private Sub QaidGridStartNewRowFromQaidNote()
        QaidGridMoveToNewEntryRow()
    End Sub
    ''' <summary>
    ''' Clears any stale request and closes the open editor. It then registers a new-row request
    ''' with waitForCurrentLoad False and showEditor True. The request is tried at once and also
    ''' through QaidGridApplyPendingFocusDeferred, for the case where the first attempt cannot open
    ''' the editor yet.
    ''' </summary>
    Private Sub QaidGridMoveToNewEntryRow()
        Dim entryColumn As DevExpress.XtraGrid.Columns.GridColumn = QaidGridFirstEntryColumn()
        If IsNothing(entryColumn) Then Exit Sub

        ' تنظيف أي تركيز معلّق قديم قبل إغلاق المحرر الحالي لبدء سطر جديد من أول عمود إدخال.
        QaidGridClearPendingFocus()
        Try : GridView1.HideEditor() : Catch : End Try

        QaidGridSetPendingFocus(0, entryColumn, True, False, True)
        QaidGridApplyPendingFocus()
        QaidGridApplyPendingFocusDeferred()
    End Sub

    ''' <summary>
    ''' This reentrancy guard is reset only on a later message-loop pass through BeginInvoke, so a
    ''' second terminal Enter handled in the same pass is ignored. If BeginInvoke throws, the flag
    ''' is reset immediately so the guard cannot stick.
    ''' </summary>
    Private Sub QaidGridMoveToNewEntryRowFromTerminalEnter()
        If QaidGridTerminalEnterDispatching Then Exit Sub
        QaidGridTerminalEnterDispatching = True
        QaidGridMoveToNewEntryRow()
        Try
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                 QaidGridTerminalEnterDispatching = False
                                             End Sub))
        Catch
            QaidGridTerminalEnterDispatching = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first editable column to the right of the current one. A Nothing current column
    ''' maps to index -1 and yields the first column. Being on the last editable column returns
    ''' Nothing.
    ''' </summary>
    Private Function QaidGridNextEditableColumn(ByVal currentColumn As DevExpress.XtraGrid.Columns.GridColumn) As DevExpress.XtraGrid.Columns.GridColumn
        Dim cols As List(Of DevExpress.XtraGrid.Columns.GridColumn) = QaidGridEditableColumns()
        If cols.Count = 0 Then Return Nothing
        Dim currentIndex As Integer = If(IsNothing(currentColumn), -1, currentColumn.VisibleIndex)
        For Each col In cols
            If col.VisibleIndex > currentIndex Then Return col
        Next
        Return Nothing
    End Function
    Private Sub QaidGridClearPendingFocus()
        QaidGridPendingFocusNewRow = False
        QaidGridPendingFocusIDNumber = 0
        QaidGridPendingFocusColumnName = ""
        QaidGridPendingFocusLoadVersion = 0
        QaidGridPendingFocusShowEditor = True
    End Sub
    ''' <summary>
    ''' Each call replaces the previous request and bumps QaidGridFocusRequestVersion atomically.
    ''' With waitForCurrentLoad, the current QaidGridLoadVersion is recorded. Example: if the load
    ''' version is 7 and the completed version is 6, apply returns False until a completed load
    ''' reaches 7. A recorded 0 means no wait.
    ''' </summary>
    Private Sub QaidGridSetPendingFocus(ByVal idNumber As Long, ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByVal newRow As Boolean, Optional ByVal waitForCurrentLoad As Boolean = False, Optional ByVal showEditor As Boolean = True)
        System.Threading.Interlocked.Increment(QaidGridFocusRequestVersion)
        QaidGridPendingFocusNewRow = newRow
        QaidGridPendingFocusIDNumber = idNumber
        QaidGridPendingFocusColumnName = If(IsNothing(column), "", column.Name)
        QaidGridPendingFocusLoadVersion = If(waitForCurrentLoad, QaidGridLoadVersion, 0)
        QaidGridPendingFocusShowEditor = showEditor
    End Sub
    Private Function QaidGridApplyPendingFocus() As Boolean
        ' التحقق من التركيز المعلّق؛ يعود True عند إنجازه (أو عند عدم وجود شيء معلّق) ويفرغ المعلّق بعد التطبيق.
        If Not QaidGridPendingFocusNewRow AndAlso QaidGridPendingFocusIDNumber = 0 Then Return True
        ' لا نطبّق التركيز قبل اكتمال التحميل الذي ينتظره.
        If QaidGridCompletedLoadVersion < QaidGridPendingFocusLoadVersion Then Return False

        Dim newRow As Boolean = QaidGridPendingFocusNewRow
        Dim idNumber As Long = QaidGridPendingFocusIDNumber
        Dim columnName As String = QaidGridPendingFocusColumnName
        Dim showEditor As Boolean = QaidGridPendingFocusShowEditor
        ' An unknown or blank column name falls back to the first entry column. If no column is
        ' available the method returns False, and the request stays pending.
        Dim targetColumn As DevExpress.XtraGrid.Columns.GridColumn = QaidGridColumnByName(columnName)
        If IsNothing(targetColumn) Then targetColumn = QaidGridFirstEntryColumn()
        If IsNothing(targetColumn) Then Return False

        Dim rowApplied As Boolean = False
        If newRow Then
            QaidGridFocusCell(DevExpress.XtraGrid.GridControl.NewItemRowHandle, targetColumn, showEditor)
            ' Success is confirmed by reading back the focused row and column, because
            ' QaidGridFocusCell swallows its own errors.
            rowApplied = GridView1.FocusedRowHandle = DevExpress.XtraGrid.GridControl.NewItemRowHandle AndAlso Not IsNothing(GridView1.FocusedColumn) AndAlso GridView1.FocusedColumn.Name = targetColumn.Name
        ElseIf idNumber <> 0 Then
            ' The existing row is located by its IDNumber value rather than by a stored handle. If
            ' it is not found, rowApplied stays False and the request remains for a later retry.
            Dim rowHandle As Integer = GridView1.LocateByValue("IDNumber", idNumber)
            If rowHandle >= 0 Then
                QaidGridFocusCell(rowHandle, targetColumn, showEditor)
                rowApplied = GridView1.FocusedRowHandle = rowHandle AndAlso Not IsNothing(GridView1.FocusedColumn) AndAlso GridView1.FocusedColumn.Name = targetColumn.Name
            End If
        End If

        If rowApplied Then
            ' التركيز وصل إلى الصف/العمود لكن محرر الخلية لم يُفتح بعد.
            If showEditor AndAlso IsNothing(GridView1.ActiveEditor) Then rowApplied = False
        End If

        ' A partly applied request, such as one with focus set but no editor open, keeps its
        ' fields so the next attempt repeats it in full.
        If rowApplied Then
            QaidGridClearPendingFocus()
        End If
        Return rowApplied
    End Function
End Class
