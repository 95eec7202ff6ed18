Partial Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTreeHaraka))
        BtnSetFatoraType.ImageOptions.SvgImage = CType(resources.GetObject("BtnSetFatoraType.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnSetFatoraType.Location = New System.Drawing.Point(544, 2)
        BtnSetFatoraType.Name = "BtnSetFatoraType"
        BtnSetFatoraType.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSetFatoraType.Size = New System.Drawing.Size(51, 41)
        BtnSetFatoraType.TabIndex = 11
        BtnSetFatoraType.TabStop = False
        BtnSetFatoraType.ToolTip = "تحديد الفواتير المحدد كـ خـالص/ غيـر خـالـص"
        SimpleButton1.Dock = System.Windows.Forms.DockStyle.Right
        SimpleButton1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        SimpleButton1.ImageOptions.SvgImage = CType(resources.GetObject("SimpleButton1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        SimpleButton1.Location = New System.Drawing.Point(595, 2)
        SimpleButton1.Name = "SimpleButton1"
        SimpleButton1.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        SimpleButton1.Size = New System.Drawing.Size(51, 41)
        SimpleButton1.TabIndex = 10
        SimpleButton1.TabStop = False
        SimpleButton1.ToolTip = "إيـصـال مـالي"
        BtnPrintMotalaba.Dock = System.Windows.Forms.DockStyle.Right
        BtnPrintMotalaba.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnPrintMotalaba.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrintMotalaba.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrintMotalaba.Location = New System.Drawing.Point(646, 2)
        BtnPrintMotalaba.Name = "BtnPrintMotalaba"
        BtnPrintMotalaba.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrintMotalaba.Size = New System.Drawing.Size(51, 41)
        BtnPrintMotalaba.TabIndex = 13
        BtnPrintMotalaba.TabStop = False
        BtnPrintMotalaba.ToolTip = "كشف المطالبة"
        BtnPrintMotalaba.Visible = False
        BtnFinalPrint.Dock = System.Windows.Forms.DockStyle.Right
        BtnFinalPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnFinalPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnFinalPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnFinalPrint.Location = New System.Drawing.Point(697, 2)
        BtnFinalPrint.Name = "BtnFinalPrint"
        BtnFinalPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnFinalPrint.Size = New System.Drawing.Size(51, 41)
        BtnFinalPrint.TabIndex = 9
        BtnFinalPrint.TabStop = False
        BtnFinalPrint.ToolTip = "فاتورة نهائيـة"
        BtnPrint2.Dock = System.Windows.Forms.DockStyle.Right
        BtnPrint2.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnPrint2.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint2.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrint2.Location = New System.Drawing.Point(748, 2)
        BtnPrint2.Name = "BtnPrint2"
        BtnPrint2.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint2.Size = New System.Drawing.Size(51, 41)
        BtnPrint2.TabIndex = 12
        BtnPrint2.TabStop = False
        BtnPrint2.ToolTip = "طباعة مخصصة"
        GroupInVisibleField.Controls.Add(Me.TreeParentNum)
        GroupInVisibleField.Controls.Add(Me.TreeLevel)
        GroupInVisibleField.Controls.Add(Me.TreeParentLevel)
        GroupInVisibleField.Controls.Add(Me.TreeParentID)
        GroupInVisibleField.Controls.Add(Me.TreeMelsavel)
        GroupInVisibleField.Controls.Add(Me.MobileNo)
        GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        GroupInVisibleField.Location = New System.Drawing.Point(2, 2)
        GroupInVisibleField.Name = "GroupInVisibleField"
        GroupInVisibleField.ShowCaption = False
        GroupInVisibleField.Size = New System.Drawing.Size(439, 41)
        GroupInVisibleField.TabIndex = 6
        GroupInVisibleField.Visible = False
        TreeParentNum.EnterMoveNextControl = True
        TreeParentNum.Location = New System.Drawing.Point(147, 9)
        TreeParentNum.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        TreeParentNum.Name = "TreeParentNum"
        TreeParentNum.Properties.ReadOnly = True
        TreeParentNum.Size = New System.Drawing.Size(36, 22)
        TreeParentNum.TabIndex = 32
        TreeParentNum.TabStop = False
        TreeParentNum.Tag = "CLEAR"
        TreeParentNum.ToolTip = "TreeParentNum"
        TreeLevel.EnterMoveNextControl = True
        TreeLevel.Location = New System.Drawing.Point(256, 9)
        TreeLevel.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        TreeLevel.Name = "TreeLevel"
        TreeLevel.Properties.ReadOnly = True
        TreeLevel.Size = New System.Drawing.Size(36, 22)
        TreeLevel.TabIndex = 29
        TreeLevel.TabStop = False
        TreeLevel.Tag = "CLEAR"
        TreeLevel.ToolTip = "ParentTreeLevel"
        TreeParentLevel.EnterMoveNextControl = True
        TreeParentLevel.Location = New System.Drawing.Point(220, 9)
        TreeParentLevel.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        TreeParentLevel.Name = "TreeParentLevel"
        TreeParentLevel.Properties.ReadOnly = True
        TreeParentLevel.Size = New System.Drawing.Size(36, 22)
        TreeParentLevel.TabIndex = 30
        TreeParentLevel.TabStop = False
        TreeParentLevel.Tag = "CLEAR"
        TreeParentLevel.ToolTip = "ParentTreeLevel"
        TreeParentID.EnterMoveNextControl = True
        TreeParentID.Location = New System.Drawing.Point(183, 9)
        TreeParentID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        TreeParentID.Name = "TreeParentID"
        TreeParentID.Properties.ReadOnly = True
        TreeParentID.Size = New System.Drawing.Size(36, 22)
        TreeParentID.TabIndex = 31
        TreeParentID.TabStop = False
        TreeParentID.Tag = "CLEAR"
        TreeParentID.ToolTip = "TreeParentID"
        TreeMelsavel.Location = New System.Drawing.Point(78, 14)
        TreeMelsavel.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        TreeMelsavel.Name = "TreeMelsavel"
        TreeMelsavel.Size = New System.Drawing.Size(51, 13)
        TreeMelsavel.TabIndex = 28
        TreeMelsavel.Text = "TreeMelsavel"
        MobileNo.AutoSize = True
        MobileNo.Location = New System.Drawing.Point(9, 14)
        MobileNo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        MobileNo.Name = "MobileNo"
        MobileNo.Size = New System.Drawing.Size(58, 13)
        MobileNo.TabIndex = 27
        MobileNo.Tag = ""
        MobileNo.Text = "MobileNo"
        BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPrint.Location = New System.Drawing.Point(799, 2)
        BtnPrint.Name = "BtnPrint"
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.Size = New System.Drawing.Size(51, 41)
        BtnPrint.TabIndex = 2
        BtnPrint.TabStop = False
        BtnPrint.ToolTip = "طباعة (F12)"
        BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnNew.Location = New System.Drawing.Point(850, 2)
        BtnNew.Name = "BtnNew"
        BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNew.Size = New System.Drawing.Size(51, 41)
        BtnNew.TabIndex = 1
        BtnNew.TabStop = False
        BtnNew.ToolTip = "جديد (F1)"
        BtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnSearch.Location = New System.Drawing.Point(901, 2)
        BtnSearch.Name = "BtnSearch"
        BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSearch.Size = New System.Drawing.Size(51, 41)
        BtnSearch.TabIndex = 0
        BtnSearch.ToolTip = "البـحـث (F11)"
        BarManager1.DockControls.Add(barDockControlTop)
        BarManager1.DockControls.Add(barDockControlBottom)
        BarManager1.DockControls.Add(barDockControlLeft)
        BarManager1.DockControls.Add(barDockControlRight)
        BarManager1.Form = Me
        BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {BarSetPoint, BarSetPointArchive, BarOpenAllRows, BarCollapseAllRows})
        BarManager1.MaxItemId = 8
        barDockControlTop.CausesValidation = False
        barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        barDockControlTop.Location = New System.Drawing.Point(0, 0)
        barDockControlTop.Manager = BarManager1
        barDockControlTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        barDockControlTop.Size = New System.Drawing.Size(954, 0)
        barDockControlBottom.CausesValidation = False
        barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        barDockControlBottom.Location = New System.Drawing.Point(0, 604)
        barDockControlBottom.Manager = BarManager1
        barDockControlBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        barDockControlBottom.Size = New System.Drawing.Size(954, 0)
        barDockControlLeft.CausesValidation = False
        barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        barDockControlLeft.Manager = BarManager1
        barDockControlLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        barDockControlLeft.Size = New System.Drawing.Size(0, 604)
        barDockControlRight.CausesValidation = False
        barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        barDockControlRight.Location = New System.Drawing.Point(954, 0)
        barDockControlRight.Manager = BarManager1
        barDockControlRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        barDockControlRight.Size = New System.Drawing.Size(0, 604)
        BarSetPoint.Caption = "مطابقة رصيد الحركة"
        BarSetPoint.Id = 6
        BarSetPoint.ImageOptions.SvgImage = LoadSvg(resources, "MatchBalanceSvg")
        BarSetPoint.Name = "BarSetPoint"
        BarSetPointArchive.Caption = "أرشيف مطابقة الحركة"
        BarSetPointArchive.Id = 7
        BarSetPointArchive.ImageOptions.SvgImage = LoadSvg(resources, "ArchiveMatchSvg")
        BarSetPointArchive.Name = "BarSetPointArchive"
        BarOpenAllRows.Caption = "فتح جميع السطور"
        BarOpenAllRows.Id = 8
        BarOpenAllRows.ImageOptions.SvgImage = LoadSvg(resources, "ExpandRowsSvg")
        BarOpenAllRows.Name = "BarOpenAllRows"
        BarCollapseAllRows.Caption = "طي جميع السطور"
        BarCollapseAllRows.Id = 9
        BarCollapseAllRows.ImageOptions.SvgImage = LoadSvg(resources, "CollapseRowsSvg")
        BarCollapseAllRows.Name = "BarCollapseAllRows"
        PopupMenu1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(BarOpenAllRows), New DevExpress.XtraBars.LinkPersistInfo(BarCollapseAllRows), New DevExpress.XtraBars.LinkPersistInfo(BarSetPoint, True), New DevExpress.XtraBars.LinkPersistInfo(BarSetPointArchive)})
        PopupMenu1.Manager = BarManager1
        PopupMenu1.Name = "PopupMenu1"
        Bar1.BarName = "Custom 2"
        Bar1.DockCol = 0
        Bar1.DockRow = 0
        Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Bar1.Text = "Custom 2"
        AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New System.Drawing.Size(954, 604)
        Controls.Add(GridControl1)
        Controls.Add(SidePanelTop)
        Controls.Add(PanelControl1)
        Controls.Add(barDockControlLeft)
        Controls.Add(barDockControlRight)
        Controls.Add(barDockControlBottom)
        Controls.Add(barDockControlTop)
        IconOptions.Image = My.Resources.Resources.OS_png
        KeyPreview = True
        Name = "FrmTreeHaraka"
        RightToLeft = System.Windows.Forms.RightToLeft.Yes
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Tag = "الحسابات"
        Text = "تقرير كشف حساب"
        WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(FatoraDetailsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        SidePanelTop.ResumeLayout(False)
        CType(GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        GroupControl1.ResumeLayout(False)
        CType(GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        GroupControl2.ResumeLayout(False)
        GroupControl2.PerformLayout()
        CType(GroupHospitalFilters, System.ComponentModel.ISupportInitialize).EndInit()
        GroupHospitalFilters.ResumeLayout(False)
        GroupHospitalFilters.PerformLayout()
        CType(GroupHospitalPayType, System.ComponentModel.ISupportInitialize).EndInit()
        GroupHospitalPayType.ResumeLayout(False)
        GroupHospitalPayType.PerformLayout()
        CType(ChNaqdy.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ChAllCompany.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ChCard.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ChAjel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GroupHospitalSickType, System.ComponentModel.ISupportInitialize).EndInit()
        GroupHospitalSickType.ResumeLayout(False)
        GroupHospitalSickType.PerformLayout()
        CType(ChPrivate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ChCompany.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(CmbVisitFatra.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(CmbPayMethod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ToEnterNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(FromEnterNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(FromQaidID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ToQaidID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ChLandPrint.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(OrderByDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ChShowFatoraDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ChWaitHarakaOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(CurrID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(CurrName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        PanelControl1.ResumeLayout(False)
        CType(GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        GroupInVisibleField.ResumeLayout(False)
        GroupInVisibleField.PerformLayout()
        CType(TreeParentNum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeLevel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeParentLevel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeParentID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        ReportDrawerHeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportAdvancedFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        ReportHospitalFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        ReportSectionRange = New DevExpress.XtraLayout.SimpleLabelItem()
        ReportSectionView = New DevExpress.XtraLayout.SimpleLabelItem()
        PartyName = New DevExpress.XtraEditors.ComboBoxEdit()
        PartyID = New DevExpress.XtraEditors.TextEdit()
        ReportLayoutTreeName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutCurrName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutTreeCostName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutProjectName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutBranchName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutGarmetraAmalName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutPartyName = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutCmbVisitFatra = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutCmbPayMethod = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutFromEnterNo = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutToEnterNo = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutChPrivate = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutChCompany = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutChNaqdy = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutChAjel = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutChCard = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutChAllCompany = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutFromQaidID = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutToQaidID = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutChShowFatoraDetails = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutOrderByDate = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutChWaitHarakaOnly = New DevExpress.XtraLayout.LayoutControlItem()
        ReportLayoutChLandPrint = New DevExpress.XtraLayout.LayoutControlItem()
        BtnReportMore = New DevExpress.XtraEditors.SimpleButton()
        ReportCommandsManager = New DevExpress.XtraBars.BarManager(components)
        ReportCommandsMenu = New DevExpress.XtraBars.PopupMenu(components)
        ReportActionBtnPrint2 = New DevExpress.XtraBars.BarButtonItem()
        ReportActionBtnFinalPrint = New DevExpress.XtraBars.BarButtonItem()
        ReportActionBtnPrintMotalaba = New DevExpress.XtraBars.BarButtonItem()
        ReportActionSimpleButton1 = New DevExpress.XtraBars.BarButtonItem()
        ReportActionBtnSetFatoraType = New DevExpress.XtraBars.BarButtonItem()
        colProjectName = New DevExpress.XtraGrid.Columns.GridColumn()
        colBranchName = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(ReportFilterLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportFilterRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportQuickFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportResultsHost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportFilterDrawer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportAdvancedFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportDrawerSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportHospitalFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutCurrName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutGarmetraAmalName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutPartyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutCmbVisitFatra, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutCmbPayMethod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFromEnterNo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutToEnterNo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutChPrivate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutChCompany, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutChNaqdy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutChAjel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutChCard, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutChAllCompany, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutFromQaidID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutToQaidID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutChShowFatoraDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutOrderByDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutChWaitHarakaOnly, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportLayoutChLandPrint, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportCommandsManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ReportCommandsMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        ReportFilterLayout.SuspendLayout()
        ReportDrawerLayout.SuspendLayout()
        ReportResultsHost.SuspendLayout()
        ReportFilterDrawer.SuspendLayout()
        ReportDrawerHeader.SuspendLayout()
        ReportDrawerViewport.SuspendLayout()
        CType(PartyName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        PartyName.Name = "PartyName"
        PartyName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        PartyName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        PartyName.Properties.Buttons.Clear()
        PartyName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        PartyName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        PartyName.Size = New System.Drawing.Size(158, 22)
        PartyName.ToolTip = "اختر بطاقة الأستاذ المساعد لعرض حركة جميع حساباتها"
        CType(PartyName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PartyID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        PartyID.Name = "PartyID"
        PartyID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        PartyID.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        PartyID.Size = New System.Drawing.Size(12, 22)
        PartyID.Visible = False
        PartyID.TabStop = False
        SidePanelTop.Controls.Add(PartyID)
        CType(PartyID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        ReportFilterLayout.Name = "ReportFilterLayout"
        ReportFilterLayout.Root = ReportFilterRoot
        ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        ReportFilterLayout.Dock = System.Windows.Forms.DockStyle.Top
        ReportFilterLayout.AutoSize = False
        ReportFilterLayout.Size = New System.Drawing.Size(840, 82)
        ReportFilterLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ReportFilterLayout.AllowCustomization = False
        ReportFilterRoot.Name = "ReportFilterRoot"
        ReportFilterRoot.TextVisible = False
        ReportFilterRoot.GroupBordersVisible = False
        ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22.0R}})
        ReportQuickFilters.Name = "ReportQuickFilters"
        ReportQuickFilters.Text = ""
        ReportQuickFilters.TextVisible = False
        ReportQuickFilters.GroupBordersVisible = False
        ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 25.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 25.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 25.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 25.0R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}})
        ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        ReportFilterLayout.Controls.Add(Me.TreeName)
        TreeName.Dock = System.Windows.Forms.DockStyle.None
        TreeName.Anchor = System.Windows.Forms.AnchorStyles.None
        TreeName.TabIndex = 0
        TreeName.TabStop = True
        ReportLayoutTreeName.Name = "ReportLayoutTreeName"
        ReportLayoutTreeName.Control = Me.TreeName
        ReportLayoutTreeName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeName.Text = "اسم الحساب :"
        ReportLayoutTreeName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutTreeName.TextToControlDistance = 6
        ReportLayoutTreeName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutTreeName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutTreeName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutTreeName.TextSize = New System.Drawing.Size(80, 18)
        TreeName.Properties.Appearance.Options.UseTextOptions = True
        TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        ReportLayoutTreeName.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutTreeName.OptionsTableLayoutItem.ColumnIndex = 0
        TreeName.ToolTip = "اسم الحساب"
        TreeName.Visible = True
        ReportFilterLayout.Controls.Add(Me.FromDate)
        FromDate.Dock = System.Windows.Forms.DockStyle.None
        FromDate.Anchor = System.Windows.Forms.AnchorStyles.None
        FromDate.TabIndex = 1
        FromDate.TabStop = True
        ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        ReportLayoutFromDate.Control = Me.FromDate
        ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromDate.Text = "من تاريخ :"
        ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutFromDate.TextToControlDistance = 6
        ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutFromDate.TextSize = New System.Drawing.Size(68, 18)
        FromDate.Properties.Appearance.Options.UseTextOptions = True
        FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 1
        FromDate.ToolTip = "من تاريخ"
        FromDate.Visible = True
        ReportFilterLayout.Controls.Add(Me.ToDate)
        ToDate.Dock = System.Windows.Forms.DockStyle.None
        ToDate.Anchor = System.Windows.Forms.AnchorStyles.None
        ToDate.TabIndex = 2
        ToDate.TabStop = True
        ReportLayoutToDate.Name = "ReportLayoutToDate"
        ReportLayoutToDate.Control = Me.ToDate
        ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToDate.Text = "إلى تاريخ :"
        ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutToDate.TextToControlDistance = 6
        ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutToDate.TextSize = New System.Drawing.Size(68, 18)
        ToDate.Properties.Appearance.Options.UseTextOptions = True
        ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 2
        ToDate.ToolTip = "إلى تاريخ"
        ToDate.Visible = True
        ReportFilterLayout.Controls.Add(Me.CurrName)
        CurrName.Dock = System.Windows.Forms.DockStyle.None
        CurrName.Anchor = System.Windows.Forms.AnchorStyles.None
        CurrName.TabIndex = 3
        CurrName.TabStop = True
        ReportLayoutCurrName.Name = "ReportLayoutCurrName"
        ReportLayoutCurrName.Control = Me.CurrName
        ReportLayoutCurrName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutCurrName.Text = "العملة :"
        ReportLayoutCurrName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutCurrName.TextToControlDistance = 6
        ReportLayoutCurrName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutCurrName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutCurrName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutCurrName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutCurrName.TextSize = New System.Drawing.Size(68, 18)
        CurrName.Properties.Appearance.Options.UseTextOptions = True
        CurrName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        CurrName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutCurrName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutCurrName.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutCurrName.OptionsTableLayoutItem.ColumnIndex = 3
        CurrName.ToolTip = "العملة"
        CurrName.Visible = True
        ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        BtnReportFilters.Name = "BtnReportFilters"
        BtnReportFilters.Text = "الفلاتر"
        BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        BtnReportFilters.TabIndex = 4
        BtnReportFilters.TabStop = True
        BtnReportFilters.Size = New System.Drawing.Size(126, 41)
        BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        BtnReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        ReportLayoutFilterButton.Control = Me.BtnReportFilters
        ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFilterButton.TextVisible = False
        ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 4
        ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutTreeName, Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutCurrName, Me.ReportLayoutFilterButton})
        ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        ReportAdvancedSummary.TabIndex = 5
        ReportLayoutSummary.Name = "ReportLayoutSummary"
        ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        ReportLayoutSummary.TextVisible = False
        ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        ReportPrimaryFilters.Text = "سياق الحركة"
        ReportPrimaryFilters.TextVisible = True
        ReportPrimaryFilters.GroupBordersVisible = True
        ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        ReportDrawerLayout.Controls.Add(Me.TreeCostName)
        TreeCostName.Dock = System.Windows.Forms.DockStyle.None
        TreeCostName.Anchor = System.Windows.Forms.AnchorStyles.None
        TreeCostName.TabIndex = 0
        TreeCostName.TabStop = True
        ReportLayoutTreeCostName.Name = "ReportLayoutTreeCostName"
        ReportLayoutTreeCostName.Control = Me.TreeCostName
        ReportLayoutTreeCostName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeCostName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutTreeCostName.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutTreeCostName.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutTreeCostName.Text = "مركز التكلفة :"
        ReportLayoutTreeCostName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutTreeCostName.TextToControlDistance = 6
        ReportLayoutTreeCostName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutTreeCostName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeCostName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutTreeCostName.TextSize = New System.Drawing.Size(88, 18)
        TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutTreeCostName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutTreeCostName.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnIndex = 0
        TreeCostName.ToolTip = "مركز التكلفة"
        TreeCostName.Visible = True
        ReportDrawerLayout.Controls.Add(Me.ProjectName)
        ProjectName.Dock = System.Windows.Forms.DockStyle.None
        ProjectName.Anchor = System.Windows.Forms.AnchorStyles.None
        ProjectName.TabIndex = 1
        ProjectName.TabStop = True
        ReportLayoutProjectName.Name = "ReportLayoutProjectName"
        ReportLayoutProjectName.Control = Me.ProjectName
        ReportLayoutProjectName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutProjectName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutProjectName.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutProjectName.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutProjectName.Text = "المشروع :"
        ReportLayoutProjectName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutProjectName.TextToControlDistance = 6
        ReportLayoutProjectName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutProjectName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutProjectName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutProjectName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutProjectName.TextSize = New System.Drawing.Size(88, 18)
        ProjectName.Properties.Appearance.Options.UseTextOptions = True
        ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutProjectName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutProjectName.OptionsTableLayoutItem.RowIndex = 1
        ReportLayoutProjectName.OptionsTableLayoutItem.ColumnIndex = 0
        ReportLayoutProjectName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        ProjectName.Visible = True
        ReportDrawerLayout.Controls.Add(Me.BranchName)
        BranchName.Dock = System.Windows.Forms.DockStyle.None
        BranchName.Anchor = System.Windows.Forms.AnchorStyles.None
        BranchName.TabIndex = 2
        BranchName.TabStop = True
        ReportLayoutBranchName.Name = "ReportLayoutBranchName"
        ReportLayoutBranchName.Control = Me.BranchName
        ReportLayoutBranchName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutBranchName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutBranchName.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutBranchName.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutBranchName.Text = "الفرع :"
        ReportLayoutBranchName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutBranchName.TextToControlDistance = 6
        ReportLayoutBranchName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutBranchName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutBranchName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutBranchName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutBranchName.TextSize = New System.Drawing.Size(88, 18)
        BranchName.Properties.Appearance.Options.UseTextOptions = True
        BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutBranchName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutBranchName.OptionsTableLayoutItem.RowIndex = 2
        ReportLayoutBranchName.OptionsTableLayoutItem.ColumnIndex = 0
        ReportLayoutBranchName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        BranchName.Visible = True
        ReportDrawerLayout.Controls.Add(Me.GarmetraAmalName)
        GarmetraAmalName.Dock = System.Windows.Forms.DockStyle.None
        GarmetraAmalName.Anchor = System.Windows.Forms.AnchorStyles.None
        GarmetraAmalName.TabIndex = 3
        GarmetraAmalName.TabStop = True
        ReportLayoutGarmetraAmalName.Name = "ReportLayoutGarmetraAmalName"
        ReportLayoutGarmetraAmalName.Control = Me.GarmetraAmalName
        ReportLayoutGarmetraAmalName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutGarmetraAmalName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutGarmetraAmalName.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutGarmetraAmalName.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutGarmetraAmalName.Text = "أمر العمل :"
        ReportLayoutGarmetraAmalName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutGarmetraAmalName.TextToControlDistance = 6
        ReportLayoutGarmetraAmalName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutGarmetraAmalName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutGarmetraAmalName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutGarmetraAmalName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutGarmetraAmalName.TextSize = New System.Drawing.Size(88, 18)
        GarmetraAmalName.Properties.Appearance.Options.UseTextOptions = True
        GarmetraAmalName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GarmetraAmalName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutGarmetraAmalName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutGarmetraAmalName.OptionsTableLayoutItem.RowIndex = 3
        ReportLayoutGarmetraAmalName.OptionsTableLayoutItem.ColumnIndex = 0
        GarmetraAmalName.ToolTip = "أمر العمل"
        GarmetraAmalName.Visible = True
        ReportDrawerLayout.Controls.Add(Me.PartyName)
        PartyName.Dock = System.Windows.Forms.DockStyle.None
        PartyName.Anchor = System.Windows.Forms.AnchorStyles.None
        PartyName.TabIndex = 4
        PartyName.TabStop = True
        ReportLayoutPartyName.Name = "ReportLayoutPartyName"
        ReportLayoutPartyName.Control = Me.PartyName
        ReportLayoutPartyName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutPartyName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutPartyName.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutPartyName.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutPartyName.Text = "الأستاذ المساعد :"
        ReportLayoutPartyName.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutPartyName.TextToControlDistance = 6
        ReportLayoutPartyName.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutPartyName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutPartyName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutPartyName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutPartyName.TextSize = New System.Drawing.Size(95, 18)
        PartyName.Properties.Appearance.Options.UseTextOptions = True
        PartyName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        PartyName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutPartyName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutPartyName.OptionsTableLayoutItem.RowIndex = 4
        ReportLayoutPartyName.OptionsTableLayoutItem.ColumnIndex = 0
        ReportLayoutPartyName.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        PartyName.ToolTip = "الأستاذ المساعد"
        PartyName.Visible = True
        ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutTreeCostName, Me.ReportLayoutProjectName, Me.ReportLayoutBranchName, Me.ReportLayoutGarmetraAmalName, Me.ReportLayoutPartyName})
        ReportHospitalFilters.Name = "ReportHospitalFilters"
        ReportHospitalFilters.Text = "فلاتر المستشفى"
        ReportHospitalFilters.TextVisible = True
        ReportHospitalFilters.GroupBordersVisible = True
        ReportHospitalFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportHospitalFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportHospitalFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        ReportHospitalFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}})
        ReportHospitalFilters.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        ReportDrawerLayout.Controls.Add(Me.CmbVisitFatra)
        CmbVisitFatra.Dock = System.Windows.Forms.DockStyle.None
        CmbVisitFatra.Anchor = System.Windows.Forms.AnchorStyles.None
        CmbVisitFatra.TabIndex = 5
        CmbVisitFatra.TabStop = True
        ReportLayoutCmbVisitFatra.Name = "ReportLayoutCmbVisitFatra"
        ReportLayoutCmbVisitFatra.Control = Me.CmbVisitFatra
        ReportLayoutCmbVisitFatra.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutCmbVisitFatra.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutCmbVisitFatra.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutCmbVisitFatra.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutCmbVisitFatra.Text = "الفترة :"
        ReportLayoutCmbVisitFatra.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutCmbVisitFatra.TextToControlDistance = 6
        ReportLayoutCmbVisitFatra.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutCmbVisitFatra.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutCmbVisitFatra.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutCmbVisitFatra.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutCmbVisitFatra.TextSize = New System.Drawing.Size(88, 18)
        CmbVisitFatra.Properties.Appearance.Options.UseTextOptions = True
        CmbVisitFatra.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        CmbVisitFatra.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutCmbVisitFatra.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutCmbVisitFatra.OptionsTableLayoutItem.RowIndex = 0
        ReportLayoutCmbVisitFatra.OptionsTableLayoutItem.ColumnIndex = 0
        CmbVisitFatra.ToolTip = "الفترة"
        CmbVisitFatra.Visible = True
        ReportDrawerLayout.Controls.Add(Me.CmbPayMethod)
        CmbPayMethod.Dock = System.Windows.Forms.DockStyle.None
        CmbPayMethod.Anchor = System.Windows.Forms.AnchorStyles.None
        CmbPayMethod.TabIndex = 6
        CmbPayMethod.TabStop = True
        ReportLayoutCmbPayMethod.Name = "ReportLayoutCmbPayMethod"
        ReportLayoutCmbPayMethod.Control = Me.CmbPayMethod
        ReportLayoutCmbPayMethod.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutCmbPayMethod.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutCmbPayMethod.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutCmbPayMethod.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutCmbPayMethod.Text = "طريقة الدفع :"
        ReportLayoutCmbPayMethod.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutCmbPayMethod.TextToControlDistance = 6
        ReportLayoutCmbPayMethod.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutCmbPayMethod.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutCmbPayMethod.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutCmbPayMethod.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutCmbPayMethod.TextSize = New System.Drawing.Size(88, 18)
        CmbPayMethod.Properties.Appearance.Options.UseTextOptions = True
        CmbPayMethod.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        CmbPayMethod.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutCmbPayMethod.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutCmbPayMethod.OptionsTableLayoutItem.RowIndex = 1
        ReportLayoutCmbPayMethod.OptionsTableLayoutItem.ColumnIndex = 0
        CmbPayMethod.ToolTip = "طريقة الدفع"
        CmbPayMethod.Visible = True
        ReportDrawerLayout.Controls.Add(Me.FromEnterNo)
        FromEnterNo.Dock = System.Windows.Forms.DockStyle.None
        FromEnterNo.Anchor = System.Windows.Forms.AnchorStyles.None
        FromEnterNo.TabIndex = 7
        FromEnterNo.TabStop = True
        ReportLayoutFromEnterNo.Name = "ReportLayoutFromEnterNo"
        ReportLayoutFromEnterNo.Control = Me.FromEnterNo
        ReportLayoutFromEnterNo.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromEnterNo.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutFromEnterNo.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutFromEnterNo.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutFromEnterNo.Text = "من رقم دخول :"
        ReportLayoutFromEnterNo.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutFromEnterNo.TextToControlDistance = 6
        ReportLayoutFromEnterNo.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutFromEnterNo.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutFromEnterNo.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromEnterNo.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutFromEnterNo.TextSize = New System.Drawing.Size(88, 18)
        FromEnterNo.Properties.Appearance.Options.UseTextOptions = True
        FromEnterNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FromEnterNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromEnterNo.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutFromEnterNo.OptionsTableLayoutItem.RowIndex = 2
        ReportLayoutFromEnterNo.OptionsTableLayoutItem.ColumnIndex = 0
        FromEnterNo.ToolTip = "من رقم دخول"
        FromEnterNo.Visible = True
        ReportDrawerLayout.Controls.Add(Me.ToEnterNo)
        ToEnterNo.Dock = System.Windows.Forms.DockStyle.None
        ToEnterNo.Anchor = System.Windows.Forms.AnchorStyles.None
        ToEnterNo.TabIndex = 8
        ToEnterNo.TabStop = True
        ReportLayoutToEnterNo.Name = "ReportLayoutToEnterNo"
        ReportLayoutToEnterNo.Control = Me.ToEnterNo
        ReportLayoutToEnterNo.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToEnterNo.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutToEnterNo.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutToEnterNo.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutToEnterNo.Text = "إلى رقم دخول :"
        ReportLayoutToEnterNo.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutToEnterNo.TextToControlDistance = 6
        ReportLayoutToEnterNo.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutToEnterNo.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutToEnterNo.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToEnterNo.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutToEnterNo.TextSize = New System.Drawing.Size(88, 18)
        ToEnterNo.Properties.Appearance.Options.UseTextOptions = True
        ToEnterNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ToEnterNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToEnterNo.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutToEnterNo.OptionsTableLayoutItem.RowIndex = 3
        ReportLayoutToEnterNo.OptionsTableLayoutItem.ColumnIndex = 0
        ToEnterNo.ToolTip = "إلى رقم دخول"
        ToEnterNo.Visible = True
        ReportDrawerLayout.Controls.Add(Me.ChPrivate)
        ChPrivate.Dock = System.Windows.Forms.DockStyle.None
        ChPrivate.Anchor = System.Windows.Forms.AnchorStyles.None
        ChPrivate.TabIndex = 9
        ChPrivate.TabStop = True
        ReportLayoutChPrivate.Name = "ReportLayoutChPrivate"
        ReportLayoutChPrivate.Control = Me.ChPrivate
        ReportLayoutChPrivate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutChPrivate.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutChPrivate.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutChPrivate.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutChPrivate.Text = "المعاملة: خاص :"
        ReportLayoutChPrivate.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutChPrivate.TextVisible = False
        ChPrivate.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ChPrivate.Properties.Caption = "المعاملة: خاص"
        ChPrivate.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        ChPrivate.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        ChPrivate.Properties.AutoWidth = False
        ReportLayoutChPrivate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutChPrivate.OptionsTableLayoutItem.RowIndex = 4
        ReportLayoutChPrivate.OptionsTableLayoutItem.ColumnIndex = 0
        ChPrivate.ToolTip = "المعاملة: خاص"
        ReportDrawerLayout.Controls.Add(Me.ChCompany)
        ChCompany.Dock = System.Windows.Forms.DockStyle.None
        ChCompany.Anchor = System.Windows.Forms.AnchorStyles.None
        ChCompany.TabIndex = 10
        ChCompany.TabStop = True
        ReportLayoutChCompany.Name = "ReportLayoutChCompany"
        ReportLayoutChCompany.Control = Me.ChCompany
        ReportLayoutChCompany.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutChCompany.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutChCompany.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutChCompany.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutChCompany.Text = "المعاملة: شركة :"
        ReportLayoutChCompany.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutChCompany.TextVisible = False
        ChCompany.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ChCompany.Properties.Caption = "المعاملة: شركة"
        ChCompany.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        ChCompany.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        ChCompany.Properties.AutoWidth = False
        ReportLayoutChCompany.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutChCompany.OptionsTableLayoutItem.RowIndex = 5
        ReportLayoutChCompany.OptionsTableLayoutItem.ColumnIndex = 0
        ChCompany.ToolTip = "المعاملة: شركة"
        ReportDrawerLayout.Controls.Add(Me.ChNaqdy)
        ChNaqdy.Dock = System.Windows.Forms.DockStyle.None
        ChNaqdy.Anchor = System.Windows.Forms.AnchorStyles.None
        ChNaqdy.TabIndex = 11
        ChNaqdy.TabStop = True
        ReportLayoutChNaqdy.Name = "ReportLayoutChNaqdy"
        ReportLayoutChNaqdy.Control = Me.ChNaqdy
        ReportLayoutChNaqdy.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutChNaqdy.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutChNaqdy.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutChNaqdy.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutChNaqdy.Text = "الدفع: نقدي :"
        ReportLayoutChNaqdy.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutChNaqdy.TextVisible = False
        ChNaqdy.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ChNaqdy.Properties.Caption = "الدفع: نقدي"
        ChNaqdy.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        ChNaqdy.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        ChNaqdy.Properties.AutoWidth = False
        ReportLayoutChNaqdy.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutChNaqdy.OptionsTableLayoutItem.RowIndex = 6
        ReportLayoutChNaqdy.OptionsTableLayoutItem.ColumnIndex = 0
        ReportDrawerLayout.Controls.Add(Me.ChAjel)
        ChAjel.Dock = System.Windows.Forms.DockStyle.None
        ChAjel.Anchor = System.Windows.Forms.AnchorStyles.None
        ChAjel.TabIndex = 12
        ChAjel.TabStop = True
        ReportLayoutChAjel.Name = "ReportLayoutChAjel"
        ReportLayoutChAjel.Control = Me.ChAjel
        ReportLayoutChAjel.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutChAjel.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutChAjel.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutChAjel.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutChAjel.Text = "الدفع: آجل :"
        ReportLayoutChAjel.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutChAjel.TextVisible = False
        ChAjel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ChAjel.Properties.Caption = "الدفع: آجل"
        ChAjel.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        ChAjel.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        ChAjel.Properties.AutoWidth = False
        ReportLayoutChAjel.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutChAjel.OptionsTableLayoutItem.RowIndex = 7
        ReportLayoutChAjel.OptionsTableLayoutItem.ColumnIndex = 0
        ReportDrawerLayout.Controls.Add(Me.ChCard)
        ChCard.Dock = System.Windows.Forms.DockStyle.None
        ChCard.Anchor = System.Windows.Forms.AnchorStyles.None
        ChCard.TabIndex = 13
        ChCard.TabStop = True
        ReportLayoutChCard.Name = "ReportLayoutChCard"
        ReportLayoutChCard.Control = Me.ChCard
        ReportLayoutChCard.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutChCard.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutChCard.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutChCard.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutChCard.Text = "الدفع: بطاقة :"
        ReportLayoutChCard.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutChCard.TextVisible = False
        ChCard.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ChCard.Properties.Caption = "الدفع: بطاقة"
        ChCard.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        ChCard.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        ChCard.Properties.AutoWidth = False
        ReportLayoutChCard.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutChCard.OptionsTableLayoutItem.RowIndex = 8
        ReportLayoutChCard.OptionsTableLayoutItem.ColumnIndex = 0
        ReportDrawerLayout.Controls.Add(Me.ChAllCompany)
        ChAllCompany.Dock = System.Windows.Forms.DockStyle.None
        ChAllCompany.Anchor = System.Windows.Forms.AnchorStyles.None
        ChAllCompany.TabIndex = 14
        ChAllCompany.TabStop = True
        ReportLayoutChAllCompany.Name = "ReportLayoutChAllCompany"
        ReportLayoutChAllCompany.Control = Me.ChAllCompany
        ReportLayoutChAllCompany.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutChAllCompany.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutChAllCompany.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutChAllCompany.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutChAllCompany.Text = "الدفع: شركات :"
        ReportLayoutChAllCompany.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutChAllCompany.TextVisible = False
        ChAllCompany.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ChAllCompany.Properties.Caption = "الدفع: شركات"
        ChAllCompany.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        ChAllCompany.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        ChAllCompany.Properties.AutoWidth = False
        ReportLayoutChAllCompany.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutChAllCompany.OptionsTableLayoutItem.RowIndex = 9
        ReportLayoutChAllCompany.OptionsTableLayoutItem.ColumnIndex = 0
        ReportHospitalFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutCmbVisitFatra, Me.ReportLayoutCmbPayMethod, Me.ReportLayoutFromEnterNo, Me.ReportLayoutToEnterNo, Me.ReportLayoutChPrivate, Me.ReportLayoutChCompany, Me.ReportLayoutChNaqdy, Me.ReportLayoutChAjel, Me.ReportLayoutChCard, Me.ReportLayoutChAllCompany})
        ReportAdvancedFilters.Name = "ReportAdvancedFilters"
        ReportAdvancedFilters.Text = "فلاتر إضافية"
        ReportAdvancedFilters.TextVisible = True
        ReportAdvancedFilters.GroupBordersVisible = True
        ReportAdvancedFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        ReportAdvancedFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        ReportAdvancedFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        ReportAdvancedFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.AutoSize, .Height = 34.0R}})
        ReportAdvancedFilters.ExpandButtonVisible = True
        ReportAdvancedFilters.Expanded = False
        ReportSectionRange.Name = "ReportSectionRange"
        ReportSectionRange.Text = "نطاق القيود"
        ReportSectionRange.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        ReportSectionRange.AppearanceItemCaption.Options.UseFont = True
        ReportSectionRange.AppearanceItemCaption.Options.UseTextOptions = True
        ReportSectionRange.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ReportSectionRange.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        ReportSectionRange.OptionsTableLayoutItem.RowIndex = 0
        ReportDrawerLayout.Controls.Add(Me.FromQaidID)
        FromQaidID.Dock = System.Windows.Forms.DockStyle.None
        FromQaidID.Anchor = System.Windows.Forms.AnchorStyles.None
        FromQaidID.TabIndex = 15
        FromQaidID.TabStop = True
        ReportLayoutFromQaidID.Name = "ReportLayoutFromQaidID"
        ReportLayoutFromQaidID.Control = Me.FromQaidID
        ReportLayoutFromQaidID.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromQaidID.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutFromQaidID.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutFromQaidID.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutFromQaidID.Text = "من رقم قيد :"
        ReportLayoutFromQaidID.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutFromQaidID.TextToControlDistance = 6
        ReportLayoutFromQaidID.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutFromQaidID.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutFromQaidID.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromQaidID.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutFromQaidID.TextSize = New System.Drawing.Size(88, 18)
        FromQaidID.Properties.Appearance.Options.UseTextOptions = True
        FromQaidID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        FromQaidID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutFromQaidID.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutFromQaidID.OptionsTableLayoutItem.RowIndex = 1
        ReportLayoutFromQaidID.OptionsTableLayoutItem.ColumnIndex = 0
        FromQaidID.ToolTip = "من رقم قيد"
        FromQaidID.Visible = True
        ReportDrawerLayout.Controls.Add(Me.ToQaidID)
        ToQaidID.Dock = System.Windows.Forms.DockStyle.None
        ToQaidID.Anchor = System.Windows.Forms.AnchorStyles.None
        ToQaidID.TabIndex = 16
        ToQaidID.TabStop = True
        ReportLayoutToQaidID.Name = "ReportLayoutToQaidID"
        ReportLayoutToQaidID.Control = Me.ToQaidID
        ReportLayoutToQaidID.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToQaidID.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutToQaidID.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutToQaidID.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutToQaidID.Text = "إلى رقم قيد :"
        ReportLayoutToQaidID.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutToQaidID.TextToControlDistance = 6
        ReportLayoutToQaidID.AppearanceItemCaption.Options.UseTextOptions = True
        ReportLayoutToQaidID.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        ReportLayoutToQaidID.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToQaidID.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.AutoSize
        ReportLayoutToQaidID.TextSize = New System.Drawing.Size(88, 18)
        ToQaidID.Properties.Appearance.Options.UseTextOptions = True
        ToQaidID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ToQaidID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutToQaidID.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutToQaidID.OptionsTableLayoutItem.RowIndex = 2
        ReportLayoutToQaidID.OptionsTableLayoutItem.ColumnIndex = 0
        ToQaidID.ToolTip = "إلى رقم قيد"
        ToQaidID.Visible = True
        ReportSectionView.Name = "ReportSectionView"
        ReportSectionView.Text = "خيارات العرض"
        ReportSectionView.AppearanceItemCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        ReportSectionView.AppearanceItemCaption.Options.UseFont = True
        ReportSectionView.AppearanceItemCaption.Options.UseTextOptions = True
        ReportSectionView.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ReportSectionView.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 6, 2)
        ReportSectionView.OptionsTableLayoutItem.RowIndex = 3
        ReportDrawerLayout.Controls.Add(Me.ChShowFatoraDetails)
        ChShowFatoraDetails.Dock = System.Windows.Forms.DockStyle.None
        ChShowFatoraDetails.Anchor = System.Windows.Forms.AnchorStyles.None
        ChShowFatoraDetails.TabIndex = 17
        ChShowFatoraDetails.TabStop = True
        ReportLayoutChShowFatoraDetails.Name = "ReportLayoutChShowFatoraDetails"
        ReportLayoutChShowFatoraDetails.Control = Me.ChShowFatoraDetails
        ReportLayoutChShowFatoraDetails.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutChShowFatoraDetails.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutChShowFatoraDetails.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutChShowFatoraDetails.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutChShowFatoraDetails.Text = "عرض جميع بيانات الأصناف :"
        ReportLayoutChShowFatoraDetails.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutChShowFatoraDetails.TextVisible = False
        ChShowFatoraDetails.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ChShowFatoraDetails.Properties.OnText = "عرض جميع بيانات الأصناف"
        ChShowFatoraDetails.Properties.OffText = "عرض جميع بيانات الأصناف"
        ChShowFatoraDetails.Properties.ShowText = True
        ChShowFatoraDetails.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        ChShowFatoraDetails.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        ChShowFatoraDetails.Properties.AutoWidth = False
        ReportLayoutChShowFatoraDetails.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutChShowFatoraDetails.OptionsTableLayoutItem.RowIndex = 4
        ReportLayoutChShowFatoraDetails.OptionsTableLayoutItem.ColumnIndex = 0
        ReportDrawerLayout.Controls.Add(Me.OrderByDate)
        OrderByDate.Dock = System.Windows.Forms.DockStyle.None
        OrderByDate.Anchor = System.Windows.Forms.AnchorStyles.None
        OrderByDate.TabIndex = 18
        OrderByDate.TabStop = True
        ReportLayoutOrderByDate.Name = "ReportLayoutOrderByDate"
        ReportLayoutOrderByDate.Control = Me.OrderByDate
        ReportLayoutOrderByDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutOrderByDate.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutOrderByDate.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutOrderByDate.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutOrderByDate.Text = "ترتيب حسب التاريخ :"
        ReportLayoutOrderByDate.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutOrderByDate.TextVisible = False
        OrderByDate.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        OrderByDate.Properties.Caption = "ترتيب حسب التاريخ"
        OrderByDate.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        OrderByDate.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        OrderByDate.Properties.AutoWidth = False
        ReportLayoutOrderByDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutOrderByDate.OptionsTableLayoutItem.RowIndex = 5
        ReportLayoutOrderByDate.OptionsTableLayoutItem.ColumnIndex = 0
        OrderByDate.ToolTip = "ترتيب حسب التاريخ"
        ReportDrawerLayout.Controls.Add(Me.ChWaitHarakaOnly)
        ChWaitHarakaOnly.Dock = System.Windows.Forms.DockStyle.None
        ChWaitHarakaOnly.Anchor = System.Windows.Forms.AnchorStyles.None
        ChWaitHarakaOnly.TabIndex = 19
        ChWaitHarakaOnly.TabStop = True
        ReportLayoutChWaitHarakaOnly.Name = "ReportLayoutChWaitHarakaOnly"
        ReportLayoutChWaitHarakaOnly.Control = Me.ChWaitHarakaOnly
        ReportLayoutChWaitHarakaOnly.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutChWaitHarakaOnly.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutChWaitHarakaOnly.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutChWaitHarakaOnly.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutChWaitHarakaOnly.Text = "الحركة المعلقة :"
        ReportLayoutChWaitHarakaOnly.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutChWaitHarakaOnly.TextVisible = False
        ChWaitHarakaOnly.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ChWaitHarakaOnly.Properties.OnText = "الحركة المعلقة"
        ChWaitHarakaOnly.Properties.OffText = "الحركة المعلقة"
        ChWaitHarakaOnly.Properties.ShowText = True
        ChWaitHarakaOnly.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        ChWaitHarakaOnly.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        ChWaitHarakaOnly.Properties.AutoWidth = False
        ReportLayoutChWaitHarakaOnly.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutChWaitHarakaOnly.OptionsTableLayoutItem.RowIndex = 6
        ReportLayoutChWaitHarakaOnly.OptionsTableLayoutItem.ColumnIndex = 0
        ChWaitHarakaOnly.ToolTip = "الحركة المعلقة"
        ReportDrawerLayout.Controls.Add(Me.ChLandPrint)
        ChLandPrint.Dock = System.Windows.Forms.DockStyle.None
        ChLandPrint.Anchor = System.Windows.Forms.AnchorStyles.None
        ChLandPrint.TabIndex = 20
        ChLandPrint.TabStop = True
        ReportLayoutChLandPrint.Name = "ReportLayoutChLandPrint"
        ReportLayoutChLandPrint.Control = Me.ChLandPrint
        ReportLayoutChLandPrint.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        ReportLayoutChLandPrint.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ReportLayoutChLandPrint.MinSize = New System.Drawing.Size(80, 34)
        ReportLayoutChLandPrint.MaxSize = New System.Drawing.Size(0, 34)
        ReportLayoutChLandPrint.Text = "طباعة التقرير بالعرض :"
        ReportLayoutChLandPrint.TextLocation = DevExpress.Utils.Locations.Left
        ReportLayoutChLandPrint.TextVisible = False
        ChLandPrint.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ChLandPrint.Properties.Caption = "طباعة التقرير بالعرض"
        ChLandPrint.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.Near
        ChLandPrint.Properties.ContentAlignment = DevExpress.Utils.HorzAlignment.Near
        ChLandPrint.Properties.AutoWidth = False
        ReportLayoutChLandPrint.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        ReportLayoutChLandPrint.OptionsTableLayoutItem.RowIndex = 7
        ReportLayoutChLandPrint.OptionsTableLayoutItem.ColumnIndex = 0
        ChLandPrint.ToolTip = "طباعة التقرير بالعرض"
        ReportAdvancedFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportSectionRange, Me.ReportLayoutFromQaidID, Me.ReportLayoutToQaidID, Me.ReportSectionView, Me.ReportLayoutChShowFatoraDetails, Me.ReportLayoutOrderByDate, Me.ReportLayoutChWaitHarakaOnly, Me.ReportLayoutChLandPrint})
        ReportDrawerSpace.Name = "ReportDrawerSpace"
        ReportDrawerSpace.AllowHotTrack = False
        ReportDrawerSpace.Size = New System.Drawing.Size(360, 10)
        ReportDrawerRoot.Name = "ReportDrawerRoot"
        ReportDrawerRoot.Text = ""
        ReportDrawerRoot.TextVisible = False
        ReportDrawerRoot.GroupBordersVisible = False
        ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportPrimaryFilters, Me.ReportHospitalFilters, Me.ReportAdvancedFilters, Me.ReportDrawerSpace})
        ReportDrawerLayout.Name = "ReportDrawerLayout"
        ReportDrawerLayout.Root = ReportDrawerRoot
        ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        ReportDrawerLayout.AllowCustomization = False
        ReportDrawerLayout.AutoScroll = False
        ReportDrawerLayout.AutoSize = True
        ReportDrawerLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        ReportDrawerLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ReportDrawerLayout.Dock = System.Windows.Forms.DockStyle.Top
        ReportDrawerLayout.Size = New System.Drawing.Size(360, 337)
        ReportDrawerViewport.Name = "ReportDrawerViewport"
        ReportDrawerViewport.AutoScroll = True
        ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        ReportDrawerViewport.Size = New System.Drawing.Size(368, 337)
        ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        ReportDrawerTitle.Name = "ReportDrawerTitle"
        ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        ReportDrawerTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        ReportDrawerTitle.Appearance.Options.UseFont = True
        ReportDrawerTitle.Anchor = System.Windows.Forms.AnchorStyles.Right
        ReportDrawerTitle.Margin = New System.Windows.Forms.Padding(0)
        ReportDrawerTitle.Padding = New System.Windows.Forms.Padding(0)
        ReportDrawerTitle.Text = "فلاتر التقرير"
        ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        BtnPinReportFilters.Name = "BtnPinReportFilters"
        BtnPinReportFilters.Text = ""
        BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        BtnPinReportFilters.Dock = System.Windows.Forms.DockStyle.Fill
        BtnPinReportFilters.Margin = New System.Windows.Forms.Padding(6, 2, 0, 2)
        BtnPinReportFilters.Size = New System.Drawing.Size(28, 28)
        BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        BtnPinReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        ReportDrawerHeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        ReportDrawerHeaderLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ReportDrawerHeaderLayout.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        ReportDrawerHeaderLayout.Margin = New System.Windows.Forms.Padding(0)
        ReportDrawerHeaderLayout.ColumnCount = 3
        ReportDrawerHeaderLayout.RowCount = 1
        ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ReportDrawerHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ReportDrawerHeaderLayout.Controls.Add(Me.ReportDrawerTitle, 0, 0)
        ReportDrawerHeaderLayout.Controls.Add(Me.BtnPinReportFilters, 1, 0)
        ReportDrawerHeader.Name = "ReportDrawerHeader"
        ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        ReportDrawerHeader.Size = New System.Drawing.Size(368, 32)
        ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        ReportFilterDrawer.Name = "ReportFilterDrawer"
        ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        ReportFilterDrawer.Visible = False
        ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        ReportResultsHost.Name = "ReportResultsHost"
        ReportResultsHost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        ReportResultsHost.Size = New System.Drawing.Size(840, 400)
        ReportResultsHost.Padding = New System.Windows.Forms.Padding(16, 16, 16, 16)
        ReportResultsHost.Controls.Add(Me.GridControl1)
        GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        GridControl1.Visible = True
        ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        PanelControl1.Height = 45
        BtnSearch.Visible = True
        BtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        BtnSearch.Size = New System.Drawing.Size(90, 41)
        BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnSearch.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        BtnSearch.Text = "بحث"
        BtnSearch.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnSearch.ImageOptions.ImageToTextIndent = 6
        BtnSearch.ToolTip = "بحث (F11)"
        BtnNew.Visible = True
        BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        BtnNew.Size = New System.Drawing.Size(126, 41)
        BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        BtnNew.Text = "مسح الفلاتر"
        BtnNew.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnNew.ImageOptions.ImageToTextIndent = 6
        BtnNew.ToolTip = "مسح الفلاتر (F1)"
        BtnPrint.Visible = True
        BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        BtnPrint.Size = New System.Drawing.Size(96, 41)
        BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        BtnPrint.Text = "طباعة"
        BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnPrint.ImageOptions.ImageToTextIndent = 6
        BtnPrint.ToolTip = "طباعة (F12)"
        PanelControl1.Controls.Add(Me.BtnReportMore)
        BtnReportMore.Name = "BtnReportMore"
        BtnReportMore.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnReportMore.Size = New System.Drawing.Size(98, 41)
        BtnReportMore.Dock = System.Windows.Forms.DockStyle.Right
        BtnReportMore.TabStop = False
        BtnReportMore.ToolTip = "أوامر التقرير الإضافية"
        BtnReportMore.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnReportMore.ImageOptions.SvgImage = CType(resources.GetObject("ReportMoreImage"), DevExpress.Utils.Svg.SvgImage)
        BtnReportMore.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        BtnReportMore.Text = "المزيد"
        BtnReportMore.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        BtnReportMore.ImageOptions.ImageToTextIndent = 6
        ReportCommandsManager.Form = Me
        ReportCommandsManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {ReportActionBtnPrint2, ReportActionBtnFinalPrint, ReportActionBtnPrintMotalaba, ReportActionSimpleButton1, ReportActionBtnSetFatoraType})
        ReportCommandsManager.MaxItemId = 5
        ReportCommandsMenu.Manager = ReportCommandsManager
        ReportCommandsMenu.AddItems(New DevExpress.XtraBars.BarItem() {ReportActionBtnPrint2, ReportActionBtnFinalPrint, ReportActionBtnPrintMotalaba, ReportActionSimpleButton1, ReportActionBtnSetFatoraType})
        BtnPrint2.Visible = False
        BtnPrint2.Dock = System.Windows.Forms.DockStyle.None
        ReportActionBtnPrint2.Name = "ReportActionBtnPrint2"
        ReportActionBtnPrint2.Caption = "طباعة مخصصة"
        ReportActionBtnPrint2.Id = 0
        ReportActionBtnPrint2.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint2.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        ReportActionBtnPrint2.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        BtnFinalPrint.Visible = False
        BtnFinalPrint.Dock = System.Windows.Forms.DockStyle.None
        ReportActionBtnFinalPrint.Name = "ReportActionBtnFinalPrint"
        ReportActionBtnFinalPrint.Caption = "فاتورة نهائية"
        ReportActionBtnFinalPrint.Id = 1
        ReportActionBtnFinalPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnFinalPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        ReportActionBtnFinalPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        BtnPrintMotalaba.Visible = False
        BtnPrintMotalaba.Dock = System.Windows.Forms.DockStyle.None
        ReportActionBtnPrintMotalaba.Name = "ReportActionBtnPrintMotalaba"
        ReportActionBtnPrintMotalaba.Caption = "كشف المطالبة"
        ReportActionBtnPrintMotalaba.Id = 2
        ReportActionBtnPrintMotalaba.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrintMotalaba.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        ReportActionBtnPrintMotalaba.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        ReportActionBtnPrintMotalaba.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        SimpleButton1.Visible = False
        SimpleButton1.Dock = System.Windows.Forms.DockStyle.None
        ReportActionSimpleButton1.Name = "ReportActionSimpleButton1"
        ReportActionSimpleButton1.Caption = "إيصال مالي"
        ReportActionSimpleButton1.Id = 3
        ReportActionSimpleButton1.ImageOptions.SvgImage = CType(resources.GetObject("SimpleButton1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        ReportActionSimpleButton1.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        BtnSetFatoraType.Visible = False
        BtnSetFatoraType.Dock = System.Windows.Forms.DockStyle.None
        ReportActionBtnSetFatoraType.Name = "ReportActionBtnSetFatoraType"
        ReportActionBtnSetFatoraType.Caption = "تحديد الفواتير كخالص أو غير خالص"
        ReportActionBtnSetFatoraType.Id = 4
        ReportActionBtnSetFatoraType.ImageOptions.SvgImage = CType(resources.GetObject("BtnSetFatoraType.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        ReportActionBtnSetFatoraType.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        PanelControl1.Controls.SetChildIndex(BtnSearch, 3)
        PanelControl1.Controls.SetChildIndex(BtnNew, 2)
        PanelControl1.Controls.SetChildIndex(BtnPrint, 1)
        PanelControl1.Controls.SetChildIndex(BtnReportMore, 0)
        SidePanelTop.Visible = False
        SidePanelTop.Dock = System.Windows.Forms.DockStyle.None
        SidePanelTop.Size = New System.Drawing.Size(1, 1)
        GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        GridView1.GroupPanelText = "اسحب عنوان عمود هنا لتجميع النتائج"
        GridView1.OptionsView.ColumnAutoWidth = True
        GridView1.OptionsLayout.StoreVisualOptions = False
        GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.Row.Options.UseTextOptions = True
        GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        colProjectName.Name = "colProjectName"
        colProjectName.FieldName = "ProjectName"
        colProjectName.Caption = "المشروع"
        colProjectName.OptionsColumn.AllowEdit = False
        colProjectName.OptionsColumn.ReadOnly = True
        colProjectName.AppearanceHeader.Options.UseTextOptions = True
        colProjectName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colProjectName.AppearanceCell.Options.UseTextOptions = True
        colProjectName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colProjectName.Width = 120
        colProjectName.MinWidth = 90
        colProjectName.Visible = True
        colProjectName.VisibleIndex = 100
        GridView1.Columns.Add(colProjectName)
        SilaGridAlignment.CenterColumn(colProjectName)
        colBranchName.Name = "colBranchName"
        colBranchName.FieldName = "BranchName"
        colBranchName.Caption = "الفرع"
        colBranchName.OptionsColumn.AllowEdit = False
        colBranchName.OptionsColumn.ReadOnly = True
        colBranchName.AppearanceHeader.Options.UseTextOptions = True
        colBranchName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colBranchName.AppearanceCell.Options.UseTextOptions = True
        colBranchName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        colBranchName.Width = 110
        colBranchName.MinWidth = 90
        colBranchName.Visible = True
        colBranchName.VisibleIndex = 101
        GridView1.Columns.Add(colBranchName)
        SilaGridAlignment.CenterColumn(colBranchName)
        colDetailUnitName.MinWidth = 90
        colDetailQuantity.MinWidth = 90
        colDetailLength.MinWidth = 90
        colDetailWidth.MinWidth = 90
        colIDNumber.MinWidth = 70
        colFormType_Number.MinWidth = 70
        colTreeCostName.MinWidth = 90
        colCurrName.MinWidth = 90
        colEnterNo.MinWidth = 70
        colVisitFatra.MinWidth = 90
        colPayMethodName.MinWidth = 90
        colSickName.MinWidth = 90
        colEiadaName.MinWidth = 90
        colDocName.MinWidth = 90
        colComName.MinWidth = 90
        colPayMethod.MinWidth = 90
        colChPrivate.MinWidth = 90
        colChCompany.MinWidth = 90
        ColNote.MinWidth = 90
        colFatoraDetailsNote.MinWidth = 90
        colDocumentType.MinWidth = 90
        colDocumentWait.MinWidth = 90
        colSetPoint.MinWidth = 90
        colSetPointNote.MinWidth = 90
        Controls.Add(ReportFilterLayout)
        Controls.Add(ReportResultsHost)
        Controls.SetChildIndex(ReportFilterLayout, 1)
        Controls.SetChildIndex(ReportResultsHost, 0)
        PanelControl1.SendToBack()
        IconOptions.Image = My.Resources.Resources.OS_png
        Font = New System.Drawing.Font("Segoe UI", 9.0!)
        RightToLeft = System.Windows.Forms.RightToLeft.Yes
        RightToLeftLayout = True
        KeyPreview = True
        MinimumSize = New System.Drawing.Size(640, 400)
        ClientSize = New System.Drawing.Size(840, 540)
        CType(ReportCommandsMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportCommandsManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutChLandPrint, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutChWaitHarakaOnly, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutOrderByDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutChShowFatoraDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutToQaidID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutFromQaidID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutChAllCompany, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutChCard, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutChAjel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutChNaqdy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutChCompany, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutChPrivate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutToEnterNo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutFromEnterNo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutCmbPayMethod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutCmbVisitFatra, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutPartyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutGarmetraAmalName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutCurrName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportHospitalFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportAdvancedFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportDrawerHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportFilterDrawer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportResultsHost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportQuickFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportFilterRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ReportFilterLayout, System.ComponentModel.ISupportInitialize).EndInit()
        ReportDrawerViewport.ResumeLayout(False)
        ReportDrawerHeader.ResumeLayout(False)
        ReportFilterDrawer.ResumeLayout(False)
        ReportResultsHost.ResumeLayout(False)
        ReportDrawerLayout.ResumeLayout(False)
        ReportDrawerLayout.PerformLayout()
        ReportFilterLayout.ResumeLayout(False)
        WindowState = System.Windows.Forms.FormWindowState.Maximized
        ResumeLayout(False)
        PerformLayout()
    End Sub

End Class
