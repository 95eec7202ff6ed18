Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class FrmTree
    ''' <summary>The cell text as the tree shows it (its display format), for the printout.</summary>
    Private Shared Function GridText(node As TreeListNode, column As TreeListColumn) As String
        Return If(node.GetDisplayText(column), String.Empty)
    End Function
End Class
