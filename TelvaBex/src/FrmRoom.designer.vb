Partial Class FrmRoom
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmRoom))
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRoomFloor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRoomCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRoomTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlwasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnItemFolder = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.ItemType = New DevExpress.XtraEditors.LabelControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.ItemFullName = New DevExpress.XtraEditors.LabelControl()
        Me.IsRoom = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.SaveTime = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.RoomStatus = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.RoomType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.RoomCount = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelControl100 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemAlwasf = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelItemSarJ = New DevExpress.XtraEditors.LabelControl()
        Me.ItemSarJ = New DevExpress.XtraEditors.TextEdit()
        Me.LabelItemSar = New DevExpress.XtraEditors.LabelControl()
        Me.ItemSar = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.RoomFloor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemAltasnef = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.HideItem = New DevExpress.XtraEditors.ToggleSwitch()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemNote = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemName = New DevExpress.XtraEditors.TextEdit()
        Me.ItemCurrID = New DevExpress.XtraEditors.LabelControl()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.RoomStatus.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoomType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoomCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemAlwasf.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemSarJ.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemSar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoomFloor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemAltasnef.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HideItem.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridView1
        '
        Me.GridView1.Appearance.ColumnFilterButton.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.ColumnFilterButton.Options.UseFont = True
        Me.GridView1.Appearance.ColumnFilterButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.ColumnFilterButtonActive.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.ColumnFilterButtonActive.Options.UseFont = True
        Me.GridView1.Appearance.ColumnFilterButtonActive.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.CustomizationFormHint.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.CustomizationFormHint.Options.UseFont = True
        Me.GridView1.Appearance.CustomizationFormHint.Options.UseTextOptions = True
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.DetailTip.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.DetailTip.Options.UseFont = True
        Me.GridView1.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridView1.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.DetailTip.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.Empty.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.Empty.Options.UseFont = True
        Me.GridView1.Appearance.Empty.Options.UseTextOptions = True
        Me.GridView1.Appearance.Empty.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Empty.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Empty.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.EvenRow.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.EvenRow.Options.UseFont = True
        Me.GridView1.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.EvenRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.FilterCloseButton.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.FilterCloseButton.Options.UseFont = True
        Me.GridView1.Appearance.FilterCloseButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.FilterPanel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.FilterPanel.Options.UseFont = True
        Me.GridView1.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.FixedLine.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.FixedLine.Options.UseFont = True
        Me.GridView1.Appearance.FixedLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.FixedLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FixedLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FixedLine.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.FocusedCell.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.FocusedCell.Options.UseFont = True
        Me.GridView1.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.FocusedRow.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.FocusedRow.Options.UseFont = True
        Me.GridView1.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.FooterPanel.Options.UseFont = True
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.GroupButton.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.GroupButton.Options.UseFont = True
        Me.GridView1.Appearance.GroupButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupButton.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.GroupFooter.Options.UseFont = True
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.GroupPanel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.GroupPanel.Options.UseFont = True
        Me.GridView1.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.GroupRow.Options.UseFont = True
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.HideSelectionRow.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.HideSelectionRow.Options.UseFont = True
        Me.GridView1.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.HorzLine.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.HorzLine.Options.UseFont = True
        Me.GridView1.Appearance.HorzLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.HorzLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HorzLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HorzLine.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.HotTrackedRow.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.HotTrackedRow.Options.UseFont = True
        Me.GridView1.Appearance.HotTrackedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.NoSearchResults.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.NoSearchResults.Options.UseFont = True
        Me.GridView1.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridView1.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.OddRow.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.OddRow.Options.UseFont = True
        Me.GridView1.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.OddRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.Preview.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.Preview.Options.UseFont = True
        Me.GridView1.Appearance.Preview.Options.UseTextOptions = True
        Me.GridView1.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Preview.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.Row.Options.UseFont = True
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.RowSeparator.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.RowSeparator.Options.UseFont = True
        Me.GridView1.Appearance.RowSeparator.Options.UseTextOptions = True
        Me.GridView1.Appearance.RowSeparator.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.RowSeparator.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.RowSeparator.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.SelectedRow.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.SelectedRow.Options.UseFont = True
        Me.GridView1.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.SelectedRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.TopNewRow.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.TopNewRow.Options.UseFont = True
        Me.GridView1.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.TopNewRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.VertLine.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.VertLine.Options.UseFont = True
        Me.GridView1.Appearance.VertLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.VertLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.VertLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.VertLine.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Appearance.ViewCaption.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.ViewCaption.Options.UseFont = True
        Me.GridView1.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridView1.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ViewCaption.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemID, Me.colItemNo, Me.colItemName, Me.colRoomFloor, Me.colRoomCount, Me.colItemGroup, Me.colItemAltasnef, Me.colItemSar, Me.colItemSarJ, Me.colRoomTypeName, Me.colItemAlwasf, Me.colItemNote, Me.colStatus})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.RowAutoHeight = True
        '
        'colItemID
        '
        Me.colItemID.AppearanceCell.Options.UseTextOptions = True
        Me.colItemID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.Caption = "رقم الغرفة"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowFocus = False
        Me.colItemID.OptionsColumn.AllowShowHide = False
        Me.colItemID.OptionsColumn.ReadOnly = True
        Me.colItemID.Width = 80
        '
        'colItemNo
        '
        Me.colItemNo.AppearanceCell.Options.UseTextOptions = True
        Me.colItemNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemNo.Caption = "رقم الغرفة"
        Me.colItemNo.FieldName = "ItemNo"
        Me.colItemNo.MaxWidth = 100
        Me.colItemNo.Name = "colItemNo"
        Me.colItemNo.OptionsColumn.AllowFocus = False
        Me.colItemNo.OptionsColumn.ReadOnly = True
        Me.colItemNo.Visible = True
        Me.colItemNo.VisibleIndex = 0
        '
        'colItemName
        '
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.Caption = "اسم الغرفـة"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.ReadOnly = True
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 1
        Me.colItemName.Width = 214
        '
        'colRoomFloor
        '
        Me.colRoomFloor.AppearanceCell.Options.UseTextOptions = True
        Me.colRoomFloor.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRoomFloor.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRoomFloor.AppearanceHeader.Options.UseTextOptions = True
        Me.colRoomFloor.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRoomFloor.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRoomFloor.Caption = "الطابق"
        Me.colRoomFloor.FieldName = "RoomFloor"
        Me.colRoomFloor.Name = "colRoomFloor"
        Me.colRoomFloor.OptionsColumn.AllowFocus = False
        Me.colRoomFloor.OptionsColumn.ReadOnly = True
        Me.colRoomFloor.Width = 70
        '
        'colRoomCount
        '
        Me.colRoomCount.AppearanceCell.Options.UseTextOptions = True
        Me.colRoomCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRoomCount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRoomCount.AppearanceHeader.Options.UseTextOptions = True
        Me.colRoomCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRoomCount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRoomCount.Caption = "سعة الغرفة"
        Me.colRoomCount.FieldName = "RoomCount"
        Me.colRoomCount.Name = "colRoomCount"
        Me.colRoomCount.OptionsColumn.AllowFocus = False
        Me.colRoomCount.OptionsColumn.ReadOnly = True
        Me.colRoomCount.Visible = True
        Me.colRoomCount.VisibleIndex = 5
        Me.colRoomCount.Width = 78
        '
        'colItemGroup
        '
        Me.colItemGroup.AppearanceCell.Options.UseTextOptions = True
        Me.colItemGroup.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGroup.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGroup.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemGroup.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGroup.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGroup.Caption = "المجموعة"
        Me.colItemGroup.FieldName = "ItemGroup"
        Me.colItemGroup.Name = "colItemGroup"
        Me.colItemGroup.OptionsColumn.AllowFocus = False
        Me.colItemGroup.OptionsColumn.ReadOnly = True
        Me.colItemGroup.Visible = True
        Me.colItemGroup.VisibleIndex = 2
        Me.colItemGroup.Width = 88
        '
        'colItemAltasnef
        '
        Me.colItemAltasnef.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAltasnef.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltasnef.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltasnef.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAltasnef.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltasnef.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltasnef.Caption = "التصنيف"
        Me.colItemAltasnef.FieldName = "ItemAltasnef"
        Me.colItemAltasnef.Name = "colItemAltasnef"
        Me.colItemAltasnef.OptionsColumn.AllowFocus = False
        Me.colItemAltasnef.OptionsColumn.ReadOnly = True
        Me.colItemAltasnef.Visible = True
        Me.colItemAltasnef.VisibleIndex = 3
        Me.colItemAltasnef.Width = 77
        '
        'colItemSar
        '
        Me.colItemSar.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSar.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSar.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSar.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSar.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSar.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSar.Caption = "السعر الأول"
        Me.colItemSar.FieldName = "ItemSar"
        Me.colItemSar.Name = "colItemSar"
        Me.colItemSar.OptionsColumn.AllowFocus = False
        Me.colItemSar.OptionsColumn.ReadOnly = True
        Me.colItemSar.Visible = True
        Me.colItemSar.VisibleIndex = 6
        Me.colItemSar.Width = 110
        '
        'colItemSarJ
        '
        Me.colItemSarJ.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSarJ.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarJ.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarJ.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSarJ.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarJ.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarJ.Caption = "السعر الثاني"
        Me.colItemSarJ.FieldName = "ItemSarJ"
        Me.colItemSarJ.Name = "colItemSarJ"
        Me.colItemSarJ.OptionsColumn.AllowFocus = False
        Me.colItemSarJ.OptionsColumn.ReadOnly = True
        Me.colItemSarJ.Width = 85
        '
        'colRoomTypeName
        '
        Me.colRoomTypeName.AppearanceCell.Options.UseTextOptions = True
        Me.colRoomTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRoomTypeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRoomTypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colRoomTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRoomTypeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRoomTypeName.Caption = "نوع الغرفة"
        Me.colRoomTypeName.FieldName = "RoomTypeName"
        Me.colRoomTypeName.Name = "colRoomTypeName"
        Me.colRoomTypeName.OptionsColumn.AllowFocus = False
        Me.colRoomTypeName.OptionsColumn.ReadOnly = True
        Me.colRoomTypeName.Visible = True
        Me.colRoomTypeName.VisibleIndex = 4
        Me.colRoomTypeName.Width = 103
        '
        'colItemAlwasf
        '
        Me.colItemAlwasf.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAlwasf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlwasf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlwasf.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAlwasf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlwasf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlwasf.Caption = "الوصف"
        Me.colItemAlwasf.FieldName = "ItemAlwasf"
        Me.colItemAlwasf.Name = "colItemAlwasf"
        Me.colItemAlwasf.OptionsColumn.AllowFocus = False
        Me.colItemAlwasf.OptionsColumn.ReadOnly = True
        Me.colItemAlwasf.Width = 21
        '
        'colItemNote
        '
        Me.colItemNote.AppearanceCell.Options.UseTextOptions = True
        Me.colItemNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemNote.Caption = "بيانات إضافية"
        Me.colItemNote.FieldName = "ItemNote"
        Me.colItemNote.Name = "colItemNote"
        Me.colItemNote.OptionsColumn.AllowFocus = False
        Me.colItemNote.OptionsColumn.ReadOnly = True
        Me.colItemNote.Width = 66
        '
        'colStatus
        '
        Me.colStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStatus.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStatus.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStatus.Caption = "حالة الغرفة"
        Me.colStatus.FieldName = "Status"
        Me.colStatus.MinWidth = 150
        Me.colStatus.Name = "colStatus"
        Me.colStatus.OptionsColumn.AllowFocus = False
        Me.colStatus.OptionsColumn.ReadOnly = True
        Me.colStatus.Visible = True
        Me.colStatus.VisibleIndex = 7
        Me.colStatus.Width = 220
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 144)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(993, 431)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnArsheef)
        Me.PanelControl1.Controls.Add(Me.BtnItemFolder)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 575)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(993, 45)
        Me.PanelControl1.TabIndex = 2
        '
        'BtnArsheef
        '
        Me.BtnArsheef.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnArsheef.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnArsheef.Location = New System.Drawing.Point(685, 2)
        Me.BtnArsheef.Name = "BtnArsheef"
        Me.BtnArsheef.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnArsheef.Size = New System.Drawing.Size(51, 41)
        Me.BtnArsheef.TabIndex = 39
        Me.BtnArsheef.TabStop = False
        Me.BtnArsheef.ToolTip = "الأرشيف الإلكتروني"
        '
        'BtnItemFolder
        '
        Me.BtnItemFolder.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnItemFolder.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnItemFolder.ImageOptions.SvgImage = CType(resources.GetObject("BtnItemFolder.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnItemFolder.Location = New System.Drawing.Point(736, 2)
        Me.BtnItemFolder.Name = "BtnItemFolder"
        Me.BtnItemFolder.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnItemFolder.Size = New System.Drawing.Size(51, 41)
        Me.BtnItemFolder.TabIndex = 5
        Me.BtnItemFolder.TabStop = False
        Me.BtnItemFolder.ToolTip = "مجلد ومرفقات الغرفـة"
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Controls.Add(Me.ItemCurrID)
        Me.GroupInVisibleField.Controls.Add(Me.ItemType)
        Me.GroupInVisibleField.Controls.Add(Me.Del)
        Me.GroupInVisibleField.Controls.Add(Me.ItemFullName)
        Me.GroupInVisibleField.Controls.Add(Me.IsRoom)
        Me.GroupInVisibleField.Controls.Add(Me.SaveUser)
        Me.GroupInVisibleField.Controls.Add(Me.SaveTime)
        Me.GroupInVisibleField.Controls.Add(Me.SaveDate)
        Me.GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupInVisibleField.Location = New System.Drawing.Point(2, 2)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.ShowCaption = False
        Me.GroupInVisibleField.Size = New System.Drawing.Size(384, 41)
        Me.GroupInVisibleField.TabIndex = 4
        Me.GroupInVisibleField.Visible = False
        '
        'ItemType
        '
        Me.ItemType.Location = New System.Drawing.Point(203, 10)
        Me.ItemType.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ItemType.Name = "ItemType"
        Me.ItemType.Size = New System.Drawing.Size(44, 13)
        Me.ItemType.TabIndex = 3
        Me.ItemType.Text = "ItemType"
        '
        'Del
        '
        Me.Del.Location = New System.Drawing.Point(16, 10)
        Me.Del.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.Del.Name = "Del"
        Me.Del.Size = New System.Drawing.Size(17, 13)
        Me.Del.TabIndex = 3
        Me.Del.Text = "Del"
        '
        'ItemFullName
        '
        Me.ItemFullName.Location = New System.Drawing.Point(250, 10)
        Me.ItemFullName.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ItemFullName.Name = "ItemFullName"
        Me.ItemFullName.Tag = "CLEAR"
        Me.ItemFullName.Size = New System.Drawing.Size(70, 13)
        Me.ItemFullName.TabIndex = 2
        Me.ItemFullName.Text = "ItemFullName"
        '
        'IsRoom
        '
        Me.IsRoom.Location = New System.Drawing.Point(323, 10)
        Me.IsRoom.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.IsRoom.Name = "IsRoom"
        Me.IsRoom.Size = New System.Drawing.Size(38, 13)
        Me.IsRoom.TabIndex = 0
        Me.IsRoom.Text = "IsRoom"
        '
        'SaveUser
        '
        Me.SaveUser.Location = New System.Drawing.Point(36, 10)
        Me.SaveUser.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveUser.Name = "SaveUser"
        Me.SaveUser.Size = New System.Drawing.Size(46, 13)
        Me.SaveUser.TabIndex = 2
        Me.SaveUser.Text = "SaveUser"
        '
        'SaveTime
        '
        Me.SaveTime.Location = New System.Drawing.Point(139, 10)
        Me.SaveTime.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveTime.Name = "SaveTime"
        Me.SaveTime.Size = New System.Drawing.Size(46, 13)
        Me.SaveTime.TabIndex = 0
        Me.SaveTime.Text = "SaveTime"
        '
        'SaveDate
        '
        Me.SaveDate.Location = New System.Drawing.Point(87, 10)
        Me.SaveDate.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveDate.Name = "SaveDate"
        Me.SaveDate.Size = New System.Drawing.Size(47, 13)
        Me.SaveDate.TabIndex = 1
        Me.SaveDate.Text = "SaveDate"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(787, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 3
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(838, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 2
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(889, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 1
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف (F11)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(940, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "تخزين (F10)"
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(993, 144)
        Me.SidePanelTop.TabIndex = 3
        Me.SidePanelTop.Text = "SidePanelTop"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.RoomStatus)
        Me.GroupControl1.Controls.Add(Me.ItemID)
        Me.GroupControl1.Controls.Add(Me.RoomType)
        Me.GroupControl1.Controls.Add(Me.RoomCount)
        Me.GroupControl1.Controls.Add(Me.LabelControl100)
        Me.GroupControl1.Controls.Add(Me.ItemAlwasf)
        Me.GroupControl1.Controls.Add(Me.LabelControl8)
        Me.GroupControl1.Controls.Add(Me.ItemNo)
        Me.GroupControl1.Controls.Add(Me.LabelItemSarJ)
        Me.GroupControl1.Controls.Add(Me.ItemSarJ)
        Me.GroupControl1.Controls.Add(Me.LabelItemSar)
        Me.GroupControl1.Controls.Add(Me.ItemSar)
        Me.GroupControl1.Controls.Add(Me.LabelControl6)
        Me.GroupControl1.Controls.Add(Me.RoomFloor)
        Me.GroupControl1.Controls.Add(Me.LabelControl9)
        Me.GroupControl1.Controls.Add(Me.ItemAltasnef)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Controls.Add(Me.ItemGroup)
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.HideItem)
        Me.GroupControl1.Controls.Add(Me.LabelControl5)
        Me.GroupControl1.Controls.Add(Me.ItemNote)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.ItemName)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl1.Location = New System.Drawing.Point(-30, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(1023, 143)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات الغرفـة"
        '
        'RoomStatus
        '
        Me.RoomStatus.EditValue = "كل الحالات"
        Me.RoomStatus.EnterMoveNextControl = True
        Me.RoomStatus.Location = New System.Drawing.Point(311, 111)
        Me.RoomStatus.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.RoomStatus.Name = "RoomStatus"
        Me.RoomStatus.Properties.Appearance.Options.UseTextOptions = True
        Me.RoomStatus.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RoomStatus.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RoomStatus.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RoomStatus.Properties.Items.AddRange(New Object() {"كل الحالات", "متـاحـة", "حجز مبدئي", "محـجـوزة", "قيد التنظيف", "تحت الصيانة", "خارج الخدمة"})
        Me.RoomStatus.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.RoomStatus.Size = New System.Drawing.Size(78, 22)
        Me.RoomStatus.TabIndex = 24
        Me.RoomStatus.Tag = "index"
        Me.RoomStatus.Visible = False
        '
        'ItemID
        '
        Me.ItemID.EnterMoveNextControl = True
        Me.ItemID.Location = New System.Drawing.Point(890, 30)
        Me.ItemID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Tag = "CLEAR"
        Me.ItemID.Properties.ReadOnly = True
        Me.ItemID.Size = New System.Drawing.Size(63, 22)
        Me.ItemID.TabIndex = 1
        Me.ItemID.ToolTip = "رقم الصنف"
        '
        'RoomType
        '
        Me.RoomType.EditValue = "غرفة مفردة (Single Item)"
        Me.RoomType.EnterMoveNextControl = True
        Me.RoomType.Location = New System.Drawing.Point(389, 111)
        Me.RoomType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.RoomType.Name = "RoomType"
        Me.RoomType.Properties.Appearance.Options.UseTextOptions = True
        Me.RoomType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RoomType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RoomType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RoomType.Properties.Items.AddRange(New Object() {"غرفة مفردة (Single Item)", "غرفة زوجية(Double Item)", "غرفة مزدوجة (Twin Item)", "غرفة ثلاثية (Triple Item)", "غرفة رباعية (Quad Item)", "غرفة عائلية (Family Item)", "جناح خاص (Suite)", "غرفة ديلوكس (Deluxe Item)", "غرفة استوديو (Studio Item)", "غرف ذوي الاحتياجات الخاصة (Accessible Item)", "غرفة مطلة على البحر/المدينة (Sea View / City View)"})
        Me.RoomType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.RoomType.Size = New System.Drawing.Size(564, 22)
        Me.RoomType.TabIndex = 19
        Me.RoomType.Tag = "index"
        '
        'RoomCount
        '
        Me.RoomCount.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.RoomCount.EnterMoveNextControl = True
        Me.RoomCount.Location = New System.Drawing.Point(474, 57)
        Me.RoomCount.Name = "RoomCount"
        Me.RoomCount.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RoomCount.Properties.DisplayFormat.FormatString = "d"
        Me.RoomCount.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.RoomCount.Properties.MaskSettings.Set("mask", "d")
        Me.RoomCount.Properties.MaxValue = New Decimal(New Integer() {10, 0, 0, 0})
        Me.RoomCount.Properties.UseMaskAsDisplayFormat = True
        Me.RoomCount.Size = New System.Drawing.Size(39, 22)
        Me.RoomCount.TabIndex = 10
        Me.RoomCount.ToolTip = "التقريب"
        '
        'LabelControl100
        '
        Me.LabelControl100.Location = New System.Drawing.Point(518, 62)
        Me.LabelControl100.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl100.Name = "LabelControl100"
        Me.LabelControl100.Size = New System.Drawing.Size(59, 13)
        Me.LabelControl100.TabIndex = 9
        Me.LabelControl100.Text = "سعة الغرفة :"
        '
        'ItemAlwasf
        '
        Me.ItemAlwasf.EditValue = ""
        Me.ItemAlwasf.EnterMoveNextControl = True
        Me.ItemAlwasf.Location = New System.Drawing.Point(36, 30)
        Me.ItemAlwasf.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemAlwasf.Name = "ItemAlwasf"
        Me.ItemAlwasf.Tag = "CLEAR"
        Me.ItemAlwasf.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemAlwasf.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemAlwasf.Size = New System.Drawing.Size(274, 49)
        Me.ItemAlwasf.TabIndex = 21
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(315, 35)
        Me.LabelControl8.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(67, 13)
        Me.LabelControl8.TabIndex = 20
        Me.LabelControl8.Text = "الـوصــــــــــــف :"
        '
        'ItemNo
        '
        Me.ItemNo.EnterMoveNextControl = True
        Me.ItemNo.Location = New System.Drawing.Point(783, 30)
        Me.ItemNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemNo.Name = "ItemNo"
        Me.ItemNo.Tag = "CLEAR"
        Me.ItemNo.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemNo.Size = New System.Drawing.Size(106, 22)
        Me.ItemNo.TabIndex = 2
        Me.ItemNo.TabStop = False
        Me.ItemNo.ToolTip = "رقم الغرفة"
        '
        'LabelItemSarJ
        '
        Me.LabelItemSarJ.Location = New System.Drawing.Point(518, 89)
        Me.LabelItemSarJ.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelItemSarJ.Name = "LabelItemSarJ"
        Me.LabelItemSarJ.Size = New System.Drawing.Size(63, 13)
        Me.LabelItemSarJ.TabIndex = 16
        Me.LabelItemSarJ.Text = "السعر الثاني :"
        '
        'ItemSarJ
        '
        Me.ItemSarJ.EnterMoveNextControl = True
        Me.ItemSarJ.Location = New System.Drawing.Point(389, 84)
        Me.ItemSarJ.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemSarJ.Name = "ItemSarJ"
        Me.ItemSarJ.Tag = "CLEAR"
        Me.ItemSarJ.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemSarJ.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemSarJ.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemSarJ.Size = New System.Drawing.Size(124, 22)
        Me.ItemSarJ.TabIndex = 17
        '
        'LabelItemSar
        '
        Me.LabelItemSar.Location = New System.Drawing.Point(719, 89)
        Me.LabelItemSar.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelItemSar.Name = "LabelItemSar"
        Me.LabelItemSar.Size = New System.Drawing.Size(59, 13)
        Me.LabelItemSar.TabIndex = 14
        Me.LabelItemSar.Text = "السعر الأول :"
        '
        'ItemSar
        '
        Me.ItemSar.EnterMoveNextControl = True
        Me.ItemSar.Location = New System.Drawing.Point(585, 84)
        Me.ItemSar.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemSar.Name = "ItemSar"
        Me.ItemSar.Tag = "CLEAR"
        Me.ItemSar.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemSar.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemSar.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemSar.Size = New System.Drawing.Size(130, 22)
        Me.ItemSar.TabIndex = 15
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(959, 116)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl6.TabIndex = 18
        Me.LabelControl6.Text = "نوع الغرفة :"
        '
        'RoomFloor
        '
        Me.RoomFloor.EnterMoveNextControl = True
        Me.RoomFloor.Location = New System.Drawing.Point(783, 84)
        Me.RoomFloor.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.RoomFloor.Name = "RoomFloor"
        Me.RoomFloor.Tag = "CLEAR"
        Me.RoomFloor.Properties.Appearance.Options.UseTextOptions = True
        Me.RoomFloor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RoomFloor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RoomFloor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RoomFloor.Size = New System.Drawing.Size(170, 22)
        Me.RoomFloor.TabIndex = 13
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(959, 89)
        Me.LabelControl9.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(43, 13)
        Me.LabelControl9.TabIndex = 12
        Me.LabelControl9.Text = "الـطـابـق :"
        '
        'ItemAltasnef
        '
        Me.ItemAltasnef.EnterMoveNextControl = True
        Me.ItemAltasnef.Location = New System.Drawing.Point(585, 57)
        Me.ItemAltasnef.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemAltasnef.Name = "ItemAltasnef"
        Me.ItemAltasnef.Tag = "CLEAR"
        Me.ItemAltasnef.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemAltasnef.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemAltasnef.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemAltasnef.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemAltasnef.Size = New System.Drawing.Size(130, 22)
        Me.ItemAltasnef.TabIndex = 8
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(719, 62)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(57, 13)
        Me.LabelControl7.TabIndex = 7
        Me.LabelControl7.Text = "التـصـنـيــف :"
        '
        'ItemGroup
        '
        Me.ItemGroup.EnterMoveNextControl = True
        Me.ItemGroup.Location = New System.Drawing.Point(783, 57)
        Me.ItemGroup.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemGroup.Name = "ItemGroup"
        Me.ItemGroup.Tag = "CLEAR"
        Me.ItemGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemGroup.Size = New System.Drawing.Size(170, 22)
        Me.ItemGroup.TabIndex = 6
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(959, 62)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(49, 13)
        Me.LabelControl3.TabIndex = 5
        Me.LabelControl3.Text = "المجموعة :"
        '
        'HideItem
        '
        Me.HideItem.EnterMoveNextControl = True
        Me.HideItem.Location = New System.Drawing.Point(389, 56)
        Me.HideItem.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.HideItem.Name = "HideItem"
        Me.HideItem.Properties.AutoWidth = True
        Me.HideItem.Properties.OffText = "إخـفـاء"
        Me.HideItem.Properties.OnText = "إخـفـاء"
        Me.HideItem.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HideItem.Size = New System.Drawing.Size(84, 24)
        Me.HideItem.TabIndex = 11
        Me.HideItem.TabStop = False
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(315, 89)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl5.TabIndex = 22
        Me.LabelControl5.Text = "بيانات إضافية :"
        '
        'ItemNote
        '
        Me.ItemNote.EnterMoveNextControl = True
        Me.ItemNote.Location = New System.Drawing.Point(36, 84)
        Me.ItemNote.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemNote.Name = "ItemNote"
        Me.ItemNote.Tag = "CLEAR"
        Me.ItemNote.Properties.Appearance.Options.UseFont = True
        Me.ItemNote.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ItemNote.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ItemNote.Size = New System.Drawing.Size(274, 49)
        Me.ItemNote.TabIndex = 23
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(959, 35)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(56, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "رقم الغرفـة :"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(719, 35)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(58, 13)
        Me.LabelControl2.TabIndex = 3
        Me.LabelControl2.Text = "اسم الغرفـة :"
        '
        'ItemName
        '
        Me.ItemName.EnterMoveNextControl = True
        Me.ItemName.Location = New System.Drawing.Point(389, 30)
        Me.ItemName.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Size = New System.Drawing.Size(326, 22)
        Me.ItemName.TabIndex = 4
        Me.ItemName.Tag = "*"
        '
        'ItemCurrID
        '
        Me.ItemCurrID.Location = New System.Drawing.Point(36, 25)
        Me.ItemCurrID.Name = "ItemCurrID"
        Me.ItemCurrID.Size = New System.Drawing.Size(55, 13)
        Me.ItemCurrID.TabIndex = 11
        Me.ItemCurrID.Text = "ItemCurrID"
        Me.ItemCurrID.Visible = False
        '
        'FrmRoom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(993, 620)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "ItemID"
        Me.SaveStatus.RecordNumberControlName = "ItemNo"
        Me.SaveStatus.RecordTitleControlName = "ItemName"
        Me.SaveStatus.TrackedInputControlNames = "ItemNo;ItemName;ItemGroup;ItemAltasnef;RoomFloor;RoomType;RoomCount;RoomStatus;Ite" &
    "mSar;ItemSarJ;HideItem;ItemAlwasf;ItemNote"
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmRoom"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "إدارة الغرف"
        Me.Text = "شاشة الغرف"
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.RoomStatus.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoomType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoomCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemAlwasf.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemSarJ.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemSar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoomFloor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemAltasnef.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HideItem.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
