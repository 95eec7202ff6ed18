' Arranges metric card items in a LayoutControl table group as a grid and then sizes the host to
' fit the rows. The column count is how many minimum-width cards fit across the host. Apply does
' the work, and ScaleLogical converts the logical card width and row height into device pixels for
' the host's DPI.
Imports DevExpress.XtraLayout

''' <summary>
''' Builds dynamic responsive metric cards into deterministic LayoutControl
''' table cells. Fixed seven-column layouts can collapse short values because
''' DevExpress distributes table width by intrinsic content width; these cards
''' need their columns to be recalculated from the available host width.
''' </summary>
Public NotInheritable Class VelratoWorkspaceMetricStripLayoutPolicy
    Public Const MinimumCardWidth As Integer = 190
    Public Const MetricRowHeight As Integer = 132

    Private Sub New()
    End Sub

    Public Shared Sub Apply(host As LayoutControl, _
                            group As LayoutControlGroup, _
                            items As IEnumerable(Of LayoutControlItem))
        If host Is Nothing OrElse group Is Nothing OrElse items Is Nothing OrElse host.IsDisposed OrElse host.Disposing Then Return

        ' Only items set to Never are dropped; every other visibility still takes a cell.
        Dim visibleItems As List(Of LayoutControlItem) = items _
            .Where(Function(item) item IsNot Nothing AndAlso item.Visibility <> DevExpress.XtraLayout.Utils.LayoutVisibility.Never) _
            .ToList()
        If visibleItems.Count = 0 Then Return

        Dim cardWidth As Integer = ScaleLogical(host, MinimumCardWidth)
        ' Flooring at one card width keeps the division from giving zero columns when the host is
        ' narrow or not yet sized.
        Dim availableWidth As Integer = Math.Max(cardWidth, host.ClientSize.Width)
        ' Example at 96 DPI: five items on a 700-pixel host give 700 \ 190 = 3 columns and
        ' Ceiling(5 / 3) = 2 rows. The column count never exceeds the item count.
        Dim columnCount As Integer = Math.Max(1, Math.Min(visibleItems.Count, availableWidth \ cardWidth))
        Dim rowCount As Integer = CInt(Math.Ceiling(visibleItems.Count / CDbl(columnCount)))

        host.SuspendLayout()
        Try
            group.OptionsTableLayoutGroup.ColumnDefinitions.Clear()
            group.OptionsTableLayoutGroup.RowDefinitions.Clear()

            For columnIndex As Integer = 0 To columnCount - 1
                group.OptionsTableLayoutGroup.ColumnDefinitions.Add(
                    New ColumnDefinition() With {
                        .SizeType = System.Windows.Forms.SizeType.Percent,
                        .Width = 100 / CDbl(columnCount)
                    })
            Next

            For rowIndex As Integer = 0 To rowCount - 1
                group.OptionsTableLayoutGroup.RowDefinitions.Add(
                    New RowDefinition() With {
                        .SizeType = System.Windows.Forms.SizeType.Percent,
                        .Height = 100 / CDbl(rowCount)
                    })
            Next

            For itemIndex As Integer = 0 To visibleItems.Count - 1
                Dim item = visibleItems(itemIndex)
                ' Cells fill from the right. In the example, items 0, 1 and 2 take columns 2, 1
                ' and 0 of row 0, and items 3 and 4 take columns 2 and 1 of row 1.
                Dim column As Integer = columnCount - 1 - (itemIndex Mod columnCount)
                Dim row As Integer = itemIndex \ columnCount
                item.OptionsTableLayoutItem.ColumnIndex = column
                item.OptionsTableLayoutItem.RowIndex = row
            Next

            ' Host height is the scaled row height times the row count, 264 pixels for the two-row
            ' example at 96 DPI. MinimumSize keeps the host from shrinking below that.
            Dim targetHeight As Integer = ScaleLogical(host, MetricRowHeight) * rowCount
            host.MinimumSize = New Size(0, targetHeight)
            If host.Height <> targetHeight Then host.Height = targetHeight
        Finally
            host.ResumeLayout(True)
        End Try
    End Sub

    Private Shared Function ScaleLogical(control As Control, value As Integer) As Integer
        ' A DPI of 0 or less falls back to 96. At 144 DPI the 190 card width becomes Ceiling(190 ×
        ' 1.5) = 285, and the result is never below 1.
        Dim dpi As Integer = If(DeviceDpiOf(control) > 0, DeviceDpiOf(control), 96)
        Return Math.Max(1, CInt(Math.Ceiling(value * (dpi / 96.0R))))
    End Function
End Class
