Partial Class FrmArchiveDiagnostics
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub InitializeComponent()
        Me.Name = "FrmArchiveDiagnostics"
        Me.Text = "تشخيص روابط الأرشيف"
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ClientSize = New System.Drawing.Size(900, 500)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!)

        Me.Caption = New DevExpress.XtraEditors.LabelControl() With {.Dock = System.Windows.Forms.DockStyle.Top, .Height = 52, .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None, .Text = "أول 200 ربط غير محسوم. بقيت الأصول كما هي؛ لا يُستنتج مصدرها تلقائيًا."}
        Me.DiagnosticGrid = New DevExpress.XtraGrid.GridControl() With {.Dock = System.Windows.Forms.DockStyle.Fill}
        Dim view As New DevExpress.XtraGrid.Views.Grid.GridView(Me.DiagnosticGrid)
        view.OptionsBehavior.Editable = False
        view.OptionsView.ShowGroupPanel = False
        Dim names() As String = {"DocumentType", "DocumentID", "FileCount", "Reason"}
        Dim captions() As String = {"نوع المستند", "رقم السجل", "عدد الملفات", "سبب الاستبعاد"}
        For i = 0 To names.Length - 1
            view.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = names(i), .Caption = captions(i), .Visible = True, .VisibleIndex = i, .Width = If(i = 3, 510, 120)})
        Next
        SilaGridAlignment.CenterAllColumns(view)
        Me.DiagnosticGrid.MainView = view
        Me.Controls.Add(Me.DiagnosticGrid)
        Me.Controls.Add(Me.Caption)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    End Sub
    Friend DiagnosticGrid As DevExpress.XtraGrid.GridControl
    Friend Caption As DevExpress.XtraEditors.LabelControl
End Class
