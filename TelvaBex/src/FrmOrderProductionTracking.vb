' Shows one grid of order lines with their production and delivery figures, filtered by book,
' customer, item, branch, date range, order state and kind of line. On load the form sets filter
' defaults and shows or hides columns and buttons by permission, fills the book and branch
' lookups, then calls ShowLinesAsync. ShowLinesAsync turns the controls into a tracking filter,
' loads rows on a worker thread through the tracking service, binds them, and refocuses the
' previously focused line by a composite key. The _loading flag and the _version counter guard
' against overlapping loads and stale results. The work-order and produce buttons open other forms
' and reload the grid after those close.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Sales/production order tracking: one row per material line of every sales order,
''' with produced/under-process/remaining/in-store/delivered/billed quantities.
''' Printing delegates to the shared <see cref="SilaGridPrint"/> helper.
''' </summary>
Partial Public Class FrmOrderProductionTracking
    ''' <summary>
    ''' Set while ShowLinesAsync runs; any further call made during that time returns at once rather
    ''' than waiting or queuing.
    ''' </summary>
    Private _loading As Boolean
    ''' <summary>
    ''' Bumped by each ShowLinesAsync call that gets past the _loading check; a load whose captured
    ''' number no longer matches drops its result instead of binding it.
    ''' </summary>
    Private _version As Integer
    ''' <summary>
    ''' Tree node chosen through CustomerEditor; 0 means no customer filter. The editor only
    ''' displays the name, so this field is what the filter and the print header check.
    ''' </summary>
    Private _customerTreeId As Long
    ''' <summary>
    ''' Item chosen through ItemEditor; 0 means no item filter, and as with the customer the editor
    ''' text is display only.
    ''' </summary>
    Private _filterItemId As Long
    ''' <summary>
    ''' Whether the extra item columns are currently shown; ApplyGallalorColumns compares against it
    ''' to skip repeat work once data is bound.
    ''' </summary>
    Private _gallalorShown As Boolean
    ''' <summary>
    ''' Cached once at load; it sets the price and billed-value column visibility and is passed to
    ''' the tracking service on every load.
    ''' </summary>
    Private _showValues As Boolean
    ''' <summary>
    ''' True only when work orders are active and ProduceAllowed passes; it gates both the
    ''' visibility and the enabling of BtnProduce.
    ''' </summary>
    Private _produceAllowed As Boolean
    ''' <summary>
    ''' Read only in the Load handler, which copies a positive value into _customerTreeId so the
    ''' very first load is already filtered to that customer.
    ''' </summary>
    Private _InitialCustomerTreeID As Long
    Private _InitialCustomerName As String

    ''' <summary>
    ''' Filter lines captured on the last refresh; printing reuses them without
    ''' re-reading the controls.
    ''' </summary>
    Private _printFilterLines As New List(Of String)

    ''' <summary>
    ''' Must be set before the form is shown; later changes are not read again.
    ''' </summary>
    Public Property InitialCustomerTreeID() As Long
        Get
            Return _InitialCustomerTreeID
        End Get
        Set(ByVal value As Long)
            _InitialCustomerTreeID = value
        End Set
    End Property

    ''' <summary>
    ''' Text shown in CustomerEditor for the initial customer; when blank or whitespace the tree ID
    ''' is shown as text instead.
    ''' </summary>
    Public Property InitialCustomerName() As String
        Get
            Return _InitialCustomerName
        End Get
        Set(ByVal value As String)
            _InitialCustomerName = value
        End Set
    End Property

    ''' <summary>
    ''' Any exception from the settings lookup counts as work orders being off, which hides
    ''' producing and lets the work-order button open only existing work orders.
    ''' </summary>
    Private Shared Function WorkOrdersOn() As Boolean
        Try
            Return VelratoOrderWorkflowSettings.WorkOrdersActive()
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A failure counts as no permission, so the price and billed-value columns stay hidden.
    ''' </summary>
    Private Shared Function CanViewValues() As Boolean
        Try
            Return VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creating production receipts needs the new-document and order-link execute
    ''' permissions of the production document type.
    ''' </summary>
    Private Shared Function ProduceAllowed() As Boolean
        Try
            ' Resolves the document type a produce link from type 17 creates; a result of zero or
            ' less skips straight to the fallback permission check.
            Dim targetSheetType As Integer = VelratoOrderDocumentFactory.TargetBookType( _
                17, SilaDocumentLinkKind.Produce)
            If targetSheetType > 0 AndAlso SilaPermissionEvaluator.CanExecuteDocument(targetSheetType, "Create", True) Then
                Dim orderLinkKey As String = SilaOrderWorkflowHost.PermissionKey(targetSheetType, "fromorder")
                ' An empty key means no order-link permission is defined for that type, so the
                ' create permission alone is enough.
                If orderLinkKey = String.Empty OrElse SilaOrderWorkflowHost.CanExecute(orderLinkKey) Then
                    Return True
                End If
            End If
            ' Without create-and-link rights, the separate production access permission alone
            ' still allows producing.
            Return SilaOrderWorkflowHost.CanExecute("workorders.production.access")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the readable filter lines for the print header from what the controls hold right now.
    ''' Each scope filter is listed only when its ID is set and its editor shows text, so a cleared
    ''' filter prints nothing. The branch line also needs the branch editor visible, matching the
    ''' branch rule used when building the tracking filter.
    ''' </summary>
    Private Function CaptureFilterLines() As List(Of String)
        Dim lines As New List(Of String)()
        If Me.BookEditor.EditValue IsNot Nothing AndAlso Not IsDBNull(Me.BookEditor.EditValue) AndAlso _
           CLng(OBJ.ToDec(Me.BookEditor.EditValue, Nothing)) <> 0 AndAlso Me.BookEditor.Text.Trim().Length > 0 Then
            lines.Add("الدفتر: " & Me.BookEditor.Text.Trim())
        End If
        If _customerTreeId > 0 AndAlso Me.CustomerEditor.Text.Trim().Length > 0 Then
            lines.Add("العميل: " & Me.CustomerEditor.Text.Trim())
        End If
        If _filterItemId > 0 AndAlso Me.ItemEditor.Text.Trim().Length > 0 Then
            lines.Add("الصنف: " & Me.ItemEditor.Text.Trim())
        End If
        If Me.BranchEditor.Visible AndAlso Me.BranchEditor.EditValue IsNot Nothing AndAlso _
           Not IsDBNull(Me.BranchEditor.EditValue) AndAlso CLng(OBJ.ToDec(Me.BranchEditor.EditValue, Nothing)) <> 0 AndAlso _
           Me.BranchEditor.Text.Trim().Length > 0 Then
            lines.Add("الفرع: " & Me.BranchEditor.Text.Trim())
        End If
        ' Only non-empty results from DateFilterLine are added, so an unset date leaves no blank
        ' header line.
        Dim fromLine As String = SilaGridPrint.DateFilterLine("من تاريخ", Me.FromDate.EditValue)
        If fromLine.Length > 0 Then lines.Add(fromLine)
        Dim toLine As String = SilaGridPrint.DateFilterLine("إلى تاريخ", Me.ToDate.EditValue)
        If toLine.Length > 0 Then lines.Add(toLine)
        ' Unlike the scope filters, the state and lines choices are listed whenever their editor
        ' text is non-empty, with no ID check.
        If Me.StateEditor.Text.Trim().Length > 0 Then
            lines.Add("حالة الأمر: " & Me.StateEditor.Text.Trim())
        End If
        If Me.LinesEditor.Text.Trim().Length > 0 Then
            lines.Add("السطور: " & Me.LinesEditor.Text.Trim())
        End If
        Return lines
    End Function

    ''' <summary>
    ''' Shows or hides the eleven extra item columns as one group and, when showing, places them
    ''' right after the state column in the array's order.
    ''' </summary>
    Private Sub ApplyGallalorColumns(ByVal gallalor As Boolean)
        ' Skips when the wanted state already applies, but only once a data source is bound;
        ' before that the call always runs, so the first call sets the columns explicitly.
        If gallalor = _gallalorShown AndAlso Me.TrackingGrid.DataSource IsNot Nothing Then Exit Sub
        _gallalorShown = gallalor
        ' Gallalor columns go directly after the state column in a fixed order. For example, if the
        ' state column sits at 17, the eleven columns take 18 to 28.
        Dim index As Integer = Me.colStateCaption.VisibleIndex + 1
        For Each column As GridColumn In {Me.colTonsProduced, Me.colTonsRemaining, Me.colItemMasaha, Me.colItemKham1Wazn, Me.colItemKham2Wazn, _
            Me.colItemKham3Wazn, Me.colItemTadlee, Me.colItemSenf, Me.colItemAltol, Me.colItemAlard, Me.colItemAlertefa}
            column.Visible = gallalor
            If gallalor Then
                column.VisibleIndex = index
                index += 1
            End If
        Next
        ' Turned off after every change so the added columns keep their own widths instead of
        ' being squeezed to fit the view.
        Me.TrackingView.OptionsView.ColumnAutoWidth = False
    End Sub

    ''' <summary>
    ''' Returns empty when no data row is focused (a negative handle), so no refocus is attempted
    ''' after a reload.
    ''' </summary>
    Private Function FocusedKey() As String
        If Me.TrackingView.FocusedRowHandle < 0 Then Return String.Empty
        Return RowKey(Me.TrackingView.FocusedRowHandle)
    End Function

    Private Function RowKey(ByVal handle As Integer) As String
        Dim row As DataRow = Me.TrackingView.GetDataRow(handle)
        If row Is Nothing Then Return String.Empty
        Return Convert.ToString(row("OrderSheetID")) & ":" & Convert.ToString(row("OrderFatoraID")) & ":" & Convert.ToString(row("LineID"))
    End Function

    ''' <summary>
    ''' Recomputes the buttons that depend on the focused row; called on focus change and after each
    ''' successful load.
    ''' </summary>
    Private Sub UpdateButtons()
        Dim row As DataRow = Me.TrackingView.GetFocusedDataRow()
        Me.BtnOpen.Enabled = row IsNot Nothing
        ' Enabled when the row already has a work order, or when work orders are active so a click
        ' can create one.
        Me.BtnWorkOrder.Enabled = row IsNot Nothing AndAlso (CLng(row("WorkOrderID")) > 0 OrElse WorkOrdersOn())
        ' Producing needs the permission, a product line, order state 1 and remaining base
        ' quantity above zero; a product line in state 1 with 0 remaining stays disabled.
        Me.BtnProduce.Enabled = _produceAllowed AndAlso row IsNot Nothing AndAlso CBool(row("IsProduct")) AndAlso _
            CInt(row("OrderState")) = 1 AndAlso CDec(row("RemainingBase")) > 0
    End Sub

    Private Sub TrackingView_FocusedRowChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) Handles TrackingView.FocusedRowChanged
        UpdateButtons()
    End Sub

    Private Sub BtnOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOpen.Click
        OpenFocusedOrder()
    End Sub

    Private Sub TrackingView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles TrackingView.DoubleClick
        OpenFocusedOrder()
    End Sub

    ''' <summary>
    ''' Opens the order of the focused line after checking access rights on document type 17; the
    ''' order form is modeless with this form as owner, and the grid is not reloaded when it closes.
    ''' </summary>
    Private Sub OpenFocusedOrder()
        Dim row As DataRow = Me.TrackingView.GetFocusedDataRow()
        If row Is Nothing Then Exit Sub
        If Not SilaPermissionEvaluator.CanExecuteDocument(17L, "Access", True) Then
            XtraMessageBox.Show(Me, "عذرًا... ليست لديك صلاحية فتح أوامر البيع.", "متابعة أوامر البيع والتشغيل", _
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim order As New FrmFatora()
        order.FormType_Number = 17
        order.DocumentType_Sheet = CLng(row("OrderSheetID"))
        order.SelectedFatoraID = CLng(row("OrderFatoraID"))
        order.Text = Convert.ToString(row("OrderSheetName"))
        VelratoFormPlacement.CenterOnOwner(order, Me, False)
        order.Show(Me)
    End Sub

    ''' <summary>
    ''' The clear button resets the customer filter; any other button opens the tree search.
    ''' </summary>
    Private Sub CustomerEditor_ButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles CustomerEditor.ButtonClick
        If e IsNot Nothing AndAlso e.Button IsNot Nothing AndAlso e.Button.Kind = ButtonPredefines.Clear Then
            _customerTreeId = 0
            Me.CustomerEditor.Text = String.Empty
            Exit Sub
        End If
        Using dialog As New FrmSearchTree()
            ' Keeps only leaf nodes, that is tree IDs that are not the parent of any other node.
            dialog.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
            dialog.ChildOnly = False
            dialog.ShowDialog(Me)
            ' A TreeID of 0 returns without touching the current customer filter or its text.
            If dialog.TreeID = 0 Then Exit Sub
            _customerTreeId = dialog.TreeID
            Me.CustomerEditor.Text = dialog.TreeName
        End Using
    End Sub

    Private Sub ItemEditor_ButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles ItemEditor.ButtonClick
        If e IsNot Nothing AndAlso e.Button IsNot Nothing AndAlso e.Button.Kind = ButtonPredefines.Clear Then
            _filterItemId = 0
            Me.ItemEditor.Text = String.Empty
            Exit Sub
        End If
        ' Captured inside the Using block so the ID is read before the dialog is disposed.
        Dim selectedItemId As Long
        Using dialog As New FrmSearchItem()
            dialog.ShowDialog(Me)
            selectedItemId = dialog.ItemID
        End Using
        ' An ID of zero or less is treated as no selection and leaves the previous item filter as
        ' it was.
        If selectedItemId <= 0 Then Exit Sub
        Dim itemName As String = String.Empty
        ' The name is only for display; if the lookup fails the status bar shows why, and the
        ' filter is still applied with the ID shown as text.
        Try
            Using connection As New SqlConnection(OBJ.SQLconn.ConnectionString)
                connection.Open()
                itemName = Convert.ToString(SilaOrderWorkflowSql.Scalar(connection, Nothing, _
                    "SELECT TOP(1) ISNULL(ItemName,N'') FROM dbo.TblItem WHERE ItemID=@i", "@i", selectedItemId)).Trim()
            End Using
        Catch ex As Exception
            Me.StatusLabel.Text = "تعذر قراءة اسم الصنف: " & ex.Message
        End Try
        _filterItemId = selectedItemId
        ' For example, item 4512 with no name read back shows "4512" in the editor.
        Me.ItemEditor.Text = If(itemName = String.Empty, selectedItemId.ToString(System.Globalization.CultureInfo.InvariantCulture), itemName)
    End Sub

    ''' <summary>
    ''' Tints late rows by blending the window colour 22% toward the warning colour, then picks a
    ''' text colour readable on that background.
    ''' </summary>
    Private Sub TrackingView_RowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) Handles TrackingView.RowStyle
        ' Negative handles are not data rows and keep the default look.
        If e.RowHandle < 0 Then Exit Sub
        Dim row As DataRow = Me.TrackingView.GetDataRow(e.RowHandle)
        If row Is Nothing OrElse Not CBool(row("IsLate")) Then Exit Sub
        e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.WarningColor, 0.22F)
        e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(e.Appearance.BackColor)
    End Sub

    ''' <summary>
    ''' Exports the grid to the file chosen in the dialog; cancelling exports nothing and leaves the
    ''' status bar as it was.
    ''' </summary>
    Private Sub BtnExcel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnExcel.Click
        Using dialog As New SaveFileDialog()
            dialog.Filter = "Excel (*.xlsx)|*.xlsx"
            dialog.FileName = "متابعة أوامر البيع والتشغيل.xlsx"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Me.TrackingGrid.ExportToXlsx(dialog.FileName)
            Me.StatusLabel.Text = "تم التصدير إلى " & dialog.FileName
        End Using
    End Sub

    ''' <summary>
    ''' The header uses _printFilterLines from the last successful load, not the current controls,
    ''' so filter edits not yet applied with Show are not printed and the lines describe the data
    ''' actually in the grid.
    ''' </summary>
    Private Sub BtnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrint.Click
        Dim frame As New VelratoReportFrameInfo()
        frame.Title = SilaGridPrint.TitleFromCaption(Me.Text)
        frame.PrintedBy = Convert.ToString(UserCaption)
        frame.PrintedAt = Now
        For Each filterLine As String In _printFilterLines
            frame.FilterLines.Add(filterLine)
        Next
        SilaGridPrint.ShowPreview(Me.TrackingGrid, frame)
    End Sub

    Private Sub BtnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' F11 acts like clicking Show and Escape closes the form; all other keys go to the base
    ''' handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.F11 Then
            Me.BtnShow.PerformClick()
            Return True
        ElseIf keyData = Keys.Escape Then
            Me.Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

