' Sets up one grid column in a single call, binding it to a data field and giving it a caption,
' width and visible position.
Partial Class FrmLabTemplateMap
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Sub ConfigureColumn(column As DevExpress.XtraGrid.Columns.GridColumn, key As String, caption As String, width As Integer, index As Integer)
        ' The key names the column and binds its field, so key "Dose" gives column "ColDose" bound
        ' to field "Dose".
        column.Name = "Col" & key
        column.FieldName = key
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        SilaGridAlignment.CenterColumn(column)
    End Sub
End Class
