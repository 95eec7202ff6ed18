' Centres header and cell text of one tree list column, or of every column of any column view such
' as a tile or card view; a Nothing argument is ignored.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTreeList.Columns

Partial Public NotInheritable Class SilaGridAlignment
    ''' <summary>
    ''' Header and cell are both centred so the caption lines up over its values.
    ''' </summary>
    Public Shared Sub CenterColumn(column As TreeListColumn)
        If column Is Nothing Then Return
        column.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
    End Sub

    ''' <summary>Any other column view (tiles, cards): every column centred.</summary>
    Public Shared Sub CenterAllColumns(view As ColumnView)
        If view Is Nothing Then Return
        ' Each column goes through the GridColumn overload of CenterColumn, so these views get the
        ' same header and cell centring as a grid view.
        For Each column As GridColumn In view.Columns
            CenterColumn(column)
        Next
    End Sub
End Class