#Region "Loading"

    ''' <summary>
    ''' Order matters here: filter defaults and the initial customer are set before the first load,
    ''' so that load and its captured print lines already use them.
    ''' </summary>
    Private Async Sub FrmOrderProductionTracking_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.StateEditor.SelectedIndex = 0
        ' Defaults to production lines (index 0) unless the Gallalor customization is on and work
        ' orders are off; in that case all lines are shown.
        Me.LinesEditor.SelectedIndex = If(Not VelratoOrderProductionTrackingService.GallalorCustomizationOn() OrElse WorkOrdersOn(), 0, 1)
        ' The default range runs from 1 January of the current year to today.
        Me.FromDate.EditValue = New DateTime(Date.Today.Year, 1, 1)
        Me.ToDate.EditValue = Date.Today
        If _InitialCustomerTreeID > 0 Then
            _customerTreeId = _InitialCustomerTreeID
            Me.CustomerEditor.Text = If(String.IsNullOrWhiteSpace(_InitialCustomerName), _InitialCustomerTreeID.ToString(System.Globalization.CultureInfo.InvariantCulture), _InitialCustomerName)
        End If
        _showValues = CanViewValues()
        ' Produce requires work orders to be active as well as the permission; the button starts
        ' disabled until UpdateButtons sees a row that qualifies.
        _produceAllowed = WorkOrdersOn() AndAlso ProduceAllowed()
        Me.BtnProduce.Visible = _produceAllowed
        Me.BtnProduce.Enabled = False
        Me.colOrderPrice.Visible = _showValues
        Me.colBilledValue.Visible = _showValues
        ' No data is bound yet, so this always runs and hides the Gallalor columns.
        ApplyGallalorColumns(False)
        ' Lookups are awaited before the first load because the branch filter and its print line
        ' depend on BranchEditor.Visible, which LoadLookupsAsync sets.
        Await LoadLookupsAsync()
        Await ShowLinesAsync()
    End Sub

    ''' <summary>
    ''' Loads the book dropdown and the branch dropdown (shown only when branching
    ''' is enabled and branches exist).
    ''' </summary>
    Private Async Function LoadLookupsAsync() As Task
        ' Connection string, user number and branch condition are read here, so the worker lambda
        ' only uses these local copies.
        Dim connString As String = OBJ.SQLconn.ConnectionString
        Dim userNo As Long = CLng(OBJ.ToDec(User, Nothing))
        Dim sheetCondition As String = VelratoBranchScope.SheetCondition("BranchID")
        Try
            Dim data As Tuple(Of DataTable, DataTable) = Await Task.Run(Function()
                                                                            Using connection As New SqlConnection(connString)
                                                                                connection.Open()
                                                                                ' Books are non-deleted sheets of document type 17;
                                                                                ' for a non-zero user only sheets linked to that
                                                                                ' user's group, and the branch scope condition is
                                                                                ' appended when it is not blank. User 0 gets every
                                                                                ' such book.
                                                                                Dim books As DataTable = SilaOrderWorkflowSql.Query(connection, Nothing, _
                                                                                    "SELECT SheetID,ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet" & _
                                                                                    " WHERE ISNULL(Del,0)<>1 AND DocumentType=17" & _
                                                                                    If(userNo = 0, "", " AND SheetID IN (SELECT SheetID FROM dbo.TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user))") & _
                                                                                    If(String.IsNullOrWhiteSpace(sheetCondition), "", " " & sheetCondition.Trim()) & _
                                                                                    " ORDER BY SheetID", "@user", userNo)
                                                                                Dim branches As DataTable = Nothing
                                                                                ' Branches are read only when TblBranch exists and
                                                                                ' TblFatora has a BranchID column; otherwise
                                                                                ' branches stays Nothing and the editor is hidden.
                                                                                If SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, Nothing, _
                                                                                    "SELECT CASE WHEN OBJECT_ID(N'dbo.TblBranch',N'U') IS NULL OR COL_LENGTH(N'dbo.TblFatora',N'BranchID') IS NULL THEN 0 ELSE 1 END")) = 1 Then
                                                                                    branches = SilaOrderWorkflowSql.Query(connection, Nothing, _
                                                                                        "SELECT BranchID,BranchName FROM dbo.TblBranch WHERE ISNULL(Del,0)=0 ORDER BY BranchID")
                                                                                End If
                                                                                Return Tuple.Create(books, branches)
                                                                            End Using
                                                                        End Function)
            ' The form may have closed while the query ran; its controls are then left untouched.
            If IsDisposed Then Exit Function
            Me.BookEditor.Properties.DataSource = data.Item1
            ' The branch editor shows only when at least one branch row came back and branching is
            ' enabled in settings.
            Dim showBranches As Boolean = data.Item2 IsNot Nothing AndAlso data.Item2.Rows.Count > 0 AndAlso VelratoBranchSettings.IsEnabled()
            Me.BranchEditor.Properties.DataSource = data.Item2
            Me.BranchEditor.Visible = showBranches
            Me.BranchCaption.Visible = showBranches
            ' Column 3 of the scope layout gets a width of 11 when branches show and 0 otherwise,
            ' collapsing the empty slot.
            Me.ScopeTable.ColumnStyles(3).Width = If(showBranches, 11.0!, 0.0!)
        Catch ex As Exception
            ' A failure only reports on the status bar; the load handler still goes on to
            ' ShowLinesAsync with whatever the lookups held.
            Me.StatusLabel.Text = "تعذر قراءة الدفاتر: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Loads order lines off the UI thread through the tracking service and
    ''' renders them while honouring late view-switches (each call bumps a version).
    ''' </summary>
    Private Async Function ShowLinesAsync() As Task
        ' While a load runs, calls from Show, F11 or the follow-up reloads are dropped, not
        ' queued.
        If _loading Then Exit Function
        _loading = True
        _version += 1
        Dim version As Integer = _version
        ' Captured before the await so the lines describe exactly this load's filter; they are
        ' stored only if the load binds.
        Dim printFilterLines As List(Of String) = CaptureFilterLines()
        Dim trackingFilter As New SilaOrderProductionTrackingFilter() With { _
            .SheetID = If(Me.BookEditor.EditValue Is Nothing OrElse IsDBNull(Me.BookEditor.EditValue), 0L, CLng(OBJ.ToDec(Me.BookEditor.EditValue, Nothing))), _
            .TreeID = _customerTreeId, _
            .ItemID = _filterItemId, _
            .BranchID = If(Me.BranchEditor.Visible AndAlso Me.BranchEditor.EditValue IsNot Nothing AndAlso Not IsDBNull(Me.BranchEditor.EditValue), CLng(OBJ.ToDec(Me.BranchEditor.EditValue, Nothing)), 0L), _
            .State = If(Me.StateEditor.SelectedIndex = 1, VelratoOrderProductionStateFilter.Closed, If(Me.StateEditor.SelectedIndex = 2, VelratoOrderProductionStateFilter.Both, VelratoOrderProductionStateFilter.Open)), _
            .ProductLinesOnly = Not (Me.LinesEditor.SelectedIndex = 1), _
            .UserNo = CLng(OBJ.ToDec(User, Nothing)), _
            .SheetCondition = VelratoBranchScope.SheetCondition("BranchID")}
        ' An empty date editor leaves that bound unset on the filter.
        If Me.FromDate.EditValue IsNot Nothing AndAlso Not IsDBNull(Me.FromDate.EditValue) Then trackingFilter.FromDate = CDate(Me.FromDate.EditValue)
        If Me.ToDate.EditValue IsNot Nothing AndAlso Not IsDBNull(Me.ToDate.EditValue) Then trackingFilter.ToDate = CDate(Me.ToDate.EditValue)
        Dim companySource As String = VelratoReadOnlyDataLoader.CaptureCompanySource()
        Dim showValues As Boolean = _showValues
        Me.StatusLabel.Text = "جاري التحميل..."
        Me.BtnShow.Enabled = False
        Try
            Dim rows As DataTable = Await Task.Run(Function() VelratoOrderProductionTrackingService.Load(companySource, trackingFilter, showValues))
            ' Skips binding when the form has closed or a newer call has bumped _version.
            If IsDisposed OrElse version <> _version Then Exit Function
            ' Taken from the old data before rebinding so the same line can be refocused
            ' afterwards.
            Dim focusedRowKey As String = FocusedKey()
            ' A table without the VelratoGallalor extended property is treated as non-Gallalor.
            Dim gallalor As Boolean = rows.ExtendedProperties.ContainsKey("VelratoGallalor") AndAlso CBool(rows.ExtendedProperties("VelratoGallalor"))
            ApplyGallalorColumns(gallalor)
            ' Missing Gallalor fields are added as empty columns so the bound grid columns and the
            ' TonsProduced/TonsRemaining footer sums always find their field. ItemTadlee and
            ' ItemSenf are text; the rest are decimal.
            For Each gallalorColumn As String In VelratoOrderProductionTrackingService.GallalorItemColumns.Concat({"TonsProduced", "TonsRemaining"})
                If Not rows.Columns.Contains(gallalorColumn) Then
                    rows.Columns.Add(gallalorColumn, If(gallalorColumn = "ItemTadlee" OrElse gallalorColumn = "ItemSenf", GetType(System.String), GetType(System.Decimal)))
                End If
            Next
            ' Binding replaces the previous table; the grid keeps no rows from earlier loads.
            Me.TrackingGrid.DataSource = rows
            ' Updated only on this path, so a failed or stale load keeps the print lines of the
            ' data still shown.
            _printFilterLines = printFilterLines
            ' Scans rows in view order; if the line is no longer present, focus stays wherever the
            ' grid put it on binding.
            If focusedRowKey <> String.Empty Then
                For handle As Integer = 0 To Me.TrackingView.RowCount - 1
                    If RowKey(handle) = focusedRowKey Then
                        Me.TrackingView.FocusedRowHandle = handle
                        Me.TrackingView.MakeRowVisible(handle)
                        Exit For
                    End If
                Next
            End If
            ' Counts late rows and rows with LegacyLinked equal to 1; the legacy part is added
            ' only when that count is above zero, so 250 rows with 12 late and none legacy show
            ' just two parts.
            Dim lateCount As Integer = rows.Rows.Cast(Of DataRow)().Count(Function(row) CBool(row("IsLate")))
            Dim legacyRows As Integer = rows.Rows.Cast(Of DataRow)().Count(Function(row) CInt(row("LegacyLinked")) = 1)
            Me.StatusLabel.Text = String.Format( _
                "السطور: {0}    |    المتأخرة: {1}{2}", rows.Rows.Count.ToString("n0"), lateCount.ToString("n0"), If(legacyRows > 0, _
                "    |    من مستندات قديمة: " & legacyRows.ToString("n0"), ""))
            UpdateButtons()
        Catch ex As Exception
            Me.StatusLabel.Text = "تعذر تحميل المتابعة: " & ex.Message
        Finally
            ' Runs on every exit from the Try, including the early Exit Function for a stale
            ' result, so the flag is always cleared and Show re-enabled.
            _loading = False
            Me.BtnShow.Enabled = True
        End Try
    End Function

    Private Async Sub BtnShow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnShow.Click
        Await ShowLinesAsync()
    End Sub

    Private Async Sub BtnWorkOrder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnWorkOrder.Click
        Dim row As DataRow = Me.TrackingView.GetFocusedDataRow()
        If row Is Nothing Then Exit Sub
        ' A value of zero or less means the order has no work order yet.
        Dim workOrderId As Long = CLng(row("WorkOrderID"))
        ' When work orders are active, one is ensured for the whole order (sheet and order IDs,
        ' not the line) before opening it.
        If workOrderId <= 0 AndAlso WorkOrdersOn() Then
            Dim connString As String = OBJ.SQLconn.ConnectionString
            Dim bookNo As Long = CLng(row("OrderSheetID"))
            Dim orderNo As Long = CLng(row("OrderFatoraID"))
            Dim userNo As Long = CLng(OBJ.ToDec(User, Nothing))
            Try
                Me.UseWaitCursor = True
                workOrderId = Await Task.Run(Function()
                                                 Using connection As New SqlConnection(connString)
                                                     connection.Open()
                                                     ' If EnsureForOrder throws, the transaction is
                                                     ' disposed without Commit, so its changes are rolled
                                                     ' back and the failure is shown with no form opened.
                                                     Using tx As SqlTransaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                                                         Dim created As Long = SilaOrderWorkOrderService.EnsureForOrder(connection, tx, bookNo, orderNo, userNo)
                                                         tx.Commit()
                                                         Return created
                                                     End Using
                                                 End Using
                                             End Function)
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailure("تعذر فتح أمر العمل المرتبط بهذا الأمر.", ex, _
                    "FrmOrderProductionTracking.BtnWorkOrder", Me, "", "")
                Exit Sub
            Finally
                Me.UseWaitCursor = False
            End Try
        End If
        ' Still zero or less after the attempt, or work orders off, means there is nothing to
        ' open.
        If workOrderId <= 0 Then
            XtraMessageBox.Show(Me, "لا يوجد أمر عمل مرتبط بهذا الأمر.", "متابعة أوامر البيع والتشغيل", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim orderForm As New FrmGarmetraAmal()
        orderForm.SelectedGarmetraAmal = workOrderId
        VelratoFormPlacement.CenterOnOwner(orderForm, Me, False)
        ' Shown modally; the grid is reloaded after it closes so work-order changes appear in the
        ' tracking figures.
        orderForm.ShowDialog(Me)
        orderForm.Dispose()
        Await ShowLinesAsync()
    End Sub

    Private Async Sub BtnProduce_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnProduce.Click
        Dim row As DataRow = Me.TrackingView.GetFocusedDataRow()
        ' Checks Enabled again so producing proceeds only under the same rules UpdateButtons
        ' applied.
        If row Is Nothing OrElse Not Me.BtnProduce.Enabled Then Exit Sub
        ' The production form gets the order's sheet and order IDs, not the line, and the grid
        ' reloads after it closes whatever the outcome.
        Using produceForm As New FrmOrderProduce(CLng(row("OrderSheetID")), CLng(row("OrderFatoraID")))
            VelratoFormPlacement.CenterOnOwner(produceForm, Me, False)
            produceForm.ShowDialog(Me)
        End Using
        Await ShowLinesAsync()
    End Sub

#End Region

#Region "Designer Helpers"

    ''' <summary>
    ''' Reads the resource as a string, encodes it as UTF-8 and parses the bytes as SVG, so the
    ''' resource must hold SVG markup as text.
    ''' </summary>
    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, _
                                    ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream( _
            System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Caption labels fill their layout cell with text centred both ways and a 4-pixel side margin.
    ''' </summary>
    Private Shared Sub ConfigureCaption(ByVal label As DevExpress.XtraEditors.LabelControl, _
                                        ByVal name As String, _
                                        ByVal caption As String)
        label.Name = name
        label.Text = caption
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Scope editors fill their cell at a fixed height, since AutoHeight is off, with horizontally
    ''' centred text.
    ''' </summary>
    Private Shared Sub ConfigureScopeEditor(ByVal editor As DevExpress.XtraEditors.BaseEdit)
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        editor.Properties.AutoHeight = False
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureColumn(ByVal column As GridColumn, _
                                       ByVal name As String, _
                                       ByVal field As String, _
                                       ByVal caption As String, _
                                       ByVal index As Integer, _
                                       ByVal width As Integer, _
                                       ByVal minWidth As Integer)
        column.Name = name
        column.FieldName = field
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        ' MinWidth is the larger of minWidth and the caption width in 11-point bold Segoe UI plus
        ' 34 pixels; a caption measuring 80 with minWidth 60 gives 114, and Width is raised to
        ' that if smaller.
        Using headerFont As New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
            column.MinWidth = System.Math.Max(minWidth, _
                System.Windows.Forms.TextRenderer.MeasureText(caption, headerFont).Width + 34)
        End Using
        If column.Width < column.MinWidth Then column.Width = column.MinWidth
        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

    Private Shared Sub ConfigureNumber(ByVal column As GridColumn)
        column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        ' Shows values with thousands separators and three decimals, for example 1234.5 as
        ' 1,234.500.
        column.DisplayFormat.FormatString = "n3"
    End Sub

    Private Shared Sub ConfigureQuantity(ByVal column As GridColumn, ByVal sumField As String)
        ConfigureNumber(column)
        ' Adds a footer sum over sumField, which may differ from the column's own field, formatted
        ' to three decimals.
        column.Summary.Add(DevExpress.Data.SummaryItemType.Sum, sumField, "{0:n3}")
    End Sub

    ''' <summary>
    ''' Command buttons are 41 pixels high with a 20-pixel SVG icon on the middle right, loaded from
    ''' the given resource key.
    ''' </summary>
    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, _
                                        ByVal name As String, _
                                        ByVal caption As String, _
                                        ByVal hint As String, _
                                        ByVal iconKey As String, _
                                        ByVal resources As System.ComponentModel.ComponentResourceManager, _
                                        ByVal width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
    End Sub

#End Region

End Class
