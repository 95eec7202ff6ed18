Partial Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ClassificationEditor = New TelvaBex.VelratoDocumentClassificationEditor()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmQaidMaly))
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.SaveStatus = New TelvaBex.SilaSaveStatusBar()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnCopyQaid = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnEmpQaid = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAutoQaid = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnFinalQaid = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.ShiftID = New DevExpress.XtraEditors.LabelControl()
        Me.IsQaidLast = New DevExpress.XtraEditors.LabelControl()
        Me.UserKhazenaMelsavel = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentWait = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentType = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentID = New DevExpress.XtraEditors.LabelControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.DonDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        Me.DeletedDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClearTalabyaNo = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSetAsDon = New DevExpress.XtraEditors.SimpleButton()
        Me.TarhelQaidLable = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnQaidDon = New DevExpress.XtraEditors.SimpleButton()
        Me.PanelTop = New DevExpress.XtraEditors.PanelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.QaidHeaderTable = New System.Windows.Forms.TableLayoutPanel()
        Me.QaidSequencePanel = New DevExpress.XtraEditors.PanelControl()
        Me.ChKhazenaQemaDate = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentNo = New DevExpress.XtraEditors.TextEdit()
        Me.BtnGetTreeMelsavel = New DevExpress.XtraEditors.SimpleButton()
        Me.QaidNote = New DevExpress.XtraEditors.TextEdit()
        Me.LabelReminderDate = New DevExpress.XtraEditors.LabelControl()
        Me.KhazenaMelsavelAlbaky = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.ReminderDate = New DevExpress.XtraEditors.DateEdit()
        Me.ReminderTime = New DevExpress.XtraEditors.TimeEdit()
        Me.LabelReminderNote = New DevExpress.XtraEditors.LabelControl()
        Me.TxtUserKhazenaQema = New DevExpress.XtraEditors.TextEdit()
        Me.GroupQaidRow = New DevExpress.XtraEditors.GroupControl()
        Me.GroupGarmetraAmal = New DevExpress.XtraEditors.GroupControl()
        Me.GarmetraAmalHarakaType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GarmetraAmalName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GarmetraAmalID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl37 = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalState = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl56 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupErad = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_Erad = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Erad = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.IsQaidFirst = New DevExpress.XtraEditors.CheckEdit()
        Me.BtnKashfHesab = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddTreeHesab = New DevExpress.XtraEditors.SimpleButton()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupDefultCurrQema = New DevExpress.XtraEditors.GroupControl()
        Me.da = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.ma = New DevExpress.XtraEditors.TextEdit()
        Me.CurrSarf = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.CurrID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CurrName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl27 = New DevExpress.XtraEditors.LabelControl()
        Me.Currda = New DevExpress.XtraEditors.TextEdit()
        Me.IDNumber = New DevExpress.XtraEditors.TextEdit()
        Me.BtnClearQaidRow = New DevExpress.XtraEditors.SimpleButton()
        Me.Note = New DevExpress.XtraEditors.TextEdit()
        Me.LabelQaidProject = New DevExpress.XtraEditors.LabelControl()
        Me.QaidProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.QaidProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.QaidProjectItemID = New DevExpress.XtraEditors.TextEdit()
        Me.BtnGridOptions = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPasteExcel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExportSila = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnAddQaidRow = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelMa = New DevExpress.XtraEditors.LabelControl()
        Me.Currma = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.ReminderNote = New DevExpress.XtraEditors.MemoExEdit()
        Me.LabelBranch = New DevExpress.XtraEditors.LabelControl()
        Me.BranchName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchID = New DevExpress.XtraEditors.TextEdit()
        Me.SaveTime = New DevExpress.XtraEditors.TextEdit()
        Me.BtnPrev = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.QaidID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnSearchQaid = New DevExpress.XtraEditors.SimpleButton()
        Me.DocumentDate = New DevExpress.XtraEditors.DateEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.QaidMalyID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colGridIndex = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colQaidID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colQaidMalyID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentWait = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrda = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemQaidCurrency = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.colCurrSarf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colda = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeParentName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPartyName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemQaidTree = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.colTreeCostName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemQaidTreeCost = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.colProjectName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemQaidProject = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.colProjectItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemQaidProjectItem = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.colLineOptions = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemQaidLineOptions = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.colGarmetraAmalName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemQaidGarmetraAmal = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.colGarmetraAmalHarakaType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemQaidGarmetraAmalHarakaType = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox()
        Me.colNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemQaidLineDate = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.colGarmetraAmalID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.LblAlfarqAlmaly = New DevExpress.XtraEditors.LabelControl()
        Me.AlfarqAlmaly = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.SumDa = New DevExpress.XtraEditors.TextEdit()
        Me.SumMa = New DevExpress.XtraEditors.TextEdit()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl1 = New DevExpress.XtraBars.BarDockControl()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl2 = New DevExpress.XtraBars.BarDockControl()
        Me.BarTreeHaraka = New DevExpress.XtraBars.BarButtonItem()
        Me.BarEditQaid = New DevExpress.XtraBars.BarButtonItem()
        Me.BarDeleteQaid = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOrderSave = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOrderDown = New DevExpress.XtraBars.BarButtonItem()
        Me.BarOrderUp = New DevExpress.XtraBars.BarButtonItem()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.LblTitel = New DevExpress.XtraEditors.LabelControl()
        Me.SettlementTable = New DevExpress.Utils.Layout.TablePanel()
        Me.SettlementButtonsTable = New DevExpress.Utils.Layout.TablePanel()
        Me.SettlementAccountTable = New DevExpress.Utils.Layout.TablePanel()
        Me.LabelSettlementAccount = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSettlementCounter = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSettlementBook = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSettlementBookValue = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSettlementAmount = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSettlementLeft = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSettlementDiff = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSettlementDiffValue = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSettlementCurrency = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSettlementCost = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSettlementRate = New DevExpress.XtraEditors.LabelControl()
        Me.LabelSettlementNote = New DevExpress.XtraEditors.LabelControl()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        CType(Me.PanelTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.QaidSequencePanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.QaidSequencePanel.SuspendLayout()
        Me.QaidHeaderTable.SuspendLayout()
        CType(Me.ChKhazenaQemaDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QaidNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.KhazenaMelsavelAlbaky.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReminderDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReminderDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReminderTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtUserKhazenaQema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupQaidRow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupQaidRow.SuspendLayout()
        Me.SettlementTable.SuspendLayout()
        Me.SettlementButtonsTable.SuspendLayout()
        Me.SettlementAccountTable.SuspendLayout()
        CType(Me.GroupGarmetraAmal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupGarmetraAmal.SuspendLayout()
        CType(Me.GarmetraAmalHarakaType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupErad, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupErad.SuspendLayout()
        CType(Me.TreeID_Erad.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Erad.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IsQaidFirst.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupDefultCurrQema, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupDefultCurrQema.SuspendLayout()
        CType(Me.da.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrSarf.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Currda.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IDNumber.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Note.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QaidProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QaidProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QaidProjectItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Currma.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReminderNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SaveTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QaidMalyID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemQaidCurrency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemQaidTree, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemQaidTreeCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemQaidProject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemQaidLineDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemQaidLineDate.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemQaidProjectItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemQaidLineOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemQaidGarmetraAmal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemQaidGarmetraAmalHarakaType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.AlfarqAlmaly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SumDa.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SumMa.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnCopyQaid)
        Me.PanelControl1.Controls.Add(Me.BtnEmpQaid)
        Me.PanelControl1.Controls.Add(Me.BtnAutoQaid)
        Me.PanelControl1.Controls.Add(Me.BtnFinalQaid)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.BtnExportSila)
        Me.PanelControl1.Controls.Add(Me.BtnPasteExcel)
        Me.PanelControl1.Controls.Add(Me.BtnGridOptions)
        Me.PanelControl1.Controls.Add(Me.DonDocumentLable)
        Me.PanelControl1.Controls.Add(Me.DeletedDocumentLable)
        Me.PanelControl1.Controls.Add(Me.BtnClearTalabyaNo)
        Me.PanelControl1.Controls.Add(Me.BtnSetAsDon)
        Me.PanelControl1.Controls.Add(Me.TarhelQaidLable)
        Me.PanelControl1.Controls.Add(Me.BtnArsheef)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnQaidDon)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 574)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(938, 45)
        Me.PanelControl1.TabIndex = 1
        '
        'BtnCopyQaid
        '
        Me.BtnCopyQaid.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnCopyQaid.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCopyQaid.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnCopyQaid.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnCopyQaid.ImageOptions.ImageToTextIndent = 5
        Me.BtnCopyQaid.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnCopyQaid.ImageOptions.SvgImage = CType(resources.GetObject("BtnCopyQaid.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCopyQaid.Location = New System.Drawing.Point(188, 2)
        Me.BtnCopyQaid.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnCopyQaid.Name = "BtnCopyQaid"
        Me.BtnCopyQaid.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnCopyQaid.Size = New System.Drawing.Size(51, 41)
        Me.BtnCopyQaid.TabIndex = 48
        Me.BtnCopyQaid.TabStop = False
        Me.BtnCopyQaid.Tag = ""
        Me.BtnCopyQaid.ToolTip = "إنشاء قيد مماثل"
        '
        'BtnEmpQaid
        '
        Me.BtnEmpQaid.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnEmpQaid.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnEmpQaid.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnEmpQaid.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnEmpQaid.ImageOptions.ImageToTextIndent = 5
        Me.BtnEmpQaid.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnEmpQaid.ImageOptions.SvgImage = CType(resources.GetObject("BtnEmpQaid.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnEmpQaid.Location = New System.Drawing.Point(137, 2)
        Me.BtnEmpQaid.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnEmpQaid.Name = "BtnEmpQaid"
        Me.BtnEmpQaid.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnEmpQaid.Size = New System.Drawing.Size(51, 41)
        Me.BtnEmpQaid.TabIndex = 47
        Me.BtnEmpQaid.TabStop = False
        Me.BtnEmpQaid.Tag = ""
        Me.BtnEmpQaid.ToolTip = "قيـد إعداد مرتب"
        Me.BtnEmpQaid.Visible = False
        '
        'BtnAutoQaid
        '
        Me.BtnAutoQaid.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnAutoQaid.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAutoQaid.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnAutoQaid.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnAutoQaid.ImageOptions.ImageToTextIndent = 5
        Me.BtnAutoQaid.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAutoQaid.ImageOptions.SvgImage = CType(resources.GetObject("BtnAutoQaid.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAutoQaid.Location = New System.Drawing.Point(86, 2)
        Me.BtnAutoQaid.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnAutoQaid.Name = "BtnAutoQaid"
        Me.BtnAutoQaid.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnAutoQaid.Size = New System.Drawing.Size(51, 41)
        Me.BtnAutoQaid.TabIndex = 46
        Me.BtnAutoQaid.TabStop = False
        Me.BtnAutoQaid.Tag = ""
        Me.BtnAutoQaid.ToolTip = "القيود الأليــة"
        Me.BtnAutoQaid.Visible = False
        '
        'BtnFinalQaid
        '
        Me.BtnFinalQaid.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnFinalQaid.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnFinalQaid.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnFinalQaid.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnFinalQaid.ImageOptions.ImageToTextIndent = 5
        Me.BtnFinalQaid.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnFinalQaid.ImageOptions.SvgImage = CType(resources.GetObject("BtnFinalQaid.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnFinalQaid.Location = New System.Drawing.Point(35, 2)
        Me.BtnFinalQaid.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnFinalQaid.Name = "BtnFinalQaid"
        Me.BtnFinalQaid.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnFinalQaid.Size = New System.Drawing.Size(51, 41)
        Me.BtnFinalQaid.TabIndex = 49
        Me.BtnFinalQaid.TabStop = False
        Me.BtnFinalQaid.Tag = ""
        Me.BtnFinalQaid.ToolTip = "قيـد ختامي"
        Me.BtnFinalQaid.Visible = False
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Controls.Add(Me.ShiftID)
        Me.GroupInVisibleField.Controls.Add(Me.IsQaidLast)
        Me.GroupInVisibleField.Controls.Add(Me.UserKhazenaMelsavel)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentWait)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentType)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentID)
        Me.GroupInVisibleField.Controls.Add(Me.Del)
        Me.GroupInVisibleField.Controls.Add(Me.SaveUser)
        Me.GroupInVisibleField.Controls.Add(Me.SaveDate)
        Me.GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupInVisibleField.Location = New System.Drawing.Point(2, 2)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.ShowCaption = False
        Me.GroupInVisibleField.Size = New System.Drawing.Size(33, 41)
        Me.GroupInVisibleField.TabIndex = 5
        Me.GroupInVisibleField.Visible = False
        '
        'ShiftID
        '
        Me.ShiftID.Location = New System.Drawing.Point(288, 6)
        Me.ShiftID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ShiftID.Name = "ShiftID"
        Me.ShiftID.Size = New System.Drawing.Size(35, 13)
        Me.ShiftID.TabIndex = 13
        Me.ShiftID.Text = "ShiftID"
        '
        'IsQaidLast
        '
        Me.IsQaidLast.Location = New System.Drawing.Point(213, 7)
        Me.IsQaidLast.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.IsQaidLast.Name = "IsQaidLast"
        Me.IsQaidLast.Size = New System.Drawing.Size(52, 13)
        Me.IsQaidLast.TabIndex = 12
        Me.IsQaidLast.Text = "IsQaidLast"
        '
        'UserKhazenaMelsavel
        '
        Me.UserKhazenaMelsavel.Location = New System.Drawing.Point(194, 24)
        Me.UserKhazenaMelsavel.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.UserKhazenaMelsavel.Name = "UserKhazenaMelsavel"
        Me.UserKhazenaMelsavel.Size = New System.Drawing.Size(97, 13)
        Me.UserKhazenaMelsavel.TabIndex = 11
        Me.UserKhazenaMelsavel.Text = "UserKhazenaMelsavel"
        '
        'DocumentWait
        '
        Me.DocumentWait.Location = New System.Drawing.Point(99, 24)
        Me.DocumentWait.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentWait.Name = "DocumentWait"
        Me.DocumentWait.Size = New System.Drawing.Size(77, 13)
        Me.DocumentWait.TabIndex = 10
        Me.DocumentWait.Text = "DocumentWait"
        '
        'DocumentType
        '
        Me.DocumentType.Location = New System.Drawing.Point(16, 24)
        Me.DocumentType.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentType.Name = "DocumentType"
        Me.DocumentType.Size = New System.Drawing.Size(75, 13)
        Me.DocumentType.TabIndex = 9
        Me.DocumentType.Text = "DocumentType"
        '
        'DocumentID
        '
        Me.DocumentID.Location = New System.Drawing.Point(141, 7)
        Me.DocumentID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentID.Name = "DocumentID"
        Me.DocumentID.Size = New System.Drawing.Size(64, 13)
        Me.DocumentID.TabIndex = 8
        Me.DocumentID.Text = "DocumentID"
        '
        'Del
        '
        Me.Del.Location = New System.Drawing.Point(16, 6)
        Me.Del.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.Del.Name = "Del"
        Me.Del.Size = New System.Drawing.Size(17, 13)
        Me.Del.TabIndex = 4
        Me.Del.Text = "Del"
        '
        'SaveUser
        '
        Me.SaveUser.Location = New System.Drawing.Point(36, 6)
        Me.SaveUser.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveUser.Name = "SaveUser"
        Me.SaveUser.Size = New System.Drawing.Size(46, 13)
        Me.SaveUser.TabIndex = 0
        Me.SaveUser.Text = "SaveUser"
        '
        'SaveDate
        '
        Me.SaveDate.Location = New System.Drawing.Point(87, 6)
        Me.SaveDate.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveDate.Name = "SaveDate"
        Me.SaveDate.Size = New System.Drawing.Size(47, 13)
        Me.SaveDate.TabIndex = 1
        Me.SaveDate.Text = "SaveDate"
        '
        'DonDocumentLable
        '
        Me.DonDocumentLable.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, System.Drawing.FontStyle.Bold)
        Me.DonDocumentLable.Appearance.ForeColor = System.Drawing.Color.Red
        Me.DonDocumentLable.Appearance.Options.UseFont = True
        Me.DonDocumentLable.Appearance.Options.UseForeColor = True
        Me.DonDocumentLable.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DonDocumentLable.Dock = System.Windows.Forms.DockStyle.Right
        Me.DonDocumentLable.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.DonDocumentLable.ImageOptions.ImageToTextIndent = 5
        Me.DonDocumentLable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DonDocumentLable.ImageOptions.SvgImage = CType(resources.GetObject("DonDocumentLable.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.DonDocumentLable.Location = New System.Drawing.Point(-97, 2)
        Me.DonDocumentLable.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.DonDocumentLable.Name = "DonDocumentLable"
        Me.DonDocumentLable.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.DonDocumentLable.Size = New System.Drawing.Size(145, 41)
        Me.DonDocumentLable.TabIndex = 44
        Me.DonDocumentLable.TabStop = False
        Me.DonDocumentLable.Tag = ""
        Me.DonDocumentLable.Text = "مستند مقفـل !!"
        Me.DonDocumentLable.ToolTip = "مستند مقفـل !!"
        Me.DonDocumentLable.Visible = False
        '
        'DeletedDocumentLable
        '
        Me.DeletedDocumentLable.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, System.Drawing.FontStyle.Bold)
        Me.DeletedDocumentLable.Appearance.ForeColor = System.Drawing.Color.Red
        Me.DeletedDocumentLable.Appearance.Options.UseFont = True
        Me.DeletedDocumentLable.Appearance.Options.UseForeColor = True
        Me.DeletedDocumentLable.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DeletedDocumentLable.Dock = System.Windows.Forms.DockStyle.Right
        Me.DeletedDocumentLable.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.DeletedDocumentLable.ImageOptions.ImageToTextIndent = 5
        Me.DeletedDocumentLable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DeletedDocumentLable.ImageOptions.SvgImage = CType(resources.GetObject("DeletedDocumentLable.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.DeletedDocumentLable.Location = New System.Drawing.Point(48, 2)
        Me.DeletedDocumentLable.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.DeletedDocumentLable.Name = "DeletedDocumentLable"
        Me.DeletedDocumentLable.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.DeletedDocumentLable.Size = New System.Drawing.Size(162, 41)
        Me.DeletedDocumentLable.TabIndex = 4
        Me.DeletedDocumentLable.TabStop = False
        Me.DeletedDocumentLable.Tag = ""
        Me.DeletedDocumentLable.Text = "مستند محذوف !!"
        Me.DeletedDocumentLable.ToolTip = "مستند محذوف !!"
        Me.DeletedDocumentLable.Visible = False
        '
        'BtnClearTalabyaNo
        '
        Me.BtnClearTalabyaNo.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        Me.BtnClearTalabyaNo.Appearance.Options.UseFont = True
        Me.BtnClearTalabyaNo.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnClearTalabyaNo.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnClearTalabyaNo.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnClearTalabyaNo.ImageOptions.ImageToTextIndent = 5
        Me.BtnClearTalabyaNo.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnClearTalabyaNo.ImageOptions.SvgImage = CType(resources.GetObject("BtnClearTalabyaNo.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClearTalabyaNo.Location = New System.Drawing.Point(210, 2)
        Me.BtnClearTalabyaNo.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnClearTalabyaNo.Name = "BtnClearTalabyaNo"
        Me.BtnClearTalabyaNo.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnClearTalabyaNo.Size = New System.Drawing.Size(192, 41)
        Me.BtnClearTalabyaNo.TabIndex = 32
        Me.BtnClearTalabyaNo.TabStop = False
        Me.BtnClearTalabyaNo.Tag = ""
        Me.BtnClearTalabyaNo.Text = "تصفير أرقام الطلبيـــات"
        Me.BtnClearTalabyaNo.ToolTip = "تصفير أرقام الطلبيـــات"
        Me.BtnClearTalabyaNo.Visible = False
        '
        'BtnSetAsDon
        '
        Me.BtnSetAsDon.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSetAsDon.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSetAsDon.ImageOptions.SvgImage = CType(resources.GetObject("BtnSetAsDon.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSetAsDon.Location = New System.Drawing.Point(402, 2)
        Me.BtnSetAsDon.Name = "BtnSetAsDon"
        Me.BtnSetAsDon.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSetAsDon.Size = New System.Drawing.Size(51, 41)
        Me.BtnSetAsDon.TabIndex = 45
        Me.BtnSetAsDon.TabStop = False
        Me.BtnSetAsDon.ToolTip = "مراجعة الحركـة المالية"
        Me.BtnSetAsDon.Visible = False
        '
        'TarhelQaidLable
        '
        Me.TarhelQaidLable.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, System.Drawing.FontStyle.Bold)
        Me.TarhelQaidLable.Appearance.ForeColor = System.Drawing.Color.Green
        Me.TarhelQaidLable.Appearance.Options.UseFont = True
        Me.TarhelQaidLable.Appearance.Options.UseForeColor = True
        Me.TarhelQaidLable.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.TarhelQaidLable.Dock = System.Windows.Forms.DockStyle.Right
        Me.TarhelQaidLable.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.TarhelQaidLable.ImageOptions.ImageToTextIndent = 5
        Me.TarhelQaidLable.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.TarhelQaidLable.ImageOptions.SvgImage = CType(resources.GetObject("TarhelQaidLable.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.TarhelQaidLable.Location = New System.Drawing.Point(453, 2)
        Me.TarhelQaidLable.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.TarhelQaidLable.Name = "TarhelQaidLable"
        Me.TarhelQaidLable.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.TarhelQaidLable.Size = New System.Drawing.Size(131, 41)
        Me.TarhelQaidLable.TabIndex = 31
        Me.TarhelQaidLable.TabStop = False
        Me.TarhelQaidLable.Tag = ""
        Me.TarhelQaidLable.Text = "قيد مـرحـل !!"
        Me.TarhelQaidLable.ToolTip = "قيد مـرحـل !!"
        Me.TarhelQaidLable.Visible = False
        '
        'BtnArsheef
        '
        Me.BtnArsheef.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnArsheef.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnArsheef.Location = New System.Drawing.Point(584, 2)
        Me.BtnArsheef.Name = "BtnArsheef"
        Me.BtnArsheef.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnArsheef.Size = New System.Drawing.Size(51, 41)
        Me.BtnArsheef.TabIndex = 43
        Me.BtnArsheef.TabStop = False
        Me.BtnArsheef.ToolTip = "الأرشيف الإلكتروني"
        '
        'BtnGridOptions
        '
        Me.BtnGridOptions.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnGridOptions.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnGridOptions.ImageOptions.SvgImage = CType(resources.GetObject("BtnGridOptions.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnGridOptions.Location = New System.Drawing.Point(2, 2)
        Me.BtnGridOptions.Name = "BtnGridOptions"
        Me.BtnGridOptions.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnGridOptions.Size = New System.Drawing.Size(51, 41)
        Me.BtnGridOptions.TabIndex = 44
        Me.BtnGridOptions.TabStop = False
        Me.BtnGridOptions.ToolTip = "أعمدة الشبكة: إظهار الأعمدة الاختيارية أو إخفاؤها، ويُحفظ اختيارك لك وحدك"
        Me.BtnGridOptions.AccessibleName = Me.BtnGridOptions.ToolTip
        '
        'BtnExportSila
        '
        Me.BtnExportSila.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnExportSila.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnExportSila.ImageOptions.SvgImage = CType(resources.GetObject("BtnExportSila.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnExportSila.Name = "BtnExportSila"
        Me.BtnExportSila.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnExportSila.Size = New System.Drawing.Size(51, 41)
        Me.BtnExportSila.TabStop = False
        Me.BtnExportSila.ToolTip = "تصدير إلى سيلا: ملف إكسل بهذا القيد يُستورد في منظومة سيلا أخرى"
        Me.BtnExportSila.Visible = False
        '
        'BtnPasteExcel
        '
        Me.BtnPasteExcel.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnPasteExcel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPasteExcel.ImageOptions.SvgImage = CType(resources.GetObject("BtnPasteExcel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPasteExcel.Location = New System.Drawing.Point(53, 2)
        Me.BtnPasteExcel.Name = "BtnPasteExcel"
        Me.BtnPasteExcel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPasteExcel.Size = New System.Drawing.Size(51, 41)
        Me.BtnPasteExcel.TabIndex = 45
        Me.BtnPasteExcel.TabStop = False
        Me.BtnPasteExcel.ToolTip = "إكسل: استيراد البيانات أو تصدير المستند المحفوظ"
        Me.BtnPasteExcel.AccessibleName = Me.BtnPasteExcel.ToolTip
        Me.BtnPasteExcel.Visible = False
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(635, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 3
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة. F12 يرحّل القيد المعلّق ثم يطبعه"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(686, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 2
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1 أو Ctrl+N)"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(737, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 1
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف (F11)"
        '
        'BtnQaidDon
        '
        Me.BtnQaidDon.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtnQaidDon.Appearance.Options.UseFont = True
        Me.BtnQaidDon.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnQaidDon.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnQaidDon.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnQaidDon.ImageOptions.ImageToTextIndent = 8
        Me.BtnQaidDon.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnQaidDon.ImageOptions.SvgImage = CType(resources.GetObject("BtnQaidDon.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnQaidDon.Location = New System.Drawing.Point(788, 2)
        Me.BtnQaidDon.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnQaidDon.Name = "BtnQaidDon"
        Me.BtnQaidDon.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnQaidDon.Size = New System.Drawing.Size(148, 41)
        Me.BtnQaidDon.TabIndex = 30
        Me.BtnQaidDon.TabStop = False
        Me.BtnQaidDon.Text = "تعليق المستند"
        Me.BtnQaidDon.ToolTip = "اعتماد المستند (ترحيل القيد) أو تعليقه (Ctrl+S)"
        Me.BtnQaidDon.Size = New System.Drawing.Size(165, 41)
        '
        'PanelTop
        '
        Me.PanelTop.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelTop.Controls.Add(Me.GroupControl1)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 23)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(938, 280)
        Me.PanelTop.TabIndex = 101
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.ChKhazenaQemaDate)
        Me.GroupControl1.Controls.Add(Me.TxtUserKhazenaQema)
        Me.GroupControl1.Controls.Add(Me.GroupQaidRow)
        Me.GroupControl1.Controls.Add(Me.BranchID)
        Me.GroupControl1.Controls.Add(Me.LabelControl8)
        Me.GroupControl1.Controls.Add(Me.KhazenaMelsavelAlbaky)
        Me.GroupControl1.Controls.Add(Me.IsQaidFirst)
        Me.GroupControl1.Controls.Add(Me.QaidHeaderTable)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Location = New System.Drawing.Point(3, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(935, 280)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات القيد"
        '
        'QaidHeaderTable
        '
        Me.QaidHeaderTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.QaidHeaderTable.ColumnCount = 15
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 78.0!))
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 108.0!))
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.QaidHeaderTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
    End Sub
End Class
