<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmOrderQueue
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
        components = New ComponentModel.Container()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmOrderQueue))
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Body = New Panel()
        ScopeGroup = New DevExpress.XtraEditors.GroupControl()
        ScopeTable = New TableLayoutPanel()
        SideCaption = New DevExpress.XtraEditors.LabelControl()
        SideEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        QueueGrid = New DevExpress.XtraGrid.GridControl()
        QueueView = New DevExpress.XtraGrid.Views.Grid.GridView()
        colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        colTypeCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        colSheetName = New DevExpress.XtraGrid.Columns.GridColumn()
        colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        colOrderNumbers = New DevExpress.XtraGrid.Columns.GridColumn()
        colPartyName = New DevExpress.XtraGrid.Columns.GridColumn()
        colStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        colLineCount = New DevExpress.XtraGrid.Columns.GridColumn()
        colTotalQty = New DevExpress.XtraGrid.Columns.GridColumn()
        colOrderedValue = New DevExpress.XtraGrid.Columns.GridColumn()
        colFulfilledValue = New DevExpress.XtraGrid.Columns.GridColumn()
        colBilledValue = New DevExpress.XtraGrid.Columns.GridColumn()
        colRemainingValue = New DevExpress.XtraGrid.Columns.GridColumn()
        colRemainingReceivedQty = New DevExpress.XtraGrid.Columns.GridColumn()
        colLastPermitDate = New DevExpress.XtraGrid.Columns.GridColumn()
        colWorkOrder = New DevExpress.XtraGrid.Columns.GridColumn()
        colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        colOrderedQty = New DevExpress.XtraGrid.Columns.GridColumn()
        colProducedQty = New DevExpress.XtraGrid.Columns.GridColumn()
        colRemainingQty = New DevExpress.XtraGrid.Columns.GridColumn()
        colExpectedDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Commands = New FlowLayoutPanel()
        BtnInvoice = New DevExpress.XtraEditors.SimpleButton()
        BtnProduce = New DevExpress.XtraEditors.SimpleButton()
        BtnOpen = New DevExpress.XtraEditors.SimpleButton()
        BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        BtnClose = New DevExpress.XtraEditors.SimpleButton()
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(ScopeGroup, ComponentModel.ISupportInitialize).BeginInit()
        ScopeGroup.SuspendLayout()
        ScopeTable.SuspendLayout()
        CType(SideEditor.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(QueueGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(QueueView, ComponentModel.ISupportInitialize).BeginInit()
        Body.SuspendLayout()
        Commands.SuspendLayout()
        SuspendLayout()
        ' 
        ' HeaderLabel
        ' 
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Dock = DockStyle.Top
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        HeaderLabel.Height = 34
        HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        HeaderLabel.Appearance.Font = New Font("Segoe UI", 11F, FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HeaderLabel.Appearance.Options.UseTextOptions = True
        HeaderLabel.Text = "بانتظار التسليم والاستلام"
        ' 
        ' DescriptionLabel
        ' 
        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.Dock = DockStyle.Top
        DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        DescriptionLabel.Height = 26
        DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DescriptionLabel.Appearance.Options.UseTextOptions = True
        DescriptionLabel.Text = "الأذونات المعلّقة التي أنشأتها الأوامر المؤكدة؛ افتح الإذن وراجع الكميات ثم اعتمده."
        ' 
        ' Body
        ' 
        Body.Name = "Body"
        Body.Dock = DockStyle.Fill
        Body.Padding = New Padding(6, 2, 6, 2)
        ' 
        ' ScopeGroup
        ' 
        ScopeGroup.Name = "ScopeGroup"
        ScopeGroup.Text = "التصفية"
        ScopeGroup.Padding = New Padding(2)
        ScopeGroup.AppearanceCaption.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        ScopeGroup.AppearanceCaption.Options.UseFont = True
        ScopeGroup.Dock = DockStyle.Top
        ScopeGroup.Height = 62
        ' 
        ' ScopeTable
        ' 
        ScopeTable.Name = "ScopeTable"
        ScopeTable.Dock = DockStyle.Fill
        ScopeTable.Padding = New Padding(4, 2, 4, 0)
        ScopeTable.ColumnCount = 3
        ScopeTable.RowCount = 1
        ScopeTable.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 70.0F))
        ScopeTable.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 220.0F))
        ScopeTable.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        ScopeTable.RowStyles.Add(New RowStyle(SizeType.Absolute, 32.0F))
        ConfigureCaption(SideCaption, "SideCaption", "النوع :")
        ' 
        ' SideEditor
        ' 
        SideEditor.Name = "SideEditor"
        SideEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        SideEditor.Properties.Buttons.Clear()
        SideEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        SideEditor.ToolTip = "كل الأذون المعلّقة أو التسليم فقط أو الاستلام فقط"
        ConfigureScopeEditor(SideEditor)
        ScopeTable.Controls.Add(SideCaption, 0, 0)
        ScopeTable.Controls.Add(SideEditor, 1, 0)
        ScopeGroup.Controls.Add(ScopeTable)
        ' 
        ' QueueGrid
        ' 
        QueueGrid.Name = "QueueGrid"
        QueueGrid.Dock = DockStyle.Fill
        QueueGrid.Margin = New Padding(0, 4, 0, 0)
        QueueGrid.MainView = QueueView
        QueueGrid.ViewCollection.Add(QueueView)
        ' 
        ' QueueView
        ' 
        QueueView.Name = "QueueView"
        QueueView.GridControl = QueueGrid
        QueueView.OptionsBehavior.Editable = False
        QueueView.OptionsView.ShowGroupPanel = False
        QueueView.OptionsView.ShowIndicator = False
        QueueView.OptionsView.ColumnAutoWidth = True
        QueueView.OptionsView.ShowFooter = True
        QueueView.OptionsSelection.EnableAppearanceFocusedCell = False
        QueueView.OptionsCustomization.AllowGroup = False
        QueueView.OptionsFind.AlwaysVisible = True
        QueueView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        QueueView.OptionsFind.FindNullPrompt = "ابحث بالرقم أو الحساب..."
        QueueView.OptionsFind.ShowFindButton = False
        QueueView.OptionsFind.FindFilterColumns = "DocumentNo;PartyName;SheetName;OrderNumbers"
        QueueView.RowHeight = 26
        ConfigureColumn(colDocumentNo, "colDocumentNo", "DocumentNo", "الرقم", 0, 100, 80)
        ConfigureColumn(colTypeCaption, "colTypeCaption", "TypeCaption", "النوع", 1, 100, 90)
        ConfigureColumn(colSheetName, "colSheetName", "SheetName", "الدفتر", 2, 120, 100)
        ConfigureColumn(colDocumentDate, "colDocumentDate", "DocumentDate", "التاريخ", 3, 95, 90)
        ConfigureColumn(colOrderNumbers, "colOrderNumbers", "OrderNumbers", "الأمر", 4, 120, 100)
        ConfigureColumn(colPartyName, "colPartyName", "PartyName", "العميل / المورد", 5, 170, 130)
        ConfigureColumn(colStoreName, "colStoreName", "StoreName", "المخزن", 6, 110, 95)
        ConfigureColumn(colLineCount, "colLineCount", "LineCount", "البنود", 7, 70, 60)
        ConfigureColumn(colTotalQty, "colTotalQty", "TotalQty", "إجمالي الكمية", 8, 105, 95)
        ConfigureColumn(colOrderedValue, "colOrderedValue", "OrderedValue", "قيمة المطلوب", 9, 105, 95)
        ConfigureColumn(colFulfilledValue, "colFulfilledValue", "FulfilledValue", "قيمة المستلَم", 10, 105, 95)
        ConfigureColumn(colBilledValue, "colBilledValue", "BilledValue", "قيمة المفوتر", 11, 105, 95)
        ConfigureColumn(colRemainingValue, "colRemainingValue", "RemainingValue", "قيمة المتبقي للفوترة", 12, 120, 105)
        ConfigureColumn(colLastPermitDate, "colLastPermitDate", "LastPermitDate", "آخر إذن", 13, 95, 90)
        ConfigureColumn(colRemainingReceivedQty, "colRemainingReceivedQty", "RemainingReceivedQty", "المسلَّمة غير المفوترة", 14, 130, 110)
        ' إنتاج: أعمدة أمر العمل بدلاً من المخزن/الدفتر/البنود
        ConfigureColumn(colWorkOrder, "colWorkOrder", "WorkOrderName", "أمر العمل", 3, 150, 110)
        ConfigureColumn(colItemName, "colItemName", "ItemName", "الصنف", 4, 190, 130)
        ConfigureColumn(colOrderedQty, "colOrderedQty", "OrderedQty", "المطلوبة", 5, 105, 90)
        ConfigureColumn(colProducedQty, "colProducedQty", "ProducedQty", "المنتجة", 6, 105, 90)
        ConfigureColumn(colRemainingQty, "colRemainingQty", "RemainingQty", "المتبقية", 7, 105, 90)
        ConfigureColumn(colExpectedDate, "colExpectedDate", "ExpectedDate", "الموعد المتوقع", 8, 110, 95)
        colDocumentDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        colDocumentDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        colLastPermitDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        colLastPermitDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        colExpectedDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        colExpectedDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        colLineCount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colLineCount.DisplayFormat.FormatString = "n0"
        colTotalQty.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        colTotalQty.DisplayFormat.FormatString = "n3"
        colTotalQty.Summary.Add(DevExpress.Data.SummaryItemType.Sum, "TotalQty", "{0:n3}")
        ConfigureAmount(colOrderedQty)
        ConfigureAmount(colProducedQty)
        ConfigureAmount(colRemainingQty)
        ConfigureAmount(colRemainingReceivedQty)
        ConfigureAmount(colOrderedValue)
        ConfigureAmount(colFulfilledValue)
        ConfigureAmount(colBilledValue)
        ConfigureAmount(colRemainingValue)
        colDocumentNo.Summary.Add(DevExpress.Data.SummaryItemType.Count, "DocumentNo", "العدد: {0:n0}")
        QueueView.Columns.AddRange(
        {
            colDocumentNo,
            colTypeCaption,
            colSheetName,
            colDocumentDate,
            colOrderNumbers,
            colPartyName,
            colStoreName,
            colLineCount,
            colTotalQty,
            colOrderedValue,
            colFulfilledValue,
            colBilledValue,
            colRemainingValue,
            colRemainingReceivedQty,
            colLastPermitDate,
            colWorkOrder,
            colItemName,
            colOrderedQty,
            colProducedQty,
            colRemainingQty,
            colExpectedDate
        })
        QueueView.Appearance.HeaderPanel.Options.UseTextOptions = True
        QueueView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        QueueView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        QueueView.Appearance.Row.Options.UseTextOptions = True
        QueueView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        QueueView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        QueueView.Appearance.FooterPanel.Options.UseTextOptions = True
        QueueView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        QueueView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Body.Controls.Add(QueueGrid)
        Body.Controls.Add(ScopeGroup)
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
        ConfigureCommand(BtnInvoice, "BtnInvoice", "إنشاء فاتورة", "إنشاء فاتورة من الأمر المحدد بما استُلم أو سُلّم ولم يُفوتر", "InvoiceSvg", resources, 120)
        ConfigureCommand(BtnProduce, "BtnProduce", "تسجيل إنتاج", "فتح نافذة تسجيل الإنتاج للأمر المحدد؛ يُنشأ إذن استلام إنتاج معلّقًا يعتمده أمين المخزن", "ProduceSvg", resources, 120)
        BtnProduce.Visible = False
        ConfigureCommand(BtnOpen, "BtnOpen", "فتح الإذن", "فتح المستند المحدد (أو النقر المزدوج)", "OpenSvg", resources, 110)
        ConfigureCommand(BtnRefresh, "BtnRefresh", "تحديث", "إعادة تحميل القائمة (F11)", "RefreshSvg", resources, 110)
        ConfigureCommand(BtnClose, "BtnClose", "إغلاق", "إغلاق النافذة", "CloseSvg", resources, 110)
        Commands.Controls.Add(BtnInvoice)
        Commands.Controls.Add(BtnProduce)
        Commands.Controls.Add(BtnOpen)
        Commands.Controls.Add(BtnRefresh)
        Commands.Controls.Add(BtnClose)
        ' 
        ' StatusLabel
        ' 
        StatusLabel.Name = "StatusLabel"
        StatusLabel.Dock = DockStyle.Bottom
        StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        StatusLabel.Height = 32
        StatusLabel.Padding = New Padding(10, 3, 10, 3)
        StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        StatusLabel.Appearance.Options.UseTextOptions = True
        StatusLabel.Text = "جاري التحميل..."
        ' 
        ' FrmOrderQueue
        ' 
        Font = New Font("Segoe UI", 9F)
        AutoScaleDimensions = New SizeF(7.0F, 15.0F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1150, 660)
        MinimumSize = New Size(960, 540)
        KeyPreview = True
        Controls.Add(Body)
        Controls.Add(StatusLabel)
        Controls.Add(Commands)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        IconOptions.Image = My.Resources.Resources.OS_png
        Name = "FrmOrderQueue"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent
        Tag = "الفواتير"
        Text = "دورة الأوامر | بانتظار التسليم والاستلام"
        CType(QueueView, ComponentModel.ISupportInitialize).EndInit()
        CType(QueueGrid, ComponentModel.ISupportInitialize).EndInit()
        CType(SideEditor.Properties, ComponentModel.ISupportInitialize).EndInit()
        ScopeTable.ResumeLayout(False)
        CType(ScopeGroup, ComponentModel.ISupportInitialize).EndInit()
        ScopeGroup.ResumeLayout(False)
        Body.ResumeLayout(False)
        Commands.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    '
    ' Designer helpers: a caption label, a styled scope editor, a grid column,
    ' and a toolbar command.
    '
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(
            New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureCaption(label As DevExpress.XtraEditors.LabelControl, name As String, caption As String)
        label.Name = name
        label.Text = caption
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(4, 0, 4, 0)
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureScopeEditor(editor As DevExpress.XtraEditors.BaseEdit)
        editor.Dock = DockStyle.None
        editor.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        editor.Margin = New Padding(4, 0, 4, 0)
        editor.Properties.AutoHeight = True
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureColumn(column As DevExpress.XtraGrid.Columns.GridColumn, name As String, field As String, caption As String, index As Integer, width As Integer, minWidth As Integer)
        column.Name = name
        column.FieldName = field
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        column.MinWidth = minWidth
        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

    Private Shared Sub ConfigureAmount(column As DevExpress.XtraGrid.Columns.GridColumn)
        column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        column.DisplayFormat.FormatString = "n3"
        column.Summary.Add(DevExpress.Data.SummaryItemType.Sum, column.FieldName, "{0:n3}")
    End Sub

    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5F)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.AfterText
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents ScopeGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ScopeTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SideCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SideEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents QueueGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents QueueView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colDocumentNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTypeCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSheetName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOrderNumbers As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPartyName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStoreName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTotalQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOrderedValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFulfilledValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBilledValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRemainingValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRemainingReceivedQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLastPermitDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWorkOrder As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOrderedQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colProducedQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRemainingQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colExpectedDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnInvoice As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnProduce As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
