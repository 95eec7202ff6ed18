Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmPermissionBooks
    Inherits DevExpress.XtraEditors.XtraForm

    Private components As IContainer

    Friend WithEvents HeaderLabel As LabelControl
    Friend WithEvents StatusLabel As LabelControl
    Friend WithEvents BooksGrid As GridControl
    Friend WithEvents BooksView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents BtnApply As SimpleButton
    Friend WithEvents BtnSelect As SimpleButton
    Friend WithEvents BtnClear As SimpleButton
    Friend WithEvents BtnBranchBooks As SimpleButton

    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As New ComponentResourceManager(GetType(FrmPermissionBooks))
        HeaderLabel = New LabelControl()
        StatusLabel = New LabelControl()
        BooksGrid = New GridControl()
        BooksView = New DevExpress.XtraGrid.Views.Grid.GridView()
        BtnApply = New SimpleButton()
        BtnSelect = New SimpleButton()
        BtnClear = New SimpleButton()
        BtnBranchBooks = New SimpleButton()
        Dim commands As New FlowLayoutPanel()
        Dim assignedEdit As New RepositoryItemCheckEdit()
        CType(BooksGrid, ISupportInitialize).BeginInit()
        CType(BooksView, ISupportInitialize).BeginInit()
        CType(assignedEdit, ISupportInitialize).BeginInit()
        SuspendLayout()
        '
        'HeaderLabel
        '
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Dock = DockStyle.Top
        HeaderLabel.Height = 38
        HeaderLabel.Padding = New Padding(10, 4, 10, 4)
        HeaderLabel.AutoSizeMode = LabelAutoSizeMode.None
        HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Text = "دفاتر الوظيفة"
        '
        'StatusLabel
        '
        StatusLabel.Name = "StatusLabel"
        StatusLabel.Dock = DockStyle.Bottom
        StatusLabel.Height = 44
        StatusLabel.Padding = New Padding(8)
        StatusLabel.AutoSizeMode = LabelAutoSizeMode.None
        StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        StatusLabel.Appearance.Options.UseTextOptions = True
        '
        'BooksGrid
        '
        BooksGrid.Name = "BooksGrid"
        BooksGrid.Dock = DockStyle.Fill
        BooksGrid.MainView = BooksView
        BooksGrid.ViewCollection.Add(BooksView)
        BooksGrid.RepositoryItems.Add(assignedEdit)
        '
        'BooksView
        '
        BooksView.Name = "BooksView"
        BooksView.GridControl = BooksGrid
        BooksView.OptionsView.ShowGroupPanel = False
        BooksView.OptionsView.ShowIndicator = False
        BooksView.OptionsView.ColumnAutoWidth = True
        BooksView.OptionsFind.AlwaysVisible = True
        BooksView.OptionsFind.FindNullPrompt = "ابحث باسم الدفتر أو نوعه أو الفرع"
        BooksView.OptionsBehavior.AutoPopulateColumns = False
        BooksView.OptionsSelection.EnableAppearanceFocusedCell = False
        BooksView.OptionsCustomization.AllowGroup = False
        BooksView.RowHeight = 30
        BooksView.Appearance.Row.TextOptions.HAlignment = HorzAlignment.Center
        BooksView.Appearance.Row.TextOptions.VAlignment = VertAlignment.Center
        BooksView.Appearance.Row.Options.UseTextOptions = True
        BooksView.Appearance.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center
        BooksView.Appearance.HeaderPanel.TextOptions.VAlignment = VertAlignment.Center
        BooksView.Appearance.HeaderPanel.Options.UseTextOptions = True
        ' 
        ' colAssigned
        '
        Dim assignedColumn As New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "colAssigned",
            .FieldName = "Assigned",
            .Caption = "اختيار",
            .Visible = True,
            .VisibleIndex = 0,
            .Width = 64,
            .ColumnEdit = assignedEdit
        }
        assignedColumn.OptionsColumn.FixedWidth = True
        BooksView.Columns.Add(assignedColumn)
        SilaGridAlignment.CenterColumn(assignedColumn)
        AddBookColumn("SheetName", "الدفتر", 1, width:=250)
        AddBookColumn("DocumentTypeName", "نوع المستند", 2, width:=140)
        AddBookColumn("BranchName", "الفرع", 3, width:=140)
        '
        'Commands
        '
        commands.Name = "Commands"
        commands.Dock = DockStyle.Bottom
        commands.Height = 49
        commands.Padding = New Padding(4)
        commands.FlowDirection = FlowDirection.RightToLeft
        commands.RightToLeft = RightToLeft.No
        commands.WrapContents = False
        ConfigureCommand(BtnApply, "BtnApply", "اختيار", "تطبيق الاختيار على مسودة الدور فقط", "ApplySvg", resources)
        ConfigureCommand(BtnSelect, "BtnSelect", "إضافة الظاهر", "اختيار الدفاتر الظاهرة بعد البحث فقط", "SelectSvg", resources)
        ConfigureCommand(BtnClear, "BtnClear", "إزالة الظاهر", "إلغاء اختيار الدفاتر الظاهرة بعد البحث فقط", "ClearSvg", resources)
        ConfigureCommand(BtnBranchBooks, "BtnBranchBooks", "دفاتر الفروع", "اختيار دفاتر الفروع لكل نوع مستند اخترت دفتره المشترك", "SelectSvg", resources)
        BtnBranchBooks.Visible = False
        commands.Controls.AddRange({BtnApply, BtnSelect, BtnClear, BtnBranchBooks})
        '
        'FrmPermissionBooks
        '
        Controls.Add(BooksGrid)
        Controls.Add(StatusLabel)
        Controls.Add(commands)
        Controls.Add(HeaderLabel)
        AcceptButton = BtnApply
        Font = New System.Drawing.Font("Segoe UI", 9.0!)
        AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        AutoScaleMode = AutoScaleMode.Font
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        IconOptions.Image = My.Resources.OS_png
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New System.Drawing.Size(740, 450)
        MinimumSize = New System.Drawing.Size(640, 380)
        Name = "FrmPermissionBooks"
        KeyPreview = True
        Text = "الصلاحيات | دفاتر الوظيفة"
        ShowInTaskbar = False
        MinimizeBox = False
        CType(assignedEdit, ISupportInitialize).EndInit()
        CType(BooksView, ISupportInitialize).EndInit()
        CType(BooksGrid, ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

End Class
