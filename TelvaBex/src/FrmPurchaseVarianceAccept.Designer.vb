<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPurchaseVarianceAccept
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPurchaseVarianceAccept))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.LinesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.LinesGrid = New DevExpress.XtraGrid.GridControl()
        Me.LinesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colOrderPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvoicePrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPricePercent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colOrderedQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colReceivedQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvoicedQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colQtyPercent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ReasonGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ReasonEditor = New DevExpress.XtraEditors.MemoEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnAccept = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnHold = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.LinesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LinesGroup.SuspendLayout()
        CType(Me.LinesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LinesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReasonGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReasonGroup.SuspendLayout()
        CType(Me.ReasonEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "فروق الشراء عن الأمر والاستلام"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "سطور الفاتورة التي يخالف سعرها أو كميتها الأمر أو المستلَم. الخلايا الملونة فوق ن" &
    "سبة السماح، وقبولها يحتاج سببًا."
        '
        'Body
        '
        Me.Body.Controls.Add(Me.LinesGroup)
        Me.Body.Controls.Add(Me.ReasonGroup)
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Name = "Body"
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'LinesGroup
        '
        Me.LinesGroup.Controls.Add(Me.LinesGrid)
        Me.LinesGroup.Name = "LinesGroup"
        Me.LinesGroup.Text = "الفروق لكل سطر"
        Me.LinesGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.LinesGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.LinesGroup.AppearanceCaption.Options.UseFont = True
        Me.LinesGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'LinesGrid
        '
        Me.LinesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinesGrid.MainView = Me.LinesView
        Me.LinesGrid.Name = "LinesGrid"
        Me.LinesGrid.ViewCollection.Add(Me.LinesView)
        '
        'LinesView
        '
        Me.LinesView.GridControl = Me.LinesGrid
        Me.LinesView.Name = "LinesView"
        Me.LinesView.OptionsView.ShowGroupPanel = False
        Me.LinesView.OptionsView.ShowIndicator = False
        Me.LinesView.OptionsView.ColumnAutoWidth = True
        Me.LinesView.OptionsBehavior.Editable = False
        Me.LinesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.LinesView.OptionsCustomization.AllowGroup = False
        Me.LinesView.RowHeight = 26
        Me.LinesView.ColumnPanelRowHeight = 40
        Call ConfigureColumn(Me.colItemName, "colItemName", "ItemName", "الصنف", 0, 200, "")
        Call ConfigureColumn(Me.colOrderPrice, "colOrderPrice", "OrderPrice", "سعر الأمر", 1, 90, "n3")
        Call ConfigureColumn(Me.colInvoicePrice, "colInvoicePrice", "InvoicePrice", "سعر الفاتورة", 2, 90, "n3")
        Call ConfigureColumn(Me.colPricePercent, "colPricePercent", "PricePercent", "فرق السعر %", 3, 80, "0.##")
        Call ConfigureColumn(Me.colOrderedQty, "colOrderedQty", "OrderedQty", "الكمية المطلوبة", 4, 90, "#,##0.###")
        Call ConfigureColumn(Me.colReceivedQty, "colReceivedQty", "ReceivedQty", "الكمية المستلَمة", 5, 90, "#,##0.###")
        Call ConfigureColumn(Me.colInvoicedQty, "colInvoicedQty", "InvoicedQty", "الكمية المفوترة", 6, 90, "#,##0.###")
        Call ConfigureColumn(Me.colQtyPercent, "colQtyPercent", "QtyPercent", "فرق الكمية %", 7, 80, "0.##")
        Me.colOrderPrice.ToolTip = "سعر الوحدة الأساسية في الأمر بعملة الأساس"
        Me.colInvoicePrice.ToolTip = "سعر الوحدة الأساسية في هذه الفاتورة بعملة الأساس"
        Me.colInvoicedQty.ToolTip = "المفوتر من سطر الأمر بما فيه هذه الفاتورة، بالوحدة الأساسية"
        Me.LinesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemName, Me.colOrderPrice, Me.colInvoicePrice, Me.colPricePercent, Me.colOrderedQty, Me.colReceivedQty, Me.colInvoicedQty, Me.colQtyPercent})
        '
        'ReasonGroup
        '
        Me.ReasonGroup.Controls.Add(Me.ReasonEditor)
        Me.ReasonGroup.Name = "ReasonGroup"
        Me.ReasonGroup.Text = "سبب قبول الفرق (إلزامي)"
        Me.ReasonGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.ReasonGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ReasonGroup.AppearanceCaption.Options.UseFont = True
        Me.ReasonGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ReasonGroup.Height = 96
        '
        'ReasonEditor
        '
        Me.ReasonEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReasonEditor.Name = "ReasonEditor"
        Me.ReasonEditor.Properties.MaxLength = 300
        Me.ReasonEditor.Properties.NullValuePrompt = "مثال: ارتفاع سعر المورد بعد الأمر بموافقة المدير، أو زيادة الكمية المستلمة لعرض ا" &
    "لمورد"
        Me.ReasonEditor.Properties.NullValuePromptShowForEmptyValue = True
        Me.ReasonEditor.ToolTip = "يُحفظ السبب مع كل سطر فرق واسم المستخدم (حتى 300 حرف)."
        '
        'Commands
        '
        Me.Commands.Controls.Add(Me.BtnAccept)
        Me.Commands.Controls.Add(Me.BtnHold)
        Me.Commands.Controls.Add(Me.BtnCancel)
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Name = "Commands"
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnAccept
        '
        Call ConfigureCommand(Me.BtnAccept, "BtnAccept", "قبول الفرق واعتماد الفاتورة", "يعتمد الفاتورة ويسجل كل سطر فرق بالسبب واسمك (F10)", "AcceptSvg", resources, 230)
        '
        'BtnHold
        '
        Call ConfigureCommand(Me.BtnHold, "BtnHold", "حفظ بانتظار اعتماد الفرق", "تُحفظ الفاتورة معلّقة بلا قيد ولا مخزون حتى يقبل الفرق من يملك «قبول فر" &
                "وق الشراء» (F10)", "HoldSvg", resources, 230)
        '
        'BtnCancel
        '
        Call ConfigureCommand(Me.BtnCancel, "BtnCancel", "إلغاء", "رجوع إلى الفاتورة دون اعتماد (Esc)", "CloseSvg", resources, 230)
        '
        'StatusLabel
        '
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اكتب سبب قبول الفرق ثم اختر الأمر."
        '
        'FrmPurchaseVarianceAccept
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 540)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(900, 480)
        Me.Name = "FrmPurchaseVarianceAccept"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "المشتريات | فروق الشراء"
        CType(Me.ReasonEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReasonGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReasonGroup.ResumeLayout(False)
        CType(Me.LinesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LinesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LinesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LinesGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureColumn(ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByVal name As String, ByVal field As String, ByVal caption As String, ByVal index As Integer, ByVal width As Integer, ByVal format As String)
        column.Name = name
        column.FieldName = field
        column.Caption = caption
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        column.OptionsColumn.AllowEdit = False
        If format <> "" Then
            column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            column.DisplayFormat.FormatString = format
        End If
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        column.MinWidth = Math.Min(width, 70)
    End Sub

    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents LinesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LinesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents LinesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOrderPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvoicePrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPricePercent As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOrderedQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colReceivedQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvoicedQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colQtyPercent As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ReasonGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ReasonEditor As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnAccept As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnHold As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
