Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

' The count memo's quick filters and the grid's row filter, save-state text and row and cell colours.
Partial Public Class FrmItemJardMemo

    Private Sub QuickFilter_CheckedChanged(sender As Object, e As EventArgs) Handles FilterAll.CheckedChanged, FilterUncounted.CheckedChanged, FilterCounted.CheckedChanged, FilterShortage.CheckedChanged, FilterSurplus.CheckedChanged, FilterMatched.CheckedChanged, FilterMoved.CheckedChanged
        Dim button = DirectCast(sender, CheckButton)
        ' The buttons share one group, so only the one that became checked sets the filter.
        If Not button.Checked Then Return
        _quickFilter = button.Name.Substring("Filter".Length)
        ApplyDimensionFilters()
    End Sub

    ''' <summary>
    ''' A row shows when it is in the chosen category, group and classification and meets the quick
    ''' filter. A line counted since the filter was applied stays in view until the next filter change.
    ''' </summary>
    Private Sub GridView1_CustomRowFilter(sender As Object, e As RowFilterEventArgs) Handles GridView1.CustomRowFilter
        If _rows Is Nothing OrElse e.ListSourceRow < 0 OrElse e.ListSourceRow >= _rows.Rows.Count Then Return
        Dim row As DataRow = _rows.Rows(e.ListSourceRow)
        If row.RowState = DataRowState.Deleted OrElse _stickyKeys.Contains(RowKey(row)) Then Return
        Dim visible As Boolean = _categoryScope Is Nothing OrElse _categoryScope.Contains(CLng(Dec(row, "ItemCategoryID")))
        If JardFilterController IsNot Nothing Then
            If JardFilterController.SelectedGroupID.HasValue Then visible = visible AndAlso CLng(Dec(row, "ItemFilterGroupID")) = JardFilterController.SelectedGroupID.Value
            If JardFilterController.SelectedClassificationID.HasValue Then visible = visible AndAlso CLng(Dec(row, "ItemFilterClassificationID")) = JardFilterController.SelectedClassificationID.Value
        End If
        Dim counted As Boolean = Dec(row, "JardDone") = 1
        Dim diff As Decimal = Dec(row, "DiffUnit")
        Select Case _quickFilter
            Case "Uncounted" : visible = visible AndAlso Not counted
            Case "Counted" : visible = visible AndAlso counted
            Case "Shortage" : visible = visible AndAlso counted AndAlso diff < 0
            Case "Surplus" : visible = visible AndAlso counted AndAlso diff > 0
            Case "Matched" : visible = visible AndAlso counted AndAlso diff = 0
            Case "Moved" : visible = visible AndAlso Dec(row, "MovementAfterCount") <> 0
        End Select
        e.Visible = visible
        e.Handled = True
    End Sub

    ''' <summary>The save column shows the line's live save state, with the reason of a failure or warning.</summary>
    Private Sub GridView1_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles GridView1.CustomColumnDisplayText
        If e.Column IsNot colSaveState OrElse _rows Is Nothing OrElse e.ListSourceRowIndex < 0 OrElse e.ListSourceRowIndex >= _rows.Rows.Count Then Return
        Dim row As DataRow = _rows.Rows(e.ListSourceRowIndex)
        If row.RowState = DataRowState.Deleted Then Return
        Dim key As String = RowKey(row)
        Dim state As String = Nothing, reason As String = Nothing
        If Not _saveStates.TryGetValue(key, state) Then Return
        If Not _saveErrors.TryGetValue(key, reason) Then _saveWarnings.TryGetValue(key, reason)
        e.DisplayText = If(String.IsNullOrWhiteSpace(reason), state, state & ": " & reason)
    End Sub

    Private Sub GridView1_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        If e.RowHandle < 0 Then Return
        If e.Column Is colSaveState Then
            Dim text As String = GridView1.GetRowCellDisplayText(e.RowHandle, colSaveState)
            If text.StartsWith(StateFailed, StringComparison.Ordinal) Then
                e.Appearance.ForeColor = Color.Firebrick
            ElseIf text.StartsWith(StateSavedWithWarning, StringComparison.Ordinal) Then
                e.Appearance.ForeColor = Color.DarkOrange
            ElseIf text = StateWaiting OrElse text = StateSaving Then
                e.Appearance.ForeColor = Color.Gray
            End If
        ElseIf e.Column Is colDiffUnit OrElse e.Column Is colDiffValue Then
            ' A shortage reads red and a surplus green; uncounted lines have no difference.
            Dim diff As Decimal = Dec(GridView1.GetDataRow(e.RowHandle), e.Column.FieldName)
            If diff < 0 Then e.Appearance.ForeColor = Color.Firebrick Else If diff > 0 Then e.Appearance.ForeColor = Color.SeaGreen
        End If
    End Sub

    ''' <summary>A line whose item moved after its count stands out for a recount; other counted lines take a light tint.</summary>
    Private Sub GridView1_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView1.RowStyle
        If e.RowHandle < 0 Then Return
        Dim row As DataRow = GridView1.GetDataRow(e.RowHandle)
        If row Is Nothing OrElse row.RowState = DataRowState.Deleted Then Return
        If Dec(row, "MovementAfterCount") <> 0 Then
            e.Appearance.BackColor = Color.LemonChiffon
        ElseIf Dec(row, "JardDone") = 1 Then
            e.Appearance.BackColor = Color.Honeydew
        Else
            Return
        End If
        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
    End Sub

End Class
