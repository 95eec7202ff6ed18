<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmAccountCard
    Inherits VelratoAccountEditorForm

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAccountCard))
        Me.AccountsContent = New DevExpress.XtraEditors.PanelControl()
        Me.AccountRegisterHost = New DevExpress.XtraEditors.PanelControl()
        Me.AccountEditorHost = New DevExpress.XtraEditors.PanelControl()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.AccountSecrecyEditor = New VelratoDocumentClassificationEditor()
        Me.AccountCommands = New DevExpress.XtraEditors.PanelControl()
        Me.SaveAccount = New DevExpress.XtraEditors.SimpleButton()
        Me.DeleteAccount = New DevExpress.XtraEditors.SimpleButton()
        Me.NewAccount = New DevExpress.XtraEditors.SimpleButton()
        Me.AccountLedger = New DevExpress.XtraEditors.SimpleButton()
        Me.RefreshAccounts = New DevExpress.XtraEditors.SimpleButton()
        Me.MoreActions = New DevExpress.XtraEditors.DropDownButton()
        Me.CardRecordMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.CardToolsMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.CardMenuOpen = New DevExpress.XtraBars.BarButtonItem()
        Me.CardMenuLedger = New DevExpress.XtraBars.BarButtonItem()
        Me.CardMenuExport = New DevExpress.XtraBars.BarButtonItem()
        Me.CardMenuNumber = New DevExpress.XtraBars.BarButtonItem()
        Me.CardMenuMove = New DevExpress.XtraBars.BarButtonItem()
        Me.CardFieldsIdentityGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsBasicGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsPhoneField = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsCardFieldsPhoneFieldCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsGroupAndCost = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsCostCenterCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsCostCenterField = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsCardFieldsGroupAndCostCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsTreeCurrNameCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsClassification = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsCardFieldsClassificationCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsNatureField = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsCardFieldsNatureFieldCaption = New DevExpress.XtraEditors.LabelControl()
        Me.AccountVisibilityChoice = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CardFieldsCardFieldsVisibilityCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsTreeNoteCaption = New DevExpress.XtraEditors.LabelControl()
        Me.AccountNumberDisplay = New DevExpress.XtraEditors.ButtonEdit()
        Me.AccountLevelDisplay = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsNameAndNumber = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsCardFieldsNameAndNumberCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsTreeParentNameCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsTreeTypeCaption = New DevExpress.XtraEditors.LabelControl()
        Me.AccountBalancesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.CardFieldsOpeningBalances = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsMelsavelFirstMaCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsMelsavelFirstDaCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsAddressGridScroll = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.CardFieldsAddressGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsTreeAddressCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsTreeLocationCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsTreeCityCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsTreeNatCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsTreeIdTypeCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsTreeIdNumberCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsTreeDetailsCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsShiftGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsShiftSettlementTreeNameCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmployeeGridScroll = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.CardFieldsEmployeeGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsEmpNickNameCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpDepartCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpIdNoCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpDateStartCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpBankCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpBankNoCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpBioIDCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpPayrollGroupCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpMoratabCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpHouresCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpHouresMoratabCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpHouresPlusMoratabCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpPayrollActiveCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsEmpNoteCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsVehicleGridScroll = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.CardFieldsVehicleGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.CardFieldsCarNameCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsCarIDNoCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsCarEngineCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsCarCountryCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsCarYearMadeCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsCarColorCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsCarMeterCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CardFieldsCarMoreInfoCaption = New DevExpress.XtraEditors.LabelControl()
        Me.SuspendLayout()
        Me.AccountsContent.SuspendLayout()
        Me.GroupControl1.SuspendLayout()
        Me.SidePanel1.SuspendLayout()
        Me.XtraTabControl1.SuspendLayout()
        Me.AccountCommands.SuspendLayout()
        CType(Me.CardRecordMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CardToolsMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        'AccountsContent
        Me.AccountsContent.Name = "AccountsContent"
        Me.AccountRegisterHost.Name = "AccountRegisterHost"
        Me.AccountEditorHost.Name = "AccountEditorHost"
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.AccountCommands.Name = "AccountCommands"
        Me.SaveAccount.Name = "SaveAccount"
        Me.DeleteAccount.Name = "DeleteAccount"
        Me.NewAccount.Name = "NewAccount"
        Me.AccountLedger.Name = "AccountLedger"
        Me.RefreshAccounts.Name = "RefreshAccounts"
        Me.MoreActions.Name = "MoreActions"
        'HeaderLabel
        Me.HeaderLabel.Text = "بطاقة الحساب"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(44, 4, 44, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        'AccountSecrecyEditor
        Me.AccountSecrecyEditor.Name = "AccountSecrecyEditor"
        Me.AccountSecrecyEditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.AccountSecrecyEditor.Size = New System.Drawing.Size(30, 28)
        Me.AccountSecrecyEditor.TabIndex = 20
        Me.HeaderLabel.Controls.Add(Me.AccountSecrecyEditor)
        'AccountsContent
        Me.AccountsContent.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.AccountEditorHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.AccountRegisterHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.AccountCommands.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.AccountsContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountsContent.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.AccountEditorHost.Dock = System.Windows.Forms.DockStyle.Top
        Me.AccountEditorHost.Height = 271
        Me.AccountEditorHost.MinimumSize = New System.Drawing.Size(0, 271)
        Me.AccountRegisterHost.Dock = System.Windows.Forms.DockStyle.Fill
        'AccountEditorHost
        Me.AccountEditorHost.Controls.Add(Me.GroupControl1)
        Me.AccountsContent.Controls.Add(Me.AccountRegisterHost)
        Me.AccountsContent.Controls.Add(Me.AccountEditorHost)
        'AccountCommands
        Me.AccountCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.AccountCommands.Height = 45
        Me.AccountCommands.MinimumSize = New System.Drawing.Size(0, 45)
        Me.AccountCommands.MaximumSize = New System.Drawing.Size(0, 45)
        Me.AccountCommands.Padding = New System.Windows.Forms.Padding(2)
        Me.MoreActions.Text = ""
        Me.MoreActions.AccessibleName = "المزيد من أوامر الحساب"
        Me.MoreActions.ToolTip = "المزيد من أوامر الحساب"
        Me.MoreActions.TabStop = False
        Me.MoreActions.Dock = System.Windows.Forms.DockStyle.Right
        Me.MoreActions.Size = New System.Drawing.Size(51, 41)
        Me.MoreActions.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.MoreActions.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.MoreActions.ImageOptions.SvgImage = CType(resources.GetObject("MoreActions.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.MoreActions.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.AccountCommands.Controls.Add(Me.MoreActions)
        Me.BtnExcel.Text = ""
        Me.BtnExcel.AccessibleName = "استيراد الحسابات من إكسل"
        Me.BtnExcel.ToolTip = "استيراد الحسابات من إكسل"
        Me.BtnExcel.TabStop = False
        Me.BtnExcel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnExcel.Size = New System.Drawing.Size(51, 41)
        Me.BtnExcel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnExcel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnExcel.ImageOptions.SvgImage = CType(resources.GetObject("BtnExcel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnExcel.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.AccountCommands.Controls.Add(Me.BtnExcel)
        Me.RefreshAccounts.Text = ""
        Me.RefreshAccounts.AccessibleName = "تحديث الحسابات (F5)"
        Me.RefreshAccounts.ToolTip = "تحديث الحسابات (F5)"
        Me.RefreshAccounts.TabStop = False
        Me.RefreshAccounts.Dock = System.Windows.Forms.DockStyle.Right
        Me.RefreshAccounts.Size = New System.Drawing.Size(51, 41)
        Me.RefreshAccounts.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.RefreshAccounts.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.RefreshAccounts.ImageOptions.SvgImage = CType(resources.GetObject("RefreshAccounts.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.RefreshAccounts.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.AccountCommands.Controls.Add(Me.RefreshAccounts)
        Me.AccountLedger.Text = ""
        Me.AccountLedger.AccessibleName = "كشف الحساب"
        Me.AccountLedger.ToolTip = "كشف الحساب"
        Me.AccountLedger.TabStop = False
        Me.AccountLedger.Dock = System.Windows.Forms.DockStyle.Right
        Me.AccountLedger.Size = New System.Drawing.Size(51, 41)
        Me.AccountLedger.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.AccountLedger.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.AccountLedger.ImageOptions.SvgImage = CType(resources.GetObject("AccountLedger.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AccountLedger.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.AccountCommands.Controls.Add(Me.AccountLedger)
        Me.BtnOpenFixedAssetCard.Text = ""
        Me.BtnOpenFixedAssetCard.AccessibleName = "فتح بطاقة الأصل الثابت"
        Me.BtnOpenFixedAssetCard.ToolTip = "فتح بطاقة الأصل الثابت"
        Me.BtnOpenFixedAssetCard.TabStop = False
        Me.BtnOpenFixedAssetCard.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnOpenFixedAssetCard.Size = New System.Drawing.Size(51, 41)
        Me.BtnOpenFixedAssetCard.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpenFixedAssetCard.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnOpenFixedAssetCard.ImageOptions.SvgImage = CType(resources.GetObject("BtnOpenFixedAssetCard.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOpenFixedAssetCard.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.AccountCommands.Controls.Add(Me.BtnOpenFixedAssetCard)
        Me.BtnStorePrice.Text = ""
        Me.BtnStorePrice.AccessibleName = "أسعار الحساب"
        Me.BtnStorePrice.ToolTip = "أسعار الحساب"
        Me.BtnStorePrice.TabStop = False
        Me.BtnStorePrice.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnStorePrice.Size = New System.Drawing.Size(51, 41)
        Me.BtnStorePrice.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnStorePrice.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnStorePrice.ImageOptions.SvgImage = CType(resources.GetObject("BtnStorePrice.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnStorePrice.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.AccountCommands.Controls.Add(Me.BtnStorePrice)
        Me.BtnArsheef.Text = ""
        Me.BtnArsheef.AccessibleName = "الأرشيف الإلكتروني"
        Me.BtnArsheef.ToolTip = "الأرشيف الإلكتروني"
        Me.BtnArsheef.TabStop = False
        Me.BtnArsheef.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnArsheef.Size = New System.Drawing.Size(51, 41)
        Me.BtnArsheef.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnArsheef.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnArsheef.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.AccountCommands.Controls.Add(Me.BtnArsheef)
        Me.BtnPrint.Text = ""
        Me.BtnPrint.AccessibleName = "طباعة (F12)"
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.AccountCommands.Controls.Add(Me.BtnPrint)
        Me.NewAccount.Text = ""
        Me.NewAccount.AccessibleName = "جديد (F1)"
        Me.NewAccount.ToolTip = "جديد (F1)"
        Me.NewAccount.TabStop = False
        Me.NewAccount.Dock = System.Windows.Forms.DockStyle.Right
        Me.NewAccount.Size = New System.Drawing.Size(51, 41)
        Me.NewAccount.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.NewAccount.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.NewAccount.ImageOptions.SvgImage = CType(resources.GetObject("NewAccount.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.NewAccount.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.AccountCommands.Controls.Add(Me.NewAccount)
        Me.DeleteAccount.Text = ""
        Me.DeleteAccount.AccessibleName = "حذف (F11)"
        Me.DeleteAccount.ToolTip = "حذف (F11)"
        Me.DeleteAccount.TabStop = False
        Me.DeleteAccount.Dock = System.Windows.Forms.DockStyle.Right
        Me.DeleteAccount.Size = New System.Drawing.Size(51, 41)
        Me.DeleteAccount.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.DeleteAccount.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DeleteAccount.ImageOptions.SvgImage = CType(resources.GetObject("DeleteAccount.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.DeleteAccount.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.AccountCommands.Controls.Add(Me.DeleteAccount)
        Me.SaveAccount.Text = ""
        Me.SaveAccount.AccessibleName = "تخزين (F10)"
        Me.SaveAccount.ToolTip = "تخزين (F10)"
        Me.SaveAccount.TabStop = True
        Me.SaveAccount.Dock = System.Windows.Forms.DockStyle.Right
        Me.SaveAccount.Size = New System.Drawing.Size(51, 41)
        Me.SaveAccount.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SaveAccount.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.SaveAccount.ImageOptions.SvgImage = CType(resources.GetObject("SaveAccount.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SaveAccount.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.AccountCommands.Controls.Add(Me.SaveAccount)
        'CardRecordMenu
        Me.CardRecordMenu.Name = "CardRecordMenu"
        Me.CardRecordMenu.Manager = Me.BarManager1
        'CardToolsMenu
        Me.CardToolsMenu.Name = "CardToolsMenu"
        Me.CardToolsMenu.Manager = Me.BarManager1
        'CardMenuOpen
        Me.CardMenuOpen.Name = "CardMenuOpen"
        Me.CardMenuOpen.Caption = "فتح الحساب"
        Me.CardMenuOpen.ImageOptions.SvgImage = CType(resources.GetObject("CardMenuOpen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CardMenuOpen.Hint = "فتح الحساب"
        'CardMenuLedger
        Me.CardMenuLedger.Name = "CardMenuLedger"
        Me.CardMenuLedger.Caption = "كشف الحساب"
        Me.CardMenuLedger.ImageOptions.SvgImage = CType(resources.GetObject("CardMenuLedger.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CardMenuLedger.Hint = "كشف الحساب"
        'CardMenuExport
        Me.CardMenuExport.Name = "CardMenuExport"
        Me.CardMenuExport.Caption = "تصدير إكسل"
        Me.CardMenuExport.ImageOptions.SvgImage = CType(resources.GetObject("CardMenuExport.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CardMenuExport.Hint = "تصدير إكسل"
        'CardMenuNumber
        Me.CardMenuNumber.Name = "CardMenuNumber"
        Me.CardMenuNumber.Caption = "إعادة ترقيم الحسابات الفرعية"
        Me.CardMenuNumber.ImageOptions.SvgImage = CType(resources.GetObject("CardMenuNumber.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CardMenuNumber.Hint = "إعادة ترقيم الحسابات الفرعية"
        'CardMenuMove
        Me.CardMenuMove.Name = "CardMenuMove"
        Me.CardMenuMove.Caption = "نقل حركة الحساب"
        Me.CardMenuMove.ImageOptions.SvgImage = CType(resources.GetObject("CardMenuMove.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CardMenuMove.Hint = "نقل حركة الحساب"
        'CardRecordMenu links
        Me.CardRecordMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {
            New DevExpress.XtraBars.LinkPersistInfo(Me.CardMenuOpen),
            New DevExpress.XtraBars.LinkPersistInfo(Me.CardMenuLedger),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BarExpand, True),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BarClose),
            New DevExpress.XtraBars.LinkPersistInfo(Me.BarChoseColumns)})
        'CardToolsMenu links
        Me.CardToolsMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {
            New DevExpress.XtraBars.LinkPersistInfo(Me.CardMenuExport),
            New DevExpress.XtraBars.LinkPersistInfo(Me.CardMenuNumber, True),
            New DevExpress.XtraBars.LinkPersistInfo(Me.CardMenuMove)})
        'MoreActions
        Me.MoreActions.DropDownControl = Me.CardToolsMenu
        Me.MoreActions.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        'RecordStatus
        Me.RecordStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RecordStatus.Height = 32
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        'GroupControl1
        Me.GroupControl1.Text = "بيانات الحساب"
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        'SidePanel1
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
        'CardFieldsIdentityGrid
        Me.CardFieldsIdentityGrid.Name = "CardFieldsIdentityGrid"
        Me.CardFieldsIdentityGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsIdentityGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsIdentityGrid.Padding = New System.Windows.Forms.Padding(7, 1, 7, 1)
        Me.CardFieldsIdentityGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsIdentityGrid.ColumnCount = 6
        Me.CardFieldsIdentityGrid.RowCount = 2
        Me.CardFieldsIdentityGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.CardFieldsIdentityGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.0!))
        Me.CardFieldsIdentityGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.CardFieldsIdentityGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 62.0!))
        Me.CardFieldsIdentityGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.CardFieldsIdentityGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 17.0!))
        Me.CardFieldsIdentityGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsIdentityGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SidePanel1.Controls.Add(Me.CardFieldsIdentityGrid)
        'AccountNumberDisplay
        Me.AccountNumberDisplay.Name = "AccountNumberDisplay"
        Me.AccountNumberDisplay.AccessibleName = "رقم الحساب"
        Me.AccountNumberDisplay.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AccountNumberDisplay.Properties.AutoHeight = False
        Me.AccountNumberDisplay.Properties.NullValuePrompt = "تلقائي"
        'AccountLevelDisplay
        Me.AccountLevelDisplay.Name = "AccountLevelDisplay"
        Me.AccountLevelDisplay.Visible = False
        Me.GroupInVisibleField.Controls.Add(Me.AccountLevelDisplay)
        Me.AccountLevelDisplay.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.AccountLevelDisplay.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AccountLevelDisplay.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AccountLevelDisplay.Appearance.Options.UseTextOptions = True
        'CardFieldsNameAndNumber
        Me.CardFieldsNameAndNumber.Name = "CardFieldsNameAndNumber"
        Me.CardFieldsNameAndNumber.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsNameAndNumber.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsNameAndNumber.Padding = New System.Windows.Forms.Padding(0)
        Me.CardFieldsNameAndNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsNameAndNumber.ColumnCount = 2
        Me.CardFieldsNameAndNumber.RowCount = 1
        Me.CardFieldsNameAndNumber.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 96.0!))
        Me.CardFieldsNameAndNumber.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CardFieldsNameAndNumber.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AccountNumberDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountNumberDisplay.Margin = New System.Windows.Forms.Padding(0)
        Me.AccountNumberDisplay.Properties.AutoHeight = False
        Me.CardFieldsNameAndNumber.Controls.Add(Me.AccountNumberDisplay, 0, 0)
        Me.TreeName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeName.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.TreeName.Properties.AutoHeight = False
        Me.CardFieldsNameAndNumber.Controls.Add(Me.TreeName, 1, 0)
        'CardFieldsCardFieldsNameAndNumberCaption
        Me.CardFieldsCardFieldsNameAndNumberCaption.Name = "CardFieldsCardFieldsNameAndNumberCaption"
        Me.CardFieldsCardFieldsNameAndNumberCaption.Text = "اسم الحساب :"
        Me.CardFieldsCardFieldsNameAndNumberCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCardFieldsNameAndNumberCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCardFieldsNameAndNumberCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCardFieldsNameAndNumberCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCardFieldsNameAndNumberCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCardFieldsNameAndNumberCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsIdentityGrid.Controls.Add(Me.CardFieldsCardFieldsNameAndNumberCaption, 2, 0)
        Me.CardFieldsNameAndNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsNameAndNumber.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CardFieldsIdentityGrid.Controls.Add(Me.CardFieldsNameAndNumber, 3, 0)
        'CardFieldsTreeParentNameCaption
        Me.CardFieldsTreeParentNameCaption.Name = "CardFieldsTreeParentNameCaption"
        Me.CardFieldsTreeParentNameCaption.Text = "الرئيسي :"
        Me.CardFieldsTreeParentNameCaption.ToolTip = "اسم الحساب الرئيسي"
        Me.CardFieldsTreeParentNameCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsTreeParentNameCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsTreeParentNameCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsTreeParentNameCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsTreeParentNameCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsTreeParentNameCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsIdentityGrid.Controls.Add(Me.CardFieldsTreeParentNameCaption, 0, 0)
        Me.TreeParentName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeParentName.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeParentName.Properties.AutoHeight = False
        Me.CardFieldsIdentityGrid.Controls.Add(Me.TreeParentName, 1, 0)
        'CardFieldsTreeTypeCaption
        Me.CardFieldsTreeTypeCaption.Name = "CardFieldsTreeTypeCaption"
        Me.CardFieldsTreeTypeCaption.Text = "النوع :"
        Me.CardFieldsTreeTypeCaption.ToolTip = "نوع الحساب"
        Me.CardFieldsTreeTypeCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsTreeTypeCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsTreeTypeCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsTreeTypeCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsTreeTypeCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsTreeTypeCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsIdentityGrid.Controls.Add(Me.CardFieldsTreeTypeCaption, 4, 0)
        Me.TreeType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeType.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeType.Properties.AutoHeight = False
        Me.CardFieldsIdentityGrid.Controls.Add(Me.TreeType, 5, 0)
        Me.AccountLevelDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountLevelDisplay.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeNum.Properties.ReadOnly = True
        Me.GroupInVisibleField.Controls.Add(Me.TreeNum)
        Me.GroupInVisibleField.Controls.Add(Me.TreeCurrID)
        Me.GroupInVisibleField.Controls.Add(Me.TreeCostID)
        Me.GroupInVisibleField.Controls.Add(Me.BtnClearTreeFocusedRow)
        Me.PanelControl1.Controls.Add(Me.BtnRenumberTreeChildren)
        Me.AccountBalancesPage.Name = "AccountBalancesPage"
        Me.XtraTabPage1.Text = "بيانات أساسية"
        Me.XtraTabPage1.ImageOptions.SvgImage = CType(resources.GetObject("XtraTabPage1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.XtraTabPage1.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.AccountBalancesPage.Text = "الأرصدة"
        Me.AccountBalancesPage.ImageOptions.SvgImage = CType(resources.GetObject("AccountBalancesPage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AccountBalancesPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPage2.Text = "العنوان والهوية"
        Me.XtraTabPage2.ImageOptions.SvgImage = CType(resources.GetObject("XtraTabPage2.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.XtraTabPage2.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPageEmp.Text = "الموظف والمرتبات"
        Me.XtraTabPageEmp.ImageOptions.SvgImage = CType(resources.GetObject("XtraTabPageEmp.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.XtraTabPageEmp.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPage_Service.Text = "المركبة"
        Me.XtraTabPage_Service.ImageOptions.SvgImage = CType(resources.GetObject("XtraTabPage_Service.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.XtraTabPage_Service.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.HideTree.Properties.AutoHeight = False
        Me.IsMa.Properties.AutoHeight = False
        Me.IsDa.Properties.AutoHeight = False
        Me.HideTree.Properties.OnText = "مخفي"
        Me.HideTree.Properties.OffText = "ظاهر"
        Me.ChShowInAllTreeCost.Text = "جميع مراكز التكلفة"
        Me.ChShowInAllTreeCost.ToolTip = "إظهار الحساب في جميع مراكز التكلفة"
        'CardFieldsBasicGrid
        Me.CardFieldsBasicGrid.Name = "CardFieldsBasicGrid"
        Me.CardFieldsBasicGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsBasicGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsBasicGrid.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.CardFieldsBasicGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsBasicGrid.ColumnCount = 6
        Me.CardFieldsBasicGrid.RowCount = 4
        Me.CardFieldsBasicGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.CardFieldsBasicGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.0!))
        Me.CardFieldsBasicGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.CardFieldsBasicGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 62.0!))
        Me.CardFieldsBasicGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.CardFieldsBasicGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 17.0!))
        Me.CardFieldsBasicGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.CardFieldsBasicGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 68.0!))
        Me.CardFieldsBasicGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.CardFieldsBasicGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.XtraTabPage1.Controls.Add(Me.CardFieldsBasicGrid)
        'CardFieldsPhoneField
        Me.CardFieldsPhoneField.Name = "CardFieldsPhoneField"
        Me.CardFieldsPhoneField.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsPhoneField.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsPhoneField.Padding = New System.Windows.Forms.Padding(0)
        Me.CardFieldsPhoneField.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsPhoneField.ColumnCount = 2
        Me.CardFieldsPhoneField.RowCount = 1
        Me.CardFieldsPhoneField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 58.0!))
        Me.CardFieldsPhoneField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CardFieldsPhoneField.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContCode.Margin = New System.Windows.Forms.Padding(0)
        Me.ContCode.Properties.AutoHeight = False
        Me.CardFieldsPhoneField.Controls.Add(Me.ContCode, 0, 0)
        Me.MobileNo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MobileNo.Margin = New System.Windows.Forms.Padding(0)
        Me.MobileNo.Properties.AutoHeight = False
        Me.CardFieldsPhoneField.Controls.Add(Me.MobileNo, 1, 0)
        Me.ContCode.ToolTip = "رمز الاتصال"
        Me.ContCode.AccessibleName = "رمز الاتصال"
        'CardFieldsCardFieldsPhoneFieldCaption
        Me.CardFieldsCardFieldsPhoneFieldCaption.Name = "CardFieldsCardFieldsPhoneFieldCaption"
        Me.CardFieldsCardFieldsPhoneFieldCaption.Text = "الهاتف :"
        Me.CardFieldsCardFieldsPhoneFieldCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCardFieldsPhoneFieldCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCardFieldsPhoneFieldCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCardFieldsPhoneFieldCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCardFieldsPhoneFieldCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCardFieldsPhoneFieldCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsBasicGrid.Controls.Add(Me.CardFieldsCardFieldsPhoneFieldCaption, 0, 0)
        Me.CardFieldsPhoneField.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsPhoneField.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CardFieldsBasicGrid.Controls.Add(Me.CardFieldsPhoneField, 1, 0)
        Me.CardFieldsPhoneField.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsPhoneField.Height = 26
        Me.CardFieldsCardFieldsPhoneFieldCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsCardFieldsPhoneFieldCaption.Height = 34
        'CardFieldsGroupAndCost
        Me.CardFieldsGroupAndCost.Name = "CardFieldsGroupAndCost"
        Me.CardFieldsGroupAndCost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsGroupAndCost.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsGroupAndCost.Padding = New System.Windows.Forms.Padding(0)
        Me.CardFieldsGroupAndCost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsGroupAndCost.ColumnCount = 3
        Me.CardFieldsGroupAndCost.RowCount = 1
        Me.CardFieldsGroupAndCost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 96.0!))
        Me.CardFieldsGroupAndCost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.CardFieldsGroupAndCost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CardFieldsGroupAndCost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TreeGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.TreeGroup.Properties.AutoHeight = False
        Me.TreeGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.TreeGroup.Height = 26
        Me.CardFieldsGroupAndCost.Controls.Add(Me.TreeGroup, 0, 0)
        'CardFieldsCostCenterCaption
        Me.CardFieldsCostCenterCaption.Name = "CardFieldsCostCenterCaption"
        Me.CardFieldsCostCenterCaption.Text = "مركز التكلفة :"
        Me.CardFieldsCostCenterCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCostCenterCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCostCenterCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCostCenterCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCostCenterCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCostCenterCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsCostCenterCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsCostCenterCaption.Height = 26
        Me.CardFieldsGroupAndCost.Controls.Add(Me.CardFieldsCostCenterCaption, 1, 0)
        'CardFieldsCostCenterField
        Me.CardFieldsCostCenterField.Name = "CardFieldsCostCenterField"
        Me.CardFieldsCostCenterField.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsCostCenterField.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsCostCenterField.Padding = New System.Windows.Forms.Padding(0)
        Me.CardFieldsCostCenterField.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsCostCenterField.Height = 26
        Me.CardFieldsCostCenterField.ColumnCount = 3
        Me.CardFieldsCostCenterField.RowCount = 1
        Me.CardFieldsCostCenterField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CardFieldsCostCenterField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.CardFieldsCostCenterField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.CardFieldsCostCenterField.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CardFieldsGroupAndCost.Controls.Add(Me.CardFieldsCostCenterField, 2, 0)
        Me.TreeCostName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(0)
        Me.TreeCostName.Properties.AutoHeight = False
        Me.CardFieldsCostCenterField.Controls.Add(Me.TreeCostName, 0, 0)
        Me.BtnAddTreeCost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnAddTreeCost.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnAddTreeCost.Text = ""
        Me.BtnAddTreeCost.ToolTip = "إضافة مركز تكلفة"
        Me.BtnAddTreeCost.AccessibleName = "إضافة مركز تكلفة"
        Me.BtnAddTreeCost.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddTreeCost.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddTreeCost.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnAddTreeCost.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.CardFieldsCostCenterField.Controls.Add(Me.BtnAddTreeCost, 1, 0)
        Me.ChShowInAllTreeCost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChShowInAllTreeCost.Margin = New System.Windows.Forms.Padding(0)
        Me.ChShowInAllTreeCost.Properties.Caption = "جميع مراكز التكلفة"
        Me.ChShowInAllTreeCost.Properties.AutoWidth = True
        Me.ChShowInAllTreeCost.TabStop = True
        Me.ChShowInAllTreeCost.ToolTip = "إظهار الحساب في جميع مراكز التكلفة"
        Me.CardFieldsCostCenterField.Controls.Add(Me.ChShowInAllTreeCost, 2, 0)
        'CardFieldsCardFieldsGroupAndCostCaption
        Me.CardFieldsCardFieldsGroupAndCostCaption.Name = "CardFieldsCardFieldsGroupAndCostCaption"
        Me.CardFieldsCardFieldsGroupAndCostCaption.Text = "المجموعة :"
        Me.CardFieldsCardFieldsGroupAndCostCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCardFieldsGroupAndCostCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCardFieldsGroupAndCostCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCardFieldsGroupAndCostCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCardFieldsGroupAndCostCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCardFieldsGroupAndCostCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsBasicGrid.Controls.Add(Me.CardFieldsCardFieldsGroupAndCostCaption, 2, 0)
        Me.CardFieldsGroupAndCost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsGroupAndCost.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CardFieldsBasicGrid.Controls.Add(Me.CardFieldsGroupAndCost, 3, 0)
        Me.CardFieldsCardFieldsGroupAndCostCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsCardFieldsGroupAndCostCaption.Height = 34
        'CardFieldsTreeCurrNameCaption
        Me.CardFieldsTreeCurrNameCaption.Name = "CardFieldsTreeCurrNameCaption"
        Me.CardFieldsTreeCurrNameCaption.Text = "العملة :"
        Me.CardFieldsTreeCurrNameCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsTreeCurrNameCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsTreeCurrNameCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsTreeCurrNameCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsTreeCurrNameCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsTreeCurrNameCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsBasicGrid.Controls.Add(Me.CardFieldsTreeCurrNameCaption, 4, 0)
        Me.TreeCurrName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeCurrName.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeCurrName.Properties.AutoHeight = False
        Me.CardFieldsBasicGrid.Controls.Add(Me.TreeCurrName, 5, 0)
        Me.TreeCurrName.Dock = System.Windows.Forms.DockStyle.Top
        Me.TreeCurrName.Height = 26
        Me.CardFieldsTreeCurrNameCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsTreeCurrNameCaption.Height = 34
        'CardFieldsClassification
        Me.CardFieldsClassification.Name = "CardFieldsClassification"
        Me.CardFieldsClassification.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsClassification.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsClassification.Padding = New System.Windows.Forms.Padding(0)
        Me.CardFieldsClassification.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsClassification.ColumnCount = 2
        Me.CardFieldsClassification.RowCount = 2
        Me.CardFieldsClassification.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.CardFieldsClassification.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CardFieldsClassification.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsClassification.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AccountClassPicker.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountClassPicker.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.AccountClassPicker.Properties.AutoHeight = False
        Me.CardFieldsClassification.Controls.Add(Me.AccountClassPicker, 1, 0)
        Me.LblAccountClassState.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblAccountClassState.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LblAccountClassState.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblAccountClassState.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LblAccountClassState.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        Me.LblAccountClassState.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LblAccountClassState.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblAccountClassState.Appearance.Options.UseTextOptions = True
        Me.CardFieldsClassification.Controls.Add(Me.LblAccountClassState, 0, 1)
        Me.CardFieldsClassification.SetColumnSpan(Me.LblAccountClassState, 2)
        'CardFieldsCardFieldsClassificationCaption
        Me.CardFieldsCardFieldsClassificationCaption.Name = "CardFieldsCardFieldsClassificationCaption"
        Me.CardFieldsCardFieldsClassificationCaption.Text = "التصنيف :"
        Me.CardFieldsCardFieldsClassificationCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCardFieldsClassificationCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCardFieldsClassificationCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCardFieldsClassificationCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCardFieldsClassificationCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCardFieldsClassificationCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsClassification.Controls.Add(Me.CardFieldsCardFieldsClassificationCaption, 0, 0)
        Me.CardFieldsClassification.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsBasicGrid.Controls.Add(Me.CardFieldsClassification, 0, 1)
        Me.CardFieldsBasicGrid.SetColumnSpan(Me.CardFieldsClassification, 2)
        Me.CardFieldsCardFieldsClassificationCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsCardFieldsClassificationCaption.Height = 34
        Me.CardFieldsCardFieldsClassificationCaption.ToolTip = "تصنيف الحساب"
        'CardFieldsNatureField
        Me.CardFieldsNatureField.Name = "CardFieldsNatureField"
        Me.CardFieldsNatureField.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsNatureField.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsNatureField.Padding = New System.Windows.Forms.Padding(0)
        Me.CardFieldsNatureField.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsNatureField.ColumnCount = 4
        Me.CardFieldsNatureField.RowCount = 1
        Me.CardFieldsNatureField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CardFieldsNatureField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 65.0!))
        Me.CardFieldsNatureField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.CardFieldsNatureField.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.CardFieldsNatureField.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IsMa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IsMa.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsNatureField.Controls.Add(Me.IsMa, 2, 0)
        Me.IsDa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IsDa.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsNatureField.Controls.Add(Me.IsDa, 3, 0)
        'CardFieldsCardFieldsNatureFieldCaption
        Me.CardFieldsCardFieldsNatureFieldCaption.Name = "CardFieldsCardFieldsNatureFieldCaption"
        Me.CardFieldsCardFieldsNatureFieldCaption.Text = "الطبيعة :"
        Me.CardFieldsCardFieldsNatureFieldCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCardFieldsNatureFieldCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCardFieldsNatureFieldCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCardFieldsNatureFieldCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCardFieldsNatureFieldCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCardFieldsNatureFieldCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsNatureField.Controls.Add(Me.CardFieldsCardFieldsNatureFieldCaption, 1, 0)
        Me.CardFieldsNatureField.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsNatureField.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CardFieldsBasicGrid.Controls.Add(Me.CardFieldsNatureField, 3, 1)
        Me.CardFieldsNatureField.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsNatureField.Height = 26
        Me.CardFieldsCardFieldsNatureFieldCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsCardFieldsNatureFieldCaption.Height = 26
        'AccountVisibilityChoice
        Me.AccountVisibilityChoice.Name = "AccountVisibilityChoice"
        Me.AccountVisibilityChoice.AccessibleName = "ظهور الحساب"
        Me.AccountVisibilityChoice.ToolTip = "ظهور الحساب في الدليل"
        Me.AccountVisibilityChoice.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AccountVisibilityChoice.Properties.Buttons.Clear()
        Me.AccountVisibilityChoice.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)})
        Me.AccountVisibilityChoice.Properties.Items.AddRange(New Object() {"ظاهر", "مخفي"})
        Me.AccountVisibilityChoice.SelectedIndex = 0
        'CardFieldsCardFieldsVisibilityCaption
        Me.CardFieldsCardFieldsVisibilityCaption.Name = "CardFieldsCardFieldsVisibilityCaption"
        Me.CardFieldsCardFieldsVisibilityCaption.Text = "الظهور :"
        Me.CardFieldsCardFieldsVisibilityCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCardFieldsVisibilityCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCardFieldsVisibilityCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCardFieldsVisibilityCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCardFieldsVisibilityCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCardFieldsVisibilityCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsBasicGrid.Controls.Add(Me.CardFieldsCardFieldsVisibilityCaption, 4, 1)
        Me.AccountVisibilityChoice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountVisibilityChoice.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.AccountVisibilityChoice.Properties.AutoHeight = False
        Me.CardFieldsBasicGrid.Controls.Add(Me.AccountVisibilityChoice, 5, 1)
        Me.AccountVisibilityChoice.Dock = System.Windows.Forms.DockStyle.Top
        Me.AccountVisibilityChoice.Height = 26
        Me.CardFieldsCardFieldsVisibilityCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsCardFieldsVisibilityCaption.Height = 34
        Me.GroupInVisibleField.Controls.Add(Me.HideTree)
        Me.HideTree.Visible = False
        'CardFieldsTreeNoteCaption
        Me.CardFieldsTreeNoteCaption.Name = "CardFieldsTreeNoteCaption"
        Me.CardFieldsTreeNoteCaption.Text = "ملاحظات :"
        Me.CardFieldsTreeNoteCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsTreeNoteCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsTreeNoteCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsTreeNoteCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsTreeNoteCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsTreeNoteCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsBasicGrid.Controls.Add(Me.CardFieldsTreeNoteCaption, 0, 2)
        Me.TreeNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeNote.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeNote.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.CardFieldsBasicGrid.Controls.Add(Me.TreeNote, 1, 2)
        Me.CardFieldsBasicGrid.SetColumnSpan(Me.TreeNote, 5)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl2.Height = 70
        Me.AccountBalancesPage.Controls.Add(Me.GroupControl2)
        'CardFieldsOpeningBalances
        Me.CardFieldsOpeningBalances.Name = "CardFieldsOpeningBalances"
        Me.CardFieldsOpeningBalances.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsOpeningBalances.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsOpeningBalances.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.CardFieldsOpeningBalances.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsOpeningBalances.ColumnCount = 4
        Me.CardFieldsOpeningBalances.RowCount = 2
        Me.CardFieldsOpeningBalances.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.CardFieldsOpeningBalances.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CardFieldsOpeningBalances.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.CardFieldsOpeningBalances.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.CardFieldsOpeningBalances.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsOpeningBalances.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GroupControl2.Controls.Add(Me.CardFieldsOpeningBalances)
        'CardFieldsMelsavelFirstMaCaption
        Me.CardFieldsMelsavelFirstMaCaption.Name = "CardFieldsMelsavelFirstMaCaption"
        Me.CardFieldsMelsavelFirstMaCaption.Text = "مدين أول المدة :"
        Me.CardFieldsMelsavelFirstMaCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsMelsavelFirstMaCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsMelsavelFirstMaCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsMelsavelFirstMaCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsMelsavelFirstMaCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsMelsavelFirstMaCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsOpeningBalances.Controls.Add(Me.CardFieldsMelsavelFirstMaCaption, 0, 0)
        Me.MelsavelFirstMa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MelsavelFirstMa.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.MelsavelFirstMa.Properties.AutoHeight = False
        Me.CardFieldsOpeningBalances.Controls.Add(Me.MelsavelFirstMa, 1, 0)
        'CardFieldsMelsavelFirstDaCaption
        Me.CardFieldsMelsavelFirstDaCaption.Name = "CardFieldsMelsavelFirstDaCaption"
        Me.CardFieldsMelsavelFirstDaCaption.Text = "دائن أول المدة :"
        Me.CardFieldsMelsavelFirstDaCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsMelsavelFirstDaCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsMelsavelFirstDaCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsMelsavelFirstDaCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsMelsavelFirstDaCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsMelsavelFirstDaCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsOpeningBalances.Controls.Add(Me.CardFieldsMelsavelFirstDaCaption, 2, 0)
        Me.MelsavelFirstDa.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MelsavelFirstDa.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.MelsavelFirstDa.Properties.AutoHeight = False
        Me.CardFieldsOpeningBalances.Controls.Add(Me.MelsavelFirstDa, 3, 0)
        'CardFieldsAddressGridScroll
        Me.CardFieldsAddressGridScroll.Name = "CardFieldsAddressGridScroll"
        Me.CardFieldsAddressGridScroll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsAddressGridScroll.AutoScroll = True
        Me.XtraTabPage2.Controls.Add(Me.CardFieldsAddressGridScroll)
        'CardFieldsAddressGrid
        Me.CardFieldsAddressGrid.Name = "CardFieldsAddressGrid"
        Me.CardFieldsAddressGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsAddressGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsAddressGrid.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.CardFieldsAddressGrid.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsAddressGrid.ColumnCount = 6
        Me.CardFieldsAddressGrid.RowCount = 4
        Me.CardFieldsAddressGrid.Height = 124
        Me.CardFieldsAddressGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.CardFieldsAddressGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.333!))
        Me.CardFieldsAddressGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.CardFieldsAddressGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.333!))
        Me.CardFieldsAddressGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.CardFieldsAddressGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.334!))
        Me.CardFieldsAddressGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsAddressGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsAddressGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.CardFieldsAddressGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CardFieldsAddressGridScroll.Controls.Add(Me.CardFieldsAddressGrid)
        'CardFieldsTreeAddressCaption
        Me.CardFieldsTreeAddressCaption.Name = "CardFieldsTreeAddressCaption"
        Me.CardFieldsTreeAddressCaption.Text = "العنوان :"
        Me.CardFieldsTreeAddressCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsTreeAddressCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsTreeAddressCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsTreeAddressCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsTreeAddressCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsTreeAddressCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsAddressGrid.Controls.Add(Me.CardFieldsTreeAddressCaption, 0, 0)
        Me.TreeAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeAddress.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeAddress.Properties.AutoHeight = False
        Me.CardFieldsAddressGrid.Controls.Add(Me.TreeAddress, 1, 0)
        'CardFieldsTreeLocationCaption
        Me.CardFieldsTreeLocationCaption.Name = "CardFieldsTreeLocationCaption"
        Me.CardFieldsTreeLocationCaption.Text = "الموقع :"
        Me.CardFieldsTreeLocationCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsTreeLocationCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsTreeLocationCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsTreeLocationCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsTreeLocationCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsTreeLocationCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsAddressGrid.Controls.Add(Me.CardFieldsTreeLocationCaption, 2, 0)
        Me.TreeLocation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeLocation.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeLocation.Properties.AutoHeight = False
        Me.CardFieldsAddressGrid.Controls.Add(Me.TreeLocation, 3, 0)
        'CardFieldsTreeCityCaption
        Me.CardFieldsTreeCityCaption.Name = "CardFieldsTreeCityCaption"
        Me.CardFieldsTreeCityCaption.Text = "المدينة :"
        Me.CardFieldsTreeCityCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsTreeCityCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsTreeCityCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsTreeCityCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsTreeCityCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsTreeCityCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsAddressGrid.Controls.Add(Me.CardFieldsTreeCityCaption, 4, 0)
        Me.TreeCity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeCity.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeCity.Properties.AutoHeight = False
        Me.CardFieldsAddressGrid.Controls.Add(Me.TreeCity, 5, 0)
        'CardFieldsTreeNatCaption
        Me.CardFieldsTreeNatCaption.Name = "CardFieldsTreeNatCaption"
        Me.CardFieldsTreeNatCaption.Text = "الجنسية :"
        Me.CardFieldsTreeNatCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsTreeNatCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsTreeNatCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsTreeNatCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsTreeNatCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsTreeNatCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsAddressGrid.Controls.Add(Me.CardFieldsTreeNatCaption, 0, 1)
        Me.TreeNat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeNat.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeNat.Properties.AutoHeight = False
        Me.CardFieldsAddressGrid.Controls.Add(Me.TreeNat, 1, 1)
        'CardFieldsTreeIdTypeCaption
        Me.CardFieldsTreeIdTypeCaption.Name = "CardFieldsTreeIdTypeCaption"
        Me.CardFieldsTreeIdTypeCaption.Text = "نوع الهوية :"
        Me.CardFieldsTreeIdTypeCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsTreeIdTypeCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsTreeIdTypeCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsTreeIdTypeCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsTreeIdTypeCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsTreeIdTypeCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsAddressGrid.Controls.Add(Me.CardFieldsTreeIdTypeCaption, 2, 1)
        Me.TreeIdType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeIdType.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeIdType.Properties.AutoHeight = False
        Me.CardFieldsAddressGrid.Controls.Add(Me.TreeIdType, 3, 1)
        'CardFieldsTreeIdNumberCaption
        Me.CardFieldsTreeIdNumberCaption.Name = "CardFieldsTreeIdNumberCaption"
        Me.CardFieldsTreeIdNumberCaption.Text = "رقم الهوية :"
        Me.CardFieldsTreeIdNumberCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsTreeIdNumberCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsTreeIdNumberCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsTreeIdNumberCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsTreeIdNumberCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsTreeIdNumberCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsAddressGrid.Controls.Add(Me.CardFieldsTreeIdNumberCaption, 4, 1)
        Me.TreeIdNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeIdNumber.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeIdNumber.Properties.AutoHeight = False
        Me.CardFieldsAddressGrid.Controls.Add(Me.TreeIdNumber, 5, 1)
        'CardFieldsTreeDetailsCaption
        Me.CardFieldsTreeDetailsCaption.Name = "CardFieldsTreeDetailsCaption"
        Me.CardFieldsTreeDetailsCaption.Text = "تفاصيل الحساب :"
        Me.CardFieldsTreeDetailsCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsTreeDetailsCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsTreeDetailsCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsTreeDetailsCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsTreeDetailsCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsTreeDetailsCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsAddressGrid.Controls.Add(Me.CardFieldsTreeDetailsCaption, 0, 2)
        Me.TreeDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeDetails.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.TreeDetails.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.CardFieldsAddressGrid.Controls.Add(Me.TreeDetails, 1, 2)
        Me.CardFieldsAddressGrid.SetColumnSpan(Me.TreeDetails, 5)
        Me.GroupShiftSettlement.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupShiftSettlement.Height = 66
        Me.CardFieldsAddressGridScroll.Controls.Add(Me.GroupShiftSettlement)
        'CardFieldsShiftGrid
        Me.CardFieldsShiftGrid.Name = "CardFieldsShiftGrid"
        Me.CardFieldsShiftGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsShiftGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsShiftGrid.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.CardFieldsShiftGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsShiftGrid.ColumnCount = 2
        Me.CardFieldsShiftGrid.RowCount = 2
        Me.CardFieldsShiftGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 142.0!))
        Me.CardFieldsShiftGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CardFieldsShiftGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsShiftGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GroupShiftSettlement.Controls.Add(Me.CardFieldsShiftGrid)
        'CardFieldsShiftSettlementTreeNameCaption
        Me.CardFieldsShiftSettlementTreeNameCaption.Name = "CardFieldsShiftSettlementTreeNameCaption"
        Me.CardFieldsShiftSettlementTreeNameCaption.Text = "حساب تسوية الورديات :"
        Me.CardFieldsShiftSettlementTreeNameCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsShiftSettlementTreeNameCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsShiftSettlementTreeNameCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsShiftSettlementTreeNameCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsShiftSettlementTreeNameCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsShiftSettlementTreeNameCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsShiftGrid.Controls.Add(Me.CardFieldsShiftSettlementTreeNameCaption, 0, 0)
        Me.ShiftSettlementTreeName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShiftSettlementTreeName.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.ShiftSettlementTreeName.Properties.AutoHeight = False
        Me.CardFieldsShiftGrid.Controls.Add(Me.ShiftSettlementTreeName, 1, 0)
        'CardFieldsEmployeeGridScroll
        Me.CardFieldsEmployeeGridScroll.Name = "CardFieldsEmployeeGridScroll"
        Me.CardFieldsEmployeeGridScroll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmployeeGridScroll.AutoScroll = True
        Me.XtraTabPageEmp.Controls.Add(Me.CardFieldsEmployeeGridScroll)
        'CardFieldsEmployeeGrid
        Me.CardFieldsEmployeeGrid.Name = "CardFieldsEmployeeGrid"
        Me.CardFieldsEmployeeGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsEmployeeGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsEmployeeGrid.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.CardFieldsEmployeeGrid.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsEmployeeGrid.ColumnCount = 6
        Me.CardFieldsEmployeeGrid.RowCount = 7
        Me.CardFieldsEmployeeGrid.Height = 226
        Me.CardFieldsEmployeeGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.CardFieldsEmployeeGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.333!))
        Me.CardFieldsEmployeeGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.CardFieldsEmployeeGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.333!))
        Me.CardFieldsEmployeeGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.CardFieldsEmployeeGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.334!))
        Me.CardFieldsEmployeeGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsEmployeeGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsEmployeeGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsEmployeeGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsEmployeeGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsEmployeeGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.CardFieldsEmployeeGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CardFieldsEmployeeGridScroll.Controls.Add(Me.CardFieldsEmployeeGrid)
        'CardFieldsEmpNickNameCaption
        Me.CardFieldsEmpNickNameCaption.Name = "CardFieldsEmpNickNameCaption"
        Me.CardFieldsEmpNickNameCaption.Text = "اللقب :"
        Me.CardFieldsEmpNickNameCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpNickNameCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpNickNameCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpNickNameCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpNickNameCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpNickNameCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpNickNameCaption, 0, 0)
        Me.EmpNickName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpNickName.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.EmpNickName.Properties.AutoHeight = False
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpNickName, 1, 0)
        'CardFieldsEmpDepartCaption
        Me.CardFieldsEmpDepartCaption.Name = "CardFieldsEmpDepartCaption"
        Me.CardFieldsEmpDepartCaption.Text = "القسم :"
        Me.CardFieldsEmpDepartCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpDepartCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpDepartCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpDepartCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpDepartCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpDepartCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpDepartCaption, 2, 0)
        Me.EmpDepart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpDepart.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.EmpDepart.Properties.AutoHeight = False
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpDepart, 3, 0)
        'CardFieldsEmpIdNoCaption
        Me.CardFieldsEmpIdNoCaption.Name = "CardFieldsEmpIdNoCaption"
        Me.CardFieldsEmpIdNoCaption.Text = "رقم الهوية :"
        Me.CardFieldsEmpIdNoCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpIdNoCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpIdNoCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpIdNoCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpIdNoCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpIdNoCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpIdNoCaption, 4, 0)
        Me.EmpIdNo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpIdNo.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.EmpIdNo.Properties.AutoHeight = False
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpIdNo, 5, 0)
        'CardFieldsEmpDateStartCaption
        Me.CardFieldsEmpDateStartCaption.Name = "CardFieldsEmpDateStartCaption"
        Me.CardFieldsEmpDateStartCaption.Text = "تاريخ مباشرة العمل :"
        Me.CardFieldsEmpDateStartCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpDateStartCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpDateStartCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpDateStartCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpDateStartCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpDateStartCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpDateStartCaption, 0, 1)
        Me.EmpDateStart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpDateStart.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpDateStart, 1, 1)
        'CardFieldsEmpBankCaption
        Me.CardFieldsEmpBankCaption.Name = "CardFieldsEmpBankCaption"
        Me.CardFieldsEmpBankCaption.Text = "المصرف :"
        Me.CardFieldsEmpBankCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpBankCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpBankCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpBankCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpBankCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpBankCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpBankCaption, 2, 1)
        Me.EmpBank.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpBank.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.EmpBank.Properties.AutoHeight = False
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpBank, 3, 1)
        'CardFieldsEmpBankNoCaption
        Me.CardFieldsEmpBankNoCaption.Name = "CardFieldsEmpBankNoCaption"
        Me.CardFieldsEmpBankNoCaption.Text = "رقم الحساب المصرفي :"
        Me.CardFieldsEmpBankNoCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpBankNoCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpBankNoCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpBankNoCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpBankNoCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpBankNoCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpBankNoCaption, 4, 1)
        Me.EmpBankNo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpBankNo.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.EmpBankNo.Properties.AutoHeight = False
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpBankNo, 5, 1)
        'CardFieldsEmpBioIDCaption
        Me.CardFieldsEmpBioIDCaption.Name = "CardFieldsEmpBioIDCaption"
        Me.CardFieldsEmpBioIDCaption.Text = "رقم البصمة :"
        Me.CardFieldsEmpBioIDCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpBioIDCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpBioIDCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpBioIDCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpBioIDCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpBioIDCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpBioIDCaption, 0, 2)
        Me.EmpBioID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpBioID.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.EmpBioID.Properties.AutoHeight = False
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpBioID, 1, 2)
        'CardFieldsEmpPayrollGroupCaption
        Me.CardFieldsEmpPayrollGroupCaption.Name = "CardFieldsEmpPayrollGroupCaption"
        Me.CardFieldsEmpPayrollGroupCaption.Text = "مجموعة المرتب :"
        Me.CardFieldsEmpPayrollGroupCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpPayrollGroupCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpPayrollGroupCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpPayrollGroupCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpPayrollGroupCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpPayrollGroupCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpPayrollGroupCaption, 2, 2)
        Me.EmpPayrollGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpPayrollGroup.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.EmpPayrollGroup.Properties.AutoHeight = False
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpPayrollGroup, 3, 2)
        'CardFieldsEmpMoratabCaption
        Me.CardFieldsEmpMoratabCaption.Name = "CardFieldsEmpMoratabCaption"
        Me.CardFieldsEmpMoratabCaption.Text = "الراتب الأساسي :"
        Me.CardFieldsEmpMoratabCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpMoratabCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpMoratabCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpMoratabCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpMoratabCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpMoratabCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpMoratabCaption, 4, 2)
        Me.EmpMoratab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpMoratab.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.EmpMoratab.Properties.AutoHeight = False
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpMoratab, 5, 2)
        'CardFieldsEmpHouresCaption
        Me.CardFieldsEmpHouresCaption.Name = "CardFieldsEmpHouresCaption"
        Me.CardFieldsEmpHouresCaption.Text = "ساعات العمل الشهرية :"
        Me.CardFieldsEmpHouresCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpHouresCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpHouresCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpHouresCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpHouresCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpHouresCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpHouresCaption, 0, 3)
        Me.EmpHoures.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpHoures.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.EmpHoures.Properties.AutoHeight = False
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpHoures, 1, 3)
        'CardFieldsEmpHouresMoratabCaption
        Me.CardFieldsEmpHouresMoratabCaption.Name = "CardFieldsEmpHouresMoratabCaption"
        Me.CardFieldsEmpHouresMoratabCaption.Text = "قيمة الساعة :"
        Me.CardFieldsEmpHouresMoratabCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpHouresMoratabCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpHouresMoratabCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpHouresMoratabCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpHouresMoratabCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpHouresMoratabCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpHouresMoratabCaption, 2, 3)
        Me.EmpHouresMoratab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpHouresMoratab.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.EmpHouresMoratab.Properties.AutoHeight = False
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpHouresMoratab, 3, 3)
        'CardFieldsEmpHouresPlusMoratabCaption
        Me.CardFieldsEmpHouresPlusMoratabCaption.Name = "CardFieldsEmpHouresPlusMoratabCaption"
        Me.CardFieldsEmpHouresPlusMoratabCaption.Text = "قيمة الساعة الإضافية :"
        Me.CardFieldsEmpHouresPlusMoratabCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpHouresPlusMoratabCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpHouresPlusMoratabCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpHouresPlusMoratabCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpHouresPlusMoratabCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpHouresPlusMoratabCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpHouresPlusMoratabCaption, 4, 3)
        Me.EmpHouresPlusMoratab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpHouresPlusMoratab.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.EmpHouresPlusMoratab.Properties.AutoHeight = False
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpHouresPlusMoratab, 5, 3)
        'CardFieldsEmpPayrollActiveCaption
        Me.CardFieldsEmpPayrollActiveCaption.Name = "CardFieldsEmpPayrollActiveCaption"
        Me.CardFieldsEmpPayrollActiveCaption.Text = "يدخل في المرتبات :"
        Me.CardFieldsEmpPayrollActiveCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpPayrollActiveCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpPayrollActiveCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpPayrollActiveCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpPayrollActiveCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpPayrollActiveCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpPayrollActiveCaption, 0, 4)
        Me.EmpPayrollActive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpPayrollActive.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpPayrollActive, 1, 4)
        'CardFieldsEmpNoteCaption
        Me.CardFieldsEmpNoteCaption.Name = "CardFieldsEmpNoteCaption"
        Me.CardFieldsEmpNoteCaption.Text = "ملاحظات الموظف :"
        Me.CardFieldsEmpNoteCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsEmpNoteCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsEmpNoteCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsEmpNoteCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsEmpNoteCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsEmpNoteCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.CardFieldsEmpNoteCaption, 0, 5)
        Me.EmpNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmpNote.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.EmpNote.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.CardFieldsEmployeeGrid.Controls.Add(Me.EmpNote, 1, 5)
        Me.CardFieldsEmployeeGrid.SetColumnSpan(Me.EmpNote, 5)
        'CardFieldsVehicleGridScroll
        Me.CardFieldsVehicleGridScroll.Name = "CardFieldsVehicleGridScroll"
        Me.CardFieldsVehicleGridScroll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsVehicleGridScroll.AutoScroll = True
        Me.XtraTabPage_Service.Controls.Add(Me.CardFieldsVehicleGridScroll)
        'CardFieldsVehicleGrid
        Me.CardFieldsVehicleGrid.Name = "CardFieldsVehicleGrid"
        Me.CardFieldsVehicleGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CardFieldsVehicleGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.CardFieldsVehicleGrid.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.CardFieldsVehicleGrid.Dock = System.Windows.Forms.DockStyle.Top
        Me.CardFieldsVehicleGrid.ColumnCount = 6
        Me.CardFieldsVehicleGrid.RowCount = 4
        Me.CardFieldsVehicleGrid.Height = 108
        Me.CardFieldsVehicleGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.CardFieldsVehicleGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.333!))
        Me.CardFieldsVehicleGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.CardFieldsVehicleGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.333!))
        Me.CardFieldsVehicleGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.CardFieldsVehicleGrid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.334!))
        Me.CardFieldsVehicleGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsVehicleGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsVehicleGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.CardFieldsVehicleGrid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CardFieldsVehicleGridScroll.Controls.Add(Me.CardFieldsVehicleGrid)
        'CardFieldsCarNameCaption
        Me.CardFieldsCarNameCaption.Name = "CardFieldsCarNameCaption"
        Me.CardFieldsCarNameCaption.Text = "اسم المركبة :"
        Me.CardFieldsCarNameCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCarNameCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCarNameCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCarNameCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCarNameCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCarNameCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CardFieldsCarNameCaption, 0, 0)
        Me.CarName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CarName.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CarName.Properties.AutoHeight = False
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CarName, 1, 0)
        'CardFieldsCarIDNoCaption
        Me.CardFieldsCarIDNoCaption.Name = "CardFieldsCarIDNoCaption"
        Me.CardFieldsCarIDNoCaption.Text = "رقم اللوحة :"
        Me.CardFieldsCarIDNoCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCarIDNoCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCarIDNoCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCarIDNoCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCarIDNoCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCarIDNoCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CardFieldsCarIDNoCaption, 2, 0)
        Me.CarIDNo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CarIDNo.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CarIDNo.Properties.AutoHeight = False
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CarIDNo, 3, 0)
        'CardFieldsCarEngineCaption
        Me.CardFieldsCarEngineCaption.Name = "CardFieldsCarEngineCaption"
        Me.CardFieldsCarEngineCaption.Text = "رقم المحرك :"
        Me.CardFieldsCarEngineCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCarEngineCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCarEngineCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCarEngineCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCarEngineCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCarEngineCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CardFieldsCarEngineCaption, 4, 0)
        Me.CarEngine.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CarEngine.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CarEngine.Properties.AutoHeight = False
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CarEngine, 5, 0)
        'CardFieldsCarCountryCaption
        Me.CardFieldsCarCountryCaption.Name = "CardFieldsCarCountryCaption"
        Me.CardFieldsCarCountryCaption.Text = "بلد المنشأ :"
        Me.CardFieldsCarCountryCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCarCountryCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCarCountryCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCarCountryCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCarCountryCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCarCountryCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CardFieldsCarCountryCaption, 0, 1)
        Me.CarCountry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CarCountry.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CarCountry.Properties.AutoHeight = False
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CarCountry, 1, 1)
        'CardFieldsCarYearMadeCaption
        Me.CardFieldsCarYearMadeCaption.Name = "CardFieldsCarYearMadeCaption"
        Me.CardFieldsCarYearMadeCaption.Text = "الطراز والصنع :"
        Me.CardFieldsCarYearMadeCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCarYearMadeCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCarYearMadeCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCarYearMadeCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCarYearMadeCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCarYearMadeCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CardFieldsCarYearMadeCaption, 2, 1)
        Me.CarYearMade.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CarYearMade.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CarYearMade, 3, 1)
        'CardFieldsCarColorCaption
        Me.CardFieldsCarColorCaption.Name = "CardFieldsCarColorCaption"
        Me.CardFieldsCarColorCaption.Text = "اللون :"
        Me.CardFieldsCarColorCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCarColorCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCarColorCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCarColorCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCarColorCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCarColorCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CardFieldsCarColorCaption, 4, 1)
        Me.CarColor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CarColor.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CarColor.Properties.AutoHeight = False
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CarColor, 5, 1)
        'CardFieldsCarMeterCaption
        Me.CardFieldsCarMeterCaption.Name = "CardFieldsCarMeterCaption"
        Me.CardFieldsCarMeterCaption.Text = "قراءة العداد :"
        Me.CardFieldsCarMeterCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCarMeterCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCarMeterCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCarMeterCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCarMeterCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCarMeterCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CardFieldsCarMeterCaption, 0, 2)
        Me.CarMeter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CarMeter.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CarMeter.Properties.AutoHeight = False
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CarMeter, 1, 2)
        'CardFieldsCarMoreInfoCaption
        Me.CardFieldsCarMoreInfoCaption.Name = "CardFieldsCarMoreInfoCaption"
        Me.CardFieldsCarMoreInfoCaption.Text = "بيانات أخرى :"
        Me.CardFieldsCarMoreInfoCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CardFieldsCarMoreInfoCaption.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.CardFieldsCarMoreInfoCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CardFieldsCarMoreInfoCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CardFieldsCarMoreInfoCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CardFieldsCarMoreInfoCaption.Appearance.Options.UseTextOptions = True
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CardFieldsCarMoreInfoCaption, 2, 2)
        Me.CarMoreInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CarMoreInfo.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.CarMoreInfo.Properties.AutoHeight = False
        Me.CardFieldsVehicleGrid.Controls.Add(Me.CarMoreInfo, 3, 2)
        'GroupInVisibleField
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl36)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl35)
        Me.GroupInVisibleField.Controls.Add(Me.ShowAllTree)
        Me.GroupInVisibleField.Controls.Add(Me.ShowSubLedgerParties)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl15)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl3)
        Me.GroupInVisibleField.Controls.Add(Me.lbl_mobile)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl4)
        Me.GroupInVisibleField.Controls.Add(Me.LblAccountClass)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl14)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl13)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl12)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl11)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl10)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl5)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl2)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl34)
        Me.GroupInVisibleField.Controls.Add(Me.LblEmpPayrollGroup)
        Me.GroupInVisibleField.Controls.Add(Me.LblEmpPayrollActive)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl32)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl30)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl19)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl20)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl21)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl22)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl23)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl18)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl17)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl16)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl8)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl31)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl25)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl33)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl26)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl27)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl9)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl28)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl29)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl24)
        Me.GroupInVisibleField.Controls.Add(Me.ItemGearBox)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl7)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl1)
        Me.GroupInVisibleField.Controls.Add(Me.LblTreeParentNum)
        Me.GroupInVisibleField.Controls.Add(Me.LabelMa)
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl6)
        Me.GroupInVisibleField.Controls.Add(Me.LblShiftSettlementTreeName)
        'FrmAccountCard
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 700)
        Me.MinimumSize = New System.Drawing.Size(900, 620)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الحسابات | بطاقة حساب"
        Me.Name = "FrmAccountCard"
        Me.Controls.Add(Me.AccountsContent)
        Me.Controls.Add(Me.RecordStatus)
        Me.Controls.Add(Me.AccountCommands)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.CardRecordMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CardToolsMenu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AccountCommands.ResumeLayout(False)
        Me.XtraTabControl1.ResumeLayout(False)
        Me.SidePanel1.ResumeLayout(False)
        Me.GroupControl1.ResumeLayout(False)
        Me.AccountsContent.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private AccountsContent As DevExpress.XtraEditors.PanelControl
    Private AccountRegisterHost As DevExpress.XtraEditors.PanelControl
    Private AccountEditorHost As DevExpress.XtraEditors.PanelControl
    Private HeaderLabel As DevExpress.XtraEditors.LabelControl
    Private AccountCommands As DevExpress.XtraEditors.PanelControl
    Private SaveAccount As DevExpress.XtraEditors.SimpleButton
    Private DeleteAccount As DevExpress.XtraEditors.SimpleButton
    Private NewAccount As DevExpress.XtraEditors.SimpleButton
    Private AccountLedger As DevExpress.XtraEditors.SimpleButton
    Private RefreshAccounts As DevExpress.XtraEditors.SimpleButton
    Private MoreActions As DevExpress.XtraEditors.DropDownButton
    Private CardRecordMenu As DevExpress.XtraBars.PopupMenu
    Private CardToolsMenu As DevExpress.XtraBars.PopupMenu
    Private CardMenuOpen As DevExpress.XtraBars.BarButtonItem
    Private CardMenuLedger As DevExpress.XtraBars.BarButtonItem
    Private CardMenuExport As DevExpress.XtraBars.BarButtonItem
    Private CardMenuNumber As DevExpress.XtraBars.BarButtonItem
    Private CardMenuMove As DevExpress.XtraBars.BarButtonItem
    Private CardFieldsIdentityGrid As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsBasicGrid As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsPhoneField As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsCardFieldsPhoneFieldCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsGroupAndCost As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsCostCenterCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsCostCenterField As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsCardFieldsGroupAndCostCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsTreeCurrNameCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsClassification As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsCardFieldsClassificationCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsNatureField As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsCardFieldsNatureFieldCaption As DevExpress.XtraEditors.LabelControl
    Private AccountVisibilityChoice As DevExpress.XtraEditors.ComboBoxEdit
    Private CardFieldsCardFieldsVisibilityCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsTreeNoteCaption As DevExpress.XtraEditors.LabelControl
    Private AccountNumberDisplay As DevExpress.XtraEditors.ButtonEdit
    Private AccountLevelDisplay As DevExpress.XtraEditors.LabelControl
    Private CardFieldsNameAndNumber As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsCardFieldsNameAndNumberCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsTreeParentNameCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsTreeTypeCaption As DevExpress.XtraEditors.LabelControl
    Private AccountBalancesPage As DevExpress.XtraTab.XtraTabPage
    Private CardFieldsOpeningBalances As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsMelsavelFirstMaCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsMelsavelFirstDaCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsAddressGridScroll As DevExpress.XtraEditors.XtraScrollableControl
    Private CardFieldsAddressGrid As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsTreeAddressCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsTreeLocationCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsTreeCityCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsTreeNatCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsTreeIdTypeCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsTreeIdNumberCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsTreeDetailsCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsShiftGrid As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsShiftSettlementTreeNameCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmployeeGridScroll As DevExpress.XtraEditors.XtraScrollableControl
    Private CardFieldsEmployeeGrid As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsEmpNickNameCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpDepartCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpIdNoCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpDateStartCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpBankCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpBankNoCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpBioIDCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpPayrollGroupCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpMoratabCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpHouresCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpHouresMoratabCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpHouresPlusMoratabCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpPayrollActiveCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsEmpNoteCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsVehicleGridScroll As DevExpress.XtraEditors.XtraScrollableControl
    Private CardFieldsVehicleGrid As System.Windows.Forms.TableLayoutPanel
    Private CardFieldsCarNameCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsCarIDNoCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsCarEngineCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsCarCountryCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsCarYearMadeCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsCarColorCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsCarMeterCaption As DevExpress.XtraEditors.LabelControl
    Private CardFieldsCarMoreInfoCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AccountSecrecyEditor As VelratoDocumentClassificationEditor
End Class
