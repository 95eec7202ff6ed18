' A lookup form that lists rows in a DevExpress grid and hands the chosen row back through public
' properties. On load it resets those properties, opens the find panel and binds rows from one of
' two sources: a DataTable the caller supplies, or the result of running Query (with
' QueryParameters if set) asynchronously. That load runs under a cancellation token, and closing
' the form cancels it. Enter or double-click on a row with a number fills the Returned properties
' and closes the form; Escape or Cancel closes it with them left empty. When PreserveSourceOrder
' is set, any sorting or grouping is undone so rows keep their source order.
Imports System.Threading
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports TelvaBex.VelratoReadOnlyDataLoader

Public Class FrmSearch

#Region "Const"
    ''' <summary>
    ''' Puts units with UnitDefult = 1 first (key 0), then orders by ascending UnitID; units 2, 1
    ''' (default) and 3 come out as 1, 2, 3.
    ''' </summary>
    Friend Const ItemUnitOrderSql As String =
        " ORDER BY CASE WHEN a.UnitDefult=1 THEN 0 ELSE 1 END, a.UnitID ASC"
#End Region

#Region "Properties"

    Public Property PreserveSourceOrder As Boolean = False
    ''' <summary>
    ''' Set while this class clears sorting itself, so events raised by ClearSorting or
    ''' ClearGrouping do not re-enter PreservePickerOrder.
    ''' </summary>
    Private _restoringSourceOrder As Boolean

    Private Sub PreservePickerOrder(sender As Object, e As EventArgs) Handles GridView1.EndSorting, GridControl1.DataSourceChanged
        If Not PreserveSourceOrder OrElse _restoringSourceOrder Then Return

        ' Captured before clearing, so the deferred pass below runs only when there was a sort or
        ' group to undo.
        Dim hadSorting = GridView1.SortInfo.Count > 0 OrElse GridView1.GroupedColumns.Count > 0
        _restoringSourceOrder = True
        Try
            GridView1.OptionsCustomization.AllowSort = False
            GridView1.OptionsCustomization.AllowGroup = False
            If GridView1.GroupedColumns.Count > 0 Then GridView1.ClearGrouping()
            If GridView1.SortInfo.Count > 0 Then GridView1.ClearSorting()
        Finally
            _restoringSourceOrder = False
        End Try

        ' BeginInvoke needs a window handle and is skipped on a disposing form. It repeats the
        ' clear after the current event returns and then refreshes the rows.
        If hadSorting AndAlso IsHandleCreated AndAlso Not IsDisposed AndAlso Not Disposing Then
            BeginInvoke(New MethodInvoker(
                Sub()
                    ' Rechecked because the property or the form's state may change before the
                    ' queued call runs.
                    If PreserveSourceOrder AndAlso Not IsDisposed AndAlso Not Disposing Then
                        _restoringSourceOrder = True
                        Try
                            GridView1.ClearGrouping()
                            GridView1.ClearSorting()
                            GridView1.RefreshData()
                        Finally
                            _restoringSourceOrder = False
                        End Try
                    End If
                End Sub))
        End If
    End Sub

    Public Property Frm_load As Long = 0
    Public Property ReturnedNo As Long
    Public Property ReturnedName As String
    Public Property ReturnedCol5 As String
    Public Property ReturnedCol6 As String
    Public Property ReturnedCol7 As String

    Public Property Query As String
    Public Property QueryParameters As IEnumerable(Of SqlClient.SqlParameter)
    Public Property DT As DataTable

    Private _loadCancellation As CancellationTokenSource
    Private _searchTypingAttached As Boolean
    Private _isLoading As Boolean = False
    Private _isBindingData As Boolean = False

    ''' <summary>
    ''' The Begin/End pairs let the grid redraw once per bind, and the Finally restores them even if
    ''' assigning the source throws.
    ''' </summary>
    Private Sub BindSearchData(data As DataTable)
        GridControl1.BeginUpdate()
        GridView1.BeginDataUpdate()
        _isBindingData = True
        Try
            GridControl1.DataSource = data
        Finally
            GridView1.EndDataUpdate()
            GridControl1.EndUpdate()
            _isBindingData = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" for a missing column, Nothing or DBNull; otherwise the trimmed text, so " Box "
    ''' gives "Box".
    ''' </summary>
    Private Function GetFocusedRowCellText(column As GridColumn) As String
        If IsNothing(column) Then Return ""

        Dim value = GridView1.GetFocusedRowCellValue(column)
        If IsNothing(value) OrElse value Is DBNull.Value Then Return ""
        Return value.ToString.Trim
    End Function

#End Region

