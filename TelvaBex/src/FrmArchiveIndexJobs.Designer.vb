Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors

Partial Class FrmArchiveIndexJobs
  Inherits XtraForm

  Private Sub InitializeComponent()
    Dim res As New ComponentModel.ComponentResourceManager(GetType(FrmArchiveIndexJobs))
    Me.Name = "FrmArchiveIndexJobs"
    Me.Text = "طلبات تجهيز المحتوى"
    Me.IconOptions.Image = My.Resources.OS_png
    Me.RightToLeft = Windows.Forms.RightToLeft.Yes
    Me.RightToLeftLayout = True
    Me.Font = New Drawing.Font("Segoe UI", 10.0!)
    Me.StartPosition = FormStartPosition.CenterParent
    Me.ClientSize = New Drawing.Size(1000, 500)
    Me.JobsGrid = New DevExpress.XtraGrid.GridControl With {.Dock = Windows.Forms.DockStyle.Fill}
    Me.JobsView = New DevExpress.XtraGrid.Views.Grid.GridView(Me.JobsGrid)
    Me.JobsGrid.MainView = Me.JobsView
    Me.JobsView.OptionsBehavior.Editable = False
    Me.JobsView.OptionsView.ShowGroupPanel = False
    Me.JobsView.OptionsView.ColumnAutoWidth = True
    Me.JobsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
    Me.JobsView.Appearance.HeaderPanel.Options.UseTextOptions = True
    Me.JobsView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
    Me.JobsView.Appearance.Row.Options.UseTextOptions = True
    Dim jobFields = {"FileName", "State", "NextPart", "Error", "UpdatedAt"}
    Dim jobCaptions = {"الملف", "الحالة", "الأجزاء المنجزة", "تفاصيل التعذر", "آخر تحديث"}
    For i = 0 To jobFields.Length - 1
      Me.JobsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn With {.FieldName = jobFields(i), .Caption = jobCaptions(i), .Visible = True, .VisibleIndex = i, .Width = If(i = 0 OrElse i = 3, 260, 130)})
    Next
    SilaGridAlignment.CenterAllColumns(Me.JobsView)

    Dim actions As New Windows.Forms.FlowLayoutPanel With {.Dock = Windows.Forms.DockStyle.Bottom, .Height = 45, .RightToLeft = Windows.Forms.RightToLeft.Yes}
    Me.PauseJob = New DevExpress.XtraEditors.SimpleButton With {.Name = "PauseJob", .Text = "إيقاف مؤقت", .Size = New Drawing.Size(130, 39)}
    Me.ResumeJob = New DevExpress.XtraEditors.SimpleButton With {.Name = "ResumeJob", .Text = "استئناف", .Size = New Drawing.Size(130, 39)}
    Me.CancelJob = New DevExpress.XtraEditors.SimpleButton With {.Name = "CancelJob", .Text = "إلغاء الطلب", .Size = New Drawing.Size(130, 39)}
    Me.RefreshJobs = New DevExpress.XtraEditors.SimpleButton With {.Name = "RefreshJobs", .Text = "تحديث", .Size = New Drawing.Size(130, 39)}
    For Each b In {Me.PauseJob, Me.ResumeJob, Me.CancelJob, Me.RefreshJobs}
      b.ImageOptions.SvgImage = CType(res.GetObject(b.Name & "Icon"), SvgImage)
      b.ImageOptions.SvgImageSize = New Drawing.Size(18, 18)
      actions.Controls.Add(b)
    Next
    Me.Controls.Add(Me.JobsGrid)
    Me.Controls.Add(actions)
    Me.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi
    Me.AutoScaleDimensions = New Drawing.SizeF(96.0!, 96.0!)
  End Sub

  Friend JobsGrid As DevExpress.XtraGrid.GridControl
  Friend JobsView As DevExpress.XtraGrid.Views.Grid.GridView
  Friend WithEvents PauseJob As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents ResumeJob As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents CancelJob As DevExpress.XtraEditors.SimpleButton
  Friend WithEvents RefreshJobs As DevExpress.XtraEditors.SimpleButton
End Class
