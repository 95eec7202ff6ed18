<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFixedAssetMovement
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFixedAssetMovement))
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.LblTitel = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.FieldsTable = New System.Windows.Forms.TableLayoutPanel()
        Me.ClassificationEditor = New VelratoDocumentClassificationEditor()
        Me.ClassificationWatch = New DevExpress.XtraEditors.LabelControl()
        Me.lblFixedAssetID = New DevExpress.XtraEditors.LabelControl()
        Me.FixedAssetID = New DevExpress.XtraEditors.TextEdit()
        Me.FixedAssetName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblMovementType = New DevExpress.XtraEditors.LabelControl()
        Me.MovementType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblMovementDate = New DevExpress.XtraEditors.LabelControl()
        Me.MovementDate = New DevExpress.XtraEditors.DateEdit()
        Me.lblCostAmount = New DevExpress.XtraEditors.LabelControl()
        Me.CostAmount = New DevExpress.XtraEditors.SpinEdit()
        Me.lblAccumDepRelease = New DevExpress.XtraEditors.LabelControl()
        Me.AccumDepRelease = New DevExpress.XtraEditors.SpinEdit()
        Me.lblBookValueAmount = New DevExpress.XtraEditors.LabelControl()
        Me.BookValueAmount = New DevExpress.XtraEditors.SpinEdit()
        Me.lblProceedsAmount = New DevExpress.XtraEditors.LabelControl()
        Me.ProceedsAmount = New DevExpress.XtraEditors.SpinEdit()
        Me.lblQuantity = New DevExpress.XtraEditors.LabelControl()
        Me.Quantity = New DevExpress.XtraEditors.SpinEdit()
        Me.QaidID = New DevExpress.XtraEditors.TextEdit()
        Me.lblFatoraID = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraID = New DevExpress.XtraEditors.TextEdit()
        Me.lblDocumentType = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentType = New DevExpress.XtraEditors.TextEdit()
        Me.lblStoreID = New DevExpress.XtraEditors.LabelControl()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblItemID = New DevExpress.XtraEditors.LabelControl()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblUnitID = New DevExpress.XtraEditors.LabelControl()
        Me.UnitID = New DevExpress.XtraEditors.TextEdit()
        Me.UnitName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblTreeCostID = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.lblMovementNote = New DevExpress.XtraEditors.LabelControl()
        Me.MovementNote = New DevExpress.XtraEditors.MemoEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCalcBook = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        Me.FieldsTable.SuspendLayout()
        Me.LblTitel.SuspendLayout()
        CType(Me.FixedAssetID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FixedAssetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MovementType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MovementDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MovementDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CostAmount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccumDepRelease.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BookValueAmount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProceedsAmount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Quantity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FatoraID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MovementNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 270)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(1033, 377)
        Me.GridControl1.TabIndex = 1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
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
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 34)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
        Me.SidePanelTop.Size = New System.Drawing.Size(1033, 236)
        Me.SidePanelTop.TabIndex = 0
        '
        'LblTitel
        '
        Me.LblTitel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitel.Appearance.Options.UseFont = True
        Me.LblTitel.Appearance.Options.UseTextOptions = True
        Me.LblTitel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTitel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LblTitel.Controls.Add(Me.ClassificationEditor)
        Me.LblTitel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitel.Location = New System.Drawing.Point(0, 0)
        Me.LblTitel.Name = "LblTitel"
        Me.LblTitel.Padding = New System.Windows.Forms.Padding(10, 6, 44, 0)
        Me.LblTitel.Size = New System.Drawing.Size(1033, 34)
        Me.LblTitel.TabIndex = 3
        Me.LblTitel.Text = "حركة أصل ثابت"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.FixedAssetID)
        Me.GroupControl1.Controls.Add(Me.QaidID)
        Me.GroupControl1.Controls.Add(Me.lblFatoraID)
        Me.GroupControl1.Controls.Add(Me.FatoraID)
        Me.GroupControl1.Controls.Add(Me.StoreID)
        Me.GroupControl1.Controls.Add(Me.ItemID)
        Me.GroupControl1.Controls.Add(Me.UnitID)
        Me.GroupControl1.Controls.Add(Me.TreeCostID)
        Me.GroupControl1.Controls.Add(Me.FieldsTable)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Location = New System.Drawing.Point(8, 6)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.ShowCaption = False
        Me.GroupControl1.Size = New System.Drawing.Size(1017, 226)
        Me.GroupControl1.TabIndex = 0
        '
        'FieldsTable
        '
        Me.FieldsTable.ColumnCount = 6
        Me.FieldsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.FieldsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.FieldsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.FieldsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.FieldsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.FieldsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.34!))
        Me.FieldsTable.Controls.Add(Me.lblFixedAssetID, 0, 0)
        Me.FieldsTable.Controls.Add(Me.FixedAssetName, 1, 0)
        Me.FieldsTable.Controls.Add(Me.lblMovementType, 2, 0)
        Me.FieldsTable.Controls.Add(Me.MovementType, 3, 0)
        Me.FieldsTable.Controls.Add(Me.lblMovementDate, 4, 0)
        Me.FieldsTable.Controls.Add(Me.MovementDate, 5, 0)
        Me.FieldsTable.Controls.Add(Me.lblCostAmount, 0, 2)
        Me.FieldsTable.Controls.Add(Me.CostAmount, 1, 2)
        Me.FieldsTable.Controls.Add(Me.lblAccumDepRelease, 2, 2)
        Me.FieldsTable.Controls.Add(Me.AccumDepRelease, 3, 2)
        Me.FieldsTable.Controls.Add(Me.lblBookValueAmount, 4, 2)
        Me.FieldsTable.Controls.Add(Me.BookValueAmount, 5, 2)
        Me.FieldsTable.Controls.Add(Me.lblProceedsAmount, 4, 3)
        Me.FieldsTable.Controls.Add(Me.ProceedsAmount, 5, 3)
        Me.FieldsTable.Controls.Add(Me.lblQuantity, 4, 1)
        Me.FieldsTable.Controls.Add(Me.Quantity, 5, 1)
        Me.FieldsTable.Controls.Add(Me.lblDocumentType, 0, 4)
        Me.FieldsTable.Controls.Add(Me.DocumentType, 1, 4)
        Me.FieldsTable.Controls.Add(Me.lblStoreID, 2, 3)
        Me.FieldsTable.Controls.Add(Me.StoreName, 3, 3)
        Me.FieldsTable.Controls.Add(Me.lblItemID, 0, 1)
        Me.FieldsTable.Controls.Add(Me.ItemName, 1, 1)
        Me.FieldsTable.Controls.Add(Me.lblUnitID, 2, 1)
        Me.FieldsTable.Controls.Add(Me.UnitName, 3, 1)
        Me.FieldsTable.Controls.Add(Me.lblTreeCostID, 0, 3)
        Me.FieldsTable.Controls.Add(Me.TreeCostName, 1, 3)
        Me.FieldsTable.Controls.Add(Me.lblMovementNote, 2, 4)
        Me.FieldsTable.Controls.Add(Me.MovementNote, 3, 4)
        Me.FieldsTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FieldsTable.Location = New System.Drawing.Point(2, 2)
        Me.FieldsTable.Name = "FieldsTable"
        Me.FieldsTable.Padding = New System.Windows.Forms.Padding(8, 6, 8, 6)
        Me.FieldsTable.RowCount = 5
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 66.0!))
        Me.FieldsTable.Size = New System.Drawing.Size(1013, 222)
        Me.FieldsTable.TabIndex = 0
        Me.FieldsTable.SetColumnSpan(Me.MovementNote, 3)
        '
        'lblFixedAssetID
        '
        Me.lblFixedAssetID.Appearance.Options.UseTextOptions = True
        Me.lblFixedAssetID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblFixedAssetID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblFixedAssetID.Name = "lblFixedAssetID"
        Me.lblFixedAssetID.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblFixedAssetID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFixedAssetID.Margin = New System.Windows.Forms.Padding(3)
        Me.lblFixedAssetID.Size = New System.Drawing.Size(55, 13)
        Me.lblFixedAssetID.TabIndex = 0
        Me.lblFixedAssetID.Text = "اسم الأصل :"
        '
        'FixedAssetID
        '
        Me.FixedAssetID.Enabled = False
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
        Me.FixedAssetName.Name = "FixedAssetName"
        Me.FixedAssetName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FixedAssetName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FixedAssetName.Properties.AutoHeight = False
        Me.FixedAssetName.Properties.Appearance.Options.UseTextOptions = True
        Me.FixedAssetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.FixedAssetName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)})
        Me.FixedAssetName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.FixedAssetName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.FixedAssetName.Size = New System.Drawing.Size(205, 22)
        Me.FixedAssetName.TabIndex = 0
        Me.FixedAssetName.TabStop = False
        Me.FixedAssetName.ToolTip = "اختيار الأصل للحركة"
        '
        'lblMovementType
        '
        Me.lblMovementType.Appearance.Options.UseTextOptions = True
        Me.lblMovementType.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblMovementType.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblMovementType.Name = "lblMovementType"
        Me.lblMovementType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblMovementType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMovementType.Margin = New System.Windows.Forms.Padding(3)
        Me.lblMovementType.Size = New System.Drawing.Size(55, 13)
        Me.lblMovementType.TabIndex = 1
        Me.lblMovementType.Text = "نوع الحركة :"
        '
        'MovementType
        '
        Me.MovementType.Name = "MovementType"
        Me.MovementType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MovementType.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MovementType.Properties.AutoHeight = False
        Me.MovementType.Properties.Appearance.Options.UseTextOptions = True
        Me.MovementType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MovementType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MovementType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)})
        Me.MovementType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.MovementType.Size = New System.Drawing.Size(140, 22)
        Me.MovementType.TabIndex = 0
        Me.MovementType.ToolTip = "اختيار نوع حركة الأصل"
        '
        'lblMovementDate
        '
        Me.lblMovementDate.Appearance.Options.UseTextOptions = True
        Me.lblMovementDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblMovementDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblMovementDate.Name = "lblMovementDate"
        Me.lblMovementDate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblMovementDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMovementDate.Margin = New System.Windows.Forms.Padding(3)
        Me.lblMovementDate.Size = New System.Drawing.Size(36, 13)
        Me.lblMovementDate.TabIndex = 2
        Me.lblMovementDate.Text = "التاريخ :"
        '
        'MovementDate
        '
        Me.MovementDate.EditValue = New Date(2026, 6, 21, 0, 0, 0, 0)
        Me.MovementDate.Name = "MovementDate"
        Me.MovementDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MovementDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MovementDate.Properties.AutoHeight = False
        Me.MovementDate.Properties.Appearance.Options.UseTextOptions = True
        Me.MovementDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MovementDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MovementDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.MovementDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.MovementDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.MovementDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.MovementDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.MovementDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.MovementDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.MovementDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.MovementDate.Size = New System.Drawing.Size(105, 22)
        Me.MovementDate.TabIndex = 0
        Me.MovementDate.ToolTip = "تاريخ حركة الأصل"
        '
        'lblCostAmount
        '
        Me.lblCostAmount.Appearance.Options.UseTextOptions = True
        Me.lblCostAmount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblCostAmount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblCostAmount.Name = "lblCostAmount"
        Me.lblCostAmount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblCostAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCostAmount.Margin = New System.Windows.Forms.Padding(3)
        Me.lblCostAmount.Size = New System.Drawing.Size(39, 13)
        Me.lblCostAmount.TabIndex = 3
        Me.lblCostAmount.Text = "التكلفة :"
        '
        'CostAmount
        '
        Me.CostAmount.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.CostAmount.Name = "CostAmount"
        Me.CostAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CostAmount.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CostAmount.Properties.AutoHeight = False
        Me.CostAmount.Properties.Appearance.Options.UseTextOptions = True
        Me.CostAmount.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CostAmount.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CostAmount.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.CostAmount.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.CostAmount.Properties.MaskSettings.Set("mask", "n3")
        Me.CostAmount.Size = New System.Drawing.Size(116, 22)
        Me.CostAmount.TabIndex = 0
        Me.CostAmount.ToolTip = "قيمة التكلفة أو الإضافة"
        '
        'lblAccumDepRelease
        '
        Me.lblAccumDepRelease.Appearance.Options.UseTextOptions = True
        Me.lblAccumDepRelease.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblAccumDepRelease.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblAccumDepRelease.Name = "lblAccumDepRelease"
        Me.lblAccumDepRelease.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblAccumDepRelease.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAccumDepRelease.Margin = New System.Windows.Forms.Padding(3)
        Me.lblAccumDepRelease.Size = New System.Drawing.Size(68, 13)
        Me.lblAccumDepRelease.TabIndex = 4
        Me.lblAccumDepRelease.Text = "مجمع مستبعد :"
        '
        'AccumDepRelease
        '
        Me.AccumDepRelease.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.AccumDepRelease.Name = "AccumDepRelease"
        Me.AccumDepRelease.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccumDepRelease.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AccumDepRelease.Properties.AutoHeight = False
        Me.AccumDepRelease.Properties.Appearance.Options.UseTextOptions = True
        Me.AccumDepRelease.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AccumDepRelease.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AccumDepRelease.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.AccumDepRelease.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.AccumDepRelease.Properties.MaskSettings.Set("mask", "n3")
        Me.AccumDepRelease.Size = New System.Drawing.Size(116, 22)
        Me.AccumDepRelease.TabIndex = 0
        Me.AccumDepRelease.ToolTip = "قيمة مجمع الإهلاك المحرر"
        '
        'lblBookValueAmount
        '
        Me.lblBookValueAmount.Appearance.Options.UseTextOptions = True
        Me.lblBookValueAmount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblBookValueAmount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblBookValueAmount.Name = "lblBookValueAmount"
        Me.lblBookValueAmount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblBookValueAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBookValueAmount.Margin = New System.Windows.Forms.Padding(3)
        Me.lblBookValueAmount.Size = New System.Drawing.Size(63, 13)
        Me.lblBookValueAmount.TabIndex = 5
        Me.lblBookValueAmount.Text = "قيمة دفترية :"
        '
        'BookValueAmount
        '
        Me.BookValueAmount.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.BookValueAmount.Name = "BookValueAmount"
        Me.BookValueAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BookValueAmount.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BookValueAmount.Properties.AutoHeight = False
        Me.BookValueAmount.Properties.Appearance.Options.UseTextOptions = True
        Me.BookValueAmount.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BookValueAmount.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BookValueAmount.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.BookValueAmount.Properties.Mask.EditMask = "n3"
        Me.BookValueAmount.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.BookValueAmount.Size = New System.Drawing.Size(116, 22)
        Me.BookValueAmount.TabIndex = 0
        Me.BookValueAmount.ToolTip = "القيمة الدفترية للحركة"
        '
        'lblProceedsAmount
        '
        Me.lblProceedsAmount.Appearance.Options.UseTextOptions = True
        Me.lblProceedsAmount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblProceedsAmount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblProceedsAmount.Name = "lblProceedsAmount"
        Me.lblProceedsAmount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblProceedsAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblProceedsAmount.Margin = New System.Windows.Forms.Padding(3)
        Me.lblProceedsAmount.Size = New System.Drawing.Size(57, 13)
        Me.lblProceedsAmount.TabIndex = 6
        Me.lblProceedsAmount.Text = "المتحصلات :"
        '
        'ProceedsAmount
        '
        Me.ProceedsAmount.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.ProceedsAmount.Name = "ProceedsAmount"
        Me.ProceedsAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProceedsAmount.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ProceedsAmount.Properties.AutoHeight = False
        Me.ProceedsAmount.Properties.Appearance.Options.UseTextOptions = True
        Me.ProceedsAmount.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProceedsAmount.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProceedsAmount.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ProceedsAmount.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ProceedsAmount.Properties.MaskSettings.Set("mask", "n3")
        Me.ProceedsAmount.Size = New System.Drawing.Size(116, 22)
        Me.ProceedsAmount.TabIndex = 0
        Me.ProceedsAmount.ToolTip = "متحصلات الحركة إن وجدت"
        '
        'lblQuantity
        '
        Me.lblQuantity.Appearance.Options.UseTextOptions = True
        Me.lblQuantity.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblQuantity.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblQuantity.Name = "lblQuantity"
        Me.lblQuantity.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblQuantity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblQuantity.Margin = New System.Windows.Forms.Padding(3)
        Me.lblQuantity.Size = New System.Drawing.Size(35, 13)
        Me.lblQuantity.TabIndex = 7
        Me.lblQuantity.Text = "الكمية :"
        '
        'Quantity
        '
        Me.Quantity.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.Quantity.Name = "Quantity"
        Me.Quantity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Quantity.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Quantity.Properties.AutoHeight = False
        Me.Quantity.Properties.Appearance.Options.UseTextOptions = True
        Me.Quantity.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Quantity.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Quantity.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.Quantity.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.Quantity.Properties.MaskSettings.Set("mask", "n3")
        Me.Quantity.Size = New System.Drawing.Size(105, 22)
        Me.Quantity.TabIndex = 0
        Me.Quantity.ToolTip = "كمية الحركة"
        '
        'QaidID
        '
        Me.QaidID.Enabled = False
        Me.QaidID.Name = "QaidID"
        Me.QaidID.Properties.Appearance.Options.UseTextOptions = True
        Me.QaidID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QaidID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.QaidID.Properties.ReadOnly = True
        Me.QaidID.Size = New System.Drawing.Size(51, 22)
        Me.QaidID.TabIndex = 0
        Me.QaidID.TabStop = False
        Me.QaidID.ToolTip = "رقم القيد :"
        Me.QaidID.Visible = False
        '
        'lblFatoraID
        '
        Me.lblFatoraID.Appearance.Options.UseTextOptions = True
        Me.lblFatoraID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblFatoraID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblFatoraID.Name = "lblFatoraID"
        Me.lblFatoraID.Size = New System.Drawing.Size(61, 13)
        Me.lblFatoraID.TabIndex = 9
        Me.lblFatoraID.Text = "رقم المستند :"
        Me.lblFatoraID.Visible = False
        '
        'FatoraID
        '
        Me.FatoraID.Enabled = False
        Me.FatoraID.Name = "FatoraID"
        Me.FatoraID.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FatoraID.Properties.ReadOnly = True
        Me.FatoraID.Size = New System.Drawing.Size(62, 22)
        Me.FatoraID.TabIndex = 0
        Me.FatoraID.TabStop = False
        Me.FatoraID.Visible = False
        '
        'lblDocumentType
        '
        Me.lblDocumentType.Appearance.Options.UseTextOptions = True
        Me.lblDocumentType.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblDocumentType.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblDocumentType.Name = "lblDocumentType"
        Me.lblDocumentType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblDocumentType.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblDocumentType.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDocumentType.Size = New System.Drawing.Size(62, 34)
        Me.lblDocumentType.TabIndex = 10
        Me.lblDocumentType.Text = "نوع المستند :"
        '
        'DocumentType
        '
        Me.DocumentType.Name = "DocumentType"
        Me.DocumentType.Dock = System.Windows.Forms.DockStyle.Top
        Me.DocumentType.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DocumentType.Properties.AutoHeight = False
        Me.DocumentType.Properties.Appearance.Options.UseTextOptions = True
        Me.DocumentType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocumentType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DocumentType.Properties.ReadOnly = True
        Me.DocumentType.Size = New System.Drawing.Size(114, 26)
        Me.DocumentType.TabIndex = 0
        Me.DocumentType.ToolTip = "نوع المستند المرتبط بالحركة"
        '
        'lblStoreID
        '
        Me.lblStoreID.Appearance.Options.UseTextOptions = True
        Me.lblStoreID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblStoreID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblStoreID.Name = "lblStoreID"
        Me.lblStoreID.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblStoreID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStoreID.Margin = New System.Windows.Forms.Padding(3)
        Me.lblStoreID.Size = New System.Drawing.Size(37, 13)
        Me.lblStoreID.TabIndex = 11
        Me.lblStoreID.Text = "المخزن :"
        '
        'StoreID
        '
        Me.StoreID.Enabled = False
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreID.Size = New System.Drawing.Size(40, 22)
        Me.StoreID.TabIndex = 0
        Me.StoreID.TabStop = False
        Me.StoreID.Visible = False
        '
        'StoreName
        '
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StoreName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.StoreName.Properties.AutoHeight = False
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.StoreName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)})
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StoreName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StoreName.Size = New System.Drawing.Size(140, 22)
        Me.StoreName.TabIndex = 0
        Me.StoreName.TabStop = False
        Me.StoreName.ToolTip = "اختيار المخزن المرتبط بالحركة"
        '
        'lblItemID
        '
        Me.lblItemID.Appearance.Options.UseTextOptions = True
        Me.lblItemID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblItemID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblItemID.Name = "lblItemID"
        Me.lblItemID.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblItemID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblItemID.Margin = New System.Windows.Forms.Padding(3)
        Me.lblItemID.Size = New System.Drawing.Size(39, 13)
        Me.lblItemID.TabIndex = 12
        Me.lblItemID.Text = "الصنف :"
        '
        'ItemID
        '
        Me.ItemID.Enabled = False
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemID.Size = New System.Drawing.Size(40, 22)
        Me.ItemID.TabIndex = 0
        Me.ItemID.TabStop = False
        Me.ItemID.Visible = False
        '
        'ItemName
        '
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ItemName.Properties.AutoHeight = False
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.ItemName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)})
        Me.ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ItemName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ItemName.Size = New System.Drawing.Size(205, 22)
        Me.ItemName.TabIndex = 0
        Me.ItemName.TabStop = False
        Me.ItemName.ToolTip = "اختيار الصنف المرتبط بالحركة"
        '
        'lblUnitID
        '
        Me.lblUnitID.Appearance.Options.UseTextOptions = True
        Me.lblUnitID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblUnitID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblUnitID.Name = "lblUnitID"
        Me.lblUnitID.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblUnitID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblUnitID.Margin = New System.Windows.Forms.Padding(3)
        Me.lblUnitID.Size = New System.Drawing.Size(37, 13)
        Me.lblUnitID.TabIndex = 13
        Me.lblUnitID.Text = "الوحدة :"
        '
        'UnitID
        '
        Me.UnitID.Enabled = False
        Me.UnitID.Name = "UnitID"
        Me.UnitID.Properties.Appearance.Options.UseTextOptions = True
        Me.UnitID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UnitID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UnitID.Size = New System.Drawing.Size(40, 22)
        Me.UnitID.TabIndex = 0
        Me.UnitID.TabStop = False
        Me.UnitID.Visible = False
        '
        'UnitName
        '
        Me.UnitName.Name = "UnitName"
        Me.UnitName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UnitName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.UnitName.Properties.AutoHeight = False
        Me.UnitName.Properties.Appearance.Options.UseTextOptions = True
        Me.UnitName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UnitName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UnitName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.UnitName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UnitName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UnitName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)})
        Me.UnitName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.UnitName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.UnitName.Size = New System.Drawing.Size(140, 22)
        Me.UnitName.TabIndex = 0
        Me.UnitName.TabStop = False
        Me.UnitName.ToolTip = "اختيار الوحدة"
        '
        'lblTreeCostID
        '
        Me.lblTreeCostID.Appearance.Options.UseTextOptions = True
        Me.lblTreeCostID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblTreeCostID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblTreeCostID.Name = "lblTreeCostID"
        Me.lblTreeCostID.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblTreeCostID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTreeCostID.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTreeCostID.Size = New System.Drawing.Size(63, 13)
        Me.lblTreeCostID.TabIndex = 14
        Me.lblTreeCostID.Text = "مركز التكلفة :"
        '
        'TreeCostID
        '
        Me.TreeCostID.Enabled = False
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostID.Size = New System.Drawing.Size(40, 22)
        Me.TreeCostID.TabIndex = 0
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.Visible = False
        '
        'TreeCostName
        '
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TreeCostName.Properties.AutoHeight = False
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.TreeCostName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(205, 22)
        Me.TreeCostName.TabIndex = 0
        Me.TreeCostName.TabStop = False
        Me.TreeCostName.ToolTip = "اختيار مركز التكلفة"
        '
        'lblMovementNote
        '
        Me.lblMovementNote.Appearance.Options.UseTextOptions = True
        Me.lblMovementNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblMovementNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblMovementNote.Name = "lblMovementNote"
        Me.lblMovementNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblMovementNote.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMovementNote.Margin = New System.Windows.Forms.Padding(3)
        Me.lblMovementNote.Size = New System.Drawing.Size(31, 34)
        Me.lblMovementNote.TabIndex = 15
        Me.lblMovementNote.Text = "البيان :"
        '
        'MovementNote
        '
        Me.MovementNote.Name = "MovementNote"
        Me.MovementNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MovementNote.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MovementNote.Properties.Appearance.Options.UseTextOptions = True
        Me.MovementNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MovementNote.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MovementNote.Size = New System.Drawing.Size(949, 89)
        Me.MovementNote.TabIndex = 0
        Me.MovementNote.ToolTip = "ملاحظات حركة الأصل"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnRefresh)
        Me.PanelControl1.Controls.Add(Me.BtnCalcBook)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 675)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(1033, 45)
        Me.PanelControl1.TabIndex = 2
        '
        'BtnPrint
        '
        Me.BtnPrint.Appearance.Options.UseTextOptions = True
        Me.BtnPrint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnPrint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(776, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 0
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F9)"
        '
        'BtnDelete
        '
        Me.BtnDelete.Appearance.Options.UseTextOptions = True
        Me.BtnDelete.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnDelete.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(827, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 1
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف حركة أصل غير مرحلة"
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Appearance.Options.UseTextOptions = True
        Me.BtnRefresh.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnRefresh.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefresh.Location = New System.Drawing.Point(878, 2)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Size = New System.Drawing.Size(51, 41)
        Me.BtnRefresh.TabIndex = 2
        Me.BtnRefresh.TabStop = False
        Me.BtnRefresh.ToolTip = "تحديث"
        '
        'BtnCalcBook
        '
        Me.BtnCalcBook.Appearance.Options.UseTextOptions = True
        Me.BtnCalcBook.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnCalcBook.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnCalcBook.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnCalcBook.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnCalcBook.ImageOptions.SvgImage = CType(resources.GetObject("BtnCalcBook.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCalcBook.Location = New System.Drawing.Point(929, 2)
        Me.BtnCalcBook.Name = "BtnCalcBook"
        Me.BtnCalcBook.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCalcBook.Size = New System.Drawing.Size(51, 41)
        Me.BtnCalcBook.TabIndex = 3
        Me.BtnCalcBook.TabStop = False
        Me.BtnCalcBook.ToolTip = "جلب القيمة الدفترية"
        '
        'BtnSave
        '
        Me.BtnSave.Appearance.Options.UseTextOptions = True
        Me.BtnSave.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnSave.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(980, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 4
        Me.BtnSave.TabStop = False
        Me.BtnSave.ToolTip = "حفظ الحركة"
        '
        'ClassificationEditor
        '
        Me.ClassificationEditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.ClassificationEditor.Location = New System.Drawing.Point(1001, 0)
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Size = New System.Drawing.Size(30, 28)
        Me.ClassificationEditor.TabIndex = 0
        Me.ClassificationEditor.Visible = False
        '
        'ClassificationWatch
        '
        Me.ClassificationWatch.Location = New System.Drawing.Point(12, 12)
        Me.ClassificationWatch.Name = "ClassificationWatch"
        Me.ClassificationWatch.Size = New System.Drawing.Size(0, 13)
        Me.ClassificationWatch.TabIndex = 95
        Me.ClassificationWatch.Visible = False
        '
        'FrmFixedAssetMovement
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1033, 720)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordTitleControlName = "FixedAssetName"
        Me.SaveStatus.TrackedInputControlNames = "FixedAssetName;MovementType;MovementDate;CostAmount;AccumDepRelease;BookVal" &
    "ueAmount;ProceedsAmount;Quantity;StoreName;ItemName;UnitName;TreeCostName;Move" &
    "mentNote"
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.ClassificationWatch)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.LblTitel)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.IconOptions.Image = My.Resources.OS_png
        Me.Name = "FrmFixedAssetMovement"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الأصول الثابتة"
        Me.Text = "حركات الأصول الثابتة"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.FieldsTable.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        Me.LblTitel.ResumeLayout(False)
        CType(Me.FixedAssetID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FixedAssetName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MovementType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MovementDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MovementDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CostAmount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccumDepRelease.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BookValueAmount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProceedsAmount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Quantity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FatoraID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MovementNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents LblTitel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FieldsTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ClassificationEditor As VelratoDocumentClassificationEditor
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblFixedAssetID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FixedAssetID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FixedAssetName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblMovementType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MovementType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblMovementDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MovementDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents lblCostAmount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CostAmount As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblAccumDepRelease As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AccumDepRelease As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblBookValueAmount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BookValueAmount As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblProceedsAmount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProceedsAmount As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblQuantity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Quantity As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents QaidID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblFatoraID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FatoraID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblDocumentType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentType As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblStoreID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents StoreName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblItemID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblUnitID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UnitID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UnitName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblTreeCostID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblMovementNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MovementNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCalcBook As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Friend WithEvents ClassificationWatch As DevExpress.XtraEditors.LabelControl
End Class
