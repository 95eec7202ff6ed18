' Dialog that shows slabs from a caller-supplied table, lets the user pick rows, and hands the
' picked rows back as a new table through SelectedSlabs with an OK result. Sold status is read by
' IsSold from a non-zero BarcodeSale value. That status drives the row colouring, the unbound
' status column, the select-available button and the confirmation prompt. The grid works on a
' private copy of the input, so the dialog never edits the caller's table.
Imports System.Collections.Generic
Imports System.Data
Imports DevExpress.XtraEditors

Partial Public Class FrmSlabSelection
    Inherits DevExpress.XtraEditors.XtraForm

    Private ReadOnly _rows As DataTable
    Private _SelectedSlabs As DataTable

    Public Property SelectedSlabs As DataTable
        Get
            Return _SelectedSlabs
        End Get
        Set(ByVal value As DataTable)
            _SelectedSlabs = value
        End Set
    End Property

    Public Sub New(rows As DataTable)
        InitializeComponent()

        If rows Is Nothing Then
            Throw New ArgumentNullException("rows")
        End If

        ' The unbound-column handler below indexes this same copy by list-source row index, so the
        ' grid must stay bound to it.
        _rows = rows.Copy()
        SlabsGrid.DataSource = _rows

        AddHandler SlabsView.CustomColumnDisplayText,
            Sub(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs)
                If e.Column.FieldName = "ItemBarcode" OrElse e.Column.FieldName = "Alhozma" Then
                    ' Wrapping the value in left-to-right marks keeps barcode characters in their
                    ' order inside right-to-left text.
                    e.DisplayText = ChrW(&H200E) & Convert.ToString(e.Value) & ChrW(&H200E)
                End If
            End Sub

        AddHandler SlabsView.RowStyle,
            Sub(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs)
                ' Negative handles are group or special rows with no data row behind them.
                If e.RowHandle < 0 Then Return
                If IsSold(SlabsView.GetDataRow(e.RowHandle)) Then
                    e.Appearance.ForeColor = Color.RoyalBlue
                    e.HighPriority = True
                End If
            End Sub

        AddHandler SlabsView.CustomUnboundColumnData,
            Sub(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs)
                If e.Column.FieldName <> "SlabSaleStatus" OrElse Not e.IsGetData Then Return
                ' Fills the unbound status column with the sold or available label for each source
                ' row.
                e.Value = If(IsSold(_rows.Rows(e.ListSourceRowIndex)), "مباع", "متاح")
            End Sub

        AddHandler SelectAvailable.Click, AddressOf SelectAvailableClick
        AddHandler ClearSelection.Click, AddressOf ClearSelectionClick
        AddHandler InsertSelected.Click, AddressOf AcceptSelection

        AddHandler Shown, AddressOf FitToScreen
    End Sub

    ''' <summary>
    ''' A row counts as sold only when its table has a BarcodeSale column and the value is non-null
    ''' and non-zero. For example, 0 or DBNull means available and 150 means sold. A Nothing row
    ''' counts as available.
    ''' </summary>
    Public Shared Function IsSold(row As DataRow) As Boolean
        Return row IsNot Nothing AndAlso
               row.Table.Columns.Contains("BarcodeSale") AndAlso
               Not row.IsNull("BarcodeSale") AndAlso
               Convert.ToDecimal(row("BarcodeSale")) <> 0D
    End Function

    Public Shared Function ConfirmSold(owner As IWin32Window, rows As DataTable) As Boolean
        ' With no table or no sold rows, the insert goes ahead without asking. Otherwise the user
        ' must answer Yes, and No is the default button.
        If rows Is Nothing OrElse Not rows.AsEnumerable().Any(Function(row) IsSold(row)) Then
            Return True
        End If

        Return XtraMessageBox.Show(owner,
                                   "تتضمن الألواح المحددة أكوادًا مباعة مسبقًا. هل تريد إدراجها على أي حال؟",
                                   "ألواح مباعة",
                                   MessageBoxButtons.YesNo,
                                   MessageBoxIcon.Question,
                                   MessageBoxDefaultButton.Button2) = DialogResult.Yes
    End Function

    Private Sub AcceptSelection(sender As Object, e As EventArgs)
        ' Clone copies only the schema, so the result holds just the imported selected rows.
        Dim result As DataTable = _rows.Clone()
        Dim added As New HashSet(Of Long)()

        For Each handle As Integer In SlabsView.GetSelectedRows()
            Dim row As DataRow = SlabsView.GetDataRow(handle)
            If row Is Nothing Then Continue For

            If row.Table.Columns.Contains("BarcodeID") Then
                ' Rows whose BarcodeID was already imported are skipped, so each slab appears at
                ' most once. Without a BarcodeID column, every selected row is imported unchecked.
                If Not added.Add(Convert.ToInt64(row("BarcodeID"))) Then Continue For
            End If

            result.ImportRow(row)
        Next

        ' An empty result or a declined prompt keeps the dialog open and leaves SelectedSlabs
        ' unchanged.
        If result.Rows.Count = 0 Then Return
        If Not ConfirmSold(Me, result) Then Return

        SelectedSlabs = result
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub SelectAvailableClick()
        SlabsView.BeginSelection()
        Try
            SlabsView.ClearSelection()
            ' Data row handles run from 0 to DataRowCount - 1, so only rows currently in the view
            ' are considered.
            For i As Integer = 0 To SlabsView.DataRowCount - 1
                If Not IsSold(SlabsView.GetDataRow(i)) Then
                    SlabsView.SelectRow(i)
                End If
            Next
        Finally
            SlabsView.EndSelection()
        End Try
    End Sub

    Private Sub ClearSelectionClick()
        SlabsView.ClearSelection()
    End Sub

#Region "Window sizing"

    'Caps the minimum and current size to the screen's working area and centres the window.
    Private Sub FitToScreen()
        Dim workingArea As Rectangle = Screen.FromControl(Me).WorkingArea
        ' Both limits keep a 32-pixel horizontal and 48-pixel vertical margin. On a 1366x728
        ' working area, for example, a 1400x800 window becomes 1334x680.
        MinimumSize = New Size(Math.Min(MinimumSize.Width, workingArea.Width - 32),
                               Math.Min(MinimumSize.Height, workingArea.Height - 48))
        Size = New Size(Math.Min(Width, workingArea.Width - 32),
                        Math.Min(Height, workingArea.Height - 48))
        ' Integer division splits the leftover space evenly. In the example above, (1366 - 1334) \
        ' 2 gives 16 pixels from the left edge.
        Location = New Point(workingArea.Left + (workingArea.Width - Width) \ 2,
                             workingArea.Top + (workingArea.Height - Height) \ 2)
        ' This makes the dialog open with no rows selected.
        SlabsView.ClearSelection()
    End Sub

#End Region

End Class
