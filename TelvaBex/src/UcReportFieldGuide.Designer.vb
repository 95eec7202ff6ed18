<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcReportFieldGuide
    Inherits DevExpress.XtraEditors.XtraUserControl

    'DevExpress XtraUserControl overrides dispose to clean up the component list.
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(UcReportFieldGuide))
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        ReportRow = New TableLayoutPanel()
        ReportCaptionLabel = New DevExpress.XtraEditors.LabelControl()
        ReportPicker = New DevExpress.XtraEditors.ComboBoxEdit()
        SearchRow = New TableLayoutPanel()
        SearchBox = New DevExpress.XtraEditors.TextEdit()
        ShowTechnicalCheck = New DevExpress.XtraEditors.CheckEdit()
        FieldTree = New DevExpress.XtraTreeList.TreeList()
        ColCaption = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        ColExpression = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        ColExample = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        DetailGroup = New DevExpress.XtraEditors.GroupControl()
        DetailMemo = New DevExpress.XtraEditors.MemoEdit()
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Commands = New FlowLayoutPanel()
        BtnInsert = New DevExpress.XtraEditors.SimpleButton()
        BtnBind = New DevExpress.XtraEditors.SimpleButton()
        BtnCopy = New DevExpress.XtraEditors.SimpleButton()
        BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        BtnClose = New DevExpress.XtraEditors.SimpleButton()
        PrintGrid = New DevExpress.XtraGrid.GridControl()
        PrintView = New DevExpress.XtraGrid.Views.Grid.GridView()
        PrintMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        CType(PrintMemo, ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportPicker.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(SearchBox.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(ShowTechnicalCheck.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(FieldTree, ComponentModel.ISupportInitialize).BeginInit()
        CType(DetailGroup, ComponentModel.ISupportInitialize).BeginInit()
        DetailGroup.SuspendLayout()
        CType(DetailMemo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(PrintGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(PrintView, ComponentModel.ISupportInitialize).BeginInit()
        ReportRow.SuspendLayout()
        SearchRow.SuspendLayout()
        Commands.SuspendLayout()
        SuspendLayout()
        ' 
        ' HeaderLabel
        ' 
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Dock = DockStyle.Top
        HeaderLabel.Height = 34
        HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        HeaderLabel.Appearance.Font = New Font("Segoe UI", 11F, FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HeaderLabel.Appearance.Options.UseTextOptions = True
        HeaderLabel.Text = "دليل حقول الطباعة"
        ' 
        ' DescriptionLabel
        ' 
        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.Dock = DockStyle.Top
        DescriptionLabel.Height = 44
        DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DescriptionLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        DescriptionLabel.Appearance.Options.UseTextOptions = True
        DescriptionLabel.Text = "اختر الحقل بالعربي، فيظهر اسمه البرمجي وتعبيره الجاهز، ثم أدرجه في التقرير أو انسخ تعبيره."
        ' 
        ' ReportRow
        ' 
        ReportRow.Name = "ReportRow"
        ReportRow.Dock = DockStyle.Top
        ReportRow.Height = 36
        ReportRow.Padding = New Padding(6, 2, 6, 2)
        ReportRow.ColumnCount = 2
        ReportRow.RowCount = 1
        ReportRow.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 70F))
        ReportRow.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        ReportRow.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        ConfigureCaption(ReportCaptionLabel, "ReportCaptionLabel", "المستند :")
        ' 
        ' ReportPicker
        ' 
        ReportPicker.Name = "ReportPicker"
        ReportPicker.Dock = DockStyle.Fill
        ReportPicker.Margin = New Padding(3, 4, 3, 4)
        ReportPicker.Properties.AutoHeight = False
        ReportPicker.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        ReportPicker.Properties.Buttons.Clear()
        ReportPicker.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        ReportPicker.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ReportPicker.Properties.Appearance.Options.UseTextOptions = True
        ReportPicker.ToolTip = "اختر المستند أو التقرير لتعرض حقوله."
        ReportRow.Controls.Add(ReportCaptionLabel, 0, 0)
        ReportRow.Controls.Add(ReportPicker, 1, 0)
        ' 
        ' SearchRow
        ' 
        SearchRow.Name = "SearchRow"
        SearchRow.Dock = DockStyle.Top
        SearchRow.Height = 36
        SearchRow.Padding = New Padding(6, 2, 6, 2)
        SearchRow.ColumnCount = 2
        SearchRow.RowCount = 1
        SearchRow.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        SearchRow.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150F))
        SearchRow.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        ' 
        ' SearchBox
        ' 
        SearchBox.Name = "SearchBox"
        SearchBox.Dock = DockStyle.Fill
        SearchBox.Margin = New Padding(3, 4, 3, 4)
        SearchBox.Properties.AutoHeight = False
        SearchBox.Properties.NullValuePrompt = "ابحث بالعربي أو بالإنجليزي"
        SearchBox.Properties.NullValuePromptShowForEmptyValue = True
        SearchBox.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        SearchBox.Properties.Appearance.Options.UseTextOptions = True
        SearchBox.ToolTip = "اكتب جزءًا من اسم الحقل بالعربي أو من اسمه البرمجي، مثل «سعر» أو «Sum»."
        ' 
        ' ShowTechnicalCheck
        ' 
        ShowTechnicalCheck.Name = "ShowTechnicalCheck"
        ShowTechnicalCheck.Dock = DockStyle.Fill
        ShowTechnicalCheck.Margin = New Padding(3, 4, 3, 4)
        ShowTechnicalCheck.Properties.Caption = "إظهار الحقول التقنية"
        ShowTechnicalCheck.ToolTip = "الأعمدة البرمجية مثل أرقام الربط وحقول الحفظ تُخفى افتراضيًا."
        SearchRow.Controls.Add(SearchBox, 0, 0)
        SearchRow.Controls.Add(ShowTechnicalCheck, 1, 0)
        ' 
        ' FieldTree
        ' 
        FieldTree.Name = "FieldTree"
        FieldTree.Dock = DockStyle.Fill
        FieldTree.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {ColCaption, ColExpression, ColExample})
        FieldTree.OptionsBehavior.Editable = False
        FieldTree.OptionsView.ShowIndicator = False
        FieldTree.OptionsView.AutoWidth = True
        FieldTree.OptionsSelection.EnableAppearanceFocusedCell = False
        FieldTree.OptionsCustomization.AllowSort = False
        FieldTree.OptionsCustomization.AllowColumnMoving = False
        FieldTree.RowHeight = 26
        ConfigureTreeColumn(ColCaption, "ColCaption", "الحقل", 0, 190, 130, True)
        ConfigureTreeColumn(ColExpression, "ColExpression", "الاسم البرمجي", 1, 130, 100, True)
        ConfigureTreeColumn(ColExample, "ColExample", "مثال", 2, 100, 70, True)
        ' 
        ' DetailGroup
        ' 
        ConfigureGroup(DetailGroup, "DetailGroup", "تفاصيل الحقل")
        DetailGroup.Dock = DockStyle.Bottom
        DetailGroup.Height = 120
        ' 
        ' DetailMemo
        ' 
        DetailMemo.Name = "DetailMemo"
        DetailMemo.Dock = DockStyle.Fill
        DetailMemo.Properties.ReadOnly = True
        DetailMemo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        DetailMemo.Properties.ScrollBars = ScrollBars.None
        DetailMemo.Properties.WordWrap = True
        DetailMemo.TabStop = False
        DetailGroup.Controls.Add(DetailMemo)
        ' 
        ' StatusLabel
        ' 
        StatusLabel.Name = "StatusLabel"
        StatusLabel.Dock = DockStyle.Bottom
        StatusLabel.Height = 44
        StatusLabel.Padding = New Padding(10, 3, 10, 3)
        StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        StatusLabel.Appearance.Options.UseTextOptions = True
        StatusLabel.Text = "اختر تقريرًا لتظهر حقوله."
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
        ConfigureCommand(BtnInsert, "BtnInsert", "إدراج", "إدراج الحقل المحدد كعنصر نص جديد في التقرير (في الشريط المحدد أو المناسب لنوع الحقل)", "InsertSvg", resources, 92)
        ConfigureCommand(BtnBind, "BtnBind", "ربط", "ربط عنصر النص المحدد في التصميم بهذا الحقل بدل إنشاء عنصر جديد", "BindSvg", resources, 92)
        ConfigureCommand(BtnCopy, "BtnCopy", "نسخ", "نسخ تعبير الحقل إلى الحافظة لاستعماله في محرر التعبيرات", "CopySvg", resources, 92)
        ConfigureCommand(BtnPrint, "BtnPrint", "طباعة", "طباعة دليل حقول هذا التقرير", "PrintSvg", resources, 92)
        ConfigureCommand(BtnClose, "BtnClose", "إغلاق", "إغلاق النافذة", "CloseSvg", resources, 92)
        Commands.Controls.AddRange(New Control() {BtnInsert, BtnBind, BtnCopy, BtnPrint, BtnClose})
        ' 
        ' PrintMemo
        ' 
        PrintMemo.Name = "PrintMemo"
        PrintMemo.WordWrap = True
        PrintMemo.ScrollBars = ScrollBars.None
        ' 
        ' PrintGrid
        ' 
        PrintGrid.Name = "PrintGrid"
        PrintGrid.Visible = False
        PrintGrid.MainView = PrintView
        PrintGrid.RepositoryItems.Add(PrintMemo)
        PrintGrid.ViewCollection.Add(PrintView)
        PrintGrid.Size = New Size(300, 200)
        ' 
        ' PrintView
        ' 
        PrintView.Name = "PrintView"
        PrintView.GridControl = PrintGrid
        PrintView.OptionsView.ShowGroupPanel = False
        PrintView.OptionsView.ShowIndicator = False
        PrintView.OptionsView.ColumnAutoWidth = True
        PrintView.OptionsView.RowAutoHeight = True
        PrintView.OptionsPrint.ExpandAllGroups = True
        PrintView.OptionsPrint.AutoWidth = True
        PrintView.OptionsPrint.UsePrintStyles = False
        PrintView.OptionsBehavior.Editable = False
        PrintView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colPrintReport",
            .FieldName = "Report",
            .Caption = "دليل حقول التقرير",
            .GroupIndex = 0,
            .Visible = False
        })
        PrintView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colPrintSection",
            .FieldName = "Section",
            .Caption = "القسم",
            .GroupIndex = 1,
            .Visible = False
        })
        PrintView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colPrintCaption",
            .FieldName = "Caption",
            .Caption = "الحقل",
            .Visible = True,
            .VisibleIndex = 0,
            .Width = 150,
            .ColumnEdit = PrintMemo
        })
        PrintView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colPrintExpression",
            .FieldName = "Expression",
            .Caption = "الاسم البرمجي",
            .Visible = True,
            .VisibleIndex = 1,
            .Width = 190,
            .ColumnEdit = PrintMemo
        })
        PrintView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colPrintKind",
            .FieldName = "Kind",
            .Caption = "النوع",
            .Visible = True,
            .VisibleIndex = 2,
            .Width = 70
        })
        PrintView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colPrintExample",
            .FieldName = "Example",
            .Caption = "مثال",
            .Visible = True,
            .VisibleIndex = 3,
            .Width = 110,
            .ColumnEdit = PrintMemo
        })
        PrintView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colPrintHint",
            .FieldName = "Hint",
            .Caption = "ملاحظة",
            .Visible = True,
            .VisibleIndex = 4,
            .Width = 240,
            .ColumnEdit = PrintMemo
        })
        CenterGrid(PrintView)
        ' 
        ' UcReportFieldGuide
        ' 
        Font = New Font("Segoe UI", 9F)
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        Size = New Size(420, 640)
        MinimumSize = New Size(400, 360)
        Controls.Add(FieldTree)
        Controls.Add(DetailGroup)
        Controls.Add(StatusLabel)
        Controls.Add(Commands)
        Controls.Add(SearchRow)
        Controls.Add(ReportRow)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        Controls.Add(PrintGrid)
        Name = "UcReportFieldGuide"
        RightToLeft = RightToLeft.Yes
        CType(PrintView, ComponentModel.ISupportInitialize).EndInit()
        CType(PrintGrid, ComponentModel.ISupportInitialize).EndInit()
        CType(PrintMemo, ComponentModel.ISupportInitialize).EndInit()
        CType(DetailMemo.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(DetailGroup, ComponentModel.ISupportInitialize).EndInit()
        DetailGroup.ResumeLayout(False)
        CType(FieldTree, ComponentModel.ISupportInitialize).EndInit()
        CType(ShowTechnicalCheck.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(SearchBox.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(ReportPicker.Properties, ComponentModel.ISupportInitialize).EndInit()
        ReportRow.ResumeLayout(False)
        SearchRow.ResumeLayout(False)
        Commands.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportRow As TableLayoutPanel
    Friend WithEvents ReportCaptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportPicker As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SearchRow As TableLayoutPanel
    Friend WithEvents SearchBox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ShowTechnicalCheck As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents FieldTree As DevExpress.XtraTreeList.TreeList
    Friend WithEvents ColCaption As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents ColExpression As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents ColExample As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents DetailGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DetailMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnInsert As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnBind As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCopy As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PrintGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents PrintView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PrintMemo As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
End Class
