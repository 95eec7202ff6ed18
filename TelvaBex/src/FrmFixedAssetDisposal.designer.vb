Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmFixedAssetDisposal
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFixedAssetDisposal))
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LblTitel = New DevExpress.XtraEditors.LabelControl()
        Me.ClassificationEditor = New TelvaBex.VelratoDocumentClassificationEditor()
        Me.lblFixedAssetID = New DevExpress.XtraEditors.LabelControl()
        Me.FixedAssetID = New DevExpress.XtraEditors.TextEdit()
        Me.FixedAssetName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblSaleDate = New DevExpress.XtraEditors.LabelControl()
        Me.SaleDate = New DevExpress.XtraEditors.DateEdit()
        Me.lblProceedsAmount = New DevExpress.XtraEditors.LabelControl()
        Me.ProceedsAmount = New DevExpress.XtraEditors.SpinEdit()
        Me.lblProceedsTreeID = New DevExpress.XtraEditors.LabelControl()
        Me.ProceedsTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.ProceedsTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblSaleNote = New DevExpress.XtraEditors.LabelControl()
        Me.SaleNote = New DevExpress.XtraEditors.MemoEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPost = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.FixedAssetID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FixedAssetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaleDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaleDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProceedsAmount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProceedsTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProceedsTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaleNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 121)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(889, 473)
        Me.GridControl1.TabIndex = 1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedRow = True
        Me.GridView1.OptionsFind.AlwaysVisible = True
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(889, 121)
        Me.SidePanelTop.TabIndex = 0
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.lblFixedAssetID)
        Me.GroupControl1.Controls.Add(Me.FixedAssetID)
        Me.GroupControl1.Controls.Add(Me.FixedAssetName)
        Me.GroupControl1.Controls.Add(Me.lblSaleDate)
        Me.GroupControl1.Controls.Add(Me.SaleDate)
        Me.GroupControl1.Controls.Add(Me.lblProceedsAmount)
        Me.GroupControl1.Controls.Add(Me.ProceedsAmount)
        Me.GroupControl1.Controls.Add(Me.lblProceedsTreeID)
        Me.GroupControl1.Controls.Add(Me.ProceedsTreeID)
        Me.GroupControl1.Controls.Add(Me.ProceedsTreeName)
        Me.GroupControl1.Controls.Add(Me.lblSaleNote)
        Me.GroupControl1.Controls.Add(Me.SaleNote)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl1.Location = New System.Drawing.Point(1, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(888, 120)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات البيع أو الاستبعاد"
        '
        'lblFixedAssetID
        '
        Me.lblFixedAssetID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblFixedAssetID.Appearance.Options.UseFont = True
        Me.lblFixedAssetID.Appearance.Options.UseTextOptions = True
        Me.lblFixedAssetID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblFixedAssetID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblFixedAssetID.Location = New System.Drawing.Point(843, 35)
        Me.lblFixedAssetID.Name = "lblFixedAssetID"
        Me.lblFixedAssetID.Size = New System.Drawing.Size(34, 13)
        Me.lblFixedAssetID.TabIndex = 0
        Me.lblFixedAssetID.Text = "الأصل :"
        '
        'FixedAssetID
        '
        Me.FixedAssetID.Enabled = False
        Me.FixedAssetID.Location = New System.Drawing.Point(795, 31)
        Me.FixedAssetID.Name = "FixedAssetID"
        Me.FixedAssetID.Properties.Appearance.Options.UseTextOptions = True
        Me.FixedAssetID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetID.Size = New System.Drawing.Size(40, 22)
        Me.FixedAssetID.TabIndex = 0
        Me.FixedAssetID.TabStop = False
        Me.FixedAssetID.Visible = False
        '
        'FixedAssetName
        '
        Me.FixedAssetName.Location = New System.Drawing.Point(667, 31)
        Me.FixedAssetName.Name = "FixedAssetName"
        Me.FixedAssetName.Properties.Appearance.Options.UseTextOptions = True
        Me.FixedAssetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.FixedAssetName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.FixedAssetName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.FixedAssetName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.FixedAssetName.Size = New System.Drawing.Size(168, 22)
        Me.FixedAssetName.TabIndex = 0
        Me.FixedAssetName.TabStop = False
        Me.FixedAssetName.ToolTip = "اختيار الأصل المراد بيعه أو استبعاده"
        '
        'lblSaleDate
        '
        Me.lblSaleDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblSaleDate.Appearance.Options.UseFont = True
        Me.lblSaleDate.Appearance.Options.UseTextOptions = True
        Me.lblSaleDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblSaleDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblSaleDate.Location = New System.Drawing.Point(608, 35)
        Me.lblSaleDate.Name = "lblSaleDate"
        Me.lblSaleDate.Size = New System.Drawing.Size(53, 13)
        Me.lblSaleDate.TabIndex = 1
        Me.lblSaleDate.Text = "تاريخ البيع :"
        '
        'SaleDate
        '
        Me.SaleDate.EditValue = New Date(2026, 6, 21, 0, 0, 0, 0)
        Me.SaleDate.Location = New System.Drawing.Point(480, 31)
        Me.SaleDate.Name = "SaleDate"
        Me.SaleDate.Properties.Appearance.Options.UseTextOptions = True
        Me.SaleDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SaleDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SaleDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SaleDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SaleDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.SaleDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SaleDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.SaleDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SaleDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.SaleDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SaleDate.Size = New System.Drawing.Size(120, 22)
        Me.SaleDate.TabIndex = 0
        Me.SaleDate.ToolTip = "تاريخ البيع أو الاستبعاد"
        '
        'lblProceedsAmount
        '
        Me.lblProceedsAmount.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblProceedsAmount.Appearance.Options.UseFont = True
        Me.lblProceedsAmount.Appearance.Options.UseTextOptions = True
        Me.lblProceedsAmount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblProceedsAmount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblProceedsAmount.Location = New System.Drawing.Point(417, 35)
        Me.lblProceedsAmount.Name = "lblProceedsAmount"
        Me.lblProceedsAmount.Size = New System.Drawing.Size(57, 13)
        Me.lblProceedsAmount.TabIndex = 2
        Me.lblProceedsAmount.Text = "المتحصلات :"
        '
        'ProceedsAmount
        '
        Me.ProceedsAmount.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.ProceedsAmount.Location = New System.Drawing.Point(269, 31)
        Me.ProceedsAmount.Name = "ProceedsAmount"
        Me.ProceedsAmount.Properties.Appearance.Options.UseTextOptions = True
        Me.ProceedsAmount.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProceedsAmount.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProceedsAmount.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ProceedsAmount.Properties.Mask.EditMask = "n3"
        Me.ProceedsAmount.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ProceedsAmount.Size = New System.Drawing.Size(140, 22)
        Me.ProceedsAmount.TabIndex = 0
        Me.ProceedsAmount.ToolTip = "قيمة المتحصل من البيع أو الاستبعاد"
        '
        'lblProceedsTreeID
        '
        Me.lblProceedsTreeID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblProceedsTreeID.Appearance.Options.UseFont = True
        Me.lblProceedsTreeID.Appearance.Options.UseTextOptions = True
        Me.lblProceedsTreeID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblProceedsTreeID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblProceedsTreeID.Location = New System.Drawing.Point(168, 35)
        Me.lblProceedsTreeID.Name = "lblProceedsTreeID"
        Me.lblProceedsTreeID.Size = New System.Drawing.Size(95, 13)
        Me.lblProceedsTreeID.TabIndex = 3
        Me.lblProceedsTreeID.Text = "حساب النقد/العميل :"
        '
        'ProceedsTreeID
        '
        Me.ProceedsTreeID.Enabled = False
        Me.ProceedsTreeID.Location = New System.Drawing.Point(120, 31)
        Me.ProceedsTreeID.Name = "ProceedsTreeID"
        Me.ProceedsTreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.ProceedsTreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProceedsTreeID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProceedsTreeID.Size = New System.Drawing.Size(40, 22)
        Me.ProceedsTreeID.TabIndex = 0
        Me.ProceedsTreeID.TabStop = False
        Me.ProceedsTreeID.Visible = False
        '
        'ProceedsTreeName
        '
        Me.ProceedsTreeName.Location = New System.Drawing.Point(10, 31)
        Me.ProceedsTreeName.Name = "ProceedsTreeName"
        Me.ProceedsTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProceedsTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProceedsTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProceedsTreeName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.ProceedsTreeName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProceedsTreeName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProceedsTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ProceedsTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ProceedsTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProceedsTreeName.Size = New System.Drawing.Size(150, 22)
        Me.ProceedsTreeName.TabIndex = 0
        Me.ProceedsTreeName.ToolTip = "اختيار حساب المتحصل"
        '
        'lblSaleNote
        '
        Me.lblSaleNote.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblSaleNote.Appearance.Options.UseFont = True
        Me.lblSaleNote.Appearance.Options.UseTextOptions = True
        Me.lblSaleNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblSaleNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblSaleNote.Location = New System.Drawing.Point(843, 63)
        Me.lblSaleNote.Name = "lblSaleNote"
        Me.lblSaleNote.Size = New System.Drawing.Size(31, 13)
        Me.lblSaleNote.TabIndex = 4
        Me.lblSaleNote.Text = "البيان :"
        '
        'SaleNote
        '
        Me.SaleNote.Location = New System.Drawing.Point(10, 59)
        Me.SaleNote.Name = "SaleNote"
        Me.SaleNote.Properties.Appearance.Options.UseTextOptions = True
        Me.SaleNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SaleNote.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SaleNote.Size = New System.Drawing.Size(620, 54)
        Me.SaleNote.TabIndex = 0
        Me.SaleNote.ToolTip = "ملاحظات البيع أو الاستبعاد"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnRefresh)
        Me.PanelControl1.Controls.Add(Me.BtnPost)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 594)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(889, 45)
        Me.PanelControl1.TabIndex = 2
        '
        'BtnPrint
        '
        Me.BtnPrint.Appearance.Options.UseTextOptions = True
        Me.BtnPrint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnPrint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(734, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 0
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F9)"
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Appearance.Options.UseTextOptions = True
        Me.BtnRefresh.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnRefresh.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefresh.Location = New System.Drawing.Point(785, 2)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Size = New System.Drawing.Size(51, 41)
        Me.BtnRefresh.TabIndex = 1
        Me.BtnRefresh.TabStop = False
        Me.BtnRefresh.ToolTip = "تحديث"
        '
        'BtnPost
        '
        Me.BtnPost.Appearance.Options.UseTextOptions = True
        Me.BtnPost.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnPost.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnPost.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPost.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPost.ImageOptions.SvgImage = CType(resources.GetObject("BtnPost.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPost.Location = New System.Drawing.Point(836, 2)
        Me.BtnPost.Name = "BtnPost"
        Me.BtnPost.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPost.Size = New System.Drawing.Size(51, 41)
        Me.BtnPost.TabIndex = 2
        Me.BtnPost.TabStop = False
        Me.BtnPost.ToolTip = "ترحيل البيع/الاستبعاد"
        '
        'LblTitel
        '
        Me.LblTitel.Name = "LblTitel"
        Me.LblTitel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LblTitel.Height = 34
        Me.LblTitel.Padding = New System.Windows.Forms.Padding(10, 6, 44, 0)
        Me.LblTitel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitel.Appearance.Options.UseFont = True
        Me.LblTitel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTitel.Appearance.Options.UseTextOptions = True
        Me.LblTitel.Text = "بيع واستبعاد أصل ثابت"
        Me.LblTitel.TabIndex = 0
        '
        'ClassificationEditor
        '
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.ClassificationEditor.Size = New System.Drawing.Size(30, 28)
        Me.ClassificationEditor.TabIndex = 90
        Me.ClassificationEditor.Visible = False
        Me.LblTitel.Controls.Add(Me.ClassificationEditor)
        '
        'FrmFixedAssetDisposal
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(889, 673)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.LblTitel)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmFixedAssetDisposal"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الأصول الثابتة"
        Me.Text = "بيع واستبعاد أصل ثابت"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.FixedAssetID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FixedAssetName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaleDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaleDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProceedsAmount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProceedsTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProceedsTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaleNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents LblTitel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ClassificationEditor As TelvaBex.VelratoDocumentClassificationEditor
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblFixedAssetID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FixedAssetID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FixedAssetName As ComboBoxEdit
    Friend WithEvents lblSaleDate As LabelControl
    Friend WithEvents SaleDate As DateEdit
    Friend WithEvents lblProceedsAmount As LabelControl
    Friend WithEvents ProceedsAmount As SpinEdit
    Friend WithEvents lblProceedsTreeID As LabelControl
    Friend WithEvents ProceedsTreeID As TextEdit
    Friend WithEvents ProceedsTreeName As ComboBoxEdit
    Friend WithEvents lblSaleNote As LabelControl
    Friend WithEvents SaleNote As MemoEdit
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPost As DevExpress.XtraEditors.SimpleButton
End Class
