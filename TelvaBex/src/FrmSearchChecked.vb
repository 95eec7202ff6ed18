' Shows the rows returned by Query in a grid and lets the user pick several of them, keeping their
' G_no values, converted with OBJ.ToDec, in Rows. Rows survives filtering: SelectionChanged
' rebuilds it from the visible selection, and RowCountChanged first reselects stored values among
' the newly visible rows. The shared flag IsApplyingInitialSelection keeps those programmatic
' selections from rebuilding Rows halfway. Enter or a double-click closes with OK; any other close
' leaves Rows as Nothing.
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Grid

Imports System.Windows.Forms

Public Class FrmSearchChecked
    Public Property Frm_load As Int64 = 0
    ''' <summary>
    ''' True only while RowCountChanged reselects stored values, so each SelectRow there does not
    ''' rebuild Rows from a half-restored selection.
    ''' </summary>
    Private Dim IsApplyingInitialSelection As Boolean = False
    Public Property Rows As ArrayList = New ArrayList
    Public Property Query As String
    Private Sub FrmSearchChecked_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' In VB a Nothing string also equals "", so an unset Query takes the default as well.
        If Query = "" Then
            Query = "SELECT DocNo AS no, DocName AS name FROM TblDoctor WHERE ISNULL(Del,0)<>1"
        End If
        OBJ.FillDataGrid(GridControl1, Query, False)
        GridView1.BestFitColumns()
        GridControl1.Select()
    End Sub

    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        ' A Nothing argument comes from the double-click handler and confirms like Enter; either
        ' way a focused row with a non-Nothing G_no value is needed.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            If GridView1.RowCount <> 0 AndAlso Not IsNothing(GridView1.GetFocusedRowCellValue(G_no)) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub
    Private Sub GridView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.DoubleClick
        GridView1_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub FrmSearchChecked_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            Me.GridControl1.Select() : Exit Sub
        End If
        If e.KeyCode = Keys.Escape Then
            Me.Query = ""
            Me.Rows = Nothing
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub GridView1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles GridView1.SelectionChanged
        If Not IsApplyingInitialSelection Then
            SyncRowsFromSelection()
        End If
    End Sub

    Private Sub SyncRowsFromSelection()
        ' After Escape Rows is Nothing, so it starts again from the current selection alone.
        If IsNothing(Rows) Then
            Rows = New ArrayList
        Else
            ' Drop only the entries whose rows are visible now; entries hidden by the filter stay.
            For K As Integer = Rows.Count - 1 To 0 Step -1
                For I As Integer = 0 To GridView1.RowCount - 1
                    If OBJ.ToDec(GridView1.GetRowCellValue(I, G_no), Nothing) = Rows(K) Then
                        Rows.RemoveAt(K) : Exit For
                    End If
                Next
            Next
        End If

        ' Selected visible rows are then appended, skipping negative handles. Example: Rows holds
        ' 5 and 9 with only 5 visible and 7 selected; 5 is dropped and 7 added, giving 9, 7.
        Dim SelectedRows As Integer() = GridView1.GetSelectedRows()
        For Each RowHandle As Integer In SelectedRows
            If RowHandle < 0 Then Continue For
            Rows.Add(OBJ.ToDec(GridView1.GetRowCellValue(RowHandle, G_no), Nothing))
        Next
    End Sub
    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        ' The visible rows have changed, so stored values that appear among them are selected
        ' again.
        If Not IsNothing(Rows) Then

            ' Take a copy first, because SyncRowsFromSelection changes Rows while rebuilding it.
            Dim previousRows As ArrayList = New ArrayList(Rows)
            IsApplyingInitialSelection = True
            GridView1.BeginSelection()

            For I As Integer = 0 To GridView1.RowCount - 1
                For J As Integer = 0 To previousRows.Count - 1
                    If OBJ.ToDec(GridView1.GetRowCellValue(I, G_no), Nothing) = previousRows(J) Then
                        GridView1.SelectRow(I) : Exit For
                    End If
                Next
            Next
            GridView1.EndSelection()
            IsApplyingInitialSelection = False
            ' Runs after the flag is cleared, so Rows matches the restored selection plus the
            ' entries still hidden.
            SyncRowsFromSelection()
        End If
    End Sub

    Private Sub FrmSearchChecked_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only an OK close leaves Rows for the caller to read.
        If Not Me.DialogResult = DialogResult.OK Then
            Rows = Nothing
        End If
    End Sub
End Class
