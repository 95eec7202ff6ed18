Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTreeList

''' <summary>
''' Keeps grid and tree list columns from shrinking below their header caption: each column's
''' MinWidth is raised to the caption's text width plus room for the sort and filter glyphs.
''' </summary>
Public NotInheritable Class SilaGridColumnMinWidthHelper
    ''' <summary>Header padding and the sort/filter glyphs beside the caption.</summary>
    Private Const HeaderAllowance As Integer = 24

    Private Sub New()
    End Sub

    Public Shared Sub ApplyToView(view As ColumnView)
        If view Is Nothing Then Return
        For Each column As GridColumn In view.Columns
            column.MinWidth = Math.Max(column.MinWidth, CaptionWidth(column.GetCaption(), column.AppearanceHeader.Font))
        Next
    End Sub

    Public Shared Sub ApplyToView(tree As TreeList)
        If tree Is Nothing Then Return
        For Each column As DevExpress.XtraTreeList.Columns.TreeListColumn In tree.Columns
            column.MinWidth = Math.Max(column.MinWidth, CaptionWidth(column.GetCaption(), column.AppearanceHeader.Font))
        Next
    End Sub

    Private Shared Function CaptionWidth(caption As String, font As Font) As Integer
        If String.IsNullOrEmpty(caption) Then Return 0
        Return TextRenderer.MeasureText(caption, If(font, Control.DefaultFont)).Width + HeaderAllowance
    End Function
End Class
