<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCrmCases
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FilterTable As TableLayoutPanel
    Friend WithEvents LblStatusFilter As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusFilter As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents CasesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents CasesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColParty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCategory As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColPriority As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDueDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColOwner As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColRowVersion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnNewCase As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWorking As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWaiting As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSolved As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnFile As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExport As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl

    <Global.System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCrmCases))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FilterTable = New System.Windows.Forms.TableLayoutPanel()
        Me.LblStatusFilter = New DevExpress.XtraEditors.LabelControl()
        Me.StatusFilter = New DevExpress.XtraEditors.RadioGroup()
        Me.CasesGrid = New DevExpress.XtraGrid.GridControl()
        Me.CasesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColParty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCategory = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColPriority = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDueDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColOwner = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColRowVersion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNewCase = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpen = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnWorking = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnWaiting = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSolved = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnFile = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExport = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FilterTable.SuspendLayout()
        CType(Me.CasesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CasesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New Font("Segoe UI", 11.0!, FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "خدمة العملاء"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "طلبات خدمة العملاء: تابع كل طلب حتى حله، ووثّق الحل وتأكيد العميل قبل الإغلاق."
        '
        'FilterTable
        '
        Me.FilterTable.Name = "FilterTable"
        Me.FilterTable.Dock = DockStyle.Top
        Me.FilterTable.Height = 54
        Me.FilterTable.Padding = New Padding(10, 4, 10, 2)
        Me.FilterTable.ColumnCount = 2
        Me.FilterTable.RowCount = 1
        Me.FilterTable.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 70.0!))
        Me.FilterTable.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.FilterTable.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        '
        'LblStatusFilter
        '
        Me.LblStatusFilter.Name = "LblStatusFilter"
        Me.LblStatusFilter.Text = "الحالة :"
        Me.LblStatusFilter.Dock = DockStyle.Fill
        Me.LblStatusFilter.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblStatusFilter.Appearance.Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
        Me.LblStatusFilter.Appearance.Options.UseFont = True
        Me.LblStatusFilter.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblStatusFilter.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblStatusFilter.Appearance.Options.UseTextOptions = True
        '
        'StatusFilter
        '
        Me.StatusFilter.Name = "StatusFilter"
        Me.StatusFilter.Dock = DockStyle.Fill
        Me.StatusFilter.Properties.Columns = 7
        Me.StatusFilter.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(0, "المفتوحة"), New DevExpress.XtraEditors.Controls.RadioGroupItem(1, "جديد"), New DevExpress.XtraEditors.Controls.RadioGroupItem(2, "جارٍ"), New DevExpress.XtraEditors.Controls.RadioGroupItem(3, "بانتظار العميل"), New DevExpress.XtraEditors.Controls.RadioGroupItem(4, "محلول"), New DevExpress.XtraEditors.Controls.RadioGroupItem(5, "مغلق"), New DevExpress.XtraEditors.Controls.RadioGroupItem(6, "الكل")})
        Me.StatusFilter.SelectedIndex = 0
        Me.FilterTable.Controls.Add(Me.LblStatusFilter, 0, 0)
        Me.FilterTable.Controls.Add(Me.StatusFilter, 1, 0)
        '
        'CasesGrid
        '
        Me.CasesGrid.Name = "CasesGrid"
        Me.CasesGrid.Dock = DockStyle.Fill
        Me.CasesGrid.MainView = Me.CasesView
        Me.CasesGrid.ViewCollection.Add(Me.CasesView)
        '
        'CasesView
        '
        Me.CasesView.Name = "CasesView"
        Me.CasesView.GridControl = Me.CasesGrid
        Me.CasesView.OptionsBehavior.AutoPopulateColumns = False
        Me.CasesView.OptionsBehavior.Editable = False
        Me.CasesView.OptionsView.ShowGroupPanel = False
        Me.CasesView.OptionsView.ShowIndicator = False
        Me.CasesView.OptionsView.ColumnAutoWidth = True
        Me.CasesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.CasesView.OptionsCustomization.AllowGroup = False
        '
        'ColId
        '
        Me.ColId.Name = "ColId"
        Me.ColId.FieldName = "ID"
        Me.ColId.Visible = False
        '
        'ColParty
        '
        Me.ColParty.Name = "ColParty"
        Me.ColParty.FieldName = "PartyId"
        Me.ColParty.Caption = "العميل"
        Me.ColParty.AppearanceCell.Options.UseTextOptions = True
        Me.ColParty.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColParty.AppearanceHeader.Options.UseTextOptions = True
        Me.ColParty.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColParty.Visible = True
        Me.ColParty.VisibleIndex = 0
        Me.ColParty.Width = 200
        Me.ColParty.MinWidth = 120
        '
        'ColName
        '
        Me.ColName.Name = "ColName"
        Me.ColName.FieldName = "Name"
        Me.ColName.Caption = "الموضوع"
        Me.ColName.AppearanceCell.Options.UseTextOptions = True
        Me.ColName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColName.Visible = True
        Me.ColName.VisibleIndex = 1
        Me.ColName.Width = 240
        Me.ColName.MinWidth = 140
        '
        'ColCategory
        '
        Me.ColCategory.Name = "ColCategory"
        Me.ColCategory.FieldName = "CategoryId"
        Me.ColCategory.Caption = "التصنيف"
        Me.ColCategory.AppearanceCell.Options.UseTextOptions = True
        Me.ColCategory.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCategory.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCategory.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCategory.Visible = True
        Me.ColCategory.VisibleIndex = 2
        Me.ColCategory.Width = 120
        Me.ColCategory.MinWidth = 90
        '
        'ColPriority
        '
        Me.ColPriority.Name = "ColPriority"
        Me.ColPriority.FieldName = "Priority"
        Me.ColPriority.Caption = "الأولوية"
        Me.ColPriority.AppearanceCell.Options.UseTextOptions = True
        Me.ColPriority.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColPriority.AppearanceHeader.Options.UseTextOptions = True
        Me.ColPriority.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColPriority.Visible = True
        Me.ColPriority.VisibleIndex = 3
        Me.ColPriority.Width = 90
        Me.ColPriority.MinWidth = 80
        '
        'ColStatus
        '
        Me.ColStatus.Name = "ColStatus"
        Me.ColStatus.FieldName = "Status"
        Me.ColStatus.Caption = "الحالة"
        Me.ColStatus.AppearanceCell.Options.UseTextOptions = True
        Me.ColStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.ColStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStatus.Visible = True
        Me.ColStatus.VisibleIndex = 4
        Me.ColStatus.Width = 110
        Me.ColStatus.MinWidth = 80
        '
        'ColDueDate
        '
        Me.ColDueDate.Name = "ColDueDate"
        Me.ColDueDate.FieldName = "DueDate"
        Me.ColDueDate.Caption = "موعد الاستحقاق"
        Me.ColDueDate.AppearanceCell.Options.UseTextOptions = True
        Me.ColDueDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDueDate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDueDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDueDate.Visible = True
        Me.ColDueDate.VisibleIndex = 5
        Me.ColDueDate.Width = 130
        Me.ColDueDate.MinWidth = 110
        Me.ColDueDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColDueDate.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        '
        'ColOwner
        '
        Me.ColOwner.Name = "ColOwner"
        Me.ColOwner.FieldName = "OwnerUser"
        Me.ColOwner.Caption = "المسؤول"
        Me.ColOwner.AppearanceCell.Options.UseTextOptions = True
        Me.ColOwner.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColOwner.AppearanceHeader.Options.UseTextOptions = True
        Me.ColOwner.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColOwner.Visible = True
        Me.ColOwner.VisibleIndex = 6
        Me.ColOwner.Width = 120
        Me.ColOwner.MinWidth = 90
        '
        'ColRowVersion
        '
        Me.ColRowVersion.Name = "ColRowVersion"
        Me.ColRowVersion.FieldName = "RowVersion"
        Me.ColRowVersion.Visible = False
        Me.CasesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColId, Me.ColParty, Me.ColName, Me.ColCategory, Me.ColPriority, Me.ColStatus, Me.ColDueDate, Me.ColOwner, Me.ColRowVersion})
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New Padding(4)
        Me.Commands.FlowDirection = Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnNewCase
        '
        Me.BtnNewCase.Name = "BtnNewCase"
        Me.BtnNewCase.AccessibleName = "طلب جديد"
        Me.BtnNewCase.Text = "طلب جديد"
        Me.BtnNewCase.ToolTip = "فتح طلب خدمة جديد"
        Me.BtnNewCase.Size = New Size(130, 41)
        Me.BtnNewCase.Margin = New Padding(2, 0, 2, 0)
        Me.BtnNewCase.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNewCase.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnNewCase.Appearance.Options.UseFont = True
        Me.BtnNewCase.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnNewCaseSvg"))))
        Me.BtnNewCase.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnNewCase.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnOpen
        '
        Me.BtnOpen.Name = "BtnOpen"
        Me.BtnOpen.AccessibleName = "فتح"
        Me.BtnOpen.Text = "فتح"
        Me.BtnOpen.ToolTip = "فتح بطاقة الطلب المحدد"
        Me.BtnOpen.Size = New Size(130, 41)
        Me.BtnOpen.Margin = New Padding(2, 0, 2, 0)
        Me.BtnOpen.Enabled = False
        Me.BtnOpen.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpen.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnOpen.Appearance.Options.UseFont = True
        Me.BtnOpen.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnOpenSvg"))))
        Me.BtnOpen.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnOpen.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnWorking
        '
        Me.BtnWorking.Name = "BtnWorking"
        Me.BtnWorking.AccessibleName = "جارٍ"
        Me.BtnWorking.Text = "جارٍ"
        Me.BtnWorking.ToolTip = "تحويل الطلب المحدد إلى قيد المعالجة"
        Me.BtnWorking.Size = New Size(130, 41)
        Me.BtnWorking.Margin = New Padding(2, 0, 2, 0)
        Me.BtnWorking.Enabled = False
        Me.BtnWorking.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnWorking.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnWorking.Appearance.Options.UseFont = True
        Me.BtnWorking.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnWorkingSvg"))))
        Me.BtnWorking.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnWorking.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnWaiting
        '
        Me.BtnWaiting.Name = "BtnWaiting"
        Me.BtnWaiting.AccessibleName = "بانتظار العميل"
        Me.BtnWaiting.Text = "بانتظار العميل"
        Me.BtnWaiting.ToolTip = "تعليق الطلب المحدد بانتظار رد العميل"
        Me.BtnWaiting.Size = New Size(130, 41)
        Me.BtnWaiting.Margin = New Padding(2, 0, 2, 0)
        Me.BtnWaiting.Enabled = False
        Me.BtnWaiting.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnWaiting.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnWaiting.Appearance.Options.UseFont = True
        Me.BtnWaiting.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnWaitingSvg"))))
        Me.BtnWaiting.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnWaiting.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnSolved
        '
        Me.BtnSolved.Name = "BtnSolved"
        Me.BtnSolved.AccessibleName = "محلول"
        Me.BtnSolved.Text = "محلول"
        Me.BtnSolved.ToolTip = "حل الطلب المحدد مع توثيق الحل المنفذ"
        Me.BtnSolved.Size = New Size(130, 41)
        Me.BtnSolved.Margin = New Padding(2, 0, 2, 0)
        Me.BtnSolved.Enabled = False
        Me.BtnSolved.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSolved.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnSolved.Appearance.Options.UseFont = True
        Me.BtnSolved.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnSolvedSvg"))))
        Me.BtnSolved.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnSolved.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnFile
        '
        Me.BtnFile.Name = "BtnFile"
        Me.BtnFile.AccessibleName = "ملف العميل"
        Me.BtnFile.Text = "ملف العميل"
        Me.BtnFile.ToolTip = "فتح ملف العميل الكامل لعميل الطلب المحدد"
        Me.BtnFile.Size = New Size(130, 41)
        Me.BtnFile.Margin = New Padding(2, 0, 2, 0)
        Me.BtnFile.Enabled = False
        Me.BtnFile.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnFile.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnFile.Appearance.Options.UseFont = True
        Me.BtnFile.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnFileSvg"))))
        Me.BtnFile.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnFile.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnExport
        '
        Me.BtnExport.Name = "BtnExport"
        Me.BtnExport.AccessibleName = "تصدير"
        Me.BtnExport.Text = "تصدير"
        Me.BtnExport.ToolTip = "تصدير القائمة المعروضة إلى Excel — يتطلب صلاحية التصدير"
        Me.BtnExport.Size = New Size(130, 41)
        Me.BtnExport.Margin = New Padding(2, 0, 2, 0)
        Me.BtnExport.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnExport.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnExport.Appearance.Options.UseFont = True
        Me.BtnExport.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnExportSvg"))))
        Me.BtnExport.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnExport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.AccessibleName = "تحديث"
        Me.BtnRefresh.Text = "تحديث"
        Me.BtnRefresh.ToolTip = "إعادة تحميل الطلبات (F5)"
        Me.BtnRefresh.Size = New Size(130, 41)
        Me.BtnRefresh.Margin = New Padding(2, 0, 2, 0)
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnRefresh.Appearance.Options.UseFont = True
        Me.BtnRefresh.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnRefreshSvg"))))
        Me.BtnRefresh.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnClose
        '
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.AccessibleName = "إغلاق"
        Me.BtnClose.Text = "إغلاق"
        Me.BtnClose.ToolTip = "إغلاق الشاشة (Esc)"
        Me.BtnClose.Size = New Size(130, 41)
        Me.BtnClose.Margin = New Padding(2, 0, 2, 0)
        Me.BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClose.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnClose.Appearance.Options.UseFont = True
        Me.BtnClose.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnCloseSvg"))))
        Me.BtnClose.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'Commands buttons
        '
        Me.Commands.Controls.AddRange(New Control() {Me.BtnNewCase, Me.BtnOpen, Me.BtnWorking, Me.BtnWaiting, Me.BtnSolved, Me.BtnFile, Me.BtnExport, Me.BtnRefresh, Me.BtnClose})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "تُجهّز طلبات الخدمة..."
        '
        'FrmCrmCases
        '
        Me.Font = New Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ClientSize = New Size(1230, 700)
        Me.MinimumSize = New Size(1240, 600)
        Me.Controls.Add(Me.CasesGrid)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.FilterTable)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmCrmCases"
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "علاقات العملاء | خدمة العملاء"
        Me.Commands.ResumeLayout(False)
        CType(Me.CasesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CasesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilterTable.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
