Partial Class FrmArchivePrepareBatch
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmArchivePrepareBatch))
        Me.Name = "FrmArchivePrepareBatch"
        Me.Text = "إضافة دفعة للأرشيف"
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ClientSize = New System.Drawing.Size(760, 430)
        Me.MinimumSize = New System.Drawing.Size(680, 350)

        Me.BatchCaption = New DevExpress.XtraEditors.LabelControl() With {.Dock = System.Windows.Forms.DockStyle.Top, .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None, .Height = 44}
        Me.SelectAll = New DevExpress.XtraEditors.CheckEdit() With {.Dock = System.Windows.Forms.DockStyle.Top, .Text = "تجهيز كل ملفات هذه الدفعة", .Height = 32}
        Me.BatchGrid = New DevExpress.XtraGrid.GridControl() With {.Dock = System.Windows.Forms.DockStyle.Fill}
        Me.BatchView = New DevExpress.XtraGrid.Views.Grid.GridView(Me.BatchGrid)
        Me.BatchGrid.MainView = Me.BatchView
        Me.BatchView.OptionsView.ShowGroupPanel = False
        Me.BatchView.OptionsView.ColumnAutoWidth = True
        Me.BatchView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BatchView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.BatchView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BatchView.Appearance.Row.Options.UseTextOptions = True
        Dim fileName As New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "FileName", .Caption = "الملف", .Visible = True, .VisibleIndex = 0, .Width = 490}
        fileName.OptionsColumn.AllowEdit = False
        Me.BatchView.Columns.Add(fileName)
        Me.BatchView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "PrepareContent", .Caption = "تجهيز المحتوى للبحث", .Visible = True, .VisibleIndex = 1, .Width = 180})
        SilaGridAlignment.CenterAllColumns(Me.BatchView)

        Dim actionsPanel As New DevExpress.XtraEditors.PanelControl() With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 49}
        Me.SaveOnly = New DevExpress.XtraEditors.SimpleButton() With {.Text = "حفظ الملفات فقط"}
        Me.SaveOnly.Dock = System.Windows.Forms.DockStyle.Right
        Me.SaveOnly.Width = 230
        Me.PrepareSelected = New DevExpress.XtraEditors.SimpleButton() With {.Text = "حفظ وتجهيز الملفات المختارة"}
        Me.PrepareSelected.Dock = System.Windows.Forms.DockStyle.Left
        Me.PrepareSelected.Width = 300
        Me.SaveOnly.ImageOptions.SvgImage = CType(resources.GetObject("SaveIcon"), DevExpress.Utils.Svg.SvgImage)
        Me.PrepareSelected.ImageOptions.SvgImage = CType(resources.GetObject("SearchIcon"), DevExpress.Utils.Svg.SvgImage)
        Me.SaveOnly.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.PrepareSelected.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        actionsPanel.Controls.Add(Me.SaveOnly)
        actionsPanel.Controls.Add(Me.PrepareSelected)

        Me.Controls.Add(Me.BatchGrid)
        Me.Controls.Add(Me.SelectAll)
        Me.Controls.Add(Me.BatchCaption)
        Me.Controls.Add(actionsPanel)
        Me.AcceptButton = Me.SaveOnly
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    End Sub

    Friend BatchCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SelectAll As DevExpress.XtraEditors.CheckEdit
    Friend BatchGrid As DevExpress.XtraGrid.GridControl
    Friend BatchView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents SaveOnly As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PrepareSelected As DevExpress.XtraEditors.SimpleButton
End Class
