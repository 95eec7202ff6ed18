Partial Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ClassificationEditor = New TelvaBex.VelratoDocumentClassificationEditor()
        Me.ClassificationHeader = New System.Windows.Forms.Panel()
        Me.DeletedDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        Me.components = New System.ComponentModel.Container()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colGarmetraAmalID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalStateName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAmarAmalWasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeCostID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeCostName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalDateStart = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalDateFinish = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGarmetraAmalDateClose = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAmarAmalNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEntajLine = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEntajItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnGarmetraAmalTahmelCost = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAmalCostTahmel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnGarmetraAmalClose = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnEsal = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnGarmetraAmalReport = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        Me.QaidID_GarmetraAmalClose = New DevExpress.XtraEditors.LabelControl()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.QaidID_GarmetraAmalCost = New System.Windows.Forms.Label()
        Me.FatoraType = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraID = New DevExpress.XtraEditors.LabelControl()
        Me.TreeMelsavel = New DevExpress.XtraEditors.LabelControl()
        Me.MobileNo = New System.Windows.Forms.Label()
        Me.DocumentType = New DevExpress.XtraEditors.LabelControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.SaveTime = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl5 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GarmetraAmalCostQema = New DevExpress.XtraEditors.TextEdit()
        Me.DefultCurrName2 = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl20 = New DevExpress.XtraEditors.LabelControl()
        Me.DefultAsasUnit = New DevExpress.XtraEditors.TextEdit()
        Me.GarmetraAmalCost = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalTahmelValue = New DevExpress.XtraEditors.TextEdit()
        Me.GroupEntaj = New DevExpress.XtraEditors.GroupControl()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemType = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl44 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnEntajSearchItem = New DevExpress.XtraEditors.SimpleButton()
        Me.Sar = New DevExpress.XtraEditors.TextEdit()
        Me.BtnEntajClearItemDetails = New DevExpress.XtraEditors.SimpleButton()
        Me.Sum = New DevExpress.XtraEditors.TextEdit()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl45 = New DevExpress.XtraEditors.LabelControl()
        Me.Kmia = New DevExpress.XtraEditors.TextEdit()
        Me.UnitID = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraKmia = New DevExpress.XtraEditors.TextEdit()
        Me.UnitKmia = New DevExpress.XtraEditors.TextEdit()
        Me.UnitName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemName = New DevExpress.XtraEditors.ButtonEdit()
        Me.AsasAltahmel = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.DefultCurrName1 = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnKashfHesab = New DevExpress.XtraEditors.SimpleButton()
        Me.AltahmelQema = New DevExpress.XtraEditors.TextEdit()
        Me.BtnAddTreeName = New DevExpress.XtraEditors.SimpleButton()
        Me.EntajLine = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalDateClose = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelReminderDate = New DevExpress.XtraEditors.LabelControl()
        Me.ReminderDate = New DevExpress.XtraEditors.DateEdit()
        Me.ReminderTime = New DevExpress.XtraEditors.TimeEdit()
        Me.LabelReminderNote = New DevExpress.XtraEditors.LabelControl()
        Me.ReminderNote = New DevExpress.XtraEditors.MemoExEdit()
        Me.LabelProject = New DevExpress.XtraEditors.LabelControl()
        Me.ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectItemID = New DevExpress.XtraEditors.TextEdit()
        Me.DocumentNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalDateFinish = New DevExpress.XtraEditors.DateEdit()
        Me.GarmetraAmalDateStart = New DevExpress.XtraEditors.DateEdit()
        Me.BtnPrev = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.GarmetraAmalID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalTasnef = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GarmetraAmalName = New DevExpress.XtraEditors.TextEdit()
        Me.TextEdit2 = New DevExpress.XtraEditors.TextEdit()
        Me.GarmetraAmalTime = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalState = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.TextEdit1 = New DevExpress.XtraEditors.TextEdit()
        Me.AmarAmalWasf = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSearchFatora = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.AmarAmalNote = New DevExpress.XtraEditors.TextEdit()
        Me.LabelBranch = New DevExpress.XtraEditors.LabelControl()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarFatoraEstelam = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraEntaj = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraSarf = New DevExpress.XtraBars.BarButtonItem()
        Me.BarGarmetraAmalTahmeel = New DevExpress.XtraBars.BarButtonItem()
        Me.BarFatoraTemp = New DevExpress.XtraBars.BarButtonItem()
        Me.BarGarmetraAmalClose = New DevExpress.XtraBars.BarButtonItem()
        Me.BarAmalCost = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.SaveStatus = New TelvaBex.SilaSaveStatusBar()
        Me.XtraTabPageGarmetraAmal = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPageAmalCost = New DevExpress.XtraTab.XtraTabPage()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAmalTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeParentID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeNum = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeNumDoted = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAmalTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeParentName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAmalQema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAmalNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupAmalCost = New DevExpress.XtraEditors.GroupControl()
        Me.BtnRemoveAmalCost = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddAmalCost = New DevExpress.XtraEditors.SimpleButton()
        Me.AmalQema = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        Me.AmalNote = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl23 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl24 = New DevExpress.XtraEditors.LabelControl()
        Me.IDNumber = New DevExpress.XtraEditors.TextEdit()
        Me.AmalTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.AmalTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GarmetraAmalName_2 = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl35 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl43 = New DevExpress.XtraEditors.LabelControl()
        Me.AmarAmalWasf_2 = New DevExpress.XtraEditors.TextEdit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        CType(Me.GroupControl5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl5.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.GarmetraAmalType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalCostQema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DefultCurrName2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DefultAsasUnit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalTahmelValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupEntaj, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupEntaj.SuspendLayout()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Sar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Sum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Kmia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FatoraKmia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitKmia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AsasAltahmel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DefultCurrName1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AltahmelQema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EntajLine.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalDateClose.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalDateClose.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReminderDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReminderDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReminderTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReminderNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalDateFinish.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalDateFinish.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalDateStart.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalDateStart.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalTasnef.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEdit2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AmarAmalWasf.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AmarAmalNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPageGarmetraAmal.SuspendLayout()
        Me.XtraTabPageAmalCost.SuspendLayout()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl4.SuspendLayout()
        CType(Me.GroupAmalCost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupAmalCost.SuspendLayout()
        CType(Me.AmalQema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AmalNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IDNumber.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AmalTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AmalTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalName_2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AmarAmalWasf_2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GroupControl3)
        Me.GroupControl1.Controls.Add(Me.PanelControl1)
        Me.GroupControl1.Controls.Add(Me.GroupControl5)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(1001, 614)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات أمر العمل"
        '
        'GroupControl3
        '
        Me.GroupControl3.Controls.Add(Me.GridControl1)
        Me.GroupControl3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl3.Location = New System.Drawing.Point(2, 293)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(997, 274)
        Me.GroupControl3.TabIndex = 76
        Me.GroupControl3.Text = "أوامر العمل تحت الإنجـاز"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(2, 22)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(993, 250)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colGarmetraAmalID, Me.colGarmetraAmalName, Me.colDocumentType, Me.colGarmetraAmalState, Me.colGarmetraAmalStateName, Me.colGarmetraAmalTypeName, Me.colDocumentDate, Me.colAmarAmalWasf, Me.colGarmetraAmalNo, Me.colTreeID, Me.colTreeName, Me.colTreeCostID, Me.colTreeCostName, Me.colGarmetraAmalTime, Me.colGarmetraAmalCost, Me.colGarmetraAmalDateStart, Me.colGarmetraAmalDateFinish, Me.colGarmetraAmalDateClose, Me.colAmarAmalNote, Me.colEntajLine, Me.colEntajItemName})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsFind.FindNullPrompt = "ابحث في أوامر العمل..."
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colGarmetraAmalID
        '
        Me.colGarmetraAmalID.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalID.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalID.Caption = "رقم أمر العمل"
        Me.colGarmetraAmalID.FieldName = "GarmetraAmalID"
        Me.colGarmetraAmalID.Name = "colGarmetraAmalID"
        Me.colGarmetraAmalID.OptionsColumn.AllowFocus = False
        Me.colGarmetraAmalID.OptionsColumn.ReadOnly = True
        Me.colGarmetraAmalID.Visible = True
        Me.colGarmetraAmalID.VisibleIndex = 0
        Me.colGarmetraAmalID.Width = 76
        '
        'colGarmetraAmalName
        '
        Me.colGarmetraAmalName.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalName.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalName.Caption = "اسم أمر العمل"
        Me.colGarmetraAmalName.FieldName = "GarmetraAmalName"
        Me.colGarmetraAmalName.Name = "colGarmetraAmalName"
        Me.colGarmetraAmalName.OptionsColumn.AllowFocus = False
        Me.colGarmetraAmalName.OptionsColumn.ReadOnly = True
        Me.colGarmetraAmalName.Visible = True
        Me.colGarmetraAmalName.VisibleIndex = 1
        Me.colGarmetraAmalName.Width = 160
        '
        'colDocumentType
        '
        Me.colDocumentType.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentType.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentType.Caption = "DocumentType"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
        Me.colDocumentType.OptionsColumn.ReadOnly = True
        '
        'colGarmetraAmalState
        '
        Me.colGarmetraAmalState.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalState.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalState.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalState.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalState.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalState.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalState.Caption = "GarmetraAmalState"
        Me.colGarmetraAmalState.FieldName = "GarmetraAmalState"
        Me.colGarmetraAmalState.Name = "colGarmetraAmalState"
        Me.colGarmetraAmalState.OptionsColumn.AllowFocus = False
        Me.colGarmetraAmalState.OptionsColumn.AllowShowHide = False
        Me.colGarmetraAmalState.OptionsColumn.ReadOnly = True
        '
        'colGarmetraAmalStateName
        '
        Me.colGarmetraAmalStateName.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalStateName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalStateName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalStateName.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalStateName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalStateName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalStateName.Caption = "حالة أمر العمل"
        Me.colGarmetraAmalStateName.FieldName = "GarmetraAmalStateName"
        Me.colGarmetraAmalStateName.Name = "colGarmetraAmalStateName"
        Me.colGarmetraAmalStateName.OptionsColumn.AllowFocus = False
        Me.colGarmetraAmalStateName.OptionsColumn.ReadOnly = True
        Me.colGarmetraAmalStateName.Visible = True
        Me.colGarmetraAmalStateName.VisibleIndex = 5
        Me.colGarmetraAmalStateName.Width = 116
        '
        'colGarmetraAmalTypeName
        '
        Me.colGarmetraAmalTypeName.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalTypeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalTypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalTypeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalTypeName.Caption = "نوع أمر العمل"
        Me.colGarmetraAmalTypeName.FieldName = "GarmetraAmalTypeName"
        Me.colGarmetraAmalTypeName.Name = "colGarmetraAmalTypeName"
        Me.colGarmetraAmalTypeName.OptionsColumn.AllowFocus = False
        Me.colGarmetraAmalTypeName.OptionsColumn.ReadOnly = True
        Me.colGarmetraAmalTypeName.Visible = True
        Me.colGarmetraAmalTypeName.VisibleIndex = 2
        Me.colGarmetraAmalTypeName.Width = 100
        '
        'colDocumentDate
        '
        Me.colDocumentDate.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDate.Caption = "التاريخ"
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.OptionsColumn.AllowFocus = False
        Me.colDocumentDate.OptionsColumn.ReadOnly = True
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 7
        Me.colDocumentDate.Width = 126
        '
        'colAmarAmalWasf
        '
        Me.colAmarAmalWasf.AppearanceCell.Options.UseTextOptions = True
        Me.colAmarAmalWasf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAmarAmalWasf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAmarAmalWasf.AppearanceHeader.Options.UseTextOptions = True
        Me.colAmarAmalWasf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAmarAmalWasf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAmarAmalWasf.Caption = "وصف أمر العمل"
        Me.colAmarAmalWasf.FieldName = "AmarAmalWasf"
        Me.colAmarAmalWasf.Name = "colAmarAmalWasf"
        Me.colAmarAmalWasf.OptionsColumn.AllowFocus = False
        Me.colAmarAmalWasf.OptionsColumn.ReadOnly = True
        Me.colAmarAmalWasf.Visible = True
        Me.colAmarAmalWasf.VisibleIndex = 6
        Me.colAmarAmalWasf.Width = 124
        '
        'colGarmetraAmalNo
        '
        Me.colGarmetraAmalNo.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalNo.Caption = "الرقم التسلسلي"
        Me.colGarmetraAmalNo.FieldName = "GarmetraAmalNo"
        Me.colGarmetraAmalNo.Name = "colGarmetraAmalNo"
        Me.colGarmetraAmalNo.OptionsColumn.AllowFocus = False
        Me.colGarmetraAmalNo.OptionsColumn.ReadOnly = True
        '
        'colTreeID
        '
        Me.colTreeID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.Caption = "TreeID"
        Me.colTreeID.FieldName = "TreeID"
        Me.colTreeID.Name = "colTreeID"
        Me.colTreeID.OptionsColumn.AllowFocus = False
        Me.colTreeID.OptionsColumn.AllowShowHide = False
        Me.colTreeID.OptionsColumn.ReadOnly = True
        '
        'colTreeName
        '
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.Caption = "اسم الحساب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.OptionsColumn.AllowFocus = False
        Me.colTreeName.OptionsColumn.ReadOnly = True
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 4
        Me.colTreeName.Width = 142
        '
        'colTreeCostID
        '
        Me.colTreeCostID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeCostID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeCostID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostID.Caption = "TreeCostID"
        Me.colTreeCostID.FieldName = "TreeCostID"
        Me.colTreeCostID.Name = "colTreeCostID"
        Me.colTreeCostID.OptionsColumn.AllowFocus = False
        Me.colTreeCostID.OptionsColumn.AllowShowHide = False
        Me.colTreeCostID.OptionsColumn.ReadOnly = True
        '
        'colTreeCostName
        '
        Me.colTreeCostName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostName.Caption = "مركز التكلفة"
        Me.colTreeCostName.FieldName = "TreeCostName"
        Me.colTreeCostName.Name = "colTreeCostName"
        Me.colTreeCostName.OptionsColumn.AllowFocus = False
        Me.colTreeCostName.OptionsColumn.ReadOnly = True
        '
        'colGarmetraAmalTime
        '
        Me.colGarmetraAmalTime.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalTime.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalTime.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalTime.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalTime.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalTime.Caption = "الوقت المقدر"
        Me.colGarmetraAmalTime.FieldName = "GarmetraAmalTime"
        Me.colGarmetraAmalTime.Name = "colGarmetraAmalTime"
        Me.colGarmetraAmalTime.OptionsColumn.AllowFocus = False
        Me.colGarmetraAmalTime.OptionsColumn.ReadOnly = True
        '
        'colGarmetraAmalCost
        '
        Me.colGarmetraAmalCost.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalCost.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalCost.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalCost.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalCost.Caption = "التكلفة التقديرية"
        Me.colGarmetraAmalCost.FieldName = "GarmetraAmalCost"
        Me.colGarmetraAmalCost.Name = "colGarmetraAmalCost"
        Me.colGarmetraAmalCost.OptionsColumn.AllowFocus = False
        Me.colGarmetraAmalCost.OptionsColumn.ReadOnly = True
        '
        'colGarmetraAmalDateStart
        '
        Me.colGarmetraAmalDateStart.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalDateStart.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalDateStart.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalDateStart.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalDateStart.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalDateStart.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalDateStart.Caption = "تاريخ البداية"
        Me.colGarmetraAmalDateStart.FieldName = "GarmetraAmalDateStart"
        Me.colGarmetraAmalDateStart.Name = "colGarmetraAmalDateStart"
        Me.colGarmetraAmalDateStart.OptionsColumn.AllowFocus = False
        Me.colGarmetraAmalDateStart.OptionsColumn.ReadOnly = True
        '
        'colGarmetraAmalDateFinish
        '
        Me.colGarmetraAmalDateFinish.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalDateFinish.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalDateFinish.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalDateFinish.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalDateFinish.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalDateFinish.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalDateFinish.Caption = "تاريخ النهاية"
        Me.colGarmetraAmalDateFinish.FieldName = "GarmetraAmalDateFinish"
        Me.colGarmetraAmalDateFinish.Name = "colGarmetraAmalDateFinish"
        Me.colGarmetraAmalDateFinish.OptionsColumn.AllowFocus = False
        Me.colGarmetraAmalDateFinish.OptionsColumn.ReadOnly = True
        '
        'colGarmetraAmalDateClose
        '
        Me.colGarmetraAmalDateClose.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalDateClose.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalDateClose.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalDateClose.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalDateClose.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalDateClose.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalDateClose.Caption = "تاريخ القفل"
        Me.colGarmetraAmalDateClose.FieldName = "GarmetraAmalDateClose"
        Me.colGarmetraAmalDateClose.Name = "colGarmetraAmalDateClose"
        Me.colGarmetraAmalDateClose.OptionsColumn.AllowFocus = False
        Me.colGarmetraAmalDateClose.OptionsColumn.ReadOnly = True
        '
        'colAmarAmalNote
        '
        Me.colAmarAmalNote.AppearanceCell.Options.UseTextOptions = True
        Me.colAmarAmalNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAmarAmalNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAmarAmalNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colAmarAmalNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAmarAmalNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAmarAmalNote.Caption = "بيانات إضافية"
        Me.colAmarAmalNote.FieldName = "AmarAmalNote"
        Me.colAmarAmalNote.Name = "colAmarAmalNote"
        Me.colAmarAmalNote.OptionsColumn.AllowFocus = False
        '
        'colEntajLine
        '
        Me.colEntajLine.AppearanceCell.Options.UseTextOptions = True
        Me.colEntajLine.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEntajLine.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEntajLine.AppearanceHeader.Options.UseTextOptions = True
        Me.colEntajLine.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEntajLine.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEntajLine.Caption = "خط الإنتاج"
        Me.colEntajLine.FieldName = "EntajLine"
        Me.colEntajLine.Name = "colEntajLine"
        Me.colEntajLine.OptionsColumn.AllowFocus = False
        '
        'colEntajItemName
        '
        Me.colEntajItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colEntajItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEntajItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEntajItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colEntajItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEntajItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEntajItemName.Caption = "اسم المنتج"
        Me.colEntajItemName.FieldName = "ItemName"
        Me.colEntajItemName.Name = "colEntajItemName"
        Me.colEntajItemName.OptionsColumn.AllowFocus = False
        Me.colEntajItemName.Visible = True
        Me.colEntajItemName.VisibleIndex = 3
        Me.colEntajItemName.Width = 126
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnGarmetraAmalTahmelCost)
        Me.PanelControl1.Controls.Add(Me.BtnAmalCostTahmel)
        Me.PanelControl1.Controls.Add(Me.BtnGarmetraAmalClose)
        Me.PanelControl1.Controls.Add(Me.BtnEsal)
        Me.PanelControl1.Controls.Add(Me.BtnArsheef)
        Me.PanelControl1.Controls.Add(Me.BtnGarmetraAmalReport)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(2, 567)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(997, 45)
        Me.PanelControl1.TabIndex = 5
        '
        'BtnGarmetraAmalTahmelCost
        '
        Me.BtnGarmetraAmalTahmelCost.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnGarmetraAmalTahmelCost.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.InitializeComponentPart2()
        Me.InitializeComponentPart3()
    End Sub

End Class
