' Centres header and cell text for grid views and tree lists, and supplies a display-text handler
' that puts a multi-line column value on one line. Every entry point ignores Nothing. The class
' has only shared members and a private constructor, so it cannot be created from outside.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList

''' <summary>Centres grid and tree list columns, header and cells alike.</summary>
Public NotInheritable Class SilaGridAlignment
    Private Sub New()
    End Sub

    Public Shared Sub CenterColumn(column As GridColumn)
        If column Is Nothing Then Return
        column.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
    End Sub

    ''' <summary>
    ''' A GridView argument binds here rather than to the ColumnView overload, because GridView is
    ''' the more specific type.
    ''' </summary>
    Public Shared Sub CenterAllColumns(view As GridView)
        If view Is Nothing Then Return
        For Each column As GridColumn In view.Columns
            CenterColumn(column)
        Next
    End Sub

    Public Shared Sub CenterAllColumns(tree As TreeList)
        If tree Is Nothing Then Return
        For Each column As DevExpress.XtraTreeList.Columns.TreeListColumn In tree.Columns
            column.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
            column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Next
    End Sub

    ''' <summary>A CustomColumnDisplayText handler: a value spread over several lines shows on one.</summary>
    Public Shared Sub ShowSingleLineColumnTotal(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs)
        If e Is Nothing OrElse String.IsNullOrEmpty(e.DisplayText) Then Return
        ' CRLF is replaced before lone LF and CR, so a Windows line break becomes one space rather
        ' than two; for example, "A" CRLF "B" gives "A B".
        e.DisplayText = e.DisplayText.Replace(vbCrLf, " ").Replace(vbLf, " ").Replace(vbCr, " ")
    End Sub
End Class
