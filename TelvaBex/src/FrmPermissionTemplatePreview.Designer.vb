<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPermissionTemplatePreview
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmPermissionTemplatePreview))
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        BooksGrid = New DevExpress.XtraGrid.GridControl()
        BooksView = New DevExpress.XtraGrid.Views.Grid.GridView()
        BtnApply = New DevExpress.XtraEditors.SimpleButton()
        BtnSelect = New DevExpress.XtraEditors.SimpleButton()
        Dim Commands As FlowLayoutPanel = New FlowLayoutPanel()
        DirectCast(BooksGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        DirectCast(BooksView, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' HeaderLabel
        ' 
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Dock = DockStyle.Top
        HeaderLabel.Height = 38
        HeaderLabel.Padding = New Padding(10, 4, 10, 4)
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HeaderLabel.Appearance.Font = New Drawing.Font("Segoe UI", 11F, FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Text = "دفاتر الوظيفة"
        ' 
        ' DescriptionLabel
        ' 
        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.Dock = DockStyle.Top
        DescriptionLabel.Height = 56
        DescriptionLabel.Padding = New Padding(10, 4, 10, 4)
        DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DescriptionLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        DescriptionLabel.Appearance.Options.UseTextOptions = True
        ' 
        ' StatusLabel
        ' 
        StatusLabel.Name = "StatusLabel"
        StatusLabel.Dock = DockStyle.Bottom
        StatusLabel.Height = 70
        StatusLabel.Padding = New Padding(8)
        StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        StatusLabel.Appearance.Options.UseTextOptions = True
        ' 
        ' BooksGrid
        ' 
        BooksGrid.Name = "BooksGrid"
        BooksGrid.Dock = DockStyle.Fill
        BooksGrid.MainView = BooksView
        BooksGrid.ViewCollection.Add(BooksView)
        ' 
        ' BooksView
        ' 
        BooksView.Name = "BooksView"
        BooksView.GridControl = BooksGrid
        BooksView.OptionsView.ShowGroupPanel = False
        BooksView.OptionsView.ShowIndicator = False
        BooksView.OptionsView.ColumnAutoWidth = True
        BooksView.OptionsFind.AlwaysVisible = True
        BooksView.OptionsFind.FindNullPrompt = "ابحث بالوظيفة أو الإجراء أو حالة المنح"
        BooksView.OptionsBehavior.AutoPopulateColumns = False
        BooksView.OptionsSelection.EnableAppearanceFocusedCell = False
        BooksView.OptionsCustomization.AllowGroup = False
        BooksView.RowHeight = 30
        BooksView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BooksView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BooksView.Appearance.Row.Options.UseTextOptions = True
        BooksView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BooksView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BooksView.Appearance.HeaderPanel.Options.UseTextOptions = True
        AddBookColumn("Function", "الوظيفة", 0, 270)
        AddBookColumn("Action", "الإجراء", 1, 200)
        AddBookColumn("Decision", "نتيجة القالب", 2, 150)
        ' 
        ' Commands
        ' 
        Commands.Name = "Commands"
        Commands.Dock = DockStyle.Bottom
        Commands.Height = 49
        Commands.Padding = New Padding(4)
        Commands.FlowDirection = FlowDirection.RightToLeft
        Commands.RightToLeft = RightToLeft.No
        Commands.WrapContents = False
        ConfigureCommand(BtnApply, "BtnApply", "تطبيق القالب", "تطبيق الصلاحيات والدفاتر على مسودة الدور فقط", "ApplySvg", resources)
        ConfigureCommand(BtnSelect, "BtnSelect", "دفاتر الوظيفة", "اختيار دفاتر الوظيفة المحددة في نسخة المعاينة فقط", "SelectSvg", resources)
        Commands.Controls.AddRange(New Control() {BtnApply, BtnSelect})
        ' 
        ' FrmPermissionTemplatePreview
        ' 
        Controls.Add(BooksGrid)
        Controls.Add(StatusLabel)
        Controls.Add(Commands)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        AcceptButton = BtnApply
        Font = New Drawing.Font("Segoe UI", 9F)
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        IconOptions.Image = My.Resources.Resources.OS_png
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(850, 570)
        MinimumSize = New Size(740, 470)
        Name = "FrmPermissionTemplatePreview"
        KeyPreview = True
        Text = "الصلاحيات | معاينة القالب"
        ShowInTaskbar = False
        MinimizeBox = False
        DirectCast(BooksView, System.ComponentModel.ISupportInitialize).EndInit()
        DirectCast(BooksGrid, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BooksGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents BooksView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents BtnApply As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSelect As DevExpress.XtraEditors.SimpleButton
End Class
