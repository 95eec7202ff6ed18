' Widens one chosen grid column so that the visible columns together fill the column panel. Apply
' takes every other visible column's width, gives the stretch column what remains, and writes only
' the widths that changed. GetColumnViewportWidth supplies the available width.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Public NotInheritable Class VelratoGridFillWidthHelper
    Private Sub New()
    End Sub

    Public Shared Sub Apply(view As GridView, stretchColumn As GridColumn, Optional resetOtherWidthsToMinimum As Boolean = False)
        If view Is Nothing OrElse stretchColumn Is Nothing OrElse Not stretchColumn.Visible Then Return

        If view.GridControl Is Nothing OrElse view.GridControl.IsDisposed Then Return

        ' Auto width is turned off first so the grid keeps the widths assigned below.
        view.OptionsView.ColumnAutoWidth = False

        Dim viewportWidth As Integer = GetColumnViewportWidth(view)
        If viewportWidth <= 0 Then Return

        Dim totalOtherWidth As Integer = 0
        Dim visibleColumns = view.VisibleColumns.Cast(Of GridColumn).ToList()
        Dim targetWidths As New Dictionary(Of GridColumn, Integer)()

        For Each column In visibleColumns
            If ReferenceEquals(column, stretchColumn) Then Continue For

            Dim targetWidth As Integer
            If resetOtherWidthsToMinimum Then
                targetWidth = column.MinWidth
            Else
                targetWidth = Math.Max(column.MinWidth, column.Width)
            End If

            targetWidths(column) = targetWidth
            totalOtherWidth += targetWidth
        Next

        ' For example, with a viewport of 800 and other columns of 150 and 200, the stretch column
        ' gets 450. If the other columns are wider than the viewport, MinWidth wins and the total
        ' is wider than the viewport.
        targetWidths(stretchColumn) = Math.Max(stretchColumn.MinWidth, viewportWidth - totalOtherWidth)

        ' When every width already matches, returning here skips an update batch and its relayout.
        If targetWidths.All(Function(entry) entry.Key.Width = entry.Value) Then Return

        view.BeginUpdate()
        Try
            For Each entry In targetWidths
                If entry.Key.Width <> entry.Value Then entry.Key.Width = entry.Value
            Next
        Finally
            ' Because this is in Finally, EndUpdate runs even if a width assignment throws.
            view.EndUpdate()
        End Try
    End Sub

    Public Shared Function GetColumnViewportWidth(view As GridView) As Integer
        If view Is Nothing OrElse view.GridControl Is Nothing Then Return 0

        Dim viewInfo = TryCast(view.GetViewInfo(), GridViewInfo)
        ' The measured layout is used only when it reports positive widths, since a view that has
        ' not been laid out yet reports zeros.
        If view.GridControl.IsHandleCreated AndAlso viewInfo IsNot Nothing AndAlso viewInfo.ViewRects IsNot Nothing Then
            If viewInfo.Bounds.Width > 0 AndAlso
               viewInfo.ClientBounds.Width > 0 AndAlso
               viewInfo.ViewRects.ColumnPanel.Width > 0 AndAlso
               viewInfo.ViewRects.ColumnPanelWidth > 0 Then
                Return viewInfo.ViewRects.ColumnPanelWidth
            End If
        End If

        ' The fallback is the client width, minus the indicator when it is shown, minus 2. For
        ' example, 600 with a 20-wide indicator gives 578.
        Return Math.Max(0, view.GridControl.ClientSize.Width - If(view.OptionsView.ShowIndicator, Math.Max(0, view.IndicatorWidth), 0) - 2)
    End Function

End Class
