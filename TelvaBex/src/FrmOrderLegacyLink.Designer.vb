<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmOrderLegacyLink
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOrderLegacyLink))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.PreviewGrid = New DevExpress.XtraGrid.GridControl()
        Me.PreviewView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colOrderNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colOrderSheetName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTargetSheetName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTargetDocNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTypeCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLinkCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnApply = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.PreviewGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PreviewView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "ربط مستندات الأوامر القديمة"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "استلامات الإنتاج والتسليمات والفواتير القديمة المرتبطة برقم أمر البيع تُربط بسطور" &
    " الأمر للمتابعة؛ القيود والمخزون لا تتغير."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'PreviewGrid
        '
        Me.PreviewGrid.Name = "PreviewGrid"
        Me.PreviewGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreviewGrid.MainView = Me.PreviewView
        Me.PreviewGrid.ViewCollection.Add(Me.PreviewView)
        '
        'PreviewView
        '
        Me.PreviewView.Name = "PreviewView"
        Me.PreviewView.GridControl = Me.PreviewGrid
        Me.PreviewView.OptionsBehavior.Editable = False
        Me.PreviewView.OptionsView.ShowGroupPanel = False
        Me.PreviewView.OptionsView.ShowIndicator = False
        Me.PreviewView.OptionsView.ColumnAutoWidth = True
        Me.PreviewView.OptionsView.ShowFooter = True
        Me.PreviewView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.PreviewView.OptionsCustomization.AllowGroup = False
        Me.PreviewView.OptionsFind.AlwaysVisible = True
        Me.PreviewView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.PreviewView.OptionsFind.FindNullPrompt = "ابحث برقم الأمر أو المستند أو الصنف..."
        Me.PreviewView.OptionsFind.ShowFindButton = False
        Me.PreviewView.OptionsFind.FindFilterColumns = "OrderNo;TargetDocNo;ItemName;TypeCaption"
        Me.PreviewView.RowHeight = 26
        '
        'colOrderNo
        '
        Me.colOrderNo.Name = "colOrderNo"
        Me.colOrderNo.FieldName = "OrderNo"
        Me.colOrderNo.Caption = "رقم الأمر"
        Me.colOrderNo.Visible = True
        Me.colOrderNo.VisibleIndex = 0
        Me.colOrderNo.Width = 80
        Me.colOrderNo.MinWidth = 65
        Me.colOrderNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colOrderNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colOrderNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colOrderNo.AppearanceCell.Options.UseTextOptions = True
        Me.colOrderNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colOrderNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colOrderSheetName
        '
        Me.colOrderSheetName.Name = "colOrderSheetName"
        Me.colOrderSheetName.FieldName = "OrderSheetName"
        Me.colOrderSheetName.Caption = "دفتر الأمر"
        Me.colOrderSheetName.Visible = True
        Me.colOrderSheetName.VisibleIndex = 1
        Me.colOrderSheetName.Width = 120
        Me.colOrderSheetName.MinWidth = 90
        Me.colOrderSheetName.AppearanceHeader.Options.UseTextOptions = True
        Me.colOrderSheetName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colOrderSheetName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colOrderSheetName.AppearanceCell.Options.UseTextOptions = True
        Me.colOrderSheetName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colOrderSheetName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colTargetSheetName
        '
        Me.colTargetSheetName.Name = "colTargetSheetName"
        Me.colTargetSheetName.FieldName = "TargetSheetName"
        Me.colTargetSheetName.Caption = "المستند"
        Me.colTargetSheetName.Visible = True
        Me.colTargetSheetName.VisibleIndex = 2
        Me.colTargetSheetName.Width = 130
        Me.colTargetSheetName.MinWidth = 90
        Me.colTargetSheetName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTargetSheetName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTargetSheetName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTargetSheetName.AppearanceCell.Options.UseTextOptions = True
        Me.colTargetSheetName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTargetSheetName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colTargetDocNo
        '
        Me.colTargetDocNo.Name = "colTargetDocNo"
        Me.colTargetDocNo.FieldName = "TargetDocNo"
        Me.colTargetDocNo.Caption = "رقم المستند"
        Me.colTargetDocNo.Visible = True
        Me.colTargetDocNo.VisibleIndex = 3
        Me.colTargetDocNo.Width = 85
        Me.colTargetDocNo.MinWidth = 70
        Me.colTargetDocNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colTargetDocNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTargetDocNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTargetDocNo.AppearanceCell.Options.UseTextOptions = True
        Me.colTargetDocNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTargetDocNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colTypeCaption
        '
        Me.colTypeCaption.Name = "colTypeCaption"
        Me.colTypeCaption.FieldName = "TypeCaption"
        Me.colTypeCaption.Caption = "النوع"
        Me.colTypeCaption.Visible = True
        Me.colTypeCaption.VisibleIndex = 4
        Me.colTypeCaption.Width = 115
        Me.colTypeCaption.MinWidth = 90
        Me.colTypeCaption.AppearanceHeader.Options.UseTextOptions = True
        Me.colTypeCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTypeCaption.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTypeCaption.AppearanceCell.Options.UseTextOptions = True
        Me.colTypeCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTypeCaption.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colItemName
        '
        Me.colItemName.Name = "colItemName"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.Caption = "الصنف"
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 5
        Me.colItemName.Width = 170
        Me.colItemName.MinWidth = 110
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colQty
        '
        Me.colQty.Name = "colQty"
        Me.colQty.FieldName = "Qty"
        Me.colQty.Caption = "الكمية"
        Me.colQty.Visible = True
        Me.colQty.VisibleIndex = 6
        Me.colQty.Width = 80
        Me.colQty.MinWidth = 65
        Me.colQty.AppearanceHeader.Options.UseTextOptions = True
        Me.colQty.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQty.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQty.AppearanceCell.Options.UseTextOptions = True
        Me.colQty.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQty.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colLinkCaption
        '
        Me.colLinkCaption.Name = "colLinkCaption"
        Me.colLinkCaption.FieldName = "LinkCaption"
        Me.colLinkCaption.Caption = "الربط الذي سيُكتب"
        Me.colLinkCaption.Visible = True
        Me.colLinkCaption.VisibleIndex = 7
        Me.colLinkCaption.Width = 230
        Me.colLinkCaption.MinWidth = 150
        Me.colLinkCaption.AppearanceHeader.Options.UseTextOptions = True
        Me.colLinkCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLinkCaption.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLinkCaption.AppearanceCell.Options.UseTextOptions = True
        Me.colLinkCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLinkCaption.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'DisplayFormat and summary
        '
        Me.colQty.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colQty.DisplayFormat.FormatString = "n3"
        Me.colOrderNo.Summary.Add(DevExpress.Data.SummaryItemType.Count, "OrderNo", "العدد: {0:n0}")
        '
        'Columns and grid-level centering for headers, rows and footer
        '
        Me.PreviewView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colOrderNo, Me.colOrderSheetName, Me.colTargetSheetName, Me.colTargetDocNo, Me.colTypeCaption, Me.colItemName, Me.colQty, Me.colLinkCaption})
        Me.PreviewView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.PreviewView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PreviewView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PreviewView.Appearance.Row.Options.UseTextOptions = True
        Me.PreviewView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PreviewView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PreviewView.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.PreviewView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PreviewView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'Body ← grid
        '
        Me.Body.Controls.Add(Me.PreviewGrid)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnApply
        '
        Me.BtnApply.Name = "BtnApply"
        Me.BtnApply.AccessibleName = "تنفيذ الربط"
        Me.BtnApply.Text = "تنفيذ الربط"
        Me.BtnApply.ToolTip = "ربط كل الصفوف المعروضة بسطور أوامرها في خطوة واحدة؛ إن تعذر شيء لا يُكتب شيء"
        Me.BtnApply.Size = New System.Drawing.Size(110, 41)
        Me.BtnApply.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnApply.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnApply.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnApply.Appearance.Options.UseFont = True
        Me.BtnApply.ImageOptions.SvgImage = CType(resources.GetObject("BtnApply.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnApply.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnApply.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnClose
        '
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.AccessibleName = "إغلاق"
        Me.BtnClose.Text = "إغلاق"
        Me.BtnClose.ToolTip = "إغلاق النافذة دون ربط (Esc)"
        Me.BtnClose.Size = New System.Drawing.Size(110, 41)
        Me.BtnClose.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClose.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnClose.Appearance.Options.UseFont = True
        Me.BtnClose.ImageOptions.SvgImage = CType(resources.GetObject("BtnClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClose.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight

        Me.BtnApply.Enabled = False

        Me.Commands.Controls.Add(Me.BtnApply)
        Me.Commands.Controls.Add(Me.BtnClose)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "جاري قراءة المستندات القديمة..."
        '
        'Form
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1040, 600)
        Me.MinimumSize = New System.Drawing.Size(860, 480)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmOrderLegacyLink"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "إعدادات النظام | ربط مستندات الأوامر القديمة"
        CType(Me.PreviewView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviewGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents PreviewGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents PreviewView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colOrderNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOrderSheetName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTargetSheetName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTargetDocNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTypeCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLinkCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnApply As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
