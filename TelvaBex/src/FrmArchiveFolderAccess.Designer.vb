Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors

Partial Class FrmArchiveFolderAccess
  Inherits XtraForm

  Private Sub InitializeComponent()
    Dim res As New ComponentModel.ComponentResourceManager(GetType(FrmArchiveFolderAccess))
    Me.Text = "المجلد والصلاحيات"
    Me.Name = "FrmArchiveFolderAccess"
    Me.IconOptions.Image = My.Resources.OS_png
    Me.RightToLeft = Windows.Forms.RightToLeft.Yes
    Me.RightToLeftLayout = True
    Me.Font = New Drawing.Font("Segoe UI", 10.0!)
    Me.StartPosition = FormStartPosition.CenterParent
    Me.ClientSize = New Drawing.Size(900, 480)
    Me.MinimumSize = New Drawing.Size(780, 380)
    Me.FolderName = New DevExpress.XtraEditors.TextEdit With {.Dock = Windows.Forms.DockStyle.Top}
    Me.InheritAccess = New DevExpress.XtraEditors.CheckEdit With {.Dock = Windows.Forms.DockStyle.Top, .Text = "وراثة الصلاحيات من المجلد الأب", .Height = 36}
    Me.RightsGrid = New DevExpress.XtraGrid.GridControl With {.Dock = Windows.Forms.DockStyle.Fill}
    Me.RightsView = New DevExpress.XtraGrid.Views.Grid.GridView(Me.RightsGrid)
    Me.RightsGrid.MainView = Me.RightsView
    Me.RightsView.OptionsView.ShowGroupPanel = False
    Me.RightsView.OptionsView.ColumnAutoWidth = True
    Me.RightsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
    Me.RightsView.Appearance.HeaderPanel.Options.UseTextOptions = True
    Me.RightsView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
    Me.RightsView.Appearance.Row.Options.UseTextOptions = True
    Dim fields = {"GroupName", "View", "Add", "Edit", "Delete", "Export", "Manage"}
    Dim captions = {"مجموعة المستخدمين", "عرض", "إضافة", "تعديل", "حذف", "تصدير ومشاركة", "إدارة"}
    For i = 0 To fields.Length - 1
      Dim column = New DevExpress.XtraGrid.Columns.GridColumn With {.FieldName = fields(i), .Caption = captions(i), .Visible = True, .VisibleIndex = i}
      column.OptionsColumn.AllowEdit = i > 0
      Me.RightsView.Columns.Add(column)
    Next
    SilaGridAlignment.CenterAllColumns(Me.RightsView)
    Dim buttons As New DevExpress.XtraEditors.PanelControl With {.Dock = Windows.Forms.DockStyle.Bottom, .Height = 45}
    Me.SaveFolder = New DevExpress.XtraEditors.SimpleButton With {.Text = "حفظ الصلاحيات", .Dock = Windows.Forms.DockStyle.Right, .Width = 170}
    Me.DeleteFolder = New DevExpress.XtraEditors.SimpleButton With {.Text = "حذف المجلد", .Dock = Windows.Forms.DockStyle.Left, .Width = 160}
    Me.SaveFolder.ImageOptions.SvgImage = CType(res.GetObject("SaveIcon"), SvgImage)
    Me.DeleteFolder.ImageOptions.SvgImage = CType(res.GetObject("DeleteIcon"), SvgImage)
    Me.SaveFolder.ImageOptions.SvgImageSize = New Drawing.Size(20, 20)
    Me.DeleteFolder.ImageOptions.SvgImageSize = New Drawing.Size(18, 18)
    buttons.Controls.Add(Me.SaveFolder) : buttons.Controls.Add(Me.DeleteFolder)
    Me.Controls.Add(Me.RightsGrid) : Me.Controls.Add(Me.InheritAccess) : Me.Controls.Add(Me.FolderName) : Me.Controls.Add(buttons)
    Me.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi
    Me.AutoScaleDimensions = New Drawing.SizeF(96.0!, 96.0!)
  End Sub

  Friend FolderName As DevExpress.XtraEditors.TextEdit
  Friend InheritAccess As DevExpress.XtraEditors.CheckEdit
  Friend RightsGrid As DevExpress.XtraGrid.GridControl
  Friend RightsView As DevExpress.XtraGrid.Views.Grid.GridView
  Friend WithEvents SaveFolder As SimpleButton
  Friend WithEvents DeleteFolder As SimpleButton
End Class
