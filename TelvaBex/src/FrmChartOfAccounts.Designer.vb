<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmChartOfAccounts
    Inherits VelratoAccountEditorForm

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

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmChartOfAccounts))
        Me.components = New System.ComponentModel.Container()
        Me.AccountsContent = New DevExpress.XtraEditors.PanelControl()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.AccountCommands = New System.Windows.Forms.TableLayoutPanel()
        Me.AccountWorkspace = New DevExpress.XtraEditors.PanelControl()
        Me.NewAccount = New DevExpress.XtraEditors.SimpleButton()
        Me.AccountLedger = New DevExpress.XtraEditors.SimpleButton()
        Me.RefreshAccounts = New DevExpress.XtraEditors.SimpleButton()
        Me.MoreActions = New DevExpress.XtraEditors.SimpleButton()
        Me.CloseAction = New DevExpress.XtraEditors.SimpleButton()
        Me.NewAccountCommands = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.MoreAccountCommands = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.AccountRecordCommands = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.LevelsItem = New DevExpress.XtraBars.BarSubItem()
        Me.NewRoot = New DevExpress.XtraBars.BarButtonItem()
        Me.NewChild = New DevExpress.XtraBars.BarButtonItem()
        Me.NewPeer = New DevExpress.XtraBars.BarButtonItem()
        Me.EditAccountItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LedgerItem = New DevExpress.XtraBars.BarButtonItem()
        Me.AnalyticsItem = New DevExpress.XtraBars.BarButtonItem()
        Me.ChangeNumberItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RenumberItem = New DevExpress.XtraBars.BarButtonItem()
        Me.ReparentItem = New DevExpress.XtraBars.BarButtonItem()
        Me.MoveActivity = New DevExpress.XtraBars.BarButtonItem()
        Me.DeleteItem = New DevExpress.XtraBars.BarButtonItem()
        Me.ExportItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LegacyItem = New DevExpress.XtraBars.BarButtonItem()
        Me.SuspendLayout()
        Me.AccountsContent.SuspendLayout()
        Me.AccountCommands.SuspendLayout()
        Me.ChartFieldsIdentityGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.ChartFieldsBasicGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.ChartFieldsGroupAndCost = New System.Windows.Forms.TableLayoutPanel()
        Me.ChartFieldsCostCenterCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ChartFieldsCostCenterField = New System.Windows.Forms.TableLayoutPanel()
        Me.ChartFieldsChartFieldsGroupAndCostCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ChartFieldsTreeCurrNameCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ChartFieldsClassification = New System.Windows.Forms.TableLayoutPanel()
        Me.ChartFieldsChartFieldsClassificationCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ChartFieldsNatureField = New System.Windows.Forms.TableLayoutPanel()
        Me.ChartFieldsChartFieldsNatureFieldCaption = New DevExpress.XtraEditors.LabelControl()
        Me.AccountVisibilityChoice = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ChartFieldsChartFieldsVisibilityCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ChartFieldsTreeNoteCaption = New DevExpress.XtraEditors.LabelControl()
        Me.AccountNumberDisplay = New DevExpress.XtraEditors.ButtonEdit()
        Me.ChartAccountName = New DevExpress.XtraEditors.TextEdit()
        Me.ChartParentDisplay = New DevExpress.XtraEditors.TextEdit()
        Me.AccountLevelDisplay = New DevExpress.XtraEditors.LabelControl()
        Me.ChartFieldsNameAndNumber = New System.Windows.Forms.TableLayoutPanel()
        Me.ChartFieldsChartFieldsNameAndNumberCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ChartFieldsChartFieldsParentCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ChartFieldsTreeTypeCaption = New DevExpress.XtraEditors.LabelControl()
        Me.AccountBalancesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.ChartFieldsOpeningBalances = New System.Windows.Forms.TableLayoutPanel()
        Me.ChartFieldsMelsavelFirstMaCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ChartFieldsMelsavelFirstDaCaption = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1.Text = "بيانات الحساب"
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanel1.Height = 40
        Me.BtnSave.Visible = False
        Me.BtnNew.Visible = False
        Me.BtnDelete.Visible = False
        Me.BtnMoveTreeHaraka.Visible = False
        Me.BtnRenumberTreeChildren.Visible = False
        Me.ShowAllTree.Visible = False
        Me.SidePanelTop.Visible = False
        Me.PanelControl1.Visible = False
        Me.ChartFieldsIdentityGrid.Name = "ChartFieldsIdentityGrid"
        Me.ChartFieldsIdentityGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChartFieldsIdentityGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsIdentityGrid.Padding = New System.Windows.Forms.Padding(7, 1, 7, 1)
        Me.ChartFieldsIdentityGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsIdentityGrid.ColumnCount = 6
        Me.ChartFieldsIdentityGrid.RowCount = 2
        Me.ChartFieldsIdentityGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 76.0!))
        Me.ChartFieldsIdentityGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.0!))
        Me.ChartFieldsIdentityGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 86.0!))
        Me.ChartFieldsIdentityGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.ChartFieldsIdentityGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.ChartFieldsIdentityGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 14.0!))
        Me.ChartFieldsIdentityGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ChartFieldsIdentityGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SidePanel1.Controls.Add(Me.ChartFieldsIdentityGrid)
        Me.AccountNumberDisplay.Name = "AccountNumberDisplay"
        Me.AccountNumberDisplay.AccessibleName = "رقم الحساب"
        Me.AccountNumberDisplay.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.AccountNumberDisplay.Properties.Appearance.Options.UseFont = True
        Me.AccountNumberDisplay.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AccountNumberDisplay.Properties.AutoHeight = False
        Me.AccountNumberDisplay.Properties.NullValuePrompt = "تلقائي"
        Me.ChartAccountName.Name = "ChartAccountName"
        Me.ChartParentDisplay.Name = "ChartParentDisplay"
        Me.ChartParentDisplay.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.ChartParentDisplay.Properties.Appearance.Options.UseFont = True
        Me.ChartParentDisplay.Properties.ReadOnly = True
        Me.AccountLevelDisplay.Name = "AccountLevelDisplay"
        Me.AccountLevelDisplay.Visible = False
        Me.GroupInVisibleField.Controls.Add(Me.AccountLevelDisplay)
        Me.AccountLevelDisplay.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.AccountLevelDisplay.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AccountLevelDisplay.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AccountLevelDisplay.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsNameAndNumber.Name = "ChartFieldsNameAndNumber"
        Me.ChartFieldsNameAndNumber.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChartFieldsNameAndNumber.Margin = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsNameAndNumber.Padding = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsNameAndNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsNameAndNumber.ColumnCount = 2
        Me.ChartFieldsNameAndNumber.RowCount = 1
        Me.ChartFieldsNameAndNumber.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.ChartFieldsNameAndNumber.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ChartFieldsNameAndNumber.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AccountNumberDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountNumberDisplay.Margin = New System.Windows.Forms.Padding(0)
        Me.AccountNumberDisplay.Properties.AutoHeight = False
        Me.ChartFieldsNameAndNumber.Controls.Add(Me.AccountNumberDisplay, 0, 0)
        Me.ChartAccountName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartAccountName.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ChartAccountName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.ChartAccountName.Properties.Appearance.Options.UseFont = True
        Me.ChartAccountName.Properties.AutoHeight = False
        Me.ChartFieldsNameAndNumber.Controls.Add(Me.ChartAccountName, 1, 0)
        Me.ChartFieldsChartFieldsNameAndNumberCaption.Name = "ChartFieldsChartFieldsNameAndNumberCaption"
        Me.ChartFieldsChartFieldsNameAndNumberCaption.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.ChartFieldsChartFieldsNameAndNumberCaption.Appearance.Options.UseFont = True
        Me.ChartFieldsChartFieldsNameAndNumberCaption.Text = "اسم الحساب :"
        Me.ChartFieldsChartFieldsNameAndNumberCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartFieldsChartFieldsNameAndNumberCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ChartFieldsChartFieldsNameAndNumberCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsChartFieldsNameAndNumberCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartFieldsChartFieldsNameAndNumberCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartFieldsChartFieldsNameAndNumberCaption.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsIdentityGrid.Controls.Add(Me.ChartFieldsChartFieldsNameAndNumberCaption, 2, 0)
        Me.ChartFieldsNameAndNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsNameAndNumber.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.ChartFieldsIdentityGrid.Controls.Add(Me.ChartFieldsNameAndNumber, 3, 0)
        Me.ChartFieldsChartFieldsParentCaption.Name = "ChartFieldsChartFieldsParentCaption"
        Me.ChartFieldsChartFieldsParentCaption.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.ChartFieldsChartFieldsParentCaption.Appearance.Options.UseFont = True
        Me.ChartFieldsChartFieldsParentCaption.Text = "الرئيسي :"
        Me.ChartFieldsChartFieldsParentCaption.ToolTip = "اسم الحساب الرئيسي"
        Me.ChartFieldsChartFieldsParentCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartFieldsChartFieldsParentCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ChartFieldsChartFieldsParentCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsChartFieldsParentCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartFieldsChartFieldsParentCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartFieldsChartFieldsParentCaption.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsIdentityGrid.Controls.Add(Me.ChartFieldsChartFieldsParentCaption, 0, 0)
        Me.ChartParentDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartParentDisplay.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.ChartParentDisplay.Properties.AutoHeight = False
        Me.ChartFieldsIdentityGrid.Controls.Add(Me.ChartParentDisplay, 1, 0)
        Me.ChartFieldsTreeTypeCaption.Name = "ChartFieldsTreeTypeCaption"
        Me.ChartFieldsTreeTypeCaption.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.ChartFieldsTreeTypeCaption.Appearance.Options.UseFont = True
        Me.ChartFieldsTreeTypeCaption.Text = "النوع :"
        Me.ChartFieldsTreeTypeCaption.ToolTip = "نوع الحساب"
        Me.ChartFieldsTreeTypeCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartFieldsTreeTypeCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ChartFieldsTreeTypeCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsTreeTypeCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartFieldsTreeTypeCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartFieldsTreeTypeCaption.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsIdentityGrid.Controls.Add(Me.ChartFieldsTreeTypeCaption, 4, 0)
        Me.TreeType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeType.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeType.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TreeType.Properties.Appearance.Options.UseFont = True
        Me.TreeType.Properties.AutoHeight = False
        Me.ChartFieldsIdentityGrid.Controls.Add(Me.TreeType, 5, 0)
        Me.AccountLevelDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountLevelDisplay.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeNum.Properties.ReadOnly = True
        Me.GroupInVisibleField.Controls.Add(Me.TreeNum)
        Me.GroupInVisibleField.Controls.Add(Me.TreeCurrID)
        Me.GroupInVisibleField.Controls.Add(Me.TreeCostID)
        Me.GroupInVisibleField.Controls.Add(Me.BtnClearTreeFocusedRow)
        Me.GroupInVisibleField.Controls.Add(Me.TreeName)
        Me.GroupInVisibleField.Controls.Add(Me.TreeParentName)
        Me.PanelControl1.Controls.Add(Me.BtnRenumberTreeChildren)
        Me.AccountBalancesPage.Name = "AccountBalancesPage"
        Me.XtraTabPage1.Text = "بيانات أساسية"
        Me.XtraTabPage1.Appearance.Header.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.XtraTabPage1.Appearance.Header.Options.UseFont = True
        Me.XtraTabPage1.ImageOptions.SvgImage = CType(resources.GetObject("XtraTabPage1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.XtraTabPage1.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.AccountBalancesPage.Text = "الأرصدة"
        Me.AccountBalancesPage.Appearance.Header.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.AccountBalancesPage.Appearance.Header.Options.UseFont = True
        Me.AccountBalancesPage.ImageOptions.SvgImage = CType(resources.GetObject("AccountBalancesPage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AccountBalancesPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.HideTree.Properties.AutoHeight = False
        Me.IsMa.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.IsMa.Properties.Appearance.Options.UseFont = True
        Me.IsMa.Properties.AutoHeight = False
        Me.IsDa.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.IsDa.Properties.Appearance.Options.UseFont = True
        Me.IsDa.Properties.AutoHeight = False
        Me.HideTree.Properties.OnText = "مخفي"
        Me.HideTree.Properties.OffText = "ظاهر"
        Me.ChShowInAllTreeCost.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.ChShowInAllTreeCost.Properties.Appearance.Options.UseFont = True
        Me.ChShowInAllTreeCost.Text = "جميع مراكز التكلفة"
        Me.ChShowInAllTreeCost.ToolTip = "إظهار الحساب في جميع مراكز التكلفة"
        Me.ChartFieldsBasicGrid.Name = "ChartFieldsBasicGrid"
        Me.ChartFieldsBasicGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChartFieldsBasicGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsBasicGrid.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.ChartFieldsBasicGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsBasicGrid.ColumnCount = 6
        Me.ChartFieldsBasicGrid.RowCount = 3
        Me.ChartFieldsBasicGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 76.0!))
        Me.ChartFieldsBasicGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.0!))
        Me.ChartFieldsBasicGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 86.0!))
        Me.ChartFieldsBasicGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.ChartFieldsBasicGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.ChartFieldsBasicGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 14.0!))
        Me.ChartFieldsBasicGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 66.0!))
        Me.ChartFieldsBasicGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.ChartFieldsBasicGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.XtraTabPage1.Controls.Add(Me.ChartFieldsBasicGrid)
        Me.ChartFieldsGroupAndCost.Name = "ChartFieldsGroupAndCost"
        Me.ChartFieldsGroupAndCost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChartFieldsGroupAndCost.Margin = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsGroupAndCost.Padding = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsGroupAndCost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsGroupAndCost.ColumnCount = 3
        Me.ChartFieldsGroupAndCost.RowCount = 1
        Me.ChartFieldsGroupAndCost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.ChartFieldsGroupAndCost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 84.0!))
        Me.ChartFieldsGroupAndCost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ChartFieldsGroupAndCost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TreeGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.TreeGroup.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TreeGroup.Properties.Appearance.Options.UseFont = True
        Me.TreeGroup.Properties.AutoHeight = False
        Me.TreeGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.TreeGroup.Height = 26
        Me.ChartFieldsGroupAndCost.Controls.Add(Me.TreeGroup, 0, 0)
        Me.ChartFieldsCostCenterCaption.Name = "ChartFieldsCostCenterCaption"
        Me.ChartFieldsCostCenterCaption.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.ChartFieldsCostCenterCaption.Appearance.Options.UseFont = True
        Me.ChartFieldsCostCenterCaption.Text = "مركز التكلفة :"
        Me.ChartFieldsCostCenterCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartFieldsCostCenterCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ChartFieldsCostCenterCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsCostCenterCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartFieldsCostCenterCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartFieldsCostCenterCaption.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsCostCenterCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChartFieldsCostCenterCaption.Height = 26
        Me.ChartFieldsGroupAndCost.Controls.Add(Me.ChartFieldsCostCenterCaption, 1, 0)
        Me.ChartFieldsCostCenterField.Name = "ChartFieldsCostCenterField"
        Me.ChartFieldsCostCenterField.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChartFieldsCostCenterField.Margin = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsCostCenterField.Padding = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsCostCenterField.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChartFieldsCostCenterField.Height = 26
        Me.ChartFieldsCostCenterField.ColumnCount = 3
        Me.ChartFieldsCostCenterField.RowCount = 1
        Me.ChartFieldsCostCenterField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ChartFieldsCostCenterField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ChartFieldsCostCenterField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ChartFieldsCostCenterField.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ChartFieldsGroupAndCost.Controls.Add(Me.ChartFieldsCostCenterField, 2, 0)
        Me.TreeCostName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(0)
        Me.TreeCostName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TreeCostName.Properties.Appearance.Options.UseFont = True
        Me.TreeCostName.Properties.AutoHeight = False
        Me.ChartFieldsCostCenterField.Controls.Add(Me.TreeCostName, 0, 0)
        Me.BtnAddTreeCost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnAddTreeCost.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnAddTreeCost.Text = ""
        Me.BtnAddTreeCost.ToolTip = "إضافة مركز تكلفة"
        Me.BtnAddTreeCost.AccessibleName = "إضافة مركز تكلفة"
        Me.BtnAddTreeCost.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddTreeCost.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddTreeCost.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.BtnAddTreeCost.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.ChartFieldsCostCenterField.Controls.Add(Me.BtnAddTreeCost, 1, 0)
        Me.ChShowInAllTreeCost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChShowInAllTreeCost.Margin = New System.Windows.Forms.Padding(0)
        Me.ChShowInAllTreeCost.Properties.Caption = "جميع مراكز التكلفة"
        Me.ChShowInAllTreeCost.Properties.AutoWidth = True
        Me.ChShowInAllTreeCost.TabStop = True
        Me.ChShowInAllTreeCost.ToolTip = "إظهار الحساب في جميع مراكز التكلفة"
        Me.ChartFieldsCostCenterField.Controls.Add(Me.ChShowInAllTreeCost, 2, 0)
        Me.ChartFieldsChartFieldsGroupAndCostCaption.Name = "ChartFieldsChartFieldsGroupAndCostCaption"
        Me.ChartFieldsChartFieldsGroupAndCostCaption.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.ChartFieldsChartFieldsGroupAndCostCaption.Appearance.Options.UseFont = True
        Me.ChartFieldsChartFieldsGroupAndCostCaption.Text = "المجموعة :"
        Me.ChartFieldsChartFieldsGroupAndCostCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartFieldsChartFieldsGroupAndCostCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ChartFieldsChartFieldsGroupAndCostCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsChartFieldsGroupAndCostCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartFieldsChartFieldsGroupAndCostCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartFieldsChartFieldsGroupAndCostCaption.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsBasicGrid.Controls.Add(Me.ChartFieldsChartFieldsGroupAndCostCaption, 2, 0)
        Me.ChartFieldsGroupAndCost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsGroupAndCost.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.ChartFieldsBasicGrid.Controls.Add(Me.ChartFieldsGroupAndCost, 3, 0)
        Me.ChartFieldsBasicGrid.SetColumnSpan(Me.ChartFieldsGroupAndCost, 3)
        Me.ChartFieldsChartFieldsGroupAndCostCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChartFieldsChartFieldsGroupAndCostCaption.Height = 34
        Me.ChartFieldsTreeCurrNameCaption.Name = "ChartFieldsTreeCurrNameCaption"
        Me.ChartFieldsTreeCurrNameCaption.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.ChartFieldsTreeCurrNameCaption.Appearance.Options.UseFont = True
        Me.ChartFieldsTreeCurrNameCaption.Text = "العملة :"
        Me.ChartFieldsTreeCurrNameCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartFieldsTreeCurrNameCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ChartFieldsTreeCurrNameCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsTreeCurrNameCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartFieldsTreeCurrNameCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartFieldsTreeCurrNameCaption.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsBasicGrid.Controls.Add(Me.ChartFieldsTreeCurrNameCaption, 0, 1)
        Me.TreeCurrName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeCurrName.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeCurrName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TreeCurrName.Properties.Appearance.Options.UseFont = True
        Me.TreeCurrName.Properties.AutoHeight = False
        Me.ChartFieldsBasicGrid.Controls.Add(Me.TreeCurrName, 1, 1)
        Me.TreeCurrName.Dock = System.Windows.Forms.DockStyle.Top
        Me.TreeCurrName.Height = 26
        Me.ChartFieldsTreeCurrNameCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChartFieldsTreeCurrNameCaption.Height = 34
        Me.ChartFieldsClassification.Name = "ChartFieldsClassification"
        Me.ChartFieldsClassification.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChartFieldsClassification.Margin = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsClassification.Padding = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsClassification.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsClassification.ColumnCount = 2
        Me.ChartFieldsClassification.RowCount = 2
        Me.ChartFieldsClassification.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 76.0!))
        Me.ChartFieldsClassification.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ChartFieldsClassification.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ChartFieldsClassification.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AccountClassPicker.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountClassPicker.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.AccountClassPicker.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.AccountClassPicker.Properties.Appearance.Options.UseFont = True
        Me.AccountClassPicker.Properties.AutoHeight = False
        Me.ChartFieldsClassification.Controls.Add(Me.AccountClassPicker, 1, 0)
        Me.LblAccountClassState.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblAccountClassState.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblAccountClassState.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblAccountClassState.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblAccountClassState.Appearance.Options.UseFont = True
        Me.LblAccountClassState.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LblAccountClassState.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        Me.LblAccountClassState.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LblAccountClassState.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblAccountClassState.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsClassification.Controls.Add(Me.LblAccountClassState, 0, 1)
        Me.ChartFieldsClassification.SetColumnSpan(Me.LblAccountClassState, 2)
        Me.ChartFieldsChartFieldsClassificationCaption.Name = "ChartFieldsChartFieldsClassificationCaption"
        Me.ChartFieldsChartFieldsClassificationCaption.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.ChartFieldsChartFieldsClassificationCaption.Appearance.Options.UseFont = True
        Me.ChartFieldsChartFieldsClassificationCaption.Text = "التصنيف :"
        Me.ChartFieldsChartFieldsClassificationCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartFieldsChartFieldsClassificationCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ChartFieldsChartFieldsClassificationCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsChartFieldsClassificationCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartFieldsChartFieldsClassificationCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartFieldsChartFieldsClassificationCaption.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsClassification.Controls.Add(Me.ChartFieldsChartFieldsClassificationCaption, 0, 0)
        Me.ChartFieldsClassification.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsBasicGrid.Controls.Add(Me.ChartFieldsClassification, 0, 0)
        Me.ChartFieldsBasicGrid.SetColumnSpan(Me.ChartFieldsClassification, 2)
        Me.ChartFieldsChartFieldsClassificationCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChartFieldsChartFieldsClassificationCaption.Height = 34
        Me.ChartFieldsChartFieldsClassificationCaption.ToolTip = "تصنيف الحساب"
        Me.ChartFieldsNatureField.Name = "ChartFieldsNatureField"
        Me.ChartFieldsNatureField.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChartFieldsNatureField.Margin = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsNatureField.Padding = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsNatureField.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsNatureField.ColumnCount = 5
        Me.ChartFieldsNatureField.RowCount = 1
        Me.ChartFieldsNatureField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.ChartFieldsNatureField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 84.0!))
        Me.ChartFieldsNatureField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ChartFieldsNatureField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ChartFieldsNatureField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ChartFieldsNatureField.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IsMa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IsMa.Margin = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsNatureField.Controls.Add(Me.IsMa, 2, 0)
        Me.IsDa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IsDa.Margin = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsNatureField.Controls.Add(Me.IsDa, 3, 0)
        Me.ChartFieldsChartFieldsNatureFieldCaption.Name = "ChartFieldsChartFieldsNatureFieldCaption"
        Me.ChartFieldsChartFieldsNatureFieldCaption.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.ChartFieldsChartFieldsNatureFieldCaption.Appearance.Options.UseFont = True
        Me.ChartFieldsChartFieldsNatureFieldCaption.Text = "الطبيعة :"
        Me.ChartFieldsChartFieldsNatureFieldCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartFieldsChartFieldsNatureFieldCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ChartFieldsChartFieldsNatureFieldCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsChartFieldsNatureFieldCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartFieldsChartFieldsNatureFieldCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartFieldsChartFieldsNatureFieldCaption.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsNatureField.Controls.Add(Me.ChartFieldsChartFieldsNatureFieldCaption, 1, 0)
        Me.ChartFieldsNatureField.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsNatureField.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.ChartFieldsBasicGrid.Controls.Add(Me.ChartFieldsNatureField, 3, 1)
        Me.ChartFieldsNatureField.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChartFieldsNatureField.Height = 26
        Me.ChartFieldsChartFieldsNatureFieldCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChartFieldsChartFieldsNatureFieldCaption.Height = 26
        Me.AccountVisibilityChoice.Name = "AccountVisibilityChoice"
        Me.AccountVisibilityChoice.AccessibleName = "ظهور الحساب"
        Me.AccountVisibilityChoice.ToolTip = "ظهور الحساب في الدليل"
        Me.AccountVisibilityChoice.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.AccountVisibilityChoice.Properties.Appearance.Options.UseFont = True
        Me.AccountVisibilityChoice.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AccountVisibilityChoice.Properties.Buttons.Clear()
        Me.AccountVisibilityChoice.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AccountVisibilityChoice.Properties.Items.AddRange(New Object() {"ظاهر", "مخفي"})
        Me.AccountVisibilityChoice.SelectedIndex = 0
        Me.ChartFieldsChartFieldsVisibilityCaption.Name = "ChartFieldsChartFieldsVisibilityCaption"
        Me.ChartFieldsChartFieldsVisibilityCaption.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.ChartFieldsChartFieldsVisibilityCaption.Appearance.Options.UseFont = True
        Me.ChartFieldsChartFieldsVisibilityCaption.Text = "الظهور :"
        Me.ChartFieldsChartFieldsVisibilityCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartFieldsChartFieldsVisibilityCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ChartFieldsChartFieldsVisibilityCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsChartFieldsVisibilityCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartFieldsChartFieldsVisibilityCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartFieldsChartFieldsVisibilityCaption.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsBasicGrid.Controls.Add(Me.ChartFieldsChartFieldsVisibilityCaption, 4, 1)
        Me.AccountVisibilityChoice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountVisibilityChoice.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.AccountVisibilityChoice.Properties.AutoHeight = False
        Me.ChartFieldsBasicGrid.Controls.Add(Me.AccountVisibilityChoice, 5, 1)
        Me.AccountVisibilityChoice.Dock = System.Windows.Forms.DockStyle.Top
        Me.AccountVisibilityChoice.Height = 26
        Me.ChartFieldsChartFieldsVisibilityCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChartFieldsChartFieldsVisibilityCaption.Height = 34
        Me.GroupInVisibleField.Controls.Add(Me.HideTree)
        Me.HideTree.Visible = False
        Me.ChartFieldsTreeNoteCaption.Name = "ChartFieldsTreeNoteCaption"
        Me.ChartFieldsTreeNoteCaption.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.ChartFieldsTreeNoteCaption.Appearance.Options.UseFont = True
        Me.ChartFieldsTreeNoteCaption.Text = "ملاحظات :"
        Me.ChartFieldsTreeNoteCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartFieldsTreeNoteCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ChartFieldsTreeNoteCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsTreeNoteCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartFieldsTreeNoteCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartFieldsTreeNoteCaption.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsBasicGrid.Controls.Add(Me.ChartFieldsTreeNoteCaption, 0, 2)
        Me.TreeNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeNote.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeNote.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TreeNote.Properties.Appearance.Options.UseFont = True
        Me.TreeNote.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.ChartFieldsBasicGrid.Controls.Add(Me.TreeNote, 1, 2)
        Me.ChartFieldsBasicGrid.SetColumnSpan(Me.TreeNote, 5)
        Me.GroupControl2.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GroupControl2.AppearanceCaption.Options.UseFont = True
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl2.Height = 70
        Me.AccountBalancesPage.Controls.Add(Me.GroupControl2)
        Me.ChartFieldsOpeningBalances.Name = "ChartFieldsOpeningBalances"
        Me.ChartFieldsOpeningBalances.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChartFieldsOpeningBalances.Margin = New System.Windows.Forms.Padding(0)
        Me.ChartFieldsOpeningBalances.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.ChartFieldsOpeningBalances.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsOpeningBalances.ColumnCount = 4
        Me.ChartFieldsOpeningBalances.RowCount = 2
        Me.ChartFieldsOpeningBalances.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.ChartFieldsOpeningBalances.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ChartFieldsOpeningBalances.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.ChartFieldsOpeningBalances.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ChartFieldsOpeningBalances.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ChartFieldsOpeningBalances.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GroupControl2.Controls.Add(Me.ChartFieldsOpeningBalances)
        Me.ChartFieldsMelsavelFirstMaCaption.Name = "ChartFieldsMelsavelFirstMaCaption"
        Me.ChartFieldsMelsavelFirstMaCaption.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.ChartFieldsMelsavelFirstMaCaption.Appearance.Options.UseFont = True
        Me.ChartFieldsMelsavelFirstMaCaption.Text = "مدين أول المدة :"
        Me.ChartFieldsMelsavelFirstMaCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartFieldsMelsavelFirstMaCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ChartFieldsMelsavelFirstMaCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsMelsavelFirstMaCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartFieldsMelsavelFirstMaCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartFieldsMelsavelFirstMaCaption.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsOpeningBalances.Controls.Add(Me.ChartFieldsMelsavelFirstMaCaption, 0, 0)
        Me.MelsavelFirstMa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MelsavelFirstMa.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.MelsavelFirstMa.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.MelsavelFirstMa.Properties.Appearance.Options.UseFont = True
        Me.MelsavelFirstMa.Properties.AutoHeight = False
        Me.ChartFieldsOpeningBalances.Controls.Add(Me.MelsavelFirstMa, 1, 0)
        Me.ChartFieldsMelsavelFirstDaCaption.Name = "ChartFieldsMelsavelFirstDaCaption"
        Me.ChartFieldsMelsavelFirstDaCaption.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.ChartFieldsMelsavelFirstDaCaption.Appearance.Options.UseFont = True
        Me.ChartFieldsMelsavelFirstDaCaption.Text = "دائن أول المدة :"
        Me.ChartFieldsMelsavelFirstDaCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ChartFieldsMelsavelFirstDaCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.ChartFieldsMelsavelFirstDaCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartFieldsMelsavelFirstDaCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ChartFieldsMelsavelFirstDaCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChartFieldsMelsavelFirstDaCaption.Appearance.Options.UseTextOptions = True
        Me.ChartFieldsOpeningBalances.Controls.Add(Me.ChartFieldsMelsavelFirstDaCaption, 2, 0)
        Me.MelsavelFirstDa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MelsavelFirstDa.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.MelsavelFirstDa.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.MelsavelFirstDa.Properties.Appearance.Options.UseFont = True
        Me.MelsavelFirstDa.Properties.AutoHeight = False
        Me.ChartFieldsOpeningBalances.Controls.Add(Me.MelsavelFirstDa, 3, 0)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl36)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl35)
        Me.GroupInVisibleField.Controls.Add(Me.ShowAllTree)
        Me.GroupInVisibleField.Controls.Add(Me.ShowSubLedgerParties)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl15)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl3)
        Me.GroupInVisibleField.Controls.Add(Me.ContCode)
        Me.GroupInVisibleField.Controls.Add(Me.MobileNo)
        Me.GroupInVisibleField.Controls.Add(Me.lbl_mobile)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl4)
        Me.GroupInVisibleField.Controls.Add(Me.LblAccountClass)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl7)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl1)
        Me.GroupInVisibleField.Controls.Add(Me.LblTreeParentNum)
        Me.GroupInVisibleField.Controls.Add(Me.LabelMa)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl6)
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Text = "دليل الحسابات"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Text = "اختر حسابًا لعرض بياناته أو حركته."
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.AccountCommands.Name = "AccountCommands"
        Me.AccountCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.AccountCommands.Height = 49
        Me.AccountCommands.Padding = New System.Windows.Forms.Padding(4)
        Me.AccountCommands.Margin = New System.Windows.Forms.Padding(0)
        Me.AccountCommands.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AccountCommands.RowCount = 1
        Me.AccountCommands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AccountCommands.ColumnCount = 8
        Me.AccountCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 108.0!))
        Me.NewAccount.Name = "NewAccount"
        Me.NewAccount.Text = "جديد"
        Me.NewAccount.AccessibleName = "جديد"
        Me.NewAccount.ToolTip = "إضافة حساب رئيسي أو فرعي أو في نفس المستوى (F1)"
        Me.NewAccount.Dock = System.Windows.Forms.DockStyle.None
        Me.NewAccount.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.NewAccount.Size = New System.Drawing.Size(104, 41)
        Me.NewAccount.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.NewAccount.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.NewAccount.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.NewAccount.Appearance.Options.UseFont = True
        Me.NewAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NewAccount.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.NewAccount.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.NewAccount.ImageOptions.SvgImage = CType(resources.GetObject("NewAccount.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AccountCommands.Controls.Add(Me.NewAccount, 0, 0)
        Me.AccountCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 108.0!))
        Me.AccountLedger.Name = "AccountLedger"
        Me.AccountLedger.Text = "كشف"
        Me.AccountLedger.AccessibleName = "كشف"
        Me.AccountLedger.ToolTip = "عرض كشف حركة الحساب المحدد"
        Me.AccountLedger.Dock = System.Windows.Forms.DockStyle.None
        Me.AccountLedger.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.AccountLedger.Size = New System.Drawing.Size(104, 41)
        Me.AccountLedger.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.AccountLedger.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.AccountLedger.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.AccountLedger.Appearance.Options.UseFont = True
        Me.AccountLedger.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AccountLedger.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.AccountLedger.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.AccountLedger.ImageOptions.SvgImage = CType(resources.GetObject("AccountLedger.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AccountCommands.Controls.Add(Me.AccountLedger, 1, 0)
        Me.AccountCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 108.0!))
        Me.RefreshAccounts.Name = "RefreshAccounts"
        Me.RefreshAccounts.Text = "تحديث"
        Me.RefreshAccounts.AccessibleName = "تحديث"
        Me.RefreshAccounts.ToolTip = "تحديث الدليل والأرصدة (F5)"
        Me.RefreshAccounts.Dock = System.Windows.Forms.DockStyle.None
        Me.RefreshAccounts.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.RefreshAccounts.Size = New System.Drawing.Size(104, 41)
        Me.RefreshAccounts.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.RefreshAccounts.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.RefreshAccounts.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.RefreshAccounts.Appearance.Options.UseFont = True
        Me.RefreshAccounts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RefreshAccounts.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.RefreshAccounts.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.RefreshAccounts.ImageOptions.SvgImage = CType(resources.GetObject("RefreshAccounts.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AccountCommands.Controls.Add(Me.RefreshAccounts, 2, 0)
        Me.AccountCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 108.0!))
        Me.MoreActions.Name = "MoreActions"
        Me.MoreActions.Text = "أدوات"
        Me.MoreActions.AccessibleName = "أدوات"
        Me.MoreActions.ToolTip = "خيارات العرض والترقيم والنقل والتصدير"
        Me.MoreActions.Dock = System.Windows.Forms.DockStyle.None
        Me.MoreActions.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.MoreActions.Size = New System.Drawing.Size(104, 41)
        Me.MoreActions.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.MoreActions.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.MoreActions.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.MoreActions.Appearance.Options.UseFont = True
        Me.MoreActions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.MoreActions.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.MoreActions.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.MoreActions.ImageOptions.SvgImage = CType(resources.GetObject("MoreActions.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AccountCommands.Controls.Add(Me.MoreActions, 3, 0)
        Me.AccountCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 108.0!))
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.AccessibleName = "طباعة"
        Me.BtnPrint.ToolTip = "طباعة الدليل (F12)"
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.None
        Me.BtnPrint.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.BtnPrint.Size = New System.Drawing.Size(104, 41)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnPrint.Appearance.Options.UseFont = True
        Me.BtnPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AccountCommands.Controls.Add(Me.BtnPrint, 4, 0)
        Me.AccountCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 108.0!))
        Me.BtnExcel.Name = "BtnExcel"
        Me.BtnExcel.Text = "استيراد"
        Me.BtnExcel.AccessibleName = "استيراد"
        Me.BtnExcel.ToolTip = "استيراد الحسابات من إكسل"
        Me.BtnExcel.Dock = System.Windows.Forms.DockStyle.None
        Me.BtnExcel.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.BtnExcel.Size = New System.Drawing.Size(104, 41)
        Me.BtnExcel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnExcel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnExcel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnExcel.Appearance.Options.UseFont = True
        Me.BtnExcel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BtnExcel.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.BtnExcel.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnExcel.ImageOptions.SvgImage = CType(resources.GetObject("BtnExcel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AccountCommands.Controls.Add(Me.BtnExcel, 5, 0)
        Me.AccountCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 108.0!))
        Me.CloseAction.Name = "CloseAction"
        Me.CloseAction.Text = "إغلاق"
        Me.CloseAction.AccessibleName = "إغلاق"
        Me.CloseAction.ToolTip = "إغلاق دليل الحسابات (Esc)"
        Me.CloseAction.Dock = System.Windows.Forms.DockStyle.None
        Me.CloseAction.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.CloseAction.Size = New System.Drawing.Size(104, 41)
        Me.CloseAction.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CloseAction.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.CloseAction.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.CloseAction.Appearance.Options.UseFont = True
        Me.CloseAction.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CloseAction.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.CloseAction.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.CloseAction.ImageOptions.SvgImage = CType(resources.GetObject("CloseAction.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AccountCommands.Controls.Add(Me.CloseAction, 6, 0)
        Me.AccountCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.NewAccountCommands.Name = "NewAccountCommands"
        Me.MoreAccountCommands.Name = "MoreAccountCommands"
        Me.AccountRecordCommands.Name = "AccountRecordCommands"
        Me.NewAccountCommands.Manager = Me.BarManager1
        Me.MoreAccountCommands.Manager = Me.BarManager1
        Me.AccountRecordCommands.Manager = Me.BarManager1
        Me.LevelsItem.Name = "LevelsItem"
        Me.LevelsItem.Caption = "مستوى العرض"
        Me.LevelsItem.ImageOptions.SvgImage = CType(resources.GetObject("LevelsItem.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.NewRoot.Name = "NewRoot"
        Me.NewRoot.Caption = "حساب رئيسي"
        Me.NewRoot.ImageOptions.SvgImage = CType(resources.GetObject("NewRoot.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.NewChild.Name = "NewChild"
        Me.NewChild.Caption = "حساب فرعي"
        Me.NewChild.ImageOptions.SvgImage = CType(resources.GetObject("NewChild.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.NewPeer.Name = "NewPeer"
        Me.NewPeer.Caption = "حساب في نفس المستوى"
        Me.NewPeer.ImageOptions.SvgImage = CType(resources.GetObject("NewPeer.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.EditAccountItem.Name = "EditAccountItem"
        Me.EditAccountItem.Caption = "تعديل الحساب"
        Me.EditAccountItem.ImageOptions.SvgImage = CType(resources.GetObject("EditAccountItem.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.LedgerItem.Name = "LedgerItem"
        Me.LedgerItem.Caption = "كشف الحساب"
        Me.LedgerItem.ImageOptions.SvgImage = CType(resources.GetObject("LedgerItem.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AnalyticsItem.Name = "AnalyticsItem"
        Me.AnalyticsItem.Caption = "الحسابات التحليلية"
        Me.AnalyticsItem.ImageOptions.SvgImage = CType(resources.GetObject("AnalyticsItem.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ChangeNumberItem.Name = "ChangeNumberItem"
        Me.ChangeNumberItem.Caption = "تغيير رقم الحساب"
        Me.ChangeNumberItem.ImageOptions.SvgImage = CType(resources.GetObject("ChangeNumberItem.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.RenumberItem.Name = "RenumberItem"
        Me.RenumberItem.Caption = "إعادة تسلسل الحسابات الفرعية"
        Me.RenumberItem.ImageOptions.SvgImage = CType(resources.GetObject("RenumberItem.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ReparentItem.Name = "ReparentItem"
        Me.ReparentItem.Caption = "نقل الحساب إلى حساب رئيسي آخر"
        Me.ReparentItem.ImageOptions.SvgImage = CType(resources.GetObject("ReparentItem.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.MoveActivity.Name = "MoveActivity"
        Me.MoveActivity.Caption = "نقل حركة الحساب"
        Me.MoveActivity.ImageOptions.SvgImage = CType(resources.GetObject("MoveActivity.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.DeleteItem.Name = "DeleteItem"
        Me.DeleteItem.Caption = "حذف الحساب"
        Me.DeleteItem.ImageOptions.SvgImage = CType(resources.GetObject("DeleteItem.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ExportItem.Name = "ExportItem"
        Me.ExportItem.Caption = "تصدير إكسل"
        Me.ExportItem.ImageOptions.SvgImage = CType(resources.GetObject("ExportItem.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.LegacyItem.Name = "LegacyItem"
        Me.LegacyItem.Caption = "الدليل السابق"
        Me.LegacyItem.ImageOptions.SvgImage = CType(resources.GetObject("LegacyItem.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Level0 = New DevExpress.XtraBars.BarButtonItem()
        Me.Level0.Name = "Level0"
        Me.Level0.Caption = "المستوى 0"
        Me.Level0.ImageOptions.SvgImage = CType(resources.GetObject("Level0.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Level1 = New DevExpress.XtraBars.BarButtonItem()
        Me.Level1.Name = "Level1"
        Me.Level1.Caption = "المستوى 1"
        Me.Level1.ImageOptions.SvgImage = CType(resources.GetObject("Level1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Level2 = New DevExpress.XtraBars.BarButtonItem()
        Me.Level2.Name = "Level2"
        Me.Level2.Caption = "المستوى 2"
        Me.Level2.ImageOptions.SvgImage = CType(resources.GetObject("Level2.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Level3 = New DevExpress.XtraBars.BarButtonItem()
        Me.Level3.Name = "Level3"
        Me.Level3.Caption = "المستوى 3"
        Me.Level3.ImageOptions.SvgImage = CType(resources.GetObject("Level3.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Level4 = New DevExpress.XtraBars.BarButtonItem()
        Me.Level4.Name = "Level4"
        Me.Level4.Caption = "المستوى 4"
        Me.Level4.ImageOptions.SvgImage = CType(resources.GetObject("Level4.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Level5 = New DevExpress.XtraBars.BarButtonItem()
        Me.Level5.Name = "Level5"
        Me.Level5.Caption = "المستوى 5"
        Me.Level5.ImageOptions.SvgImage = CType(resources.GetObject("Level5.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Level6 = New DevExpress.XtraBars.BarButtonItem()
        Me.Level6.Name = "Level6"
        Me.Level6.Caption = "المستوى 6"
        Me.Level6.ImageOptions.SvgImage = CType(resources.GetObject("Level6.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Level7 = New DevExpress.XtraBars.BarButtonItem()
        Me.Level7.Name = "Level7"
        Me.Level7.Caption = "المستوى 7"
        Me.Level7.ImageOptions.SvgImage = CType(resources.GetObject("Level7.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Level8 = New DevExpress.XtraBars.BarButtonItem()
        Me.Level8.Name = "Level8"
        Me.Level8.Caption = "المستوى 8"
        Me.Level8.ImageOptions.SvgImage = CType(resources.GetObject("Level8.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Level9 = New DevExpress.XtraBars.BarButtonItem()
        Me.Level9.Name = "Level9"
        Me.Level9.Caption = "المستوى 9"
        Me.Level9.ImageOptions.SvgImage = CType(resources.GetObject("Level9.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AccountWorkspace.Name = "AccountWorkspace"
        Me.AccountWorkspace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountWorkspace.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.AccountWorkspace.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.AccountsContent.Name = "AccountsContent"
        Me.AccountsContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountsContent.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.AccountsContent.Controls.Add(Me.AccountWorkspace)
        Me.AccountsContent.Controls.Add(Me.StatusLabel)
        Me.AccountsContent.Controls.Add(Me.AccountCommands)
        Me.AccountsContent.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.AccountsContent)
        Me.ClientSize = New System.Drawing.Size(898, 600)
        Me.MinimumSize = New System.Drawing.Size(900, 520)
        Me.IconOptions.Image = My.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmChartOfAccounts"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الحسابات | دليل الحسابات"
        Me.AccountCommands.ResumeLayout(False)
        Me.AccountsContent.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Private ChartFieldsIdentityGrid As System.Windows.Forms.TableLayoutPanel
    Private ChartFieldsBasicGrid As System.Windows.Forms.TableLayoutPanel
    Private ChartFieldsGroupAndCost As System.Windows.Forms.TableLayoutPanel
    Private ChartFieldsCostCenterCaption As DevExpress.XtraEditors.LabelControl
    Private ChartFieldsCostCenterField As System.Windows.Forms.TableLayoutPanel
    Private ChartFieldsChartFieldsGroupAndCostCaption As DevExpress.XtraEditors.LabelControl
    Private ChartFieldsTreeCurrNameCaption As DevExpress.XtraEditors.LabelControl
    Private ChartFieldsClassification As System.Windows.Forms.TableLayoutPanel
    Private ChartFieldsChartFieldsClassificationCaption As DevExpress.XtraEditors.LabelControl
    Private ChartFieldsNatureField As System.Windows.Forms.TableLayoutPanel
    Private ChartFieldsChartFieldsNatureFieldCaption As DevExpress.XtraEditors.LabelControl
    Private AccountVisibilityChoice As DevExpress.XtraEditors.ComboBoxEdit
    Private ChartFieldsChartFieldsVisibilityCaption As DevExpress.XtraEditors.LabelControl
    Private ChartFieldsTreeNoteCaption As DevExpress.XtraEditors.LabelControl
    Private AccountNumberDisplay As DevExpress.XtraEditors.ButtonEdit
    Private ChartAccountName As DevExpress.XtraEditors.TextEdit
    Private ChartParentDisplay As DevExpress.XtraEditors.TextEdit
    Private AccountLevelDisplay As DevExpress.XtraEditors.LabelControl
    Private ChartFieldsNameAndNumber As System.Windows.Forms.TableLayoutPanel
    Private ChartFieldsChartFieldsNameAndNumberCaption As DevExpress.XtraEditors.LabelControl
    Private ChartFieldsChartFieldsParentCaption As DevExpress.XtraEditors.LabelControl
    Private ChartFieldsTreeTypeCaption As DevExpress.XtraEditors.LabelControl
    Private AccountBalancesPage As DevExpress.XtraTab.XtraTabPage
    Private ChartFieldsOpeningBalances As System.Windows.Forms.TableLayoutPanel
    Private ChartFieldsMelsavelFirstMaCaption As DevExpress.XtraEditors.LabelControl
    Private ChartFieldsMelsavelFirstDaCaption As DevExpress.XtraEditors.LabelControl
    Private AccountsContent As DevExpress.XtraEditors.PanelControl
    Private HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend AccountCommands As System.Windows.Forms.TableLayoutPanel
    Private AccountWorkspace As DevExpress.XtraEditors.PanelControl
    Friend NewAccount As DevExpress.XtraEditors.SimpleButton
    Friend AccountLedger As DevExpress.XtraEditors.SimpleButton
    Friend RefreshAccounts As DevExpress.XtraEditors.SimpleButton
    Friend MoreActions As DevExpress.XtraEditors.SimpleButton
    Friend CloseAction As DevExpress.XtraEditors.SimpleButton
    Friend NewAccountCommands As DevExpress.XtraBars.PopupMenu
    Friend MoreAccountCommands As DevExpress.XtraBars.PopupMenu
    Friend AccountRecordCommands As DevExpress.XtraBars.PopupMenu
    Private LevelsItem As DevExpress.XtraBars.BarSubItem
    Friend LevelItems As DevExpress.XtraBars.BarButtonItem()
    Friend WithEvents Level0 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Level1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Level2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Level3 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Level4 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Level5 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Level6 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Level7 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Level8 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Level9 As DevExpress.XtraBars.BarButtonItem
    Friend NewRoot As DevExpress.XtraBars.BarButtonItem
    Friend NewChild As DevExpress.XtraBars.BarButtonItem
    Friend NewPeer As DevExpress.XtraBars.BarButtonItem
    Friend EditAccountItem As DevExpress.XtraBars.BarButtonItem
    Friend LedgerItem As DevExpress.XtraBars.BarButtonItem
    Friend AnalyticsItem As DevExpress.XtraBars.BarButtonItem
    Friend ChangeNumberItem As DevExpress.XtraBars.BarButtonItem
    Friend RenumberItem As DevExpress.XtraBars.BarButtonItem
    Friend ReparentItem As DevExpress.XtraBars.BarButtonItem
    Friend MoveActivity As DevExpress.XtraBars.BarButtonItem
    Friend DeleteItem As DevExpress.XtraBars.BarButtonItem
    Friend ExportItem As DevExpress.XtraBars.BarButtonItem
    Friend LegacyItem As DevExpress.XtraBars.BarButtonItem

End Class
