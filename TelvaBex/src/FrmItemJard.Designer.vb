Partial Class FrmItemJard
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ClassificationEditor = New TelvaBex.VelratoDocumentClassificationEditor()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmItemJard))
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GarmetraAmalHarakaType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl56 = New DevExpress.XtraEditors.LabelControl()
        Me.QaidID = New DevExpress.XtraEditors.TextEdit()
        Me.GarmetraAmalState = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl37 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalID = New DevExpress.XtraEditors.TextEdit()
        Me.GarmetraAmalName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SearchedItemID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCost = New DevExpress.XtraEditors.TextEdit()
        Me.Grp2 = New DevExpress.XtraEditors.GroupControl()
        Me.StoreMelsavelHajez = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupSlahiaDate = New DevExpress.XtraEditors.GroupControl()
        Me.BtnSearchSlahiaDate = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.SlahiaDate = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.Kmia = New DevExpress.XtraEditors.TextEdit()
        Me.UnitKmia = New DevExpress.XtraEditors.TextEdit()
        Me.UnitID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl36 = New DevExpress.XtraEditors.LabelControl()
        Me.UnitName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.AljardQema = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.KmiaType = New DevExpress.XtraEditors.TextEdit()
        Me.Zyada = New DevExpress.XtraEditors.TextEdit()
        Me.StoreMelsavel = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.JardCost = New DevExpress.XtraEditors.TextEdit()
        Me.Ajez = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraKmia = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnSearchItem = New DevExpress.XtraEditors.SimpleButton()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.TxtItemBarcode = New DevExpress.XtraEditors.TextEdit()
        Me.ItemName = New DevExpress.XtraEditors.ButtonEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colQaidID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSlahiaDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaJard = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAjez = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colZyada = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDelete = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnImageEditDelete = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.ShiftID = New DevExpress.XtraEditors.LabelControl()
        Me.KmiaJard = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentID = New DevExpress.XtraEditors.LabelControl()
        Me.QaidNote = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentWait = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentType = New DevExpress.XtraEditors.LabelControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.SaveTime = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.SidePanelFill = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.FatoraGridNote = New DevExpress.XtraEditors.MemoEdit()
        Me.LblTitel = New DevExpress.XtraEditors.LabelControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GarmetraAmalHarakaType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchedItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FatoraID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grp2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Grp2.SuspendLayout()
        CType(Me.StoreMelsavelHajez.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupSlahiaDate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupSlahiaDate.SuspendLayout()
        CType(Me.SlahiaDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Kmia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitKmia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AljardQema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KmiaType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Zyada.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreMelsavel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.JardCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Ajez.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FatoraKmia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtItemBarcode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BtnImageEditDelete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        Me.SidePanelFill.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.FatoraGridNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'SidePanelTop
        '
        Me.SidePanelTop.BorderThickness = 0
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Right
        Me.SidePanelTop.Location = New System.Drawing.Point(682, 23)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(273, 528)
        Me.SidePanelTop.TabIndex = 7
        Me.SidePanelTop.TabStop = False
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GarmetraAmalHarakaType)
        Me.GroupControl1.Controls.Add(Me.LabelControl56)
        Me.GroupControl1.Controls.Add(Me.QaidID)
        Me.GroupControl1.Controls.Add(Me.GarmetraAmalState)
        Me.GroupControl1.Controls.Add(Me.LabelControl37)
        Me.GroupControl1.Controls.Add(Me.GarmetraAmalID)
        Me.GroupControl1.Controls.Add(Me.GarmetraAmalName)
        Me.GroupControl1.Controls.Add(Me.TreeCostID)
        Me.GroupControl1.Controls.Add(Me.TreeCostName)
        Me.GroupControl1.Controls.Add(Me.LabelControl27)
        Me.GroupControl1.Controls.Add(Me.StoreID)
        Me.GroupControl1.Controls.Add(Me.LabelControl16)
        Me.GroupControl1.Controls.Add(Me.StoreName)
        Me.GroupControl1.Controls.Add(Me.SearchedItemID)
        Me.GroupControl1.Controls.Add(Me.LabelControl14)
        Me.GroupControl1.Controls.Add(Me.FatoraID)
        Me.GroupControl1.Controls.Add(Me.LabelControl13)
        Me.GroupControl1.Controls.Add(Me.DocumentDate)
        Me.GroupControl1.Controls.Add(Me.LabelControl12)
        Me.GroupControl1.Controls.Add(Me.ItemCost)
        Me.GroupControl1.Controls.Add(Me.Grp2)
        Me.GroupControl1.Controls.Add(Me.BtnSearchItem)
        Me.GroupControl1.Controls.Add(Me.ItemID)
        Me.GroupControl1.Controls.Add(Me.TxtItemBarcode)
        Me.GroupControl1.Controls.Add(Me.ItemName)
        Me.GroupControl1.Controls.Add(Me.LabelControl5)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(273, 525)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات الـصنف"
        '
        'GarmetraAmalHarakaType
        '
        Me.GarmetraAmalHarakaType.EnterMoveNextControl = True
        Me.GarmetraAmalHarakaType.Location = New System.Drawing.Point(9, 229)
        Me.GarmetraAmalHarakaType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GarmetraAmalHarakaType.Name = "GarmetraAmalHarakaType"
        Me.GarmetraAmalHarakaType.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalHarakaType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalHarakaType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalHarakaType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GarmetraAmalHarakaType.Properties.Items.AddRange(New Object() {"صرف مواد مباشرة", "تحميل عمل مباشر", "تكاليف صنع إضافية", "رصيد أول المدة"})
        Me.GarmetraAmalHarakaType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.GarmetraAmalHarakaType.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GarmetraAmalHarakaType.Size = New System.Drawing.Size(172, 22)
        Me.GarmetraAmalHarakaType.TabIndex = 9
        Me.GarmetraAmalHarakaType.Tag = "index"
        '
        'LabelControl56
        '
        Me.LabelControl56.Location = New System.Drawing.Point(187, 234)
        Me.LabelControl56.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl56.Name = "LabelControl56"
        Me.LabelControl56.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl56.TabIndex = 176
        Me.LabelControl56.Text = "نوع الحركة :"
        '
        'QaidID
        '
        Me.QaidID.Location = New System.Drawing.Point(9, 28)
        Me.QaidID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.QaidID.Name = "QaidID"
        Me.QaidID.Properties.Appearance.Options.UseTextOptions = True
        Me.QaidID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QaidID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.QaidID.Properties.ReadOnly = True
        Me.QaidID.Size = New System.Drawing.Size(72, 22)
        Me.QaidID.TabIndex = 1
        Me.QaidID.TabStop = False
        Me.QaidID.Tag = "SkipDirtyEvent"
        Me.QaidID.ToolTip = "رقم القيد"
        '
        'GarmetraAmalState
        '
        Me.GarmetraAmalState.EnterMoveNextControl = True
        Me.GarmetraAmalState.Location = New System.Drawing.Point(157, 203)
        Me.GarmetraAmalState.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalState.Name = "GarmetraAmalState"
        Me.GarmetraAmalState.Properties.ReadOnly = True
        Me.GarmetraAmalState.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalState.TabIndex = 21
        Me.GarmetraAmalState.TabStop = False
        Me.GarmetraAmalState.ToolTip = "رقم العملية"
        Me.GarmetraAmalState.Visible = False
        '
        'LabelControl37
        '
        Me.LabelControl37.Location = New System.Drawing.Point(187, 208)
        Me.LabelControl37.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl37.Name = "LabelControl37"
        Me.LabelControl37.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl37.TabIndex = 19
        Me.LabelControl37.Text = "أمــر الـعمـــل :"
        '
        'GarmetraAmalID
        '
        Me.GarmetraAmalID.EnterMoveNextControl = True
        Me.GarmetraAmalID.Location = New System.Drawing.Point(169, 203)
        Me.GarmetraAmalID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalID.Name = "GarmetraAmalID"
        Me.GarmetraAmalID.Properties.ReadOnly = True
        Me.GarmetraAmalID.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalID.TabIndex = 20
        Me.GarmetraAmalID.TabStop = False
        Me.GarmetraAmalID.ToolTip = "رقم العملية"
        Me.GarmetraAmalID.Visible = False
        '
        'GarmetraAmalName
        '
        Me.GarmetraAmalName.EnterMoveNextControl = True
        Me.GarmetraAmalName.Location = New System.Drawing.Point(9, 203)
        Me.GarmetraAmalName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GarmetraAmalName.Name = "GarmetraAmalName"
        Me.GarmetraAmalName.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.GarmetraAmalName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.GarmetraAmalName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GarmetraAmalName.Size = New System.Drawing.Size(172, 22)
        Me.GarmetraAmalName.TabIndex = 8
        Me.GarmetraAmalName.Tag = ""
        '
        'TreeCostID
        '
        Me.TreeCostID.EnterMoveNextControl = True
        Me.TreeCostID.Location = New System.Drawing.Point(169, 178)
        Me.TreeCostID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID.TabIndex = 17
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.ToolTip = "رقم العملية"
        Me.TreeCostID.Visible = False
        '
        'TreeCostName
        '
        Me.TreeCostName.EnterMoveNextControl = True
        Me.TreeCostName.Location = New System.Drawing.Point(8, 178)
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(173, 22)
        Me.TreeCostName.TabIndex = 7
        Me.TreeCostName.TabStop = False
        Me.TreeCostName.Tag = "*"
        '
        'LabelControl27
        '
        Me.LabelControl27.Location = New System.Drawing.Point(187, 183)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl27.TabIndex = 16
        Me.LabelControl27.Text = "مركز التكلفة :"
        '
        'StoreID
        '
        Me.StoreID.Location = New System.Drawing.Point(169, 154)
        Me.StoreID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Properties.ReadOnly = True
        Me.StoreID.Size = New System.Drawing.Size(12, 22)
        Me.StoreID.TabIndex = 14
        Me.StoreID.TabStop = False
        Me.StoreID.Visible = False
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(187, 160)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl16.TabIndex = 13
        Me.LabelControl16.Text = "المخزن :"
        '
        'StoreName
        '
        Me.StoreName.Location = New System.Drawing.Point(8, 154)
        Me.StoreName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.StoreName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.StoreName.Size = New System.Drawing.Size(173, 22)
        Me.StoreName.TabIndex = 6
        '
        'SearchedItemID
        '
        Me.SearchedItemID.Location = New System.Drawing.Point(83, 53)
        Me.SearchedItemID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SearchedItemID.Name = "SearchedItemID"
        Me.SearchedItemID.Properties.Appearance.Options.UseTextOptions = True
        Me.SearchedItemID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SearchedItemID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SearchedItemID.Size = New System.Drawing.Size(98, 22)
        Me.SearchedItemID.TabIndex = 2
        Me.SearchedItemID.TabStop = False
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(187, 58)
        Me.LabelControl14.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(58, 13)
        Me.LabelControl14.TabIndex = 3
        Me.LabelControl14.Text = "رقم الصنف :"
        '
        'FatoraID
        '
        Me.FatoraID.Location = New System.Drawing.Point(83, 28)
        Me.FatoraID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.FatoraID.Name = "FatoraID"
        Me.FatoraID.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FatoraID.Properties.ReadOnly = True
        Me.FatoraID.Size = New System.Drawing.Size(98, 22)
        Me.FatoraID.TabIndex = 0
        Me.FatoraID.TabStop = False
        Me.FatoraID.Tag = "SkipDirtyEvent"
        Me.FatoraID.ToolTip = "رقم العملية"
        '
        'LabelControl13
        '
        Me.LabelControl13.Location = New System.Drawing.Point(187, 33)
        Me.LabelControl13.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl13.TabIndex = 0
        Me.LabelControl13.Text = "رقم الفاتورة :"
        '
        'DocumentDate
        '
        Me.DocumentDate.EditValue = Nothing
        Me.DocumentDate.Location = New System.Drawing.Point(83, 129)
        Me.DocumentDate.Name = "DocumentDate"
        Me.DocumentDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.DocumentDate.Properties.Appearance.Options.UseFont = True
        Me.DocumentDate.Properties.Appearance.Options.UseTextOptions = True
        Me.DocumentDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocumentDate.Properties.DisplayFormat.FormatString = "dd/MM/yyyy"
        Me.DocumentDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocumentDate.Properties.EditFormat.FormatString = "dd/MM/yyyy"
        Me.DocumentDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocumentDate.Properties.Mask.EditMask = "dd/MM/yyyy"
        Me.DocumentDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.DocumentDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DocumentDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DocumentDate.Size = New System.Drawing.Size(98, 22)
        Me.DocumentDate.TabIndex = 5
        Me.DocumentDate.TabStop = True
        '
        'LabelControl12
        '
        Me.LabelControl12.Location = New System.Drawing.Point(187, 134)
        Me.LabelControl12.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(36, 13)
        Me.LabelControl12.TabIndex = 11
        Me.LabelControl12.Text = "التاريخ :"
        '
        'ItemCost
        '
        Me.ItemCost.Location = New System.Drawing.Point(169, 104)
        Me.ItemCost.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ItemCost.Name = "ItemCost"
        Me.ItemCost.Properties.ReadOnly = True
        Me.ItemCost.Size = New System.Drawing.Size(12, 22)
        Me.ItemCost.TabIndex = 8
        Me.ItemCost.TabStop = False
        Me.ItemCost.Tag = "SkipDirtyEvent"
        Me.ItemCost.Visible = False
        '
        'Grp2
        '
        Me.Grp2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
        Me.Grp2.Controls.Add(Me.StoreMelsavelHajez)
        Me.Grp2.Controls.Add(Me.LabelControl17)
        Me.Grp2.Controls.Add(Me.GroupSlahiaDate)
        Me.Grp2.Controls.Add(Me.Kmia)
        Me.Grp2.Controls.Add(Me.UnitKmia)
        Me.Grp2.Controls.Add(Me.UnitID)
        Me.Grp2.Controls.Add(Me.LabelControl36)
        Me.Grp2.Controls.Add(Me.UnitName)
        Me.Grp2.Controls.Add(Me.AljardQema)
        Me.Grp2.Controls.Add(Me.LabelControl9)
        Me.Grp2.Controls.Add(Me.LabelControl3)
        Me.Grp2.Controls.Add(Me.KmiaType)
        Me.Grp2.Controls.Add(Me.Zyada)
        Me.Grp2.Controls.Add(Me.StoreMelsavel)
        Me.Grp2.Controls.Add(Me.LabelControl11)
        Me.Grp2.Controls.Add(Me.LabelControl4)
        Me.Grp2.Controls.Add(Me.JardCost)
        Me.Grp2.Controls.Add(Me.Ajez)
        Me.Grp2.Controls.Add(Me.LabelControl6)
        Me.Grp2.Controls.Add(Me.LabelControl10)
        Me.Grp2.Controls.Add(Me.FatoraKmia)
        Me.Grp2.Controls.Add(Me.LabelControl8)
        Me.Grp2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Grp2.Location = New System.Drawing.Point(2, 252)
        Me.Grp2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Grp2.Name = "Grp2"
        Me.Grp2.Size = New System.Drawing.Size(269, 271)
        Me.Grp2.TabIndex = 23
        Me.Grp2.Text = "بيـانات الـجـرد"
        '
        'StoreMelsavelHajez
        '
        Me.StoreMelsavelHajez.EnterMoveNextControl = True
        Me.StoreMelsavelHajez.Location = New System.Drawing.Point(6, 108)
        Me.StoreMelsavelHajez.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.StoreMelsavelHajez.Name = "StoreMelsavelHajez"
        Me.StoreMelsavelHajez.Properties.Appearance.Options.UseFont = True
        Me.StoreMelsavelHajez.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreMelsavelHajez.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreMelsavelHajez.Properties.ReadOnly = True
        Me.StoreMelsavelHajez.Size = New System.Drawing.Size(155, 22)
        Me.StoreMelsavelHajez.TabIndex = 4
        Me.StoreMelsavelHajez.TabStop = False
        '
        'LabelControl17
        '
        Me.LabelControl17.Location = New System.Drawing.Point(167, 113)
        Me.LabelControl17.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(77, 13)
        Me.LabelControl17.TabIndex = 9
        Me.LabelControl17.Text = "الرصيد المحجوز :"
        '
        'GroupSlahiaDate
        '
        Me.GroupSlahiaDate.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupSlahiaDate.Controls.Add(Me.BtnSearchSlahiaDate)
        Me.GroupSlahiaDate.Controls.Add(Me.LabelControl15)
        Me.GroupSlahiaDate.Controls.Add(Me.SlahiaDate)
        Me.GroupSlahiaDate.Location = New System.Drawing.Point(3, 239)
        Me.GroupSlahiaDate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupSlahiaDate.Name = "GroupSlahiaDate"
        Me.GroupSlahiaDate.ShowCaption = False
        Me.GroupSlahiaDate.Size = New System.Drawing.Size(265, 28)
        Me.GroupSlahiaDate.TabIndex = 21
        Me.GroupSlahiaDate.Visible = False
        '
        'BtnSearchSlahiaDate
        '
        Me.BtnSearchSlahiaDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSearchSlahiaDate.Appearance.Options.UseFont = True
        Me.BtnSearchSlahiaDate.ImageOptions.Image = CType(resources.GetObject("BtnSearchSlahiaDate.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSearchSlahiaDate.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnSearchSlahiaDate.Location = New System.Drawing.Point(3, 4)
        Me.BtnSearchSlahiaDate.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnSearchSlahiaDate.Name = "BtnSearchSlahiaDate"
        Me.BtnSearchSlahiaDate.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearchSlahiaDate.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnSearchSlahiaDate.Size = New System.Drawing.Size(22, 20)
        Me.BtnSearchSlahiaDate.TabIndex = 2
        Me.BtnSearchSlahiaDate.TabStop = False
        Me.BtnSearchSlahiaDate.ToolTip = "البحث عـن تاريخ صلاحية صنـف"
        '
        'LabelControl15
        '
        Me.LabelControl15.Location = New System.Drawing.Point(163, 8)
        Me.LabelControl15.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(47, 13)
        Me.LabelControl15.TabIndex = 0
        Me.LabelControl15.Text = "الصلاحية :"
        '
        'SlahiaDate
        '
        Me.SlahiaDate.EnterMoveNextControl = True
        Me.SlahiaDate.Location = New System.Drawing.Point(26, 3)
        Me.SlahiaDate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SlahiaDate.Name = "SlahiaDate"
        Me.SlahiaDate.Properties.Appearance.Options.UseTextOptions = True
        Me.SlahiaDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SlahiaDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SlahiaDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.SlahiaDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SlahiaDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SlahiaDate.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SlahiaDate.Size = New System.Drawing.Size(132, 22)
        Me.SlahiaDate.TabIndex = 0
        Me.SlahiaDate.Tag = ""
        '
        'Kmia
        '
        Me.Kmia.Location = New System.Drawing.Point(6, 54)
        Me.Kmia.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.Kmia.Name = "Kmia"
        Me.Kmia.Properties.ReadOnly = True
        Me.Kmia.Size = New System.Drawing.Size(77, 22)
        Me.Kmia.TabIndex = 2
        Me.Kmia.TabStop = False
        Me.Kmia.Tag = ""
        Me.Kmia.ToolTip = "الكمية بالوحدة الإفتراضية"
        '
        'UnitKmia
        '
        Me.UnitKmia.Location = New System.Drawing.Point(134, 28)
        Me.UnitKmia.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.UnitKmia.Name = "UnitKmia"
        Me.UnitKmia.Properties.ReadOnly = True
        Me.UnitKmia.Size = New System.Drawing.Size(12, 22)
        Me.UnitKmia.TabIndex = 2
        Me.UnitKmia.TabStop = False
        Me.UnitKmia.Tag = "SkipDirtyEvent"
        Me.UnitKmia.Visible = False
        '
        'UnitID
        '
        Me.UnitID.Location = New System.Drawing.Point(149, 28)
        Me.UnitID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.UnitID.Name = "UnitID"
        Me.UnitID.Properties.ReadOnly = True
        Me.UnitID.Size = New System.Drawing.Size(12, 22)
        Me.UnitID.TabIndex = 1
        Me.UnitID.TabStop = False
        Me.UnitID.Tag = "SkipDirtyEvent"
        Me.UnitID.Visible = False
        '
        'LabelControl36
        '
        Me.LabelControl36.Location = New System.Drawing.Point(167, 33)
        Me.LabelControl36.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl36.Name = "LabelControl36"
        Me.LabelControl36.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl36.TabIndex = 0
        Me.LabelControl36.Text = "الوحدة :"
        '
        'UnitName
        '
        Me.UnitName.EnterMoveNextControl = True
        Me.UnitName.Location = New System.Drawing.Point(6, 28)
        Me.UnitName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.UnitName.Name = "UnitName"
        Me.UnitName.Properties.Appearance.Options.UseTextOptions = True
        Me.UnitName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UnitName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UnitName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.UnitName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.UnitName.Size = New System.Drawing.Size(155, 22)
        Me.UnitName.TabIndex = 0
        Me.UnitName.Tag = "SkipDirtyEvent"
        '
        'AljardQema
        '
        Me.AljardQema.EnterMoveNextControl = True
        Me.AljardQema.Location = New System.Drawing.Point(6, 213)
        Me.AljardQema.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AljardQema.Name = "AljardQema"
        Me.AljardQema.Properties.Appearance.Options.UseFont = True
        Me.AljardQema.Properties.Appearance.Options.UseTextOptions = True
        Me.AljardQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AljardQema.Properties.ReadOnly = True
        Me.AljardQema.Size = New System.Drawing.Size(155, 22)
        Me.AljardQema.TabIndex = 9
        Me.AljardQema.TabStop = False
        Me.AljardQema.Tag = "Sum"
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(167, 218)
        Me.LabelControl9.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(56, 13)
        Me.LabelControl9.TabIndex = 19
        Me.LabelControl9.Text = "قيمة الجـرد :"
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Options.UseFont = True
        Me.LabelControl3.Location = New System.Drawing.Point(167, 164)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl3.TabIndex = 15
        Me.LabelControl3.Text = "نوع الكمية :"
        '
        'KmiaType
        '
        Me.KmiaType.Enabled = False
        Me.KmiaType.EnterMoveNextControl = True
        Me.KmiaType.Location = New System.Drawing.Point(85, 159)
        Me.KmiaType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.KmiaType.Name = "KmiaType"
        Me.KmiaType.Properties.Appearance.Options.UseFont = True
        Me.KmiaType.Properties.Appearance.Options.UseTextOptions = True
        Me.KmiaType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.KmiaType.Properties.ReadOnly = True
        Me.KmiaType.Size = New System.Drawing.Size(76, 22)
        Me.KmiaType.TabIndex = 7
        Me.KmiaType.TabStop = False
        '
        'Zyada
        '
        Me.Zyada.Enabled = False
        Me.Zyada.EnterMoveNextControl = True
        Me.Zyada.Location = New System.Drawing.Point(103, 132)
        Me.Zyada.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Zyada.Name = "Zyada"
        Me.Zyada.Properties.Appearance.Options.UseFont = True
        Me.Zyada.Properties.Appearance.Options.UseTextOptions = True
        Me.Zyada.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Zyada.Properties.ReadOnly = True
        Me.Zyada.Size = New System.Drawing.Size(58, 22)
        Me.Zyada.TabIndex = 5
        Me.Zyada.TabStop = False
        '
        'StoreMelsavel
        '
        Me.StoreMelsavel.EnterMoveNextControl = True
        Me.StoreMelsavel.Location = New System.Drawing.Point(6, 82)
        Me.StoreMelsavel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.StoreMelsavel.Name = "StoreMelsavel"
        Me.StoreMelsavel.Properties.Appearance.Options.UseFont = True
        Me.StoreMelsavel.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreMelsavel.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreMelsavel.Properties.ReadOnly = True
        Me.StoreMelsavel.Size = New System.Drawing.Size(155, 22)
        Me.StoreMelsavel.TabIndex = 3
        Me.StoreMelsavel.TabStop = False
        '
        'LabelControl11
        '
        Me.LabelControl11.Appearance.Options.UseFont = True
        Me.LabelControl11.Location = New System.Drawing.Point(167, 137)
        Me.LabelControl11.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(33, 13)
        Me.LabelControl11.TabIndex = 11
        Me.LabelControl11.Text = "زيـادة :"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(167, 87)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(71, 13)
        Me.LabelControl4.TabIndex = 7
        Me.LabelControl4.Text = "رصـيد الصـنف :"
        '
        'JardCost
        '
        Me.JardCost.EnterMoveNextControl = True
        Me.JardCost.Location = New System.Drawing.Point(6, 187)
        Me.JardCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.JardCost.Name = "JardCost"
        Me.JardCost.Properties.Appearance.Options.UseFont = True
        Me.JardCost.Properties.Appearance.Options.UseTextOptions = True
        Me.JardCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.JardCost.Properties.ReadOnly = True
        Me.JardCost.Size = New System.Drawing.Size(155, 22)
        Me.JardCost.TabIndex = 8
        Me.JardCost.TabStop = False
        Me.JardCost.Tag = "Sar"
        '
        'Ajez
        '
        Me.Ajez.Enabled = False
        Me.Ajez.EnterMoveNextControl = True
        Me.Ajez.Location = New System.Drawing.Point(6, 132)
        Me.Ajez.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Ajez.Name = "Ajez"
        Me.Ajez.Properties.Appearance.Options.UseFont = True
        Me.Ajez.Properties.Appearance.Options.UseTextOptions = True
        Me.Ajez.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Ajez.Properties.ReadOnly = True
        Me.Ajez.Size = New System.Drawing.Size(58, 22)
        Me.Ajez.TabIndex = 6
        Me.Ajez.TabStop = False
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(167, 192)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(93, 13)
        Me.LabelControl6.TabIndex = 17
        Me.LabelControl6.Text = "سعر تكلفـة الصنف :"
        '
        'LabelControl10
        '
        Me.LabelControl10.Appearance.Options.UseFont = True
        Me.LabelControl10.Location = New System.Drawing.Point(70, 137)
        Me.LabelControl10.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(27, 13)
        Me.LabelControl10.TabIndex = 13
        Me.LabelControl10.Text = "عـجـز :"
        '
        'FatoraKmia
        '
        Me.FatoraKmia.EnterMoveNextControl = True
        Me.FatoraKmia.Location = New System.Drawing.Point(85, 54)
        Me.FatoraKmia.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FatoraKmia.Name = "FatoraKmia"
        Me.FatoraKmia.Properties.Appearance.Options.UseFont = True
        Me.FatoraKmia.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraKmia.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraKmia.Size = New System.Drawing.Size(76, 22)
        Me.FatoraKmia.TabIndex = 1
        Me.FatoraKmia.Tag = "Aljard"
        '
        'LabelControl8
        '
        Me.LabelControl8.Appearance.Options.UseFont = True
        Me.LabelControl8.Location = New System.Drawing.Point(167, 59)
        Me.LabelControl8.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(54, 13)
        Me.LabelControl8.TabIndex = 4
        Me.LabelControl8.Text = "كمية الجرد :"
        '
        'BtnSearchItem
        '
        Me.BtnSearchItem.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSearchItem.Appearance.Options.UseFont = True
        Me.BtnSearchItem.ImageOptions.Image = CType(resources.GetObject("BtnSearchItem.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnSearchItem.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnSearchItem.Location = New System.Drawing.Point(9, 78)
        Me.BtnSearchItem.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnSearchItem.Name = "BtnSearchItem"
        Me.BtnSearchItem.Visible = False
        Me.BtnSearchItem.TabStop = False
        Me.BtnSearchItem.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearchItem.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnSearchItem.Size = New System.Drawing.Size(20, 18)
        Me.BtnSearchItem.TabIndex = 6
        Me.BtnSearchItem.TabStop = False
        Me.BtnSearchItem.ToolTip = "البحث عـن صنـف"
        '
        'ItemID
        '
        Me.ItemID.EnterMoveNextControl = True
        Me.ItemID.Location = New System.Drawing.Point(135, 104)
        Me.ItemID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemID.Properties.ReadOnly = True
        Me.ItemID.Size = New System.Drawing.Size(46, 22)
        Me.ItemID.TabIndex = 9
        Me.ItemID.TabStop = False
        Me.ItemID.ToolTip = "رقم العملية"
        Me.ItemID.Visible = False
        '
        'TxtItemBarcode
        '
        Me.TxtItemBarcode.EditValue = ""
        Me.TxtItemBarcode.Location = New System.Drawing.Point(8, 77)
        Me.TxtItemBarcode.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtItemBarcode.Name = "TxtItemBarcode"
        Me.TxtItemBarcode.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtItemBarcode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtItemBarcode.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtItemBarcode.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TxtItemBarcode.Size = New System.Drawing.Size(173, 22)
        Me.TxtItemBarcode.TabIndex = 3
        Me.TxtItemBarcode.Tag = ""
        '
        'ItemName
        '
        Me.ItemName.Location = New System.Drawing.Point(8, 104)
        Me.ItemName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ItemName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ItemName.Size = New System.Drawing.Size(173, 22)
        Me.ItemName.TabIndex = 4
        Me.ItemName.Tag = "*"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(187, 109)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl5.TabIndex = 7
        Me.LabelControl5.Text = "اسم الصنف :"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(187, 82)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl1.TabIndex = 5
        Me.LabelControl1.Text = "رقم الباركود :"
        '
        'ToDate
        '
        Me.ToDate.EditValue = Nothing
        Me.ToDate.Location = New System.Drawing.Point(371, 28)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Size = New System.Drawing.Size(97, 22)
        Me.ToDate.TabIndex = 9
        Me.ToDate.TabStop = False
        Me.ToDate.Tag = "CLEAR"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(474, 33)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(48, 13)
        Me.LabelControl2.TabIndex = 8
        Me.LabelControl2.Text = "إلى تاريخ :"
        '
        'FromDate
        '
        Me.FromDate.EditValue = Nothing
        Me.FromDate.Location = New System.Drawing.Point(528, 28)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Size = New System.Drawing.Size(97, 22)
        Me.FromDate.TabIndex = 7
        Me.FromDate.TabStop = False
        Me.FromDate.Tag = "CLEAR"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(631, 33)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl7.TabIndex = 6
        Me.LabelControl7.Text = "من تاريخ :"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 63)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.BtnImageEditDelete})
        Me.GridControl1.Size = New System.Drawing.Size(682, 397)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.ColumnFilterButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.Options.UseTextOptions = True
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridView1.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Empty.Options.UseTextOptions = True
        Me.GridView1.Appearance.Empty.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Empty.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FixedLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.FixedLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FixedLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HorzLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.HorzLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HorzLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridView1.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Preview.Options.UseTextOptions = True
        Me.GridView1.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.RowSeparator.Options.UseTextOptions = True
        Me.GridView1.Appearance.RowSeparator.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.RowSeparator.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.VertLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.VertLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.VertLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridView1.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.EvenRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.EvenRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.EvenRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.FilterPanel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.FilterPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.FilterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseFont = True
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.GroupRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.GroupRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.HeaderPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Lines.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.Lines.Options.UseFont = True
        Me.GridView1.AppearancePrint.Lines.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Lines.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Lines.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.OddRow.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.OddRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.OddRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Preview.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.Preview.Options.UseFont = True
        Me.GridView1.AppearancePrint.Preview.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.AppearancePrint.Row.Options.UseFont = True
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDocumentDate, Me.colFatoraID, Me.colQaidID, Me.colItemID, Me.colItemName, Me.colSlahiaDate, Me.colUnitName, Me.colKmiaJard, Me.colAjez, Me.colZyada, Me.colCost, Me.colKmiaType, Me.colDocumentType, Me.colDelete})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsFind.FindNullPrompt = "ابحث في سطور الجرد..."
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsPrint.PrintSelectedRowsOnly = True
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.ShowFooter = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colDocumentDate
        '
        Me.colDocumentDate.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDate.Caption = "الـتـاريـخ"
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.MinWidth = 17
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.OptionsColumn.AllowEdit = False
        Me.colDocumentDate.OptionsColumn.AllowFocus = False
        Me.colDocumentDate.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentDate.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentDate.OptionsColumn.ReadOnly = True
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 1
        Me.colDocumentDate.Width = 72
        '
        'colFatoraID
        '
        Me.colFatoraID.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.Caption = "رقم الحركة"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.MinWidth = 16
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.OptionsColumn.AllowEdit = False
        Me.colFatoraID.OptionsColumn.AllowFocus = False
        Me.colFatoraID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colFatoraID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colFatoraID.OptionsColumn.ReadOnly = True
        Me.colFatoraID.Visible = True
        Me.colFatoraID.VisibleIndex = 0
        Me.colFatoraID.Width = 78
        '
        'colQaidID
        '
        Me.colQaidID.Caption = "QaidID"
        Me.colQaidID.FieldName = "QaidID"
        Me.colQaidID.Name = "colQaidID"
        Me.colQaidID.OptionsColumn.AllowEdit = False
        Me.colQaidID.OptionsColumn.AllowFocus = False
        Me.colQaidID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colQaidID.OptionsColumn.AllowShowHide = False
        Me.colQaidID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colQaidID.OptionsColumn.ReadOnly = True
        '
        'colItemID
        '
        Me.colItemID.AppearanceCell.Options.UseTextOptions = True
        Me.colItemID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.Caption = "رقم الصنف"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowEdit = False
        Me.colItemID.OptionsColumn.AllowFocus = False
        Me.colItemID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemID.OptionsColumn.ReadOnly = True
        Me.colItemID.Visible = True
        Me.colItemID.VisibleIndex = 2
        '
        'colItemName
        '
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.Caption = "اسـم الـصنف"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.MinWidth = 16
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowEdit = False
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemName.OptionsColumn.ReadOnly = True
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 3
        Me.colItemName.Width = 146
        '
        'colSlahiaDate
        '
        Me.colSlahiaDate.AppearanceCell.Options.UseTextOptions = True
        Me.colSlahiaDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSlahiaDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSlahiaDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colSlahiaDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSlahiaDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSlahiaDate.Caption = "تاريخ الصلاحيـة"
        Me.colSlahiaDate.FieldName = "SlahiaDate"
        Me.colSlahiaDate.MinWidth = 21
        Me.colSlahiaDate.Name = "colSlahiaDate"
        Me.colSlahiaDate.OptionsColumn.AllowEdit = False
        Me.colSlahiaDate.OptionsColumn.AllowFocus = False
        Me.colSlahiaDate.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSlahiaDate.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSlahiaDate.OptionsColumn.ReadOnly = True
        '
        'colUnitName
        '
        Me.colUnitName.AppearanceCell.Options.UseTextOptions = True
        Me.colUnitName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUnitName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.Caption = "الـوحـدة"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.MinWidth = 17
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.OptionsColumn.AllowEdit = False
        Me.colUnitName.OptionsColumn.AllowFocus = False
        Me.colUnitName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitName.OptionsColumn.ReadOnly = True
        Me.colUnitName.Width = 80
        '
        'colKmiaJard
        '
        Me.colKmiaJard.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaJard.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaJard.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaJard.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaJard.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaJard.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaJard.Caption = "كمية الجرد"
        Me.colKmiaJard.FieldName = "KmiaJard"
        Me.colKmiaJard.Name = "colKmiaJard"
        Me.colKmiaJard.OptionsColumn.AllowEdit = False
        Me.colKmiaJard.OptionsColumn.AllowFocus = False
        Me.colKmiaJard.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmiaJard.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmiaJard.OptionsColumn.ReadOnly = True
        Me.colKmiaJard.Visible = True
        Me.colKmiaJard.VisibleIndex = 4
        '
        'colAjez
        '
        Me.colAjez.AppearanceCell.Options.UseTextOptions = True
        Me.colAjez.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAjez.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAjez.AppearanceHeader.Options.UseTextOptions = True
        Me.colAjez.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAjez.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAjez.Caption = "عجز"
        Me.colAjez.FieldName = "KmiaPay"
        Me.colAjez.MinWidth = 17
        Me.colAjez.Name = "colAjez"
        Me.colAjez.OptionsColumn.AllowEdit = False
        Me.colAjez.OptionsColumn.AllowFocus = False
        Me.colAjez.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAjez.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAjez.OptionsColumn.ReadOnly = True
        Me.colAjez.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.[Sum], "KmiaPay", "{0:0.###}")})
        Me.colAjez.Visible = True
        Me.colAjez.VisibleIndex = 5
        Me.colAjez.Width = 62
        '
        'colZyada
        '
        Me.colZyada.AppearanceCell.Options.UseTextOptions = True
        Me.colZyada.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colZyada.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colZyada.AppearanceHeader.Options.UseTextOptions = True
        Me.colZyada.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colZyada.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colZyada.Caption = "زيادة"
        Me.colZyada.FieldName = "KmiaShra"
        Me.colZyada.MinWidth = 17
        Me.colZyada.Name = "colZyada"
        Me.colZyada.OptionsColumn.AllowEdit = False
        Me.colZyada.OptionsColumn.AllowFocus = False
        Me.colZyada.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colZyada.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colZyada.OptionsColumn.ReadOnly = True
        Me.colZyada.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.[Sum], "KmiaShra", "{0:0.###}")})
        Me.colZyada.Visible = True
        Me.colZyada.VisibleIndex = 6
        Me.colZyada.Width = 64
        '
        'colCost
        '
        Me.colCost.AppearanceCell.Options.UseTextOptions = True
        Me.colCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCost.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCost.AppearanceHeader.Options.UseTextOptions = True
        Me.colCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCost.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCost.Caption = "القيمة"
        Me.colCost.FieldName = "Sum"
        Me.colCost.MinWidth = 16
        Me.colCost.Name = "colCost"
        Me.colCost.OptionsColumn.AllowEdit = False
        Me.colCost.OptionsColumn.AllowFocus = False
        Me.colCost.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCost.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCost.OptionsColumn.ReadOnly = True
        Me.colCost.Visible = True
        Me.colCost.VisibleIndex = 7
        Me.colCost.Width = 64
        '
        'colKmiaType
        '
        Me.colKmiaType.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaType.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaType.Caption = "نوع الكمية"
        Me.colKmiaType.FieldName = "Note"
        Me.colKmiaType.MinWidth = 17
        Me.colKmiaType.Name = "colKmiaType"
        Me.colKmiaType.OptionsColumn.AllowEdit = False
        Me.colKmiaType.OptionsColumn.AllowFocus = False
        Me.colKmiaType.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmiaType.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmiaType.OptionsColumn.ReadOnly = True
        Me.colKmiaType.Visible = True
        Me.colKmiaType.VisibleIndex = 8
        Me.colKmiaType.Width = 77
        '
        'colDocumentType
        '
        Me.colDocumentType.Caption = "DocumentType"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.MinWidth = 17
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowEdit = False
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentType.OptionsColumn.AllowMove = False
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
        Me.colDocumentType.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentType.OptionsColumn.ReadOnly = True
        Me.colDocumentType.Width = 64
        '
        'colDelete
        '
        Me.colDelete.AppearanceCell.Options.UseTextOptions = True
        Me.colDelete.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDelete.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDelete.AppearanceHeader.Options.UseTextOptions = True
        Me.colDelete.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDelete.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDelete.ColumnEdit = Me.BtnImageEditDelete
        Me.colDelete.MaxWidth = 24
        Me.colDelete.MinWidth = 24
        Me.colDelete.Name = "colDelete"
        Me.colDelete.OptionsColumn.AllowEdit = False
        Me.colDelete.OptionsColumn.AllowFocus = False
        Me.colDelete.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colDelete.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[True]
        Me.colDelete.OptionsColumn.AllowMove = False
        Me.colDelete.OptionsColumn.AllowShowHide = False
        Me.colDelete.OptionsColumn.AllowSize = False
        Me.colDelete.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colDelete.OptionsColumn.ReadOnly = True
        Me.colDelete.Width = 24
        '
        'BtnImageEditDelete
        '
        Me.BtnImageEditDelete.AutoHeight = False
        Me.BtnImageEditDelete.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEditDelete.ContextImageOptions.SvgImage = CType(resources.GetObject("BtnImageEditDelete.ContextImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnImageEditDelete.ContextImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnImageEditDelete.Name = "BtnImageEditDelete"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnArsheef)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 551)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(955, 45)
        Me.PanelControl1.TabIndex = 0
        '
        'BtnArsheef
        '
        Me.BtnArsheef.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnArsheef.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnArsheef.Location = New System.Drawing.Point(749, 2)
        Me.BtnArsheef.Name = "BtnArsheef"
        Me.BtnArsheef.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnArsheef.Size = New System.Drawing.Size(51, 41)
        Me.BtnArsheef.TabIndex = 39
        Me.BtnArsheef.TabStop = False
        Me.BtnArsheef.ToolTip = "الأرشيف الإلكتروني"
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Controls.Add(Me.ShiftID)
        Me.GroupInVisibleField.Controls.Add(Me.KmiaJard)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentID)
        Me.GroupInVisibleField.Controls.Add(Me.QaidNote)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentWait)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentType)
        Me.GroupInVisibleField.Controls.Add(Me.Del)
        Me.GroupInVisibleField.Controls.Add(Me.SaveUser)
        Me.GroupInVisibleField.Controls.Add(Me.SaveTime)
        Me.GroupInVisibleField.Controls.Add(Me.SaveDate)
        Me.GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupInVisibleField.Location = New System.Drawing.Point(2, 2)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.ShowCaption = False
        Me.GroupInVisibleField.Size = New System.Drawing.Size(523, 41)
        Me.GroupInVisibleField.TabIndex = 4
        Me.GroupInVisibleField.Visible = False
        '
        'ShiftID
        '
        Me.ShiftID.Location = New System.Drawing.Point(3, 24)
        Me.ShiftID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ShiftID.Name = "ShiftID"
        Me.ShiftID.Size = New System.Drawing.Size(35, 13)
        Me.ShiftID.TabIndex = 12
        Me.ShiftID.Text = "ShiftID"
        '
        'KmiaJard
        '
        Me.KmiaJard.Location = New System.Drawing.Point(354, 8)
        Me.KmiaJard.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.KmiaJard.Name = "KmiaJard"
        Me.KmiaJard.Size = New System.Drawing.Size(45, 13)
        Me.KmiaJard.TabIndex = 11
        Me.KmiaJard.Text = "KmiaJard"
        '
        'DocumentID
        '
        Me.DocumentID.Location = New System.Drawing.Point(458, 9)
        Me.DocumentID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentID.Name = "DocumentID"
        Me.DocumentID.Size = New System.Drawing.Size(64, 13)
        Me.DocumentID.TabIndex = 10
        Me.DocumentID.Text = "DocumentID"
        '
        'QaidNote
        '
        Me.QaidNote.Location = New System.Drawing.Point(404, 9)
        Me.QaidNote.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.QaidNote.Name = "QaidNote"
        Me.QaidNote.Size = New System.Drawing.Size(49, 13)
        Me.QaidNote.TabIndex = 9
        Me.QaidNote.Text = "QaidNote"
        '
        'DocumentWait
        '
        Me.DocumentWait.Location = New System.Drawing.Point(272, 8)
        Me.DocumentWait.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentWait.Name = "DocumentWait"
        Me.DocumentWait.Size = New System.Drawing.Size(77, 13)
        Me.DocumentWait.TabIndex = 7
        Me.DocumentWait.Text = "DocumentWait"
        '
        'DocumentType
        '
        Me.DocumentType.Location = New System.Drawing.Point(193, 8)
        Me.DocumentType.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentType.Name = "DocumentType"
        Me.DocumentType.Size = New System.Drawing.Size(75, 13)
        Me.DocumentType.TabIndex = 6
        Me.DocumentType.Text = "DocumentType"
        '
        'Del
        '
        Me.Del.Location = New System.Drawing.Point(16, 8)
        Me.Del.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.Del.Name = "Del"
        Me.Del.Size = New System.Drawing.Size(17, 13)
        Me.Del.TabIndex = 4
        Me.Del.Text = "Del"
        '
        'SaveUser
        '
        Me.SaveUser.Location = New System.Drawing.Point(36, 8)
        Me.SaveUser.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveUser.Name = "SaveUser"
        Me.SaveUser.Size = New System.Drawing.Size(46, 13)
        Me.SaveUser.TabIndex = 0
        Me.SaveUser.Text = "SaveUser"
        '
        'SaveTime
        '
        Me.SaveTime.Location = New System.Drawing.Point(139, 8)
        Me.SaveTime.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveTime.Name = "SaveTime"
        Me.SaveTime.Size = New System.Drawing.Size(46, 13)
        Me.SaveTime.TabIndex = 2
        Me.SaveTime.Text = "SaveTime"
        '
        'SaveDate
        '
        Me.SaveDate.Location = New System.Drawing.Point(87, 8)
        Me.SaveDate.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveDate.Name = "SaveDate"
        Me.SaveDate.Size = New System.Drawing.Size(47, 13)
        Me.SaveDate.TabIndex = 1
        Me.SaveDate.Text = "SaveDate"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(800, 2)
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
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(851, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 2
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(902, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "تخزين (F10)"
        '
        'SidePanelFill
        '
        Me.SidePanelFill.BorderThickness = 0
        Me.SidePanelFill.Controls.Add(Me.GridControl1)
        Me.SidePanelFill.Controls.Add(Me.GroupControl2)
        Me.SidePanelFill.Controls.Add(Me.FatoraGridNote)
        Me.SidePanelFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SidePanelFill.Location = New System.Drawing.Point(0, 23)
        Me.SidePanelFill.Name = "SidePanelFill"
        Me.SidePanelFill.Size = New System.Drawing.Size(682, 528)
        Me.SidePanelFill.TabIndex = 8
        Me.SidePanelFill.TabStop = False
        Me.SidePanelFill.Text = "SidePanel1"
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
        Me.GroupControl2.Controls.Add(Me.FromDate)
        Me.GroupControl2.Controls.Add(Me.LabelControl7)
        Me.GroupControl2.Controls.Add(Me.LabelControl2)
        Me.GroupControl2.Controls.Add(Me.ToDate)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl2.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(682, 63)
        Me.GroupControl2.TabIndex = 11
        Me.GroupControl2.Text = "الأصنـاف المجرودة"
        '
        'FatoraGridNote
        '
        Me.FatoraGridNote.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FatoraGridNote.EditValue = ""
        Me.FatoraGridNote.Location = New System.Drawing.Point(0, 460)
        Me.FatoraGridNote.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FatoraGridNote.Name = "FatoraGridNote"
        Me.FatoraGridNote.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.FatoraGridNote.Properties.Appearance.Options.UseFont = True
        Me.FatoraGridNote.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraGridNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraGridNote.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FatoraGridNote.Properties.ReadOnly = True
        Me.FatoraGridNote.Size = New System.Drawing.Size(682, 68)
        Me.FatoraGridNote.TabIndex = 105
        Me.FatoraGridNote.TabStop = False
        '
        'LblTitel
        '
        Me.LblTitel.Appearance.BackColor = System.Drawing.Color.LightSlateGray
        Me.LblTitel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitel.Appearance.Options.UseBackColor = True
        Me.LblTitel.Appearance.Options.UseFont = True
        Me.LblTitel.Appearance.Options.UseTextOptions = True
        Me.LblTitel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblTitel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTitel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblTitel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitel.Location = New System.Drawing.Point(0, 0)
        Me.LblTitel.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.LblTitel.Name = "LblTitel"
        Me.LblTitel.Size = New System.Drawing.Size(955, 23)
        Me.LblTitel.TabIndex = 96
        Me.LblTitel.Text = "تسويات جردية"
        '
        'FrmItemJard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(955, 596)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "FatoraID"
        Me.SaveStatus.RecordTitleControlName = "LblTitel"
        Me.SaveStatus.TrackedInputControlNames = "StoreName;TreeCostName;TxtItemBarcode;ItemName;UnitName;FatoraKmia;ItemCost;Slah" &
    "iaDate;GarmetraAmalName"
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.ClassificationEditor.Width = 30
        Me.ClassificationEditor.Visible = False
        Me.LblTitel.Controls.Add(Me.ClassificationEditor)
        Me.Controls.Add(Me.SidePanelFill)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.LblTitel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmItemJard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "المخزون"
        Me.Text = "تسويات جردية"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.GarmetraAmalHarakaType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchedItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FatoraID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grp2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Grp2.ResumeLayout(False)
        Me.Grp2.PerformLayout()
        CType(Me.StoreMelsavelHajez.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupSlahiaDate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupSlahiaDate.ResumeLayout(False)
        Me.GroupSlahiaDate.PerformLayout()
        CType(Me.SlahiaDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Kmia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitKmia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AljardQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KmiaType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Zyada.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreMelsavel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JardCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Ajez.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FatoraKmia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtItemBarcode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BtnImageEditDelete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        Me.SidePanelFill.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.FatoraGridNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
