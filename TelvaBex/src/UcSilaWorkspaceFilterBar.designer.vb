<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcSilaWorkspaceFilterBar
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcSilaWorkspaceFilterBar))
        layoutFilters = New DevExpress.XtraLayout.LayoutControl()
        btnToday = New DevExpress.XtraEditors.CheckButton()
        btnWeek = New DevExpress.XtraEditors.CheckButton()
        btnMonth = New DevExpress.XtraEditors.CheckButton()
        lookupSheet = New DevExpress.XtraEditors.LookUpEdit()
        lookupStore = New DevExpress.XtraEditors.LookUpEdit()
        lookupCurrency = New DevExpress.XtraEditors.LookUpEdit()
        deFrom = New DevExpress.XtraEditors.DateEdit()
        deTo = New DevExpress.XtraEditors.DateEdit()
        btnApply = New DevExpress.XtraEditors.SimpleButton()
        btnRefresh = New DevExpress.XtraEditors.SimpleButton()
        searchTextEdit = New DevExpress.XtraEditors.SearchControl()
        lblLastUpdated = New DevExpress.XtraEditors.LabelControl()
        progressLoading = New DevExpress.XtraEditors.MarqueeProgressBarControl()
        layoutRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        layoutFlowGroup = New DevExpress.XtraLayout.LayoutControlGroup()
        layoutToday = New DevExpress.XtraLayout.LayoutControlItem()
        layoutWeek = New DevExpress.XtraLayout.LayoutControlItem()
        layoutMonth = New DevExpress.XtraLayout.LayoutControlItem()
        layoutSheet = New DevExpress.XtraLayout.LayoutControlItem()
        layoutStore = New DevExpress.XtraLayout.LayoutControlItem()
        layoutCurrency = New DevExpress.XtraLayout.LayoutControlItem()
        layoutFrom = New DevExpress.XtraLayout.LayoutControlItem()
        layoutTo = New DevExpress.XtraLayout.LayoutControlItem()
        layoutApply = New DevExpress.XtraLayout.LayoutControlItem()
        layoutRefresh = New DevExpress.XtraLayout.LayoutControlItem()
        layoutSearch = New DevExpress.XtraLayout.LayoutControlItem()
        layoutLastUpdated = New DevExpress.XtraLayout.LayoutControlItem()
        layoutLoading = New DevExpress.XtraLayout.LayoutControlItem()
        searchDelay = New Timer(components)
        rangeDelay = New Timer(components)
        CType(layoutFilters, ComponentModel.ISupportInitialize).BeginInit()
        layoutFilters.SuspendLayout()
        CType(lookupSheet.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(lookupStore.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(lookupCurrency.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(deFrom.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(deFrom.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(deTo.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).BeginInit()
        CType(deTo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(searchTextEdit.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(progressLoading.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutRoot, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutFlowGroup, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutToday, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutWeek, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutMonth, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutSheet, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutStore, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutCurrency, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutFrom, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutTo, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutApply, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutRefresh, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutSearch, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutLastUpdated, ComponentModel.ISupportInitialize).BeginInit()
        CType(layoutLoading, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' layoutFilters
        ' 
        layoutFilters.AllowCustomization = False
        layoutFilters.Controls.Add(btnToday)
        layoutFilters.Controls.Add(btnWeek)
        layoutFilters.Controls.Add(btnMonth)
        layoutFilters.Controls.Add(lookupSheet)
        layoutFilters.Controls.Add(lookupStore)
        layoutFilters.Controls.Add(lookupCurrency)
        layoutFilters.Controls.Add(deFrom)
        layoutFilters.Controls.Add(deTo)
        layoutFilters.Controls.Add(btnApply)
        layoutFilters.Controls.Add(btnRefresh)
        layoutFilters.Controls.Add(searchTextEdit)
        layoutFilters.Controls.Add(lblLastUpdated)
        layoutFilters.Controls.Add(progressLoading)
        layoutFilters.Dock = DockStyle.Fill
        layoutFilters.Location = New Point(0, 0)
        layoutFilters.Name = "layoutFilters"
        layoutFilters.OptionsView.RightToLeftMirroringApplied = True
        layoutFilters.Root = layoutRoot
        layoutFilters.Size = New Size(1480, 52)
        layoutFilters.TabIndex = 0
        layoutFilters.Text = "layoutFilters"
        ' 
        ' btnToday
        ' 
        btnToday.AllowAllUnchecked = False
        btnToday.AllowFocus = False
        btnToday.GroupIndex = 1
        btnToday.Location = New Point(1094, 9)
        btnToday.Name = "btnToday"
        btnToday.Size = New Size(74, 34)
        btnToday.StyleController = layoutFilters
        btnToday.TabIndex = 0
        btnToday.Text = "اليوم"
        ' 
        ' btnWeek
        ' 
        btnWeek.AllowAllUnchecked = False
        btnWeek.AllowFocus = False
        btnWeek.GroupIndex = 1
        btnWeek.Location = New Point(1014, 9)
        btnWeek.Name = "btnWeek"
        btnWeek.Size = New Size(74, 34)
        btnWeek.StyleController = layoutFilters
        btnWeek.TabIndex = 1
        btnWeek.Text = "هذا الأسبوع"
        ' 
        ' btnMonth
        ' 
        btnMonth.AllowAllUnchecked = False
        btnMonth.AllowFocus = False
        btnWeek.Checked = True
        btnMonth.GroupIndex = 1
        btnMonth.Location = New Point(934, 9)
        btnMonth.Name = "btnMonth"
        btnMonth.Size = New Size(74, 34)
        btnMonth.StyleController = layoutFilters
        btnMonth.TabIndex = 2
        btnMonth.Text = "هذا الشهر"
        ' 
        ' lookupSheet
        ' 
        lookupSheet.Location = New Point(778, 9)
        lookupSheet.Name = "lookupSheet"
        lookupSheet.Properties.AutoHeight = False
        lookupSheet.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        lookupSheet.Properties.NullText = "كل الدفاتر المسموحة"
        lookupSheet.Size = New Size(150, 34)
        lookupSheet.StyleController = layoutFilters
        lookupSheet.TabIndex = 3
        ' 
        ' lookupStore
        ' 
        lookupStore.Location = New Point(622, 9)
        lookupStore.Name = "lookupStore"
        lookupStore.Properties.AutoHeight = False
        lookupStore.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        lookupStore.Properties.NullText = "كل المخازن المسموحة"
        lookupStore.Size = New Size(150, 34)
        lookupStore.StyleController = layoutFilters
        lookupStore.TabIndex = 4
        ' 
        ' lookupCurrency
        ' 
        lookupCurrency.Location = New Point(466, 9)
        lookupCurrency.Name = "lookupCurrency"
        lookupCurrency.Properties.AutoHeight = False
        lookupCurrency.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        lookupCurrency.Properties.NullText = "كل العملات"
        lookupCurrency.Size = New Size(150, 34)
        lookupCurrency.StyleController = layoutFilters
        lookupCurrency.TabIndex = 5
        ' 
        ' deFrom
        ' 
        deFrom.EditValue = Nothing
        deFrom.Location = New Point(312, 9)
        deFrom.Name = "deFrom"
        deFrom.Properties.AutoHeight = False
        deFrom.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        deFrom.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        deFrom.Properties.DisplayFormat.FormatString = "yyyy/MM/dd"
        deFrom.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        deFrom.Properties.EditFormat.FormatString = "yyyy/MM/dd"
        deFrom.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        deFrom.Properties.Mask.EditMask = "yyyy/MM/dd"
        deFrom.Properties.Mask.UseMaskAsDisplayFormat = True
        deFrom.Properties.Appearance.Options.UseTextOptions = True
        deFrom.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        deFrom.Size = New Size(126, 34)
        deFrom.StyleController = layoutFilters
        deFrom.TabIndex = 6
        ' 
        ' deTo
        ' 
        deTo.EditValue = Nothing
        deTo.Location = New Point(158, 9)
        deTo.Name = "deTo"
        deTo.Properties.AutoHeight = False
        deTo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        deTo.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        deTo.Properties.DisplayFormat.FormatString = "yyyy/MM/dd"
        deTo.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        deTo.Properties.EditFormat.FormatString = "yyyy/MM/dd"
        deTo.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        deTo.Properties.Mask.EditMask = "yyyy/MM/dd"
        deTo.Properties.Mask.UseMaskAsDisplayFormat = True
        deTo.Properties.Appearance.Options.UseTextOptions = True
        deTo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        deTo.Size = New Size(126, 34)
        deTo.StyleController = layoutFilters
        deTo.TabIndex = 7
        ' 
        ' btnApply
        ' 
        btnApply.AllowFocus = False
        btnApply.ImageOptions.SvgImage = CType(resources.GetObject("btnApply.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        btnApply.ImageOptions.SvgImageSize = New Size(18, 18)
        btnApply.Location = New Point(80, 9)
        btnApply.Name = "btnApply"
        btnApply.Size = New Size(72, 34)
        btnApply.StyleController = layoutFilters
        btnApply.TabIndex = 8
        btnApply.Text = "تطبيق"
        ' 
        ' btnRefresh
        ' 
        btnRefresh.AllowFocus = False
        btnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("btnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        btnRefresh.ImageOptions.SvgImageSize = New Size(18, 18)
        btnRefresh.Location = New Point(2, 9)
        btnRefresh.Name = "btnRefresh"
        btnRefresh.Size = New Size(72, 34)
        btnRefresh.StyleController = layoutFilters
        btnRefresh.TabIndex = 9
        btnRefresh.Text = "تحديث"
        ' 
        ' searchTextEdit
        ' 
        searchTextEdit.Location = New Point(2, 49)
        searchTextEdit.Name = "searchTextEdit"
        searchTextEdit.Properties.AutoHeight = False
        searchTextEdit.Properties.NullValuePrompt = "بحث في سجل الحركة..."
        searchTextEdit.Properties.ShowClearButton = True
        searchTextEdit.Size = New Size(210, 34)
        searchTextEdit.StyleController = layoutFilters
        searchTextEdit.TabIndex = 10
        ' 
        ' lblLastUpdated
        ' 
        lblLastUpdated.Appearance.Options.UseTextOptions = True
        lblLastUpdated.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblLastUpdated.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblLastUpdated.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblLastUpdated.Location = New Point(218, 49)
        lblLastUpdated.Name = "lblLastUpdated"
        lblLastUpdated.Size = New Size(120, 34)
        lblLastUpdated.StyleController = layoutFilters
        lblLastUpdated.TabIndex = 11
        ' 
        ' progressLoading
        ' 
        progressLoading.Location = New Point(344, 61)
        progressLoading.Name = "progressLoading"
        progressLoading.Properties.MarqueeAnimationSpeed = 35
        progressLoading.Properties.Stopped = False
        progressLoading.Size = New Size(116, 10)
        progressLoading.StyleController = layoutFilters
        progressLoading.TabIndex = 12
        progressLoading.Visible = False
        ' 
        ' layoutRoot
        ' 
        layoutRoot.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.True
        layoutRoot.GroupBordersVisible = False
        layoutRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {layoutFlowGroup})
        layoutRoot.Name = "layoutRoot"
        layoutRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(6, 6, 6, 6)
        layoutRoot.Size = New Size(1480, 52)
        layoutRoot.TextVisible = False
        ' 
        ' layoutFlowGroup
        ' 
        layoutFlowGroup.FlowDirection = FlowDirection.LeftToRight
        layoutFlowGroup.GroupBordersVisible = False
        layoutFlowGroup.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {layoutToday, layoutWeek, layoutMonth, layoutSheet, layoutStore, layoutCurrency, layoutFrom, layoutTo, layoutApply, layoutRefresh, layoutSearch, layoutLastUpdated, layoutLoading})
        layoutFlowGroup.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Flow
        layoutFlowGroup.Location = New Point(0, 0)
        layoutFlowGroup.Name = "layoutFlowGroup"
        layoutFlowGroup.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        layoutFlowGroup.Size = New Size(1468, 40)
        layoutFlowGroup.TextVisible = False
        ' 
        ' layoutToday
        ' 
        layoutToday.Control = btnToday
        layoutToday.MaxSize = New Size(58, 40)
        layoutToday.MinSize = New Size(58, 40)
        layoutToday.Name = "layoutToday"
        layoutToday.Size = New Size(58, 40)
        layoutToday.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutToday.TextVisible = False
        ' 
        ' layoutWeek
        ' 
        layoutWeek.Control = btnWeek
        layoutWeek.MaxSize = New Size(78, 40)
        layoutWeek.MinSize = New Size(78, 40)
        layoutWeek.Name = "layoutWeek"
        layoutWeek.Size = New Size(78, 40)
        layoutWeek.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutWeek.TextVisible = False
        ' 
        ' layoutMonth
        ' 
        layoutMonth.Control = btnMonth
        layoutMonth.MaxSize = New Size(78, 40)
        layoutMonth.MinSize = New Size(78, 40)
        layoutMonth.Name = "layoutMonth"
        layoutMonth.Size = New Size(78, 40)
        layoutMonth.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutMonth.TextVisible = False
        ' 
        ' layoutSheet
        ' 
        layoutSheet.Control = lookupSheet
        layoutSheet.MaxSize = New Size(132, 40)
        layoutSheet.MinSize = New Size(132, 40)
        layoutSheet.Name = "layoutSheet"
        layoutSheet.Size = New Size(132, 40)
        layoutSheet.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutSheet.TextVisible = False
        layoutSheet.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        ' 
        ' layoutStore
        ' 
        layoutStore.Control = lookupStore
        layoutStore.MaxSize = New Size(132, 40)
        layoutStore.MinSize = New Size(132, 40)
        layoutStore.Name = "layoutStore"
        layoutStore.Size = New Size(132, 40)
        layoutStore.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutStore.TextVisible = False
        layoutStore.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        ' 
        ' layoutCurrency
        ' 
        layoutCurrency.Control = lookupCurrency
        layoutCurrency.MaxSize = New Size(132, 40)
        layoutCurrency.MinSize = New Size(132, 40)
        layoutCurrency.Name = "layoutCurrency"
        layoutCurrency.Size = New Size(132, 40)
        layoutCurrency.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutCurrency.TextVisible = False
        layoutCurrency.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        ' 
        ' layoutFrom
        ' 
        layoutFrom.Control = deFrom
        layoutFrom.MaxSize = New Size(144, 40)
        layoutFrom.MinSize = New Size(144, 40)
        layoutFrom.Name = "layoutFrom"
        layoutFrom.Size = New Size(144, 40)
        layoutFrom.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutFrom.Text = "من"
        layoutFrom.TextLocation = DevExpress.Utils.Locations.Left
        layoutFrom.TextSize = New Size(18, 13)
        ' 
        ' layoutTo
        ' 
        layoutTo.Control = deTo
        layoutTo.MaxSize = New Size(144, 40)
        layoutTo.MinSize = New Size(144, 40)
        layoutTo.Name = "layoutTo"
        layoutTo.Size = New Size(144, 40)
        layoutTo.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutTo.Text = "إلى"
        layoutTo.TextLocation = DevExpress.Utils.Locations.Left
        layoutTo.TextSize = New Size(18, 13)
        ' 
        ' layoutApply
        ' 
        layoutApply.Control = btnApply
        layoutApply.MaxSize = New Size(76, 40)
        layoutApply.MinSize = New Size(76, 40)
        layoutApply.Name = "layoutApply"
        layoutApply.Size = New Size(76, 40)
        layoutApply.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutApply.TextVisible = False
        ' 
        ' layoutRefresh
        ' 
        layoutRefresh.Control = btnRefresh
        layoutRefresh.MaxSize = New Size(78, 40)
        layoutRefresh.MinSize = New Size(78, 40)
        layoutRefresh.Name = "layoutRefresh"
        layoutRefresh.Size = New Size(78, 40)
        layoutRefresh.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutRefresh.TextVisible = False
        ' 
        ' layoutSearch
        ' 
        layoutSearch.Control = searchTextEdit
        layoutSearch.MaxSize = New Size(160, 40)
        layoutSearch.MinSize = New Size(160, 40)
        layoutSearch.Name = "layoutSearch"
        layoutSearch.Size = New Size(160, 40)
        layoutSearch.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutSearch.TextVisible = False
        ' 
        ' layoutLastUpdated
        ' 
        layoutLastUpdated.Control = lblLastUpdated
        layoutLastUpdated.MaxSize = New Size(90, 40)
        layoutLastUpdated.MinSize = New Size(90, 40)
        layoutLastUpdated.Name = "layoutLastUpdated"
        layoutLastUpdated.Size = New Size(90, 40)
        layoutLastUpdated.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutLastUpdated.TextVisible = False
        ' 
        ' layoutLoading
        ' 
        layoutLoading.Control = progressLoading
        layoutLoading.MaxSize = New Size(100, 16)
        layoutLoading.MinSize = New Size(100, 16)
        layoutLoading.Name = "layoutLoading"
        layoutLoading.Size = New Size(100, 16)
        layoutLoading.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        layoutLoading.TextVisible = False
        layoutLoading.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        ' 
        ' searchDelay
        ' 
        searchDelay.Interval = 300
        ' 
        ' rangeDelay
        ' 
        rangeDelay.Interval = 350
        ' 
        ' UcSilaWorkspaceFilterBar
        ' 
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        Controls.Add(layoutFilters)
        Name = "UcSilaWorkspaceFilterBar"
        RightToLeft = RightToLeft.Yes
        Size = New Size(1480, 52)
        CType(layoutFilters, ComponentModel.ISupportInitialize).EndInit()
        layoutFilters.ResumeLayout(False)
        CType(lookupSheet.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(lookupStore.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(lookupCurrency.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(deFrom.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(deFrom.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(deTo.Properties.CalendarTimeProperties, ComponentModel.ISupportInitialize).EndInit()
        CType(deTo.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(searchTextEdit.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(progressLoading.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutRoot, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutFlowGroup, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutToday, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutWeek, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutMonth, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutSheet, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutStore, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutCurrency, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutFrom, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutTo, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutApply, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutRefresh, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutSearch, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutLastUpdated, ComponentModel.ISupportInitialize).EndInit()
        CType(layoutLoading, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents layoutFilters As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents btnToday As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnWeek As DevExpress.XtraEditors.CheckButton
    Friend WithEvents btnMonth As DevExpress.XtraEditors.CheckButton
    Friend WithEvents lookupSheet As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents lookupStore As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents lookupCurrency As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents deFrom As DevExpress.XtraEditors.DateEdit
    Friend WithEvents deTo As DevExpress.XtraEditors.DateEdit
    Friend WithEvents btnApply As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents searchTextEdit As DevExpress.XtraEditors.SearchControl
    Friend WithEvents lblLastUpdated As DevExpress.XtraEditors.LabelControl
    Friend WithEvents progressLoading As DevExpress.XtraEditors.MarqueeProgressBarControl
    Friend WithEvents layoutRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents layoutFlowGroup As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents layoutToday As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutWeek As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutMonth As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutSheet As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutStore As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutCurrency As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutFrom As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutTo As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutApply As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutRefresh As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutSearch As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutLastUpdated As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents layoutLoading As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents searchDelay As Timer
    Friend WithEvents rangeDelay As Timer

End Class
