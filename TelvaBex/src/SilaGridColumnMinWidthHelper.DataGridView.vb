Partial Public NotInheritable Class SilaGridColumnMinWidthHelper
    ''' <summary>The same rule for a plain DataGridView: no column narrower than its header text.</summary>
    Public Shared Sub ApplyToGrid(grid As DataGridView)
        If grid Is Nothing Then Return
        Dim font = If(grid.ColumnHeadersDefaultCellStyle.Font, grid.Font)
        For Each column As DataGridViewColumn In grid.Columns
            column.MinimumWidth = Math.Max(column.MinimumWidth, Math.Max(2, CaptionWidth(column.HeaderText, font)))
        Next
    End Sub
End Class