#Region "Search Key Dwon"
    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        ' Picks are ignored until LoadSearchDataAsync has finished binding.
        If _isLoading Then Return

        ' A Nothing argument means the call came from GridView_DoubleClick, which acts like Enter.
        If IsNothing(e) OrElse e.KeyCode = Keys.Return Then
            If GridView1.RowCount <> 0 AndAlso GridView1.FocusedRowHandle >= 0 Then
                Dim value = GridView1.GetFocusedRowCellValue(Me.colNo)
                ' A row whose number cell is empty is not picked, and the form stays open.
                If IsNothing(value) OrElse value Is DBNull.Value Then Exit Sub

                ' CLng rounds half to even, so 12.5 gives 12 and 13.5 gives 14.
                Me.ReturnedNo = CLng(OBJ.ToDec(value, Nothing))
                Me.ReturnedName = GetFocusedRowCellText(Me.colName)
                Me.ReturnedCol5 = GetFocusedRowCellText(Me.colCol5)
                Me.ReturnedCol6 = GetFocusedRowCellText(Me.colCol6)
                Me.ReturnedCol7 = GetFocusedRowCellText(Me.colCol7)
                Me.Close()
            End If
        End If
    End Sub

    Private Sub GridView_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        GridView1_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub GridView1_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles GridView1.CustomColumnDisplayText
        If e.Column Is Me.colIndix Then
            ' Converts the source row index to a row handle, so numbering follows the displayed
            ' position rather than the source order.
            Dim visibleIndex = GridView1.GetRowHandle(e.ListSourceRowIndex)
            e.DisplayText = VelratoSearchSequenceSupport.GetDisplayText(visibleIndex)
        End If
    End Sub

    Private Sub FrmSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            SendKeys.Send("{Left}")
            If e.KeyCode = Keys.Up Then
                ' Up on the first row moves focus to the auto-filter row and opens its editor on
                ' the name column.
                If Me.GridView1.FocusedRowHandle = 0 Then
                    Me.GridView1.FocusedRowHandle = DevExpress.XtraGrid.GridControl.AutoFilterRowHandle
                    Me.GridView1.FocusedColumn = Me.colName
                    Me.GridView1.ShowEditor()
                End If
            End If
            Me.GridControl1.Select()
        ElseIf e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub btn_cancel_Click_1(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' Query is cleared too, so a later load of this instance binds an empty grid unless DT is
        ' set.
        Query = ""
        ReturnedNo = 0
        ReturnedName = ""
        ReturnedCol5 = ""
        ReturnedCol6 = ""
        ReturnedCol7 = ""
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each wheel step moves focus by one row, stopping at the first and last rows. Marking the
    ''' event handled stops the grid's own scrolling.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim currentRowHandle = GridView1.FocusedRowHandle
            If e.Delta > 0 Then
                If currentRowHandle > 0 Then GridView1.FocusedRowHandle = currentRowHandle - 1
            Else
                If currentRowHandle < GridView1.RowCount - 1 Then GridView1.FocusedRowHandle = currentRowHandle + 1
            End If
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    Private Sub FrmSearch_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Cancelling lets LoadSearchDataAsync drop a result that arrives after closing. Errors
        ' from Cancel are swallowed so closing always completes.
        If _loadCancellation IsNot Nothing Then
            Try
                _loadCancellation.Cancel()
            Catch
            End Try
            _loadCancellation.Dispose()
            _loadCancellation = Nothing
        End If
    End Sub
#End Region

#Region "Form Load"
    Private Async Sub FrmSearch_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.ReturnedNo = 0
        Me.ReturnedName = ""
        Me.ReturnedCol5 = ""
        Me.ReturnedCol6 = ""
        Me.ReturnedCol7 = ""

        _loadCancellation = New CancellationTokenSource()
        GridView1.ShowFindPanel()

        ' The flag keeps the find-panel typing hookup from being attached more than once.
        If Not _searchTypingAttached Then
            SilaSearchTyping.AttachFindPanel(GridView1)
            _searchTypingAttached = True
        End If

        GridControl1.Select()
        ' The grid is selected again after the await so it has focus once rows are bound.
        Await LoadSearchDataAsync(_loadCancellation.Token)
        GridControl1.Select()
    End Sub

    Private Async Function LoadSearchDataAsync(ct As CancellationToken) As Task
        _isLoading = True
        Try
            ' A supplied DT takes precedence, and Query is then ignored.
            If Not IsNothing(DT) Then
                BindSearchData(DT)
                Return
            End If

            Dim strSQL = If(Query, String.Empty).Trim()
            ' A Nothing or blank Query binds an empty grid without touching the database.
            If strSQL = String.Empty Then
                BindSearchData(Nothing)
                Return
            End If

            Dim data As DataTable
            If QueryParameters Is Nothing Then
                data = Await ExecuteDataTableAsync(strSQL, 30, ct)
            Else
                data = Await ExecuteDataTableAsync(strSQL, QueryParameters, 30, ct)
            End If

            ' Closing the form cancels ct, so a result that arrives late is discarded instead of
            ' bound to a disposed grid.
            If ct.IsCancellationRequested OrElse IsDisposed OrElse Disposing Then Return
            BindSearchData(data)
        Catch ex As OperationCanceledException
        Catch ex As Exception
            ' Failures are shown only while the form is still alive; cancellation is caught above
            ' and stays silent.
            If Not IsDisposed AndAlso Not Disposing Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity(
                    "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                    ex, "FrmSearch.LoadSearchDataAsync", Me, ex.Message, MessageBoxIcon.Warning, "")
            End If
        Finally
            ' Cleared on every path, including errors and early returns, so Enter and double-click
            ' work again.
            _isLoading = False
        End Try
    End Function
#End Region
End Class
